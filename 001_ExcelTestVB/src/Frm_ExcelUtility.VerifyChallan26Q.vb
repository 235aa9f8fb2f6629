' Validates the rows of the "Challan Details" worksheet held in the spreadsheet control.
' Verify_Challan26Q first counts the filled rows from zero-based row 3 down and uses that count as
' the upper bound for serial numbers. It then walks each row and, for rows whose column 29 action
' reads Add or Modify, runs a per-column check that colours bad cells red and records them through
' AddErrorInList. It reads and updates form-level state shared with other members: workbook,
' sheetChallan, AccYear, the challan total and counters, and the Add/Modify flags.
' IsExcessDepositAmt compares the column 8 amount with column 21 plus one other column of the same
' row.
Imports MySql.Data.MySqlClient
Imports System.Windows.Forms
Imports System.Security.Permissions
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraSpreadsheet.Import.Xls
Imports DevExpress.Export
Imports DevExpress.Printing
Imports DevExpress.Office.Utils
Imports System.Drawing
Imports WebControlCS
Imports Express
Imports SQLQueryHelper
Imports System.ComponentModel.Design.ObjectSelectorEditor
Imports iTextSharp.text
Imports System.Security.Permissions.FileIOPermissionAccess
Imports System.Security.Cryptography
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set to True when a row's column 21 amount is lower than its column 5 amount; nothing in this
    ''' file sets it back to False.
    ''' </summary>
    Public IsInterestAmtMismatch As Boolean
    ''' <summary>
    ''' Set to True only when a column 21 cell displays exactly one space; an empty cell does not
    ''' set it.
    ''' </summary>
    Public IsChallanInterestBlank As Boolean

    ''' <summary>
    ''' Row and column indexes are zero-based, so iRow + 1 is the worksheet row number shown in
    ''' error entries. Exit Sub on a bad serial number, on an early-layout problem, or when the user
    ''' answers No skips the closing log entry.
    ''' </summary>
    Private Sub Verify_Challan26Q()
        Dim iRow As Double = 2
        Dim iCol As Double = 1

        ' Number of consecutive filled rows counted from index 3; the main loop uses it as the
        ' highest valid serial number in column 0.
        Dim noChallan As Integer = 0
        Dim dl26QChallanTotal As Double
        dlChallanTotal = 0
        iChallanInfo = 0
        workbook = SpreadsheetControl1.Document
        sheetChallan = workbook.Worksheets.Item("Challan Details")
        Dim dataRange As Range = sheetChallan.GetDataRange()

        Dim startRowInd As Integer = 0
        Dim endRowInd As Integer = dataRange.BottomRowIndex
        Dim str As String
        Dim incrVal As Double
        Dim MinusVal As Double
        Dim currentTDSinterest As Double
        Dim usedAmount As Double

        Dim nextAmount As Double
        Dim dbamt As Double
        Dim NewAmt As Double

        iRow = 3  ' Start

        ' Counting stops at the first row whose columns 0, 2 and 3 are all blank. For example,
        ' with data in rows 3 to 7 and row 8 blank, noChallan ends as 5 and iRow stays at 8.
        For iRow = 3 To dataRange.BottomRowIndex

            If (Trim(sheetChallan.Cells(iRow, 0).DisplayText.ToString()) = "" And Trim(sheetChallan.Cells(iRow, 2).DisplayText.ToString()) = "" And Trim(sheetChallan.Cells(iRow, 3).DisplayText.ToString()) = "") Then
                Exit For
            End If
            noChallan = noChallan + 1

        Next iRow
        endRowInd = dataRange.BottomRowIndex
        ' Catches a row at index 4 with an empty column 1 while the row below is filled. That row
        ' is marked for deletion and the whole verification stops before any column check runs.
        If Trim(sheetChallan.Cells(4, 1).DisplayText.ToString()) = "" And Not Trim(sheetChallan.Cells(5, 1).DisplayText.ToString()) = "" Then

            sheetChallan.Cells(4, 1).Value = "Delete This Row"
            For iCol = 0 To 4
                ' Uses iRow as left by the counting loop. With the loop stopping at 8, this gives
                ' 4.
                dlTotalNoChallan = iRow - 4
                sheetChallan.Cells(4, iCol).FillColor = Color.Red

            Next
            Exit Sub
        End If

        Try
            CreateLog("Verify_Challan Checking.. start", "Excel 26Q", "Verify_Challan")
            dl26QChallanTotal = 0
            iRow = 3
            Dim MaxCol As Integer = 29
            ' Scanning stops at the first row with both column 0 and column 1 blank. The check a
            ' few lines down also stops it when only column 0 is blank, so an empty serial ends
            ' the scan.
            For iRow = 3 To endRowInd
                If Trim(sheetChallan.Cells(iRow, 0).DisplayText.ToString()) = "" And Trim(sheetChallan.Cells(iRow, 1).DisplayText.ToString()) = "" Then
                    Exit For
                Else
                    ' Holds the current row's offset from the first data row. After an early exit
                    ' it therefore reflects the last row visited: stopping at row 8 after rows 3
                    ' to 7 leaves 4, or 5 if column 1 of row 8 was filled.
                    dlTotalNoChallan = iRow - 3
                    If Trim(sheetChallan.Cells(iRow, 0).DisplayText.ToString()) = "" Then
                        dlTotalNoChallan = iRow - 3
                        Exit For
                    End If
                    ' Column 29 carries the row action. The Add and Modify flags below only ever
                    ' switch from False to True here, so one matching row anywhere is enough to
                    ' set them.
                    str = sheetChallan.Cells(iRow, 29).DisplayText.ToString()
                    If isChallanModify = False Then
                        If UCase(Trim(str)) = UCase("Modify") Then
                            isChallanModify = True
                        End If
                    End If
                    If isChallanAdd = False Then
                        If UCase(Trim(str)) = UCase("Add") Then
                            isChallanAdd = True
                        End If
                    End If
                    ' Every column is visited, but the checks run only for Add or Modify rows.
                    ' Rows with any other action are left untouched and are still counted in
                    ' iChallanInfo.
                    For iCol = 0 To 29

                        If UCase(Trim(str)) = "ADD" Or UCase(Trim(str)) = "MODIFY" Then

                            ' Each cell is reset to white before its check, so a red fill from an
                            ' earlier run disappears once the value passes.
                            sheetChallan.Cells(iRow, iCol).FillColor = Color.White
                            Select Case iCol
                                Case Is = 0
                                    CurrentVal = sheetChallan.Cells(iRow, iCol).DisplayText.ToString()

                                    ' Val turns a blank serial into 0, which passes this bound.
                                    ' The blank test that follows catches it. Either failure ends
                                    ' the whole method at the first bad serial.
                                    If Val(CurrentVal) > noChallan Then
                                        sheetChallan.Cells(iRow, iCol).FillColor = Color.Red
                                        AddErrorInList("Challan Details", iRow + 1, sheetChallan.Cells(iRow, iCol).DisplayText.ToString(), "Invalid Challan Serial no", sheetChallan.Cells(iRow, iCol).GetReferenceA1().ToString(), "0")
                                        Exit Sub
                                    Else
                                        If CurrentVal = "" Then
                                            sheetChallan.Cells(iRow, iCol).FillColor = Color.Red
                                            AddErrorInList("Challan Details", iRow + 1, sheetChallan.Cells(iRow, iCol).DisplayText.ToString(), "Invalid Challan Serial no", sheetChallan.Cells(iRow, iCol).GetReferenceA1().ToString(), "0")
                                            Exit Sub
                                        End If
                                    End If
                                Case Is = 1

                                    ' Column 1 is validated and upper-cased only when AccYear is
                                    ' 2012 or earlier. Later years leave it untouched.
                                    If Val(AccYear) <= 2012 Then
                                        CheckSection(iRow, iCol)
                                        sheetChallan.Cells(iRow, iCol).SetValue(Trim(sheetChallan.Cells(iRow, iCol).DisplayText.ToString()).ToUpper)
                                    End If

                                Case Is = 2

                                    ' Columns 2 to 7 each get the same rounding check.
                                    CheckAmountroundoff(iRow, iCol)
                                Case Is = 3
                                    CheckAmountroundoff(iRow, iCol)
                                Case Is = 4
                                    CheckAmountroundoff(iRow, iCol)
                                Case Is = 5
                                    CheckAmountroundoff(iRow, iCol)
                                Case Is = 6
                                    CheckAmountroundoff(iRow, iCol)

                                Case Is = 7
                                    CheckAmountroundoff(iRow, iCol)

                                Case Is = 8 'Challan Amount
                                    CheckAmountChallan(iRow, iCol)
                                    checkTaxDeposit(iRow, iCol)
                                    ' Running total of column 8 across Add and Modify rows only.
                                    ' It is reset to zero at the top of this method.
                                    dlChallanTotal += Val(sheetChallan.Cells(iRow, iCol).DisplayText.ToString() & "")

                                Case Is = 9
                                Case Is = 10
                                    ' When column 12 is "Y", only Add rows are checked. A blank
                                    ' column 10 is an error only if column 13 is filled and
                                    ' AccYear is above 2009. Modify rows with "Y" skip the BSR
                                    ' check entirely.
                                    If Trim(sheetChallan.Cells(iRow, 12).DisplayText.ToString()) = "Y" Then

                                        If UCase(Trim(str)) = "ADD" Then
                                            sheetChallan.Cells(iRow, iCol).FillColor = Color.White
                                            If Trim(sheetChallan.Cells(iRow, iCol).DisplayText.ToString()) = "" And Trim(sheetChallan.Cells(iRow, 13).DisplayText.ToString()) <> "" Then

                                                If Val(AccYear) > 2009 Then
                                                    sheetChallan.Cells(iRow, iCol).FillColor = Color.Red
                                                    AddErrorInList("Challan Details", iRow + 1, sheetChallan.Cells(iRow, iCol).DisplayText.ToString(), "Invalid BSR Code", sheetChallan.Cells(iRow, iCol).GetReferenceA1().ToString(), "0")
                                                End If

                                            Else
                                                checkBSRCode(iRow, iCol)
                                            End If
                                        End If

                                    Else
                                        checkBSRCode(iRow, iCol)
                                    End If
                                Case Is = 11
                                    ' The second date check runs only when column 8 holds a
                                    ' positive amount and column 11 is not empty.
                                    checkChallanDate(iRow, iCol)
                                    If Val(Trim(sheetChallan.Cells(iRow, 8).DisplayText.ToString())) > 0 And sheetChallan.Cells(iRow, iCol).DisplayText.ToString() <> "" Then
                                        CheckDate(iRow, iCol)
                                    End If
                                Case Is = 12
                                    If Val(sheetChallan.Cells(iRow, 2).DisplayText.ToString()) = 0 And Val(sheetChallan.Cells(iRow, 8).DisplayText.ToString()) = 0 And (sheetChallan.Cells(iRow, 2).DisplayText.ToString() = "") Then 'Book entry minimal
                                    Else
                                        CheckBookEntry(iRow, iCol)

                                    End If
                                Case Is = 13, 14
                                    If iCol = 13 Then

                                    ElseIf iCol = 14 Then
                                        ' The ElseIf belongs to the Add test, not the column 12
                                        ' test. An Add row with "Y" errors when column 14 is blank
                                        ' and AccYear is at least 2009. A Modify row without "Y"
                                        ' errors when column 14 is filled and AccYear is at least
                                        ' 2011.
                                        str = sheetChallan.Cells(iRow, 29).DisplayText.ToString()
                                        If UCase(Trim(str)) = "ADD" Then
                                            If Trim(sheetChallan.Cells(iRow, 12).DisplayText.ToString()) = "Y" Then

                                                If Trim(sheetChallan.Cells(iRow, iCol).DisplayText.ToString()) = "" Then
                                                    If AccYear >= 2009 Then
                                                        sheetChallan.Cells(iRow, 14).FillColor = Color.Red
                                                        AddErrorInList("Challan Details", iRow + 1, sheetChallan.Cells(iRow, iCol).DisplayText.ToString(), "Invalid Transfer Voucher No. .", sheetChallan.Cells(iRow, 14).GetReferenceA1().ToString(), "0")
                                                    End If
                                                End If

                                            End If
                                        ElseIf Trim(sheetChallan.Cells(iRow, 12).DisplayText.ToString()) <> "Y" Then
                                            If Trim(sheetChallan.Cells(iRow, iCol).DisplayText.ToString()) <> "" Then
                                                If AccYear >= 2011 Then
                                                    sheetChallan.Cells(iRow, 14).FillColor = Color.Red
                                                    AddErrorInList("Challan Details", iRow + 1, sheetChallan.Cells(iRow, iCol).DisplayText.ToString(), "Invalid Transfer Voucher No. .", sheetChallan.Cells(iRow, 14).GetReferenceA1().ToString(), "0")
                                                End If
                                            End If
                                        End If


                                    End If


                                    ' Runs for both column 13 and column 14, after the voucher
                                    ' rule above.
                                    CheckBankChallan(iRow, iCol)
                                Case Is = 15
                                Case Is = 16
                                    If UtilityFunction.DBNullToStr(sheetChallan.Cells(iRow, 16).Value) = "" Then

                                    End If
                                Case Is = 17

                                    If AccYear > 2012 And Val(iRow - 3) = endRowInd - 3 Then
                                    End If
                                Case Is = 18
                                Case Is = 19
                                Case Is = 20
                                Case Is = 21
                                    If sheetChallan.Cells(iRow, 31).DisplayText.ToString() = "Matched" Then

                                    End If
                                    If sheetChallan.Cells(iRow, iCol).DisplayText.ToString() = " " Then
                                        IsChallanInterestBlank = True
                                    End If
                                    ' Compares the column 21 amount with column 5. For example,
                                    ' 100 against 150 raises the prompt. The mismatch flag stays
                                    ' set even when the user chooses to continue.
                                    If Val(sheetChallan.Cells(iRow, iCol).DisplayText.ToString()) < Val(sheetChallan.Cells(iRow, 5).DisplayText.ToString()) Then
                                        IsInterestAmtMismatch = True
                                        sheetChallan.Cells(iRow, 21).FillColor = Color.Red
                                        FinishWaiting()
                                        Dim msg As String = MsgBox("Challan mismatch in autofill column no " & (iCol + 1) & " and row no." & (iRow + 1) & "." & vbCrLf & "Do you want to continue ?", MsgBoxStyle.Information + MsgBoxStyle.YesNo)
                                        ' Answering No ends the verification at this cell, leaving
                                        ' the remaining rows and columns unchecked.
                                        If msg = vbNo Then
                                            Exit Sub
                                        End If
                                    End If

                                Case Is = 22
                                    If Checkadddeductee(sheetChallan.Cells(iRow, 0).DisplayText.ToString()) Then
                                        ' This computation is reached only when Checkadddeductee
                                        ' accepts the column 0 serial and column 6 is positive.
                                        ' currentTDSinterest is the sum of columns 2, 3 and 4.
                                        incrVal = Val(sheetChallan.Cells(iRow, 6).DisplayText.ToString())
                                        If Val(incrVal) > 0 Then
                                            currentTDSinterest = Val(sheetChallan.Cells(iRow, 2).DisplayText.ToString()) + Val(sheetChallan.Cells(iRow, 3).DisplayText.ToString()) + Val(sheetChallan.Cells(iRow, 4).DisplayText.ToString())

                                            If UCase(Trim(str)) = "ADD" Then
                                                If Val(currentTDSinterest) >= Val(nextAmount) Then
                                                ElseIf Val(currentTDSinterest) > Val(nextAmount) Then

                                                Else
                                                    MinusVal = Val(nextAmount) - Val(currentTDSinterest)

                                                    If Val(nextAmount) = Val(currentTDSinterest) Then

                                                        NewAmt = incrVal
                                                    Else
                                                        NewAmt = incrVal - MinusVal
                                                    End If
                                                    Dim bankVal As String

                                                    If AccYear > 2011 And AccYear < 2013 Then
                                                        bankVal = Val(sheetChallan.Cells(iRow, 3).DisplayText.ToString())
                                                    End If

                                                    If NewAmt >= 0 Then
                                                    Else
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                Case Is = 23
                                    ' Columns 23 and 24 share the same deducted-amount check.
                                    ' Columns 25 to 28 have no case and are skipped.
                                    checkTotalDeductedAmount(iRow, iCol)
                                Case Is = 24
                                    checkTotalDeductedAmount(iRow, iCol)

                                Case Is = 29
                                    ' Column 47, which is AV, selects how a Modify row is
                                    ' highlighted. "U" highlights the whole row and "M" highlights
                                    ' only column V, the column 21 cell checked above.
                                    Dim ModifyCol As String = sheetChallan.Cells(iRow, 47).DisplayText
                                    str = sheetChallan.Cells(iRow, 29).DisplayText.ToString()
                                    ' Builds an A1 range for the row. For example, iRow 3 gives
                                    ' "A4:Y4".
                                    Dim ColourName As String = "A" & iRow + 1 & ":Y" & iRow + 1
                                    If str.Trim.ToUpper = "Modify".ToUpper And ModifyCol = "U" Then
                                        ' This runs after all earlier columns, so the range fill
                                        ' replaces any red set earlier in columns A to Y of the
                                        ' row.
                                        sheetChallan.Range(ColourName).FillColor = Color.Yellow

                                    ElseIf str.Trim.ToUpper = "Modify".ToUpper And ModifyCol = "M" Then
                                        ColourName = "V" & iRow + 1 & ":V" & iRow + 1
                                        sheetChallan.Range(ColourName).FillColor = Color.Yellow
                                    ElseIf str.Trim.ToUpper = "Add".ToUpper Then
                                        ' Add rows are shaded light green across A to Y, whatever
                                        ' their Modify code.
                                        sheetChallan.Range(ColourName).FillColor = Color.LightGreen
                                    End If
                            End Select
                        End If

                    Next iCol
                    ' Counts every non-blank row reached, whatever its action.
                    iChallanInfo = iChallanInfo + 1
                End If
            Next iRow
        Catch ex As Exception
            ' Reports the zero-based row and column where the exception occurred, unlike the
            ' one-based row numbers used in error entries. Execution then continues to the closing
            ' log entry.
            MsgBox("R" & iRow & "  C" & iCol)
            MsgBox(ex.Message.ToString)
            FinishWaiting()
        End Try

        CreateLog("Verify_Challan Checking.. End", "Excel 26Q", "Verify_Challan")
    End Sub
    ''' <summary>
    ''' Returns True only when column 8 plus the column iCol amount is less than column 21. For
    ''' example, 500 + 100 against 800 gives -200 and returns True, while 1000 + 300 against 800
    ''' returns False.
    ''' </summary>
    Private Function IsExcessDepositAmt(ByVal iRow As Double, ByVal iCol As Double) As Boolean
        Dim FirstTds As Double = Val(sheetChallan.Cells(iRow, 32).DisplayText.ToString())
        Dim TotalDepositAmt As Double
        ' When column 8 covers column 21 plus column iCol, the difference cannot be negative, so
        ' this branch always yields False.
        If Val(sheetChallan.Cells(iRow, 8).DisplayText.ToString()) >= Val(sheetChallan.Cells(iRow, 21).DisplayText.ToString()) + Val(sheetChallan.Cells(iRow, iCol).DisplayText.ToString()) Then

            TotalDepositAmt = Val(sheetChallan.Cells(iRow, 8).DisplayText.ToString()) - (Val(sheetChallan.Cells(iRow, 21).DisplayText.ToString()) + Val(sheetChallan.Cells(iRow, iCol).DisplayText.ToString()))

        Else
            ' Reached only when column 8 is smaller than the sum. The column iCol amount is added
            ' back here rather than subtracted.
            TotalDepositAmt = Val(sheetChallan.Cells(iRow, 8).DisplayText.ToString()) - Val(sheetChallan.Cells(iRow, 21).DisplayText.ToString()) + Val(sheetChallan.Cells(iRow, iCol).DisplayText.ToString())
        End If

        ' A zero total counts as not excess.
        If TotalDepositAmt < 0 Then
            IsExcessDepositAmt = True
        Else
            IsExcessDepositAmt = False
        End If
    End Function
End Class
