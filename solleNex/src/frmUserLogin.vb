''' <summary>
''' Asks for the school's telviLio Online password when the stored Authorized flag is not set.
''' The form that opened it puts its Name in strFormName (and strAction where it has several
''' online actions); OK runs that form's action with the password, and the portal checks it.
''' Timer1, started by startTimer after a successful call, ends the session when it ticks.
''' </summary>
Public Class frmUserLogin
    Public strFormName As String = ""

    Private Sub frmUserLogin_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        showTitleIcon(Me)
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        If Trim(txtPassword.Text) = "" Then
            uMsgE("Enter the password.")
            txtPassword.Focus()
            Exit Sub
        End If
        isAuthenticatedUser = txtPassword.Text
        Select Case strFormName
            Case "frmSchoolUploadData" : frmSchoolUploadData.upload()
            Case "frmSchoolUploadPhoto" : frmSchoolUploadPhoto.upload()
            Case "frmUploadAttendance" : frmUploadAttendance.upload()
            Case "frmDownloadAttendance" : frmDownloadAttendance.downLoad()
            Case "frmDownloadStudentDetails" : frmDownloadStudentDetails.downLoad()
            Case "frmFeesUploadData" : frmFeesUploadData.upload()
            Case "frmUploadFeesSummary" : frmUploadFeesSummary.upload()
            Case "frmDownloadFees" : frmDownloadFees.downLoad()
            Case "frmUASUploadData" : frmUASUploadData.upload()
            Case "frmStateTabUpload" : frmStateTabUpload.upload()
            Case "frmUASDownloadMarks" : frmUASDownloadMarks.downLoad()
            Case "frmStateDownloadMarks" : frmStateDownloadMarks.downLoad()
            Case "frmStateTabReportCard" : frmStateTabReportCard.upload()
            Case "frmUASUploadExams"
                Select Case strAction
                    Case "U" : frmUASUploadExams.upload()
                    Case "C" : frmUASUploadExams.confirm()
                    Case "R" : frmUASUploadExams.cancel()
                End Select
            Case "FrmStateUploadExams"
                Select Case strAction
                    Case "U" : FrmStateUploadExams.upload()
                    Case "C" : FrmStateUploadExams.confirm()
                    Case "R" : FrmStateUploadExams.cancel()
                End Select
        End Select
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The session has timed out: the stored flag goes back to unauthorized and the password is
    ''' forgotten, so the next online action asks again.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        UpdateParams("Ž‰†…~")
        isAuthenticatedUser = ""
        stopTimer()
    End Sub
End Class
