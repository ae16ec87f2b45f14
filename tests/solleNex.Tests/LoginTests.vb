Imports solleNex.mdlConnection
Imports solleNex.mdlDatabase

''' <summary>
''' frmUserLogin: the portal password asked for when the stored Authorized flag is not set.
''' </summary>
Public Class LoginTests
    ''' <summary>
    ''' Register param holding the stored Authorized flag that these tests read back.
    ''' </summary>
    Private Const FlagKey As String = "TELVILIO_ONLINE_ISAUTHENTICATEDUSER"

    Public Sub New()
        StartProgram()
    End Sub

    <Fact>
    Public Sub DownloadWithoutTheFlagRunsOnceThePasswordIsConfirmed()
        Forms.Menu.mnuSchoolDownloadAttendance.PerformClick()
        Dim frm = Forms.frmDownloadAttendance
        ' A wrong password shows "Invalid password" and leaves the stored flag unchanged.
        Dim texts = Answering(Sub() frm.btnDownload.PerformClick(), "wrong")
        Assert.Contains("Invalid password", String.Join(" ", texts))
        Assert.Equal("Ž‰†…~", getParams(FlagKey, conReg))
        texts = Answering(Sub() frm.btnDownload.PerformClick(), PortalPassword)
        Assert.Equal({"No attendance details to download "}, texts)
        ' Once the password is confirmed, the download runs and the session keeps the password in
        ' isAuthenticatedUser.
        Assert.Equal(PortalPassword, Global.solleNex.mdlStart.isAuthenticatedUser)
    End Sub

    <Fact>
    Public Sub EmptyPasswordIsRefusedAndTheFormStaysOpen()
        Dim login = Forms.frmUserLogin
        login.Show()
        ' A password of spaces counts as empty.
        login.txtPassword.Text = "  "
        Dim texts = Answering(Sub() login.btnOK.PerformClick())
        Assert.Equal({"Enter the password."}, texts)
        Assert.True(login.Visible)
        Assert.Equal("", Global.solleNex.mdlStart.isAuthenticatedUser)
        login.Close()
    End Sub

    <Fact>
    Public Sub TimerTickEndsTheSession()
        Global.solleNex.mdlStart.isAuthenticatedUser = PortalPassword
        Global.solleNex.mdlGeneral.startTimer()
        Dim timer = Forms.frmUserLogin.Timer1
        ' 900000 ms is 15 minutes. The interval is cut to 50 ms, and DoEvents pumps messages for
        ' up to 5 s because a form timer ticks only through the message loop.
        Assert.Equal(900000, timer.Interval)
        timer.Interval = 50
        Dim until As Date = Now.AddSeconds(5)
        While timer.Enabled AndAlso Now < until
            Application.DoEvents()
        End While
        Assert.False(timer.Enabled)
        ' The tick stops the timer and clears the session, but it leaves the stored flag
        ' unchanged.
        Assert.Equal("", Global.solleNex.mdlStart.isAuthenticatedUser)
        Assert.Equal("Ž‰†…~", getParams(FlagKey, conReg))
    End Sub
End Class
