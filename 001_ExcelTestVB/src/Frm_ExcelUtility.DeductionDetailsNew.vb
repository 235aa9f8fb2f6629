' Builds the text for one employee's deduction rows in a delimited return file: one row for each
' deduction section whose stored amount is above zero, with amounts read from the SalaryInf entry
' at a given index. Each row holds a running line number, the record tag C6A, the caller's BH3 and
' SD4 values, and a serial number within the employee. It then holds the section name and up to
' three two-decimal amounts. Years from 2018 on write the newer section list, while earlier years
' write only 80CCE, 80CCF and OTHERS. The caller passes in the last line number used and reads the
' updated count back from salaryiLineCount, so calls must run in file order.
Option Strict Off
Option Explicit On

Imports System.Text
Imports System.Net.Http
Imports Newtonsoft.Json
Imports System.Data.SqlClient
Imports VB = Microsoft.VisualBasic

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Last line number written by setDeductionDetailsNew; the caller resumes numbering from here
    ''' because the method's own iLineno is passed by value and its increments are otherwise lost.
    ''' </summary>
    Private salaryiLineCount As Double
    ''' <summary>
    ''' Within setDeductionDetailsNew, the parameters named SD4 and BH3 hide this field and the
    ''' next, so that method neither reads nor sets them.
    ''' </summary>
    Private SD4 As String
    Private BH3 As String

    ''' <summary>
    ''' Returns all rows as one string, each ending in Environment.NewLine, or an empty string when
    ''' no section qualifies. iLineno is the last line number already used, and each row takes the
    ''' next one. For example, iLineno = 5 with positive 80C and 80D amounts gives rows 6 and 7 with
    ''' serials 1 and 2, and salaryiLineCount ends at 7. Currentindex selects the SalaryInf entry
    ''' and defaults to the first.
    ''' </summary>
    Private Function setDeductionDetailsNew(ByVal iLineno As Double, ByVal BH3 As String, ByVal SD4 As String,
                                          ByVal savewhere As String, Optional ByVal Currentindex As Double = 0) As String

        'Declare objects
        Dim TDSfilewriter As New Scripting.FileSystemObject
        Dim sin_dedu As String
        Dim iLineSrNo As Double
        Dim SD1 As String
        Dim sb As New StringBuilder

        Dim SD4_1, SD5, SD6, SD7, SD8, SD9,
            SD10, SD11, SD12, SD13, SD14 As String

        ' Serial within this employee's rows, restarted at 1 on every call, unlike the line
        ' number, which continues across calls.
        iLineSrNo = 1

        ' From 2018 the detailed section list is written in this fixed order: OTHERS, 80C, 80CCC,
        ' 80CCD(1), 80CCD(1B), 80CCD(2), 80D, 80E, 80G, 80TTA. Earlier years fall to the Else
        ' branch.
        If AccYear >= 2018 Then

            ' Val reads non-numeric text as zero, so a section is skipped unless its deduction
            ' amount is above zero; the row is then filled from the deductible, deduction and
            ' qualifying fields, not only the one tested.
            If Val(SalaryInf(Currentindex).OtherDeduction_chapterVIA) > 0 Then

                ' The line number is raised before use, so the first row written gets iLineno + 1.
                iLineno = iLineno + 1

                SD1 = iLineno & AddDelimiter()
                SD4_1 = "C6A" & AddDelimiter()
                SD5 = BH3 & AddDelimiter()
                ' SD4 is appended exactly as passed, with no delimiter added after it, so any
                ' separator that must follow it has to come inside the argument.
                SD6 = SD4
                SD7 = iLineSrNo & AddDelimiter()
                SD8 = "OTHERS" & AddDelimiter()
                ' For 2020 onward, an employee whose Whether_Opting_Taxtion reads YES, ignoring
                ' case and surrounding spaces, gets every amount as 0.00. The row is still
                ' written, because the test above looked at the stored amount.
                If SalaryInf(Currentindex).Whether_Opting_Taxtion.Trim.ToUpper = "YES" And AccYear >= 2020 Then
                    SD9 = "0.00" & AddDelimiter()
                    SD10 = "0.00" & AddDelimiter()
                    SD11 = "0.00" & AddDelimiter()
                Else
                    ' FormatNumber with these arguments gives two decimals, a leading zero, a
                    ' minus sign rather than parentheses, and no digit grouping, so 150000 becomes
                    ' 150000.00 and 0.5 becomes 0.50.
                    SD9 = FormatNumber(Val(SalaryInf(Currentindex).OtherDeductible_chapterVIA), 2, True, False, False) & AddDelimiter()
                    SD10 = FormatNumber(Val(SalaryInf(Currentindex).OtherDeduction_chapterVIA), 2, True, False, False) & AddDelimiter()
                    SD11 = FormatNumber(Val(SalaryInf(Currentindex).OtherQual_chapterVIA), 2, True, False, False) & AddDelimiter()
                End If

                ' Every row joins the same ten parts in the same order, so the column layout
                ' matches across sections and both year branches.
                sb.Append(SD1 & SD4_1 & SD5 & SD6 & SD7 & SD8 & SD9 & SD10 & SD11 & SD12 & Environment.NewLine)
                ' The serial only advances when a row was written, so serials within an employee
                ' have no gaps.
                iLineSrNo = iLineSrNo + 1
            End If

            If Val(SalaryInf(Currentindex).Deduction80C) > 0 Then

                iLineno = iLineno + 1

                SD1 = iLineno & AddDelimiter()
                SD4_1 = "C6A" & AddDelimiter()
                SD5 = BH3 & AddDelimiter()
                SD6 = SD4
                SD7 = iLineSrNo & AddDelimiter()
                SD8 = "80C" & AddDelimiter()
                If SalaryInf(Currentindex).Whether_Opting_Taxtion.Trim.ToUpper = "YES" And AccYear >= 2020 Then
                    SD9 = "0.00" & AddDelimiter()
                    SD10 = "0.00" & AddDelimiter()
                Else
                    SD9 = FormatNumber(Val(SalaryInf(Currentindex).Deductible80C), 2, True, False, False) & AddDelimiter()
                    SD10 = FormatNumber(Val(SalaryInf(Currentindex).Deduction80C), 2, True, False, False) & AddDelimiter()
                End If
                ' Sections without a qualifying amount still emit an empty third amount followed
                ' by a delimiter, keeping their column count equal to the OTHERS, 80G and 80TTA
                ' rows.
                SD11 = "" & AddDelimiter()

                sb.Append(SD1 & SD4_1 & SD5 & SD6 & SD7 & SD8 & SD9 & SD10 & SD11 & SD12 & Environment.NewLine)
                iLineSrNo = iLineSrNo + 1
            End If

            If Val(SalaryInf(Currentindex).Deduction80CCC) > 0 Then

                iLineno = iLineno + 1

                SD1 = iLineno & AddDelimiter()
                SD4_1 = "C6A" & AddDelimiter()
                SD5 = BH3 & AddDelimiter()
                SD6 = SD4
                SD7 = iLineSrNo & AddDelimiter()
                SD8 = "80CCC" & AddDelimiter()
                If SalaryInf(Currentindex).Whether_Opting_Taxtion.Trim.ToUpper = "YES" And AccYear >= 2020 Then
                    SD9 = "0.00" & AddDelimiter()
                    SD10 = "0.00" & AddDelimiter()
                Else
                    SD9 = FormatNumber(Val(SalaryInf(Currentindex).Deductible80CCC), 2, True, False, False) & AddDelimiter()
                    SD10 = FormatNumber(Val(SalaryInf(Currentindex).Deduction80CCC), 2, True, False, False) & AddDelimiter()
                End If
                SD11 = "" & AddDelimiter()

                sb.Append(SD1 & SD4_1 & SD5 & SD6 & SD7 & SD8 & SD9 & SD10 & SD11 & SD12 & Environment.NewLine)
                iLineSrNo = iLineSrNo + 1
            End If


            If Val(SalaryInf(Currentindex).Deduction80CCD_1) > 0 Then

                iLineno = iLineno + 1

                SD1 = iLineno & AddDelimiter()
                SD4_1 = "C6A" & AddDelimiter()
                SD5 = BH3 & AddDelimiter()
                SD6 = SD4
                SD7 = iLineSrNo & AddDelimiter()
                SD8 = "80CCD(1)" & AddDelimiter()
                If SalaryInf(Currentindex).Whether_Opting_Taxtion.Trim.ToUpper = "YES" And AccYear >= 2020 Then
                    SD9 = "0.00" & AddDelimiter()
                    SD10 = "0.00" & AddDelimiter()
                Else
                    SD9 = FormatNumber(Val(SalaryInf(Currentindex).Deductible80CCD_1), 2, True, False, False) & AddDelimiter()
                    SD10 = FormatNumber(Val(SalaryInf(Currentindex).Deduction80CCD_1), 2, True, False, False) & AddDelimiter()
                End If
                SD11 = "" & AddDelimiter()

                sb.Append(SD1 & SD4_1 & SD5 & SD6 & SD7 & SD8 & SD9 & SD10 & SD11 & SD12 & Environment.NewLine)
                iLineSrNo = iLineSrNo + 1
            End If


            If Val(SalaryInf(Currentindex).Deduction80CCD_IB) > 0 Then

                iLineno = iLineno + 1

                SD1 = iLineno & AddDelimiter()
                SD4_1 = "C6A" & AddDelimiter()
                SD5 = BH3 & AddDelimiter()
                SD6 = SD4
                SD7 = iLineSrNo & AddDelimiter()
                SD8 = "80CCD(1B)" & AddDelimiter()
                If SalaryInf(Currentindex).Whether_Opting_Taxtion.Trim.ToUpper = "YES" And AccYear >= 2020 Then
                    SD9 = "0.00" & AddDelimiter()
                    SD10 = "0.00" & AddDelimiter()
                Else
                    SD9 = FormatNumber(Val(SalaryInf(Currentindex).Deductible80CCD_IB), 2, True, False, False) & AddDelimiter()
                    SD10 = FormatNumber(Val(SalaryInf(Currentindex).Deduction80CCD_IB), 2, True, False, False) & AddDelimiter()
                End If
                SD11 = "" & AddDelimiter()

                sb.Append(SD1 & SD4_1 & SD5 & SD6 & SD7 & SD8 & SD9 & SD10 & SD11 & SD12 & Environment.NewLine)
                iLineSrNo = iLineSrNo + 1
            End If

            If Val(SalaryInf(Currentindex).Deduction80CCD_2) > 0 Then

                iLineno = iLineno + 1

                SD1 = iLineno & AddDelimiter()
                SD4_1 = "C6A" & AddDelimiter()
                SD5 = BH3 & AddDelimiter()
                SD6 = SD4
                SD7 = iLineSrNo & AddDelimiter()
                SD8 = "80CCD(2)" & AddDelimiter()
                ' Unlike the other sections in this branch, 80CCD(2) has no YES and 2020 test, so
                ' its amounts are written as stored whatever the employee's option.
                SD9 = FormatNumber(Val(SalaryInf(Currentindex).Deductible80CCD_2), 2, True, False, False) & AddDelimiter()
                SD10 = FormatNumber(Val(SalaryInf(Currentindex).Deduction80CCD_2), 2, True, False, False) & AddDelimiter()
                SD11 = "" & AddDelimiter()

                sb.Append(SD1 & SD4_1 & SD5 & SD6 & SD7 & SD8 & SD9 & SD10 & SD11 & SD12 & Environment.NewLine)
                iLineSrNo = iLineSrNo + 1
            End If

            If Val(SalaryInf(Currentindex).Deduction80D) > 0 Then

                iLineno = iLineno + 1

                SD1 = iLineno & AddDelimiter()
                SD4_1 = "C6A" & AddDelimiter()
                SD5 = BH3 & AddDelimiter()
                SD6 = SD4
                SD7 = iLineSrNo & AddDelimiter()
                SD8 = "80D" & AddDelimiter()
                If SalaryInf(Currentindex).Whether_Opting_Taxtion.Trim.ToUpper = "YES" And AccYear >= 2020 Then
                    SD9 = "0.00" & AddDelimiter()
                    SD10 = "0.00" & AddDelimiter()
                Else
                    SD9 = FormatNumber(Val(SalaryInf(Currentindex).Deductible80D), 2, True, False, False) & AddDelimiter()
                    SD10 = FormatNumber(Val(SalaryInf(Currentindex).Deduction80D), 2, True, False, False) & AddDelimiter()
                End If
                SD11 = "" & AddDelimiter()

                sb.Append(SD1 & SD4_1 & SD5 & SD6 & SD7 & SD8 & SD9 & SD10 & SD11 & SD12 & Environment.NewLine)
                iLineSrNo = iLineSrNo + 1
            End If

            If Val(SalaryInf(Currentindex).Deduction80E) > 0 Then

                iLineno = iLineno + 1

                SD1 = iLineno & AddDelimiter()
                SD4_1 = "C6A" & AddDelimiter()
                SD5 = BH3 & AddDelimiter()
                SD6 = SD4
                SD7 = iLineSrNo & AddDelimiter()
                SD8 = "80E" & AddDelimiter()
                If SalaryInf(Currentindex).Whether_Opting_Taxtion.Trim.ToUpper = "YES" And AccYear >= 2020 Then
                    SD9 = "0.00" & AddDelimiter()
                    SD10 = "0.00" & AddDelimiter()
                Else
                    SD9 = FormatNumber(Val(SalaryInf(Currentindex).Deductible80E), 2, True, False, False) & AddDelimiter()
                    SD10 = FormatNumber(Val(SalaryInf(Currentindex).Deduction80E), 2, True, False, False) & AddDelimiter()
                End If
                SD11 = "" & AddDelimiter()

                sb.Append(SD1 & SD4_1 & SD5 & SD6 & SD7 & SD8 & SD9 & SD10 & SD11 & SD12 & Environment.NewLine)
                iLineSrNo = iLineSrNo + 1
            End If

            If Val(SalaryInf(Currentindex).Deduction80G) > 0 Then

                iLineno = iLineno + 1

                SD1 = iLineno & AddDelimiter()
                SD4_1 = "C6A" & AddDelimiter()
                SD5 = BH3 & AddDelimiter()
                SD6 = SD4
                SD7 = iLineSrNo & AddDelimiter()
                SD8 = "80G" & AddDelimiter()
                If SalaryInf(Currentindex).Whether_Opting_Taxtion.Trim.ToUpper = "YES" And AccYear >= 2020 Then
                    SD9 = "0.00" & AddDelimiter()
                    SD10 = "0.00" & AddDelimiter()
                    SD11 = "0.00" & AddDelimiter()
                Else
                    SD9 = FormatNumber(Val(SalaryInf(Currentindex).Deductible80G), 2, True, False, False) & AddDelimiter()
                    SD10 = FormatNumber(Val(SalaryInf(Currentindex).Deduction80G), 2, True, False, False) & AddDelimiter()
                    ' Like OTHERS, 80G carries a third, qualifying amount, read from its own
                    ' Qual80G field; 80TTA below does the same with Qual80TTA.
                    SD11 = FormatNumber(Val(SalaryInf(Currentindex).Qual80G), 2, True, False, False) & AddDelimiter()
                End If

                sb.Append(SD1 & SD4_1 & SD5 & SD6 & SD7 & SD8 & SD9 & SD10 & SD11 & SD12 & Environment.NewLine)
                iLineSrNo = iLineSrNo + 1
            End If

            If Val(SalaryInf(Currentindex).Deduction80TTA) > 0 Then

                iLineno = iLineno + 1

                SD1 = iLineno & AddDelimiter()
                SD4_1 = "C6A" & AddDelimiter()
                SD5 = BH3 & AddDelimiter()
                SD6 = SD4
                SD7 = iLineSrNo & AddDelimiter()
                SD8 = "80TTA" & AddDelimiter()
                If SalaryInf(Currentindex).Whether_Opting_Taxtion.Trim.ToUpper = "YES" And AccYear >= 2020 Then
                    SD9 = "0.00" & AddDelimiter()
                    SD10 = "0.00" & AddDelimiter()
                    SD11 = "0.00" & AddDelimiter()
                Else
                    SD9 = FormatNumber(Val(SalaryInf(Currentindex).Deductible80TTA), 2, True, False, False) & AddDelimiter()
                    SD10 = FormatNumber(Val(SalaryInf(Currentindex).Deduction80TTA), 2, True, False, False) & AddDelimiter()
                    SD11 = FormatNumber(Val(SalaryInf(Currentindex).Qual80TTA), 2, True, False, False) & AddDelimiter()
                End If

                sb.Append(SD1 & SD4_1 & SD5 & SD6 & SD7 & SD8 & SD9 & SD10 & SD11 & SD12 & Environment.NewLine)
                iLineSrNo = iLineSrNo + 1
            End If

            ' The count is stored here and again after the year branches, so both paths leave
            ' salaryiLineCount equal to the last row number.
            salaryiLineCount = iLineno

        Else
            ' Before 2018 each section writes one amount, taken from the same field that is
            ' tested, and leaves the other two amount columns empty but delimited.
            If Val(SalaryInf(Currentindex).Ded80CCE) > 0 Then

                iLineno = iLineno + 1

                SD1 = iLineno & AddDelimiter()
                SD4_1 = "C6A" & AddDelimiter()
                SD5 = BH3 & AddDelimiter()
                SD6 = SD4
                SD7 = iLineSrNo & AddDelimiter()
                SD8 = "80CCE" & AddDelimiter()
                SD9 = FormatNumber(Val(SalaryInf(Currentindex).Ded80CCE), 2, True, False, False) & AddDelimiter()
                SD10 = "" & AddDelimiter()
                SD11 = "" & AddDelimiter()
                sb.Append(SD1 & SD4_1 & SD5 & SD6 & SD7 & SD8 & SD9 & SD10 & SD11 & SD12 & Environment.NewLine)
                iLineSrNo = iLineSrNo + 1
            End If

            If Val(SalaryInf(Currentindex).Ded80CCF) > 0 Then

                iLineno = iLineno + 1

                SD1 = iLineno & AddDelimiter()
                SD4_1 = "C6A" & AddDelimiter()
                SD5 = BH3 & AddDelimiter()
                SD6 = SD4
                SD7 = iLineSrNo & AddDelimiter()
                SD8 = "80CCF" & AddDelimiter()
                SD9 = FormatNumber(Val(SalaryInf(Currentindex).Ded80CCF), 2, True, False, False) & AddDelimiter()
                SD10 = "" & AddDelimiter()
                SD11 = "" & AddDelimiter()

                sb.Append(SD1 & SD4_1 & SD5 & SD6 & SD7 & SD8 & SD9 & SD10 & SD11 & SD12 & Environment.NewLine)
                iLineSrNo = iLineSrNo + 1
            End If

            ' OTHERS here reads OtherDeduction, a different field from the
            ' OtherDeduction_chapterVIA value used from 2018 on.
            If Val(SalaryInf(Currentindex).OtherDeduction) > 0 Then

                iLineno = iLineno + 1

                SD1 = iLineno & AddDelimiter()
                SD4_1 = "C6A" & AddDelimiter()
                SD5 = BH3 & AddDelimiter()
                SD6 = SD4
                SD7 = iLineSrNo & AddDelimiter()
                SD8 = "OTHERS" & AddDelimiter()
                SD9 = FormatNumber(Val(SalaryInf(Currentindex).OtherDeduction), 2, True, False, False) & AddDelimiter()
                SD10 = "" & AddDelimiter()
                SD11 = "" & AddDelimiter()

                sb.Append(SD1 & SD4_1 & SD5 & SD6 & SD7 & SD8 & SD9 & SD10 & SD11 & SD12 & Environment.NewLine)
                iLineSrNo = iLineSrNo + 1

            End If
        End If

        ' When no row was written, this equals the iLineno passed in, so the caller's numbering
        ' continues unchanged.
        salaryiLineCount = iLineno

        ' Rows are only returned, not written to any file here; the caller decides where the text
        ' goes.
        Return sb.ToString()

    End Function


End Class
