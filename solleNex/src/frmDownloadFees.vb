' Downloads online fee payments from a web service, for general fees or bus fees as chosen by a
' radio button, and records each payment as bills in the school's OleDb database. downLoad drives
' the run: downLoadFees fetches a JSON file name, readFees deserializes the rows and passes each
' one to fillOnlineFeesCollection (general) or saveBusbill (bus), and every saved payment's online
' id is appended to strFeesCollectionId. All inserts share one transaction, which is committed
' only after confirmDownload reports those ids back to the service and gets success; otherwise it
' is rolled back. Bill numbers come from setNextBillNo and getBillNoSeries, which read current
' maxima through the same transaction and depend on the series fields that initSectionParameters
' loads at the start of each run. The fields ffine, totfine, gCnstisNormal and gCnstIsBBPS carry
' per-row and per-student state from readFees into the save methods.
Imports System.IO

Public Class frmDownloadFees
    ''' <summary>
    ''' Service address and storage path read by initForm; isDownload refuses to start while either
    ''' is empty, and both are handed to the service object.
    ''' </summary>
    Dim strBaseAddress As String
    Dim strBucketName As String
    Dim strFileName As String
    ''' <summary>
    ''' Holds the service's last reply: after downLoadFees it is the downloaded file's name, which
    ''' readFees opens inside downloadFolder, and after confirmDownload it is the confirmation reply
    ''' shown on failure.
    ''' </summary>
    Dim strOnlineResponse As String
    Dim downloadFolder As String
    ''' <summary>
    ''' Fine already charged to the current student when CONSIDER_FIRST_INSTALLMENT_FINE_ALONE is
    ''' TRUE; while it is nonzero no further fine is deducted. The general branch of readFees clears
    ''' it when the student changes, the bus branch clears it once before its loop.
    ''' </summary>
    Dim ffine As Double = 0
    Dim strQry As String
    Dim cmd As OleDb.OleDbCommand
    Dim adap As OleDb.OleDbDataAdapter
    Dim dt As DataTable
    ''' <summary>
    ''' Series settings below are reloaded by initSectionParameters at the start of every download,
    ''' so a change to them takes effect on the next run.
    ''' </summary>
    Dim gFeesBillStartingNo As Long
    Dim gBusBillStartingNo As Long
    Dim gDiffBusSeries As String
    Dim gDiffMiscSeries As String
    Dim gMiscBillStartingNo As Long
    Dim gBankPrefix As String
    Dim gPaymentGatewayPrefix As String
    Dim schoolId As String
    Dim isBankSepSeries As Boolean
    Dim isPaymentGatewaySepSeries As Boolean
    ''' <summary>
    ''' Group type codes matched against unGroupMaster.GroupType: S gives a group its own number
    ''' series, B gives each fee line its own bill, C (caution deposit) is numbered like a normal
    ''' group.
    ''' </summary>
    Dim gCnstSeparateSeriesGroup As String = "S"
    Dim gCnstSeparateBillGroup As String = "B"
    Dim gCnstCautionDepositGroup As String = "C"
    ''' <summary>
    ''' Written into the ByCheque column of every saved bill and used to filter the number series
    ''' when payment-gateway bills have their own series.
    ''' </summary>
    Dim gPaymentModePaymentgatewayShort As String = "P"
    ''' <summary>
    ''' setNextBillNo gives each installment a separate bill number only when this holds "TRUE";
    ''' with any other value all normal-group lines of a payment share one number.
    ''' </summary>
    Dim saveSeparateBill As String = ""
    Public Const gCnstNormalGroup As String = "N"
    ''' <summary>
    ''' Set in opposite states for every row by readFees; saveFeesCollection and saveBusbill pick
    ''' the INSERT form (with or without the BBPS columns) from them.
    ''' </summary>
    Dim gCnstisNormal As Boolean = false
    Dim gCnstIsBBPS As Boolean = false
    ''' <summary>
    ''' Comma-separated online ids of the payments written in this run. Empty after readFees means
    ''' nothing was saved and the transaction is rolled back; otherwise the list is sent by
    ''' confirmDownload.
    ''' </summary>
    Dim strFeesCollectionId As String
    ''' <summary>
    ''' PassengerTypeId values; only studentPassenger is used, to restrict the bus schedule queries
    ''' in busFeesToPay.
    ''' </summary>
    Dim studentPassenger As Long = 1
    Dim staffPassenger As Long = 2
    ''' <summary>
    ''' Fine deducted from the payment being processed; fillOnlineFeesCollection zeroes it per
    ''' payment and stores it as the bill's Fine.
    ''' </summary>
    Dim totfine As Double = 0
    Dim strFeesType As String

    ''' <summary>
    ''' Runs once from the Load handler: sets the icon, loads settings into the form, then resets
    ''' it.
    ''' </summary>
    Private Sub init()

        showTitleIcon(Me)
        initForm()
        refreshForm()
    End Sub

    ''' <summary>
    ''' Fills the installation id, school id and service settings that isDownload validates before
    ''' any download is attempted.
    ''' </summary>
    Private Sub initForm()
        txtInstllationId.Text = getParams("INSTALLATION-ID", conReg, Nothing)
        txteSSSchoolId.Text = geSSSchoolId
        strBaseAddress = getParams("TELVILIO_ONLINE_BASEADDRESS", conReg, Nothing)
        strBucketName = getParams("TELVILIO_ONLINE_S3PATH", conReg, Nothing)
    End Sub
    ''' <summary>
    ''' Clears the previous reply and file name and selects general fees as the default download.
    ''' </summary>
    Private Sub refreshForm()
        strFileName = ""
        strOnlineResponse = ""
        rbtFeesSchedule.Checked = True
    End Sub

    ''' <summary>
    ''' Checks the settings in order and stops at the first empty one with its message. A Nothing
    ''' string compares equal to "" in Visual Basic, so an unset value also fails the check.
    ''' </summary>
    Private Function isDownload() As Boolean
        If txtInstllationId.Text = "" Then
            uMsgE("Set Installation Id")
            Return False
        ElseIf txteSSSchoolId.Text = "" Then
            uMsgE("Set telviLio School Id")
            Return False
        ElseIf strBaseAddress = "" Then
            uMsgE("Set telviLio Base Address")
            Return False
        ElseIf strBucketName = "" Then
            uMsgE("Set telviLio Bucket Name")
            Return False

        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Performs one complete download: prepares the folder, fetches the file, writes bills in a
    ''' transaction, confirms with the service, then commits or rolls back.
    ''' </summary>
    Public Sub downLoad()
        'Initialize
        initSectionParameters()
        strFileName = ""
        strOnlineResponse = ""
        strFeesCollectionId = ""
        strFeesType = ""

        If rbtFeesSchedule.Checked = True Then
            ' CreateDirectory also creates any missing parent folders, so a new installation id
            ' gets its full folder tree on the first run.
            If Not My.Computer.FileSystem.DirectoryExists("C:\LORRATRA\TOWEB\ESSONLINE\DOWNLOADS\" + txtInstllationId.Text + "\FEES\GeneralFees") Then
                My.Computer.FileSystem.CreateDirectory("C:\LORRATRA\TOWEB\ESSONLINE\DOWNLOADS\" + txtInstllationId.Text + "\FEES\GeneralFees")
            End If
            strFeesType = "FEES"
            downloadFolder = "C:\LORRATRA\TOWEB\ESSONLINE\DOWNLOADS\" + txtInstllationId.Text + "\FEES\GeneralFees\"
        Else
            If Not My.Computer.FileSystem.DirectoryExists("C:\LORRATRA\TOWEB\ESSONLINE\DOWNLOADS\" + txtInstllationId.Text + "\FEES\BusFees") Then
                My.Computer.FileSystem.CreateDirectory("C:\LORRATRA\TOWEB\ESSONLINE\DOWNLOADS\" + txtInstllationId.Text + "\FEES\BusFees")
            End If
            strFeesType = "BUSFEES"
            downloadFolder = "C:\LORRATRA\TOWEB\ESSONLINE\DOWNLOADS\" + txtInstllationId.Text + "\FEES\BusFees\"
        End If
        ' True when the service call returned nonzero; strOnlineResponse then names the file to
        ' read.
        If downLoadFees() = True Then
            'Filling Fees from text file
            Dim isFileStream As Boolean = False
            Dim tranObj As OleDb.OleDbTransaction
            Try
                ' An open connection is closed and reopened so the transaction starts on a freshly
                ' opened connection.
                If Not conSchool Is Nothing AndAlso conSchool.State = ConnectionState.Open Then
                    conSchool.Close()
                End If
                conSchool.Open()
                tranObj = conSchool.BeginTransaction
                ' Marks that a live transaction exists, so the Catch block rolls back only a
                ' transaction that has not already been committed or rolled back.
                isFileStream = True

                readFees(conSchool, tranObj)


                ' Each save appends the id followed by a comma, so the trailing comma is removed
                ' before the list is tested or sent.
                strFeesCollectionId = strFeesCollectionId.TrimEnd(",")
                If strFeesCollectionId = "" Then
                    tranObj.Rollback()
                    isFileStream = False
                    If strFeesType = "FEES" Then
                        UpdateParamsFeesUpload("FALSE")
                    Else
                        If strFeesType = "BUSFEES" Then
                            UpdateParamsBusFeesUpload("FALSE")
                        End If
                    End If
                    uMsgI("No data to save")
                End If
                ' Commit waits for the service to accept the id list; if confirmation fails, the
                ' rollback removes every bill of this run so the database and the service stay in
                ' step.
                If strFeesCollectionId <> "" Then
                    If confirmDownload() = True Then
                        tranObj.Commit()
                        isFileStream = False
                        If strFeesType = "FEES" Then
                            UpdateParamsFeesUpload("FALSE")
                        Else
                            If strFeesType = "BUSFEES" Then
                                UpdateParamsBusFeesUpload("FALSE")
                            End If
                        End If
                        uMsgI("Fees saved successfully")
                    Else
                        tranObj.Rollback()
                        isFileStream = False
                        errorTrap("Download failed " + strOnlineResponse, "Item")
                    End If
                End If
                ' Passes UpdateParams the same literal that btnDownload_Click compares with the
                ' authenticated-user setting, then restarts the timer; both happen whether or not
                ' anything was saved.
                UpdateParams("z†‰‰|z‹")
                startTimer()
            Catch ex As Exception
                ' Any exception from reading, saving or confirming ends here; rollback is
                ' attempted only while isFileStream is still True.
                If isFileStream = True Then
                    tranObj.Rollback()
                End If
                Me.Cursor = Cursors.Default
                errorTrap(ex.Message, "Item")
            End Try
        Else
            ' The reply is matched by substring. "no bus fees details" does not contain "no fees
            ' details", so the second branch is still reachable for bus replies.
            If strOnlineResponse.Contains("no fees details") Then
                UpdateParams("z†‰‰|z‹")
                startTimer()
                If strFeesType = "FEES" Then
                    UpdateParamsFeesUpload("FALSE")
                Else
                    If strFeesType = "BUSFEES" Then
                        UpdateParamsBusFeesUpload("FALSE")
                    End If
                End If
                uMsgI("No data to download")
            ElseIf strOnlineResponse.Contains("no bus fees details") Then
                UpdateParams("z†‰‰|z‹")
                startTimer()
                If strFeesType = "FEES" Then
                    UpdateParamsFeesUpload("FALSE")
                Else
                    If strFeesType = "BUSFEES" Then
                        UpdateParamsBusFeesUpload("FALSE")
                    End If
                End If
                uMsgI("No bus fees details to download")

            Else
                ' Any other reply from a failed download is shown as an error and no database work
                ' is done.
                showFailedMessage(strOnlineResponse)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills a service request for the selected fee type, runs DownloadFees and stores the reply in
    ''' both strFileName and strOnlineResponse; strFileName keeps the file name for confirmDownload
    ''' after strOnlineResponse is overwritten. A return of 0 maps to False.
    ''' </summary>
    Private Function downLoadFees() As Boolean
        Dim ret As Integer
        Dim p As New telviLioOnline.UploadData
        p.schoolId = getParams("TELVILIO_ONLINE_SCHOOL_ID", conReg, Nothing)
        p.installationId = txtInstllationId.Text
        p.academicYear = gAcademicYearDesc
        p.baseAddress = strBaseAddress
        p.bucketName = strBucketName
        p.fileActionKey = If(rbtFeesSchedule.Checked, "DOWNLOAD_GENERALFEES", "DOWNLOAD_BUSFEES")
        p.password = isAuthenticatedUser

        ret = p.DownloadFees

        strFileName = p.onlineResponse
        strOnlineResponse = strFileName
        p = Nothing
        Return IIf(ret = 0, False, True)
    End Function
    ''' <summary>
    ''' Parses the downloaded JSON into typed rows and writes each one as a bill; the active radio
    ''' button picks the row type and the save path.
    ''' </summary>
    Private Sub readFees(cn As OleDb.OleDbConnection, tranObj As OleDb.OleDbTransaction)
        Dim admissionNo As Integer
        Dim prevAdmisionNo As Integer = 0
        Dim prevStudentNo As Integer = 0
        Dim courseId As Long
        Dim strText As String
        Dim studSeldate As String
        Dim studYear As Integer

        ' The file is read whole; its name is the service reply, resolved inside the folder chosen
        ' in downLoad.
        strText = File.ReadAllText(downloadFolder + "\" + strOnlineResponse)
        If rbtFeesSchedule.Checked = True Then
            strFeesType = "FEES"
            Dim studentFees As List(Of StudGeneralFeesList) = Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of StudGeneralFeesList))(strText)
            Dim isBBPS As Integer
            ' An empty list leaves strFeesCollectionId empty, which makes downLoad roll back and
            ' report that there is no data.
            If studentFees.Count > 0 Then
                prevAdmisionNo = 0
                ffine = 0
                For j = 0 To studentFees.Count - 1
                    ' The first character of StudentId is dropped and the rest is converted
                    ' implicitly to Integer, e.g. "X1024" gives 1024; a non-numeric remainder
                    ' throws and downLoad rolls back the whole batch.
                    admissionNo = studentFees(j).StudentId.Remove(0, 1)
                    studSeldate = studentFees(j).InstallmentId

                    ' InstallmentId carries a one-character prefix. For "-I5" two characters are
                    ' removed and the sign restored, giving "-5"; for "I5" one is removed, giving
                    ' "5". studYear then holds the installment id, not a year.
                    If studSeldate.First = "-" Then
                        studSeldate = studSeldate.Remove(0, 2)
                        studSeldate = "-" & studSeldate
                    Else
                        studSeldate = studSeldate.Remove(0, 1)
                    End If

                    studYear = studSeldate
                    ' Flags are reset on every row so one BBPS payment does not change how the
                    ' next row is inserted.
                    gCnstIsBBPS = False
                    gCnstisNormal = True
                    isBBPS = 0
                    If studentFees(j).IsBBPS = True Then
                        gCnstIsBBPS = True
                        gCnstisNormal = False
                        isBBPS = 1
                    End If
                    ' ffine and totfine persist across rows. They are cleared here when the
                    ' student differs from the previous row's student.
                    If prevStudentNo <> admissionNo Then
                        If ffine <> 0 Then
                            ffine = 0
                            totfine = 0
                        End If
                        prevStudentNo = admissionNo
                    End If
                    ' prevAdmisionNo stays 0 in this branch, so every payment starts fine tracking
                    ' with fineInstallmentId 0. The non-BBPS call leaves the optional BBPS
                    ' arguments at 0 and Nothing.
                    If gCnstIsBBPS = False Then
                        getCourseIdandAdmissiontypeId(studentFees(j).FeeCollectionId, cn, tranObj, admissionNo, studentFees(j).BillDate, studYear, studentFees(j).Amount, prevAdmisionNo, studentFees(j).DueAmount)
                    Else
                        getCourseIdandAdmissiontypeId(studentFees(j).FeeCollectionId, cn, tranObj, admissionNo, studentFees(j).BillDate, studYear, studentFees(j).Amount, prevAdmisionNo, studentFees(j).DueAmount, isBBPS, studentFees(j).BBPSGateway)
                    End If

                Next

            Else
                Return
            End If
        Else
            ' Bus rows get the course id directly and are saved by saveBusbill; ffine is cleared
            ' once here and not per student.
            strFeesType = "BUSFEES"
            Dim studentFees As List(Of StudBusFeesList) = Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of StudBusFeesList))(strText)
            Dim isBBPS As Integer
            If studentFees.Count > 0 Then
                ffine = 0
                For j = 0 To studentFees.Count - 1
                    admissionNo = studentFees(j).StudentId.Remove(0, 1)
                    studSeldate = studentFees(j).InstallmentId
                    If studSeldate.First = "-" Then
                        studSeldate = studSeldate.Remove(0, 2)
                        studSeldate = "-" & studSeldate
                    Else
                        studSeldate = studSeldate.Remove(0, 1)
                    End If
                    studYear = studSeldate
                    gCnstIsBBPS = False
                    gCnstisNormal = True
                    isBBPS = 0
                    If studentFees(j).IsBBPS = True Then
                        gCnstIsBBPS = True
                        gCnstisNormal = False
                        isBBPS = 1
                    End If
                    ' A student with no Students row returns Nothing from ExecuteScalar and is
                    ' skipped, so that payment's id is never added to the list.
                    strQry = " SELECT CourseId FROM Students WHERE Students.AdmissionNo = " & admissionNo
                    cmd = New OleDb.OleDbCommand(strQry, cn, tranObj)
                    If Not IsDBNull(cmd.ExecuteScalar()) And Not IsNothing(cmd.ExecuteScalar()) Then
                        courseId = cmd.ExecuteScalar
                        saveBusbill(courseId, studentFees(j).FeeCollectionId, admissionNo, studentFees(j).BillDate, studYear, studentFees(j).Amount, isBBPS, studentFees(j).BBPSGateway, tranObj, cn)
                    End If


                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads numbering settings for this run. Only the exact text "TRUE" turns on the two
    ''' separate-series switches; any other value leaves them off.
    ''' </summary>
    Private Sub initSectionParameters()
        'Get the starting number from Params table
        gDiffMiscSeries = getParams("DIFFERENTMISCBILLNO", conReg, Nothing).ToUpper
        gFeesBillStartingNo = Convert.ToInt32(getParams("FEESBILLSTARTINGNO", conReg, Nothing))
        gDiffBusSeries = getParams("DIFFERENTBUSBILLNO", conReg, Nothing).ToUpper
        gBusBillStartingNo = Convert.ToInt32(getParams("BUSBILLSTARTINGNO", conReg, Nothing))
        gMiscBillStartingNo = Convert.ToInt32(getParams("MISCBILLSTARTINGNO", conReg, Nothing))
        gBankPrefix = getParams("FEES-BANK-PREFIX", conReg, Nothing).ToUpper
        gPaymentGatewayPrefix = getParams("PAYMENT_GATEWAY_PREFIX", conReg, Nothing).ToUpper
        schoolId = getParams("SCHOOLID", conReg, Nothing)

        ' An empty gateway prefix falls back to "PG", so gateway bill numbers always carry some
        ' prefix.
        If gPaymentGatewayPrefix = "" Then
            gPaymentGatewayPrefix = "PG"
        End If
        If getParams("SEPATE-SERIES-FOR-BANK-FEES-COLLECTION", conReg, Nothing) = "TRUE" Then
            isBankSepSeries = True
        Else
            isBankSepSeries = False
        End If
        If getParams("PAYMENT_GATEWAY_DIFF_SERIES", conReg, Nothing) = "TRUE" Then
            isPaymentGatewaySepSeries = True
        Else
            isPaymentGatewaySepSeries = False
        End If
    End Sub

    ''' <summary>
    ''' Finds the student's course and admission type and hands the payment to
    ''' fillOnlineFeesCollection; a student not found produces no bill and no id.
    ''' </summary>
    Private Sub getCourseIdandAdmissiontypeId(telvilioOnlineId As String, cn As OleDb.OleDbConnection, tranObj As OleDb.OleDbTransaction, adminNo As Long, remitDate As String, installmentId As Long, remitAmount As Double, fineInstalmentId As Long, dueAmount As Double, Optional BBPS As Integer = 0, Optional BBPSGateway As String = Nothing)
        Dim strQry As String
        Dim dt As New DataTable
        Dim courseId As Long
        Dim admTypeId As Long
        strQry = " SELECT CourseId, AdmissionTypeId FROM Students LEFT JOIN " & " unStudentAdmissionType ON unStudentAdmissionType.AdmissionNo = " & " Students.AdmissionNo WHERE Students.AdmissionNo = " & adminNo

        dt = getAccessDataTable(strQry, cn, tranObj)
        If dt.Rows.Count > 0 Then
            courseId = Convert.ToInt32(dt.Rows(0).Item("CourseId"))
            ' The LEFT JOIN yields DBNull when the student has no admission type row; its ToString
            ' is "", so admission type 1 is used.
            If String.IsNullOrEmpty(dt.Rows(0).Item("AdmissionTypeId").ToString) Then
                admTypeId = 1
            Else
                admTypeId = Convert.ToInt32(dt.Rows(0).Item("AdmissionTypeId"))
            End If
            fillOnlineFeesCollection(telvilioOnlineId, adminNo, courseId, admTypeId, installmentId, remitDate, remitAmount, fineInstalmentId, dueAmount, BBPS, BBPSGateway, tranObj, cn)
        End If
    End Sub
    ''' <summary>
    ''' Spreads one payment over the student's outstanding fee lines for one installment, deducts
    ''' any fine first, numbers the resulting lines and saves them. Example with no fine: 1500 paid
    ''' against lines of 1000 and 800 records 1000 and 500 and stops.
    ''' </summary>
    Private Sub fillOnlineFeesCollection(telvilioOnlineId As String, admNo As Long, courseId As Long, admTypeId As Long, installmentId As Long, remitDate As String,
                                      ByVal remitAmount As Double, fineInstallmentId As Long, dueAmount As Double, BBPS As Integer, BBPSGateway As String, tranObj As OleDb.OleDbTransaction, cn As OleDb.OleDbConnection)
        'Calculate fine
        Dim qry As String
        Dim fineAmount As Double = 0
        Dim dt As New DataTable

        ' The query's own order is replaced by a GroupId sort, so allocation runs group by group
        ' in the same order that setNextBillNo numbers them.
        qry = getFeesToCollect(courseId, admTypeId, admNo, installmentId)
        dt = getAccessDataTable(qry, cn, tranObj)
        dt.DefaultView.Sort = "GroupId"
        dt = dt.DefaultView.ToTable


        ' The fine total restarts for every payment. In first-installment-only mode ffine keeps a
        ' student's later payments in the batch from being fined again.
        totfine = 0

        If dt.Rows.Count > 0 Then
            Dim feesAmount As Double
            Dim grpType As String

            Dim dtFeesCollection As New DataTable
            dtFeesCollection.Columns.Add("FeeSlNo", GetType(Integer))
            dtFeesCollection.Columns.Add("FeeInstallmentId", GetType(Integer))
            dtFeesCollection.Columns.Add("FeeFeesId", GetType(Integer))
            dtFeesCollection.Columns.Add("FeesAmount", GetType(Double))
            dtFeesCollection.Columns.Add("FeeGrpId", GetType(Integer))
            dtFeesCollection.Columns.Add("FeeGrpType", GetType(String))
            dtFeesCollection.Columns.Add("FeePrefix", GetType(String))
            dtFeesCollection.Columns.Add("FeeStartNo", GetType(Long))
            dtFeesCollection.Columns.Add("FeeNarration", GetType(String))
            dtFeesCollection.Columns.Add("FeeBillNo", GetType(String))
            dtFeesCollection.Columns.Add("FeeBillNoSeries", GetType(String))
            dtFeesCollection.Columns.Add("TELVILIOOnlineId", GetType(String))
            For j = 0 To dt.Rows.Count - 1

                feesAmount = dt.Rows(j).Item("Amount")
                ' Stops once the payment is used up, including when a fine has consumed it all;
                ' with no lines added, saveFeesCollection later inserts nothing.
                If remitAmount <= 0 Then
                    Exit For
                End If

                If dt.Rows(j).Item("GroupType").ToString = gCnstCautionDepositGroup Then
                    grpType = "N"
                Else
                    grpType = dt.Rows(j).Item("GroupType").ToString
                End If

                ' All rows share the requested installment, so in the normal mode the
                ' fineInstallmentId check charges the fine once per payment: a fine of 50 on a
                ' payment of 1050 leaves 1000 to allocate.
                fineAmount = getFine(Convert.ToInt16(dt.Rows(j).Item("InstallmentId")), courseId, remitDate, cn, tranObj)

                If fineAmount > 0 Then
                    ' First-installment-only mode: the fine is taken only while ffine is 0. If the
                    ' payment equals dueAmount, nothing is deducted but ffine is still set, so the
                    ' student's later payments in this batch are not fined either.
                    If getParams("CONSIDER_FIRST_INSTALLMENT_FINE_ALONE", conReg, Nothing) = "TRUE" Then
                        If ffine = 0 Then
                            ffine = fineAmount
                            If fineInstallmentId <> Convert.ToInt16(dt.Rows(j).Item("InstallmentId")) Then
                                If remitAmount <> dueAmount Then
                                    remitAmount -= fineAmount
                                    totfine += fineAmount
                                End If

                                fineInstallmentId = Convert.ToInt16(dt.Rows(j).Item("InstallmentId"))
                            End If
                        End If
                    Else
                        If fineInstallmentId <> Convert.ToInt16(dt.Rows(j).Item("InstallmentId")) Then
                            remitAmount -= fineAmount
                            fineInstallmentId = Convert.ToInt16(dt.Rows(j).Item("InstallmentId"))
                            totfine += fineAmount
                        End If
                    End If

                End If

                ' The test is strict, so a payment exactly equal to the line (1000 against 1000)
                ' takes the Else branch: the line is recorded at 1000, the remainder becomes 0 and
                ' the loop ends.
                If remitAmount > feesAmount Then
                    ' FeeSlNo is the position in the sorted fee list; FeeBillNo and
                    ' FeeBillNoSeries stay empty here and are filled in by setNextBillNo.
                    dtFeesCollection.Rows.Add(j + 1, Convert.ToInt16(dt.Rows(j).Item("InstallmentId")), Convert.ToInt16(dt.Rows(j).Item("FeesId")),
                            Convert.ToDouble(dt.Rows(j).Item("Amount")), Convert.ToInt16(dt.Rows(j).Item("GroupId")), grpType, dt.Rows(j).Item("BillNoPrefix").ToString,
                            dt.Rows(j).Item("StartingBillNo"), dt.Rows(j).Item("Narration").ToString)

                    remitAmount -= Convert.ToDouble(dt.Rows(j).Item("Amount"))
                Else
                    ' A line larger than what remains is recorded as a partial payment of the
                    ' remainder, and allocation ends there.
                    dtFeesCollection.Rows.Add(j + 1, Convert.ToInt16(dt.Rows(j).Item("InstallmentId")), Convert.ToInt16(dt.Rows(j).Item("FeesId")),
                            remitAmount, Convert.ToInt16(dt.Rows(j).Item("GroupId")), grpType, dt.Rows(j).Item("BillNoPrefix").ToString,
                            dt.Rows(j).Item("StartingBillNo"), dt.Rows(j).Item("Narration").ToString)
                    remitAmount = 0
                    Exit For
                End If
            Next
            ' Sorted again by group so that rows of the same group sit together when numbers are
            ' assigned.
            dtFeesCollection.DefaultView.Sort = "FeeGrpId"
            dtFeesCollection = dtFeesCollection.DefaultView.ToTable
            ' Bill numbers are written into dtFeesCollection in place, so this must run before
            ' saveFeesCollection reads them.
            setNextBillNo(dtFeesCollection, tranObj, cn)

            ' The stored fine is totfine, the fine taken off this payment.
            saveFeesCollection(telvilioOnlineId, admNo, remitDate, totfine, dtFeesCollection, BBPS, BBPSGateway, tranObj, cn)


        End If

    End Sub

    ''' <summary>
    ''' Sums the fines already stored for the student in the general or bus collection table,
    ''' according to the selected fee type. True only when that sum is above zero and
    ''' first-installment-only fines are enabled. The alias FIne is read as "Fine" because DataTable
    ''' column lookup falls back to a case-insensitive match.
    ''' </summary>
    Private Function IsFineFirstPaid(admNo As Long, cn As OleDb.OleDbConnection, tranObj As OleDb.OleDbTransaction) As Boolean
        Dim IsCollected As Boolean
        Dim qrystr As String
        If rbtFeesSchedule.Checked Then
            qrystr = "SELECT SUM(unFeesCollection.Fine) As FIne
                FROM unFeesCollection
                WHERE unFeesCollection.AdmissionNo=" & admNo
        Else
            qrystr = "Select Sum(unBusFeesCollection.Fine) As FIne
                      From unBusFeesCollection
                      Where unBusFeesCollection.AdmissionNo =" & admNo
        End If
        Dim dt As New DataTable
        dt = getAccessDataTable(qrystr, cn, tranObj)
        If dt.Rows(0).Item("Fine") > 0 Then
            If getParams("CONSIDER_FIRST_INSTALLMENT_FINE_ALONE", conReg, Nothing) = "TRUE" Then
                IsCollected = True
            Else
                IsCollected = False

            End If
        Else
            IsCollected = False
        End If
        Return IsCollected
    End Function
    ''' <summary>
    ''' Returns Access SQL listing what is still owed for one installment: the course schedule
    ''' adjusted by the student's add-or-less amounts, plus the student's own schedule, minus
    ''' payments and advance settlements, with each line's group type and bill prefix. Example:
    ''' schedule 1000, adjustment -100, paid 400 gives 500.
    ''' </summary>
    Private Function getFeesToCollect(courseId As Long, admTypeId As Long, admissionNo As Long, installmentId As Long) As String
        Dim strQry As String = Nothing
        Dim strQryStudentSchdule As String = Nothing
        Dim strAddOrLess As String = Nothing
        Dim strPaidFees As String = Nothing
        Dim strAdvancedPaidInst As String = Nothing
        Dim strPaidAdvanceFees As String = Nothing

        strQry = " SELECT unFeesSchedule.FeesId, unFeesMaster.FeesName,GroupId, " &
      "unFeesSchedule.Amount, unFeesSchedule.InstallmentId, unInstallmentMaster.InstallmentName," &
       "InstallmentOrder, FeesOrder, " &
     " unFeesSchedule.Narration FROM unInstallmentMaster INNER JOIN " &
      "(unFeesMaster INNER JOIN unFeesSchedule ON " &
      " unFeesMaster.FeesId = unFeesSchedule.FeesId) ON unInstallmentMaster.InstallmentId " &
      " = unFeesSchedule.InstallmentId " &
      "WHERE unFeesSchedule.CourseId=" & courseId &
       " AND unFeesSchedule.AdmissionTypeId=" & admTypeId

        strQryStudentSchdule = " SELECT unStudentFeesSchedule.FeesId, unFeesMaster.FeesName,GroupId, " &
      "unStudentFeesSchedule.Amount, unStudentFeesSchedule.InstallmentId, unInstallmentMaster.InstallmentName," &
       "InstallmentOrder, FeesOrder, " &
     " unStudentFeesSchedule.Narration FROM unInstallmentMaster INNER JOIN " &
      "(unFeesMaster INNER JOIN unStudentFeesSchedule ON " &
      " unFeesMaster.FeesId = unStudentFeesSchedule.FeesId) ON unInstallmentMaster.InstallmentId " &
      "= " & " unStudentFeesSchedule.InstallmentId " &
     "WHERE unStudentFeesSchedule.AdmissionNo=" & admissionNo

        strAddOrLess = " SELECT FeesId, Amount AS aolAmt, InstallmentId, Narration " &
        " FROM unStudentFeesAddOrLess WHERE AdmissionNo=" & admissionNo

        ' Only bills that are not cancelled and not bounced count as paid.
        strPaidFees = " SELECT unFeesCollectionDet.FeesId, unFeesCollectionDet.InstallmentId, " &
        "unFeesCollectionDet.Amount FROM unFeesCollection INNER JOIN " &
        "unFeesCollectionDet ON unFeesCollection.BillNoId = " &
        "unFeesCollectionDet.BillNoId WHERE unFeesCollection.AdmissionNo=" & admissionNo &
        " AND Cancelled IS NULL AND BouncedCheque = 'N' "

        strAdvancedPaidInst = " SELECT unFeesCollectionDet.InstallmentId  " &
    "FROM unFeesCollection INNER JOIN " &
      "unFeesCollectionDet ON unFeesCollection.BillNoId = " &
      "unFeesCollectionDet.BillNoId WHERE unFeesCollection.AdmissionNo=" & admissionNo &
      " AND Cancelled IS NULL AND BouncedCheque = 'N' AND Advance = 'Y'"

        ' Advance settlements are counted only for installments not already billed with Advance =
        ' 'Y', so the same installment is not subtracted twice.
        strPaidAdvanceFees = " SELECT unFeesAdvanceSettledDet.FeesId, unFeesAdvanceSettledDet.InstallmentId, " &
      "unFeesAdvanceSettledDet.Amount " &
      "FROM unFeesAdvanceSettled INNER JOIN unFeesAdvanceSettledDet ON " &
      "unFeesAdvanceSettled.FeesSettledId = unFeesAdvanceSettledDet.FeesSettledId " &
      "WHERE unFeesAdvanceSettled.AdmissionNo=" & admissionNo & " AND " &
       "unFeesAdvanceSettledDet.InstallmentId NOT IN (" & strAdvancedPaidInst & " ) "

        strPaidFees = "SELECT FeesId, InstallmentId, Sum(Amount) AS PAmount " &
        "FROM (" & strPaidFees & " UNION ALL " & strPaidAdvanceFees &
      ") AS Z1 GROUP BY " &
      " FeesId, InstallmentId"

        strQry = "SELECT Q1.FeesId, Q1.FeesName,Q1.GroupId,(Q1.Amount + " &
        "iif(isnull(Q2.aolAmt),0,Q2.aolAmt))  AS Amount, Q1.InstallmentId, Q1.InstallmentName, Q1.InstallmentOrder, " &
      "Q1.FeesOrder, " &
      " IIF (ISNULL (Q2.Narration), Q1.Narration, Q2.Narration) AS Narration " &
        "FROM (" & strQry & ") AS Q1 " &
        "LEFT JOIN (" & strAddOrLess & " ) AS Q2 ON " &
      "(Q1.InstallmentId = Q2.InstallmentId) AND (Q1.FeesId = Q2.FeesId)"

        ' The student-specific schedule is appended after the add-or-less join, so those rows
        ' carry no adjustment.
        strQry = strQry & " UNION ALL " & strQryStudentSchdule


        strQry = "SELECT Q1.FeesId, Q1.FeesName,Q1.GroupId, Q1.InstallmentId, Q1.InstallmentName, ( " &
        "Q1.Amount-iif(isnull(Q2.PAmount),0,Q2.PAmount)) AS Amount, " &
      "Q1.InstallmentOrder, Q1.FeesOrder, " &
      "Q1.Narration " &
        "FROM (" & strQry & ") AS Q1 LEFT JOIN ( " & strPaidFees & ")" &
      " AS Q2 ON (Q1.InstallmentId = Q2.InstallmentId) AND (Q1.FeesId = Q2.FeesId)"
        ' Lines with a remaining amount of exactly zero are dropped; a negative remainder still
        ' passes the filter.
        strQry = "SELECT Q3.*,GroupType, BillNoPrefix, StartingBillNo " &
            "FROM  unGroupMaster INNER JOIN (" & strQry & ") AS Q3 ON " &
            " unGroupMaster.GroupId = Q3.GroupId" &
            " WHERE " &
        " Amount <> 0  "
        strQry += "   AND InstallmentId = " & installmentId

        strQry += " ORDER BY Q3.InstallmentOrder, Q3.FeesOrder"
        Return strQry
    End Function
    ''' <summary>
    ''' Assigns a bill number and series value to each fee line according to its group type,
    ''' starting from the shared general series.
    ''' </summary>
    Private Sub setNextBillNo(dttableFees As DataTable, tranObj As OleDb.OleDbTransaction, cn As OleDb.OleDbConnection)
        Dim billNoSeries As Long
        Dim temp_billNoSeries As Long
        Dim startingNo As Long
        Dim prev_installmentId As Long = -1
        Dim temp As Boolean = 0
        Dim billNo As String
        Dim schIdbillNo As String
        Dim grpType As String
        Dim grpID As Long
        Dim billNoPrefix As String
        Dim count As Integer
        ' getBillNoSeries returns the next free number; decrementing it lets the first increment
        ' below land on that number. Example: highest stored series 120 gives 121, decremented to
        ' 120, and the first normal line becomes schoolId followed by 121.
        If isPaymentGatewaySepSeries = True Then
            billNoSeries = getBillNoSeries(-1, "N", 1, "GEN", gPaymentModePaymentgatewayShort, False, tranObj, cn)
        Else
            billNoSeries = getBillNoSeries(-1, "N", 1, "GEN", "", False, tranObj, cn)
        End If

        schIdbillNo = schoolId & billNoSeries
        billNoSeries -= 1

        For count = 0 To dttableFees.Rows.Count - 1
            ' A row without an installment ends numbering; later rows keep empty numbers.
            If dttableFees.Rows.Item(count).Item("FeeInstallmentId").ToString = "" Then
                Exit For
            End If

            grpType = dttableFees.Rows.Item(count).Item("FeeGrpType").ToString
            grpID = Convert.ToInt32(dttableFees.Rows.Item(count).Item("FeeGrpId"))
            billNoPrefix = dttableFees.Rows.Item(count).Item("FeePrefix").ToString

            ' A group with no starting number configured passes 0 to the separate-series lookup.
            If Not IsDBNull(dttableFees.Rows.Item(count).Item("FeeStartNo")) And Not IsNothing(dttableFees.Rows.Item(count).Item("FeeStartNo")) Then
                startingNo = Convert.ToInt32(dttableFees.Rows.Item(count).Item("FeeStartNo"))
            Else
                startingNo = 0
            End If

            'For general fees
            Select Case grpType
                Case gCnstNormalGroup

                    ' Normal lines either get a new number per installment (saveSeparateBill
                    ' "TRUE") or all share the single number taken on the first normal line, which
                    ' saveFeesCollection then groups into one bill.
                    If saveSeparateBill = "TRUE" Then
                        If prev_installmentId <> Convert.ToInt64(dttableFees.Rows.Item(count).Item("FeeInstallmentId")) Then
                            billNoSeries += 1
                            prev_installmentId = Convert.ToInt64(dttableFees.Rows.Item(count).Item("FeeInstallmentId"))
                        End If

                        If isPaymentGatewaySepSeries = True Then
                            billNo = gPaymentGatewayPrefix & Convert.ToString(billNoSeries)
                        Else
                            billNo = schoolId & Convert.ToString(billNoSeries)
                        End If
                        temp_billNoSeries = billNoSeries

                    Else
                        If temp = False Then
                            billNoSeries += 1
                            temp = True
                        End If
                        If isPaymentGatewaySepSeries = True Then
                            billNo = gPaymentGatewayPrefix & Convert.ToString(billNoSeries)
                        Else
                            ' The number is built from billNoSeries after the single increment,
                            ' so it matches the stored series.
                            billNo = schoolId & Convert.ToString(billNoSeries)
                        End If


                        temp_billNoSeries = billNoSeries
                    End If
                    dttableFees.Rows.Item(count).Item("FeeBillNo") = billNo
                    dttableFees.Rows.Item(count).Item("FeeBillNoSeries") = temp_billNoSeries

                ' Every separate-bill line takes the next number from the same running counter as
                ' the normal lines: normal lines on 121, then B lines on 122 and 123. With gateway
                ' series on, the prefix is followed by schoolId here.
                Case gCnstSeparateBillGroup
                    billNoSeries += 1
                    If isPaymentGatewaySepSeries = True Then
                        billNo = gPaymentGatewayPrefix & schoolId & Convert.ToString(billNoSeries)
                    Else
                        billNo = schoolId & Convert.ToString(billNoSeries)
                    End If
                    temp_billNoSeries = billNoSeries
                    dttableFees.Rows.Item(count).Item("FeeBillNo") = billNo
                    dttableFees.Rows.Item(count).Item("FeeBillNoSeries") = temp_billNoSeries

                ' Separate-series groups draw from their own series, looked up by group id, and
                ' use the group's own prefix instead of schoolId.
                Case gCnstSeparateSeriesGroup
                    If isPaymentGatewaySepSeries = True Then
                        temp_billNoSeries = getBillNoSeries(grpID, grpType, startingNo, "GEN", gPaymentModePaymentgatewayShort, False, tranObj, cn)

                        billNo = gPaymentGatewayPrefix & billNoPrefix & Convert.ToString(temp_billNoSeries)
                    Else
                        temp_billNoSeries = getBillNoSeries(grpID, grpType, startingNo, "GEN", "", False, tranObj, cn)
                        billNo = billNoPrefix & Convert.ToString(temp_billNoSeries)
                    End If

                    dttableFees.Rows.Item(count).Item("FeeBillNo") = billNo
                    dttableFees.Rows.Item(count).Item("FeeBillNoSeries") = temp_billNoSeries
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Returns the next number for a series. When grpId is -1, the general number is raised to the
    ''' misc or bus maximum for each of those whose DIFFERENTMISCBILLNO or DIFFERENTBUSBILLNO
    ''' setting is exactly "FALSE". Example: general 121, misc 130, bus 118, misc shared, bus
    ''' separate: GEN gives 130.
    ''' </summary>
    Private Function getBillNoSeries(Optional grpId As Long = -1, Optional grpType As String = "N",
                                 Optional startingNo As Long = 1, Optional feesForm As String = "GEN", Optional paymentmode As String = "", Optional isNegatePaymentMode As Boolean = False, Optional tranObj As OleDb.OleDbTransaction = Nothing, Optional cn As OleDb.OleDbConnection = Nothing) As Long
        Dim feesBillNoSeries As Long = 0
        Dim miscBillNoSeries As Long = 0
        Dim busBillNoSeries As Long = 0
        ' All three maxima are read on every call, even when the form or grpId leaves some of them
        ' unused.
        feesBillNoSeries = getGeneralFeesSeries(grpId, grpType, startingNo, paymentmode, isNegatePaymentMode, tranObj, cn)

        miscBillNoSeries = getMiscBillNoSeries(paymentmode, isNegatePaymentMode, tranObj, cn)

        busBillNoSeries = getBusBillNoSeries(paymentmode, isNegatePaymentMode, tranObj, cn)

        If grpId = -1 Then
            Select Case feesForm
                Case "GEN"
                    If gDiffMiscSeries = "FALSE" Then
                        If miscBillNoSeries > feesBillNoSeries Then
                            feesBillNoSeries = miscBillNoSeries
                        End If
                    End If

                    If gDiffBusSeries = "FALSE" Then
                        If busBillNoSeries > feesBillNoSeries Then
                            feesBillNoSeries = busBillNoSeries
                        End If
                    End If
                Case "MISC"

                    If gDiffMiscSeries = "FALSE" Then
                        If miscBillNoSeries > feesBillNoSeries Then
                            feesBillNoSeries = miscBillNoSeries
                        End If

                        If gDiffBusSeries = "FALSE" Then
                            If busBillNoSeries > feesBillNoSeries Then
                                feesBillNoSeries = busBillNoSeries
                            End If
                        End If
                    Else
                        ' With a separate misc series, MISC uses the misc number alone, ignoring
                        ' the general one.
                        feesBillNoSeries = miscBillNoSeries
                    End If

                Case "BUS"
                    If gDiffBusSeries = "FALSE" Then
                        If busBillNoSeries > feesBillNoSeries Then
                            feesBillNoSeries = busBillNoSeries
                        End If
                        If gDiffMiscSeries = "FALSE" Then
                            If miscBillNoSeries > feesBillNoSeries Then
                                feesBillNoSeries = miscBillNoSeries
                            End If
                        End If
                    Else
                        feesBillNoSeries = busBillNoSeries
                    End If
            End Select
        End If
        Return feesBillNoSeries
    End Function

    ''' <summary>
    ''' Next general-fees number from committed and temporary collections, optionally filtered by
    ''' payment mode. Non-S groups use FEESBILLSTARTINGNO as the starting number.
    ''' </summary>
    Public Function getGeneralFeesSeries(Optional grpId As Long = -1, Optional grpType As String = "N",
                                 Optional startingNo As Long = 1, Optional paymentmode As String = "", Optional isNegatePaymentMode As Boolean = False, Optional tranObj As OleDb.OleDbTransaction = Nothing, Optional cn As OleDb.OleDbConnection = Nothing) As Long
        Dim feesBillNoSeries As Long = 0
        Dim tempfeesBillNoSeries As Long = 0
        Dim cndition As String = Nothing

        If grpType <> gCnstSeparateSeriesGroup Then
            startingNo = gFeesBillStartingNo
        End If
        ' The condition starts with AND because both queries already contain a WHERE on GroupType.
        If paymentmode = "" Then
            cndition = " "
        Else
            If isNegatePaymentMode Then
                cndition = " AND ByCheque <> " & strSQL(paymentmode)
            Else
                cndition = " AND ByCheque=" & strSQL(paymentmode)
            End If
        End If
        ' grpId -1 covers the shared series of every non-S group; otherwise only the given S
        ' group's own series is read.
        If grpId = -1 Then
            feesBillNoSeries = getNewIdFromAccess("BillNoSeries",
                                    "((unFeesCollection INNER JOIN unFeesCollectionDet ON " &
                                    "unFeesCollection.BillNoId = unFeesCollectionDet.BillNoId) INNER JOIN unFeesMaster " &
                                    "ON unFeesCollectionDet.FeesId = unFeesMaster.FeesId) INNER JOIN unGroupMaster " &
                                    "ON unFeesMaster.GroupId =  unGroupMaster.GroupId WHERE unGroupMaster.GroupType<> " &
                                    strSQL(gCnstSeparateSeriesGroup) & cndition, cn, tranObj)
            tempfeesBillNoSeries = getNewIdFromAccess("BillNoSeries",
                                    "((unTempFeesCollection INNER JOIN unTempFeesCollectionDet ON " &
                                    "unTempFeesCollection.BillNoId = unTempFeesCollectionDet.BillNoId) INNER JOIN " &
                                    "unFeesMaster ON unTempFeesCollectionDet.FeesId = unFeesMaster.FeesId) INNER JOIN " &
                                    "unGroupMaster ON unFeesMaster.GroupId =  unGroupMaster.GroupId WHERE " &
                                    "unGroupMaster.GroupType<> " & strSQL(gCnstSeparateSeriesGroup) & cndition, cn, tranObj)
        Else
            feesBillNoSeries = getNewIdFromAccess("BillNoSeries",
                                    "((unFeesCollection INNER JOIN unFeesCollectionDet ON " &
                                    "unFeesCollection.BillNoId = unFeesCollectionDet.BillNoId) INNER JOIN unFeesMaster " &
                                    "ON unFeesCollectionDet.FeesId = unFeesMaster.FeesId) INNER JOIN unGroupMaster " &
                                    "ON unFeesMaster.GroupId =  unGroupMaster.GroupId WHERE " &
                                    "unGroupMaster.GroupType = " &
                                    strSQL(gCnstSeparateSeriesGroup) &
                                    " AND unGroupMaster.GroupId = " &
                                    grpId & cndition, cn, tranObj)
            tempfeesBillNoSeries = getNewIdFromAccess("BillNoSeries",
                                    "((unTempFeesCollection INNER JOIN unTempFeesCollectionDet ON " &
                                    "unTempFeesCollection.BillNoId = unTempFeesCollectionDet.BillNoId) INNER JOIN " &
                                    "unFeesMaster ON unTempFeesCollectionDet.FeesId = unFeesMaster.FeesId) INNER JOIN " &
                                    "unGroupMaster ON unFeesMaster.GroupId =  unGroupMaster.GroupId WHERE " &
                                    "unGroupMaster.GroupType = " &
                                    strSQL(gCnstSeparateSeriesGroup) &
                                    " AND unGroupMaster.GroupId = " &
                                    grpId & cndition, cn, tranObj)
        End If

        ' A result of 1 means no existing number was found, so the configured start is used: with
        ' empty tables and FEESBILLSTARTINGNO 5001, the first number is 5001.
        If tempfeesBillNoSeries > feesBillNoSeries Then feesBillNoSeries = tempfeesBillNoSeries
        If feesBillNoSeries = 1 Then
            feesBillNoSeries = startingNo
        End If
        Return feesBillNoSeries
    End Function
    ''' <summary>
    ''' Next misc number from committed and temporary misc collections. The starting number replaces
    ''' 1 only when misc has its own series; otherwise 1 is returned and the maximum in
    ''' getBillNoSeries decides.
    ''' </summary>
    Private Function getMiscBillNoSeries(paymentmode As String, Optional isNegatePaymentMode As Boolean = False, Optional tranObj As OleDb.OleDbTransaction = Nothing, Optional cn As OleDb.OleDbConnection = Nothing) As Long
        Dim miscBillNoSeries As Long = 0
        Dim tempmiscBillNoSeries As Long = 0
        Dim cndition As String = Nothing
        If paymentmode = "" Then
            cndition = ""
        Else
            If isNegatePaymentMode Then
                cndition = " WHERE ByCheque <> " & strSQL(paymentmode)
            Else
                cndition = " WHERE ByCheque=" & strSQL(paymentmode)
            End If
        End If

        miscBillNoSeries = getNewIdFromAccess("BillNoSeries",
                                "unMiscFeesCollection" & cndition, cn, tranObj)
        tempmiscBillNoSeries = getNewIdFromAccess("BillNoSeries",
                                "unTempMiscFeesCollection" & cndition, cn, tranObj)
        If tempmiscBillNoSeries > miscBillNoSeries Then
            miscBillNoSeries = tempmiscBillNoSeries
        End If

        If miscBillNoSeries = 1 Then
            If gDiffMiscSeries = "TRUE" Then
                miscBillNoSeries = gMiscBillStartingNo
            End If
        End If
        Return miscBillNoSeries
    End Function
    ''' <summary>
    ''' Next bus number from student, temporary and staff bus collections, all filtered by payment
    ''' mode when one is given.
    ''' </summary>
    Private Function getBusBillNoSeries(Optional paymentmode As String = "", Optional isNegatePaymentMode As Boolean = False, Optional tranObj As OleDb.OleDbTransaction = Nothing, Optional cn As OleDb.OleDbConnection = Nothing) As Long
        Dim busBillNoSeries As Long = 0
        Dim tempBusBillNoSeries As Long = 0
        Dim staffBusBillNoSeries As Long = 0
        Dim cndition As String = Nothing
        If paymentmode <> "" Then
            If isNegatePaymentMode Then
                cndition = " WHERE ByCheque <> " & strSQL(paymentmode)
            Else
                cndition = " WHERE ByCheque=" & strSQL(paymentmode)
            End If
        Else
            cndition = ""
        End If
        busBillNoSeries = getNewIdFromAccess("BillNoSeries",
                        "unBusFeesCollection " & cndition, cn, tranObj)
        tempBusBillNoSeries = getNewIdFromAccess("BillNoSeries",
                        "unTempBusFeesCollection " & cndition, cn, tranObj)

        staffBusBillNoSeries = getNewIdFromAccess("BillNoSeries",
                        "unStaffBusFeesCollection " & cndition, cn, tranObj)

        ' Picks the largest of the three: bus 40, temp 55, staff 50 gives 55.
        If tempBusBillNoSeries > busBillNoSeries Then
            If tempBusBillNoSeries > staffBusBillNoSeries Then
                busBillNoSeries = tempBusBillNoSeries
            Else
                busBillNoSeries = staffBusBillNoSeries
            End If
        Else
            If staffBusBillNoSeries > busBillNoSeries Then
                busBillNoSeries = staffBusBillNoSeries
            End If
        End If
        If busBillNoSeries = 1 Then
            If gDiffBusSeries = "TRUE" Then
                busBillNoSeries = gBusBillStartingNo
            End If
        End If
        Return busBillNoSeries
    End Function
    ''' <summary>
    ''' Returns MAX(field) + 1 from the given FROM/WHERE text, or 1 when the table is empty. With a
    ''' transaction attached, rows inserted earlier in the same run count, so consecutive payments
    ''' get consecutive numbers. Convert.ToInt32 throws OverflowException above the Int32 range.
    ''' </summary>
    Private Function getNewIdFromAccess(fldnm As String, tableName As String, Optional conVal As OleDb.OleDbConnection = Nothing, Optional tranOb As Object = Nothing) As Long
        Dim qrystr As String
        Dim cmd As OleDb.OleDbCommand
        qrystr = "SELECT MAX(" & fldnm & ") + 1 FROM " & tableName
        If conVal IsNot Nothing Then
            cmd = New OleDb.OleDbCommand(qrystr, conSchool)
        Else
            cmd = New OleDb.OleDbCommand(qrystr, conSchool)
        End If
        If tranOb IsNot Nothing Then
            cmd.Transaction = tranOb
        End If
        If Not IsDBNull(cmd.ExecuteScalar()) And Not IsNothing(cmd.ExecuteScalar()) Then
            getNewIdFromAccess = Convert.ToInt32(cmd.ExecuteScalar())
        Else
            getNewIdFromAccess = Convert.ToInt32(1)
        End If
    End Function

    ''' <summary>
    ''' Writes one header per distinct bill number and one detail row per fee line, inside the
    ''' caller's transaction. Every header of this payment shares one BillNoCode.
    ''' </summary>
    Private Sub saveFeesCollection(telvilioOnlineId As String, admNo As Long, remitDate As String, fine As Double,
                                 dtFeesCollection As DataTable,
                                BBPS As Integer, BBPSGateway As String,
                               transObj As OleDb.OleDbTransaction,
                               cn As OleDb.OleDbConnection)
        Try
            Dim i As Integer = 0
            Dim qrystr As String = Nothing
            Dim billNoId As Long = 0
            Dim billNoCodeId As Long = 0
            Dim admissionNo As Integer = admNo
            Dim cmdInsertFees As OleDb.OleDbCommand
            Dim BBPSGatewayId As Long = 0
            Dim updatedFine As Boolean = False
            billNoCodeId = getNewIdFromAccess("BillNoCode", "unFeesCollection",
                                                  cn, transObj)

            ' Numbering left normal lines sharing a number, so the second line finds its number
            ' already present, skips the header insert and adds its detail under the billNoId from
            ' the previous iteration (0 before any insert).
            For i = 0 To dtFeesCollection.Rows.Count - 1
                If dtFeesCollection.Rows.Item(i).Item("FeeInstallmentId").ToString = "" Then
                    Exit For
                End If
                If isExistBill(dtFeesCollection.Rows.Item(i).Item("FeeBillNo").ToString, transObj) = False Then
                    ' The fine is written on the first header only; later headers of the same
                    ' payment store 0.
                    If updatedFine = True Then
                        fine = 0
                    End If
                    If Not BBPSGateway Is Nothing Then
                        BBPSGatewayId = getBBPSGatewayId(BBPSGateway, transObj)
                    End If
                    billNoId = getNewIdFromAccess("BillNoId", "unFeesCollection", cn, transObj)
                    ' readFees sets these two flags opposite to each other, so exactly one INSERT
                    ' form is built.
                    If gCnstisNormal = True Then
                        qrystr = "INSERT INTO unFeesCollection (BillNoid,BillNo,BillNoCode,ColDate,AdmissionNo," & "Fine,Discount,BillNoSeries,AmtPaid,Balance,UserId,Advance,BouncedCheque,ByCheque,TELVILIOOnlineId) " &
                            "VALUES (" & billNoId & ",'" & Replace(dtFeesCollection.Rows(i).Item("FeeBillNo").ToString, "'", "''") & "'," &
                            billNoCodeId & ",'" & Replace(remitDate, "'", "''") & "'," & admNo & "," & fine & "," & 0 & "," & dtFeesCollection.Rows(i).Item("FeeBillNoSeries") & "," & 0 & "," & 0 & "," & 1 & "," & "'N'" & ",'N'" & ",'" &
                            gPaymentModePaymentgatewayShort & "','" & Replace(telvilioOnlineId, "'", "''") & "')"
                    ElseIf gCnstIsBBPS = True Then
                        qrystr = "INSERT INTO unFeesCollection (BillNoid,BillNo,BillNoCode,ColDate,AdmissionNo," & "Fine,Discount,BillNoSeries,AmtPaid,Balance,UserId,Advance,BouncedCheque,ByCheque,isBBPS,BBPSGatewayId,TELVILIOOnlineId) " &
                            "VALUES (" & billNoId & ",'" & Replace(dtFeesCollection.Rows(i).Item("FeeBillNo").ToString, "'", "''") & "'," &
                            billNoCodeId & ",'" & Replace(remitDate, "'", "''") & "'," & admNo & "," & fine & "," & 0 & "," & dtFeesCollection.Rows(i).Item("FeeBillNoSeries") & "," & 0 & "," & 0 & "," & 1 & "," & "'N'" & ",'N'" & ",'" &
                            gPaymentModePaymentgatewayShort & "'," & BBPS & "," & BBPSGatewayId & ",'" & Replace(telvilioOnlineId, "'", "''") & "')"
                    End If

                    cmdInsertFees = New OleDb.OleDbCommand(qrystr, cn, transObj)
                    cmdInsertFees.ExecuteNonQuery()

                    ' Each new bill number is also written to unFeesBillNo.
                    qrystr = "INSERT INTO unFeesBillNo (BillNo) VALUES ( '" & Replace(dtFeesCollection.Rows(i).Item("FeeBillNo").ToString, "'", "''") & "')"
                    cmdInsertFees = New OleDb.OleDbCommand(qrystr, cn, transObj)
                    cmdInsertFees.ExecuteNonQuery()
                    updatedFine = True
                End If
                ' The id is appended once per fee line, so a payment split over three lines
                ' appears three times in the confirmation list.
                strFeesCollectionId += telvilioOnlineId + ","
                qrystr = " INSERT INTO unFeesCollectionDet (BillNoId,InstallmentId,FeesId,Amount," & "Narration) " &
                " VALUES (" & billNoId & "," & dtFeesCollection.Rows(i).Item("FeeInstallmentId") & "," &
                dtFeesCollection.Rows(i).Item("FeeFeesId") & "," &
                dtFeesCollection.Rows(i).Item("FeesAmount") & ",'" &
                Replace(dtFeesCollection.Rows(i).Item("FeeNarration").ToString, "'", "''") & "')"

                cmdInsertFees = New OleDb.OleDbCommand(qrystr, cn, transObj)
                cmdInsertFees.ExecuteNonQuery()

            Next
        Catch ex As Exception
            ' Rethrown with the message only; downLoad's handler rolls back the transaction.
            Throw New Exception(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Checked through the run's transaction, so bills inserted earlier in this run count as
    ''' existing.
    ''' </summary>
    Private Function isExistBill(billNo As String, Optional sqlTran As OleDb.OleDbTransaction = Nothing) As Boolean
        Dim qrystr As String
        Dim dt As New DataTable
        qrystr = "SELECT 1 FROM unFeesCollection WHERE BillNo = '" & Replace(billNo, "'", "''") & "'"
        dt = getAccessDataTable(qrystr, conSchool, sqlTran)
        If dt.Rows.Count > 0 Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Looks up the gateway id by name; an unknown name gives 0, which is stored as the
    ''' BBPSGatewayId.
    ''' </summary>
    Private Function getBBPSGatewayId(BBPSGateway As String, Optional sqlTran As OleDb.OleDbTransaction = Nothing) As Long
        Dim dt As New DataTable
        Dim qry As String
        Dim gatewayId As Long
        qry = "SELECT GatewayId FROM unBBPSGateway WHERE GatewayName = '" & Replace(BBPSGateway, "'", "''") & "'"
        dt = getAccessDataTable(qry, conSchool, sqlTran)
        If dt.Rows.Count > 0 Then
            gatewayId = Convert.ToInt32(dt.Rows(0).Item("GatewayId"))
        Else

            gatewayId = 0
        End If
        Return gatewayId
    End Function
    ''' <summary>
    ''' Runs a query on the given connection, inside the transaction when one is passed, and returns
    ''' the first result table, or an empty table when the query returns none.
    ''' </summary>
    Private Function getAccessDataTable(sqlQry As String, Optional conVal As OleDb.OleDbConnection = Nothing, Optional sqlTran As OleDb.OleDbTransaction = Nothing) As DataTable
        Dim dtval As New DataSet
        Dim dt As New DataTable
        Dim cmd As OleDb.OleDbCommand = Nothing
        Dim sqlAdap As OleDb.OleDbDataAdapter

        cmd = New OleDb.OleDbCommand
        If sqlTran IsNot Nothing Then
            cmd.Transaction = sqlTran
        End If

        cmd.Connection = conVal
        cmd.CommandText = sqlQry
        sqlAdap = New OleDb.OleDbDataAdapter(cmd)
        sqlAdap.Fill(dtval)
        If dtval.Tables.Count > 0 Then
            cmd.Dispose()
            Return dtval.Tables(0)
        Else
            cmd.Dispose()
            Return dt
        End If
    End Function
    ''' <summary>
    ''' Returns the latest fine setting for the course and installment dated on or before the
    ''' payment. With settings of 50 from day 5 and 100 from day 15, a payment on day 20 gets 100
    ''' and one on day 10 gets 50. With no match the function returns 0. The string date is
    ''' converted to Date on the call, using the current culture.
    ''' </summary>
    Private Function getFine(installmentId As Long, courseId As Long, fineDate As Date, conVal As OleDb.OleDbConnection, sqlTran As OleDb.OleDbTransaction) As Double
        Dim dt As New DataTable
        dt = getDataTable(" SELECT TOP 1 Amount FROM unFineSetting INNER JOIN " &
                          " unFineSettingDet ON unFineSetting.SettingId = " &
                          " unFineSettingDet.SettingId WHERE courseId = " & courseId &
                          " AND InstallmentId = " & installmentId &
                          " AND FineDate <= " & sqlDate(fineDate, True) &
                          " ORDER BY FineDate DESC", conVal, sqlTran)
        If dt.Rows.Count > 0 Then Return dt.Rows(0)("Amount")

    End Function

    ''' <summary>
    ''' Saves one bus payment as a single bill for one month: takes a number, finds the student's
    ''' stop, checks the month's balance, deducts any fine and inserts header, number register and
    ''' detail.
    ''' </summary>
    Private Sub saveBusbill(courseId As Long, telvilioOnlineId As String, adminNo As Long, remitDate As String, installmentId As Long, remitAmount As Double, Optional BBPS As Integer = 0, Optional BBPSGateway As String = Nothing, Optional transObj As OleDb.OleDbTransaction = Nothing, Optional cn As OleDb.OleDbConnection = Nothing)
        Dim billNoCode As String
        Dim remQty As Double
        Dim busStopId As Long
        Dim qrystr As String
        Dim billNoId As Long
        Dim fineAmount As Double = 0
        Dim billNoSeries As String
        Dim totalFine As Double = 0
        Dim fineInst As Integer = 0
        Dim BBPSGatewayId As Long = 0
        If isPaymentGatewaySepSeries Then
            billNoSeries = getBillNoSeries(-1, "N", 1, "BUS", gPaymentModePaymentgatewayShort, False, transObj, cn).ToString()
        Else
            billNoSeries = getBillNoSeries(-1, "N", 1, "BUS", "", False, transObj, cn).ToString()
        End If
        ' Separate bus series numbers get a "B" before schoolId; with the gateway series on, the
        ' gateway prefix comes first.
        If gDiffBusSeries = "TRUE" Then
            If isPaymentGatewaySepSeries Then
                billNoCode = gPaymentGatewayPrefix & "B" & schoolId & Convert.ToString(billNoSeries)
            Else
                billNoCode = "B" & schoolId & Convert.ToString(billNoSeries)
            End If
        Else
            If isPaymentGatewaySepSeries Then
                billNoCode = gPaymentGatewayPrefix & schoolId & Convert.ToString(billNoSeries)
            Else
                billNoCode = schoolId & Convert.ToString(billNoSeries)
            End If
        End If

        busStopId = getBusStopId(adminNo, transObj, cn)

        qrystr = busFeesToPay(adminNo, busStopId, transObj, cn)
        ' Columns 2 and 3 of busFeesToPay's result are Amount and Paid, so the column order there
        ' must not change. Example: amount 600, paid 200 leaves 400, so a bill is saved; a month
        ' with no balance, or absent from the result, saves nothing and adds no id.
        Dim drArr() As DataRow = getAccessDataTable(qrystr, cn, transObj).Select("MonthId =" & installmentId)
        remQty = 0
        Dim currentBillNoSeries As Long = Long.MinValue
        currentBillNoSeries = Convert.ToInt64(billNoSeries)
        If drArr.Length <> 0 Then

            If (Convert.ToInt64(drArr(0)(2)) - Convert.ToInt64(drArr(0)(3))) > 0 Then
                remQty = Convert.ToInt64(drArr(0)(2)) - Convert.ToInt64(drArr(0)(3))
                fineAmount = getBusFine(installmentId, courseId, remitDate, cn, transObj)
                If fineAmount > 0 Then
                    ' fineInst starts at 0, so the fine is deducted once per call for any nonzero
                    ' month id. In first-installment-only mode ffine is cleared only once per
                    ' batch on the bus path, so only the first fined bus payment in the batch is
                    ' charged.
                    If getParams("CONSIDER_FIRST_INSTALLMENT_FINE_ALONE", conReg, Nothing) = "TRUE" Then
                        If ffine = 0 Then
                            ffine = fineAmount
                            If fineInst <> installmentId Then
                                remitAmount -= fineAmount
                                fineInst = installmentId
                                totalFine += fineAmount

                            End If
                        End If
                    Else
                        If fineInst <> installmentId Then
                            remitAmount -= fineAmount
                            fineInst = installmentId
                            totalFine += fineAmount

                        End If
                    End If
                End If


                If BBPSGateway IsNot Nothing Then
                    BBPSGatewayId = getBBPSGatewayId(BBPSGateway, transObj)
                End If
                billNoId = getNewIdFromAccess("BillNoId", "unBusFeesCollection", cn, transObj)
                ' Cancelled is stored as NULL and BouncedCheque as 'N', which is what busFeesToPay
                ' counts as paid on later runs.
                If gCnstisNormal = True Then
                    qrystr = " INSERT INTO unBusFeesCollection (BillNoId, BillNo, AdmissionNo,  " &
             "ColDate, Fine, Discount, BillNoSeries, BusStopId,ByCheque,UserId, Remarks,Cancelled," &
             "Advance,BouncedCheque,AmtPaid,Balance,TELVILIOOnlineId) " &
             "VALUES (" & billNoId & ",'" & Replace(billNoCode, "'", "''") & "'," & adminNo & ",'" & Replace(remitDate, "'", "''") & "'," &
             totalFine & "," & 0 & "," & currentBillNoSeries & "," & busStopId & ",'" & gPaymentModePaymentgatewayShort & "'," & 1 & ",''," & "NULL,'N','N'," & 0 & "," & 0 & ",'" & Replace(telvilioOnlineId, "'", "''") & "')"
                Else
                    qrystr = " INSERT INTO unBusFeesCollection (BillNoId, BillNo, AdmissionNo,  " &
         "ColDate, Fine, Discount, BillNoSeries, BusStopId,ByCheque,UserId, Remarks,Cancelled," &
         "Advance,BouncedCheque,AmtPaid,Balance,IsBBPS,BBPSGatewayId,TELVILIOOnlineId) " &
         "VALUES (" & billNoId & ",'" & Replace(billNoCode, "'", "''") & "'," & adminNo & ",'" & Replace(remitDate, "'", "''") & "'," &
         totalFine & "," & 0 & "," & currentBillNoSeries & "," & busStopId & ",'" & gPaymentModePaymentgatewayShort & "'," & 1 & ",''," & "NULL,'N','N'," & 0 & "," & 0 & "," & BBPS & "," & BBPSGatewayId & ",'" & Replace(telvilioOnlineId, "'", "''") & "')"
                End If

                Dim cmdInsertFees As New OleDb.OleDbCommand(qrystr, cn, transObj)
                cmdInsertFees.ExecuteNonQuery()
                strFeesCollectionId += telvilioOnlineId + ","
                ' The number goes to the bus register when bus has its own series, otherwise to
                ' the register shared with general fees.
                If gDiffBusSeries = "TRUE" Then
                    qrystr = "INSERT INTO unBusFeesBillNo (BillNo) VALUES ( " & strSQL(billNoCode) & " )"
                    cmdInsertFees = New OleDb.OleDbCommand(qrystr, cn, transObj)
                    cmdInsertFees.ExecuteNonQuery()
                Else
                    qrystr = "INSERT INTO unFeesBillNo (BillNo) VALUES ( " & strSQL(billNoCode) & " )"
                    cmdInsertFees = New OleDb.OleDbCommand(qrystr, cn, transObj)
                    cmdInsertFees.ExecuteNonQuery()
                End If

                ' The detail amount is the payment after the fine, not limited to the balance: 650
                ' paid with a fine of 50 records 600 against the month.
                qrystr = "INSERT INTO unBusFeesCollectionDet (BillNoId,  " &
                    "MonthId,Amount) " &
                    "VALUES (" &
                    billNoId & "," & installmentId & "," &
                    remitAmount &
                    ")"
                cmdInsertFees = New OleDb.OleDbCommand(qrystr, cn, transObj)
                cmdInsertFees.ExecuteNonQuery()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns the student's assigned bus stop, excluding students listed in unStudentsAvoided.
    ''' When no row matches, ExecuteScalar returns Nothing and Convert.ToInt32 turns it into 0.
    ''' </summary>
    Private Function getBusStopId(admissionNo As Long, Optional sqlTran As OleDb.OleDbTransaction = Nothing, Optional cn As OleDb.OleDbConnection = Nothing) As Long
        Dim qry As String = "SELECT UnStudentBusStop.BusStopId " &
            "FROM (Students  INNER JOIN UnStudentBusStop ON Students.AdmissionNo = " &
            " UnStudentBusStop.AdmissionNo) LEFT JOIN unStudentsAvoided " &
            " ON Students.AdmissionNo = unStudentsAvoided.AdmissionNo " &
            " WHERE Students.AdmissionNo = " &
            admissionNo & " AND unStudentsAvoided.AdmissionNo IS NULL "

        getBusStopId = Convert.ToInt32(New OleDb.OleDbCommand(qry, cn, sqlTran).ExecuteScalar())
    End Function
    ''' <summary>
    ''' Returns SQL listing each bus month for the student with amount due (after add-or-less) and
    ''' amount paid. Paid months come from the stop schedule, the student's own schedule and
    ''' transfer schedules joined to payments; unpaid months are added with Paid 0.
    ''' </summary>
    Private Function busFeesToPay(admissionNo As Long, busStopId As Long, Optional sqlTran As OleDb.OleDbTransaction = Nothing, Optional cn As OleDb.OleDbConnection = Nothing) As String
        Dim strQry As String = Nothing
        Dim strQryTemp As String = Nothing
        Dim strPaidFees As String = Nothing
        Dim strAddOrLess As String = Nothing
        Dim strSchedule As String = Nothing
        Dim strStudentSchedule As String = Nothing
        Dim strStudentTransferSchedule As String = Nothing
        Dim strAdvancedPaidInst As String = Nothing
        Dim strPaidAdvanceFees As String = Nothing
        Dim strMonths_1 As String = Nothing

        strPaidFees = "SELECT BusStopId, MonthId, Amount FROM unBusFeesCollection" &
          " INNER JOIN unBusFeesCollectionDet ON unBusFeesCollection.BillNoId  = " &
          "unBusFeesCollectionDet.BillNoId WHERE AdmissionNo = " & admissionNo &
          " AND Cancelled IS NULL AND BouncedCheque = 'N'"

        strAdvancedPaidInst = "SELECT unBusFeesCollectionDet.MonthId  " &
    "FROM unBusFeesCollection INNER JOIN " &
      "unBusFeesCollectionDet ON unBusFeesCollection.BillNoId = " &
      "unBusFeesCollectionDet.BillNoId WHERE unBusFeesCollection.AdmissionNo=" & admissionNo &
      " AND Cancelled IS NULL AND BouncedCheque = 'N' AND Advance = 'Y'"

        strPaidAdvanceFees = "SELECT unBusAdvanceSettled.BusStopId, unBusAdvanceSettledDet.MonthId, " &
          "unBusAdvanceSettledDet.Amount FROM unBusAdvanceSettled INNER JOIN unBusAdvanceSettledDet " &
          "ON unBusAdvanceSettled.BusSettledId = unBusAdvanceSettledDet.BusSettledId WHERE " &
          "unBusAdvanceSettled.AdmissionNo=" & admissionNo & " AND " &
           "unBusAdvanceSettledDet.MonthId NOT IN (" & strAdvancedPaidInst & " )"

        ' Payments and advance settlements are summed per stop and month, so several partial bills
        ' for one month count as one paid total.
        strPaidFees = "SELECT BusStopId, MonthId, Sum(Amount) AS PaidAmt " &
        "FROM (" & strPaidFees & " UNION ALL " & strPaidAdvanceFees &
      ") AS Z1 GROUP BY BusStopId, MonthId"

        ' Months overridden by a stop change or by a student-specific schedule are left out here,
        ' because those months come from their own queries below.
        strSchedule = "SELECT BusStopId, MonthId, Amount FROM unBusSchedule  " &
        "WHERE PassengerTypeId = " & studentPassenger &
        " AND MonthId NOT IN (SELECT MonthId FROM unStudentBusStopChange WHERE " &
          " AdmissionNo = " & admissionNo & ") AND MonthId NOT IN (SELECT MonthId  FROM unStudentBusFeesScHedule WHERE AdmissionNo = " & admissionNo & ")"


        strQry = "SELECT Q1.BusStopId, Q1.MonthId, Amount, PaidAmt AS Paid  " &
          "FROM (" & strSchedule & ") AS Q1 INNER JOIN " &
          "(" & strPaidFees & ") AS Q2 ON " &
          " Q1.BusStopId = Q2.BusStopId AND Q1.MonthId = Q2.MonthId"

        'Students schedule
        strStudentSchedule = "SELECT MonthID, Amount FROM unStudentBusFeesScHedule " &
        " WHERE AdmissionNo = " & admissionNo

        ' Student-specific schedule rows have no stop of their own, so the stop from getBusStopId
        ' is written into each row.
        strStudentSchedule = "SELECT " & busStopId & " AS BusStopId, Q1.MonthId, Q1.Amount, SUM(PaidAmt) AS Paid  " &
          "FROM (" & strStudentSchedule & ") AS Q1 INNER JOIN " &
          "(" & strPaidFees & ") AS Q2 ON " &
          " Q1.MonthId = Q2.MonthId GROUP BY Q1.MonthId, Q1.Amount"

        'Student Transfer schdedule
        strStudentTransferSchedule = "SELECT unBusSchedule.BusStopId, unBusSchedule.MonthId, Amount FROM " &
    "unBusSchedule  INNER JOIN unStudentBusStopChange ON unBusSchedule.BusStopId = " &
     " unStudentBusStopChange.BusStopId AND unBusSchedule.MonthId = " &
     " unStudentBusStopChange.MonthId WHERE unBusSchedule.PassengerTypeId = " & studentPassenger &
     " AND unStudentBusStopChange.AdmissionNo = " & admissionNo

        strStudentTransferSchedule = "SELECT Q1.BusStopId, Q1.MonthId, Q1.Amount, SUM(PaidAmt) AS Paid  " &
          "FROM (" & strStudentTransferSchedule & ") AS Q1 INNER JOIN " &
          "(" & strPaidFees & ") AS Q2 ON " &
          " Q1.MonthId = Q2.MonthId GROUP BY Q1.BusStopId, Q1.MonthId, Q1.Amount"

        strQry = "SELECT BusStopId, MonthId, Amount, Paid FROM " &
        "(" & strQry & " UNION ALL " & strStudentSchedule & " UNION ALL " & strStudentTransferSchedule &
     ") AS Q1"

        strMonths_1 = "SELECT unBusSchedule.BusStopId, MonthId, Amount FROM unBusSchedule " &
      " INNER JOIN unStudentBusStop ON unBusSchedule.BusStopId = " &
     " unStudentBusStop.BusStopId WHERE unBusSchedule.PassengerTypeId = " & studentPassenger &
     " AND unStudentBusStop.AdmissionNo = " & admissionNo & " AND MonthId NOT IN " &
     "(SELECT MonthId  FROM unStudentBusStopChange WHERE AdmissionNo = " & admissionNo & ")" &
     " AND MonthId NOT IN (SELECT MonthId FROM unStudentBusFeesScHedule WHERE AdmissionNo = " & admissionNo & ")"

        strQryTemp = "SELECT unBusSchedule.BusStopId, unBusSchedule.MonthId, Amount FROM " &
      "unBusSchedule  INNER JOIN unStudentBusStopChange ON unBusSchedule.BusStopId = " &
       " unStudentBusStopChange.BusStopId AND unBusSchedule.MonthId = " &
       " unStudentBusStopChange.MonthId WHERE unBusSchedule.PassengerTypeId = " & studentPassenger &
       " AND unStudentBusStopChange.AdmissionNo = " & admissionNo

        strStudentSchedule = "SELECT " & busStopId & " AS BusStopId, MonthID, Amount FROM " &
    " unStudentBusFeesScHedule WHERE AdmissionNo = " & admissionNo


        ' WHERE 1=1 allows the paid-months filter to be appended with AND, or not at all.
        strMonths_1 = "SELECT BusStopId, MonthId, Amount, 0 AS Paid FROM " & "(" & strMonths_1 & " UNION ALL " &
            strQryTemp & " UNION ALL " & strStudentSchedule & ") AS Q1 WHERE 1=1"

        Dim dtpaid As New DataTable
        Dim strmnths As String = Nothing
        ' The paid query is run now only to collect month ids; paid months 3 and 4 become "3, 4",
        ' so those months are not listed again as unpaid.
        dtpaid = getAccessDataTable(strPaidFees, cn, sqlTran)
        If dtpaid.Rows.Count > 0 Then
            For i As Integer = 0 To dtpaid.Rows.Count - 1
                If Not String.IsNullOrEmpty(strmnths) Then
                    strmnths += ", "
                End If
                strmnths &= dtpaid.Rows(i).Item("MonthId")
            Next
        End If

        ' The filter is added only when there is at least one paid month, which avoids an empty
        ' NOT IN list.
        If Not String.IsNullOrEmpty(strmnths) Then
            strMonths_1 += " AND MonthId NOT IN (" & strmnths & ")"
        End If

        strQry = "SELECT BusStopId, MonthId, Amount, Paid FROM " &
            "(" & strQry & "  UNION ALL " & strMonths_1 & ") AS Q1 "

        strAddOrLess = "SELECT MonthID, Amount AS AddorLess FROM " &
      "unStudentBusFeesLess  WHERE AdmissionNo = " & admissionNo

        strQryTemp = "SELECT Q1.BusStopId, Q1.MonthId, (Amount + IIF(ISNULL(AddorLess),0,AddorLess)) AS Amount, Paid  " &
          "FROM (" & strQry & ") AS Q1 LEFT JOIN " &
          "(" & strAddOrLess & ") AS Q2 ON " &
          " Q1.MonthId = Q2.MonthId"


        ' Month names and order are joined from unBusMonths; a month missing there drops out of
        ' the result entirely.
        strQryTemp = "SELECT Q1.MonthId, Q2.BusMonthName, Q1.Amount, Q1.Paid,Q2.BusMonthOrder " &
            " FROM (" & strQryTemp & ") AS Q1 INNER JOIN unBusMonths AS Q2 ON Q1.MonthId = " &
            "  Q2.MonthId "

        strQryTemp += " ORDER BY Q2.BusMonthOrder"
        Return strQryTemp
    End Function

    ''' <summary>
    ''' Same lookup as getFine, on the bus fine tables by month; the amount is passed through
    ''' uNullNum, and no matching row gives 0.
    ''' </summary>
    Private Function getBusFine(monthId As Long, courseId As Long, fineDate As Date, conVal As OleDb.OleDbConnection, sqlTran As OleDb.OleDbTransaction) As Double
        Dim dt As New DataTable
        dt = getDataTable(" SELECT TOP 1 Amount FROM unBusFineSetting INNER JOIN " &
    " unBusFineSettingDet ON unBusFineSetting.SettingId = unBusFineSettingDet.SettingId " &
    " WHERE courseId = " & courseId & " AND " &
    " MonthId = " & monthId & " AND FineDate <= " &
    sqlDate(fineDate, True) & " ORDER BY FineDate DESC", conVal, sqlTran)
        If dt.Rows.Count > 0 Then Return uNullNum(dt.Rows(0)("Amount"))
    End Function

    ''' <summary>
    ''' Reports the saved ids and the downloaded file name to the service; the reply replaces
    ''' strOnlineResponse so a failure can be shown. A return of 0 maps to False.
    ''' </summary>
    Private Function confirmDownload() As Boolean
        Dim ret As Integer

        Dim p As New telviLioOnline.UploadData

        p.schoolId = getParams("TELVILIO_ONLINE_SCHOOL_ID", conReg, Nothing)
        p.installationId = txtInstllationId.Text
        p.academicYear = gAcademicYearDesc
        p.baseAddress = strBaseAddress
        p.fileActionKey = If(rbtFeesSchedule.Checked, "DOWNLOAD_GENERALFEES", "DOWNLOAD_BUSFEES")
        p.feeCollectionIds = strFeesCollectionId
        p.fileName = strFileName

        ret = p.ConfirmFees
        strOnlineResponse = p.onlineResponse
        p = Nothing
        Return IIf(ret = 0, False, True)
    End Function
    ''' <summary>
    ''' Shows a wait cursor during setup and restores it on both success and error.
    ''' </summary>
    Private Sub frmDownloadFees_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Me.Cursor = Cursors.WaitCursor
            init()
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    ''' <summary>
    ''' Validates settings and connectivity first. When the authenticated-user setting equals the
    ''' fixed literal the download starts at once; otherwise the login dialog is opened with this
    ''' form's name in strFormName.
    ''' </summary>
    Private Sub btnDownload_Click(sender As Object, e As EventArgs) Handles btnDownload.Click
        Try
            Me.Cursor = Cursors.WaitCursor
            If isDownload() = True Then

                If CheckForInternetConnection() = True Then
                    If getParams("TELVILIO_ONLINE_ISAUTHENTICATEDUSER", conReg, Nothing) = "z†‰‰|z‹" Then
                        frmUserLogin.strFormName = Me.Name
                        downLoad()
                    Else
                        frmUserLogin.strFormName = Me.Name
                        frmUserLogin.BringToFront()
                        frmUserLogin.ShowDialog()
                    End If

                Else
                    ' Without a connection nothing is downloaded and the login form is closed.
                    uMsgE("Internet Connection not properly set")
                    frmUserLogin.Close()
                End If
            End If
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            errorTrap(ex.Message, "Item")
        End Try
    End Sub

    ''' <summary>
    ''' Disposes the form and then closes it.
    ''' </summary>
    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        MyBase.Dispose()
        Me.Close()
    End Sub

End Class
