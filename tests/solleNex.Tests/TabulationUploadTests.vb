''' <summary>
''' UAS > Upload Data and State Tabulation > Upload Data: the masters that the exam forms offer
''' only once they are on the portal.
''' </summary>
Public Class TabulationUploadTests
    Public Sub New()
        StartProgram()
    End Sub

    ''' <summary>
    ''' Ticks column 2 of every row whose first cell is not "*", optionally only the rows whose
    ''' column 3 equals only. It returns how many rows were ticked.
    ''' </summary>
    Private Shared Function Ticked(grid As DataGridView, Optional only As String = Nothing) As Integer
        For Each row As DataGridViewRow In grid.Rows
            If CStr(row.Cells(0).Value) <> "*" AndAlso (only Is Nothing OrElse CStr(row.Cells(3).Value) = only) Then
                row.Cells(2).Value = True
                ' The function name serves as the return variable. It starts at 0 and counts each
                ' tick.
                Ticked += 1
            End If
        Next
    End Function

    <Fact>
    Public Sub UASMastersAreSentFlaggedAndOfferedToUploadExams()
        Forms.Menu.mnuUASUploadData.PerformClick()
        Dim frm = Forms.frmUASUploadData
        frm.btnView.PerformClick()
        ' All 12 UAS master rows are ticked.
        Assert.Equal(12, Ticked(frm.dgvToeSSOnlineData))
        Assert.Contains("Uploaded Successfully", Answering(Sub() frm.btnUpload.PerformClick(), PortalPassword))
        Dim json = Newtonsoft.Json.Linq.JObject.Parse(Received("UAS_MASTER_INSERT"))
        Assert.Equal({71, 72, 73}, json("Parts").Select(Function(p) CInt(p("OfflineId"))).ToArray())
        ' The four counts add up to zero only if every part, subject, tool and course subject row
        ' was flagged as sent.
        Assert.Equal(0, CInt(Query("SELECT (SELECT Count(*) FROM USAPartMaster WHERE IsInsertedeSSOnline IS NULL) + (SELECT Count(*) FROM USASubjectMaster WHERE IsInsertedeSSOnline IS NULL) + (SELECT Count(*) FROM USAToolMaster WHERE IsInsertedeSSOnline IS NULL) + (SELECT Count(*) FROM USACourseSubject WHERE IsInsertedeSSOnline IS NULL)").Rows(0)(0)))
        ' After the upload, the grid is empty because no unsent rows remain.
        Assert.Equal(0, frm.dgvToeSSOnlineData.Rows.Count)
        Forms.Menu.mnuUASUploadExams.PerformClick()
        ' Ids above zero leave out the placeholder rows. Only parts that are now on the portal are
        ' offered.
        Dim parts = Forms.frmUASUploadExams.cboPart.Items.Cast(Of DataRowView).Where(Function(r) CLng(r("Id")) > 0).Select(Function(r) CStr(r("Description")))
        Assert.Equal({"Part I Scholastic", "Part II Co-Scholastic"}, parts)
    End Sub

    <Fact>
    Public Sub StateMastersSendOnlyTheTickedRowsThenReupload()
        Forms.Menu.mnuUploadStateDtata.PerformClick()
        Dim frm = Forms.frmStateTabUpload
        frm.btnView.PerformClick()
        ' Eight data rows are listed, not counting the rows marked "*".
        Assert.Equal(8, frm.dgvToeSSOnlineData.Rows.Cast(Of DataGridViewRow).Count(Function(r) CStr(r.Cells(0).Value) <> "*"))
        Assert.Equal({"Select any one of the data"}, Answering(Sub() frm.btnUpload.PerformClick(), PortalPassword))
        ' Only the row whose column 3 reads English is ticked.
        Assert.Equal(1, Ticked(frm.dgvToeSSOnlineData, "English"))
        Answering(Sub() frm.btnUpload.PerformClick(), PortalPassword)
        ' Line breaks are removed so that the match does not depend on how the JSON was formatted.
        Assert.Contains("""Subjects"":[{""Name"":""English""", Received("STATE_MASTER_INSERT").Replace(vbCrLf, "").Replace(vbLf, ""))
        ' Only the subject that was sent is flagged.
        Assert.Equal("English", Query("SELECT Description FROM Subjects WHERE IsInsertedeSSOnline = 'Y'").Rows.Cast(Of DataRow).Single()(0))
        frm.rbtReupload.PerformClick()
        frm.btnView.PerformClick()
        Ticked(frm.dgvToeSSOnlineData)
        ' In Reupload mode, the ticked rows go up as an update, which is checked under
        ' STATE_MASTER_UPDATE.
        Answering(Sub() frm.btnUpload.PerformClick())
        Assert.Contains("English", Received("STATE_MASTER_UPDATE"))
    End Sub
End Class
