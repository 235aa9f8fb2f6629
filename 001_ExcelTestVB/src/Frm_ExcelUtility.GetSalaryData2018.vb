' Reads employee salary rows from the "SalaryDetailsNew" worksheet into the shared SalaryInf
' array, keeping only rows marked for deletion, addition or PAN modification, and also opens a
' web-login dialog. GetSalaryDataNew2018 resets SalaryRows and SalaryInf, then walks the sheet by
' zero-based row and column index. For each kept row it copies about ninety cells as display text,
' sums a few of them, fills blank yes/no flags with "N" and sets a change-type code. Any exception
' is logged and the wait indicator is closed, so the caller still gets whatever rows were filled
' before the failure.
Imports DevExpress.Spreadsheet
Imports DevExpress.Data.Filtering.Helpers
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Web
Imports System.Security.AccessControl
Imports DevExpress.Export.Xl
Imports DevExpress.XtraRichEdit.Commands.Internal
Imports WatiN.Core
Imports WatiN.Core.Logging
Imports Newtonsoft
Imports System.Web.Services
Imports ExcelTestVB.Frm_ExcelUtility
Imports ExcelTestVB.mdlConstant
Imports BrasatiaDownload
Imports BrasatiaDownload.Ext
Imports ExcelTestVB.mdlRegistrationCheck
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Fills SalaryInf from the sheet. Afterwards, SalaryRows is the count of rows scanned, not the
    ''' count of rows kept.
    ''' </summary>
    Private Sub GetSalaryDataNew2018()
        Dim DataArea As DevExpress.Spreadsheet.CellRange

        Try
            ' Resetting to a single-element array drops any rows left over from an earlier load,
            ' since later rows are added only by ReDim Preserve.
            SalaryRows = 0
            ReDim SalaryInf(SalaryRows)
            ' Called after the reset and before any cell is read.
            InitiateSalaryType()

            ' The sheet is shared form state; lookup is by tab name, so renaming the tab breaks
            ' the load.
            SheetSalary = SpreadsheetControl1.Document.Worksheets("SalaryDetailsNew")
            DataArea = SheetSalary.GetDataRange()
            Dim row As Integer
            Dim ii As Integer
            ' BottomRowIndex is zero-based, so it is also the last row index the loop may reach.
            ii = DataArea.BottomRowIndex
            dblTotalNoSalary = ii
            CreateLog("GetSalaryDataNew2018 Checking.. start", "Excel 24Q", "GetSalaryDataNew2018")
            ' Row indexes are zero-based, so the scan begins at the third sheet row, below two
            ' header rows.
            For row = 2 To dblTotalNoSalary

                ' The scan stops at the first row whose name column (fourth column) is blank after
                ' trimming, so a gap in the data hides every row below it.
                If Trim(SheetSalary.Cells(row, 3).DisplayText.ToString()) = "" Then Exit For
                ' Only rows whose column 92 says Delete, ADD or PAN Modify, in any letter case,
                ' are kept. Other rows are skipped but still advance SalaryRows.
                If SheetSalary.Cells(row, 92).DisplayText.ToUpper = "Delete".ToUpper Or SheetSalary.Cells(row, 92).DisplayText.ToUpper = "ADD" Or SheetSalary.Cells(row, 92).DisplayText.ToUpper = "PAN Modify".ToUpper Then
                    ' The array is grown to the current SalaryRows index. Because skipped rows
                    ' also advance that index, the slots for them stay at their default values.
                    ReDim Preserve SalaryInf(SalaryRows)
                    SalaryInf(SalaryRows).EmpSerial = SheetSalary.Cells(row, 0).DisplayText.ToString
                    SalaryInf(SalaryRows).EmpPAN = SheetSalary.Cells(row, 1).DisplayText.ToString
                    SalaryInf(SalaryRows).PANRef = SheetSalary.Cells(row, 2).DisplayText.ToString
                    SalaryInf(SalaryRows).EmpName = SheetSalary.Cells(row, 3).DisplayText.ToString
                    SalaryInf(SalaryRows).EmpCategory = SheetSalary.Cells(row, 4).DisplayText.ToString
                    SalaryInf(SalaryRows).EmpFrom = SheetSalary.Cells(row, 5).DisplayText.ToString
                    SalaryInf(SalaryRows).EmpTo = SheetSalary.Cells(row, 6).DisplayText.ToString
                    SalaryInf(SalaryRows).GrossSalary_undersection_171 = SheetSalary.Cells(row, 7).DisplayText.ToString
                    SalaryInf(SalaryRows).Valueofperquisites_Us_172 = SheetSalary.Cells(row, 8).DisplayText.ToString
                    SalaryInf(SalaryRows).Profitsinlieuofsalary_US_173_asForm12BA = SheetSalary.Cells(row, 9).DisplayText.ToString

                    ' Val reads only the leading number and gives 0 for blank text. For example,
                    ' "500000", "20000" and "" give 520000. A display text such as "1,200" counts
                    ' as 1, because Val stops at the comma.
                    SalaryInf(SalaryRows).TaxableAmount_deducted_by_currentemployer = Val(SalaryInf(SalaryRows).GrossSalary_undersection_171) + Val(SalaryInf(SalaryRows).Valueofperquisites_Us_172) + Val(SalaryInf(SalaryRows).Profitsinlieuofsalary_US_173_asForm12BA)
                    SalaryInf(SalaryRows).Totalamountofgrosssalary_received_from_current_employer = SalaryInf(SalaryRows).TaxableAmount_deducted_by_currentemployer
                    ' Column 10 is never read, and column 12 is filled by the sum computed on the
                    ' next step rather than read from the sheet.
                    SalaryInf(SalaryRows).ReportedTaxableAmount = SheetSalary.Cells(row, 11).DisplayText.ToString

                    ' Adds the current-employer gross computed above to the amount reported in
                    ' column 11. For example, 520000 plus "80000" gives 600000.
                    SalaryInf(SalaryRows).TotalSalary = Val(SalaryInf(SalaryRows).Totalamountofgrosssalary_received_from_current_employer) + Val(SalaryInf(SalaryRows).ReportedTaxableAmount)
                    SalaryInf(SalaryRows).TravelConcession_us_105 = SheetSalary.Cells(row, 13).DisplayText.ToString
                    SalaryInf(SalaryRows).Deathcumretirementgratuity_us_1010 = SheetSalary.Cells(row, 14).DisplayText.ToString
                    SalaryInf(SalaryRows).CommutedPension_us_1010A = SheetSalary.Cells(row, 15).DisplayText.ToString
                    SalaryInf(SalaryRows).Leavesalaryencashment_us_1010AA = SheetSalary.Cells(row, 16).DisplayText.ToString
                    SalaryInf(SalaryRows).HouseRentallowance_us_1013A = SheetSalary.Cells(row, 17).DisplayText.ToString
                    SalaryInf(SalaryRows).OtherExemption_us_10 = SheetSalary.Cells(row, 18).DisplayText.ToString
                    SalaryInf(SalaryRows).TotalExemption_us_10 = SheetSalary.Cells(row, 19).DisplayText.ToString
                    SalaryInf(SalaryRows).Deduction16ia_stddeduction = SheetSalary.Cells(row, 20).DisplayText.ToString
                    SalaryInf(SalaryRows).Deduction16ii = SheetSalary.Cells(row, 21).DisplayText.ToString
                    SalaryInf(SalaryRows).Deduction16iii = SheetSalary.Cells(row, 22).DisplayText.ToString
                    ' The 16 deductions are summed from columns 20 to 22 rather than taken from a
                    ' sheet total. For example, "50000", "2400" and "" give 52400.
                    SalaryInf(SalaryRows).Total16Deduction = Val(SalaryInf(SalaryRows).Deduction16ia_stddeduction) + Val(SalaryInf(SalaryRows).Deduction16ii) + Val(SalaryInf(SalaryRows).Deduction16iii)
                    SalaryInf(SalaryRows).IncomeChargeableAmount = SheetSalary.Cells(row, 23).DisplayText.ToString
                    SalaryInf(SalaryRows).OtherIncomeandLossfromProperty = SheetSalary.Cells(row, 24).DisplayText.ToString
                    SalaryInf(SalaryRows).Income_from_othersources = SheetSalary.Cells(row, 25).DisplayText.ToString
                    SalaryInf(SalaryRows).GrossTotalIncome = SheetSalary.Cells(row, 26).DisplayText.ToString
                    SalaryInf(SalaryRows).Deduction80C = SheetSalary.Cells(row, 27).DisplayText.ToString
                    SalaryInf(SalaryRows).Deductible80C = SheetSalary.Cells(row, 28).DisplayText.ToString
                    SalaryInf(SalaryRows).Deduction80CCC = SheetSalary.Cells(row, 29).DisplayText.ToString
                    SalaryInf(SalaryRows).Deductible80CCC = SheetSalary.Cells(row, 30).DisplayText.ToString
                    SalaryInf(SalaryRows).Deduction80CCD_1 = SheetSalary.Cells(row, 31).DisplayText.ToString
                    SalaryInf(SalaryRows).Deductible80CCD_1 = SheetSalary.Cells(row, 32).DisplayText.ToString
                    SalaryInf(SalaryRows).Deduction80CCD_IB = SheetSalary.Cells(row, 33).DisplayText.ToString
                    SalaryInf(SalaryRows).Deductible80CCD_IB = SheetSalary.Cells(row, 34).DisplayText.ToString
                    SalaryInf(SalaryRows).Deduction80CCD_2 = SheetSalary.Cells(row, 35).DisplayText.ToString
                    SalaryInf(SalaryRows).Deductible80CCD_2 = SheetSalary.Cells(row, 36).DisplayText.ToString
                    SalaryInf(SalaryRows).Deduction80D = SheetSalary.Cells(row, 37).DisplayText.ToString
                    SalaryInf(SalaryRows).Deductible80D = SheetSalary.Cells(row, 38).DisplayText.ToString
                    SalaryInf(SalaryRows).Deduction80E = SheetSalary.Cells(row, 39).DisplayText.ToString
                    SalaryInf(SalaryRows).Deductible80E = SheetSalary.Cells(row, 40).DisplayText.ToString
                    SalaryInf(SalaryRows).Deduction80G = SheetSalary.Cells(row, 41).DisplayText.ToString
                    SalaryInf(SalaryRows).Qual80G = SheetSalary.Cells(row, 42).DisplayText.ToString
                    SalaryInf(SalaryRows).Deductible80G = SheetSalary.Cells(row, 43).DisplayText.ToString
                    SalaryInf(SalaryRows).Deduction80TTA = SheetSalary.Cells(row, 44).DisplayText.ToString
                    SalaryInf(SalaryRows).Qual80TTA = SheetSalary.Cells(row, 45).DisplayText.ToString
                    SalaryInf(SalaryRows).Deductible80TTA = SheetSalary.Cells(row, 46).DisplayText.ToString
                    SalaryInf(SalaryRows).OtherDeduction_chapterVIA = SheetSalary.Cells(row, 47).DisplayText.ToString
                    SalaryInf(SalaryRows).OtherQual_chapterVIA = SheetSalary.Cells(row, 48).DisplayText.ToString
                    SalaryInf(SalaryRows).OtherDeductible_chapterVIA = SheetSalary.Cells(row, 49).DisplayText.ToString
                    SalaryInf(SalaryRows).TotalDeduction_chapterVIA = SheetSalary.Cells(row, 50).DisplayText.ToString
                    SalaryInf(SalaryRows).TotalTaxableIncome = SheetSalary.Cells(row, 51).DisplayText.ToString
                    SalaryInf(SalaryRows).IncomeTax = SheetSalary.Cells(row, 52).DisplayText.ToString
                    SalaryInf(SalaryRows).Rebateus87A = SheetSalary.Cells(row, 53).DisplayText.ToString
                    SalaryInf(SalaryRows).Surcharge = SheetSalary.Cells(row, 54).DisplayText.ToString
                    SalaryInf(SalaryRows).Cess = SheetSalary.Cells(row, 55).DisplayText.ToString
                    SalaryInf(SalaryRows).Reliefus89 = SheetSalary.Cells(row, 56).DisplayText.ToString
                    SalaryInf(SalaryRows).NetIncomeTax = SheetSalary.Cells(row, 57).DisplayText.ToString
                    SalaryInf(SalaryRows).TotalTaxDeducted = SheetSalary.Cells(row, 58).DisplayText.ToString
                    SalaryInf(SalaryRows).ReportedAmountofTDS = SheetSalary.Cells(row, 59).DisplayText.ToString
                    SalaryInf(SalaryRows).TotalTaxDeducted_WholeYear = SheetSalary.Cells(row, 60).DisplayText.ToString
                    SalaryInf(SalaryRows).Shortfall = SheetSalary.Cells(row, 61).DisplayText.ToString


                    ' Columns 62, 63, 73 and 83 are yes/no flags. Each one that is blank is stored
                    ' as "N", while any other text is kept as typed.
                    SalaryInf(SalaryRows).TaxDeductedatHigherRate = SheetSalary.Cells(row, 62).DisplayText.ToString
                    If SalaryInf(SalaryRows).TaxDeductedatHigherRate = "" Then
                        SalaryInf(SalaryRows).TaxDeductedatHigherRate = "N"
                    End If

                    SalaryInf(SalaryRows).Whether_RentPayment_Exceeds_1Lakh = SheetSalary.Cells(row, 63).DisplayText.ToString
                    If SalaryInf(SalaryRows).Whether_RentPayment_Exceeds_1Lakh = "" Then
                        SalaryInf(SalaryRows).Whether_RentPayment_Exceeds_1Lakh = "N"
                    End If

                    ' The landlord count is parsed with Val, so blank or non-numeric text gives 0.
                    SalaryInf(SalaryRows).PANCount_Landlord = Val(SheetSalary.Cells(row, 64).DisplayText.ToString)
                    ' Any positive count reads all four PAN/name pairs from columns 65 to 72,
                    ' whatever the number. A count of 1 still copies pairs 2 to 4 as they stand in
                    ' the sheet.
                    If Val(SalaryInf(SalaryRows).PANCount_Landlord) > 0 Then
                        SalaryInf(SalaryRows).PAN_Landlord1 = SheetSalary.Cells(row, 65).DisplayText.ToString
                        SalaryInf(SalaryRows).Name_Landlord1 = SheetSalary.Cells(row, 66).DisplayText.ToString
                        SalaryInf(SalaryRows).PAN_Landlord2 = SheetSalary.Cells(row, 67).DisplayText.ToString
                        SalaryInf(SalaryRows).Name_Landlord2 = SheetSalary.Cells(row, 68).DisplayText.ToString
                        SalaryInf(SalaryRows).PAN_Landlord3 = SheetSalary.Cells(row, 69).DisplayText.ToString
                        SalaryInf(SalaryRows).Name_Landlord3 = SheetSalary.Cells(row, 70).DisplayText.ToString
                        SalaryInf(SalaryRows).PAN_Landlord4 = SheetSalary.Cells(row, 71).DisplayText.ToString
                        SalaryInf(SalaryRows).Name_Landlord4 = SheetSalary.Cells(row, 72).DisplayText.ToString
                    Else
                        ' With no count, the landlord fields are set to empty strings rather than
                        ' left at their defaults.
                        SalaryInf(SalaryRows).PAN_Landlord1 = ""
                        SalaryInf(SalaryRows).Name_Landlord1 = ""
                        SalaryInf(SalaryRows).PAN_Landlord2 = ""
                        SalaryInf(SalaryRows).Name_Landlord2 = ""
                        SalaryInf(SalaryRows).PAN_Landlord3 = ""
                        SalaryInf(SalaryRows).Name_Landlord3 = ""
                        SalaryInf(SalaryRows).PAN_Landlord4 = ""
                        SalaryInf(SalaryRows).Name_Landlord4 = ""
                    End If

                    SalaryInf(SalaryRows).Whether_Interestpaid_to_Lender = SheetSalary.Cells(row, 73).DisplayText.ToString
                    If SalaryInf(SalaryRows).Whether_Interestpaid_to_Lender = "" Then
                        SalaryInf(SalaryRows).Whether_Interestpaid_to_Lender = "N"
                    End If

                    ' Uses the same rule as the landlord block, covering columns 74 to 82. The
                    ' four lender pairs are read only when the count parsed by Val is above 0, and
                    ' are blanked otherwise.
                    SalaryInf(SalaryRows).PANCount_Lender = Val(SheetSalary.Cells(row, 74).DisplayText.ToString)
                    If Val(SalaryInf(SalaryRows).PANCount_Lender) > 0 Then
                        SalaryInf(SalaryRows).PAN_Lender1 = SheetSalary.Cells(row, 75).DisplayText.ToString
                        SalaryInf(SalaryRows).Name_Lender1 = SheetSalary.Cells(row, 76).DisplayText.ToString
                        SalaryInf(SalaryRows).PAN_Lender2 = SheetSalary.Cells(row, 77).DisplayText.ToString
                        SalaryInf(SalaryRows).Name_Lender2 = SheetSalary.Cells(row, 78).DisplayText.ToString
                        SalaryInf(SalaryRows).PAN_Lender3 = SheetSalary.Cells(row, 79).DisplayText.ToString
                        SalaryInf(SalaryRows).Name_Lender3 = SheetSalary.Cells(row, 80).DisplayText.ToString
                        SalaryInf(SalaryRows).PAN_Lender4 = SheetSalary.Cells(row, 81).DisplayText.ToString
                        SalaryInf(SalaryRows).Name_Lender4 = SheetSalary.Cells(row, 82).DisplayText.ToString
                    Else
                        SalaryInf(SalaryRows).PAN_Lender1 = ""
                        SalaryInf(SalaryRows).Name_Lender1 = ""
                        SalaryInf(SalaryRows).PAN_Lender2 = ""
                        SalaryInf(SalaryRows).Name_Lender2 = ""
                        SalaryInf(SalaryRows).PAN_Lender3 = ""
                        SalaryInf(SalaryRows).Name_Lender3 = ""
                        SalaryInf(SalaryRows).PAN_Lender4 = ""
                        SalaryInf(SalaryRows).Name_Lender4 = ""
                    End If

                    SalaryInf(SalaryRows).Whether_contributions_paid_by_trustees = SheetSalary.Cells(row, 83).DisplayText.ToString
                    If SalaryInf(SalaryRows).Whether_contributions_paid_by_trustees = "" Then
                        SalaryInf(SalaryRows).Whether_contributions_paid_by_trustees = "N"
                    End If
                    ' The superannuation fields in columns 84 to 90 are copied as text whatever
                    ' the trustee flag says.
                    SalaryInf(SalaryRows).Name_superannuationfund = SheetSalary.Cells(row, 84).DisplayText.ToString
                    SalaryInf(SalaryRows).Datefrom_Contributions = SheetSalary.Cells(row, 85).DisplayText.ToString
                    SalaryInf(SalaryRows).Dateto_Contributions = SheetSalary.Cells(row, 86).DisplayText.ToString
                    SalaryInf(SalaryRows).AmountPaid_Contributions = SheetSalary.Cells(row, 87).DisplayText.ToString
                    SalaryInf(SalaryRows).RateofDeduction = SheetSalary.Cells(row, 88).DisplayText.ToString
                    SalaryInf(SalaryRows).Taxdeducted_superannuationfund = SheetSalary.Cells(row, 89).DisplayText.ToString
                    SalaryInf(SalaryRows).GrossTotalIncome_superannuationfund = SheetSalary.Cells(row, 90).DisplayText.ToString


                    ' Column 91 is stored here and is also tested by the change-type check below.
                    SalaryInf(SalaryRows).Whether_Opting_Taxtion = SheetSalary.Cells(row, 91).DisplayText.ToString

                    ' Because the row passed the column-92 test, one of these three branches
                    ' always sets TypeOfChange. Delete is checked first, so "Delete" in either
                    ' column 91 or 92 wins over ADD or Pan Modify in the other.
                    If SheetSalary.Cells(row, 91).DisplayText.ToString.ToUpper() = "Delete".ToUpper Or SheetSalary.Cells(row, 92).DisplayText.ToString.ToUpper() = "Delete".ToUpper Then
                        SalaryInf(SalaryRows).TypeOfChange = "D"
                    ElseIf SheetSalary.Cells(row, 91).DisplayText.ToString.ToUpper() = "ADD" Or SheetSalary.Cells(row, 92).DisplayText.ToString.ToUpper() = "ADD" Then
                        SalaryInf(SalaryRows).TypeOfChange = "A"
                    ElseIf SheetSalary.Cells(row, 91).DisplayText.ToString.ToUpper() = "Pan Modify".ToUpper Or SheetSalary.Cells(row, 92).DisplayText.ToString.ToUpper() = "Pan Modify".ToUpper Then
                        SalaryInf(SalaryRows).TypeOfChange = "PM"
                    End If
                    ' Columns 93 and 94 are skipped, and the record number comes from column 96.
                    SalaryInf(SalaryRows).EmpRecordNo = SheetSalary.Cells(row, 95).DisplayText.ToString
                End If
                ' This increment runs for every scanned row, kept or not, so SalaryRows equals the
                ' row offset from the first data row.
                SalaryRows = SalaryRows + 1

            Next

            ' Called on success as well as in the Catch block, so the wait indicator is closed on
            ' both paths.
            FinishWaiting()

        Catch ex As Exception
            ' Errors are logged and not rethrown. SalaryInf keeps the rows read before the
            ' failure, and SalaryRows keeps the count reached at that point.
            CreateLog("GetSalaryDataNew2018 error: " & ex.Message, "Excel 24Q", "GetSalaryDataNew2018")
            FinishWaiting()
        End Try
    End Sub

    ''' <summary>
    ''' Opens the web-login form modally.
    ''' </summary>
    Private Sub WebLogin_Click(sender As Object, e As EventArgs) Handles WebLogin.Click
        ' The flag is set before the dialog opens and is not reset here, so it stays True after
        ' the dialog closes.
        WebLogin_core = True
        Dim frm As New Frm_WebCore
        ' ShowDialog blocks this handler until the user closes the form.
        frm.ShowDialog()
    End Sub


End Class
