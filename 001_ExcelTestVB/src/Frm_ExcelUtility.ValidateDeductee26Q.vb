Imports DevExpress.Spreadsheet


Partial Public Class Frm_ExcelUtility
    Inherits Form

    ''' <summary>
    ''' Checks every deductee row of the active deductee sheet in place. It clears red marks left by
    ''' an earlier run, colours each failing cell red and records it with AddErrorInList. It
    ''' rewrites derived cells such as the tax total, deposited amount, flags and default reasons,
    ''' and adds one DataRow per visited row to DT for the per-challan summary. It reads and leaves
    ''' form-level state (AccYear, workbook, sheet, counters, modify flags), so callers read its
    ''' totals from those fields after it returns.
    ''' </summary>
    Private Sub ValidateDeductee26Q()
        Dim dlndate As Double
        Dim quarterMonth As String
        ' Row index of the sheet being checked, zero-based as DevExpress Cells(row, col) expects;
        ' the Catch block reports it plus one as the user-facing row number.
        Dim i_cnt As Double = 0
        ' Column index of the per-row column loop; reported plus one if an exception escapes, so
        ' the message points at the column being checked when it failed.
        Dim l_cnt As Integer = 0
        ' Highest column index read per row. VB's ReDim x(n) gives slots 0 through n, so the
        ' arrays below hold exactly one entry per column from 0 to iColCnt.
        Dim iColCnt As Object
        ' Display text of each column of the current row, captured before any cell in the row is
        ' rewritten, so later checks in the same row still see the text the user entered.
        Dim strManualField() As String
        ' dManualField and strCalculateField receive each cell's Value and Formula, filled only
        ' when the workbook has fewer rows than the premium limit.
        Dim dManualField() As Object
        Dim strCalculateField() As String
        ' Reused for three different counts in turn: challan-sheet rows to scan, the deductee data
        ' range, and finally the number of filled deductee rows that bounds the main loop.
        Dim ChallanROWcount As Integer
        ' Action marker of the row, read from column 27 plus the offset. Only rows marked ADD,
        ' MODIFY or PAN Modify are validated; after the loop it still holds the marker of the last
        ' row visited.
        Dim TotalTax As String

        Try

            ' Per-run accumulators start from zero so a second validation does not add onto the
            ' previous run's totals. The modify flags set further down are not reset here and keep
            ' any value they already have.
            TotalError = 0
            dlDeducteeTotal = 0
            dlTotalAmountofPayment = 0
            iDeducteeInfo = 0
            ' Everything below works on the document loaded in SpreadsheetControl1 and writes
            ' straight into it, so colours and rewritten values are visible to the user after the
            ' run.
            workbook = SpreadsheetControl1.Document
            ' AccYear picks the sheet layout. The newer sheet has two extra columns after column
            ' 1, so NewSectionColno shifts every later column index by 2 and the code writes
            ' columns as base + NewSectionColno. Example: the name column is 4 in the old sheet
            ' and 4 + 2 = 6 in the new one.
            If Val(AccYear) >= 2026 Then
                sheet = workbook.Worksheets("New Deductee Details")
                NewSectionColno = 2
                strSheetname = "New Deductee Details"
            Else
                sheet = workbook.Worksheets("Deductee Details")
                NewSectionColno = 0
                strSheetname = "Deductee Details"
            End If

            ' 33 + offset is the last column visited per row: 33 in the old layout, 35 in the new
            ' one.
            iColCnt = 33 + NewSectionColno
            ReDim strManualField(iColCnt)
            ReDim dManualField(iColCnt)
            ReDim strCalculateField(iColCnt)

            Dim ExcelRange As CellRange

            ExcelRange = sheet.GetDataRange()

            ' Challan serial numbers are gathered from the challan sheet before any deductee row
            ' is looked at.
            sheetChallan = workbook.Worksheets("Challan Details")
            ' The extra 100 only sets an upper bound for the scan; the loop ends at the first
            ' blank serial anyway.
            ChallanROWcount = sheetChallan.GetDataRange().BottomRowIndex + 100


            ' Key is the challan-sheet row index and value the serial shown in column 0, starting
            ' at row index 3. The text is converted implicitly to Integer, so a non-numeric serial
            ' raises an exception that ends the whole run in the Catch block.
            ChallanNoList = New Dictionary(Of Integer, Integer)
            For CIntRow As Integer = 3 To ChallanROWcount
                If sheetChallan.Cells(CIntRow, 0).DisplayText = "" Then Exit For
                ChallanNoList.Add(CIntRow, sheetChallan.Cells(CIntRow, 0).DisplayText)
            Next

            ' From here ChallanROWcount counts deductee rows; only the Else branch uses it, and
            ' that branch recounts from zero.
            ChallanROWcount = 0
            ChallanROWcount = sheet.GetDataRange().BottomRowIndex
            ' If column 1 of row index 3 is blank while row index 4 has text, the row is labelled
            ' "Delete This Row", columns 1 to 5 turn red and the whole validation in the Else
            ' branch is skipped for this run.
            If Trim(sheet.Cells(3, 1).DisplayText.ToString()) = "" And Trim(sheet.Cells(4, 1).DisplayText.ToString()) <> "" Then
                sheet.Cells(3, 1).Value = "Delete This Row"
                For clm As Integer = 1 To 5
                    sheet.Cells(3, clm).FillColor = Color.Red
                Next
            Else
                ChallanROWcount = 0
                ' Counts rows from row index 1 until the first row where both the name column and
                ' the PAN column are blank; 1048576 is the row limit of an xlsx worksheet.
                ' Example: rows 1 to 3 filled, row 4 blank gives a count of 3, so the main loop
                ' visits rows 2 and 3.
                For i_cnt = 1 To 1048576
                    If Trim(sheet.Cells(i_cnt, 4 + NewSectionColno).DisplayText.ToString) = "" And Trim(sheet.Cells(i_cnt, 2 + NewSectionColno).DisplayText.ToString) = "" Then Exit For
                    ChallanROWcount = ChallanROWcount + 1
                Next
                ' Start and end markers go to the log so a run that stops early leaves only the
                ' start entry.
                CreateLog("ValidateDeductee Checking.. start", "Excel 26Q", "ValidateDeductee")

                Dim dlTotalReacord As Double = ChallanROWcount
                ' Counts above 50000 are sent through PostDeducteeDetails (assessee name, last
                ' character of nQuarter, FormName, count), whose result sets IsPremiumClient. The
                ' run only stops when that result is False and the count exceeds 100000; counts
                ' from 50001 to 100000 continue either way.
                If dlTotalReacord > 50000 Then
                    IsPremiumClient = PostDeducteeDetails(lblAssessName.Text, Strings.Right(nQuarter, 1), FormName, dlTotalReacord)
                    If Not IsPremiumClient Then
                        If dlTotalReacord > 100000 Then
                            MessageBox.Show("Total Deductee is more then 1,00,000 Premium subscription is required. Please Contact to your Vendor.", "Web-e-TDS")
                            ' Leaving here skips the rest of the validation, so DT and the totals
                            ' stay as they were after the reset above.
                            Exit Sub
                        End If
                    End If
                End If

                ' DT is rebuilt on each run. Only ChallanNo, TDS, Surcharge, EducationCess,
                ' TotalTaxDeducted and TotalTaxDeposited are filled below; NoOfDeductee,
                ' InterestAmount and OtherAmount stay DBNull in the rows added here.
                If ChallanROWcount > 0 Then
                    DT = New DataTable
                    DT.Columns.Add("NoOfDeductee", GetType(Integer))
                    DT.Columns.Add("ChallanNo", GetType(String))
                    DT.Columns.Add("TDS", GetType(Decimal))
                    DT.Columns.Add("Surcharge", GetType(Decimal))
                    DT.Columns.Add("EducationCess", GetType(Decimal))
                    DT.Columns.Add("InterestAmount", GetType(Decimal))
                    DT.Columns.Add("OtherAmount", GetType(Decimal))
                    DT.Columns.Add("TotalTaxDeducted", GetType(Decimal))
                    DT.Columns.Add("TotalTaxDeposited", GetType(Decimal))
                End If

                ' Main pass over data rows, starting at row index 2. Rows above that are not
                ' treated as data, and row 0 supplies the column captions used in some messages.
                ' The loop needs a count of at least 2 to run, which also means DT has been
                ' created.
                For i_cnt = 2 To ChallanROWcount

                    ' Stops at a row where section, name and PAN are all blank.
                    If Trim(sheet.Cells(i_cnt, 0).DisplayText.ToString()) = "" And Trim(sheet.Cells(i_cnt, 4 + NewSectionColno).DisplayText.ToString()) = "" And Trim(sheet.Cells(i_cnt, 2 + NewSectionColno).DisplayText.ToString()) = "" Then Exit For
                    ' A DataRow is made for every visited row, including rows whose marker is not
                    ' validated; those reach DT with all fields DBNull.
                    Dim drNew As DataRow = DT.NewRow
                    ' Holds the row's zero-based position among data rows (row index minus 2), so
                    ' after the loop it is the position of the last data row; the fallback after
                    ' the loop relies on this.
                    dlTotalNoDeductee = i_cnt - 2
                    ' The progress text shows iDeducteeInfo, the number of rows finished so far,
                    ' not the sheet row index.
                    StartWaiting("Total Deductee Row Is:" & ChallanROWcount & " Current Row Is:" & iDeducteeInfo)


                    ' The marker cell is read through DisplayText, so it is compared as shown on
                    ' screen, upper-cased and trimmed.
                    TotalTax = (sheet.Cells(i_cnt, 27 + NewSectionColno)).DisplayText.ToString()
                    ' These flags are sticky for the run: once any row carries the marker the flag
                    ' stays True. An ADD row also raises isModify, so code that reads isModify
                    ' sees additions as well.
                    If Not isPANModify = True Then
                        If UCase(Trim(TotalTax)) = UCase("PAN Modify") Then
                            isPANModify = True
                        End If
                    End If
                    If Not isModify = True Then
                        If UCase(Trim(TotalTax)) = UCase("MODIFY") Then
                            isModify = True
                        End If
                    End If

                    If Not isDeducteeAddition = True Then
                        If UCase(Trim(TotalTax)) = UCase("ADD") Then
                            isDeducteeAddition = True
                            isModify = True
                        End If
                    End If

                    Dim iPassInvalid As Integer = 0
                    ' Only rows marked ADD, MODIFY or PAN Modify (case-insensitive, trimmed) are
                    ' checked; other rows are skipped but still counted and added to DT.
                    If UCase(Trim(TotalTax)) = "ADD" Or UCase(Trim(TotalTax)) = "MODIFY" Or UCase(Trim(TotalTax)) = UCase("PAN Modify") Then
                        ' Snapshot of the whole row's text, taken before any SetValue below
                        ' rewrites derived cells in this row.
                        Dim iReadColCnt As Integer = iColCnt
                        iPassInvalid = 0
                        Do While iPassInvalid <= iReadColCnt
                            strManualField(iPassInvalid) = sheet.Cells(i_cnt, iPassInvalid).DisplayText
                            iPassInvalid = iPassInvalid + 1
                        Loop
                        ' Value and formula snapshots are skipped for workbooks at or above the
                        ' premium row limit.
                        If dlTotalReacord < 100000 Then
                            Dim iValueColCnt As Integer = iColCnt
                            iPassInvalid = 0
                            Do While iPassInvalid <= iValueColCnt
                                dManualField(iPassInvalid) = sheet.Cells(i_cnt, iPassInvalid).Value
                                strCalculateField(iPassInvalid) = sheet.Cells(i_cnt, iPassInvalid).Formula
                                iPassInvalid = iPassInvalid + 1
                            Loop
                        End If
                        l_cnt = 0

                        ' Visits every column of the row once, in ascending order. The order
                        ' matters: the total at 13 + offset is rewritten before the deposited
                        ' column at 15 + offset copies it, and the reason check at 19 + offset
                        ' sets CurrentVal, which the certificate check at 20 + offset reads later
                        ' in the same pass.
                        Do While l_cnt <= 33 + NewSectionColno

                            ' Case labels add NewSectionColno, so in the new layout columns 2 and
                            ' 3 match no case and get no check of their own; the reason check
                            ' reads column 2 as a code instead.
                            Select Case l_cnt
                                Case 0
                                    ' A blank section is an error on its own; a filled one goes to
                                    ' CheckSectionDeductee. Unlike most columns, no earlier red
                                    ' mark is cleared here first.
                                    If strManualField(l_cnt) = "" Then
                                        sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                        AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Section.", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                    Else
                                        CheckSectionDeductee(i_cnt, l_cnt)

                                    End If

                                Case 1
                                    ' Clears the red left by an earlier run before checking again,
                                    ' so only current failures stay marked. ToKnownColor on a
                                    ' Color.Red fill gives KnownColor.Red, whose name upper-cased
                                    ' is "RED"; other fill colours are left alone. The same
                                    ' pattern repeats in most cases below.
                                    If sheet.Cells(i_cnt, l_cnt).FillColor.ToKnownColor().ToString().ToUpper() = "RED" Then
                                        sheet.Cells(i_cnt, l_cnt).FillColor = Color.White
                                    End If
                                    ' New layout: column 1 is checked together with the section
                                    ' text from column 0 by GetNewSection2025_Form26Q_Sheet, and
                                    ' the error text uses the column 1 caption from header row 0.
                                    ' The old layout uses CheckDeducteeCode.
                                    If AccYear >= 2026 Then
                                        If Not GetNewSection2025_Form26Q_Sheet(sheet, i_cnt, strManualField(0)) Then
                                            sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                            AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt), "Invalid " & (sheet.Cells(0, l_cnt)).DisplayText.ToString, sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                        End If
                                    Else
                                        CheckDeducteeCode(i_cnt, l_cnt)
                                    End If

                                Case 2 + NewSectionColno

                                    If sheet.Cells(i_cnt, l_cnt).FillColor.ToKnownColor().ToString().ToUpper() = "RED" Then
                                        sheet.Cells(i_cnt, l_cnt).FillColor = Color.White
                                    End If
                                    ' For PAN Modify rows, a number above 1 in column 50 + offset
                                    ' raises flgExceedPAN, which then stays set for the run.
                                    If UCase(Trim(TotalTax)) = UCase("PAN Modify") Then
                                        If Val(Trim((sheet.Cells(i_cnt, 50 + NewSectionColno)).DisplayText.ToString())) > 1 Then
                                            flgExceedPAN = True
                                        End If

                                    End If
                                    ' The PAN is trimmed and upper-cased only for the check; the
                                    ' cell text itself is left unchanged.
                                    If IsValidPAN(UCase((strManualField(l_cnt).Trim))) = False Then
                                        sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                        AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid PAN", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                    End If

                                Case 3 + NewSectionColno
                                    ' The PAN reference column is checked only in the old layout.
                                    If AccYear < 2026 Then
                                        CheckPanRef(i_cnt, l_cnt)
                                    End If

                                Case 4 + NewSectionColno

                                    ' The name must have 1 to 75 characters, counted without
                                    ' trimming, so spaces count; a blank name is flagged.
                                    If strManualField(l_cnt).Length > 0 And strManualField(l_cnt).Length <= 75 Then
                                        If sheet.Cells(i_cnt, l_cnt).FillColor.ToKnownColor().ToString().ToUpper() = "RED" Then
                                            sheet.Cells(i_cnt, l_cnt).FillColor = Color.White
                                        End If
                                    Else
                                        sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                        AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Deductee Name", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                    End If

                                Case 5 + NewSectionColno

                                    If sheet.Cells(i_cnt, l_cnt).FillColor.ToKnownColor().ToString().ToUpper() = "RED" Then
                                        sheet.Cells(i_cnt, l_cnt).FillColor = Color.White
                                    End If
                                    ' A blank amount is flagged. Only non-negative amounts are
                                    ' added to dlDeducteeTotal, so negative entries stay out of
                                    ' the running total.
                                    If UtilityFunction.DBNullToStr(strManualField(l_cnt)) = "" Then
                                        sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                        AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Amount of payment/ credit", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                    End If
                                    If UtilityFunction.DBNullTodouble(strManualField(l_cnt)) >= 0 Then
                                        dlDeducteeTotal = dlDeducteeTotal + UtilityFunction.DBNullTodouble(strManualField(l_cnt))
                                    End If

                                Case 6 + NewSectionColno

                                    If sheet.Cells(i_cnt, l_cnt).FillColor.ToKnownColor().ToString().ToUpper() = "RED" Then
                                        sheet.Cells(i_cnt, l_cnt).FillColor = Color.White
                                    End If
                                    ' Payment date: a blank cell is flagged first, then
                                    ' IsValidDate checks the trimmed text, so a single cell can
                                    ' produce both entries.
                                    If UtilityFunction.DBNullToStr(strManualField(l_cnt)) = "" Then
                                        sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                        AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Date on which amount paid / credited", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                    End If
                                    If IsValidDate(strManualField(l_cnt).Trim()) = False Then
                                        sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                        AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Date on which amount paid / credited", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                    End If

                                Case 7 + NewSectionColno
                                    ' quarterMonth is built as "31/03/" plus AccYear + 1, and only
                                    ' when the deduction-date column is filled. It is a
                                    ' procedure-level variable, so it keeps its last value for
                                    ' later rows of the same run.
                                    If UtilityFunction.DBNullToStr(sheet.Cells(i_cnt, 14 + NewSectionColno).DisplayText) <> "" Then
                                        dlndate = Val(AccYear) + 1
                                        quarterMonth = "31/03/" & dlndate
                                    End If
                                    ' This column is always overwritten. It becomes "Y" only when
                                    ' it was blank, a year-end string exists, the deduction date
                                    ' equals that year-end and AccYear is below the threshold in
                                    ' the inner test; every other path writes "N". CDate parses
                                    ' both texts using the current culture's date order.
                                    If UtilityFunction.DBNullToStr(strManualField(l_cnt)) = "" And quarterMonth <> "" And UtilityFunction.DBNullToStr(sheet.Cells(i_cnt, 14 + NewSectionColno).DisplayText) <> "" Then
                                        If CDate(UtilityFunction.DBNullToStr(sheet.Cells(i_cnt, 14 + NewSectionColno).DisplayText)) = CDate(quarterMonth) Then
                                            If AccYear < 2010 Then
                                                sheet.Cells(i_cnt, l_cnt).SetValue("Y")
                                            Else
                                                sheet.Cells(i_cnt, l_cnt).SetValue("N")
                                            End If
                                        Else
                                            sheet.Cells(i_cnt, l_cnt).SetValue("N")
                                        End If
                                    Else
                                        sheet.Cells(i_cnt, l_cnt).SetValue("N")
                                    End If

                                Case 8 + NewSectionColno

                                    If sheet.Cells(i_cnt, l_cnt).FillColor.ToKnownColor().ToString().ToUpper() = "RED" Then
                                        sheet.Cells(i_cnt, l_cnt).FillColor = Color.White
                                    End If
                                    ' Rate column: CheckRateAmount runs first, then the PAN-status
                                    ' and section rules below.
                                    CheckRateAmount(i_cnt, l_cnt)
                                    ' strBankCode is read from the reason column (19 + offset);
                                    ' below it is only compared with "U".
                                    Dim strBankCode As String = UCase((sheet.Cells(i_cnt, 19 + NewSectionColno)).DisplayText)
                                    Dim strSecCode As String = UtilityFunction.DBNullToStr(sheet.Cells(i_cnt, 0).DisplayText.ToUpper())
                                    Dim strCurrentVal As String = UtilityFunction.DBNullToStr(strManualField(l_cnt))

                                    ' None of the PAN-status or higher-rate rules run for AccYear
                                    ' at or below the threshold in this test.
                                    If (AccYear > 2009) Then

                                        ' For the PAN placeholders PANNOTAVBL, PANINVALID and
                                        ' PANAPPLIED the rate has a section-dependent floor. 194O
                                        ' payments dated before the cutoff are always flagged and
                                        ' later ones need at least 1; 194Q needs at least 5; every
                                        ' other section needs at least 20. Example: PANNOTAVBL
                                        ' with section 194C at rate 10 gives 10 < 20, so the cell
                                        ' turns red.
                                        If (UCase(UtilityFunction.DBNullToStr((sheet.Cells(i_cnt, 2 + NewSectionColno)).DisplayText)) = "PANNOTAVBL" Or UCase(UtilityFunction.DBNullToStr((sheet.Cells(i_cnt, 2 + NewSectionColno)).DisplayText)) = "PANINVALID" Or UCase(UtilityFunction.DBNullToStr((sheet.Cells(i_cnt, 2 + NewSectionColno)).DisplayText)) = "PANAPPLIED") Then
                                            If strSecCode.Trim().ToUpper() = "194O" Then
                                                ' A blank payment date skips this test; the date
                                                ' column lists it.
                                                If (Trim((sheet.Cells(i_cnt, 6 + NewSectionColno)).DisplayText().ToString()) <> "" AndAlso CDate(Trim((sheet.Cells(i_cnt, 6 + NewSectionColno)).DisplayText().ToString())) < CDate("01/10/2020")) Then
                                                    sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Rate", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                                Else
                                                    If UtilityFunction.DBNullTodouble(strManualField(l_cnt)) < 1 Then
                                                        sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                        AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Rate", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                                    End If
                                                End If
                                            ElseIf strSecCode.Trim().ToUpper() = "194Q" Then
                                                If UtilityFunction.DBNullTodouble(strManualField(l_cnt)) < 5 Then
                                                    sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Rate", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                                End If
                                            Else
                                                If UtilityFunction.DBNullTodouble(strManualField(l_cnt)) < 20 Then
                                                    sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Rate", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                                End If
                                            End If
                                        Else
                                            If AccYear >= 2021 Then
                                            ElseIf (Val(AccYear) > 2015 And strSecCode = "194J" And Val(strManualField(l_cnt)) < 20) Then
                                                '4.) 194J Rate less than 20% (9)
                                            ElseIf (Val(AccYear) < 2015 And strSecCode = "194J" And Val(strManualField(l_cnt)) < 20) Then
                                            End If
                                        End If

                                        ' For sections outside the excluded list,
                                        ' GetHigherTDSRate26Q gives a reference rate from the
                                        ' section and the entered rate, and that rate is raised to
                                        ' at least 5. The entered rate is flagged when the payment
                                        ' date is on or after the cutoff, the reason is "U" and
                                        ' the rate is below the reference.
                                        If AccYear >= 2021 Then
                                            If Not (strSecCode = "192A" Or strSecCode = "194B" Or strSecCode = "194BB" Or strSecCode = "194N" Or strSecCode = "194LBC" Or strSecCode = "194B" Or strSecCode = "194BB" Or strSecCode = "194NF") Then

                                                Dim currentrate As Double = GetHigherTDSRate26Q(sheet.Cells(i_cnt, 0).DisplayText.Trim(), Val(strManualField(l_cnt).Trim()))
                                                ' Example: a reference of 2 is raised to 5, so a row
                                                ' entered at 3 with reason "U" gives 3 < 5 and turns
                                                ' red.
                                                If (currentrate < 5) Then currentrate = 5
                                                If (UtilityFunction.DBNullToStr((sheet.Cells(i_cnt, 6 + NewSectionColno)).DisplayText()) <> "" AndAlso CDate(UtilityFunction.DBNullToStr((sheet.Cells(i_cnt, 6 + NewSectionColno)).DisplayText())) >= CDate("01/07/2021") And strBankCode.ToUpper() = "U" And Val(strManualField(l_cnt).Trim()) < currentrate) Then
                                                    sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Higher deduction rate", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                                End If

                                            End If
                                        End If
                                    End If

                                    ' 194N with a positive rate other than 2 and a payment dated
                                    ' on or after the cutoff is flagged. Example: rate 5 turns
                                    ' red, rate 2 passes, and rate 0 is never tested. A blank
                                    ' payment date skips the test.
                                    If (UtilityFunction.DBNullTodouble(strCurrentVal) > 0 And strSecCode = "194N") AndAlso (Not Val(strCurrentVal) = 2 And UtilityFunction.DBNullToStr((sheet.Cells(i_cnt, 6 + NewSectionColno)).DisplayText()) <> "" AndAlso CDate(UtilityFunction.DBNullToStr((sheet.Cells(i_cnt, 6 + NewSectionColno)).DisplayText())) >= CDate("01/09/2019")) Then

                                        sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                        AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Rate", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                    End If

                                ' Column 9 + offset has no check.
                                Case 9 + NewSectionColno

                                Case 10 + NewSectionColno
                                    If sheet.Cells(i_cnt, l_cnt).FillColor.ToKnownColor().ToString().ToUpper() = "RED" Then
                                        sheet.Cells(i_cnt, l_cnt).FillColor = Color.White
                                    End If
                                    ' TDS column: CheckAmount runs, then the amount goes into the
                                    ' summary row whether or not it passed.
                                    CheckAmount(i_cnt, l_cnt)
                                    drNew("TDS") = UtilityFunction.DBNullTodecimal(strManualField(l_cnt))
                                    ' Flags more than two decimal places: the 1-based position of
                                    ' the dot must be at least Len - 2. Example: "12.345" has Len
                                    ' 6 and the dot at 3, and 6 - 2 = 4 > 3, so it turns red;
                                    ' "12.34" gives 5 - 2 = 3, not > 3, so it passes. The same
                                    ' test is used for surcharge, cess, total deducted and total
                                    ' deposited.
                                    If InStr(strManualField(l_cnt).ToString(), ".") > 0 Then
                                        If (Len(strManualField(l_cnt).ToString) - 2) > InStr(strManualField(l_cnt).ToString, ".") Then
                                            sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                            ' TotalError is raised here in addition to the
                                            ' AddErrorInList entry; only some error sites below do
                                            ' this.
                                            TotalError = TotalError + 1
                                            AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid TDS", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                        End If
                                    End If

                                Case 11 + NewSectionColno

                                    ' Surcharge: checked, tested for decimals and stored in the
                                    ' summary row.
                                    CheckAmount(i_cnt, l_cnt)
                                    If sheet.Cells(i_cnt, l_cnt).FillColor.ToKnownColor().ToString().ToUpper() = "RED" Then
                                        sheet.Cells(i_cnt, l_cnt).FillColor = Color.White
                                    End If

                                    If InStr(strManualField(l_cnt).ToString(), ".") > 0 Then
                                        If (Len(strManualField(l_cnt).ToString) - 2) > InStr(strManualField(l_cnt).ToString, ".") Then
                                            sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                            AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Surcharge", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                        End If
                                    End If

                                    drNew("Surcharge") = UtilityFunction.DBNullTodecimal(strManualField(l_cnt))

                                Case 12 + NewSectionColno
                                    If sheet.Cells(i_cnt, l_cnt).FillColor.ToKnownColor().ToString().ToUpper() = "RED" Then
                                        sheet.Cells(i_cnt, l_cnt).FillColor = Color.White
                                    End If
                                    ' Education cess follows the same steps as the surcharge
                                    ' column.
                                    CheckAmount(i_cnt, l_cnt)

                                    If InStr(strManualField(l_cnt).ToString(), ".") > 0 Then
                                        If (Len(strManualField(l_cnt).ToString) - 2) > InStr(strManualField(l_cnt).ToString, ".") Then
                                            sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                            AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Education Cess", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                        End If
                                    End If

                                    drNew("EducationCess") = UtilityFunction.DBNullTodecimal(strManualField(l_cnt))
                                Case 13 + NewSectionColno
                                    If sheet.Cells(i_cnt, l_cnt).FillColor.ToKnownColor().ToString().ToUpper() = "RED" Then
                                        sheet.Cells(i_cnt, l_cnt).FillColor = Color.White
                                    End If
                                    ' The total tax deducted cell is recomputed as TDS + surcharge
                                    ' + cess from their display text. Example: 100 + 10 + 4.4
                                    ' writes 114.4.
                                    sheet.Cells(i_cnt, l_cnt).SetValue(UtilityFunction.DBNullTodecimal(sheet.Cells(i_cnt, 10 + NewSectionColno).DisplayText) + UtilityFunction.DBNullTodecimal(sheet.Cells(i_cnt, 11 + NewSectionColno).DisplayText) + UtilityFunction.DBNullTodecimal(sheet.Cells(i_cnt, 12 + NewSectionColno).DisplayText))
                                    ' The running total and the summary row take the sum just
                                    ' written; the decimal test still reads the entered text in
                                    ' strManualField.
                                    dlTotalAmountofPayment = dlTotalAmountofPayment + Val(sheet.Cells(i_cnt, l_cnt).DisplayText.ToString())
                                    CheckAmount(i_cnt, l_cnt)
                                    ' checkDedAmtValidation runs after CheckAmount, both against
                                    ' the cell as rewritten above.
                                    checkDedAmtValidation(i_cnt, l_cnt)
                                    If InStr(strManualField(l_cnt).ToString(), ".") > 0 Then
                                        If (Len(strManualField(l_cnt).ToString) - 2) > InStr(strManualField(l_cnt).ToString, ".") Then
                                            TotalError = TotalError + 1
                                            sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                            AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Total Amount of tax deducted", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                        End If
                                    End If

                                    drNew("TotalTaxDeducted") = UtilityFunction.DBNullTodecimal(sheet.Cells(i_cnt, l_cnt).DisplayText)
                                Case 14 + NewSectionColno
                                    If sheet.Cells(i_cnt, l_cnt).FillColor.ToKnownColor().ToString().ToUpper() = "RED" Then
                                        sheet.Cells(i_cnt, l_cnt).FillColor = Color.White
                                    End If
                                    ' A positive TDS needs a deduction date. Val of a blank is 0,
                                    ' so a blank date with TDS > 0 is flagged; Val reads only
                                    ' leading digits, so date text starting with a non-zero day
                                    ' counts as present.
                                    If Val((sheet.Cells(i_cnt, 10 + NewSectionColno)).DisplayText.ToString()) > 0 And Val(strManualField(l_cnt).ToString()) = 0 Then
                                        sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red

                                        TotalError = TotalError + 1
                                        AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Date on which tax deducted", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                    Else
                                        ' With no date (Val gives 0) the cell is cleared, and
                                        ' CheckQuarterDate runs only when the snapshot text was
                                        ' not blank.
                                        If Val(strManualField(l_cnt).ToString()) = 0 Then
                                            sheet.Cells(i_cnt, l_cnt).SetValue("")

                                        Else

                                            Val((sheet.Cells(i_cnt, 8 + NewSectionColno)).DisplayText.ToString())
                                        End If
                                        If Not strManualField(l_cnt).ToString() = "" Then
                                            CheckQuarterDate(i_cnt, l_cnt)
                                        End If

                                    End If

                                Case 15 + NewSectionColno
                                    If sheet.Cells(i_cnt, l_cnt).FillColor.ToKnownColor().ToString().ToUpper() = "RED" Then
                                        sheet.Cells(i_cnt, l_cnt).FillColor = Color.White
                                    End If
                                    ' Total deposited is set to the total deducted from column 13
                                    ' + offset, which has just been recomputed, and is then
                                    ' checked with CheckAmount and checkDepositAmtValidation.
                                    sheet.Cells(i_cnt, l_cnt).SetValue(UtilityFunction.DBNullTodecimal(Val(sheet.Cells(i_cnt, 13 + NewSectionColno).DisplayText)))
                                    CheckAmount(i_cnt, l_cnt)
                                    checkDepositAmtValidation(i_cnt, l_cnt)
                                    If InStr(strManualField(l_cnt).ToString(), ".") > 0 Then
                                        If (Len(strManualField(l_cnt).ToString) - 2) > InStr(strManualField(l_cnt).ToString, ".") Then
                                            sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                            AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Total tax deposited", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                        End If
                                    End If

                                    ' The summary row gets the deposited value as overwritten above.
                                    drNew("TotalTaxDeposited") = UtilityFunction.DBNullTodecimal(sheet.Cells(i_cnt, l_cnt).DisplayText)
                                Case 16 + NewSectionColno
                                    If sheet.Cells(i_cnt, l_cnt).FillColor.ToKnownColor().ToString().ToUpper() = "RED" Then
                                        sheet.Cells(i_cnt, l_cnt).FillColor = Color.White
                                    End If
                                    ' Bank code checks are left to checkBankCode.
                                    checkBankCode(i_cnt, l_cnt)
                                ' Column 17 + offset has no check.
                                Case 17 + NewSectionColno

                                Case 18 + NewSectionColno
                                    If sheet.Cells(i_cnt, l_cnt).FillColor.ToKnownColor().ToString().ToUpper() = "RED" Then
                                        sheet.Cells(i_cnt, l_cnt).FillColor = Color.White
                                    End If
                                    ' SetZeroForNillChallan runs before the availability check. A
                                    ' False from IsChallanNoAvailable only marks the cell red
                                    ' here; this line adds no list entry.
                                    SetZeroForNillChallan(i_cnt, l_cnt)
                                    If IsChallanNoAvailable(i_cnt, l_cnt) = False Then
                                        sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                    End If
                                    ' A positive deposited amount needs a challan serial.
                                    If Val((sheet.Cells(i_cnt, 15 + NewSectionColno)).DisplayText.ToString()) > 0 And strManualField(l_cnt).ToString() = "" Then
                                        sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red

                                        AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Challan Serial No. (as per Challan detail) ", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                    End If
                                    ' The serial goes through Val before it is stored, so a blank
                                    ' serial becomes 0 and leading zeros are dropped, which is the
                                    ' key the per-challan summary groups on.
                                    drNew("ChallanNo") = UtilityFunction.DBNullToStr(Val(strManualField(l_cnt)))
                                Case 19 + NewSectionColno
                                    If sheet.Cells(i_cnt, l_cnt).FillColor.ToKnownColor().ToString().ToUpper() = "RED" Then
                                        sheet.Cells(i_cnt, l_cnt).FillColor = Color.White
                                    End If
                                    ' Inputs for the reason check come from the live sheet, so
                                    ' cells already rewritten in this row (total, deposited,
                                    ' serial) are read in their new state.
                                    Dim vcTDSRateCode As String = UtilityFunction.DBNullToStr(sheet.Cells(i_cnt, 8 + NewSectionColno).DisplayText)
                                    Dim vcTDSSectionCode As String = UtilityFunction.DBNullToStr(sheet.Cells(i_cnt, 0).DisplayText)
                                    Dim vcTDSRefNo As String = UtilityFunction.DBNullToStr(sheet.Cells(i_cnt, 2 + NewSectionColno).DisplayText)
                                    Dim dclflag1 As String = UtilityFunction.DBNullToStr(sheet.Cells(i_cnt, 5 + NewSectionColno).DisplayText)
                                    Dim strDedRate As String = UtilityFunction.DBNullToStr(sheet.Cells(i_cnt, 18 + NewSectionColno).DisplayText)
                                    ' CurrentVal is a form-level field. The certificate check at
                                    ' 20 + offset reads it later in this same pass, and the cases
                                    ' at 30 and 31 + offset overwrite it.
                                    CurrentVal = UCase(UtilityFunction.DBNullToStr(strManualField(l_cnt)))
                                    Dim bIsMintainCode As Boolean = False
                                    bIsMintainCode = False
                                    ' bIsMintainCode is True when the amount column evaluates to 0
                                    ' and column 18 + offset has text; many rules below are
                                    ' skipped in that case. Example: amount "0" with serial "3"
                                    ' gives True.
                                    If Val(dclflag1) = 0 And strDedRate <> "" Then bIsMintainCode = True
                                    ' New layout: the code in column 2 decides which reason
                                    ' letters are allowed.
                                    If AccYear >= 2026 Then
                                        Dim tmpSectionCode As String = ""
                                        tmpSectionCode = sheet.Cells(i_cnt, 2).DisplayText
                                        ' For PAN placeholders with a rate above 19 and no reason,
                                        ' "C" is written in. CurrentVal was read before that
                                        ' write, so the new "C" is not checked against the lists
                                        ' below during this pass. Any other non-blank letter is
                                        ' flagged.
                                        If vcTDSRefNo = "PANNOTAVBL" Or vcTDSRefNo = "PANINVALID" Or vcTDSRefNo = "PANAPPLIED" Then
                                            If UtilityFunction.DBNullTodouble(strManualField(8 + NewSectionColno)) > 19 And CurrentVal = "" Then
                                                Call sheet.Cells(i_cnt, l_cnt).SetValue("C")
                                            End If
                                            If Not CurrentVal = "" Then
                                                If CurrentVal <> "C" Then
                                                    sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                                End If
                                            End If
                                        End If

                                        ' Each reason letter has its own set of allowed column-2
                                        ' codes, and a letter used with a code outside its set is
                                        ' flagged.
                                        If CurrentVal = "A" Or CurrentVal = "C" Or CurrentVal = "E" Then
                                            If Not {"1004", "1005", "1006", "1008", "1009", "1011", "1012", "1013", "1014", "1015", "1016", "1017", "1018", "1019", "1020", "1021", "1022", "1023", "1024", "1026", "1027", "1028", "1029", "1030", "1031", "1033", "1034", "1035", "1037", "1038", "1058", "1059", "1060", "1061", "1062", "1063", "1064", "1065", "1066", "1067"}.Contains(tmpSectionCode) Then
                                                sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                            End If
                                        ElseIf CurrentVal = "B" Then
                                            If Not {"1004", "1005", "1008", "1009", "1013", "1019", "1020", "1021", "1022", "1029", "1030"}.Contains(tmpSectionCode) Then
                                                sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                            End If
                                        ElseIf CurrentVal = "D" Or CurrentVal = "Q" Then
                                            If Not {"1020", "1021", "1022"}.Contains(tmpSectionCode) Then
                                                sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                            End If
                                        ElseIf CurrentVal = "N" Then
                                            If Not {"1064", "1065"}.Contains(tmpSectionCode) Then
                                                sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                            End If
                                        ElseIf CurrentVal = "O" Then
                                            If tmpSectionCode <> "1015" Then
                                                sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                            End If
                                        ElseIf CurrentVal = "P" Then
                                            If tmpSectionCode <> "1029" Then
                                                sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                            End If
                                        ElseIf CurrentVal = "S" Then
                                            If tmpSectionCode <> "1031" Then
                                                sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                            End If
                                        ElseIf CurrentVal = "T" Then
                                            If Not {"1023", "1024"}.Contains(tmpSectionCode) Then
                                                sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                            End If
                                        ElseIf CurrentVal = "Y" Then
                                            If Not {"1004", "1005", "1006", "1012", "1013", "1019", "1020", "1021", "1022", "1023", "1024", "1026", "1027", "1029", "1030", "1031", "1033", "1034", "1035", "1037", "1038", "1058", "1059", "1062", "1063", "1066", "1067"}.Contains(tmpSectionCode) Then
                                                sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                            End If
                                        ElseIf CurrentVal = "Z" Then
                                            If Not {"1005", "1006", "1008", "1017", "1019", "1023", "1024", "1026", "1027", "1028", "1029", "1045", "1046"}.Contains(tmpSectionCode) Then
                                                sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                            End If
                                        ElseIf CheckNewTDSRate26QBefore14May20(strManualField(0), strManualField(8 + NewSectionColno)) = False And CurrentVal = "" And bIsMintainCode = False Then
                                            sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                            AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                        End If

                                    ElseIf Val(AccYear) > 2009 Then
                                        If UCase(Trim(TotalTax)) = "MODIFY" Or UCase(Trim(TotalTax)) = "ADD" Then
                                            If vcTDSSectionCode = "194D" And Val(AccYear) > 2016 Then
                                                If Not (CurrentVal = "") Then
                                                    If Not (CurrentVal = "B" Or CurrentVal = "Y") Then
                                                        If CurrentVal = "A" And UtilityFunction.DBNullToStr(sheet.Cells(i_cnt, 20 + NewSectionColno).DisplayText) = "" Then

                                                        End If
                                                    End If
                                                End If
                                            End If

                                        End If



                                        ' Old layout, same auto-fill as the new one: a PAN
                                        ' placeholder with a rate above 19 and a blank reason gets
                                        ' "C". For these PAN values only blank or "C" passes.
                                        If (vcTDSRefNo = "PANNOTAVBL" Or vcTDSRefNo = "PANINVALID" Or vcTDSRefNo = "PANAPPLIED") Then
                                            If UtilityFunction.DBNullTodouble(sheet.Cells(i_cnt, 8 + NewSectionColno).DisplayText) > 19 And CurrentVal = "" Then
                                                sheet.Cells(i_cnt, l_cnt).Value = "C"
                                            End If
                                            If Not CurrentVal = "" Then
                                                If CurrentVal <> "C" Then
                                                    sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                                End If
                                            End If

                                            If Not CurrentVal = "" Then
                                                If CurrentVal = "U" And (vcTDSSectionCode = "192A" Or vcTDSSectionCode = "194B" Or vcTDSSectionCode = "194BB" Or vcTDSSectionCode = "194N" Or vcTDSSectionCode = "194LBC" Or vcTDSSectionCode = "194B" Or vcTDSSectionCode = "194BB") Then
                                                    sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                                Else
                                                    If Not CurrentVal = "C" Then
                                                        sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                        AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                                    End If
                                                End If
                                            End If

                                        Else
                                            ' With a valid PAN, the three blocks below share a
                                            ' zero-rate precondition: rate 0, Val of column 18 +
                                            ' offset equal to 0, and no deduction date. Under it,
                                            ' 194C needs a reason other than blank or "C".
                                            If (UtilityFunction.DBNullTodouble(sheet.Cells(i_cnt, 8 + NewSectionColno).DisplayText) = 0 And Val(UtilityFunction.DBNullTodouble(sheet.Cells(i_cnt, 18 + NewSectionColno).DisplayText)) = 0 And Trim(sheet.Cells(i_cnt, 14 + NewSectionColno).DisplayText.ToString()) = "") And vcTDSSectionCode = "194C" Then
                                                If (CurrentVal = "C" Or CurrentVal = "") Then
                                                    sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                                End If
                                            End If

                                            ' 194N: "N" is rejected for payments dated before the
                                            ' cutoff, and a reason is required on or after it.
                                            If (UtilityFunction.DBNullTodouble(sheet.Cells(i_cnt, 8 + NewSectionColno).DisplayText) = 0 And Val(UtilityFunction.DBNullTodouble(sheet.Cells(i_cnt, 18 + NewSectionColno).DisplayText)) = 0 And Trim(sheet.Cells(i_cnt, 14 + NewSectionColno).DisplayText.ToString()) = "") And vcTDSSectionCode = "194N" Then
                                                If CurrentVal = "N" And UtilityFunction.DBNullToStr(sheet.Cells(i_cnt, 6 + NewSectionColno).DisplayText) <> "" AndAlso CDate(UtilityFunction.DBNullToStr(sheet.Cells(i_cnt, 6 + NewSectionColno).DisplayText)) < CDate("01/09/2019") Then
                                                    sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                                ElseIf CurrentVal = "" And UtilityFunction.DBNullToStr(sheet.Cells(i_cnt, 6 + NewSectionColno).DisplayText) <> "" AndAlso CDate(UtilityFunction.DBNullToStr(sheet.Cells(i_cnt, 6 + NewSectionColno).DisplayText)) >= CDate("01/09/2019") Then
                                                    sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                                End If
                                            End If

                                            ' 194NF: "M" is rejected before its cutoff, and on or
                                            ' after it only "M" passes.
                                            If (UtilityFunction.DBNullTodouble(sheet.Cells(i_cnt, 8 + NewSectionColno).DisplayText) = 0 And Val(UtilityFunction.DBNullTodouble(sheet.Cells(i_cnt, 18 + NewSectionColno).DisplayText)) = 0 And Trim(sheet.Cells(i_cnt, 14 + NewSectionColno).DisplayText.ToString()) = "") And vcTDSSectionCode = "194NF" Then
                                                If CurrentVal = "M" And UtilityFunction.DBNullToStr(sheet.Cells(i_cnt, 6 + NewSectionColno).DisplayText) <> "" AndAlso CDate(UtilityFunction.DBNullToStr(sheet.Cells(i_cnt, 6 + NewSectionColno).DisplayText)) < CDate("01/07/2020") Then
                                                    sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                                ElseIf (CurrentVal = "" Or CurrentVal <> "M") And UtilityFunction.DBNullToStr(sheet.Cells(i_cnt, 6 + NewSectionColno).DisplayText) <> "" AndAlso CDate(UtilityFunction.DBNullToStr(sheet.Cells(i_cnt, 6 + NewSectionColno).DisplayText)) >= CDate("01/07/2020") Then
                                                    sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                                End If
                                            End If
                                            ' Any non-blank reason must be one of the listed
                                            ' letters; unknown letters are flagged here even when
                                            ' no other rule below looks at them.
                                            If Not (CurrentVal = "") Then
                                                If Not (CurrentVal = "A" Or CurrentVal = "B" Or CurrentVal = "C" Or CurrentVal = "D" Or CurrentVal = "Y" Or CurrentVal = "T" Or CurrentVal = "S" Or CurrentVal = "Z" Or CurrentVal = "R" Or CurrentVal = "N" Or CurrentVal = "M" Or CurrentVal = "O" Or CurrentVal = "E" Or CurrentVal = "U" Or CurrentVal = "P") Then
                                                    sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                                End If
                                            End If

                                            ' For AccYear at or above this threshold, "U" is
                                            ' rejected for the excluded sections unless
                                            ' bIsMintainCode, and 194NF with a positive rate
                                            ' accepts only a blank reason or "U".
                                            If Val(AccYear) >= 2020 Then
                                                If CurrentVal = "U" And (vcTDSSectionCode = "192A" Or vcTDSSectionCode = "194B" Or vcTDSSectionCode = "194BB" Or vcTDSSectionCode = "194N" Or vcTDSSectionCode = "194LBC" Or vcTDSSectionCode = "194B" Or vcTDSSectionCode = "194BB" Or vcTDSSectionCode = "194NF") And bIsMintainCode = False Then
                                                    sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                                ElseIf vcTDSSectionCode = "194NF" And Val(vcTDSRateCode) > 0 And Not (CurrentVal = "") And Not (CurrentVal = "U") Then
                                                    sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                                End If
                                                ' One rate-driven chain per section. 194JA at rate 0
                                                ' with no deduction date needs B, E, S or U.
                                                ' 194LBA-A/B below 7.5 (0 included) needs O, A, E or
                                                ' U. 194JA between 0 and 1.5 needs U, B or A, and at
                                                ' 1.5 or more allows blank, U or A. 194JB at rate 0
                                                ' with no date needs B, E, S or U. Example: 194JB at
                                                ' rate 5 with a blank reason turns red, while at
                                                ' rate 10 blank, A, B or U pass.
                                                If vcTDSSectionCode = "194JA" And Val(vcTDSRateCode) = 0 And (sheet.Cells(i_cnt, 14 + NewSectionColno)).DisplayText.ToString() = "" And bIsMintainCode = False Then
                                                    If Not (CurrentVal = "B" Or CurrentVal = "E" Or CurrentVal = "S" Or CurrentVal = "U") Then
                                                        sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                        AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                                    End If
                                                ElseIf (vcTDSSectionCode = "194LBA-A" Or vcTDSSectionCode = "194LBA-B") And Val(vcTDSRateCode) < 7.5 And bIsMintainCode = False Then
                                                    '31.) 194LBA-A/194LBA-B Rate less than 7.5% (8) (legend alternate)
                                                    If Not (CurrentVal = "O" Or CurrentVal = "A" Or CurrentVal = "E" Or CurrentVal = "U") Then
                                                        sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                        AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                                    End If
                                                ElseIf (vcTDSSectionCode = "194JA") And Val(vcTDSRateCode) < 1.5 And Val(vcTDSRateCode) > 0 And bIsMintainCode = False Then
                                                    '20.) 194JA Rate less than 1.5% (1)
                                                    If Not (CurrentVal = "U" Or CurrentVal = "B" Or CurrentVal = "A") Then
                                                        sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                        AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                                    End If
                                                ElseIf (vcTDSSectionCode = "194JA") And Val(vcTDSRateCode) >= 1.5 Then
                                                    If Not (CurrentVal = "" Or CurrentVal = "U" Or CurrentVal = "A") Then
                                                        sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                        AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                                    End If
                                                ElseIf vcTDSSectionCode = "194JB" And Val(vcTDSRateCode) = 0 And (sheet.Cells(i_cnt, 14 + NewSectionColno)).DisplayText.ToString() = "" And bIsMintainCode = False Then
                                                    If Not (CurrentVal = "B" Or CurrentVal = "E" Or CurrentVal = "S" Or CurrentVal = "U") Then
                                                        sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                        AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                                    End If
                                                ElseIf vcTDSSectionCode = "194JB" And Val(vcTDSRateCode) < 7.5 And Val(vcTDSRateCode) > 0 And bIsMintainCode = False Then
                                                    '40.) 194JB Rate less than 7.5% (11)
                                                    If (CurrentVal = "") Then
                                                        sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                        AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                                    End If
                                                ElseIf vcTDSSectionCode = "194JB" And Val(vcTDSRateCode) >= 7.5 And bIsMintainCode = False Then
                                                    If Not (CurrentVal = "" Or CurrentVal = "A" Or CurrentVal = "B" Or CurrentVal = "U") Then
                                                        sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                        AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                                    End If
                                                End If
                                            ElseIf Val(AccYear) > 2011 Then
                                                If vcTDSSectionCode = "194J" AndAlso (CurrentVal = "S" Or CurrentVal = "Z" Or CurrentVal = "") Then
                                                    '2.)       '194J(9) "S" is valid for selective model
                                                End If
                                            ElseIf vcTDSSectionCode = "194J" AndAlso CurrentVal = "S" Then

                                                ' In the lowest AccYear range of this path, 194J
                                                ' with reason "S" is flagged.
                                                sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                            End If
                                            ' 194A when not bIsMintainCode: a PAN placeholder
                                            ' needs a rate of at least 20, and with a valid PAN a
                                            ' zero rate with a blank reason and no deduction date
                                            ' is flagged.
                                            If Val(AccYear) >= 2018 Then
                                                If vcTDSSectionCode = "194A" And bIsMintainCode = False Then
                                                    If vcTDSRefNo = "PANNOTAVBL" Or vcTDSRefNo = "PANINVALID" Or vcTDSRefNo = "PANAPPLIED" Then
                                                        If UtilityFunction.DBNullTodouble(sheet.Cells(i_cnt, 8 + NewSectionColno).DisplayText) < 20 Then
                                                            sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                            AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                                        End If
                                                    ElseIf (UtilityFunction.DBNullTodouble(sheet.Cells(i_cnt, 8 + NewSectionColno).DisplayText) = 0 And CurrentVal = "" And sheet.Cells(i_cnt, 14 + NewSectionColno).DisplayText.ToString() = "") Then
                                                        sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                        AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                                    Else
                                                        If Not (UtilityFunction.DBNullTodouble(sheet.Cells(i_cnt, 8 + NewSectionColno).DisplayText) = 0 And CurrentVal = "R") AndAlso (UtilityFunction.DBNullTodouble(sheet.Cells(i_cnt, 8 + NewSectionColno).DisplayText) > 0 And UtilityFunction.DBNullTodouble(sheet.Cells(i_cnt, 8 + NewSectionColno).DisplayText) <= 10 And CurrentVal = "R") Then
                                                            sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                            AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                                        End If
                                                    End If
                                                End If
                                            Else
                                                ' Below the threshold, 194A with reason "R" is
                                                ' flagged at rate 0 and at rates above 0 up to 10.
                                                If vcTDSSectionCode = "194A" And bIsMintainCode = False Then
                                                    If UtilityFunction.DBNullTodouble(sheet.Cells(i_cnt, 8 + NewSectionColno).DisplayText) = 0 And CurrentVal = "R" Then
                                                        sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                        AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                                    ElseIf (UtilityFunction.DBNullTodouble(sheet.Cells(i_cnt, 8 + NewSectionColno).DisplayText) > 0 And UtilityFunction.DBNullTodouble(sheet.Cells(i_cnt, 8 + NewSectionColno).DisplayText) <= 10) And CurrentVal = "R" Then
                                                        sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                        AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                                    End If
                                                End If
                                            End If


                                            ' Rows with bIsMintainCode skip this block for 194J,
                                            ' 194JA and 194JB alike. PAN placeholders need a rate of
                                            ' at least 20.
                                            If Val(AccYear) >= 2017 AndAlso (vcTDSSectionCode = "194J" Or vcTDSSectionCode = "194JA" Or vcTDSSectionCode = "194JB") AndAlso bIsMintainCode = False Then
                                                If vcTDSRefNo = "PANNOTAVBL" Or vcTDSRefNo = "PANINVALID" Or vcTDSRefNo = "PANAPPLIED" Then
                                                    If UtilityFunction.DBNullTodouble(sheet.Cells(i_cnt, 8 + NewSectionColno).DisplayText) < 20 Then
                                                        sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                        AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                                    End If

                                                Else
                                                    ' With a valid PAN and AccYear below this threshold,
                                                    ' a blank reason is flagged at rate exactly 2 or
                                                    ' strictly between 2 and 10. Example: 194J at rate 5
                                                    ' with no reason turns red.
                                                    If Val(AccYear) < 2020 Then
                                                        If UtilityFunction.DBNullTodouble(sheet.Cells(i_cnt, 8 + NewSectionColno).DisplayText) = 2 And CurrentVal = "" Then
                                                            sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                            AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                                        ElseIf (UtilityFunction.DBNullTodouble(sheet.Cells(i_cnt, 8 + NewSectionColno).DisplayText) > 2 And UtilityFunction.DBNullTodouble(sheet.Cells(i_cnt, 8 + NewSectionColno).DisplayText) < 10) And CurrentVal = "" And AccYear < 2020 Then
                                                            sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                            AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                                            sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red

                                                        End If
                                                    End If
                                                End If
                                            End If

                                            ' 194F may not use reason "Y".
                                            If CurrentVal = "Y" And vcTDSSectionCode = "194F" Then

                                                sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                            End If
                                            If AccYear > 2012 Then
                                                If Not vcTDSSectionCode = "" Then
                                                    If Not vcTDSSectionCode = "194J" Then
                                                        If CurrentVal = "Z" Or CurrentVal = "" Then
                                                        End If

                                                    End If
                                                End If

                                            ElseIf Not vcTDSSectionCode = "" Then
                                                ' In the older AccYear range, "Z" with any section
                                                ' turns red and is counted in TotalError but gets no
                                                ' list entry.
                                                If CurrentVal = "Z" Then
                                                    sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                    TotalError = TotalError + 1
                                                End If
                                            End If

                                        End If

                                        ' Above this AccYear threshold, "A" is allowed only for
                                        ' the listed sections; any other section is flagged and
                                        ' counted in TotalError.
                                        If AccYear > 2012 Then
                                            If CurrentVal = "A" Then
                                                If Not (vcTDSSectionCode = "193" Or vcTDSSectionCode = "194" Or vcTDSSectionCode = "194JA" Or vcTDSSectionCode = "194JB" Or vcTDSSectionCode = "194A" Or vcTDSSectionCode = "194C" Or vcTDSSectionCode = "194D" Or vcTDSSectionCode = "194G" Or vcTDSSectionCode = "194H" Or vcTDSSectionCode = "194IA" Or vcTDSSectionCode = "194IB" Or vcTDSSectionCode = "194J" Or vcTDSSectionCode = "194LA" Or vcTDSSectionCode = "194O" Or vcTDSSectionCode = "194Q") Then
                                                    TotalError = TotalError + 1
                                                    sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                                End If
                                            End If

                                        End If

                                        ' When a deduction date exists and the section is not
                                        ' 194JA, 194JB or 194NF, the section and rate pair is
                                        ' checked against the rate table for that date's window. A
                                        ' mismatch with a blank reason marks the rate column (8 +
                                        ' offset) red, while the error entry points at the reason
                                        ' cell.
                                        If Not (sheet.Cells(i_cnt, 14 + NewSectionColno).DisplayText.ToString() = "") Then
                                            If Not (vcTDSSectionCode = "194JA" Or vcTDSSectionCode = "194JB" Or vcTDSSectionCode = "194NF") Then
                                                ' Dates on or after the latest cutoff use
                                                ' CheckNewTDSRate26QAfter01October24 when the amount
                                                ' is positive. The Else branch uses
                                                ' CheckNewTDSRate26Q between the two earlier cutoffs
                                                ' and CheckNewTDSRate26QBefore14May20 otherwise, and
                                                ' each branch needs a positive amount.
                                                If CDate(UtilityFunction.DBNullToStr(sheet.Cells(i_cnt, 14 + NewSectionColno).DisplayText)) >= CDate("01/10/2024") And Val(sheet.Cells(i_cnt, 5 + NewSectionColno).DisplayText) > 0 Then
                                                    If Not CheckNewTDSRate26QAfter01October24((sheet.Cells(i_cnt, 0).DisplayText.ToString().Trim()), (sheet.Cells(i_cnt, 8 + NewSectionColno).DisplayText.ToString().Trim())) Then
                                                        If CurrentVal = "" Then
                                                            sheet.Cells(i_cnt, 8 + NewSectionColno).FillColor = Color.Red
                                                            AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                                        End If
                                                    End If
                                                Else
                                                    If CDate(UtilityFunction.DBNullToStr(sheet.Cells(i_cnt, 14 + NewSectionColno).DisplayText)) >= CDate("14/05/2020") And CDate(UtilityFunction.DBNullToStr(sheet.Cells(i_cnt, 14 + NewSectionColno).DisplayText)) < CDate("01/04/2021") Then
                                                        If Val(sheet.Cells(i_cnt, 5 + NewSectionColno).DisplayText) > 0 Then
                                                            If Not (CheckNewTDSRate26Q((sheet.Cells(i_cnt, 0).DisplayText.ToString()), (sheet.Cells(i_cnt, 8 + NewSectionColno).DisplayText.ToString()))) Then
                                                                If CurrentVal = "" Then
                                                                    sheet.Cells(i_cnt, 8 + NewSectionColno).FillColor = Color.Red
                                                                    AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                                                End If
                                                            End If
                                                        End If
                                                    ElseIf Not (CDate(UtilityFunction.DBNullToStr(sheet.Cells(i_cnt, 14 + NewSectionColno).DisplayText)) < CDate("01/04/2021")) Then
                                                        If Val(sheet.Cells(i_cnt, 5 + NewSectionColno).DisplayText) > 0 Then
                                                            If Not (CheckNewTDSRate26QBefore14May20((sheet.Cells(i_cnt, 0).DisplayText.ToString()), (sheet.Cells(i_cnt, 8 + NewSectionColno).DisplayText.ToString()))) Then
                                                                If CurrentVal = "" Then
                                                                    sheet.Cells(i_cnt, 8 + NewSectionColno).FillColor = Color.Red
                                                                    AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                                                End If
                                                            End If
                                                        End If
                                                    Else
                                                        If Val(sheet.Cells(i_cnt, 5 + NewSectionColno).DisplayText) > 0 Then
                                                            If Not (CheckNewTDSRate26QBefore14May20((sheet.Cells(i_cnt, 0).DisplayText.ToString()), (sheet.Cells(i_cnt, 8 + NewSectionColno).DisplayText.ToString()))) Then
                                                                If CurrentVal = "" Then
                                                                    sheet.Cells(i_cnt, 8 + NewSectionColno).FillColor = Color.Red
                                                                    AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If

                                            End If
                                        End If

                                    Else

                                        ' Lowest AccYear range: only blank, A, B, C or T pass
                                        ' unless bIsMintainCode.
                                        If Not (CurrentVal = "" Or CurrentVal = "A" Or CurrentVal = "B" Or CurrentVal = "C" Or CurrentVal = "T") Then
                                            If Not bIsMintainCode = True Then

                                                sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                            End If
                                        End If

                                        ' 194J with reason "S" is flagged unless bIsMintainCode.
                                        If vcTDSSectionCode = "194J" And bIsMintainCode = False Then
                                            If CurrentVal = "S" Then
                                                sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                            End If
                                        End If

                                        ' "Z" is flagged whenever a section is present.
                                        If Not vcTDSSectionCode = "" Then
                                            If CurrentVal = "Z" Then
                                                sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                            End If
                                        End If

                                    End If

                                ' Columns 20 to 32 + offset share this case, and the If chain
                                ' below picks the column. Columns without a branch get no check.
                                Case 20 + NewSectionColno, 21 + NewSectionColno, 22 + NewSectionColno, 23 + NewSectionColno, 24 + NewSectionColno, 25 + NewSectionColno, 26 + NewSectionColno, 27 + NewSectionColno, 28 + NewSectionColno, 29 + NewSectionColno, 30 + NewSectionColno, 31 + NewSectionColno, 32 + NewSectionColno
                                    Dim strSectionCode1 As String = UtilityFunction.DBNullToStr(sheet.Cells(i_cnt, 0).DisplayText)
                                    Dim strRateCode1 As String = UtilityFunction.DBNullToStr(sheet.Cells(i_cnt, 8 + NewSectionColno).DisplayText)
                                    If l_cnt = 20 + NewSectionColno Then
                                        If sheet.Cells(i_cnt, l_cnt).FillColor.ToKnownColor().ToString().ToUpper() = "RED" Then
                                            sheet.Cells(i_cnt, l_cnt).FillColor = Color.White
                                        End If
                                        ' Certificate column: 194JA with a rate above 0 and below
                                        ' 1.5, or 194JB above 0 and below 7.5, is flagged when
                                        ' CurrentVal is blank. CurrentVal here is the reason
                                        ' letter left by the 19 + offset case of this same row,
                                        ' not the certificate text.
                                        If AccYear >= 2020 Then
                                            If strSectionCode1 = "194JA" And Val(strRateCode1) < 1.5 And Val(strRateCode1) > 0 Then
                                                If CurrentVal = "" Then
                                                    sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Certificate Number", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                                End If
                                            ElseIf strSectionCode1 = "194JB" And Val(strRateCode1) < 7.5 And Val(strRateCode1) > 0 Then
                                                If CurrentVal = "" Then
                                                    sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Certificate Number", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                                End If
                                            End If
                                        End If

                                        If Not (strSectionCode1 = "194JA" Or strSectionCode1 = "194JB" Or strSectionCode1 = "194") Then
                                            ' Outside 194JA, 194JB and 194, reason "A" above the
                                            ' AccYear threshold needs a certificate number. Reason
                                            ' "B" with a certificate filled and a deduction date
                                            ' on or after the cutoff needs exactly 10 characters
                                            ' starting with G or H.
                                            If UCase(UtilityFunction.DBNullToStr(sheet.Cells(i_cnt, 19 + NewSectionColno).DisplayText)) = "A" And AccYear > 2012 Then
                                                If UtilityFunction.DBNullToStr(strManualField(l_cnt)) = "" Then

                                                    sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Certificate Number", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                                End If
                                            ElseIf UCase(UtilityFunction.DBNullToStr((sheet.Cells(i_cnt, 19 + NewSectionColno)).DisplayText)) = "B" AndAlso UtilityFunction.DBNullToStr(strManualField(l_cnt)) <> "" AndAlso (sheet.Cells(i_cnt, 14 + NewSectionColno)).DisplayText <> "" AndAlso CDate(UtilityFunction.DBNullToStr((sheet.Cells(i_cnt, 14 + NewSectionColno)).DisplayText)) >= CDate("01/10/2015") Then
                                                'check validation of date mentioned in form 26q
                                                If Not ((Strings.Left(UCase(UtilityFunction.DBNullToStr((sheet.Cells(i_cnt, 20 + NewSectionColno)).DisplayText())), 1) = "G" Or Strings.Left(UCase(UtilityFunction.DBNullToStr((sheet.Cells(i_cnt, 20 + NewSectionColno)).DisplayText())), 1) = "H") And Len(UtilityFunction.DBNullToStr(strManualField(l_cnt))) = 10) Then
                                                    ' Example: "G000000001" passes and "X12" fails. Each
                                                    ' failing row also opens a modal message box, which
                                                    ' halts the run until the user closes it.
                                                    TotalError = TotalError + 1
                                                    sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                    MsgBox("Certificate No. of Form 15G/15H (Format -Alphabet G or H & 9 digits. e.g. for " & vbCrLf &
                                                            "15G : G000000001 & for 15H : H000000001)" & vbCrLf &
                                                            "(Leave blank till allotted by Income Tax Dept)")
                                                    AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Certificate Number", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                                End If
                                            End If
                                        End If
                                    ElseIf l_cnt = 28 + NewSectionColno Then
                                        ' New layout: reason "B" (taken from the snapshot) needs
                                        ' this column filled.
                                        If AccYear >= 2026 Then
                                            Dim strChallanBankCode As String = UCase(UtilityFunction.DBNullToStr(strManualField(19 + NewSectionColno)))
                                            Dim strChallanSerialno As String = UCase(UtilityFunction.DBNullToStr(strManualField(l_cnt)))
                                            If strChallanBankCode = "B" And strChallanSerialno = "" Then
                                                sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Unique Identification Number of Form No. 121", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                            End If

                                        End If
                                        'Validation under Rule 31A(3)
                                    ElseIf l_cnt = 29 + NewSectionColno Then
                                        ' Column 29 + offset may only be filled for 194N.
                                        If Not UtilityFunction.DBNullToStr(strManualField(l_cnt)) = "" Then
                                            If Not UtilityFunction.DBNullToStr(sheet.Cells(i_cnt, 0).DisplayText) = "194N" Then
                                                sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Amount", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                            End If
                                        End If
                                        ' For 194N this amount must equal the amount paid,
                                        ' compared first as text and then as a number, and each
                                        ' mismatch adds its own entry.
                                        If Not UtilityFunction.DBNullToStr(strManualField(l_cnt)) = "" And UtilityFunction.DBNullToStr(sheet.Cells(i_cnt, 0).DisplayText) = "194N" Then
                                            If Not UtilityFunction.DBNullToStr(strManualField(l_cnt)) = UtilityFunction.DBNullToStr(sheet.Cells(i_cnt, 5 + NewSectionColno).DisplayText) Then
                                                sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Amount of cash withdrawal in excess of Rs. 1 crore should be same to amount of payment/ credit", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                            End If
                                        End If

                                        If Not UtilityFunction.DBNullToStr(strManualField(l_cnt)) = "" And UtilityFunction.DBNullToStr(sheet.Cells(i_cnt, 0).DisplayText) = "194N" Then
                                            If Not UtilityFunction.DBNullTodouble(strManualField(l_cnt)) = UtilityFunction.DBNullTodouble(sheet.Cells(i_cnt, 5 + NewSectionColno).DisplayText) Then
                                                sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Amount of cash withdrawal in excess of 1 crore should be same to amount of payment/ credit", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                            End If
                                        End If

                                    ElseIf l_cnt = 30 + NewSectionColno Then
                                        ' CurrentVal is reset to the reason letter from the live
                                        ' cell for the 194NF rate test below.
                                        CurrentVal = UCase(UtilityFunction.DBNullToStr(sheet.Cells(i_cnt, 19 + NewSectionColno).DisplayText))
                                        ' Column 30 + offset may only be filled for 194N or 194NF.
                                        If (UtilityFunction.DBNullToStr(strManualField(l_cnt)) <> "" And (UtilityFunction.DBNullToStr(sheet.Cells(i_cnt, 0).DisplayText) <> "194NF" And UtilityFunction.DBNullToStr(sheet.Cells(i_cnt, 0).DisplayText) <> "194N")) Then
                                            sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                            AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Amount", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                        End If
                                        ' For 194NF exactly one of columns 30 and 31 + offset must
                                        ' be filled: both filled or both blank is flagged, and one
                                        ' alone clears the red. Example: 30 holding an amount with
                                        ' 31 blank turns white.
                                        If UtilityFunction.DBNullToStr((sheet.Cells(i_cnt, 30 + NewSectionColno)).DisplayText) <> "" And UtilityFunction.DBNullToStr((sheet.Cells(i_cnt, 31 + NewSectionColno)).DisplayText) <> "" And UtilityFunction.DBNullToStr((sheet.Cells(i_cnt, 0)).DisplayText) = "194NF" Then
                                            sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                            AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Amount , Please fill amount either in column (AE) or (AF) for respective section", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                        ElseIf UtilityFunction.DBNullToStr((sheet.Cells(i_cnt, 30 + NewSectionColno)).DisplayText) = "" And UtilityFunction.DBNullToStr((sheet.Cells(i_cnt, 31 + NewSectionColno)).DisplayText) <> "" And UtilityFunction.DBNullToStr((sheet.Cells(i_cnt, 0)).DisplayText) = "194NF" Then
                                            sheet.Cells(i_cnt, l_cnt).FillColor = Color.White
                                        ElseIf UtilityFunction.DBNullToStr((sheet.Cells(i_cnt, 30 + NewSectionColno)).DisplayText) <> "" And UtilityFunction.DBNullToStr((sheet.Cells(i_cnt, 31 + NewSectionColno)).DisplayText) = "" And UtilityFunction.DBNullToStr((sheet.Cells(i_cnt, 0)).DisplayText) = "194NF" Then
                                            sheet.Cells(i_cnt, l_cnt).FillColor = Color.White
                                        ElseIf UtilityFunction.DBNullToStr(strManualField(l_cnt)) = "" And UtilityFunction.DBNullToStr((sheet.Cells(i_cnt, 0)).DisplayText) = "194NF" Then
                                            sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                            AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Amount can't be blank, Please fill amount either in column (AE) or (AF) for respective section", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                        End If

                                        ' 194NF with column 30 filled: a rate below 1.5 is flagged
                                        ' unless the reason is "M".
                                        If UtilityFunction.DBNullToStr((sheet.Cells(i_cnt, 30 + NewSectionColno)).DisplayText) <> "" And Val(UtilityFunction.DBNullTodouble(sheet.Cells(i_cnt, 8 + NewSectionColno).DisplayText)) < 1.5 And UtilityFunction.DBNullToStr((sheet.Cells(i_cnt, 0)).DisplayText) = "194NF" And Not CurrentVal = "M" Then
                                            sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                            AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Rate", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                        End If
                                        ' When column 30 stands alone it must equal the amount
                                        ' paid numerically.
                                        If UtilityFunction.DBNullToStr((sheet.Cells(i_cnt, 30 + NewSectionColno)).DisplayText) <> "" And UtilityFunction.DBNullToStr((sheet.Cells(i_cnt, 31 + NewSectionColno)).DisplayText) = "" And UtilityFunction.DBNullToStr((sheet.Cells(i_cnt, 0)).DisplayText) = "194NF" Then
                                            If UtilityFunction.DBNullTodouble(strManualField(l_cnt)) <> UtilityFunction.DBNullTodouble(sheet.Cells(i_cnt, 5 + NewSectionColno).DisplayText) Then
                                                sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Amount of cash withdrawal between 20 lakh upto 1 crore should be same to amount of payment/ credit", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                            End If
                                        End If
                                    ElseIf l_cnt = 31 + NewSectionColno Then
                                        ' New layout: a blank column 31 + offset gets the default
                                        ' "Yes", and none of the 194NF checks below run.
                                        If AccYear >= 2026 Then
                                            If UtilityFunction.DBNullToStr(strManualField(l_cnt)) = "" Then
                                                Call sheet.Cells(i_cnt, l_cnt).SetValue("Yes")
                                            End If
                                        Else
                                            CurrentVal = UCase(UtilityFunction.DBNullToStr(sheet.Cells(i_cnt, 19 + NewSectionColno).DisplayText))
                                            ' Old layout mirrors column 30: only 194NF may fill
                                            ' this column, and the either-or rule repeats.
                                            If UtilityFunction.DBNullToStr(strManualField(l_cnt)) <> "" And UtilityFunction.DBNullToStr(sheet.Cells(i_cnt, 0).DisplayText) <> "194NF" Then
                                                sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Amount", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                            End If
                                            If UtilityFunction.DBNullToStr((sheet.Cells(i_cnt, 30 + NewSectionColno)).DisplayText) <> "" And UtilityFunction.DBNullToStr((sheet.Cells(i_cnt, 31 + NewSectionColno)).DisplayText) <> "" And UtilityFunction.DBNullToStr((sheet.Cells(i_cnt, 0)).DisplayText) = "194NF" Then
                                                sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Amount , Please fill amount either in column (W) or (X) for respective section", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                            ElseIf UtilityFunction.DBNullToStr((sheet.Cells(i_cnt, 30 + NewSectionColno)).DisplayText) = "" And UtilityFunction.DBNullToStr((sheet.Cells(i_cnt, 31 + NewSectionColno)).DisplayText) <> "" And UtilityFunction.DBNullToStr((sheet.Cells(i_cnt, 0)).DisplayText) = "194NF" Then
                                                sheet.Cells(i_cnt, l_cnt).FillColor = Color.White
                                            ElseIf UtilityFunction.DBNullToStr((sheet.Cells(i_cnt, 30 + NewSectionColno)).DisplayText) <> "" And UtilityFunction.DBNullToStr((sheet.Cells(i_cnt, 31 + NewSectionColno)).DisplayText) = "" And UtilityFunction.DBNullToStr((sheet.Cells(i_cnt, 0)).DisplayText) = "194NF" Then
                                                sheet.Cells(i_cnt, l_cnt).FillColor = Color.White
                                            ElseIf UtilityFunction.DBNullToStr(strManualField(l_cnt)) = "" And UtilityFunction.DBNullToStr((sheet.Cells(i_cnt, 0)).DisplayText) = "194NF" Then
                                                sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Amount can't be blank, Please fill amount either in column (W) or (X) for respective section", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                            End If
                                            ' Here the rate floor is 3.75 instead of 1.5, again
                                            ' waived for reason "M".
                                            If UtilityFunction.DBNullToStr((sheet.Cells(i_cnt, 31 + NewSectionColno)).DisplayText) <> "" And Val(UtilityFunction.DBNullTodouble(sheet.Cells(i_cnt, 8 + NewSectionColno).DisplayText)) < 3.75 And UtilityFunction.DBNullToStr((sheet.Cells(i_cnt, 0)).DisplayText) = "194NF" And Not CurrentVal = "M" Then
                                                sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Invalid Rate", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                            End If
                                            ' When column 31 stands alone it must equal the amount
                                            ' paid numerically.
                                            If UtilityFunction.DBNullToStr(strManualField(l_cnt)) <> "" And UtilityFunction.DBNullToStr((sheet.Cells(i_cnt, 30 + NewSectionColno)).DisplayText) = "" And UtilityFunction.DBNullToStr((sheet.Cells(i_cnt, 0)).DisplayText) = "194NF" AndAlso UtilityFunction.DBNullTodouble(strManualField(l_cnt)) <> UtilityFunction.DBNullTodouble(sheet.Cells(i_cnt, 5 + NewSectionColno).DisplayText) Then
                                                sheet.Cells(i_cnt, l_cnt).FillColor = Color.Red
                                                AddErrorInList(strSheetname, i_cnt + 1, strManualField(l_cnt).ToString(), "Amount of cash withdrawa in excess of  1 crore should be same to amount of payment/ credit", sheet.Cells(i_cnt, l_cnt).GetReferenceA1().ToString, "0")
                                            End If
                                        End If

                                    ElseIf l_cnt = 27 + NewSectionColno Then

                                    End If

                            End Select
                            l_cnt = l_cnt + 1
                        Loop
                    End If

                    ' Counts every visited row, checked or not, so the progress text and the
                    ' number of rows in DT keep pace with the sheet.
                    iDeducteeInfo = iDeducteeInfo + 1
                    DT.Rows.Add(drNew)

                Next

                ' AcceptChanges marks all added rows as unchanged, so any later change tracking on
                ' DT starts from this point.
                If ChallanROWcount > 0 Then DT.AcceptChanges()

                ' ChallanROWcount + 1 is the row just past the last data row; a zero in its
                ' total-deducted or deposited cell is blanked.
                If Val(Trim((sheet.Cells(ChallanROWcount + 1, 13 + NewSectionColno)).DisplayText.ToString())) = 0 Then
                    sheet.Cells(ChallanROWcount + 1, 13 + NewSectionColno).SetValue("")
                End If
                If Val(Trim((sheet.Cells(ChallanROWcount + 1, 15 + NewSectionColno)).DisplayText.ToString())) = 0 Then
                    sheet.Cells(ChallanROWcount + 1, 15 + NewSectionColno).SetValue("")

                End If
                ' With a single data row at index 2, dlTotalNoDeductee is still 0 here. It is
                ' raised to 1 when the last marker read was ADD, MODIFY or PAN Modify.
                If dlTotalNoDeductee = 0 Then
                    If UCase(Trim(TotalTax)) = "ADD" Or UCase(Trim(TotalTax)) = "MODIFY" Or UCase(Trim(TotalTax)) = UCase("PAN Modify") Then
                        dlTotalNoDeductee = 1
                    End If
                End If

                ' Written only when the Else branch runs to its end, so a run that stopped early
                ' leaves only the start entry in the log.
                CreateLog("ValidateDeductee Checking.. End", "Excel 26Q", "ValidateDeductee")
            End If

        Catch ex As Exception
            ' Any exception ends the whole run: the waiting indicator is closed, the exception is
            ' logged, and the message shows the 1-based row and column reached with the texts of
            ' the name and PAN columns of that row.
            FinishWaiting()
            CreateLog(ex, Me.Name, "ValidateDeductee26Q")
            MsgBox("Error in Deductee Details - Row No:" & i_cnt + 1 & ",Column no : " & l_cnt + 1 & ", Deductee name: " & Trim(sheet.Cells(i_cnt, 4 + NewSectionColno).DisplayText) & " , PAN No : " & Trim(sheet.Cells(i_cnt, 2 + NewSectionColno).DisplayText) & "  , Error Type : " & ex.Message)
            MsgBox(ex.Message.ToString)
        End Try

    End Sub

End Class
