' Validates and normalizes each employee row of the "SalaryDetailsNew" worksheet in the form's
' spreadsheet control. Rows are walked from index 2 downward, and within each row columns 0 to 90
' are visited in ascending order. Each checked cell is coloured white or red, and every red cell
' is passed to AddErrorInList with a 1-based row number and its A1 address. Several columns are
' rewritten in place with trimmed, uppercased or padded text, or with totals computed from earlier
' columns. The accounting year read from the deductor sheet picks the amount caps and decides
' whether the landlord, lender and fund columns are checked at all, while form fields carry the
' progress count, the last row offset and a flag set from column 91 out of the run.
Option Strict Off
Option Explicit On

Imports System.Drawing
Imports ExpressParsers

Partial Public Class Frm_ExcelUtility
    Inherits Form

#Region "Verify Salary Detail"
    ''' <summary>
    ''' Expects sheetDeductor to be assigned already, because the year is read from it before
    ''' workbook and SheetSalary are refreshed from SpreadsheetControl1. A failed check is handed to
    ''' AddErrorInList and the loop carries on, so one row can add several entries, one per failed
    ''' check. Only an exception stops the run early.
    ''' </summary>
    Public Sub verifySalaryNew_2018_Old()
        ' rowNo and colNo are Double loop counters. Option Strict Off converts them implicitly
        ' wherever Cells and Select Case need whole numbers. Both loops start on whole values and
        ' step by 1, so they never hold fractions.
        Dim rowNo As Double
        Dim colNo As Double
        ' D, C, P and A pass values from one column's case to later cases of the same row: D holds
        ' a Y/N flag, A a count of PANs, C the PAN text of the current slot, and P the text of the
        ' fund column being tested. Each row sets D at column 62, A at 64 and C at 65 before any
        ' check reads them, so a previous row's values never reach a check.
        Dim D$ = ""
        Dim C$ = ""
        Dim P$ = ""
        ' A is declared Integer through the % suffix, so the Double that Val returns is rounded on
        ' assignment. VB rounds half to even here, so "2.5" becomes 2 and "3.5" becomes 4. "3
        ' PANs" becomes 3, because Val stops at the first character it cannot read as part of a
        ' number.
        Dim A% = 0
        ' mTotalA and mTotalB hold the two partial results for the difference columns 23 and 57.
        ' Both cases reset them before use, so nothing carries between those cases or between
        ' rows.
        Dim mTotalA As Double = 0.0
        Dim mTotalB As Double = 0.0
        ' iDeducteeInfo is a form field. Resetting it here makes it count only the rows finished
        ' in this run, and that count is what the progress text shows.
        iDeducteeInfo = 0.0
        Try
            ' With SalaryRows at 0, ReDim without Preserve leaves SalaryInf as a fresh one-element
            ' array (index 0) and drops whatever an earlier run stored in it. InitiateSalaryType
            ' is then called once, before any row is read.
            SalaryRows = 0.0
            ReDim SalaryInf(SalaryRows)
            InitiateSalaryType()
            ' AccYear is the first four characters of the displayed text in row index 30, column
            ' index 1 of the deductor sheet. The later comparisons with 2013, 2015, 2018 and 2019
            ' rely on Option Strict Off converting it. If that text is shorter than four
            ' characters, Substring throws and the Catch shows the message before any row is
            ' checked.
            AccYear = sheetDeductor.Cells(30, 1).DisplayText.ToString().Substring(0, 4)
            ' workbook and SheetSalary are form fields reassigned on every call, so the sheet is
            ' looked up by the name "SalaryDetailsNew" in the control's current document. If no
            ' sheet by that name can be used, the run ends in the Catch before the loop starts.
            workbook = SpreadsheetControl1.Document
            SheetSalary = workbook.Worksheets("SalaryDetailsNew")
            ' Row indexes are zero-based. The loop covers rows 2 to BottomRowIndex, the last used
            ' row.
            Dim RowCount As Integer = SheetSalary.GetDataRange.BottomRowIndex
            ' The start entry is logged only after the year and the sheet lookup have succeeded,
            ' so a failure in those steps is recorded only through the Catch.
            CreateLog("ValidateSalary Checking.. start", "Excel 26Q", "ValidateSalary")
            ' The wait indicator opens before the loop, and its text is replaced once per row.
            ' FinishWaiting closes it on both the normal path and the exception path.
            StartWaiting()
            ' When RowCount is below 2 the body never runs, and the run only opens and closes the
            ' indicator and writes the two log entries.
            For rowNo = 2 To RowCount
                ' The scan stops at the first row whose columns 0 and 3 are both blank after Trim.
                ' Rows below that gap are not validated even when filled: with data in indexes 2
                ' to 6, a blank index 7 and data in 8, index 8 gets no checks. A row with only one
                ' of the two columns filled is still validated in full.
                If Trim(SheetSalary.Cells(rowNo, 0).DisplayText.ToString) = "" And Trim(SheetSalary.Cells(rowNo, 3).DisplayText.ToString) = "" Then Exit For
                ' dlTotalNoDeductee is set before the columns are checked, so it ends as the
                ' offset of the last row entered: rows 2 to 6 leave it at 4. If the very first row
                ' is blank, the loop exits before this line and the field keeps its earlier value.
                dlTotalNoDeductee = rowNo - 2
                ' The message pairs RowCount, the bottom row index, with iDeducteeInfo, the number
                ' of rows already finished. At row index 4 it therefore reads "Current Row Is:2".
                StartWaiting("Total Salary Details Row Is:" & RowCount & " Current Row Is:" & iDeducteeInfo)
                ' Column 91 is read here because the column loop stops at 90.
                Dim salaryType As String = SheetSalary.Cells(rowNo, 91).DisplayText.ToString
                ' isSalaryC4 is raised here and never cleared in this method. Once any row's
                ' column 91 reads Delete or Add, it stays True for the rest of this run and after
                ' it.
                If isSalaryC4 = False Then
                    ' The cell is trimmed and both sides are uppercased, so " delete " and "ADD"
                    ' both raise the flag. Any other text leaves the flag as it was.
                    If UCase(Trim(salaryType)) = UCase("Delete") Or UCase(Trim(salaryType)) = UCase("Add") Then
                        isSalaryC4 = True
                    End If
                End If
                ' Columns 0 to 90 are visited in ascending order, and that order carries meaning.
                ' Later cases read D, A and C, which earlier columns of the same row set. Totals
                ' also read cells that lower columns have already checked or rewritten. The Case
                ' blocks are not written in column order (12 appears before 10, 23 before 22), but
                ' only the numeric order of colNo decides what runs first.
                For colNo = 0 To 90
                    ' colNo holds whole values, so each Case matches once per row. Columns with no
                    ' Case (13 to 17, 37, 39, 41, 42, 44, 45, 47 and 48) are neither checked nor
                    ' changed; they only feed the totals and comparisons that read them.
                    Select Case colNo
                        Case 0
                            ' The fill is set to white first, so a serial number entered since an
                            ' earlier run loses its red mark. Only an empty value is rejected;
                            ' format and uniqueness are not tested here.
                            SheetSalary.Cells(rowNo, colNo).FillColor = Color.White
                            If UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, colNo).DisplayText) = "" Then
                                SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                ' rowNo + 1 turns the zero-based index into the row number the
                                ' user sees, and GetReferenceA1 gives the cell address. For
                                ' example, index 2 in column 0 is reported as row 3, A3. Every
                                ' AddErrorInList call below uses the same pattern.
                                AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid Employee Serial No .", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                            End If
                        Case 1
                            ' The PAN is trimmed, uppercased and written back before it is
                            ' validated, so a lowercase PAN is corrected in the sheet rather than
                            ' rejected. CheckHigherRatePan runs afterwards whether or not
                            ' IsValidPAN accepted the value.
                            SheetSalary.Cells(rowNo, colNo).SetValue(Trim(SheetSalary.Cells(rowNo, colNo).DisplayText.ToString).ToUpper())
                            If Not IsValidPAN(UCase(UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, colNo).DisplayText))) Then
                                SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid PAN", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                            End If
                            CheckHigherRatePan(rowNo, colNo)
                        Case 2
                            If Len(UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, colNo).DisplayText)) > 0 Then
                                ' Only a non-empty value goes through AddZero with 10 and is
                                ' written back. A blank cell stays blank and raises nothing in
                                ' this column.
                                SheetSalary.Cells(rowNo, colNo).SetValue(AddZero(UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, colNo).DisplayText), 10))
                            End If
                        Case 3
                            ' The cell is always rewritten with whatever xplaceName returns, even
                            ' for an empty value, and this column never raises an error.
                            SheetSalary.Cells(rowNo, colNo).SetValue(xplaceName(UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, colNo).DisplayText)))
                        Case 4
                            ' A blank category fails this check only and produces one error entry.
                            If UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, colNo).DisplayText) = "" Then
                                SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid Employee Category", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                            End If
                            ' After the blank test, a non-empty value must equal exactly W, S, O
                            ' or G. The comparison has no UCase or Trim, so "w" or "W " is
                            ' rejected.
                            If UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, colNo).DisplayText) <> "" And Not (UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, colNo).DisplayText) = "W" Or
                                UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, colNo).DisplayText) = "S" Or
                                UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, colNo).DisplayText) = "O" Or
                                UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, colNo).DisplayText) = "G") Then
                                SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid Employee Category", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                            End If
                        Case 5, 6
                            ' A blank date adds one error, and Continue For jumps to the next
                            ' column, skipping the trim below. A non-empty date is trimmed and
                            ' written back, but its format is not checked here.
                            If UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, colNo).DisplayText) = "" Then
                                SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid Date on which amount paid / credited", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                Continue For
                            End If
                            SheetSalary.Cells(rowNo, colNo).SetValue(Trim(SheetSalary.Cells(rowNo, colNo).DisplayText.ToString))
                        Case 7
                            ' CheckAmountSalary runs first, and then gross salary must be
                            ' positive. Val of blank or non-numeric text is 0, which is rejected.
                            ' A negative value takes neither branch, so its fill is whatever
                            ' CheckAmountSalary or an earlier run left.
                            CheckAmountSalary(rowNo, colNo)
                            If Val(UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, colNo).DisplayText)) = 0 Then
                                SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid Gross Salary", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                            ElseIf Val(UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, colNo).DisplayText)) > 0 Then
                                SheetSalary.Cells(rowNo, colNo).FillColor = Color.White
                            End If
                        Case 8, 9, 11
                            ' Columns 8, 9 and 11 get only CheckAmountSalary. Columns 8 and 9 are
                            ' later read by the column 10 total, and column 11 by the column 12
                            ' and column 23 totals.
                            CheckAmountSalary(rowNo, colNo)
                        Case 12
                            ' Column 12 runs after column 10 even though its Case is written
                            ' first. CheckAmount judges the value the user typed, and then the
                            ' cell is overwritten with CalculateTotal over columns 10 and 11,
                            ' where 10 already holds its recomputed value. If CalculateTotal
                            ' returns 550000 for them, 550000 replaces whatever was typed.
                            CheckAmount(rowNo, colNo)
                            SheetSalary.Cells(rowNo, colNo).SetValue(CalculateTotal(rowNo, colNo, "10,11"))
                        Case 10
                            ' CheckAmount judges the entered value before the cell is replaced by
                            ' CalculateTotal over columns 7, 8 and 9. All three were checked
                            ' earlier in this row, so the total reads their current text.
                            CheckAmount(rowNo, colNo)
                            SheetSalary.Cells(rowNo, colNo).SetValue(CalculateTotal(rowNo, colNo, "7,8,9"))
                        Case 18
                            ' Column 18 is the only one of columns 13 to 18 that gets a check;
                            ' columns 13 to 17 are read only by the column 19 total.
                            CheckAmountSalary(rowNo, colNo)
                        Case 19
                            ' Column 19 is overwritten with CalculateTotal over columns 13 to 18
                            ' and has no check of its own, so anything typed there is replaced.
                            SheetSalary.Cells(rowNo, colNo).SetValue(CalculateTotal(rowNo, colNo, "13,14,15,16,17,18"))
                        Case 20
                            ' The standard-deduction cap depends on AccYear: 2018 allows up to
                            ' 40000, and 2019 or later allows up to 50000. Both caps are inclusive
                            ' because the tests use strictly greater. A value of 45000 is red in
                            ' 2018 and passes in 2019, and before 2018 neither branch runs, so
                            ' column 20 gets no check, not even CheckAmountSalary.
                            If AccYear = 2018 Then
                                CheckAmountSalary(rowNo, colNo)
                                If Val(UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, colNo).DisplayText)) > 40000 Then
                                    SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                    AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid Standard deduction", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                End If
                            ElseIf AccYear >= 2019 Then
                                CheckAmountSalary(rowNo, colNo)
                                If Val(UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, colNo).DisplayText)) > 50000 Then
                                    SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                    AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid Standard deduction", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                End If
                            End If
                        Case 21
                            ' Columns 21 and 22 only pass through CheckAmountSalary. Column 22 is
                            ' visited before column 23, even though its Case is written after 23.
                            CheckAmountSalary(rowNo, colNo)
                        Case 23
                            ' Column 23 is the total of columns 10 and 11 minus the total of
                            ' columns 19 to 22, all already final for this row. If CalculateTotal
                            ' gives 550000 and 90000, the cell gets 460000. Val turns the Double
                            ' difference into text and back, and a negative result is written as
                            ' it is.
                            mTotalA = 0
                            mTotalB = 0
                            mTotalA = CalculateTotal(rowNo, colNo, "10,11")
                            mTotalB = CalculateTotal(rowNo, colNo, "19,20,21,22")
                            SheetSalary.Cells(rowNo, colNo).SetValue(Val(mTotalA - mTotalB))
                        Case 22
                            CheckAmountSalary(rowNo, colNo)
                        Case 24
                            ' House-property income may be negative down to -200000 inclusive, so
                            ' -250000 is red while -200000 passes. This column skips
                            ' CheckAmountSalary and does not reset its fill to white.
                            If Val(UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, colNo).DisplayText)) < -200000 Then
                                SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid Income (or admissible loss) from house property", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                            End If
                        Case 25
                            ' Column 25 feeds the column 26 total and, when the column 83 flag is
                            ' Y, the column 90 total.
                            CheckAmountSalary(rowNo, colNo)
                        Case 26
                            ' Column 26 is checked as typed and then replaced with CalculateTotal
                            ' over columns 23, 24 and 25. The comparison at column 28 and the
                            ' result at column 51 read this recomputed value.
                            CheckAmountSalary(rowNo, colNo)
                            SheetSalary.Cells(rowNo, colNo).SetValue(CalculateTotal(rowNo, colNo, "23,24,25"))
                        Case 27
                            ' The 80C cap is 150000 when AccYear is after 2013 and 100000 for 2013
                            ' or earlier, and both are inclusive. For example, 120000 passes in
                            ' 2014 and is red in 2013, and the two branches report different
                            ' message texts.
                            CheckAmountSalary(rowNo, colNo)
                            If AccYear > 2013 Then
                                If Val(UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, colNo).DisplayText)) > 150000 Then
                                    SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                    AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid Deduction in 80C", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                End If
                            Else
                                If Val(UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, colNo).DisplayText)) > 100000 Then
                                    SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                    AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid Gross Deduction in 80C", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                End If
                            End If
                        Case 28
                            CheckAmountSalary(rowNo, colNo)
                            ' Column 28 is coloured by comparing two other cells, not its own
                            ' value. It stays white while column 26 is at least column 27 (400000
                            ' against 150000) and turns red when 26 is lower (100000 against
                            ' 150000). Its own amount is only passed to CheckAmountSalary.
                            If Val(UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, 26).DisplayText)) >= Val(UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, 27).DisplayText)) Then
                                SheetSalary.Cells(rowNo, colNo).FillColor = Color.White
                            Else
                                SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid deductible Deduction in 80C", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                            End If
                        Case 29, 31, 33, 35
                            ' Columns 29, 31, 33 and 35 only pass CheckAmountSalary. The column
                            ' after each one compares against it.
                            CheckAmountSalary(rowNo, colNo)
                        Case 30
                            ' Cases 30 to 49 form one chain. Each case colours its own column
                            ' white when an earlier chain column is at least the column just
                            ' before it: 28 against 29, 30 against 31, then on to 40 against 42,
                            ' 43 against 45 and 46 against 48. The first cell of each pair is the
                            ' column the previous link coloured, so the chain reads left to right
                            ' within the row.
                            If Val(UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, 28).DisplayText)) >= Val(UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, 29).DisplayText)) Then
                                SheetSalary.Cells(rowNo, colNo).FillColor = Color.White
                            Else
                                SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid deductible Deduction in 80CCC", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                            End If
                        Case 32
                            ' Column 32 stays white when column 30 is at least column 31. Equal
                            ' values pass, for example 25000 against 25000.
                            If Val(UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, 30).DisplayText)) >= Val(UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, 31).DisplayText)) Then
                                SheetSalary.Cells(rowNo, colNo).FillColor = Color.White
                            Else
                                SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid deductible Deduction in 80CCD(1)", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                            End If
                        Case 34
                            ' Column 34 turns red when column 33 exceeds column 32, for example 32
                            ' at 50000 against 33 at 60000.
                            If Val(UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, 32).DisplayText)) >= Val(UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, 33).DisplayText)) Then
                                SheetSalary.Cells(rowNo, colNo).FillColor = Color.White
                            Else
                                SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid deductible Deduction in 80CCD(1B)", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                            End If
                        Case 36
                            ' Column 36 compares column 34 with column 35 in the same way. Neither
                            ' 35 nor 36 is rewritten, so both still hold what the user typed.
                            If Val(UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, 34).DisplayText)) >= Val(UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, 35).DisplayText)) Then
                                SheetSalary.Cells(rowNo, colNo).FillColor = Color.White
                            Else
                                SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid deductible Deduction in 80CCD(1B)", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                            End If
                        Case 38
                            ' Column 38 compares column 36 with column 37. Column 37 has no case,
                            ' so it is read exactly as typed, with no amount check.
                            If Val(UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, 36).DisplayText)) >= Val(UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, 37).DisplayText)) Then
                                SheetSalary.Cells(rowNo, colNo).FillColor = Color.White
                            Else
                                SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid deductible Deduction in 80D", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                            End If
                        Case 40
                            ' Column 40 compares column 38 with column 39, where column 39 is
                            ' another column with no check of its own.
                            If Val(UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, 38).DisplayText)) >= Val(UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, 39).DisplayText)) Then
                                SheetSalary.Cells(rowNo, colNo).FillColor = Color.White
                            Else
                                SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid deductible Deduction in 80E", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                            End If
                        Case 43
                            ' The gap widens here: column 40 is compared with column 42, and
                            ' column 41 is not read. With 40 at 60000 and 42 at 50000, the cell
                            ' stays white.
                            If Val(UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, 40).DisplayText)) >= Val(UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, 42).DisplayText)) Then
                                SheetSalary.Cells(rowNo, colNo).FillColor = Color.White
                            Else
                                SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid deductible Deduction in 80E", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                            End If
                        Case 46
                            ' Column 43 is compared with column 45, skipping column 44. Both 44
                            ' and 45 lack a case of their own.
                            If Val(UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, 43).DisplayText)) >= Val(UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, 45).DisplayText)) Then
                                SheetSalary.Cells(rowNo, colNo).FillColor = Color.White
                            Else
                                SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid deductible Deduction in 80E", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                            End If
                        Case 49
                            ' This is the last link: column 46 is compared with column 48. Column
                            ' 49 then becomes one of the inputs to the column 50 total.
                            If Val(UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, 46).DisplayText)) >= Val(UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, 48).DisplayText)) Then
                                SheetSalary.Cells(rowNo, colNo).FillColor = Color.White
                            Else
                                SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid deductible Deduction in 80E", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                            End If
                        Case 50
                            ' Column 50 is checked as typed and then overwritten with
                            ' CalculateTotal over the ten chain columns 28, 30, 32, 34, 36, 38,
                            ' 40, 43, 46 and 49. By this point those columns have been coloured
                            ' but not rewritten.
                            CheckAmountSalary(rowNo, colNo)
                            SheetSalary.Cells(rowNo, colNo).SetValue(CalculateTotal(rowNo, colNo, "28,30, 32, 34, 36, 38, 40, 43, 46, 49"))
                        Case 51
                            ' Column 51 takes whatever CalculateSubstract returns for columns 26
                            ' and 50, both already recomputed in this row. Column 51 has no check
                            ' of its own.
                            SheetSalary.Cells(rowNo, colNo).SetValue(CalculateSubstract(rowNo, colNo, "26,50"))
                        Case 52, 53, 54, 55, 56
                            ' Columns 52 to 56 only pass CheckAmountSalary. They feed the results
                            ' in columns 57 and 61.
                            CheckAmountSalary(rowNo, colNo)
                        Case 57
                            ' Column 57 is the total of columns 52, 54 and 55 minus the total of
                            ' columns 53 and 56. With totals of 80000 and 5000, it becomes 75000.
                            mTotalA = 0
                            mTotalB = 0
                            mTotalA = CalculateTotal(rowNo, colNo, "52,54,55")
                            mTotalB = CalculateTotal(rowNo, colNo, "53,56")
                            SheetSalary.Cells(rowNo, colNo).SetValue(Val(mTotalA - mTotalB))
                        Case 58, 59
                            ' Columns 58 and 59 are only checked. Column 58 feeds column 60, and
                            ' column 59 feeds column 61.
                            CheckAmountSalary(rowNo, colNo)
                        Case 60
                            ' Column 60 sums columns 57, 58 and 89 through CalculateTotal. Column
                            ' 89 is visited later in the row, but its case only colours the cell
                            ' and never rewrites it, so the value read here is the entered one.
                            SheetSalary.Cells(rowNo, colNo).SetValue(CalculateTotal(rowNo, colNo, "57,58,89"))
                        Case 61
                            ' Column 61 takes CalculateSubstract's result for columns 56 and 59,
                            ' replacing the entered value.
                            SheetSalary.Cells(rowNo, colNo).SetValue(CalculateSubstract(rowNo, colNo, "56,59"))
                        Case 62
                            ' D is read from column 62 on every row, whatever the year, so no flag
                            ' carries over from the previous row. The Y/N test uses UCase and
                            ' accepts y or n, but the text is not trimmed, so " Y" is red.
                            D = SheetSalary.Cells(rowNo, colNo).DisplayText
                            ' Before 2016, columns 62 to 90 get no Y/N, count, PAN or name checks,
                            ' although D, A and C are still read for columns 62 to 65.
                            If AccYear > 2015 Then
                                ' A valid flag clears an earlier red mark. An invalid flag adds
                                ' one error and does not stop the later columns from running.
                                If UCase(D) = "Y" Or UCase(D) = "N" Then
                                    SheetSalary.Cells(rowNo, colNo).FillColor = Color.White
                                Else
                                    SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                    AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid Whether tax deducted at higher rate", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                End If
                            End If
                        Case 63
                            ' D is overwritten with column 63 straight away, so the landlord
                            ' checks in columns 64 to 72 follow column 63's flag, and column 62's
                            ' value is not used again.
                            D = SheetSalary.Cells(rowNo, colNo).DisplayText
                            If AccYear > 2015 Then
                                If UCase(D) = "Y" Or UCase(D) = "N" Then
                                    SheetSalary.Cells(rowNo, colNo).FillColor = Color.White
                                Else
                                    SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                    AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid Whether aggregate rent payment exceeds Rs. 1 lakh ", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                End If
                            End If
                        Case 64
                            ' A is read from column 64 even before 2016, but only checks inside
                            ' the year gate use it. With column 63 at Y, the landlord count must
                            ' be 1 to 4, so 0, blank or 5 is red. With any other flag the count is
                            ' not checked and its fill is left unchanged.
                            A = Val(SheetSalary.Cells(rowNo, colNo).DisplayText)
                            If AccYear > 2015 Then
                                If UCase(D) = "Y" Then
                                    If Val(A) > 0 And Val(A) < 5 Then
                                        SheetSalary.Cells(rowNo, colNo).FillColor = Color.White
                                    Else
                                        SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                        AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid Total No. of PAN of the landlord ", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                    End If
                                End If
                            End If
                        Case 65
                            ' C is the first landlord PAN, read before the year test. The fill is
                            ' reset to white even in years where no check follows.
                            C = UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, colNo).DisplayText)
                            SheetSalary.Cells(rowNo, colNo).FillColor = Color.White
                            If AccYear > 2015 Then
                                If UCase(D) = "Y" Then
                                    If Val(A) > 0 Then
                                        ' With a Y flag and a count of at least 1, the first slot
                                        ' must hold something other than PANNOTAVBL, PANINVALID or
                                        ' PANAPPLIED, and a blank is also red. C is compared as
                                        ' typed, with no UCase, so the lowercase forms of these
                                        ' words are not matched.
                                        If C = "PANNOTAVBL" Or C = "PANINVALID" Or C = "PANAPPLIED" Then
                                            SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                            AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid Total No. of PAN of the landlord ", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                        ElseIf Not C = "" Then
                                            SheetSalary.Cells(rowNo, colNo).FillColor = Color.White
                                        Else
                                            SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                            AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid Total No. of PAN of the landlord ", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                        End If
                                        ' GOVERNMENT, NONRESDENT and OTHERVALUE skip the format
                                        ' test. Any other non-empty text, including the three
                                        ' words rejected just above, is uppercased and passed to
                                        ' IsValidPAN.
                                        If Not C = "" And Not C = "GOVERNMENT" And Not C = "NONRESDENT" And Not C = "OTHERVALUE" Then
                                            If Not IsValidPAN(UCase(UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, colNo).DisplayText))) Then
                                                SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                                AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid PAN", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Case 66
                            ' The first landlord's name is required whenever the flag is Y and
                            ' column 65 has text. The count in A is not consulted, so with column
                            ' 65 blank no name is demanded, whatever the count.
                            If AccYear > 2015 Then
                                SheetSalary.Cells(rowNo, colNo).FillColor = Color.White
                                If UCase(D) = "Y" Then
                                    If Not C = "" Then
                                        If UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, colNo).DisplayText) = "" Then
                                            SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                            AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid  Name of Landlord 1", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                        Else
                                            SheetSalary.Cells(rowNo, colNo).FillColor = Color.White

                                        End If
                                    End If
                                End If
                            End If
                        Case 67
                            C = ""
                            ' C becomes the second landlord PAN as typed. The uppercasing SetValue
                            ' below changes the cell but not C, so the comparisons use the
                            ' original text.
                            C = UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, colNo).DisplayText)
                            If AccYear > 2015 Then
                                SheetSalary.Cells(rowNo, colNo).FillColor = Color.White
                                If UCase(D) = "Y" Then
                                    SheetSalary.Cells(rowNo, colNo).SetValue(Trim(SheetSalary.Cells(rowNo, colNo).DisplayText.ToString).ToUpper())
                                    ' Slot 2 is required only when the count is above 1. In that
                                    ' case the three PAN-status words pass with no error, a blank
                                    ' is red, and other text (except the three exempt words) goes
                                    ' to IsValidPAN. With a count of 1 or less, any text in this
                                    ' slot is red, so a count of 3 needs slots 2 and 3 filled and
                                    ' slot 4 empty.
                                    If Val(A) > 1 Then
                                        If C = "PANNOTAVBL" Or C = "PANINVALID" Or C = "PANAPPLIED" Then
                                        ElseIf C = "" Then
                                            SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                            AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid  PAN of Landlord 2", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                        End If
                                        If Not C = "" And Not C = "GOVERNMENT" And Not C = "NONRESDENT" And Not C = "OTHERVALUE" Then
                                            If Not IsValidPAN(UCase(UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, colNo).DisplayText))) Then
                                                SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                                AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid PAN", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                            End If
                                        End If
                                    ElseIf Val(A) < 2 And Not C = "" Then
                                        ' A is an Integer, so this branch covers every count of 1
                                        ' or less, including 0 and negative counts typed in column
                                        ' 64.
                                        SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                        AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid  PAN of Landlord 2", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                    End If
                                End If
                            End If
                        Case 68
                            If AccYear > 2015 Then
                                SheetSalary.Cells(rowNo, colNo).FillColor = Color.White
                                If UCase(D) = "Y" Then
                                    ' The second name is required only when slot 2 has text and
                                    ' the count is above 1, so each name follows its PAN slot.
                                    If Not C = "" And Val(A) > 1 Then
                                        If UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, colNo).DisplayText) = "" Then
                                            SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                            AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid  Name of Landlord 2", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                        Else
                                            SheetSalary.Cells(rowNo, colNo).FillColor = Color.White
                                        End If
                                    End If
                                End If
                            End If
                        Case 69
                            C = ""
                            ' Slot 3 follows the slot 2 rule with the threshold raised by one. It
                            ' must be filled when the count exceeds 2 and must be empty when the
                            ' count is 2 or less.
                            C = UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, colNo).DisplayText)
                            If AccYear > 2015 Then
                                SheetSalary.Cells(rowNo, colNo).FillColor = Color.White
                                If UCase(D) = "Y" Then
                                    SheetSalary.Cells(rowNo, colNo).SetValue(Trim(SheetSalary.Cells(rowNo, colNo).DisplayText.ToString).ToUpper())
                                    If Val(A) > 2 Then
                                        If C = "PANNOTAVBL" Or C = "PANINVALID" Or C = "PANAPPLIED" Then
                                        ElseIf C = "" Then
                                            SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                            AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid  PAN of Landlord 3", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                        End If
                                        If Not C = "" And Not C = "GOVERNMENT" And Not C = "NONRESDENT" And Not C = "OTHERVALUE" Then
                                            If Not IsValidPAN(UCase(UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, colNo).DisplayText))) Then

                                                SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                                AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid PAN", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                            End If
                                        End If
                                    ElseIf Val(A) < 3 And Not C = "" Then
                                        SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                        AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid  PAN of Landlord 3", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                    End If
                                End If
                            End If
                        Case 70
                            If AccYear > 2015 Then
                                SheetSalary.Cells(rowNo, colNo).FillColor = Color.White
                                If UCase(D) = "Y" Then
                                    ' The third name is required when PAN slot 3 has text and the
                                    ' count exceeds 2.
                                    If Not C = "" And Val(A) > 2 Then
                                        If UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, colNo).DisplayText) = "" Then
                                            SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                            AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid  Name of Landlord 3", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                        Else
                                            SheetSalary.Cells(rowNo, colNo).FillColor = Color.White
                                        End If
                                    End If
                                End If
                            End If
                        Case 71
                            C = ""
                            ' Slot 4 needs a count above 3. A count of 4 therefore requires all
                            ' four PAN slots (columns 65, 67, 69 and 71) to be filled, while any
                            ' lower count requires this slot to be empty.
                            C = UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, colNo).DisplayText)
                            If AccYear > 2015 Then
                                SheetSalary.Cells(rowNo, colNo).FillColor = Color.White
                                If UCase(D) = "Y" Then
                                    SheetSalary.Cells(rowNo, colNo).SetValue(Trim(SheetSalary.Cells(rowNo, colNo).DisplayText.ToString).ToUpper())
                                    If Val(A) > 3 Then
                                        If C = "PANNOTAVBL" Or C = "PANINVALID" Or C = "PANAPPLIED" Then
                                        ElseIf C = "" Then
                                            SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                            AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid  PAN of Landlord 4", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                        End If
                                        If Not C = "" And Not C = "GOVERNMENT" And Not C = "NONRESDENT" And Not C = "OTHERVALUE" Then
                                            If Not IsValidPAN(UCase(UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, colNo).DisplayText))) Then
                                                SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                                AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid PAN", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                            End If
                                        End If
                                    ElseIf Val(A) < 4 And Not C = "" Then
                                        SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                        AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid  PAN of Landlord 4", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                    End If
                                End If
                            End If
                        Case 72
                            If AccYear > 2015 Then
                                SheetSalary.Cells(rowNo, colNo).FillColor = Color.White
                                If UCase(D) = "Y" Then
                                    ' The fourth name is required when PAN slot 4 has text and the
                                    ' count exceeds 3.
                                    If Not C = "" And Val(A) > 3 Then
                                        If UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, colNo).DisplayText) = "" Then
                                            SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                            AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid  Name of Landlord 4", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                        Else
                                            SheetSalary.Cells(rowNo, colNo).FillColor = Color.White
                                        End If
                                    End If
                                End If
                            End If
                        Case 73
                            If AccYear > 2015 Then
                                ' D switches to the lender flag in column 73 and drives columns 74
                                ' to 82. It is compared without UCase, so only an uppercase Y or N
                                ' passes, while columns 62 and 63 accept either case.
                                D = ""
                                D = UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, colNo).DisplayText)
                                ' A blank flag and any text other than Y or N each add one error
                                ' with the same message. Only an exact Y or N turns the cell
                                ' white. Before 2016 D keeps column 63's value, but every check
                                ' that reads it later is also year-gated.
                                If D = "" Then
                                    SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                    AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid  Interest paid  to the lender under the head 'Income from house property'", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                ElseIf Not D = "Y" And Not D = "N" Then
                                    SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                    AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid  Interest paid  to the lender under the head 'Income from house property'", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                Else
                                    SheetSalary.Cells(rowNo, colNo).FillColor = Color.White
                                End If
                                P = ""
                            End If
                        Case 74
                            ' A now switches to the lender count from column 74, read even before
                            ' 2016. With the column 73 flag at Y, the count must be 1 to 4, and a
                            ' blank counts as 0.
                            A = Val(UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, colNo).DisplayText))
                            If AccYear > 2015 Then
                                If UCase(D) = "Y" Then
                                    If Val(A) > 0 And Val(A) < 5 Then
                                        SheetSalary.Cells(rowNo, colNo).FillColor = Color.White
                                    Else
                                        SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                        AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid  Total No. of PAN of the lender", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                    End If
                                End If
                            End If
                        Case 75
                            C = ""
                            ' Lender slot 1 differs from landlord slot 1: with a Y flag and a
                            ' count above 0, a blank is red, and any text is uppercased in the
                            ' cell. Unless C as typed equals GOVERNMENT, NONRESDENT or OTHERVALUE,
                            ' the value then goes to IsValidPAN. The PAN-status words get no
                            ' special pass here, and a PAN typed while the count is 0 raises
                            ' nothing.
                            C = UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, colNo).DisplayText)
                            If AccYear > 2015 Then
                                SheetSalary.Cells(rowNo, colNo).FillColor = Color.White
                                If UCase(D) = "Y" Then
                                    If Val(A) > 0 Then
                                        If Not C = "" Then
                                            SheetSalary.Cells(rowNo, colNo).SetValue(Trim(SheetSalary.Cells(rowNo, colNo).DisplayText.ToString).ToUpper())
                                            If Not C = "GOVERNMENT" And Not C = "NONRESDENT" And Not C = "OTHERVALUE" Then
                                                If Not IsValidPAN(UCase(UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, colNo).DisplayText))) Then
                                                    SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                                    AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid  PAN of lender 2", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                                End If
                                            End If
                                        Else
                                            SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                            AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid  PAN of lender 2", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                        End If
                                    End If
                                End If
                            End If
                        Case 76
                            If AccYear > 2015 Then
                                SheetSalary.Cells(rowNo, colNo).FillColor = Color.White
                                If UCase(D) = "Y" Then
                                    ' The first lender's name is required whenever the flag is Y
                                    ' and slot 1 has text. The count is not consulted here.
                                    If Not C = "" Then
                                        If UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, colNo).DisplayText) = "" Then
                                            SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                            AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid   Name of lender 1", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                        Else
                                            SheetSalary.Cells(rowNo, colNo).FillColor = Color.White
                                        End If
                                    End If
                                End If
                            End If
                        Case 77
                            C = ""
                            C = UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, colNo).DisplayText)
                            If AccYear > 2015 Then
                                SheetSalary.Cells(rowNo, colNo).FillColor = Color.White
                                If UCase(D) = "Y" Then
                                    ' Lender slot 2 is required when the count exceeds 1 and must
                                    ' be empty when the count is 1 or less. A filled slot is
                                    ' uppercased in the sheet before the PAN test, while the
                                    ' exempt-word test still uses C as typed.
                                    If Val(A) > 1 Then
                                        If Not C = "" Then
                                            SheetSalary.Cells(rowNo, colNo).SetValue(Trim(SheetSalary.Cells(rowNo, colNo).DisplayText.ToString).ToUpper())
                                            If Not C = "GOVERNMENT" And Not C = "NONRESDENT" And Not C = "OTHERVALUE" Then
                                                If Not IsValidPAN(UCase(UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, colNo).DisplayText))) Then
                                                    SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                                    AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid  PAN of lender 2", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                                End If
                                            End If
                                        Else
                                            SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                            AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid  PAN of lender 2", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                        End If
                                    ElseIf Val(A) < 2 And Not C = "" Then
                                        SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                        AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid  PAN of lender 2", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                    End If
                                End If
                            End If
                        Case 78
                            If AccYear > 2015 Then
                                SheetSalary.Cells(rowNo, colNo).FillColor = Color.White
                                If UCase(D) = "Y" Then
                                    ' The second lender's name follows PAN slot 2 and is required
                                    ' only with a count above 1.
                                    If Not C = "" And Val(A) > 1 Then
                                        If UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, colNo).DisplayText) = "" Then
                                            SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                            AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid   Name of lender 2", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                        Else
                                            SheetSalary.Cells(rowNo, colNo).FillColor = Color.White
                                        End If
                                    End If
                                End If
                            End If
                        Case 79
                            C = ""
                            C = UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, colNo).DisplayText)
                            If AccYear > 2015 Then
                                SheetSalary.Cells(rowNo, colNo).FillColor = Color.White
                                If UCase(D) = "Y" Then
                                    ' Slot 3 repeats the slot 2 rule with a threshold of 2: a
                                    ' count of 3 or 4 requires it, and a lower count forbids it.
                                    If Val(A) > 2 Then
                                        If Not C = "" Then
                                            SheetSalary.Cells(rowNo, colNo).SetValue(Trim(SheetSalary.Cells(rowNo, colNo).DisplayText.ToString).ToUpper())
                                            If Not C = "GOVERNMENT" And Not C = "NONRESDENT" And Not C = "OTHERVALUE" Then
                                                If Not IsValidPAN(UCase(UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, colNo).DisplayText))) Then
                                                    SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                                    AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid  PAN of lender 3", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                                End If
                                            End If
                                        Else
                                            SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                            AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid  PAN of lender 3", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                        End If
                                    ElseIf Val(A) < 3 And Not C = "" Then
                                        SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                        AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid  PAN of lender 3", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                    End If
                                End If
                            End If
                        Case 80
                            If AccYear > 2015 Then
                                SheetSalary.Cells(rowNo, colNo).FillColor = Color.White
                                If UCase(D) = "Y" Then
                                    ' The third lender's name is required when slot 3 has text and
                                    ' the count exceeds 2.
                                    If Not C = "" And Val(A) > 2 Then
                                        If UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, colNo).DisplayText) = "" Then
                                            SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                            AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid   Name of lender 3", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                        Else
                                            SheetSalary.Cells(rowNo, colNo).FillColor = Color.White
                                        End If
                                    End If
                                End If
                            End If
                        Case 81
                            C = ""
                            C = UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, colNo).DisplayText)
                            If AccYear > 2015 Then
                                SheetSalary.Cells(rowNo, colNo).FillColor = Color.White
                                If UCase(D) = "Y" Then
                                    ' Slot 4 is required only when the count exceeds 3 and is
                                    ' forbidden otherwise. For example, a count of 2 with a PAN
                                    ' typed here is red.
                                    If Val(A) > 3 Then
                                        If Not C = "" Then
                                            SheetSalary.Cells(rowNo, colNo).SetValue(Trim(SheetSalary.Cells(rowNo, colNo).DisplayText.ToString).ToUpper())
                                            If Not C = "GOVERNMENT" And Not C = "NONRESDENT" And Not C = "OTHERVALUE" Then
                                                If Not IsValidPAN(UCase(UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, colNo).DisplayText))) Then
                                                    SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                                    AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid  PAN of lender 4", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                                End If
                                            End If
                                        Else
                                            SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                            AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid  PAN of lender 4", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                        End If
                                    ElseIf Val(A) < 4 And Not C = "" Then
                                        SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                        AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid  PAN of lender 4", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                    End If
                                End If
                            End If
                        Case 82
                            If AccYear > 2015 Then
                                SheetSalary.Cells(rowNo, colNo).FillColor = Color.White
                                If UCase(D) = "Y" Then
                                    ' The fourth lender's name is required when slot 4 has text
                                    ' and the count exceeds 3.
                                    If Not C = "" And Val(A) > 3 Then
                                        If UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, colNo).DisplayText) = "" Then
                                            SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                            AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid   Name of lender 4", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                        Else
                                            SheetSalary.Cells(rowNo, colNo).FillColor = Color.White
                                        End If
                                    End If
                                End If
                            End If
                        Case 83
                            If AccYear > 2015 Then
                                D = ""
                                ' D switches again, now to the trustee-contribution flag, and all
                                ' of columns 84 to 90 read it. Unlike column 73, this flag is
                                ' uppercased before the test, so y and n pass.
                                D = UCase(UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, colNo).DisplayText))
                                If D = "" Then
                                    SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                    AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid   Whether contributions paid by the trustees", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                ElseIf Not D = "Y" And Not D = "N" Then
                                    SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                    AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid  Whether contributions paid by the trustees", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                Else
                                    SheetSalary.Cells(rowNo, colNo).FillColor = Color.White
                                End If
                                P = ""
                            End If
                        Case 84
                            P = ""
                            If AccYear > 2015 Then
                                P = UCase(UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, colNo).DisplayText))
                                ' Columns 84 to 89 share one rule. With a Y flag the cell must be
                                ' non-empty, and with any other flag it must be blank, so N in
                                ' column 83 with a fund name in 84 is red. Only presence is
                                ' tested, not content.
                                If UCase(D) = "Y" Then
                                    If P = "" Then
                                        SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                        AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid  Name of superannuation fund", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                    Else
                                        SheetSalary.Cells(rowNo, colNo).FillColor = Color.White
                                    End If
                                ElseIf Not P = "" Then
                                    SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                    AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid  Name of superannuation fund", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                Else
                                    SheetSalary.Cells(rowNo, colNo).FillColor = Color.White
                                End If
                            End If
                        Case 85
                            P = ""
                            If AccYear > 2015 Then
                                P = UCase(UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, colNo).DisplayText))
                                ' The start date follows the same presence rule, and no date
                                ' format is checked.
                                If UCase(D) = "Y" Then
                                    If P = "" Then
                                        SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                        AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid  Date from which the employee has contributed", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                    Else
                                        SheetSalary.Cells(rowNo, colNo).FillColor = Color.White

                                    End If
                                ElseIf Not P = "" Then
                                    SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                    AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid  Date from which the employee has contributed", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                Else
                                    SheetSalary.Cells(rowNo, colNo).FillColor = Color.White
                                End If
                            End If
                        Case 86
                            P = ""
                            If AccYear > 2015 Then
                                P = UCase(UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, colNo).DisplayText))
                                ' The end date follows the same rule. Column 86 is also read by
                                ' the column 90 total when the flag is Y.
                                If UCase(D) = "Y" Then
                                    If P = "" Then
                                        SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                        AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid  Date to which the employee has contributed", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                    Else
                                        SheetSalary.Cells(rowNo, colNo).FillColor = Color.White

                                    End If
                                ElseIf Not P = "" Then
                                    SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                    AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid  Date to which the employee has contributed", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                Else
                                    SheetSalary.Cells(rowNo, colNo).FillColor = Color.White
                                End If
                            End If
                        Case 87
                            P = ""
                            If AccYear > 2015 Then
                                P = UCase(UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, colNo).DisplayText))
                                ' The contribution amount only has to be present under Y, so
                                ' non-numeric text passes this check.
                                If UCase(D) = "Y" Then
                                    If P = "" Then
                                        SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                        AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid Contribution Amount", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                    Else
                                        SheetSalary.Cells(rowNo, colNo).FillColor = Color.White
                                    End If
                                ElseIf Not P = "" Then
                                    SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                    AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid Contribution Amount", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                Else
                                    SheetSalary.Cells(rowNo, colNo).FillColor = Color.White
                                End If
                            End If
                        Case 88
                            P = ""
                            If AccYear > 2015 Then
                                P = UCase(UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, colNo).DisplayText))
                                ' The contribution rate follows the same presence rule; its value
                                ' is not range-checked.
                                If UCase(D) = "Y" Then
                                    If P = "" Then
                                        SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                        AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid Contribution Rate", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                    Else
                                        SheetSalary.Cells(rowNo, colNo).FillColor = Color.White
                                    End If
                                ElseIf Not P = "" Then
                                    SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                    AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid Contribution Rate", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                Else
                                    SheetSalary.Cells(rowNo, colNo).FillColor = Color.White
                                End If
                            End If
                        Case 89
                            P = ""
                            If AccYear > 2015 Then
                                P = UCase(UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, colNo).DisplayText))
                                ' Column 89 follows the same presence rule, and its entered value
                                ' is also read by the column 60 total earlier in the row.
                                If UCase(D) = "Y" Then
                                    If P = "" Then
                                        SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                        AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid Contribution amount of tax deducted", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                    Else
                                        SheetSalary.Cells(rowNo, colNo).FillColor = Color.White
                                    End If
                                ElseIf Not P = "" Then
                                    SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                    AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid Contribution amount of tax deducted", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                Else
                                    SheetSalary.Cells(rowNo, colNo).FillColor = Color.White
                                End If
                            End If
                        Case 90
                            P = ""
                            If AccYear > 2015 Then
                                If UCase(D) = "Y" Then
                                    ' With a Y flag, column 90 is first overwritten with
                                    ' CalculateTotal over columns 25 and 86, and then the presence
                                    ' test runs on that result, so under Y it checks the computed
                                    ' text rather than the typed value. With any other flag the
                                    ' entered value is kept and must be blank.
                                    SheetSalary.Cells(rowNo, colNo).SetValue(CalculateTotal(rowNo, colNo, "25,86"))
                                End If
                                P = UCase(UtilityFunction.DBNullToStr(SheetSalary.Cells(rowNo, colNo).DisplayText))
                                If UCase(D) = "Y" Then
                                    If P = "" Then
                                        SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                        AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid Gross total income including contribution repaid", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                    Else
                                        SheetSalary.Cells(rowNo, colNo).FillColor = Color.White
                                    End If
                                ElseIf Not P = "" Then
                                    SheetSalary.Cells(rowNo, colNo).FillColor = Color.Red
                                    AddErrorInList("SalaryDetailsNew", rowNo + 1, SheetSalary.Cells(rowNo, colNo).DisplayText.ToString, "Invalid Gross total income including contribution repaid", SheetSalary.Cells(rowNo, colNo).GetReferenceA1.ToString, "0")
                                Else
                                    SheetSalary.Cells(rowNo, colNo).FillColor = Color.White
                                End If
                            End If
                    End Select
                Next
                ' The counter rises only after all 91 columns of the row are done. A row that
                ' throws part way is not counted, and neither is the blank row that ends the scan.
                iDeducteeInfo += 1
            Next

            ' On normal completion, the checked rows are those from index 2 up to the first blank
            ' row or RowCount, whichever comes first.
            FinishWaiting()
            CreateLog("verifySalary Checking.. End", "Excel 24Q", "verifySalaryNew24Q")
        Catch ex As Exception
            ' An exception leaves all later rows and columns unchecked. Colours, rewrites and
            ' error entries already made for earlier cells stay in place; the handler only closes
            ' the indicator, logs the exception and shows its message.
            FinishWaiting()
            CreateLog(ex, Me.Name, "verifySalaryNew_2018")
            MsgBox(ex.Message.ToString)
        End Try
    End Sub
#End Region


End Class
