' Checks whether a fees upload can go ahead and writes the master data as JSON.
' isValidBBPSUploadable applies only when the BBPS parameter is "TRUE" and the masters option is
' chosen. It rejects fee or bus installments that lack a due date or a collection start date.
' isSelected confirms that, outside masters mode, at least one student row is ticked.
' generate_Json_Masters walks dgvUploadData once, writing a JSON array with one object per run of
' rows that share a master key, each holding a named array of installment records. The methods
' share the form fields strQry, cmd and strFileName.
Partial Public Class frmFeesUploadData
    Inherits System.Windows.Forms.Form

    Private Function isValidBBPSUploadable() As Boolean
        ' valid decides the return value; the bus check below runs only while it is still True, so
        ' at most one error message is shown.
        Dim valid As Boolean = True
        If getParams("BBPS", conReg, Nothing) = "TRUE" And rbtMasters.Checked = True Then
            ' Any row returned means an installment is missing a date; rows with InstallmentId
            ' -999 are ignored.
            strQry = "SELECT 1 FROM unInstallmentMaster WHERE InstallmentId<>-999 AND (DueDate IS NULL OR ColStartDate IS NULL)"
            cmd = New OleDb.OleDbCommand(strQry, conSchool)
            If IsDBNull(cmd.ExecuteScalar()) = False And IsNothing(cmd.ExecuteScalar()) = False Then
                valid = False
                uMsgE("Set collection start Date and due date properly for fees installments")
                isValidBBPSUploadable = False
            Else
                valid = True
                isValidBBPSUploadable = True
            End If
        End If

        ' Repeats the same check for bus months, but only when the fee installments passed.
        If getParams("BBPS", conReg, Nothing) = "TRUE" And rbtMasters.Checked = True And valid = True Then
            strQry = "SELECT 1 FROM unBusMonths WHERE MonthId<>-999 AND (DueDate IS NULL OR ColStartDate IS NULL)"
            cmd = New OleDb.OleDbCommand(strQry, conSchool)
            If IsDBNull(cmd.ExecuteScalar()) = False And IsNothing(cmd.ExecuteScalar()) = False Then
                valid = False
                uMsgE("Set collection start Date and due date properly for bus installments")
                isValidBBPSUploadable = False
            Else
                valid = True
                isValidBBPSUploadable = True
            End If
        End If

        If valid Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Returns True only in masters mode or when a ticked row is found; if the loop finishes
    ''' without one, the function falls through to Boolean's default, False.
    ''' </summary>
    Private Function isSelected() As Boolean
        Dim dg = dgvUploadData
        If rbtMasters.Checked = False Then
            For i As Int64 = 0 To dg.Rows.Count - 1
                ' A blank admission number marks the end of the filled rows, so nothing below it
                ' is checked.
                If dg.Rows(i).Cells(cxStdAdmissionNo).Value.ToString = "" Then
                    Exit For
                Else
                    If dg.Rows(i).Cells(cxStdSelect).Value = True Then Return True
                End If
            Next
        Else
            Return True
        End If
    End Function

#Region "JSON"

    Private Sub generate_Json_Masters()
        ' Appends a random integer between 1 and 100000000 to the installation id to form the file
        ' name.
        strFileName = txtInstllationId.Text & "_master" & Int(1E8 * Rnd() + 1) & ".json"
        Dim LineNumber As Long
        Dim Masters As String
        ' FreeFile gives an unused handle, and the Finally block closes it even if writing fails.
        Dim hFile As Integer = FreeFile()
        FileOpen(hFile, uploadFolder + strFileName, OpenMode.Output)
        Try

        Print(hFile, "[")
        With dgvUploadData
            For LineNumber = 0 To .Rows.Count - 1
                ' A blank master id ends the export; rows whose id is "*" are skipped.
                If .Rows(LineNumber).Cells(cxMasterId).Value.ToString = "" Then Exit For

                If .Rows(LineNumber).Cells(cxMasterId).Value.ToString = "*" Then Continue For
                ' Rows must be ordered by master key; each change of key opens a new group object.
                ' For example, keys Fees, Fees, Bus give two groups, not three.
                If Masters <> .Rows(LineNumber).Cells(cxMasterKey).Value.ToString Then
                    ' Before the new group starts, this closes the previous row's object, that
                    ' group's array and the group's object.
                    If Masters <> "" Then
                        Print(hFile, "}")
                        Print(hFile, "]")
                        Print(hFile, "},")
                    End If
                    Masters = .Rows(LineNumber).Cells(cxMasterKey).Value.ToString
                    Print(hFile, "{")
                    Print(hFile, """" & Masters & """:[")
                Else
                    ' For a second or later row in the same group, this closes the previous row's
                    ' object, so every record but the last ends with "},".
                    Print(hFile, "},")
                End If
                If Masters = "FeesInstallments" Then
                    Print(hFile, "{")
                    ' The id is built by joining strings. With installation 12 and master id 5 the
                    ' result is 125. A negative master id -3 gives -12 followed by 3, which is
                    ' -123, when the helpers return the number unchanged.
                    If CDbl(.Rows(LineNumber).Cells(cxMasterId).Value.ToString) < 0 Then
                        Print(hFile, """OfflineInsallmentId"":" & -CDbl(txtInstllationId.Text) & Math.Abs(uNullNum(replaceJson(.Rows(LineNumber).Cells(cxMasterId).Value.ToString))) & ",")
                    Else
                        Print(hFile, """OfflineInsallmentId"":" & txtInstllationId.Text & replaceJson(.Rows(LineNumber).Cells(cxMasterId).Value.ToString) & ",")
                    End If
                    Print(hFile, """InstallmentName"":""" & replaceJson(.Rows(LineNumber).Cells(cxInstallmentName).Value.ToString) & """,")
                    Print(hFile, """InstallmentOrder"":" & replaceJson(.Rows(LineNumber).Cells(cxInstallmentOrder).Value.ToString & ","))

                    ' An empty date cell is written as JSON null, and any other value is written
                    ' as yyyy-MM-dd.
                    If .Rows(LineNumber).Cells(cxStartDate).Value.ToString = "" Then
                        Print(hFile, """StartDate"":null,")
                    Else
                        Print(hFile, """StartDate"":""" & CDate(.Rows(LineNumber).Cells(cxStartDate).Value).ToString("yyyy-MM-dd") & """,")
                    End If
                    If .Rows(LineNumber).Cells(cxDueDate).Value.ToString = "" Then
                        Print(hFile, """DueDate"":null")
                    Else
                        Print(hFile, """DueDate"":""" & CDate(.Rows(LineNumber).Cells(cxDueDate).Value).ToString("yyyy-MM-dd") & """")
                    End If
                End If
                ' Bus installments use the same record layout and id scheme as fee installments.
                If Masters = "BusInstallments" Then
                    Print(hFile, "{")
                    If CDbl(.Rows(LineNumber).Cells(cxMasterId).Value.ToString) < 0 Then
                        Print(hFile, """OfflineInsallmentId"":" & -CDbl(txtInstllationId.Text) & Math.Abs(uNullNum(replaceJson(.Rows(LineNumber).Cells(cxMasterId).Value.ToString))) & ",")
                    Else
                        Print(hFile, """OfflineInsallmentId"":" & txtInstllationId.Text & replaceJson(.Rows(LineNumber).Cells(cxMasterId).Value.ToString) & ",")
                    End If
                    Print(hFile, """InstallmentName"":""" & replaceJson(.Rows(LineNumber).Cells(cxInstallmentName).Value.ToString) & """,")
                    Print(hFile, """InstallmentOrder"":" & replaceJson(.Rows(LineNumber).Cells(cxInstallmentOrder).Value.ToString & ","))
                    If .Rows(LineNumber).Cells(cxStartDate).Value.ToString = "" Then
                        Print(hFile, """StartDate"":null,")
                    Else
                        Print(hFile, """StartDate"":""" & CDate(.Rows(LineNumber).Cells(cxStartDate).Value).ToString("yyyy-MM-dd") & """,")
                    End If
                    If .Rows(LineNumber).Cells(cxDueDate).Value.ToString = "" Then
                        Print(hFile, """DueDate"":null")
                    Else
                        Print(hFile, """DueDate"":""" & CDate(.Rows(LineNumber).Cells(cxDueDate).Value).ToString("yyyy-MM-dd") & """")
                    End If
                End If
            Next
        End With
        ' Closes the last record, its array, its group object and the outer array, which assumes
        ' that at least one group was opened.
        Print(hFile, "}")
        Print(hFile, "]")
        Print(hFile, "}")
        Print(hFile, "]")
        Finally
            FileClose(hFile)
        End Try
    End Sub
#End Region

End Class
