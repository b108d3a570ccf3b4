Option Explicit On
Option Strict On

''' <summary>
''' Helper class for MyApp
''' </summary>
''' <remarks></remarks>
Public Module General

    ''' <summary>
    ''' Compare all members of array
    ''' </summary>
    ''' <param name="FirstArray">First array to compare</param>
    ''' <param name="SecondArray">Second array for compare</param>
    ''' <remarks></remarks>
    Public Function CompareArrays(ByVal FirstArray() As Byte, ByVal SecondArray() As Byte) As Boolean
        ' Nothing on either side, or differing lengths, gives False. Two empty arrays compare
        ' equal.
        If Not (FirstArray Is Nothing OrElse SecondArray Is Nothing) AndAlso _
        (FirstArray.Length = SecondArray.Length) Then
            For i As Integer = 0 To FirstArray.Length - 1
                ' Returns at the first differing byte.
                If FirstArray(i) <> SecondArray(i) Then Return False
            Next
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Convert String to Byte Array
    ''' </summary>
    ''' <param name="Value">String value</param>
    ''' <returns>Byte array</returns>
    ''' <remarks></remarks>
    Public Function Str2Byte(ByVal Value As String) As Byte()
        Dim bytes() As Byte = CType(Array.CreateInstance(GetType(Byte), Value.Length), Byte())
        For i As Integer = 0 To Value.Length - 1
            ' Asc maps each character through the current ANSI code page, so the bytes depend on
            ' that code page.
            bytes(i) = CType(Asc(Value(i)), Byte)
        Next
        Return bytes
    End Function

    ''' <summary>
    ''' Convert Byte Array to String
    ''' </summary>
    ''' <param name="Value">Byte Array</param>
    ''' <returns>String value</returns>
    ''' <remarks></remarks>
    Public Function Byte2Str(ByVal Value() As Byte) As String
        Dim chars() As Char = CType(Array.CreateInstance(GetType(Char), Value.Length), Char())
        For i As Integer = 0 To Value.Length - 1
            ' Chr maps bytes from 128 to 255 through the current ANSI code page, mirroring
            ' Str2Byte.
            chars(i) = Chr(Value(i))
        Next
        Return New String(chars)
    End Function

    ''' <summary>
    ''' Str2Hex
    ''' </summary>
    ''' <param name="Value">String to convert in hexadecimal</param>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Public Function Str2Hex(ByVal Value As String) As String
        Dim nLen As Integer = Value.Length
        ' For an empty Value the upper bound is -1, so the result is an empty string.
        Dim [sByte](nLen - 1) As String
        For i As Integer = 1 To nLen
            ' Mid$ is 1-based, hence i - 1 for the array. Right("00" & ...) pads single digits:
            ' code 10 gives "A", then "0A".
            [sByte](i - 1) = Right("00" & Hex(Asc(Mid$(Value, i, 1))), 2)
        Next i
        Return String.Join("", [sByte])
    End Function

    ''' <summary>
    ''' Hex2Str
    ''' </summary>
    ''' <param name="Value">Hexadecimal String to convert in ansi string</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Hex2Str(ByVal Value As String) As String
        ' Two hex digits per character: a 6-digit Value gives bounds 0 to 2.
        Dim ret(CInt(Value.Length / 2 - 1)) As String
        For i As Integer = 0 To ret.Length - 1
            ' HexNumber accepts digits in either case. Chr maps the byte through the ANSI code
            ' page, as Str2Hex's Asc does.
            ret(i) = Chr(Byte.Parse(Value.Substring(i * 2, 2), Globalization.NumberStyles.HexNumber))
        Next
        Return String.Join("", ret)
    End Function

    ''' <summary>
    ''' Byte2Hex
    ''' </summary>
    ''' <param name="Value">Array of Byte to convert in Hexadecimal</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Byte2Hex(ByVal Value() As Byte) As String
        ' Nothing gives an empty string rather than an exception.
        If Value Is Nothing Then Return ""
        ' UBound of an empty array is -1, so an empty array gives an empty string.
        Dim ret(UBound(Value)) As String
        For i As Integer = 0 To UBound(Value)
            ' "X" drops leading zeros, so PadLeft keeps two digits per byte: 10 becomes "0A".
            ret(i) = Value(i).ToString("X").PadLeft(2, "0"c)
        Next
        Return String.Join("", ret)
    End Function

    ''' <summary>
    ''' Hex2Byte
    ''' </summary>
    ''' <param name="value">Hexadecimal string to convert</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Hex2Byte(ByVal value As String) As Byte()
        Dim HexValues As String = "0123456789ABCDEF"
        If value Is Nothing Then Return Nothing
        ' Two characters per byte: "0AFF" gives bounds 0 to 1.
        Dim Bx(CInt(value.Length / 2 - 1)) As Byte
        Dim iTemp As Integer
        For i As Integer = 0 To CInt(Len(value) / 2 - 1)
            ' InStr is 1-based, so subtracting 1 gives the digit value. CompareMethod.Text also
            ' matches lower case. For "3F": (4-1)*16 + (16-1) = 63.
            iTemp = (InStr(HexValues, Mid$(value, i * 2 + 1, 1), CompareMethod.Text) - 1) * 16 _
            + (InStr(HexValues, Mid$(value, i * 2 + 2, 1), CompareMethod.Text) - 1)
            Bx(i) = CByte(iTemp)
        Next
        Return Bx
    End Function

    ''' <summary>
    ''' Add Slash at the end of Path
    ''' </summary>
    ''' <param name="Path">Path</param>
    ''' <param name="Slash">Add a trailing '\' char</param>
    ''' <returns>Return a Path ending with '\' char</returns>
    ''' <remarks></remarks>
    Public Function SpellPath(ByVal Path As String, Optional ByVal Slash As Boolean = True) As String
        Dim PathSep As String
        If Slash Then PathSep = "\" Else PathSep = ""
        ' A blank Path is returned unchanged and untrimmed.
        If Path.Trim <> "" Then
            ' Paths ending in '\' or a drive colon such as "C:" are returned as given. Otherwise
            ' the trimmed path gets PathSep, so Slash = False only trims.
            If Not (Path.Trim.EndsWith("\") Or Path.Trim.EndsWith(":")) Then
                Return Path.Trim & PathSep
            End If
        End If
        Return Path
    End Function

    ''' <summary>
    ''' Get ErrorTxt
    ''' </summary>
    ''' <returns>Error description as string</returns>
    ''' <remarks></remarks>
    <Obsolete("Warning, using variable Err is obsolete, use Try - Catch block")> _
    Public Function GetErrorTxt() As String
        Dim msgErr As String
        ' Reads the global Err object, so it reports only after an error handled with On Error.
        ' Str puts a leading space before non-negative numbers.
        msgErr = "Error = " & Str(Err.Number) & " - Source = " & Err.Source & " - Descr = " & Err.Description
        Return msgErr
    End Function

    ''' <summary>
    ''' Append line of message to file
    ''' </summary>
    ''' <param name="fileName">File name and path</param>
    ''' <param name="message">Text to add to file</param>
    ''' <remarks></remarks>
    Public Sub FileAppend(ByVal fileName As String, ByVal message As String)
        ' True appends, and the file is created if it is absent. vbNewLine ends every message with
        ' CR LF.
        My.Computer.FileSystem.WriteAllText(fileName, message & vbNewLine, True)
    End Sub

    ''' <summary>
    ''' Replace a text into string
    ''' </summary>
    ''' <param name="StrData">String to manipulate</param>
    ''' <param name="strSearchIn">Text to search</param>
    ''' <param name="strReplace">Text for replace</param>
    ''' <returns>Manipulated string</returns>
    ''' <remarks></remarks>
    <Obsolete("Use String.replace method")> _
    Public Function ReplaceStr(ByVal StrData As String, ByVal strSearchIn As String, ByVal strReplace As String) As String
        Return StrData.Replace(strSearchIn, strReplace)
    End Function

    ''' <summary>
    ''' If specified, return a path from command line
    ''' </summary>
    ''' <param name="fileName">File name</param>
    ''' <returns>.INI file path and name</returns>
    ''' <remarks></remarks>
    Public Function LocateIni(ByVal fileName As String) As String
        Dim IniPath As String = ""
        Dim args() As String = Environment.GetCommandLineArgs()
        ' Skips element 0, the program path, so only the user arguments are searched.
        Dim cLine As String = String.Join(
            " ", args, 1, args.Length - 1)
        cLine = cLine.Trim()
        ' An explicit ini option wins. Otherwise the file in the application folder is used if
        ' present, and the bare name if not, which is then resolved against the current directory.
        If Not CommandProc(cLine, "ini", IniPath) Then
            If Dir(SpellPath(App.Path) & fileName) = "" Then
                IniPath = fileName
            Else
                IniPath = SpellPath(App.Path) & fileName
            End If
        End If
        Return IniPath
    End Function

    ''' <summary>
    ''' Read parameter command
    ''' </summary>
    ''' <param name="cmd">Command line</param>
    ''' <param name="opt">Parameter to find</param>
    ''' <param name="Param">Value of parameter to return</param>
    ''' <returns>Return True if parameter is found</returns>
    ''' <remarks></remarks>
    Public Function CommandProc(ByVal cmd As String, ByVal opt As String, ByRef Param As String) As Boolean
        Dim IsCmd As Boolean, Res As Boolean
        Dim Posizione, CurPos, PrevPos As Integer
        Dim ThisChar As String
        ' The appended space means the value scan below always meets a space after the last value.
        ' Param is cleared so that a miss returns an empty string.
        cmd = cmd.Trim & " "
        Param = ""
        PrevPos = 1
        Do
            IsCmd = False
            ' The search ignores case and starts at PrevPos, which moves past each rejected match,
            ' so the loop always advances.
            Posizione = InStr(PrevPos, cmd, opt, CompareMethod.Text)
            CurPos = Posizione - 1
            ' A match at the very start of cmd needs no prefix. Anywhere else it must follow a
            ' space, '/' or '-', or it is treated as part of another word and the search
            ' continues.
            If CurPos > 0 Then
                ThisChar = Mid$(cmd, CurPos, 1)
                If InStr(" /-", ThisChar) = 0 Then
                    PrevPos = Posizione + Len(opt)
                    IsCmd = True
                End If
            End If
            If Posizione = 0 Or IsCmd = True Then
                Res = False
            Else
                CurPos = Posizione + Len(opt)
                ThisChar = Mid$(cmd, CurPos, 1)
                ' Skips any run of spaces, ':' and '=', so "/ini=a.ini", "-ini:a.ini" and "ini
                ' a.ini" all give Param "a.ini".
                Do While InStr(" :=", ThisChar) > 0
                    CurPos = CurPos + 1
                    ThisChar = Mid$(cmd, CurPos, 1)
                    ' Mid$ past the end returns "", and InStr reports "" as found, so only this
                    ' test stops the loop at the end of cmd. An option with no value then returns
                    ' True with Param empty.
                    If ThisChar = "" Then
                        Res = True
                        Exit Do
                    End If
                Loop
                PrevPos = CurPos
                ' Nothing followed the option name, as in "/inifile", so it is a longer word and
                ' the search resumes after it.
                If PrevPos = Posizione + Len(opt) Then
                    IsCmd = True
                    Res = False
                Else
                    Res = True
                    ' The value ends at the first space, so it can never contain spaces.
                    Do While InStr(" ", ThisChar) <= 0
                        CurPos = CurPos + 1
                        ThisChar = Mid$(cmd, CurPos, 1)
                    Loop
                    Param = Mid(cmd, PrevPos, CurPos - PrevPos)
                End If
            End If
        Loop While IsCmd
        Return Res
    End Function

    ''' <summary>
    ''' Trap max/min value of Integer
    ''' </summary>
    ''' <param name="TrapValue">Integer to trap</param>
    ''' <param name="MinValue">Minimum admissible value</param>
    ''' <param name="MaxValue">Maximum admissible value</param>
    ''' <returns>Trapped value</returns>
    ''' <remarks></remarks>
    Public Function TrapInt(ByVal TrapValue As Integer, _
                            Optional ByVal MinValue As Integer = Integer.MinValue, _
                            Optional ByVal MaxValue As Integer = Integer.MaxValue) As Integer
        ' Min is applied before Max, so when MinValue > MaxValue the result is MinValue.
        ' TrapInt(15, 1, 12) gives 12.
        Return Math.Max(Math.Min(TrapValue, MaxValue), MinValue)
    End Function

    ''' <summary>
    ''' Trap max/min value of Long
    ''' </summary>
    ''' <param name="TrapValue">Long to trap</param>
    ''' <param name="MinValue">Minimum admissible value</param>
    ''' <param name="MaxValue">Maximum admissible value</param>
    ''' <returns>Trapped value</returns>
    ''' <remarks></remarks>
    Public Function TrapInt(ByVal TrapValue As Long, _
                            Optional ByVal MinValue As Long = Long.MinValue, _
                            Optional ByVal MaxValue As Long = Long.MaxValue) As Long
        Return Math.Max(Math.Min(TrapValue, MaxValue), MinValue)
    End Function

    ''' <summary>
    ''' Trap max/min value of Double
    ''' </summary>
    ''' <param name="TrapValue">Double to trap</param>
    ''' <param name="MinValue">Minimum admissible value</param>
    ''' <param name="MaxValue">Maximum admissible value</param>
    ''' <returns>Trapped value</returns>
    ''' <remarks></remarks>
    Public Function TrapInt(ByVal TrapValue As Double, _
                            Optional ByVal MinValue As Double = Double.MinValue, _
                            Optional ByVal MaxValue As Double = Double.MaxValue) As Double
        Return Math.Max(Math.Min(TrapValue, MaxValue), MinValue)
    End Function

    ''' <summary>
    ''' Retrieve computer name
    ''' </summary>
    ''' <returns>Computer name that run current program</returns>
    ''' <remarks></remarks>
    Public Function ComputerName() As String
        Return My.Computer.Name
    End Function

    ''' <summary>
    ''' Transform a string in an array using a character as separator
    ''' </summary>
    ''' <param name="SepChar">Character used as separator</param>
    ''' <param name="InString">String to transform</param>
    ''' <param name="OutArray">List of token extracted from string</param>
    ''' <param name="TextQualifier">Optional: Escape character</param>
    ''' <remarks>Ref. www.vbforums.com/archive/index.php/t-426133.html</remarks>
    Public Sub ParseStr(ByVal SepChar As String, ByVal InString As String, _
                         ByRef OutArray() As String, _
                         Optional ByVal TextQualifier As String = vbNullString, _
                         Optional ByVal SameCase As Boolean = False)
        Dim LastBegin As Integer
        Dim nPos As Integer
        Dim nArrayPos As Integer
        Dim inTxt As Boolean

        nPos = Len(InString)
        ' An empty InString leaves OutArray as it was passed in.
        If nPos = 0 Then Exit Sub

        ' An empty separator returns the whole string as a single element.
        If SepChar = vbNullString Then
            ReDim OutArray(0)
            OutArray(0) = InString
            Exit Sub
        End If

        'Count elements
        nArrayPos = 0
        LastBegin = 1
        inTxt = False

        ' The first pass only counts separators so the array can be sized once. n separators give
        ' n + 1 elements.
        While LastBegin <= nPos
            If TextQualifier <> vbNullString Then
                ' If we find we are entering or leaving a "Text Qualifier"
                ' Just make note of it with InText
                If Mid$(InString, LastBegin, Len(TextQualifier)) = TextQualifier Then
                    ' The qualifier only toggles inTxt and is not removed, so it stays in the
                    ' token text.
                    inTxt = Not (inTxt)
                End If
            End If
            ' SameCase = True makes the separator match regardless of case.
            If SameCase = False Then
                ' Check for a Separator Charchter to break on UNLESS we are inside
                ' A text qualifier....
                If Mid$(InString, LastBegin, Len(SepChar)) = SepChar And _
                    Not (inTxt) Then
                    ' We Found a delimiter and are not inside of
                    ' text qualifiers so just go to the next character
                    ' and start building on the next array element....
                    nArrayPos = nArrayPos + 1
                    ' A separator longer than one character is skipped as a whole.
                    LastBegin = LastBegin + Len(SepChar)
                Else
                    ' If all else fails, add the next character
                    ' to the current array element....
                    LastBegin = LastBegin + 1
                End If
            Else
                ' Check for a Separator Charchter to break on UNLESS we are inside
                ' A text qualifier....
                If UCase$(Mid$(InString, LastBegin, Len(SepChar))) = UCase$(SepChar) _
                    And Not (inTxt) Then
                    ' We Found a delimiter and are not inside of
                    ' text qualifiers so just go to the next character
                    ' and start building on the next array element....
                    nArrayPos = nArrayPos + 1
                    LastBegin = LastBegin + Len(SepChar)
                Else
                    ' If all else fails, add the next character
                    ' to the current array element....
                    LastBegin = LastBegin + 1
                End If
            End If
        End While

        ' ReDim without Preserve discards the previous content. Elements that receive no
        ' characters stay Nothing, so "a,,b" yields "a", Nothing, "b".
        ReDim OutArray(nArrayPos)
        nArrayPos = 0
        LastBegin = 1
        inTxt = False

        ' This pass must take exactly the same decisions as the counting pass, or nArrayPos could
        ' exceed the bound set by ReDim.
        While LastBegin <= nPos
            If TextQualifier <> vbNullString Then
                ' If we find we are entering or leaving a "Text Qualifier"
                ' Just make note of it with InText
                If Mid$(InString, LastBegin, Len(TextQualifier)) = TextQualifier Then
                    inTxt = Not (inTxt)
                End If
            End If
            If SameCase = False Then
                ' Check for a Separator Charchter to break on UNLESS we are inside
                ' A text qualifier....
                If Mid$(InString, LastBegin, Len(SepChar)) = SepChar And _
                    Not (inTxt) Then
                    ' We Found a delimiter and are not inside of
                    ' text qualifiers so just go to the next character
                    ' and start building on the next array element....
                    nArrayPos = nArrayPos + 1
                    LastBegin = LastBegin + Len(SepChar)
                Else
                    ' If all else fails, add the next character
                    ' to the current array element....
                    OutArray(nArrayPos) = (OutArray(nArrayPos) & Mid$(InString, LastBegin, 1))
                    LastBegin = LastBegin + 1
                End If
            Else
                ' Check for a Separator Charchter to break on UNLESS we are inside
                ' A text qualifier....
                If UCase$(Mid$(InString, LastBegin, Len(SepChar))) = UCase$(SepChar) _
                    And Not (inTxt) Then
                    ' We Found a delimiter and are not inside of
                    ' text qualifiers so just go to the next character
                    ' and start building on the next array element....
                    nArrayPos = nArrayPos + 1
                    LastBegin = LastBegin + Len(SepChar)
                Else
                    ' If all else fails, add the next character
                    ' to the current array element....
                    OutArray(nArrayPos) = (OutArray(nArrayPos) & Mid$(InString, LastBegin, 1))
                    LastBegin = LastBegin + 1
                End If
            End If
        End While

    End Sub

    ''' <summary>
    ''' DateFormat string value from 'fromFormat' to 'toFormat'
    ''' </summary>
    ''' <param name="dateValue"></param>
    ''' <param name="fromFormat"></param>
    ''' <param name="toFormat"></param>
    ''' <returns></returns>
    ''' <remarks>Reference www.vbforums.com/showthread.php?t=484726</remarks>
    Public Function DateFormat(ByVal dateValue As String, ByVal fromFormat As String, ByVal toFormat As String) As String
        Dim dateTmp As Date?
        ' Returns "" unless dateValue matches fromFormat exactly.
        dateTmp = DateCheck(dateValue, fromFormat)
        If dateTmp IsNot Nothing Then
            Return DateFormat(dateTmp, toFormat)
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' DateFormat string value from 'fromFormat' to 'toFormat'
    ''' </summary>
    ''' <param name="dateValue"></param>
    ''' <param name="toFormat"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DateFormat(ByVal dateValue? As Date, ByVal toFormat As String) As String
        Dim sTmp As String
        If dateValue IsNot Nothing Then
            sTmp = CType(dateValue, Date).ToString(toFormat)
            Return Format(sTmp)
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Check Date in specified format
    ''' </summary>
    ''' <param name="value"></param>
    ''' <param name="dateFormat"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DateCheck(ByVal value As String, ByVal dateFormat As String) As Date?
        Return DateCheck(value, {dateFormat})
    End Function

    ''' <summary>
    ''' Check Date in specified format. If no one format match, DateCheck return Nothing
    ''' </summary>
    ''' <param name="value"></param>
    ''' <param name="DateFormat"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DateCheck(ByVal value As String, ByVal DateFormat As String()) As Date?
        Dim ret As Date
        ' Invariant culture and exact matching: value must fit one of the formats completely, so a
        ' single-digit day does not fit "dd".
        If Date.TryParseExact(value, DateFormat, Globalization.DateTimeFormatInfo.InvariantInfo, Globalization.DateTimeStyles.None, ret) Then
            Return ret
        Else
            ' In a Date? function this is a Date? with no value, not Date.MinValue.
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Generate a random password
    ''' </summary>
    ''' <param name="Length">Password length</param>
    ''' <param name="complexity">Password complexity</param>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Public Function PasswordBuilder(ByVal Length As Integer, ByVal complexity As Integer) As String
        ' Clamped to 1..4, so complexity > 0 is always true. Level 1 gives upper case only, 2 adds
        ' lower case, 3 adds digits, 4 adds symbols.
        complexity = Math.Min(4, Math.Max(1, complexity))
        Return PasswordBuilder(Length, _
                                complexity > 0, _
                                complexity > 1, _
                                complexity > 2, _
                                complexity = 4)
    End Function

    ''' <summary>
    ''' Generate a random password with a minimum count of numbers and a custom group of symbols
    ''' </summary>
    ''' <param name="minimunRequiredNumbers"></param>
    ''' <param name="length"></param>
    ''' <param name="upperCase"></param>
    ''' <param name="lowerCase"></param>
    ''' <param name="numbers"></param>
    ''' <param name="symbolsGroup"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function PasswordBuilder(ByVal minimunRequiredNumbers As Short, ByVal length As Integer, ByVal upperCase As Boolean, ByVal lowerCase As Boolean, ByVal numbers As Boolean, ByVal symbolsGroup As String) As String

        Dim lettersLower As Integer
        Dim lettersNumber As Integer
        Dim lettersSymb As Integer
        Dim lettersUpper As Integer
        Dim newPassw As String = String.Empty
        Dim randChar As String
        Dim totLetters As String = String.Empty
        Dim allLetters As String

        If lowerCase Then
            lettersLower = 1
            totLetters = totLetters & "L"
        End If

        If upperCase Then
            lettersUpper = 1
            totLetters = totLetters & "U"
        End If

        If numbers Then
            lettersNumber = 1
            totLetters = totLetters & "N"
        End If

        If symbolsGroup IsNot Nothing AndAlso symbolsGroup.Length > 0 Then
            lettersSymb = 1
            totLetters = totLetters & "S"
        End If

        ' Snapshot of every enabled class, restored once all quotas are used up.
        allLetters = totLetters

        ' Quotas are drawn in order: digits first, then lower, upper and symbols. Each bound
        ' leaves one place for every class still at 1, so the quotas never sum past length. For
        ' example, with length 10 and four classes the digits get 1 to 7; if 3 are drawn, lower
        ' case gets 1 to 5.
        If numbers Then lettersNumber = GetRndInt(minimunRequiredNumbers, length - lettersLower - lettersUpper - lettersNumber - lettersSymb + 1)

        If lowerCase Then lettersLower = GetRndInt(1, length - lettersLower - lettersUpper - lettersNumber - lettersSymb + 1)

        If upperCase Then lettersUpper = GetRndInt(1, length - lettersLower - lettersUpper - lettersNumber - lettersSymb + 1)

        If symbolsGroup IsNot Nothing AndAlso symbolsGroup.Length > 0 Then lettersSymb = GetRndInt(1, length - lettersLower - lettersUpper - lettersNumber - lettersSymb + 1)

        For i As Integer = 1 To length
            ' After every quota reaches zero the counts go negative and never hit zero again, so
            ' the remaining characters come from any enabled class.
            If totLetters.Length = 0 Then totLetters = allLetters
            randChar = totLetters.Substring(GetRndInt(0, totLetters.Length - 1), 1)
            Select Case randChar
                Case "U"
                    newPassw = newPassw & ChooseChar("ABCDEFGHIJKLMNOPQRSTUVWXYZ")
                    lettersUpper = lettersUpper - 1
                    If lettersUpper = 0 Then totLetters = totLetters.Replace("U", "")
                Case "L"
                    newPassw = newPassw & ChooseChar("abcdefghijklmnopqrstuvwxyz")
                    lettersLower = lettersLower - 1
                    If lettersLower = 0 Then totLetters = totLetters.Replace("L", "")
                Case "N"
                    newPassw = newPassw & ChooseChar("0123456789")
                    lettersNumber = lettersNumber - 1
                    If lettersNumber = 0 Then totLetters = totLetters.Replace("N", "")
                Case "S"
                    newPassw = newPassw & ChooseChar(symbolsGroup)
                    lettersSymb = lettersSymb - 1
                    If lettersSymb = 0 Then totLetters = totLetters.Replace("S", "")
            End Select
        Next
        Return newPassw
    End Function

    ''' <summary>
    ''' Generate random password of specified length
    ''' </summary>
    ''' <param name="length">Password length</param>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Public Function PasswordBuilder(ByVal length As Integer, ByVal upperCase As Boolean, ByVal lowerCase As Boolean, ByVal numbers As Boolean, ByVal symbols As Boolean) As String
        Dim lettersLower As Integer
        Dim lettersNumber As Integer
        Dim lettersSymb As Integer
        Dim lettersUpper As Integer
        Dim newPassw As String = String.Empty
        Dim randChar As String
        Dim totLetters As String = String.Empty
        Dim allLetters As String

        If lowerCase Then
            lettersLower = 1
            totLetters = totLetters & "L"
        End If

        If upperCase Then
            lettersUpper = 1
            totLetters = totLetters & "U"
        End If

        If numbers Then
            lettersNumber = 1
            totLetters = totLetters & "N"
        End If

        If symbols Then
            lettersSymb = 1
            totLetters = totLetters & "S"
        End If

        allLetters = totLetters

        ' Digits are drawn first from 1 to length minus one place for each other class. Every
        ' enabled class gets at least one character when length is at least the number of enabled
        ' classes.
        If numbers Then lettersNumber = GetRndInt(1, length - lettersLower - lettersUpper - lettersNumber - lettersSymb + 1)

        If lowerCase Then lettersLower = GetRndInt(1, length - lettersLower - lettersUpper - lettersNumber - lettersSymb + 1)

        If upperCase Then lettersUpper = GetRndInt(1, length - lettersLower - lettersUpper - lettersNumber - lettersSymb + 1)

        If symbols Then lettersSymb = GetRndInt(1, length - lettersLower - lettersUpper - lettersNumber - lettersSymb + 1)

        For i As Integer = 1 To length
            ' Once all quotas are spent the pool is refilled. The counts are then negative and
            ' never remove a letter again, so the rest is spread over all enabled classes.
            If totLetters.Length = 0 Then totLetters = allLetters
            randChar = totLetters.Substring(GetRndInt(0, totLetters.Length - 1), 1)
            Select Case randChar
                Case "U"
                    newPassw = newPassw & ChooseChar("ABCDEFGHIJKLMNOPQRSTUVWXYZ")
                    lettersUpper = lettersUpper - 1
                    If lettersUpper = 0 Then totLetters = totLetters.Replace("U", "")
                Case "L"
                    newPassw = newPassw & ChooseChar("abcdefghijklmnopqrstuvwxyz")
                    lettersLower = lettersLower - 1
                    If lettersLower = 0 Then totLetters = totLetters.Replace("L", "")
                Case "N"
                    newPassw = newPassw & ChooseChar("0123456789")
                    lettersNumber = lettersNumber - 1
                    If lettersNumber = 0 Then totLetters = totLetters.Replace("N", "")
                Case "S"
                    newPassw = newPassw & ChooseChar("!#$%&/()|{}")
                    lettersSymb = lettersSymb - 1
                    If lettersSymb = 0 Then totLetters = totLetters.Replace("S", "")
            End Select
        Next
        Return newPassw
    End Function

    ''' <summary>
    ''' Choose, in random mode, a character into groups passed by argument
    ''' </summary>
    ''' <param name="Chars">String with a list of character</param>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Private Function ChooseChar(ByVal Chars As String) As String
        ' SecureRnd is below 1, so the index runs from 0 to Chars.Length - 1.
        Return Chars.Substring(CInt(Int(Chars.Length * SecureRnd())), 1)
    End Function

    ''' <summary>
    ''' Generate an integer in the specified range
    ''' </summary>
    ''' <param name="Min">Minimum range</param>
    ''' <param name="Max">Maximum range</param>
    ''' <returns>Integer</returns>
    ''' <remarks></remarks>
    Private Function GetRndInt(ByVal Min As Integer, ByVal Max As Integer) As Integer
        ' Flooring (Max - Min + 1) * [0, 1) + Min gives an inclusive range, e.g. Min 1 and Max 7
        ' yield 1 to 7.
        Return CType(Int((Max - Min + 1) * SecureRnd() + Min), Integer)
    End Function

    ''' <summary>
    ''' Return a random number from a cryptographic source, greater or equal to 0 and less than 1
    ''' </summary>
    ''' <returns>Double</returns>
    ''' <remarks></remarks>
    Private Function SecureRnd() As Double
        Dim buffer(7) As Byte
        Using rng As New Security.Cryptography.RNGCryptoServiceProvider()
            rng.GetBytes(buffer)
        End Using
        ' Keeps the top 53 bits of a random 64-bit value and divides by 2^53. The result lies in
        ' [0, 1) and every value is exactly representable as a Double.
        Return (BitConverter.ToUInt64(buffer, 0) >> 11) / 9007199254740992.0
    End Function

    ''' <summary>
    ''' Center a form in the primary screen
    ''' </summary>
    ''' <param name="MyForm">Form to center</param>
    ''' <param name="Container">Container Control</param>
    ''' <remarks></remarks>
    Public Sub CenterForm(ByRef MyForm As Form, _
                          Optional ByVal Container As Object = Nothing)
        Dim LX, LY, Left, Top As Integer
        ' WorkingArea excludes the taskbar. Only the primary screen is used, whatever Container
        ' holds.
        Dim sL As Rectangle = Screen.PrimaryScreen.WorkingArea
        Left = sL.Left : Top = sL.Top
        LX = sL.Right - sL.Left
        LY = sL.Bottom - sL.Top
        ' Clamping at 0 keeps a form larger than the working area from starting off the left or
        ' top edge.
        MyForm.Left = rentevan.General.TrapInt(Left + ((LX - MyForm.Width) \ 2), 0)
        MyForm.Top = rentevan.General.TrapInt(Top + ((LY - MyForm.Height) \ 2), 0)
    End Sub

    ''' <summary>
    ''' Mask string with specific 'filter char'
    ''' </summary>
    ''' <param name="Value"></param>
    ''' <param name="Mask"></param>
    ''' <param name="MaskChar"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function MaskStr(ByVal Value As String, _
                             ByVal Mask As String, _
                             ByVal MaskChar As String) As String
        Dim i As Integer
        MaskStr = ""
        ' Padding to the mask length lets Substring read every mask position. A shorter Value
        ' yields spaces there.
        Value = Value.PadRight(Mask.Length)
        If Value <> "" Then
            If Mask <> "" Then
                If MaskChar <> "" Then
                    For i = 1 To Mask.Length
                        ' Keeps Value's character where Mask holds MaskChar and a space elsewhere.
                        ' Value "AB-CD", Mask "xx-yy" and MaskChar "x" give "AB   ".
                        If Mask.Substring(i - 1, 1) = MaskChar Then
                            MaskStr = MaskStr & Value.Substring(i - 1, 1)
                        Else
                            MaskStr = MaskStr & " "
                        End If
                    Next i
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Create external object
    ''' </summary>
    ''' <param name="ProgId">Name of ComObject to instantiate on remote server</param>
    ''' <param name="ServerName">Server name</param>
    ''' <returns>Object</returns>
    ''' <remarks>ATTENTION TO ACTIVATE DCOM (dcomcnfg)</remarks>
    Public Function CreateObjectX(ByVal ProgId As String, _
                                        Optional ByVal ServerName As String = Nothing) As Object
        Try
            If ServerName Is Nothing Then
                Return CreateObject(ProgId)
            Else
                ' With a server name the object is created on that machine through DCOM.
                Return CreateObject(ProgId, ServerName)
            End If
        Catch ex As Exception
            ' The message is prefixed with ProgId, and the original exception is kept as
            ' InnerException.
            Throw New Exception("(" & ProgId & ") - " & ex.Message, ex)
        End Try
    End Function

    ''' <summary>
    ''' Check a valid DateTime
    ''' </summary>
    ''' <param name="Value">Value to check if is valid DateTime</param>
    ''' <param name="DateFormat">Specify format of 'Value' parameter</param>
    ''' <returns>DBNull.Value or Date variable</returns>
    ''' <remarks></remarks>
    Public Function Checkdate(ByVal Value As String, _
                              ByVal DateFormat As String) As Object
        Dim ret As Object
        Dim aD As Boolean, dd, mm, yy As Integer
        Dim stm As String
        ' MaskStr keeps only the characters under the 'd' positions. The format is lowercased
        ' because MaskStr compares case-sensitively. Val gives 0 when there are no digits, and the
        ' range checks below then reject it.
        dd = CInt(Val(Trim$(MaskStr(Value, LCase(DateFormat), "d"))))
        mm = CInt(Val(Trim$(MaskStr(Value, LCase(DateFormat), "m"))))
        stm = Trim$(MaskStr(Value, LCase(DateFormat), "y"))
        ' Short years are completed by century: above 30 go to 1900, otherwise to 2000. "95" gives
        ' 1995, "07" gives 2007, "5" gives 2005, and an empty year part gives 2000.
        If Len(stm) < 4 Then
            If Val(stm) > 30 Then
                yy = CInt(Val(Left$("1900", 4 - Len(stm)) & stm))
            Else
                yy = CInt(Val(Left$("2000", 4 - Len(stm)) & stm))
            End If
        Else
            yy = CInt(Val(stm))
        End If
        aD = False
        ' TrapInt returns its input unchanged only when it is within range, so each of these
        ' comparisons is a range check.
        If yy = TrapInt(yy, 1800, 2200) Then
            If mm = TrapInt(mm, 1, 12) Then
                If dd = TrapInt(dd, 1, 31) Then
                    ' DateSerial rolls an impossible day into the next month, so reading the day
                    ' back rejects it, including a leap day in a non-leap year.
                    If dd = DateSerial(yy, mm, dd).Day Then
                        aD = True
                    End If
                End If
            End If
        End If
        ' Every format position that is not d, m or y must hold the same character in Value,
        ' ignoring case, so the separators are checked position by position.
        For x As Integer = 1 To Len(DateFormat)
            If LCase(Mid(DateFormat, x, 1)) <> "d" And LCase(Mid(DateFormat, x, 1)) <> "m" _
                        And LCase(Mid(DateFormat, x, 1)) <> "y" Then
                If LCase(Mid(DateFormat, x, 1)) <> LCase(Mid(Value, x, 1)) Then
                    aD = False

                End If
            End If
        Next
        If aD = True Then
            ret = DateSerial(yy, mm, dd)
        Else
            ' Failure returns DBNull.Value, not Nothing.
            ret = System.DBNull.Value
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Add an ellipsis at the end of text, if missing
    ''' </summary>
    ''' <param name="Text">Text to validate</param>
    ''' <returns>Text modified or not </returns>
    ''' <remarks></remarks>
    Public Function ElipsisText(ByVal Text As String) As String
        ' Nothing is returned as Nothing, and text already ending in three dots is not extended.
        If Text IsNot Nothing AndAlso Not Text.EndsWith("...") Then
            Return String.Concat(Text, "...")
        Else
            Return Text
        End If
    End Function

    ''' <summary>
    ''' Open a file using shell execution
    ''' </summary>
    ''' <param name="fileName">fileName as String</param>
    ''' <remarks></remarks>
    Public Sub ExecuteShell(ByVal fileName As String)

        ' On .NET Framework this overload uses the shell, so a document opens in its associated
        ' program.
        Process.Start(fileName)

    End Sub


End Module
