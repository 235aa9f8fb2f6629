' Part of the Frm_ExcelUtility form that turns rows of the loaded worksheet into delimited "DD"
' lines for one challan sequence number. setNILDeducteeInfo27Q walks the rows in order. Rows with
' a zero or blank amount in column 8 are copied field by field into the class-level aNilChallan
' array at slot iNilChallan. Rows with a positive amount whose column 18 matches the challan
' become text lines in the returned string. The method reads and updates class state (sheet,
' AccYear, iLineCount, dlDeducteeCount, isNilChallan, iNilChallan, aNilChallan and the DD1–DD42
' fields), so calls for different challans share numbering and the nil-row gate.
Partial Public Class Frm_ExcelUtility
    Inherits Form

    ''' <summary>
    ''' Builds one delimited DD line for every row whose column 18 equals iChallanSeqNo and whose
    ''' column 8 is above zero, and returns them as one string with each line ending in
    ''' Environment.NewLine. Rows whose column 8 is zero or less go to aNilChallan instead of the
    ''' returned string. Any exception shows a message box and is passed on to the caller.
    ''' </summary>
    Private Function setNILDeducteeInfo27Q(ByVal iChallanSeqNo As Integer, ByVal BH3 As String, ByVal LineCount As Integer, Optional ByVal CD4 As String = "",
                                           Optional ByRef bAbondon As Boolean = False, Optional ByVal NilChallan As Boolean = False) As String
        Try
            Dim IsNil As Boolean
            Dim dNilDeducteecount As Double
            Dim strPOS As String
            Dim RefNo As Object
            Dim strDedu As String
            Dim k As Double
            Dim strRemnew As String
            strDedu = ""
            Dim sb As New System.Text.StringBuilder

            ' The deductee serial starts at 1 on every call and goes up only when a line is
            ' written, so it counts matched rows within this challan.
            dNilDeducteecount = 1
            ' iLineCount is a class field. After the call it holds one past the last line number
            ' written, so the caller can go on numbering from there.
            iLineCount = LineCount + 1
            Dim _FSO As New Scripting.FileSystemObject

            ' Rows 2 up to one less than the data range's bottom row index are scanned, unless a
            ' blank row ends the scan first.
            For r = 2 To sheet.GetDataRange.BottomRowIndex - 1
                ' Val treats "0.00" and empty text as 0, so a blank amount counts as nil. If
                ' isNilChallan is False on entry, the first nil row sets both flags, and later nil
                ' rows keep qualifying through IsNil. If isNilChallan is already True on entry,
                ' IsNil starts False, so no nil rows are collected in this call.
                If Val(sheet.Cells(r, 8).DisplayText & "") <= 0 AndAlso (Not isNilChallan Or IsNil) Then
                    If sheet.Cells(r, 0).DisplayText.Trim() = "" And sheet.Cells(r, 4).DisplayText.Trim() = "" Then
                        Exit For
                    End If

                    isNilChallan = True
                    IsNil = True

                    ' iNilChallan is the next free slot. With iNilChallan = 0 the array grows to
                    ' one element, and earlier entries are kept.
                    ReDim Preserve aNilChallan(iNilChallan)
                    ' DD1 and DD5 take the current line number and serial. Neither is advanced for
                    ' nil rows, so a nil entry carries the numbers the next written line will get.
                    aNilChallan(iNilChallan).DD1 = CStr(iLineCount) & AddDelimiter()
                    aNilChallan(iNilChallan).DD2 = "DD" & AddDelimiter()
                    aNilChallan(iNilChallan).DD3 = BH3 & AddDelimiter()
                    ' Unlike the neighbouring fields, CD4 gets no delimiter appended here.
                    aNilChallan(iNilChallan).DD4 = CD4
                    aNilChallan(iNilChallan).DD5 = CStr(dNilDeducteecount) & AddDelimiter()
                    aNilChallan(iNilChallan).DD6 = "O" & AddDelimiter()
                    aNilChallan(iNilChallan).DD7 = AddDelimiter() & ""
                    aNilChallan(iNilChallan).DD8 = Trim(sheet.Cells(r, 1).DisplayText) & AddDelimiter()
                    aNilChallan(iNilChallan).DD9 = AddDelimiter() & ""

                    aNilChallan(iNilChallan).DD10 = Trim(sheet.Cells(r, 2).DisplayText) & AddDelimiter()
                    aNilChallan(iNilChallan).DD11 = AddDelimiter() & ""
                    aNilChallan(iNilChallan).DD12 = AddZero(Trim(sheet.Cells(r, 3).DisplayText), 10) & AddDelimiter()

                    ' Tabs, line feeds and carriage returns are removed from column 4, and the
                    ' text is split on single spaces and rejoined with one space. Runs of spaces
                    ' give empty parts, so they survive and only the ends are trimmed.
                    RefNo = Split(xplace(xplace(xplace(Trim(sheet.Cells(r, 4).DisplayText), vbTab, ""), vbLf, ""), vbCr, ""), " ", , vbTextCompare)
                    strDedu = ""
                    ' strDedu keeps the column 2 text (the same value as DD10) for the placeholder
                    ' test further down.
                    strDedu = DBNullToStr(sheet.Cells(r, 2).DisplayText)
                    strRemnew = ""
                    For k = 0 To UBound(RefNo)
                        strRemnew = strRemnew & Space(1) & RefNo(k)
                    Next
                    strRemnew = Trim(strRemnew)
                    aNilChallan(iNilChallan).DD13 = xplace(xplace(xplace(Trim(strRemnew), vbTab, ""), vbLf, ""), vbCr, "") & AddDelimiter()
                    ' FormatNumber gives two decimals, a leading zero, a minus sign rather than
                    ' parentheses, and no grouping. For example "1500" becomes "1500.00" and ".5"
                    ' becomes "0.50". Text that is not numeric throws and reaches the Catch.
                    aNilChallan(iNilChallan).DD14 = FormatNumber(Trim(sheet.Cells(r, 10).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()

                    aNilChallan(iNilChallan).DD15 = FormatNumber(Trim(sheet.Cells(r, 11).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                    aNilChallan(iNilChallan).DD16 = FormatNumber(Trim(sheet.Cells(r, 12).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                    aNilChallan(iNilChallan).DD17 = FormatNumber(Trim(sheet.Cells(r, 13).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                    aNilChallan(iNilChallan).DD18 = AddDelimiter() & ""
                    aNilChallan(iNilChallan).DD19 = FormatNumber(Trim(sheet.Cells(r, 15).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()

                    aNilChallan(iNilChallan).DD20 = AddDelimiter() & ""
                    aNilChallan(iNilChallan).DD21 = AddDelimiter() & ""
                    aNilChallan(iNilChallan).DD22 = FormatNumber(Trim(sheet.Cells(r, 5).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()

                    ' CDate parses the display text with the current culture. Formatting as
                    ' ddMMyyyy turns 5 April 2016 into "05042016", and the replacements then
                    ' remove any "/", "\" or "-".
                    Dim chkDate = CDate(sheet.Cells(r, 6).DisplayText).ToString("ddMMyyyy")
                    aNilChallan(iNilChallan).DD23 = xplace(xplace(xplace(chkDate, "/", ""), "\", ""), "-", "") & AddDelimiter()
                    ' For nil rows, column 14 may be empty and then gives an empty field.
                    If sheet.Cells(r, 14).DisplayText.ToString <> "" Then
                        Dim myDate = CDate(sheet.Cells(r, 14).DisplayText).ToString("ddMMyyyy")
                        aNilChallan(iNilChallan).DD24 = xplace(xplace(xplace(myDate, "/", ""), "\", ""), "-", "") & AddDelimiter()
                    Else
                        aNilChallan(iNilChallan).DD24 = AddDelimiter() & ""
                    End If
                    aNilChallan(iNilChallan).DD25 = AddDelimiter() & ""
                    ' The amount uses four decimals, so "0" becomes "0.0000".
                    aNilChallan(iNilChallan).DD26 = FormatNumber(Trim(sheet.Cells(r, 8).DisplayText), 4, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                    aNilChallan(iNilChallan).DD27 = AddDelimiter() & ""
                    ' Column 7 is written into DD28 only for years up to 2012. Later years leave
                    ' the field empty.
                    If AccYear > 2012 Then
                        aNilChallan(iNilChallan).DD28 = AddDelimiter() & ""
                    Else
                        aNilChallan(iNilChallan).DD28 = Trim(sheet.Cells(r, 7).DisplayText) & AddDelimiter()
                    End If
                    aNilChallan(iNilChallan).DD29 = AddDelimiter() & ""
                    aNilChallan(iNilChallan).DD30 = Trim(sheet.Cells(r, 19).DisplayText) & AddDelimiter()
                    aNilChallan(iNilChallan).DD31 = AddDelimiter() & ""
                    aNilChallan(iNilChallan).DD32 = AddDelimiter() & ""
                    ' This clears the class field DD33, not the array element. The element's DD33
                    ' is set by the year branches below.
                    DD33 = ""

                    ' DD44 keeps the raw column 0 text with no delimiter. It is stored on the
                    ' entry but is not one of the fields joined into a line here.
                    aNilChallan(iNilChallan).DD44 = Trim(sheet.Cells(r, 0).DisplayText) & ""
                    If AccYear > 2012 Then
                        ' Nil entries take their section code from getSectionCode27, while written
                        ' lines use getSectionCodeFY2013.
                        aNilChallan(iNilChallan).DD33 = Trim(getSectionCode27(sheet.Cells(r, 0).DisplayText)) & AddDelimiter()
                        aNilChallan(iNilChallan).DD34 = Trim(sheet.Cells(r, 20).DisplayText) & AddDelimiter()
                        aNilChallan(iNilChallan).DD35 = Trim(sheet.Cells(r, 21).DisplayText) & AddDelimiter()
                        aNilChallan(iNilChallan).DD36 = getRemittanceCode(Trim(sheet.Cells(r, 22).DisplayText)) & AddDelimiter()
                        aNilChallan(iNilChallan).DD37 = Trim(sheet.Cells(r, 23).DisplayText) & AddDelimiter()
                        aNilChallan(iNilChallan).DD38 = getCountryCode(Trim(sheet.Cells(r, 24).DisplayText)) & AddDelimiter()
                        ' For years 2013 to 2015, neither this branch nor the AccYear < 2013
                        ' branch assigns DD39–DD42 of this element.
                        If AccYear >= 2016 Then
                            Dim stradd As String
                            stradd = ""
                            ' Columns 25 to 31 are upper-cased and joined with single spaces,
                            ' trimming after each step so blank parts leave no gaps. For example
                            ' "12 ", "" and "Main St" give "12 MAIN ST".
                            stradd = Trim(UCase(DBNullToStr(sheet.Cells(r, 25).DisplayText))) & ""
                            stradd = Trim(stradd)
                            stradd = stradd & " " & Trim(UCase(DBNullToStr(sheet.Cells(r, 26).DisplayText)))
                            stradd = Trim(stradd)
                            stradd = stradd & " " & Trim(UCase(DBNullToStr(sheet.Cells(r, 27).DisplayText)))
                            stradd = Trim(stradd)
                            stradd = stradd & " " & Trim(UCase(DBNullToStr(sheet.Cells(r, 28).DisplayText)))
                            stradd = Trim(stradd)
                            stradd = stradd & " " & Trim(UCase(DBNullToStr(sheet.Cells(r, 29).DisplayText)))
                            stradd = Trim(stradd)
                            stradd = stradd & " " & Trim(UCase(DBNullToStr(sheet.Cells(r, 30).DisplayText)))
                            stradd = Trim(stradd)
                            stradd = stradd & " " & Trim(UCase(DBNullToStr(sheet.Cells(r, 31).DisplayText)))
                            stradd = Trim(stradd)
                            ' Rows that reach this point always have column 8 at or below 0, so
                            ' the "< 20" test always holds. The outcome rests on the year and on
                            ' whether column 2 holds one of the three placeholder texts.
                            If AccYear >= 2016 And Val(sheet.Cells(r, 8).DisplayText) < 20 And (Trim(strDedu) = "PANNOTAVBL" Or Trim(strDedu) = "PANINVALID" Or Trim(strDedu) = "PANAPPLIED") Then
                                aNilChallan(iNilChallan).DD39 = Trim(UCase(DBNullToStr(sheet.Cells(r, 34).DisplayText))) & AddDelimiter() 'Last Name
                                aNilChallan(iNilChallan).DD40 = Trim(UCase(DBNullToStr(sheet.Cells(r, 35).DisplayText))) & AddDelimiter() 'First name
                                aNilChallan(iNilChallan).DD41 = stradd & AddDelimiter() 'address
                                aNilChallan(iNilChallan).DD42 = Trim(UCase(DBNullToStr(sheet.Cells(r, 36).DisplayText))) & AddDelimiter() 'Pincode
                            Else
                                aNilChallan(iNilChallan).DD39 = AddDelimiter() & ""
                                aNilChallan(iNilChallan).DD40 = AddDelimiter() & ""
                                aNilChallan(iNilChallan).DD41 = AddDelimiter() & ""
                                aNilChallan(iNilChallan).DD42 = AddDelimiter() & ""
                            End If
                        End If
                    End If

                    ' For years before 2013, all ten fields DD33–DD42 of the entry are empty
                    ' delimiters.
                    If AccYear < 2013 Then
                        aNilChallan(iNilChallan).DD33 = AddDelimiter() & ""
                        aNilChallan(iNilChallan).DD34 = AddDelimiter() & ""
                        aNilChallan(iNilChallan).DD35 = AddDelimiter() & ""
                        aNilChallan(iNilChallan).DD36 = AddDelimiter() & ""
                        aNilChallan(iNilChallan).DD37 = AddDelimiter() & ""
                        aNilChallan(iNilChallan).DD38 = AddDelimiter() & ""
                        aNilChallan(iNilChallan).DD39 = AddDelimiter() & ""
                        aNilChallan(iNilChallan).DD40 = AddDelimiter() & ""
                        aNilChallan(iNilChallan).DD41 = AddDelimiter() & ""
                        aNilChallan(iNilChallan).DD42 = AddDelimiter() & ""
                    End If

                    ' Moves to the next free slot for the next nil row, in this call or in a later
                    ' one.
                    iNilChallan += 1
                End If

                ' bAbondon is handed back to the caller.
                If Val(sheet.Cells(r, 18).DisplayText & "") = 0 And Val(sheet.Cells(r, 8).DisplayText & "") > 0 Then
                    ' This is set for any positive row whose column 18 is 0, whatever
                    ' iChallanSeqNo is. It is never cleared here, so a True passed in stays True.
                    bAbondon = True
                End If


                'added on 26/05/2017
                If sheet.Cells(r, 0).DisplayText.Trim() = "" And sheet.Cells(r, 4).DisplayText.Trim() = "" Then
                    ' A row with both column 0 and column 4 blank ends the scan, even when the nil
                    ' branch skipped that row.
                    Exit For
                End If

                'End
                If Val(sheet.Cells(r, 8).DisplayText & "") > 0 Then
                    ' A positive-amount row with a blank column 0 also ends the scan.
                    If Trim(sheet.Cells(r, 0).DisplayText) = "" Then Exit For
                    ' Val compares numerically, so "3.0" in column 18 matches challan 3.
                    If Val(sheet.Cells(r, 18).DisplayText & "") = iChallanSeqNo Then

                        ' The DD fields are class members and are overwritten on each matched row.
                        ' After the call they hold the last line written.
                        DD1 = CStr(iLineCount) & AddDelimiter()
                        DD2 = "DD" & AddDelimiter()
                        DD3 = BH3 & AddDelimiter()
                        DD4 = CD4
                        DD5 = CStr(dNilDeducteecount) & AddDelimiter()
                        DD6 = "O" & AddDelimiter()
                        DD7 = AddDelimiter() & ""
                        DD8 = Trim(sheet.Cells(r, 1).DisplayText) & AddDelimiter()
                        DD9 = AddDelimiter() & ""

                        DD10 = Trim(sheet.Cells(r, 2).DisplayText) & AddDelimiter()
                        DD11 = AddDelimiter() & ""
                        DD12 = AddZero(Trim(sheet.Cells(r, 3).DisplayText), 10) & AddDelimiter()

                        RefNo = Split(xplace(xplace(xplace(Trim(sheet.Cells(r, 4).DisplayText), vbTab, ""), vbLf, ""), vbCr, ""), " ", , vbTextCompare)
                        strPOS = ""

                        For k = 0 To UBound(RefNo)
                            strPOS = strPOS & Space(1) & RefNo(k)
                        Next
                        strPOS = Trim(strPOS)
                        DD13 = xplace(xplace(xplace(Trim(strPOS), vbTab, ""), vbLf, ""), vbCr, "") & AddDelimiter()
                        DD14 = FormatNumber(Trim(sheet.Cells(r, 10).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                        DD15 = FormatNumber(Trim(sheet.Cells(r, 11).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()

                        DD16 = FormatNumber(Trim(sheet.Cells(r, 12).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                        DD17 = FormatNumber(Trim(sheet.Cells(r, 13).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                        DD18 = AddDelimiter() & ""
                        DD19 = FormatNumber(Trim(sheet.Cells(r, 15).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                        DD20 = AddDelimiter() & ""
                        DD21 = AddDelimiter() & ""
                        DD22 = FormatNumber(Trim(sheet.Cells(r, 5).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()

                        Dim chkDate = CDate(sheet.Cells(r, 6).DisplayText).ToString("ddMMyyyy")
                        DD23 = xplace(xplace(xplace(chkDate, "/", ""), "\", ""), "-", "") & AddDelimiter()

                        ' Unlike the nil branch, column 14 is converted without an emptiness
                        ' check. Empty text makes CDate throw into the Catch.
                        Dim myDate = CDate(sheet.Cells(r, 14).DisplayText).ToString("ddMMyyyy")
                        DD24 = xplace(xplace(xplace(myDate, "/", ""), "\", ""), "-", "") & AddDelimiter()

                        DD25 = AddDelimiter() & ""
                        DD26 = FormatNumber(Trim(sheet.Cells(r, 8).DisplayText), 4, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                        DD27 = AddDelimiter() & ""
                        If AccYear > 2012 Then
                            DD28 = AddDelimiter() & ""
                        Else
                            DD28 = Trim(sheet.Cells(r, 7).DisplayText) & AddDelimiter()
                        End If
                        DD29 = AddDelimiter() & ""
                        DD30 = Trim(sheet.Cells(r, 19).DisplayText) & AddDelimiter()
                        DD31 = AddDelimiter() & ""
                        DD32 = AddDelimiter() & ""
                        DD33 = ""
                        If AccYear < 2013 Then
                            DD33 = AddDelimiter() & ""
                            DD34 = AddDelimiter() & ""
                            DD35 = AddDelimiter() & ""
                            DD36 = AddDelimiter() & ""
                            DD37 = AddDelimiter() & ""
                            DD38 = AddDelimiter() & ""
                        Else
                            ' Written lines fill only DD33 and DD34 after 2012. DD35–DD38 stay
                            ' empty.
                            DD33 = Trim(getSectionCodeFY2013(sheet.Cells(r, 0).DisplayText)) & AddDelimiter()
                            DD34 = Trim(sheet.Cells(r, 20).DisplayText) & AddDelimiter()
                            DD35 = AddDelimiter() & ""
                            DD36 = AddDelimiter() & ""
                            DD37 = AddDelimiter() & ""
                            DD38 = AddDelimiter() & ""
                        End If
                        ' DD39–DD42 are empty delimiters on every written line.
                        DD39 = AddDelimiter() & ""
                        DD40 = AddDelimiter() & ""
                        DD41 = AddDelimiter() & ""
                        DD42 = AddDelimiter() & ""

                        ' The 42 fields are joined in order, and tabs and line breaks are stripped
                        ' once more, which also covers BH3, CD4 and the section code. Each matched
                        ' row becomes exactly one line.
                        sb.Append(xplace(xplace(xplace(DD1 & DD2 & DD3 & DD4 & DD5 & DD6 & DD7 & DD8 & DD9 & DD10 & DD11 & DD12 & DD13 & DD14 & DD15 & DD16 & DD17 & DD18 & DD19 & DD20 & DD21 & DD22 & DD23 & DD24 & DD25 & DD26 & DD27 & DD28 & DD29 & DD30 & DD31 & DD32 & DD33 & DD34 & DD35 & DD36 & DD37 & DD38 & DD39 & DD40 & DD41 & DD42, vbTab, ""), vbLf, ""), vbCr, "") & Environment.NewLine)
                        ' With LineCount = 10, the first written line is numbered 11 and the
                        ' second 12. Their serials are 1 and 2, and dlDeducteeCount ends one past
                        ' the number of lines written.
                        iLineCount += 1
                        dNilDeducteecount += 1
                        dlDeducteeCount = dNilDeducteecount
                    End If
                End If
            Next
            ' If no row matched, the result is an empty string.
            setNILDeducteeInfo27Q = sb.ToString
        Catch ex As Exception
            ' The user sees the message first, then the same exception goes to the caller.
            MsgBox(ex.Message.ToString)
            Throw
        End Try

    End Function


End Class
