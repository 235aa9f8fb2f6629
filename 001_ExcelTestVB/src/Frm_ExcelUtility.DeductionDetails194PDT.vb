' Builds one employee's deduction lines for an export from a single DataRow and returns them as
' one text block. The form's AccYear picks the format. From 2018 on, up to fifteen "P6A" lines are
' written, one per section whose deduction column is positive. Before 2018, up to three "C6A"
' lines are written. Every field is followed by AddDelimiter(). The caller passes its current
' running line number and reads the new number back from the shared salaryiLineCount field, so it
' must read that field after this call returns and before it numbers any more lines.
Imports ExcelTestVB.Tax_Menu_Function
Imports Microsoft.VisualBasic.FileIO
Imports System.Text
Imports System.Web
Imports Newtonsoft.Json

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes one employee's deduction lines and returns them as one string, each line ending in
    ''' Environment.NewLine. If no amount is positive, the result is an empty string. An exception
    ''' is passed on to the caller. iLineno is
    ''' passed by value, so the caller gets the updated running number only through
    ''' salaryiLineCount.
    ''' </summary>
    Private Function setDeductionDetails194P_DT(iLineno As Double, BH3 As String, SD4 As String, savewhere As String, ByRef DR As DataRow) As String
        Dim fso As New Scripting.FileSystemObject
        Dim StrDeduction, Qual80C, Deduction80C, Deductible80C As String
        Dim strRelcd, strRelationship, strsec As String
        Dim strDeductor, strDeductee, strMisc As String
        Dim strSrno As String
        Dim dSrno As Double
        Dim sb As New StringBuilder
        ' The serial number restarts at 1 on every call and goes up only after a line is appended.
        ' A skipped section leaves no gap, so serials always run 1..n for this employee. The
        ' running line number in iLineno instead continues from the caller's value.
        dSrno = 1
        Try
            ' Branches on the form's AccYear. From 2018 on, there are fifteen section blocks,
            ' tested in a fixed order. That order fixes both the order of the output lines and
            ' their serial numbers. Example: the caller passes iLineno = 10, AccYear is 2021, and
            ' only Deduction80C = 150000 and Deduction80D = 25000 are positive. The result is two
            ' lines, numbered 11 and 12 with serials 1 and 2, and salaryiLineCount becomes 12.
            If AccYear >= 2018 Then
                ' "" & DR(...) turns a DBNull column into an empty string, and Val("") is 0, so a
                ' null or empty column skips the block. Zero or negative amounts skip it too. Val
                ' reads only the leading numeric part of the text, so "12abc" counts as 12.
                If Val("" & DR("Deduction80C")) > 0 Then
                    ' The line number is incremented before use, so the first line written gets
                    ' the caller's value plus one.
                    iLineno = iLineno + 1 : strDeductor = iLineno & AddDelimiter()
                    ' Field layout: line number, record tag, BH3, SD4, serial, section code, three
                    ' amounts. SD4 is appended as it is, with no AddDelimiter() after it, so its
                    ' text runs straight into the serial field.
                    strDeductee = "P6A" & AddDelimiter() : strsec = BH3 & AddDelimiter() : strRelcd = SD4 : strSrno = dSrno & AddDelimiter() : strRelationship = "80C" & AddDelimiter()
                    ' Both conditions must hold for the amounts to be zeroed. The flag is trimmed
                    ' and upper-cased, so " yes " matches. For AccYear 2018 or 2019 the real
                    ' amounts are always written, whatever the flag says.
                    If "" & DR("Whether_Opting_Taxtion").Trim.ToUpper = "YES" And AccYear >= 2020 Then
                        ' When the flag applies, the line is still written with three "0.00"
                        ' amounts. It therefore still uses up a line number and a serial.
                        Deduction80C = "0.00" & AddDelimiter() : Qual80C = "0.00" & AddDelimiter() : Deductible80C = "0.00" & AddDelimiter()
                    Else
                        ' FormatNumber keeps two decimals with a leading zero, no digit grouping
                        ' and a minus sign rather than parentheses. For example, 1234.5 becomes
                        ' "1234.50" and 0.5 becomes "0.50". The same formatting applies to every
                        ' amount field in this method.
                        Deduction80C = FormatNumber(Val("" & DR("Deduction80C")), 2, True, False, False) & AddDelimiter() : Qual80C = FormatNumber(Val("" & DR("Qual80C")), 2, True, False, False) & AddDelimiter() : Deductible80C = FormatNumber(Val("" & DR("Deductible80C")), 2, True, False, False) & AddDelimiter()
                    End If
                    ' Each line ends with Environment.NewLine. dSrno advances only after an
                    ' append, which keeps the serials contiguous.
                    sb.Append(strDeductor & strDeductee & strsec & strRelcd & strSrno & strRelationship & Deduction80C & Qual80C & Deductible80C & strMisc & Environment.NewLine) : dSrno = dSrno + 1
                End If
                If Val("" & DR("Deduction80CCC")) > 0 Then
                    iLineno = iLineno + 1 : strDeductor = iLineno & AddDelimiter()
                    strDeductee = "P6A" & AddDelimiter() : strsec = BH3 & AddDelimiter() : strRelcd = SD4 : strSrno = dSrno & AddDelimiter() : strRelationship = "80CCC" & AddDelimiter()
                    If "" & DR("Whether_Opting_Taxtion").Trim.ToUpper = "YES" And AccYear >= 2020 Then
                        Deduction80C = "0.00" & AddDelimiter() : Qual80C = "0.00" & AddDelimiter() : Deductible80C = "0.00" & AddDelimiter()
                    Else
                        ' For this section, the first amount field is read from Deductible80CCC
                        ' and the third from Deduction80CCC. The local variable names do not tell
                        ' you which column fills which field, so check the column names before
                        ' changing any of these assignments.
                        Deduction80C = FormatNumber(Val("" & DR("Deductible80CCC")), 2, True, False, False) & AddDelimiter() : Qual80C = FormatNumber(Val("" & DR("Qual80CCC")), 2, True, False, False) & AddDelimiter() : Deductible80C = FormatNumber(Val("" & DR("Deduction80CCC")), 2, True, False, False) & AddDelimiter()
                    End If
                    sb.Append(strDeductor & strDeductee & strsec & strRelcd & strSrno & strRelationship & Deduction80C & Qual80C & Deductible80C & strMisc & Environment.NewLine) : dSrno = dSrno + 1
                End If
                If Val("" & DR("Deduction80CCD_1")) > 0 Then
                    iLineno = iLineno + 1 : strDeductor = iLineno & AddDelimiter()
                    ' The section code written to the file is "80CCD(1)", while the source columns
                    ' use the suffix _1.
                    strDeductee = "P6A" & AddDelimiter() : strsec = BH3 & AddDelimiter() : strRelcd = SD4 : strSrno = dSrno & AddDelimiter() : strRelationship = "80CCD(1)" & AddDelimiter()
                    If "" & DR("Whether_Opting_Taxtion").Trim.ToUpper = "YES" And AccYear >= 2020 Then
                        Deduction80C = "0.00" & AddDelimiter() : Qual80C = "0.00" & AddDelimiter() : Deductible80C = "0.00" & AddDelimiter()
                    Else
                        ' As for 80CCC, the first amount field comes from the Deductible column
                        ' and the third from the Deduction column.
                        Deduction80C = FormatNumber(Val("" & DR("Deductible80CCD_1")), 2, True, False, False) & AddDelimiter() : Qual80C = FormatNumber(Val("" & DR("Qual80CCD_1")), 2, True, False, False) & AddDelimiter() : Deductible80C = FormatNumber(Val("" & DR("Deduction80CCD_1")), 2, True, False, False) & AddDelimiter()
                    End If
                    sb.Append(strDeductor & strDeductee & strsec & strRelcd & strSrno & strRelationship & Deduction80C & Qual80C & Deductible80C & strMisc & Environment.NewLine) : dSrno = dSrno + 1
                End If
                If Val("" & DR("Deduction80CCD_IB")) > 0 Then
                    iLineno = iLineno + 1 : strDeductor = iLineno & AddDelimiter()
                    ' The file's section code is "80CCD(1B)", while the columns are named with
                    ' _IB. Only the row values decide whether this line appears.
                    strDeductee = "P6A" & AddDelimiter() : strsec = BH3 & AddDelimiter() : strRelcd = SD4 : strSrno = dSrno & AddDelimiter() : strRelationship = "80CCD(1B)" & AddDelimiter()
                    If "" & DR("Whether_Opting_Taxtion").Trim.ToUpper = "YES" And AccYear >= 2020 Then
                        Deduction80C = "0.00" & AddDelimiter() : Qual80C = "0.00" & AddDelimiter() : Deductible80C = "0.00" & AddDelimiter()
                    Else
                        ' For this section, the fields follow the Deduction, Qual, Deductible
                        ' column order, the same as for 80C.
                        Deduction80C = FormatNumber(Val("" & DR("Deduction80CCD_IB")), 2, True, False, False) & AddDelimiter() : Qual80C = FormatNumber(Val("" & DR("Qual80CCD_IB")), 2, True, False, False) & AddDelimiter() : Deductible80C = FormatNumber(Val("" & DR("Deductible80CCD_IB")), 2, True, False, False) & AddDelimiter()
                    End If
                    sb.Append(strDeductor & strDeductee & strsec & strRelcd & strSrno & strRelationship & Deduction80C & Qual80C & Deductible80C & strMisc & Environment.NewLine) : dSrno = dSrno + 1
                End If
                If Val("" & DR("Deduction80D")) > 0 Then
                    iLineno = iLineno + 1 : strDeductor = iLineno & AddDelimiter()
                    strDeductee = "P6A" & AddDelimiter() : strsec = BH3 & AddDelimiter() : strRelcd = SD4 : strSrno = dSrno & AddDelimiter() : strRelationship = "80D" & AddDelimiter()
                    If "" & DR("Whether_Opting_Taxtion").Trim.ToUpper = "YES" And AccYear >= 2020 Then
                        Deduction80C = "0.00" & AddDelimiter() : Qual80C = "0.00" & AddDelimiter() : Deductible80C = "0.00" & AddDelimiter()
                    Else
                        ' The first amount field is read from Deductible80D and the third from
                        ' Deduction80D. The block is still triggered by Deduction80D alone.
                        Deduction80C = FormatNumber(Val("" & DR("Deductible80D")), 2, True, False, False) & AddDelimiter() : Qual80C = FormatNumber(Val("" & DR("Qual80D")), 2, True, False, False) & AddDelimiter() : Deductible80C = FormatNumber(Val("" & DR("Deduction80D")), 2, True, False, False) & AddDelimiter()
                    End If
                    sb.Append(strDeductor & strDeductee & strsec & strRelcd & strSrno & strRelationship & Deduction80C & Qual80C & Deductible80C & strMisc & Environment.NewLine) : dSrno = dSrno + 1
                End If
                If Val("" & DR("Deduction80E")) > 0 Then
                    iLineno = iLineno + 1 : strDeductor = iLineno & AddDelimiter()
                    strDeductee = "P6A" & AddDelimiter() : strsec = BH3 & AddDelimiter() : strRelcd = SD4 : strSrno = dSrno & AddDelimiter() : strRelationship = "80E" & AddDelimiter()
                    If "" & DR("Whether_Opting_Taxtion").Trim.ToUpper = "YES" And AccYear >= 2020 Then
                        Deduction80C = "0.00" & AddDelimiter() : Qual80C = "0.00" & AddDelimiter() : Deductible80C = "0.00" & AddDelimiter()
                    Else
                        Deduction80C = FormatNumber(Val("" & DR("Deductible80E")), 2, True, False, False) & AddDelimiter() : Qual80C = FormatNumber(Val("" & DR("Qual80E")), 2, True, False, False) & AddDelimiter() : Deductible80C = FormatNumber(Val("" & DR("Deduction80E")), 2, True, False, False) & AddDelimiter()
                    End If
                    sb.Append(strDeductor & strDeductee & strsec & strRelcd & strSrno & strRelationship & Deduction80C & Qual80C & Deductible80C & strMisc & Environment.NewLine) : dSrno = dSrno + 1
                End If
                If Val("" & DR("Deduction80G")) > 0 Then
                    iLineno = iLineno + 1 : strDeductor = iLineno & AddDelimiter()
                    strDeductee = "P6A" & AddDelimiter() : strsec = BH3 & AddDelimiter() : strRelcd = SD4 : strSrno = dSrno & AddDelimiter() : strRelationship = "80G" & AddDelimiter()
                    If "" & DR("Whether_Opting_Taxtion").Trim.ToUpper = "YES" And AccYear >= 2020 Then
                        Deduction80C = "0.00" & AddDelimiter() : Qual80C = "0.00" & AddDelimiter() : Deductible80C = "0.00" & AddDelimiter()
                    Else
                        Deduction80C = FormatNumber(Val("" & DR("Deductible80G")), 2, True, False, False) & AddDelimiter() : Qual80C = FormatNumber(Val("" & DR("Qual80G")), 2, True, False, False) & AddDelimiter() : Deductible80C = FormatNumber(Val("" & DR("Deduction80G")), 2, True, False, False) & AddDelimiter()
                    End If
                    sb.Append(strDeductor & strDeductee & strsec & strRelcd & strSrno & strRelationship & Deduction80C & Qual80C & Deductible80C & strMisc & Environment.NewLine) : dSrno = dSrno + 1
                End If
                ' Triggered by Deduction80TTB. Its amounts follow the Deductible, Qual, Deduction
                ' column order used by most sections here.
                If Val("" & DR("Deduction80TTB")) > 0 Then
                    iLineno = iLineno + 1 : strDeductor = iLineno & AddDelimiter()
                    strDeductee = "P6A" & AddDelimiter() : strsec = BH3 & AddDelimiter() : strRelcd = SD4 : strSrno = dSrno & AddDelimiter() : strRelationship = "80TTB" & AddDelimiter()
                    If "" & DR("Whether_Opting_Taxtion").Trim.ToUpper = "YES" And AccYear >= 2020 Then
                        Deduction80C = "0.00" & AddDelimiter() : Qual80C = "0.00" & AddDelimiter() : Deductible80C = "0.00" & AddDelimiter()
                    Else
                        Deduction80C = FormatNumber(Val("" & DR("Deductible80TTB")), 2, True, False, False) & AddDelimiter() : Qual80C = FormatNumber(Val("" & DR("Qual80TTB")), 2, True, False, False) & AddDelimiter() : Deductible80C = FormatNumber(Val("" & DR("Deduction80TTB")), 2, True, False, False) & AddDelimiter()
                    End If
                    sb.Append(strDeductor & strDeductee & strsec & strRelcd & strSrno & strRelationship & Deduction80C & Qual80C & Deductible80C & strMisc & Environment.NewLine) : dSrno = dSrno + 1
                End If
                If Val("" & DR("Deduction80DD")) > 0 Then
                    iLineno = iLineno + 1 : strDeductor = iLineno & AddDelimiter()
                    strDeductee = "P6A" & AddDelimiter() : strsec = BH3 & AddDelimiter() : strRelcd = SD4 : strSrno = dSrno & AddDelimiter() : strRelationship = "80DD" & AddDelimiter()
                    If "" & DR("Whether_Opting_Taxtion").Trim.ToUpper = "YES" And AccYear >= 2020 Then
                        Deduction80C = "0.00" & AddDelimiter() : Qual80C = "0.00" & AddDelimiter() : Deductible80C = "0.00" & AddDelimiter()
                    Else
                        ' 80DD fills its fields in the Deduction, Qual, Deductible column order,
                        ' like 80C and 80CCD(1B).
                        Deduction80C = FormatNumber(Val("" & DR("Deduction80DD")), 2, True, False, False) & AddDelimiter() : Qual80C = FormatNumber(Val("" & DR("Qual80DD")), 2, True, False, False) & AddDelimiter() : Deductible80C = FormatNumber(Val("" & DR("Deductible80DD")), 2, True, False, False) & AddDelimiter()
                    End If
                    sb.Append(strDeductor & strDeductee & strsec & strRelcd & strSrno & strRelationship & Deduction80C & Qual80C & Deductible80C & strMisc & Environment.NewLine) : dSrno = dSrno + 1
                End If
                If Val("" & DR("Deduction80EE")) > 0 Then
                    iLineno = iLineno + 1 : strDeductor = iLineno & AddDelimiter()
                    strDeductee = "P6A" & AddDelimiter() : strsec = BH3 & AddDelimiter() : strRelcd = SD4 : strSrno = dSrno & AddDelimiter() : strRelationship = "80EE" & AddDelimiter()
                    If "" & DR("Whether_Opting_Taxtion").Trim.ToUpper = "YES" And AccYear >= 2020 Then
                        Deduction80C = "0.00" & AddDelimiter() : Qual80C = "0.00" & AddDelimiter() : Deductible80C = "0.00" & AddDelimiter()
                    Else
                        Deduction80C = FormatNumber(Val("" & DR("Deductible80EE")), 2, True, False, False) & AddDelimiter() : Qual80C = FormatNumber(Val("" & DR("Qual80EE")), 2, True, False, False) & AddDelimiter() : Deductible80C = FormatNumber(Val("" & DR("Deduction80EE")), 2, True, False, False) & AddDelimiter()
                    End If
                    sb.Append(strDeductor & strDeductee & strsec & strRelcd & strSrno & strRelationship & Deduction80C & Qual80C & Deductible80C & strMisc & Environment.NewLine) : dSrno = dSrno + 1
                End If
                If Val("" & DR("Deduction80EEA")) > 0 Then
                    iLineno = iLineno + 1 : strDeductor = iLineno & AddDelimiter()
                    strDeductee = "P6A" & AddDelimiter() : strsec = BH3 & AddDelimiter() : strRelcd = SD4 : strSrno = dSrno & AddDelimiter() : strRelationship = "80EEA" & AddDelimiter()
                    If "" & DR("Whether_Opting_Taxtion").Trim.ToUpper = "YES" And AccYear >= 2020 Then
                        Deduction80C = "0.00" & AddDelimiter() : Qual80C = "0.00" & AddDelimiter() : Deductible80C = "0.00" & AddDelimiter()
                    Else
                        Deduction80C = FormatNumber(Val("" & DR("Deductible80EEA")), 2, True, False, False) & AddDelimiter() : Qual80C = FormatNumber(Val("" & DR("Qual80EEA")), 2, True, False, False) & AddDelimiter() : Deductible80C = FormatNumber(Val("" & DR("Deduction80EEA")), 2, True, False, False) & AddDelimiter()
                    End If
                    sb.Append(strDeductor & strDeductee & strsec & strRelcd & strSrno & strRelationship & Deduction80C & Qual80C & Deductible80C & strMisc & Environment.NewLine) : dSrno = dSrno + 1
                End If
                If Val("" & DR("Deduction80GG")) > 0 Then
                    iLineno = iLineno + 1 : strDeductor = iLineno & AddDelimiter()
                    strDeductee = "P6A" & AddDelimiter() : strsec = BH3 & AddDelimiter() : strRelcd = SD4 : strSrno = dSrno & AddDelimiter() : strRelationship = "80GG" & AddDelimiter()
                    If "" & DR("Whether_Opting_Taxtion").Trim.ToUpper = "YES" And AccYear >= 2020 Then
                        Deduction80C = "0.00" & AddDelimiter() : Qual80C = "0.00" & AddDelimiter() : Deductible80C = "0.00" & AddDelimiter()
                    Else
                        Deduction80C = FormatNumber(Val("" & DR("Deductible80GG")), 2, True, False, False) & AddDelimiter() : Qual80C = FormatNumber(Val("" & DR("Qual80GG")), 2, True, False, False) & AddDelimiter() : Deductible80C = FormatNumber(Val("" & DR("Deduction80GG")), 2, True, False, False) & AddDelimiter()
                    End If
                    sb.Append(strDeductor & strDeductee & strsec & strRelcd & strSrno & strRelationship & Deduction80C & Qual80C & Deductible80C & strMisc & Environment.NewLine) : dSrno = dSrno + 1
                End If
                If Val("" & DR("Deduction80GGC")) > 0 Then
                    iLineno = iLineno + 1 : strDeductor = iLineno & AddDelimiter()
                    strDeductee = "P6A" & AddDelimiter() : strsec = BH3 & AddDelimiter() : strRelcd = SD4 : strSrno = dSrno & AddDelimiter() : strRelationship = "80GGC" & AddDelimiter()
                    If "" & DR("Whether_Opting_Taxtion").Trim.ToUpper = "YES" And AccYear >= 2020 Then
                        Deduction80C = "0.00" & AddDelimiter() : Qual80C = "0.00" & AddDelimiter() : Deductible80C = "0.00" & AddDelimiter()
                    Else
                        Deduction80C = FormatNumber(Val("" & DR("Deductible80GGC")), 2, True, False, False) & AddDelimiter() : Qual80C = FormatNumber(Val("" & DR("Qual80GGC")), 2, True, False, False) & AddDelimiter() : Deductible80C = FormatNumber(Val("" & DR("Deduction80GGC")), 2, True, False, False) & AddDelimiter()
                    End If
                    sb.Append(strDeductor & strDeductee & strsec & strRelcd & strSrno & strRelationship & Deduction80C & Qual80C & Deductible80C & strMisc & Environment.NewLine) : dSrno = dSrno + 1
                End If
                If Val("" & DR("Deduction80U")) > 0 Then
                    iLineno = iLineno + 1 : strDeductor = iLineno & AddDelimiter()
                    strDeductee = "P6A" & AddDelimiter() : strsec = BH3 & AddDelimiter() : strRelcd = SD4 : strSrno = dSrno & AddDelimiter() : strRelationship = "80U" & AddDelimiter()
                    If "" & DR("Whether_Opting_Taxtion").Trim.ToUpper = "YES" And AccYear >= 2020 Then
                        Deduction80C = "0.00" & AddDelimiter() : Qual80C = "0.00" & AddDelimiter() : Deductible80C = "0.00" & AddDelimiter()
                    Else
                        Deduction80C = FormatNumber(Val("" & DR("Deductible80U")), 2, True, False, False) & AddDelimiter() : Qual80C = FormatNumber(Val("" & DR("Qual80U")), 2, True, False, False) & AddDelimiter() : Deductible80C = FormatNumber(Val("" & DR("Deduction80U")), 2, True, False, False) & AddDelimiter()
                    End If
                    sb.Append(strDeductor & strDeductee & strsec & strRelcd & strSrno & strRelationship & Deduction80C & Qual80C & Deductible80C & strMisc & Environment.NewLine) : dSrno = dSrno + 1
                End If
                ' The catch-all "OTHERS" line is tested last, so when present it always carries
                ' the highest serial on this path.
                If Val("" & DR("OtherDeduction_chapterVIA")) > 0 Then
                    iLineno = iLineno + 1 : strDeductor = iLineno & AddDelimiter()
                    strDeductee = "P6A" & AddDelimiter() : strsec = BH3 & AddDelimiter() : strRelcd = SD4 : strSrno = dSrno & AddDelimiter() : strRelationship = "OTHERS" & AddDelimiter()
                    If "" & DR("Whether_Opting_Taxtion").Trim.ToUpper = "YES" And AccYear >= 2020 Then
                        Deduction80C = "0.00" & AddDelimiter() : Qual80C = "0.00" & AddDelimiter() : Deductible80C = "0.00" & AddDelimiter()
                    Else
                        ' For OTHERS, the three fields come from OtherDeductible_chapterVIA,
                        ' OtherDeduction_chapterVIA and OtherQual_chapterVIA, in that order.
                        Deduction80C = FormatNumber(Val("" & DR("OtherDeductible_chapterVIA")), 2, True, False, False) & AddDelimiter() : Qual80C = FormatNumber(Val("" & DR("OtherDeduction_chapterVIA")), 2, True, False, False) & AddDelimiter() : Deductible80C = FormatNumber(Val("" & DR("OtherQual_chapterVIA")), 2, True, False, False) & AddDelimiter()
                    End If
                    sb.Append(strDeductor & strDeductee & strsec & strRelcd & strSrno & strRelationship & Deduction80C & Qual80C & Deductible80C & strMisc & Environment.NewLine) : dSrno = dSrno + 1
                End If
                ' Publishes the running line number for the caller. The same value is assigned
                ' again after the branch, so that assignment covers both year paths.
                salaryiLineCount = iLineno
            Else
                ' The path before 2018 writes "C6A" lines for just three sections. It never checks
                ' Whether_Opting_Taxtion, so amounts are always taken from the row.
                If Val("" & DR("Ded80CCE")) > 0 Then
                    iLineno = iLineno + 1 : strDeductor = iLineno & AddDelimiter()
                    ' The section code "80CCE" goes into the same field position that the P6A
                    ' lines use for their section code.
                    strDeductee = "C6A" & AddDelimiter() : strsec = BH3 & AddDelimiter() : strRelcd = SD4 : strSrno = dSrno & AddDelimiter() : strRelationship = "80CCE" & AddDelimiter()
                    ' Only the first amount is filled. The other two fields are empty, but each
                    ' still gets its delimiter, so a C6A line has the same number of fields as a
                    ' P6A line.
                    Deduction80C = FormatNumber(Val("" & DR("Ded80CCE")), 2, True, False, False) & AddDelimiter() : Qual80C = "" & AddDelimiter() : Deductible80C = "" & AddDelimiter()
                    sb.Append(strDeductor & strDeductee & strsec & strRelcd & strSrno & strRelationship & Deduction80C & Qual80C & Deductible80C & strMisc & Environment.NewLine) : dSrno = dSrno + 1
                End If
                If Val("" & DR("Ded80CCF")) > 0 Then
                    iLineno = iLineno + 1 : strDeductor = iLineno & AddDelimiter()
                    strDeductee = "C6A" & AddDelimiter() : strsec = BH3 & AddDelimiter() : strRelcd = SD4 : strSrno = dSrno & AddDelimiter() : strRelationship = "80CCF" & AddDelimiter()
                    ' Same layout as the 80CCE line: one formatted amount followed by two empty
                    ' fields.
                    Deduction80C = FormatNumber(Val("" & DR("Ded80CCF")), 2, True, False, False) & AddDelimiter() : Qual80C = "" & AddDelimiter() : Deductible80C = "" & AddDelimiter()
                    sb.Append(strDeductor & strDeductee & strsec & strRelcd & strSrno & strRelationship & Deduction80C & Qual80C & Deductible80C & strMisc & Environment.NewLine) : dSrno = dSrno + 1
                End If
                ' On this path, the "OTHERS" line reads the plain OtherDeduction column, not the
                ' chapter VIA columns used from 2018 on.
                If Val("" & DR("OtherDeduction")) > 0 Then
                    iLineno = iLineno + 1 : strDeductor = iLineno & AddDelimiter()
                    strDeductee = "C6A" & AddDelimiter() : strsec = BH3 & AddDelimiter() : strRelcd = SD4 : strSrno = dSrno & AddDelimiter() : strRelationship = "OTHERS" & AddDelimiter()
                    Deduction80C = FormatNumber(Val("" & DR("OtherDeduction")), 2, True, False, False) & AddDelimiter() : Qual80C = "" & AddDelimiter() : Deductible80C = "" & AddDelimiter()
                    sb.Append(strDeductor & strDeductee & strsec & strRelcd & strSrno & strRelationship & Deduction80C & Qual80C & Deductible80C & strMisc & Environment.NewLine) : dSrno = dSrno + 1
                End If
            End If
            ' Runs on both year paths. If no section qualifies, salaryiLineCount ends up equal to
            ' the number the caller passed in. If an exception is thrown before this point, the
            ' field is not updated by this call on the pre-2018 path.
            salaryiLineCount = iLineno

            ' An empty builder gives "", so a row with no positive amounts adds nothing to the
            ' caller's output.
            StrDeduction = sb.ToString
        Catch ex As Exception
            ' A bare Throw rethrows with the original stack trace. Any lines already built in sb
            ' are discarded and no text is returned.
            Throw
        End Try
        ' Reached only when no exception occurred. The result holds every line built, in block
        ' order.
        Return StrDeduction
    End Function

End Class
