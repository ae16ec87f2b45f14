' Builds Jet-style SQL text (IIf, IsNull, TOP) for one student's fees: the scheduled, paid and
' still-due amounts per installment, per merchant account for one installment, and per bus month.
' Each query is assembled by nesting earlier strings as derived tables: schedule sources are
' combined with UNION ALL and regrouped, then LEFT or INNER joined to grouped paid amounts. The
' course and admission-type lookups run before the schedule strings are built because the
' course-level filters embed their results, and the split query also runs a section lookup that
' sets the shared SectionId field. Most functions return SQL for the caller to execute, while the
' small lookups, the fine and exemption checks and the paid-month step of the bus query hit the
' database through getDataTable. The upload function hands form and class-level values to an
' UploadData object and keeps its response in strOnlineResponse.
Imports System.Data.OleDb
Imports Newtonsoft.Json.Linq
Imports telviLioOnline

Partial Public Class frmFeesUploadData
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns SQL with one row per installment giving fees Amount, Paid and Due, ordered by
    ''' InstallmentOrder. Fees are the student schedule, the course/admission-type schedule and
    ''' add-or-less rows summed per installment. Paid is collections plus advance settlements.
    ''' Example: 5000 + 2000 + (-500) gives Amount 6500, and with 4000 paid, Due is 2500.
    ''' </summary>
    Private Function designAmountToPaidQry(ByVal admissionNoId As Long) As String
        Dim strAmountScheduleQry, strCrScheduleQry, strAolScheduleQry As String
        Dim strAmountPaidScheduleQry, strCrPaidScheduleQry, strVbcChkQry As String
        Dim strAmountToPaidQry, strAmountToPaidSplitQry As String
        ' These lookups fall back to 1 and -1 when no row exists, and the course-level query
        ' embeds those values as they are.
        Dim admissionTypeId As Long = getAdmissionTypeId(admissionNoId)
        Dim coursId As Long = getCourseId(admissionNoId)

        ' Student-specific schedule summed per installment; the inner join to unFeesMaster keeps
        ' only rows whose FeesId exists there.
        strAmountScheduleQry = " SELECT unInstallmentMaster.InstallmentId, " +
        "unInstallmentMaster.InstallmentName,  unInstallmentMaster.DueDate, unInstallmentMaster.ColStartDate, " +
        " Sum(unStudentFeesSchedule.Amount) AS Amount, " +
        "unInstallmentMaster.InstallmentOrder  " +
         "FROM unInstallmentMaster INNER JOIN (unFeesMaster INNER JOIN unStudentFeesSchedule ON " +
        "unFeesMaster.FeesId = unStudentFeesSchedule.FeesId) ON  unInstallmentMaster.InstallmentId = " +
        "unStudentFeesSchedule.InstallmentId " +
         " WHERE unStudentFeesSchedule.admissionNo =  " & admissionNoId &
        " GROUP BY unInstallmentMaster.InstallmentId, " +
         "unInstallmentMaster.InstallmentName, " +
        " unInstallmentMaster.DueDate, unInstallmentMaster.ColStartDate, unInstallmentMaster.InstallmentOrder "

        ' General schedule for the student's course and admission type, summed per installment.
        strCrScheduleQry = " SELECT unInstallmentMaster.InstallmentId, " +
        "unInstallmentMaster.InstallmentName,  unInstallmentMaster.DueDate, unInstallmentMaster.ColStartDate, " +
        " Sum(unFeesSchedule.Amount) AS Amount, " +
        "unInstallmentMaster.InstallmentOrder " +
          " FROM unInstallmentMaster INNER JOIN unFeesSchedule ON " +
        "unInstallmentMaster.InstallmentId = unFeesSchedule.InstallmentId " +
        " WHERE unFeesSchedule.courseId =  " & coursId &
        " AND unFeesSchedule.AdmissionTypeId = " & admissionTypeId &
        " GROUP BY unInstallmentMaster.InstallmentId, " +
        "unInstallmentMaster.InstallmentName," +
        "unInstallmentMaster.DueDate, unInstallmentMaster.ColStartDate, " +
         "unInstallmentMaster.InstallmentOrder "

        ' Add-or-less adjustments per installment; their amounts are summed into the total exactly
        ' like the schedule amounts.
        strAolScheduleQry = " SELECT unInstallmentMaster.InstallmentId, " +
        "unInstallmentMaster.InstallmentName,  unInstallmentMaster.DueDate, unInstallmentMaster.ColStartDate, " +
        " Sum(unStudentFeesAddOrLess.Amount) AS Amount, " +
        "unInstallmentMaster.InstallmentOrder " +
         " FROM unInstallmentMaster INNER JOIN unStudentFeesAddOrLess ON " +
        "unInstallmentMaster.InstallmentId = unStudentFeesAddOrLess.InstallmentId " +
         " WHERE unStudentFeesAddOrLess.admissionNo = " & admissionNoId &
        " GROUP BY unInstallmentMaster.InstallmentId, " +
        "unInstallmentMaster.InstallmentName," +
        "unInstallmentMaster.DueDate, unInstallmentMaster.ColStartDate,  unInstallmentMaster.InstallmentOrder "

        ' UNION ALL keeps identical rows from different sources (plain UNION would merge two equal
        ' 1000 rows into one), and the outer GROUP BY then yields one FeesAmount per installment.
        strAmountToPaidQry = "SELECT InstallmentId, InstallmentName,DueDate,ColStartDate, " +
      "SUM(Amount) AS FeesAmount, InstallmentOrder " +
      " FROM (" + strAmountScheduleQry + " UNION ALL " +
      strCrScheduleQry + " UNION ALL " + strAolScheduleQry + " ) AS Q1 " +
      "GROUP BY InstallmentId,  InstallmentName,DueDate,ColStartDate,InstallmentOrder "

        ' Paid per installment counts only receipts whose Cancelled is Null and BouncedCheque is
        ' 'N'.
        strAmountPaidScheduleQry = " SELECT unInstallmentMaster.InstallmentId, " +
      "unInstallmentMaster.InstallmentName,unInstallmentMaster.DueDate, unInstallmentMaster.ColStartDate, " +
      " Sum(unFeesCollectionDet.Amount) AS Amount," +
      "unInstallmentMaster.InstallmentOrder " +
       " FROM unInstallmentMaster INNER JOIN (unFeesCollection INNER JOIN unFeesCollectionDet ON " +
       " unFeesCollection.BillNoId = unFeesCollectionDet.BillNoId) ON unInstallmentMaster.InstallmentId =" +
       " unFeesCollectionDet.InstallmentId " +
       " WHERE unFeesCollection.AdmissionNo =  " & admissionNoId &
       " AND unFeesCollection.Cancelled IS NULL  AND unFeesCollection.BouncedCheque ='N' " +
       " GROUP BY unInstallmentMaster.InstallmentId, unInstallmentMaster.InstallmentName,unInstallmentMaster.DueDate, " +
       "unInstallmentMaster.ColStartDate, unInstallmentMaster.InstallmentOrder "

        ' Installments that already have an advance receipt among the valid collections; used only
        ' as a NOT IN list below.
        strVbcChkQry = "SELECT unFeesCollectionDet.InstallmentId " +
        " FROM unFeesCollection INNER JOIN unFeesCollectionDet ON unFeesCollection.BillNoId = unFeesCollectionDet.BillNoId" +
        " WHERE unFeesCollection.AdmissionNo=" & admissionNoId &
        " AND Cancelled IS NULL AND BouncedCheque = 'N' AND Advance = 'Y'"

        ' Advance-settled amounts count as paid only for installments absent from the
        ' advance-receipt list, so such an installment takes its paid amount from the collection
        ' sum alone.
        strCrPaidScheduleQry = " SELECT unFeesAdvanceSettledDet.InstallmentId, " +
        "unInstallmentMaster.InstallmentName,unInstallmentMaster.DueDate, unInstallmentMaster.ColStartDate, " +
         " Sum(unFeesAdvanceSettledDet.Amount) AS Amount," +
         "unInstallmentMaster.InstallmentOrder " +
       " FROM unInstallmentMaster INNER JOIN (unFeesAdvanceSettled INNER JOIN " +
        "unFeesAdvanceSettledDet ON unFeesAdvanceSettled.FeesSettledId = unFeesAdvanceSettledDet.FeesSettledId) " +
       " ON unInstallmentMaster.InstallmentId = unFeesAdvanceSettledDet.InstallmentId " +
       " WHERE unFeesAdvanceSettled.AdmissionNo = " & admissionNoId &
       " AND unFeesAdvanceSettledDet.InstallmentId NOT IN (" + strVbcChkQry + ")" +
       " GROUP BY unFeesAdvanceSettledDet.InstallmentId, unInstallmentMaster.InstallmentName,unInstallmentMaster.DueDate," +
       " unInstallmentMaster.ColStartDate, unInstallmentMaster.InstallmentOrder "

        ' Reassigns the variable while embedding its earlier text, so this must come after the raw
        ' collection query above; the result is PAmount per installment.
        strAmountPaidScheduleQry = "SELECT InstallmentId, InstallmentName, DueDate,ColStartDate,SUM(Amount) AS PAmount," +
                  "InstallmentOrder  " +
                  " FROM (" + strAmountPaidScheduleQry + " UNION ALL " + strCrPaidScheduleQry + ") AS Z1" +
                  " GROUP BY InstallmentId, InstallmentName, DueDate,ColStartDate, InstallmentOrder"

        ' LEFT JOIN keeps installments with no payment: Paid is then Null, and the IIf/IsNull pair
        ' treats it as 0 in Due (FeesAmount 3000, no receipts gives Due 3000). Paid rows with no
        ' matching fee row are dropped.
        strAmountToPaidSplitQry = "SELECT Q1.InstallmentId, Q1.InstallmentName, Q1.FeesAmount as Amount," +
      "Q1.DueDate,Q1.ColStartDate, Q2.PAmount AS Paid, IIf (isnull(Q1.FeesAmount), 0, Q1.FeesAmount)-" +
      "IIf(isnull(Q2.PAmount),0,Q2.PAmount) as Due,Q1.InstallmentOrder " +
      " FROM (" + strAmountToPaidQry + ")AS Q1" +
      " LEFT JOIN (" + strAmountPaidScheduleQry + " ) AS Q2 " +
        "ON (Q1.InstallmentId = Q2.InstallmentId) "

        ' Appended to the outermost SELECT so the sort applies to the final rows rather than to a
        ' derived table.
        Dim strOrderBy = " ORDER BY Q1.InstallmentOrder "

        designAmountToPaidQry = strAmountToPaidSplitQry + strOrderBy

    End Function

    ''' <summary>
    ''' Returns SQL giving, for the installment InstallmentonID, the outstanding amount per merchant
    ''' account (code, IFSC, account number). It works per fee: course schedule plus matching
    ''' adjustments, unioned with student rows, minus paid per fee, zero rows dropped, then joined
    ''' to group and merchant settings and summed per account.
    ''' </summary>
    Private Function designAmountToPaidSplitQry(ByVal admissionNoId As Long, InstallmentonID As Long) As String
        Dim strAmountScheduleQry, strCrScheduleQry, strAolScheduleQry As String
        Dim strAmountPaidScheduleQry, strCrPaidScheduleQry, strVbcChkQry As String
        Dim strAmountToPaidSplitQry As String
        Dim admissionTypeId As Long = getAdmissionTypeId(admissionNoId)
        Dim coursId As Long = getCourseId(admissionNoId)
        ' Executed at once rather than embedded, because its value is written into the SQL text as
        ' a literal.
        Dim strSection As String = "SELECT  DISTINCT   Courses.SectionID
                     FROM  Students INNER JOIN
                     Courses ON Students.CourseID = Courses.CourseID  Where AdmissionNo=" & admissionNoId
        Dim DtSection As DataTable = New DataTable
        DtSection = getDataTable(strSection)
        ' Rows(0) needs at least one row, so a student with no matching course raises an error
        ' before any SQL is built. The value goes into the class-level SectionId, which the filter
        ' below embeds.
        SectionId = DtSection.Rows(0)("SectionId")
        ' Course-level schedule kept per fee, not summed, so later steps can match adjustments and
        ' payments fee by fee.
        strAmountScheduleQry = "SELECT unFeesSchedule.FeesId, unFeesMaster.FeesName,GroupId, " +
                               "unFeesSchedule.Amount, unFeesSchedule.InstallmentId, unInstallmentMaster.InstallmentName," +
                               "InstallmentOrder, FeesOrder, " +
                               " unFeesSchedule.Narration " +
                               "FROM unInstallmentMaster INNER JOIN (unFeesMaster INNER JOIN unFeesSchedule ON " +
                               "unFeesMaster.FeesId = unFeesSchedule.FeesId) ON unInstallmentMaster.InstallmentId = " +
                               "unFeesSchedule.InstallmentId " +
                               "WHERE unFeesSchedule.CourseId=" & coursId &
                               " AND unFeesSchedule.AdmissionTypeId=" & admissionTypeId

        ' Column list and order match the Q1 projection built below, which the UNION ALL further
        ' down requires.
        strCrScheduleQry = "SELECT unStudentFeesSchedule.FeesId, unFeesMaster.FeesName,GroupId, " +
                           "unStudentFeesSchedule.Amount, unStudentFeesSchedule.InstallmentId, unInstallmentMaster.InstallmentName," +
                           "InstallmentOrder, FeesOrder, " +
                           " unStudentFeesSchedule.Narration " +
                           "FROM unInstallmentMaster INNER JOIN (unFeesMaster INNER JOIN unStudentFeesSchedule ON " +
                           " unFeesMaster.FeesId = unStudentFeesSchedule.FeesId) ON unInstallmentMaster.InstallmentId = " +
                           " unStudentFeesSchedule.InstallmentId " +
                           "WHERE unStudentFeesSchedule.AdmissionNo=" & admissionNoId

        ' Raw adjustment rows, not grouped; each row matching a fee and installment joins to that
        ' fee's course row.
        strAolScheduleQry = "SELECT FeesId, Amount AS aolAmt, InstallmentId, Narration " +
                                 " FROM unStudentFeesAddOrLess" +
                                  " WHERE AdmissionNo=" & admissionNoId

        ' Valid (not cancelled, not bounced) collection lines per fee and installment.
        strAmountPaidScheduleQry = "SELECT unFeesCollectionDet.FeesId, unFeesCollectionDet.InstallmentId, unFeesCollectionDet.Amount" +
                                   " FROM unFeesCollection INNER JOIN unFeesCollectionDet ON" +
                                   " unFeesCollection.BillNoId = unFeesCollectionDet.BillNoId" +
                                   " WHERE unFeesCollection.AdmissionNo=" & admissionNoId &
                                   " AND Cancelled IS NULL AND BouncedCheque = 'N' "

        ' Same advance-receipt check as in the installment-level query, used to keep settlements
        ' from adding to those installments.
        strVbcChkQry = "SELECT unFeesCollectionDet.InstallmentId " +
                        " FROM unFeesCollection INNER JOIN unFeesCollectionDet ON unFeesCollection.BillNoId = unFeesCollectionDet.BillNoId" +
                        " WHERE unFeesCollection.AdmissionNo=" & admissionNoId &
                        " AND Cancelled IS NULL AND BouncedCheque = 'N' AND Advance = 'Y'"

        strCrPaidScheduleQry = "SELECT unFeesAdvanceSettledDet.FeesId, unFeesAdvanceSettledDet.InstallmentId," +
                               " unFeesAdvanceSettledDet.Amount" +
                            " FROM unFeesAdvanceSettled INNER JOIN unFeesAdvanceSettledDet ON" +
                            " unFeesAdvanceSettled.FeesSettledId = unFeesAdvanceSettledDet.FeesSettledId" +
                            " WHERE unFeesAdvanceSettled.AdmissionNo=" & admissionNoId &
                            " AND unFeesAdvanceSettledDet.InstallmentId NOT IN (" + strVbcChkQry + " ) "

        ' Sums collections and settlements to PAmount per FeesId and InstallmentId, the key the
        ' later LEFT JOIN matches on.
        strAmountPaidScheduleQry = "SELECT FeesId, InstallmentId, Sum(Amount) AS PAmount" +
                                " FROM (" + strAmountPaidScheduleQry + " UNION ALL " + strCrPaidScheduleQry + ") AS Z1" +
                               " GROUP BY FeesId, InstallmentId"

        ' Amount is the course schedule amount plus any adjustment, and the adjustment's narration
        ' replaces the schedule's when present. Example: 1000 with an adjustment of -200 gives
        ' 800.
        strAmountToPaidSplitQry = "SELECT Q1.FeesId, Q1.FeesName,Q1.GroupId,(Q1.Amount +" +
                                  " iif(isnull(Q2.aolAmt),0,Q2.aolAmt))  AS Amount, Q1.InstallmentId, Q1.InstallmentName, " +
                                  " Q1.InstallmentOrder, Q1.FeesOrder, " +
                                  " IIF (ISNULL (Q2.Narration), Q1.Narration, Q2.Narration) AS Narration" +
                                  " FROM (" + strAmountScheduleQry + ") AS Q1" +
                                  " LEFT JOIN (" + strAolScheduleQry + " ) AS Q2" +
                                  " ON (Q1.InstallmentId = Q2.InstallmentId) AND (Q1.FeesId  = Q2.FeesId)"
        ' Adds student-specific rows, which carry no adjustment; the wrapper has no alias because
        ' the next step aliases it as Q1.
        strAmountToPaidSplitQry = "SELECT * FROM (" + strAmountToPaidSplitQry + " UNION ALL " + strCrScheduleQry + ")"


        ' Subtracts paid per fee, counting no payment as 0. Example: 800 due with 300 paid leaves
        ' 500, and a fully paid fee leaves 0.
        strAmountToPaidSplitQry = "SELECT Q1.FeesId, Q1.FeesName,Q1.GroupId, Q1.InstallmentId, Q1.InstallmentName, " +
                                  "(Q1.Amount-iif(isnull(Q2.PAmount),0,Q2.PAmount)) AS Amount, " +
                                  "Q1.InstallmentOrder, Q1.FeesOrder, Q1.Narration" +
                                  " FROM (" + strAmountToPaidSplitQry + ") AS Q1 LEFT JOIN ( " + strAmountPaidScheduleQry + " ) AS Q2" +
                                  " ON (Q1.InstallmentId = Q2.InstallmentId) AND (Q1.FeesId = Q2.FeesId)"

        ' Inner joins drop fees with no group or merchant mapping, Amount<>0 removes fees already
        ' settled, and the section filter keeps rows whose SectionId is Null or equal to the
        ' student's section.
        strAmountToPaidSplitQry = "SELECT Q3.*, unGroupMaster.GroupType, unGroupMaster.BillNoPrefix, unGroupMaster.StartingBillNo," +
                                  "unAccountMerchantFees.AccountMerchantId, unAccountMerchant.AccountMerchantCode,unAccountMerchant.IFSC,unAccountMerchant.AccountNo" +
                                  " FROM( unGroupMaster INNER JOIN (" + strAmountToPaidSplitQry + ") AS Q3 ON " +
                                  " unGroupMaster.GroupId = Q3.GroupId) INNER JOIN ((unAccountMerchant INNER JOIN unAccountMerchantFees ON" +
                                  " unAccountMerchant.AccountMerchantId = unAccountMerchantFees.AccountMerchantId) INNER JOIN " +
                                  "unAccountMerchantFeesDet ON unAccountMerchantFees.SettingId = unAccountMerchantFeesDet.SettingId) " +
                                  "ON Q3.FeesId = unAccountMerchantFeesDet.FeesId WHERE (((Q3.[Amount])<>0)) and  ( SectionId IS NULL or SectionId= " & SectionId & ")" +
                                  " ORDER BY Q3.InstallmentOrder, Q3.FeesOrder "


        ' Keeps only the requested installment and sums per merchant account. Example: two fees of
        ' 500 and 300 mapped to the same account give SumOfAmount 800.
        strAmountToPaidSplitQry = "SELECT Q4.InstallmentId, Q4.InstallmentName, Q4.InstallmentOrder, Q4.AccountMerchantId, " +
                        "Q4.AccountMerchantCode,Q4.IFSC,Q4.AccountNo, Sum(Q4.Amount) AS SumOfAmount From (" + strAmountToPaidSplitQry + ") as Q4 where Q4.InstallmentId=" & InstallmentonID &
                        "  GROUP BY Q4.InstallmentId, Q4.InstallmentName, Q4.InstallmentOrder, Q4.AccountMerchantId," +
                        " Q4.AccountMerchantCode,Q4.IFSC,Q4.AccountNo ORDER BY Q4.InstallmentOrder, Q4.AccountMerchantCode"


        ' Returned as SQL text only; nothing here executes it.
        designAmountToPaidSplitQry = strAmountToPaidSplitQry
    End Function

    ''' <summary>
    ''' Returns the student's admission type, or 1 when no row exists. The installment and split
    ''' queries embed this value.
    ''' </summary>
    Private Function getAdmissionTypeId(admissionNo As Long) As Long
        Dim dtTemp As New DataTable
        Dim strQry As String =
            "SELECT AdmissionTypeId From unStudentAdmissionType  WHERE AdmissionNo=" & admissionNo

        dtTemp = getDataTable(strQry)
        If dtTemp.Rows.Count > 0 Then
            getAdmissionTypeId = dtTemp.Rows(0)("AdmissionTypeId")
        Else
            getAdmissionTypeId = 1
        End If
    End Function

    ''' <summary>
    ''' Returns the student's CourseId, or -1 when the student row is missing.
    ''' </summary>
    Private Function getCourseId(admissionNo As Long) As Long
        Dim dtTemp As New DataTable
        Dim strQry As String =
            "SELECT CourseId FROM Students WHERE AdmissionNo=" & admissionNo

        dtTemp = getDataTable(strQry)
        If dtTemp.Rows.Count > 0 Then
            getCourseId = dtTemp.Rows(0)("CourseId")
        Else
            getCourseId = -1
        End If
    End Function


    ''' <summary>
    ''' Returns the bus fine for a course and month from the setting with the latest FineDate on or
    ''' before the server date. With no setting the function returns 0, the default value of a
    ''' Double.
    ''' </summary>
    Private Function getBusFine(ByVal monthId As Long, ByVal courseId As Long) As Double

        Dim strFineQry As String
        Dim dtAmount As New DataTable
        ' The server date, not the local clock, sets which fine settings have taken effect.
        Dim tempDateObj As Date = getServerDate()

        strFineQry = " SELECT TOP 1 Amount FROM unBusFineSetting INNER JOIN " +
         " unBusFineSettingDet ON unBusFineSetting.SettingId = unBusFineSettingDet.SettingId " +
         " WHERE courseId = " & courseId & " AND  MonthId = " & monthId &
         " AND FineDate <= " + sqlDate(tempDateObj, True) + " ORDER BY FineDate DESC"

        dtAmount = getDataTable(strFineQry)
        ' uNullNum converts the column value before it is assigned.
        If dtAmount.Rows.Count > 0 Then getBusFine = uNullNum(dtAmount.Rows(0)("Amount"))

    End Function

    ''' <summary>
    ''' Same latest-setting rule as the bus fine, keyed by installment and run on the conSchool
    ''' connection. With no matching row the result is 0.
    ''' </summary>
    Private Function getFine(ByVal installmentId As Long, ByVal courseId As Long) As Double

        Dim dtAmount As New DataTable
        Dim tempDateObj As Date = getServerDate()

        dtAmount = getDataTable(" SELECT TOP 1 Amount FROM unFineSetting INNER JOIN " +
         " unFineSettingDet ON unFineSetting.SettingId = " +
         " unFineSettingDet.SettingId" +
         " WHERE courseId = " & courseId & " AND InstallmentId = " & installmentId &
         " AND FineDate <= " + sqlDate(tempDateObj, True) + " ORDER BY FineDate DESC", conSchool)
        If dtAmount.Rows.Count > 0 Then getFine = (dtAmount.Rows(0)("Amount"))

    End Function


    ''' <summary>
    ''' True when the student has any row in unStudentsAvoided; otherwise the function keeps its
    ''' default of False.
    ''' </summary>
    Private Function studentAvoidedFromFees(ByVal admissionNo As Long) As Boolean
        Dim dtChk As New DataTable
        Dim strQry As String = "SELECT 1 From unStudentsAvoided " +
            "WHERE AdmissionNo=" + CStr(admissionNo)

        dtChk = getDataTable(strQry)
        If dtChk.Rows.Count > 0 Then studentAvoidedFromFees = True

        studentAvoidedFromFees = studentAvoidedFromFees
    End Function

    ''' <summary>
    ''' Returns SQL listing each bus month with Amount, Paid and Due, ordered by BusMonthOrder. It
    ''' has two halves: months with payments, joined to paid sums, and months with none, given Paid
    ''' 0. The unpaid half excludes months found by running the paid query here. For each month the
    ''' schedule comes from the standard stop schedule unless a stop change, student-specific
    ''' schedule or temporary stop change covers it.
    ''' </summary>
    Private Function busFeesToPay(admissionNo As Long, busStopId As Long) As String
        Dim dtTemp As New DataTable

        Dim strBusPaidQry, strBusScheduleQry, strStudentBusScheduleQry As String
        Dim strAddOrLessQry, strBusToPayQry As String
        Dim strBusCrScheduleQry, strBusCrPaidScheduleQry, strVbcChkQry As String
        Dim strSelectedMonth As String
        Dim i As Integer
        'bus fees paid
        strBusPaidQry = "SELECT BusStopId, MonthId, Amount FROM unBusFeesCollection " +
                  "INNER JOIN unBusFeesCollectionDet ON unBusFeesCollection.BillNoId  " +
                  "= unBusFeesCollectionDet.BillNoId" +
                  " WHERE AdmissionNo = " & admissionNo &
                  " AND Cancelled IS NULL AND BouncedCheque = 'N'"

        ' Months with an advance bus receipt; settlements for these months are excluded so each
        ' month's paid amount comes from the receipt.
        strVbcChkQry = "SELECT unBusFeesCollectionDet.MonthId " +
        " FROM unBusFeesCollection INNER JOIN unBusFeesCollectionDet ON unBusFeesCollection.BillNoId = unBusFeesCollectionDet.BillNoId" +
        " WHERE unBusFeesCollection.AdmissionNo=" & admissionNo &
        " AND Cancelled IS NULL AND BouncedCheque = 'N' AND Advance = 'Y'"


        ' Advance settlements count as bus payments only for months outside the advance-receipt
        ' list.
        strBusCrPaidScheduleQry = "SELECT unBusAdvanceSettled.BusStopId, unBusAdvanceSettledDet.MonthId, unBusAdvanceSettledDet.Amount" +
                            " FROM unBusAdvanceSettled INNER JOIN unBusAdvanceSettledDet ON unBusAdvanceSettled.BusSettledId = unBusAdvanceSettledDet.BusSettledId" +
                            " WHERE unBusAdvanceSettled.AdmissionNo=" & admissionNo &
                            " AND unBusAdvanceSettledDet.MonthId NOT IN (" + strVbcChkQry + " )"

        ' Paid per stop and month from collections plus settlements; reused both as a join source
        ' and as the month list run below.
        strBusPaidQry = "SELECT BusStopId, MonthId, Sum(Amount) AS PaidAmt" +
                        " FROM (" + strBusPaidQry + " UNION ALL " + strBusCrPaidScheduleQry + ") AS Z1" +
                        " GROUP BY BusStopId, MonthId"

        'Main Bus Schedule

        strBusScheduleQry = "SELECT BusStopId, MonthId, Amount FROM unBusSchedule " +
             " WHERE PassengerTypeId = " & 1 &
             " AND MonthId NOT IN (SELECT MonthId FROM unStudentBusStopChange " +
            "WHERE  AdmissionNo = " & admissionNo & ")" +
             " AND MonthId NOT IN (SELECT MonthId " +
             " FROM unStudentBusFeesScHedule WHERE AdmissionNo = " & admissionNo & ")" +
            " AND MonthId NOT IN (SELECT  BusMonthId " +
            " FROM unTempBusStopChange WHERE admissionNo = " & admissionNo &
            " AND BusMonthId IS NOT NULL )"


        ' Adds temporary stop-change months tagged with the busStopId argument, using the largest
        ' CalcAmount when a month has several rows.
        strBusScheduleQry = "SELECT BusStopId, MonthId, Amount FROM ( " + strBusScheduleQry + " UNION ALL " +
            " SELECT  " & busStopId & " AS BusStopId, BusMonthId AS MonthId, MAX(CalcAmount) as Amount From unTempBusStopChange" +
            " where admissionNo =  " & admissionNo &
            " AND BusMonthId IS NOT NULL " +
            " GROUP BY BusMonthId ) AS Qry"

        'main bus schedule with paid
        strBusScheduleQry = "SELECT Q1.BusStopId, Q1.MonthId, Amount, PaidAmt AS Paid " +
                            " FROM (" + strBusScheduleQry + ") AS Q1 INNER JOIN (" + strBusPaidQry + ") AS Q2" +
                            " ON  Q1.BusStopId = Q2.BusStopId AND Q1.MonthId = Q2.MonthId"

        'student schedule
        strStudentBusScheduleQry = "SELECT MonthID, Amount FROM unStudentBusFeesScHedule " +
            " WHERE AdmissionNo = " & admissionNo


        ' Student-specific months joined to payments by month only, so paid rows from different
        ' stops in the same month are summed together.
        strStudentBusScheduleQry = "SELECT " & busStopId & " AS BusStopId, Q1.MonthId, Q1.Amount, SUM(PaidAmt) AS Paid " +
                                    " FROM (" + strStudentBusScheduleQry + ") AS Q1 INNER JOIN (" + strBusPaidQry + ") AS Q2" +
                                    " ON  Q1.MonthId = Q2.MonthId GROUP BY Q1.MonthId, Q1.Amount"

        'bus stop changed schedule

        strBusCrScheduleQry = "SELECT unBusSchedule.BusStopId, unBusSchedule.MonthId, Amount FROM unBusSchedule " +
         " INNER JOIN unStudentBusStopChange ON unBusSchedule.BusStopId = " +
         " unStudentBusStopChange.BusStopId AND unBusSchedule.MonthId = " +
         " unStudentBusStopChange.MonthId WHERE unBusSchedule.PassengerTypeId = " & 1 &
         " AND unStudentBusStopChange.AdmissionNo = " & admissionNo &
         " AND unBusSchedule.MonthId NOT IN (SELECT  BusMonthId " +
         " FROM unTempBusStopChange WHERE admissionNo = " & admissionNo &
         " AND BusMonthId IS NOT NULL )"

        strBusCrScheduleQry = strBusCrScheduleQry +
              "UNION ALL " +
              " SELECT  " & busStopId & " AS BusStopId, BusMonthId, MAX(CalcAmount) as Amount From unTempBusStopChange" +
              " where admissionNo =  " & admissionNo &
              " AND BusMonthId IS NOT NULL " +
              " GROUP BY BusMonthId"


        ' Stop-change months likewise matched to payments by month only and summed per stop and
        ' month.
        strBusCrScheduleQry = "SELECT Q1.BusStopId, Q1.MonthId, Q1.Amount, SUM(PaidAmt) AS Paid " +
                               " FROM (" + strBusCrScheduleQry + ") AS Q1 INNER JOIN (" + strBusPaidQry + ") AS Q2" +
                               " ON  Q1.MonthId = Q2.MonthId GROUP BY Q1.BusStopId, Q1.MonthId, Q1.Amount"

        'bus stop changed schedule with paid

        strBusScheduleQry = "SELECT BusStopId, MonthId, Amount, Paid FROM" +
          " (" + strBusScheduleQry + " UNION ALL " + strStudentBusScheduleQry + " UNION ALL " + strBusCrScheduleQry + ") AS Q1"

        'pending fees schedule
        strBusToPayQry = "SELECT unBusSchedule.BusStopId, MonthId, Amount FROM unBusSchedule " +
        " INNER JOIN unStudentBusStop ON unBusSchedule.BusStopId = " +
        " unStudentBusStop.BusStopId" +
        " WHERE unBusSchedule.PassengerTypeId = " & 1 &
        " AND unStudentBusStop.AdmissionNo = " & admissionNo &
        " AND MonthId NOT IN (SELECT MonthId " +
         " FROM unStudentBusStopChange WHERE AdmissionNo = " & admissionNo &
         ") AND MonthId NOT IN (SELECT MonthId " +
         " FROM unStudentBusFeesScHedule WHERE AdmissionNo = " & admissionNo &
         ") AND MonthId NOT IN (SELECT  BusMonthId " +
        " FROM unTempBusStopChange WHERE admissionNo = " & admissionNo &
        " AND BusMonthId IS NOT NULL )"

        ' Rebuilt without the paid join because the unpaid half needs plain schedule rows.
        strBusCrScheduleQry = "SELECT unBusSchedule.BusStopId, unBusSchedule.MonthId, Amount FROM unBusSchedule " +
          " INNER JOIN unStudentBusStopChange ON unBusSchedule.BusStopId = " +
          " unStudentBusStopChange.BusStopId AND unBusSchedule.MonthId = " +
          " unStudentBusStopChange.MonthId WHERE unBusSchedule.PassengerTypeId = " & 1 &
          " AND unStudentBusStopChange.AdmissionNo = " & admissionNo &
          " AND unBusSchedule.MonthId NOT IN (SELECT  BusMonthId " +
          " FROM unTempBusStopChange WHERE admissionNo = " & admissionNo &
          " AND BusMonthId IS NOT NULL )"

        ' Temporary stop-change months for the unpaid half, again taking the largest CalcAmount
        ' per month.
        Dim strCrBusStopChangedSchedule = " SELECT  " & busStopId & " AS BusStopId, BusMonthId, MAX(CalcAmount) as Amount From unTempBusStopChange" +
              " where admissionNo =  " & admissionNo &
              " AND BusMonthId IS NOT NULL " +
              " GROUP BY BusMonthId"


        ' Student-specific months for the unpaid half, tagged with the busStopId argument.
        strStudentBusScheduleQry = "SELECT " & busStopId & " AS BusStopId, MonthID, Amount FROM " +
                                    " unStudentBusFeesScHedule WHERE AdmissionNo = " & admissionNo

        ' Paid is fixed at 0, and WHERE 1=1 lets the month filter below be appended with AND
        ' whether or not it is added.
        strBusToPayQry = "SELECT BusStopId, MonthId, Amount, 0 AS Paid FROM (" +
            strBusToPayQry + " UNION ALL " + strBusCrScheduleQry + " UNION ALL " +
            strCrBusStopChangedSchedule + " UNION ALL " + strStudentBusScheduleQry + ") " +
            "AS Q1 WHERE 1=1"


        'bus amount paid check
        dtTemp = getDataTable(strBusPaidQry)
        ' Runs the paid query now and builds a comma-separated list of every month with a payment.
        ' Example: months 4 and 5 give "4, 5".
        i = 0
        Do While i < dtTemp.Rows.Count
            If strSelectedMonth <> "" Then strSelectedMonth = strSelectedMonth + ", "
            strSelectedMonth = strSelectedMonth +
                                uNullStr(dtTemp.Rows(i)("MonthId"))
            i += 1
        Loop

        dtTemp = Nothing

        ' Added only when the list is non-empty, since an empty NOT IN () is not valid SQL.
        If strSelectedMonth <> "" Then
            strBusToPayQry = strBusToPayQry + " AND MonthId NOT IN (" + strSelectedMonth + ")"
        End If

        ' Combines the paid half and the unpaid half; because paid months were removed from the
        ' second half, each month's source row appears in only one half.
        strBusToPayQry = "SELECT BusStopId, MonthId, Amount, Paid FROM (" +
            strBusScheduleQry + "  UNION ALL " + strBusToPayQry + ") AS Q1 "

        'bus fees add or less
        strAddOrLessQry = "SELECT MonthID, Amount AS AddorLess FROM unStudentBusFeesLess " +
            " WHERE AdmissionNo = " & admissionNo

        ' Adds the per-month bus add-or-less amount, treating a missing adjustment as 0 and
        ' matching on month only.
        strBusToPayQry = "SELECT Q1.BusStopId, Q1.MonthId, (Amount + IIF(ISNULL(AddorLess),0,AddorLess)) AS Amount, Paid " +
            " FROM (" + strBusToPayQry + ") AS Q1 LEFT JOIN (" + strAddOrLessQry + ") AS Q2 " +
            " ON  Q1.MonthId = Q2.MonthId"
        ' The inner join to unBusMonths drops months not defined there, DISTINCT merges identical
        ' rows, and Due is Amount minus Paid (1200 scheduled with 800 paid gives 400).
        strBusToPayQry = "SELECT DISTINCT  Q1.MonthId, Q2.BusMonthName,Q2.Duedate,Q2.ColStartDate, Q1.Amount, Q1.Paid ,Q2.BusMonthOrder,(Q1.Amount -Q1.Paid) AS Due" +
                         " FROM (" + strBusToPayQry + ") AS Q1 INNER JOIN unBusMonths AS Q2 ON Q1.MonthId =  " +
                         " Q2.MonthId "
        ' Sort is appended to the outermost query so it covers both halves.
        strBusToPayQry = strBusToPayQry + " ORDER BY Q2.BusMonthOrder"
        busFeesToPay = strBusToPayQry
    End Function

    ''' <summary>
    ''' Fills an UploadData object from a stored parameter, the form's installation id box and
    ''' class-level fields, then calls UploadSchoolData. The response is stored in
    ''' strOnlineResponse, and the function returns True for any nonzero result.
    ''' </summary>
    Private Function uploadtoeSSOnline(ByVal fileActionKey As String) As Boolean

        Dim onlineData As New UploadData
        Dim onlineResult As Integer

        onlineData.schoolId = getParams("TELVILIO_ONLINE_SCHOOL_ID", conReg)
        ' CInt throws if the text box does not hold a valid integer, which stops the upload before
        ' it starts.
        onlineData.installationId = CInt(txtInstllationId.Text)
        onlineData.academicYear = gAcademicYearDesc
        onlineData.baseAddress = strBaseAddress
        onlineData.bucketName = strBucketName
        onlineData.fileActionKey = fileActionKey
        onlineData.fileName = strFileName
        onlineData.password = isAuthenticatedUser

        onlineResult = onlineData.UploadSchoolData()
        ' The response is copied before the object is released so callers can still read it after
        ' this returns.
        strOnlineResponse = onlineData.onlineResponse

        onlineData = Nothing

        ' IIf returns Object, which is converted to Boolean on assignment: 0 gives False and every
        ' other value gives True.
        uploadtoeSSOnline = IIf(onlineResult = 0, False, True)
    End Function

End Class
