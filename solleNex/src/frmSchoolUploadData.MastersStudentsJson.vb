' Writes the rows of dgvToeSSOnlineData into two kinds of upload file under uploadFolder. The
' master file is a JSON object with one array per table key, and the student file is a JSON array
' with one object per selected student. Both methods build the JSON by printing text fragments
' with Print, so each one tracks whether a previous object is still open and closes it with "},"
' before the next object or with "}" at the end. Both store the generated name in the form-level
' strFileName, and generate_Json_Students also fills strStudentId, so both values outlast the
' call. Id columns are written unquoted, as the installation id text followed by the cell value.
Partial Public Class frmSchoolUploadData
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Walks the grid from the top and groups consecutive rows by their cxMasterKey value into one
    ''' array per key, e.g. two Sections rows then one Courses row give
    ''' {"Sections":[{..},{..}],"Courses":[{..}]}. Rows of one key must be adjacent, because every
    ''' key change opens a new array.
    ''' </summary>
    Private Sub generate_Json_Masters()

        Dim filewrite As Integer
        Dim i As Long
        Dim strCurrentTable As String

        ' The name joins the installation id, a fixed tag and a random whole number from 1 to
        ' 100000000 (Rnd returns less than 1, so Int gives 1..100000000), e.g.
        ' "12_master4821.json".
        strFileName = txtInstllationId.Text + "_master" + CStr(Int(100000000.0 * Rnd() + 1)) + ".json"

        ' FreeFile gives an unused file number, and OpenMode.Output creates the file or overwrites
        ' one with the same name.
        filewrite = FreeFile()
        FileOpen(filewrite, uploadFolder + strFileName, OpenMode.Output)
        ' Finally closes the file even when a cell read throws midway, and in that case the file
        ' keeps only the text printed so far.
        Try

        Print(filewrite, "{") 'for opennig bracket of json

        With dgvToeSSOnlineData
            For i = 0 To .Rows.Count - 1

                ' An empty id marks the end of the data rows, so no row below it is written, even
                ' a non-empty one.
                If .Rows(i).Cells(cxMasterId).Value.ToString = "" Then
                    Exit For
                End If

                ' Rows whose id is "*" are skipped entirely, so they neither open an array nor
                ' close the previous object.
                If .Rows(i).Cells(cxMasterId).Value.ToString = "*" Then 'Exist flag
                    Continue For
                End If

                ' strCurrentTable starts as Nothing, which VB string comparison treats as equal to
                ' "", so the first row with a non-empty key takes this branch and opens the first
                ' array without closing anything.
                If strCurrentTable <> .Rows(i).Cells(cxMasterKey).Value.ToString Then 'Header Nos
                    ' Only from the second array on is there a previous object and array to close;
                    ' the "]," separates this array from the next key in the root object.
                    If strCurrentTable <> "" Then
                        Print(filewrite, "}") 'for end of json object
                        Print(filewrite, "],") 'for end of array
                    End If
                    strCurrentTable = .Rows(i).Cells(cxMasterKey).Value.ToString
                    Print(filewrite, Chr(34) + strCurrentTable + Chr(34) + ":[") 'for openingbracket of array
                Else
                    ' When the key is the same as the previous row's, the previous row's object is
                    ' closed and followed by a comma, and the new object opens below.
                    Print(filewrite, "},") 'for comma
                End If

                ' At most one of these blocks runs per row, chosen by the key text. Each opens the
                ' row's object but leaves it unclosed, because its "}" comes from the next row or
                ' from the end of the method.
                If strCurrentTable = "Sections" Then
                    Print(filewrite, "{") 'for opennig bracket of json
                    Print(filewrite, Chr(34) + "Name" + Chr(34) + ":" + Chr(34) + replaceJson(.Rows(i).Cells(cxMasterName).Value.ToString) + Chr(34) + "," + "") 'Name
                    Print(filewrite, Chr(34) + "ShortName" + Chr(34) + ":" + Chr(34) + replaceJson(.Rows(i).Cells(cxMasterShortName).Value.ToString) + Chr(34) + "," + "") 'Short Name
                    ' OfflineId is unquoted: the installation id text followed by the row id, so
                    ' installation "12" and id "7" give 127 in the JSON.
                    Print(filewrite, Chr(34) + "OfflineId" + Chr(34) + ":" + txtInstllationId.Text + .Rows(i).Cells(cxMasterId).Value.ToString + "," + "") 'OfflineId
                    ' SortOrder is the last Sections field, so it carries no trailing comma, and
                    ' replaceSortOrderJson's result is printed without quotes.
                    Print(filewrite, Chr(34) + "SortOrder" + Chr(34) + ":" + replaceSortOrderJson(.Rows(i).Cells(cxMasterSort).Value.ToString)) 'SortOrder
                End If

                If strCurrentTable = "Courses" Then
                    Print(filewrite, "{") 'for opennig bracket of json
                    Print(filewrite, Chr(34) + "Name" + Chr(34) + ":" + Chr(34) + replaceJson(.Rows(i).Cells(cxMasterName).Value.ToString) + Chr(34) + "," + "") 'Name
                    Print(filewrite, Chr(34) + "OfflineId" + Chr(34) + ":" + txtInstllationId.Text + .Rows(i).Cells(cxMasterId).Value.ToString + "," + "") 'OfflineId
                    Print(filewrite, Chr(34) + "SortOrder" + Chr(34) + ":" + replaceSortOrderJson(.Rows(i).Cells(cxMasterSort).Value.ToString) + ",") 'SortOrder
                    ' SectionId uses the same installation-id prefix as OfflineId, so it equals
                    ' the OfflineId written for a Sections row when the cell holds that section's
                    ' id.
                    Print(filewrite, Chr(34) + "SectionId" + Chr(34) + ":" + txtInstllationId.Text + .Rows(i).Cells(cxMasterSectionId).Value.ToString) 'SectionId
                End If

                If strCurrentTable = "Divisions" Then
                    Print(filewrite, "{") 'for opennig bracket of json
                    Print(filewrite, Chr(34) + "Name" + Chr(34) + ":" + Chr(34) + replaceJson(.Rows(i).Cells(cxMasterName).Value.ToString) + Chr(34) + "," + "") 'Name
                    Print(filewrite, Chr(34) + "OfflineId" + Chr(34) + ":" + txtInstllationId.Text + .Rows(i).Cells(cxMasterId).Value.ToString + "," + "") 'OfflineId
                    Print(filewrite, Chr(34) + "SortOrder" + Chr(34) + ":" + replaceSortOrderJson(.Rows(i).Cells(cxMasterSort).Value.ToString) + ",") 'SortOrder
                    ' CourseId is built the same way, linking a division to a Courses row's
                    ' OfflineId.
                    Print(filewrite, Chr(34) + "CourseId" + Chr(34) + ":" + txtInstllationId.Text + .Rows(i).Cells(cxMasterCourseId).Value.ToString) 'CourseId
                End If

                ' Disablities, Relations and Designations objects carry only Name and OfflineId,
                ' with no SortOrder.
                If strCurrentTable = "Disablities" Then
                    Print(filewrite, "{") 'for opennig bracket of json
                    Print(filewrite, Chr(34) + "Name" + Chr(34) + ":" + Chr(34) + replaceJson(.Rows(i).Cells(cxMasterName).Value.ToString) + Chr(34) + "," + "") 'Name
                    Print(filewrite, Chr(34) + "OfflineId" + Chr(34) + ":" + txtInstllationId.Text + .Rows(i).Cells(cxMasterId).Value.ToString) 'OfflineId
                End If

                If strCurrentTable = "Languages" Then
                    Print(filewrite, "{") 'for opennig bracket of json
                    Print(filewrite, Chr(34) + "Name" + Chr(34) + ":" + Chr(34) + replaceJson(.Rows(i).Cells(cxMasterName).Value.ToString) + Chr(34) + "," + "") 'Name
                    Print(filewrite, Chr(34) + "OfflineId" + Chr(34) + ":" + txtInstllationId.Text + .Rows(i).Cells(cxMasterId).Value.ToString + "," + "") 'OfflineId
                    Print(filewrite, Chr(34) + "SortOrder" + Chr(34) + ":" + replaceSortOrderJson(.Rows(i).Cells(cxMasterSort).Value.ToString)) 'SortOrder
                End If

                ' HouseGroups is the only table here with a Color field, which is printed as a
                ' quoted string.
                If strCurrentTable = "HouseGroups" Then
                    Print(filewrite, "{") 'for opennig bracket of json
                    Print(filewrite, Chr(34) + "Name" + Chr(34) + ":" + Chr(34) + replaceJson(.Rows(i).Cells(cxMasterName).Value.ToString) + Chr(34) + "," + "") 'Name
                    Print(filewrite, Chr(34) + "ShortName" + Chr(34) + ":" + Chr(34) + replaceJson(.Rows(i).Cells(cxMasterShortName).Value.ToString) + Chr(34) + "," + "") 'ShortName
                    Print(filewrite, Chr(34) + "Color" + Chr(34) + ":" + Chr(34) + replaceJson(.Rows(i).Cells(cxMasterColor).Value.ToString) + Chr(34) + "," + "") 'Color
                    Print(filewrite, Chr(34) + "OfflineId" + Chr(34) + ":" + txtInstllationId.Text + .Rows(i).Cells(cxMasterId).Value.ToString) 'OfflineId
                End If

                If strCurrentTable = "Relations" Then
                    Print(filewrite, "{") 'for opennig bracket of json
                    Print(filewrite, Chr(34) + "Name" + Chr(34) + ":" + Chr(34) + replaceJson(.Rows(i).Cells(cxMasterName).Value.ToString) + Chr(34) + "," + "") 'Name
                    Print(filewrite, Chr(34) + "OfflineId" + Chr(34) + ":" + txtInstllationId.Text + .Rows(i).Cells(cxMasterId).Value.ToString) 'OfflineId
                End If

                If strCurrentTable = "Designations" Then
                    Print(filewrite, "{") 'for opennig bracket of json
                    Print(filewrite, Chr(34) + "Name" + Chr(34) + ":" + Chr(34) + replaceJson(.Rows(i).Cells(cxMasterName).Value.ToString) + Chr(34) + "," + "") 'Name
                    Print(filewrite, Chr(34) + "OfflineId" + Chr(34) + ":" + txtInstllationId.Text + .Rows(i).Cells(cxMasterId).Value.ToString) 'OfflineId
                End If

            Next

        End With

        ' Closes the last row's object and the last table's array, when a table was written, then the root object.
        If strCurrentTable <> "" Then
            Print(filewrite, "}") 'for end of json object
            Print(filewrite, "]") 'for end of array
        End If
        ' The root object is closed even when no rows were written, which gives an empty {}
        ' object.
        Print(filewrite, "}") 'for ending bracket of json

        Finally
        ' Releases the file number so that a later FreeFile call can reuse it.
        FileClose(filewrite)
        End Try

    End Sub

    ''' <summary>
    ''' Writes one JSON object per grid row whose select cell is checked, with nested guardian,
    ''' father, mother and health objects, and records the selected admission numbers in
    ''' strStudentId. Each student object is left open after its health details, and the next
    ''' selected row or the end of the method closes it.
    ''' </summary>
    Private Sub generate_Json_Students()

        Dim filewrite As Integer
        Dim i As Long
        Dim blnFirstPass As Boolean

        ' Uses the same naming as the master file but with the _student tag; the new name replaces
        ' whatever an earlier call left in strFileName.
        strFileName = txtInstllationId.Text + "_student" + CStr(Int(100000000.0 * Rnd() + 1)) + ".json"

        ' Reset here so that the list holds only the rows selected in this run.
        strStudentId = ""

        ' Stays True until the first selected row is written, and decides whether a "}," must
        ' close a previous student before the next "{".
        blnFirstPass = True

        filewrite = FreeFile()
        FileOpen(filewrite, uploadFolder + strFileName, OpenMode.Output)
        Try

        ' The student file is a bare JSON array, not an object keyed by table.
        Print(filewrite, "[") 'for opennig array bracket

        With dgvToeSSOnlineData
            For i = 0 To .Rows.Count - 1

                ' An empty admission number ends the scan, so selected rows below it are not
                ' written.
                If .Rows(i).Cells(cxStdAdmissionNo).Value.ToString = "" Then
                    Exit For
                End If

                ' Only checked rows are written; unchecked rows leave blnFirstPass and
                ' strStudentId unchanged.
                If dgvToeSSOnlineData.Rows(i).Cells(cxStdSelect).Value = True Then

                    ' Builds a comma list of the written rows' admission numbers, e.g. "101" then
                    ' "101,102"; the comma is added only once the list is non-empty.
                    If strStudentId <> "" Then strStudentId = strStudentId + ","
                    strStudentId &= .Rows(i).Cells(cxStdAdmissionNo).Value

                    If blnFirstPass = False Then
                        Print(filewrite, "},") 'for comma
                    Else
                        blnFirstPass = False
                    End If

                    Print(filewrite, "{") 'for opennig bracket of json
                    ' OfflineId is the installation id text followed by the admission number,
                    ' unquoted, using the same prefixing as the master file's ids.
                    Print(filewrite, Chr(34) + "OfflineId" + Chr(34) + ":" + txtInstllationId.Text + .Rows(i).Cells(cxStdAdmissionNo).Value.ToString + ",") 'OfflineId
                    Print(filewrite, Chr(34) + "Name" + Chr(34) + ":" + Chr(34) + replaceJson(.Rows(i).Cells(cxStdName).Value.ToString.Trim) + Chr(34) + ",") 'Name
                    Print(filewrite, Chr(34) + "Gender" + Chr(34) + ":" + Chr(34) + replaceJson(.Rows(i).Cells(cxStdGender).Value.ToString) + Chr(34) + ",") 'Gendar
                    ' The cell holds the dd-MM-yyyy text viewStudents wrote; it is written as yyyy-MM-dd,
                    ' e.g. 5 March 2010 as "2010-03-05".
                    Print(filewrite, Chr(34) + "Dob" + Chr(34) + ":" + Chr(34) + Date.ParseExact(.Rows(i).Cells(cxStdDOB).Value, "dd-MM-yyyy", Nothing).ToString("yyyy-MM-dd") + Chr(34) + ",") 'DOB
                    ' AdmissionNo is quoted and comes from a different column than the one used
                    ' for OfflineId.
                    Print(filewrite, Chr(34) + "AdmissionNo" + Chr(34) + ":" + Chr(34) + replaceJson(.Rows(i).Cells(cxStdAdmissionNoActual).Value.ToString) + Chr(34) + ",") 'Admission No
                    ' The guardian username is trimmed and goes through removeSplCharactes instead
                    ' of replaceJson.
                    Print(filewrite, Chr(34) + "GuradianOfflineUsername" + Chr(34) + ":" + Chr(34) + removeSplCharactes(.Rows(i).Cells(cxStdUserId).Value.ToString.Trim) + Chr(34) + ",") 'GuradianOfflineUsername
                    Print(filewrite, Chr(34) + "GuradianOfflinePassword" + Chr(34) + ":" + Chr(34) + replaceJson(.Rows(i).Cells(cxStdUserPwd).Value.ToString) + Chr(34) + ",") 'GuradianOfflinePassword
                    ' CourseId is written with the prefix whatever the cell holds. DivisionId,
                    ' RollNo, HouseGroupId and DisabilityId instead turn an empty cell into JSON
                    ' null.
                    Print(filewrite, Chr(34) + "CourseId" + Chr(34) + ":" + txtInstllationId.Text + .Rows(i).Cells(cxStdCourseId).Value.ToString + ",") 'CourseId
                    If .Rows(i).Cells(cxStdDivisionId).Value.ToString = "" Then
                        Print(filewrite, Chr(34) + "DivisionId" + Chr(34) + ":" + "null" + ",") 'DivisionId
                    Else
                        Print(filewrite, Chr(34) + "DivisionId" + Chr(34) + ":" + txtInstllationId.Text + .Rows(i).Cells(cxStdDivisionId).Value.ToString + ",") 'DivisionId
                    End If
                    Print(filewrite, Chr(34) + "BloodGroup" + Chr(34) + ":" + Chr(34) + replaceJson(.Rows(i).Cells(cxStdBloodGroup).Value.ToString) + Chr(34) + ",") 'BloodGroup
                    ' RollNo is printed raw, with no quotes or prefix, so the cell must hold a
                    ' plain number for the output to stay valid JSON.
                    If .Rows(i).Cells(cxStdClassNo).Value.ToString = "" Then
                        Print(filewrite, Chr(34) + "RollNo" + Chr(34) + ":" + "null" + ",") 'RollNo
                    Else
                        Print(filewrite, Chr(34) + "RollNo" + Chr(34) + ":" + .Rows(i).Cells(cxStdClassNo).Value.ToString + ",") 'RollNo
                    End If
                    ' Any carriage returns still present after removeEnter become commas, and line
                    ' feeds and tabs become spaces, so the address stays on one line; replaceJson
                    ' runs last on the result.
                    Print(filewrite, Chr(34) + "Address" + Chr(34) + ":" + Chr(34) + replaceJson(Replace(Replace(Replace(removeEnter(.Rows(i).Cells(cxStdAddress).Value.ToString), vbCr, ","), vbLf, " "), vbTab, " ")) + Chr(34) + ",") 'Address
                    Print(filewrite, Chr(34) + "Area" + Chr(34) + ":" + Chr(34) + replaceJson(.Rows(i).Cells(cxStdArea).Value.ToString.Trim) + Chr(34) + ",") 'Area
                    ' Bus stop and bus name are read only when gIsFeesModule is True; otherwise
                    ' both are sent as null, whatever the cells hold.
                    If gIsFeesModule = True Then
                        Print(filewrite, Chr(34) + "BusStop" + Chr(34) + ":" + Chr(34) + replaceJson(.Rows(i).Cells(cxStdStopName).Value.ToString.Trim) + Chr(34) + ",") 'BusStop
                        Print(filewrite, Chr(34) + "BusName" + Chr(34) + ":" + Chr(34) + replaceJson(.Rows(i).Cells(cxStdBusName).Value.ToString.Trim) + Chr(34) + ",") 'BusName
                    Else
                        Print(filewrite, Chr(34) + "BusStop" + Chr(34) + ":" + "null" + ",") 'BusStop
                        Print(filewrite, Chr(34) + "BusName" + Chr(34) + ":" + "null" + ",") 'BusName
                    End If
                    If .Rows(i).Cells(cxStdHouseGroupId).Value.ToString = "" Then
                        Print(filewrite, Chr(34) + "HouseGroupId" + Chr(34) + ":" + "null" + ",") 'HouseGroupId
                    Else
                        Print(filewrite, Chr(34) + "HouseGroupId" + Chr(34) + ":" + txtInstllationId.Text + .Rows(i).Cells(cxStdHouseGroupId).Value.ToString + ",") 'HouseGroupId
                    End If
                    ' IIf turns the cell's value into lowercase true or false, the JSON boolean
                    ' spellings.
                    Print(filewrite, Chr(34) + "TerminationStatus" + Chr(34) + ":" & IIf(.Rows(i).Cells(cxStdTerminationStatus).Value = True, "true", "false") & ",") 'Termination Status
                    'Guardian
                    Print(filewrite, Chr(34) + "GuardianDetails" + Chr(34) + ":" + "{") 'for opennig bracket of json
                    ' The guardian, father and mother fields are trimmed and passed through
                    ' removeSpace, then get the same CR, LF and tab replacement as the address.
                    Print(filewrite, Chr(34) + "Name" + Chr(34) + ":" + Chr(34) + replaceJson(Replace(Replace(Replace(removeSpace(.Rows(i).Cells(cxStdGName).Value.ToString.Trim), vbCr, ","), vbLf, " "), vbTab, " ")) + Chr(34) + ",") 'Guardian Name
                    Dim strNi As String = .Rows(i).Cells(cxStdGEmail).Value.ToString
                    Print(filewrite, Chr(34) + "Email" + Chr(34) + ":" + Chr(34) + replaceJson(Replace(Replace(Replace(removeSpace(.Rows(i).Cells(cxStdGEmail).Value.ToString.Trim), vbCr, ","), vbLf, " "), vbTab, " ")) + Chr(34) + ",") 'Guardian Email address
                    Print(filewrite, Chr(34) + "Mobile" + Chr(34) + ":" + Chr(34) + replaceJson(Replace(Replace(Replace(removeSpace(.Rows(i).Cells(cxStdGMobileNo).Value.ToString.Trim), vbCr, ","), vbLf, " "), vbTab, " ")) + Chr(34) + ",") 'Guardian Mobile  No
                    ' RelationId ends the guardian object without a comma, and it uses the same
                    ' prefix as the Relations OfflineId values in the master file.
                    Print(filewrite, Chr(34) + "RelationId" + Chr(34) + ":" + txtInstllationId.Text + .Rows(i).Cells(cxStdGRelationId).Value.ToString) 'Guardian Relation id
                    ' Each nested object ends with "}," because another field follows it inside
                    ' the student object.
                    Print(filewrite, "},")
                    'Father
                    Print(filewrite, Chr(34) + "FatherDetails" + Chr(34) + ":" + "{") 'for opennig bracket of json
                    Print(filewrite, Chr(34) + "Name" + Chr(34) + ":" + Chr(34) + replaceJson(Replace(Replace(Replace(removeSpace(.Rows(i).Cells(cxStdFatherName).Value.ToString.Trim), vbCr, ","), vbLf, " "), vbTab, " ")) + Chr(34) + ",") 'Name
                    Print(filewrite, Chr(34) + "Mobile" + Chr(34) + ":" + Chr(34) + replaceJson(Replace(Replace(Replace(removeSpace(.Rows(i).Cells(cxStdFatherMobile).Value.ToString.Trim), vbCr, ","), vbLf, " "), vbTab, " ")) + Chr(34) + ",") 'Mobile  No
                    Print(filewrite, Chr(34) + "Email" + Chr(34) + ":" + Chr(34) + replaceJson(Replace(Replace(Replace(removeSpace(.Rows(i).Cells(cxStdFatherEmail).Value.ToString.Trim), vbCr, ","), vbLf, " "), vbTab, " ")) + Chr(34)) 'Email address
                    Print(filewrite, "},")
                    'Mother
                    Print(filewrite, Chr(34) + "MotherDetails" + Chr(34) + ":" + "{") 'Mother
                    Print(filewrite, Chr(34) + "Name" + Chr(34) + ":" + Chr(34) + replaceJson(Replace(Replace(Replace(removeSpace(.Rows(i).Cells(cxStdMotherName).Value.ToString.Trim), vbCr, ","), vbLf, " "), vbTab, " ")) + Chr(34) + ",") 'Name
                    Print(filewrite, Chr(34) + "Mobile" + Chr(34) + ":" + Chr(34) + replaceJson(Replace(Replace(Replace(removeSpace(.Rows(i).Cells(cxStdMotherMobile).Value.ToString.Trim), vbCr, ","), vbLf, " "), vbTab, " ")) + Chr(34) + ",") 'Mobile  No
                    Print(filewrite, Chr(34) + "Email" + Chr(34) + ":" + Chr(34) + replaceJson(Replace(Replace(Replace(removeSpace(.Rows(i).Cells(cxStdMotherEmail).Value.ToString.Trim), vbCr, ","), vbLf, " "), vbTab, " ")) + Chr(34)) 'Email address
                    Print(filewrite, "},")
                    'Health Details
                    Print(filewrite, Chr(34) + "HealthDetails" + Chr(34) + ":" + "{") 'Health Details
                    ' HealthDetails is the last field of the student, so its closing brace below
                    ' carries no comma.
                    If .Rows(i).Cells(cxStdDisabilityId).Value.ToString = "" Then
                        Print(filewrite, Chr(34) + "DisabilityId" + Chr(34) + ":" + "null" + ",") 'DisabilityId
                    Else
                        Print(filewrite, Chr(34) + "DisabilityId" + Chr(34) + ":" + txtInstllationId.Text + .Rows(i).Cells(cxStdDisabilityId).Value.ToString + ",") 'DisabilityId
                    End If
                    Print(filewrite, Chr(34) + "Height" + Chr(34) + ":" + Chr(34) + replaceJson(.Rows(i).Cells(cxStdHeight).Value.ToString) + Chr(34) + ",") 'height
                    Print(filewrite, Chr(34) + "Weight" + Chr(34) + ":" + Chr(34) + replaceJson(.Rows(i).Cells(cxStdWeight).Value.ToString) + Chr(34) + ",") 'Weight
                    Print(filewrite, Chr(34) + "VisionLeft" + Chr(34) + ":" + Chr(34) + replaceJson(.Rows(i).Cells(cxStdVisionL).Value.ToString) + Chr(34) + ",") 'VisionLeft
                    Print(filewrite, Chr(34) + "VisionRight" + Chr(34) + ":" + Chr(34) + replaceJson(.Rows(i).Cells(cxStdVisionR).Value.ToString) + Chr(34) + ",") 'VisionRight
                    Print(filewrite, Chr(34) + "Teeth" + Chr(34) + ":" + Chr(34) + replaceJson(.Rows(i).Cells(cxStdTeeth).Value.ToString) + Chr(34) + ",") 'Teeth
                    Print(filewrite, Chr(34) + "OralHygiene" + Chr(34) + ":" + Chr(34) + replaceJson(.Rows(i).Cells(cxStdOralHygiene).Value.ToString) + Chr(34) + ",") 'OralHygiene
                    ' Remarks gets the CR and LF replacement but not the tab replacement used for
                    ' the address and contact fields.
                    Print(filewrite, Chr(34) + "Remarks" + Chr(34) + ":" + Chr(34) + replaceJson(Replace(Replace(removeEnter(.Rows(i).Cells(cxStdAilment).Value.ToString), vbCr, ","), vbLf, " ")) + Chr(34)) 'Remarks
                    ' Closes HealthDetails only; the student object itself stays open until the
                    ' next selected row or the end of the method.
                    Print(filewrite, "}")
                End If
            Next

        End With

        ' Closes the last student object, if any, then the array.
        If blnFirstPass = False Then
            Print(filewrite, "}") 'for end of json object
        End If
        Print(filewrite, "]") 'for end array bracket

        Finally
        ' Runs even when ParseExact throws on a date that is not in dd-MM-yyyy form, and in that
        ' case the partly written file stays on disk.
        FileClose(filewrite)
        End Try

    End Sub

End Class
