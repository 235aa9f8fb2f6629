' Loads salary rows from a worksheet of the form's spreadsheet control into the form-level
' DataTable DT_SalaryDetails, one DataRow for each sheet row that carries a change-type marker.
' FillSalaryDetails_DT reads the "Salary Detail" sheet. FillSalaryDetailsNew_DT reads the wider
' "Salary Details New" layout, which adds landlord, lender and superannuation columns, and
' otherwise follows the same steps. Each method rebuilds the table through
' CreateSalaryDetails_table, takes AccYear from sheetDeductor, then walks the data rows while
' updating a wait message and the shared counter iDeducteeInfo. Text fields are copied as
' displayed, numeric fields go through Val, and the added rows are accepted at the end.
Imports DevExpress.Export
Imports DevExpress.Office.Utils
Imports DevExpress.XtraExport.Helpers
Imports DevExpress.Utils.Filtering.Internal
Imports DevExpress.DataProcessing.InMemoryDataProcessor
Imports DevExpress.Spreadsheet
Imports System.Data.OleDb
Imports DevExpress.XtraSpreadsheet

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Column indices are zero-based, so 0 is column A and 27, the change-type marker, is column
    ''' AB. A sheet row becomes a table row only when that marker cell shows text, and the first two
    ''' rows (indices 0 and 1) are never read. Errors inside the Try block are logged and shown in a
    ''' message box rather than rethrown, so the caller gets control back either way.
    ''' </summary>
    Private Sub FillSalaryDetails_DT()
        ' This runs before any NewRow call because every column name assigned below must exist in
        ' DT_SalaryDetails, or the assignment throws.
        CreateSalaryDetails_table()
        Dim CurRow As Double
        iDeducteeInfo = 0
        Dim CurSal_Excel As Boolean
        Dim PrevSal_Excel As Boolean
        Dim NewRow As DataRow
        ' AccYear is the first four characters of the displayed text of sheetDeductor cell (30,1),
        ' which is row 31, column B. Text shorter than four characters makes Substring throw here,
        ' before the Try block, so that exception reaches the caller without being logged.
        AccYear = CType(sheetDeductor.Cells.Item(30, 1), Range).DisplayText.ToString.Substring(0, 4)
        Dim DocumentX As IWorkbook
        DocumentX = (Me.SpreadsheetControl1.Document)
        SheetSalary = DocumentX.Worksheets("Salary Detail")
        ' BottomRowIndex of the used range is the zero-based index of the last used row, and the
        ' loop below runs up to it inclusively.
        Dim AreaX As CellRange = SheetSalary.GetDataRange()
        Dim LastRow As Integer = AreaX.BottomRowIndex
        ' Updates are suspended while the sheet is read, and EndUpdate in Finally resumes
        ' them.
        DocumentX.BeginUpdate()
        CreateLog("Filling Salary .. start", "Excel 24Q", "FillSalaryDetails_DT")
        StartWaiting()
        iDeducteeInfo = 0
        Try
            With sheetDeductor
                ' CurRow starts at index 2, the third sheet row. If LastRow is below 2, the loop
                ' body never runs and the table stays empty.
                For CurRow = 2 To LastRow
                    Dim HeaderDescrpt As String = CType(SheetSalary.Cells.Item(CurRow, 27), Range).DisplayText.ToString.ToUpper
                    ' The message shows LastRow + 1, the number of rows from index 0 to LastRow,
                    ' and iDeducteeInfo, the count of rows visited so far. For LastRow 9, the
                    ' fourth pass reads total 10, current 3.
                    StartWaiting("Total Salary Details Row Is:" & LastRow + 1 & " Current Row Is:" & iDeducteeInfo)
                    ' A row with a blank marker in column 27 is skipped entirely, even if its
                    ' other cells hold values.
                    If HeaderDescrpt <> "" Then
                        NewRow = DT_SalaryDetails.NewRow
                        NewRow("EmpSerial") = CType(SheetSalary.Cells.Item(CurRow, 0), Range).DisplayText.ToString
                        NewRow("EmpPAN") = CType(SheetSalary.Cells.Item(CurRow, 1), Range).DisplayText.ToString
                        NewRow("PANRef") = CType(SheetSalary.Cells.Item(CurRow, 2), Range).DisplayText.ToString
                        ' Only the name goes through ReplaceSplChr; PAN, reference and category
                        ' text are stored exactly as displayed.
                        NewRow("EmpName") = ReplaceSplChr(CType(SheetSalary.Cells.Item(CurRow, 3), Range).DisplayText.ToString)
                        NewRow("EmpCategory") = CType(SheetSalary.Cells.Item(CurRow, 4), Range).DisplayText.ToString
                        NewRow("EmpFrom") = CType(SheetSalary.Cells.Item(CurRow, 5), Range).DisplayText.ToString
                        NewRow("EmpTo") = CType(SheetSalary.Cells.Item(CurRow, 6), Range).DisplayText.ToString
                        ' Val reads only the leading number of the displayed text. "45000" gives
                        ' 45000 and a blank cell gives 0, but "45,000" gives 45 because Val stops
                        ' at the comma, so the column's display format decides what is stored.
                        NewRow("TotalSalary") = Val(CType(SheetSalary.Cells.Item(CurRow, 7), Range).DisplayText.ToString)
                        NewRow("Deduction16ii") = Val(CType(SheetSalary.Cells.Item(CurRow, 8), Range).DisplayText.ToString)
                        NewRow("Deduction16iii") = Val(CType(SheetSalary.Cells.Item(CurRow, 9), Range).DisplayText.ToString)
                        ' These three amounts are not read from the sheet; every row gets zero.
                        NewRow("Valueofperquisites_Us_172") = 0
                        NewRow("Profitsinlieuofsalary_US_173_asForm12BA") = 0
                        NewRow("Deduction16ia_stddeduction") = 0
                        ' The total is computed from the two deductions already stored rather than
                        ' read from column 10, which this method never reads. For example, 2400
                        ' and 2500 give 4900.
                        NewRow("Total16Deduction") = Val(NewRow("Deduction16ii")) + Val(NewRow("Deduction16iii"))
                        NewRow("TaxableSalary") = Val(CType(SheetSalary.Cells.Item(CurRow, 11), Range).DisplayText.ToString)
                        NewRow("OtherIncome") = Val(CType(SheetSalary.Cells.Item(CurRow, 12), Range).DisplayText.ToString)
                        NewRow("GrossTotalIncome") = Val(CType(SheetSalary.Cells.Item(CurRow, 13), Range).DisplayText.ToString)
                        NewRow("Ded80CCE") = Val(CType(SheetSalary.Cells.Item(CurRow, 14), Range).DisplayText.ToString)
                        NewRow("Ded80CCF") = Val(CType(SheetSalary.Cells.Item(CurRow, 15), Range).DisplayText.ToString)
                        NewRow("OtherDeduction") = Val(CType(SheetSalary.Cells.Item(CurRow, 16), Range).DisplayText.ToString)
                        NewRow("TotalDeduction") = Val(CType(SheetSalary.Cells.Item(CurRow, 17), Range).DisplayText.ToString)
                        NewRow("TotalTax") = Val(CType(SheetSalary.Cells.Item(CurRow, 18), Range).DisplayText.ToString)
                        NewRow("IncomeTax") = Val(CType(SheetSalary.Cells.Item(CurRow, 19), Range).DisplayText.ToString)
                        NewRow("Surcharge") = Val(CType(SheetSalary.Cells.Item(CurRow, 20), Range).DisplayText.ToString) 'Surcharge
                        NewRow("Cess") = Val(CType(SheetSalary.Cells.Item(CurRow, 21), Range).DisplayText.ToString)
                        NewRow("Reliefus89") = Val(CType(SheetSalary.Cells.Item(CurRow, 22), Range).DisplayText.ToString)
                        NewRow("NetIncomeTax") = Val(CType(SheetSalary.Cells.Item(CurRow, 23), Range).DisplayText.ToString)
                        NewRow("TotalTaxDeducted") = Val(CType(SheetSalary.Cells.Item(CurRow, 24), Range).DisplayText.ToString)
                        ' Deducted and deposited both come from column 24, so the two fields
                        ' always hold the same value.
                        NewRow("TotalTaxDeposited") = Val(CType(SheetSalary.Cells.Item(CurRow, 24), Range).DisplayText.ToString)
                        NewRow("Shortfall") = Val(CType(SheetSalary.Cells.Item(CurRow, 25), Range).DisplayText.ToString)
                        NewRow("PreviousGrossTotal") = Val(CType(SheetSalary.Cells.Item(CurRow, 26), Range).DisplayText.ToString)
                        ' The marker is compared upper-cased, so "delete", "Add" and "pan modify"
                        ' all match. Any other non-blank marker passes the row filter but leaves
                        ' TypeOfChange unassigned.
                        If CType(SheetSalary.Cells.Item(CurRow, 27), Range).DisplayText.ToString.ToUpper = "Delete".ToUpper Then
                            NewRow("TypeOfChange") = "D"
                        ElseIf CType(SheetSalary.Cells.Item(CurRow, 27), Range).DisplayText.ToString.ToUpper = "ADD" Then
                            NewRow("TypeOfChange") = "A"
                        ElseIf CType(SheetSalary.Cells.Item(CurRow, 27), Range).DisplayText.ToString.ToUpper = "Pan Modify".ToUpper Then
                            NewRow("TypeOfChange") = "PM"
                        End If
                        ' EmpRecordNo comes from column 49 (AX), past the marker column; columns
                        ' 28 to 48 are not read.
                        NewRow("EmpRecordNo") = Val(CType(SheetSalary.Cells.Item(CurRow, 49), Range).DisplayText.ToString)
                        ' The row is appended only after every field is set, so an exception from
                        ' any cell read leaves it out of the table.
                        DT_SalaryDetails.Rows.Add(NewRow)
                    End If
                    ' The counter advances for every visited row, kept or skipped, so it tracks
                    ' sheet position, not the number of rows added.
                    iDeducteeInfo = iDeducteeInfo + 1
                Next
            End With
            ' AcceptChanges moves the added rows from the Added state to Unchanged. When LastRow
            ' is 0 the call is skipped, and no rows were added in that case anyway.
            If LastRow > 0 Then
                DT_SalaryDetails.AcceptChanges()
            End If
            FinishWaiting()
            CreateLog("Filling Salary .. End", "Excel 24Q", "FillSalaryDetails_DT")
        Catch ex As Exception
            FinishWaiting()
            CreateLog(ex, Me.Name, "FillSalaryDetails_DT")
            MsgBox(ex.Message.ToString)

        Finally
            ' EndUpdate runs on both success and failure, pairing with the BeginUpdate above.
            DocumentX.EndUpdate()
        End Try
    End Sub
    ''' <summary>
    ''' Same flow as FillSalaryDetails_DT, but for the "Salary Details New" layout. The marker sits
    ''' in column 59 (BH), and there is no PAN reference column, so the fields from EmpName onward
    ''' move one column left. Each row also carries landlord, lender and superannuation data, and
    ''' EmpName is stored here without ReplaceSplChr.
    ''' </summary>
    Private Sub FillSalaryDetailsNew_DT()
        CreateSalaryDetails_table()
        Dim CurRow As Double
        iDeducteeInfo = 0
        Dim CurSal_Excel As Boolean
        Dim PrevSal_Excel As Boolean
        Dim NewRow As DataRow
        ' Same four-character requirement on sheetDeductor cell (30,1) as in FillSalaryDetails_DT,
        ' and this read also happens before the Try block.
        AccYear = CType(sheetDeductor.Cells.Item(30, 1), Range).DisplayText.ToString.Substring(0, 4)
        Dim DocumentX As IWorkbook
        DocumentX = (Me.SpreadsheetControl1.Document)
        SheetSalary = DocumentX.Worksheets("Salary Details New")
        Dim AreaX As CellRange = SheetSalary.GetDataRange()
        Dim LastRow As Integer = AreaX.BottomRowIndex
        DocumentX.BeginUpdate()
        CreateLog("Filling Salary .. start", "Excel 24Q", "FillSalaryDetailsNew_DT")
        StartWaiting()
        iDeducteeInfo = 0
        Try
            With sheetDeductor
                For CurRow = 2 To LastRow
                    ' The row filter uses column 59, so a row with a blank marker is skipped even
                    ' if its salary cells are filled.
                    Dim HeaderDescrpt As String = CType(SheetSalary.Cells.Item(CurRow, 59), Range).DisplayText.ToString.ToUpper
                    StartWaiting("Total Salary Details Row Is:" & LastRow + 1 & " Current Row Is:" & iDeducteeInfo)
                    If HeaderDescrpt <> "" Then
                        NewRow = DT_SalaryDetails.NewRow
                        NewRow("EmpSerial") = CType(SheetSalary.Cells.Item(CurRow, 0), Range).DisplayText.ToString
                        NewRow("EmpPAN") = CType(SheetSalary.Cells.Item(CurRow, 1), Range).DisplayText.ToString
                        NewRow("EmpName") = CType(SheetSalary.Cells.Item(CurRow, 2), Range).DisplayText.ToString
                        NewRow("EmpCategory") = CType(SheetSalary.Cells.Item(CurRow, 3), Range).DisplayText.ToString
                        NewRow("EmpFrom") = CType(SheetSalary.Cells.Item(CurRow, 4), Range).DisplayText.ToString
                        NewRow("EmpTo") = CType(SheetSalary.Cells.Item(CurRow, 5), Range).DisplayText.ToString
                        ' These two taxable amounts are stored as displayed text rather than
                        ' passed through Val, so they keep the cell's formatting.
                        NewRow("TaxableAmtonwhichtaxdeduct") = CType(SheetSalary.Cells.Item(CurRow, 6), Range).DisplayText.ToString
                        NewRow("ReportedTaxableAmtonwhichtaxdeduct") = CType(SheetSalary.Cells.Item(CurRow, 7), Range).DisplayText.ToString
                        NewRow("TotalSalary") = Val(CType(SheetSalary.Cells.Item(CurRow, 8), Range).DisplayText.ToString)
                        NewRow("Deduction16ii") = Val(CType(SheetSalary.Cells.Item(CurRow, 9), Range).DisplayText.ToString)
                        NewRow("Deduction16iii") = Val(CType(SheetSalary.Cells.Item(CurRow, 10), Range).DisplayText.ToString)
                        NewRow("Valueofperquisites_Us_172") = 0
                        NewRow("Profitsinlieuofsalary_US_173_asForm12BA") = 0
                        NewRow("Deduction16ia_stddeduction") = 0
                        ' Column 11 is not read; the total is the sum of the two deduction fields
                        ' just stored. The "" & prefix turns each stored value into a string
                        ' before Val parses it.
                        NewRow("Total16Deduction") = Val("" & NewRow("Deduction16ii")) +
                                                    +Val("" & NewRow("Deduction16iii"))
                        NewRow("TaxableSalary") = Val(CType(SheetSalary.Cells.Item(CurRow, 12), Range).DisplayText.ToString)
                        NewRow("OtherIncome") = Val(CType(SheetSalary.Cells.Item(CurRow, 13), Range).DisplayText.ToString)
                        NewRow("GrossTotalIncome") = Val(CType(SheetSalary.Cells.Item(CurRow, 14), Range).DisplayText.ToString)
                        NewRow("Ded80CCE") = Val(CType(SheetSalary.Cells.Item(CurRow, 15), Range).DisplayText.ToString)
                        NewRow("Ded80CCF") = Val(CType(SheetSalary.Cells.Item(CurRow, 16), Range).DisplayText.ToString)
                        NewRow("OtherDeduction") = Val(CType(SheetSalary.Cells.Item(CurRow, 17), Range).DisplayText.ToString)
                        NewRow("TotalDeduction") = Val(CType(SheetSalary.Cells.Item(CurRow, 18), Range).DisplayText.ToString)
                        NewRow("TotalTax") = Val(CType(SheetSalary.Cells.Item(CurRow, 19), Range).DisplayText.ToString)
                        NewRow("IncomeTax") = Val(CType(SheetSalary.Cells.Item(CurRow, 20), Range).DisplayText.ToString)
                        NewRow("Surcharge") = Val(CType(SheetSalary.Cells.Item(CurRow, 21), Range).DisplayText.ToString) 'Surcharge
                        NewRow("Cess") = Val(CType(SheetSalary.Cells.Item(CurRow, 22), Range).DisplayText.ToString)
                        NewRow("Reliefus89") = Val(CType(SheetSalary.Cells.Item(CurRow, 23), Range).DisplayText.ToString)
                        NewRow("NetIncomeTax") = Val(CType(SheetSalary.Cells.Item(CurRow, 24), Range).DisplayText.ToString)
                        NewRow("TotalTaxDeducted") = Val(CType(SheetSalary.Cells.Item(CurRow, 25), Range).DisplayText.ToString)
                        ' As in the older layout, deducted and deposited share one cell, here
                        ' column 25.
                        NewRow("TotalTaxDeposited") = Val(CType(SheetSalary.Cells.Item(CurRow, 25), Range).DisplayText.ToString)
                        NewRow("ReportedAmtofTDSbyPreviousEmployer") = Val(CType(SheetSalary.Cells.Item(CurRow, 26), Range).DisplayText.ToString)
                        NewRow("TotalAmtofTDSbyCurrentEmployer") = Val(CType(SheetSalary.Cells.Item(CurRow, 27), Range).DisplayText.ToString)
                        NewRow("Shortfall") = Val(CType(SheetSalary.Cells.Item(CurRow, 28), Range).DisplayText.ToString)
                        ' This flag and the rent flag in column 31 are stored as raw text, with no
                        ' default for a blank cell, unlike the lender and trustee flags below.
                        NewRow("Whethertaxdeducted_at_higher_rate") = CType(SheetSalary.Cells.Item(CurRow, 29), Range).DisplayText.ToString
                        NewRow("PreviousGrossTotal") = Val(CType(SheetSalary.Cells.Item(CurRow, 30), Range).DisplayText.ToString)
                        NewRow("Whether_RentPayment_Exceeds_1Lakh") = CType(SheetSalary.Cells.Item(CurRow, 31), Range).DisplayText.ToString
                        NewRow("PANCount_Landlord") = Val(CType(SheetSalary.Cells.Item(CurRow, 32), Range).DisplayText.ToString)
                        ' When the count is positive, all four PAN/name pairs are read from
                        ' columns 33 to 40 whatever the count is, so a count of 2 still copies
                        ' pairs 3 and 4. A count of 0, or a non-numeric cell that Val turns into
                        ' 0, fills all eight fields with a single space instead of an empty
                        ' string.
                        If Val(NewRow("PANCount_Landlord")) > 0 Then
                            NewRow("PAN_Landlord1") = CType(SheetSalary.Cells.Item(CurRow, 33), Range).DisplayText.ToString
                            NewRow("Name_Landlord1") = CType(SheetSalary.Cells.Item(CurRow, 34), Range).DisplayText.ToString
                            NewRow("PAN_Landlord2") = CType(SheetSalary.Cells.Item(CurRow, 35), Range).DisplayText.ToString
                            NewRow("Name_Landlord2") = CType(SheetSalary.Cells.Item(CurRow, 36), Range).DisplayText.ToString
                            NewRow("PAN_Landlord3") = CType(SheetSalary.Cells.Item(CurRow, 37), Range).DisplayText.ToString
                            NewRow("Name_Landlord3") = CType(SheetSalary.Cells.Item(CurRow, 38), Range).DisplayText.ToString
                            NewRow("PAN_Landlord4") = CType(SheetSalary.Cells.Item(CurRow, 39), Range).DisplayText.ToString
                            NewRow("Name_Landlord4") = CType(SheetSalary.Cells.Item(CurRow, 40), Range).DisplayText.ToString
                        Else
                            NewRow("PAN_Landlord1") = " "
                            NewRow("Name_Landlord1") = " "
                            NewRow("PAN_Landlord2") = " "
                            NewRow("Name_Landlord2") = " "
                            NewRow("PAN_Landlord3") = " "
                            NewRow("Name_Landlord3") = " "
                            NewRow("PAN_Landlord4") = " "
                            NewRow("Name_Landlord4") = " "
                        End If
                        NewRow("Whether_Interestpaid_to_Lender") = CType(SheetSalary.Cells.Item(CurRow, 41), Range).DisplayText.ToString
                        ' A blank flag is replaced with "N", so this field is never an empty
                        ' string after this step.
                        If NewRow("Whether_Interestpaid_to_Lender") = "" Then
                            NewRow("Whether_Interestpaid_to_Lender") = "N"
                        End If
                        NewRow("PANCount_Lender") = Val(CType(SheetSalary.Cells.Item(CurRow, 42), Range).DisplayText.ToString)
                        ' Lender pairs follow the landlord rule: a positive count copies columns
                        ' 43 to 50 in full, otherwise all eight fields get a single space.
                        If Val(NewRow("PANCount_Lender")) > 0 Then
                            NewRow("PAN_Lender1") = CType(SheetSalary.Cells.Item(CurRow, 43), Range).DisplayText.ToString
                            NewRow("Name_Lender1") = CType(SheetSalary.Cells.Item(CurRow, 44), Range).DisplayText.ToString
                            NewRow("PAN_Lender2") = CType(SheetSalary.Cells.Item(CurRow, 45), Range).DisplayText.ToString
                            NewRow("Name_Lender2") = CType(SheetSalary.Cells.Item(CurRow, 46), Range).DisplayText.ToString
                            NewRow("PAN_Lender3") = CType(SheetSalary.Cells.Item(CurRow, 47), Range).DisplayText.ToString
                            NewRow("Name_Lender3") = CType(SheetSalary.Cells.Item(CurRow, 48), Range).DisplayText.ToString
                            NewRow("PAN_Lender4") = CType(SheetSalary.Cells.Item(CurRow, 49), Range).DisplayText.ToString
                            NewRow("Name_Lender4") = CType(SheetSalary.Cells.Item(CurRow, 50), Range).DisplayText.ToString
                        Else
                            NewRow("PAN_Lender1") = " "
                            NewRow("Name_Lender1") = " "
                            NewRow("PAN_Lender2") = " "
                            NewRow("Name_Lender2") = " "
                            NewRow("PAN_Lender3") = " "
                            NewRow("Name_Lender3") = " "
                            NewRow("PAN_Lender4") = " "
                            NewRow("Name_Lender4") = " "
                        End If
                        NewRow("Whether_contributions_paid_by_trustees") = CType(SheetSalary.Cells.Item(CurRow, 51), Range).DisplayText.ToString
                        ' A blank trustee flag defaults to "N", the same way as the lender flag.
                        If NewRow("Whether_contributions_paid_by_trustees") = "" Then
                            NewRow("Whether_contributions_paid_by_trustees") = "N"
                        End If
                        NewRow("Name_superannuationfund") = CType(SheetSalary.Cells.Item(CurRow, 52), Range).DisplayText.ToString
                        ' Contribution dates are kept as displayed text, so the cell's date format
                        ' passes through unchanged.
                        NewRow("Datefrom_Contributions") = CType(SheetSalary.Cells.Item(CurRow, 53), Range).DisplayText.ToString
                        NewRow("Dateto_Contributions") = CType(SheetSalary.Cells.Item(CurRow, 54), Range).DisplayText.ToString
                        NewRow("AmountPaid_Contributions") = Val(CType(SheetSalary.Cells.Item(CurRow, 55), Range).DisplayText.ToString)
                        NewRow("RateofDeduction") = Val(CType(SheetSalary.Cells.Item(CurRow, 56), Range).DisplayText.ToString)
                        NewRow("Taxdeducted_superannuationfund") = Val(CType(SheetSalary.Cells.Item(CurRow, 57), Range).DisplayText.ToString)
                        NewRow("GrossTotalIncome_superannuationfund") = Val(CType(SheetSalary.Cells.Item(CurRow, 58), Range).DisplayText.ToString)
                        ' Same case-insensitive marker mapping as the older layout, read from
                        ' column 59.
                        If CType(SheetSalary.Cells.Item(CurRow, 59), Range).DisplayText.ToString.ToUpper = "Delete".ToUpper Then
                            NewRow("TypeOfChange") = "D"
                        ElseIf CType(SheetSalary.Cells.Item(CurRow, 59), Range).DisplayText.ToString.ToUpper = "ADD" Then
                            NewRow("TypeOfChange") = "A"
                        ElseIf CType(SheetSalary.Cells.Item(CurRow, 59), Range).DisplayText.ToString.ToUpper = "Pan Modify".ToUpper Then
                            NewRow("TypeOfChange") = "PM"
                        End If
                        ' EmpRecordNo comes from column 80 (CC); columns 60 to 79 are not read.
                        NewRow("EmpRecordNo") = Val(CType(SheetSalary.Cells.Item(CurRow, 80), Range).DisplayText.ToString)
                        DT_SalaryDetails.Rows.Add(NewRow)
                    End If
                    iDeducteeInfo = iDeducteeInfo + 1
                Next
            End With
            If LastRow > 0 Then
                DT_SalaryDetails.AcceptChanges()
            End If
            FinishWaiting()
            CreateLog("Filling Salary .. End", "Excel 24Q", "FillSalaryDetailsNew_DT")
        Catch ex As Exception
            ' Rows appended before the failure stay in the table in the Added state.
            FinishWaiting()
            CreateLog(ex, Me.Name, "FillSalaryDetailsNew_DT")
            MsgBox(ex.Message.ToString)

        Finally
            DocumentX.EndUpdate()
        End Try
    End Sub
    ''' <summary>
    ''' Handles Label11.Click with an empty body, so clicking the label has no effect.
    ''' </summary>
    Private Sub Label11_Click(sender As Object, e As EventArgs) Handles Label11.Click
    End Sub

End Class
