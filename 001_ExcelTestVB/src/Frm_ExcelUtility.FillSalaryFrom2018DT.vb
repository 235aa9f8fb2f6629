' Reads employee salary rows from the SalaryDetailsNew worksheet of the spreadsheet control's
' workbook and copies them into DT_SalaryDetails, one DataRow per sheet row. It calls
' CreateSalaryDetails2018_table first to prepare that table. Each row is read by fixed column
' index: most amounts pass through Val, a few totals are computed from other columns, and blank
' yes/no flags default to N. Only rows with text in column 94 become DataRows, and that text is
' turned into a short change code. The workbook stays in batch update mode for the whole scan, and
' the shared form fields AccYear, iDeducteeInfo and SalaryRows are set or reset along the way.
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraSpreadsheet.Model
Imports DevExpress.Utils
Imports Newtonsoft.Json
Imports System.Net.Http
Imports System.Text
Imports System.Web

Imports DevEx = DevExpress.Spreadsheet

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Errors are not rethrown. Any exception ends the scan, closes an open batch update, hides the
    ''' wait indicator, and is logged and shown in a message box, so a caller cannot tell from the
    ''' call alone that loading failed.
    ''' </summary>
    Private Sub FillSalaryNewfromfy2018_DT()

        ' Called before DT_SalaryDetails.NewRow is used, so the rows built below go into whatever
        ' table this call leaves in DT_SalaryDetails.
        CreateSalaryDetails2018_table()
        Dim msg2 As New System.Text.StringBuilder
        ' Reset so that the count kept at the end of each loop pass starts from zero for this
        ' scan.
        iDeducteeInfo = 0
        Dim dr As DataRow
        Dim i As Double
        Dim batchUpdating As Boolean = False
        Try
            ' SalaryRows is only reset here; nothing in this method increases it.
            SalaryRows = 0

            ' Takes the first four characters of the display text in row 30, column 1 of the
            ' deductor sheet. Text shorter than four characters makes Substring throw, which jumps
            ' to the Catch block before any batch update starts.
            AccYear = sheetDeductor.Cells(30, 1).DisplayText.ToString.Substring(0, 4)
            workbook = SpreadsheetControl1.Document
            SheetSalary = workbook.Worksheets("SalaryDetailsNew")
            ' BottomRowIndex is zero-based and is the last index the loop may reach, so data
            ' ending at index 1 or less gives a loop that never runs.
            Dim RowNo As Integer = SheetSalary.GetDataRange.BottomRowIndex
            CType(workbook, DevExpress.Utils.IBatchUpdateable).BeginUpdate()
            ' Records that BeginUpdate succeeded, so the Catch block calls EndUpdate only when a
            ' batch is actually open.
            batchUpdating = True
            CreateLog("Filling Salary .. start", "Excel 24Q", "FillSalaryNewfromfy2018_DT")
            StartWaiting("")

            ' Starts at index 2, so the first two sheet rows are never read as data; i only takes
            ' whole values because the step is 1.
            For i = 2 To RowNo

                ' Stops at the first row whose serial and name columns are both blank, even if
                ' later rows hold data. A row with only one of the two blank is still processed.
                If Trim(SheetSalary.Cells(i, 0).DisplayText.ToString) = "" And Trim(SheetSalary.Cells(i, 3).DisplayText.ToString) = "" Then
                    Exit For
                End If

                ' Rows with no text in column 94 produce no DataRow. The test trims, so a cell
                ' holding only spaces also counts as blank.
                If SheetSalary.Cells(i, 94).DisplayText.ToString.ToUpper().Trim() = "" Then

                Else

                    dr = DT_SalaryDetails.NewRow

                    Dim TypeOfChange = SheetSalary.Cells(i, 93).DisplayText.Trim.ToUpper

                    ' Val reads leading numeric characters and returns 0 for blank or non-numeric
                    ' text, so a malformed amount loads as 0 or as a truncated number instead of
                    ' raising an error.
                    dr("EmpSerial") = Val(SheetSalary.Cells(i, 0).DisplayText)
                    dr("EmpPAN") = SheetSalary.Cells(i, 1).DisplayText.ToString
                    dr("PANRef") = SheetSalary.Cells(i, 2).DisplayText.ToString
                    dr("EmpName") = SheetSalary.Cells(i, 3).DisplayText.ToString
                    dr("EmpCategory") = SheetSalary.Cells(i, 4).DisplayText.ToString
                    dr("EmpFrom") = SheetSalary.Cells(i, 5).DisplayText.ToString
                    dr("EmpTo") = SheetSalary.Cells(i, 6).DisplayText.ToString
                    dr("GrossSalary_undersection_171") = Val(SheetSalary.Cells(i, 7).DisplayText.ToString)
                    dr("Valueofperquisites_Us_172") = Val(SheetSalary.Cells(i, 8).DisplayText.ToString)
                    dr("Profitsinlieuofsalary_US_173_asForm12BA") = Val(SheetSalary.Cells(i, 9).DisplayText.ToString)
                    ' Computed rather than read: columns 7, 8 and 9 are summed, so 500000 + 20000
                    ' + 0 gives 520000. Column 10 is never read.
                    dr("TaxableAmount_deducted_by_currentemployer") = Val(SheetSalary.Cells(i, 7).DisplayText.ToString) + Val(SheetSalary.Cells(i, 8).DisplayText.ToString) + Val(SheetSalary.Cells(i, 9).DisplayText.ToString)
                    dr("Totalamountofgrosssalary_received_from_current_employer") = Val(dr("TaxableAmount_deducted_by_currentemployer"))
                    dr("ReportedTaxableAmount") = Val(SheetSalary.Cells(i, 11).DisplayText.ToString)
                    ' Adds column 11 to the gross total, so 520000 plus 30000 reported gives
                    ' 550000. Column 12 is never read.
                    dr("TotalSalary") = Val(dr("Totalamountofgrosssalary_received_from_current_employer")) + Val(dr("ReportedTaxableAmount"))
                    dr("TravelConcession_us_105") = Val(SheetSalary.Cells(i, 13).DisplayText.ToString)
                    dr("Deathcumretirementgratuity_us_1010") = Val(SheetSalary.Cells(i, 14).DisplayText.ToString)
                    dr("CommutedPension_us_1010A") = Val(SheetSalary.Cells(i, 15).DisplayText.ToString)
                    dr("Leavesalaryencashment_us_1010AA") = Val(SheetSalary.Cells(i, 16).DisplayText.ToString)
                    dr("HouseRentallowance_us_1013A") = Val(SheetSalary.Cells(i, 17).DisplayText.ToString)
                    dr("OtherExemption_us_10") = Val(SheetSalary.Cells(i, 18).DisplayText.ToString)
                    ' Unlike the section 16 total below, this total is taken as typed in column 19
                    ' and is not summed from columns 13 to 18.
                    dr("TotalExemption_us_10") = Val(SheetSalary.Cells(i, 19).DisplayText.ToString)
                    dr("Deduction16ia_stddeduction") = Val(SheetSalary.Cells(i, 20).DisplayText.ToString)
                    dr("Deduction16ii") = Val(SheetSalary.Cells(i, 21).DisplayText.ToString)
                    dr("Deduction16iii") = Val(SheetSalary.Cells(i, 22).DisplayText.ToString)
                    ' Sums the three values just stored from columns 20 to 22, for example 50000 +
                    ' 0 + 2500 = 52500.
                    dr("Total16Deduction") = Val(dr("Deduction16ia_stddeduction")) + Val(dr("Deduction16ii")) + Val(dr("Deduction16iii"))
                    dr("IncomeChargeableAmount") = Val(SheetSalary.Cells(i, 23).DisplayText.ToString)
                    dr("OtherIncomeandLossfromProperty") = Val(SheetSalary.Cells(i, 24).DisplayText.ToString)
                    dr("Income_from_othersources") = Val(SheetSalary.Cells(i, 25).DisplayText.ToString)
                    dr("GrossTotalIncome") = Val(SheetSalary.Cells(i, 26).DisplayText.ToString)
                    dr("Deduction80C") = Val(SheetSalary.Cells(i, 27).DisplayText.ToString)
                    dr("Deductible80C") = Val(SheetSalary.Cells(i, 28).DisplayText.ToString)
                    dr("Deduction80CCC") = Val(SheetSalary.Cells(i, 29).DisplayText.ToString)
                    dr("Deductible80CCC") = Val(SheetSalary.Cells(i, 30).DisplayText.ToString)
                    dr("Deduction80CCD_1") = Val(SheetSalary.Cells(i, 31).DisplayText.ToString)
                    dr("Deductible80CCD_1") = Val(SheetSalary.Cells(i, 32).DisplayText.ToString)
                    dr("Deduction80CCD_IB") = Val(SheetSalary.Cells(i, 33).DisplayText.ToString)
                    dr("Deductible80CCD_IB") = Val(SheetSalary.Cells(i, 34).DisplayText.ToString)
                    dr("Deduction80CCD_2") = Val(SheetSalary.Cells(i, 35).DisplayText.ToString)
                    dr("Deductible80CCD_2") = Val(SheetSalary.Cells(i, 36).DisplayText.ToString)
                    dr("Deduction80D") = Val(SheetSalary.Cells(i, 37).DisplayText.ToString)
                    dr("Deductible80D") = Val(SheetSalary.Cells(i, 38).DisplayText.ToString)
                    dr("Deduction80E") = Val(SheetSalary.Cells(i, 39).DisplayText.ToString)
                    dr("Deductible80E") = Val(SheetSalary.Cells(i, 40).DisplayText.ToString)
                    dr("Deduction80G") = Val(SheetSalary.Cells(i, 41).DisplayText.ToString)
                    dr("Qual80G") = Val(SheetSalary.Cells(i, 42).DisplayText.ToString)
                    dr("Deductible80G") = Val(SheetSalary.Cells(i, 43).DisplayText.ToString)
                    dr("Deduction80TTA") = Val(SheetSalary.Cells(i, 44).DisplayText.ToString)
                    dr("Qual80TTA") = Val(SheetSalary.Cells(i, 45).DisplayText.ToString)
                    dr("Deductible80TTA") = Val(SheetSalary.Cells(i, 46).DisplayText.ToString)
                    dr("OtherDeduction_chapterVIA") = Val(SheetSalary.Cells(i, 47).DisplayText.ToString)
                    dr("OtherQual_chapterVIA") = Val(SheetSalary.Cells(i, 48).DisplayText.ToString)
                    dr("OtherDeductible_chapterVIA") = Val(SheetSalary.Cells(i, 49).DisplayText.ToString)
                    dr("TotalDeduction_chapterVIA") = Val(SheetSalary.Cells(i, 50).DisplayText.ToString)
                    dr("TotalTaxableIncome") = Val(SheetSalary.Cells(i, 51).DisplayText.ToString)
                    dr("IncomeTax") = Val(SheetSalary.Cells(i, 52).DisplayText.ToString)
                    dr("Rebateus87A") = Val(SheetSalary.Cells(i, 53).DisplayText.ToString)
                    dr("Surcharge") = Val(SheetSalary.Cells(i, 54).DisplayText.ToString)
                    dr("Cess") = Val(SheetSalary.Cells(i, 55).DisplayText.ToString)
                    dr("Reliefus89") = Val(SheetSalary.Cells(i, 56).DisplayText.ToString)
                    dr("NetIncomeTax") = Val(SheetSalary.Cells(i, 57).DisplayText.ToString)
                    dr("TotalTaxDeducted") = Val(SheetSalary.Cells(i, 58).DisplayText.ToString)
                    dr("ReportedAmountofTDS") = Val(SheetSalary.Cells(i, 59).DisplayText.ToString)
                    dr("TotalTaxDeducted_WholeYear") = Val(SheetSalary.Cells(i, 60).DisplayText.ToString)
                    dr("Shortfall") = Val(SheetSalary.Cells(i, 61).DisplayText.ToString)
                    dr("TaxDeductedatHigherRate") = SheetSalary.Cells(i, 62).DisplayText.ToString
                    dr("Whether_RentPayment_Exceeds_1Lakh") = SheetSalary.Cells(i, 63).DisplayText.ToString
                    ' Only an exactly empty display text becomes N. The value is neither trimmed
                    ' nor upper-cased, so a lowercase y or a cell of spaces is kept as typed.
                    ' Columns 63, 73 and 83 follow the same rule.
                    If SheetSalary.Cells(i, 62).DisplayText.ToString = "" Then
                        dr("TaxDeductedatHigherRate") = "N"
                    End If
                    If SheetSalary.Cells(i, 63).DisplayText.ToString = "" Then
                        dr("Whether_RentPayment_Exceeds_1Lakh") = "N"
                    End If
                    ' The count and the four PAN/name pairs are copied independently, and the
                    ' count is not checked against how many pairs are filled. The lender block
                    ' below works the same way.
                    dr("PANCount_Landlord") = Val(SheetSalary.Cells(i, 64).DisplayText.ToString)
                    dr("PAN_Landlord1") = SheetSalary.Cells(i, 65).DisplayText.ToString
                    dr("Name_Landlord1") = SheetSalary.Cells(i, 66).DisplayText.ToString
                    dr("PAN_Landlord2") = SheetSalary.Cells(i, 67).DisplayText.ToString
                    dr("Name_Landlord2") = SheetSalary.Cells(i, 68).DisplayText.ToString
                    dr("PAN_Landlord3") = SheetSalary.Cells(i, 69).DisplayText.ToString
                    dr("Name_Landlord3") = SheetSalary.Cells(i, 70).DisplayText.ToString
                    dr("PAN_Landlord4") = SheetSalary.Cells(i, 71).DisplayText.ToString
                    dr("Name_Landlord4") = SheetSalary.Cells(i, 72).DisplayText.ToString
                    dr("Whether_Interestpaid_to_Lender") = SheetSalary.Cells(i, 73).DisplayText.ToString
                    If SheetSalary.Cells(i, 73).DisplayText.ToString = "" Then
                        dr("Whether_Interestpaid_to_Lender") = "N"
                    End If
                    dr("PANCount_Lender") = Val(SheetSalary.Cells(i, 74).DisplayText.ToString)
                    dr("PAN_Lender1") = SheetSalary.Cells(i, 75).DisplayText.ToString
                    dr("Name_Lender1") = SheetSalary.Cells(i, 76).DisplayText.ToString
                    dr("PAN_Lender2") = SheetSalary.Cells(i, 77).DisplayText.ToString
                    dr("Name_Lender2") = SheetSalary.Cells(i, 78).DisplayText.ToString
                    dr("PAN_Lender3") = SheetSalary.Cells(i, 79).DisplayText.ToString
                    dr("Name_Lender3") = SheetSalary.Cells(i, 80).DisplayText.ToString
                    dr("PAN_Lender4") = SheetSalary.Cells(i, 81).DisplayText.ToString
                    dr("Name_Lender4") = SheetSalary.Cells(i, 82).DisplayText.ToString
                    dr("Whether_contributions_paid_by_trustees") = SheetSalary.Cells(i, 83).DisplayText.ToString
                    If SheetSalary.Cells(i, 83).DisplayText.ToString = "" Then
                        dr("Whether_contributions_paid_by_trustees") = "N"
                    End If
                    dr("Name_superannuationfund") = SheetSalary.Cells(i, 84).DisplayText.ToString
                    ' Dates are stored as display text, so their format follows the sheet's cell
                    ' formatting and is not parsed.
                    dr("Datefrom_Contributions") = SheetSalary.Cells(i, 85).DisplayText.ToString
                    dr("Dateto_Contributions") = SheetSalary.Cells(i, 86).DisplayText.ToString
                    dr("AmountPaid_Contributions") = Val(SheetSalary.Cells(i, 87).DisplayText.ToString)
                    dr("RateofDeduction") = Val(SheetSalary.Cells(i, 88).DisplayText.ToString)
                    dr("Taxdeducted_superannuationfund") = Val(SheetSalary.Cells(i, 89).DisplayText.ToString)
                    dr("GrossTotalIncome_superannuationfund") = Val(SheetSalary.Cells(i, 90).DisplayText.ToString)
                    dr("OtherSplAllow") = Val(SheetSalary.Cells(i, 91).DisplayText.ToString)
                    dr("Reported_TDS_TCS") = Val(SheetSalary.Cells(i, 92).DisplayText.ToString)
                    dr("Whether_Opting_Taxtion") = SheetSalary.Cells(i, 93).DisplayText.ToString
                    ' Column 95 is skipped; the record number comes from column 96.
                    dr("EmpRecordNo") = Val(SheetSalary.Cells(i, 96).DisplayText.ToString)

                    ' "Delete", "ADD" and "Pan Modify" are matched case-insensitively.
                    ' Any other text in column 94 leaves TypeOfChange unset, and
                    ' the row is still added.
                    If SheetSalary.Cells(i, 94).DisplayText.ToString.ToUpper() = "Delete".ToUpper() Or SheetSalary.Cells(i, 94).DisplayText.ToString.ToUpper() = "Delete".ToUpper() Then
                        ' These comparisons do not trim, so text such as " Add " passes the blank
                        ' test above but matches no code.
                        dr("TypeOfChange") = "D"
                    ElseIf SheetSalary.Cells(i, 94).DisplayText.ToString.ToUpper() = "ADD" Or SheetSalary.Cells(i, 94).DisplayText.ToString.ToUpper() = "ADD" Then
                        dr("TypeOfChange") = "A"
                    ElseIf SheetSalary.Cells(i, 94).DisplayText.ToString.ToUpper() = "Pan Modify".ToUpper() Or SheetSalary.Cells(i, 94).DisplayText.ToString.ToUpper() = "Pan Modify".ToUpper() Then
                        dr("TypeOfChange") = "PM"
                    End If

                    ' Rows.Add leaves each row in the Added state until AcceptChanges below. If an
                    ' exception occurs, the rows added so far stay in the table in that state.
                    DT_SalaryDetails.Rows.Add(dr)

                End If

                ' Incremented for skipped rows too, so iDeducteeInfo ends as the number of rows
                ' visited from index 2 up to the stop row, not the number of DataRows added.
                iDeducteeInfo = iDeducteeInfo + 1

            Next

            ' The flag is cleared before EndUpdate, so if EndUpdate itself throws, the Catch block
            ' does not end the batch a second time.
            batchUpdating = False
            CType(workbook, DevExpress.Utils.IBatchUpdateable).EndUpdate()
            ' AcceptChanges marks every added row Unchanged. It is skipped when the data range
            ' ends at index 0, where the loop added nothing.
            If RowNo > 0 Then
                DT_SalaryDetails.AcceptChanges()
            End If
            FinishWaiting()
            CreateLog("Filling Salary .. End", "Excel 24Q", "FillSalaryNewfromfy2018_DT")
        Catch ex As Exception
            ' Failures before BeginUpdate, such as in the account-year read, leave the flag False,
            ' so no unmatched EndUpdate is attempted.
            If batchUpdating Then
                batchUpdating = False
                CType(workbook, DevExpress.Utils.IBatchUpdateable).EndUpdate()
            End If

            ' FinishWaiting runs here even when the failure came before StartWaiting was reached.
            FinishWaiting()
            CreateLog(ex, Me.Name, "FillSalaryNewfromfy2018_DT")

            MsgBox(ex.Message.ToString)
        End Try



    End Sub

End Class
