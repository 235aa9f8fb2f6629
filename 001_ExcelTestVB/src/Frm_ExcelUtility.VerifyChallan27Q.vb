' Validates the rows of the "Challan Details" worksheet in the spreadsheet control, colours bad
' cells red and records each problem through AddErrorInList with a one-based row number and an A1
' reference. Verify_Challan27Q first counts the filled rows to set an upper limit for serial
' numbers, and it catches a blank row sitting ahead of data. It then walks each row and each of
' columns 0 to 25, handing most columns to per-field check helpers of the same form class. Along
' the way it fills derived columns, sums deposited amounts into dlChallanTotal, and sets the
' counters and Add/Modify flags held in form-level fields.
Imports System.Web
Imports System.Net.WebClient
Imports WatiN.Core
Imports VB = Microsoft.VisualBasic
Imports System.Security.Permissions
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports System.Data.SqlClient
Imports ExcelTestVB.BlnkRewsColumns
Imports DevExpress.Spreadsheet
Imports DevExpress.Office
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraSpreadsheet.API.Native
Imports DevExpress.Utils.Frames
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.Office.History
Imports System.Data.OleDb
Imports WebControlCS
Imports DevExpress.XtraEditors
Imports System.Drawing
Imports DevExpress.Spreadsheet.Internal
Imports System.Net.Http.Headers
Imports DevExpress.XtraSplashScreen
Imports DevExpress.Office.Utils
Imports BrasatiaDownload
Imports Newtonsoft.Json
Imports BrasatiaPostActivity
Imports BrasatiaDownload.Ext
Imports ExtExpress
Imports DevExpress.Data.Native
Imports Controllar
Imports DevExpress.Utils

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    Private Sub Verify_Challan27Q()

        ' The loops overwrite both starting values before any cell is read.
        Dim iRow As Double = 2
        Dim iCol As Double = 1
        Dim strFourthTagVal As String

        ' These are reset on each run, so the total and the processed-row count reflect only this
        ' pass.
        dlChallanTotal = 0
        iChallanInfo = 0
        'Get number of rows containing data in sheetChallan
        sheetChallan = SpreadsheetControl1.Document.Worksheets("Challan Details")

        Dim DataRange1 As Range = sheetChallan.GetDataRange
        Dim a = 0
        ' Row indexes are zero-based, so index 3 is the fourth sheet row. The count a stops at the
        ' first row whose columns 0, 2 and 3 are all blank, and it later caps the serial number:
        ' three filled rows give a = 3, so a serial of 4 is rejected.
        For iRow = 3 To DataRange1.BottomRowIndex
            If VB.Trim(sheetChallan.Cells(iRow, 0).DisplayText.ToString) = "" And VB.Trim(sheetChallan.Cells(iRow, 2).DisplayText.ToString) = "" And VB.Trim(sheetChallan.Cells(iRow, 3).DisplayText.ToString) = "" Then
                Exit For
            End If
            a = a + 1
        Next iRow
        Dim ichallan As Integer = DataRange1.BottomRowIndex
        ' A blank serial at index 4 followed by a filled one at index 5 means an empty row sits
        ' inside the data. That row is flagged for deletion, its columns 1 to 5 turn red, and
        ' validation stops before any other check runs.
        If VB.Trim(sheetChallan.Cells(4, 0).DisplayText.ToString) = "" And VB.Trim(sheetChallan.Cells(5, 0).DisplayText.ToString) <> "" Then

            sheetChallan.Cells(4, 1).Value = "Delete This Row"
            ' iRow still holds the position where the counting loop stopped, and this count is
            ' derived from it.
            dlTotalNoChallan = iRow - 4

            For index = 1 To 5
                sheetChallan.Cells(4, index).FillColor = Drawing.Color.Red
            Next
            Exit Sub
        End If

        CreateLog("Verify_Challan Checking.. start", "Excel 27Q", "Verify_Challan")
        ' This loop is bounded by the data range's bottom row rather than by a, so the two Exit
        ' For tests below decide where the challan list ends.
        For iRow = 3 To ichallan

            If VB.Trim(sheetChallan.Cells(iRow, 0).DisplayText.ToString) = "" And VB.Trim(sheetChallan.Cells(iRow, 1).DisplayText.ToString) = "" Then
                Exit For
            Else
                ' Each non-blank row sets the count to the number of rows before it; at index 5,
                ' for example, it becomes 2.
                dlTotalNoChallan = iRow - 3
            End If
            If VB.Trim(sheetChallan.Cells(iRow, 0).DisplayText.ToString) = "" And VB.Trim(sheetChallan.Cells(iRow, 2).DisplayText.ToString) = "" Then
                dlTotalNoChallan = iRow - 3
                Exit For
            End If
            ' The Add/Modify tag is read from column 29 for 27Q and from column 30 for any other
            ' form name.
            If FormName = "27Q" Then
                strFourthTagVal = sheetChallan.Cells(iRow, 29).DisplayText.ToString
            Else
                strFourthTagVal = sheetChallan.Cells(iRow, 30).DisplayText.ToString
            End If
            ' The flags are only raised here, never cleared, so a single tagged row leaves them
            ' True.
            If isChallanModify = False Then
                If VB.UCase(VB.Trim(strFourthTagVal)) = VB.UCase("Modify") Then
                    isChallanModify = True
                End If
            End If
            If isChallanAdd = False Then
                If VB.UCase(VB.Trim(strFourthTagVal)) = VB.UCase("Add") Then
                    isChallanAdd = True
                End If
            End If

            'Check Challan Sr. No.
            For iCol = 0 To 25
                ' Each column index selects its own check; columns 9, 15 and 17 to 20 do nothing
                ' here.
                Select Case iCol
                    Case 0

                        CurrentVal = sheetChallan.Cells(iRow, iCol).DisplayText.ToString

                        ' A serial greater than the counted rows, or a blank serial, ends the
                        ' whole routine at once. Later rows go unchecked, and FinishWaiting and
                        ' the closing log are skipped.
                        If VB.Val(CurrentVal) > a Then
                            sheetChallan.Cells(iRow, iCol).FillColor = Drawing.Color.Red
                            AddErrorInList("Challan Details", iRow + 1, sheetChallan.Cells(iRow, iCol).DisplayText.ToString, "Invalid Challan Serial no", sheetChallan.Cells(iRow, iCol).GetReferenceA1().ToString, "0")
                            Exit Sub
                        ElseIf CurrentVal = "" Then
                            sheetChallan.Cells(iRow, iCol).FillColor = Drawing.Color.Red
                            AddErrorInList("Challan Details", iRow + 1, sheetChallan.Cells(iRow, iCol).DisplayText.ToString, "Invalid Challan Serial no", sheetChallan.Cells(iRow, iCol).GetReferenceA1().ToString, "0")
                            Exit Sub
                        End If
                    Case 1

                        'Check Section or Code
                        If AccYear <= "2012" Then

                            ' Section checks run only when AccYear compares at or below "2012" as
                            ' a string. After the check, the trimmed value is written back in
                            ' upper case.
                            CheckSection(iRow, iCol)

                            sheetChallan.Cells(iRow, iCol).SetValue(VB.Trim(sheetChallan.Cells(iRow, iCol).DisplayText.ToString).ToUpper)
                        End If
                    Case 2, 3, 4, 5, 6, 7
                        If iCol = 2 Then
                            CheckAmountroundoff(iRow, iCol)
                        ElseIf iCol = 3 Then
                            CheckAmountroundoff(iRow, iCol)
                        ElseIf iCol = 4 Then
                            CheckAmountroundoff(iRow, iCol)
                        ElseIf iCol = 5 Then
                            CheckAmountroundoff(iRow, iCol)
                        ElseIf iCol = 6 Then
                            CheckAmountroundoff(iRow, iCol)
                        ElseIf iCol = 7 Then
                            CheckAmountroundoff(iRow, iCol)
                        End If
                    Case 8
                        CheckAmountChallan(iRow, iCol)
                        checkTaxDeposit(iRow, iCol)
                        ' The displayed deposit is added to the running total. Val reads only the
                        ' leading numeric part, so a blank or non-numeric cell adds 0.
                        dlChallanTotal = dlChallanTotal + VB.Val(sheetChallan.Cells(iRow, iCol).DisplayText.ToString & "")

                    Case 9
                        'Already Coded
                    Case 10

                        ' Column 12 holds the "Y" flag. With "Y" set, a blank BSR code is
                        ' reported, without a red fill, only when AccYear compares at or above
                        ' "2011-2012" as a string. A filled code, or any code in a row without
                        ' "Y", goes to checkBSRCode.
                        If VB.Trim(sheetChallan.Cells(iRow, 12).DisplayText.ToString) = "Y" Then
                            If VB.Trim(sheetChallan.Cells(iRow, iCol).DisplayText.ToString) = "" Then
                                If AccYear >= "2011-2012" Then
                                    AddErrorInList("Challan Details", iRow + 1, sheetChallan.Cells(iRow, iCol).DisplayText.ToString, "Invalid BSR Code", sheetChallan.Cells(iRow, iCol).GetReferenceA1().ToString, "0")
                                End If

                            Else
                                checkBSRCode(iRow, iCol)
                            End If
                        Else
                            checkBSRCode(iRow, iCol)
                        End If
                    Case 11
                        checkChallanDate(iRow, iCol)
                        CheckDate(iRow, iCol)

                    Case 12
                        CheckBookEntry(iRow, iCol)

                    Case 13, 14

                        If iCol = 13 Then
                            'nothing need to do....
                        ElseIf iCol = 14 Then
                            ' The voucher in column 14 must be filled when column 12 is "Y" and
                            ' must be empty otherwise. Either mismatch is flagged only for years
                            ' from 2011.
                            If VB.Trim(sheetChallan.Cells(iRow, 12).DisplayText.ToString) = "Y" AndAlso VB.Trim(sheetChallan.Cells(iRow, iCol).DisplayText.ToString) = "" Then
                                If AccYear >= 2011 Then
                                    sheetChallan.Cells(iRow, 14).FillColor = Drawing.Color.Red
                                    AddErrorInList("Challan Details", iRow + 1, sheetChallan.Cells(iRow, iCol).DisplayText.ToString, "Invalid Transfer Voucher No. .", sheetChallan.Cells(iRow, 14).GetReferenceA1().ToString, "0")
                                End If
                            ElseIf VB.Trim(sheetChallan.Cells(iRow, 12).DisplayText.ToString) <> "Y" AndAlso VB.Trim(sheetChallan.Cells(iRow, iCol).DisplayText.ToString) <> "" Then
                                If AccYear >= 2011 Then
                                    sheetChallan.Cells(iRow, 14).FillColor = Drawing.Color.Red
                                    AddErrorInList("Challan Details", iRow + 1, sheetChallan.Cells(iRow, iCol).DisplayText.ToString, "Invalid Transfer Voucher No. .", sheetChallan.Cells(iRow, 14).GetReferenceA1().ToString, "0")
                                End If
                            End If

                        End If
                        ' This call is shared by columns 13 and 14, so CheckBankChallan runs twice
                        ' per row.
                        CheckBankChallan(iRow, iCol)
                    Case 15


                    Case 16
                        ' A blank column 16 is given the default text "200".
                        If UtilityFunction.DBNullToStr(sheetChallan.Cells(iRow, 16).Value) = "" Then
                            sheetChallan.Cells(iRow, 16).Value = "200"
                        End If

                    Case 17
                        If AccYear > 2012 And VB.Val(iRow - 3) = ichallan - 3 Then
                        End If

                    Case 18
                    Case 19
                    Case 20


                    Case 21
                        ' Before 2026, column 21 is overwritten with column 5's value as text.
                        If AccYear < 2026 Then
                            sheetChallan.Cells(iRow, iCol).Value = sheetChallan.Cells(iRow, 5).Value.ToString
                        End If
                    Case 22
                        If AccYear < 2026 Then
                            ' Only when AccYear is above 2011 and below 2013 does column 22 get
                            ' the sum of columns 6 and 7; for example, 1000 and 40 give 1040.
                            ' Other years before 2026 copy column 6 alone.
                            If AccYear > 2011 And AccYear < 2013 Then
                                sheetChallan.Cells(iRow, iCol).Value = VB.Val(sheetChallan.Cells(iRow, 6).Value.ToString) + VB.Val(sheetChallan.Cells(iRow, 7).Value.ToString)
                            Else

                                sheetChallan.Cells(iRow, iCol).Value = VB.Val(sheetChallan.Cells(iRow, 6).Value.ToString)
                            End If
                        End If
                    Case 23
                        checkTotalDeductedAmount(iRow, iCol)
                    Case 24
                        checkTotalDeductedAmount(iRow, iCol)
                    Case 25
                        ' This column is checked only for 27EQ before 2013. A blank cell is an
                        ' error, and a filled one goes to CheckCollectionCode.
                        If FormName = "27EQ" Then
                            If AccYear < 2013 Then
                                If VB.Trim(sheetChallan.Cells(iRow, iCol).DisplayText.ToString) <> "" Then
                                    CheckCollectionCode(iRow, iCol)
                                Else
                                    sheetChallan.Cells(iRow, iCol).FillColor = Drawing.Color.Red
                                    AddErrorInList("Challan Details", iRow + 1, sheetChallan.Cells(iRow, iCol).Value.ToString, "Invalid Section.", sheetChallan.Cells(iRow, iCol).GetReferenceA1().ToString, "0")
                                End If
                            End If
                        End If
                End Select
            Next iCol
            ' This counts rows that went through all columns without an early exit.
            iChallanInfo = iChallanInfo + 1
        Next iRow
        ' This is reached only when the row loop ends normally; the early Exit Sub paths above
        ' skip both calls.
        FinishWaiting()
        CreateLog("Verify_Challan Checking.. End", "Excel 26Q", "Verify_Challan")
    End Sub
End Class
