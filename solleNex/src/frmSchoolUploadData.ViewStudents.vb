' Loads the students picked by the form's filters into the dgvToeSSOnlineData grid, one row per
' student, with their register, parent, health and login details. viewStudents builds one of four
' SELECT statements and adds WHERE clauses from the radio button and the section, course and
' division combo boxes. It runs the query through getDataTable and then copies each result row
' into the grid. getFirstOne trims multi-valued contact fields down to their first entry. The grid
' is only refilled when the form-level isPasswordGenerated flag is True, and the password-upload
' parameter can change that flag.
Imports System
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Data
Imports System.Data.OleDb
Imports telviLioOnline
Imports Newtonsoft.Json
Imports System.Data.SqlClient

Partial Public Class frmSchoolUploadData
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs the query and fills the grid. Whether the grid changes depends on isPasswordGenerated:
    ''' when the upload-password parameter is not "Y", the flag keeps whatever value it had before
    ''' the call.
    ''' </summary>
    Private Sub viewStudents()

        ' Unticks the header check box on every reload, so a select-all left over from an earlier
        ' list does not carry over to the new rows.
        headerchkBox.Checked = False

        Dim strSQL As String
        ' Builds bracketed external-table references to StudentRegister and BloodGroupMaster in
        ' Register.mdb under gDataPath. The subselects below can then join those tables in the
        ' same statement as the main tables.
        Dim strDB As String = "[" & gDataPath & "Register.mdb;pwd=" & Decrypt("§ši") & "].StudentRegister"
        Dim strDB1 As String = "[" & gDataPath & "Register.mdb;pwd=" & Decrypt("§ši") & "].BloodGroupMaster"

        ' The four query variants differ on two points. With the fees module on, bus and stop
        ' names are added through four more LEFT JOINs, so there are ten opening parentheses
        ' instead of six. The upload-password parameter decides whether WebUserDetails is
        ' inner-joined with real credentials or left-joined with empty UserId and UserPwd columns.
        If gIsFeesModule Then
            ' With the parameter set to "Y", the INNER JOIN to WebUserDetails leaves out any
            ' student who has no login row. The INNER JOINs to Courses and StRegister also drop
            ' students who are missing from either table.
            If getParams("TELVILIO_CONNECT_ISUPLOAD_PWD", conReg, Nothing) = "Y" Then
                strSQL = "SELECT Students.AdmissionNo, Students.Name, Students.Gender, " & _
                    " StRegister.DOB, Students.AdmissionNoActual, " & _
                    " Students.CourseID, Students.DivisionID, bgmaster.BloodGroup, " & _
                    " Students.HouseGroupID, Students.ClassNo, Students.Address, AreaMaster.Area, " & _
                    " unBusMaster.BusName, unStopMaster.StopName, Students.GName, Students.GEmail, " & _
                    " Students.GMobileno, Students.GRelationID,Divisions.Description, StRegister.FatherName, " & _
                    " StudentParentDetails.FatherEmail, StudentParentDetails.FatherMobile, " & _
                    " StRegister.MotherName, StudentParentDetails.MotherEmail, " & _
                    " StudentParentDetails.MotherMobile, Students.DisabilityId, Students.Height, " & _
                    " Students.Weight, Students.VisionL, Students.VisionR, Students.Teeth, " & _
                    " Students.OralHygiene, Students.Ailment, Students.terminationStatus, " & _
                    " WebUserDetails.UserId, WebUserDetails.UserPwd,StRegister.LeaveCourse " & _
                 " FROM ((((((((((Students " & _
                 " INNER JOIN Courses ON Students.CourseId = Courses.CourseId) " & _
                 " LEFT JOIN StudentParentDetails ON Students.AdmissionNo = StudentParentDetails.AdmissionNo) " & _
                 " INNER JOIN (SELECT * FROM " & strDB & ") AS StRegister ON Students.AdmissionNo =" & _
                 "StRegister.AdmissionNo) " & _
                 " LEFT JOIN Divisions ON Students.DivisionId = Divisions.DivisionId) " & _
                  " LEFT JOIN (SELECT * FROM " & strDB1 & ") AS BGMaster ON StRegister.BloodGroupId = BGMaster.BloodGroupId) " & _
                 " LEFT JOIN AreaMaster ON Students.AreaId =AreaMaster.AreaId) " & _
                 " LEFT JOIN unStudentBusStop ON Students.AdmissionNo = unStudentBusStop.AdmissionNo) " & _
                 " LEFT JOIN unBusStop ON unStudentBusStop.BusStopId = unBusStop.BusStopId) " & _
                 " LEFT JOIN unBusMaster on unBusStop.BusId = unBusMaster.BusId) " & _
                 " LEFT JOIN unStopMaster ON unBusStop.StopId = unStopMaster.StopId) " & _
                 "INNER JOIN WebUserDetails ON Students.AdmissionNo = WebUserDetails.AdmissionNo " & _
                 "where 1=1"
                'NOTE IF WE CHANGE THE CRITERIA MAKE SURE TO UPDATE THE AFTER EACH INSERTION CONDITION ALSO
            Else
                ' Returns the same column list as the "Y" branch, so the grid code below can read
                ' UserId and UserPwd in every variant. Here they are constant empty strings, and
                ' the LEFT JOIN keeps students who have no login row.
                strSQL = "SELECT Students.AdmissionNo, Students.Name, Students.Gender, " & _
                    " StRegister.DOB, Students.AdmissionNoActual, " & _
                    " Students.CourseID, Students.DivisionID, bgmaster.BloodGroup, " & _
                    " Students.HouseGroupID, Students.ClassNo, Students.Address, AreaMaster.Area, " & _
                    " unBusMaster.BusName, unStopMaster.StopName, Students.GName, Students.GEmail, " & _
                    " Students.GMobileno, Students.GRelationID,Divisions.Description, StRegister.FatherName, " & _
                    " StudentParentDetails.FatherEmail, StudentParentDetails.FatherMobile, " & _
                    " StRegister.MotherName, StudentParentDetails.MotherEmail, " & _
                    " StudentParentDetails.MotherMobile, Students.DisabilityId, Students.Height, " & _
                    " Students.Weight, Students.VisionL, Students.VisionR, Students.Teeth, " & _
                    " Students.OralHygiene, Students.Ailment, Students.terminationStatus, " & _
                    " '' AS UserId, '' AS UserPwd,StRegister.LeaveCourse " & _
                 " FROM ((((((((((Students " & _
                 " INNER JOIN Courses ON Students.CourseId = Courses.CourseId) " & _
                 " LEFT JOIN StudentParentDetails ON Students.AdmissionNo = StudentParentDetails.AdmissionNo) " & _
                 " INNER JOIN (SELECT * FROM " & strDB & ") AS StRegister ON Students.AdmissionNo =" & _
                  "StRegister.AdmissionNo) " & _
                   " LEFT JOIN Divisions ON Students.DivisionId = Divisions.DivisionId) " & _
                      " LEFT JOIN (SELECT * FROM " & strDB1 & ") AS BGMaster ON StRegister.BloodGroupId = BGMaster.BloodGroupId) " & _
                 " LEFT JOIN AreaMaster ON Students.AreaId =AreaMaster.AreaId) " & _
                 " LEFT JOIN unStudentBusStop ON Students.AdmissionNo = unStudentBusStop.AdmissionNo) " & _
                 " LEFT JOIN unBusStop ON unStudentBusStop.BusStopId = unBusStop.BusStopId) " & _
                 " LEFT JOIN unBusMaster on unBusStop.BusId = unBusMaster.BusId) " & _
                 " LEFT JOIN unStopMaster ON unBusStop.StopId = unStopMaster.StopId) " & _
                 "LEFT JOIN WebUserDetails ON Students.AdmissionNo = WebUserDetails.AdmissionNo " & _
                 "where 1=1"
            End If
        Else
            ' Without the fees module, BusName and StopName are not selected. The grid code reads
            ' them only when gIsFeesModule is True.
            If getParams("TELVILIO_CONNECT_ISUPLOAD_PWD", conReg, Nothing) = "Y" Then
                strSQL = "SELECT Students.AdmissionNo, Students.Name, Students.Gender, " & _
                    " StRegister.DOB, Students.AdmissionNoActual, " & _
                    " Students.CourseID, Students.DivisionID, bgmaster.BloodGroup, " & _
                    " Students.HouseGroupID, Students.ClassNo, Students.Address, AreaMaster.Area, " & _
                     " Students.GName, Students.GEmail, " & _
                    " Students.GMobileno, Students.GRelationID, Divisions.Description, StRegister.FatherName, " & _
                    " StudentParentDetails.FatherEmail, StudentParentDetails.FatherMobile, " & _
                    " StRegister.MotherName, StudentParentDetails.MotherEmail, " & _
                    " StudentParentDetails.MotherMobile, Students.DisabilityId, Students.Height, " & _
                    " Students.Weight, Students.VisionL, Students.VisionR, Students.Teeth, " & _
                    " Students.OralHygiene, Students.Ailment, Students.terminationStatus, " & _
                    " WebUserDetails.UserId, WebUserDetails.UserPwd,StRegister.LeaveCourse " & _
                 " FROM ((((((Students " & _
                " INNER JOIN Courses ON Students.CourseId = Courses.CourseId) " & _
                " LEFT JOIN StudentParentDetails ON Students.AdmissionNo = StudentParentDetails.AdmissionNo) " & _
                " INNER JOIN (SELECT * FROM " & strDB & ") AS StRegister ON Students.AdmissionNo =" & _
                      "StRegister.AdmissionNo) " & _
                      " LEFT JOIN Divisions ON Students.DivisionId = Divisions.DivisionId) " & _
                      " LEFT JOIN (SELECT * FROM " & strDB1 & ") AS BGMaster ON StRegister.BloodGroupId = BGMaster.BloodGroupId) " & _
                 " LEFT JOIN AreaMaster ON Students.AreaId =AreaMaster.AreaId) " & _
                 " INNER JOIN WebUserDetails ON Students.AdmissionNo = WebUserDetails.AdmissionNo " & _
               "where 1=1 "
                'NOTE IF WE CHANGE THE CRITERIA MAKE SURE TO UPDATE THE AFTER EACH INSERTION CONDITION ALSO
            Else
                ' This is the non-fees variant with no password upload: no bus joins, and empty
                ' UserId and UserPwd columns.
                strSQL = "SELECT Students.AdmissionNo, Students.Name, Students.Gender, " & _
                    " StRegister.DOB, Students.AdmissionNoActual, " & _
                    " Students.CourseID, Students.DivisionID, bgmaster.BloodGroup, " & _
                    " Students.HouseGroupID, Students.ClassNo, Students.Address, AreaMaster.Area, " & _
                     " Students.GName, Students.GEmail, " & _
                    " Students.GMobileno, Students.GRelationID, Divisions.Description, StRegister.FatherName, " & _
                    " StudentParentDetails.FatherEmail, StudentParentDetails.FatherMobile, " & _
                    " StRegister.MotherName, StudentParentDetails.MotherEmail, " & _
                    " StudentParentDetails.MotherMobile, Students.DisabilityId, Students.Height, " & _
                    " Students.Weight, Students.VisionL, Students.VisionR, Students.Teeth, " & _
                    " Students.OralHygiene, Students.Ailment, Students.terminationStatus, " & _
                    " '' AS UserId, '' AS UserPwd,StRegister.LeaveCourse " & _
                " FROM ((((((Students " & _
                " INNER JOIN Courses ON Students.CourseId = Courses.CourseId) " & _
                " LEFT JOIN StudentParentDetails ON Students.AdmissionNo = StudentParentDetails.AdmissionNo) " & _
                " INNER JOIN (SELECT * FROM " & strDB & ") AS StRegister ON Students.AdmissionNo =" & _
                       "StRegister.AdmissionNo) " & _
                        " LEFT JOIN Divisions ON Students.DivisionId = Divisions.DivisionId) " & _
                      " LEFT JOIN (SELECT * FROM " & strDB1 & ") AS BGMaster ON StRegister.BloodGroupId = BGMaster.BloodGroupId) " & _
                 " LEFT JOIN AreaMaster ON Students.AreaId =AreaMaster.AreaId) " & _
                 " LEFT JOIN WebUserDetails ON Students.AdmissionNo = WebUserDetails.AdmissionNo " & _
                  "where 1=1 "
            End If
        End If

        ' A null IsInsertedTELVILIOOnline marks a student not yet sent; the other option lists students
        ' already uploaded.
        If rbtNewUpload.Checked = True Then
            ' The base queries end in "where 1=1", so every filter here can be appended as " AND
            ' ..." no matter which filters are active.
            strSQL = strSQL & " AND Students.IsInsertedTELVILIOOnline Is Null"
        Else
            strSQL = strSQL & " AND Students.IsInsertedTELVILIOOnline Is Not Null"
        End If

        ' Each combo box can hold gCnstAll, which adds no filter, or gCnstCustom. For custom, the
        ' box's Tag must already hold a comma-separated ID list that is placed inside IN (...).
        ' Any other value is taken as a single ID and appended directly into the SQL.
        If cboSection.SelectedValue <> gCnstAll Then
            If cboSection.SelectedValue = gCnstCustom Then
                strSQL = strSQL & " AND Courses.SectionID IN (" & cboSection.Tag & ")"
            Else
                strSQL = strSQL & " AND Courses.SectionID = " & cboSection.SelectedValue
            End If
        End If
        ' The course filter follows the same rule as the section filter, but tests
        ' Students.CourseID rather than Courses.SectionID.
        If cboCourse.SelectedValue <> gCnstAll Then
            If cboCourse.SelectedValue = gCnstCustom Then
                strSQL = strSQL & " AND Students.CourseID IN (" & cboCourse.Tag & ")"
            Else
                strSQL = strSQL & " AND Students.CourseID = " & cboCourse.SelectedValue
            End If
        End If
        ' The division filter has two more choices. gCnstBlank matches students whose DivisionId
        ' is null or 0, and gCnstNonBlank matches the rest. Both are compared as strings against
        ' SelectedValue.
        If cboDivision.SelectedValue <> gCnstAll Then
            If cboDivision.SelectedValue = gCnstCustom Then
                strSQL = strSQL & " AND Students.DivisionId IN (" & cboDivision.Tag & ")"
            ElseIf CStr(cboDivision.SelectedValue) = CStr(gCnstBlank) Then
                strSQL = strSQL & " AND (Students.DivisionId is Null OR Students.DivisionId = 0)"
            ElseIf CStr(cboDivision.SelectedValue) = CStr(gCnstNonBlank) Then
                strSQL = strSQL & " AND (Students.DivisionId is not Null AND Students.DivisionId <> 0)"
            Else
                strSQL = strSQL & " AND Students.DivisionId = " & cboDivision.SelectedValue
            End If
        End If
        ' Sorts by course order, then division order, class number and name, so the serial numbers
        ' follow the school's course and division sequence.
        strSQL = strSQL & " ORDER BY Courses.CourseOrder, Divisions.SlOrder, Students.ClassNo, Students.Name"
        ' The whole SQL text, filters included, is executed here with no parameter objects.
        Dim dt As DataTable = getDataTable(strSQL, Nothing, Nothing)
        Dim iRow As Long

        ' The upload-password parameter is read again here, and it decides whether rows without
        ' credentials are removed and the flag recomputed.
        If getParams("TELVILIO_CONNECT_ISUPLOAD_PWD", conReg, Nothing) = "Y" Then
            Dim dRow As DataRow
            For idx As Integer = 0 To dt.Rows.Count - 1
                dRow = dt.Rows(idx)
                ' A student whose joined UserId is null has no login to upload. The row is marked
                ' deleted and the flag is cleared, though it is set again below if any rows
                ' remain.
                If dt.Rows(idx)("UserId") Is DBNull.Value Then
                    dRow.Delete()
                    isPasswordGenerated = False
                Else

                End If
            Next
            ' AcceptChanges removes the rows marked deleted, so the count and indexes used below
            ' cover only students with a UserId. For example, 10 rows with 3 null UserIds leave 7.
            dt.AcceptChanges()
            ' If at least one row remains the flag becomes True. If every row was deleted it stays
            ' False. If the query returned no rows at all, the flag keeps its earlier value.
            If dt.Rows.Count > 0 Then
                isPasswordGenerated = True
            End If
        End If

        ' Only when the flag is True is the grid cleared and refilled. Otherwise the grid keeps
        ' its current rows.
        If isPasswordGenerated = True Then
            With dgvToeSSOnlineData

                .Rows.Clear()
                If dt.Rows.Count > 0 Then
                    ' iRow is a zero-based index shared by the DataTable and the grid. A grid row
                    ' is added whenever the index reaches the grid's current row count, which
                    ' keeps the two aligned.
                    While iRow < dt.Rows.Count
                        If iRow >= .Rows.Count Then
                            .Rows.Add()
                        End If
                        ' The serial number is one-based: the first student shows 1, the fifth
                        ' shows 5.
                        .Rows(iRow).Cells(cxStdSlNo).Value = iRow + 1
                        .Rows(iRow).Cells(cxStdAdmissionNo).Value = dt.Rows(iRow)("AdmissionNo")
                        .Rows(iRow).Cells(cxStdAddress).Value = uNullStr(dt.Rows(iRow)("Address"))
                        .Rows(iRow).Cells(cxStdAdmissionNoActual).Value = dt.Rows(iRow)("AdmissionNoActual")
                        .Rows(iRow).Cells(cxStdAilment).Value = uNullStr(dt.Rows(iRow)("Ailment"))
                        .Rows(iRow).Cells(cxStdArea).Value = uNullStr(dt.Rows(iRow)("Area"))
                        .Rows(iRow).Cells(cxStdBloodGroup).Value = uNullStr(dt.Rows(iRow)("BloodGroup"))

                        .Rows(iRow).Cells(cxStdClassNo).Value = uNullStr(dt.Rows(iRow)("ClassNo"))
                        ' AdmissionNo, AdmissionNoActual and CourseId are copied without uNullStr.
                        ' The other text columns go through uNullStr before reaching the grid.
                        .Rows(iRow).Cells(cxStdCourseId).Value = dt.Rows(iRow)("CourseId")
                        .Rows(iRow).Cells(cxStdDisabilityId).Value = uNullStr(dt.Rows(iRow)("DisabilityId"))
                        .Rows(iRow).Cells(cxStdDivisionId).Value = uNullStr(dt.Rows(iRow)("DivisionId"))
                        ' A null DOB leaves the cell empty. A date of 7
                        ' March 2010 shows as "07-03-2010".
                        If IsDBNull(dt.Rows(iRow)("DOB")) Then
                            .Rows(iRow).Cells(cxStdDOB).Value = ""
                        Else
                            .Rows(iRow).Cells(cxStdDOB).Value = CDate(dt.Rows(iRow)("DOB")).ToString("dd-MM-yyyy")
                        End If

                        .Rows(iRow).Cells(cxStdDivision).Value = uNullStr(dt.Rows(iRow)("Description"))

                        .Rows(iRow).Cells(cxStdFatherEmail).Value = getFirstOne(uNullStr(dt.Rows(iRow)("FatherEmail")))
                        .Rows(iRow).Cells(cxStdFatherMobile).Value = getFirstOne(uNullStr(dt.Rows(iRow)("FatherMobile")))
                        .Rows(iRow).Cells(cxStdFatherName).Value = uNullStr(dt.Rows(iRow)("FatherName"))
                        .Rows(iRow).Cells(cxStdGEmail).Value = getFirstOne(uNullStr(dt.Rows(iRow)("GEmail")))
                        ' Only a Gender of exactly "M" shows as "Male". Any other value shows as
                        ' "Female".
                        .Rows(iRow).Cells(cxStdGender).Value = IIf(dt.Rows(iRow)("Gender") = "M", "Male", "Female")
                        .Rows(iRow).Cells(cxStdGMobileNo).Value = getFirstOne(uNullStr(dt.Rows(iRow)("GMobileNo")))
                        .Rows(iRow).Cells(cxStdGName).Value = uNullStr(dt.Rows(iRow)("GName"))
                        .Rows(iRow).Cells(cxStdGRelationId).Value = uNullStr(dt.Rows(iRow)("GRelationId"))
                        .Rows(iRow).Cells(cxStdHeight).Value = uNullStr(dt.Rows(iRow)("Height"))
                        .Rows(iRow).Cells(cxStdHouseGroupId).Value = uNullStr(dt.Rows(iRow)("HouseGroupId"))
                        .Rows(iRow).Cells(cxStdMotherEmail).Value = getFirstOne(uNullStr(dt.Rows(iRow)("MotherEmail")))
                        .Rows(iRow).Cells(cxStdMotherMobile).Value = getFirstOne(uNullStr(dt.Rows(iRow)("MotherMobile")))
                        .Rows(iRow).Cells(cxStdMotherName).Value = uNullStr(dt.Rows(iRow)("MotherName"))
                        .Rows(iRow).Cells(cxStdName).Value = uNullStr(dt.Rows(iRow)("Name"))

                        .Rows(iRow).Cells(cxStdOralHygiene).Value = uNullStr(dt.Rows(iRow)("OralHygiene"))
                        .Rows(iRow).Cells(cxStdTeeth).Value = uNullStr(dt.Rows(iRow)("Teeth"))

                        ' A non-empty LeaveCourse from the register forces the termination cell to
                        ' True. Otherwise the Students.terminationStatus value is copied as it is.
                        If Not String.IsNullOrEmpty(dt.Rows(iRow)("LeaveCourse").ToString()) Then
                            .Rows(iRow).Cells(cxStdTerminationStatus).Value = True
                        Else
                            .Rows(iRow).Cells(cxStdTerminationStatus).Value = dt.Rows(iRow)("TerminationStatus")
                        End If

                        .Rows(iRow).Cells(cxStdVisionL).Value = uNullStr(dt.Rows(iRow)("VisionL"))
                        .Rows(iRow).Cells(cxStdVisionR).Value = uNullStr(dt.Rows(iRow)("VisionR"))
                        .Rows(iRow).Cells(cxStdWeight).Value = uNullStr(dt.Rows(iRow)("Weight"))

                        ' When both credentials are present, the user ID is shown as plain text
                        ' and the password cell gets the encryptBase64 form. Otherwise both cells
                        ' get uNullStr of whatever value is there, which covers the empty strings
                        ' from the non-"Y" queries.
                        If Not IsDBNull(dt.Rows(iRow)("UserId")) And Not IsDBNull(dt.Rows(iRow)("UserPwd")) Then
                            Dim strUserId As String = encryptBase64(dt.Rows(iRow)("UserId").ToString())
                            Dim strUserPwd As String = encryptBase64(dt.Rows(iRow)("UserPwd").ToString())
                            .Rows(iRow).Cells(cxStdUserId).Value = dt.Rows(iRow)("UserId").ToString()
                            .Rows(iRow).Cells(cxStdUserPwd).Value = encryptBase64(dt.Rows(iRow)("UserPwd").ToString())
                        Else
                            .Rows(iRow).Cells(cxStdUserId).Value = uNullStr(dt.Rows(iRow)("UserId"))
                            .Rows(iRow).Cells(cxStdUserPwd).Value = uNullStr(dt.Rows(iRow)("UserPwd"))
                        End If

                        ' BusName and StopName exist only in the fees-module queries. Reading them
                        ' outside this check would fail on the other result sets.
                        If gIsFeesModule Then
                            .Rows(iRow).Cells(cxStdBusName).Value = uNullStr(dt.Rows(iRow)("BusName"))
                            .Rows(iRow).Cells(cxStdStopName).Value = uNullStr(dt.Rows(iRow)("StopName"))
                        End If

                        ' Moves to the next result row. The loop ends once every row left in the
                        ' DataTable has a grid row.
                        iRow = iRow + 1
                    End While
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Returns the first entry of a comma-separated value, trimmed. "98765 , 12345" gives "98765",
    ''' " 555 " with no comma gives "555", and an empty string gives "".
    ''' </summary>
    Private Function getFirstOne(ByVal strItems As String) As String
        If strItems <> "" Then
            ' InStr returns the comma's position, or 0 when there is none. In this If test a
            ' non-zero position counts as True, so only text that contains a comma is split.
            If InStr(strItems, ",") Then
                Dim strSplittedItems() As String = Split(strItems, ",")
                Return Trim(strSplittedItems(0))
            Else
                Return Trim(strItems)
            End If
        Else
            Return ""
        End If
    End Function

End Class
