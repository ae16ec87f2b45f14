' Builds the upload screen's preview of master records by running one query per master table and
' writing the results into dgvToeSSOnlineData. There are eight groups in a fixed order, from
' Sections to Designations. The rbtNewUpload radio button decides, for every query, whether rows
' not yet uploaded or rows already uploaded are fetched, so it must be set before viewMasters
' runs. One running row index carries across all groups, so each block starts right after the
' previous one. Besides filling the grid, the method leaves one comma-separated id string per
' group in variables declared outside it, where other code of the form can read them.
Imports System.ComponentModel
Imports System.Net.Mail
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Partial Public Class frmSchoolUploadData
    Inherits System.Windows.Forms.Form

    'Variables Declaration

#Region "ViewMasters"
    ''' <summary>
    ''' Fills the grid with one block per master group, each a bold heading row followed by its
    ''' records, and rebuilds each group's comma-separated id list. With rbtNewUpload checked it
    ''' lists records whose IsInsertedTELVILIOOnline is Null (not yet uploaded); otherwise it lists those
    ''' where the flag is set. A group with no matching records gets no heading row.
    ''' </summary>
    Private Sub viewMasters()
        ' strSelect is rebuilt for each group in three steps: the base query, then the upload-flag
        ' condition, then the ORDER BY. The condition has to be appended before the ordering
        ' clause.
        Dim strSelect As String
        ' intRow is never assigned before use, so it starts at 0 and only grows; it is the grid
        ' row being written across all eight groups. i is the position inside the current query
        ' result and restarts at 0 for each group.
        Dim intRow, i As Integer
        Dim tblSections As New DataTable
        Dim tblCourses As New DataTable
        Dim tblDivisions As New DataTable
        Dim tblDisablities As New DataTable
        Dim tblLanguages As New DataTable
        Dim tblHouseGroups As New DataTable
        Dim tblRelations As New DataTable
        Dim tblDesignations As New DataTable

        ' The joins through Courses and Students keep only sections that have at least one course
        ' with a student in it. Because that join yields one row per student, DISTINCT collapses
        ' the result back to one row per section.
        strSelect = "SELECT DISTINCT Sections.SectionID, Sections.Description, Sections.ShortName, Sections.SlOrder
                    From Sections INNER Join (Courses INNER Join Students On Courses.CourseID = Students.CourseID) ON (Sections.SectionID = Courses.SectionID) And (Sections.SectionId = Courses.SectionId)"
        If rbtNewUpload.Checked = True Then
            strSelect += " WHERE Sections.IsInsertedTELVILIOOnline Is Null"
        Else
            strSelect += " WHERE Sections.IsInsertedTELVILIOOnline Is Not Null"
        End If
        ' Ordering by SlOrder makes the serial numbers written below follow the section order.
        strSelect += " ORDER BY Sections.SlOrder"
        tblSections = getDataTable(strSelect, Nothing, Nothing)

        With dgvToeSSOnlineData
            ' Clearing first means every run rebuilds the grid from row 0 rather than adding to a
            ' previous result.
            .Rows.Clear()
            If tblSections.Rows.Count > 0 Then
                ' The id list is cleared only inside this branch, so when no section matches,
                ' strSectionId keeps whatever value it held before the call. The same holds for
                ' each of the other id lists below.
                strSectionId = ""
                ' A row is appended only when intRow has reached the current row count, so every
                ' cell write below targets a row that exists. The same guard comes before each
                ' heading and each record row.
                If intRow >= .Rows.Count Then
                    .Rows.Add()
                End If

                ' The "*" in the id column, together with the missing serial number, marks this
                ' row as a group heading rather than a record. This lets heading rows be told
                ' apart from rows carrying real ids.
                .Rows(intRow).Cells(cxMasterId).Value = "*"
                .Rows(intRow).Cells(cxMasterName).Value = "Sections"
                ' Only the name cell of the heading gets the bold 9.75-point font, and a new Font
                ' object is created for every heading.
                .Rows(intRow).Cells(cxMasterName).Style.Font = New Font("Microsoft Sans Serif", 9.75, FontStyle.Bold)
                intRow += 1

                ' Example: with two sections whose ids are 3 and 7, the heading takes row 0 and
                ' the records take rows 1 and 2. intRow then ends at 3, where the Courses heading
                ' will go, and strSectionId becomes "3,7".
                For i = 0 To tblSections.Rows.Count - 1
                    If intRow >= .Rows.Count Then
                        .Rows.Add()
                    End If

                    ' The serial number is i + 1, so it restarts at 1 in every group while intRow
                    ' keeps counting across groups.
                    .Rows(intRow).Cells(cxMasterSlNo).Value = i + 1
                    .Rows(intRow).Cells(cxMasterName).Value = tblSections.Rows(i).Item("Description")
                    .Rows(intRow).Cells(cxMasterShortName).Value = uNullStr(tblSections.Rows(i).Item("ShortName"))

                    .Rows(intRow).Cells(cxMasterId).Value = tblSections.Rows(i).Item("SectionID")
                    .Rows(intRow).Cells(cxMasterSort).Value = tblSections.Rows(i).Item("SlOrder")
                    ' cxMasterKey tags each record row with its group's key, while the heading
                    ' rows leave that cell empty.
                    .Rows(intRow).Cells(cxMasterKey).Value = "Sections"

                    If strSectionId <> "" Then
                        strSectionId = strSectionId & ","
                    End If
                    ' The id is read back from the cell just written and joined with "&", which
                    ' turns it into text. A comma goes in front of every id except the first.
                    strSectionId = strSectionId & .Rows(intRow).Cells(cxMasterId).Value
                    intRow += 1
                Next
            End If

            '-----------Courses---------'
            strSelect = "SELECT CourseID, Courses.SectionID, Courses.Description, Courses.CourseOrder  from Courses INNER JOIN Sections ON Sections.SectionID =  Courses.SectionID WHERE CourseID IN (SELECT CourseID FROM Students)"
            ' Courses are limited to those with at least one student by the IN subquery. The flag
            ' test is joined with AND because the base query already has a WHERE clause.
            If rbtNewUpload.Checked = True Then
                strSelect += " AND Courses.IsInsertedTELVILIOOnline Is Null"
            Else
                strSelect += " AND Courses.IsInsertedTELVILIOOnline Is Not Null"
            End If
            ' Sorting by Sections.SlOrder first gathers the courses under their sections in
            ' section order; CourseOrder then orders them within a section.
            strSelect += " ORDER BY Sections.SlOrder, Courses.CourseOrder"
            tblCourses = getDataTable(strSelect, Nothing, Nothing)

            If tblCourses.Rows.Count > 0 Then
                strCourseId = ""
                If intRow >= .Rows.Count Then
                    .Rows.Add()
                End If

                .Rows(intRow).Cells(cxMasterId).Value = "*"
                .Rows(intRow).Cells(cxMasterName).Value = "Courses"
                .Rows(intRow).Cells(cxMasterName).Style.Font = New Font("Microsoft Sans Serif", 9.75, FontStyle.Bold)
                intRow += 1
                For i = 0 To tblCourses.Rows.Count - 1
                    If intRow >= .Rows.Count Then
                        .Rows.Add()
                    End If
                    .Rows(intRow).Cells(cxMasterSlNo).Value = i + 1
                    .Rows(intRow).Cells(cxMasterName).Value = tblCourses.Rows(i).Item("Description")
                    .Rows(intRow).Cells(cxMasterId).Value = tblCourses.Rows(i).Item("CourseID")
                    .Rows(intRow).Cells(cxMasterSort).Value = tblCourses.Rows(i).Item("CourseOrder")
                    ' Each course row keeps its parent SectionID in cxMasterSectionId.
                    .Rows(intRow).Cells(cxMasterSectionId).Value = tblCourses.Rows(i).Item("SectionID")
                    .Rows(intRow).Cells(cxMasterKey).Value = "Courses"

                    If (strCourseId <> "") Then
                        strCourseId = strCourseId & ","
                    End If
                    strCourseId = strCourseId & .Rows(intRow).Cells(cxMasterId).Value
                    intRow += 1
                Next
            End If

            '-----------Divisions---------'
            strSelect = "SELECT DivisionID, Divisions.CourseID, Divisions.Description, Divisions.SlOrder  from Divisions INNER JOIN Courses ON Courses.CourseID =  Divisions.CourseID WHERE Divisions.CourseID IN (SELECT CourseID FROM Students)"
            ' Divisions are kept only when their course has students, the same test used for
            ' Courses but checked against Divisions.CourseID.
            If rbtNewUpload.Checked = True Then
                strSelect += " AND Divisions.IsInsertedTELVILIOOnline Is Null"
            Else
                strSelect += " AND Divisions.IsInsertedTELVILIOOnline Is Not Null"
            End If
            ' Ordering by Courses.CourseOrder and then Divisions.SlOrder lists the divisions
            ' course by course.
            strSelect += " ORDER BY Courses.CourseOrder, Divisions.SlOrder"
            tblDivisions = getDataTable(strSelect, Nothing, Nothing)
            If tblDivisions.Rows.Count > 0 Then
                strDivisionId = ""
                If intRow >= .Rows.Count Then .Rows.Add()

                .Rows(intRow).Cells(cxMasterId).Value = "*"
                .Rows(intRow).Cells(cxMasterName).Value = "Divisions"
                .Rows(intRow).Cells(cxMasterName).Style.Font = New Font("Microsoft Sans Serif", 9.75, FontStyle.Bold)
                intRow += 1
                For i = 0 To tblDivisions.Rows.Count - 1
                    If intRow >= .Rows.Count Then
                        .Rows.Add()
                    End If
                    .Rows(intRow).Cells(cxMasterSlNo).Value = i + 1
                    .Rows(intRow).Cells(cxMasterName).Value = tblDivisions.Rows(i).Item("Description")
                    .Rows(intRow).Cells(cxMasterId).Value = tblDivisions.Rows(i).Item("DivisionID")
                    .Rows(intRow).Cells(cxMasterSort).Value = tblDivisions.Rows(i).Item("SlOrder")
                    ' cxMasterCourseId holds the parent CourseID for each division row.
                    .Rows(intRow).Cells(cxMasterCourseId).Value = tblDivisions.Rows(i).Item("CourseID")
                    .Rows(intRow).Cells(cxMasterKey).Value = "Divisions"

                    If strDivisionId <> "" Then
                        strDivisionId = strDivisionId & ","
                    End If

                    strDivisionId = strDivisionId & .Rows(intRow).Cells(cxMasterId).Value
                    intRow += 1
                Next
            End If

            '-----------Disablities---------'
            strSelect = "SELECT DisabilityId, Disability  from DisabilityMaster where 1=1"
            ' The "where 1=1" in the base query lets the flag test be appended with AND in both
            ' branches, just as in the joined queries above. This group and all the groups after
            ' it are not limited by Students.
            If rbtNewUpload.Checked = True Then
                strSelect += " AND IsInsertedTELVILIOOnline Is Null"
            Else
                strSelect += " AND IsInsertedTELVILIOOnline Is Not Null"
            End If
            ' Disabilities have no order column in this query, so they are listed alphabetically
            ' and their cxMasterSort cell stays empty.
            strSelect += " ORDER BY Disability"
            tblDisablities = getDataTable(strSelect, Nothing, Nothing)
            If tblDisablities.Rows.Count > 0 Then
                strDisabilityId = ""
                If intRow >= .Rows.Count Then
                    .Rows.Add()
                End If

                .Rows(intRow).Cells(cxMasterId).Value = "*"
                ' The heading and the cxMasterKey value below use the spelling "Disablities"
                ' exactly as written, so any match on the key text needs that same spelling.
                .Rows(intRow).Cells(cxMasterName).Value = "Disablities"
                .Rows(intRow).Cells(cxMasterName).Style.Font = New Font("Microsoft Sans Serif", 9.75, FontStyle.Bold)
                intRow += 1
                For i = 0 To tblDisablities.Rows.Count - 1
                    If intRow >= .Rows.Count Then
                        .Rows.Add()
                    End If
                    .Rows(intRow).Cells(cxMasterSlNo).Value = i + 1
                    .Rows(intRow).Cells(cxMasterName).Value = tblDisablities.Rows(i).Item("Disability")
                    .Rows(intRow).Cells(cxMasterId).Value = tblDisablities.Rows(i).Item("DisabilityId")

                    .Rows(intRow).Cells(cxMasterKey).Value = "Disablities"

                    If strDisabilityId <> "" Then
                        strDisabilityId = strDisabilityId & ","
                    End If

                    strDisabilityId = strDisabilityId & .Rows(intRow).Cells(cxMasterId).Value
                    intRow += 1
                Next
            End If


            '-----------Languages---------'
            strSelect = "SELECT LanguageID, Description, SlOrder  from Languages where 1=1"
            If rbtNewUpload.Checked = True Then
                strSelect += " AND IsInsertedTELVILIOOnline Is Null"
            Else
                strSelect += " AND IsInsertedTELVILIOOnline Is Not Null"
            End If
            ' Languages carry their own SlOrder, which sets both the listing order and the
            ' cxMasterSort value written below.
            strSelect += " ORDER BY SlOrder"
            tblLanguages = getDataTable(strSelect, Nothing, Nothing)
            If tblLanguages.Rows.Count > 0 Then
                strLanguageId = ""
                If intRow >= .Rows.Count Then
                    .Rows.Add()
                End If

                .Rows(intRow).Cells(cxMasterId).Value = "*"
                .Rows(intRow).Cells(cxMasterName).Value = "Languages"
                .Rows(intRow).Cells(cxMasterName).Style.Font = New Font("Microsoft Sans Serif", 9.75, FontStyle.Bold)
                intRow += 1
                For i = 0 To tblLanguages.Rows.Count - 1
                    If intRow >= .Rows.Count Then
                        .Rows.Add()
                    End If
                    .Rows(intRow).Cells(cxMasterSlNo).Value = i + 1
                    .Rows(intRow).Cells(cxMasterName).Value = tblLanguages.Rows(i).Item("Description")
                    .Rows(intRow).Cells(cxMasterId).Value = tblLanguages.Rows(i).Item("LanguageID")
                    .Rows(intRow).Cells(cxMasterSort).Value = tblLanguages.Rows(i).Item("SlOrder")
                    .Rows(intRow).Cells(cxMasterKey).Value = "Languages"

                    If strLanguageId <> "" Then
                        strLanguageId = strLanguageId & ","
                    End If

                    strLanguageId = strLanguageId & .Rows(intRow).Cells(cxMasterId).Value
                    intRow += 1
                Next
            End If

            '-----------HouseGroups---------'
            strSelect = "SELECT HouseGroupID, Description, ShortForm, Color  from HouseGroups where 1=1"
            If rbtNewUpload.Checked = True Then
                strSelect += " AND IsInsertedTELVILIOOnline Is Null"
            Else
                strSelect += " AND IsInsertedTELVILIOOnline Is Not Null"
            End If

            ' House groups are sorted by Description rather than by an order column.
            strSelect += " ORDER BY Description"
            tblHouseGroups = getDataTable(strSelect, Nothing, Nothing)
            If tblHouseGroups.Rows.Count > 0 Then
                strHouseGroupId = ""
                If intRow >= .Rows.Count Then .Rows.Add()
                .Rows(intRow).Cells(cxMasterId).Value = "*"
                .Rows(intRow).Cells(cxMasterName).Value = "House Groups"
                .Rows(intRow).Cells(cxMasterName).Style.Font = New Font("Microsoft Sans Serif", 9.75, FontStyle.Bold)
                intRow += 1
                For i = 0 To tblHouseGroups.Rows.Count - 1
                    If intRow >= .Rows.Count Then
                        .Rows.Add()
                    End If
                    .Rows(intRow).Cells(cxMasterSlNo).Value = i + 1
                    .Rows(intRow).Cells(cxMasterName).Value = tblHouseGroups.Rows(i).Item("Description")
                    ' House groups are the only group that fills cxMasterColor. Their short form
                    ' goes into the same cxMasterShortName column that Sections uses.
                    .Rows(intRow).Cells(cxMasterShortName).Value = tblHouseGroups.Rows(i).Item("ShortForm")
                    .Rows(intRow).Cells(cxMasterColor).Value = tblHouseGroups.Rows(i).Item("Color")
                    .Rows(intRow).Cells(cxMasterId).Value = tblHouseGroups.Rows(i).Item("HouseGroupID")
                    ' The key here is "HouseGroups" with no space, while the heading text reads
                    ' "House Groups", so for this group the key and the heading name differ.
                    .Rows(intRow).Cells(cxMasterKey).Value = "HouseGroups"
                    If strHouseGroupId <> "" Then
                        strHouseGroupId = strHouseGroupId & ","
                    End If
                    strHouseGroupId = strHouseGroupId & .Rows(intRow).Cells(cxMasterId).Value
                    intRow += 1
                Next
            End If

            '-----------Relations---------'
            strSelect = "SELECT RelationID, Description  from Relations where 1=1"
            If rbtNewUpload.Checked = True Then
                strSelect += " AND IsInsertedTELVILIOOnline Is Null"
            Else
                strSelect += " AND IsInsertedTELVILIOOnline Is Not Null"
            End If
            strSelect += " ORDER BY Description"
            tblRelations = getDataTable(strSelect, Nothing, Nothing)
            If tblRelations.Rows.Count > 0 Then
                strRelationId = ""
                ' Relations, like Designations after them, fill only the name, id and key columns,
                ' so their sort, short-name and parent-id cells stay empty.
                If intRow >= .Rows.Count Then .Rows.Add()
                .Rows(intRow).Cells(cxMasterId).Value = "*"
                .Rows(intRow).Cells(cxMasterName).Value = "Relations"
                .Rows(intRow).Cells(cxMasterName).Style.Font = New Font("Microsoft Sans Serif", 9.75, FontStyle.Bold)
                intRow += 1
                For i = 0 To tblRelations.Rows.Count - 1
                    If intRow >= .Rows.Count Then
                        .Rows.Add()
                    End If
                    .Rows(intRow).Cells(cxMasterSlNo).Value = i + 1
                    .Rows(intRow).Cells(cxMasterName).Value = tblRelations.Rows(i).Item("Description")
                    .Rows(intRow).Cells(cxMasterId).Value = tblRelations.Rows(i).Item("RelationID")
                    .Rows(intRow).Cells(cxMasterKey).Value = "Relations"
                    If strRelationId <> "" Then
                        strRelationId = strRelationId & ","
                    End If
                    strRelationId = strRelationId & .Rows(intRow).Cells(cxMasterId).Value
                    intRow += 1
                Next
            End If

            '-----------Designations---------'
            strSelect = "SELECT DesignationID, Description  from Designation where 1=1"
            ' Designations are read from the table named Designation, singular, and are ordered by
            ' Description as Relations are.
            If rbtNewUpload.Checked = True Then
                strSelect += " AND IsInsertedTELVILIOOnline Is Null"
            Else
                strSelect += " AND IsInsertedTELVILIOOnline Is Not Null"
            End If
            strSelect += " ORDER BY Description"
            tblDesignations = getDataTable(strSelect, Nothing, Nothing)
            If tblDesignations.Rows.Count > 0 Then
                strDesignationId = ""
                If intRow >= .Rows.Count Then .Rows.Add()
                .Rows(intRow).Cells(cxMasterId).Value = "*"
                .Rows(intRow).Cells(cxMasterName).Value = "Designations"
                .Rows(intRow).Cells(cxMasterName).Style.Font = New Font("Microsoft Sans Serif", 9.75, FontStyle.Bold)
                intRow += 1
                For i = 0 To tblDesignations.Rows.Count - 1
                    If intRow >= .Rows.Count Then
                        .Rows.Add()
                    End If
                    .Rows(intRow).Cells(cxMasterSlNo).Value = i + 1
                    .Rows(intRow).Cells(cxMasterName).Value = tblDesignations.Rows(i).Item("Description")
                    .Rows(intRow).Cells(cxMasterId).Value = tblDesignations.Rows(i).Item("DesignationID")
                    .Rows(intRow).Cells(cxMasterKey).Value = "Designations"
                    If strDesignationId <> "" Then
                        strDesignationId = strDesignationId & ","
                    End If
                    ' When this last loop ends, intRow equals the total number of grid rows
                    ' written, headings included. Each id string that was reset during this run
                    ' holds exactly the ids shown in its block.
                    strDesignationId = strDesignationId & .Rows(intRow).Cells(cxMasterId).Value
                    intRow += 1
                Next
            End If
        End With
    End Sub
#End Region

End Class
