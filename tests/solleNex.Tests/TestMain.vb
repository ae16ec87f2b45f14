''' <summary>
''' The program reads the school ERP's argument through Command(), which is the process's own
''' command line. So this assembly is started with that argument
''' (mono solleNex.Tests.exe "1,01 Apr 2024,1,UAS") and runs the xunit console inside the same
''' process on itself; XUNIT_CONSOLE names xunit.console.exe.
''' </summary>
Module TestMain
    Sub Main()
        Dim self As String = Reflection.Assembly.GetExecutingAssembly().Location
        ' Exit at once: Mono's finalizers fail on forms left open at shutdown.
        Environment.Exit(AppDomain.CurrentDomain.ExecuteAssembly(Environment.GetEnvironmentVariable("XUNIT_CONSOLE"),
            {self, "-noshadow", "-appdomains", "denied", "-parallel", "none"}.Concat(Split(Environment.GetEnvironmentVariable("XUNIT_ARGS") & "", " ").Where(Function(a) a <> "")).ToArray()))
    End Sub
End Module
