' Turns one employee's salary deduction amounts into delimiter-separated text lines, one line for
' each amount greater than zero. There are two kinds of line: "S16" lines for the 16(ii), 16(iii)
' and 16(ia) amounts, and "C6A" lines for 80CCE, 80CCF and other deductions. The S16 lines can be
' built from a DataRow or from the SalaryInf entry at an index. Each method continues the running
' line number it is given and stores the last number used in the shared field salaryiLineCount, so
' the caller can continue numbering from there. The year field AccYear and the
' Whether_Opting_Taxtion value decide whether an S16 amount is printed or left blank.
Imports WatiN.Core
Imports System.Text
Imports BrasatiaDownload

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds the S16 lines from DR1 and returns them joined, each ending in a newline, or an empty
    ''' string when no amount is positive. For example, with iLineno 10, 16(ii) at 50000, 16(iii) at
    ''' 0 and 16(ia) at 50000, it emits lines numbered 11 and 12 with entry numbers 1 and 2.
    ''' </summary>
    Private Function set16Details_DT(ByVal iLineno As Double, ByVal BH3 As String, ByVal SD4 As String, ByVal savewhere As String, ByRef DR1 As DataRow) As String
        ' A runtime error does not abort the method; the failing statement is skipped and
        ' execution continues, so a bad field can leave a partial or stale value in a line.
        On Error Resume Next
        Dim FSO As New Scripting.FileSystemObject
        Dim Seq As Object
        Dim Form As Object
        Dim Bsrcode As Object
        Dim DDOTAN As Object
        Dim DEDUCTEETYP As Object
        Dim SIC As Object
        Dim DEDUCTEE_CD As Object
        Dim TOTAL As Object

        Dim sb As New StringBuilder

        Dim iseq As Double

        ' The entry number restarts at 1 on every call, while the line number continues from the
        ' caller's iLineno.
        iseq = 1

        ' Prefixing "" turns a DBNull field into an empty string, and Val of that is 0, so a
        ' missing amount produces no line. Zero and negative amounts are skipped too.
        If Val("" & DR1("Deduction16ii")) > 0 Then
            ' The counter is incremented before use, so the first line gets iLineno + 1.
            iLineno = iLineno + 1
            Seq = iLineno & UtilityFunction.AddDelimiter()
            Form = "S16" & UtilityFunction.AddDelimiter()
            Bsrcode = "" & BH3 & UtilityFunction.AddDelimiter()
            ' SD4 is inserted exactly as given, with no delimiter appended here.
            DDOTAN = SD4
            DEDUCTEETYP = iseq & UtilityFunction.AddDelimiter()
            DEDUCTEE_CD = "16(ii)" & UtilityFunction.AddDelimiter()


            ' From year 2020 on, the tax election can blank the amount; before 2020 the amount is
            ' always printed.
            If AccYear >= 2020 Then

                ' The amount is blanked for "NO" from 2023 on and for "YES" from 2020 to 2022. For
                ' example, AccYear 2021 with "YES" gives a blank, while AccYear 2023 with "YES"
                ' prints the amount. Either way one delimiter is written, so the field count stays
                ' the same.
                If "" & DR1("Whether_Opting_Taxtion").Trim().ToUpper() = "NO" And AccYear >= 2023 Then
                    SIC = UtilityFunction.AddDelimiter() & ""
                ElseIf "" & DR1("Whether_Opting_Taxtion").Trim().ToUpper() = "YES" And AccYear >= 2020 And AccYear <= 2022 Then
                    SIC = UtilityFunction.AddDelimiter() & ""
                Else
                    ' Formats to two decimals, with a leading zero, no parentheses and no digit
                    ' grouping. For example, 50000 becomes "50000.00".
                    SIC = FormatNumber(CStr(Val("" & DR1("Deduction16ii"))), 2, TriState.True, TriState.False, TriState.False) & UtilityFunction.AddDelimiter()
                End If
            Else
                SIC = FormatNumber(CStr(Val("" & DR1("Deduction16ii"))), 2, TriState.True, TriState.False, TriState.False) & UtilityFunction.AddDelimiter()
            End If

            ' No total field follows, so the line ends at the delimiter after the amount.
            TOTAL = ""
            sb.Append(Seq & Form & Bsrcode & DDOTAN & DEDUCTEETYP & DEDUCTEE_CD & SIC & TOTAL & Environment.NewLine)
            ' Advancing the entry number gives the next emitted line the next entry, even when an
            ' earlier amount was skipped.
            iseq = iseq + 1
        End If

        If Val("" & DR1("Deduction16iii")) > 0 Then
            iLineno = iLineno + 1
            Seq = iLineno & UtilityFunction.AddDelimiter()
            Form = "S16" & UtilityFunction.AddDelimiter()
            Bsrcode = "" & BH3 & UtilityFunction.AddDelimiter()
            DDOTAN = SD4
            DEDUCTEETYP = iseq & UtilityFunction.AddDelimiter()
            DEDUCTEE_CD = "16(iii)" & UtilityFunction.AddDelimiter()


            If AccYear >= 2020 Then

                If "" & DR1("Whether_Opting_Taxtion").Trim().ToUpper() = "NO" And AccYear >= 2023 Then
                    SIC = UtilityFunction.AddDelimiter() & ""
                ElseIf "" & DR1("Whether_Opting_Taxtion").Trim().ToUpper() = "YES" And AccYear >= 2020 And AccYear <= 2022 Then
                    SIC = UtilityFunction.AddDelimiter() & ""
                Else
                    SIC = FormatNumber(Val("" & DR1("Deduction16iii")), 2, TriState.True, TriState.False, TriState.False) & UtilityFunction.AddDelimiter()
                End If
            Else
                SIC = FormatNumber(Val("" & DR1("Deduction16iii")), 2, TriState.True, TriState.False, TriState.False) & UtilityFunction.AddDelimiter()
            End If

            TOTAL = ""

            sb.Append(Seq & Form & Bsrcode & DDOTAN & DEDUCTEETYP & DEDUCTEE_CD & SIC & TOTAL & Environment.NewLine)
            iseq = iseq + 1
        End If

        ' Both branches below format the amount, so in this version the 16(ia) amount is printed
        ' whatever the year or election.
        If Val("" & DR1("Deduction16ia_stddeduction")) > 0 Then
            iLineno = iLineno + 1
            Seq = iLineno & UtilityFunction.AddDelimiter()
            Form = "S16" & UtilityFunction.AddDelimiter()
            Bsrcode = "" & BH3 & UtilityFunction.AddDelimiter()
            DDOTAN = SD4
            DEDUCTEETYP = iseq & UtilityFunction.AddDelimiter()
            DEDUCTEE_CD = "16(ia)" & UtilityFunction.AddDelimiter()


            If AccYear >= 2020 Then
                SIC = FormatNumber(Val("" & DR1("Deduction16ia_stddeduction")), 2, TriState.True, TriState.False, TriState.False) & UtilityFunction.AddDelimiter()
            Else
                SIC = FormatNumber(Val("" & DR1("Deduction16ia_stddeduction")), 2, TriState.True, TriState.False, TriState.False) & UtilityFunction.AddDelimiter()
            End If

            TOTAL = ""

            sb.Append(Seq & Form & Bsrcode & DDOTAN & DEDUCTEETYP & DEDUCTEE_CD & SIC & TOTAL & Environment.NewLine)
        End If

        ' Stores the last line number used in the shared field; if no line was emitted, it is the
        ' value passed in.
        salaryiLineCount = iLineno

        Return sb.ToString

    End Function


    ''' <summary>
    ''' Builds the same S16 lines as set16Details_DT, but reads the amounts from
    ''' SalaryInf(Currentindex), which is entry 0 when no index is passed. Its blanking rule
    ''' differs: any "YES" election from 2020 on blanks the amount, and that includes 16(ia).
    ''' </summary>
    Private Function set16Details(ByVal iLineno As Double, ByVal BH3 As String, ByVal SD4 As String, ByVal savewhere As String, Optional ByVal Currentindex As Double = 0) As String
        On Error Resume Next
        Dim FSO As New Scripting.FileSystemObject
        Dim Seq As Object
        Dim Form As Object
        Dim Bsrcode As Object
        Dim DDOTAN As Object
        Dim DEDUCTEETYP As Object
        Dim SIC As Object
        Dim DEDUCTEE_CD As Object
        Dim TOTAL As Object

        Dim sb As New StringBuilder

        Dim iseq As Double

        iseq = 1

        ' Val parses the leading number of the text field, so an empty string counts as 0 and
        ' gives no line.
        If Val(SalaryInf(Currentindex).Deduction16ii) > 0 Then
            iLineno = iLineno + 1
            Seq = iLineno & UtilityFunction.AddDelimiter()
            Form = "S16" & UtilityFunction.AddDelimiter()
            Bsrcode = "" & BH3 & UtilityFunction.AddDelimiter()
            DDOTAN = SD4
            DEDUCTEETYP = iseq & UtilityFunction.AddDelimiter()
            DEDUCTEE_CD = "16(ii)" & UtilityFunction.AddDelimiter()


            If AccYear >= 2020 Then

                ' Unlike the DataRow version, this has no upper year limit and no "NO" case. For
                ' example, "YES" with AccYear 2024 blanks the amount here, while "NO" always
                ' prints it.
                If SalaryInf(Currentindex).Whether_Opting_Taxtion.Trim().ToUpper() = "YES" And AccYear >= 2020 Then
                    SIC = UtilityFunction.AddDelimiter() & ""
                Else

                    SIC = FormatNumber(CStr(Val(SalaryInf(Currentindex).Deduction16ii)), 2, TriState.True, TriState.False, TriState.False) & UtilityFunction.AddDelimiter()
                End If
            Else
                SIC = FormatNumber(CStr(Val(SalaryInf(Currentindex).Deduction16ii)), 2, TriState.True, TriState.False, TriState.False) & UtilityFunction.AddDelimiter()
            End If


            TOTAL = ""
            sb.Append(Seq & Form & Bsrcode & DDOTAN & DEDUCTEETYP & DEDUCTEE_CD & SIC & TOTAL & Environment.NewLine)
            iseq = iseq + 1
        End If

        If Val(SalaryInf(Currentindex).Deduction16iii) > 0 Then
            iLineno = iLineno + 1
            Seq = iLineno & UtilityFunction.AddDelimiter()
            Form = "S16" & UtilityFunction.AddDelimiter()
            Bsrcode = "" & BH3 & UtilityFunction.AddDelimiter()
            DDOTAN = SD4
            DEDUCTEETYP = iseq & UtilityFunction.AddDelimiter()
            DEDUCTEE_CD = "16(iii)" & UtilityFunction.AddDelimiter()


            If AccYear >= 2020 Then

                If SalaryInf(Currentindex).Whether_Opting_Taxtion.Trim().ToUpper() = "YES" And AccYear >= 2020 Then
                    SIC = UtilityFunction.AddDelimiter() & ""
                Else

                    SIC = FormatNumber(Val(SalaryInf(Currentindex).Deduction16iii), 2, TriState.True, TriState.False, TriState.False) & UtilityFunction.AddDelimiter()
                End If
            Else
                SIC = FormatNumber(Val(SalaryInf(Currentindex).Deduction16iii), 2, TriState.True, TriState.False, TriState.False) & UtilityFunction.AddDelimiter()
            End If

            TOTAL = ""

            sb.Append(Seq & Form & Bsrcode & DDOTAN & DEDUCTEETYP & DEDUCTEE_CD & SIC & TOTAL & Environment.NewLine)
            iseq = iseq + 1
        End If

        If Val(SalaryInf(Currentindex).Deduction16ia_stddeduction) > 0 Then
            iLineno = iLineno + 1
            Seq = iLineno & UtilityFunction.AddDelimiter()
            Form = "S16" & UtilityFunction.AddDelimiter()
            Bsrcode = "" & BH3 & UtilityFunction.AddDelimiter()
            DDOTAN = SD4
            DEDUCTEETYP = iseq & UtilityFunction.AddDelimiter()
            DEDUCTEE_CD = "16(ia)" & UtilityFunction.AddDelimiter()


            If AccYear >= 2020 Then
                ' Here the 16(ia) amount follows the same "YES" blanking as the other two, which
                ' the DataRow version does not do.
                If SalaryInf(Currentindex).Whether_Opting_Taxtion.Trim().ToUpper() = "YES" And AccYear >= 2020 Then
                    SIC = UtilityFunction.AddDelimiter() & ""
                Else
                    SIC = FormatNumber(Val(SalaryInf(Currentindex).Deduction16ia_stddeduction), 2, TriState.True, TriState.False, TriState.False) & UtilityFunction.AddDelimiter()
                End If
            Else
                SIC = FormatNumber(Val(SalaryInf(Currentindex).Deduction16ia_stddeduction), 2, TriState.True, TriState.False, TriState.False) & UtilityFunction.AddDelimiter()
            End If

            TOTAL = ""

            sb.Append(Seq & Form & Bsrcode & DDOTAN & DEDUCTEETYP & DEDUCTEE_CD & SIC & TOTAL & Environment.NewLine)
        End If

        ' The caller reads salaryiLineCount to continue numbering the lines it writes next.
        salaryiLineCount = iLineno

        Return sb.ToString

    End Function


    ''' <summary>
    ''' Emits one "C6A" line each for positive 80CCE, 80CCF and other-deduction amounts in DR, in
    ''' that fixed order. The line numbering and the salaryiLineCount handoff match the S16 methods.
    ''' No year or election rule applies, so every positive amount is printed.
    ''' </summary>
    Private Function setDeductionDetails_DT(ByVal iLineno As Double, ByVal BH3 As String, ByVal SD4 As String, ByVal savewhere As String, ByRef DR As DataRow) As String
        On Error Resume Next
        Dim Seq As String
        Dim Form As String
        Dim Bsrcode As String
        Dim DDOTAN As String
        Dim DEDUCTEETYP As String
        Dim SIC As String
        Dim DEDUCTEE_CD As String
        Dim TOTAL As String
        Dim Str As String
        Dim strv As String
        Dim sb As New StringBuilder
        Dim FSO As New Scripting.FileSystemObject

        Dim iseq As Double
        iseq = 1
        'Section 80CCE   code C6A
        If Val("" & DR("Ded80CCE")) > 0 Then
            ' Line numbers continue from the caller's iLineno, and entry numbers restart at 1 for
            ' each call.
            iLineno = iLineno + 1
            Seq = iLineno & UtilityFunction.AddDelimiter()
            Form = "C6A" & UtilityFunction.AddDelimiter()
            Bsrcode = "" & BH3 & UtilityFunction.AddDelimiter()
            DDOTAN = SD4
            DEDUCTEETYP = iseq & UtilityFunction.AddDelimiter()
            DEDUCTEE_CD = "80CCE" & UtilityFunction.AddDelimiter()

            ' Each amount is printed with two decimals and no grouping. For example, 150000 gives
            ' "150000.00".
            SIC = FormatNumber(Val("" & DR("Ded80CCE")), 2, TriState.True, TriState.False, TriState.False) & UtilityFunction.AddDelimiter()

            ' TOTAL and Str each add one empty field after the amount, so these lines carry two
            ' more fields than the S16 lines.
            TOTAL = UtilityFunction.AddDelimiter() & ""

            Str = UtilityFunction.AddDelimiter() & ""
            ' strv is never assigned, so it adds nothing to the line.
            sb.Append(Seq & Form & Bsrcode & DDOTAN & DEDUCTEETYP & DEDUCTEE_CD & SIC & TOTAL & Str & strv & Environment.NewLine)
            iseq = iseq + 1
        End If

        'Section 80CCF   Code: C6A

        If Val("" & DR("Ded80CCF")) > 0 Then
            iLineno = iLineno + 1
            Seq = iLineno & UtilityFunction.AddDelimiter()
            Form = "C6A" & UtilityFunction.AddDelimiter()
            Bsrcode = "" & BH3 & UtilityFunction.AddDelimiter()
            DDOTAN = SD4
            DEDUCTEETYP = iseq & UtilityFunction.AddDelimiter()
            DEDUCTEE_CD = "80CCF" & UtilityFunction.AddDelimiter()

            SIC = FormatNumber(Val("" & DR("Ded80CCF")), 2, TriState.True, TriState.False, TriState.False) & UtilityFunction.AddDelimiter()

            TOTAL = UtilityFunction.AddDelimiter() & ""

            Str = UtilityFunction.AddDelimiter() & ""
            sb.Append(Seq & Form & Bsrcode & DDOTAN & DEDUCTEETYP & DEDUCTEE_CD & SIC & TOTAL & Str & strv & Environment.NewLine)
            iseq = iseq + 1
        End If

        ' Amounts that are not 80CCE or 80CCF come from this one column and share the code
        ' "OTHERS".
        If Val("" & DR("OtherDeduction")) > 0 Then
            iLineno = iLineno + 1
            Seq = iLineno & UtilityFunction.AddDelimiter()
            Form = "C6A" & UtilityFunction.AddDelimiter()
            Bsrcode = "" & BH3 & UtilityFunction.AddDelimiter()
            DDOTAN = SD4
            DEDUCTEETYP = iseq & UtilityFunction.AddDelimiter()
            DEDUCTEE_CD = "OTHERS" & UtilityFunction.AddDelimiter()

            SIC = FormatNumber(Val("" & DR("OtherDeduction")), 2, TriState.True, TriState.False, TriState.False) & UtilityFunction.AddDelimiter()

            TOTAL = UtilityFunction.AddDelimiter() & ""

            Str = UtilityFunction.AddDelimiter() & ""
            sb.Append(Seq & Form & Bsrcode & DDOTAN & DEDUCTEETYP & DEDUCTEE_CD & SIC & TOTAL & Str & strv & Environment.NewLine)
            iseq = iseq + 1
        End If

        ' Stores the last line number used, so later sections can continue numbering from it.
        salaryiLineCount = iLineno

        Return sb.ToString

    End Function

End Class
