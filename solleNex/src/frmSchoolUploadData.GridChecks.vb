' Keeps the form's select-all check boxes in step with single ticks, tests whether any students
' match the chosen upload mode, and escapes text for JSON. The grid handler counts eligible and
' ticked rows to set headerchkBox. The list handler sets chkCustomSelectAll from the new state of
' every item. isStudentsUploded builds one query from the upload mode, course and division, and
' returns True when it returns any row.
Imports System.Data.OleDb
Partial Public Class frmSchoolUploadData
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' datagrid cell check box selection
    ''' </summary>
    Private Sub dgvToeSSOnlineData_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgvToeSSOnlineData.CellContentClick

        If TypeOf Me.dgvToeSSOnlineData.CurrentCell.OwningColumn Is System.Windows.Forms.DataGridViewCheckBoxColumn Then

            Dim cell As DataGridViewCheckBoxCell = dgvToeSSOnlineData.CurrentCell
            ' cnt counts ticked rows other than the clicked one, and total counts rows that can be
            ' ticked, the clicked row included.
            Dim cnt As Long = 0
            Dim total As Long = 0
            For Each row As DataGridViewRow In dgvToeSSOnlineData.Rows
                ' Only rows with a value in column 1 can be ticked, as in HeaderCheckBox_Clicked.
                If CStr(row.Cells(1).Value) <> "" Then total = total + 1
                ' The clicked row is skipped because its stored value is still the old one, and
                ' its new state is read from EditingCellFormattedValue below.
                If row.Index <> cell.RowIndex AndAlso True.Equals(row.Cells(cell.ColumnIndex).Value) Then
                    cnt = cnt + 1
                End If
            Next

            If cell.EditingCellValueChanged Then

                ' Unticking any row clears the header box. The decrement of cnt does not change
                ' the result.
                If cell.EditingCellFormattedValue = False Then

                    headerchkBox.Checked = False
                    cnt = cnt - 1
                Else

                    cnt = cnt + 1
                    ' With 5 eligible rows and 4 others ticked, ticking the fifth gives cnt 5,
                    ' which equals total, so the header box is checked.
                    If cnt = total Then
                        headerchkBox.Checked = True
                    Else
                        headerchkBox.Checked = False
                    End If


                End If


            End If
        End If

    End Sub

    ''' <summary>
    ''' List item check box change event
    ''' </summary>
    Private Sub lstCustom_ItemCheck(sender As Object, e As ItemCheckEventArgs) Handles lstCustom.ItemCheck

        Try

            ' ItemCheck runs before the item changes, so the clicked item is judged by e.NewValue
            ' and the others by their current Checked value.
            For i As Integer = 0 To lstCustom.Items.Count - 1
                If i = e.Index Then
                    If e.NewValue = CheckState.Unchecked Then
                        chkLod = 1
                        chkCustomSelectAll.Checked = False
                        chkLod = 0
                        Exit Sub
                    End If
                Else
                    If lstCustom.Items(i).Checked = False Then
                        chkLod = 1
                        chkCustomSelectAll.Checked = False
                        chkLod = 0
                        Exit Sub
                    End If
                End If
            Next
            chkCustomSelectAll.Checked = True
            chkLod = 0
        Catch ex As Exception
            errorTrap(ex.Message, "Item")
        End Try


    End Sub

    ''' <summary>
    ''' Pupils status data is to be uploaded or re uploaded
    ''' </summary>
    Private Function isStudentsUploded() As Boolean

        Dim oleDbCmd As New OleDbCommand
        Dim oleDbRdr As OleDbDataReader
        Dim strCmd As String

        ' getDivisionId runs before cboDivision.Tag is read.
        getDivisionId()

        Dim bolRec As Boolean = False

        strDivisionId = cboDivision.Tag

        ' An empty division id returns False with no query.
        If strDivisionId <> "" Then

            ' A new upload looks for students with no IsInsertedTELVILIOOnline value. A re-upload looks
            ' for students that have one. Both skip rows whose TerminationStatus is not 0.
            If rbtNewUpload.Checked = True Then
                ' A course choice of gCnstAll adds no course filter. gCnstCustom uses the id list
                ' in cboCourse.Tag, and any other value matches one CourseId.
                If cboCourse.SelectedValue <> gCnstAll Then

                    If cboCourse.SelectedValue = gCnstCustom Then

                        strCmd = "SELECT AdmissionNo FROM Students WHERE " &
                        "CourseId IN (" & cboCourse.Tag & ") AND " &
                        "" & "DivisionID IN (" & strDivisionId & ") " &
                        "AND IsInsertedTELVILIOOnline Is Null AND TerminationStatus = 0"

                    Else
                        strCmd = "SELECT AdmissionNo FROM Students WHERE " &
                        "CourseId =" & cboCourse.SelectedValue & " AND " &
                        "DivisionID IN (" & strDivisionId & ") " &
                        "AND IsInsertedTELVILIOOnline Is Null AND TerminationStatus = 0"
                    End If

                Else
                    strCmd = "SELECT AdmissionNo FROM Students WHERE " &
                    "DivisionId IN (" & strDivisionId & ") AND " &
                    "IsInsertedTELVILIOOnline Is Null AND TerminationStatus = 0"
                End If

            End If

            If rbtReupload.Checked = True Then
                If cboCourse.SelectedValue <> gCnstAll Then

                    If cboCourse.SelectedValue = gCnstCustom Then

                        strCmd = "SELECT AdmissionNo FROM Students WHERE " &
                        "CourseId IN (" & cboCourse.Tag & ") AND " &
                        "" & "DivisionID IN (" & strDivisionId & ") " &
                        "AND IsInsertedTELVILIOOnline Is Not Null AND TerminationStatus = 0"

                    Else
                        strCmd = "SELECT AdmissionNo FROM Students WHERE " &
                        "CourseId =" & cboCourse.SelectedValue & " AND " &
                        "DivisionID IN (" & strDivisionId & ") " &
                        "AND IsInsertedTELVILIOOnline Is Not Null AND TerminationStatus = 0"
                    End If

                Else
                    strCmd = "SELECT AdmissionNo FROM Students WHERE " &
                    "DivisionId IN (" & strDivisionId & ") AND " &
                    "IsInsertedTELVILIOOnline Is Not Null AND TerminationStatus = 0"
                End If

            End If

            oleDbCmd = New OleDbCommand(strCmd, conSchool)
            oleDbRdr = oleDbCmd.ExecuteReader
            ' The loop ends at the first row, so the result only shows whether a match exists, not
            ' how many.
            While oleDbRdr.Read
                bolRec = True
                Exit While
            End While

            oleDbRdr.Close()
        Else
            bolRec = False
        End If

        Return bolRec

    End Function


    ''' <summary>
    ''' Replace any \ or " occurences
    ''' </summary>
    Private Function replaceSortOrderJson(ByVal strInput As String) As String

        Dim strResult As String

        ' Backslashes are doubled before quotes are escaped, so the backslashes added before
        ' quotes are not doubled. For example, a"b\c becomes a\"b\\c.
        strResult = Replace(strInput, "\", "\\", 1, -1, CompareMethod.Binary)
        strResult = Replace(strResult, Chr(34), "\" & Chr(34), 1, -1, CompareMethod.Binary)

        ' Empty input returns "0", since the number 0 is converted when it is stored in the
        ' String.
        If strInput = "" Then
            strResult = 0
        End If

        Return strResult

    End Function

End Class
