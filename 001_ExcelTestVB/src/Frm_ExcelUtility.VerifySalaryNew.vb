' Validates and recalculates the "Salary Details New" worksheet of a DevExpress spreadsheet
' control, one employee row at a time, for rows whose column BH status is exactly "Add". Each cell
' in columns 0 to 58 is handled by its column index: checked cells that fail are painted red and
' reported through AddErrorInList, and total columns are overwritten from earlier columns through
' CalculateTotal and CalculateSubstract. Columns are visited in ascending order, so a later column
' can rely on earlier ones in the same row having been rewritten already. Y/N answers, counts and
' PAN texts are carried forward in local variables to decide which later columns are required. The
' accounting year read from the deductor sheet changes limits and turns whole groups of checks on
' or off, and all writes are batched between BeginUpdate and EndUpdate with a wait indicator and
' log entries around the run.
Imports DevExpress.Spreadsheet

Partial Public Class Frm_ExcelUtility
    Inherits Form

    ''' <summary>
    ''' Needs sheetDeductor to be set, with a display text of at least four characters in row index
    ''' 30, column index 1, and needs the workbook to hold a worksheet named "Salary Details New".
    ''' It returns nothing. Its results are red fills and error entries added through
    ''' AddErrorInList, rewritten total cells, and the fields AccYear, SheetSalary, iDeducteeInfo,
    ''' dlTotalNoDeductee and isSalaryC4. Errors inside the Try are shown in a message box and are
    ''' not passed on, so a caller cannot tell from the call alone whether the run finished.
    ''' </summary>
    Public Sub verifySalaryNew()
        ' i and j are the zero-based row and column indices passed to Cells.Item. PrevValue
        ' carries a Y/N answer from one column to the later columns that depend on it. tmpHrate
        ' carries the last PAN text read, which decides whether the name column after it is
        ' required. HsgLoantagAuth holds the declared count of landlords or lenders. strgetEmpcat
        ' holds the upper-cased text of the cell being checked. sIncome and vNetSalary are scratch
        ' values for the subtractions in cases 12, 24 and 25.
        Dim i As Double, j As Double, PrevValue As String = "", tmpHrate As String = "", strgetEmpcat As String = "", HsgLoantagAuth As Integer = 0, sIncome As Double = 0.0, vNetSalary As Double = 0.0
        ' Counts rows visited in this run. It starts at zero so the progress message below reports
        ' rows done, not rows carried over from an earlier call.
        iDeducteeInfo = 0

        ' Takes the first four characters of the deductor sheet's row 31, column B display text as
        ' the year. For example, "2016-17" gives "2016". The year is then compared with 2013 and
        ' 2015 to choose limits and enable checks. Substring throws if the text is shorter than
        ' four characters. This line runs before the Try, so such an error reaches the caller
        ' without the message box, the wait indicator or the start log entry.
        AccYear = sheetDeductor.Cells.Item(30, 1).DisplayText.ToString.Substring(0, 4)
        ' bUpdateBegun records whether BeginUpdate has run. The Catch block uses it to call
        ' EndUpdate once, and only if BeginUpdate happened.
        Dim workbook As IWorkbook, sGetEmployment As String, bUpdateBegun As Boolean = False

        workbook = SpreadsheetControl1.Document
        ' SheetSalary is assigned here, before the loop starts. The helpers called below receive
        ' only row and column indices, not a worksheet, so this field holds the worksheet the
        ' validation works on.
        SheetSalary = workbook.Worksheets("Salary Details New")
        ' BottomRowIndex is the zero-based index of the last used row. For example, if the used
        ' range ends at row index 10 (sheet row 11), dblLastRow is 9, and the loop below runs i
        ' from 2 to 11.
        Dim dblLastRow As Integer = SheetSalary.GetDataRange.BottomRowIndex - 1
        Try
            ' Writes the start entry to the log. The matching end entry is written only when the
            ' loop completes without an exception.
            CreateLog("ValidateSalary Checking.. start", "Excel 24Q", "ValidateSalary")
            StartWaiting("")
            ' BeginUpdate batches the many fill-colour and value changes made below so the control
            ' is not refreshed after each one. Every path out of the Try must reach a matching
            ' EndUpdate, which the flag on the next line makes possible.
            workbook.BeginUpdate()
            bUpdateBegun = True
            ' Data starts at row index 2 (sheet row 3), so the first two rows are never read. The
            ' upper bound dblLastRow + 2 equals BottomRowIndex + 1, one row past the used range.
            ' That row is blank, so the test below normally ends the loop there.
            For i = 2 To dblLastRow + 2
                ' The loop stops at the first row where both column A and column D are blank after
                ' trimming, even if filled rows follow further down. A row with only one of the
                ' two filled is still processed.
                If Trim(SheetSalary.Cells.Item(i, 0).DisplayText.ToString()) = "" And Trim(SheetSalary.Cells.Item(i, 3).DisplayText.ToString()) = "" Then
                    Exit For
                End If
                ' dlTotalNoDeductee is assigned only while it is zero. On the first row, i - 2 is
                ' 0, so the field stays zero. On the next row it becomes 1 and is not changed
                ' again during this run.
                If dlTotalNoDeductee = 0 Then
                    dlTotalNoDeductee = i - 2
                End If
                ' Column index 59 (column BH) holds the row's status. Only this value decides
                ' whether the row is validated in the inner loop.
                sGetEmployment = SheetSalary.Cells.Item(i, 59).DisplayText.ToString()
                ' The message shows the last data row index and the number of rows already
                ' finished. The count starts from zero, so the first row reports "Current Row
                ' Is:0".
                StartWaiting("Total Salary Details Row Is:" & dblLastRow & " Current Row Is:" & iDeducteeInfo)
                ' isSalaryC4 only ever turns on here, never off. Once any row has "Add" or
                ' "Delete" as its status (trimmed and case-insensitive), it stays True for the
                ' rest of the run and after it.
                If isSalaryC4 = False Then
                    If UCase(Trim(sGetEmployment)) = UCase("Delete") Or UCase(Trim(sGetEmployment)) = UCase("Add") Then
                        isSalaryC4 = True
                    End If
                End If
                ' j walks columns 0 to 60 in order, and the order matters. Column 8 is rewritten
                ' before column 12 reads it, and columns 29, 31, 41 and 51 set PrevValue before
                ' the columns that depend on it. Columns 59 and 60 match no Case, and columns 11
                ' and 13 have empty cases, so nothing is done for them.
                For j = 0 To 60
                    ' The test is exact and case-sensitive and does not trim. A status of "add" or
                    ' " Add" still sets isSalaryC4 above, but the row is skipped here, so no
                    ' checks or recalculations run and any red fills from earlier runs stay as
                    ' they are.
                    If sGetEmployment = "Add" Then
                        Select Case j
                            Case 0
                                ' Clearing a red fill before re-checking lets a cell that is now
                                ' valid lose the mark left by an earlier run. The test compares
                                ' the KnownColor name, so only a fill equal to the named Red is
                                ' reset, and other fill colours are left as they are.
                                If SheetSalary.Cells.Item(i, j).FillColor.ToKnownColor().ToString().ToUpper = "RED" Then
                                    SheetSalary.Cells.Item(i, j).FillColor = Color.White
                                End If
                                ' Unlike the row-end test above, this value is not trimmed, so a
                                ' cell containing only spaces counts as filled.
                                If DBNullToStr(SheetSalary.Cells.Item(i, j).DisplayText) = "" Then
                                    SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                    ' i + 1 turns the zero-based index into the sheet's row
                                    ' number, and GetReferenceA1 gives the cell address. For
                                    ' example, i = 4 and j = 0 report row 5 at "A5". Every error
                                    ' entry in this method uses the sheet name "Salary Details
                                    ' New" and "0" as its last argument.
                                    AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid Employee Serial No .", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                End If
                            Case 1

                                ' The text is upper-cased before IsValidPAN sees it, so the letter
                                ' case typed in the cell does not change the result. A valid PAN
                                ' does not clear an earlier red fill here, because there is no
                                ' reset step as in column 0.
                                If IsValidPAN(UCase(DBNullToStr(SheetSalary.Cells.Item(i, j).DisplayText))) = False Then
                                    SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                    AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid PAN", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                End If
                                ' CheckHigherRatePan runs for every "Add" row, whether the PAN
                                ' passed or failed the check above.
                                CheckHigherRatePan(i, j)

                            Case 2
                                ' The cell's own value is replaced by what xplaceName returns for
                                ' its text. This happens on every run, with no error entry.
                                SheetSalary.Cells.Item(i, j).SetValue(xplaceName(DBNullToStr(SheetSalary.Cells.Item(i, j).DisplayText)))
                            Case 3
                                ' A blank category fails this test only; the next test skips a
                                ' blank, so it produces one error entry.
                                If DBNullToStr(SheetSalary.Cells.Item(i, j).DisplayText) = "" Then
                                    SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                    AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid Employee Category", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                End If
                                ' Only the exact upper-case letters W, S, O and G pass. For
                                ' example, "w" or "S " is reported as an invalid category.
                                If DBNullToStr(SheetSalary.Cells.Item(i, j).DisplayText) <> "" And Not (DBNullToStr(SheetSalary.Cells.Item(i, j).DisplayText) = "W" Or DBNullToStr(SheetSalary.Cells.Item(i, j).DisplayText) = "S" Or DBNullToStr(SheetSalary.Cells.Item(i, j).DisplayText) = "O" Or DBNullToStr(SheetSalary.Cells.Item(i, j).DisplayText) = "G") Then
                                    SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                    AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid Employee Category", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                End If

                            Case 4, 5
                                ' A blank date and a date that fails IsValidDate produce the same
                                ' message, so the error list does not tell the two cases apart.
                                If DBNullToStr(SheetSalary.Cells.Item(i, j).DisplayText) = "" Then
                                    SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                    AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid Date on which amount paid / credited", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                ElseIf IsValidDate(DBNullToStr(SheetSalary.Cells.Item(i, j).DisplayText)) = False Then
                                    SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                    AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid Date on which amount paid / credited", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                End If

                            Case 6, 7, 9, 10
                                ' These columns are only checked by CheckAmountSalary. Their
                                ' values are read later by the totals in columns 8 and 12.
                                CheckAmountSalary(i, j)

                            Case 8
                                ' Column 8 is checked with CheckAmount (not CheckAmountSalary) on
                                ' the value the user entered. The cell is then overwritten with
                                ' the total of columns 6 and 7, so the entered figure is
                                ' discarded.
                                CheckAmount(i, j)
                                SheetSalary.Cells.Item(i, j).SetValue(CalculateTotal(i, j, "6,7"))

                            Case 11

                            Case 12
                                ' Column 12 is checked, then overwritten with column 8 minus the
                                ' total of columns 9 and 10. Column 8's display text already holds
                                ' the new total written in case 8. For example, column 8 = 500000,
                                ' column 9 = 40000 and column 10 = 10000 gives 450000.
                                CheckAmountSalary(i, j)
                                vNetSalary = 0.0
                                sIncome = 0.0
                                vNetSalary = CalculateTotal(i, j, "9,10")
                                ' sIncome comes from column 8's display text through
                                ' DBNullTodouble, while vNetSalary comes from CalculateTotal over
                                ' the listed columns.
                                sIncome = DBNullTodouble(SheetSalary.Cells.Item(i, 8).DisplayText)
                                SheetSalary.Cells.Item(i, j).SetValue(sIncome - vNetSalary)
                            Case 13

                            Case 14
                                CheckAmountSalary(i, j)
                                ' Column 14 becomes the total of column 12, just written in case
                                ' 12, and column 13, which is not validated itself.
                                SheetSalary.Cells.Item(i, j).SetValue(CalculateTotal(i, j, "12,13"))
                            Case 15
                                CheckAmountSalary(i, j)
                                ' The upper limit depends on the year: 150000 when AccYear is
                                ' above 2013, otherwise 100000. An amount exactly equal to the
                                ' limit passes. For example, 150000 passes for 2014 and 150001
                                ' fails, while 120000 fails for 2013. The two branches report
                                ' different messages.
                                If AccYear > 2013 Then
                                    If Val(DBNullToStr(SheetSalary.Cells.Item(i, j).DisplayText)) > 150000 Then
                                        SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                        AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid Deduction in 80C", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                    End If
                                Else
                                    If Val(DBNullToStr(SheetSalary.Cells.Item(i, j).DisplayText)) > 100000 Then
                                        SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                        AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid Gross Deduction in 80C", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                    End If
                                End If

                            Case 16
                                ' Column 16 first passes through CheckAmountSalary, then through
                                ' its own ceiling. Column 17 has only the general amount check.
                                CheckAmountSalary(i, j)
                                ' As with the 80C limits above, an amount equal to 25000 passes.
                                If Val(DBNullToStr(SheetSalary.Cells.Item(i, j).DisplayText)) > 25000 Then
                                    SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                    AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid Deduction 80CCG", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                End If
                            Case 17
                                CheckAmountSalary(i, j)
                            Case 18
                                CheckAmountSalary(i, j)
                                ' Column 18 is overwritten with the total of columns 15, 16 and
                                ' 17. All three have been checked earlier in this row, but the
                                ' checks do not change their values.
                                SheetSalary.Cells.Item(i, j).SetValue(CalculateTotal(i, j, "15,16,17"))
                            Case 19
                                CheckAmountSalary(i, j)
                                ' Column 19 is rewritten from columns 14 and 18 through
                                ' CalculateSubstract. Both columns already hold this row's
                                ' recalculated totals.
                                SheetSalary.Cells.Item(i, j).SetValue(CalculateSubstract(i, j, "14,18"))
                            Case 20, 21, 22, 23
                                CheckAmountSalary(i, j)
                            Case 24
                                ' Column 24 becomes the total of columns 20, 21 and 22 minus
                                ' column 23. Column 23 is read through Val, which gives 0 for a
                                ' blank cell. For example, 300000 + 0 + 0 - 50000 gives 250000.
                                CheckAmountSalary(i, j)
                                vNetSalary = 0.0
                                sIncome = 0.0
                                vNetSalary = CalculateTotal(i, j, "20,21,22")
                                sIncome = Val(DBNullToStr(SheetSalary.Cells.Item(i, 23).DisplayText))
                                SheetSalary.Cells.Item(i, j).SetValue(vNetSalary - sIncome)
                            Case 25
                                ' Column 25 is capped at column 24's new value, but only when that
                                ' value is positive. For example, column 24 = 250000 and column 25
                                ' = 260000 sets column 25 to 250000. When column 24 is zero or
                                ' negative, column 25 is left as entered.
                                CheckAmountSalary(i, j)
                                sIncome = 0.0
                                sIncome = Val(DBNullToStr(SheetSalary.Cells.Item(i, 24).DisplayText))
                                If sIncome > 0 Then
                                    If Val(DBNullToStr(SheetSalary.Cells.Item(i, j).DisplayText)) > sIncome Then
                                        SheetSalary.Cells.Item(i, j).SetValue(sIncome)
                                    End If
                                End If
                            Case 26
                                CheckAmountSalary(i, j)
                            Case 27
                                If SheetSalary.Cells.Item(i, j).DisplayText = "ABCDE1234F" Then
                                    vNetSalary = 0.0

                                End If
                                ' Column 27 is then set to the total of columns 25, 26 and 57.
                                ' Column 57 is read here before case 57 below has normalised it
                                ' for this row, so its value as it stands in the sheet is used.
                                CheckAmountSalary(i, j)
                                vNetSalary = 0.0
                                vNetSalary = CalculateTotal(i, j, "25,26,57")
                                SheetSalary.Cells.Item(i, j).SetValue(vNetSalary)
                            Case 28
                                CheckAmountSalary(i, j)
                                ' Column 28 is rewritten from column 24 and the new column 27
                                ' through CalculateSubstract.
                                SheetSalary.Cells.Item(i, j).SetValue(CalculateSubstract(i, j, "24,27"))
                            Case 29
                                ' PrevValue is taken from column 29 whatever the year. For 2015
                                ' and earlier no check is made, and nothing after this case
                                ' depends on the value in those years.
                                PrevValue = SheetSalary.Cells.Item(i, j).DisplayText
                                If AccYear > 2015 Then
                                    ' The answer is upper-cased before comparison, so "y" and "n"
                                    ' pass. Any other text, including blank, is marked red.
                                    If (UCase(PrevValue) = "Y" Or UCase(PrevValue) = "N") Then
                                        If SheetSalary.Cells.Item(i, j).FillColor.ToKnownColor().ToString().ToUpper = "RED" Then
                                            SheetSalary.Cells.Item(i, j).FillColor = Color.White
                                        End If
                                    Else
                                        SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                        AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid Whether tax deducted at higher rate", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                    End If
                                End If
                            Case 30
                                CheckAmountSalary(i, j)
                            Case 31
                                ' PrevValue is overwritten with column 31's answer. From here,
                                ' cases 32 to 40 require the landlord details only when this
                                ' answer is Y.
                                PrevValue = SheetSalary.Cells.Item(i, j).DisplayText
                                If AccYear > 2015 Then
                                    If (UCase(PrevValue) = "Y" Or UCase(PrevValue) = "N") Then
                                        If SheetSalary.Cells.Item(i, j).FillColor.ToKnownColor().ToString().ToUpper = "RED" Then
                                            SheetSalary.Cells.Item(i, j).FillColor = Color.White
                                        End If
                                    Else
                                        SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                        AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid Whether aggregate rent payment exceeds Rs. 1 lakh ", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                    End If
                                End If
                            Case 32
                                'total no of pan of landlord
                                HsgLoantagAuth = Val(SheetSalary.Cells.Item(i, j).DisplayText)
                                If AccYear > 2015 Then
                                    If UCase(PrevValue) = "Y" Then
                                        ' With a Y answer the count must be from 1 to 4. For
                                        ' example, 0 or 5 is marked red. With any other answer the
                                        ' column is not checked, and an earlier red fill is not
                                        ' cleared.
                                        If Val(HsgLoantagAuth) > 0 And Val(HsgLoantagAuth) < 5 Then
                                            If SheetSalary.Cells.Item(i, j).FillColor.ToKnownColor().ToString().ToUpper = "RED" Then
                                                SheetSalary.Cells.Item(i, j).FillColor = Color.White
                                            End If
                                        Else
                                            SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                            AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid Total No. of PAN of the landlord ", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                        End If
                                    End If
                                End If

                            Case 33
                                ' tmpHrate keeps column 33's text as written, without
                                ' upper-casing, so the special values below must match exactly.
                                ' Case 34 reads it to decide whether a name is required.
                                tmpHrate = DBNullToStr(SheetSalary.Cells.Item(i, j).DisplayText)
                                If AccYear > 2015 Then
                                    If (UCase(PrevValue) = "Y" And HsgLoantagAuth > 0) Then
                                        ' For landlord 1, the three placeholder texts are rejected
                                        ' outright and a blank is also an error. Any other
                                        ' non-blank text clears an earlier red fill before the PAN
                                        ' check below.
                                        If (tmpHrate = "PANNOTAVBL") Or (tmpHrate = "PANINVALID") Or (tmpHrate = "PANAPPLIED") Then
                                            SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                            AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid Total No. of PAN of the landlord ", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                        ElseIf tmpHrate <> "" Then
                                            If SheetSalary.Cells.Item(i, j).FillColor.ToKnownColor().ToString().ToUpper = "RED" Then
                                                SheetSalary.Cells.Item(i, j).FillColor = Color.White
                                            End If
                                        Else
                                            SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                            AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid Total No. of PAN of the landlord ", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                        End If

                                        ' GOVERNMENT, NONRESDENT and OTHERVALUE skip the PAN
                                        ' format check. Any other non-blank text, including the
                                        ' three placeholders rejected above, still goes to
                                        ' IsValidPAN, so one cell can add two error entries.
                                        If (tmpHrate <> "") And (tmpHrate <> "GOVERNMENT") And (tmpHrate <> "NONRESDENT") And (tmpHrate <> "OTHERVALUE") Then
                                            If IsValidPAN(UCase(DBNullToStr(SheetSalary.Cells.Item(i, j).DisplayText))) = False Then
                                                SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                                AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid PAN", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                            End If
                                        End If
                                    End If
                                End If
                            Case 34
                                If AccYear > 2015 Then
                                    ' The name of landlord 1 is required only when the answer is Y
                                    ' and column 33 holds any text. A blank PAN cell therefore
                                    ' leaves the name unchecked.
                                    If (UCase(PrevValue) = "Y" And tmpHrate <> "") Then
                                        If DBNullToStr(SheetSalary.Cells.Item(i, j).DisplayText) = "" Then
                                            SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                            AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid  Name of Landlord 1", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                        Else
                                            If SheetSalary.Cells.Item(i, j).FillColor.ToKnownColor().ToString().ToUpper = "RED" Then
                                                SheetSalary.Cells.Item(i, j).FillColor = Color.White
                                            End If
                                        End If
                                    End If
                                End If

                            Case 35
                                tmpHrate = ""
                                ' tmpHrate now holds landlord 2's PAN text, replacing landlord
                                ' 1's. Case 36 reads it.
                                tmpHrate = DBNullToStr(SheetSalary.Cells.Item(i, j).DisplayText)
                                If AccYear > 2015 Then
                                    If (UCase(PrevValue) = "Y") Then
                                        ' Landlord 2's PAN is required only when the declared
                                        ' count is at least 2. The outer Not test always holds for
                                        ' a blank cell, so a blank is reported while a placeholder
                                        ' text is not. For example, count 2 with a blank cell adds
                                        ' an error.
                                        If HsgLoantagAuth > 1 Then
                                            If Not (tmpHrate = "PANNOTAVBL" Or tmpHrate = "PANINVALID" Or tmpHrate = "PANAPPLIED") Then
                                                If tmpHrate = "" Then
                                                    SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                                    AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid  PAN of Landlord 2", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                                End If
                                            End If

                                            If (tmpHrate <> "") And (tmpHrate <> "GOVERNMENT") And (tmpHrate <> "NONRESDENT") And (tmpHrate <> "OTHERVALUE") Then
                                                If IsValidPAN(UCase(DBNullToStr(SheetSalary.Cells.Item(i, j).DisplayText))) = False Then
                                                    SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                                    AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid PAN", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                                End If
                                            End If
                                        ElseIf HsgLoantagAuth < 2 And tmpHrate <> "" Then
                                            ' A PAN entered for landlord 2 when the count is 0 or
                                            ' 1 is reported as an error. For example, count 1 with
                                            ' any text in this cell is marked red.
                                            SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                            AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid  PAN of Landlord 2", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                        End If
                                    End If
                                End If

                            Case 36
                                If AccYear > 2015 Then
                                    If (UCase(PrevValue) = "Y" And tmpHrate <> "") Then
                                        If DBNullToStr(SheetSalary.Cells.Item(i, j).DisplayText) = "" Then
                                            SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                            AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid  Name of Landlord 2", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                        Else
                                            ' Unlike the other name columns, a filled name here
                                            ' always gets a white fill, replacing any fill colour,
                                            ' not only red.
                                            SheetSalary.Cells.Item(i, j).FillColor = Color.White
                                        End If
                                    End If
                                End If

                            Case 37
                                tmpHrate = ""
                                tmpHrate = DBNullToStr(SheetSalary.Cells.Item(i, j).DisplayText)
                                If AccYear > 2015 Then
                                    If (UCase(PrevValue) = "Y") Then
                                        ' Landlord 3 follows the landlord 2 rules with thresholds
                                        ' moved by one: the cell is required when the count is
                                        ' above 2 and must be empty when the count is below 3.
                                        If HsgLoantagAuth > 2 Then
                                            If Not (tmpHrate = "PANNOTAVBL" Or tmpHrate = "PANINVALID" Or tmpHrate = "PANAPPLIED") Then
                                                If tmpHrate = "" Then
                                                    SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                                    AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid  PAN of Landlord 3", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                                End If
                                            End If
                                            If (tmpHrate <> "") And (tmpHrate <> "GOVERNMENT") And (tmpHrate <> "NONRESDENT") And (tmpHrate <> "OTHERVALUE") Then
                                                If IsValidPAN(UCase(DBNullToStr(SheetSalary.Cells.Item(i, j).DisplayText))) = False Then
                                                    SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                                    AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid PAN", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                                End If
                                            End If
                                        ElseIf HsgLoantagAuth < 3 And tmpHrate <> "" Then
                                            SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                            AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid  PAN of Landlord 3", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                        End If
                                    End If
                                End If
                            Case 38
                                If AccYear > 2015 Then
                                    ' The name of landlord 3 is required only when its PAN cell,
                                    ' now held in tmpHrate, is filled.
                                    If (UCase(PrevValue) = "Y" And tmpHrate <> "") Then

                                        If DBNullToStr(SheetSalary.Cells.Item(i, j).DisplayText) = "" Then
                                            SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                            AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid  Name of Landlord 3", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                        Else
                                            If SheetSalary.Cells.Item(i, j).FillColor.ToKnownColor().ToString().ToUpper = "RED" Then
                                                SheetSalary.Cells.Item(i, j).FillColor = Color.White
                                            End If
                                        End If


                                    End If
                                End If

                            Case 39
                                tmpHrate = ""
                                tmpHrate = DBNullToStr(SheetSalary.Cells.Item(i, j).DisplayText)
                                If AccYear > 2015 Then
                                    If (UCase(PrevValue) = "Y") Then
                                        ' Landlord 4 is required only when the count is above 3,
                                        ' which with the 1-to-4 range means exactly 4. With a
                                        ' count of 3 or less, any text here is an error.
                                        If HsgLoantagAuth > 3 Then
                                            If Not (tmpHrate = "PANNOTAVBL" Or tmpHrate = "PANINVALID" Or tmpHrate = "PANAPPLIED") Then
                                                If tmpHrate = "" Then
                                                    SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                                    AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid  PAN of Landlord 4", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                                End If
                                            End If
                                            If (tmpHrate <> "") And (tmpHrate <> "GOVERNMENT") And (tmpHrate <> "NONRESDENT") And (tmpHrate <> "OTHERVALUE") Then
                                                If IsValidPAN(UCase(DBNullToStr(SheetSalary.Cells.Item(i, j).DisplayText))) = False Then
                                                    SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                                    AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid PAN", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                                End If
                                            End If
                                        ElseIf HsgLoantagAuth < 4 And tmpHrate <> "" Then
                                            SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                            AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid  PAN of Landlord 4", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                        End If
                                    End If
                                End If

                            Case 40
                                If AccYear > 2015 Then
                                    ' The name of landlord 4 depends on tmpHrate from case 39, in
                                    ' the same way as the earlier landlord names.
                                    If (UCase(PrevValue) = "Y" And tmpHrate <> "") Then

                                        If DBNullToStr(SheetSalary.Cells.Item(i, j).DisplayText) = "" Then
                                            SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                            AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid  Name of Landlord 4", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                        Else
                                            If SheetSalary.Cells.Item(i, j).FillColor.ToKnownColor().ToString().ToUpper = "RED" Then
                                                SheetSalary.Cells.Item(i, j).FillColor = Color.White
                                            End If
                                        End If


                                    End If
                                End If
                            Case 41
                                ' Interest  paid  under house property
                                If AccYear > 2015 Then
                                    ' PrevValue switches to column 41's answer, which now controls
                                    ' lender cases 42 to 50. This answer is not upper-cased, so
                                    ' only "Y" and "N" pass and "y" is marked red, unlike columns
                                    ' 29 and 31. For 2015 and earlier, PrevValue keeps column 31's
                                    ' answer, but every later check is gated on the year too.
                                    PrevValue = ""
                                    PrevValue = DBNullToStr(SheetSalary.Cells.Item(i, j).DisplayText)
                                    If PrevValue = "" Then
                                        SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                        AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid  Interest paid  to the lender under the head 'Income from house property'", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                    ElseIf PrevValue <> "Y" And PrevValue <> "N" Then
                                        SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                        AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid  Interest paid  to the lender under the head 'Income from house property'", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                    Else
                                        If SheetSalary.Cells.Item(i, j).FillColor.ToKnownColor().ToString().ToUpper = "RED" Then
                                            SheetSalary.Cells.Item(i, j).FillColor = Color.White
                                        End If
                                    End If
                                    ' Clears strgetEmpcat before cases 52 to 58 assign it again.
                                    strgetEmpcat = ""
                                End If

                                'Total  No of Lender
                            Case 42
                                ' The lender count replaces the landlord count in HsgLoantagAuth.
                                ' It is converted and range-checked in the same way as column 32.
                                HsgLoantagAuth = Val(DBNullToStr(SheetSalary.Cells.Item(i, j).DisplayText))
                                If AccYear > 2015 Then
                                    If UCase(PrevValue) = "Y" Then
                                        If Val(HsgLoantagAuth) > 0 And Val(HsgLoantagAuth) < 5 Then
                                            If SheetSalary.Cells.Item(i, j).FillColor.ToKnownColor().ToString().ToUpper = "RED" Then
                                                SheetSalary.Cells.Item(i, j).FillColor = Color.White
                                            End If
                                        Else
                                            SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                            AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid  Total No. of PAN of the lender", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                        End If
                                    End If
                                End If
                            Case 43
                                ' PAN of lender 1
                                tmpHrate = ""
                                tmpHrate = DBNullToStr(SheetSalary.Cells.Item(i, j).DisplayText)
                                If AccYear > 2015 Then
                                    ' For lender 1 a blank PAN is an error, but the three
                                    ' placeholder texts are not rejected by name as they were for
                                    ' landlord 1. They reach IsValidPAN like any other text, and
                                    ' only the three special values skip that check.
                                    If (UCase(PrevValue) = "Y" And HsgLoantagAuth > 0) Then
                                        If (tmpHrate <> "") Then

                                            If (tmpHrate <> "GOVERNMENT") And (tmpHrate <> "NONRESDENT") And (tmpHrate <> "OTHERVALUE") Then
                                                If IsValidPAN(UCase(DBNullToStr(SheetSalary.Cells.Item(i, j).DisplayText))) = False Then
                                                    SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                                    AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid  PAN of lender 2", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                                End If
                                            End If
                                        Else
                                            SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                            AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid  PAN of lender 2", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                        End If
                                    End If
                                End If
                            Case 44
                                ' name of lender  1
                                If AccYear > 2015 Then
                                    ' The name of lender 1 is required when the answer is Y and
                                    ' column 43 is filled. tmpHrate holds column 43's text at this
                                    ' point.
                                    If (UCase(PrevValue) = "Y" And tmpHrate <> "") Then
                                        If DBNullToStr(SheetSalary.Cells.Item(i, j).DisplayText) = "" Then
                                            SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                            AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid   Name of lender 1", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                        Else
                                            If SheetSalary.Cells.Item(i, j).FillColor.ToKnownColor().ToString().ToUpper = "RED" Then
                                                SheetSalary.Cells.Item(i, j).FillColor = Color.White
                                            End If

                                        End If
                                    End If
                                End If

                            Case 45
                                ' PAN of  lender 2
                                tmpHrate = ""
                                tmpHrate = DBNullToStr(SheetSalary.Cells.Item(i, j).DisplayText)
                                If AccYear > 2015 Then
                                    If (UCase(PrevValue) = "Y") Then
                                        ' Lender 2's PAN is required when the count is above 1. A
                                        ' blank then is an error, and a filled cell is checked
                                        ' unless it is one of the three special values.
                                        If HsgLoantagAuth > 1 Then
                                            If (tmpHrate <> "") Then
                                                If (tmpHrate <> "GOVERNMENT") And (tmpHrate <> "NONRESDENT") And (tmpHrate <> "OTHERVALUE") Then
                                                    If IsValidPAN(UCase(DBNullToStr(SheetSalary.Cells.Item(i, j).DisplayText))) = False Then
                                                        SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                                        AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid  PAN of lender 2", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                                    End If
                                                End If
                                            Else
                                                SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                                AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid  PAN of lender 2", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                            End If
                                        ElseIf HsgLoantagAuth < 2 And tmpHrate <> "" Then
                                            ' A lender 2 PAN entered when the count is 0 or 1 is
                                            ' an error.
                                            SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                            AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid  PAN of lender 2", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                        End If
                                    End If
                                End If


                            Case 46
                                If AccYear > 2015 Then
                                    If (UCase(PrevValue) = "Y" And tmpHrate <> "") Then
                                        If DBNullToStr(SheetSalary.Cells.Item(i, j).DisplayText) = "" Then
                                            SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                            AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid   Name of lender 2", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                        Else
                                            If SheetSalary.Cells.Item(i, j).FillColor.ToKnownColor().ToString().ToUpper = "RED" Then
                                                SheetSalary.Cells.Item(i, j).FillColor = Color.White
                                            End If

                                        End If
                                    End If
                                End If

                            Case 47
                                tmpHrate = ""
                                tmpHrate = DBNullToStr(SheetSalary.Cells.Item(i, j).DisplayText)
                                If AccYear > 2015 Then
                                    If (UCase(PrevValue) = "Y") Then
                                        ' Lender 3 follows the same rules with thresholds 2 and 3.
                                        ' Case 48 then requires a name only when this cell is
                                        ' filled.
                                        If HsgLoantagAuth > 2 Then
                                            If (tmpHrate <> "") Then
                                                If (tmpHrate <> "GOVERNMENT") And (tmpHrate <> "NONRESDENT") And (tmpHrate <> "OTHERVALUE") Then
                                                    If IsValidPAN(UCase(DBNullToStr(SheetSalary.Cells.Item(i, j).DisplayText))) = False Then
                                                        SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                                        AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid  PAN of lender 3", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                                    End If
                                                End If
                                            Else
                                                SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                                AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid  PAN of lender 3", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                            End If
                                        ElseIf HsgLoantagAuth < 3 And tmpHrate <> "" Then
                                            SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                            AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid  PAN of lender 3", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                        End If
                                    End If
                                End If
                            Case 48
                                If AccYear > 2015 Then
                                    If (UCase(PrevValue) = "Y" And tmpHrate <> "") Then
                                        If DBNullToStr(SheetSalary.Cells.Item(i, j).DisplayText) = "" Then
                                            SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                            AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid   Name of lender 3", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                        Else
                                            If SheetSalary.Cells.Item(i, j).FillColor.ToKnownColor().ToString().ToUpper = "RED" Then
                                                SheetSalary.Cells.Item(i, j).FillColor = Color.White
                                            End If
                                        End If
                                    End If
                                End If
                            Case 49
                                tmpHrate = ""
                                tmpHrate = DBNullToStr(SheetSalary.Cells.Item(i, j).DisplayText)
                                If AccYear > 2015 Then
                                    If (UCase(PrevValue) = "Y") Then
                                        ' Lender 4 is required only when the count is 4. With any
                                        ' lower count, text here is an error.
                                        If HsgLoantagAuth > 3 Then
                                            If (tmpHrate <> "") Then
                                                If (tmpHrate <> "GOVERNMENT") And (tmpHrate <> "NONRESDENT") And (tmpHrate <> "OTHERVALUE") Then
                                                    If IsValidPAN(UCase(DBNullToStr(SheetSalary.Cells.Item(i, j).DisplayText))) = False Then
                                                        SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                                        AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid  PAN of lender 4", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                                    End If
                                                End If
                                            Else
                                                SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                                AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid  PAN of lender 4", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                            End If
                                        ElseIf HsgLoantagAuth < 4 And tmpHrate <> "" Then
                                            SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                            AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid  PAN of lender 4", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                        End If
                                    End If
                                End If
                            Case 50
                                If AccYear > 2015 Then
                                    If (UCase(PrevValue) = "Y" And tmpHrate <> "") Then
                                        If DBNullToStr(SheetSalary.Cells.Item(i, j).DisplayText) = "" Then
                                            SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                            AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid   Name of lender 4", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                        Else
                                            If SheetSalary.Cells.Item(i, j).FillColor.ToKnownColor().ToString().ToUpper = "RED" Then
                                                SheetSalary.Cells.Item(i, j).FillColor = Color.White
                                            End If

                                        End If
                                    End If
                                End If
                            Case 51
                                If AccYear > 2015 Then
                                    PrevValue = ""
                                    ' PrevValue now holds column 51's answer, upper-cased so "y"
                                    ' passes. It controls cases 52 to 58.
                                    PrevValue = UCase(DBNullToStr(SheetSalary.Cells.Item(i, j).DisplayText))
                                    If PrevValue = "" Then
                                        SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                        AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid   Whether contributions paid by the trustees", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                    ElseIf PrevValue <> "Y" And PrevValue <> "N" Then
                                        SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                        AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid  Whether contributions paid by the trustees", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                    Else
                                        If SheetSalary.Cells.Item(i, j).FillColor.ToKnownColor().ToString().ToUpper = "RED" Then
                                            SheetSalary.Cells.Item(i, j).FillColor = Color.White
                                        End If
                                    End If
                                    strgetEmpcat = ""
                                End If

                            Case 52
                                ' Cases 52 to 58 share one rule set, active only after 2015. With
                                ' a Y answer, the cell must not be blank. With any other answer,
                                ' the cell must be blank or "0". Cases 52 to 57 read strgetEmpcat
                                ' before any rewrite, so a "0" is blanked and then passes as "0".
                                ' For example, answer N with "ABC" is marked red, and answer N
                                ' with "0" is cleared and passes.
                                strgetEmpcat = ""
                                If AccYear > 2015 Then
                                    strgetEmpcat = UCase(DBNullToStr(SheetSalary.Cells.Item(i, j).DisplayText))
                                    If UCase(PrevValue) = "Y" Then
                                        If strgetEmpcat = "" Then
                                            SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                            AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid  Name of superannuation fund", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                        Else
                                            If SheetSalary.Cells.Item(i, j).FillColor.ToKnownColor().ToString().ToUpper = "RED" Then
                                                SheetSalary.Cells.Item(i, j).FillColor = Color.White
                                            End If
                                        End If
                                    Else
                                        If strgetEmpcat = "0" Then
                                            ' Rewriting a "0" to an empty value leaves no zero in
                                            ' columns that must be empty when the answer is not Y.
                                            SheetSalary.Cells.Item(i, j).SetValue("")
                                        End If
                                        If strgetEmpcat <> "" And strgetEmpcat <> "0" Then
                                            SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                            AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid  Name of superannuation fund", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                        Else
                                            If SheetSalary.Cells.Item(i, j).FillColor.ToKnownColor().ToString().ToUpper = "RED" Then
                                                SheetSalary.Cells.Item(i, j).FillColor = Color.White
                                            End If
                                        End If
                                    End If
                                End If

                            Case 53
                                strgetEmpcat = ""
                                If AccYear > 2015 Then
                                    strgetEmpcat = UCase(DBNullToStr(SheetSalary.Cells.Item(i, j).DisplayText))
                                    If UCase(PrevValue) = "Y" Then
                                        If strgetEmpcat = "" Then
                                            SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                            AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid  Date from which the employee has contributed", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                        Else
                                            If SheetSalary.Cells.Item(i, j).FillColor.ToKnownColor().ToString().ToUpper = "RED" Then
                                                SheetSalary.Cells.Item(i, j).FillColor = Color.White
                                            End If
                                        End If
                                    Else
                                        If strgetEmpcat = "0" Then
                                            SheetSalary.Cells.Item(i, j).SetValue("")
                                        End If
                                        If strgetEmpcat <> "" And strgetEmpcat <> "0" Then
                                            SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                            AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid  Date from which the employee has contributed", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                        Else
                                            If SheetSalary.Cells.Item(i, j).FillColor.ToKnownColor().ToString().ToUpper = "RED" Then
                                                SheetSalary.Cells.Item(i, j).FillColor = Color.White
                                            End If
                                        End If
                                    End If
                                End If

                            Case 54
                                strgetEmpcat = ""
                                If AccYear > 2015 Then
                                    strgetEmpcat = UCase(DBNullToStr(SheetSalary.Cells.Item(i, j).DisplayText))
                                    If UCase(PrevValue) = "Y" Then
                                        If strgetEmpcat = "" Then
                                            SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                            AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid  Date to which the employee has contributed", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                        Else
                                            If SheetSalary.Cells.Item(i, j).FillColor.ToKnownColor().ToString().ToUpper = "RED" Then
                                                SheetSalary.Cells.Item(i, j).FillColor = Color.White
                                            End If
                                        End If
                                    Else
                                        If strgetEmpcat = "0" Then
                                            SheetSalary.Cells.Item(i, j).SetValue("")
                                        End If
                                        If strgetEmpcat <> "" And strgetEmpcat <> "0" Then
                                            SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                            AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid  Date to which the employee has contributed", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                        Else
                                            If SheetSalary.Cells.Item(i, j).FillColor.ToKnownColor().ToString().ToUpper = "RED" Then
                                                SheetSalary.Cells.Item(i, j).FillColor = Color.White
                                            End If
                                        End If
                                    End If
                                End If

                            Case 55
                                strgetEmpcat = ""
                                If AccYear > 2015 Then
                                    strgetEmpcat = UCase(DBNullToStr(SheetSalary.Cells.Item(i, j).DisplayText))
                                    If UCase(PrevValue) = "Y" Then
                                        If strgetEmpcat = "" Then
                                            SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                            AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid Contribution Amount", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                        Else
                                            If SheetSalary.Cells.Item(i, j).FillColor.ToKnownColor().ToString().ToUpper = "RED" Then
                                                SheetSalary.Cells.Item(i, j).FillColor = Color.White
                                            End If
                                        End If
                                    Else
                                        If strgetEmpcat = "0" Then
                                            SheetSalary.Cells.Item(i, j).SetValue("")
                                        End If
                                        If strgetEmpcat <> "" And strgetEmpcat <> "0" Then
                                            SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                            AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid Contribution Amount", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                        Else
                                            If SheetSalary.Cells.Item(i, j).FillColor.ToKnownColor().ToString().ToUpper = "RED" Then
                                                SheetSalary.Cells.Item(i, j).FillColor = Color.White
                                            End If
                                        End If
                                    End If
                                End If

                            Case 56
                                strgetEmpcat = ""
                                If AccYear > 2015 Then
                                    strgetEmpcat = UCase(DBNullToStr(SheetSalary.Cells.Item(i, j).DisplayText))
                                    If UCase(PrevValue) = "Y" Then
                                        If strgetEmpcat = "" Then
                                            SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                            AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid Contribution Rate", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                        Else
                                            If SheetSalary.Cells.Item(i, j).FillColor.ToKnownColor().ToString().ToUpper = "RED" Then
                                                SheetSalary.Cells.Item(i, j).FillColor = Color.White
                                            End If
                                        End If
                                    Else
                                        If strgetEmpcat = "0" Then
                                            SheetSalary.Cells.Item(i, j).SetValue("")
                                        End If
                                        If strgetEmpcat <> "" And strgetEmpcat <> "0" Then
                                            SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                            AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid Contribution Rate", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                        Else
                                            If SheetSalary.Cells.Item(i, j).FillColor.ToKnownColor().ToString().ToUpper = "RED" Then
                                                SheetSalary.Cells.Item(i, j).FillColor = Color.White
                                            End If
                                        End If
                                    End If
                                End If
                            ' Column 57 is normalised here only after case 27 has already added it
                            ' into column 27's total for this row.
                            Case 57
                                strgetEmpcat = ""
                                If AccYear > 2015 Then
                                    strgetEmpcat = UCase(DBNullToStr(SheetSalary.Cells.Item(i, j).DisplayText))
                                    If UCase(PrevValue) = "Y" Then
                                        If strgetEmpcat = "" Then
                                            SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                            AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid Contribution amount of tax deducted", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                        Else
                                            If SheetSalary.Cells.Item(i, j).FillColor.ToKnownColor().ToString().ToUpper = "RED" Then
                                                SheetSalary.Cells.Item(i, j).FillColor = Color.White
                                            End If
                                        End If
                                    Else
                                        If strgetEmpcat = "0" Then
                                            SheetSalary.Cells.Item(i, j).SetValue("")
                                        End If
                                        If strgetEmpcat <> "" And strgetEmpcat <> "0" Then
                                            SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                            AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid Contribution amount of tax deducted", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                        Else
                                            If SheetSalary.Cells.Item(i, j).FillColor.ToKnownColor().ToString().ToUpper = "RED" Then
                                                SheetSalary.Cells.Item(i, j).FillColor = Color.White
                                            End If
                                        End If
                                    End If
                                End If
                            Case 58
                                strgetEmpcat = ""
                                If AccYear > 2015 Then
                                    If UCase(PrevValue) = "Y" Then
                                        ' With a Y answer the cell is overwritten with the total
                                        ' of columns 26 and 74. Column 74 lies outside the 0-to-60
                                        ' loop, so this method never checks it.
                                        SheetSalary.Cells.Item(i, j).SetValue(CalculateTotal(i, j, "26,74"))
                                    End If
                                    ' The cell is read back after the rewrite, so the Y branch
                                    ' below tests the computed total rather than what the user
                                    ' typed.
                                    strgetEmpcat = UCase(DBNullToStr(SheetSalary.Cells.Item(i, j).DisplayText))
                                    If UCase(PrevValue) = "Y" Then
                                        If strgetEmpcat = "" Then
                                            SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                            AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid Gross total income including contribution repaid", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                        Else
                                            If SheetSalary.Cells.Item(i, j).FillColor.ToKnownColor().ToString().ToUpper = "RED" Then
                                                SheetSalary.Cells.Item(i, j).FillColor = Color.White
                                            End If

                                        End If
                                    Else
                                        If strgetEmpcat = "0" Then
                                            SheetSalary.Cells.Item(i, j).SetValue("")
                                        End If
                                        If strgetEmpcat <> "" And strgetEmpcat <> "0" Then
                                            SheetSalary.Cells.Item(i, j).FillColor = Color.Red
                                            AddErrorInList("Salary Details New", i + 1, SheetSalary.Cells.Item(i, j).DisplayText.ToString(), "Invalid Gross total income including contribution repaid", SheetSalary.Cells.Item(i, j).GetReferenceA1().ToString(), "0")
                                        Else
                                            If SheetSalary.Cells.Item(i, j).FillColor.ToKnownColor().ToString().ToUpper = "RED" Then
                                                SheetSalary.Cells.Item(i, j).FillColor = Color.White
                                            End If
                                        End If
                                    End If
                                End If
                        End Select
                    End If
                Next
                ' The counter goes up for every row visited, including rows skipped because their
                ' status is not "Add".
                iDeducteeInfo = iDeducteeInfo + 1
            Next
            ' The flag is cleared before EndUpdate, so if EndUpdate itself throws, the Catch block
            ' does not call it a second time.
            bUpdateBegun = False
            workbook.EndUpdate()
            FinishWaiting()
            ' The end log entry is written only on this path. A run that ends in the Catch block
            ' leaves only the start entry.
            CreateLog("Validate Salary Checking.. End", "Excel 24Q", "Salary Details New")
        Catch ex As Exception
            ' Closes the update batch only if BeginUpdate ran, so an exception thrown by CreateLog
            ' or StartWaiting does not lead to an unmatched EndUpdate.
            If bUpdateBegun Then workbook.EndUpdate()
            FinishWaiting()
            ' The exception is reported and then swallowed. Changes and error entries made before
            ' the failure stay in place, and the method returns normally.
            MsgBox(ex.Message.ToString())
        End Try

    End Sub

End Class
