Imports System.Web.UI
Imports System.Xml.Serialization
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.Spreadsheet
Imports DevExpress.Office.Utils
Imports System.Web
Imports System.Drawing.Imaging
Imports WebCaptchaApp
Imports Newtonsoft.Json
Imports System.Net.Http
Imports System.Data.SqlClient
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns the challan total minus the linked row amounts. Any other FormName leaves both sums
    ''' at zero, so the result is 0.
    ''' </summary>
    Private Function GetChallanBalanceAmount(ChallanNo As Integer) As Double

        Try
            Dim totDeductAmt As Double = 0.0
            Dim ChallanTotDeductAmt As Double = 0

            If FormName = "24Q" Or FormName = "26Q" Or FormName = "27Q" Then
                workbook = SpreadsheetControl1.Document
                ' From account year 2026, 26Q and 27Q use a different sheet and shifted columns.
                ' 24Q keeps the same layout in every year.
                If (FormName = "26Q" Or FormName = "27Q") And Val(AccYear) >= 2026 Then
                    sheet = workbook.Worksheets.Item("New Deductee Details")
                Else
                    sheet = workbook.Worksheets.Item("Deductee Details")
                End If
                sheet.GetDataRange()
                Dim fs As Range = sheet.GetDataRange()
                ' Every BeginUpdate in this method is paired with an EndUpdate after the challan
                ' scan.
                workbook.BeginUpdate()
                Try
                Dim lastrow As Integer = fs.BottomRowIndex

                ' Deductee rows are read from row index 2 onward.
                For r = 2 To lastrow


                    ' A row counts as blank only when columns 0, 2 and 4 are all empty. Such a row
                    ' ends the scan.
                    If Trim(sheet.Cells(r, 0).DisplayText.ToString()) = "" And Trim(sheet.Cells(r, 4).DisplayText.ToString()) = "" And Trim(sheet.Cells(r, 2).DisplayText.ToString()) = "" Then
                        Exit For
                    End If

                    If FormName = "24Q" Then
                        ' For 24Q, column 11 holds the linked challan number and column 12 holds
                        ' the amount added to the sum.
                        If Val(sheet.Cells(r, 11).DisplayText.ToString()) = Val(ChallanNo) Then
                            totDeductAmt = totDeductAmt + Val(sheet.Cells(r, 12).DisplayText.ToString())
                        End If
                    Else
                        If Val(AccYear) >= 2026 Then
                            ' In the 2026 layout the challan number is in column 20 and the amount
                            ' is in column 17. Older years use columns 18 and 15.
                            If Val(sheet.Cells(r, 20).DisplayText.ToString()) = Val(ChallanNo) Then
                                totDeductAmt = totDeductAmt + Val(sheet.Cells(r, 17).DisplayText.ToString())
                            End If
                        Else
                            If Val(sheet.Cells(r, 18).DisplayText.ToString()) = Val(ChallanNo) Then


                                totDeductAmt = totDeductAmt + Val(sheet.Cells(r, 15).DisplayText.ToString())


                            End If
                        End If

                    End If


                Next
                ' Challan Details rows are read from row index 3 onward. A row with columns 0 and
                ' 1 both empty ends the scan.
                sheetChallan = workbook.Worksheets.Item("Challan Details")

                Dim lastrowchallan As Integer = sheetChallan.GetDataRange().BottomRowIndex
                For r = 3 To lastrowchallan
                    If Trim(sheetChallan.Cells(r, 0).DisplayText.ToString()) = "" And Trim(sheetChallan.Cells(r, 1).DisplayText.ToString()) = "" Then
                        Exit For
                    End If
                    If FormName = "24Q" Then
                        If Val(sheetChallan.Cells(r, 0).DisplayText.ToString()) = Val(ChallanNo) Then

                            ' For 24Q the challan total is column 7 plus column 32. Only the first
                            ' matching challan row is used.
                            ChallanTotDeductAmt = Val(sheetChallan.Cells(r, 7).DisplayText.ToString() & "") + Val(sheetChallan.Cells(r, 32).DisplayText.ToString() & "")
                            Exit For
                        End If
                    Else
                        If Val(sheetChallan.Cells(r, 0).DisplayText.ToString()) = Val(ChallanNo) Then
                            ' For 26Q and 27Q the challan total is column 8 plus column 32.
                            ChallanTotDeductAmt = Val(sheetChallan.Cells(r, 8).DisplayText.ToString() & "") + Val(sheetChallan.Cells(r, 32).DisplayText.ToString() & "")
                            Exit For
                        End If
                    End If
                Next
                Finally
                workbook.EndUpdate()
                End Try
            ElseIf FormName = "27EQ" Then

                workbook = SpreadsheetControl1.Document

                sheet = workbook.Worksheets.Item("Collectee Details")
                sheet.GetDataRange()
                Dim fs As Range = sheet.GetDataRange()
                workbook.BeginUpdate()

                Dim lastrow As Integer = fs.BottomRowIndex

                For r = 2 To lastrow

                    If Trim(sheet.Cells(r, 0).DisplayText.ToString()) = "" And Trim(sheet.Cells(r, 4).DisplayText.ToString()) = "" And Trim(sheet.Cells(r, 2).DisplayText.ToString()) = "" Then
                        Exit For
                    End If
                    ' For 27EQ, column 19 holds the challan number and column 16 holds the
                    ' collected amount.
                    If Val(sheet.Cells(r, 19).DisplayText.ToString()) = Val(ChallanNo) Then


                        totDeductAmt = totDeductAmt + Val(sheet.Cells(r, 16).DisplayText.ToString())


                    End If

                Next

                sheetChallan = workbook.Worksheets.Item("Challan Details")

                Dim lastrowchallan As Integer = sheetChallan.GetDataRange().BottomRowIndex
                For r = 3 To lastrowchallan
                    If Trim(sheetChallan.Cells(r, 0).DisplayText.ToString()) = "" And Trim(sheetChallan.Cells(r, 1).DisplayText.ToString()) = "" Then
                        Exit For
                    End If
                    If Val(sheetChallan.Cells(r, 0).DisplayText.ToString()) = Val(ChallanNo) Then

                        ' The 27EQ challan total is column 8 plus column 33.
                        ChallanTotDeductAmt = Val(sheetChallan.Cells(r, 8).DisplayText.ToString() & "") + Val(sheetChallan.Cells(r, 33).DisplayText.ToString() & "")
                        Exit For
                    End If
                Next
                workbook.EndUpdate()
            End If

            ' Example: a challan total of 10500 with linked rows summing to 9000 returns 1500. If
            ' the rows sum to 11000, the result is 0.
            If ChallanTotDeductAmt > totDeductAmt Then
                GetChallanBalanceAmount = ChallanTotDeductAmt - totDeductAmt
            ElseIf ChallanTotDeductAmt <= totDeductAmt Then
                GetChallanBalanceAmount = 0

            End If
        Catch ex As Exception
            Throw
        End Try
    End Function

End Class
