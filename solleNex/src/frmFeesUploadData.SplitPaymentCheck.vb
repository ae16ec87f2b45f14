Partial Public Class frmFeesUploadData
    Inherits Form

    ''' <summary>
    ''' Checks that every fee id about to be uploaded has a merchant account mapping in
    ''' unAccountMerchantFees and unAccountMerchantFeesDet when split payment is on. It shows an
    ''' error through uMsgE when a mapping is missing. When FEESONLINE_SPLIT_PAYMENT is not "TRUE",
    ''' no query runs and True is returned, since isDataAvailable keeps its initial True.
    ''' </summary>
    Private Function isValidSplitPatmentUploadable() As Boolean
        ' Starts False and is set True only when both course schedule counts come out zero. The
        ' FeesFine query reads it to decide whether to drop the section filter. Inside the loop it
        ' is not cleared when a new section starts. So a True left by one section is still set
        ' when the next section's course schedule has fees and its student schedule is empty.
        Dim isScheduleEmpty As Boolean
        Dim isValidSplitment As Boolean
        ' Every later check tests this flag first. Once any check sets it False, each following If
        ' that tests it is skipped, so at most one uMsgE call is made on any path. Inside the
        ' loop, a section that passes leaves it True for the next section. The value it holds
        ' after the last step run decides the return value.
        Dim isDataAvailable As Boolean = True
        ' " WHERE 1=1" lets every later condition be appended with " AND " without checking
        ' whether it is the first one.
        Dim commonWhereString As String = " WHERE 1=1"

        ' The setting is read through conReg, while every data query in this method runs on
        ' conSchool. Only a value equal to "TRUE" enables the checks.
        If mdlDatabase.getParams("FEESONLINE_SPLIT_PAYMENT", mdlConnection.conReg, Nothing) = "TRUE" Then
            Dim feeCount As Integer
            Dim actCount As Integer

            ' This is called before the SECTIOWISEMERCHANTMAPPING setting is read. Its result is
            ' used only when that setting is on and dtSection holds one row or none; the other
            ' paths ignore it.
            Dim strSectionIds As String = SectionIds()

            Dim countableString As String
            Dim countableString1 As String
            ' This setting chooses between filtering by section and the Else branch further down,
            ' which applies no section filter at all. Filtering by section is done either in the
            ' loop or with strSectionIds. The course and division combo boxes are read only on the
            ' two paths outside the loop. The loop filters by section alone.
            If mdlDatabase.getParams(Trim("SECTIOWISEMERCHANTMAPPING"), mdlConnection.conReg, Nothing) = "TRUE" Then
                ' The per-section loop runs only for two or more sections. With one section or
                ' none, the Else branch filters by strSectionIds instead.
                If dtSection.Rows.Count > 1 Then
                    ' Each pass builds the two section filters from one dtSection row. It then
                    ' runs, in this order, the course schedule, student schedule, fee fine, bus
                    ' fee and bus fine checks, as chosen by the radio buttons and chkFine. The
                    ' first failing check ends the loop through Exit For, and a section that
                    ' passes every check moves on to the next row.
                    For j As Int32 = 0 To dtSection.Rows.Count - 1
                        ' Built per section row, so mappings with no section also count; SectionId
                        ' 3 gives " SectionId IS NULL or SectionId IN (3)". It is never empty
                        ' inside the loop, so the IIf tests on it always add the Where clause.
                        countableString = " SectionId IS NULL or SectionId IN (" & dtSection.Rows(j)("SectionId") & ")"
                        ' This is the same filter with the column qualified by table. It serves
                        ' the student schedule mapping query, which joins both Courses and
                        ' unAccountMerchantFees. Both tables carry a section column there, so an
                        ' unqualified name would be ambiguous.
                        countableString1 = " unAccountMerchantFees.SectionId IS NULL or unAccountMerchantFees.SectionId IN (" & dtSection.Rows(j)("SectionId") & ")"


                        ' This is the course-level check. Fee ids scheduled on the courses that
                        ' pass the section filter are compared with fee ids that have a merchant
                        ' mapping.
                        If rbtFeesSchedule.Checked Then
                            ' DISTINCT collapses repeated schedule rows for the same fee, so
                            ' feeCount counts fee ids, not rows. A fee scheduled on three courses
                            ' counts once.
                            strQry = "SELECT Distinct unFeesSchedule.FeesId
                            FROM Courses INNER JOIN unFeesSchedule ON Courses.CourseID = unFeesSchedule.CourseID" & IIf(countableString <> "", " Where " & countableString, "")
                            ' strQry, cmd, adap and dt are declared outside this method and are
                            ' reassigned at every step. No step's result outlives the count taken
                            ' from it.
                            cmd = New System.Data.OleDb.OleDbCommand(strQry, mdlConnection.conSchool)
                            adap = New System.Data.OleDb.OleDbDataAdapter(cmd)
                            dt = New DataTable
                            adap.Fill(dt)
                            adap.Dispose()
                            feeCount = dt.Rows.Count


                            ' Mapped ids are tied to unFeesSchedule by FeesId alone, with no
                            ' course join. The inner join to unAccountMerchantFees drops detail
                            ' rows whose SettingId has no setting row. Example: scheduled fees 10,
                            ' 11 and 12 with detail rows for 10 and 12 give feeCount 3 and
                            ' actCount 2, and the loop stops with a failure.
                            strQry = "SELECT DISTINCT unAccountMerchantFeesDet.FeesId FROM unFeesSchedule 
                                      INNER JOIN (unAccountMerchantFeesDet INNER JOIN unAccountMerchantFees ON unAccountMerchantFeesDet.SettingId=unAccountMerchantFees.SettingId )
                                      ON unFeesSchedule.FeesId=unAccountMerchantFeesDet.FeesId " & IIf(countableString <> "", " Where " & countableString, "")
                            cmd = New System.Data.OleDb.OleDbCommand(strQry, mdlConnection.conSchool)
                            adap = New System.Data.OleDb.OleDbDataAdapter(cmd)
                            dt = New DataTable
                            adap.Fill(dt)
                            adap.Dispose()
                            actCount = dt.Rows.Count

                            ' Coverage is judged by comparing counts of distinct fee ids, not the
                            ' ids themselves; 5 scheduled fees and 5 mapped fees pass. Exit For
                            ' stops at the first section that fails, so later sections and this
                            ' section's fine and bus checks do not run.
                            If feeCount = actCount Then
                                isValidSplitment = True
                                isDataAvailable = True
                            Else
                                isDataAvailable = False
                                isValidSplitment = False
                                Exit For
                            End If

                            ' Both counts zero marks this section's fee schedule as empty. The
                            ' fine check then drops the section filter and accepts any FeesFine
                            ' mapping.
                            If feeCount = 0 And actCount = 0 Then
                                isScheduleEmpty = True
                            End If

                        End If

                        ' This is reached in a pass only after the course schedule check for this
                        ' section has passed. It covers fees scheduled for individual students,
                        ' matched through AdmissionNo, with Courses joined through the student's
                        ' CourseID.
                        If rbtFeesSchedule.Checked And isDataAvailable = True Then
                            strQry = "SELECT DISTINCT unStudentFeesSchedule.FeesId
                                FROM Courses INNER JOIN (unStudentFeesSchedule INNER JOIN 
                                Students ON unStudentFeesSchedule.AdmissionNo = Students.AdmissionNo) ON Courses.CourseID = Students.CourseID " & IIf(countableString <> "", " Where " & countableString, "")
                            cmd = New System.Data.OleDb.OleDbCommand(strQry, mdlConnection.conSchool)
                            adap = New System.Data.OleDb.OleDbDataAdapter(cmd)
                            dt = New DataTable
                            ' feeCount is overwritten here because the course schedule result is
                            ' already held in isDataAvailable.
                            adap.Fill(dt)
                            feeCount = dt.Rows.Count


                            ' Through the Courses join, a fee counts as mapped here only when its
                            ' setting's SectionId equals the section of the student's course.
                            strQry = "SELECT DISTINCT unAccountMerchantFeesDet.FeesId
                                FROM Courses INNER JOIN (unAccountMerchantFees INNER JOIN 
                                ((unStudentFeesSchedule INNER JOIN Students ON unStudentFeesSchedule.AdmissionNo = Students.AdmissionNo) 
                                INNER JOIN unAccountMerchantFeesDet ON unStudentFeesSchedule.FeesId = unAccountMerchantFeesDet.FeesId) 
                                ON unAccountMerchantFees.SettingId = unAccountMerchantFeesDet.SettingId) ON 
                                (Courses.SectionID = unAccountMerchantFees.SectionId) AND (Courses.CourseID = Students.CourseID)" & IIf(countableString1 <> "", " Where " & countableString1, "")
                            cmd = New System.Data.OleDb.OleDbCommand(strQry, mdlConnection.conSchool)
                            adap = New System.Data.OleDb.OleDbDataAdapter(cmd)
                            dt = New DataTable
                            adap.Fill(dt)
                            adap.Dispose()
                            actCount = dt.Rows.Count
                            ' Same count comparison as the course check. Example: two students
                            ' with fees 20 and 21, and a mapping only for fee 20 in their course's
                            ' section, give 2 against 1 and end the loop.
                            If feeCount = actCount Then
                                isValidSplitment = True
                                isDataAvailable = True
                            Else
                                isDataAvailable = False
                                isValidSplitment = False
                                Exit For
                            End If

                            ' isScheduleEmpty stays True only when the class schedule was empty
                            ' and the student schedule is empty too; any student-level fee clears
                            ' it.
                            If feeCount = 0 And actCount = 0 Then
                                If isScheduleEmpty = True Then
                                    isScheduleEmpty = True
                                Else
                                    isScheduleEmpty = False
                                End If

                            Else
                                isScheduleEmpty = False
                            End If
                        End If

                        ' This runs only with chkFine ticked. It asks whether at least one setting
                        ' row flagged FeesFine exists for this section or with no section. It does
                        ' not check each fee for a fine mapping.
                        If rbtFeesSchedule.Checked And chkFine.Checked And isDataAvailable Then
                            ' When isScheduleEmpty is True no section filter is added, so any row
                            ' flagged FeesFine = 'Y' satisfies the check.
                            strQry = "SELECT 1 FROM unAccountMerchantFees WHERE unAccountMerchantFees.FeesFine = 'Y'" & IIf(isScheduleEmpty = True, "", IIf(countableString <> "", " And (" & countableString, "") & ")")
                            ' ExecuteScalar does not open the connection itself, unlike
                            ' DataAdapter.Fill, so conSchool must already be open when any of
                            ' these existence checks run.
                            cmd = New System.Data.OleDb.OleDbCommand(strQry, mdlConnection.conSchool)

                            ' ExecuteScalar returns Nothing when no row matches, so the test
                            ' passes only if at least one mapping row exists.
                            If Not (IsDBNull(cmd.ExecuteScalar)) And Not (IsNothing(cmd.ExecuteScalar)) Then
                                isValidSplitment = True
                                isDataAvailable = True
                            Else
                                isDataAvailable = False
                                isValidSplitment = False
                                Exit For
                            End If
                        End If


                        ' The bus checks never compare fee ids. They only test whether a flagged
                        ' setting row exists, and they run only when rbtBusSchedule is checked.
                        If rbtBusSchedule.Checked And isDataAvailable Then
                            ' If some bus fee mapping lies outside this section or has no section,
                            ' the next query requires one for this section or with no section. If
                            ' every bus fee mapping belongs to this section, any bus fee mapping
                            ' is enough.
                            strQry = "Select 1 from unAccountMerchantFees Where unAccountMerchantFees.BusFees = 'Y' and ( SectionId <> " & dtSection.Rows(j)("SectionId") & " Or SectionId Is  NULL )"
                            cmd = New System.Data.OleDb.OleDbCommand(strQry, mdlConnection.conSchool)
                            ' Example with SectionId 3 and bus rows for sections 3 and 4: the
                            ' first query finds the section 4 row, so the second query must find a
                            ' row for section 3 or with no section. With only a section 3 row, the
                            ' first query finds nothing, and the Else branch accepts that row.
                            ' With no bus row at all, the loop stops with a failure.
                            If Not (IsDBNull(cmd.ExecuteScalar)) And Not (IsNothing(cmd.ExecuteScalar)) Then
                                ' The opening parenthesis wraps the whole section filter so its OR
                                ' stays inside the BusFees condition. Without it, any row of
                                ' section 3 would match even when it is not flagged for bus fees.
                                strQry = "SELECT 1 FROM unAccountMerchantFees WHERE unAccountMerchantFees.BusFees = 'Y'" & IIf(countableString <> "", " And (" & countableString, "") & ")"
                                cmd = New System.Data.OleDb.OleDbCommand(strQry, mdlConnection.conSchool)
                                If Not (IsDBNull(cmd.ExecuteScalar)) And Not (IsNothing(cmd.ExecuteScalar)) Then
                                    isValidSplitment = True
                                    isDataAvailable = True
                                Else
                                    isDataAvailable = False
                                    isValidSplitment = False
                                    Exit For
                                End If
                            Else
                                strQry = "SELECT 1 FROM unAccountMerchantFees WHERE unAccountMerchantFees.BusFees = 'Y'"
                                cmd = New System.Data.OleDb.OleDbCommand(strQry, mdlConnection.conSchool)
                                If Not (IsDBNull(cmd.ExecuteScalar)) And Not (IsNothing(cmd.ExecuteScalar)) Then
                                    isValidSplitment = True
                                    isDataAvailable = True
                                Else
                                    isDataAvailable = False
                                    isValidSplitment = False
                                    Exit For
                                End If

                            End If

                        End If

                        ' Same two-step structure as the bus fee check, applied to rows flagged
                        ' BusFine = 'Y'.
                        If rbtBusSchedule.Checked And chkFine.Checked And isDataAvailable Then
                            strQry = "Select 1 from unAccountMerchantFees  Where unAccountMerchantFees.BusFine = 'Y' and ( SectionId <> " & dtSection.Rows(j)("SectionId") & " Or SectionId Is NOT NULL )"
                            cmd = New System.Data.OleDb.OleDbCommand(strQry, mdlConnection.conSchool)
                            If Not (IsDBNull(cmd.ExecuteScalar)) And Not (IsNothing(cmd.ExecuteScalar)) Then
                                ' This second step is reached only when the first query returned a
                                ' row. With SectionId 3, a BusFine row for section 3 or with no
                                ' section is then required.
                                strQry = "SELECT 1 FROM unAccountMerchantFees WHERE unAccountMerchantFees.BusFine = 'Y'" & IIf(countableString <> "", " And (" & countableString, "") & ")"
                                cmd = New System.Data.OleDb.OleDbCommand(strQry, mdlConnection.conSchool)
                                If Not (IsDBNull(cmd.ExecuteScalar)) And Not (IsNothing(cmd.ExecuteScalar)) Then
                                    isValidSplitment = True
                                    isDataAvailable = True
                                Else
                                    isDataAvailable = False
                                    isValidSplitment = False
                                    Exit For
                                End If
                            Else
                                ' This is reached when the first query found nothing. Any row
                                ' flagged BusFine = 'Y' then passes, and having none ends the
                                ' loop.
                                strQry = "SELECT 1 FROM unAccountMerchantFees WHERE unAccountMerchantFees.BusFine = 'Y'"
                                cmd = New System.Data.OleDb.OleDbCommand(strQry, mdlConnection.conSchool)
                                If Not (IsDBNull(cmd.ExecuteScalar)) And Not (IsNothing(cmd.ExecuteScalar)) Then
                                    isValidSplitment = True
                                    isDataAvailable = True
                                Else
                                    isDataAvailable = False
                                    isValidSplitment = False
                                    Exit For
                                End If

                            End If

                        End If

                    Next

                    ' The loop shows one generic message for whichever check failed, while the
                    ' other branches name the missing category.
                    If isDataAvailable = False Then
                        ' The loop itself shows no message. After Exit For, or after the last
                        ' section, this one test reports a failure from whichever section and
                        ' check caused it.
                        uMsgE("Account Merchant Settings for some fees are missing. Please Contact Software Vendor")
                    End If

                Else
                    ' strSectionIds is placed inside IN ( ), so it must be a comma-separated id
                    ' list; "1,2" gives " (SectionId IS NULL or SectionId IN (1,2))". An empty
                    ' string adds no section filter.
                    countableString = IIf(strSectionIds <> "", " (SectionId IS NULL or SectionId IN (" & strSectionIds & "))", "")
                    ' This is the qualified variant for the student schedule mapping query below,
                    ' where Courses and unAccountMerchantFees both carry a section column.
                    countableString1 = IIf(strSectionIds <> "", " (unAccountMerchantFees.SectionId IS NULL or unAccountMerchantFees.SectionId IN (" & strSectionIds & "))", "")
                    ' -9999 adds no course filter. -9998 takes the ids from cboCourse.Tag, which
                    ' must hold a list valid inside IN ( ). Any other value is used as a single
                    ' CourseID. The division filter below follows the same rule.
                    If cboCourse.SelectedValue <> gCnstAll Then
                        If cboCourse.SelectedValue = gCnstCustom Then
                            commonWhereString = commonWhereString & " AND unFeesSchedule.CourseID IN (" & cboCourse.Tag & ")"
                        Else
                            ' The value is inserted unquoted. A SelectedValue of 12 gives " WHERE
                            ' 1=1 AND unFeesSchedule.CourseID =12".
                            commonWhereString = commonWhereString & " AND unFeesSchedule.CourseID =" & cboCourse.SelectedValue
                        End If

                    End If
                    ' The division filter names Students.DivisionID, so every query that appends
                    ' commonWhereString must join Students. Both course schedule queries below do.
                    If cboDivision.SelectedValue <> gCnstAll Then
                        If cboDivision.SelectedValue = gCnstCustom Then
                            commonWhereString = commonWhereString & " AND Students.DivisionID IN (" & cboDivision.Tag & ")"
                        Else
                            commonWhereString = commonWhereString & " AND Students.DivisionID =" & cboDivision.SelectedValue
                        End If
                    End If
                    ' This is the course schedule check for the selected courses, divisions and
                    ' sections. The inner join to Students keeps only courses that have at least
                    ' one student, and it is what lets the division filter apply.
                    If rbtFeesSchedule.Checked Then
                        ' commonWhereString always starts with "WHERE 1=1" and is never empty, so
                        ' the section filter is always joined with " And ".
                        strQry = "SELECT DISTINCT unFeesSchedule.FeesId
                    FROM (Courses INNER JOIN unFeesSchedule ON Courses.CourseID = unFeesSchedule.CourseID) 
                    INNER JOIN Students ON Courses.CourseID = Students.CourseID" & commonWhereString & IIf(commonWhereString <> "", IIf(countableString <> "", " And " & countableString, ""), IIf(countableString <> "", " Where " & countableString, ""))
                        ' Example: with course 12, every division and section ids "1,2", the query
                        ' ends in " WHERE 1=1 AND unFeesSchedule.CourseID =12 And  (SectionId IS
                        ' NULL or SectionId IN (1,2))".
                        cmd = New System.Data.OleDb.OleDbCommand(strQry, mdlConnection.conSchool)
                        adap = New System.Data.OleDb.OleDbDataAdapter(cmd)
                        dt = New DataTable
                        adap.Fill(dt)
                        adap.Dispose()
                        feeCount = dt.Rows.Count

                        ' Mapped ids come from the same courses, reached through Students and
                        ' unFeesSchedule. The inner join to unAccountMerchantFees drops detail
                        ' rows that have no setting row, so such fees count as unmapped.
                        strQry = "SELECT DISTINCT unAccountMerchantFeesDet.FeesId
                              FROM Students INNER JOIN (unAccountMerchantFees INNER JOIN (unFeesSchedule INNER JOIN unAccountMerchantFeesDet ON unFeesSchedule.FeesId = unAccountMerchantFeesDet.FeesId) 
                              ON unAccountMerchantFees.SettingId = unAccountMerchantFeesDet.SettingId) ON Students.CourseID = unFeesSchedule.CourseID" & commonWhereString & IIf(commonWhereString <> "", IIf(countableString <> "", " And " & countableString, ""), IIf(countableString <> "", " Where " & countableString, ""))
                        cmd = New System.Data.OleDb.OleDbCommand(strQry, mdlConnection.conSchool)
                        adap = New System.Data.OleDb.OleDbDataAdapter(cmd)
                        dt = New DataTable
                        adap.Fill(dt)
                        adap.Dispose()
                        actCount = dt.Rows.Count

                        If feeCount = actCount Then
                            isValidSplitment = True
                            isDataAvailable = True
                        Else
                            ' Unlike the per-section loop, a failure here does not leave the
                            ' method. Each later check first tests isDataAvailable, so it is
                            ' skipped and only this message is shown.
                            uMsgE("Account Merchant Settings for some of the General Fees is missing. Please Contact Software Vendor")
                            isDataAvailable = False
                            isValidSplitment = False
                        End If

                        ' Both counts zero means the selection has no course schedule fees. This
                        ' is the only place in this branch where isScheduleEmpty is set True, and
                        ' the student check below may clear it again.
                        If feeCount = 0 And actCount = 0 Then
                            isScheduleEmpty = True
                        End If

                    End If


                    ' Rebuilt because the student schedule queries filter on Students.CourseID
                    ' instead of unFeesSchedule.CourseID.
                    commonWhereString = ""
                    commonWhereString = " Where 1=1 "

                    If cboCourse.SelectedValue <> gCnstAll Then
                        If cboCourse.SelectedValue = gCnstCustom Then
                            commonWhereString = commonWhereString & " AND Students.CourseID IN (" & cboCourse.Tag & ")"
                        Else
                            commonWhereString = commonWhereString & " AND Students.CourseID =" & cboCourse.SelectedValue
                        End If

                    End If
                    If cboDivision.SelectedValue <> gCnstAll Then
                        If cboDivision.SelectedValue = gCnstCustom Then
                            commonWhereString = commonWhereString & " AND Students.DivisionID IN (" & cboDivision.Tag & ")"
                        Else
                            commonWhereString = commonWhereString & " AND Students.DivisionID =" & cboDivision.SelectedValue
                        End If
                    End If
                    ' This is the student schedule check. It is reached only when the course
                    ' schedule check above passed, and it filters on Students.CourseID through the
                    ' rebuilt commonWhereString.
                    If rbtFeesSchedule.Checked And isDataAvailable Then
                        strQry = "SELECT DISTINCT unStudentFeesSchedule.FeesId
                                FROM Courses INNER JOIN (unStudentFeesSchedule INNER JOIN 
                                Students ON unStudentFeesSchedule.AdmissionNo = Students.AdmissionNo) ON Courses.CourseID = Students.CourseID " & commonWhereString & IIf(commonWhereString <> "", IIf(countableString <> "", " And " & countableString, ""), IIf(countableString <> "", " Where " & countableString, ""))
                        cmd = New System.Data.OleDb.OleDbCommand(strQry, mdlConnection.conSchool)
                        adap = New System.Data.OleDb.OleDbDataAdapter(cmd)
                        dt = New DataTable
                        adap.Fill(dt)
                        feeCount = dt.Rows.Count

                        ' This is the same query as the per-section student check with the course
                        ' and division filters added. It takes countableString1 for the qualified
                        ' section column.
                        strQry = "SELECT DISTINCT unAccountMerchantFeesDet.FeesId
                    FROM Courses INNER JOIN (unAccountMerchantFees INNER JOIN ((unStudentFeesSchedule INNER JOIN 
                    Students ON unStudentFeesSchedule.AdmissionNo = Students.AdmissionNo) INNER JOIN unAccountMerchantFeesDet
                    ON unStudentFeesSchedule.FeesId = unAccountMerchantFeesDet.FeesId) ON unAccountMerchantFees.SettingId = unAccountMerchantFeesDet.SettingId) ON 
                    (Courses.SectionID = unAccountMerchantFees.SectionId) AND (Courses.CourseID = Students.CourseID)" & commonWhereString & IIf(commonWhereString <> "", IIf(countableString1 <> "", " And " & countableString1, ""), IIf(countableString1 <> "", " Where " & countableString1, ""))
                        cmd = New System.Data.OleDb.OleDbCommand(strQry, mdlConnection.conSchool)
                        adap = New System.Data.OleDb.OleDbDataAdapter(cmd)
                        dt = New DataTable
                        adap.Fill(dt)
                        adap.Dispose()
                        actCount = dt.Rows.Count
                        ' Example: students in division 4 with fees 30 and 31, where only fee 30
                        ' is mapped, give 2 against 1. That shows the general fees message and
                        ' skips the fine and bus checks that follow.
                        If feeCount = actCount Then
                            isValidSplitment = True
                            isDataAvailable = True
                        Else
                            uMsgE("Account Merchant Settings for some of the General Fees is missing. Please Contact Software Vendor")
                            isDataAvailable = False
                            isValidSplitment = False
                        End If

                        If feeCount = 0 And actCount = 0 Then
                            If isScheduleEmpty = True Then
                                isScheduleEmpty = True
                            Else
                                isScheduleEmpty = False
                            End If

                        Else
                            isScheduleEmpty = False
                        End If
                    End If

                    If rbtFeesSchedule.Checked And chkFine.Checked And isDataAvailable Then
                        ' Same rule as the per-section fine check: when both schedules were empty,
                        ' the section filter is dropped.
                        strQry = "SELECT 1 FROM unAccountMerchantFees WHERE unAccountMerchantFees.FeesFine = 'Y'" & IIf(isScheduleEmpty = True, "", IIf(countableString <> "", " And (" & countableString & ")", ""))
                        cmd = New System.Data.OleDb.OleDbCommand(strQry, mdlConnection.conSchool)

                        If Not (IsDBNull(cmd.ExecuteScalar)) And Not (IsNothing(cmd.ExecuteScalar)) Then
                            isValidSplitment = True
                            isDataAvailable = True
                        Else
                            uMsgE("Account Merchant Settings for General Fees Fine is missing. Please Contact Software Vendor")
                            isDataAvailable = False
                            isValidSplitment = False
                        End If
                    End If

                    ' Unlike the per-section loop, this is a single query. A row flagged BusFees =
                    ' 'Y' must exist for the listed sections or with no section. When
                    ' strSectionIds is empty, any flagged row passes.
                    If rbtBusSchedule.Checked And isDataAvailable Then
                        strQry = "SELECT 1 FROM unAccountMerchantFees WHERE unAccountMerchantFees.BusFees = 'Y'" & IIf(countableString <> "", " And (" & countableString & ")", "")
                        cmd = New System.Data.OleDb.OleDbCommand(strQry, mdlConnection.conSchool)

                        If Not (IsDBNull(cmd.ExecuteScalar)) And Not (IsNothing(cmd.ExecuteScalar)) Then
                            isValidSplitment = True
                            isDataAvailable = True
                        Else
                            uMsgE("Account Merchant Settings for the Bus Fees is missing. Please Contact Software Vendor")
                            isDataAvailable = False
                            isValidSplitment = False
                        End If
                    End If
                    ' The same single-query rule, applied to rows flagged BusFine = 'Y' and run
                    ' only with chkFine ticked.
                    If rbtBusSchedule.Checked And chkFine.Checked And isDataAvailable Then
                        strQry = "SELECT 1 FROM unAccountMerchantFees WHERE unAccountMerchantFees.BusFine = 'Y'" & IIf(countableString <> "", " And (" & countableString & ")", "")
                        cmd = New System.Data.OleDb.OleDbCommand(strQry, mdlConnection.conSchool)

                        If Not (IsDBNull(cmd.ExecuteScalar)) And Not (IsNothing(cmd.ExecuteScalar)) Then
                            isValidSplitment = True
                            isDataAvailable = True
                        Else
                            uMsgE("Account Merchant Settings for Bus Fine is missing. Please Contact Software Vendor")
                            isDataAvailable = False
                            isValidSplitment = False
                        End If
                    End If
                End If

            Else
                ' Without section-wise mapping no section filter is applied. The fine and bus
                ' checks below only need one flagged mapping row of any section.
                If cboCourse.SelectedValue <> gCnstAll Then
                    If cboCourse.SelectedValue = gCnstCustom Then
                        commonWhereString = commonWhereString & " AND unFeesSchedule.CourseID IN (" & cboCourse.Tag & ")"
                    Else
                        commonWhereString = commonWhereString & " AND unFeesSchedule.CourseID =" & cboCourse.SelectedValue
                    End If

                End If
                If cboDivision.SelectedValue <> gCnstAll Then
                    If cboDivision.SelectedValue = gCnstCustom Then
                        commonWhereString = commonWhereString & " AND Students.DivisionID IN (" & cboDivision.Tag & ")"
                    Else
                        commonWhereString = commonWhereString & " AND Students.DivisionID =" & cboDivision.SelectedValue
                    End If
                End If
                ' This is the course schedule check without a section filter. It compares distinct
                ' fee ids for the selected courses and divisions with the ids that have a detail
                ' row.
                If rbtFeesSchedule.Checked Then
                    ' With every course and division selected, commonWhereString stays " WHERE
                    ' 1=1", and every course that has students is compared.
                    strQry = "SELECT DISTINCT unFeesSchedule.FeesId
                    FROM (Courses INNER JOIN unFeesSchedule ON Courses.CourseID = unFeesSchedule.CourseID) 
                    INNER JOIN Students ON Courses.CourseID = Students.CourseID " & commonWhereString
                    cmd = New System.Data.OleDb.OleDbCommand(strQry, mdlConnection.conSchool)
                    adap = New System.Data.OleDb.OleDbDataAdapter(cmd)
                    dt = New DataTable
                    adap.Fill(dt)
                    adap.Dispose()
                    feeCount = dt.Rows.Count

                    ' Here a mapped id needs only a row in unAccountMerchantFeesDet.
                    ' unAccountMerchantFees is not joined, so the setting row itself is not
                    ' required on this path.
                    strQry = "SELECT DISTINCT unAccountMerchantFeesDet.FeesId
                    FROM Students INNER JOIN (unFeesSchedule INNER JOIN unAccountMerchantFeesDet ON unFeesSchedule.FeesId = unAccountMerchantFeesDet.FeesId) 
                    ON Students.CourseID = unFeesSchedule.CourseID " & commonWhereString
                    cmd = New System.Data.OleDb.OleDbCommand(strQry, mdlConnection.conSchool)
                    adap = New System.Data.OleDb.OleDbDataAdapter(cmd)
                    dt = New DataTable
                    adap.Fill(dt)
                    adap.Dispose()
                    actCount = dt.Rows.Count

                    If feeCount = actCount Then
                        isValidSplitment = True
                        isDataAvailable = True
                    Else
                        uMsgE("Account Merchant Settings for some of the General Fees is missing. Please Contact Software Vendor")
                        isDataAvailable = False
                        isValidSplitment = False
                    End If
                End If


                ' Rebuilt for Students.CourseID, for the same reason as in the section-wise
                ' branch.
                commonWhereString = ""
                commonWhereString = " Where 1=1 "

                If cboCourse.SelectedValue <> gCnstAll Then
                    If cboCourse.SelectedValue = gCnstCustom Then
                        commonWhereString = commonWhereString & " AND Students.CourseID IN (" & cboCourse.Tag & ")"
                    Else
                        commonWhereString = commonWhereString & " AND Students.CourseID =" & cboCourse.SelectedValue
                    End If

                End If
                If cboDivision.SelectedValue <> gCnstAll Then
                    If cboDivision.SelectedValue = gCnstCustom Then
                        commonWhereString = commonWhereString & " AND Students.DivisionID IN (" & cboDivision.Tag & ")"
                    Else
                        commonWhereString = commonWhereString & " AND Students.DivisionID =" & cboDivision.SelectedValue
                    End If
                End If

                ' This is the student schedule check without a section filter. It is reached only
                ' when the course schedule check above passed.
                If rbtFeesSchedule.Checked And isDataAvailable Then
                    strQry = "SELECT DISTINCT unStudentFeesSchedule.FeesId
                                FROM Courses INNER JOIN (unStudentFeesSchedule INNER JOIN 
                                Students ON unStudentFeesSchedule.AdmissionNo = Students.AdmissionNo) ON Courses.CourseID = Students.CourseID" & commonWhereString
                    cmd = New System.Data.OleDb.OleDbCommand(strQry, mdlConnection.conSchool)
                    adap = New System.Data.OleDb.OleDbDataAdapter(cmd)
                    dt = New DataTable
                    adap.Fill(dt)
                    feeCount = dt.Rows.Count

                    ' Mapped ids are matched on FeesId alone here, with no join to
                    ' unAccountMerchantFees and no section condition.
                    strQry = "SELECT DISTINCT unAccountMerchantFeesDet.FeesId FROM (unStudentFeesSchedule " & " INNER JOIN Students ON unStudentFeesSchedule.AdmissionNo=Students.AdmissionNo )INNER JOIN unAccountMerchantFeesDet ON unStudentFeesSchedule.FeesId=unAccountMerchantFeesDet.FeesId" & commonWhereString
                    cmd = New System.Data.OleDb.OleDbCommand(strQry, mdlConnection.conSchool)
                    adap = New System.Data.OleDb.OleDbDataAdapter(cmd)
                    dt = New DataTable
                    adap.Fill(dt)
                    adap.Dispose()
                    actCount = dt.Rows.Count

                    ' Same count comparison. A mismatch shows the general fees message, and the
                    ' fine and bus checks that follow are skipped.
                    If feeCount = actCount Then
                        isValidSplitment = True
                        isDataAvailable = True
                    Else
                        uMsgE("Account Merchant Settings for some of the General Fees is missing. Please Contact Software Vendor")
                        isDataAvailable = False
                        isValidSplitment = False
                    End If

                End If

                ' One row flagged FeesFine = 'Y' anywhere is enough. The course and division
                ' selection and isScheduleEmpty play no part on this path.
                If rbtFeesSchedule.Checked And chkFine.Checked And isDataAvailable Then
                    strQry = "SELECT 1 FROM unAccountMerchantFees WHERE unAccountMerchantFees.FeesFine = 'Y'"
                    cmd = New System.Data.OleDb.OleDbCommand(strQry, mdlConnection.conSchool)

                    If Not (IsDBNull(cmd.ExecuteScalar)) And Not (IsNothing(cmd.ExecuteScalar)) Then
                        isValidSplitment = True
                        isDataAvailable = True
                    Else
                        uMsgE("Account Merchant Settings for General Fees Fine is missing. Please Contact Software Vendor")
                        isDataAvailable = False
                        isValidSplitment = False
                    End If
                End If

                ' One row flagged BusFees = 'Y' of any section is enough.
                If rbtBusSchedule.Checked And isDataAvailable Then
                    strQry = "SELECT 1 FROM unAccountMerchantFees WHERE unAccountMerchantFees.BusFees = 'Y'"
                    cmd = New System.Data.OleDb.OleDbCommand(strQry, mdlConnection.conSchool)

                    If Not (IsDBNull(cmd.ExecuteScalar)) And Not (IsNothing(cmd.ExecuteScalar)) Then
                        isValidSplitment = True
                        isDataAvailable = True
                    Else
                        uMsgE("Account Merchant Settings for the Bus Fees is missing. Please Contact Software Vendor")
                        isDataAvailable = False
                        isValidSplitment = False
                    End If
                End If

                ' One row flagged BusFine = 'Y' of any section is enough, and the check runs only
                ' with chkFine ticked.
                If rbtBusSchedule.Checked And chkFine.Checked And isDataAvailable Then
                    strQry = "SELECT 1 FROM unAccountMerchantFees WHERE unAccountMerchantFees.BusFine = 'Y'"
                    cmd = New System.Data.OleDb.OleDbCommand(strQry, mdlConnection.conSchool)

                    If Not (IsDBNull(cmd.ExecuteScalar)) And Not (IsNothing(cmd.ExecuteScalar)) Then
                        isValidSplitment = True
                        isDataAvailable = True
                    Else
                        uMsgE("Account Merchant Settings for Bus Fine is missing. Please Contact Software Vendor")
                        isDataAvailable = False
                        isValidSplitment = False
                    End If
                End If


            End If
        End If

        ' The result depends only on isDataAvailable; the isValidSplitment values set along the
        ' way are overwritten here.
        If isDataAvailable = True Then
            isValidSplitment = True
        Else
            isValidSplitment = False
        End If

        ' True is returned when no check that ran has failed. This includes the case where no
        ' check runs at all, for example when neither rbtFeesSchedule nor rbtBusSchedule is
        ' checked.
        Return isValidSplitment
    End Function

End Class
