' Turns the deductee entries of one challan in MdlMain.DeducteeC5 into delimited "DD" text lines,
' one per entry. Each line takes the next value of the shared counter mdlData.iLineCount, so the
' line numbers depend on how many lines earlier calls produced. Each field is stored in the shared
' DD record and also appended to the line, so DD holds the last emitted entry after the call.
' xplaceHidetxt strips tab, line-feed and carriage-return characters from each finished line
' before its newline is added.
Imports ExcelTestVB.UtilityFunction

Imports WebtelDownload.Ext
Imports WebtelDownload.Ext.mdlConstants
Imports RegistrationCommn
Imports System.Text
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.Utils
Imports WebtelPostActivity


Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds one deductee line for each DeducteeC5 entry whose challan serial equals ChallanNo. No
    ''' match gives an empty string, and any exception is passed on to the caller.
    ''' </summary>
    Private Function CreateDeducteeDetailC5_Old(ByVal ChallanNo As Double, ByVal RecordNumber As Double) As String
        Dim result As String = Nothing
        Dim line As String
        Dim builder As New StringBuilder()
        Dim fso As New Scripting.FileSystemObject
        Try
            Dim index As Double
            ' The index is a Double but is converted with CInt for every array access. The loop
            ' scans the whole first dimension, so matching entries need not be contiguous.
            For index = 0 To UBound(MdlMain.DeducteeC5, 1)
                ' ChallanSerialNo is converted with CDbl, so "3" and "3.0" both match ChallanNo 3.
                ' Text that cannot be converted raises an exception, which reaches the caller.
                If CDbl(MdlMain.DeducteeC5(CInt(index)).ChallanSerialNo) = ChallanNo Then
                    line = ""
                    ' The counter is shared across calls and is never reset here. If it is 10 on
                    ' entry and two entries match, the lines are numbered 11 and 12, and the
                    ' counter is left at 12.
                    mdlData.iLineCount += 1
                    DD.D1 = CStr(mdlData.iLineCount)
                    line = line + DD.D1 + AddDelimiter()
                    DD.D2 = "DD"
                    line = line + DD.D2 + AddDelimiter()
                    DD.D3 = CStr(CountBatchNumber)
                    line = line + DD.D3 + AddDelimiter()
                    DD.D4 = CStr(RecordNumber)
                    line = line + DD.D4 + AddDelimiter()
                    ' The deductee's own serial number goes into the fifth field. The PAN in the
                    ' tenth field is forced to upper case.
                    DD.D5 = MdlMain.DeducteeC5(CInt(index)).SerialNo
                    line = line + DD.D5 + AddDelimiter()
                    DD.D6 = ""
                    line = line + DD.D6 + AddDelimiter()
                    DD.D7 = ""
                    line = line + DD.D7 + AddDelimiter()
                    DD.D8 = ""
                    line = line + DD.D8 + AddDelimiter()
                    DD.D9 = ""
                    line = line + DD.D9 + AddDelimiter()
                    DD.D10 = UCase(MdlMain.DeducteeC5(CInt(index)).PermanentAccountNumber)
                    line = line + DD.D10 + AddDelimiter()
                    DD.D11 = ""
                    line = line + DD.D11 + AddDelimiter()
                    DD.D12 = ""
                    line = line + DD.D12 + AddDelimiter()
                    DD.D13 = ""
                    line = line + DD.D13 + AddDelimiter()
                    DD.D14 = ""
                    line = line + DD.D14 + AddDelimiter()
                    DD.D15 = ""
                    line = line + DD.D15 + AddDelimiter()
                    DD.D16 = ""
                    line = line + DD.D16 + AddDelimiter()
                    DD.D17 = ""
                    line = line + DD.D17 + AddDelimiter()
                    ' Val reads the leading numeric part of the text, so non-numeric text becomes
                    ' 0 and formats as "0.00". FormatNumber then gives two decimals, a leading
                    ' zero, no parentheses and no digit grouping, so "1234.5" becomes "1234.50".
                    DD.D18 = FormatNumber(Val(MdlMain.DeducteeC5(CInt(index)).LastTotalTaxDeducted), 2, TriState.True, TriState.False, TriState.False)
                    line = line + DD.D18 + AddDelimiter()
                    DD.D19 = ""
                    line = line + DD.D19 + AddDelimiter()
                    DD.D20 = FormatNumber(Val(MdlMain.DeducteeC5(CInt(index)).LasttotalTaxDeposited), 2, TriState.True, TriState.False, TriState.False)
                    line = line + DD.D20 + AddDelimiter()
                    DD.D21 = ""
                    line = line + DD.D21 + AddDelimiter()
                    DD.D22 = ""
                    line = line + DD.D22 + AddDelimiter()
                    DD.D23 = ""
                    line = line + DD.D23 + AddDelimiter()
                    DD.D24 = ""
                    line = line + DD.D24 + AddDelimiter()
                    DD.D25 = ""
                    line = line + DD.D25 + AddDelimiter()
                    DD.D26 = ""
                    line = line + DD.D26 + AddDelimiter()
                    DD.D27 = ""
                    line = line + DD.D27 + AddDelimiter()
                    DD.D28 = ""
                    line = line + DD.D28 + AddDelimiter()
                    DD.D29 = ""
                    line = line + DD.D29 + AddDelimiter()
                    DD.D30 = ""
                    line = line + DD.D30 + AddDelimiter()
                    DD.D31 = ""
                    line = line + DD.D31 + AddDelimiter()
                    DD.D32 = ""
                    line = line + DD.D32 + AddDelimiter()
                    ' From here on, each field stores its delimiter inside its own value instead
                    ' of having it appended separately. Either way, all 47 fields are followed by
                    ' one delimiter, so the line ends with a delimiter.
                    DD.D33 = "" & AddDelimiter()
                    DD.D34 = "" & AddDelimiter()
                    DD.D35 = "" & AddDelimiter()
                    DD.D36 = "" & AddDelimiter()
                    DD.D37 = "" & AddDelimiter()
                    DD.D38 = "" & AddDelimiter()
                    DD.D39 = "" & AddDelimiter()
                    DD.D40 = "" & AddDelimiter()
                    DD.D41 = "" & AddDelimiter()
                    DD.D42 = "" & AddDelimiter()
                    DD.D43 = "" & AddDelimiter()
                    DD.D44 = "" & AddDelimiter()
                    DD.D45 = "" & AddDelimiter()
                    DD.D46 = "" & AddDelimiter()
                    DD.D47 = "" & AddDelimiter()
                    ' Tabs, CR and LF are removed from the whole joined line, so a stray control
                    ' character in any source value cannot split or shift the record.
                    ' Environment.NewLine is added after the cleanup so that it survives.
                    line = xplaceHidetxt(line + DD.D33 + DD.D34 + DD.D35 + DD.D36 + DD.D37 + DD.D38 + DD.D39 + DD.D40 + DD.D41 + DD.D42 + DD.D43 + DD.D44 + DD.D45 + DD.D46 + DD.D47) + Environment.NewLine
                    builder.Append(line)
                End If
            Next
            ' With no matching entries the builder is empty and the result is an empty string.
            result = builder.ToString()
        Catch ex As Exception
            Throw
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Removes every tab (9), line feed (10) and carriage return (13) and leaves the rest
    ''' unchanged. For example, "A" &amp; vbTab &amp; "B" &amp; vbCrLf becomes "AB".
    ''' </summary>
    Public Function xplaceHidetxt(ByVal WhatStr As String) As String


        Dim NewString As String
        NewString = Replace(WhatStr, Chr(9), "")
        NewString = Replace(NewString, Chr(10), "")
        NewString = Replace(NewString, Chr(13), "")

        xplaceHidetxt = NewString
        Return xplaceHidetxt
    End Function


    Private Function dateformatstring(d As String) As String
        d = "5/7/2019"
        Return Nothing
    End Function
End Class
