' Stand-in for the Microsoft Jet 4.0 engine behind System.Data.OleDb: turns the Jet SQL that the
' program sends into SQLite SQL, token by token (no general SQL parser):
'   [<path>.mdb;pwd=...].Table   the file attached under a schema name (the password is ignored)
'   #dd/MMM/yyyy#                'yyyy-MM-dd HH:mm:ss', the one form dates are stored in; DateTime
'                                parameters and text written to date columns take it too
'   "text"                       'text' (Jet's double-quoted strings)
'   ?                            positional parameters
'   True / False                 -1 / 0 (Jet's True is -1)
'   -(comparison)                (comparison): SQLite's true is 1, so Sum(-(x='A')) counts up
'   /                            floating-point division, as Jet always divides
'   &                            || (string concatenation)
'   5AND                         5 AND (Jet reads a number directly followed by AND or OR as two words)
'   IsNull(x)                    a function giving -1 / 0; IIf and Abs are SQLite's own
'   CStr(x)                      a function giving the value as text
'   TOP n / TOP (100) PERCENT    LIMIT n at the end of that SELECT / no limit
'   (SELECT ...) as a statement or a UNION side   SELECT * FROM (SELECT ...)
'   CREATE TABLE, ADD COLUMN     text columns get COLLATE NOCASE (Jet compares text without case);
'                                NOT NULL is dropped from an added column (SQLite refuses it)
'   ADD / DROP CONSTRAINT, ALTER COLUMN   skipped: SQLite cannot change an existing table's
'                                constraints or column types (its columns take any value)
' Not modelled: other Jet functions, TOP n ties, PERCENT other than 100, relations (foreign keys
' are not enforced), comparisons used as numbers other than under a unary minus, and a stored
' True other than -1 compared with "= True".
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Friend Module JetSql
        Friend Const DateFormat As String = "yyyy-MM-dd HH:mm:ss"
        Private ReadOnly Inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
        Private ReadOnly Comparisons As String() = {"=", "<>", "<", ">", "<=", ">=", "LIKE", "IS", "IN", "BETWEEN"}
        Private ReadOnly BeforeOperand As String() = {"SELECT", "AND", "OR", "NOT", "WHERE", "THEN", "ELSE", "WHEN", "ON", "HAVING"}
        Private mRegistered As Boolean

        Friend Sub Register()
            If mRegistered Then Return
            For Each f In {GetType(JetIsNullFunction), GetType(CStrFunction), GetType(JetDateFunction)}
                SqliteFunction.RegisterFunction(f)
            Next
            mRegistered = True
        End Sub

        ''' <summary>The SQLite text of a Jet statement, or Nothing when it is skipped; count is the number of "?".</summary>
        Friend Function Translate(sql As String, con As OleDbConnection, ByRef count As Integer) As String
            Dim gaps As New List(Of String), t = Tokenize(sql, gaps)
            While t.Count > 0 AndAlso t(t.Count - 1) = ";"
                t.RemoveAt(t.Count - 1)
                gaps.RemoveAt(gaps.Count - 1)
            End While
            Dim w = Function(i As Integer) If(i >= 0 AndAlso i < t.Count, t(i).ToUpperInvariant(), "")
            If w(0) = "ALTER" OrElse w(0) = "CREATE" OrElse w(0) = "DROP" Then con.DateColumns.Clear()
            If w(0) = "ALTER" AndAlso (w(3) = "ALTER" OrElse w(4) = "CONSTRAINT") Then Return Nothing
            Dim ddl = (w(0) = "CREATE" AndAlso w(1) = "TABLE") OrElse (w(0) = "ALTER" AndAlso w(3) = "ADD")
            count = 0
            For i = 0 To t.Count - 1
                Dim s = t(i), u = w(i)
                If s.StartsWith("""") Then
                    t(i) = "'" & s.Substring(1, s.Length - 2).Replace("""""", """").Replace("'", "''") & "'"
                ElseIf s.StartsWith("#") Then
                    Try
                        t(i) = "'" & ParseDate(s.Trim("#"c)).ToString(DateFormat, Inv) & "'"
                    Catch ex As FormatException
                        Throw New OleDbException("Syntax error in date in query expression '" & s & "'.")
                    End Try
                ElseIf s.StartsWith("[") AndAlso s.Contains(";") AndAlso w(i + 1) = "." Then
                    t(i) = con.SchemaFor(s.Substring(1, s.IndexOf(";"c) - 1))
                ElseIf s = "?" Then
                    t(i) = "@p" & count
                    count += 1
                ElseIf u = "TRUE" OrElse u = "FALSE" Then
                    t(i) = If(u = "TRUE", "(-1)", "0")
                ElseIf s = "&" Then
                    t(i) = "||"
                ElseIf Char.IsDigit(s(0)) AndAlso Text.RegularExpressions.Regex.IsMatch(s, "^[0-9.]+(AND|OR)$", Text.RegularExpressions.RegexOptions.IgnoreCase) Then
                    t(i) = Text.RegularExpressions.Regex.Replace(s, "^[0-9.]+", "$0 ")
                ElseIf s = "/" Then
                    t(i) = "*1.0/"
                ElseIf u = "ISNULL" AndAlso w(i + 1) = "(" Then
                    t(i) = "JetIsNull"
                ElseIf s = "-" AndAlso w(i + 1) = "(" AndAlso IsUnary(w(i - 1)) AndAlso HasComparison(t, i + 1) Then
                    t(i) = ""
                ElseIf ddl AndAlso {"TEXT", "CHAR", "VARCHAR", "MEMO"}.Contains(u) AndAlso w(i - 1) <> "(" AndAlso w(i - 1) <> "," Then
                    Dim k = If(w(i + 1) = "(", i + 3, i)
                    t(k) &= " COLLATE NOCASE"
                ElseIf ddl AndAlso w(0) = "ALTER" AndAlso u = "NOT" AndAlso w(i + 1) = "NULL" Then
                    t(i) = ""
                ElseIf s = "(" AndAlso w(i + 1) = "SELECT" AndAlso {"", "UNION", "ALL"}.Contains(w(i - 1)) Then
                    t(i) = "SELECT * FROM ("
                End If
            Next
            For i = 0 To t.Count - 1
                If w(i) = "TOP" AndAlso (w(i - 1) = "SELECT" OrElse w(i - 1) = "DISTINCT") Then Top(t, i)
            Next
            If w(0) = "INSERT" AndAlso w(3) = "(" Then
                Dim cols = Items(t, 4), close = cols(cols.Count - 1)(1) + 1
                If w(close + 1) = "VALUES" AndAlso w(close + 2) = "(" Then
                    Dim vals = Items(t, close + 3), dates = con.DateCols(t(2).Trim("["c, "]"c))
                    For k = 0 To Math.Min(cols.Count, vals.Count) - 1
                        If dates.Contains(t(cols(k)(1)).Trim("["c, "]"c)) Then ToDate(t, vals(k))
                    Next
                End If
            ElseIf w(0) = "UPDATE" AndAlso w(2) = "SET" Then
                Dim dates = con.DateCols(t(1).Trim("["c, "]"c))
                For Each item In Items(t, 3)
                    Dim eq = t.IndexOf("=", item(0))
                    If eq > item(0) AndAlso eq <= item(1) AndAlso dates.Contains(t(eq - 1).Trim("["c, "]"c)) Then ToDate(t, {eq + 1, item(1)})
                Next
            End If
            Dim result As New Text.StringBuilder
            For i = 0 To t.Count - 1
                result.Append(gaps(i)).Append(t(i))
            Next
            Return result.ToString()
        End Function

        ''' <summary>Jet SQL in tokens (quoted text, #dates#, [names], words and numbers, operators) and the spaces before each.</summary>
        Private Function Tokenize(sql As String, gaps As List(Of String)) As List(Of String)
            Dim t As New List(Of String), i = 0
            While i < sql.Length
                Dim gap = i
                While i < sql.Length AndAlso Char.IsWhiteSpace(sql(i))
                    i += 1
                End While
                If i = sql.Length Then Exit While
                gaps.Add(sql.Substring(gap, i - gap))
                Dim c = sql(i), j = i + 1
                If c = "'"c OrElse c = """"c Then
                    While j < sql.Length AndAlso (sql(j) <> c OrElse (j + 1 < sql.Length AndAlso sql(j + 1) = c))
                        j += If(sql(j) = c, 2, 1)
                    End While
                    j += 1
                ElseIf c = "#"c OrElse c = "["c Then
                    j = sql.IndexOf(If(c = "#"c, "#"c, "]"c), j) + 1
                    If j = 0 Then j = sql.Length
                ElseIf Char.IsLetterOrDigit(c) OrElse c = "_"c Then
                    While j < sql.Length AndAlso (Char.IsLetterOrDigit(sql(j)) OrElse sql(j) = "_"c OrElse (sql(j) = "."c AndAlso Char.IsDigit(c)))
                        j += 1
                    End While
                ElseIf j < sql.Length AndAlso "<>!|".Contains(c) AndAlso "<>=|".Contains(sql(j)) Then
                    j += 1
                End If
                j = Math.Min(j, sql.Length)
                t.Add(sql.Substring(i, j - i))
                i = j
            End While
            Return t
        End Function

        Private Function IsUnary(previous As String) As Boolean
            If previous = "" OrElse BeforeOperand.Contains(previous) Then Return True
            Dim c = previous(previous.Length - 1)
            Return Not (Char.IsLetterOrDigit(c) OrElse ")]'_".Contains(c))
        End Function

        ''' <summary>Whether the bracket opening at t(open) holds a comparison at its own level (and is not a subquery).</summary>
        Private Function HasComparison(t As List(Of String), open As Integer) As Boolean
            If open + 1 < t.Count AndAlso t(open + 1).ToUpperInvariant() = "SELECT" Then Return False
            Dim depth = 0
            For i = open + 1 To t.Count - 1
                If t(i) = "(" Then depth += 1
                If t(i) = ")" Then depth -= 1
                If depth < 0 Then Return False
                If depth = 0 AndAlso Comparisons.Contains(t(i).ToUpperInvariant()) Then Return True
            Next
            Return False
        End Function

        ''' <summary>TOP n becomes LIMIT n at the end of its SELECT: before the bracket closing it, or at the end.</summary>
        Private Sub Top(t As List(Of String), i As Integer)
            Dim j = i + 1, n As String
            t(i) = ""
            If t(j) = "(" Then
                n = t(j + 1)
                t(j) = "" : t(j + 1) = "" : t(j + 2) = ""
                j += 3
            Else
                n = t(j)
                t(j) = ""
                j += 1
            End If
            If j < t.Count AndAlso t(j).ToUpperInvariant() = "PERCENT" Then
                t(j) = "" ' only TOP 100 PERCENT is sent: every row
                Return
            End If
            Dim depth = 0
            While j < t.Count
                If t(j) = "(" Then depth += 1
                If t(j) = ")" Then depth -= 1
                If depth < 0 Then Exit While
                j += 1
            End While
            t(j - 1) &= " LIMIT " & n
        End Sub

        ''' <summary>The {first, last} tokens of the comma-separated items from t(i) up to a closing bracket, WHERE or the end.</summary>
        Private Function Items(t As List(Of String), i As Integer) As List(Of Integer())
            Dim list As New List(Of Integer()), depth = 0, first = i
            Do
                Dim u = If(i < t.Count, t(i).ToUpperInvariant(), ")")
                If u = "(" Then
                    depth += 1
                ElseIf u = ")" AndAlso depth > 0 Then
                    depth -= 1
                ElseIf depth = 0 AndAlso (u = "," OrElse u = ")" OrElse u = "WHERE") Then
                    list.Add({first, i - 1})
                    If u <> "," Then Return list
                    first = i + 1
                End If
                i += 1
            Loop
        End Function

        ''' <summary>A value written to a date column is stored in the date form, as Jet converts it.</summary>
        Private Sub ToDate(t As List(Of String), range As Integer())
            If range(1) < range(0) Then Return
            t(range(0)) = "JetDate(" & t(range(0))
            t(range(1)) &= ")"
        End Sub

        ''' <summary>Dates as the program writes them: the stored form, dd/MMM/yyyy, or the current culture's.</summary>
        Friend Function ParseDate(text As String) As DateTime
            Dim d As DateTime, s = text.Trim()
            If DateTime.TryParseExact(s, {DateFormat, "yyyy-MM-dd", "d/MMM/yyyy"}, Inv, Globalization.DateTimeStyles.None, d) OrElse
                DateTime.TryParse(s, Globalization.CultureInfo.CurrentCulture, Globalization.DateTimeStyles.None, d) OrElse
                DateTime.TryParse(s, Inv, Globalization.DateTimeStyles.None, d) Then Return d
            Throw New FormatException("'" & s & "' is not a date.")
        End Function

        ''' <summary>A parameter value as stored: dates in the date form, True as -1.</summary>
        Friend Function ToLite(value As Object) As Object
            If value Is Nothing Then Return DBNull.Value
            If TypeOf value Is DateTime Then Return CDate(value).ToString(DateFormat, Inv)
            If TypeOf value Is Boolean Then Return If(CBool(value), -1, 0)
            If TypeOf value Is Decimal OrElse TypeOf value Is Single Then Return Convert.ToDouble(value)
            Return value
        End Function
    End Module

    <SqliteFunction(Name:="JetIsNull", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Friend Class JetIsNullFunction
        Inherits SqliteFunction

        Public Overrides Function Invoke(args() As Object) As Object
            Return If(IsDBNull(args(0)), -1, 0)
        End Function
    End Class

    <SqliteFunction(Name:="CStr", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Friend Class CStrFunction
        Inherits SqliteFunction

        Public Overrides Function Invoke(args() As Object) As Object
            If IsDBNull(args(0)) Then Return args(0)
            Return Convert.ToString(args(0), Globalization.CultureInfo.CurrentCulture)
        End Function
    End Class

    <SqliteFunction(Name:="JetDate", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Friend Class JetDateFunction
        Inherits SqliteFunction

        Public Overrides Function Invoke(args() As Object) As Object
            If Not TypeOf args(0) Is String Then Return args(0)
            Try
                Return JetSql.ParseDate(args(0)).ToString(JetSql.DateFormat, Globalization.CultureInfo.InvariantCulture)
            Catch ex As FormatException
                Return args(0)
            End Try
        End Function
    End Class

End Namespace
