' Reads employee salary rows from one of two worksheets in the form's spreadsheet control into the
' shared SalaryInf array, one SalaryDetail entry per row marked for deletion, addition or PAN
' modification. GetSalaryDataNew reads the "Salary Details New" layout, which has its action flag
' in column 59 and carries landlord, lender and superannuation fields. GetSalaryData reads the
' older "Salary Detail" layout, which has its flag in column 27. Both reset SalaryRows and
' SalaryInf first, so whichever runs last replaces the other's result, and both leave SalaryRows
' holding the count of filled entries. Errors are shown in a message box and logged, and the
' waiting display is closed on both the normal and the error path.
Option Strict Off
Option Explicit On
Imports DevExpress
Imports DevExpress.Spreadsheet
Imports DevExpress.Data
Imports System.IO
Imports System
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Set to the zero-based index of the last used row, not a row count: data ending on sheet row
    ''' 50 gives 49.
    ''' </summary>
    Dim dblTotalNoSalary As Double
    ''' <summary>
    ''' Filled by either reader below; entries 0 to SalaryRows - 1 hold matched rows, and when
    ''' nothing matches the array still has one untouched element while SalaryRows is 0.
    ''' </summary>
    Dim SalaryInf() As SalaryDetail
    ''' <summary>
    ''' Each matched row is copied cell by cell as display text, so values arrive as the sheet
    ''' formats them; a few fields get defaults or derived values on the way.
    ''' </summary>
    Private Sub GetSalaryDataNew()
        Try

            ' Resetting both before the loop discards entries left by an earlier run; ReDim
            ' without Preserve also clears element 0.
            SalaryRows = 0
            ReDim SalaryInf(SalaryRows)

            InitiateSalaryType()

            ' SheetSalary is a class-level field, so later code in the class sees whichever sheet
            ' was read last.
            SheetSalary = SpreadsheetControl1.Document.Worksheets("Salary Details New")
            Dim MaxRowUsed As Integer
            ' GetDataRange spans the used cells, so BottomRowIndex is the last used zero-based row
            ' index, and it bounds the loop below.
            MaxRowUsed = SheetSalary.GetDataRange.BottomRowIndex
            dblTotalNoSalary = MaxRowUsed

            CreateLog("GetSalaryDataNew Checking.. start", "Excel 24Q", "GetSalaryDataNew")
            StartWaiting("Please wait , generating your text file")

            ' Cells indexes are zero-based, so starting at 2 skips the first two sheet rows;
            ' reading stops at the first row whose column 3 is blank, even if rows below it hold
            ' data.
            For i As Integer = 2 To MaxRowUsed
                If Trim(SheetSalary.Cells(i, 3).DisplayText.ToString) = "" Then Exit For
                ' SalaryRows counts only matched rows, so the current row shown can lag the sheet
                ' row: with rows 2 to 5 where only row 3 is unflagged, the message at row 5 shows
                ' 2.
                StartWaiting("Total Salary Details Row Is:" & MaxRowUsed & " Current Row Is:" & SalaryRows)
                ' Only rows flagged Delete, ADD or PAN Modify in column 59 are kept; any other
                ' value, including a blank, skips the row without using an array slot.
                If SheetSalary.Cells(i, 59).DisplayText.ToUpper = "Delete".ToUpper Or SheetSalary.Cells(i, 59).DisplayText.ToUpper = "ADD" Or SheetSalary.Cells(i, 59).DisplayText.ToUpper = "PAN Modify".ToUpper Then
                    ' Growing by one slot per kept row keeps the upper bound equal to the current
                    ' SalaryRows, so three kept rows give SalaryInf(0 To 2).
                    ReDim Preserve SalaryInf(SalaryRows)
                    SalaryInf(SalaryRows).EmpSerial = SheetSalary.Cells(i, 0).DisplayText.ToString
                    SalaryInf(SalaryRows).EmpPAN = SheetSalary.Cells(i, 1).DisplayText.ToString
                    SalaryInf(SalaryRows).EmpName = SheetSalary.Cells(i, 2).DisplayText.ToString
                    SalaryInf(SalaryRows).EmpCategory = SheetSalary.Cells(i, 3).DisplayText.ToString
                    SalaryInf(SalaryRows).EmpFrom = SheetSalary.Cells(i, 4).DisplayText.ToString
                    SalaryInf(SalaryRows).EmpTo = SheetSalary.Cells(i, 5).DisplayText.ToString
                    SalaryInf(SalaryRows).TaxableAmtonwhichtaxdeduct = SheetSalary.Cells(i, 6).DisplayText.ToString
                    SalaryInf(SalaryRows).ReportedTaxableAmtonwhichtaxdeduct = SheetSalary.Cells(i, 7).DisplayText.ToString
                    SalaryInf(SalaryRows).TotalSalary = SheetSalary.Cells(i, 8).DisplayText.ToString
                    SalaryInf(SalaryRows).Deduction16ii = SheetSalary.Cells(i, 9).DisplayText.ToString
                    SalaryInf(SalaryRows).Deduction16iii = SheetSalary.Cells(i, 10).DisplayText.ToString
                    ' The total is computed from the two deduction texts rather than read from
                    ' column 11, which this reader skips; Val turns a blank into 0, so 2500 and a
                    ' blank give 2500.
                    SalaryInf(SalaryRows).Total16Deduction = Val(SalaryInf(SalaryRows).Deduction16ii) + Val(SalaryInf(SalaryRows).Deduction16iii)

                    SalaryInf(SalaryRows).TaxableSalary = SheetSalary.Cells(i, 12).DisplayText.ToString()
                    SalaryInf(SalaryRows).OtherIncome = SheetSalary.Cells(i, 13).DisplayText.ToString
                    SalaryInf(SalaryRows).GrossTotalIncome = SheetSalary.Cells(i, 14).DisplayText.ToString
                    SalaryInf(SalaryRows).Ded80CCE = SheetSalary.Cells(i, 15).DisplayText.ToString
                    SalaryInf(SalaryRows).Ded80CCF = SheetSalary.Cells(i, 16).DisplayText.ToString
                    SalaryInf(SalaryRows).OtherDeduction = SheetSalary.Cells(i, 17).DisplayText.ToString
                    SalaryInf(SalaryRows).TotalDeduction = SheetSalary.Cells(i, 18).DisplayText.ToString
                    SalaryInf(SalaryRows).TotalTax = SheetSalary.Cells(i, 19).DisplayText.ToString
                    SalaryInf(SalaryRows).IncomeTax = SheetSalary.Cells(i, 20).DisplayText.ToString()
                    SalaryInf(SalaryRows).Surcharge = SheetSalary.Cells(i, 21).DisplayText.ToString()
                    SalaryInf(SalaryRows).Cess = SheetSalary.Cells(i, 22).DisplayText.ToString()
                    SalaryInf(SalaryRows).Reliefus89 = SheetSalary.Cells(i, 23).DisplayText.ToString()
                    SalaryInf(SalaryRows).NetIncomeTax = SheetSalary.Cells(i, 24).DisplayText.ToString()
                    SalaryInf(SalaryRows).TotalTaxDeducted = SheetSalary.Cells(i, 25).DisplayText.ToString()
                    SalaryInf(SalaryRows).TotalTaxDeposited = SheetSalary.Cells(i, 25).DisplayText.ToString()
                    SalaryInf(SalaryRows).ReportedAmtofTDSbyPreviousEmployer = SheetSalary.Cells(i, 26).DisplayText.ToString()
                    SalaryInf(SalaryRows).TotalAmtofTDSbyCurrentEmployer = SheetSalary.Cells(i, 27).DisplayText.ToString()
                    SalaryInf(SalaryRows).Shortfall = SheetSalary.Cells(i, 28).DisplayText.ToString()
                    SalaryInf(SalaryRows).Whethertaxdeducted_at_higher_rate = SheetSalary.Cells(i, 29).DisplayText.ToString()
                    SalaryInf(SalaryRows).PreviousGrossTotal = SheetSalary.Cells(i, 30).DisplayText.ToString()
                    SalaryInf(SalaryRows).Whether_RentPayment_Exceeds_1Lakh = SheetSalary.Cells(i, 31).DisplayText.ToString()
                    ' Val turns the count text into a number and a blank cell into 0, and that
                    ' value decides the landlord branch below.
                    SalaryInf(SalaryRows).PANCount_Landlord = Val(SheetSalary.Cells(i, 32).DisplayText.ToString)

                    ' Any positive count reads all four PAN and name pairs from columns 33 to 40,
                    ' whatever the count is; zero or blank stores empty strings instead of leaving
                    ' the fields unset.
                    If Val(SalaryInf(SalaryRows).PANCount_Landlord) > 0 Then
                        SalaryInf(SalaryRows).PAN_Landlord1 = SheetSalary.Cells(i, 33).DisplayText.ToString()
                        SalaryInf(SalaryRows).Name_Landlord1 = SheetSalary.Cells(i, 34).DisplayText.ToString()
                        SalaryInf(SalaryRows).PAN_Landlord2 = SheetSalary.Cells(i, 35).DisplayText.ToString()
                        SalaryInf(SalaryRows).Name_Landlord2 = SheetSalary.Cells(i, 36).DisplayText.ToString()
                        SalaryInf(SalaryRows).PAN_Landlord3 = SheetSalary.Cells(i, 37).DisplayText.ToString()
                        SalaryInf(SalaryRows).Name_Landlord3 = SheetSalary.Cells(i, 38).DisplayText.ToString()
                        SalaryInf(SalaryRows).PAN_Landlord4 = SheetSalary.Cells(i, 39).DisplayText.ToString()
                        SalaryInf(SalaryRows).Name_Landlord4 = SheetSalary.Cells(i, 40).DisplayText.ToString()

                    Else
                        SalaryInf(SalaryRows).PAN_Landlord1 = ""
                        SalaryInf(SalaryRows).Name_Landlord1 = ""
                        SalaryInf(SalaryRows).PAN_Landlord2 = ""
                        SalaryInf(SalaryRows).Name_Landlord2 = ""
                        SalaryInf(SalaryRows).PAN_Landlord3 = ""
                        SalaryInf(SalaryRows).Name_Landlord3 = ""
                        SalaryInf(SalaryRows).PAN_Landlord4 = ""
                        SalaryInf(SalaryRows).Name_Landlord4 = ""

                    End If
                    SalaryInf(SalaryRows).Whether_Interestpaid_to_Lender = SheetSalary.Cells(i, 41).DisplayText.ToString()
                    ' A blank flag defaults to N; any other text is kept as typed.
                    If SalaryInf(SalaryRows).Whether_Interestpaid_to_Lender = "" Then
                        SalaryInf(SalaryRows).Whether_Interestpaid_to_Lender = "N"
                    End If
                    SalaryInf(SalaryRows).PANCount_Lender = Val(SheetSalary.Cells(i, 42).DisplayText.ToString)

                    ' Same rule as the landlords: a positive count reads all four lender pairs
                    ' from columns 43 to 50, otherwise every lender field is set to an empty
                    ' string.
                    If Val(SalaryInf(SalaryRows).PANCount_Lender) > 0 Then

                        SalaryInf(SalaryRows).PAN_Lender1 = SheetSalary.Cells(i, 43).DisplayText.ToString()
                        SalaryInf(SalaryRows).Name_Lender1 = SheetSalary.Cells(i, 44).DisplayText.ToString()
                        SalaryInf(SalaryRows).PAN_Lender2 = SheetSalary.Cells(i, 45).DisplayText.ToString()
                        SalaryInf(SalaryRows).Name_Lender2 = SheetSalary.Cells(i, 46).DisplayText.ToString()
                        SalaryInf(SalaryRows).PAN_Lender3 = SheetSalary.Cells(i, 47).DisplayText.ToString()
                        SalaryInf(SalaryRows).Name_Lender3 = SheetSalary.Cells(i, 48).DisplayText.ToString()
                        SalaryInf(SalaryRows).PAN_Lender4 = SheetSalary.Cells(i, 49).DisplayText.ToString()
                        SalaryInf(SalaryRows).Name_Lender4 = SheetSalary.Cells(i, 50).DisplayText.ToString()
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

                    SalaryInf(SalaryRows).Whether_contributions_paid_by_trustees = SheetSalary.Cells(i, 51).DisplayText.ToString()
                    ' A blank trustee flag defaults to N, as with the lender-interest flag.
                    If SalaryInf(SalaryRows).Whether_contributions_paid_by_trustees = "" Then
                        SalaryInf(SalaryRows).Whether_contributions_paid_by_trustees = "N"
                    End If

                    ' These superannuation fields are copied as they stand, with no default,
                    ' whatever the trustee flag holds.
                    SalaryInf(SalaryRows).Name_superannuationfund = SheetSalary.Cells(i, 52).DisplayText.ToString()
                    SalaryInf(SalaryRows).Datefrom_Contributions = SheetSalary.Cells(i, 53).DisplayText.ToString()
                    SalaryInf(SalaryRows).Dateto_Contributions = SheetSalary.Cells(i, 54).DisplayText.ToString()
                    SalaryInf(SalaryRows).AmountPaid_Contributions = SheetSalary.Cells(i, 55).DisplayText.ToString()
                    SalaryInf(SalaryRows).RateofDeduction = SheetSalary.Cells(i, 56).DisplayText.ToString()
                    SalaryInf(SalaryRows).Taxdeducted_superannuationfund = SheetSalary.Cells(i, 57).DisplayText.ToString()
                    SalaryInf(SalaryRows).GrossTotalIncome_superannuationfund = SheetSalary.Cells(i, 58).DisplayText.ToString()

                    ' Delete, ADD and Pan Modify are all matched in any casing.
                    If SheetSalary.Cells(i, 59).DisplayText.ToString.ToUpper = "Delete".ToUpper Then

                        SalaryInf(SalaryRows).TypeOfChange = "D"
                    ElseIf SheetSalary.Cells(i, 59).DisplayText.ToString.ToUpper = "ADD" Then

                        SalaryInf(SalaryRows).TypeOfChange = "A"
                    ElseIf SheetSalary.Cells(i, 59).DisplayText.ToString.ToUpper = "PAN Modify".ToUpper Then

                        SalaryInf(SalaryRows).TypeOfChange = "PM"
                    End If
                    ' The record number comes from column 80, well past the flag column, and is
                    ' copied as display text.
                    SalaryInf(SalaryRows).EmpRecordNo = SheetSalary.Cells(i, 80).DisplayText.ToString()
                    ' Advanced only after the row is fully copied, so an exception partway through
                    ' a row leaves that partly filled slot outside the counted range.
                    SalaryRows = SalaryRows + 1
                End If
            Next
            FinishWaiting()
        Catch ex As Exception
            ' On any error, the entries read so far and their count in SalaryRows stay in place;
            ' the waiting display is closed here because the FinishWaiting after the loop is
            ' skipped.
            MsgBox(ex.Message.ToString)
            CreateLog(ex, Me.Name, "GetSalaryDataNew")
            FinishWaiting()
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as GetSalaryDataNew over the older layout: a PAN reference column before the name,
    ''' no taxable-amount columns, no landlord, lender or superannuation fields, and the flag in
    ''' column 27.
    ''' </summary>
    Private Sub GetSalaryData()
        Try

            ' Same reset as the newer reader, so running this one replaces any entries that reader
            ' built.
            SalaryRows = 0
            ReDim SalaryInf(SalaryRows)

            InitiateSalaryType()

            SheetSalary = SpreadsheetControl1.Document.Worksheets("Salary Detail")
            Dim MaxRowUsed As Integer
            MaxRowUsed = SheetSalary.GetDataRange.BottomRowIndex
            dblTotalNoSalary = MaxRowUsed

            ' Unlike GetSalaryDataNew, no waiting message is started before the loop; the first
            ' one comes from the first row with a non-blank name.
            CreateLog("GetSalaryData Checking.. start", "Excel 24Q", "GetSalaryData")
            For i As Integer = 2 To MaxRowUsed
                ' In this layout column 3 holds the name, so a row with a blank name ends the
                ' read.
                If Trim(SheetSalary.Cells(i, 3).DisplayText.ToString) = "" Then Exit For
                StartWaiting("Total Salary Details Row Is:" & MaxRowUsed & " Current Row Is:" & SalaryRows)
                ' The flag column here is 27; as in the newer reader, any value other than Delete,
                ' ADD or PAN Modify skips the row.
                If SheetSalary.Cells(i, 27).DisplayText.ToUpper = "Delete".ToUpper Or SheetSalary.Cells(i, 27).DisplayText.ToUpper = "ADD" Or SheetSalary.Cells(i, 27).DisplayText.ToUpper = "PAN Modify".ToUpper Then
                    ReDim Preserve SalaryInf(SalaryRows)
                    SalaryInf(SalaryRows).EmpSerial = SheetSalary.Cells(i, 0).DisplayText.ToString
                    SalaryInf(SalaryRows).EmpPAN = SheetSalary.Cells(i, 1).DisplayText.ToString
                    SalaryInf(SalaryRows).PANRef = SheetSalary.Cells(i, 2).DisplayText.ToString
                    ' Only this reader passes the name through ReplaceSplChr; the newer one stores
                    ' the name as it is displayed.
                    SalaryInf(SalaryRows).EmpName = ReplaceSplChr(SheetSalary.Cells(i, 3).DisplayText.ToString)
                    SalaryInf(SalaryRows).EmpCategory = SheetSalary.Cells(i, 4).DisplayText.ToString
                    SalaryInf(SalaryRows).EmpFrom = SheetSalary.Cells(i, 5).DisplayText.ToString
                    SalaryInf(SalaryRows).EmpTo = SheetSalary.Cells(i, 6).DisplayText.ToString
                    SalaryInf(SalaryRows).TotalSalary = SheetSalary.Cells(i, 7).DisplayText.ToString
                    SalaryInf(SalaryRows).Deduction16ii = SheetSalary.Cells(i, 8).DisplayText.ToString
                    SalaryInf(SalaryRows).Deduction16iii = SheetSalary.Cells(i, 9).DisplayText.ToString
                    ' Column 10 is not read; the total is derived as in the newer reader, so 2400
                    ' and 200 give 2600.
                    SalaryInf(SalaryRows).Total16Deduction = Val(SalaryInf(SalaryRows).Deduction16ii) + Val(SalaryInf(SalaryRows).Deduction16iii)


                    SalaryInf(SalaryRows).TaxableSalary = SheetSalary.Cells(i, 11).DisplayText.ToString()
                    SalaryInf(SalaryRows).OtherIncome = SheetSalary.Cells(i, 12).DisplayText.ToString
                    SalaryInf(SalaryRows).GrossTotalIncome = SheetSalary.Cells(i, 13).DisplayText.ToString
                    SalaryInf(SalaryRows).Ded80CCE = SheetSalary.Cells(i, 14).DisplayText.ToString
                    SalaryInf(SalaryRows).Ded80CCF = SheetSalary.Cells(i, 15).DisplayText.ToString
                    SalaryInf(SalaryRows).OtherDeduction = SheetSalary.Cells(i, 16).DisplayText.ToString
                    SalaryInf(SalaryRows).TotalDeduction = SheetSalary.Cells(i, 17).DisplayText.ToString
                    SalaryInf(SalaryRows).TotalTax = SheetSalary.Cells(i, 18).DisplayText.ToString
                    SalaryInf(SalaryRows).IncomeTax = SheetSalary.Cells(i, 19).DisplayText.ToString()
                    SalaryInf(SalaryRows).Surcharge = SheetSalary.Cells(i, 20).DisplayText.ToString()
                    SalaryInf(SalaryRows).Cess = SheetSalary.Cells(i, 21).DisplayText.ToString()
                    SalaryInf(SalaryRows).Reliefus89 = SheetSalary.Cells(i, 22).DisplayText.ToString()
                    SalaryInf(SalaryRows).NetIncomeTax = SheetSalary.Cells(i, 23).DisplayText.ToString()
                    SalaryInf(SalaryRows).TotalTaxDeducted = SheetSalary.Cells(i, 24).DisplayText.ToString()
                    SalaryInf(SalaryRows).TotalTaxDeposited = SheetSalary.Cells(i, 24).DisplayText.ToString()
                    SalaryInf(SalaryRows).Shortfall = SheetSalary.Cells(i, 25).DisplayText.ToString()
                    ' The older layout's tax fields end here, so this reader never assigns the
                    ' landlord, lender or superannuation fields of its entries.
                    SalaryInf(SalaryRows).PreviousGrossTotal = SheetSalary.Cells(i, 26).DisplayText.ToString()
                    If SheetSalary.Cells(i, 27).DisplayText.ToString.ToUpper = "Delete".ToUpper Then

                        SalaryInf(SalaryRows).TypeOfChange = "D"
                    ElseIf SheetSalary.Cells(i, 27).DisplayText.ToString.ToUpper = "ADD" Then

                        SalaryInf(SalaryRows).TypeOfChange = "A"
                    ElseIf SheetSalary.Cells(i, 27).DisplayText.ToString.ToUpper = "PAN Modify".ToUpper Then

                        SalaryInf(SalaryRows).TypeOfChange = "PM"
                    End If
                    ' The record number sits in column 49 in this layout.
                    SalaryInf(SalaryRows).EmpRecordNo = SheetSalary.Cells(i, 49).DisplayText.ToString()
                    SalaryRows = SalaryRows + 1
                End If
            Next
            FinishWaiting()
        Catch ex As Exception
            ' Same error handling as the newer reader: kept entries and SalaryRows survive, and
            ' the waiting display is closed.
            MsgBox(ex.Message.ToString)
            CreateLog(ex, Me.Name, "GetSalaryData")
            FinishWaiting()
        End Try
    End Sub
End Class
