' Works out how much of one challan's amount is not yet used, from the workbook in
' SpreadsheetControl1. The form type in FormName decides which sheets and columns are read: 24Q,
' 26Q and 27Q read "Deductee Details", and 27EQ reads "Collectee Details". Each path adds up the
' row amounts tagged with the challan number, takes that challan's total from "Challan Details",
' and subtracts. The shared fields workbook, sheet and sheetChallan are reassigned here. The
' Updating flag pairs every BeginUpdate with an EndUpdate, even when reading throws.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Diagnostics.Eventing
Imports System.Drawing.Text
Imports System.Net.Mail
Imports AxWMPLib
Imports CommonClass
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils
Imports Excel
Imports RegistrationCommn
Imports Settings
Imports syleto.clsEncrypt
Imports BrasatiaPostActivity
Imports BrasatiaProduct
Imports Microsoft.VisualBasic.ApplicationServices

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns the challan total minus the allocated sum, never below 0. It also returns 0 when
    ''' FormName matches no branch, and when an exception is caught, because the function then ends
    ''' without a Return.
    ''' </summary>
    Private Function GetChallanBalanceAmount(ChallanNo As Integer) As Double
        'This is Used in FVU Check
        Dim Updating As Boolean = False
        Try
            '===============================================================
            Dim DeducteeAmount As Double = 0
            ' Declared as Integer, so the sum of the two Val results is rounded to a whole number
            ' when it is assigned.
            Dim ChallanAmount As Integer = 0
            If FormName = "24Q" Or FormName = "26Q" Or FormName = "27Q" Then
                workbook = SpreadsheetControl1.Document
                sheet = workbook.Worksheets("Deductee Details")
                sheet.GetDataRange()
                Dim rng As DevExpress.Spreadsheet.Range = sheet.GetDataRange()
                workbook.BeginUpdate()
                Updating = True
                Dim Last_Row As Integer = rng.BottomRowIndex
                ' Data rows start at zero-based row 2. The scan stops at the first row whose
                ' columns 0, 2 and 4 are all blank, so rows below a gap are never counted.
                For r = 2 To Last_Row
                    If Trim(sheet.Cells(r, 0).DisplayText.ToString) = "" And Trim(sheet.Cells(r, 4).DisplayText.ToString) = "" And Trim(sheet.Cells(r, 2).DisplayText.ToString) = "" Then
                        Exit For
                    Else
                        If FormName = "24Q" Then
                            ' For 24Q the challan number is in column 11 and the amount in column
                            ' 12. Val turns text that is not numeric into 0, so such rows add
                            ' nothing.
                            If Val(sheet.Cells(r, 11).DisplayText.ToString) = Val(ChallanNo) Then
                                DeducteeAmount = DeducteeAmount + Val(sheet.Cells(r, 12).DisplayText.ToString)
                            End If
                        Else
                            ' For 26Q and 27Q the challan number is in column 18 and the amount in
                            ' column 15.
                            If Val(sheet.Cells(r, 18).DisplayText.ToString) = Val(ChallanNo) Then
                                DeducteeAmount = DeducteeAmount + Val(sheet.Cells(r, 15).DisplayText.ToString)
                            End If
                        End If
                    End If
                Next

                '==============================================================================================
                sheetChallan = workbook.Worksheets("Challan Details")
                Dim rng1 As DevExpress.Spreadsheet.Range = sheetChallan.GetDataRange()
                Dim Last_Row1 As Integer = rng1.BottomRowIndex

                ' Challan rows start at zero-based row 3 and stop when columns 0 and 1 are both
                ' blank.
                For r = 3 To Last_Row1
                    If Trim(sheetChallan.Cells(r, 0).DisplayText.ToString) = "" And Trim(sheetChallan.Cells(r, 1).DisplayText.ToString) = "" Then
                        Exit For
                    Else
                        If FormName = "24Q" Then
                            If Val(sheetChallan.Cells(r, 0).DisplayText.ToString) = Val(ChallanNo) Then
                                ' The total is column 7 plus column 32, taken from the first
                                ' matching row only. For example, 5000 and 200 give 5200.
                                ChallanAmount = Val(sheetChallan.Cells(r, 7).DisplayText.ToString & "") + Val(sheetChallan.Cells(r, 32).DisplayText.ToString & "")
                                Exit For
                            End If
                        Else
                            ' CInt throws on text that is not numeric, unlike Val. Such a cell
                            ' sends control to the Catch, and the result becomes 0.
                            If CInt(sheetChallan.Cells(r, 0).DisplayText.ToString) = ChallanNo Then
                                ChallanAmount = Val(sheetChallan.Cells(r, 8).DisplayText.ToString & "") + Val(sheetChallan.Cells(r, 32).DisplayText.ToString & "")
                                Exit For
                            End If
                        End If
                    End If
                Next
                workbook.EndUpdate()
                Updating = False
                '==========================================================================================
            ElseIf FormName = "27EQ" Then
                '================================= Challan Amount Calculation ============================================

                workbook = SpreadsheetControl1.Document
                sheet = workbook.Worksheets("Collectee Details")
                sheet.GetDataRange()
                Dim rng As DevExpress.Spreadsheet.Range = sheet.GetDataRange()
                workbook.BeginUpdate()
                Updating = True
                Dim Last_Row As Integer = rng.BottomRowIndex
                For r = 2 To Last_Row
                    If Trim(sheet.Cells(r, 0).DisplayText.ToString) = "" And Trim(sheet.Cells(r, 4).DisplayText.ToString) = "" And Trim(sheet.Cells(r, 2).DisplayText.ToString) = "" Then
                        Exit For
                    Else
                        ' For 27EQ the challan number is in column 19 and the amount in column 16.
                        If Val(sheet.Cells(r, 19).DisplayText.ToString) = Val(ChallanNo) Then
                            DeducteeAmount = DeducteeAmount + Val(sheet.Cells(r, 16).DisplayText.ToString)
                        End If
                    End If
                Next
                '==============================================================================================
                sheetChallan = workbook.Worksheets("Challan Details")
                Dim rng1 As DevExpress.Spreadsheet.Range = sheetChallan.GetDataRange()
                Dim Last_Row1 As Integer = rng1.BottomRowIndex
                For r = 3 To Last_Row1
                    If Trim(sheetChallan.Cells(r, 0).DisplayText.ToString) = "" And Trim(sheetChallan.Cells(r, 1).DisplayText.ToString) = "" Then
                        Exit For
                    Else
                        If Val(sheetChallan.Cells(r, 0).DisplayText.ToString) = Val(ChallanNo) Then
                            ' For 27EQ the challan total is column 8 plus column 33.
                            ChallanAmount = Val(sheetChallan.Cells(r, 8).DisplayText.ToString & "") + Val(sheetChallan.Cells(r, 33).DisplayText.ToString & "")
                            Exit For
                        End If
                    End If
                Next

                workbook.EndUpdate()
                Updating = False
            End If

            ' For example, a total of 5200 against allocations of 4800.5 gives 399.5, while
            ' allocations of 6000 give 0.
            If ChallanAmount > DeducteeAmount Then
                Return ChallanAmount - DeducteeAmount
            ElseIf ChallanAmount <= DeducteeAmount Then
                Return 0
            End If
        Catch ex As Exception
            ' The exception is swallowed here. EndUpdate runs only if BeginUpdate has already been
            ' called and not yet matched.
            If Updating Then workbook.EndUpdate()
        End Try
    End Function

End Class
