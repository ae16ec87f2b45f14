' Writes the bus-fee installments of the students selected in dgvUploadData to a JSON array in a
' randomly named file under uploadFolder, emitting every bracket, comma and field with a separate
' Print call. For each selected row it finds the student's bus stop and builds the installment
' query with busFeesToPay. It then writes one student object whose Installments array holds the
' due, fine and net amounts of each installment. When the FEESONLINE_SPLIT_PAYMENT parameter is
' TRUE, each installment also lists the merchant accounts (Vendors) that receive the fee and the
' fine; otherwise Vendors stays empty. Commas and closing braces depend on admnNo and recordfound,
' which carry state from row to row, so the order of the Print calls must be kept.
Imports System.Data.OleDb
Imports System.IO
Imports telviLioOnline
Imports Newtonsoft.Json

Partial Public Class frmFeesUploadData
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads txtInstllationId, chkFine, uploadFolder and the conReg parameters as well as the grid,
    ''' so these must be set before it is called.
    ''' </summary>
    Private Sub generate_Json_busschedule()
        ' Admission number of the student whose object is currently open; 0 (Nothing for a Long)
        ' means none yet, and it decides whether a new student must be preceded by "}," and how
        ' the file ends.
        Dim admnNo As Long
        Dim i As Long
        ' row is never assigned in this method, so it stays 0 and BusStopId is always taken from
        ' the first filtered bus-stop row of the student.
        Dim row As Long
        Dim strSql As String
        Dim tblAdmnss As New DataTable
        Dim tblFullInstalls As New DataTable
        Dim tblBusFees As New DataTable
        Dim tblFinePayable As New DataTable
        ' Challanrecord is the amount already paid on the current installment, clamped below to
        ' the installment amount.
        Dim Challanrecord As Double
        Dim InstallmentTot As Double
        Dim installmentNet As Double
        ' installmentAmount keeps the unpaid amount before any fine, used for InstallmentDue and
        ' the fee vendor when the Due column is not positive.
        Dim installmentAmount As Double
        ' vehicleCount stays 1 while a separate fine vendor may still be needed and becomes 2 once
        ' the fee merchant also takes the fine; totvehicle indexes tblBusFees, and busvehicle
        ' indexes tblFinePayable but is not assigned here, so it is 0.
        Dim vehicleCount As Integer
        Dim busvehicle As Integer
        Dim totvehicle As Integer
        Dim InstlmentFineRcd As Double
        Dim InstalmentFine As Double

        'open text file 
        strFileName = txtInstllationId.Text + "_bus_schedule" + CStr(Int(100000000.0 * Rnd() + 1)) + ".json"

        ' FreeFile gives an unused file number for the FileOpen/Print/FileClose functions;
        ' OpenMode.Output truncates a file of the same name, and Rnd in [0,1) makes the name
        ' suffix a number from 1 to 100000000.
        Dim fnum As Integer = FreeFile()
        FileOpen(fnum, uploadFolder & strFileName, OpenMode.Output, OpenAccess.Default)
        Try
        ' Opens the outer array; every path below closes it, either with a bare "]" when nothing
        ' was written or with "}" and "]" after the last student.
        Print(fnum, "[")
        Dim recordfound As Boolean = False
        With dgvUploadData
            For i = 0 To .Rows.Count - 1

                ' Kept as text because it is spliced into the DataView filter and, through Val,
                ' into the section query.
                Dim administionNo As String = .Rows(i).Cells(cxStdAdmissionNo).Value.ToString()
                ' The query has no WHERE clause, so it returns the bus assignment of every student
                ' and is run again for each grid row; the restriction to this student happens in
                ' the DataView filter below.
                strSql = "SELECT unStopMaster.StopName, unBusMaster.BusName, unBusStop.Amount, " &
                    " unStudentBusStop.BusStopId , unStudentBusStop.AdmissionNo FROM unBusMaster INNER JOIN (unStopMaster INNER JOIN  (unBusStop INNER JOIN unStudentBusStop ON unBusStop.BusStopId =  unStudentBusStop.BusStopId) ON unStopMaster.StopId = unBusStop.StopId) ON  unBusMaster.BusId = unBusStop.BusId "
                ' tblAdmnss is replaced by the filtered copy further down, which is why the full
                ' table is fetched anew on every pass.
                tblAdmnss = getDataTable(strSql)
                ' A blank admission number ends the whole export, so selected rows below it are
                ' not written.
                If .Rows(i).Cells(cxStdAdmissionNo).Value.ToString() = "" Then
                    Exit For
                End If

                If dgvUploadData.Rows(i).Cells(cxStdSelect).Value = True Then
                    Dim dv As DataView = tblAdmnss.DefaultView
                    ' The admission number is inserted unquoted, so the filter compares it
                    ' numerically; a student with no bus-stop assignment gets an empty table and
                    ' is skipped without output.
                    dv.RowFilter = "AdmissionNo=" & administionNo
                    tblAdmnss = dv.ToTable()
                    If tblAdmnss.Rows.Count > 0 Then
                        ' Students excluded from fees are skipped before anything is printed, so
                        ' no empty object is left for them.
                        If studentAvoidedFromFees(Val(.Rows(i).Cells(cxStdAdmissionNo).Value)) Then
                            Continue For
                        End If
                        ' Read for each student; TRUE gives per-installment vendor lists, and any
                        ' other value takes the Else branch with empty Vendors arrays.
                        If getParams("FEESONLINE_SPLIT_PAYMENT", conReg) = "TRUE" Then
                            ' Holds the fine stored by the first-installment-only rule; it is
                            ' reset for each student, and it stays 0 until getBusFine returns a
                            ' non-zero fine.
                            Dim InstallmentParcialAmount As Double = 0

                            ' busFeesToPay returns SQL text, not data; the rows it selects must
                            ' provide Paid, Amount, Due and MonthId, which the loop reads.
                            strSql = busFeesToPay(.Rows(i).Cells(cxStdAdmissionNo).Value, tblAdmnss.Rows(row).Item("BusStopId"))
                            tblFullInstalls = getDataTable(strSql)

                            Dim r As Long = 0
                            InstallmentTot = 0
                            installmentNet = 0

                            ' Writes one installment object per row; the student header is written
                            ' only when the first row arrives, so a student with no rows prints
                            ' nothing.
                            Do Until r >= tblFullInstalls.Rows.Count
                                recordfound = True
                                ' A new student is starting: if one is already open (admnNo
                                ' non-zero), its object is closed with "}," first, its
                                ' Installments array having been closed by the "]" after the
                                ' previous loop.
                                If admnNo <> (Val(.Rows(i).Cells(cxStdAdmissionNo).Value)) Then
                                    If admnNo <> Nothing Then
                                        Print(fnum, "},")
                                    End If
                                    Print(fnum, "{")
                                    ' The installation id text is followed directly by the
                                    ' admission number and written as an unquoted JSON number;
                                    ' installation 12 and admission 501 give 12501.
                                    Print(fnum, """OfflineStudentId""" & ":" & txtInstllationId.Text & .Rows(i).Cells(cxStdAdmissionNo).Value & ",")
                                    Print(fnum, """Installments""" & ":")
                                    Print(fnum, "[")
                                End If

                                ' Set on every row, so later rows of the same student skip the
                                ' header above.
                                admnNo = (Val(.Rows(i).Cells(cxStdAdmissionNo).Value))
                                Challanrecord = tblFullInstalls.Rows(r).Item("Paid")
                                InstallmentTot = tblFullInstalls.Rows(r).Item("Amount")

                                ' Overpayment is clamped so the unpaid amount never drops below
                                ' zero: Amount 1000 with Paid 1200 gives net 0, and no fine is
                                ' fetched.
                                If Challanrecord > InstallmentTot Then
                                    Challanrecord = InstallmentTot
                                End If
                                InstalmentFine = 0
                                ' Example: Amount 1000 and Paid 400 give net 600; with a fine of
                                ' 50 from getBusFine, NetDue becomes 650 while installmentAmount
                                ' stays 600.
                                installmentNet = InstallmentTot - Challanrecord
                                installmentAmount = installmentNet
                                If chkFine.Checked Then
                                    InstlmentFineRcd = installmentNet
                                    ' With this parameter TRUE a fine is fetched only until a
                                    ' non-zero one has been stored, so later overdue installments
                                    ' of the same student carry no fine; a fine of 0 lets the next
                                    ' installment try again.
                                    If getParams("CONSIDER_FIRST_INSTALLMENT_FINE_ALONE", conReg) = "TRUE" Then
                                        If InstallmentParcialAmount = 0 Then
                                            If installmentNet > 0 Then
                                                InstalmentFine = getBusFine(tblFullInstalls.Rows(r).Item("MonthId"), .Rows(i).Cells(cxstdCourseId).Value)
                                                InstallmentParcialAmount = InstalmentFine
                                                installmentNet = InstallmentTot - Challanrecord + InstalmentFine
                                            End If
                                        End If
                                    Else
                                        ' Otherwise every installment with an unpaid amount gets
                                        ' its own fine from getBusFine for its MonthId and the
                                        ' student's course.
                                        If installmentNet > 0 Then
                                            InstalmentFine = getBusFine(tblFullInstalls.Rows(r).Item("MonthId"), .Rows(i).Cells(cxstdCourseId).Value)
                                            installmentNet = InstallmentTot - Challanrecord + InstalmentFine
                                        End If
                                    End If

                                End If

                                Print(fnum, "{")
                                ' The unary minus converts the installation id text to a number,
                                ' and the absolute month value is appended: installation 12 with
                                ' MonthId -3 gives -123, and MonthId 4 gives 124.
                                If tblFullInstalls.Rows(r).Item("MonthId") < 0 Then
                                    Print(fnum, """OfflineInstallmentId""" & ":" & -txtInstllationId.Text & Math.Abs(tblFullInstalls.Rows(r).Item("MonthId")) & ",")
                                Else
                                    Print(fnum, """OfflineInstallmentId""" & ":" & txtInstllationId.Text & tblFullInstalls.Rows(r).Item("MonthId") & ",")
                                End If

                                ' Prefers the query's Due column and falls back to the unpaid
                                ' amount before fine when Due is zero or negative.
                                If tblFullInstalls.Rows(r).Item("Due") > 0 Then
                                    Print(fnum, """InstallmentDue""" & ":" & formatToCurrency(tblFullInstalls.Rows(r).Item("Due")) & ",")
                                Else
                                    Print(fnum, """InstallmentDue""" & ":" & formatToCurrency(installmentAmount) & ",")
                                End If
                                ' Fine is 0 when chkFine is unchecked or no fine applied; NetDue
                                ' already includes the fine.
                                Print(fnum, """Fine""" & ":" & formatToCurrency(InstalmentFine) & ",")
                                Print(fnum, """NetDue""" & ":" & formatToCurrency(installmentNet) & ",")

                                ' Vendors are listed only for a net that is not negative; the
                                ' SectionId of the student's course chooses which merchant
                                ' accounts apply.
                                If installmentNet >= 0 Then
                                    'create vendor master
                                    strSql = "SELECT  DISTINCT   Courses.SectionID
                                            FROM  Students INNER JOIN
                                            Courses ON Students.CourseID = Courses.CourseID  Where AdmissionNo=" & Val(administionNo)
                                    Dim tblUnregStudSect As New DataTable
                                    tblUnregStudSect = getDataTable(strSql)
                                    ' Rows(0) is read without a count check, so a student with no
                                    ' course row raises an error, which the Catch turns into a
                                    ' deleted file.
                                    SectionId = tblUnregStudSect.Rows(0)("SectionId")

                                    ' TOP 1 limits the fee merchant table to one row; merchants
                                    ' with a null SectionId match every section.
                                    Dim strSql1 As String = "SELECT TOP 1 unAccountMerchantFees.BusFees, unAccountMerchant.AccountMerchantCode,unAccountMerchant.IFSC,unAccountMerchant.AccountNo FROM unAccountMerchant INNER JOIN unAccountMerchantFees ON unAccountMerchant.AccountMerchantId = unAccountMerchantFees.AccountMerchantId WHERE unAccountMerchantFees.BusFees = 'Y' And (SectionId Is Null or SectionId=" & SectionId & ")"
                                    tblBusFees = getDataTable(strSql1)
                                    ' The fine merchant is found the same way with BusFine = 'Y';
                                    ' when it has the same code as the fee merchant, the fee
                                    ' vendor receives the whole net amount.
                                    Dim strSqlfn As String = "SELECT TOP 1 unAccountMerchantFees.BusFine, unAccountMerchant.AccountMerchantCode,unAccountMerchant.IFSC,unAccountMerchant.AccountNo FROM unAccountMerchant INNER JOIN unAccountMerchantFees ON unAccountMerchant.AccountMerchantId = unAccountMerchantFees.AccountMerchantId WHERE unAccountMerchantFees.BusFine = 'Y' And (SectionId Is Null or SectionId=" & SectionId & ")"
                                    tblFinePayable = getDataTable(strSqlfn)
                                    If InstalmentFine = 0 Then
                                        strSql1 = "SELECT unAccountMerchant.AccountMerchantId FROM unAccountMerchant INNER JOIN unAccountMerchantFees ON unAccountMerchant.AccountMerchantId = unAccountMerchantFees.AccountMerchantId WHERE unAccountMerchantFees.BusFees = 'Y' And (SectionId Is Null or SectionId=" & SectionId & ")"
                                    Else
                                        strSql1 = "SELECT AccountMerchantId FROM(SELECT unAccountMerchant.AccountMerchantId FROM unAccountMerchant INNER JOIN unAccountMerchantFees ON unAccountMerchant.AccountMerchantId = unAccountMerchantFees.AccountMerchantId WHERE unAccountMerchantFees.BusFees = 'Y' And (SectionId Is Null or SectionId=" & SectionId & " ) UNION ALL SELECT unAccountMerchant.AccountMerchantId FROM unAccountMerchant INNER JOIN unAccountMerchantFees ON unAccountMerchant.AccountMerchantId = unAccountMerchantFees.AccountMerchantId WHERE unAccountMerchantFees.BusFine = 'Y' And (SectionId Is Null or SectionId=" & SectionId & ")) AS QR1 GROUP BY AccountMerchantId"
                                    End If
                                    Dim stSql As String = "SELECT COUNT(AccountMerchantId) as TOTCOUNT From (" & strSql1 & ")"
                                    Dim totrows As Integer = getDataTable(stSql).Rows(0)("TOTCOUNT")

                                    Print(fnum, """Vendors""" & ":")
                                    Print(fnum, "[")

                                    vehicleCount = 1
                                    totvehicle = 0

                                    ' Because tblBusFees holds at most one row, this writes at
                                    ' most one fee vendor; with no fee merchant, Vendors can hold
                                    ' only the fine vendor.
                                    Do While totvehicle < tblBusFees.Rows.Count
                                        Print(fnum, "{")
                                        ' OrElse matters here: with no fine merchant, reading
                                        ' tblFinePayable.Rows(busvehicle) would throw. A different
                                        ' merchant code means fee and fine go to separate vendors.
                                        If tblFinePayable.Rows.Count = 0 OrElse tblBusFees.Rows(totvehicle).Item("AccountMerchantCode") <> tblFinePayable.Rows(busvehicle).Item("AccountMerchantCode") Then
                                            Print(fnum, """VendorCode""" & ":" & """" & tblBusFees.Rows(totvehicle).Item("AccountMerchantCode") & """,")
                                            ' The separate fee vendor receives only the fee part,
                                            ' Due or the pre-fine amount; the fine is written as
                                            ' its own vendor after this loop.
                                            If tblFullInstalls.Rows(r).Item("Due") > 0 Then
                                                Print(fnum, """VendorAmount""" & ":" & formatToCurrency(tblFullInstalls.Rows(r).Item("Due")) & ",")
                                            Else
                                                Print(fnum, """VendorAmount""" & ":" & formatToCurrency(installmentAmount) & ",")
                                            End If
                                            If tblBusFees.Rows(totvehicle).Item("IFSC") = "" Then
                                                Print(fnum, """IFSC""" & ":null,")
                                            Else
                                                Print(fnum, """IFSC""" & ":" & """" & uNullStr(tblBusFees.Rows(totvehicle).Item("IFSC")) & """,")
                                            End If
                                            If tblBusFees.Rows(totvehicle).Item("accountNo") = "" Then
                                                ' Unlike the other vendor branches, an empty account
                                                ' number here is written as the quoted text "null",
                                                ' not as a JSON null.
                                                Print(fnum, """AccountNo""" & ":" & """null"",")
                                            Else
                                                Print(fnum, """AccountNo""" & ":" & """" & uNullStr(tblBusFees.Rows(totvehicle).Item("accountNo")) & """,")
                                            End If
                                            Print(fnum, """PosMachineCode""" & ":null")
                                        Else
                                            ' The same merchant collects fee and fine, so
                                            ' VendorAmount is the full net including the fine.
                                            Print(fnum, """VendorCode""" & ":" & """" & uNullStr(tblBusFees.Rows(totvehicle).Item("AccountMerchantCode")) & """,")
                                            InstlmentFineRcd = installmentNet
                                            Print(fnum, """VendorAmount""" & ":" & formatToCurrency(InstlmentFineRcd) & ",")
                                            If tblBusFees.Rows(totvehicle).Item("IFSC") = "" Then
                                                Print(fnum, """IFSC""" & ":null,")
                                            Else
                                                Print(fnum, """IFSC""" & ":" & """" & uNullStr(tblBusFees.Rows(totvehicle).Item("IFSC")) & """,")
                                            End If
                                            If tblBusFees.Rows(totvehicle).Item("accountNo") = "" Then
                                                Print(fnum, """AccountNo""" & ":null,")
                                            Else
                                                Print(fnum, """AccountNo""" & ":" & """" & uNullStr(tblBusFees.Rows(totvehicle).Item("accountNo")) & """,")
                                            End If
                                            Print(fnum, """PosMachineCode""" & ":null")
                                            ' Records that the fine is already covered by this
                                            ' vendor, so no second fine vendor is written below.
                                            vehicleCount = 2
                                        End If
                                        totvehicle = totvehicle + 1
                                        ' A comma follows when another fee row remains, or when a
                                        ' fine vendor will be appended after the loop; that test
                                        ' repeats the condition of the block below while
                                        ' vehicleCount is still 1.
                                        If tblBusFees.Rows.Count > totvehicle Then
                                            Print(fnum, "},")
                                        Else
                                            If tblFinePayable.Rows.Count > 0 And InstalmentFine > 0 And chkFine.Checked And vehicleCount = 1 Then
                                                Print(fnum, "},")
                                            Else
                                                Print(fnum, "}")
                                            End If
                                        End If
                                    Loop
                                End If
                                ' Appends the separate fine vendor with VendorAmount equal to the
                                ' fine, using the same condition that chose the trailing comma
                                ' above so the array stays valid.
                                If vehicleCount = 1 Then
                                    If (tblFinePayable.Rows.Count > 0 And InstalmentFine > 0 And chkFine.Checked) Then
                                        Print(fnum, "{")
                                        Print(fnum, """VendorCode""" & ":" & """" & uNullStr(tblFinePayable.Rows(busvehicle).Item("AccountMerchantCode")) & """,")
                                        Print(fnum, """VendorAmount""" & ":" & uNullStr(formatToCurrency(InstalmentFine)) & ",")
                                        If tblFinePayable.Rows(busvehicle).Item("IFSC") = "" Then
                                            Print(fnum, """IFSC""" & ":null,")
                                        Else
                                            Print(fnum, """IFSC""" & ":" & """" & uNullStr(tblFinePayable.Rows(busvehicle).Item("IFSC")) & """,")
                                        End If
                                        If tblFinePayable.Rows(busvehicle).Item("accountNo") = "" Then
                                            Print(fnum, """AccountNo""" & ":null,")
                                        Else
                                            Print(fnum, """AccountNo""" & ":" & """" & uNullStr(tblFinePayable.Rows(busvehicle).Item("accountNo")) & """,")
                                        End If
                                        Print(fnum, """PosMachineCode""" & ":null")
                                        ' busvehicle is 0 and this block requires at least one
                                        ' fine row, so this test holds and the fine vendor closes
                                        ' without a comma as the last entry.
                                        If busvehicle < tblFinePayable.Rows.Count Then
                                            Print(fnum, "}")
                                        Else
                                            Print(fnum, "},")
                                        End If
                                    End If
                                End If
                                ' Closes the Vendors array; the installment object then gets "},"
                                ' unless it is the student's last row.
                                Print(fnum, "]")
                                r = r + 1
                                If tblFullInstalls.Rows.Count > r Then
                                    Print(fnum, "},")
                                Else
                                    Print(fnum, "}")
                                End If

                            Loop

                        Else

                            ' Reset for each student, as in the split path, so the
                            ' first-installment-only rule starts over.
                            Dim InstallmentParcialAmount As Double = 0
                            strSql = busFeesToPay(Val(.Rows(i).Cells(cxStdAdmissionNo).Value), tblAdmnss.Rows(row).Item("BusStopId"))

                            tblFullInstalls = getDataTable(strSql)

                            Dim r As Long = 0
                            ' Same amount and fine rules as the split path, but each installment
                            ' gets an empty Vendors array and no merchant queries are run.
                            Do Until r >= tblFullInstalls.Rows.Count
                                If admnNo <> (Val(.Rows(i).Cells(cxStdAdmissionNo).Value)) Then
                                    If admnNo <> Nothing Then
                                        Print(fnum, "},")
                                    End If
                                End If
                                Challanrecord = tblFullInstalls.Rows(r).Item("Paid")
                                InstallmentTot = tblFullInstalls.Rows(r).Item("Amount")
                                InstalmentFine = 0
                                If Challanrecord > InstallmentTot Then
                                    Challanrecord = InstallmentTot
                                End If
                                installmentNet = InstallmentTot - Challanrecord
                                installmentAmount = installmentNet

                                If chkFine.Checked Then
                                    ' In first-installment-only mode the net is recomputed only
                                    ' while no fine has been stored; with a fine of 0 it equals
                                    ' the unpaid amount.
                                    If getParams("CONSIDER_FIRST_INSTALLMENT_FINE_ALONE", conReg) = "TRUE" Then
                                        If InstallmentParcialAmount = 0 Then
                                            If installmentNet > 0 Then
                                                InstalmentFine = getBusFine(tblFullInstalls.Rows(r).Item("MonthId"), .Rows(i).Cells(cxstdCourseId).Value)
                                                InstallmentParcialAmount = InstalmentFine
                                            End If
                                            installmentNet = InstallmentTot - Challanrecord + InstalmentFine
                                        End If
                                    Else
                                        ' Each installment with an unpaid amount gets its own
                                        ' fine, and the net is always recomputed, adding 0 when no
                                        ' fine was fetched.
                                        If installmentNet > 0 Then
                                            InstalmentFine = getBusFine(tblFullInstalls.Rows(r).Item("MonthId"), .Rows(i).Cells(cxstdCourseId).Value.ToString())
                                        End If
                                        installmentNet = InstallmentTot - Challanrecord + InstalmentFine
                                    End If

                                End If
                                ' The header is printed after the fine calculation here but still
                                ' before the installment object, so the output order matches the
                                ' split path.
                                If admnNo <> (Val(.Rows(i).Cells(cxStdAdmissionNo).Value)) Then
                                    Print(fnum, "{")
                                    Print(fnum, """OfflineStudentId""" & ":" & txtInstllationId.Text & .Rows(i).Cells(cxStdAdmissionNo).Value.ToString() & ",")
                                    Print(fnum, """Installments""" & ":")
                                    Print(fnum, "[")
                                End If
                                admnNo = Val(.Rows(i).Cells(cxStdAdmissionNo).Value.ToString())
                                ' Tells the end of the method that a student object is still open
                                ' and must be closed with "}".
                                recordfound = True

                                Print(fnum, "{")
                                If tblFullInstalls.Rows(r).Item("MonthId") < 0 Then
                                    Print(fnum, """OfflineInstallmentId""" & ":" & -txtInstllationId.Text & Math.Abs(mdlDatabase.uNullNum(tblFullInstalls.Rows(r).Item("MonthId"))) & ",")
                                Else
                                    Print(fnum, """OfflineInstallmentId""" & ":" & txtInstllationId.Text & mdlDatabase.uNullNum(tblFullInstalls.Rows(r).Item("MonthId")) & ",")
                                End If

                                If tblFullInstalls.Rows(r).Item("Due") > 0 Then
                                    Print(fnum, """InstallmentDue""" & ":" & formatToCurrency(tblFullInstalls.Rows(r).Item("Due")) & ",")
                                Else
                                    Print(fnum, """InstallmentDue""" & ":" & formatToCurrency(installmentAmount) & ",")
                                End If

                                Print(fnum, """Fine""" & ":" & formatToCurrency(InstalmentFine) & ",")
                                Print(fnum, """NetDue""" & ":" & formatToCurrency(installmentNet) & ",")
                                Print(fnum, """Vendors""" & ":")
                                Print(fnum, "[")
                                Print(fnum, "]")

                                r = r + 1
                                If tblFullInstalls.Rows.Count > r Then
                                    Print(fnum, "},")
                                Else
                                    Print(fnum, "}")
                                End If
                            Loop
                        End If


                        ' Closes the Installments array of the student just written; the student
                        ' object stays open until the next student's "}," or the final "}".
                        If admnNo <> 0 And tblFullInstalls.Rows.Count > 0 Then
                            Print(fnum, "]")
                        End If
                    End If

                End If
            Next
        End With
        ' With no student written, the file contains just "[" and "]", an empty array.
        If admnNo = Nothing And recordfound = False Then
            Print(fnum, "]")
        End If
        ' Closes the last open student object and then the outer array.
        If recordfound = True Then
            Print(fnum, "}")
            Print(fnum, "]")
        End If
        FileClose(fnum)
        Catch
            ' The file is closed before Kill so the partial JSON can be deleted, and Throw passes
            ' the original exception on to the caller.
            FileClose(fnum)
            Kill(uploadFolder & strFileName)
            Throw
        End Try
    End Sub

End Class
