' Turns the deductee rows of a DevExpress worksheet into the pipe-style delimited DD detail lines
' of a 24Q statement for one challan, and sets aside zero-amount rows as nil entries. The function
' walks the sheet top to bottom. A row whose column 7 amount is zero or less is copied field by
' field into the shared aNilChallan array, and iNilChallan is advanced. A row with positive column
' 8 tax whose column 18 matches the requested challan sequence is built into the shared DD1–DD42
' fields and appended as one text line to the result. The caller passes the last used line number,
' and on return iLineCount holds the number for the next line to be written, while the flags
' isChallanWithNil, boolCreated and bAbondon report what was seen.
Imports DevExpress.Spreadsheet

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns the joined DD lines, each ending in Environment.NewLine, or an empty string when no
    ''' row matches. BH3 and CD4 are copied into fields 3 and 4 of every record; CD4 gets no
    ''' delimiter added here. Rows are read from the module-level sheet, and the deductor type from
    ''' sheetDeductor.
    ''' </summary>
    Private Function setNILDeducteeInfo24Q(iChallanSeqNo As Integer, BH3 As String, LineCount As Integer, _
                                   Optional CD4 As String = "", Optional ByRef bAbondon As Boolean = False, _
                                   Optional isNilChallan As Boolean = False) As String
        'IT JUST PRINT DETAIL OF EACH DEDUCTEE IN 24Q
        Try
            ' Running deductee serial within this challan, written into field DD5. It is raised
            ' only after a regular record is written, so the Nth written record carries N.
            Dim lineCounts As Double 'START FROM 1
            Dim DDHeader As Object
            Dim strline As New System.Text.StringBuilder
            Dim strDetail As String
            Dim i As Double

            Dim fs As Object 'FILE HANDLER
            Dim strTemp As String
            ' Stays False until the first nil row is stored. Because the nil test needs Not
            ' isNilChallan Or checker, and checker is only set inside that branch, passing
            ' isNilChallan = True means no nil rows are ever stored.
            Dim checker As Boolean 'CHEK WHETHER CHALLAN HAS SOME DEDUCTEE WT NIL OR NOT
            lineCounts = 1

            ' Shared line counter for the whole output file. The first record written here gets
            ' LineCount + 1, for example 5 when the caller has already written 4 lines.
            iLineCount = LineCount + 1

            ''DD: HEADER
            fs = New Scripting.FileSystemObject

            ' Cells are zero-based, so r = 2 starts at the third sheet row and column 0 is column
            ' A. BottomRowIndex is inclusive, so the last used row is read.
            For r = 2 To sheet.GetDataRange.BottomRowIndex
                ' Val of a blank or non-numeric cell gives 0, so a row with an empty amount but a
                ' name is still stored as a nil entry.
                If Val(sheet.Cells(r, 7).DisplayText) <= 0 AndAlso (Not isNilChallan Or checker) Then 'ZERO AMT DEDUCTEE
                    ' A row with both serial (column 0) and name (column 4) empty marks the end of
                    ' the data, and the whole scan stops there, not just this branch.
                    If sheet.Cells(r, 0).DisplayText.Trim = "" And sheet.Cells(r, 4).DisplayText.Trim = "" Then Exit For
                    isChallanWithNil = True
                    checker = True
                    ' Grows the shared array by one slot and keeps earlier entries. Since
                    ' iNilChallan is never reset here, entries from earlier calls for other
                    ' challans stay in front.
                    ReDim Preserve aNilChallan(0 To iNilChallan)
                    ' Nil entries do not advance iLineCount or lineCounts, so they take the
                    ' numbers the next regular record of this call will also use.
                    aNilChallan(iNilChallan).DD1 = iLineCount & AddDelimiter()
                    aNilChallan(iNilChallan).DD2 = "DD" & AddDelimiter()
                    aNilChallan(iNilChallan).DD3 = BH3 & AddDelimiter()
                    aNilChallan(iNilChallan).DD4 = CD4
                    aNilChallan(iNilChallan).DD5 = lineCounts & AddDelimiter()
                    aNilChallan(iNilChallan).DD6 = "O" & AddDelimiter()
                    aNilChallan(iNilChallan).DD7 = AddDelimiter()
                    aNilChallan(iNilChallan).DD8 = Trim(sheet.Cells(r, 2).DisplayText) & AddDelimiter()
                    aNilChallan(iNilChallan).DD9 = AddDelimiter()     'LAST NAME
                    aNilChallan(iNilChallan).DD10 = Trim(sheet.Cells(r, 3).DisplayText) & AddDelimiter()   'PAN 
                    aNilChallan(iNilChallan).DD11 = AddDelimiter() 'PAN REF NO
                    ' Pads column 2 to ten characters with AddZero for the reference-number field,
                    ' while the regular path further down pads column 3 instead.
                    aNilChallan(iNilChallan).DD12 = AddZero(Trim(sheet.Cells(r, 2).DisplayText), 10) & AddDelimiter() 'REF NO. OR craeted for party

                    ' Tabs and line feeds are removed first, then carriage returns inside the
                    ' Split call, so the name can never break the one-record-per-line layout.
                    strTemp = xplace(Trim(CStr(sheet.Cells(r, 4).DisplayText)), vbTab, "")
                    strTemp = xplace(strTemp, vbLf, "")
                    DDHeader = Split(xplace(strTemp, vbCr, ""), " ", -1, CompareMethod.Text)
                    strDetail = ""
                    For i = 0 To UBound(DDHeader)
                        ' Each piece gets one leading space, including empty pieces left by runs
                        ' of spaces. "A  B" splits to A, empty, B and rebuilds as "A  B" after the
                        ' trim, so inner spaces are kept as typed.
                        strDetail = strDetail & Space(1) & DDHeader(i)
                    Next
                    strDetail = Trim(strDetail)
                    aNilChallan(iNilChallan).DD13 = xplace(xplace(xplace(Trim(strDetail), vbTab, ""), vbLf, ""), vbCr, "") & AddDelimiter()
                    ' Amounts of nil rows go through FormatNilAmount, while the regular path uses
                    ' FormatNumber directly.
                    aNilChallan(iNilChallan).DD14 = FormatNilAmount(sheet.Cells(r, 7).DisplayText) & AddDelimiter()
                    aNilChallan(iNilChallan).DD15 = FormatNilAmount(sheet.Cells(r, 8).DisplayText) & AddDelimiter()
                    aNilChallan(iNilChallan).DD16 = FormatNilAmount(sheet.Cells(r, 9).DisplayText) & AddDelimiter()
                    aNilChallan(iNilChallan).DD17 = FormatNilAmount(sheet.Cells(r, 10).DisplayText) & AddDelimiter()
                    aNilChallan(iNilChallan).DD18 = AddDelimiter()
                    aNilChallan(iNilChallan).DD19 = FormatNilAmount(sheet.Cells(r, 12).DisplayText) & AddDelimiter()
                    aNilChallan(iNilChallan).DD20 = AddDelimiter()
                    aNilChallan(iNilChallan).DD21 = AddDelimiter()
                    ' FormatNumber with two decimals, a leading zero, no parentheses and no digit
                    ' grouping, for example "1234.5" gives "1234.50" and ".5" gives "0.50". A
                    ' non-numeric cell raises an error that ends the whole call.
                    aNilChallan(iNilChallan).DD22 = FormatNumber(Trim(sheet.Cells(r, 6).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                    Dim dtTemp As String
                    ' CDate on column 5 throws on a blank or unreadable date, which reaches the
                    ' Catch and aborts the call. The ddMMyyyy format yields eight digits such as
                    ' 15042013 for 15 April 2013.
                    dtTemp = CDate(sheet.Cells(r, 5).DisplayText).ToString("ddMMyyyy")
                    aNilChallan(iNilChallan).DD23 = xplace(xplace(xplace(dtTemp, "/", ""), "\", ""), "-", "") & AddDelimiter()
                    'GET ACT DT
                    If (sheet.Cells(r, 13).DisplayText.ToString) <> "" Then
                        Dim strdate As String
                        strdate = CDate(sheet.Cells(r, 13).DisplayText).ToString("ddMMyyyy")
                        aNilChallan(iNilChallan).DD24 = xplace(xplace(xplace(strdate, "/", ""), "\", ""), "-", "") & AddDelimiter()
                    Else
                        aNilChallan(iNilChallan).DD24 = AddDelimiter()   'ACT DT.
                    End If
                    aNilChallan(iNilChallan).DD25 = AddDelimiter() 'ACT REF NO
                    aNilChallan(iNilChallan).DD26 = AddDelimiter() 'TRG Reference no. for quarterly update of PAN
                    aNilChallan(iNilChallan).DD27 = AddDelimiter() 'TVC
                    If AccYear > 2012 Then
                        aNilChallan(iNilChallan).DD28 = AddDelimiter() 'DD28.2 CES
                    Else
                        aNilChallan(iNilChallan).DD28 = AddDelimiter()
                    End If
                    aNilChallan(iNilChallan).DD29 = AddDelimiter()    'TDS in respect
                    ' Column 15 is copied as typed, with surrounding blanks trimmed.
                    aNilChallan(iNilChallan).DD30 = Trim(sheet.Cells(r, 15).DisplayText) & AddDelimiter() 'REASON FOR NON Deduction

                    aNilChallan(iNilChallan).DD31 = AddDelimiter() 'Section remitted
                    aNilChallan(iNilChallan).DD32 = AddDelimiter() 'Challan Account Ref No
                    ' Clears the shared DD33 field, not the nil entry's own DD33, which is set
                    ' just below from the year and deductor type.
                    DD33 = ""                                      'Salary DTA
                    ' DD44 has no delimiter appended, so it holds the bare serial from column 0,
                    ' used to map the nil entry back to its row.
                    aNilChallan(iNilChallan).DD44 = Trim(sheet.Cells(r, 0).DisplayText) & ""    'SERIAL NO OF DEDUCTEE MAPPING
                    ''EXTRA BLANK FOR 24Q BEFORE 2012-13
                    If AccYear < 2013 Then
                        aNilChallan(iNilChallan).DD33 = AddDelimiter()
                        aNilChallan(iNilChallan).DD34 = AddDelimiter()
                        aNilChallan(iNilChallan).DD35 = AddDelimiter()
                        aNilChallan(iNilChallan).DD36 = AddDelimiter()
                        aNilChallan(iNilChallan).DD37 = AddDelimiter()
                        aNilChallan(iNilChallan).DD38 = AddDelimiter()
                        aNilChallan(iNilChallan).DD39 = AddDelimiter()
                        aNilChallan(iNilChallan).DD40 = AddDelimiter()
                        aNilChallan(iNilChallan).DD41 = AddDelimiter()
                        aNilChallan(iNilChallan).DD42 = AddDelimiter()
                    Else
                        ''FOR 24Q With AY > 2012-13
                        If Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString()))) = "A" Then
                            aNilChallan(iNilChallan).DD33 = "92C" & AddDelimiter()
                        ElseIf Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString()))) = "S" Or
                            Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString()))) = "D" Or
                            Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString()))) = "E" Or
                            Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString()))) = "G" Or
                            Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString()))) = "H" Or
                            Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString()))) = "L" Or
                            Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString()))) = "N" Then
                            aNilChallan(iNilChallan).DD33 = "92A" & AddDelimiter()
                        Else
                            aNilChallan(iNilChallan).DD33 = "92B" & AddDelimiter()
                        End If

                        aNilChallan(iNilChallan).DD34 = Trim(sheet.Cells(r, 16).DisplayText) & AddDelimiter()        '92.2 Nature of Payment
                        aNilChallan(iNilChallan).DD35 = AddDelimiter()        '92.3 Amount of Income Chargeable Under the head Salary
                        aNilChallan(iNilChallan).DD36 = AddDelimiter()        '92.4 Amount of Relief Under Section 89
                        aNilChallan(iNilChallan).DD37 = AddDelimiter()        '92.5 Name of the country with which Tax information is shared.
                        aNilChallan(iNilChallan).DD38 = AddDelimiter()        '92.6 Flag If the records is under DTAA/ Income
                        aNilChallan(iNilChallan).DD39 = AddDelimiter()        '92.7 No
                        aNilChallan(iNilChallan).DD40 = AddDelimiter()        '92.8 Income Chargeable under the head salary
                        aNilChallan(iNilChallan).DD41 = AddDelimiter()
                        aNilChallan(iNilChallan).DD42 = AddDelimiter()
                    End If
                    ' Latches to True once any processed row has text in column 22 and never
                    ' resets within the call, so one filled cell anywhere is enough.
                    If Not boolCreated Then
                        If sheet.Cells(r, 22).DisplayText <> "" Then
                            boolCreated = True
                        Else
                            boolCreated = False
                        End If
                    End If
                    ' Advanced only after the entry is fully filled, so a date error in the middle
                    ' of a row leaves a grown but half-filled slot at the current index.
                    iNilChallan = iNilChallan + 1
                End If
                ' Sets the caller's ByRef flag when tax is deposited (column 10 positive) but
                ' column 11 is zero. It is never set back to False here, so the caller must reset
                ' it before the call.
                If Val(sheet.Cells(r, 11).DisplayText) = 0 And Val(sheet.Cells(r, 10).DisplayText) > 0 Then bAbondon = True

                ' Repeats the end-of-data test for rows that did not enter the nil branch, for
                ' example a blank row with a positive column 7.
                If sheet.Cells(r, 0).DisplayText.Trim = "" And sheet.Cells(r, 4).DisplayText.Trim = "" Then Exit For

                ' Only rows with positive tax in column 8 become regular records, so a zero-amount
                ' row can be stored as nil and never written as a DD line.
                If Val(sheet.Cells(r, 8).DisplayText) > 0 Then
                    If Trim(sheet.Cells(r, 0).DisplayText) = "" Then
                        Exit For
                    End If
                    ' Val turns the column 18 text into a number, so "3" and "3.0" both match
                    ' challan 3, while a blank cell matches only sequence 0.
                    If Val(sheet.Cells(r, 18).DisplayText) = iChallanSeqNo Then
                        DD1 = iLineCount & AddDelimiter()
                        DD2 = "DD" & AddDelimiter()
                        DD3 = BH3 & AddDelimiter()
                        DD4 = CD4
                        DD5 = lineCounts & AddDelimiter()
                        DD6 = "O" & AddDelimiter()
                        ' In Q4, a real PAN looks up its serial and reference number by PAN. The
                        ' three placeholder values PANNOTAVBL, PANAPPLIED and PANINVALID, compared
                        ' case-insensitively, look them up by the deductee name in column 4
                        ' instead, with tabs and line breaks stripped.
                        If nQuarter = "Q4" Then 'for a72 changs for excess deduction
                            'IN Q4 first line each deductee pan is reflected and other lines pan Applied. Valid pan is printed
                            If UCase(Trim(sheet.Cells(r, 3).DisplayText)) <> "PANNOTAVBL" And UCase(Trim(sheet.Cells(r, 3).DisplayText)) <> "PANAPPLIED" And UCase(Trim(sheet.Cells(r, 3).DisplayText)) <> "PANINVALID" Then
                                DD7 = getSerialNoPAN((UCase(Trim(sheet.Cells(r, 3).DisplayText)))) & AddDelimiter()
                                DD12 = makeTenDigit(Trim(getPANREFNoPAN(Trim(sheet.Cells(r, 3).DisplayText)))) & AddDelimiter() 'REF NO. OR craeted for party

                            Else
                                DD7 = xplace(xplace(xplace(getSerialNoName(Trim(sheet.Cells(r, 4).DisplayText)), vbTab, ""), vbLf, ""), vbCr, "") & AddDelimiter()
                                DD12 = xplace(xplace(xplace(getPANREFNoName(Trim(sheet.Cells(r, 4).DisplayText)), vbTab, ""), vbLf, ""), vbCr, "") & AddDelimiter() 'REF NO. OR craeted for party
                            End If
                        Else
                            ' Outside Q4, years after 2009 write column 2 in DD7 whatever the PAN
                            ' holds, and earlier years leave it empty.
                            If AccYear > 2009 Then
                                'IN qe 3 ,4 first line each deductee pan is reflected and other lines pan Applied. Valid pan is printed
                                If UCase(Trim(sheet.Cells(r, 3).DisplayText)) = "PANNOTAVBL" Or UCase(Trim(sheet.Cells(r, 3).DisplayText)) = "PANAPPLIED" Or UCase(Trim(sheet.Cells(r, 3).DisplayText)) = "PANINVALID" Then
                                    DD7 = Trim(sheet.Cells(r, 2).DisplayText) & AddDelimiter()
                                Else
                                    DD7 = Trim(sheet.Cells(r, 2).DisplayText) & AddDelimiter()
                                End If
                            Else
                                DD7 = AddDelimiter()
                            End If
                        End If
                        DD8 = AddDelimiter()     'FIRST NAME
                        DD9 = AddDelimiter()     'LAST NAME
                        DD10 = Trim(sheet.Cells(r, 3).DisplayText) & AddDelimiter()   'PAN 
                        DD11 = AddDelimiter() 'PAN REF NO
                        ' In Q4, DD12 was already set by the PAN or name lookup above, so only the
                        ' other quarters pad column 3 to ten characters here.
                        If nQuarter <> "Q4" Then DD12 = AddZero(Trim(sheet.Cells(r, 3).DisplayText), 10) & AddDelimiter() 'REF NO. OR craeted for party

                        strTemp = xplace(Trim(CStr(sheet.Cells(r, 4).DisplayText)), vbTab, "")
                        strTemp = xplace(strTemp, vbLf, "")
                        DDHeader = Split(xplace(strTemp, vbCr, ""), " ", -1, CompareMethod.Text)
                        strDetail = ""
                        For i = 0 To UBound(DDHeader)
                            strDetail = strDetail & Space(1) & DDHeader(i)
                        Next
                        strDetail = Trim(strDetail)

                        DD13 = xplace(xplace(xplace(Trim(strDetail), vbTab, ""), vbLf, ""), vbCr, "") & AddDelimiter()
                        ' Fields 14 to 17, 19 and 22 all use the same two-decimal format without
                        ' grouping, so a value like 1,234 is written as 1234.00.
                        DD14 = FormatNumber(Trim(sheet.Cells(r, 7).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()   'Amount of payment/credit
                        DD15 = FormatNumber(Trim(sheet.Cells(r, 8).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()   'Tax Deducted
                        DD16 = FormatNumber(Trim(sheet.Cells(r, 9).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()   'Deduction Flag
                        DD17 = FormatNumber(Trim(sheet.Cells(r, 10).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter() 'Total tax deposited
                        DD18 = AddDelimiter() ' CHEQUE DRAFT NO
                        DD19 = FormatNumber(Trim(sheet.Cells(r, 12).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter() 'AMT PAID
                        DD20 = AddDelimiter() 'ACT TRF VOUCHER NO.
                        DD21 = AddDelimiter() '26 QB RECEIPT NO.
                        DD22 = FormatNumber(Trim(sheet.Cells(r, 6).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()   'TDS DEPO (INTT)
                        Dim dtTemp As String
                        ' The same date rule as the nil path applies, so a blank column 5 on a
                        ' matching row aborts the call.
                        dtTemp = CDate(sheet.Cells(r, 5).DisplayText).ToString("ddMMyyyy")
                        DD23 = xplace(xplace(xplace(dtTemp, "/", ""), "\", ""), "-", "") & AddDelimiter()
                        ' Column 13 is optional here. A blank cell leaves the field empty.
                        If (sheet.Cells(r, 13).DisplayText.ToString) <> "" Then
                            dtTemp = CDate(sheet.Cells(r, 13).DisplayText).ToString("ddMMyyyy")
                            DD24 = xplace(xplace(xplace(dtTemp, "/", ""), "\", ""), "-", "") & AddDelimiter() 'ACT DT.
                        Else
                            DD24 = AddDelimiter()   'ACT DT.
                        End If
                        DD25 = AddDelimiter() 'ACT REF NO
                        DD26 = AddDelimiter() 'TRG Reference no. for quarterly update of PAN
                        DD27 = AddDelimiter() 'TVC
                        If AccYear > 2012 Then
                            DD28 = AddDelimiter() 'DD28.2 CES
                        Else
                            DD28 = AddDelimiter()
                        End If
                        DD29 = AddDelimiter()    'TDS in respect
                        DD30 = Trim(sheet.Cells(r, 15).DisplayText) & AddDelimiter() 'REASON FOR NON Deduction
                        DD31 = AddDelimiter() 'Section remitted
                        DD32 = AddDelimiter() 'Challan Account Ref No
                        DD33 = ""          'Salary DTA

                        ' Only DD33–DD38 change with the year here. DD39–DD42 are written empty in
                        ' both layouts just below.
                        If AccYear < 2013 Then
                            DD33 = AddDelimiter()
                            DD34 = AddDelimiter()
                            DD35 = AddDelimiter()
                            DD36 = AddDelimiter()
                            DD37 = AddDelimiter()
                            DD38 = AddDelimiter()
                        Else
                            ''FOR 24Q With AY > 2012-13
                            If Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString()))) = "A" Then
                                DD33 = "92C" & AddDelimiter()
                            ElseIf Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString()))) = "S" Or
                                Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString()))) = "D" Or
                                Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString()))) = "E" Or
                                Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString()))) = "G" Or
                                Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString()))) = "H" Or
                                Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString()))) = "L" Or
                                Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString()))) = "N" Then
                                DD33 = "92A" & AddDelimiter()
                            Else
                                DD33 = "92B" & AddDelimiter()
                            End If
                            DD34 = Trim(sheet.Cells(r, 16).DisplayText) & AddDelimiter()        '92.2 Nature of Payment
                            DD35 = AddDelimiter()        '92.3 Amount of Income Chargeable Under the head Salary
                            DD36 = AddDelimiter()        '92.4 Amount of Relief Under Section 89
                            DD37 = AddDelimiter()        '92.5 Name of the country with which Tax information is shared.
                            DD38 = AddDelimiter()        '92.6 Flag If the records is under DTAA/ Income
                        End If
                        DD39 = AddDelimiter()        '92.7 No
                        DD40 = AddDelimiter()        '92.8 Income Chargeable under the head salary
                        DD41 = AddDelimiter()
                        DD42 = AddDelimiter()

                        If Not boolCreated Then
                            If sheet.Cells(r, 22).DisplayText <> "" Then
                                boolCreated = True
                            Else
                                boolCreated = False
                            End If
                        End If
                        ' Joins all 42 fields in order and strips any tab, line feed or carriage
                        ' return left inside them, so each deductee ends as exactly one text line.
                        strline.Append(xplace(xplace(xplace(DD1 & DD2 & DD3 & DD4 & DD5 & DD6 &
                                       DD7 & DD8 & DD9 & DD10 & DD11 &
                                       DD12 & DD13 & DD14 & DD15 & DD16 &
                                       DD17 & DD18 & DD19 & DD20 & DD21 &
                                       DD22 & DD23 & DD24 & DD25 & DD26 &
                                       DD27 & DD28 & DD29 & DD30 & DD31 &
                                       DD32 & DD33 & DD34 & DD35 & DD36 &
                                       DD37 & DD38 & DD39 & DD40 & DD41 & DD42, vbTab, ""), vbLf, ""), vbCr, "") _
                                                                        & Environment.NewLine)
                        'for question 23 counting deductee in a CDC starts
                        If AccYear > 2012 And iChallanSeqNo = (dlTotalNoChallan - 2) Then
                            dlDeducteeNo = dlDeducteeNo + 1
                        End If
                        'for question 23 counting deductee in a CDC ends

                        iLineCount = iLineCount + 1

                        ' Advanced together with iLineCount after each written record, so file
                        ' line and challan serial stay in step for regular records.
                        lineCounts = lineCounts + 1
                        ' Holds lineCounts after the increment, which is one more than the records
                        ' written. After 3 records it is 4, and it keeps its earlier value when no
                        ' record is written.
                        dlDeducteeCount = lineCounts
                    End If
                End If
            Next
            ' The StringBuilder collects only regular records. Nil entries are handed over through
            ' aNilChallan instead.
            setNILDeducteeInfo24Q = strline.ToString
        Catch ex As Exception
            ' On any error the message is shown and the error is passed on to the caller.
            MsgBox(ex.Message.ToString)
            ' Rethrowing keeps the original exception and stack for the caller after the message
            ' box. Rows already written are dropped, while nil entries and shared counters already
            ' changed stay changed.
            Throw
        End Try
    End Function

End Class
