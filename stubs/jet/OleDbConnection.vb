' Stand-in for the Microsoft Jet 4.0 engine behind System.Data.OleDb (a Windows DLL; Mono's OleDb
' is not implemented). An .mdb here is an SQLite file, opened through Mono.Data.Sqlite; JetSql.vb
' turns the Jet SQL the program sends into SQLite SQL.
' Not modelled: the database password (any is accepted), Jet's multi-user locking, the check that a
' command on a connection with a pending transaction carries that transaction, and the error
' numbers and Errors collection of OleDbException (the message is SQLite's).
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Implements IDisposable

        Private mConnectionString As String = ""
        Private ReadOnly mSchemas As New Dictionary(Of String, String)
        Friend Lite As SqliteConnection
        Friend Tran As OleDbTransaction
        Friend FilePath As String
        Friend ReadOnly DateColumns As New Dictionary(Of String, HashSet(Of String))(StringComparer.OrdinalIgnoreCase)

        Public Sub New()
        End Sub

        Public Sub New(connectionString As String)
            mConnectionString = connectionString
        End Sub

        Public Property ConnectionString As String
            Get
                Return mConnectionString
            End Get
            Set(value As String)
                If Lite IsNot Nothing Then Throw New InvalidOperationException("Not allowed to change the 'ConnectionString' property. The connection's current state is open.")
                mConnectionString = value
            End Set
        End Property

        Public ReadOnly Property State As ConnectionState
            Get
                Return If(Lite Is Nothing, ConnectionState.Closed, ConnectionState.Open)
            End Get
        End Property

        ''' <summary>Opens the file named by Data Source; like Jet, a missing file is an error and no file is made.</summary>
        Public Sub Open()
            If Lite IsNot Nothing Then Throw New InvalidOperationException("The connection was not closed. The connection's current state is open.")
            Dim source As String = ""
            For Each part In mConnectionString.Split(";"c)
                Dim kv = part.Split({"="c}, 2)
                If kv.Length = 2 AndAlso kv(0).Trim().Equals("Data Source", StringComparison.OrdinalIgnoreCase) Then source = kv(1).Trim()
            Next
            FilePath = FindFile(source)
            JetSql.Register()
            ' Mono.Data.Sqlite sets the journal mode on open (Delete by default), which fails on a file
            ' another connection has read; the write-ahead log is kept instead.
            Dim con As New SqliteConnection("Data Source=" & FilePath & ";FailIfMissing=True;Journal Mode=Wal")
            Try
                con.Open()
            Catch ex As SqliteException
                Throw New OleDbException(ex)
            End Try
            Lite = con
            WriteAheadLog("main")
        End Sub

        ''' <summary>
        ''' Jet's readers do not block writers (say conReg updating Register.mdb while a transaction on
        ''' conSchool has read it through an attached schema); SQLite's write-ahead log gives the same.
        ''' </summary>
        Private Sub WriteAheadLog(schema As String)
            Try
                Exec("PRAGMA " & schema & ".journal_mode=WAL")
            Catch ex As OleDbException ' inside a transaction the file keeps its mode
            End Try
        End Sub

        ''' <summary>The file's real path: '\' becomes '/' and the name is matched without regard to case.</summary>
        Friend Shared Function FindFile(path As String) As String
            Dim full = IO.Path.GetFullPath(If(path, "").Replace("\"c, "/"c))
            Dim name = IO.Path.GetFileName(full), found As String = Nothing
            Try
                For Each f In New IO.DirectoryInfo(IO.Path.GetDirectoryName(full)).GetFiles()
                    If f.Name = name Then Return f.FullName
                    If found Is Nothing AndAlso String.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase) Then found = f.FullName
                Next
            Catch ex As IO.IOException
            End Try
            If found Is Nothing Then Throw New OleDbException("Could not find file '" & full & "'.")
            Return found
        End Function

        Public Sub Close()
            If Lite Is Nothing Then Return
            Tran = Nothing ' SQLite rolls back what is pending when the file is closed
            Lite.Dispose()
            Lite = Nothing
            mSchemas.Clear()
            DateColumns.Clear()
        End Sub

        Public Function BeginTransaction() As OleDbTransaction
            If Lite Is Nothing Then Throw New InvalidOperationException("BeginTransaction requires an open and available Connection. The connection's current state is closed.")
            If Tran IsNot Nothing Then Throw New InvalidOperationException("OleDbConnection does not support parallel transactions.")
            Exec("BEGIN")
            Tran = New OleDbTransaction(Me)
            Return Tran
        End Function

        Friend Sub Exec(sql As String)
            Using cmd As New SqliteCommand(sql, Lite)
                Try
                    cmd.ExecuteNonQuery()
                Catch ex As SqliteException
                    Throw New OleDbException(ex)
                End Try
            End Using
        End Sub

        ''' <summary>
        ''' The schema name under which another .mdb ([path;pwd=...].Table) is read: the file is attached
        ''' on first use, and keeps its name while the connection is open. SQLite 3.40 attaches inside an
        ''' open transaction too.
        ''' </summary>
        Friend Function SchemaFor(path As String) As String
            Dim file = FindFile(path), schema As String = Nothing
            If file = FilePath Then Return "main"
            If Not mSchemas.TryGetValue(file, schema) Then
                schema = "jet" & (mSchemas.Count + 1)
                Exec("ATTACH DATABASE '" & file.Replace("'", "''") & "' AS " & schema)
                mSchemas.Add(file, schema)
                WriteAheadLog(schema)
            End If
            Return schema
        End Function

        ''' <summary>The columns of a table declared as a date or time.</summary>
        Friend Function DateCols(table As String) As HashSet(Of String)
            Dim cols As HashSet(Of String) = Nothing
            If DateColumns.TryGetValue(table, cols) Then Return cols
            cols = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            Using cmd As New SqliteCommand("PRAGMA table_info('" & table.Replace("'", "''") & "')", Lite), r = cmd.ExecuteReader()
                While r.Read()
                    Dim type = Convert.ToString(r.GetValue(2)).ToUpperInvariant()
                    If type.Contains("DATE") OrElse type.Contains("TIME") Then cols.Add(Convert.ToString(r.GetValue(1)))
                End While
            End Using
            DateColumns(table) = cols
            Return cols
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub
    End Class

    Public Class OleDbTransaction
        Implements IDisposable

        Private ReadOnly mConnection As OleDbConnection

        Friend Sub New(connection As OleDbConnection)
            mConnection = connection
        End Sub

        Public ReadOnly Property Connection As OleDbConnection
            Get
                Return If(mConnection.Tran Is Me, mConnection, Nothing)
            End Get
        End Property

        Public Sub Commit()
            Finish(True)
        End Sub

        Public Sub Rollback()
            Finish(False)
        End Sub

        Private Sub Finish(commit As Boolean)
            If mConnection.Tran IsNot Me Then Throw New InvalidOperationException("This OleDbTransaction has completed; it is no longer usable.")
            mConnection.Tran = Nothing
            Try
                mConnection.Exec(If(commit, "COMMIT", "ROLLBACK"))
            Catch ex As OleDbException
                ' SQLite may already have rolled back after an error; a failed commit leaves nothing open.
                Try
                    mConnection.Exec("ROLLBACK")
                Catch
                End Try
                If commit Then Throw
            End Try
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If mConnection.Tran Is Me Then Rollback()
        End Sub
    End Class

    Public Class OleDbException
        Inherits Common.DbException

        Friend Sub New(message As String)
            MyBase.New(message)
        End Sub

        ''' <summary>SQLite's message, without Mono's first line ("SQLite error").</summary>
        Friend Sub New(inner As Exception)
            MyBase.New(inner.Message.Substring(inner.Message.IndexOf(vbLf) + 1).Trim(), inner)
        End Sub
    End Class

End Namespace
