''' <summary>
''' State Tabulation > Upload Data: sends the parts, subjects and course subjects to telviLio
''' Online and marks them IsInsertedeSSOnline, so that State Upload Exams and Download Marks can
''' offer them. It is UAS > Upload Data over the State tabulation tables.
''' </summary>
Public Class frmStateTabUpload
    Inherits frmUASUploadData

    Public Sub New()
        MyBase.New()
        Me.Name = "frmStateTabUpload"
        Me.Text = "Upload State Tabulation Data"
    End Sub

    Protected Overrides ReadOnly Property tabulationType As String
        Get
            Return "STATE"
        End Get
    End Property

    Protected Overrides Sub viewMasters()
        ' New upload lists only rows not yet marked (Is Null); otherwise only rows already marked
        ' are listed.
        Dim strFilter As String = IIf(rbtNewUpload.Checked, " Is Null", " Is Not Null")
        Dim tblCourseSubjects As DataTable

        ' The group keys Parts and Subjects must match the Case labels in updateSql; any other key
        ' is marked in TabCourseSubject.
        addGroup("Parts", "Parts", getDataTable("SELECT PartId AS Id, Description AS Name FROM Part WHERE IsInsertedeSSOnline" & strFilter & " ORDER BY PartId", conSchool))
        addGroup("Subjects", "Subjects", getDataTable("SELECT SubjectID AS Id, Description AS Name FROM Subjects WHERE IsInsertedeSSOnline" & strFilter & " ORDER BY Description", conSchool))

        ' Inner joins drop any course subject whose course, part or subject row is missing; Jet
        ' needs the nested brackets to join more than two tables.
        tblCourseSubjects = getDataTable("SELECT TabCourseSubject.TabCourseSubjectId AS Id, Courses.Description AS CourseName, Part.Description AS PartName, Subjects.Description AS SubjectName, TabCourseSubject.CourseID AS CourseId, TabCourseSubject.PartId, TabCourseSubject.SubjectID AS SubjectId
                    FROM ((TabCourseSubject INNER JOIN Courses ON TabCourseSubject.CourseID = Courses.CourseID)
                    INNER JOIN Part ON TabCourseSubject.PartId = Part.PartId)
                    INNER JOIN Subjects ON TabCourseSubject.SubjectID = Subjects.SubjectID
                    WHERE TabCourseSubject.IsInsertedeSSOnline" & strFilter & " ORDER BY Courses.CourseOrder, Part.PartId, Subjects.Description", conSchool)
        ' Adds the Name column the other groups select, so every group offers Id and Name, built
        ' as "Course - Part - Subject".
        tblCourseSubjects.Columns.Add("Name")
        For Each dr As DataRow In tblCourseSubjects.Rows
            dr("Name") = dr("CourseName") & " - " & dr("PartName") & " - " & dr("SubjectName")
        Next
        addGroup("CourseSubjects", "Course Subjects", tblCourseSubjects)
    End Sub

    Protected Overrides Function updateSql(strTable As String) As String
        Select Case strTable
            ' Each statement has one ? for the row's Id; the 'Y' mark moves the row out of the
            ' new-upload list.
            Case "Parts" : Return "UPDATE Part SET IsInsertedeSSOnline = 'Y' WHERE PartId = ?"
            Case "Subjects" : Return "UPDATE Subjects SET IsInsertedeSSOnline = 'Y' WHERE SubjectID = ?"
            Case Else : Return "UPDATE TabCourseSubject SET IsInsertedeSSOnline = 'Y' WHERE TabCourseSubjectId = ?"
        End Select
    End Function
End Class
