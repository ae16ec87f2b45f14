''' <summary>
''' Filling combo boxes and laying out grids. The placeholder rows use the values of mdlStart:
''' -9999 All, -9998 Custom, -99999 Select, -9997 Blank, -9996 Non-blank.
''' </summary>
Module mdlCombo
    Public Enum SelectionType As Long
        All = gCnstAll
        Multiple = gCnstCustom
        NULL = gCnstBlank
        NNULL = gCnstNonBlank
    End Enum

    Public Enum PassengerTypeId
        Student = 1
    End Enum

    ''' <summary>
    ''' Binds the combo to "SELECT idExpr, textExpr FROM fromClause" as columns Id and Description,
    ''' the asked-for placeholder rows first. The rows are ordered by orderExpr when given (selected
    ''' too, as DISTINCT and UNION need), else by the column number sortCol, in sortDir.
    ''' </summary>
    Public Sub ucboFillBySort(ByVal idExpr As String, ByVal textExpr As String, ByVal fromClause As String, ByVal cbo As ComboBox, ByVal con As OleDb.OleDbConnection,
                              ByVal addAll As Boolean, ByVal addCustom As Boolean, ByVal addSelect As Boolean, ByVal addBlank As Boolean, ByVal addNonBlank As Boolean,
                              ByVal sortCol As String, ByVal sortDir As String, ByVal orderExpr As String, Optional ByVal tran As OleDb.OleDbTransaction = Nothing)
        Dim strSql As String = "SELECT " & idExpr & " AS Id, " & textExpr & " AS Description" & IIf(Trim(orderExpr) = "", "", ", " & orderExpr) &
            " FROM " & fromClause & " ORDER BY " & IIf(Trim(orderExpr) = "", sortCol, orderExpr) & " " & sortDir
        Dim rows As DataTable = getDataTable(strSql, con, tran)
        Dim tbl As New DataTable
        tbl.Columns.Add("Id", GetType(Long))
        tbl.Columns.Add("Description", GetType(String))
        If addSelect Then tbl.Rows.Add(gCnstSelect, "Select")
        If addAll Then tbl.Rows.Add(gCnstAll, "All")
        If addCustom Then tbl.Rows.Add(gCnstCustom, "Custom")
        If addBlank Then tbl.Rows.Add(gCnstBlank, "Blank")
        If addNonBlank Then tbl.Rows.Add(gCnstNonBlank, "Non-blank")
        For Each row As DataRow In rows.Rows
            tbl.Rows.Add(row(0), row(1))
        Next
        cbo.DataSource = Nothing
        cbo.DisplayMember = "Description"
        cbo.ValueMember = "Id"
        cbo.DataSource = tbl
    End Sub

    Public Sub uDgdfillHeader(ByVal dgv As DataGridView, ByVal headers() As String)
        dgv.ColumnCount = headers.Length
        For i As Integer = 0 To headers.Length - 1
            dgv.Columns(i).HeaderText = headers(i)
        Next
    End Sub

    ''' <summary>
    ''' Shares the grid's width among the columns in proportion to the weights; a weight of 0
    ''' hides its column.
    ''' </summary>
    Public Sub uDgdSetColumnWidthAuto(ByVal dgv As DataGridView, ByVal weights() As Double)
        Dim total As Double = weights.Sum()
        Dim width As Integer = dgv.ClientSize.Width - dgv.RowHeadersWidth - SystemInformation.VerticalScrollBarWidth
        For i As Integer = 0 To Math.Min(weights.Length, dgv.ColumnCount) - 1
            dgv.Columns(i).Visible = weights(i) > 0
            If weights(i) > 0 Then dgv.Columns(i).Width = Math.Max(5, CInt(width * weights(i) / total))
        Next
    End Sub

    Public Sub udgdColumnAlign(ByVal dgv As DataGridView, ByVal align As DataGridViewContentAlignment, ByVal columns() As Integer)
        For Each i As Integer In columns
            If i < dgv.ColumnCount Then dgv.Columns(i).DefaultCellStyle.Alignment = align
        Next
    End Sub

    Public Sub udgdColumnNotSortable(ByVal dgv As DataGridView, ByVal columns() As Integer)
        For Each i As Integer In columns
            If i < dgv.ColumnCount Then dgv.Columns(i).SortMode = DataGridViewColumnSortMode.NotSortable
        Next
    End Sub
End Module
