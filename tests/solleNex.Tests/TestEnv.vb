Imports System.Reflection

''' <summary>
''' Starts the program on a fresh copy of the sample data (stubs/mkdata.sh) as the school ERP
''' starts it, and answers the dialogs that block a job: message boxes and the portal login.
''' tests/run sets REPO_ROOT, PORTAL_URL and PORTAL_STATE.
''' </summary>
Module TestEnv
    Public ReadOnly RepoRoot As String = Environment.GetEnvironmentVariable("REPO_ROOT")
    Public ReadOnly PortalUrl As String = Environment.GetEnvironmentVariable("PORTAL_URL")
    Public ReadOnly PortalState As String = Environment.GetEnvironmentVariable("PORTAL_STATE")
    Public Const PortalPassword As String = "secret"
    Public Const DataPath As String = "C:/LORRATRA/DATA/"
    Public Const SchoolId As String = "TLVSCH-2024-0000-0000-0000-0101"
    Private runNo As Integer

    Public ReadOnly Property Forms As Global.solleNex.My.MyProject.MyForms
        Get
            Return Global.solleNex.My.MyProject.Forms
        End Get
    End Property

    ''' <summary>
    ''' A new working folder with its own data, the internet probe pointed at the portal stand-in,
    ''' and Menu loaded on it. Returns the working folder.
    ''' </summary>
    Public Function StartProgram() As String
        For Each frm As Form In Application.OpenForms.Cast(Of Form).ToList()
            frm.Close()
        Next
        runNo += 1
        Dim folder As String = Path.Combine(Path.GetTempPath(), "solleNexTests", Process.GetCurrentProcess().Id & "_" & runNo)
        Directory.CreateDirectory(folder)
        Environment.CurrentDirectory = folder
        Dim p As Process = Process.Start(New ProcessStartInfo("bash", """" & RepoRoot & "/stubs/mkdata.sh"" " & DataPath) With {.UseShellExecute = False})
        p.WaitForExit()
        Global.solleNex.My.MySettings.Default("InternetCheckAddress") = PortalUrl
        Forms.Menu.Show()
        Application.DoEvents()
        Global.solleNex.mdlDatabase.setParams("TELVILIO_ONLINE_BASEADDRESS", PortalUrl, Global.solleNex.mdlConnection.conReg)
        Return folder
    End Function

    ''' <summary>
    ''' Runs an action that may block in message boxes or the login form: each message box is
    ''' answered with the button of the answer (Yes unless told), else OK, and
    ''' the login gets the password (when one is given; a login shown again is cancelled). Returns
    ''' the texts of the message boxes.
    ''' </summary>
    Public Function Answering(action As Action, Optional password As String = Nothing, Optional answer As DialogResult = DialogResult.Yes) As List(Of String)
        Dim texts As New List(Of String)
        Dim answered As New HashSet(Of Form)
        Dim logins As Integer
        Dim timer As New Timer With {.Interval = 150}
        AddHandler timer.Tick,
            Sub()
                answered.RemoveWhere(Function(f) TypeOf f Is Global.solleNex.frmUserLogin AndAlso Not f.Visible)
                For Each frm As Form In Application.OpenForms.Cast(Of Form).ToList()
                    If frm.GetType().Name = "MessageBoxForm" AndAlso frm.Visible AndAlso answered.Add(frm) Then
                        texts.Add(CStr(frm.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(frm)))
                        Dim buttons = AllControls(frm).OfType(Of Button)()
                        ' Mono's message box buttons carry no DialogResult: they are told by their text.
                        Dim btn As Button = If(buttons.FirstOrDefault(Function(b) b.Text.Replace("&", "") = answer.ToString()), buttons.FirstOrDefault(Function(b) b.Text.Replace("&", "") = "OK"))
                        frm.BeginInvoke(Sub() If btn IsNot Nothing Then btn.PerformClick() Else frm.Close())
                    ElseIf TypeOf frm Is Global.solleNex.frmUserLogin AndAlso frm.Visible AndAlso password IsNot Nothing AndAlso answered.Add(frm) Then
                        Dim login As Global.solleNex.frmUserLogin = frm
                        logins += 1
                        login.txtPassword.Text = password
                        login.BeginInvoke(Sub() If logins = 1 Then login.btnOK.PerformClick() Else login.btnCancel.PerformClick())
                    End If
                Next
            End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Stop()
        End Try
        Return texts
    End Function

    Private Function AllControls(parent As Control) As IEnumerable(Of Control)
        Return parent.Controls.Cast(Of Control).SelectMany(Function(c) {c}.Concat(AllControls(c)))
    End Function

    ''' <summary>The text of the newest file the portal stand-in received under a fileActionKey.</summary>
    Public Function Received(key As String) As String
        Dim files = New DirectoryInfo(Path.Combine(PortalState, SchoolId, "uploads", key)).GetFiles()
        Return File.ReadAllText(files.OrderBy(Function(f) f.LastWriteTime).Last().FullName)
    End Function

    ''' <summary>A query on a database of the data folder, through the program's own connections.</summary>
    Public Function Query(sql As String, Optional register As Boolean = False) As DataTable
        Return Global.solleNex.mdlDatabase.getDataTable(sql, If(register, Global.solleNex.mdlConnection.conReg, Global.solleNex.mdlConnection.conSchool))
    End Function
End Module
