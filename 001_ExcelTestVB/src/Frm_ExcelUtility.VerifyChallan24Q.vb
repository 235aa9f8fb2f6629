' Validates and normalises the rows of the "Challan Details" sheet in the spreadsheet control,
' working on the grid in place. A first pass counts the filled rows, and that count bounds the
' serial number check. A second pass walks each row across columns 0 to 29. It fills blank amounts
' with zeros, clears earlier red marks, hands column checks to the form's helper methods and
' recolours rows by their Action value. Errors go to the shared list through AddErrorInList.
' Running totals, counters and the Add and Modify flags live in fields shared with the rest of the
' partial class.
Imports System.IO.Directory
Imports WebMod
Imports Validate
Imports ExcelTestVB.UtilityFunction
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.Spreadsheet
Imports DevExpress.Office.Utils
Imports DevExpress.Export
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraSpreadsheet.Menu
Imports DevExpress.XtraEditors
Imports DevExpress.Utils.Frames
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    Dim Serial As Double
    ''' <summary>
    ''' Rows are read from zero-based index 3, which is spreadsheet row 4. Every error is reported
    ''' with ch + 1, so it carries the one-based row number the user sees. A blank or too-large
    ''' serial number ends the whole method at once, so later rows and the closing log entry are
    ''' skipped.
    ''' </summary>
    Private Sub Verify_Challan24Q()
        Try
            ' Both loop counters are Doubles, so every cell access converts them with CInt.
            Dim ch As Double = 2
            Dim i As Double = 1

            ' These reset before each run so the challan total and the progress counter do not
            ' carry over from a previous verification.
            dlChallanTotal = 0
            iChallanInfo = 0

            workbook = SpreadsheetControl1.Document
            sheetChallan = workbook.Worksheets("Challan Details")
            ' GetDataRange covers the used area of the sheet, so BottomRowIndex is the zero-based
            ' index of its last used row.
            Dim rng As DevExpress.Spreadsheet.Range = sheetChallan.GetDataRange()
            Dim iChallanInfo1 As Integer = 0
            CreateLog("Step A", "Step A", "Step A")
            ' Counts consecutive rows from index 3 and stops at the first row whose columns 0, 2
            ' and 3 are all blank. For example, five filled rows followed by an empty one give a
            ' count of 5.
            For ch = 3 To rng.BottomRowIndex
                If (Trim(sheetChallan.Cells(CInt(ch), 0).DisplayText.ToString) = "" And Trim(sheetChallan.Cells(CInt(ch), 2).DisplayText.ToString) = "" And Trim(sheetChallan.Cells(CInt(ch), 3).DisplayText.ToString) = "") Then
                    Exit For
                Else
                    iChallanInfo1 = iChallanInfo1 + 1
                End If
            Next
            ' The same count limits the serial number check in column 0.
            dlTotalNoChallan = iChallanInfo1
            Dim lngLastRow As Integer
            Dim sAction As String
            lngLastRow = rng.BottomRowIndex
            For ch = 3 To lngLastRow
                ' Stops before a row whose next row reads "End of Data" in column 1, and also at
                ' any row with a blank column 0. For ch = 3 the marker is looked for at row index
                ' 4.
                If (Trim(sheetChallan.Cells(CInt(ch + 1), 1).DisplayText.ToString) = "End of Data" OrElse Trim(sheetChallan.Cells(CInt(ch), 0).DisplayText.ToString) = "" And Trim(sheetChallan.Cells(CInt(ch), 1).DisplayText.ToString) = "" OrElse Trim(sheetChallan.Cells(CInt(ch), 0).DisplayText.ToString) = "") Then
                    Exit For
                End If
                ' Shows the last row index and the number of rows already processed. iChallanInfo
                ' goes up by one after each row.
                StartWaiting("Total Challan Row Is:" & lngLastRow & " Current Row Is:" & iChallanInfo)
                sAction = sheetChallan.Cells(CInt(ch), 29).DisplayText.ToString()
                ' The two flags latch: once any row's trimmed column 29 matches "Modify" or "Add"
                ' (case-insensitively), the flag becomes True. Nothing here sets it back to False.
                If (isChallanModify = False) Then
                    If (UCase(Trim(sAction)) = UCase("Modify")) Then
                        isChallanModify = True
                    End If
                End If
                If (isChallanAdd = False) Then
                    If (UCase(Trim(sAction)) = UCase("Add")) Then
                        isChallanAdd = True
                    End If
                End If
                ' Each row is checked across columns 0 to 29 in order. Columns 24 to 28 have no
                ' case and are only cleared of red fill.
                For i = 0 To 29
                    ' Red fill from an earlier run is cleared first, so only errors found in this
                    ' pass stay red. Color.Red maps to KnownColor.Red, whose name is "RED" once
                    ' upper-cased.
                    Dim clr As Color = sheetChallan.Cells(CInt(ch), CInt(i)).FillColor
                    Dim clrval As KnownColor = clr.ToKnownColor()
                    If clrval.ToString().ToUpper() = "RED" Then
                        sheetChallan.Cells(CInt(ch), CInt(i)).FillColor = Color.White
                    End If
                    Select Case i
                        Case 0 'Challan Serial no
                            CurrentVal = sheetChallan.Cells(CInt(ch), CInt(i)).DisplayText.ToString()
                            ' Val reads a blank as 0, so a blank cell passes this test and is
                            ' caught by the blank check below. With a count of 5, a serial of "7"
                            ' fails here.
                            If Val(CurrentVal) > iChallanInfo1 Then
                                sheetChallan.Cells(CInt(ch), CInt(i)).FillColor = Color.Red
                                AddErrorInList("Challan Details", ch + 1, sheetChallan.Cells(CInt(ch), CInt(i)).DisplayText.ToString(), "Invalid Challan Serial no", sheetChallan.Cells(CInt(ch), CInt(i)).GetReferenceA1.ToString(), "0")
                                Exit Sub
                            Else
                                If CurrentVal = "" Then
                                    sheetChallan.Cells(CInt(ch), CInt(i)).FillColor = Color.Red
                                    AddErrorInList("Challan Details", ch + 1, sheetChallan.Cells(CInt(ch), CInt(i)).DisplayText.ToString(), "Invalid Challan Serial no", sheetChallan.Cells(CInt(ch), CInt(i)).GetReferenceA1.ToString(), "0")
                                    Exit Sub
                                End If
                            End If
                        ' Each of the six amount columns gets "0.00" when blank, before
                        ' CheckAmountroundoff examines it.
                        Case 1 To 6 'Amount
                            CurrentVal = sheetChallan.Cells(CInt(ch), CInt(i)).DisplayText.ToString()
                            Select Case i
                                Case 1 '1. Tax
                                    If CurrentVal = "" Then
                                        sheetChallan.Cells(CInt(ch), CInt(i)).SetValue("0.00")
                                    End If
                                    CheckAmountroundoff(ch, i)
                                Case 2 '2. Intrest
                                    If CurrentVal = "" Then
                                        sheetChallan.Cells(CInt(ch), CInt(i)).SetValue("0.00")
                                    End If
                                    CheckAmountroundoff(ch, i)
                                Case 3 '3. Penalty
                                    If CurrentVal = "" Then
                                        sheetChallan.Cells(CInt(ch), CInt(i)).SetValue("0.00")
                                    End If
                                    CheckAmountroundoff(ch, i)
                                Case 4 '4. Others
                                    If CurrentVal = "" Then
                                        sheetChallan.Cells(CInt(ch), CInt(i)).SetValue("0.00")
                                    End If
                                    CheckAmountroundoff(ch, i)
                                Case 5 '5. Late Filing Fees u/sec 234E
                                    If CurrentVal = "" Then
                                        sheetChallan.Cells(CInt(ch), CInt(i)).SetValue("0.00")
                                    End If
                                    CheckAmountroundoff(ch, i)
                                Case 6 'a. Minimum alternate tax credit set off as per Sec 115JAA(1ZB
                                    If CurrentVal = "" Then
                                        sheetChallan.Cells(CInt(ch), CInt(i)).SetValue("0.00")
                                    End If
                                    CheckAmountroundoff(ch, i)
                            End Select
                        ' The two checks run before the value is added to dlChallanTotal. A blank
                        ' cell adds 0 and is only then written as "0.00".
                        Case 7 'Total deposit in challan ( 1 to 6)
                            CheckAmountChallan(ch, i)
                            checkTaxDeposit(ch, i)
                            dlChallanTotal = dlChallanTotal + Val(sheetChallan.Cells(CInt(ch), CInt(i)).DisplayText.ToString())
                            CurrentVal = UtilityFunction.DBNullToStr(sheetChallan.Cells(CInt(ch), CInt(i)).DisplayText)
                            If CurrentVal = "" Or Val(CurrentVal) = 0 Then
                                sheetChallan.Cells(CInt(ch), CInt(i)).SetValue("0.00")
                            End If
                        Case 8 'Book Identification numbers BIN (In the event errors the nature of request will be rectified by A %<Update/Delete>%.)
                        Case 9 'BSR Code
                            ' When column 11 holds "Y", a blank BSR code is only reported when
                            ' AccYear compares at or after "2011-2012". A non-blank code, or any
                            ' code in a row without the "Y", goes to checkBSRCode.
                            If Trim(sheetChallan.Cells(CInt(ch), 11).DisplayText.ToString()) = "Y" Then
                                If Trim(sheetChallan.Cells(CInt(ch), CInt(i)).DisplayText.ToString()) = "" Then
                                    If AccYear >= "2011-2012" Then
                                        AddErrorInList("Challan Details", ch + 1, sheetChallan.Cells(CInt(ch), CInt(i)).DisplayText.ToString(), "Invalid BSR Code", sheetChallan.Cells(CInt(ch), CInt(i)).GetReferenceA1.ToString(), "0")
                                    End If
                                Else
                                    checkBSRCode(ch, i)
                                End If
                            Else
                                checkBSRCode(ch, i)
                            End If
                        ' Both date helpers run on the same cell, checkChallanDate first.
                        Case 10 'date of  payment deposit tax to Govt A% <dd/mm/yyyy>% (If Challan No. /ITNS 281 does not give the date of deposit of Tax, Please enter the relevant date on which Tax has been deposited with the Government)
                            checkChallanDate(ch, i)
                            CheckDate(ch, i)
                        Case 11 'Book entry<No/Yes>
                            CheckBookEntry(ch, i)
                        ' Red is cleared again for these two columns before the bank challan
                        ' checks.
                        Case 12, 13 'Bank Challan no. <Cheque’s MICR code(9 digit)>% <transfer Voucher no.>
                            clr = sheetChallan.Cells(CInt(ch), CInt(i)).FillColor
                            clrval = clr.ToKnownColor()
                            If clrval.ToString().ToUpper() = "RED" Then
                                sheetChallan.Cells(CInt(ch), CInt(i)).FillColor = Color.White
                            End If
                            Select Case i
                                Case 12 'Bank Challan no. of Deposit
                                ' Column 13 is checked here only when the column 7 total is above
                                ' zero. The call after this block excludes column 13, so each of
                                ' columns 12 and 13 gets at most one CheckBankChallan call per
                                ' row.
                                Case 13 'B. Applicable for ITNS 282 only If (Two Bank Challan has been used for deposit of taxes, furnish Second Bank Challan No.)
                                    CurrentVal = UtilityFunction.DBNullToStr(sheetChallan.Cells(CInt(ch), 7).DisplayText)
                                    If Val(CurrentVal) > 0 Then
                                        CheckBankChallan(ch, i)
                                    End If
                                Case Else
                                    If (Trim(sheetChallan.Cells(CInt(ch), 12).DisplayText.ToString()) <> "Y" AndAlso Trim(sheetChallan.Cells(CInt(ch), CInt(i)).DisplayText.ToString()) <> "" AndAlso AccYear >= 2011) Then
                                        sheetChallan.Cells(CInt(ch), 14).FillColor = Color.Red
                                        AddErrorInList("Challan Details", ch + 1, sheetChallan.Cells(CInt(ch), CInt(i)).DisplayText.ToString(), "Invalid Transfer Voucher No. .", sheetChallan.Cells(CInt(ch), 14).GetReferenceA1.ToString(), "0")
                                    End If
                            End Select

                            ' For column 12, the bank challan check also depends on a positive
                            ' total in column 7.
                            CurrentVal = UtilityFunction.DBNullToStr(sheetChallan.Cells(CInt(ch), 7).DisplayText)
                            If Val(CurrentVal) > 0 AndAlso i <> 13 Then
                                CheckBankChallan(ch, i)
                            End If
                        Case 14 'Transfer Voucher Date
                        Case 15 'Receipt Number in case of e-payment (The bank references no./receipt No./CIN useful for e-payments.)
                            ' A blank receipt number is filled with "200" through Value, not
                            ' SetValue.
                            If UtilityFunction.DBNullToStr(sheetChallan.Cells(CInt(ch), 15).Value) = "" Then
                                sheetChallan.Cells(CInt(ch), 15).Value = "200"
                            End If
                        Case 16 'UAN
                            If AccYear > 2012 And Val(ch - 3) = lngLastRow - 3 Then
                            End If
                        ' Surcharge, cess and fee columns 17 to 20 only get "0.00" when blank.
                        ' Nothing else checks them here.
                        Case 17 '9)a)	Surcharge
                            CurrentVal = sheetChallan.Cells(CInt(ch), CInt(i)).DisplayText.ToString()
                            If CurrentVal = "" Then
                                sheetChallan.Cells(CInt(ch), CInt(i)).SetValue("0.00")
                            End If

                        Case 18 'b)	Education Cess
                            CurrentVal = sheetChallan.Cells(CInt(ch), CInt(i)).DisplayText.ToString()
                            If CurrentVal = "" Then
                                sheetChallan.Cells(CInt(ch), CInt(i)).SetValue("0.00")
                            End If

                        Case 19 'c)	H&SE cess
                            CurrentVal = sheetChallan.Cells(CInt(ch), CInt(i)).DisplayText.ToString()
                            If CurrentVal = "" Then
                                sheetChallan.Cells(CInt(ch), CInt(i)).SetValue("0.00")
                            End If
                        Case 20 'Fees u/s 89
                            CurrentVal = sheetChallan.Cells(CInt(ch), CInt(i)).DisplayText.ToString()
                            If CurrentVal = "" Then
                                sheetChallan.Cells(CInt(ch), CInt(i)).SetValue("0.00")
                            End If
                        ' The "0.00" default is always overwritten just below by a value taken
                        ' from column 5, or from columns 5 and 6.
                        Case 21 'Total Deducted Amt
                            CurrentVal = sheetChallan.Cells(CInt(ch), CInt(i)).DisplayText.ToString()
                            If CurrentVal = "" Then
                                sheetChallan.Cells(CInt(ch), CInt(i)).SetValue("0.00")
                            End If
                            ' When AccYear compares above 2011 and below 2013, the total is column
                            ' 5 plus column 6; for example, 100.00 and 20.00 give 120. Otherwise
                            ' it is column 5 alone.
                            If AccYear > 2011 And AccYear < 2013 Then
                                sheetChallan.Cells(CInt(ch), CInt(i)).Value = Val(sheetChallan.Cells(CInt(ch), 5).DisplayText) + Val(sheetChallan.Cells(CInt(ch), 6).DisplayText)
                            Else
                                sheetChallan.Cells(CInt(ch), CInt(i)).Value = Val(sheetChallan.Cells(CInt(ch), 5).DisplayText)
                            End If
                        Case 22 'Total Deposited Amt
                            CurrentVal = sheetChallan.Cells(CInt(ch), CInt(i)).DisplayText.ToString()
                            If CurrentVal = "" Then
                                sheetChallan.Cells(CInt(ch), CInt(i)).SetValue("0.00")
                            End If
                            ' This cell is set to white unconditionally before
                            ' checkTotalDeductedAmount runs.
                            sheetChallan.Cells(CInt(ch), CInt(i)).FillColor = Color.White
                            checkTotalDeductedAmount(ch, i)
                        Case 23 'Total Amt interest paid
                            CurrentVal = sheetChallan.Cells(CInt(ch), CInt(i)).DisplayText.ToString()
                            If CurrentVal = "" Then
                                sheetChallan.Cells(CInt(ch), CInt(i)).SetValue("0.00")
                            End If
                            ' Column 23 goes through the same red clearing and the same
                            ' checkTotalDeductedAmount call as column 22.
                            clr = sheetChallan.Cells(CInt(ch), CInt(i)).FillColor
                            clrval = clr.ToKnownColor()
                            If clrval.ToString().ToUpper() = "RED" Then
                                sheetChallan.Cells(CInt(ch), CInt(i)).FillColor = Color.White
                            End If
                            checkTotalDeductedAmount(ch, i)
                        Case 29 'Status (New/Modify/Correction)
                            ' Column 47 holds a marker that decides how much of a Modify row is
                            ' highlighted.
                            Dim fillclr As String
                            fillclr = (sheetChallan.Cells(CInt(ch), 47).DisplayText)
                            sAction = sheetChallan.Cells(CInt(ch), 29).DisplayText.ToString()
                            ' ch + 1 turns the row index into an A1 row, so ch = 3 gives "A4:V4".
                            Dim cf1 As String = "A" & (ch + 1) & ":" & "V" & (ch + 1)
                            ' Modify with marker "U" paints A to V yellow. Modify with "M" paints
                            ' only column U. Add paints A to V light green. Any other combination
                            ' leaves the fill unchanged.
                            If sAction.Trim().ToUpper() = "Modify".ToUpper() And fillclr = "U" Then
                                sheetChallan.Range(cf1).FillColor = Color.Yellow
                            ElseIf sAction.Trim().ToUpper() = "Modify".ToUpper() And fillclr = "M" Then
                                cf1 = "U" & (ch + 1) & ":" & "U" & (ch + 1)
                                sheetChallan.Range(cf1).FillColor = Color.Yellow
                            ElseIf sAction.Trim().ToUpper() = "Add".ToUpper() Then
                                sheetChallan.Range(cf1).FillColor = Color.LightGreen
                            End If
                    End Select
                Next
                ' This counts processed rows for the progress message only and does not affect
                ' which rows are read.
                iChallanInfo = iChallanInfo + 1
            Next
            ' This entry is logged only when the row loop finishes without an early Exit Sub.
            CreateLog("Verify_Challan Checking.. End", "Excel 24Q", "Verify_Challan")
        Catch ex As Exception
            ' On an exception the waiting display is closed and the exception is logged under this
            ' method's name. Nothing is rethrown, so the caller carries on.
            FinishWaiting()
            CreateLog(ex, Me.Name, "Verify_Challan24Q")
        End Try
    End Sub
End Class
