Imports solleNex.mdlDatabase
Imports solleNex.mdlConnection
Imports solleNex.mdlPassword
Imports System.Text.RegularExpressions
Imports System.IO
Imports solleNex.mdlMsgBox
Imports Microsoft.Win32
Imports System.Data.OleDb
Imports System.Text
Imports System.Net
Imports Newtonsoft.Json

''' <summary>
''' Shared helpers used across the application's forms: input checks, text shaping, literal SQL
''' fragments, registry reads, OleDb lookups and settings storage, web calls and the login timer.
''' Most database helpers build SQL by concatenation and rely on strSQL to quote and escape text
''' values. The ID lookups return -1 when nothing is found.
''' </summary>
Module mdlGeneral
    ''' <summary>
    ''' Shared query text, written only by isPatchExistTrialMarkEntry; other methods declare a local
    ''' strQry that hides this field.
    ''' </summary>
    Private strQry As String
    ''' <summary>
    ''' Shared command, reassigned only by isPatchExistTrialMarkEntry, so each call there replaces
    ''' the command left by the previous call.
    ''' </summary>
    Private cmd As New OleDbCommand

    ''' <summary>
    ''' Accepts one number or a comma-separated list with no spaces. Each entry is 10 digits, a 0
    ''' followed by 10 digits, or 91 followed by 10 digits. "1234567890,911234567890" passes, while
    ''' "1234567890, 1234567890" fails on the space and a trailing comma also fails.
    ''' </summary>
    Public Function checkMobileValid(strMobileNo As String) As Boolean
        ' The ^ and $ anchors make the whole string match; the optional group repeats ",entry" one
        ' or more times.
        Dim pattern As String = "^((\d{10}|0\d{10}|91\d{10})((,(\d{10}|0\d{10}|91\d{10}))+)?)$"
        If Regex.IsMatch(strMobileNo, pattern) Then
            checkMobileValid = True
        Else
            checkMobileValid = False
        End If
    End Function

    ''' <summary>
    ''' Admits only 12-digit entries that start with 91, so a bare 10-digit number such as
    ''' "1234567890" is rejected here even though checkMobileValid accepts it.
    ''' </summary>
    Public Function checkMobileCodeValid(strMobileNo As String) As Boolean
        Dim pattern As String = "^((91\d{10})((,(91\d{10}))+)?)$"
        If Regex.IsMatch(strMobileNo, pattern) Then
            checkMobileCodeValid = True
        Else
            checkMobileCodeValid = False
        End If
    End Function

    ''' <summary>
    ''' Collapses runs of blank lines into single line breaks. Replace works on non-overlapping
    ''' pairs, so three CRLFs become two on the first pass and one on the second. The loop repeats
    ''' until no doubled CRLF is left.
    ''' </summary>
    Public Function removeEnter(txt As String) As String

        Do While InStr(txt, vbNewLine & vbNewLine, CompareMethod.Text) > 0
            txt = Replace(txt, vbNewLine & vbNewLine, vbNewLine)
        Loop
        removeEnter = txt
    End Function

    ''' <summary>
    ''' Strips every line break rather than spaces: CRLF pairs first, then any lone CR or LF, so "a"
    ''' CRLF "b" LF "c" becomes "abc". Each InStr check only skips a Replace when that character is
    ''' absent.
    ''' </summary>
    Public Function removeSpace(txt As String) As String
        If InStr(txt, vbNewLine, CompareMethod.Text) > 0 Then
            txt = txt.Replace(vbNewLine, "")
        End If
        If InStr(txt, vbCr, CompareMethod.Text) > 0 Then
            txt = txt.Replace(vbCr, "")
        End If
        If InStr(txt, vbLf, CompareMethod.Text) > 0 Then
            txt = txt.Replace(vbLf, "")
        End If
        removeSpace = txt
    End Function

    ''' <summary>
    ''' Uses two decimal places and turns digit grouping off through TriState.False, so 1234.5
    ''' becomes "1234.50" with no group separator. The decimal separator follows the current
    ''' culture.
    ''' </summary>
    Public Function formatToCurrency(Amt As Object) As String
        formatToCurrency = FormatNumber(Amt, 2, , , TriState.False)
    End Function

    ''' <summary>
    ''' Rounds half up using Int, which floors: 2.5 gives 3 and 2.49 gives 2. For negatives the
    ''' fraction is measured from the floor, so -2.5 (floor -3, fraction 0.5) gives -2. The number
    ''' is returned as text.
    ''' </summary>
    Public Function ourRound(fig As Double) As String
        Dim tempFig As Double
        tempFig = fig
        If (tempFig - Int(tempFig)) >= 0.5 Then
            ourRound = Int(tempFig) + 1
        Else
            ourRound = Int(tempFig)
        End If
    End Function

    ''' <summary>
    ''' Works as a ceiling: any fraction above the floor moves to the next integer. So 2.01 gives 3,
    ''' 2.0 stays 2, and -2.5 (floor -3) gives -2. The result is returned as text.
    ''' </summary>
    Public Function RoundNextInt(fig As Double) As String
        Dim tempFig As Double
        tempFig = fig
        If (tempFig - Int(tempFig)) > 0 Then
            RoundNextInt = Int(tempFig) + 1
        Else
            RoundNextInt = Int(tempFig)
        End If
    End Function
    ''' <summary>
    ''' Wraps text into pieces no longer than length, breaking at spaces and joining the pieces with
    ''' cutBy (a line feed by default). Trace "hello world foo" with length 8: the window "hello wo"
    ''' ends mid-word and the last space is at 6, so "hello " is emitted. The next window gives
    ''' "world ", and the leftover "foo" is appended. Each emitted piece keeps its trailing space.
    ''' </summary>
    Public Function cutString(str As String, length As Integer, Optional cutBy As String = vbLf) As String
        Dim s As String
        Dim loop_ As Integer
        Dim loopstring As String
        '    We check if the length is more than the maximum length
        s = str
        loop_ = 0
        loopstring = ""
        Do While Len(s) > length
            '         And make the cut at the last " "
            Dim temp As String
            temp = Left$(s, length)
            ' When the character just past the window is a space, the window ends on a word
            ' boundary and is cut at exactly length characters; that space then leads the
            ' remainder.
            If Mid(s, length + 1, 1) = " " Then
                loopstring = loopstring & temp & cutBy
                s = Right$(s, Len(s) - length)
            Else
                ' InStrRev finds the last space within the first length characters; the piece
                ' includes that space and the remainder starts after it.
                loopstring = loopstring & Mid(s, 1, InStrRev(s, " ", length)) & cutBy
                s = Mid(s, InStrRev(s, " ", length) + 1)
            End If
            loop_ = loop_ + 1
            ' A window that contains no space consumes nothing, so a single word longer than
            ' length keeps the loop going until this 200-pass limit returns str as given. Text
            ' that needs more than 200 pieces is also returned unchanged.
            If loop_ > 200 Then
                cutString = str
                Exit Function
            End If
        Loop
        '    The rest of the string
        If Len(s) <> 0 Then
            ' Whatever is left already fits within length and is appended without a trailing
            ' cutBy.
            loopstring = loopstring + s
        End If
        cutString = loopstring
    End Function
    ''' <summary>
    ''' Builds a quoted SQL text literal: single quotes are doubled, the result is trimmed, then it
    ''' is wrapped in quotes. So "it's " becomes 'it''s'. Most queries in this module depend on this
    ''' for text values.
    ''' </summary>
    Public Function strSQL(str As Object) As String
        strSQL = "'" & Trim(Replace(str, "'", "''")) & "'"
    End Function

    ''' <summary>
    ''' Applies the same escaping and trimming as strSQL but leaves off the surrounding quotes, for
    ''' callers that place the value inside their own quoted literal.
    ''' </summary>
    Public Function strSQL1(str As Object) As String
        Dim result As String
        result = Trim(Replace(str, "'", "''")) & ""
        If result Is Nothing Then result = ""
        Return result
    End Function

    ''' <summary>
    ''' Joins the values with commas after converting each to text, then drops the trailing comma,
    ''' so ("'a'", "'b'") gives "'a','b'". At least one value is required, because Left with a
    ''' length of -1 throws.
    ''' </summary>
    Public Function strCSV(ParamArray strValues() As Object) As String
        Dim strTemp As String = ""
        Dim str_ As Object
        For Each str_ In strValues
            strTemp = strTemp & str_ & ","
        Next
        strTemp = Left(strTemp, Len(strTemp) - 1)
        strCSV = strTemp
    End Function


    ''' <summary>
    ''' Returns the prefix-match clause " AND field LIKE 'value%'" with quotes doubled, or "" when
    ''' the value is blank, so criteria can be chained without checking each one. The blank check
    ''' trims, but the value inserted is untrimmed.
    ''' </summary>
    Public Function uStrAND(str As Object, fldname As Object) As String
        uStrAND = ""
        If Len(Trim(str)) > 0 Then
            uStrAND = " AND " & fldname & " LIKE '" & Replace(str, "'", "''") & "%'"
        End If
    End Function
    ''' <summary>
    ''' Drops the first four characters, which is the length of both the " AND" lead-in from uStrAND
    ''' and the "  OR" lead-in from uStrOR. So " AND x LIKE 'a%'" becomes " x LIKE 'a%'". Blank
    ''' input gives "".
    ''' </summary>
    Public Function uStrCut(str As Object) As String
        uStrCut = ""
        If Len(Trim(str)) > 0 Then
            uStrCut = Right(str, Len(str) - 4)
        End If
    End Function

    ''' <summary>
    ''' Works like uStrAND but uses a two-space "  OR" lead-in, which is also four characters long,
    ''' so uStrCut can strip it.
    ''' </summary>
    Public Function uStrOR(str As Object, fldname As Object) As String
        uStrOR = ""
        If Len(Trim(str)) > 0 Then
            uStrOR = "  OR " & fldname & " LIKE '" & Replace(str, "'", "''") & "%'"
        End If
    End Function

    ''' <summary>
    ''' Returns True for the key codes of a single quote, #, [ and _; every other key leaves the
    ''' default False. The quote and # are the text and date delimiters used by strSQL and sqlDate.
    ''' </summary>
    Public Function isInvalidChr(Key As Integer) As Boolean
        Select Case Chr(Key)
            Case "'", "#", "["
                isInvalidChr = True
            Case "_"
                isInvalidChr = True
        End Select
    End Function

    ''' <summary>
    ''' Sets Visible on every control passed; the loop variable is Object, so the property is set
    ''' late-bound.
    ''' </summary>
    Public Sub uVisibleControls(tVisible As Boolean, ParamArray Ctrls() As Control)
        For Each Ctrl_ As Object In Ctrls
            Ctrl_.Visible = tVisible
        Next
    End Sub

    ''' <summary>
    ''' Sets Enabled on every control passed, in the same way as uVisibleControls.
    ''' </summary>
    Public Sub uEnableControls(tEnable As Boolean, ParamArray Ctrls() As Control)
        For Each Ctrl_ As Object In Ctrls
            Ctrl_.Enabled = tEnable
        Next
    End Sub

    ''' <summary>
    ''' Turns a value into an SQL fragment. DBNull, Nothing and the empty string all give the bare
    ''' keyword text "Null". Otherwise "N" passes the value through, "S" quotes it with strSQL and
    ''' "D" wraps it with sqlDate; an unknown type code returns Nothing. A string of spaces is not
    ''' empty here, so ("  ", "S") gives '' after strSQL trims it.
    ''' </summary>
    Public Function uEmptyToNull(value As Object, Optional returnDataType As String = "N") As Object
        uEmptyToNull = Nothing
        If IsDBNull(value) Then
            uEmptyToNull = "Null"
        Else

            If IsNothing(value) Then
                uEmptyToNull = "Null"
            Else
                If value.ToString = "" Then
                    uEmptyToNull = "Null"
                Else
                    Select Case returnDataType
                        Case "N"
                            uEmptyToNull = value
                        Case "S"
                            uEmptyToNull = strSQL(value)
                        Case "D"
                            uEmptyToNull = sqlDate(value)
                    End Select
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Formats with dd/MMM/yyyy (two-digit day, abbreviated month name, four-digit year). By
    ''' default it wraps the result in #, the date-literal delimiter of the OleDb SQL built in this
    ''' module. The month name follows the current culture.
    ''' </summary>
    Public Function sqlDate(varDate As Object, Optional isDateIdentifier As Boolean = True) As String
        If isDateIdentifier Then
            sqlDate = "#" & Format(varDate, "dd/MMM/yyyy") & "#"
        Else
            sqlDate = Format(varDate, "dd/MMM/yyyy")
        End If
    End Function

    ''' <summary>
    ''' Reads a string value stored under HKCU\Software\sKey. GetValue reads from targetKey itself,
    ''' so sKeyName must name a value directly under sKey. A missing sKey returns the literal text
    ''' "nothing", while a missing value under an existing key returns Nothing.
    ''' </summary>
    Private Function GetRegistryValue(ByVal sKey As String, ByVal sKeyName As String) As String
        Dim keyRoot As RegistryKey
        Dim targetKey As RegistryKey
        Dim retval As String
        keyRoot = Registry.CurrentUser.OpenSubKey("Software", True)
        targetKey = keyRoot.OpenSubKey(sKey)
        If Not IsNothing(targetKey) Then
            targetKey.OpenSubKey(sKeyName)
            If targetKey Is Nothing Then
            Else
                retval = targetKey.GetValue(sKeyName)
                targetKey.Close()
            End If
            Return retval
        Else
            Return "nothing"
        End If
    End Function

    Public Function sysPwd() As String
        ' Returns the WIN32DRIVER value under HKCU\Software\WIN32DRIVER, or the text "nothing"
        ' when that key is absent.
        sysPwd = GetRegistryValue("WIN32DRIVER", "WIN32DRIVER")
    End Function

    Public Function ActivationsmsCheck() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Returns the physical address of the first Ethernet interface with a non-empty address, taken
    ''' in the order GetAllNetworkInterfaces lists them. The address is the hex digits
    ''' PhysicalAddress.ToString gives, with no separators. Wireless and other interface types are
    ''' skipped. When nothing matches, or after an exception shown in a message box, the result is
    ''' Nothing.
    ''' </summary>
    Public Function getMacAddress()
        getMacAddress = Nothing
        Try
            Dim macaddress As String = ""
            Dim nics As Net.NetworkInformation.NetworkInterface() = System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
            For Each nic As Net.NetworkInformation.NetworkInterface In nics
                macaddress = nic.GetPhysicalAddress().ToString
                If nic.NetworkInterfaceType = Net.NetworkInformation.NetworkInterfaceType.Ethernet AndAlso macaddress <> "" Then

                    getMacAddress = macaddress
                    Exit Function

                End If
            Next
        Catch ex As System.Exception
            MsgBox(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Collects every value under HKCU\Software\WIN32SECURITY\SECURITYINFO into a string array, in
    ''' GetValueNames order. The array is allocated only when CountSkey is above 0, that is, when
    ''' there are at least two values. With one value, no values or a missing key, the result is
    ''' Nothing.
    ''' </summary>
    Public Function GetRegistryValues() As Array
        Dim keyRoot As RegistryKey
        Dim targetKey As RegistryKey
        Dim retval() As String
        Dim sSubKeys() As String
        Dim retValMatrix As RegistryKey
        Dim icount As Integer
        Dim DTTable As New DataTable
        keyRoot = Registry.CurrentUser.OpenSubKey("Software", True)
        targetKey = keyRoot.OpenSubKey("WIN32SECURITY")
        If Not IsNothing(targetKey) Then
            retValMatrix = targetKey.OpenSubKey("SECURITYINFO")
            If retValMatrix Is Nothing Then
            Else
                sSubKeys = retValMatrix.GetValueNames()
                Dim CountSkey As Integer
                CountSkey = sSubKeys.Count - 1
                If CountSkey > 0 Then
                    ReDim retval(CountSkey)
                    For icount = 0 To CountSkey
                        retval(icount) = retValMatrix.GetValue(sSubKeys(icount))
                    Next
                End If
                retValMatrix.Close()
                GetRegistryValues = retval
            End If

            Return retval
        Else
            Return retval
        End If
    End Function

    Public Function sysActivationPwd() As String
        ' Reads the same registry value as sysPwd.
        sysActivationPwd = GetRegistryValue("WIN32DRIVER", "WIN32DRIVER")
    End Function

    Public Function isEmailValid(strEmail As String) As String
        Dim m_RegEx As New Regex("^[a-zA-Z][\w\.-]*[a-zA-Z0-9]@[a-zA-Z0-9][\w\.-]*[a-zA-Z0-9]\.[a-zA-Z][a-zA-Z\.]*[a-zA-Z]$")
        Dim splStringArray() As String = strEmail.Split(",")
        Dim iCount As Integer
        Dim isEmailNotValid As String = String.Empty

        For iCount = 0 To splStringArray.Length - 1
            If Trim(splStringArray(iCount)).Length > 0 Then
                If m_RegEx.IsMatch(Trim(splStringArray(iCount))) Then
                    isEmailNotValid = String.Empty
                Else
                    If iCount = 0 Then
                        isEmailNotValid = "Invalid Email"
                    Else
                        isEmailNotValid = "Invalid Email-" & iCount + 1
                    End If

                    isEmailValid = isEmailNotValid
                    Exit Function
                End If
            End If
        Next

        isEmailValid = isEmailNotValid

    End Function

    ''' <summary>
    ''' Meant to be called from a form's KeyDown handler. Enter moves focus to the next tab stop,
    ''' searching nested containers and wrapping past the last control. A multiline TextBox is left
    ''' alone so that Enter still inserts a line break there. e.Handled is not set.
    ''' </summary>
    Public Sub nextControlOnKeyDown(e As System.Windows.Forms.KeyEventArgs, frmObj As Form)
        If e.KeyCode = Keys.Enter Then
            If TypeOf frmObj.ActiveControl Is TextBox Then
                With CType(frmObj.ActiveControl, TextBox)
                    If Not .Multiline Then frmObj.SelectNextControl(frmObj.ActiveControl, True, True, True, True)
                End With
            Else
                frmObj.SelectNextControl(frmObj.ActiveControl, True, True, True, True)
            End If
        End If
    End Sub
    Public Function specialchar(str As String) As String
    End Function
    ''' <summary>
    ''' Maps an activation result code to a verdict and shows an error for each failure. -1 to -4
    ''' have their own messages and -5 shows "Invalid System". Any other number above zero is
    ''' success, while zero, other negatives and non-numeric text show "Invalid System". So "17"
    ''' gives True, while "0", "-7" and "abc" give False.
    ''' </summary>
    Public Function resultActivationCheck(strResult As String) As Boolean
        Select Case strResult
            Case "-1"
                uMsgE("Invalid Key")
                resultActivationCheck = False
                Return resultActivationCheck
            Case "-2"
                uMsgE("Inactive Client")
                resultActivationCheck = False
                Return resultActivationCheck
            Case "-3"
                uMsgE("Inactive Key")
                resultActivationCheck = False
                Return resultActivationCheck
            Case "-4"
                uMsgE("Key Expired")
                resultActivationCheck = False
                Return resultActivationCheck
            Case "-5"
                uMsgE("Invalid System")
                resultActivationCheck = False
            Case Else
                If IsNumeric(strResult) Then
                    If Val(strResult) > 0 Then
                        resultActivationCheck = True
                    Else
                        uMsgE("Invalid System")
                        resultActivationCheck = False
                    End If
                Else
                    uMsgE("Invalid System")
                    resultActivationCheck = False
                End If
        End Select
    End Function
    Public Function checkValidEmail(strEmail As String) As Boolean
        Dim m_RegEx As New Regex("^[_a-z0-9-]+(.[a-z0-9-]+)@[a-z0-9-]+(.[a-z0-9-]+)*(.[a-z]{2,4})$")
        If m_RegEx.IsMatch(Trim(strEmail)) Then
            checkValidEmail = True
        Else
            checkValidEmail = False
        End If
    End Function
    ''' <summary>
    ''' Returns the stored SValue for one form setting, keyed by a fixed application name, the form
    ''' and the setting. Each ExecuteScalar runs the query again, so a found value costs three round
    ''' trips. A missing row or a null value raises error -9999 to the caller. Pass sqlTran whenever
    ''' conVal has an open transaction, because OleDb requires commands on such a connection to be
    ''' enlisted in it.
    ''' </summary>
    Public Function getFormSettings(formName As String, settingsName As String, conVal As OleDb.OleDbConnection, Optional sqlTran As OleDb.OleDbTransaction = Nothing)
        Dim strQry As String = "SELECT SValue FROM SystemSettings WHERE APPName = " & strSQL("solleNex") & " AND FormName = " & strSQL(formName) & " AND Settings = " & strSQL(settingsName)
        Dim cmd As New OleDb.OleDbCommand(strQry, conVal, sqlTran)
        If Not IsDBNull(cmd.ExecuteScalar) AndAlso cmd.ExecuteScalar IsNot Nothing Then
            getFormSettings = cmd.ExecuteScalar
            Exit Function
        Else
            Err.Raise(-9999, "", settingsName & "not found contact Software vendor", MsgBoxStyle.Critical)
            cmd.Dispose()
        End If

    End Function

    ''' <summary>
    ''' Upserts one form setting: it checks for an existing row, then inserts or updates under the
    ''' same optional transaction. The value goes through strSQL, which trims it, so "  x " is
    ''' stored as x.
    ''' </summary>
    Public Sub SaveFormSettings(formName As String, SettingsName As String, value As String, conVal As OleDb.OleDbConnection, Optional sqlTran As OleDb.OleDbTransaction = Nothing)
        Dim strQry As String = "SELECT 1 FROM SystemSettings WHERE APPName = " & strSQL("solleNex") & " AND FormName = " & strSQL(formName) & " AND Settings = " & strSQL(SettingsName)
        Dim cmd As New OleDb.OleDbCommand(strQry, conVal, sqlTran)
        ' ExecuteScalar yields Nothing when no row matches, which leads to the INSERT. An existing
        ' row yields 1, which compares unequal to Nothing (0), so it leads to the UPDATE. Both
        ' sides of Or run, so the check executes twice.
        If IsDBNull(cmd.ExecuteScalar) Or cmd.ExecuteScalar = Nothing Then
            strQry = "INSERT INTO SystemSettings (APPName, FormName, Settings, SValue) VALUES (" & strCSV(strSQL("solleNex"), strSQL(formName), strSQL(SettingsName), strSQL(value)) & ")"
        Else
            strQry = "UPDATE SystemSettings SET SValue = " & strSQL(value) & " WHERE APPName = " & strSQL("solleNex") & " AND FormName = " & strSQL(formName) & " AND Settings = " & strSQL(SettingsName)
        End If
        cmd = New OleDb.OleDbCommand(strQry, conVal, sqlTran)
        cmd.ExecuteNonQuery()
    End Sub

    ''' <summary>
    ''' Returns the Finalised flag of the unlocked row (LockDate null) for the given subject,
    ''' division and trial. It returns Nothing when no such row exists, and with several rows
    ''' ExecuteScalar takes the first. The query runs on the shared conSchool connection, so sqlTran
    ''' must belong to that connection.
    ''' </summary>
    Public Function getUserPowerFinal(ByVal courseSubjectTrialId As Long, ByVal courseSubjectId As Long, ByVal divisionId As Long, Optional sqlTran As OleDbTransaction = Nothing)
        Dim strSQL As String
        strSQL = "SELECT USAUserPowerFinal.Finalised From USAUserPowerFinal Where " & _
                    " USAUserPowerFinal.CourseSubjectId =" & courseSubjectId & " And USAUserPowerFinal.DivisionId =" & divisionId & " And USAUserPowerFinal.CourseSubjectTrialId =" & courseSubjectTrialId & _
                    " And LockDate IS NULL"

        Dim cmd As OleDbCommand
        If sqlTran Is Nothing Then
            cmd = New OleDbCommand(strSQL, conSchool)
        Else
            cmd = New OleDbCommand(strSQL, conSchool, sqlTran)
        End If
        Return cmd.ExecuteScalar
    End Function

    ''' <summary>
    ''' Marks the unlocked row for the given subject, division and trial as finalised in two steps:
    ''' look up its FinalId, then update by that id. Both steps run under sqlTran when one is
    ''' supplied.
    ''' </summary>
    Public Sub updateUserPowerFinal(ByVal courseSubjectTrialId As Long, ByVal courseSubjectId As Long, ByVal divisionId As Long, Optional sqlTran As OleDbTransaction = Nothing)
        Dim strSQL As String
        Dim cmd As OleDbCommand
        strSQL = "SELECT USAUserPowerFinal.FinalId From USAUserPowerFinal Where " & _
                " USAUserPowerFinal.CourseSubjectId =" & courseSubjectId & " And USAUserPowerFinal.DivisionId =" & divisionId & " And USAUserPowerFinal.CourseSubjectTrialId =" & courseSubjectTrialId & _
                " And LockDate IS NULL"
        If sqlTran Is Nothing Then
            cmd = New OleDbCommand(strSQL, conSchool)
        Else
            cmd = New OleDbCommand(strSQL, conSchool, sqlTran)
        End If
        Dim finalId As Long
        ' When no row matches, the scalar Nothing converts to 0, so the UPDATE below targets
        ' FinalId 0.
        finalId = cmd.ExecuteScalar
        strSQL = "UPDATE USAUserPowerFinal SET Finalised='Y' WHERE USAUserPowerFinal.FinalId=" & finalId

        If sqlTran Is Nothing Then
            cmd = New OleDbCommand(strSQL, conSchool)
        Else
            cmd = New OleDbCommand(strSQL, conSchool, sqlTran)
        End If
        cmd.ExecuteNonQuery()
    End Sub

    ''' <summary>
    ''' Looks up CourseID by ConfirmCourse with a positional ? parameter; OleDb ignores the @ name,
    ''' and a Nothing value is sent as "". Returns -1 when no row or a null is found. With
    ''' getCoursePartId, getCourseSubjectId and getCourseSubjectAssessmentId it walks course, part,
    ''' subject and assessment, each step keyed by the ids of the step before.
    ''' </summary>
    Public Function getCourseId(ByVal cn As OleDb.OleDbConnection, ByVal strConfirmCourse As String) As Long
        Dim sSQL As String = "SELECT CourseID From Courses  WHERE ConfirmCourse=?"
        Dim cmd As New OleDbCommand(sSQL, cn)
        cmd.Parameters.AddWithValue("@ConfirmCourse", If(strConfirmCourse, ""))
        If Not IsDBNull(cmd.ExecuteScalar) AndAlso cmd.ExecuteScalar IsNot Nothing Then
            getCourseId = cmd.ExecuteScalar
        Else
            getCourseId = -1
        End If
    End Function
    ''' <summary>
    ''' Returns the CoursePartId for a course and part, or -1. The ids are Long and go into the SQL
    ''' as plain digits.
    ''' </summary>
    Public Function getCoursePartId(ByVal cn As OleDb.OleDbConnection, ByVal CourseId As Long, ByVal PartId As Long) As Long
        Dim sSQL As String = "SELECT CoursePartId From USACoursePart  WHERE CourseId=" & CourseId & " AND PartId =" & PartId
        Dim cmd As New OleDbCommand(sSQL, cn)
        If Not IsDBNull(cmd.ExecuteScalar) AndAlso cmd.ExecuteScalar IsNot Nothing Then
            getCoursePartId = cmd.ExecuteScalar
        Else
            getCoursePartId = -1
        End If
    End Function
    ''' <summary>
    ''' Resolves the part with a scalar subquery on USACoursePart, then finds the subject within
    ''' that part. Returns -1 when either the part or the subject has no row.
    ''' </summary>
    Public Function getCourseSubjectId(ByVal cn As OleDb.OleDbConnection, ByVal CourseId As Long, ByVal partId As Long, ByVal subjectId As Long) As Long
        Dim sSQL As String = "SELECT USACourseSubject.CourseSubjectId FROM USACourseSubject" & vbCrLf & "WHERE USACourseSubject.CoursePartId=(SELECT CoursePartId FROM  USACoursePart WHERE CourseId=" & CourseId & " and Partid=" & partId & ") AND (USACourseSubject.SubjectId=" & subjectId & ")"
        Dim cmd As New OleDbCommand(sSQL, cn)
        If Not IsDBNull(cmd.ExecuteScalar) AndAlso cmd.ExecuteScalar IsNot Nothing Then
            getCourseSubjectId = cmd.ExecuteScalar
        Else
            getCourseSubjectId = -1
        End If
    End Function
    ''' <summary>
    ''' Nests both subqueries to go from course and part to subject, then picks the assessment row.
    ''' Returns -1 when any level has no row.
    ''' </summary>
    Public Function getCourseSubjectAssessmentId(ByVal cn As OleDb.OleDbConnection, ByVal CourseId As Long, ByVal partId As Long, ByVal subjectId As Long, ByVal assessmentId As Long) As Long
        Dim sSQL As String = "SELECT USACourseSubjectAssessment.CourseSubjectAssessmentId FROM USACourseSubjectAssessment " & _
                            " WHERE USACourseSubjectAssessment.CourseSubjectId= ( " & _
                            " SELECT USACourseSubject.CourseSubjectId FROM USACourseSubject " & _
                            " WHERE USACourseSubject.CoursePartId=(SELECT CoursePartId FROM  USACoursePart WHERE CourseId=" & CourseId & " and Partid=" & partId & ") " & _
                            " And (USACourseSubject.SubjectId=" & subjectId & ")) AND USACourseSubjectAssessment.AssessmentId=" & assessmentId
        Dim cmd As New OleDbCommand(sSQL, cn)
        If Not IsDBNull(cmd.ExecuteScalar) AndAlso cmd.ExecuteScalar IsNot Nothing Then
            getCourseSubjectAssessmentId = cmd.ExecuteScalar
        Else
            getCourseSubjectAssessmentId = -1
        End If
    End Function
    ''' <summary>
    ''' Rounds a value that has a fraction to two places, going through formatToCurrency's text and
    ''' back to Decimal, so 1.239 gives 1.24. Whole numbers pass through unchanged.
    ''' </summary>
    Public Function getTwoDecimals(ByVal fig As Decimal) As Decimal
        Dim tempFig As Double
        tempFig = fig
        If (tempFig - Int(tempFig)) > 0 Then
            getTwoDecimals = formatToCurrency(tempFig)
        Else
            getTwoDecimals = tempFig
        End If
    End Function

    ''' <summary>
    ''' Works like getTwoDecimals but rounds to one place: 1.26 gives 1.3, and whole numbers pass
    ''' through unchanged.
    ''' </summary>
    Public Function getOneDecimals(ByVal fig As Decimal) As Decimal
        Dim tempFig As Double
        tempFig = fig
        If (tempFig - Int(tempFig)) > 0 Then
            getOneDecimals = FormatNumber(tempFig, 1, , , TriState.False)
        Else
            getOneDecimals = tempFig
        End If
    End Function

    ''' <summary>
    ''' Reads the SMS OPTION row from Settings on conReg and sets gISSMSOption through
    ''' isMenuAvailable; no row gives False. Menu names are stored encrypted, so the key is
    ''' encrypted before the lookup. A null MenuValue is treated as "".
    ''' </summary>
    Public Sub setOptionals()
        Dim sqlText As String
        Dim dtbl As New DataTable
        sqlText = "SELECT Menu,MenuValue FROM Settings WHERE Menu = " & strSQL(Encrypt("SMS OPTION"))
        dtbl = New DataTable
        dtbl = getDataTable(sqlText, conReg)
        If dtbl.Rows.Count > 0 Then
            gISSMSOption = isMenuAvailable("SMS OPTION", IIf(IsDBNull(dtbl.Rows(0)("MenuValue")), "", dtbl.Rows(0)("MenuValue")))
        Else
            gISSMSOption = False
        End If
    End Sub

    ''' <summary>
    ''' Reports whether the URL can be opened for reading: True once the response stream opens,
    ''' False on any exception. The Using blocks close the stream and the client on both paths.
    ''' </summary>
    Public Function checkNetConnection(strSite As String) As Boolean

        Try
            Using client As WebClient = New WebClient()
                Using netStream As Stream = client.OpenRead(strSite)
                    Return True
                End Using
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns True when the configured check address is reachable. Otherwise it shows a message
    ''' and returns the default False.
    ''' </summary>
    Public Function isNetwork() As Boolean
        If Not checkNetConnection(My.Settings.InternetCheckAddress) Then
            uMsgE("Check your internet connection.")
            Exit Function
        End If
        isNetwork = True
    End Function
    ''' <summary>
    ''' Passes when the VERSION parameter, in major.minor.build form, is at least 1.8.211; an empty
    ''' parameter fails. The parts are split at the first and last dots. "1.8.300" gives major 1,
    ''' minor 8 (between positions 2 and 4) and build 300, and passes because 300 is at least 211.
    ''' "1.9.0" passes on the minor alone, and "1.8.100" fails.
    ''' </summary>
    Public Function isSchoolVersionCheckPassed() As Boolean
        isSchoolVersionCheckPassed = False
        Dim infoVersion As String = String.Empty
        infoVersion = Trim(getParams("VERSION", conReg))
        If infoVersion = String.Empty Then
            isSchoolVersionCheckPassed = False
            Exit Function
        End If
        Dim infoMajor As Integer
        Dim infoMinor As Integer
        Dim infoBuild As Integer
        Dim lPos As Integer
        Dim rPos As Integer
        lPos = InStr(1, infoVersion, ".")
        infoMajor = Left(infoVersion, lPos - 1)
        rPos = InStrRev(infoVersion, ".")
        infoMinor = Mid(infoVersion, lPos + 1, rPos - 1 - lPos)
        infoBuild = Right(infoVersion, Len(infoVersion) - rPos)
        If infoMajor > 1 Or (infoMajor = 1 And infoMinor > 8) Or (infoMajor = 1 And infoMinor = 8 And infoBuild >= 211) Then
            isSchoolVersionCheckPassed = True
            Exit Function
        Else
            isSchoolVersionCheckPassed = False
            Exit Function
        End If
    End Function

    ''' <summary>
    ''' Passes a default version to parameterNewEntry, then compares the stored version part by part
    ''' with the running assembly version. A stored version newer than the program shows an error,
    ''' and End terminates the process. Any other difference shows a patch notice, and equal
    ''' versions do nothing. On Error Resume Next skips past any failing step.
    ''' </summary>
    Public Sub checkVersion()
        On Error Resume Next
        parameterNewEntry("UAS-VERSION", "1.0.0.12", "", "U", "UAS", conReg)
        Dim infoVersion As String = getParams("UAS-VERSION", conReg)
        Dim Major As Integer
        Dim infoVersionStr As String()
        infoVersionStr = infoVersion.Split(".")
        Major = infoVersionStr(0)
        Dim Minor As Integer = infoVersionStr(1)
        Dim build As Integer = infoVersionStr(2)
        Dim Revision As Integer = infoVersionStr(3)
        Dim V = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version()
        Dim appVersion = (V.Major & "." & V.Minor & "." & V.Build & "." & V.Revision)
        Dim vMajor As Integer
        Dim vMinor As Integer
        Dim vBuild As Integer
        Dim vRevision As Integer
        Dim appVersionStr As String()
        appVersionStr = appVersion.Split(".")
        vMajor = appVersionStr(0)
        vMinor = appVersionStr(1)
        vBuild = appVersionStr(2)
        vRevision = appVersionStr(3)
        If Major > vMajor Or (Major = vMajor And Minor > vMinor) Or (Major = vMajor And Minor = vMinor And build > vBuild) Or (Major = vMajor And Minor = vMinor And build = vBuild And Revision > vRevision) Then
            uMsgE("You are trying to execute 'UAS' (" & appVersion & ") which is older than your current Version(" & infoVersion & "). Contact Software Vendor.")
            End
        ElseIf infoVersion <> appVersion Then
            ' DoEvents lets pending window messages run before the message box appears.
            Application.DoEvents()
            uMsgI("Version mismatch. A Patch will execute automatically.This may take long time")
        End If
    End Sub

    ''' <summary>
    ''' Calls endpoints under /AdministrativeTools/ on the host from WEBSITE-HOST, identified by
    ''' WEBSITE-ID. The two upload services POST the file at pdfFileName and return whether the
    ''' ASCII reply contains the expected success text. The import returns the downloaded bytes, and
    ''' the cancel returns whether the reply contains "Deleted successfully". An unknown service, a
    ''' missing local folder, or an error (which is shown as a message) all return Nothing.
    ''' </summary>
    Public Function toWeb(ByVal strWebService As String, Optional ByVal pdfFileName As String = "", Optional ByVal uploadArgs As String = "") As Object

        Dim strPath As String
        Dim strWebSite As String = getParams("WEBSITE-HOST", conReg)
        Dim strOrgId As String = getParams("WEBSITE-ID", conReg)
        Dim strFile As String
        Dim cl As New WebClient()
        cl.Credentials = System.Net.CredentialCache.DefaultCredentials
        Try
            If strWebService = "Mark Entry Upload" Then
                ' Uploads are attempted only when this local folder exists; otherwise no request
                ' is made.
                If FileIO.FileSystem.DirectoryExists("C:\SCPRN\TOWEB\UAS\markUpload") Then
                    strPath = pdfFileName
                    strFile = "uploadmarkentry.php"

                    ' uploadArgs is appended directly after the ORGID value, so it must supply its
                    ' own "&name=value" text.
                    Dim bin = cl.UploadFile("http://" & strWebSite & "/AdministrativeTools/" & strFile & "?ORGID=" & strOrgId & uploadArgs, "POST", strPath)
                    Dim response = System.Text.Encoding.ASCII.GetString(bin)
                    toWeb = response.Contains("upload successfully")
                    cl.Dispose()
                End If
            Else
                If strWebService = "Mark Entry Import" Then
                    strPath = pdfFileName
                    strFile = "downloadmarkentry.php"
                    ' For the import and the cancel, pdfFileName is appended directly after the
                    ' ORGID value, so it must supply its own "&name=value" text rather than a file
                    ' path.
                    Dim strDoc As String = "http://" & strWebSite & "/AdministrativeTools/" & strFile & "?ORGID=" & strOrgId & pdfFileName
                    Dim bin = cl.DownloadData("http://" & strWebSite & "/AdministrativeTools/" & strFile & "?ORGID=" & strOrgId & pdfFileName)
                    Dim downloadLength = bin.Length
                    toWeb = bin
                    cl.Dispose()
                ElseIf strWebService = "Mark Entry Upload Cancel" Then
                    strFile = "deletemarkentry.php"
                    strPath = pdfFileName
                    Dim response = cl.DownloadString("http://" & strWebSite & "/AdministrativeTools/" & strFile & "?ORGID=" & strOrgId & pdfFileName)
                    toWeb = response.Contains("Deleted successfully")
                    cl.Dispose()
                ElseIf strWebService = "Assessment Mark Entry Upload" Then
                    If FileIO.FileSystem.DirectoryExists("C:\SCPRN\TOWEB") Then
                        strPath = pdfFileName
                        strFile = "uploadUASAssessmentEntry.php"

                        Dim bin = cl.UploadFile("http://" & strWebSite & "/AdministrativeTools/" & strFile & "?ORGID=" & strOrgId, "POST", strPath)
                        Dim response = System.Text.Encoding.ASCII.GetString(bin)
                        toWeb = response.Contains("File Uploaded Successfully")
                        cl.Dispose()
                    End If

                End If
            End If

        Catch ex As Exception
            uMsgE("Error while uploading" & ex.Message)
        Finally
            cl.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Returns whole numbers as integer text ("3" for 3.0). A positive fraction is rounded to two
    ''' places through formatToCurrency, so 1.239 gives "1.24".
    ''' </summary>
    Public Function getOriginalVal(fig As Double) As String
        Dim tempFig As Double
        tempFig = fig
        If (tempFig - Int(tempFig)) = 0 Then
            getOriginalVal = Int(tempFig)
        ElseIf (tempFig - Int(tempFig)) > 0 Then
            getOriginalVal = CDec(formatToCurrency(tempFig))
        Else
            getOriginalVal = tempFig
        End If
    End Function

    ''' <summary>
    ''' Sets Checked on each radio button passed. With the default AutoCheck, checking one button
    ''' clears its siblings in the same container. So passing True for several buttons in one group
    ''' leaves only the last one checked.
    ''' </summary>
    Public Sub rbnChecked(chkValue As Boolean, ParamArray radiobuttons() As RadioButton)
        For Each rbn_ As Object In radiobuttons
            rbn_.Checked = chkValue
        Next
    End Sub
    Public Function isActionAvailable(formName As String, ActionId As gEnumAction) As Boolean
    End Function
    ''' <summary>
    ''' Same lookup and -1 result as getCourseId, but the command is enlisted in tranObj, as OleDb
    ''' requires when cn has an open transaction.
    ''' </summary>
    Public Function getCourseId(ByVal cn As OleDb.OleDbConnection, ByVal strConfirmCourse As String, ByVal tranObj As OleDbTransaction) As Long
        Dim sSQL As String = "SELECT CourseID From Courses  WHERE ConfirmCourse=?"
        Dim cmd As New OleDbCommand(sSQL, cn, tranObj)
        cmd.Parameters.AddWithValue("@ConfirmCourse", If(strConfirmCourse, ""))
        If Not IsDBNull(cmd.ExecuteScalar) AndAlso cmd.ExecuteScalar IsNot Nothing Then
            getCourseId = cmd.ExecuteScalar
        Else
            getCourseId = -1
        End If
    End Function
    ''' <summary>
    ''' Enlists the getCoursePartId query in tranObj; same -1 result.
    ''' </summary>
    Public Function getCoursePartId(ByVal cn As OleDb.OleDbConnection, ByVal CourseId As Long, ByVal PartId As Long, ByVal tranObj As OleDbTransaction) As Long
        Dim sSQL As String = "SELECT CoursePartId From USACoursePart  WHERE CourseId=" & CourseId & " AND PartId =" & PartId
        Dim cmd As New OleDbCommand(sSQL, cn, tranObj)
        If Not IsDBNull(cmd.ExecuteScalar) AndAlso cmd.ExecuteScalar IsNot Nothing Then
            getCoursePartId = cmd.ExecuteScalar
        Else
            getCoursePartId = -1
        End If
    End Function
    ''' <summary>
    ''' Enlists the getCourseSubjectId query in tranObj; same -1 result.
    ''' </summary>
    Public Function getCourseSubjectId(ByVal cn As OleDb.OleDbConnection, ByVal CourseId As Long, ByVal partId As Long, ByVal subjectId As Long, ByVal tranObj As OleDbTransaction) As Long
        Dim sSQL As String = "SELECT USACourseSubject.CourseSubjectId FROM USACourseSubject" & vbCrLf & "WHERE USACourseSubject.CoursePartId=(SELECT CoursePartId FROM  USACoursePart WHERE CourseId=" & CourseId & " and Partid=" & partId & ") AND (USACourseSubject.SubjectId=" & subjectId & ")"
        Dim cmd As New OleDbCommand(sSQL, cn, tranObj)
        If Not IsDBNull(cmd.ExecuteScalar) AndAlso cmd.ExecuteScalar IsNot Nothing Then
            getCourseSubjectId = cmd.ExecuteScalar
        Else
            getCourseSubjectId = -1
        End If
    End Function
    ''' <summary>
    ''' Enlists the getCourseSubjectAssessmentId query in tranObj; same -1 result.
    ''' </summary>
    Public Function getCourseSubjectAssessmentId(ByVal cn As OleDb.OleDbConnection, ByVal CourseId As Long, ByVal partId As Long, ByVal subjectId As Long, ByVal assessmentId As Long, ByVal tranObj As OleDbTransaction) As Long
        Dim sSQL As String = "SELECT USACourseSubjectAssessment.CourseSubjectAssessmentId FROM USACourseSubjectAssessment " & _
                            " WHERE USACourseSubjectAssessment.CourseSubjectId= ( " & _
                            " SELECT USACourseSubject.CourseSubjectId FROM USACourseSubject " & _
                            " WHERE USACourseSubject.CoursePartId=(SELECT CoursePartId FROM  USACoursePart WHERE CourseId=" & CourseId & " and Partid=" & partId & ") " & _
                            " And (USACourseSubject.SubjectId=" & subjectId & ")) AND USACourseSubjectAssessment.AssessmentId=" & assessmentId
        Dim cmd As New OleDbCommand(sSQL, cn, tranObj)
        If Not IsDBNull(cmd.ExecuteScalar) AndAlso cmd.ExecuteScalar IsNot Nothing Then
            getCourseSubjectAssessmentId = cmd.ExecuteScalar
        Else
            getCourseSubjectAssessmentId = -1
        End If
    End Function

    ''' <summary>
    ''' Returns True when any trial mark entry exists for any subject of any part of the course,
    ''' found by joining course, part, subject and trial mark entry. It writes the module-level
    ''' strQry and cmd, replacing the command from any earlier call.
    ''' </summary>
    Public Function isPatchExistTrialMarkEntry(ByVal CourseId As Long, ByVal cn As OleDb.OleDbConnection, Optional ByVal tranObj As OleDb.OleDbTransaction = Nothing) As Boolean
        strQry = "SELECT DISTINCT 1 FROM ((Courses INNER JOIN USACoursePart ON Courses.CourseId = USACoursePart.CourseId) " & _
                            " INNER JOIN USACourseSubject ON USACoursePart.CoursePartId = USACourseSubject.CoursePartId) " & _
                            " INNER JOIN USATrialMarkEntry ON USACourseSubject.CourseSubjectId = USATrialMarkEntry.CourseSubjectId " & _
                            " WHERE (((USACoursePart.CourseId)=" & CourseId & "));"
        If tranObj Is Nothing Then
            cmd = New OleDbCommand(strQry, cn)
        Else
            cmd = New OleDbCommand(strQry, cn, tranObj)
        End If
        ' The query yields 1 on a match and Nothing otherwise; Or evaluates both sides, so the
        ' query runs twice.
        If IsDBNull(cmd.ExecuteScalar) Or cmd.ExecuteScalar = Nothing Then
            isPatchExistTrialMarkEntry = False
        Else
            isPatchExistTrialMarkEntry = True
        End If
    End Function

    Public Sub showTitleIcon(ByVal frm As System.Windows.Forms.Form)
        frm.Icon = My.Resources.solleNex.GJ

    End Sub

    ''' <summary>
    ''' Reads every Settings row in MenuOrder and decrypts each Menu name. For FEES, USA and
    ''' TABULATION it sets the matching global flag and shows or hides the matching item on the Menu
    ''' form. Other names are ignored. If a name repeats, the last such row in MenuOrder decides.
    ''' </summary>
    Public Sub designMenu()
        Dim strQry, strMenuValue As String
        Dim ds As New DataSet
        Dim cmd As New OleDbCommand
        strQry = "SELECT Menu, MenuValue FROM Settings ORDER BY MenuOrder"
        cmd.CommandText = strQry
        cmd.Connection = conReg
        Dim da As New OleDbDataAdapter(cmd)
        da.Fill(ds)
        Dim ctr As Long
        For ctr = 0 To ds.Tables(0).Rows.Count - 1
            Select Case Decrypt(ds.Tables(0).Rows(ctr)("Menu"))
                Case "FEES"
                    If isMenuAvailable("FEES", IIf(IsDBNull(ds.Tables(0).Rows(ctr)("MenuValue")), "", ds.Tables(0).Rows(ctr)("MenuValue"))) Then
                        gIsFeesModule = True
                        Menu.mnuFees.Visible = True
                    Else
                        gIsFeesModule = False
                        Menu.mnuFees.Visible = False
                    End If
                Case "USA"
                    If isMenuAvailable("USA", IIf(IsDBNull(ds.Tables(0).Rows(ctr)("MenuValue")), "", ds.Tables(0).Rows(ctr)("MenuValue"))) Then
                        gIsUASModule = True
                        Menu.mnuUAS.Visible = True
                    Else
                        gIsUASModule = False
                        Menu.mnuUAS.Visible = False
                    End If
                Case "TABULATION"
                    If isMenuAvailable("TABULATION", IIf(IsDBNull(ds.Tables(0).Rows(ctr)("MenuValue")), "", ds.Tables(0).Rows(ctr)("MenuValue"))) Then
                        gIsStateModule = True
                        Menu.mnuStateTabulation.Visible = True
                    Else
                        gIsStateModule = False
                        Menu.mnuStateTabulation.Visible = False
                    End If

            End Select
        Next
    End Sub

    ''' <summary>
    ''' Decrypts the value and compares the number in its last two characters with a figure taken
    ''' from the name's length: length minus 2 when the length is even, minus 1 when odd. "FEES" (4)
    ''' needs 2, "USA" (3) needs 2, and "TABULATION" and "SMS OPTION" (10) need 8. Val reads
    ''' non-numeric text as 0, and an empty value is always False.
    ''' </summary>
    Private Function isMenuAvailable(ByVal MenuName As String, ByVal menuValue As String) As Boolean
        If menuValue = String.Empty Then
            isMenuAvailable = False
        Else
            If Len(MenuName) Mod 2 = 0 Then
                If Val(Right(Decrypt(menuValue), 2)) = Len(MenuName) - 2 Then
                    isMenuAvailable = True
                Else
                    isMenuAvailable = False
                End If
            Else
                If Val(Right(Decrypt(menuValue), 2)) = Len(MenuName) - 1 Then
                    isMenuAvailable = True
                Else
                    isMenuAvailable = False
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Runs the same reachability check as checkNetConnection against the configured address,
    ''' without a message.
    ''' </summary>
    Public Function CheckForInternetConnection() As Boolean
        Try
            Using client As WebClient = New WebClient()
                Using netStream As Stream = client.OpenRead(My.Settings.InternetCheckAddress)
                    Return True
                End Using
            End Using
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes the status to the STATE-specific parameter when gTabulationType is "STATE", otherwise
    ''' to the general parameter. showFailedMessage calls this with fixed status values.
    ''' </summary>
    Public Sub UpdateParams(ByVal status As String)
        If gTabulationType = "STATE" Then
            setParams("STATE_TELVILIO_ONLINE_ISAUTHENTICATEDUSER", status, conReg)
        Else
            setParams("TELVILIO_ONLINE_ISAUTHENTICATEDUSER", status, conReg)
        End If
    End Sub

    ''' <summary>
    ''' Stores the password parameter only in STATE mode; other modes store nothing.
    ''' </summary>
    Public Sub UpdatePassword(pwd As String)
        If gTabulationType = "STATE" Then
            setParams("STATE_TELVILIO_ONLINE_AUTH_PWD", pwd, conReg)
        End If
    End Sub

    Public Sub UpdateParamsFeesUpload(ByVal status As String)
        setParams("TELVILIO_ONLINE_FEES_UPLOAD", status, conReg)
    End Sub

    Public Sub UpdateParamsBusFeesUpload(ByVal status As String)
        setParams("TELVILIO_ONLINE_BUSFEES_UPLOAD", status, conReg)
    End Sub

    ''' <summary>
    ''' Clears the pending form name and action, then starts the login form's timer at 900000 ms (15
    ''' minutes). A timer that is already running is left alone, so repeated calls do not push the
    ''' countdown back.
    ''' </summary>
    Public Sub startTimer()
        frmUserLogin.strFormName = ""
        strAction = ""
        If frmUserLogin.Timer1.Enabled Then
        Else
            frmUserLogin.Timer1.Interval = 900000
            frmUserLogin.Timer1.Enabled = True
            frmUserLogin.Timer1.Start()
        End If
    End Sub

    Public Sub stopTimer()
        frmUserLogin.Timer1.Enabled = False
        frmUserLogin.Timer1.Stop()
    End Sub
    ''' <summary>
    ''' Reports a failed online call. A reply that contains both "description" and "content" is
    ''' parsed as JSON; numeric fields come back as Long, so a statusCode of 403 becomes the text
    ''' "403". Empty fields are treated as absent. A complete reply with 403 and "Unauthorized"
    ''' writes one fixed status value, stops the timer and shows the login dialog. If any field is
    ''' missing, a different fixed value and the encrypted current state are stored, and the timer
    ''' restarts.
    ''' </summary>
    Public Sub showFailedMessage(ByVal onlineResponse As String)
        Dim errorDescription As String = ""
        Dim errorContent As String = ""
        Dim dc As Dictionary(Of String, Object)
        If onlineResponse.Contains("description") And onlineResponse.Contains("content") Then
            dc = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(onlineResponse)
            errorDescription = dc("description")
            errorContent = dc("content")
            Dim statusCode As String = dc("statusCode")
            If errorContent = "" Then
                errorContent = Nothing
            End If
            If errorDescription = "" Then
                errorDescription = Nothing
            End If
            If statusCode = "" Then
                statusCode = Nothing
            End If
            Dim actionTakn As String
            ' A strAction of "D" labels the message as a download; any other value labels it as an
            ' upload.
            If strAction = "D" Then
                actionTakn = "Downlod"
            Else
                actionTakn = "Upload"
            End If
            If Not statusCode Is Nothing And Not errorContent Is Nothing And Not errorDescription Is Nothing Then
                If statusCode.Contains("403") And errorContent.Contains("Unauthorized") Then
                    UpdateParams("Ž‰†…~")
                    stopTimer()
                    uMsgE(actionTakn & " failed." & vbNewLine & errorDescription)
                    ' The login dialog is shown only when no login form is already open, so an
                    ' open one is not shown a second time.
                    If Not Application.OpenForms.OfType(Of frmUserLogin).Any Then
                        frmUserLogin.txtPassword.Text = ""
                        frmUserLogin.ShowDialog()
                        frmUserLogin.BringToFront()
                    End If

                Else
                    uMsgE(actionTakn & " failed." & vbNewLine & errorDescription)
                End If
            Else

                UpdateParams("z†‰‰|z‹")
                UpdatePassword(Encrypt(isAuthenticatedUser))
                startTimer()
                ' Shows the first text available: the description, then the content, then the raw
                ' reply.
                If Not errorDescription Is Nothing Then
                    uMsgE(actionTakn & " failed." & vbNewLine & errorDescription)
                    Return
                ElseIf Not errorContent Is Nothing Then
                    uMsgE(actionTakn & " failed." & vbNewLine & errorContent)
                    Return
                Else
                    uMsgE(actionTakn & " failed." & vbNewLine & onlineResponse)
                    Return
                End If
            End If
        Else
            ' A reply without both keys is shown raw with an upload label, whatever strAction
            ' holds.
            uMsgE("Upload failed " & vbNewLine & onlineResponse)
        End If
    End Sub
    ''' <summary>
    ''' Keeps the first four and last four characters and puts six X between them, however many
    ''' characters are hidden, so a 30-character input becomes 14 characters. Inputs shorter than 30
    ''' characters throw ArgumentOutOfRangeException at the Substring(4, 26) call.
    ''' </summary>
    Public Function maskDigits(input As String)
        Dim firstDigits As String = input.Substring(0, 4)
        Dim lastDigits As String
        Dim inputLength As Integer = input.Length
        lastDigits = input.Substring(inputLength - 4, 4)
        Dim middleDigitsLength As Integer = input.Substring(4, 26).Count()
        Dim maskChars As String = New String("X"c, 6)
        Return firstDigits & maskChars & lastDigits
    End Function
End Module
