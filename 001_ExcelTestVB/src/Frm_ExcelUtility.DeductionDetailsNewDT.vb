' Turns one data row's deduction fields into delimited text records, one per deduction section
' with a positive amount, and returns them joined by line breaks. AccYear, read from outside this
' method, picks the layout. From 2018 on, each section carries deductible, deducted and sometimes
' qualifying amounts, and certain tax-regime answers force those amounts to 0.00. Before 2018 only
' three sections are written, each with a single amount. A running line number from the caller
' advances with each record, and its final value goes to salaryiLineCount, because iLineno itself
' is passed by value.
Partial Public Class Frm_ExcelUtility
    Inherits Form

    ''' <summary>
    ''' iLineno is the last line number already used, and each record takes the next one. BH3 and
    ''' SD4 are copied into every record unchanged, and DR is only read. If no section qualifies,
    ''' the result is an empty string and salaryiLineCount receives iLineno unchanged.
    ''' </summary>
    Private Function setDeductionDetailsNew_DT(iLineno As Double, BH3 As String, SD4 As String, savewhere As String, ByRef DR As System.Data.DataRow) As String
        Dim fso As Scripting.FileSystemObject
        fso = New Scripting.FileSystemObject
        Dim i As Double
        Dim SD3 As String, d6 As String, bk As String, c6 As String
        Dim SD5 As String, SC40 As String, D40 As String
        Dim SC6 As String, sc7 As String, SE6 As String
        Dim SB7 As String, O7 As String, P7 As String
        Dim D7 As String, e7 As String
        Dim SAVEFILE As String, strDataToWrite As String
        Dim zstrSql As String, zstrSqlCur As String
        Dim SNAME As String
        Dim stmp1 As String, Stmp2 As String, stmp3 As String, stmp4 As String
        Dim stmp5 As String, stmp6 As String, stmp7 As String, stmp8 As String
        ' Records accumulate here and come back as one string, each ending with
        ' Environment.NewLine, so a non-empty result always ends with a line break.
        Dim Strdwrite As New System.Text.StringBuilder
        ' i is the record's serial within this row. It starts at 1 and rises only when a record is
        ' appended, so serials stay consecutive when sections are skipped; with only 80C and 80D
        ' positive, they get serials 1 and 2.
        i = 1

        ' The year decides which source columns are read. 2018 and later use the per-section
        ' Deduction, Deductible and Qual columns, while earlier years use Ded80CCE, Ded80CCF and
        ' OtherDeduction.
        If AccYear >= 2018 Then
            ' Val reads leading numeric characters and gives 0 for blank or non-numeric text, so
            ' such a section is skipped; it also stops at a comma, so "1,500" reads as 1. Only the
            ' deducted amount decides whether a section appears, and the regime rule below can
            ' still print its amounts as zero.
            If Val("" & DR("OtherDeduction_chapterVIA")) > 0 Then
                ' Worked example: entering with iLineno = 10 and only OTHERS and 80D positive, the
                ' records get line numbers 11 and 12, and salaryiLineCount ends as 12.
                iLineno = iLineno + 1
                SD3 = CStr(iLineno) & AddDelimiter()
                d6 = "C6A" & AddDelimiter()
                bk = BH3 & AddDelimiter()
                ' SD4 goes in with no delimiter appended here, so any separator that must follow
                ' it has to be part of the value passed in.
                c6 = SD4
                SD5 = CStr(i) & AddDelimiter()
                SC40 = "OTHERS" & AddDelimiter()


                ' Amounts print as 0.00 when the answer is NO from 2023 on, or YES for 2020
                ' through 2022; any other answer or year falls through to the real figures. The
                ' answer is trimmed and upper-cased, so " yes " matches. In the zeroed case the
                ' record is still written.
                If "" & DR("Whether_Opting_Taxtion").Trim.ToUpper = "NO" And AccYear >= 2023 Then
                    SC6 = "0.00" & AddDelimiter()
                    sc7 = "0.00" & AddDelimiter()
                    SE6 = "0.00" & AddDelimiter()


                ElseIf "" & DR("Whether_Opting_Taxtion").Trim.ToUpper = "YES" And AccYear >= 2020 And AccYear <= 2022 Then
                    SC6 = "0.00" & AddDelimiter()
                    sc7 = "0.00" & AddDelimiter()
                    SE6 = "0.00" & AddDelimiter()

                Else
                    ' FormatNumber here gives two decimals, a leading zero for fractions, a plain
                    ' minus sign and no digit grouping, so 150000 becomes "150000.00" and 0.5
                    ' becomes "0.50". SC6 comes from the Deductible column, sc7 from Deduction and
                    ' SE6 from Qual.
                    SC6 = FormatNumber(Val("" & DR("OtherDeductible_chapterVIA")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                    sc7 = FormatNumber(Val("" & DR("OtherDeduction_chapterVIA")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                    SE6 = FormatNumber(Val("" & DR("OtherQual_chapterVIA")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()

                End If
                ' Every record has the same field order: line number, C6A, BH3, SD4, serial,
                ' section label, SC6, sc7, SE6, SB7, then a line break. Records from both year
                ' branches share it, so their columns line up.
                Strdwrite.Append(SD3 & d6 & bk & c6 & SD5 & SC40 & SC6 & sc7 & SE6 & SB7 & System.Environment.NewLine)
                ' i advances only after an append, which keeps the serials free of gaps.
                i = i + 1
            End If


            ' Sections go out in a fixed order: OTHERS, 80C, 80CCC, 80CCD(1), 80CCD(1B), 80CCD(2),
            ' 80D, 80E, 80G, 80TTA. Line numbers and serials follow this order, not the column
            ' order of DR.
            If Val("" & DR("Deduction80C")) > 0 Then
                iLineno = iLineno + 1
                SD3 = CStr(iLineno) & AddDelimiter()
                d6 = "C6A" & AddDelimiter()
                bk = BH3 & AddDelimiter()
                c6 = SD4
                SD5 = CStr(i) & AddDelimiter()
                SC40 = "80C" & AddDelimiter()

                ' The regime rule is the same as for OTHERS, but only SC6 and sc7 are set here.
                ' SE6 is made blank afterwards whichever branch ran.
                If "" & DR("Whether_Opting_Taxtion").Trim.ToUpper = "NO" And AccYear >= 2023 Then
                    SC6 = "0.00" & AddDelimiter()
                    sc7 = "0.00" & AddDelimiter()
                ElseIf "" & DR("Whether_Opting_Taxtion").Trim.ToUpper = "YES" And AccYear >= 2020 And AccYear <= 2022 Then
                    SC6 = "0.00" & AddDelimiter()
                    sc7 = "0.00" & AddDelimiter()
                Else
                    SC6 = FormatNumber(Val("" & DR("Deductible80C")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                    sc7 = FormatNumber(Val("" & DR("Deduction80C")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                End If

                ' 80C has no qualifying amount, so the field is empty but keeps its delimiter.
                ' That keeps the field count equal to that of sections that do carry one.
                SE6 = "" & AddDelimiter()
                Strdwrite.Append(SD3 & d6 & bk & c6 & SD5 & SC40 & SC6 & sc7 & SE6 & SB7 & System.Environment.NewLine)
                i = i + 1
            End If

            ' 80CCC follows the 80C pattern: zeroed or real deductible and deducted amounts, then
            ' an empty qualifying field.
            If Val("" & DR("Deduction80CCC")) > 0 Then
                iLineno = iLineno + 1
                SD3 = CStr(iLineno) & AddDelimiter()
                d6 = "C6A" & AddDelimiter()
                bk = BH3 & AddDelimiter()
                c6 = SD4
                SD5 = CStr(i) & AddDelimiter()
                SC40 = "80CCC" & AddDelimiter()

                If "" & DR("Whether_Opting_Taxtion").Trim.ToUpper = "NO" And AccYear >= 2023 Then
                    SC6 = "0.00" & AddDelimiter()
                    sc7 = "0.00" & AddDelimiter()
                ElseIf "" & DR("Whether_Opting_Taxtion").Trim.ToUpper = "YES" And AccYear >= 2020 And AccYear <= 2022 Then
                    SC6 = "0.00" & AddDelimiter()
                    sc7 = "0.00" & AddDelimiter()
                Else


                    SC6 = FormatNumber(Val("" & DR("Deductible80CCC")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                    sc7 = FormatNumber(Val("" & DR("Deduction80CCC")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()

                End If


                SE6 = "" & AddDelimiter()
                Strdwrite.Append(SD3 & d6 & bk & c6 & SD5 & SC40 & SC6 & sc7 & SE6 & SB7 & System.Environment.NewLine)
                i = i + 1
            End If

            If Val("" & DR("Deduction80CCD_1")) > 0 Then
                iLineno = iLineno + 1
                SD3 = CStr(iLineno) & AddDelimiter()
                d6 = "C6A" & AddDelimiter()
                bk = BH3 & AddDelimiter()
                c6 = SD4
                SD5 = CStr(i) & AddDelimiter()
                SC40 = "80CCD(1)" & AddDelimiter()

                If "" & DR("Whether_Opting_Taxtion").Trim.ToUpper = "NO" And AccYear >= 2023 Then
                    SC6 = "0.00" & AddDelimiter()
                    sc7 = "0.00" & AddDelimiter()

                ElseIf "" & DR("Whether_Opting_Taxtion").Trim.ToUpper = "YES" And AccYear >= 2020 And AccYear <= 2022 Then
                    SC6 = "0.00" & AddDelimiter()
                    sc7 = "0.00" & AddDelimiter()


                Else
                    SC6 = FormatNumber(Val("" & DR("Deductible80CCD_1")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                    sc7 = FormatNumber(Val("" & DR("Deduction80CCD_1")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()

                End If

                SE6 = "" & AddDelimiter()
                Strdwrite.Append(SD3 & d6 & bk & c6 & SD5 & SC40 & SC6 & sc7 & SE6 & SB7 & System.Environment.NewLine)
                i = i + 1
            End If

            ' The columns read end in _IB while the label written is 80CCD(1B). The label text and
            ' the column names have to be matched separately when either is edited.
            If Val("" & DR("Deduction80CCD_IB")) > 0 Then
                iLineno = iLineno + 1
                SD3 = CStr(iLineno) & AddDelimiter()
                d6 = "C6A" & AddDelimiter()
                bk = BH3 & AddDelimiter()
                c6 = SD4
                SD5 = CStr(i) & AddDelimiter()
                SC40 = "80CCD(1B)" & AddDelimiter()


                If "" & DR("Whether_Opting_Taxtion").Trim.ToUpper = "NO" And AccYear >= 2023 Then
                    SC6 = "0.00" & AddDelimiter()
                    sc7 = "0.00" & AddDelimiter()

                ElseIf "" & DR("Whether_Opting_Taxtion").Trim.ToUpper = "YES" And AccYear >= 2020 And AccYear <= 2022 Then
                    SC6 = "0.00" & AddDelimiter()
                    sc7 = "0.00" & AddDelimiter()
                Else
                    SC6 = FormatNumber(Val("" & DR("Deductible80CCD_IB")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                    sc7 = FormatNumber(Val("" & DR("Deduction80CCD_IB")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()

                End If


                SE6 = "" & AddDelimiter()
                Strdwrite.Append(SD3 & d6 & bk & c6 & SD5 & SC40 & SC6 & sc7 & SE6 & SB7 & System.Environment.NewLine)
                i = i + 1
            End If

            ' 80CCD(2) is the only section in this branch with no regime check. Its real
            ' deductible and deducted amounts are written whatever Whether_Opting_Taxtion holds
            ' and whatever the year.
            If Val("" & DR("Deduction80CCD_2")) > 0 Then
                iLineno = iLineno + 1
                SD3 = CStr(iLineno) & AddDelimiter()
                d6 = "C6A" & AddDelimiter()
                bk = BH3 & AddDelimiter()
                c6 = SD4
                SD5 = CStr(i) & AddDelimiter()
                SC40 = "80CCD(2)" & AddDelimiter()
                SC6 = FormatNumber(Val("" & DR("Deductible80CCD_2")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                sc7 = FormatNumber(Val("" & DR("Deduction80CCD_2")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                SE6 = "" & AddDelimiter()
                Strdwrite.Append(SD3 & d6 & bk & c6 & SD5 & SC40 & SC6 & sc7 & SE6 & SB7 & System.Environment.NewLine)
                i = i + 1
            End If
            ' 80D and the following 80E use the same zero-or-real rule as 80C, with a blank
            ' qualifying field.
            If Val("" & DR("Deduction80D")) > 0 Then
                iLineno = iLineno + 1
                SD3 = CStr(iLineno) & AddDelimiter()
                d6 = "C6A" & AddDelimiter()
                bk = BH3 & AddDelimiter()
                c6 = SD4
                SD5 = CStr(i) & AddDelimiter()
                SC40 = "80D" & AddDelimiter()

                If "" & DR("Whether_Opting_Taxtion").Trim.ToUpper = "NO" And AccYear >= 2023 Then
                    SC6 = "0.00" & AddDelimiter()
                    sc7 = "0.00" & AddDelimiter()


                ElseIf "" & DR("Whether_Opting_Taxtion").Trim.ToUpper = "YES" And AccYear >= 2020 And AccYear <= 2022 Then
                    SC6 = "0.00" & AddDelimiter()
                    sc7 = "0.00" & AddDelimiter()

                Else
                    SC6 = FormatNumber(Val("" & DR("Deductible80D")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                    sc7 = FormatNumber(Val("" & DR("Deduction80D")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()

                End If


                SE6 = "" & AddDelimiter()
                Strdwrite.Append(SD3 & d6 & bk & c6 & SD5 & SC40 & SC6 & sc7 & SE6 & SB7 & System.Environment.NewLine)
                i = i + 1
            End If
            If Val("" & DR("Deduction80E")) > 0 Then
                iLineno = iLineno + 1
                SD3 = CStr(iLineno) & AddDelimiter()
                d6 = "C6A" & AddDelimiter()
                bk = BH3 & AddDelimiter()
                c6 = SD4
                SD5 = CStr(i) & AddDelimiter()
                SC40 = "80E" & AddDelimiter()

                If "" & DR("Whether_Opting_Taxtion").Trim.ToUpper = "NO" And AccYear >= 2023 Then

                    SC6 = "0.00" & AddDelimiter()
                    sc7 = "0.00" & AddDelimiter()

                ElseIf "" & DR("Whether_Opting_Taxtion").Trim.ToUpper = "YES" And AccYear >= 2020 And AccYear <= 2022 Then
                    SC6 = "0.00" & AddDelimiter()
                    sc7 = "0.00" & AddDelimiter()

                Else
                    SC6 = FormatNumber(Val("" & DR("Deductible80E")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                    sc7 = FormatNumber(Val("" & DR("Deduction80E")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()

                End If

                SE6 = "" & AddDelimiter()
                Strdwrite.Append(SD3 & d6 & bk & c6 & SD5 & SC40 & SC6 & sc7 & SE6 & SB7 & System.Environment.NewLine)
                i = i + 1
            End If
            ' 80G, like OTHERS and 80TTA, also fills the qualifying field, and the regime rule
            ' zeroes all three amounts.
            If Val("" & DR("Deduction80G")) > 0 Then
                iLineno = iLineno + 1
                SD3 = CStr(iLineno) & AddDelimiter()
                d6 = "C6A" & AddDelimiter()
                bk = BH3 & AddDelimiter()
                c6 = SD4
                SD5 = CStr(i) & AddDelimiter()
                SC40 = "80G" & AddDelimiter()

                If "" & DR("Whether_Opting_Taxtion").Trim.ToUpper = "NO" And AccYear >= 2023 Then
                    SC6 = "0.00" & AddDelimiter()
                    sc7 = "0.00" & AddDelimiter()
                    SE6 = "0.00" & AddDelimiter()
                ElseIf "" & DR("Whether_Opting_Taxtion").Trim.ToUpper = "YES" And AccYear >= 2020 And AccYear <= 2022 Then
                    SC6 = "0.00" & AddDelimiter()
                    sc7 = "0.00" & AddDelimiter()
                    SE6 = "0.00" & AddDelimiter()
                Else

                    SC6 = FormatNumber(Val("" & DR("Deductible80G")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                    sc7 = FormatNumber(Val("" & DR("Deduction80G")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                    ' Qual80G supplies the qualifying amount, formatted the same way as the other
                    ' two.
                    SE6 = FormatNumber(Val("" & DR("Qual80G")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                End If
                Strdwrite.Append(SD3 & d6 & bk & c6 & SD5 & SC40 & SC6 & sc7 & SE6 & SB7 & System.Environment.NewLine)
                i = i + 1
            End If
            ' 80TTA is the last section checked, so when positive it gets the row's highest line
            ' number and serial.
            If Val("" & DR("Deduction80TTA")) > 0 Then
                iLineno = iLineno + 1
                SD3 = CStr(iLineno) & AddDelimiter()
                d6 = "C6A" & AddDelimiter()
                bk = BH3 & AddDelimiter()
                c6 = SD4
                SD5 = CStr(i) & AddDelimiter()
                SC40 = "80TTA" & AddDelimiter()

                If "" & DR("Whether_Opting_Taxtion").Trim.ToUpper = "NO" And AccYear >= 2023 Then
                    SC6 = "0.00" & AddDelimiter()
                    sc7 = "0.00" & AddDelimiter()
                    SE6 = "0.00" & AddDelimiter()

                ElseIf "" & DR("Whether_Opting_Taxtion").Trim.ToUpper = "YES" And AccYear >= 2020 And AccYear <= 2022 Then
                    SC6 = "0.00" & AddDelimiter()
                    sc7 = "0.00" & AddDelimiter()
                    SE6 = "0.00" & AddDelimiter()
                Else
                    SC6 = FormatNumber(Val("" & DR("Deductible80TTA")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                    sc7 = FormatNumber(Val("" & DR("Deduction80TTA")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                    SE6 = FormatNumber(Val("" & DR("Qual80TTA")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                End If
                Strdwrite.Append(SD3 & d6 & bk & c6 & SD5 & SC40 & SC6 & sc7 & SE6 & SB7 & System.Environment.NewLine)
                i = i + 1
            End If


            salaryiLineCount = iLineno


        Else

            ' Before 2018, only 80CCE, 80CCF and OTHERS are written. Each carries a single amount
            ' in SC6, has empty sc7 and SE6, and gets no regime check.
            If Val("" & DR("Ded80CCE")) > 0 Then
                iLineno = iLineno + 1
                SD3 = CStr(iLineno) & AddDelimiter()
                d6 = "C6A" & AddDelimiter()
                bk = BH3 & AddDelimiter()
                c6 = SD4
                SD5 = CStr(i) & AddDelimiter()
                SC40 = "80CCE" & AddDelimiter()
                ' One column both decides inclusion and supplies the amount; a Ded80CCE of "45000"
                ' gives SC6 "45000.00".
                SC6 = FormatNumber(Val("" & DR("Ded80CCE")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                ' Empty fields keep their delimiters, so these records have the same field count
                ' as the 2018-and-later ones.
                sc7 = "" & AddDelimiter()
                SE6 = "" & AddDelimiter()
                Strdwrite.Append(SD3 & d6 & bk & c6 & SD5 & SC40 & SC6 & sc7 & SE6 & SB7 & System.Environment.NewLine)
                i = i + 1
            End If

            If Val("" & DR("Ded80CCF")) > 0 Then
                iLineno = iLineno + 1
                SD3 = CStr(iLineno) & AddDelimiter()
                d6 = "C6A" & AddDelimiter()
                bk = BH3 & AddDelimiter()
                c6 = SD4
                SD5 = CStr(i) & AddDelimiter()
                SC40 = "80CCF" & AddDelimiter()
                SC6 = FormatNumber(Val("" & DR("Ded80CCF")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                sc7 = "" & AddDelimiter()
                SE6 = "" & AddDelimiter()
                Strdwrite.Append(SD3 & d6 & bk & c6 & SD5 & SC40 & SC6 & sc7 & SE6 & SB7 & System.Environment.NewLine)
                i = i + 1
            End If

            ' OTHERS here reads OtherDeduction, not the _chapterVIA columns used from 2018 on.
            If Val("" & DR("OtherDeduction")) > 0 Then
                iLineno = iLineno + 1
                SD3 = CStr(iLineno) & AddDelimiter()
                d6 = "C6A" & AddDelimiter()
                bk = BH3 & AddDelimiter()
                c6 = SD4
                SD5 = CStr(i) & AddDelimiter()
                SC40 = "OTHERS" & AddDelimiter()
                SC6 = FormatNumber(Val("" & DR("OtherDeduction")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                sc7 = "" & AddDelimiter()
                SE6 = "" & AddDelimiter()
                Strdwrite.Append(SD3 & d6 & bk & c6 & SD5 & SC40 & SC6 & sc7 & SE6 & SB7 & System.Environment.NewLine)
                i = i + 1
            End If
        End If

        ' This runs on every path, including when nothing was emitted, so salaryiLineCount always
        ' equals the last line number used. Callers read the next free number here, since changes
        ' to the by-value iLineno are not seen outside.
        salaryiLineCount = iLineno
        ' The result is an empty string when no section had a positive amount.
        Return Strdwrite.ToString
    End Function


End Class
