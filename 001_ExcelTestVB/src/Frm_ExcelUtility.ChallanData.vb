' Reads challan rows from the spreadsheet's "Challan Details" worksheet into the form-level
' Challan array and counts the filled entries in NumberOfChallan. FormName picks one of three
' column layouts. In 24Q the section comes from getSectionData. In 26Q and 27Q it comes from
' column 1. In 27EQ it comes from column 25, and the marker moves to column 30. Only rows whose
' marker cell reads Modify, Delete or Add, in any case, become entries, and reading stops at the
' first row with an empty first cell. Exceptions inside the scan go to CreateLog and are
' swallowed.
Imports AxWMPLib
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.XtraSpreadsheet.Menu
Imports ExcelTestVB.mdlContollar
Imports ExcelTestVB.mdlData
Imports Microsoft.VisualBasic.Compatibility
Imports WatiN.Core
Imports System.Data.OleDb
Imports DevExpress
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports Newtonsoft.Json

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Count of filled Challan entries and the index of the next slot to fill. getChallanData only
    ''' increments it and never resets it, so a second call appends after the entries already read.
    ''' </summary>
    Dim NumberOfChallan As Double

    ''' <summary>
    ''' Populates Challan from the Challan Details sheet in sheet order, one entry per marked row.
    ''' FormName must be set first; any value other than 24Q, 26Q, 27Q or 27EQ reads nothing.
    ''' </summary>
    Private Sub getChallanData()
        ' This lookup and the data range below sit before the Try, so an exception raised by
        ' either statement reaches the caller instead of being logged.
        sheetChallan = Me.SpreadsheetControl1.Document.Worksheets("Challan Details")

        ' Only BottomRowIndex of this range is used, as the last row the loops may visit.
        Dim usedRange As DevExpress.Spreadsheet.Range = sheetChallan.GetDataRange()

        Try
            If FormName = "24Q" Then
                With sheetChallan
                    ' Despite its name, column is the zero-based row index passed as the first
                    ' argument of Cells. Rows 0 to 2 are skipped, and if BottomRowIndex is below 3
                    ' nothing is read.
                    For column As Double = 3 To usedRange.BottomRowIndex
                        ' The first row with an empty first cell ends the scan, even if later rows
                        ' inside the data range hold data.
                        If .Cells(column, 0).DisplayText = "" Then Exit For
                        ' The array grows to upper bound NumberOfChallan before the marker test,
                        ' so an unmarked row still adds a slot that the next marked row fills.
                        ' Example: row 3 marked, row 4 unmarked and row 5 blank leave two slots
                        ' but NumberOfChallan at 1. The count, not the array length, says how many
                        ' entries are real.
                        ReDim Preserve Challan(NumberOfChallan)
                        ' The marker cell is trimmed and upper-cased before comparing, so " modify
                        ' " matches. Any other text, including an empty cell, skips the row
                        ' without ending the scan.
                        If (.Cells(column, 29).DisplayText.Trim.ToUpper = UCase("Modify") Or .Cells(column, 29).DisplayText.Trim.ToUpper = UCase("Delete") Or .Cells(column, 29).DisplayText.Trim.ToUpper = UCase("Add")) Then
                            ' Val keeps the leading number of the text and yields 0 when there is
                            ' none, so a serial such as "12a" becomes 12.
                            Challan(NumberOfChallan).SerialNo = Val(.Cells(column, 0).DisplayText)
                            ' In 24Q the section is not read from the row but taken from
                            ' getSectionData for each marked row, and the amount columns start at
                            ' column 1.
                            Challan(NumberOfChallan).section = getSectionData
                            ' These fields receive the cell's displayed text as shown, formatting
                            ' included, without trimming.
                            Challan(NumberOfChallan).TDSInChallan = .Cells(column, 1).DisplayText
                            Challan(NumberOfChallan).Surcharge = .Cells(column, 2).DisplayText
                            Challan(NumberOfChallan).EducationCess = .Cells(column, 3).DisplayText
                            Challan(NumberOfChallan).InterestInChallan = .Cells(column, 4).DisplayText
                            Challan(NumberOfChallan).OtherAmountInChallan = .Cells(column, 5).DisplayText
                            Challan(NumberOfChallan).Latefee = .Cells(column, 6).DisplayText
                            Challan(NumberOfChallan).TotalTAxDepositedInChallan = .Cells(column, 7).DisplayText
                            Challan(NumberOfChallan).Cheque_DDNo = .Cells(column, 8).DisplayText
                            Challan(NumberOfChallan).BSRCode = .Cells(column, 9).DisplayText
                            Challan(NumberOfChallan).DAteOnWhichTAxDeposited = .Cells(column, 10).DisplayText
                            Challan(NumberOfChallan).WhetherTdsDepositedbyBookEntry = .Cells(column, 11).DisplayText
                            ' Across all three layouts, only the bank challan number and the
                            ' transfer voucher number are trimmed of surrounding spaces.
                            Challan(NumberOfChallan).BankChallanNo = Trim(.Cells(column, 12).DisplayText)
                            Challan(NumberOfChallan).TransferVoucherNo = Trim(.Cells(column, 13).DisplayText)
                            Challan(NumberOfChallan).Remarks = .Cells(column, 14).DisplayText
                            Challan(NumberOfChallan).Minorhead = .Cells(column, 15).DisplayText
                            Challan(NumberOfChallan).NoOfDeductee = .Cells(column, 16).DisplayText
                            Challan(NumberOfChallan).TDSAsPerDeductee = .Cells(column, 17).DisplayText
                            Challan(NumberOfChallan).SurchargeAsPerDeductee = .Cells(column, 18).DisplayText
                            Challan(NumberOfChallan).EducationCessAsPerDeducteeDetails = .Cells(column, 19).DisplayText
                            Challan(NumberOfChallan).InterestAmount = .Cells(column, 20).DisplayText
                            Challan(NumberOfChallan).OtherAmount = .Cells(column, 21).DisplayText
                            Challan(NumberOfChallan).TotalTaxDeductedasPerDeductee = .Cells(column, 22).DisplayText
                            Challan(NumberOfChallan).TotalTaxDepositedAsPerDeductee = .Cells(column, 23).DisplayText
                            ' Appending an empty string leaves the text unchanged before Val turns
                            ' it into a number, so a blank cell gives 0.
                            Challan(NumberOfChallan).LasttotalTaxDeposited = Val(.Cells(column, 24).DisplayText & "")
                            Challan(NumberOfChallan).LastBSRCode = .Cells(column, 25).DisplayText
                            Challan(NumberOfChallan).LastDateOnWhichTaxDeposited = .Cells(column, 26).DisplayText
                            Challan(NumberOfChallan).LastChallanOrTransfer = .Cells(column, 27).DisplayText
                            ' Identifier stores the same normalised marker that passed the test
                            ' above, so it always holds MODIFY, DELETE or ADD.
                            Challan(NumberOfChallan).Identifier = .Cells(column, 29).DisplayText.Trim.ToUpper
                            ' MaxDedSlNo comes from column 49 and ChallanMatchingInd from column
                            ' 47 in all three layouts.
                            Challan(NumberOfChallan).MaxDedSlNo = Val(.Cells(column, 49).DisplayText & "")
                            ' In this layout ExptDeducteeSrNo comes from column 46.
                            Challan(NumberOfChallan).ExptDeducteeSrNo = Val(.Cells(column, 46).DisplayText)
                            Challan(NumberOfChallan).ChallanMatchingInd = .Cells(column, 47).DisplayText
                            ' The count advances only for accepted rows, so entries stay packed
                            ' from index 0 with no gaps.
                            NumberOfChallan += 1
                        End If
                    Next
                End With
            ElseIf FormName = "26Q" Or FormName = "27Q" Then
                With sheetChallan
                    ' Same row scan, stop rule and array growth as the 24Q branch.
                    For column As Double = 3 To usedRange.BottomRowIndex
                        If .Cells(column, 0).DisplayText = "" Then Exit For
                        ReDim Preserve Challan(NumberOfChallan)
                        If (.Cells(column, 29).DisplayText.Trim.ToUpper = UCase("Modify") Or .Cells(column, 29).DisplayText.Trim.ToUpper = UCase("Delete") Or .Cells(column, 29).DisplayText.Trim.ToUpper = UCase("Add")) Then
                            Challan(NumberOfChallan).SerialNo = Val(.Cells(column, 0).DisplayText)
                            Challan(NumberOfChallan).section = .Cells(column, 1).DisplayText
                            Challan(NumberOfChallan).TDSInChallan = .Cells(column, 2).DisplayText
                            Challan(NumberOfChallan).Surcharge = .Cells(column, 3).DisplayText
                            Challan(NumberOfChallan).EducationCess = .Cells(column, 4).DisplayText
                            Challan(NumberOfChallan).InterestInChallan = .Cells(column, 5).DisplayText
                            Challan(NumberOfChallan).OtherAmountInChallan = .Cells(column, 6).DisplayText
                            Challan(NumberOfChallan).Latefee = .Cells(column, 7).DisplayText
                            Challan(NumberOfChallan).TotalTAxDepositedInChallan = .Cells(column, 8).DisplayText
                            Challan(NumberOfChallan).Cheque_DDNo = .Cells(column, 9).DisplayText
                            Challan(NumberOfChallan).BSRCode = .Cells(column, 10).DisplayText
                            Challan(NumberOfChallan).DAteOnWhichTAxDeposited = .Cells(column, 11).DisplayText
                            Challan(NumberOfChallan).WhetherTdsDepositedbyBookEntry = .Cells(column, 12).DisplayText
                            Challan(NumberOfChallan).BankChallanNo = Trim(.Cells(column, 13).DisplayText)
                            Challan(NumberOfChallan).TransferVoucherNo = Trim(.Cells(column, 14).DisplayText)
                            Challan(NumberOfChallan).Remarks = .Cells(column, 15).DisplayText
                            Challan(NumberOfChallan).Minorhead = .Cells(column, 16).DisplayText
                            Challan(NumberOfChallan).NoOfDeductee = .Cells(column, 17).DisplayText
                            Challan(NumberOfChallan).TDSAsPerDeductee = .Cells(column, 18).DisplayText
                            Challan(NumberOfChallan).SurchargeAsPerDeductee = .Cells(column, 19).DisplayText
                            Challan(NumberOfChallan).EducationCessAsPerDeducteeDetails = .Cells(column, 20).DisplayText
                            Challan(NumberOfChallan).InterestAmount = .Cells(column, 21).DisplayText
                            Challan(NumberOfChallan).OtherAmount = .Cells(column, 22).DisplayText
                            Challan(NumberOfChallan).TotalTaxDeductedasPerDeductee = .Cells(column, 23).DisplayText
                            Challan(NumberOfChallan).TotalTaxDepositedAsPerDeductee = .Cells(column, 24).DisplayText
                            ' Column 25 here holds what column 24 held in 24Q, and the marker
                            ' stays at column 29 in both layouts.
                            Challan(NumberOfChallan).LasttotalTaxDeposited = Val(.Cells(column, 25).DisplayText & "")
                            Challan(NumberOfChallan).LastBSRCode = .Cells(column, 26).DisplayText
                            Challan(NumberOfChallan).LastDateOnWhichTaxDeposited = .Cells(column, 27).DisplayText
                            Challan(NumberOfChallan).LastChallanOrTransfer = .Cells(column, 28).DisplayText
                            Challan(NumberOfChallan).Identifier = .Cells(column, 29).DisplayText.Trim.ToUpper
                            Challan(NumberOfChallan).MaxDedSlNo = Val(.Cells(column, 49).DisplayText & "")
                            ' Unlike the 24Q and 27EQ layouts, ExptDeducteeSrNo is read from
                            ' column 48 here, while MaxDedSlNo and ChallanMatchingInd keep columns
                            ' 49 and 47.
                            Challan(NumberOfChallan).ExptDeducteeSrNo = Val(.Cells(column, 48).DisplayText)
                            Challan(NumberOfChallan).ChallanMatchingInd = .Cells(column, 47).DisplayText
                            NumberOfChallan += 1
                        End If
                    Next
                End With
            ElseIf FormName = "27EQ" Then
                With sheetChallan
                    For column As Double = 3 To usedRange.BottomRowIndex
                        ' The same empty-first-cell rule ends this scan, and the array grows
                        ' before the marker test as in the other branches.
                        If .Cells(column, 0).DisplayText = "" Then Exit For
                        ReDim Preserve Challan(NumberOfChallan)
                        ' The marker test reads column 30, the same column Identifier is read
                        ' from. In 27EQ column 29 is stored as LastChallanOrTransfer.
                        If (.Cells(column, 30).DisplayText.Trim.ToUpper = UCase("Modify") Or .Cells(column, 30).DisplayText.Trim.ToUpper = UCase("Delete") Or .Cells(column, 30).DisplayText.Trim.ToUpper = UCase("Add")) Then
                            Challan(NumberOfChallan).SerialNo = Val(.Cells(column, 0).DisplayText)
                            ' The section column sits between the deductee totals, which end at
                            ' column 24, and the Last fields, which start at column 26.
                            Challan(NumberOfChallan).section = .Cells(column, 25).DisplayText
                            Challan(NumberOfChallan).TDSInChallan = .Cells(column, 2).DisplayText
                            Challan(NumberOfChallan).Surcharge = .Cells(column, 3).DisplayText
                            Challan(NumberOfChallan).EducationCess = .Cells(column, 4).DisplayText
                            Challan(NumberOfChallan).InterestInChallan = .Cells(column, 5).DisplayText
                            Challan(NumberOfChallan).OtherAmountInChallan = .Cells(column, 6).DisplayText
                            Challan(NumberOfChallan).Latefee = .Cells(column, 7).DisplayText
                            Challan(NumberOfChallan).TotalTAxDepositedInChallan = .Cells(column, 8).DisplayText
                            Challan(NumberOfChallan).Cheque_DDNo = .Cells(column, 9).DisplayText
                            Challan(NumberOfChallan).BSRCode = .Cells(column, 10).DisplayText
                            Challan(NumberOfChallan).DAteOnWhichTAxDeposited = .Cells(column, 11).DisplayText
                            Challan(NumberOfChallan).WhetherTdsDepositedbyBookEntry = .Cells(column, 12).DisplayText
                            Challan(NumberOfChallan).BankChallanNo = Trim(.Cells(column, 13).DisplayText)
                            Challan(NumberOfChallan).TransferVoucherNo = Trim(.Cells(column, 14).DisplayText)
                            Challan(NumberOfChallan).Remarks = .Cells(column, 15).DisplayText
                            Challan(NumberOfChallan).Minorhead = .Cells(column, 16).DisplayText
                            Challan(NumberOfChallan).NoOfDeductee = .Cells(column, 17).DisplayText
                            Challan(NumberOfChallan).TDSAsPerDeductee = .Cells(column, 18).DisplayText
                            Challan(NumberOfChallan).SurchargeAsPerDeductee = .Cells(column, 19).DisplayText
                            Challan(NumberOfChallan).EducationCessAsPerDeducteeDetails = .Cells(column, 20).DisplayText
                            Challan(NumberOfChallan).InterestAmount = .Cells(column, 21).DisplayText
                            Challan(NumberOfChallan).OtherAmount = .Cells(column, 22).DisplayText
                            Challan(NumberOfChallan).TotalTaxDeductedasPerDeductee = .Cells(column, 23).DisplayText
                            Challan(NumberOfChallan).TotalTaxDepositedAsPerDeductee = .Cells(column, 24).DisplayText
                            ' Because column 25 holds the section, LasttotalTaxDeposited is read
                            ' from column 26, and a blank cell still gives 0.
                            Challan(NumberOfChallan).LasttotalTaxDeposited = Val(.Cells(column, 26).DisplayText & "")
                            Challan(NumberOfChallan).LastBSRCode = .Cells(column, 27).DisplayText
                            Challan(NumberOfChallan).LastDateOnWhichTaxDeposited = .Cells(column, 28).DisplayText
                            Challan(NumberOfChallan).LastChallanOrTransfer = .Cells(column, 29).DisplayText
                            ' Identifier comes from the same column that is tested for the
                            ' marker. It is stored as that cell's trimmed, upper-cased text.
                            Challan(NumberOfChallan).Identifier = .Cells(column, 30).DisplayText.Trim.ToUpper
                            Challan(NumberOfChallan).MaxDedSlNo = Val(.Cells(column, 49).DisplayText & "")
                            ' Like 24Q, this layout reads ExptDeducteeSrNo from column 46.
                            Challan(NumberOfChallan).ExptDeducteeSrNo = Val(.Cells(column, 46).DisplayText)
                            Challan(NumberOfChallan).ChallanMatchingInd = .Cells(column, 47).DisplayText
                            ' Accepted rows are packed the same way as in the other branches.
                            NumberOfChallan += 1
                        End If
                    Next
                End With
            End If

        Catch ex As Exception
            ' Any exception during the scan is logged with the form name and method name and then
            ' swallowed. Entries read before the failure stay in Challan with NumberOfChallan
            ' counting them, so the caller gets a partial list and no error.
            CreateLog(ex, Me.Name, "getChallanData")
        End Try
    End Sub

End Class
