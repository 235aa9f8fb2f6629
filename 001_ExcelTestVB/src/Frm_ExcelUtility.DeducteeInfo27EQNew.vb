' Builds the block of "DD" deductee lines for one challan from the rows of the form's `sheet`, one
' delimited text line per qualifying row. Rows whose column 8 is positive and whose column 18
' equals the challan number are written through the form-level fields DD1–DD42. When the caller
' does not flag a nil challan, each row whose column 9 is zero, negative or not numeric is also
' written, and its fields are kept in the shared aNilChallan array. Shared counters and flags
' (iNilChallan, isChallanWithNil, dlDeducteeNo, dlDeducteeCount) are updated in place, so
' successive calls build on each other's state. AccYear decides which trailing fields are filled,
' and the finished lines come back as one string.
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns each written line ending in Environment.NewLine, or an empty string when no row
    ''' qualifies. iLineCount is ByVal, so the line numbers advanced here start again from the
    ''' caller's value on every call. bAbondon is only ever set to True, never cleared. Any
    ''' exception ends the walk and shows its message, and the lines already built are then
    ''' discarded.
    ''' </summary>
    Private Function setDeducteeInfo27EQNew(ByVal intDeducteeNo As Double, ByVal iChallanSeqNo As Double, Optional ByVal BH3 As String = "", Optional ByVal CD4 As String = "", Optional ByVal iLineCount As Double = 0, Optional ByRef bAbondon As Boolean = False, Optional ByVal isNilChallan As Boolean = False) As String
        Try
            Dim strOutput As String
            Dim ArrStr
            Dim strName As String
            strOutput = ""

            Dim dlDeducteeNoCount As Double
            Dim fso As Scripting.FileSystemObject
            Dim strArr As String = ""
            Dim sb As New System.Text.StringBuilder()
            Dim isChallanNil As Boolean


            ' Deductee serials restart at 1 on every call and are shared by nil rows and matching
            ' rows, so a nil row written first takes serial 1.
            dlDeducteeNoCount = 1

            fso = New Scripting.FileSystemObject

            Dim t As Double
            Dim strAdd As String

            ' Rows are read from index 2 through the last used row, but the walk can stop earlier
            ' at any of the blank-row exits below.
            For r = 2 To sheet.GetDataRange.BottomRowIndex
                ' Val gives 0 for blank or non-numeric text, so a row with an empty column 9
                ' counts as nil here. This branch can only be entered when isNilChallan is False,
                ' because isChallanNil starts False and is set only inside it.
                If Val(sheet.Cells(r, 9).DisplayText & "") <= 0 AndAlso (isNilChallan = False Or isChallanNil = True) Then
                    ' A nil candidate with a blank column 4 ends the whole walk, not just this
                    ' row.
                    If sheet.Cells(r, 4).DisplayText.Trim = "" Then
                        Exit For
                    End If
                    'nill challan

                    isChallanWithNil = True
                    isChallanNil = True
                    ' ReDim Preserve grows the shared array to iNilChallan + 1 elements and keeps
                    ' the earlier entries, so nil rows from earlier calls survive and each new one
                    ' takes the next slot.
                    ReDim Preserve aNilChallan(iNilChallan)
                    aNilChallan(iNilChallan).DD1 = CStr(iLineCount) & AddDelimiter()
                    aNilChallan(iNilChallan).DD2 = "DD" & AddDelimiter()

                    aNilChallan(iNilChallan).DD3 = BH3 & AddDelimiter()
                    ' CD4 is appended as given with no delimiter, so the caller's value must
                    ' already end in one or it runs into DD5.
                    aNilChallan(iNilChallan).DD4 = CD4
                    aNilChallan(iNilChallan).DD5 = CStr(dlDeducteeNoCount) & AddDelimiter()
                    aNilChallan(iNilChallan).DD6 = "O" & AddDelimiter()

                    ' Parts holding only AddDelimiter() are empty fields that keep their place in
                    ' the fixed field order.
                    aNilChallan(iNilChallan).DD7 = AddDelimiter() & ""
                    aNilChallan(iNilChallan).DD8 = Trim(sheet.Cells(r, 1).DisplayText) & AddDelimiter()

                    aNilChallan(iNilChallan).DD9 = AddDelimiter() & ""

                    aNilChallan(iNilChallan).DD10 = Trim(sheet.Cells(r, 2).DisplayText) & AddDelimiter()

                    aNilChallan(iNilChallan).DD11 = AddDelimiter() & ""
                    ' Column 3 goes through PreAddZero with width 10; the matching-row branch uses
                    ' AddZero for the same field.
                    aNilChallan(iNilChallan).DD12 = PreAddZero(Trim(sheet.Cells(r, 3).DisplayText), 10) & AddDelimiter()

                    strOutput = ""
                    strOutput = DBNullToStr(sheet.Cells(r, 2).DisplayText)

                    ' Tabs, line feeds and carriage returns are removed from the name only; the
                    ' other fields of a nil line are not stripped.
                    aNilChallan(iNilChallan).DD13 = Replace(Replace(Replace(Trim(sheet.Cells(r, 4).DisplayText), vbTab, ""), vbLf, ""), vbCr, "") & AddDelimiter()
                    ' Amount columns 11–14, 16, 5 and 6 all go through FormatNilAmount.
                    aNilChallan(iNilChallan).DD14 = FormatNilAmount(sheet.Cells(r, 11).DisplayText) & AddDelimiter()
                    aNilChallan(iNilChallan).DD15 = FormatNilAmount(sheet.Cells(r, 12).DisplayText) & AddDelimiter()
                    aNilChallan(iNilChallan).DD16 = FormatNilAmount(sheet.Cells(r, 13).DisplayText) & AddDelimiter()
                    aNilChallan(iNilChallan).DD17 = FormatNilAmount(sheet.Cells(r, 14).DisplayText) & AddDelimiter()

                    aNilChallan(iNilChallan).DD18 = AddDelimiter() & ""
                    aNilChallan(iNilChallan).DD19 = FormatNilAmount(sheet.Cells(r, 16).DisplayText) & AddDelimiter()

                    aNilChallan(iNilChallan).DD20 = AddDelimiter() & ""

                    aNilChallan(iNilChallan).DD21 = FormatNilAmount(sheet.Cells(r, 5).DisplayText) & AddDelimiter()
                    aNilChallan(iNilChallan).DD22 = FormatNilAmount(sheet.Cells(r, 6).DisplayText) & AddDelimiter()

                    Dim dt As Date
                    ' CType parses the display text with the current culture, and text that is not
                    ' a date throws into the Catch. For example, 5 March 2014 becomes "05032014".
                    dt = CType(sheet.Cells(r, 7).DisplayText, Date)
                    Dim dtOrg As String
                    dtOrg = dt.ToString("ddMMyyyy")

                    aNilChallan(iNilChallan).DD23 = xplace(xplace(xplace(dtOrg, "/", ""), "\", ""), "-", "") & AddDelimiter()

                    ' The column 15 date is optional here; a blank cell leaves DD24 empty instead
                    ' of failing the parse.
                    If sheet.Cells(r, 15).DisplayText.ToString() <> "" Then
                        dt = CType(sheet.Cells(r, 15).DisplayText, Date)
                        Dim dtZP As String
                        dtZP = dt.ToString("ddMMyyyy")
                        aNilChallan(iNilChallan).DD24 = xplace(xplace(xplace(dtZP, "/", ""), "\", ""), "-", "") & AddDelimiter()
                    Else
                        aNilChallan(iNilChallan).DD24 = AddDelimiter() & ""
                    End If

                    aNilChallan(iNilChallan).DD25 = AddDelimiter() & ""

                    ' Val takes the leading number of column 9, and FormatNumber writes four
                    ' decimals with a leading digit and no grouping, so "0" becomes "0.0000".
                    aNilChallan(iNilChallan).DD26 = FormatNumber(Val(sheet.Cells(r, 9).DisplayText), 4, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                    aNilChallan(iNilChallan).DD27 = AddDelimiter() & ""

                    ' Before 2013, column 8 fills DD28. From 2013 that field is empty, and columns
                    ' 0 and 21 fill DD33 and DD34 instead.
                    If AccYear > 2012 Then
                        aNilChallan(iNilChallan).DD28 = AddDelimiter() & ""
                    Else
                        aNilChallan(iNilChallan).DD28 = Trim(sheet.Cells(r, 8).DisplayText) & AddDelimiter()
                    End If
                    aNilChallan(iNilChallan).DD29 = AddDelimiter() & ""

                    aNilChallan(iNilChallan).DD30 = Trim(sheet.Cells(r, 20).DisplayText) & AddDelimiter()
                    aNilChallan(iNilChallan).DD31 = AddDelimiter() & ""
                    aNilChallan(iNilChallan).DD32 = AddDelimiter() & ""
                    DD33 = ""
                    ' DD44 takes column 0 with no delimiter and is not part of the joined line.
                    aNilChallan(iNilChallan).DD44 = Trim(sheet.Cells(r, 0).DisplayText) & ""
                    ' For whole-number years this test and the one below cover every case without
                    ' overlap, so DD33–DD42 are set by one of them.
                    If AccYear > 2012 Then

                        aNilChallan(iNilChallan).DD33 = Trim(sheet.Cells(r, 0).DisplayText) & AddDelimiter()
                        aNilChallan(iNilChallan).DD34 = Trim(sheet.Cells(r, 21).DisplayText) & AddDelimiter()
                        aNilChallan(iNilChallan).DD35 = AddDelimiter() & ""
                        aNilChallan(iNilChallan).DD36 = AddDelimiter() & ""
                        aNilChallan(iNilChallan).DD37 = AddDelimiter() & ""
                        aNilChallan(iNilChallan).DD38 = AddDelimiter() & ""
                        aNilChallan(iNilChallan).DD39 = AddDelimiter() & ""
                        aNilChallan(iNilChallan).DD40 = AddDelimiter() & ""
                        aNilChallan(iNilChallan).DD41 = AddDelimiter() & ""
                        aNilChallan(iNilChallan).DD42 = AddDelimiter() & ""
                    End If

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

                    ' The parts are joined in order DD1–DD42. Each part carries its own trailing
                    ' delimiter (CD4 excepted), so blank cells never shift later fields.
                    strArr = aNilChallan(iNilChallan).DD1 & aNilChallan(iNilChallan).DD2 & aNilChallan(iNilChallan).DD3 & aNilChallan(iNilChallan).DD4 & aNilChallan(iNilChallan).DD5 & aNilChallan(iNilChallan).DD6 & aNilChallan(iNilChallan).DD7 & aNilChallan(iNilChallan).DD8 & aNilChallan(iNilChallan).DD9 & aNilChallan(iNilChallan).DD10 & aNilChallan(iNilChallan).DD11 & aNilChallan(iNilChallan).DD12 & aNilChallan(iNilChallan).DD13 & aNilChallan(iNilChallan).DD14 & aNilChallan(iNilChallan).DD15
                    strArr = strArr & aNilChallan(iNilChallan).DD16 & aNilChallan(iNilChallan).DD17 & aNilChallan(iNilChallan).DD18 & aNilChallan(iNilChallan).DD19 & aNilChallan(iNilChallan).DD20 & aNilChallan(iNilChallan).DD21 & aNilChallan(iNilChallan).DD22 & aNilChallan(iNilChallan).DD23 & aNilChallan(iNilChallan).DD24 & aNilChallan(iNilChallan).DD25 & aNilChallan(iNilChallan).DD26 & aNilChallan(iNilChallan).DD27 & aNilChallan(iNilChallan).DD28 & aNilChallan(iNilChallan).DD29 & aNilChallan(iNilChallan).DD30
                    strArr = strArr & aNilChallan(iNilChallan).DD31 & aNilChallan(iNilChallan).DD32 & aNilChallan(iNilChallan).DD33 & aNilChallan(iNilChallan).DD34 & aNilChallan(iNilChallan).DD35 & aNilChallan(iNilChallan).DD36 & aNilChallan(iNilChallan).DD37 & aNilChallan(iNilChallan).DD38 & aNilChallan(iNilChallan).DD39 & aNilChallan(iNilChallan).DD40 & aNilChallan(iNilChallan).DD41 & aNilChallan(iNilChallan).DD42 & Environment.NewLine
                    sb.Append(strArr)
                    ' The line number and deductee serial advance, and the shared iNilChallan
                    ' moves to the next free slot.
                    iLineCount = iLineCount + 1
                    dlDeducteeNoCount = dlDeducteeNoCount + 1
                    iNilChallan = iNilChallan + 1
                End If
                ' This runs before the exit tests below, so even the row that ends the walk can
                ' set it. Any row with a positive column 8 and a zero or non-numeric column 18
                ' marks bAbondon.
                If Val(sheet.Cells(r, 18).DisplayText & "") = 0 And Val(sheet.Cells(r, 8).DisplayText & "") > 0 Then
                    bAbondon = True
                End If
                ' The walk ends at the first row whose columns 0 and 4 are both blank.
                If sheet.Cells(r, 0).DisplayText.Trim = "" And sheet.Cells(r, 4).DisplayText.Trim = "" Then
                    Exit For
                End If
                ' Only rows with a positive column 8 can be written; among them, a blank column 0
                ' stops the walk.
                If (Val(sheet.Cells(r, 8).DisplayText & "") > 0) Then
                    If Trim(sheet.Cells(r, 0).DisplayText) = "" Then
                        Exit For
                    End If
                    ' For example, with iChallanSeqNo 3 only rows whose column 18 reads 3 (or
                    ' "3.0") are written, and all others are skipped.
                    If Val(sheet.Cells(r, 18).DisplayText & "") = iChallanSeqNo Then

                        ' Unlike the nil branch, these DD fields are form-level variables
                        ' overwritten for each matching row.
                        DD1 = CStr(iLineCount) & AddDelimiter()
                        DD2 = "DD" & AddDelimiter()
                        DD3 = BH3 & AddDelimiter()
                        DD4 = CD4
                        DD5 = CStr(dlDeducteeNoCount) & AddDelimiter()
                        DD6 = "O" & AddDelimiter()

                        DD7 = AddDelimiter() & ""
                        DD8 = Trim(sheet.Cells(r, 1).DisplayText) & AddDelimiter()

                        DD9 = AddDelimiter() & ""

                        DD10 = Trim(sheet.Cells(r, 2).DisplayText) & AddDelimiter()

                        DD11 = AddDelimiter() & ""
                        DD12 = AddZero(Trim(sheet.Cells(r, 3).DisplayText), 10) & AddDelimiter()

                        'Name
                        ArrStr = Split(xplace(xplace(xplace(Trim(sheet.Cells(r, 4).DisplayText), vbTab, ""), vbLf, ""), vbCr, ""), " ", -1, CompareMethod.Text)
                        strOutput = ""
                        ' strOutput keeps column 2 so that the test further down can compare it
                        ' with PANNOTAVBL, PANINVALID and PANAPPLIED.
                        strOutput = DBNullToStr(sheet.Cells(r, 2).DisplayText)

                        strName = ""
                        ' Rejoining the pieces with one space each rebuilds the cleaned name, runs
                        ' of spaces included, and the Trim after the loop drops the space added
                        ' before the first piece.
                        For t = 0 To UBound(ArrStr, 1)
                            strName = strName & Space(1) & ArrStr(t)
                        Next
                        strName = Trim(strName)

                        DD13 = xplace(xplace(xplace(Trim(strName), vbTab, ""), vbLf, ""), vbCr, "") & AddDelimiter()
                        ' FormatNumber takes the trimmed text and writes two decimals, a leading
                        ' digit, no parentheses and no grouping, so "1234.5" becomes "1234.50".
                        ' Blank or non-numeric text throws into the Catch.
                        DD14 = FormatNumber(Trim(sheet.Cells(r, 10).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                        DD15 = FormatNumber(Trim(sheet.Cells(r, 11).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                        DD16 = FormatNumber(Trim(sheet.Cells(r, 12).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                        DD17 = FormatNumber(Trim(sheet.Cells(r, 13).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                        DD18 = AddDelimiter() & ""
                        DD19 = FormatNumber(Trim(sheet.Cells(r, 15).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                        DD20 = AddDelimiter() & ""
                        DD21 = AddDelimiter() & ""
                        DD22 = FormatNumber(Trim(sheet.Cells(r, 5).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()

                        Dim dt As Date
                        ' Both the column 6 and column 14 dates are required here; a blank or
                        ' unparsable cell throws.
                        dt = CType(sheet.Cells(r, 6).DisplayText, Date)
                        Dim dtOrg As String
                        dtOrg = dt.ToString("ddMMyyyy")

                        DD23 = xplace(xplace(xplace(dtOrg, "/", ""), "\", ""), "-", "") & AddDelimiter()

                        dt = CType(sheet.Cells(r, 14).DisplayText, Date)
                        Dim dtZP As String
                        dtZP = dt.ToString("ddMMyyyy")
                        DD24 = xplace(xplace(xplace(dtZP, "/", ""), "\", ""), "-", "") & AddDelimiter()
                        DD25 = AddDelimiter() & ""
                        ' Column 8, already known to be positive, is written with four decimals,
                        ' so "10" becomes "10.0000".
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
                        ' Before 2013, DD33–DD38 are empty. From 2013, column 0 goes through
                        ' getSectionCode27 and columns 22 and 24 through getRemittanceCode and
                        ' getCountryCode, while columns 20, 21 and 23 are copied trimmed.
                        If AccYear < 2013 Then
                            DD33 = AddDelimiter() & ""
                            DD34 = AddDelimiter() & ""
                            DD35 = AddDelimiter() & ""
                            DD36 = AddDelimiter() & ""
                            DD37 = AddDelimiter() & ""
                            DD38 = AddDelimiter() & ""
                        Else
                            DD33 = Trim(getSectionCode27(sheet.Cells(r, 0).DisplayText)) & AddDelimiter()
                            DD34 = Trim(sheet.Cells(r, 20).DisplayText) & AddDelimiter()
                            DD35 = Trim(sheet.Cells(r, 21).DisplayText) & AddDelimiter()
                            DD36 = getRemittanceCode(Trim(sheet.Cells(r, 22).DisplayText)) & AddDelimiter()
                            DD37 = Trim(sheet.Cells(r, 23).DisplayText) & AddDelimiter()
                            DD38 = getCountryCode(Trim(sheet.Cells(r, 24).DisplayText)) & AddDelimiter()
                        End If

                        If AccYear >= 2016 Then
                            strAdd = ""
                            strAdd = ""
                            ' Columns 25–31 are upper-cased and joined with single spaces.
                            ' Trimming after each join means empty columns leave no double or
                            ' trailing spaces, so "12 MG ROAD", "" and "pune" give "12 MG ROAD
                            ' PUNE".
                            strAdd = Trim(UCase(DBNullToStr(sheet.Cells(r, 25).DisplayText))) & ""
                            strAdd = Trim(strAdd)
                            strAdd = strAdd & " " & Trim(UCase(DBNullToStr(sheet.Cells(r, 26).DisplayText)))
                            strAdd = Trim(strAdd)
                            strAdd = strAdd & " " & Trim(UCase(DBNullToStr(sheet.Cells(r, 27).DisplayText)))
                            strAdd = Trim(strAdd)
                            strAdd = strAdd & " " & Trim(UCase(DBNullToStr(sheet.Cells(r, 28).DisplayText)))
                            strAdd = Trim(strAdd)
                            strAdd = strAdd & " " & Trim(UCase(DBNullToStr(sheet.Cells(r, 29).DisplayText)))
                            strAdd = Trim(strAdd)
                            strAdd = strAdd & " " & Trim(UCase(DBNullToStr(sheet.Cells(r, 30).DisplayText)))
                            strAdd = Trim(strAdd)
                            strAdd = strAdd & " " & Trim(UCase(DBNullToStr(sheet.Cells(r, 31).DisplayText)))
                            strAdd = Trim(strAdd)

                            ' The four extra fields are filled only when column 8 is below 20 and
                            ' column 2 holds one of the three placeholders; otherwise they stay
                            ' empty.
                            If AccYear >= 2016 And (Val(CStr(sheet.Cells(r, 8).DisplayText)) < 20) And (Trim(strOutput) = "PANNOTAVBL" Or Trim(strOutput) = "PANINVALID" Or Trim(strOutput) = "PANAPPLIED") Then

                                DD39 = Trim(UCase(DBNullToStr(sheet.Cells(r, 34).DisplayText))) & AddDelimiter()
                                DD40 = Trim(UCase(DBNullToStr(sheet.Cells(r, 35).DisplayText))) & AddDelimiter()
                                DD41 = strAdd & AddDelimiter()
                                DD42 = Trim(UCase(DBNullToStr(sheet.Cells(r, 36).DisplayText))) & AddDelimiter()

                            Else
                                DD39 = AddDelimiter() & ""
                                DD40 = AddDelimiter() & ""
                                DD41 = AddDelimiter() & ""
                                DD42 = AddDelimiter() & ""

                            End If

                        Else
                            ' Years before 2016 always leave DD39–DD42 empty.
                            DD39 = AddDelimiter() & ""
                            DD40 = AddDelimiter() & ""
                            DD41 = AddDelimiter() & ""
                            DD42 = AddDelimiter() & ""
                        End If

                        ' The whole line is stripped of tabs, line feeds and carriage returns
                        ' before the newline is added, so a break typed inside any cell cannot
                        ' split the record.
                        sb.Append(xplace(xplace(xplace(DD1 & DD2 & DD3 & DD4 & DD5 & DD6 & DD7 & DD8 & DD9 & DD10 & DD11 & DD12 & DD13 & DD14 & DD15 & DD16 & DD17 & DD18 & DD19 & DD20 & DD21 & DD22 & DD23 & DD24 & DD25 & DD26 & DD27 & DD28 & DD29 & DD30 & DD31 & DD32 & DD33 & DD34 & DD35 & DD36 & DD37 & DD38 & DD39 & DD40 & DD41 & DD42, vbTab, ""), vbLf, ""), vbCr, "") & Environment.NewLine)
                        ' dlDeducteeNo is form-level and grows once per written row, but only for
                        ' the challan numbered dlTotalNoChallan - 2. With dlTotalNoChallan 5, that
                        ' is challan 3.
                        If AccYear > 2012 And iChallanSeqNo = dlTotalNoChallan - 2 Then
                            dlDeducteeNo = dlDeducteeNo + 1
                        End If
                        iLineCount = iLineCount + 1
                        dlDeducteeNoCount = dlDeducteeNoCount + 1
                        ' dlDeducteeCount receives the already-advanced serial, so after two
                        ' written rows it holds 3. Nil rows count toward it only through the
                        ' shared serial.
                        dlDeducteeCount = dlDeducteeNoCount
                    End If
                End If
            Next
            ' The result is assigned only here, so when the Catch runs the function returns
            ' Nothing.
            setDeducteeInfo27EQNew = sb.ToString

        Catch ex As Exception
            ' After the message box the caller gets no lines for this challan, even if some rows
            ' had already been built.
            MsgBox(ex.Message.ToString)
        End Try

    End Function

End Class
