''' <summary>
''' Data access shared by all forms: queries into DataTables, the Register parameters, and
''' inserts and updates built from a table of column values.
''' </summary>
Module mdlDatabase

    ''' <summary>
    ''' Runs a query and returns its rows. A missing connection means conSchool. Errors are thrown
    ''' to the caller; the result is never Nothing.
    ''' </summary>
    Public Function getDataTable(ByVal strSql As String, Optional ByVal con As OleDb.OleDbConnection = Nothing, Optional ByVal tran As OleDb.OleDbTransaction = Nothing) As DataTable
        If con Is Nothing Then con = conSchool
        getDataTable = New DataTable
        Using cmd As New OleDb.OleDbCommand(strSql, con, tran)
            Using da As New OleDb.OleDbDataAdapter(cmd)
                da.Fill(getDataTable)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' The value of a Register parameter, or "" when the key is absent.
    ''' </summary>
    Public Function getParams(ByVal key As String, ByVal con As OleDb.OleDbConnection, Optional ByVal tran As OleDb.OleDbTransaction = Nothing) As String
        Using cmd As New OleDb.OleDbCommand("SELECT ParamValue FROM Params WHERE ParamKey = ?", con, tran)
            cmd.Parameters.AddWithValue("ParamKey", key)
            getParams = uNullStr(cmd.ExecuteScalar())
        End Using
    End Function

    Public Sub setParams(ByVal key As String, ByVal value As String, ByVal con As OleDb.OleDbConnection)
        Using cmd As New OleDb.OleDbCommand("UPDATE Params SET ParamValue = ? WHERE ParamKey = ?", con)
            cmd.Parameters.AddWithValue("ParamValue", value)
            cmd.Parameters.AddWithValue("ParamKey", key)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Adds a Register parameter with its default value; an existing key keeps its value.
    ''' </summary>
    Public Sub parameterNewEntry(ByVal key As String, ByVal value As String, ByVal description As String, ByVal paramType As String, ByVal moduleName As String, ByVal con As OleDb.OleDbConnection)
        Using cmd As New OleDb.OleDbCommand("SELECT Count(*) FROM Params WHERE ParamKey = ?", con)
            cmd.Parameters.AddWithValue("ParamKey", key)
            If CInt(cmd.ExecuteScalar()) > 0 Then Exit Sub
        End Using
        Using cmd As New OleDb.OleDbCommand("INSERT INTO Params (ParamKey, ParamValue, Description, ParamType, ModuleName) VALUES (?, ?, ?, ?, ?)", con)
            cmd.Parameters.AddWithValue("ParamKey", key)
            cmd.Parameters.AddWithValue("ParamValue", value)
            cmd.Parameters.AddWithValue("Description", description)
            cmd.Parameters.AddWithValue("ParamType", paramType)
            cmd.Parameters.AddWithValue("ModuleName", moduleName)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Writes one row from a table of column names and SQL literals ("'text'", numbers). An empty
    ''' where inserts; otherwise the rows it selects are updated. "", DBNull and Nothing store NULL.
    ''' </summary>
    Public Sub saveRecords(ByVal tableName As String, ByVal values As Hashtable, ByVal where As String, ByVal con As OleDb.OleDbConnection, Optional ByVal tran As OleDb.OleDbTransaction = Nothing)
        Dim columns As New List(Of String)
        Dim literals As New List(Of String)
        For Each item As DictionaryEntry In values
            columns.Add(item.Key)
            literals.Add(IIf(uNullStr(item.Value) = "", "NULL", uNullStr(item.Value)))
        Next
        Dim strSql As String
        If Trim(where) = "" Then
            strSql = "INSERT INTO " & tableName & " (" & Join(columns.ToArray, ", ") & ") VALUES (" & Join(literals.ToArray, ", ") & ")"
        Else
            Dim pairs As New List(Of String)
            For i As Integer = 0 To columns.Count - 1
                pairs.Add(columns(i) & " = " & literals(i))
            Next
            strSql = "UPDATE " & tableName & " SET " & Join(pairs.ToArray, ", ") & " WHERE " & where
        End If
        Using cmd As New OleDb.OleDbCommand(strSql, con, tran)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Public Sub deleteRecords(ByVal tableName As String, ByVal where As String, ByVal con As OleDb.OleDbConnection, Optional ByVal tran As OleDb.OleDbTransaction = Nothing)
        Using cmd As New OleDb.OleDbCommand("DELETE FROM " & tableName & " WHERE " & where, con, tran)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' The next id of a column: its largest value plus one, read inside the caller's transaction
    ''' so rows it has already written count.
    ''' </summary>
    Public Function getNewId(ByVal columnName As String, ByVal tableName As String, ByVal con As OleDb.OleDbConnection, Optional ByVal tran As OleDb.OleDbTransaction = Nothing) As Long
        Using cmd As New OleDb.OleDbCommand("SELECT Max(" & columnName & ") FROM " & tableName, con, tran)
            getNewId = uNullNum(cmd.ExecuteScalar()) + 1
        End Using
    End Function

    Public Function uNullStr(ByVal value As Object, Optional ByVal defaultValue As String = "") As String
        If value Is Nothing OrElse IsDBNull(value) Then Return defaultValue
        Return CStr(value)
    End Function

    Public Function uNullNum(ByVal value As Object) As Double
        If value Is Nothing OrElse IsDBNull(value) OrElse Trim(CStr(value)) = "" Then Return 0
        Return Val(value)
    End Function

    Public Function getServerDate() As Date
        getServerDate = Now
    End Function
End Module
