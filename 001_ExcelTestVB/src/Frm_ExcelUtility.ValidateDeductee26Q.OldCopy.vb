' Validates the deductee rows of a 26Q workbook held in the form's spreadsheet control. Failing
' cells are coloured red, each failure is reported through AddErrorInList, and a few derived cells
' are rewritten. ValidateDeductee26Q picks the sheet and a column offset from AccYear, collects
' challan serials from the challan sheet and counts the contiguous deductee rows. Then, for each
' row carrying an ADD, MODIFY or PAN Modify action, it snapshots the cells and dispatches every
' column index to a check. Results stay in form-level fields: running totals, action flags,
' CurrentVal and the DataTable DT of per-row tax amounts. Column order matters: the deducted total
' is recomputed before the deposited total copies it, and the reason column sets CurrentVal before
' the certificate columns read it.
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Works on form-level state. It zeroes the error count and running totals, rebinds workbook,
    ''' sheet and sheetChallan, and rebuilds ChallanNoList and DT. It leaves CurrentVal, the action
    ''' flags and the totals for other code to read. Any exception in the pass is caught at the end
    ''' and reported with the row and column reached, so one unparsable cell stops validation of
    ''' every later row.
    ''' </summary>
    Private Sub ValidateDeductee26Q()
        ' strPeriodTo is declared outside the row loop, so once the flag-column branch fills it
        ' for one row, later rows still see that value.
        Dim strPeriodTo As String = ""
        Dim iNextYear As Double = 0
        Dim dlTotalrow As Double = 0
        ' j and i stay in scope after their loops, so the Catch block can report the last row and
        ' column reached.
        Dim j As Double = 0
        Dim i As Integer = 0
        Dim iCount As Integer
        ' by holds the action text of the row being checked. After the loop it still holds the
        ' last row's action, which the final row-count adjustment reads.
        Dim by As String

        Try
            ' These four form-level accumulators are reset here so each validation pass starts
            ' from zero rather than adding onto an earlier run.
            TotalError = 0
            dlDeducteeTotal = 0
            dlTotalAmountofPayment = 0
            iDeducteeInfo = 0
            ' Every read and write below goes to the document shown in SpreadsheetControl1, so
            ' fill colours and rewritten values land in the sheet the user sees.
            workbook = SpreadsheetControl1.Document

            ' The account year picks the layout. The newer layout lives on its own sheet and has
            ' two extra columns, so NewSectionColno = 2 shifts every later column index; for
            ' example, the name column 4 + NewSectionColno becomes 6. In the older layout the
            ' offset is 0 and the indices are used as written.
            If Val(AccYear) >= 2026 Then
                sheet = workbook.Worksheets("New Deductee Details")
                NewSectionColno = 2
                strSheetname = "New Deductee Details"
            Else
                sheet = workbook.Worksheets("Deductee Details")
                NewSectionColno = 0
                strSheetname = "Deductee Details"
            End If
            ' iCheckedlimit is the last column index read for each row: 33 in the older layout, 35
            ' in the newer. VB array bounds are inclusive, so each array below has iCheckedlimit +
            ' 1 slots, one for each column 0..iCheckedlimit.
            Dim iCheckedlimit = 33 + NewSectionColno
            Dim CurrentValue(iCheckedlimit) As Object
            Dim DeducteeValueList(iCheckedlimit) As String
            Dim CurrentFormula(iCheckedlimit) As String
            sheet.GetDataRange()
            ' Challan serials are read from column 0 of the challan sheet starting at row index 3,
            ' stopping at the first blank cell. The data range bottom plus 100 only serves as an
            ' upper bound for the loop.
            sheetChallan = workbook.Worksheets("Challan Details")
            iCount = sheetChallan.GetDataRange().BottomRowIndex + 100
            ChallanNoList = New Dictionary(Of Integer, Integer)
            For Chll As Integer = 3 To iCount
                If sheetChallan.Cells(Chll, 0).DisplayText = "" Then Exit For
                ' Keyed by row index and holding the serial text converted to Integer on Add. A
                ' non-numeric serial raises a conversion exception, which ends the whole pass in
                ' the Catch block.
                ChallanNoList.Add(Chll, sheetChallan.Cells(Chll, 0).DisplayText)
            Next
            iCount = 0

            iCount = sheet.GetDataRange().BottomRowIndex()
            ' Handles the case where row index 3 has nothing in column 1 but row index 4 does. The
            ' blank row is labelled, its columns 1 to 5 are turned red, and the method returns
            ' before any counting or validation.
            If Trim(sheet.Cells(3, 1).DisplayText.ToString) = "" And Trim(sheet.Cells(4, 1).DisplayText.ToString) <> "" Then
                sheet.Cells(3, 1).Value = "Delete This Row"
                For xCol As Integer = 1 To 5
                    sheet.Cells(3, xCol).FillColor = Color.Red
                Next
                Exit Sub
            End If
            ' From here on iCount is the deductee row count.
            iCount = 0
            ' Counts rows from index 1 downward while either the name column (4 + offset) or the
            ' PAN column (2 + offset) holds text. The first row where both are blank ends the
            ' count. With rows 1 to 10 filled and row 11 empty, iCount ends at 10, the index of
            ' the last filled row.
            For j = 1 To 1048576               '30-Oct-2023
                If Trim(sheet.Cells(j, 4 + NewSectionColno).DisplayText.ToString) = "" And Trim(sheet.Cells(j, 2 + NewSectionColno).DisplayText.ToString) = "" Then
                    Exit For
                End If
                iCount = iCount + 1
            Next
            ' The matching End entry near the bottom is written only when the pass finishes
            ' without an exception.
            CreateLog("ValidateDeductee Checking.. start", "Excel 26Q", "ValidateDeductee")
            ' dlTotalrow keeps the row count for the size test that decides whether raw values and
            ' formulas are also captured for each row.
            dlTotalrow = iCount
            ' Set to True on every call, before any row is read.
            IsPremiumClient = True

            ' DT is built only when at least one row was counted. With iCount of 0 or 1, the row
            ' loop below does not run. Its amount columns are typed Decimal and are filled from
            ' the matching sheet columns as each row is checked.
            If iCount > 0 Then
                DT = New DataTable()
                DT.Columns.Add("NoOfDeductee", GetType(Integer))
                DT.Columns.Add("ChallanNo", GetType(String))
                'Add Colunm for tax Deducted from current quarter   Starts
                DT.Columns.Add("TDS", GetType(Decimal))
                DT.Columns.Add("Surcharge", GetType(Decimal))
                DT.Columns.Add("EducationCess", GetType(Decimal))
                DT.Columns.Add("InterestAmount", GetType(Decimal))
                DT.Columns.Add("OtherAmount", GetType(Decimal))
                DT.Columns.Add("TotalTaxDeducted", GetType(Decimal))
                DT.Columns.Add("TotalTaxDeposited", GetType(Decimal))
            End If

            ' Row index 2 is the first row validated; with iCount 10 the loop covers indices 2
            ' through 10. Each pass creates one DataRow, whether or not the row carries an action.
            For j = 2 To iCount
                If Trim(sheet.Cells(j, 0).DisplayText.ToString) = "" And Trim(sheet.Cells(j, 4 + NewSectionColno).DisplayText.ToString) = "" And Trim(sheet.Cells(j, 2 + NewSectionColno).DisplayText.ToString) = "" Then
                    Exit For
                End If

                Dim DR As DataRow = DT.NewRow
                ' The row index minus two: index 2 gives 0 and index 10 gives 8. The value left
                ' after the loop is that of the last row reached.
                dlTotalNoDeductee = j - 2
                ' The progress text shows the counted total and how many rows are already done,
                ' since iDeducteeInfo is raised only at the end of each row.
                StartWaiting("Total Deductee Row Is:" & iCount & " Current Row Is:" & iDeducteeInfo)
                ' Column 27 + offset holds the row's action; its text decides below whether the
                ' columns are checked at all.
                by = sheet.Cells(j, 27 + NewSectionColno).DisplayText.ToString

                ' These flags are only switched on here and never reset in this method, so they
                ' record whether any row seen carried the matching action. Matching ignores case
                ' and surrounding spaces.
                If Not isPANModify Then
                    If UCase(Trim(by)) = UCase("PAN Modify") Then
                        isPANModify = True
                    End If
                End If

                If Not isModify Then
                    If UCase(Trim(by)) = UCase("MODIFY") Then
                        isModify = True
                    End If
                End If
                '15-Apr-2016
                If Not isDeducteeAddition Then
                    ' An ADD action also sets isModify, so isModify is true whenever an ADD row
                    ' was seen.
                    If UCase(Trim(by)) = UCase("ADD") Then
                        isDeducteeAddition = True
                        isModify = True
                    End If
                End If
                '--------End-----------
                Dim Col As Integer = 0
                ' Only rows whose action is ADD, MODIFY or PAN Modify get the column checks. Other
                ' rows are still counted and still add an empty DataRow to DT.
                If UCase(Trim(by)) = "ADD" Or UCase(Trim(by)) = "MODIFY" Or UCase(Trim(by)) = UCase("PAN Modify") Then
                    ' Captures each column's display text before any check runs. Later steps that
                    ' rewrite cells (totals, default flags, challan serials) do not update this
                    ' array, so tests on DeducteeValueList see the text as it was when the row was
                    ' reached.
                    For Col = 0 To iCheckedlimit
                        DeducteeValueList(Col) = sheet.Cells(j, Col).DisplayText
                    Next
                    ' Raw values and formulas are captured only when fewer than 100000 rows were
                    ' counted, so sheets with 100000 or more rows skip two extra reads per cell.
                    If dlTotalrow < 100000 Then
                        For Col = 0 To iCheckedlimit
                            CurrentValue(Col) = sheet.Cells(j, Col).Value
                            CurrentFormula(Col) = sheet.Cells(j, Col).Formula
                        Next
                    End If
                    ' Walks every column of the row and dispatches on its index. The case
                    ' expressions include NewSectionColno, so one branch handles its column in
                    ' either layout; a column that matches no case is left unchanged. Column 19 +
                    ' offset runs before 20 + offset and later, so the reason it stores in
                    ' CurrentVal is still there for those later columns.
                    For i = 0 To 33 + NewSectionColno
                        Select Case i
                            Case 0
                                ' Column 0 holds the section. A blank is flagged here, and
                                ' anything else goes to CheckSectionDeductee with the row and
                                ' column. Unlike most columns, a red fill is not cleared first.
                                If DeducteeValueList(i) = "" Then
                                    sheet.Cells(j, i).FillColor = Color.Red
                                    ' Each error entry carries the sheet name, the one-based row
                                    ' number (j + 1), the cell text, a message, the cell's A1
                                    ' address and a trailing "0".
                                    AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Section.", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                Else
                                    CheckSectionDeductee(j, i)
                                End If
                            Case 1
                                ' Most columns use this clear-then-recheck pattern. A red fill
                                ' left from an earlier run is reset to white before the checks, so
                                ' the cell ends red only if a check fails on this pass. The
                                ' comparison matches only when the fill reports the known colour
                                ' Red.
                                If sheet.Cells(j, i).FillColor.ToKnownColor().ToString().ToUpper() = "RED" Then
                                    sheet.Cells(j, i).FillColor = Color.White
                                End If
                                ' In the newer layout, column 1 is checked through
                                ' GetNewSection2025_Form26Q with the section text, and the message
                                ' is built from the header in row 0 of the same column. The older
                                ' layout calls CheckDeducteeCode instead.
                                If AccYear >= 2026 Then
                                    If GetNewSection2025_Form26Q(j, DeducteeValueList(0)) = False Then
                                        sheet.Cells(j, i).FillColor = Color.Red
                                        AddErrorInList(strSheetname, j + 1, DeducteeValueList(i), "Invalid " & sheet.Cells(0, i).DisplayText.ToString, sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                    End If
                                Else
                                    CheckDeducteeCode(j, i)
                                End If
                            Case 2 + NewSectionColno
                                If sheet.Cells(j, i).FillColor.ToKnownColor().ToString().ToUpper() = "RED" Then
                                    sheet.Cells(j, i).FillColor = Color.White
                                End If
                                ' For a PAN Modify row, a numeric value above 1 in column 50 +
                                ' offset raises flgExceedPAN, which stays set for the rest of the
                                ' pass.
                                If UCase(Trim(by)) = UCase("PAN Modify") Then
                                    If Val(Trim(sheet.Cells(j, 50 + NewSectionColno).DisplayText.ToString)) > 1 Then
                                        flgExceedPAN = True
                                    End If
                                End If
                                ' The PAN is trimmed and upper-cased before IsValidPAN, so letter
                                ' case and padding spaces are not what fails this test.
                                If Not IsValidPAN(UCase(DeducteeValueList(i).Trim)) Then
                                    sheet.Cells(j, i).FillColor = Color.Red
                                    AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid PAN", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                End If
                            Case 3 + NewSectionColno
                                If AccYear >= 2026 Then
                                Else
                                    CheckPanRef(j, i)
                                End If
                            Case 4 + NewSectionColno
                                ' The name must be 1 to 75 characters of display text, with
                                ' leading and trailing spaces counted. A blank name or a
                                ' 76-character name is flagged.
                                If DeducteeValueList(i).Length > 0 And DeducteeValueList(i).Length <= 75 Then
                                    If sheet.Cells(j, i).FillColor.ToKnownColor().ToString().ToUpper() = "RED" Then
                                        sheet.Cells(j, i).FillColor = Color.White
                                    End If
                                Else
                                    sheet.Cells(j, i).FillColor = Color.Red
                                    AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Deductee Name", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                End If
                            Case 5 + NewSectionColno
                                If sheet.Cells(j, i).FillColor.ToKnownColor().ToString().ToUpper() = "RED" Then
                                    sheet.Cells(j, i).FillColor = Color.White
                                End If
                                ' A blank amount is flagged. Separately, any amount not below zero
                                ' is added to dlDeducteeTotal, so the running total covers every
                                ' checked row with a non-negative amount.
                                If DBNullToStr(DeducteeValueList(i)) = "" Then
                                    sheet.Cells(j, i).FillColor = Color.Red
                                    AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Amount of payment/ credit", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                End If
                                If DBNullTodouble(DeducteeValueList(i)) >= 0 Then
                                    dlDeducteeTotal = dlDeducteeTotal + DBNullTodouble(DeducteeValueList(i))
                                End If
                            Case 6 + NewSectionColno
                                If sheet.Cells(j, i).FillColor.ToKnownColor().ToString().ToUpper() = "RED" Then
                                    sheet.Cells(j, i).FillColor = Color.White
                                End If
                                ' Two separate checks can each add an entry: one for a blank cell,
                                ' and one when IsValidDate rejects the trimmed text.
                                If DBNullToStr(DeducteeValueList(i)) = "" Then
                                    sheet.Cells(j, i).FillColor = Color.Red
                                    AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Date on which amount paid / credited", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                End If
                                If Not IsValidDate(DeducteeValueList(i).Trim()) Then
                                    sheet.Cells(j, i).FillColor = Color.Red
                                    AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Date on which amount paid / credited", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                End If
                            Case 7 + NewSectionColno
                                ' When the deducted-date column (14 + offset) holds text,
                                ' strPeriodTo is built from a fixed day and month followed by the
                                ' year after AccYear.
                                If DBNullToStr(sheet.Cells(j, 14 + NewSectionColno).DisplayText) <> "" Then
                                    iNextYear = Val(AccYear) + 1
                                    strPeriodTo = "31/03/" & iNextYear
                                End If
                                ' This flag column is rewritten on every path. It gets "Y" only
                                ' when it was blank, the deducted date equals strPeriodTo and
                                ' AccYear is below the tested threshold. Every other path writes
                                ' "N", replacing whatever was entered. CDate on a deducted-date
                                ' text that is not a date raises an exception.
                                If DBNullToStr(DeducteeValueList(i)) = "" And strPeriodTo <> "" Then
                                    If CDate(DBNullToStr(sheet.Cells(j, 14 + NewSectionColno).DisplayText)) = CDate(strPeriodTo) Then
                                        If AccYear < 2010 Then
                                            sheet.Cells(j, i).SetValue("Y")
                                        Else
                                            sheet.Cells(j, i).SetValue("N")
                                        End If
                                    Else
                                        sheet.Cells(j, i).SetValue("N")
                                    End If
                                Else
                                    sheet.Cells(j, i).SetValue("N")
                                End If
                            Case 8 + NewSectionColno
                                If sheet.Cells(j, i).FillColor.ToKnownColor().ToString().ToUpper() = "RED" Then
                                    sheet.Cells(j, i).FillColor = Color.White
                                End If
                                ' For All Years
                                CheckRateAmount(j, i)
                                ' CheckRateAmount runs for every year before the rules below.
                                ' Despite its name, DeducteeCodeCurrentRow reads column 19 +
                                ' offset, the reason column checked under Case 19 + offset; only
                                ' its "U" value is used below.
                                Dim DeducteeCodeCurrentRow As String = UCase(sheet.Cells(j, 19 + NewSectionColno).DisplayText)
                                Dim strsection As String = DBNullToStr(sheet.Cells(j, 0).DisplayText.ToUpper())

                                Dim strDeducteeValue As String = DBNullToStr(DeducteeValueList(i))
                                ' With a placeholder PAN (PANNOTAVBL, PANINVALID or PANAPPLIED),
                                ' the rate has a floor that depends on the section. 194O needs a
                                ' payment date on or after a fixed cutoff and a rate of at least
                                ' 1; 194Q needs at least 5; every other section needs at least 20.
                                ' For example, 194C at rate 10 with PANNOTAVBL is flagged.
                                If AccYear > 2009 Then
                                    If UCase(DBNullToStr(sheet.Cells(j, 2 + NewSectionColno).DisplayText)) = "PANNOTAVBL" Or UCase(DBNullToStr(sheet.Cells(j, 2 + NewSectionColno).DisplayText)) = "PANINVALID" Or UCase(DBNullToStr(sheet.Cells(j, 2 + NewSectionColno).DisplayText)) = "PANAPPLIED" Then
                                        If strsection.Trim().ToUpper() = "194O" Then
                                            ' CDate on the payment-date text raises an exception
                                            ' when that cell is blank or not a date, which ends
                                            ' the pass.
                                            If CDate(Trim(sheet.Cells(j, 6 + NewSectionColno).DisplayText.ToString)) < CDate("01/10/2020") Then
                                                sheet.Cells(j, i).FillColor = Color.Red
                                                AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Rate", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                            ElseIf DBNullTodouble(DeducteeValueList(i)) < 1 Then
                                                sheet.Cells(j, i).FillColor = Color.Red
                                                AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Rate", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                            End If
                                        ElseIf strsection.Trim().ToUpper() = "194Q" Then
                                            If DBNullTodouble(DeducteeValueList(i)) < 5 Then
                                                sheet.Cells(j, i).FillColor = Color.Red
                                                AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Rate", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                            End If
                                        Else
                                            If DBNullTodouble(DeducteeValueList(i)) < 20 Then
                                                sheet.Cells(j, i).FillColor = Color.Red
                                                AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Rate", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                            End If
                                        End If
                                    ElseIf AccYear >= 2021 Then
                                    ElseIf Val(AccYear) > 2015 And strsection = "194J" And Val(strDeducteeValue) < 20 Then
                                    ElseIf Val(AccYear) < 2015 And strsection = "194J" And Val(strDeducteeValue) < 20 Then
                                    End If
                                    ''2021 Onwards
                                    If AccYear >= 2021 Then
                                        ' The sections in this list skip the higher-deduction test
                                        ' that follows.
                                        If strsection <> "192A" And strsection <> "194B" And strsection <> "194BB" And strsection <> "194N" And strsection <> "194LBC" And strsection <> "194B" And strsection <> "194BB" And strsection <> "194NF" Then
                                            ' The rate is turned into an Integer before the
                                            ' lookup, and CInt rounds halves to even: "2.5"
                                            ' becomes 2 and "7.5" becomes 8. Whatever the lookup
                                            ' returns, the required rate is raised to at least 5.
                                            Dim strTdsRate As Double = GetHigherTDSRate26Q(sheet.Cells(j, 0).DisplayText.Trim, CInt(Val(DeducteeValueList(i).Trim)))
                                            If strTdsRate < 5 Then
                                                strTdsRate = 5
                                            End If
                                            ' The row fails when the payment date is present and
                                            ' on or after a fixed cutoff, the reason is "U", and
                                            ' the rate is below the required rate. For example, a
                                            ' required 5 and a rate of 3 with reason U is flagged.
                                            ' AndAlso keeps CDate from running on a blank date,
                                            ' but And evaluates every remaining part.
                                            If DBNullToStr(sheet.Cells(j, 6 + NewSectionColno).DisplayText) <> "" AndAlso CDate(DBNullToStr(sheet.Cells(j, 6 + NewSectionColno).DisplayText)) >= CDate("01/07/2021") And DeducteeCodeCurrentRow.ToUpper() = "U" And Val(DeducteeValueList(i).Trim) < strTdsRate Then
                                                sheet.Cells(j, i).FillColor = Color.Red
                                                AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Higher deduction rate", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                            End If
                                        End If
                                    End If
                                End If

                                ' For 194N, any positive rate other than exactly 2 fails once the
                                ' payment date reaches a fixed cutoff; a zero rate is not checked
                                ' here. CDate runs on the payment date whenever the rate is
                                ' positive.
                                If DBNullTodouble(strDeducteeValue) > 0 And strsection = "194N" Then
                                    If Val(strDeducteeValue) <> 2 And CDate(DBNullToStr(sheet.Cells(j, 6 + NewSectionColno).DisplayText)) >= CDate("01/09/2019") Then
                                        sheet.Cells(j, i).FillColor = Color.Red
                                        AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Rate", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                    End If
                                End If
                            Case 9 + NewSectionColno
                            Case 10 + NewSectionColno
                                If sheet.Cells(j, i).FillColor.ToKnownColor().ToString().ToUpper() = "RED" Then
                                    sheet.Cells(j, i).FillColor = Color.White
                                End If
                                ' Each of the four amount columns runs CheckAmount and then a
                                ' two-decimal test on the captured text.
                                CheckAmount(j, i)
                                DR("TDS") = DBNullTodecimal(DeducteeValueList(i))
                                ' InStr returns the one-based position of the point, and more than
                                ' two digits follow it when the length minus 2 exceeds that
                                ' position. "12.345" has length 6 and its point at 3, and 4 > 3
                                ' fails. "12.34" gives 3 > 3, which passes. This path also adds to
                                ' TotalError, which not every failing check does.
                                If InStr(DeducteeValueList(i).ToString(), ".") > 0 Then
                                    If Len(DeducteeValueList(i).ToString()) - 2 > InStr(DeducteeValueList(i).ToString(), ".") Then
                                        sheet.Cells(j, i).FillColor = Color.Red
                                        TotalError = TotalError + 1
                                        AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid TDS", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                    End If
                                End If
                            Case 11 + NewSectionColno
                                ' Here CheckAmount runs before the red fill is cleared, the
                                ' reverse of the order used for the TDS column.
                                CheckAmount(j, i)
                                'Check Valid Surcharge
                                If sheet.Cells(j, i).FillColor.ToKnownColor().ToString().ToUpper() = "RED" Then
                                    sheet.Cells(j, i).FillColor = Color.White
                                End If
                                If InStr(DeducteeValueList(i).ToString(), ".") > 0 Then
                                    If Len(DeducteeValueList(i).ToString()) - 2 > InStr(DeducteeValueList(i).ToString(), ".") Then
                                        sheet.Cells(j, i).FillColor = Color.Red
                                        AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Surcharge", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                    End If
                                End If
                                DR("Surcharge") = DBNullTodecimal(DeducteeValueList(i))
                            Case 12 + NewSectionColno
                                ''Check Valid Education Cess 
                                If sheet.Cells(j, i).FillColor.ToKnownColor().ToString().ToUpper() = "RED" Then
                                    sheet.Cells(j, i).FillColor = Color.White
                                End If
                                CheckAmount(j, i)
                                If InStr(DeducteeValueList(i).ToString(), ".") > 0 Then
                                    If Len(DeducteeValueList(i).ToString()) - 2 > InStr(DeducteeValueList(i).ToString(), ".") Then
                                        sheet.Cells(j, i).FillColor = Color.Red
                                        AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Education Cess", sheet.Cells(j, i).GetReferenceA1.ToString, "0")

                                    End If
                                End If
                                DR("EducationCess") = DBNullTodecimal(DeducteeValueList(i))
                            Case 13 + NewSectionColno
                                ''Check Valid Total Tax Deducted
                                If sheet.Cells(j, i).FillColor.ToKnownColor().ToString().ToUpper() = "RED" Then
                                    sheet.Cells(j, i).FillColor = Color.White
                                End If
                                ' The total tax deducted is recomputed as TDS + surcharge + cess
                                ' from their display texts and written back. For example, 100, 0
                                ' and 4 give 104, whatever was typed here before.
                                sheet.Cells(j, i).SetValue(DBNullTodecimal(sheet.Cells(j, 10 + NewSectionColno).DisplayText) + DBNullTodecimal(sheet.Cells(j, 11 + NewSectionColno).DisplayText) + DBNullTodecimal(sheet.Cells(j, 12 + NewSectionColno).DisplayText))

                                ' This adds the value just written, not the text captured before
                                ' the recompute. Val stops at the first character it cannot read,
                                ' so "1,040" adds 1.
                                dlTotalAmountofPayment = dlTotalAmountofPayment + Val(sheet.Cells(j, i).DisplayText.ToString)
                                CheckAmount(j, i)
                                ' checkDedAmtValidation runs after the write, so it sees the
                                ' recomputed total.
                                checkDedAmtValidation(j, i)
                                ' The two-decimal test uses the text captured before the
                                ' recompute, while the DataRow below gets the recomputed display
                                ' text.
                                If InStr(DeducteeValueList(i).ToString(), ".") > 0 Then
                                    If Len(DeducteeValueList(i).ToString()) - 2 > InStr(DeducteeValueList(i).ToString(), ".") Then
                                        TotalError = TotalError + 1
                                        sheet.Cells(j, i).FillColor = Color.Red
                                        AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Total Amount of tax deducted", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                    End If
                                End If
                                ' The DataRow stores the recomputed total, not the captured text.
                                DR("TotalTaxDeducted") = DBNullTodecimal(sheet.Cells(j, i).DisplayText)
                            Case 14 + NewSectionColno
                                If sheet.Cells(j, i).FillColor.ToKnownColor().ToString().ToUpper() = "RED" Then
                                    sheet.Cells(j, i).FillColor = Color.White
                                End If
                                ' Val reads only leading digits, so a date text such as "15/..."
                                ' gives 15. Only a blank cell or text starting with a non-digit
                                ' counts as zero. A zero date with TDS above zero is an error, and
                                ' a zero date with no TDS is cleared to blank.
                                If Val(sheet.Cells(j, 10 + NewSectionColno).DisplayText.ToString) > 0 And Val(DeducteeValueList(i).ToString) = 0 Then
                                    sheet.Cells(j, i).FillColor = Color.Red
                                    TotalError = TotalError + 1
                                    AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Date on which tax deducted", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                Else
                                    If Val(DeducteeValueList(i).ToString) = 0 Then
                                        sheet.Cells(j, i).SetValue("")
                                    Else
                                        If Val(sheet.Cells(j, 8 + NewSectionColno).DisplayText.ToString) = 2 Then
                                        End If
                                    End If
                                    ' The test uses the captured text, so CheckQuarterDate runs
                                    ' whenever the cell was non-blank when the row was reached.
                                    If DeducteeValueList(i).ToString <> "" Then
                                        CheckQuarterDate(j, i)
                                    End If
                                End If
                            Case 15 + NewSectionColno
                                If sheet.Cells(j, i).FillColor.ToKnownColor().ToString().ToUpper() = "RED" Then
                                    sheet.Cells(j, i).FillColor = Color.White
                                End If
                                ' The total tax deposited is overwritten with the total deducted
                                ' computed a few columns earlier in this same row, so column 13 +
                                ' offset must be handled before this one. Val of that display text
                                ' is used, as in the running total above.
                                sheet.Cells(j, i).SetValue(DBNullTodecimal(Val(sheet.Cells(j, 13 + NewSectionColno).DisplayText)))
                                CheckAmount(j, i)
                                ' checkDepositAmtValidation sees the value just copied from the
                                ' total deducted.
                                checkDepositAmtValidation(j, i)
                                If InStr(DeducteeValueList(i).ToString(), ".") > 0 Then
                                    If Len(DeducteeValueList(i).ToString()) - 2 > InStr(DeducteeValueList(i).ToString(), ".") Then
                                        sheet.Cells(j, i).FillColor = Color.Red
                                        AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Total tax deposited", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                    End If
                                End If
                                DR("TotalTaxDeposited") = DBNullTodecimal(sheet.Cells(j, i).DisplayText)
                            Case 16 + NewSectionColno       'If BankCode Column  cell color already red
                                If sheet.Cells(j, i).FillColor.ToKnownColor().ToString().ToUpper() = "RED" Then
                                    sheet.Cells(j, i).FillColor = Color.White
                                End If
                                ''Check Bank Branch Code
                                checkBankCode(j, i)
                            Case 17 + NewSectionColno
                            Case 18 + NewSectionColno
                                If sheet.Cells(j, i).FillColor.ToKnownColor().ToString().ToUpper() = "RED" Then
                                    sheet.Cells(j, i).FillColor = Color.White
                                End If
                                ' SetZeroForNillChallan runs first and then IsChallanNoAvailable.
                                ' A False result only reddens the cell; no error entry is added
                                ' here.
                                SetZeroForNillChallan(j, i)
                                If IsChallanNoAvailable(j, i) = False Then
                                    sheet.Cells(j, i).FillColor = Color.Red
                                End If
                                ' A deposited amount above zero needs a challan serial. The test
                                ' reads the deposited column as rewritten under Case 15 + offset,
                                ' but reads the serial as captured.
                                If Val(sheet.Cells(j, 15 + NewSectionColno).DisplayText.ToString) > 0 And DeducteeValueList(i).ToString = "" Then
                                    sheet.Cells(j, i).FillColor = Color.Red
                                    AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Challan Serial No. (as per Challan detail) ", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                End If
                                ' Val turns the serial text into a number before it is stored as a
                                ' string, so "3" stores 3 and a blank gives Val 0.
                                DR("ChallanNo") = DBNullToStr(Val(DeducteeValueList(i)))
                            Case 19 + NewSectionColno
                                If sheet.Cells(j, i).FillColor.ToKnownColor().ToString().ToUpper() = "RED" Then
                                    sheet.Cells(j, i).FillColor = Color.White
                                End If
                                ' These names do not match the columns they read. DeducteeCode
                                ' reads the rate column (8 + offset),
                                ' DeducteeCodeDeductionCurrentRow reads the amount column (5 +
                                ' offset), and extendedDeclRowCode reads the challan serial column
                                ' (18 + offset).
                                Dim DeducteeCode As String = DBNullToStr(sheet.Cells(j, 8 + NewSectionColno).DisplayText)
                                Dim strsection As String = DBNullToStr(sheet.Cells(j, 0).DisplayText)
                                ' strPanNo is compared below without upper-casing, so a lower-case
                                ' "pannotavbl" is not treated as a placeholder in this column. The
                                ' rate column upper-cases before its comparison.
                                Dim strPanNo As String = DBNullToStr(sheet.Cells(j, 2 + NewSectionColno).DisplayText)
                                Dim DeducteeCodeDeductionCurrentRow As String = DBNullToStr(sheet.Cells(j, 5 + NewSectionColno).DisplayText)
                                Dim extendedDeclRowCode As String = DBNullToStr(sheet.Cells(j, 18 + NewSectionColno).DisplayText)
                                ' CurrentVal is a form-level field. The upper-cased reason set
                                ' here is read again by the certificate checks in the later
                                ' columns of this row.
                                CurrentVal = UCase(DBNullToStr(DeducteeValueList(i)))
                                Dim flgReasonChkAllYear As Boolean = False

                                flgReasonChkAllYear = False
                                ' A row with a zero amount but a challan serial sets
                                ' flgReasonChkAllYear, and every check guarded by Not
                                ' flgReasonChkAllYear skips it. For example, amount 0 with serial
                                ' 2 is exempt from the 194JA and 194A reason rules.
                                If Val(DeducteeCodeDeductionCurrentRow) = 0 And extendedDeclRowCode <> "" Then
                                    flgReasonChkAllYear = True
                                End If

                                ' In the newer layout, the reason letter is matched against the
                                ' code in column 2, one of the two extra columns of that layout.
                                If AccYear >= 2026 Then
                                    Dim strDeductionchk As String = ""
                                    strDeductionchk = sheet.Cells(j, 2).DisplayText
                                    ' With a placeholder PAN and a rate above 19, a blank reason
                                    ' is filled with "C". CurrentVal is not updated by that write,
                                    ' so the checks that follow in this pass still see a blank
                                    ' reason. Any non-blank reason other than C is an error.
                                    If strPanNo = "PANNOTAVBL" Or strPanNo = "PANINVALID" Or strPanNo = "PANAPPLIED" Then
                                        If DBNullTodouble(DeducteeValueList(8 + NewSectionColno)) > 19 Then
                                            If CurrentVal = "" Then
                                                sheet.Cells(j, i).SetValue("C")
                                            End If
                                        End If
                                        If CurrentVal <> "" Then
                                            If CurrentVal <> "C" Then
                                                sheet.Cells(j, i).FillColor = Color.Red
                                                AddErrorInList(strSheetname, j + 1, DeducteeValueList(i), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                            End If
                                        End If
                                    End If

                                    ' Each accepted letter has its own list of allowed column-2
                                    ' codes, and a letter whose list lacks the row's code is
                                    ' flagged. For example, "O" passes only with code "1015", and
                                    ' "N" only with "1064" or "1065".
                                    If CurrentVal = "A" Or CurrentVal = "C" Or CurrentVal = "E" Then
                                        If Not New String() {"1004", "1005", "1006", "1008", "1009", "1011", "1012", "1013", "1014", "1015", "1016", "1017", "1018", "1019", "1020", "1021", "1022", "1023", "1024", "1026", "1027", "1028", "1029", "1030", "1031", "1033", "1034", "1035", "1037", "1038", "1058", "1059", "1060", "1061", "1062", "1063", "1064", "1065", "1066", "1067"}.Contains(strDeductionchk) Then
                                            sheet.Cells(j, i).FillColor = Color.Red
                                            AddErrorInList(strSheetname, j + 1, DeducteeValueList(i), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                        End If
                                    ElseIf CurrentVal = "B" Then
                                        If Not New String() {"1004", "1005", "1008", "1009", "1013", "1019", "1020", "1021", "1022", "1029", "1030"}.Contains(strDeductionchk) Then
                                            sheet.Cells(j, i).FillColor = Color.Red
                                            AddErrorInList(strSheetname, j + 1, DeducteeValueList(i), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                        End If
                                    ElseIf CurrentVal = "D" Or CurrentVal = "Q" Then
                                        If Not New String() {"1020", "1021", "1022"}.Contains(strDeductionchk) Then
                                            sheet.Cells(j, i).FillColor = Color.Red
                                            AddErrorInList(strSheetname, j + 1, DeducteeValueList(i), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                        End If
                                    ElseIf CurrentVal = "N" Then
                                        If Not New String() {"1064", "1065"}.Contains(strDeductionchk) Then
                                            sheet.Cells(j, i).FillColor = Color.Red
                                            AddErrorInList(strSheetname, j + 1, DeducteeValueList(i), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                        End If
                                    ElseIf CurrentVal = "O" Then
                                        If strDeductionchk <> "1015" Then
                                            sheet.Cells(j, i).FillColor = Color.Red
                                            AddErrorInList(strSheetname, j + 1, DeducteeValueList(i), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                        End If
                                    ElseIf CurrentVal = "P" Then
                                        If strDeductionchk <> "1029" Then
                                            sheet.Cells(j, i).FillColor = Color.Red
                                            AddErrorInList(strSheetname, j + 1, DeducteeValueList(i), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                        End If
                                    ElseIf CurrentVal = "S" Then
                                        If strDeductionchk <> "1031" Then
                                            sheet.Cells(j, i).FillColor = Color.Red
                                            AddErrorInList(strSheetname, j + 1, DeducteeValueList(i), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                        End If
                                    ElseIf CurrentVal = "T" Then
                                        If Not New String() {"1023", "1024"}.Contains(strDeductionchk) Then
                                            sheet.Cells(j, i).FillColor = Color.Red
                                            AddErrorInList(strSheetname, j + 1, DeducteeValueList(i), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                        End If
                                    ElseIf CurrentVal = "Y" Then
                                        If Not New String() {"1004", "1005", "1006", "1012", "1013", "1019", "1020", "1021", "1022", "1023", "1024", "1026", "1027", "1029", "1030", "1031", "1033", "1034", "1035", "1037", "1038", "1058", "1059", "1062", "1063", "1066", "1067"}.Contains(strDeductionchk) Then
                                            sheet.Cells(j, i).FillColor = Color.Red
                                            AddErrorInList(strSheetname, j + 1, DeducteeValueList(i), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                        End If
                                    ElseIf CurrentVal = "Z" Then
                                        If Not New String() {"1005", "1006", "1008", "1017", "1019", "1023", "1024", "1026", "1027", "1028", "1029", "1045", "1046"}.Contains(strDeductionchk) Then
                                            sheet.Cells(j, i).FillColor = Color.Red
                                            AddErrorInList(strSheetname, j + 1, DeducteeValueList(i), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                        End If
                                    Else
                                        ' Any other reason, blank included, goes through
                                        ' CheckNewTDSRate26QBefore14May20 on the section and rate.
                                        ' Only a blank reason is flagged when that returns False,
                                        ' so an unlisted letter passes here.
                                        If CheckNewTDSRate26QBefore14May20(DeducteeValueList(0), DeducteeValueList(8 + NewSectionColno)) = False Then
                                            If CurrentVal = "" Then
                                                sheet.Cells(j, i).FillColor = Color.Red
                                                AddErrorInList(strSheetname, j + 1, DeducteeValueList(i), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                            End If
                                        End If
                                    End If
                                ElseIf Val(AccYear) > 2009 Then
                                    If UCase(Trim(by)) = "MODIFY" Or UCase(Trim(by)) = "ADD" Then
                                        If strsection = "194D" And Val(AccYear) > 2016 Then
                                            If CurrentVal <> "" Then
                                                If CurrentVal <> "B" And CurrentVal <> "Y" Then
                                                    If CurrentVal = "A" And DBNullToStr(sheet.Cells(j, 20 + NewSectionColno).DisplayText) = "" Then
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                    ' For a placeholder PAN in the older layout, a rate above 19
                                    ' with a blank reason gets "C" through Value, and a non-blank
                                    ' reason other than C is flagged.
                                    If strPanNo = "PANNOTAVBL" Or strPanNo = "PANINVALID" Or strPanNo = "PANAPPLIED" Then
                                        If DBNullTodouble(sheet.Cells(j, 8 + NewSectionColno).DisplayText) > 19 Then
                                            If CurrentVal = "" Then
                                                sheet.Cells(j, i).Value = "C"
                                            End If
                                        End If
                                        If CurrentVal <> "" Then
                                            If CurrentVal <> "C" Then
                                                sheet.Cells(j, i).FillColor = Color.Red
                                                AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                            End If
                                        End If
                                        ' This second test flags U on the listed sections and
                                        ' flags any other non-C reason again. A non-C reason on a
                                        ' placeholder-PAN row therefore adds two entries.
                                        If CurrentVal <> "" Then
                                            If CurrentVal = "U" And (strsection = "192A" Or strsection = "194B" Or strsection = "194BB" Or strsection = "194N" Or strsection = "194LBC" Or strsection = "194B" Or strsection = "194BB") Then
                                                sheet.Cells(j, i).FillColor = Color.Red
                                                AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                            ElseIf CurrentVal <> "C" Then
                                                sheet.Cells(j, i).FillColor = Color.Red
                                                AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                            End If
                                        End If
                                    Else
                                        'Check Not Deduction Current Row & Extended Decl 2 Row Also & Exempt
                                        If DBNullTodouble(sheet.Cells(j, 8 + NewSectionColno).DisplayText) = 0 And Val(DBNullTodouble(sheet.Cells(j, 18 + NewSectionColno).DisplayText)) = 0 And Trim(sheet.Cells(j, 14 + NewSectionColno).DisplayText.ToString) = "" And strsection = "194C" Then
                                            If CurrentVal = "C" Or CurrentVal = "" Then
                                                sheet.Cells(j, i).FillColor = Color.Red
                                                AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                            End If
                                        End If
                                        ' For the same zero-rate, no-challan, no-deducted-date
                                        ' rows in 194N, N is rejected before a fixed cutoff on the
                                        ' payment date and a blank reason is rejected from that
                                        ' cutoff on. CDate on a blank payment date raises an
                                        ' exception.
                                        If DBNullTodouble(sheet.Cells(j, 8 + NewSectionColno).DisplayText) = 0 And Val(DBNullTodouble(sheet.Cells(j, 18 + NewSectionColno).DisplayText)) = 0 And Trim(sheet.Cells(j, 14 + NewSectionColno).DisplayText.ToString) = "" Then
                                            If strsection = "194N" Then
                                                If CurrentVal = "N" And CDate(DBNullToStr(sheet.Cells(j, 6 + NewSectionColno).DisplayText)) < CDate("01/09/2019") Then
                                                    sheet.Cells(j, i).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                                ElseIf CurrentVal = "" And CDate(DBNullToStr(sheet.Cells(j, 6 + NewSectionColno).DisplayText)) >= CDate("01/09/2019") Then
                                                    sheet.Cells(j, i).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                                End If
                                            End If
                                        End If
                                        If DBNullTodouble(sheet.Cells(j, 8 + NewSectionColno).DisplayText) = 0 And Val(DBNullTodouble(sheet.Cells(j, 18 + NewSectionColno).DisplayText)) = 0 And Trim(sheet.Cells(j, 14 + NewSectionColno).DisplayText.ToString) = "" Then
                                            If strsection = "194NF" Then
                                                ' For 194NF the same kind of cutoff applies: M is
                                                ' rejected before it, and from it on every reason
                                                ' other than M, blank included, is rejected.
                                                If CurrentVal = "M" And CDate(DBNullToStr(sheet.Cells(j, 6 + NewSectionColno).DisplayText)) < CDate("01/07/2020") Then
                                                    sheet.Cells(j, i).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                                ElseIf (CurrentVal = "" Or CurrentVal <> "M") And CDate(DBNullToStr(sheet.Cells(j, 6 + NewSectionColno).DisplayText)) >= CDate("01/07/2020") Then
                                                    sheet.Cells(j, i).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                                End If
                                            End If
                                        End If

                                        ' A non-blank reason must be one of the 15 letters listed.
                                        ' For example, "X" is flagged, while a blank passes this
                                        ' test.
                                        If CurrentVal <> "" Then
                                            If CurrentVal <> "A" And CurrentVal <> "B" And CurrentVal <> "C" And CurrentVal <> "D" And CurrentVal <> "Y" And CurrentVal <> "T" And CurrentVal <> "S" And CurrentVal <> "Z" And CurrentVal <> "R" And CurrentVal <> "N" And CurrentVal <> "M" And CurrentVal <> "O" And CurrentVal <> "E" And CurrentVal <> "U" And CurrentVal <> "P" Then
                                                sheet.Cells(j, i).FillColor = Color.Red
                                                AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                            End If
                                        End If

                                        ' From this AccYear threshold on, U is rejected for the
                                        ' listed sections unless flgReasonChkAllYear exempts the
                                        ' row. 194NF with a positive rate accepts only a blank
                                        ' reason or U.
                                        If Val(AccYear) >= 2020 Then
                                            If CurrentVal = "U" And (strsection = "192A" Or strsection = "194B" Or strsection = "194BB" Or strsection = "194N" Or strsection = "194LBC" Or strsection = "194B" Or strsection = "194BB" Or strsection = "194NF") And Not flgReasonChkAllYear Then
                                                sheet.Cells(j, i).FillColor = Color.Red
                                                AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                            ElseIf strsection = "194NF" And Val(DeducteeCode) > 0 Then
                                                If CurrentVal <> "" And CurrentVal <> "U" Then
                                                    sheet.Cells(j, i).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                                End If
                                            End If

                                            ' The 194JA, 194LBA-A/B and 194JB rules form one
                                            ' ElseIf chain, so the first matching branch decides.
                                            ' For 194JA, rate 0 with no deducted date needs B, E,
                                            ' S or U; a rate between 0 and 1.5 needs U, B or A;
                                            ' 1.5 and above allows blank, U or A. For example,
                                            ' 194JA at rate 1 with reason E is flagged, and at
                                            ' rate 0 with a deducted date no branch applies.
                                            If strsection = "194JA" And Val(DeducteeCode) = 0 And sheet.Cells(j, 14 + NewSectionColno).DisplayText.ToString = "" And Not flgReasonChkAllYear Then

                                                If CurrentVal <> "B" And CurrentVal <> "E" And CurrentVal <> "S" And CurrentVal <> "U" Then
                                                    sheet.Cells(j, i).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                                End If

                                            ElseIf (strsection = "194LBA-A" Or strsection = "194LBA-B") And Val(DeducteeCode) < 7.5 And Not flgReasonChkAllYear Then

                                                ' 194LBA-A and 194LBA-B with a rate below 7.5, zero
                                                ' included, need reason O, A, E or U.
                                                If CurrentVal <> "O" And CurrentVal <> "A" And CurrentVal <> "E" And CurrentVal <> "U" Then
                                                    sheet.Cells(j, i).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                                End If

                                            ElseIf strsection = "194JA" And Val(DeducteeCode) < 1.5 And Val(DeducteeCode) > 0 And Not flgReasonChkAllYear Then

                                                If CurrentVal <> "U" And CurrentVal <> "B" And CurrentVal <> "A" Then
                                                    sheet.Cells(j, i).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                                End If

                                            ElseIf strsection = "194JA" And Val(DeducteeCode) >= 1.5 Then

                                                If CurrentVal <> "" And CurrentVal <> "U" And CurrentVal <> "A" Then
                                                    sheet.Cells(j, i).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                                End If
                                            ElseIf strsection = "194JB" And Val(DeducteeCode) = 0 And sheet.Cells(j, 14 + NewSectionColno).DisplayText.ToString = "" And Not flgReasonChkAllYear Then

                                                ' 194JB follows 194JA with a 7.5 boundary. Rate 0
                                                ' with no deducted date needs B, E, S or U; a rate
                                                ' between 0 and 7.5 accepts any non-blank reason;
                                                ' 7.5 or more allows blank, A, B or U.
                                                If CurrentVal <> "B" And CurrentVal <> "E" And CurrentVal <> "S" And CurrentVal <> "U" Then
                                                    sheet.Cells(j, i).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                                End If

                                            ElseIf strsection = "194JB" And Val(DeducteeCode) < 7.5 And Val(DeducteeCode) > 0 And Not flgReasonChkAllYear Then

                                                If CurrentVal = "" Then
                                                    sheet.Cells(j, i).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                                End If
                                            ElseIf strsection = "194JB" And Val(DeducteeCode) >= 7.5 And Not flgReasonChkAllYear Then
                                                If CurrentVal <> "" And CurrentVal <> "A" And CurrentVal <> "B" And CurrentVal <> "U" Then
                                                    sheet.Cells(j, i).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                                End If
                                            End If
                                        ElseIf Val(AccYear) > 2011 Then
                                            If strsection = "194J" Then
                                                If CurrentVal = "S" Or CurrentVal = "Z" Or CurrentVal = "" Then   '21.10.2025
                                                End If
                                            End If
                                        ElseIf strsection = "194J" Then
                                            ' For years below both thresholds of this chain, 194J
                                            ' rejects reason S.
                                            If CurrentVal = "S" Then
                                                sheet.Cells(j, i).FillColor = Color.Red
                                                AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                            End If
                                        End If

                                        ' For 194A rows not exempted, a placeholder PAN needs a
                                        ' rate of at least 20 whatever the reason. Otherwise, a
                                        ' zero rate with a blank reason and no deducted date
                                        ' fails, and reason R fails with a rate above 0 up to 10.
                                        ' For example, rate 10 with R is flagged, while rate 0
                                        ' with R passes.
                                        If Val(AccYear) >= 2018 Then
                                            If strsection = "194A" Then

                                                If Not flgReasonChkAllYear Then
                                                    If strPanNo = "PANNOTAVBL" Or strPanNo = "PANINVALID" Or strPanNo = "PANAPPLIED" Then
                                                        If DBNullTodouble(sheet.Cells(j, 8 + NewSectionColno).DisplayText) < 20 Then
                                                            sheet.Cells(j, i).FillColor = Color.Red
                                                            AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                                        End If

                                                    ElseIf DBNullTodouble(sheet.Cells(j, 8 + NewSectionColno).DisplayText) = 0 And CurrentVal = "" And sheet.Cells(j, 14 + NewSectionColno).DisplayText.ToString = "" Then
                                                        sheet.Cells(j, i).FillColor = Color.Red
                                                        AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                                    ElseIf Not (DBNullTodouble(sheet.Cells(j, 8 + NewSectionColno).DisplayText) = 0 And CurrentVal = "R") Then
                                                        If DBNullTodouble(sheet.Cells(j, 8 + NewSectionColno).DisplayText) > 0 And DBNullTodouble(sheet.Cells(j, 8 + NewSectionColno).DisplayText) <= 10 Then
                                                            If CurrentVal = "R" Then
                                                                sheet.Cells(j, i).FillColor = Color.Red
                                                                AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Else
                                            ' In years below the 194A threshold above, R fails at
                                            ' rate 0 as well as above 0 up to 10, so R needs a
                                            ' rate above 10. For example, rate 12 with R passes.
                                            If strsection = "194A" Then

                                                If Not flgReasonChkAllYear Then
                                                    If DBNullTodouble(sheet.Cells(j, 8 + NewSectionColno).DisplayText) = 0 And CurrentVal = "R" Then
                                                        sheet.Cells(j, i).FillColor = Color.Red
                                                        AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                                    ElseIf DBNullTodouble(sheet.Cells(j, 8 + NewSectionColno).DisplayText) > 0 And DBNullTodouble(sheet.Cells(j, 8 + NewSectionColno).DisplayText) <= 10 Then
                                                        If CurrentVal = "R" Then
                                                            sheet.Cells(j, i).FillColor = Color.Red
                                                            AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                        ' For 194J, 194JA and 194JB rows not exempted, a
                                        ' placeholder PAN needs a rate of at least 20. With a real
                                        ' PAN and AccYear below the upper threshold, a blank
                                        ' reason fails at a rate of exactly 2 or strictly between
                                        ' 2 and 10, such as rate 5.
                                        If Val(AccYear) >= 2017 Then
                                            If (strsection = "194J" Or strsection = "194JA" Or strsection = "194JB") And Not flgReasonChkAllYear Then
                                                If strPanNo = "PANNOTAVBL" Or strPanNo = "PANINVALID" Or strPanNo = "PANAPPLIED" Then
                                                    If DBNullTodouble(sheet.Cells(j, 8 + NewSectionColno).DisplayText) < 20 Then
                                                        sheet.Cells(j, i).FillColor = Color.Red
                                                        AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                                    End If
                                                ElseIf Val(AccYear) < 2020 Then
                                                    If DBNullTodouble(sheet.Cells(j, 8 + NewSectionColno).DisplayText) = 2 And CurrentVal = "" Then
                                                        sheet.Cells(j, i).FillColor = Color.Red
                                                        AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                                    ElseIf DBNullTodouble(sheet.Cells(j, 8 + NewSectionColno).DisplayText) > 2 And DBNullTodouble(sheet.Cells(j, 8 + NewSectionColno).DisplayText) < 10 And CurrentVal = "" And AccYear < 2020 Then
                                                        sheet.Cells(j, i).FillColor = Color.Red
                                                        AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                                        sheet.Cells(j, i).FillColor = Color.Red
                                                    End If
                                                End If
                                            End If
                                        End If
                                        ' Reason Y is rejected for section 194F in every year
                                        ' handled by this branch.
                                        If CurrentVal = "Y" And strsection = "194F" Then
                                            sheet.Cells(j, i).FillColor = Color.Red
                                            AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                        End If
                                        If AccYear > 2012 Then
                                            If strsection <> "" Then
                                                If strsection <> "194J" Then
                                                    If CurrentVal = "Z" Or CurrentVal = "" Then   '24.10.2025
                                                    End If
                                                End If
                                            End If
                                        ElseIf strsection <> "" Then
                                            ' For years up to this chain's threshold, Z on any row
                                            ' with a section is counted in TotalError and
                                            ' reddened, but no error entry is added for it.
                                            If CurrentVal = "Z" Then
                                                sheet.Cells(j, i).FillColor = Color.Red
                                                TotalError = TotalError + 1
                                            End If
                                        End If
                                    End If
                                    ' Reason A is allowed only on the 15 sections listed. For
                                    ' example, A on 194N adds to TotalError and is reported.
                                    If AccYear > 2012 Then
                                        If CurrentVal = "A" Then
                                            If strsection <> "193" And strsection <> "194" And strsection <> "194JA" And strsection <> "194JB" And strsection <> "194A" And strsection <> "194C" And strsection <> "194D" And strsection <> "194G" And strsection <> "194H" And strsection <> "194IA" And strsection <> "194IB" And strsection <> "194J" And strsection <> "194LA" And strsection <> "194O" And strsection <> "194Q" Then
                                                TotalError = TotalError + 1
                                                sheet.Cells(j, i).FillColor = Color.Red
                                                AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                            End If
                                        End If
                                    End If
                                    ''22-Sep-2017
                                    If sheet.Cells(j, 14 + NewSectionColno).DisplayText.ToString <> "" Then
                                        If strsection <> "194JA" And strsection <> "194JB" And strsection <> "194NF" Then
                                            If CDate(DBNullToStr(sheet.Cells(j, 14 + NewSectionColno).DisplayText)) >= CDate("01/10/2024") And Val(sheet.Cells(j, 5 + NewSectionColno).DisplayText) > 0 Then
                                                If Not CheckNewTDSRate26QAfter01October24(sheet.Cells(j, 0).DisplayText.ToString().Trim(), sheet.Cells(j, 8 + NewSectionColno).DisplayText.ToString().Trim) Then
                                                    If CurrentVal = "" Then
                                                        ' A mismatch with a blank reason reddens the rate
                                                        ' cell (8 + offset), while the error entry carries
                                                        ' the reason cell's address. CDate on the
                                                        ' deducted-date text raises an exception if it is
                                                        ' not a date.
                                                        sheet.Cells(j, 8 + NewSectionColno).FillColor = Color.Red
                                                        AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                                    End If
                                                End If
                                            ElseIf CDate(DBNullToStr(sheet.Cells(j, 14 + NewSectionColno).DisplayText)) >= CDate("14/05/2020") And CDate(DBNullToStr(sheet.Cells(j, 14 + NewSectionColno).DisplayText)) < CDate("01/04/2021") Then
                                                If Val(sheet.Cells(j, 5 + NewSectionColno).DisplayText) > 0 Then
                                                    If Not CheckNewTDSRate26Q(sheet.Cells(j, 0).DisplayText.ToString(), sheet.Cells(j, 8 + NewSectionColno).DisplayText.ToString()) Then
                                                        If CurrentVal = "" Then
                                                            sheet.Cells(j, 8 + NewSectionColno).FillColor = Color.Red
                                                            AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                                        End If
                                                    End If
                                                End If
                                            ElseIf CDate(DBNullToStr(sheet.Cells(j, 14 + NewSectionColno).DisplayText)) >= CDate("01/04/2021") Then
                                                ' From the window's end onward, and for dates before
                                                ' the window (the next branch),
                                                ' CheckNewTDSRate26QBefore14May20 is the table used.
                                                If Val(sheet.Cells(j, 5 + NewSectionColno).DisplayText) > 0 Then
                                                    If Not CheckNewTDSRate26QBefore14May20(sheet.Cells(j, 0).DisplayText.ToString(), sheet.Cells(j, 8 + NewSectionColno).DisplayText.ToString()) Then      'changed  09.09.2024
                                                        If CurrentVal = "" Then
                                                            sheet.Cells(j, 8 + NewSectionColno).FillColor = Color.Red
                                                            AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                                        End If
                                                    End If
                                                End If
                                            ElseIf Val(sheet.Cells(j, 5 + NewSectionColno).DisplayText) > 0 Then
                                                If Not CheckNewTDSRate26QBefore14May20(sheet.Cells(j, 0).DisplayText.ToString(), sheet.Cells(j, 8 + NewSectionColno).DisplayText.ToString()) Then
                                                    If CurrentVal = "" Then
                                                        sheet.Cells(j, 8 + NewSectionColno).FillColor = Color.Red
                                                        AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If

                                Else
                                    ' For years up to the lowest threshold, a non-blank reason
                                    ' must be A, B, C or T unless the row is exempt. 194J rejects
                                    ' S unless exempt, and Z is rejected on any row that has a
                                    ' section.
                                    If CurrentVal <> "" Then
                                        If Not flgReasonChkAllYear Then
                                            If CurrentVal <> "A" And CurrentVal <> "B" And CurrentVal <> "C" And CurrentVal <> "T" Then
                                                sheet.Cells(j, i).FillColor = Color.Red
                                                AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                            End If
                                        End If
                                    End If

                                    If strsection = "194J" Then
                                        If Not flgReasonChkAllYear Then
                                            If CurrentVal = "S" Then
                                                sheet.Cells(j, i).FillColor = Color.Red
                                                AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                            End If
                                        End If
                                    End If
                                    If strsection <> "" Then
                                        If CurrentVal = "Z" Then
                                            sheet.Cells(j, i).FillColor = Color.Red
                                            AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                        End If
                                    End If
                                End If
                            ' Columns 20 to 32 (plus offset) share one case, and an inner If chain
                            ' picks the column. strDeducteeCode holds the section and
                            ' strDeducteeCodeValue holds the rate, whatever their names say.
                            Case 20 + NewSectionColno, 21 + NewSectionColno, 22 + NewSectionColno, 23 + NewSectionColno, 24 + NewSectionColno, 25 + NewSectionColno, 26 + NewSectionColno, 27 + NewSectionColno, 28 + NewSectionColno, 29 + NewSectionColno, 30 + NewSectionColno, 31 + NewSectionColno, 32 + NewSectionColno
                                Dim strDeducteeCode As String = DBNullToStr(sheet.Cells(j, 0).DisplayText)
                                Dim strDeducteeCodeValue As String = DBNullToStr(sheet.Cells(j, 8 + NewSectionColno).DisplayText)
                                If i = 20 + NewSectionColno Then
                                    If sheet.Cells(j, i).FillColor.ToKnownColor().ToString().ToUpper() = "RED" Then
                                        sheet.Cells(j, i).FillColor = Color.White
                                    End If
                                    ' For the certificate column, CurrentVal still holds the
                                    ' reason from column 19 + offset of this row. These two tests
                                    ' therefore fail when the reason is blank, not when the
                                    ' certificate is blank. For example, 194JA at rate 1 with no
                                    ' reason is reported as an invalid certificate number.
                                    If AccYear >= 2020 Then
                                        If strDeducteeCode = "194JA" And Val(strDeducteeCodeValue) < 1.5 And Val(strDeducteeCodeValue) > 0 Then
                                            If CurrentVal = "" Then
                                                sheet.Cells(j, i).FillColor = Color.Red
                                                AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Certificate Number", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                            End If
                                        ElseIf strDeducteeCode = "194JB" And Val(strDeducteeCodeValue) < 7.5 And Val(strDeducteeCodeValue) > 0 Then
                                            If CurrentVal = "" Then
                                                sheet.Cells(j, i).FillColor = Color.Red
                                                AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Certificate Number", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                            End If
                                        End If
                                    End If

                                    ' For other sections, reason A requires a certificate. Reason
                                    ' B with a certificate and a deducted date on or after a fixed
                                    ' cutoff requires a ten-character value starting with G or H.
                                    ' "G123456789" passes, while "X123456789" and "G12345" fail.
                                    If strDeducteeCode <> "194JA" And strDeducteeCode <> "194JB" And strDeducteeCode <> "194" Then
                                        If UCase(DBNullToStr(sheet.Cells(j, 19 + NewSectionColno).DisplayText)) = "A" And AccYear > 2012 Then
                                            If DBNullToStr(DeducteeValueList(i)) = "" Then
                                                sheet.Cells(j, i).FillColor = Color.Red
                                                AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Certificate Number", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                            End If
                                        Else
                                            If UCase(DBNullToStr(sheet.Cells(j, 19 + NewSectionColno).DisplayText)) = "B" Then
                                                If DBNullToStr(DeducteeValueList(i)) <> "" Then
                                                    If sheet.Cells(j, 14 + NewSectionColno).DisplayText <> "" Then
                                                        If CDate(DBNullToStr(sheet.Cells(j, 14 + NewSectionColno).DisplayText)) >= CDate("01/10/2015") Then
                                                            If Not ((Strings.Left(UCase(DBNullToStr(sheet.Cells(j, 20 + NewSectionColno).DisplayText)), 1) = "G" Or Strings.Left(UCase(DBNullToStr(sheet.Cells(j, 20 + NewSectionColno).DisplayText)), 1) = "H") And Len(DBNullToStr(DeducteeValueList(i))) = 10) Then
                                                                TotalError = TotalError + 1
                                                                sheet.Cells(j, i).FillColor = Color.Red
                                                                ' The message box is modal and appears once for each
                                                                ' failing row, halting the pass until it is
                                                                ' dismissed.
                                                                MsgBox("Certificate No. of Form 15G/15H (Strings.Format -Alphabet G or H & 9 digits. e.g. for " & vbNewLine & "15G : G000000001 & for 15H : H000000001)" & vbNewLine & "(Leave blank till allotted by Income Tax Dept)")
                                                                AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Certificate Number", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If

                                    End If
                                ElseIf i = 28 + NewSectionColno Then
                                    ' In the newer layout, reason B requires this column to be
                                    ' filled; the reason is read from the captured list, not from
                                    ' CurrentVal.
                                    If AccYear >= 2026 Then
                                        Dim StrType101 As String = UCase(DBNullToStr(DeducteeValueList(19 + NewSectionColno)))
                                        Dim strFormtype121 As String = UCase(DBNullToStr(DeducteeValueList(i)))
                                        If StrType101 = "B" And strFormtype121 = "" Then
                                            sheet.Cells(j, i).FillColor = Color.Red
                                            AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Unique Identification Number of Form No. 121", sheet.Cells(j, i).GetReferenceA1.ToString, "0")  ' 24.10.2025
                                        End If
                                    End If
                                ElseIf i = 29 + NewSectionColno Then
                                    ' This amount column may be filled only for 194N, and then it
                                    ' must match the amount column. The first test compares
                                    ' display texts and the second compares numeric values. Texts
                                    ' that differ but convert to the same number get only the
                                    ' first message, while different numbers get both.
                                    If DBNullToStr(DeducteeValueList(i)) <> "" And DBNullToStr(sheet.Cells(j, 0).DisplayText) <> "194N" Then
                                        sheet.Cells(j, i).FillColor = Color.Red
                                        AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Amount", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                    End If
                                    If DBNullToStr(DeducteeValueList(i)) <> "" And DBNullToStr(sheet.Cells(j, 0).DisplayText) = "194N" And DBNullToStr(DeducteeValueList(i)) <> DBNullToStr(sheet.Cells(j, 5 + NewSectionColno).DisplayText) Then
                                        sheet.Cells(j, i).FillColor = Color.Red
                                        AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Amount of cash withdrawal in excess of Rs. 1 crore should be same to amount of payment/ credit", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                    End If
                                    If DBNullToStr(DeducteeValueList(i)) <> "" And DBNullToStr(sheet.Cells(j, 0).DisplayText) = "194N" Then
                                        If DBNullTodouble(DeducteeValueList(i)) <> DBNullTodouble(sheet.Cells(j, 5 + NewSectionColno).DisplayText) Then
                                            sheet.Cells(j, i).FillColor = Color.Red
                                            AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Amount of cash withdrawal in excess of 1 crore should be same to amount of payment/ credit", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                        End If
                                    End If
                                ElseIf i = 30 + NewSectionColno Then
                                    ' CurrentVal is reloaded from the reason column so the M test
                                    ' below reads this row's reason.
                                    CurrentVal = UCase(DBNullToStr(sheet.Cells(j, 19 + NewSectionColno).DisplayText))
                                    ' Outside 194NF and 194N, this column must stay blank. For
                                    ' 194NF exactly one of columns 30 and 31 (plus offset) may be
                                    ' filled: both filled or neither filled is an error, and one
                                    ' alone has its fill reset to white.
                                    If DBNullToStr(DeducteeValueList(i)) <> "" And (DBNullToStr(sheet.Cells(j, 0).DisplayText) <> "194NF" And DBNullToStr(sheet.Cells(j, 0).DisplayText) <> "194N") Then
                                        sheet.Cells(j, i).FillColor = Color.Red
                                        AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Amount", sheet.Cells(j, i).GetReferenceA1.ToString, "0")

                                    End If
                                    If DBNullToStr(sheet.Cells(j, 30 + NewSectionColno).DisplayText) <> "" And DBNullToStr(sheet.Cells(j, 31 + NewSectionColno).DisplayText) <> "" And DBNullToStr(sheet.Cells(j, 0).DisplayText) = "194NF" Then
                                        sheet.Cells(j, i).FillColor = Color.Red
                                        AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Amount , Please fill amount either in column (AE) or (AF) for respective section", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                    ElseIf DBNullToStr(sheet.Cells(j, 30 + NewSectionColno).DisplayText) = "" And DBNullToStr(sheet.Cells(j, 31 + NewSectionColno).DisplayText) <> "" And DBNullToStr(sheet.Cells(j, 0).DisplayText) = "194NF" Then
                                        sheet.Cells(j, i).FillColor = Color.White '16-sep-2023
                                    ElseIf DBNullToStr(sheet.Cells(j, 30 + NewSectionColno).DisplayText) <> "" And DBNullToStr(sheet.Cells(j, 31 + NewSectionColno).DisplayText) = "" And DBNullToStr(sheet.Cells(j, 0).DisplayText) = "194NF" Then
                                        sheet.Cells(j, i).FillColor = Color.White '16-sep-2023
                                    ElseIf DBNullToStr(DeducteeValueList(i)) = "" And DBNullToStr(sheet.Cells(j, 0).DisplayText) = "194NF" Then
                                        sheet.Cells(j, i).FillColor = Color.Red
                                        AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Amount can't be blank, Please fill amount either in column (AE) or (AF) for respective section", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                    End If
                                    ' A 194NF row using this column needs a rate of at least 1.5
                                    ' unless the reason is M; for example, rate 1 with a blank
                                    ' reason is flagged. When this is the only filled column of
                                    ' the pair, it must also equal the amount numerically.
                                    If DBNullToStr(sheet.Cells(j, 30 + NewSectionColno).DisplayText) <> "" Then
                                        If (Val(DBNullTodouble(sheet.Cells(j, 8 + NewSectionColno).DisplayText)) < 1.5 And DBNullToStr(sheet.Cells(j, 0).DisplayText) = "194NF") Then
                                            If CurrentVal <> "M" Then
                                                sheet.Cells(j, i).FillColor = Color.Red
                                                AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Rate", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                            End If

                                        End If
                                    End If
                                    If DBNullToStr(sheet.Cells(j, 30 + NewSectionColno).DisplayText) <> "" And DBNullToStr(sheet.Cells(j, 31 + NewSectionColno).DisplayText) = "" And DBNullToStr(sheet.Cells(j, 0).DisplayText) = "194NF" Then
                                        If DBNullTodouble(DeducteeValueList(i)) <> DBNullTodouble(sheet.Cells(j, 5 + NewSectionColno).DisplayText) Then
                                            sheet.Cells(j, i).FillColor = Color.Red
                                            AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Amount of cash withdrawal between 20 lakh upto 1 crore should be same to amount of payment/ credit", sheet.Cells(j, i).GetReferenceA1.ToString, "0")

                                        End If
                                    End If
                                ElseIf i = 31 + NewSectionColno Then
                                    ' In the newer layout, a blank in this column is filled with
                                    ' "Yes" and nothing else is checked.
                                    If AccYear >= 2026 Then
                                        If DBNullToStr(DeducteeValueList(i)) = "" Then
                                            sheet.Cells(j, i).SetValue("Yes")
                                        End If
                                    Else
                                        ' In the older layout, this applies the same pairing rules
                                        ' as the previous column, for 194NF only. The rate floor
                                        ' is 3.75 instead of 1.5 when this column is used, so rate
                                        ' 2 without reason M is flagged.
                                        CurrentVal = UCase(DBNullToStr(sheet.Cells(j, 19 + NewSectionColno).DisplayText))
                                        If DBNullToStr(DeducteeValueList(i)) <> "" And DBNullToStr(sheet.Cells(j, 0).DisplayText) <> "194NF" Then
                                            sheet.Cells(j, i).FillColor = Color.Red
                                            AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Amount", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                        End If
                                        If DBNullToStr(sheet.Cells(j, 30 + NewSectionColno).DisplayText) <> "" And DBNullToStr(sheet.Cells(j, 31 + NewSectionColno).DisplayText) <> "" And DBNullToStr(sheet.Cells(j, 0).DisplayText) = "194NF" Then
                                            sheet.Cells(j, i).FillColor = Color.Red
                                            AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Amount , Please fill amount either in column (W) or (X) for respective section", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                        ElseIf DBNullToStr(sheet.Cells(j, 30 + NewSectionColno).DisplayText) = "" And DBNullToStr(sheet.Cells(j, 31 + NewSectionColno).DisplayText) <> "" And DBNullToStr(sheet.Cells(j, 0).DisplayText) = "194NF" Then
                                            sheet.Cells(j, i).FillColor = Color.White
                                        ElseIf DBNullToStr(sheet.Cells(j, 30 + NewSectionColno).DisplayText) <> "" And DBNullToStr(sheet.Cells(j, 31 + NewSectionColno).DisplayText) = "" And DBNullToStr(sheet.Cells(j, 0).DisplayText) = "194NF" Then
                                            sheet.Cells(j, i).FillColor = Color.White
                                        ElseIf DBNullToStr(DeducteeValueList(i)) = "" And DBNullToStr(sheet.Cells(j, 0).DisplayText) = "194NF" Then
                                            sheet.Cells(j, i).FillColor = Color.Red
                                            AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Amount can't be blank, Please fill amount either in column (W) or (X) for respective section", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                        End If
                                        If DBNullToStr(sheet.Cells(j, 31 + NewSectionColno).DisplayText) <> "" Then
                                            If Val(DBNullTodouble(sheet.Cells(j, 8 + NewSectionColno).DisplayText)) < 3.75 And DBNullToStr(sheet.Cells(j, 0).DisplayText) = "194NF" Then
                                                If CurrentVal <> "M" Then
                                                    sheet.Cells(j, i).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Invalid Rate", sheet.Cells(j, i).GetReferenceA1.ToString, "0")
                                                End If
                                            End If
                                        End If
                                        ' When used alone, this column must equal the amount
                                        ' column numerically.
                                        If DBNullToStr(DeducteeValueList(i)) <> "" And DBNullToStr(sheet.Cells(j, 30 + NewSectionColno).DisplayText) = "" And DBNullToStr(sheet.Cells(j, 0).DisplayText) = "194NF" Then
                                            If DBNullTodouble(DeducteeValueList(i)) <> DBNullTodouble(sheet.Cells(j, 5 + NewSectionColno).DisplayText) Then
                                                sheet.Cells(j, i).FillColor = Color.Red
                                                AddErrorInList(strSheetname, j + 1, DeducteeValueList(i).ToString, "Amount of cash withdrawa in excess of  1 crore should be same to amount of payment/ credit", sheet.Cells(j, i).GetReferenceA1.ToString, "0")

                                            End If
                                        End If
                                    End If
                                ElseIf i = 27 + NewSectionColno Then
                                End If
                        End Select

                    Next
                End If
                ' iDeducteeInfo counts every row reached, with or without an action, and feeds the
                ' progress text of the next row.
                iDeducteeInfo = iDeducteeInfo + 1
                ' The DataRow is appended for every row, so DT has one row per sheet row
                ' processed. Columns that no check filled stay DBNull.
                DT.Rows.Add(DR)
            Next
            If iCount > 0 Then
                ' AcceptChanges marks the new rows as unchanged, so DT shows no pending additions
                ' afterward.
                DT.AcceptChanges()
            End If
            ' The row just past the counted block is tidied: a zero or non-numeric value in its
            ' deducted-total or deposited-total cell is cleared to blank.
            If Val(Trim(sheet.Cells(iCount + 1, 13 + NewSectionColno).DisplayText.ToString)) = 0 Then
                sheet.Cells(iCount + 1, 13 + NewSectionColno).SetValue("")
            End If
            If Val(Trim(sheet.Cells(iCount + 1, 15 + NewSectionColno).DisplayText.ToString)) = 0 Then
                sheet.Cells(iCount + 1, 15 + NewSectionColno).SetValue("")
            End If
            ' When the only row processed was index 2 and it carried an action, the count of 0
            ' becomes 1. The check reads by, which holds the action of the last row reached.
            If dlTotalNoDeductee = 0 AndAlso (UCase(Trim(by)) = "ADD" Or UCase(Trim(by)) = "MODIFY" Or UCase(Trim(by)) = UCase("PAN Modify")) Then   '05-Apr-2021 
                dlTotalNoDeductee = 1
            End If
            ' This entry is written only when the whole pass finished without an exception.
            CreateLog("ValidateDeductee Checking.. End", "Excel 26Q", "ValidateDeductee")
        Catch ex As Exception
            ' On any exception, the waiting indicator is closed, the exception is logged, and the
            ' row and column reached are shown one-based with that row's name and PAN. If the
            ' failure happened before the column loop, i may still hold a column from an earlier
            ' row.
            FinishWaiting()
            CreateLog(ex, Name, "ValidateDeductee26Q")
            MsgBox("Error in Deductee Details - Row No:" & j + 1 & ",Column no : " & i + 1 & ", Deductee name: " & Trim(sheet.Cells(j, 4 + NewSectionColno).DisplayText) & " , PAN No : " & Trim(sheet.Cells(j, 2 + NewSectionColno).DisplayText) & "  , Error Type : " & ex.Message)
            ' A second box shows the bare exception message.
            MsgBox(ex.Message.ToString)
        End Try
    End Sub

End Class
