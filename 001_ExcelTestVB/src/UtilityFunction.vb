''' <summary>
''' Helpers of the text-file writers and the checks: the field delimiter, null-safe conversions,
''' the log and the format rules of PAN, TAN, e-mail and dates.
''' </summary>
Public Module UtilityFunction

    ''' <summary>The field delimiter of the statement text file.</summary>
    Public Function AddDelimiter() As String
        Return "^"
    End Function

    Public Function DBNullToStr(ByVal value As Object) As String
        If value Is Nothing OrElse IsDBNull(value) Then Return ""
        Return value.ToString()
    End Function

    Public Function DBNullTodouble(ByVal value As Object) As Double
        If value Is Nothing OrElse IsDBNull(value) Then Return 0
        Dim d As Double
        If Double.TryParse(value.ToString().Trim(), Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, d) Then Return d
        Return Val(value.ToString())
    End Function

    Public Function DBNullTodecimal(ByVal value As Object) As Decimal
        Return CDec(DBNullTodouble(value))
    End Function

    ''' <summary>Appends a dated line to a log file; a relative name is taken beside the program.</summary>
    Public Sub WriteErrorLog(ByVal message As String, ByVal logFile As String)
        Try
            Dim path As String = logFile
            If Not IO.Path.IsPathRooted(path) OrElse path.StartsWith("\") Then path = Application.StartupPath & "\" & logFile.TrimStart("\"c)
            IO.File.AppendAllText(path, Now.ToString("dd/MM/yyyy HH:mm:ss") & " " & message & vbCrLf)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>Logs a step or an exception of a job to Log.txt.</summary>
    Public Sub CreateLog(ByVal message As Object, ByVal source As String, ByVal method As String)
        Dim text As String = If(TypeOf message Is Exception, DirectCast(message, Exception).ToString(), DBNullToStr(message))
        WriteErrorLog(source & " | " & method & " | " & text, "\Log.txt")
    End Sub

    ''' <summary>Drops the characters the statement file cannot carry (the delimiter, quotes, tabs, line breaks).</summary>
    Public Function ReplaceSplChr(ByVal value As Object) As String
        Dim s As String = DBNullToStr(value)
        For Each ch As String In {"^", """", "'", vbTab, vbCr, vbLf}
            s = s.Replace(ch, If(ch = vbTab OrElse ch = vbCr OrElse ch = vbLf, " ", ""))
        Next
        Return s.Trim()
    End Function

    ''' <summary>Like xplace, for names: the special characters go, the given text is replaced.</summary>
    Public Function xplaceName(ByVal value As Object) As String
        Return ReplaceSplChr(value)
    End Function

    ''' <summary>A PAN (AAAAA9999A), or one of the placeholders the checks accept for a party without one.</summary>
    Public Function IsValidPAN(ByVal pan As Object) As Boolean
        Return Text.RegularExpressions.Regex.IsMatch(DBNullToStr(pan).Trim(), "^([A-Z]{5}[0-9]{4}[A-Z]|PANNOTAVBL|PANINVALID|PANAPPLIED)$")
    End Function

    Public Function IsValidTAN(ByVal tan As Object) As Boolean
        Return Text.RegularExpressions.Regex.IsMatch(DBNullToStr(tan).Trim().ToUpper(), "^[A-Z]{4}[0-9]{5}[A-Z]$")
    End Function

    Public Function IsValidEmail(ByVal mail As Object) As Boolean
        Return Text.RegularExpressions.Regex.IsMatch(DBNullToStr(mail).Trim(), "^[^@\s]+@[^@\s]+\.[^@\s]+$")
    End Function

    ''' <summary>A date as the sheets show it: dd/MM/yyyy.</summary>
    Public Function IsValidDate(ByVal value As Object) As Boolean
        Dim d As Date
        Return Date.TryParseExact(DBNullToStr(value).Trim(), {"dd/MM/yyyy", "d/M/yyyy"}, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, d)
    End Function

    ''' <summary>The deductor category code (A, S, D, E, G, H, L, N, K, M, P, T, J, B, Q, F) of a category text or code.</summary>
    Public Function GetCompTypeCode(ByVal deductorType As Object) As String
        Dim s As String = DBNullToStr(deductorType).Trim().ToUpper()
        If s.Length = 1 Then Return s
        Dim names(,) As String = {{"CENTRAL GOVERNMENT", "A"}, {"STATE GOVERNMENT", "S"}, {"STATUTORY BODY (CENTRAL GOVT.)", "D"},
            {"STATUTORY BODY (STATE GOVT.)", "E"}, {"AUTONOMOUS BODY (CENTRAL GOVT.)", "G"}, {"AUTONOMOUS BODY (STATE GOVT.)", "H"},
            {"LOCAL AUTHORITY (CENTRAL GOVT.)", "L"}, {"LOCAL AUTHORITY (STATE GOVT.)", "N"}, {"COMPANY", "K"},
            {"BRANCH / DIVISION OF COMPANY", "M"}, {"ASSOCIATION OF PERSON (AOP)", "P"}, {"ASSOCIATION OF PERSON (TRUST)", "T"},
            {"ARTIFICIAL JURIDICAL PERSON", "J"}, {"BODY OF INDIVIDUALS", "B"}, {"INDIVIDUAL/HUF", "Q"}, {"FIRM", "F"}}
        For i As Integer = 0 To names.GetUpperBound(0)
            If s = names(i, 0) Then Return names(i, 1)
        Next
        Return s
    End Function

End Module
