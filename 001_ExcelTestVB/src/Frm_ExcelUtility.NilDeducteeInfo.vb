' Reads the worksheet row by row and turns each row that belongs to a given challan into one
' delimited "DD" text line, returning all such lines joined with newlines. Rows whose column 8
' value is zero or less are not emitted; they are copied field by field into the shared
' aNilChallan array, indexed by the shared iNilChallan counter. The shared flag isNilChallan lets
' only the first call that meets such rows collect them, so it must be False before the first call
' of a run. The shared iLineCount and dlDeducteeCount are left set for the caller, and the DD1 to
' DD42 fields are class-level buffers overwritten on each matched row.
Imports System.Text

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Emits lines only for rows with column 8 above zero and column 18 equal to iChallanSeqNo,
    ''' numbering them from LineCount + 1 and sequencing them from 1 within the challan. CD4 goes
    ''' into field 4 as given, with no delimiter added, so it must already carry its own. bAbondon
    ''' is only ever set to True here, never reset, and NilChallan is not read. Any exception shows
    ''' a message box and is rethrown.
    ''' </summary>
    Private Function setNILDeducteeInfo(iChallanSeqNo As Integer, BH3 As String, LineCount As Integer, Optional CD4 As String = "", Optional ByRef bAbondon As Boolean = False, Optional NilChallan As Boolean = False) As String
        Try
            Dim iCD4 As Integer
            Dim iLine As Integer
            ' Deductee sequence within this challan; starts at 1 and rises by one per emitted
            ' line.
            Dim DDSeq As Double
            Dim bNIL As Boolean
            Dim sb = New StringBuilder()
            DDSeq = 1

            ' Numeric challan number used only in the status message: "^" characters are removed
            ' and Val reads the leading number, so "7^" gives 7 and the default empty CD4 gives 0.
            iCD4 = Val(Replace(CD4, "^", ""))
            iLine = 0

            ' iLineCount is shared and advanced per emitted line, so after the call it is one past
            ' the last line number used; with LineCount 5 and two matching rows the lines are
            ' numbered 6 and 7 and iLineCount ends at 8.
            iLineCount = LineCount + 1
            ' iLine only feeds the status message and advances only for nil rows.
            iLine = iLineCount



            Dim fso As New Scripting.FileSystemObject

            Dim lastrow As Integer

            ' Rows are scanned from index 2 to the bottom of the used range, though a blank row
            ' usually ends the scan earlier.
            lastrow = MdlMain.sheet.GetDataRange.BottomRowIndex
            For r = 2 To lastrow
                ' An empty cell gives Val("") = 0, so blank rows also take this branch; the check
                ' inside stops them from being stored.
                If Val(MdlMain.sheet.Cells.Item(r, 8).DisplayText & "") <= 0 Then

                    ' bNIL is local and starts False, so once an earlier call has set
                    ' isNilChallan, later calls skip this block; within the call that first meets
                    ' a nil row, bNIL keeps the following nil rows flowing in.
                    If isNilChallan = False Or bNIL = True Then

                        ' A row with both column 0 and column 4 empty marks the end of the data
                        ' and must not become a nil entry.
                        If MdlMain.sheet.Cells.Item(r, 0).DisplayText.Trim = "" And MdlMain.sheet.Cells.Item(r, 4).DisplayText.Trim = "" Then
                            Exit For
                        End If

                        isNilChallan = True
                        bNIL = True
                        StartWaiting("Challan NO:" & iCD4 & " , Line No :" & iLine)
                        iLine += 1


                        ' iNilChallan is the next free slot; the array grows by one element per
                        ' nil row while keeping earlier entries.
                        ReDim Preserve aNilChallan(iNilChallan)
                        ' The line number stored is the current iLineCount, which this branch does
                        ' not advance.
                        aNilChallan(iNilChallan).DD1 = (iLineCount) & AddDelimiter()
                        aNilChallan(iNilChallan).DD2 = "DD" & AddDelimiter()
                        aNilChallan(iNilChallan).DD3 = BH3 & AddDelimiter()
                        aNilChallan(iNilChallan).DD4 = CD4
                        aNilChallan(iNilChallan).DD5 = DDSeq & AddDelimiter()
                        aNilChallan(iNilChallan).DD6 = "O" & AddDelimiter()
                        aNilChallan(iNilChallan).DD7 = "" & AddDelimiter()
                        aNilChallan(iNilChallan).DD8 = Trim(MdlMain.sheet.Cells.Item(r, 1).DisplayText) & AddDelimiter()
                        aNilChallan(iNilChallan).DD9 = "" & AddDelimiter()
                        aNilChallan(iNilChallan).DD10 = Trim(MdlMain.sheet.Cells.Item(r, 2).DisplayText) & AddDelimiter()
                        aNilChallan(iNilChallan).DD11 = "" & AddDelimiter()

                        aNilChallan(iNilChallan).DD12 = AddZero(Trim(MdlMain.sheet.Cells.Item(r, 3).DisplayText), 10) & AddDelimiter()

                        Dim s As String = Trim(MdlMain.sheet.Cells.Item(r, 4).DisplayText)
                        Dim rs1 As String = ""
                        Dim fr1 As String = vbTab
                        ' Each xplace call in this chain is passed a tab, line feed or carriage
                        ' return together with an empty string, so the column 4 text goes through
                        ' that cleanup both before and after the split.
                        Dim Str11 As String = xplace(s, fr1, rs1)
                        Dim rs As String = vbLf
                        Dim fr As String = ""
                        Dim Str1 As String = xplace(Str11, rs, fr)

                        Dim trc As String = ""
                        ' Splitting on single spaces and rejoining with one space gives back the
                        ' same spacing: "A  B" splits into "A", "" and "B", rejoins as " A  B",
                        ' and Trim yields "A  B", so inner double spaces are kept.
                        Dim a As Object = Split(xplace(Str1, vbCr, trc), " ", -1, CompareMethod.Text)

                        Dim Str As String = ""
                        Dim r1 As Double
                        For r1 = 0 To UBound(a)
                            Str = Str & Space(1) & a(r1)
                        Next r1
                        Str = Trim(Str)
                        Dim trc2 As String = Trim(Str)
                        Dim fr3 As String = vbTab
                        Dim Str2 As String = xplace(trc2, fr3, "")
                        Dim fr4 As String = vbLf
                        Dim Str3 As String = xplace(Str2, fr4, "")
                        Dim fr5 As String = vbCr
                        Dim Str4 As String = xplace(Str3, fr5, "")

                        Dim Str6 As String = Str4 & AddDelimiter()

                        aNilChallan(iNilChallan).DD13 = Str6

                        ' FormatNumber with 2 decimals, a leading zero and no grouping or
                        ' parentheses turns "1234.5" into "1234.50" and ".5" into "0.50"; a blank
                        ' or non-numeric cell raises an exception that reaches the Catch.
                        aNilChallan(iNilChallan).DD14 = FormatNumber(Trim(MdlMain.sheet.Cells.Item(r, 10).DisplayText), 2, True, False, False) & AddDelimiter()
                        aNilChallan(iNilChallan).DD15 = FormatNumber(Trim(MdlMain.sheet.Cells.Item(r, 11).DisplayText), 2, True, False, False) & AddDelimiter()
                        aNilChallan(iNilChallan).DD16 = FormatNumber(Trim(MdlMain.sheet.Cells.Item(r, 12).DisplayText), 2, True, False, False) & AddDelimiter()
                        aNilChallan(iNilChallan).DD17 = FormatNumber(Trim(MdlMain.sheet.Cells.Item(r, 13).DisplayText), 2, True, False, False) & AddDelimiter()
                        aNilChallan(iNilChallan).DD18 = "" & AddDelimiter()
                        aNilChallan(iNilChallan).DD19 = FormatNumber(Trim(MdlMain.sheet.Cells.Item(r, 15).DisplayText), 2, True, False, False) & AddDelimiter()
                        aNilChallan(iNilChallan).DD20 = "" & AddDelimiter()
                        aNilChallan(iNilChallan).DD21 = "" & AddDelimiter()
                        aNilChallan(iNilChallan).DD22 = FormatNumber(Trim(MdlMain.sheet.Cells.Item(r, 5).DisplayText), 2, True, False, False) & AddDelimiter()

                        ' The ddMMyyyy pattern yields eight digits with no separators, for example
                        ' 15 July 2013 becomes "15072013", so there is no slash, backslash or dash
                        ' for the xplace calls below to strip. Column 6 must hold a value CDate
                        ' can parse.
                        Dim DD23Date As String = CDate(MdlMain.sheet.Cells.Item(r, 6).DisplayText).ToString("ddMMyyyy")
                        aNilChallan(iNilChallan).DD23 = xplace(xplace(xplace(DD23Date, "/", ""), "\", ""), "-", "") & AddDelimiter()


                        ' A blank column 14 gives an empty field here instead of a CDate failure.
                        If MdlMain.sheet.Cells.Item(r, 14).DisplayText.ToString = "" Then
                            aNilChallan(iNilChallan).DD24 = "" & AddDelimiter()
                        Else
                            Dim DD24Date As String = CDate(MdlMain.sheet.Cells.Item(r, 14).DisplayText).ToString("ddMMyyyy")
                            aNilChallan(iNilChallan).DD24 = xplace(xplace(xplace(DD24Date, "/", ""), "\", ""), "-", "") & AddDelimiter()
                        End If


                        aNilChallan(iNilChallan).DD25 = "" & AddDelimiter()
                        ' Column 8 is written with four decimals, so "10" becomes "10.0000".
                        aNilChallan(iNilChallan).DD26 = FormatNumber(Trim(MdlMain.sheet.Cells.Item(r, 8).DisplayText), 4, True, False, False) & AddDelimiter()
                        aNilChallan(iNilChallan).DD27 = "" & AddDelimiter()
                        ' For AccYear 2013 onward field 28 is left empty and fields 33 and 34 take
                        ' the section code and column 20; for 2012 and earlier field 28 takes
                        ' column 7 and fields 33 to 42 are empty.
                        If AccYear > 2012 Then
                            aNilChallan(iNilChallan).DD28 = "" & AddDelimiter()
                        Else
                            aNilChallan(iNilChallan).DD28 = Trim(MdlMain.sheet.Cells.Item(r, 7).DisplayText) & AddDelimiter()
                        End If

                        aNilChallan(iNilChallan).DD29 = "" & AddDelimiter()
                        aNilChallan(iNilChallan).DD30 = Trim(MdlMain.sheet.Cells.Item(r, 19).DisplayText) & AddDelimiter()
                        aNilChallan(iNilChallan).DD31 = "" & AddDelimiter()
                        aNilChallan(iNilChallan).DD32 = "" & AddDelimiter()
                        ' This clears the class-level DD33 buffer, not the array entry, which is
                        ' set just below.
                        DD33 = ""
                        ' Column 0 text is kept in DD44 without a delimiter, unlike the other
                        ' fields; only nil entries get this field.
                        aNilChallan(iNilChallan).DD44 = Trim(MdlMain.sheet.Cells.Item(r, 0).DisplayText) & ""

                        If AccYear < 2013 Then
                            aNilChallan(iNilChallan).DD33 = "" & AddDelimiter()
                            aNilChallan(iNilChallan).DD34 = "" & AddDelimiter()
                            aNilChallan(iNilChallan).DD35 = "" & AddDelimiter()
                            aNilChallan(iNilChallan).DD36 = "" & AddDelimiter()
                            aNilChallan(iNilChallan).DD37 = "" & AddDelimiter()
                            aNilChallan(iNilChallan).DD38 = "" & AddDelimiter()
                            aNilChallan(iNilChallan).DD39 = "" & AddDelimiter()
                            aNilChallan(iNilChallan).DD40 = "" & AddDelimiter()
                            aNilChallan(iNilChallan).DD41 = "" & AddDelimiter()
                            aNilChallan(iNilChallan).DD42 = "" & AddDelimiter()
                        Else
                            aNilChallan(iNilChallan).DD33 = Trim(getSectionCodeFY2013(MdlMain.sheet.Cells.Item(r, 0).DisplayText)) & AddDelimiter()
                            aNilChallan(iNilChallan).DD34 = Trim(MdlMain.sheet.Cells.Item(r, 20).DisplayText) & AddDelimiter()
                            aNilChallan(iNilChallan).DD35 = "" & AddDelimiter()
                            aNilChallan(iNilChallan).DD36 = "" & AddDelimiter()
                            aNilChallan(iNilChallan).DD37 = "" & AddDelimiter()
                            aNilChallan(iNilChallan).DD38 = "" & AddDelimiter()
                            aNilChallan(iNilChallan).DD39 = "" & AddDelimiter()
                            aNilChallan(iNilChallan).DD40 = "" & AddDelimiter()
                            aNilChallan(iNilChallan).DD41 = "" & AddDelimiter()
                            aNilChallan(iNilChallan).DD42 = "" & AddDelimiter()
                        End If
                        iNilChallan = iNilChallan + 1
                    End If
                End If

                ' Runs for every row before the end checks: a row with a positive column 8 but a
                ' zero or blank column 18 sets the caller's bAbondon.
                If Val(MdlMain.sheet.Cells.Item(r, 18).DisplayText & "") = 0 And Val(MdlMain.sheet.Cells.Item(r, 8).DisplayText & "") > 0 Then
                    bAbondon = True ''''For Abondon challan
                End If
                ' Ends the scan at the first row with empty columns 0 and 4, including when the
                ' nil block was skipped.
                If MdlMain.sheet.Cells.Item(r, 0).DisplayText.Trim = "" And MdlMain.sheet.Cells.Item(r, 4).DisplayText.Trim = "" Then
                    Exit For
                End If
                If Val(MdlMain.sheet.Cells.Item(r, 8).DisplayText & "") > 0 Then


                    ' A positive row with an empty column 0 also ends the scan, so no later row is
                    ' read.
                    If Trim(MdlMain.sheet.Cells.Item(r, 0).DisplayText) = "" Then Exit For

                    ' Rows with a different sequence number in column 18 are skipped without
                    ' ending the scan.
                    If Val(MdlMain.sheet.Cells.Item(r, 18).DisplayText & "") = iChallanSeqNo Then

                        ' Same field layout as the nil entries above, but written into the shared
                        ' DD1 to DD42 buffers and emitted at once.
                        DD1 = iLineCount & AddDelimiter()
                        DD2 = "DD" & AddDelimiter()
                        DD3 = BH3 & AddDelimiter()
                        DD4 = CD4
                        DD5 = DDSeq & AddDelimiter()
                        DD6 = "O" & AddDelimiter()
                        DD7 = "" & AddDelimiter()
                        DD8 = Trim(MdlMain.sheet.Cells.Item(r, 1).DisplayText) & AddDelimiter()
                        DD9 = "" & AddDelimiter()
                        DD10 = Trim(MdlMain.sheet.Cells.Item(r, 2).DisplayText) & AddDelimiter()
                        DD11 = "" & AddDelimiter()

                        DD12 = AddZero(Trim(MdlMain.sheet.Cells.Item(r, 3).DisplayText), 10) & AddDelimiter()

                        Dim s As String = Trim(MdlMain.sheet.Cells.Item(r, 4).DisplayText)
                        Dim rs1 As String = ""
                        Dim fr1 As String = vbTab
                        Dim Str11 As String = xplace(s, fr1, rs1)
                        Dim rs As String = vbLf
                        Dim fr As String = ""
                        Dim Str1 As String = xplace(Str11, rs, fr)

                        Dim trc As String = ""
                        Dim a As Object = Split(xplace(Str1, vbCr, trc), " ", -1, CompareMethod.Text)

                        Dim Str As String = ""
                        Dim r1 As Double
                        For r1 = 0 To UBound(a)
                            Str = Str & Space(1) & a(r1)
                        Next r1
                        Str = Trim(Str)
                        Dim trc2 As String = Trim(Str)
                        Dim fr3 As String = vbTab
                        Dim Str2 As String = xplace(trc2, fr3, "")
                        Dim fr4 As String = vbLf
                        Dim Str3 As String = xplace(Str2, fr4, "")
                        Dim fr5 As String = vbCr
                        Dim Str4 As String = xplace(Str3, fr5, "")

                        Dim Str6 As String = Str4 & AddDelimiter()

                        DD13 = Str6

                        DD14 = FormatNumber(Trim(MdlMain.sheet.Cells.Item(r, 10).DisplayText), 2, True, False, False) & AddDelimiter()
                        DD15 = FormatNumber(Trim(MdlMain.sheet.Cells.Item(r, 11).DisplayText), 2, True, False, False) & AddDelimiter()
                        DD16 = FormatNumber(Trim(MdlMain.sheet.Cells.Item(r, 12).DisplayText), 2, True, False, False) & AddDelimiter()
                        DD17 = FormatNumber(Trim(MdlMain.sheet.Cells.Item(r, 13).DisplayText), 2, True, False, False) & AddDelimiter()
                        DD18 = "" & AddDelimiter()
                        DD19 = FormatNumber(Trim(MdlMain.sheet.Cells.Item(r, 15).DisplayText), 2, True, False, False) & AddDelimiter()
                        DD20 = "" & AddDelimiter()
                        DD21 = "" & AddDelimiter()
                        DD22 = FormatNumber(Trim(MdlMain.sheet.Cells.Item(r, 5).DisplayText), 2, True, False, False) & AddDelimiter()

                        Dim DD23Date = CDate(MdlMain.sheet.Cells.Item(r, 6).DisplayText).ToString("ddMMyyyy")
                        DD23 = xplace(xplace(xplace(DD23Date, "/", ""), "\", ""), "-", "") & AddDelimiter()
                        ' Unlike the nil branch, column 14 is converted without a blank check, so
                        ' here it must hold a date CDate can parse or the row raises an exception.
                        Dim DD24Date As String = CDate(MdlMain.sheet.Cells.Item(r, 14).DisplayText).ToString("ddMMyyyy")
                        DD24 = xplace(xplace(xplace(DD24Date, "/", ""), "\", ""), "-", "") & AddDelimiter()

                        DD25 = "" & AddDelimiter()
                        DD26 = FormatNumber(Trim(MdlMain.sheet.Cells.Item(r, 8).DisplayText), 4, True, False, False) & AddDelimiter()
                        DD27 = "" & AddDelimiter()
                        ' Same year split as in the nil branch; fields 39 to 42 are set empty
                        ' after the If for both years.
                        If AccYear > 2012 Then
                            DD28 = "" & AddDelimiter()
                        Else
                            DD28 = Trim(MdlMain.sheet.Cells.Item(r, 7).DisplayText) & AddDelimiter()
                        End If

                        DD29 = "" & AddDelimiter()
                        DD30 = Trim(MdlMain.sheet.Cells.Item(r, 19).DisplayText) & AddDelimiter()
                        DD31 = "" & AddDelimiter()
                        DD32 = "" & AddDelimiter()
                        DD33 = ""
                        If AccYear < 2013 Then
                            DD33 = "" & AddDelimiter()
                            DD34 = "" & AddDelimiter()
                            DD35 = "" & AddDelimiter()
                            DD36 = "" & AddDelimiter()
                            DD37 = "" & AddDelimiter()
                            DD38 = "" & AddDelimiter()
                        Else
                            DD33 = Trim(getSectionCodeFY2013(MdlMain.sheet.Cells.Item(r, 0).DisplayText)) & AddDelimiter()
                            DD34 = Trim(MdlMain.sheet.Cells.Item(r, 20).DisplayText) & AddDelimiter()
                            DD35 = "" & AddDelimiter()
                            DD36 = "" & AddDelimiter()
                            DD37 = "" & AddDelimiter()
                            DD38 = "" & AddDelimiter()
                        End If

                        DD39 = "" & AddDelimiter()
                        DD40 = "" & AddDelimiter()
                        DD41 = "" & AddDelimiter()
                        DD42 = "" & AddDelimiter()
                        ' The 42 fields are joined in order, the whole line is passed through
                        ' xplace with tab, line feed and carriage return each paired with an empty
                        ' string, and one newline ends each record.
                        sb.Append(xplace(xplace(xplace(DD1 & DD2 & DD3 & DD4 & DD5 & DD6 & DD7 & DD8 & DD9 & DD10 & DD11 & DD12 & DD13 & DD14 & DD15 & DD16 & DD17 & DD18 & DD19 & DD20 & DD21 & DD22 & DD23 & DD24 & DD25 & DD26 & DD27 & DD28 & DD29 & DD30 & DD31 & DD32 & DD33 & DD34 & DD35 & DD36 & DD37 & DD38 & DD39 & DD40 & DD41 & DD42, vbTab, ""), vbLf, ""), vbCr, "") & Environment.NewLine)
                        iLineCount += 1
                        DDSeq = DDSeq + 1
                        ' dlDeducteeCount takes DDSeq after the increment, so it is one more than
                        ' the number of lines emitted: three matching rows leave it at 4. If no
                        ' row matches it is not assigned.
                        dlDeducteeCount = DDSeq


                    End If
                End If

            Next r
            ' When no row matches, the result is an empty string.
            setNILDeducteeInfo = sb.ToString()
        Catch ex As Exception
            ' An error in any row ends up here. The message is shown and the error is passed on
            ' to the caller.
            MsgBox(ex.Message.ToString())
            Throw
        End Try
    End Function
End Class
