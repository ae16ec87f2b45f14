' Writes a fee-schedule JSON file into uploadFolder by printing the text piece by piece, with one
' object per selected student in dgvUploadData and that student's installments inside it. Grid
' rows are read in order, and students for whom studentAvoidedFromFees returns true are skipped.
' When the FEESONLINE_SPLIT_PAYMENT parameter is TRUE, each installment gets a Vendors array built
' from designAmountToPaidSplitQry and the fine payee account; otherwise Vendors is printed empty.
' Commas and brackets between students depend on PrevStudentId and hasRec, so the print order must
' stay as it is. On any exception the file is closed and deleted, and the error is rethrown.
Imports telviLioOnline
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Security.Cryptography
Imports Newtonsoft.Json
Imports System.Net.Mime.MediaTypeNames

Partial Public Class frmFeesUploadData
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The path is built as uploadFolder &amp; strFileName with no separator added, so uploadFolder
    ''' must already end with one. strFileName is not declared here; the Catch block uses it to
    ''' delete the partial file.
    ''' </summary>
    Private Sub generate_Json_feeschedule()
        Dim iCnt As Long
        Dim SubRow As Long
        ' PpRow is never assigned, so it stays 0 and always indexes the first row of dtMerchants,
        ' which holds at most one row because of its TOP 1 query.
        Dim PpRow As Long
        Dim PpRow5 As Long
        ' Starts at 0, meaning no student object is open yet. It later holds Val of the last
        ' written admission number, so a change in this value is what opens a new student object.
        Dim PrevStudentId As Long
        Dim dtPaid As New DataTable
        Dim dtVendors As New DataTable
        Dim dtMerchants As New DataTable
        Dim strQry As String
        Dim strQry1 As String
        Dim strQry2 As String
        Dim StrQryMerchant As String
        Dim Due As Double
        Dim Fine As Double
        Dim InstallAmount As Double
        Dim vVendorAmount As Double
        Dim TotalCount As Integer
        Dim intFileNo As Integer
        Dim TotalFine As Double
        ' Set as soon as any installment is written. The closing brackets after the loop depend on
        ' it.
        Dim hasRec As Boolean = False

        ' Rnd() is in [0, 1), so the suffix is a whole number from 1 to 100000000. For
        ' installation id "12", a name looks like "12_fees_schedule4711.json".
        strFileName = txtInstllationId.Text + "_fees_schedule" & Int((100000000.0 * Rnd()) + 1) & ".json"

        intFileNo = FreeFile()
        ' OpenMode.Output creates the file or overwrites an existing one. Print writes no line
        ' breaks, so the whole JSON ends up on one line.
        FileOpen(intFileNo, uploadFolder & strFileName, OpenMode.Output)
        Try

        Print(intFileNo, "[")
        For iCnt = 0 To dgvUploadData.Rows.Count - 1
            ' Reading stops at the first row with an empty admission number. Any rows after that
            ' gap are ignored, even if they are selected.
            If dgvUploadData.Rows(iCnt).Cells(cxStdAdmissionNo).Value.ToString = "" Then Exit For
            If (dgvUploadData.Rows(iCnt).Cells(cxStdSelect).Value = True) Then
                If Not studentAvoidedFromFees(dgvUploadData.Rows(iCnt).Cells(cxStdAdmissionNo).Value) Then
                    ' The parameter is read again for every selected student, so both branches
                    ' below can appear in one file only if the parameter changes during the run.
                    If getParams("FEESONLINE_SPLIT_PAYMENT", conReg, Nothing) = "TRUE" Then
                        dtPaid = getDataTable(designAmountToPaidQry(dgvUploadData.Rows(iCnt).Cells(cxStdAdmissionNo).Value), conSchool, Nothing)

                        PpRow5 = 0
                        ' TotalFine is reset per student, so the "first installment fine alone"
                        ' rule below applies separately to each student.
                        TotalFine = 0.0
                        Do While PpRow5 < dtPaid.Rows.Count
                            hasRec = True
                            ' A new student object is opened only when the admission number
                            ' differs from the previous one. The "}," closes the previous student,
                            ' whose Installments array was already closed by the "]" printed after
                            ' its loop.
                            If PrevStudentId <> Val(dgvUploadData.Rows(iCnt).Cells(cxStdAdmissionNo).Value) Then
                                If PrevStudentId <> 0 Then
                                    Print(intFileNo, "},")
                                End If
                                Print(intFileNo, "{")
                                ' The id is the installation id text followed directly by the
                                ' admission number, unquoted. For example, "12" and 345 give
                                ' 12345.
                                Print(intFileNo, ("""OfflineStudentId"":" + txtInstllationId.Text) & dgvUploadData.Rows(iCnt).Cells(cxStdAdmissionNo).Value & ",")
                                Print(intFileNo, """Installments"":")
                                Print(intFileNo, "[")
                            End If

                            PrevStudentId = Val(dgvUploadData.Rows(iCnt).Cells(cxStdAdmissionNo).Value)
                            ' A negative due is clamped to 0. For example, -50 is written as
                            ' InstallmentDue 0, and no fine is looked up for it.
                            Due = (dtPaid.Rows(PpRow5)("Due"))
                            If Due < 0 Then
                                Due = 0.0
                            End If

                            Fine = 0.0

                            If chkFine.Checked = True Then
                                ' With this rule on, only the first installment of the student
                                ' with a positive due gets a fine. For dues 500 and 300 and a fine
                                ' of 20, NetDue is 520 and then 300. If getFine returns 0,
                                ' TotalFine stays 0, so the next positive due is checked again.
                                If getParams("CONSIDER_FIRST_INSTALLMENT_FINE_ALONE", conReg, Nothing) = "TRUE" Then
                                    If TotalFine = 0 Then
                                        If Due > 0 Then
                                            Fine = getFine(dtPaid.Rows(PpRow5)("InstallmentId"), dgvUploadData.Rows(iCnt).Cells(cxstdCourseId).Value)
                                            TotalFine = Fine
                                            InstallAmount = Due + Fine
                                        Else
                                            InstallAmount = Due
                                        End If
                                    Else
                                        InstallAmount = Due
                                    End If
                                Else
                                    ' Without the rule, every installment with a positive due gets
                                    ' its own fine from getFine.
                                    If Due > 0 Then
                                        Fine = getFine(dtPaid.Rows(PpRow5)("InstallmentId"), dgvUploadData.Rows(iCnt).Cells(cxstdCourseId).Value)
                                        InstallAmount = Due + Fine
                                    Else
                                        InstallAmount = Due
                                    End If
                                End If
                            Else
                                InstallAmount = Due
                            End If

                            Print(intFileNo, "{")

                            ' A negative installment id keeps its sign at the front. -("12")
                            ' converts the text to -12, so installation "12" and id -7 give -127,
                            ' while id 7 gives 127.
                            If dtPaid.Rows(PpRow5)("InstallmentId") < 0 Then
                                Print(intFileNo, """OfflineInstallmentId"":" & -(txtInstllationId.Text) & Math.Abs(dtPaid.Rows(PpRow5)("InstallmentId")) & ",")
                            Else
                                Print(intFileNo, ("""OfflineInstallmentId"":" + txtInstllationId.Text) & dtPaid.Rows(PpRow5)("InstallmentId") & ",")
                            End If

                            Print(intFileNo, """InstallmentDue"":" + formatToCurrency(Due) + ",")
                            ' Concession fields are always written as null.
                            Print(intFileNo, """ConcessionCaption"":null,")
                            Print(intFileNo, """ConcessionAmount"":null,")
                            Print(intFileNo, """Fine"":" & formatToCurrency(Fine) & ",")

                            ' When the fine box is unchecked, InstallAmount equals Due anyway, so
                            ' both branches give the same value in that case.
                            If chkFine.Checked = True Then
                                Print(intFileNo, """NetDue"":" + formatToCurrency(InstallAmount) + ",")
                            Else
                                Print(intFileNo, """NetDue"":" + formatToCurrency(Due) + ",")
                            End If

                            ' The split query gives this installment's rows per payee account. The
                            ' rows are read below by AccountMerchantCode, SumOfAmount, IFSC and
                            ' accountNo.
                            strQry = designAmountToPaidSplitQry(Val(dgvUploadData.Rows(iCnt).Cells(cxStdAdmissionNo).Value.ToString), dtPaid.Rows(PpRow5)("installmentId"))

                            dtVendors = getDataTable(strQry, Nothing, Nothing)

                            ' TotalCount is the number of distinct merchant codes among the split
                            ' rows. When a fine applies, the codes of fine payee accounts for this
                            ' section or for all sections are added in.
                            If Fine = 0 Then
                                strQry1 = "SELECT AccountMerchantCode From (" & strQry & ") AS QRY1 GROUP BY AccountMerchantCode"
                            Else
                                strQry1 = "SELECT AccountMerchantCode FROM (SELECT AccountMerchantCode From (" & strQry & ") GROUP BY AccountMerchantCode UNION ALL SELECT unAccountMerchant.AccountMerchantCode " & _
                                      " FROM unAccountMerchant INNER JOIN unAccountMerchantFees ON unAccountMerchant.AccountMerchantId = unAccountMerchantFees.AccountMerchantId " & _
                                      " WHERE unAccountMerchantFees.FeesFine = 'Y' and (SectionId Is Null Or SectionId= " & SectionId & ")) AS QRY1 GROUP BY AccountMerchantCode"
                            End If

                            strQry2 = "SELECT QRY1.AccountMerchantCode From (" & strQry1 & ") as QRY1 GROUP BY AccountMerchantCode "
                            StrQryMerchant = "SELECT COUNT(QRY2.AccountMerchantCode) as TOTCOUNT From (" & strQry2 & ") AS QRY2"
                            TotalCount = getDataTable(StrQryMerchant, Nothing, Nothing).Rows(0)("TOTCOUNT")

                            ' This picks one fine payee account, either for this section or for
                            ' all sections (SectionId null). The separate fine entry below throws
                            ' if no such account exists.
                            strQry = "SELECT TOP 1 unAccountMerchantFees.FeesFine, unAccountMerchant.AccountMerchantCode,unAccountMerchant.IFSC,unAccountMerchant.AccountNo" & _
                                  " FROM unAccountMerchant INNER JOIN unAccountMerchantFees ON unAccountMerchant.AccountMerchantId = unAccountMerchantFees.AccountMerchantId" & _
                                  " WHERE unAccountMerchantFees.FeesFine = 'Y' and (SectionId Is Null Or SectionId= " & SectionId & ")"
                            dtMerchants = getDataTable(strQry, Nothing, Nothing)

                            Print(intFileNo, """Vendors"":")
                            Print(intFileNo, "[")

                            ' CheckCount becomes 2 once a vendor row matches the fine account and
                            ' the fine has been added to that vendor's amount. In that case no
                            ' separate fine entry is printed after the loop.
                            Dim CheckCount As Integer = 1

                            SubRow = 0
                            Do While SubRow < dtVendors.Rows.Count
                                Print(intFileNo, "{")

                                ' A vendor whose code differs from the fine account, or any vendor
                                ' when no fine account exists, gets its own split amount only.
                                If dtMerchants.Rows.Count = 0 OrElse dtMerchants.Rows(PpRow)("AccountMerchantCode") <> dtVendors.Rows(SubRow)("AccountMerchantCode") Then
                                    Print(intFileNo, """VendorCode"":""" & dtVendors.Rows(SubRow)("AccountMerchantCode") & """,")
                                    ' uNullNum is applied to SumOfAmount here, but not in the
                                    ' matching branch below.
                                    vVendorAmount = uNullNum(dtVendors.Rows(SubRow)("SumOfAmount"))
                                    Print(intFileNo, """VendorAmount"":" + formatToCurrency(vVendorAmount) + ",")
                                    If Not IsDBNull(dtVendors.Rows(SubRow)("IFSC")) Then
                                        Print(intFileNo, """IFSC"":""" & dtVendors.Rows(SubRow)("IFSC") & """,")
                                    Else
                                        Print(intFileNo, """IFSC"":null,")
                                    End If
                                    If Not IsDBNull(dtVendors.Rows(SubRow)("accountNo")) Then
                                        Print(intFileNo, """AccountNo"":""" & dtVendors.Rows(SubRow)("accountNo") & """,")
                                    Else
                                        Print(intFileNo, """AccountNo"":null,")
                                    End If

                                    Print(intFileNo, """PosMachineCode"":null")

                                Else
                                    Print(intFileNo, """VendorCode"":""" + replaceJson(dtVendors.Rows(SubRow)("AccountMerchantCode")) & """,")
                                    ' The fine is added to the matching vendor's amount. For
                                    ' example, a SumOfAmount of 400 and a Fine of 20 give a
                                    ' VendorAmount of 420.
                                    vVendorAmount = dtVendors.Rows(SubRow)("SumOfAmount") + Fine
                                    Print(intFileNo, """VendorAmount"":" + formatToCurrency(vVendorAmount) + ",")
                                    If Not IsDBNull(dtVendors.Rows(SubRow)("IFSC")) Then
                                        Print(intFileNo, """IFSC"":""" & dtVendors.Rows(SubRow)("IFSC") & """,")
                                    Else
                                        Print(intFileNo, """IFSC"":null,")
                                    End If
                                    If Not IsDBNull(dtVendors.Rows(SubRow)("accountNo")) Then
                                        Print(intFileNo, """AccountNo"":""" & dtVendors.Rows(SubRow)("accountNo") & """,")
                                    Else
                                        Print(intFileNo, """AccountNo"":null,")
                                    End If

                                    Print(intFileNo, """PosMachineCode"":null")
                                    CheckCount = 2
                                End If

                                SubRow = SubRow + 1

                                ' A comma follows a vendor entry while more vendor rows remain.
                                If (dtVendors.Rows.Count > SubRow) Then
                                    Print(intFileNo, "},")

                                ElseIf iCnt >= dtMerchants.Rows.Count - 1 And (Fine > 0 And chkFine.Checked = True) And CheckCount = 1 Then
                                    Print(intFileNo, "},") 'vendorend

                                ElseIf iCnt >= dtMerchants.Rows.Count - 1 And (Fine > 0 And chkFine.Checked = False) And CheckCount = 1 Then
                                    Print(intFileNo, "},") 'vendorend
                                Else
                                    Print(intFileNo, "}") 'vendorend
                                End If

                            Loop


                            ' When no vendor took the fine, the fine is paid to the fine account
                            ' as its own Vendors entry, with the fine as its amount. This also
                            ' happens when dtVendors is empty, and then it is the only entry.
                            If CheckCount = 1 Then
                                If PpRow >= dtMerchants.Rows.Count - 1 And (Fine > 0 And chkFine.Checked = True) Then
                                    Print(intFileNo, "{")
                                    Print(intFileNo, """VendorCode"":""" + replaceJson(dtMerchants.Rows(PpRow)("AccountMerchantCode")) & """,")
                                    Print(intFileNo, """VendorAmount"":" + formatToCurrency(Fine) + ",")
                                    If Not IsDBNull(dtMerchants.Rows(PpRow)("IFSC")) Then
                                        Print(intFileNo, """IFSC"":""" & dtMerchants.Rows(PpRow)("IFSC") & """,")
                                    Else
                                        Print(intFileNo, """IFSC"":null,")
                                    End If
                                    If Not IsDBNull(dtMerchants.Rows(PpRow)("accountNo")) Then
                                        Print(intFileNo, """AccountNo"":""" & dtMerchants.Rows(PpRow)("accountNo") & """,")
                                    Else
                                        Print(intFileNo, """AccountNo"":null,")
                                    End If

                                    Print(intFileNo, """PosMachineCode"":null")

                                    ' With the single fine row, PpRow 0 is less than Count 1, so
                                    ' this entry closes without a comma as the last element of
                                    ' Vendors.
                                    If PpRow < dtMerchants.Rows.Count Then
                                        Print(intFileNo, "}") 'vendorend
                                    Else
                                        Print(intFileNo, "},") 'vendorend
                                    End If
                                End If
                            End If

                            ' This closes Vendors. The installment object then gets a comma only
                            ' if more installments of this student follow.
                            Print(intFileNo, "]") 'Vendors end
                            PpRow5 = PpRow5 + 1

                            If dtPaid.Rows.Count > PpRow5 Then
                                Print(intFileNo, "},")
                            Else
                                Print(intFileNo, "}")
                            End If
                        Loop

                    Else
                        TotalFine = 0.0
                        ' This branch passes the admission number through Val and uses no
                        ' connection. The split branch passes the raw cell value with conSchool.
                        dtPaid = getDataTable(designAmountToPaidQry(Val(dgvUploadData.Rows(iCnt).Cells(cxStdAdmissionNo).Value)), Nothing, Nothing)

                        PpRow5 = 0
                        Do While PpRow5 < dtPaid.Rows.Count
                            hasRec = True
                            If PrevStudentId <> Val(dgvUploadData.Rows(iCnt).Cells(cxStdAdmissionNo).Value) Then
                                If PrevStudentId <> 0 Then
                                    Print(intFileNo, "},")
                                End If
                                Print(intFileNo, "{")
                                Print(intFileNo, ("""OfflineStudentId"":" + txtInstllationId.Text) & dgvUploadData.Rows(iCnt).Cells(cxStdAdmissionNo).Value & ",")
                                Print(intFileNo, """Installments"":")
                                Print(intFileNo, "[")
                            End If

                            PrevStudentId = Val(dgvUploadData.Rows(iCnt).Cells(cxStdAdmissionNo).Value)
                            Due = (dtPaid.Rows(PpRow5)("Due"))

                            If Due < 0 Then
                                Due = 0.0
                            End If

                            Fine = 0.0
                            ' InstallAmount is reset here, so a value left from an earlier student
                            ' cannot leak into this student's NetDue.
                            InstallAmount = 0.0

                            If chkFine.Checked = True Then
                                If getParams("CONSIDER_FIRST_INSTALLMENT_FINE_ALONE", conReg, Nothing) = "TRUE" Then
                                    If TotalFine = 0 Then
                                        If Due > 0 Then
                                            Fine = getFine(dtPaid.Rows(PpRow5)("InstallmentId"), dgvUploadData.Rows(iCnt).Cells(cxstdCourseId).Value)
                                            TotalFine = Fine
                                            InstallAmount = Due + Fine
                                        Else
                                            InstallAmount = Due
                                        End If
                                    Else
                                        InstallAmount = Due
                                    End If
                                Else
                                    If Due > 0 Then
                                        Fine = getFine(dtPaid.Rows(PpRow5)("InstallmentId"), dgvUploadData.Rows(iCnt).Cells(cxstdCourseId).Value)
                                        InstallAmount = Due + Fine
                                    Else
                                        InstallAmount = Due
                                    End If
                                End If
                            Else
                                InstallAmount = Due
                            End If

                            Print(intFileNo, "{")

                            If dtPaid.Rows(PpRow5)("InstallmentId") < 0 Then
                                Print(intFileNo, """OfflineInstallmentId"":" & -(txtInstllationId.Text) & Math.Abs(dtPaid.Rows(PpRow5)("InstallmentId")) & ",")
                            Else
                                ' Math.Abs leaves a positive id unchanged, so this gives the same
                                ' text as the split branch.
                                Print(intFileNo, ("""OfflineInstallmentId"":" + txtInstllationId.Text) & Math.Abs(dtPaid.Rows(PpRow5)("InstallmentId")) & ",")
                            End If

                            Print(intFileNo, """InstallmentDue"":" + formatToCurrency(Due) + ",")
                            Print(intFileNo, """ConcessionCaption"":null,")
                            Print(intFileNo, """ConcessionAmount"":null,")
                            Print(intFileNo, """Fine"":" & formatToCurrency(Fine) & ",")
                            Print(intFileNo, """NetDue"":" + formatToCurrency(InstallAmount) + ",")
                            ' Without split payment, Vendors is always an empty array.
                            Print(intFileNo, """Vendors"":")
                            Print(intFileNo, "[")
                            Print(intFileNo, "]")

                            PpRow5 = PpRow5 + 1
                            If dtPaid.Rows.Count > PpRow5 Then
                                Print(intFileNo, "},")
                            Else
                                Print(intFileNo, "}")
                            End If
                        Loop
                    End If

                    ' This closes the Installments array only for a student who got at least one
                    ' installment. A student with no rows prints nothing at all, neither header
                    ' nor brackets.
                    If PrevStudentId <> 0 And dtPaid.Rows.Count > 0 Then
                        Print(intFileNo, "]") 'Installments End
                    End If
                End If
            End If
        Next
        ' If nothing was written, the file becomes just "[]". PrevStudentId is set only where
        ' hasRec is set, so both conditions hold together.
        If PrevStudentId = 0 And hasRec = False Then
            Print(intFileNo, "]")
        End If
        If hasRec = True Then
            ' The last student object is never closed inside the loop, so it is closed here before
            ' the outer array.
            Print(intFileNo, "}")
            Print(intFileNo, "]")
        End If
        FileClose(intFileNo)
        Catch
            FileClose(intFileNo)
            ' The partly written file is removed so that no broken JSON is left in uploadFolder.
            ' Throw with no argument rethrows the original exception to the caller.
            Kill(uploadFolder & strFileName)
            Throw
        End Try
    End Sub

End Class
