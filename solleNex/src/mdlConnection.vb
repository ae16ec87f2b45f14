''' <summary>
''' The two database connections every form shares, and where their files are. Menu opens both at
''' start-up: conReg on Register.mdb, conSchool on the academic year's School&lt;year&gt;.mdb.
''' </summary>
Module mdlConnection
    Public conReg As New OleDb.OleDbConnection
    Public conSchool As New OleDb.OleDbConnection

    ''' <summary>
    ''' The data folder from the DataPath setting in the program's config file, always ending in
    ''' the separator, so callers append file names directly.
    ''' </summary>
    Public Function getPath() As String
        getPath = My.Settings.DataPath
        If Not getPath.EndsWith("\") AndAlso Not getPath.EndsWith("/") Then getPath &= "\"
    End Function

    ''' <summary>
    ''' The year part of the School database name: the first four characters of the academic year
    ''' description, so "2024-2025" opens School2024.mdb.
    ''' </summary>
    Public Function getConShort(ByVal description As String) As String
        getConShort = Left(Trim(description), 4)
    End Function
End Module
