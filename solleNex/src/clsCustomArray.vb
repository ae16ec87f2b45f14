''' <summary>
''' Keeps a one-table DataSet of custom filters, one row per column name, holding a "Name IN(ids) "
''' condition string and the comma-joined ids. customok must run first, since the other methods all
''' index Tables(0). customAdd appends a row, contentDelete drops a name's rows, and listCheck fills
''' frmCustom.lstCustom from a combo box and ticks items whose id is stored for that name. The
''' string fields hold column names to pass as Name.
''' </summary>
Public Class clsCustomArray
    Public arrayId As Array
    Public Section As String = "SectionID"
    Public Course As String = "CourseID"
    Public Part As String = "PartId"
    Public Subject As String = "SubjectId"
    Public Term As String = "TermId"
    Public Trial As String = "TrialId"
    Public Category As String = "CategoryId"
    Public Assessment As String = "AssessmentId"
    Public Division As String = "DivisionID"
    Public SubSubject As String = "SubSubject"
    Public Staff As String = "StaffID"
    Public dsCustom As New DataSet
    Public Sub customok()
        ' Resets data and schema so the table always has exactly Name, Condition and Id columns.
        dsCustom.Clear()
        dsCustom.Tables.Clear()
        dsCustom.Tables.Add()
        dsCustom.Tables(0).Columns.Add("Name")
        dsCustom.Tables(0).Columns.Add("Condition")
        dsCustom.Tables(0).Columns.Add("Id")

    End Sub
    Public Sub contentDelete(Name As String)
        If dsCustom.Tables(0).Rows.Count > 0 Then
            For i = 0 To dsCustom.Tables(0).Rows.Count - 1
                If dsCustom.Tables(0).Rows(i)("Name") = Name Then
                    ' Delete only marks the row until AcceptChanges, so later row indices stay
                    ' valid during the loop.
                    dsCustom.Tables(0).Rows(i).Delete()

                End If
            Next
            dsCustom.AcceptChanges()
        End If
    End Sub
    Public Sub customAdd(Name As String, value As Integer())
        Dim condition As String
        Dim id As String
        Dim temp As Integer
        dsCustom.AcceptChanges()
        ' Takes frmCustom.index values from value; for example {3,5} with Name "SectionID" gives
        ' id "3,5" and condition "SectionID IN(3,5) ".
        For i = 0 To frmCustom.index - 1

            If i = 0 Then
                id = value(i)
            Else
                id = id & "," & value(i)
            End If
        Next
        condition = Name + " IN(" + id + ") "
        temp = dsCustom.Tables(0).Rows.Count

        ' The new row lands at index temp, the count before adding.
        dsCustom.Tables(0).Rows.Add()
        dsCustom.Tables(0).Rows(temp)("Name") = Name
        dsCustom.Tables(0).Rows(temp)("Condition") = condition
        dsCustom.Tables(0).Rows(temp)("Id") = id
    End Sub
    Public Sub listCheck(Name As String, cbo As ComboBox)
        ' The first two combo items are skipped.
        For i = 2 To cbo.Items.Count - 1


            Dim li As New ListViewItem
            ' The item's own Text is SubItems(0), so this value becomes SubItems(1), the column
            ' matched below.
            li.SubItems.Add(cbo.Items(i)(0))
            li.SubItems.Add(cbo.Items(i)(1))
            frmCustom.lstCustom.Items.Add(li)
        Next
        arrayId = Nothing
        ' If several rows share the name, the last one's ids win.
        For j = 0 To dsCustom.Tables(0).Rows.Count - 1
            If dsCustom.Tables(0).Rows(j)("Name") = Name Then
                arrayId = Split(dsCustom.Tables(0).Rows(j)("Id"), ",")
            End If
        Next
        If Not IsNothing(arrayId) Then
            For k = 0 To arrayId.Length - 1
                For l = 0 To frmCustom.lstCustom.Items.Count - 1
                    If arrayId(k) = frmCustom.lstCustom.Items(l).SubItems(1).Text Then
                        frmCustom.lstCustom.Items(l).Checked = True
                    End If
                Next
            Next
        End If
    End Sub

    Public Sub New()


    End Sub

End Class
