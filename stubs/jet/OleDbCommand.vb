' Stand-in for the Microsoft Jet 4.0 engine behind System.Data.OleDb: commands, parameters, the
' data adapter and the reader, run on SQLite through Mono.Data.Sqlite (see OleDbConnection.vb).
' Results are read whole into a DataTable, typed from the declared column types as Jet's would be:
' LONG/INTEGER Int32, TEXT/CHAR String, DATE/DATETIME DateTime, YESNO/BIT Boolean, DOUBLE Double,
' CURRENCY/DECIMAL Decimal. Expressions are typed from their values, and text in the stored date
' form reads as DateTime.
' Not modelled: Jet's "Expr1000" names for unnamed expressions (SQLite's names are kept), schema
' and key information in Fill, the adapter's Update, and CommandType, CommandTimeout and Prepare.
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbCommand
        Implements IDisposable

        Public Property CommandText As String = ""
        Public Property Connection As OleDbConnection
        Public Property Transaction As OleDbTransaction
        Public ReadOnly Property Parameters As New OleDbParameterCollection

        Public Sub New()
        End Sub

        Public Sub New(cmdText As String, Optional connection As OleDbConnection = Nothing, Optional transaction As OleDbTransaction = Nothing)
            CommandText = cmdText
            Me.Connection = connection
            Me.Transaction = transaction
        End Sub

        Public Function ExecuteNonQuery() As Integer
            Using cmd = Prepare("ExecuteNonQuery")
                If cmd Is Nothing Then Return 0
                Try
                    Return cmd.ExecuteNonQuery()
                Catch ex As SqliteException
                    Throw New OleDbException(ex)
                End Try
            End Using
        End Function

        ''' <summary>The first column of the first row; Nothing when there is no row.</summary>
        Public Function ExecuteScalar() As Object
            Dim table As New DataTable
            JetResult.Fill(Me, table)
            If table.Rows.Count = 0 OrElse table.Columns.Count = 0 Then Return Nothing
            Return table.Rows(0)(0)
        End Function

        Public Function ExecuteReader() As OleDbDataReader
            Dim table As New DataTable
            JetResult.Fill(Me, table)
            Return New OleDbDataReader(table)
        End Function

        ''' <summary>The SQLite command for the text and the parameters; Nothing for DDL that SQLite cannot do.</summary>
        Friend Function Prepare(caller As String) As SqliteCommand
            If Connection Is Nothing OrElse Connection.Lite Is Nothing Then Throw New InvalidOperationException(caller & " requires an open and available Connection. The connection's current state is closed.")
            Dim count As Integer
            Dim sql = JetSql.Translate(CommandText, Connection, count)
            If sql Is Nothing Then Return Nothing
            If count > Parameters.Count Then Throw New OleDbException("No value given for one or more required parameters.")
            Dim cmd As New SqliteCommand(sql, Connection.Lite)
            For i = 0 To count - 1
                cmd.Parameters.Add(New SqliteParameter("@p" & i, JetSql.ToLite(Parameters(i).Value)))
            Next
            Return cmd
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class OleDbParameter
        Public Property ParameterName As String
        Public Property Value As Object
    End Class

    ''' <summary>Parameters bind to the "?" marks by position, as in Jet; their names are not used.</summary>
    Public Class OleDbParameterCollection
        Inherits Collections.ObjectModel.Collection(Of OleDbParameter)

        Public Function AddWithValue(parameterName As String, value As Object) As OleDbParameter
            Dim p As New OleDbParameter With {.ParameterName = parameterName, .Value = value}
            Add(p)
            Return p
        End Function
    End Class

    Public Class OleDbDataAdapter
        Implements IDisposable

        Public Property SelectCommand As OleDbCommand

        Public Sub New()
        End Sub

        Public Sub New(selectCommand As OleDbCommand)
            Me.SelectCommand = selectCommand
        End Sub

        Public Sub New(selectCommandText As String, selectConnection As OleDbConnection)
            SelectCommand = New OleDbCommand(selectCommandText, selectConnection)
        End Sub

        Public Function Fill(dataTable As DataTable) As Integer
            Return JetResult.Fill(SelectCommand, dataTable)
        End Function

        Public Function Fill(dataSet As DataSet) As Integer
            If Not dataSet.Tables.Contains("Table") Then dataSet.Tables.Add("Table")
            Return Fill(dataSet.Tables("Table"))
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class OleDbDataReader
        Implements IDisposable

        Private ReadOnly mTable As DataTable
        Private mRow As Integer = -1

        Friend Sub New(table As DataTable)
            mTable = table
        End Sub

        Public Function Read() As Boolean
            mRow += 1
            Return mRow < mTable.Rows.Count
        End Function

        Default Public ReadOnly Property Item(ordinal As Integer) As Object
            Get
                Return mTable.Rows(mRow)(ordinal)
            End Get
        End Property

        Default Public ReadOnly Property Item(name As String) As Object
            Get
                Return mTable.Rows(mRow)(name)
            End Get
        End Property

        Public Function GetValue(ordinal As Integer) As Object
            Return Item(ordinal)
        End Function

        Public Sub Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Friend Module JetResult
        Private ReadOnly DateText As New Text.RegularExpressions.Regex("^\d{4}-\d\d-\d\d( \d\d:\d\d:\d\d)?$")
        Private ReadOnly Suffix As New Text.RegularExpressions.Regex(":\d+$")

        ''' <summary>Adds the rows of the command's result to the table, adding the columns it lacks.</summary>
        Friend Function Fill(command As OleDbCommand, table As DataTable) As Integer
            Dim names As New List(Of String), types As New List(Of Type), rows As New List(Of Object())
            Using cmd = command.Prepare("Fill")
                If cmd Is Nothing Then Return 0
                Try
                    Using r = cmd.ExecuteReader()
                        For i = 0 To r.FieldCount - 1
                            names.Add(Suffix.Replace(r.GetName(i), "")) ' SQLite's "Id:1" for a column met twice in bracketed joins
                            types.Add(DeclaredType(r.GetDataTypeName(i).ToUpperInvariant()))
                        Next
                        While r.Read()
                            Dim values(r.FieldCount - 1) As Object
                            For i = 0 To values.Length - 1
                                Try
                                    values(i) = r.GetValue(i)
                                Catch ex As FormatException ' a date column holding other text
                                    values(i) = r.GetString(i)
                                End Try
                            Next
                            rows.Add(values)
                        End While
                    End Using
                Catch ex As SqliteException
                    Throw New OleDbException(ex)
                End Try
            End Using
            Dim cols(names.Count - 1) As DataColumn, used As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For i = 0 To names.Count - 1
                Dim name = names(i), n = 0
                While Not used.Add(name) ' repeated names get 1, 2... as DataAdapter gives them
                    n += 1
                    name = names(i) & n
                End While
                cols(i) = If(table.Columns.Contains(name), table.Columns(name), table.Columns.Add(name, ColumnType(types(i), rows, i)))
            Next
            For Each values In rows
                Dim row = table.NewRow()
                For i = 0 To cols.Length - 1
                    row(cols(i)) = Conv(values(i), cols(i).DataType)
                Next
                table.Rows.Add(row)
                row.AcceptChanges()
            Next
            Return rows.Count
        End Function

        Private Function DeclaredType(decl As String) As Type
            If decl = "" Then Return Nothing
            If decl.Contains("CHAR") OrElse decl.Contains("TEXT") OrElse decl.Contains("MEMO") Then Return GetType(String)
            If decl.Contains("DATE") OrElse decl.Contains("TIME") Then Return GetType(DateTime)
            If decl.Contains("BIT") OrElse decl.Contains("YESNO") OrElse decl.Contains("BOOL") Then Return GetType(Boolean)
            If decl.Contains("BLOB") OrElse decl.Contains("BINARY") OrElse decl.Contains("OLE") Then Return GetType(Byte())
            If decl.Contains("INT") OrElse decl.Contains("LONG") OrElse decl.Contains("COUNTER") Then Return GetType(Integer)
            If decl.Contains("CURRENCY") OrElse decl.Contains("MONEY") OrElse decl.Contains("DEC") OrElse decl.Contains("NUMERIC") Then Return GetType(Decimal)
            If decl.Contains("DOUB") OrElse decl.Contains("FLOA") OrElse decl.Contains("REAL") OrElse decl.Contains("SINGLE") Then Return GetType(Double)
            Return Nothing
        End Function

        ''' <summary>
        ''' The column's type: the declared one, else the one its values share (integers and reals
        ''' together are Double). Int32 widens to Int64 for values that need it; values that do not
        ''' convert leave the column Object.
        ''' </summary>
        Private Function ColumnType(declared As Type, rows As List(Of Object()), i As Integer) As Type
            Dim kinds As New HashSet(Of Type), t = declared
            For Each values In rows
                If Not IsDBNull(values(i)) Then kinds.Add(values(i).GetType())
            Next
            If t Is Nothing Then
                If kinds.Count = 1 AndAlso kinds.Contains(GetType(String)) AndAlso rows.TrueForAll(Function(v) IsDBNull(v(i)) OrElse DateText.IsMatch(v(i))) Then
                    t = GetType(DateTime)
                ElseIf kinds.Count = 1 Then
                    t = kinds.First()
                ElseIf kinds.SetEquals({GetType(Long), GetType(Double)}) Then
                    t = GetType(Double)
                Else
                    t = GetType(Object)
                End If
            End If
            If t Is GetType(Long) OrElse t Is GetType(Integer) Then
                t = If(rows.TrueForAll(Function(v) Not TypeOf v(i) Is Long OrElse (v(i) >= Integer.MinValue AndAlso v(i) <= Integer.MaxValue)), GetType(Integer), GetType(Long))
            End If
            Try
                For Each values In rows
                    Conv(values(i), t)
                Next
            Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException
                Return GetType(Object)
            End Try
            Return t
        End Function

        Private Function Conv(value As Object, t As Type) As Object
            If IsDBNull(value) OrElse t Is GetType(Object) OrElse value.GetType() Is t Then Return value
            If t Is GetType(DateTime) AndAlso TypeOf value Is String Then Return JetSql.ParseDate(value)
            Return Convert.ChangeType(value, t, Globalization.CultureInfo.InvariantCulture)
        End Function
    End Module

End Namespace
