' Copies salary-detail rows from an Excel workbook the user picks into the salary sheet of the
' form's embedded spreadsheet document, then saves that document and ends the application. The
' click handler first loads the challan numbers from the document's "Challan Details" sheet into
' ChallanNoList. For forms 26Q, 27Q and 27EQ it then hands control to ImportDeducteeTemplate.
' Otherwise the year at the start of a sheetDeductor cell picks one of two sheet layouts, and the
' source rows are counted and appended below the existing data. Appended rows are filled light
' green, and earlier rows with the same column-1 value are filled red.
#Region "Imports"
Imports System.Data.OleDb
Imports WatiN.Core.DialogHandlers
Imports Web_e_Tds.RegistrationCommn
Imports DevExpress.Spreadsheet
Imports System.IO
Imports ExcelTestVB.CommVar
Imports System.Math
Imports Web_e_TDS.GenXMLs
Imports WebControlCS
Imports BrasatiaPostActivity
Imports Web_e_Tds.Express
Imports System.Net.Http
Imports BrasatiaDownload.ComFnForExtWindow

#End Region
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads form-level state set elsewhere (workbook, sheet, sheetDeductor, FormName, FileName,
    ''' SpreadsheetControl1) and replaces workbook, sheetChallan, SheetSalary and ChallanNoList; the
    ''' success path saves and then calls End.
    ''' </summary>
    Private Sub btnImportTemplate_Click(sender As Object, e As EventArgs) Handles btnImportTemplate.Click
        ' Declared outside the Try so the Catch can still close the source workbook when a step
        ' after GetObject fails.
        Dim xlApp As Object = Nothing
        Try
            'For Import 
            'Date : 06-01-2018
            Dim TotalSalaryDetails As Double
            ' Holds the first blank source row of the older salary sheet, just as
            ' TotalSalaryDetails does for the newer one.
            Dim TotalChallanDetailsNew As Double
            sheet.GetDataRange()
            sheetChallan = workbook.Worksheets("Challan Details")
            ' The +100 only bounds the loop; the scan reads from row index 3 (the fourth row) and
            ' stops at the first row whose first cell shows nothing.
            Dim ChallanBottomRow As Integer = sheetChallan.GetDataRange.BottomRowIndex + 100
            ' Rebuilt on every click and keyed by zero-based row index, so Add never meets a
            ' duplicate key; the value goes through an implicit String-to-Integer conversion, and
            ' text that cannot be read as a number throws into the Catch.
            ChallanNoList = New Dictionary(Of Integer, Integer)
            For iChlnNoList As Integer = 3 To ChallanBottomRow
                If sheetChallan.Cells(iChlnNoList, 0).DisplayText = "" Then
                    Exit For
                End If
                ChallanNoList.Add(iChlnNoList, sheetChallan.Cells(iChlnNoList, 0).DisplayText)
            Next

            ' The challan list is filled before this check, so it is current when the deductee
            ' import takes over; those forms never reach the salary import, the save or the End
            ' below.
            If StrComp(FormName, "26Q") = 0 Or StrComp(FormName, "27Q") = 0 Or StrComp(FormName, "27EQ") = 0 Then
                ImportDeducteeTemplate()
                Exit Sub
            End If

            ' The dialog result is not checked, so the selected path goes straight to GetObject;
            ' it stays empty if nothing was chosen, because FileName is cleared first.
            Dim opWorksheeet As New OpenFileDialog
            opWorksheeet.Filter = "Excel Files |*.xls;*.xlsm"
            opWorksheeet.FileName = ""
            opWorksheeet.ShowDialog()
            Dim SelectFile As String = opWorksheeet.FileName
            ' xlApp holds the opened source workbook, not the Excel application; every later call
            ' on it (Worksheets, cells, Close) is late-bound and resolved only at run time.
            xlApp = GetObject(SelectFile)

            Dim strFinancialYear1 As String = ""
            Dim strPeriodFromDate1 As String = ""

            ' The first four characters of the deductor cell at row index 30, column index 1
            ' choose the layout: "2019-20" gives 2019 and selects the 94-column "SalaryDetailsNew"
            ' sheet, while "2017-18" gives 2017 and selects "Salary Details New". Text shorter
            ' than four characters or not numeric throws into the Catch.
            If CDbl(sheetDeductor.Cells(30, 1).DisplayText.Substring(0, 4)) >= 2018 Then
                ' The result is dropped; the lookup only raises an error when the source has no
                ' sheet of that name, before any row is written.
                xlApp.Worksheets("SalaryDetailsNew")
                With xlApp.Worksheets("SalaryDetailsNew")
                    ' COM cells are one-based, and the scan stops at the first blank in column A.
                    ' Example: data in rows 3 to 12 leaves TotalSalaryDetails = 13, which is 10
                    ' data rows. If no blank appears by row 200000 it stays 0, and the copy loop
                    ' below does not run.
                    For i = 3 To 200000
                        If CStr(.cells(i, 1).Value) = "" Then
                            TotalSalaryDetails = i
                            Exit For
                        End If
                    Next i
                End With
                ' Taken from the control, so rows go into the same document that is saved at the
                ' end.
                workbook = SpreadsheetControl1.Document
                SheetSalary = workbook.Worksheets("SalaryDetailsNew")
                ' DevExpress indexes are zero-based, and BottomRow + 2 becomes the index just
                ' after the last used row. Example: a last used index of 11 gives BottomRow 10, so
                ' the first imported row lands at index 12.
                Dim BottomRow As Integer = SheetSalary.GetDataRange.BottomRowIndex - 1
                Dim TopRowImport As Integer = 3
                Dim cntBlank As Integer = 0
                ' Row index 2 is the first data row of the target; if its cells at indexes 0, 1
                ' and 3 are all blank, the sheet is treated as empty.
                Dim CheckEmpty As String = SheetSalary.Cells(2, 0).DisplayText
                strFinancialYear1 = SheetSalary.Cells(2, 3).DisplayText
                strPeriodFromDate1 = SheetSalary.Cells(2, 1).DisplayText
                If CheckEmpty = "" And strPeriodFromDate1 = "" And strFinancialYear1 = "" Then
                    ' With BottomRow at 0, writing starts at index 2 whatever the data range
                    ' reports, and the duplicate scan (2 to BottomRow + 1) does not run.
                    BottomRow = 0
                End If
                ' The Finally closes this outer BeginUpdate, so it stays balanced when a row copy
                ' throws; each inner BeginUpdate below has its own EndUpdate.
                workbook.BeginUpdate()
                Try
                Dim xlWorksheet2 As Object = xlApp.Worksheets("SalaryDetailsNew")
                ' One target row per source data row, TotalSalaryDetails - 3 rows in all. Example:
                ' BottomRow 10 and TotalSalaryDetails 13 give r from 12 to Round(12 + 9) = 21, ten
                ' rows fed from source rows 3 to 12. Round turns the Double bound into a whole
                ' number.
                For r = BottomRow + 2 To Round(BottomRow + 2 + (TotalSalaryDetails - 4))
                    ' Runs once per r; it exists so Exit For can skip the rest of a row whose
                    ' source column A is blank. TopRowImport advances with r, so the source row is
                    ' 3 + (r - first r).
                    For i = TopRowImport To TopRowImport
                        If CStr(xlWorksheet2.cells(i, 1).Value) = "" Then
                            Exit For
                        Else
                            ' cntBlank counts rows actually copied; in the message, subtraction
                            ' binds tighter than &, so the total shown is TotalSalaryDetails - 3,
                            ' for example 10.
                            cntBlank = cntBlank + 1
                            StartWaiting("Total Salary Details Row Is:" & TotalSalaryDetails - 3 & ", Current Row Is:" & cntBlank)
                        End If

                        ' Index 0 gets a running serial instead of source column A: r = 2 gives 1,
                        ' and r = 12 gives 11.
                        SheetSalary.Cells(r, 0).SetValue(r - 1)
                        ' From here each target index c takes source column c + 1 (one-based), so
                        ' both sit under the same letter; source column A is used only for the
                        ' blank checks.
                        SheetSalary.Cells(r, 1).SetValue(xlWorksheet2.Cells(i, 2).Value) 'A   Deductee Sr/ No.
                        SheetSalary.Cells(r, 2).SetValue(xlWorksheet2.cells(i, 3).Value) 'B   Std_Challan_Code
                        SheetSalary.Cells(r, 3).SetValue(xlWorksheet2.cells(i, 4).Value) 'C   Book_Entry_Challan_No
                        SheetSalary.Cells(r, 4).SetValue(xlWorksheet2.cells(i, 5).Value) 'D   Induction Id
                        SheetSalary.Cells(r, 5).SetValue(xlWorksheet2.cells(i, 6).Value) 'E   Employee Code
                        SheetSalary.Cells(r, 6).SetValue(xlWorksheet2.cells(i, 7).Value) 'F   Existing_PAN_Of_The_Employee
                        SheetSalary.Cells(r, 7).SetValue(xlWorksheet2.cells(i, 8).Value) 'G   Employee_Salutation_Code
                        SheetSalary.Cells(r, 8).SetValue(xlWorksheet2.cells(i, 9).Value) 'H   Name_Of_The_Deductee/___Buyer
                        SheetSalary.Cells(r, 9).SetValue(xlWorksheet2.cells(i, 10).Value) 'I   Aadhar_No
                        SheetSalary.Cells(r, 10).SetValue(xlWorksheet2.cells(i, 11).Value) 'J   For_The_Quarter
                        SheetSalary.Cells(r, 11).SetValue(xlWorksheet2.cells(i, 12).Value) 'K   Financial_Year
                        SheetSalary.Cells(r, 12).SetValue(xlWorksheet2.cells(i, 13).Value) 'L   Paid Or Credited Amount
                        SheetSalary.Cells(r, 13).SetValue(xlWorksheet2.cells(i, 14).Value) 'M   TDS_Deposited
                        SheetSalary.Cells(r, 14).SetValue(xlWorksheet2.cells(i, 15).Value) 'N   Date_Campus_Credited_to_Escrow
                        SheetSalary.Cells(r, 15).SetValue(xlWorksheet2.cells(i, 16).Value) 'O   TDS_Deposited
                        SheetSalary.Cells(r, 16).SetValue(xlWorksheet2.cells(i, 17).Value) 'P   TDS_Deposited
                        SheetSalary.Cells(r, 17).SetValue(xlWorksheet2.cells(i, 18).Value) 'Q   TDS_Deposited
                        SheetSalary.Cells(r, 18).SetValue(xlWorksheet2.cells(i, 19).Value) 'R   TDS_Deposited
                        SheetSalary.Cells(r, 19).SetValue(xlWorksheet2.cells(i, 20).Value) 'S   TDS_Deposited
                        SheetSalary.Cells(r, 20).SetValue(xlWorksheet2.cells(i, 21).Value) 'T   TDS_Deposited
                        SheetSalary.Cells(r, 21).SetValue(xlWorksheet2.cells(i, 22).Value) 'U   TDS_Deposited
                        SheetSalary.Cells(r, 22).SetValue(xlWorksheet2.cells(i, 23).Value) 'U   TDS_Deposited
                        SheetSalary.Cells(r, 23).SetValue(xlWorksheet2.cells(i, 24).Value) 'U   TDS_Deposited
                        SheetSalary.Cells(r, 24).SetValue(xlWorksheet2.cells(i, 25).Value) 'U   TDS_Deposited
                        SheetSalary.Cells(r, 25).SetValue(xlWorksheet2.cells(i, 26).Value) 'W   TDS_Deposited
                        SheetSalary.Cells(r, 26).SetValue(xlWorksheet2.cells(i, 27).Value) 'W   TDS_Deposited
                        SheetSalary.Cells(r, 27).SetValue(xlWorksheet2.cells(i, 28).Value) 'W   TDS_Deposited
                        SheetSalary.Cells(r, 28).SetValue(xlWorksheet2.cells(i, 29).Value) 'W   TDS_Deposited
                        SheetSalary.Cells(r, 29).SetValue(xlWorksheet2.cells(i, 30).Value) 'W   TDS_Deposited
                        SheetSalary.Cells(r, 30).SetValue(xlWorksheet2.cells(i, 31).Value) 'W   TDS_Deposited
                        SheetSalary.Cells(r, 31).SetValue(xlWorksheet2.cells(i, 32).Value) 'Remark If TDS Not Computed (By Employer)
                        SheetSalary.Cells(r, 32).SetValue(xlWorksheet2.cells(i, 33).Value) 'Perquisites_Otherthan_Income_from_ESOP

                        SheetSalary.Cells(r, 33).SetValue(xlWorksheet2.cells(i, 34).Value) 'Date_Of_Acquiring_Stock_Options
                        SheetSalary.Cells(r, 34).SetValue(xlWorksheet2.cells(i, 35).Value) 'Value_Of_Benefit_Or_Perquisite
                        SheetSalary.Cells(r, 35).SetValue(xlWorksheet2.cells(i, 36).Value) 'Amount_Of_TDS_By_Employer_On_ESOP
                        SheetSalary.Cells(r, 36).SetValue(xlWorksheet2.cells(i, 37).Value) 'Income_From_Lonterm_Employment_Contracual
                        SheetSalary.Cells(r, 37).SetValue(xlWorksheet2.cells(i, 38).Value) 'DeductionAmt_U_S_16IA_ETC
                        SheetSalary.Cells(r, 38).SetValue(xlWorksheet2.cells(i, 39).Value) 'Deduction_U_C_VIA
                        SheetSalary.Cells(r, 39).SetValue(xlWorksheet2.cells(i, 40).Value) 'Aggregate_Deductions
                        SheetSalary.Cells(r, 40).SetValue(xlWorksheet2.cells(i, 41).Value) 'Aggregate_Of_Deductions
                        SheetSalary.Cells(r, 41).SetValue(xlWorksheet2.cells(i, 42).Value) 'Income_Chargeable_U_H_Salaries

                        SheetSalary.Cells(r, 42).SetValue(xlWorksheet2.cells(i, 43).Value) 'Tax_On_Aggregate_Of_Income
                        SheetSalary.Cells(r, 43).SetValue(xlWorksheet2.cells(i, 44).Value) 'Surcharge
                        SheetSalary.Cells(r, 44).SetValue(xlWorksheet2.cells(i, 45).Value) 'Education_Cess
                        SheetSalary.Cells(r, 45).SetValue(xlWorksheet2.cells(i, 46).Value) 'Relief_U_S89
                        SheetSalary.Cells(r, 46).SetValue(xlWorksheet2.cells(i, 47).Value) 'Relief_U_S90_90A
                        SheetSalary.Cells(r, 47).SetValue(xlWorksheet2.cells(i, 48).Value) 'Relief_U_S91
                        SheetSalary.Cells(r, 48).SetValue(xlWorksheet2.cells(i, 49).Value) 'Total_Adj_In_Respect_Of_Previous_Emp
                        SheetSalary.Cells(r, 49).SetValue(xlWorksheet2.cells(i, 50).Value) 'Net_Tax_Payable_Or_Refundable

                        SheetSalary.Cells(r, 50).SetValue(xlWorksheet2.cells(i, 51).Value) 'Amount_Of_TDS_By_Employer_On_ESOP
                        SheetSalary.Cells(r, 51).SetValue(xlWorksheet2.cells(i, 52).Value) 'Amount_Of_TDS_By_Employer_On_ESOP
                        SheetSalary.Cells(r, 52).SetValue(xlWorksheet2.cells(i, 53).Value) 'Amount_Of_TDS_By_Employer_On_ESOP
                        SheetSalary.Cells(r, 53).SetValue(xlWorksheet2.cells(i, 54).Value) 'Amount_Of_TDS_By_Employer_On_ESOP
                        SheetSalary.Cells(r, 54).SetValue(xlWorksheet2.cells(i, 55).Value) 'Amount_Of_TDS_By_Employer_On_ESOP
                        SheetSalary.Cells(r, 55).SetValue(xlWorksheet2.cells(i, 56).Value) 'Amount_Of_TDS_By_Employer_On_ESOP
                        SheetSalary.Cells(r, 56).SetValue(xlWorksheet2.cells(i, 57).Value) 'Amount_Of_TDS_By_Employer_On_ESOP
                        SheetSalary.Cells(r, 57).SetValue(xlWorksheet2.cells(i, 58).Value) 'Amount_Of_TDS_By_Employer_On_ESOP
                        SheetSalary.Cells(r, 58).SetValue(xlWorksheet2.cells(i, 59).Value) 'Total_TDS_Deposited
                        SheetSalary.Cells(r, 59).SetValue(xlWorksheet2.cells(i, 60).Value) 'Date_Of_TDS_Credited_Into_Deductee
                        SheetSalary.Cells(r, 60).SetValue(xlWorksheet2.cells(i, 61).Value) 'ProvidentFun_NPS_Contribution_Or_Occer_APY_U_S80CCD
                        SheetSalary.Cells(r, 61).SetValue(xlWorksheet2.cells(i, 62).Value) 'Amt_Of_Interest_Paid_By_Employee
                        SheetSalary.Cells(r, 62).SetValue(xlWorksheet2.cells(i, 63).Value) 'Amt_Of_Interest_U_S_24B

                        SheetSalary.Cells(r, 63).SetValue(xlWorksheet2.cells(i, 64).Value) 'Amt_Of_Interest_Specified_Benifits
                        SheetSalary.Cells(r, 64).SetValue(xlWorksheet2.cells(i, 65).Value) 'Amt_Of_Interest_Specified_SBsp
                        SheetSalary.Cells(r, 65).SetValue(xlWorksheet2.cells(i, 66).Value) 'Amt_Of_Interest_Specified_Registration

                        SheetSalary.Cells(r, 66).SetValue(xlWorksheet2.cells(i, 67).Value) 'Investment_U_80C_US80CCD1
                        SheetSalary.Cells(r, 67).SetValue(xlWorksheet2.cells(i, 68).Value) 'Investment_U_80CCD1B_U_S_24A_ETC
                        SheetSalary.Cells(r, 68).SetValue(xlWorksheet2.cells(i, 69).Value) 'S_80CCD
                        SheetSalary.Cells(r, 69).SetValue(xlWorksheet2.cells(i, 70).Value) 'S80D_sub_clause_1
                        SheetSalary.Cells(r, 70).SetValue(xlWorksheet2.cells(i, 71).Value) 'S80D_sub_clause_2
                        SheetSalary.Cells(r, 71).SetValue(xlWorksheet2.cells(i, 72).Value) 'S80DD_sub_clause_1
                        SheetSalary.Cells(r, 72).SetValue(xlWorksheet2.cells(i, 73).Value) 'S80DD_subClause_2
                        SheetSalary.Cells(r, 73).SetValue(xlWorksheet2.cells(i, 74).Value) 'S80DDB_sub_Clause_1
                        SheetSalary.Cells(r, 74).SetValue(xlWorksheet2.cells(i, 75).Value) 'S80DDB_subClause_2
                        SheetSalary.Cells(r, 75).SetValue(xlWorksheet2.cells(i, 76).Value) 'S80E
                        SheetSalary.Cells(r, 76).SetValue(xlWorksheet2.cells(i, 77).Value) 'S80EE
                        SheetSalary.Cells(r, 77).SetValue(xlWorksheet2.cells(i, 78).Value) 'S80EEA
                        SheetSalary.Cells(r, 78).SetValue(xlWorksheet2.cells(i, 79).Value) 'S80EEB
                        SheetSalary.Cells(r, 79).SetValue(xlWorksheet2.cells(i, 80).Value) 'S80G
                        SheetSalary.Cells(r, 80).SetValue(xlWorksheet2.cells(i, 81).Value) 'S80GG
                        SheetSalary.Cells(r, 81).SetValue(xlWorksheet2.cells(i, 82).Value) 'S80GGA
                        SheetSalary.Cells(r, 82).SetValue(xlWorksheet2.cells(i, 83).Value) 'S80GGC()
                        SheetSalary.Cells(r, 83).SetValue(xlWorksheet2.cells(i, 84).Value) 'S80JJA
                        SheetSalary.Cells(r, 84).SetValue(xlWorksheet2.cells(i, 85).Value) 'S80TTA()
                        SheetSalary.Cells(r, 85).SetValue(xlWorksheet2.cells(i, 86).Value) 'Deduction_U_C_VIA
                        SheetSalary.Cells(r, 86).SetValue(xlWorksheet2.cells(i, 87).Value) 'Deduction_U_C_VIA
                        SheetSalary.Cells(r, 87).SetValue(xlWorksheet2.cells(i, 88).Value) 'Deduction_U_C_VIA
                        SheetSalary.Cells(r, 88).SetValue(xlWorksheet2.cells(i, 89).Value) 'Deduction_U_C_VIA
                        SheetSalary.Cells(r, 89).SetValue(xlWorksheet2.cells(i, 90).Value) 'Deduction_U_C_VIA
                        SheetSalary.Cells(r, 90).SetValue(xlWorksheet2.cells(i, 91).Value) 'Deduction_U_C_VIA
                        SheetSalary.Cells(r, 91).SetValue(xlWorksheet2.cells(i, 92).Value) 'Deduction_U_C_VIA
                        SheetSalary.Cells(r, 92).SetValue(xlWorksheet2.cells(i, 93).Value) 'Deduction_U_C_VIA
                        SheetSalary.Cells(r, 93).SetValue(xlWorksheet2.cells(i, 94).Value) 'Deduction_U_C_VIA
                        ' Index 94 carries the row state: each new row is marked "Add", and an
                        ' existing row that matches it is marked "Delete" below.
                        SheetSalary.Cells(r, 94).SetValue("Add")
                        ' Only rows present before the import are scanned (indexes 2 to BottomRow
                        ' + 1, the last used index), so rows added in this run are never compared
                        ' with each other.
                        For iExistRow As Integer = 2 To BottomRow + 1
                            ' The target's index 1 holds what came from source column 2, and it is
                            ' compared as text with source column 2 of the current source row.
                            Dim strChlnExists As String = SheetSalary.Cells(iExistRow, 1).Value.ToString '<-- Challan No
                            If strChlnExists = xlApp.Worksheets("SalaryDetailsNew").Cells(i, 2).Value.ToString Then
                                Dim objImportDeducteesNote1 As String = (iExistRow + 1)
                                ' Range addresses are one-based, hence iExistRow + 1; A to CO
                                ' spans indexes 0 to 92, so the state cell at index 94 is not
                                ' coloured.
                                Dim RangeImport1 As String = "A" & objImportDeducteesNote1 & ":CO" & objImportDeducteesNote1
                                workbook.BeginUpdate()
                                SheetSalary.Range(RangeImport1).FillColor = Drawing.Color.Red
                                ' A matching older row is kept, only coloured red and marked
                                ' "Delete"; several new rows with the same value mark it again
                                ' each time.
                                SheetSalary.Cells(iExistRow, 94).SetValue("Delete")
                                workbook.EndUpdate()
                            End If
                        Next
                        ' The same one-based conversion for the new row: r = 12 colours sheet row
                        ' 13 light green.
                        Dim objImportDeducteesNote As String = r + 1
                        Dim RangeImport As String = "A" & objImportDeducteesNote & ":CO" & objImportDeducteesNote
                        workbook.BeginUpdate()
                        SheetSalary.Range(RangeImport).FillColor = Drawing.Color.LightGreen
                        workbook.EndUpdate()
                    Next i
                    TopRowImport = TopRowImport + 1
                Next
                Finally
                    workbook.EndUpdate()
                End Try

            ElseIf CDbl(sheetDeductor.Cells(30, 1).DisplayText.Substring(0, 4)) < 2018 Then
                ' This branch repeats the steps for a 60-column layout, but it has no empty-sheet
                ' check, no progress message, no "Delete" mark and no outer update batch.
                xlApp.Worksheets("Salary Details New")
                With xlApp.Worksheets("Salary Details New")
                    ' The same count as above: the first blank column-A row from row 3, so
                    ' TotalChallanDetailsNew - 3 is the number of source data rows.
                    For i = 3 To 200000
                        If CStr(.cells(i, 1).Value) = "" Then
                            TotalChallanDetailsNew = i
                            Exit For
                        End If
                    Next i
                End With
                workbook = SpreadsheetControl1.Document
                SheetSalary = workbook.Worksheets("Salary Details New")
                ' Always taken from the data range here, so the first new row goes right after the
                ' last used index the control reports.
                Dim BottomRow = SheetSalary.GetDataRange.BottomRowIndex - 1
                Dim TopRowImport = 3
                Dim xlWorksheet2 As Object = xlApp.Worksheets("Salary Details New")
                ' The same bounds as the newer layout: TotalChallanDetailsNew - 3 target rows,
                ' starting just after the existing data.
                For r = BottomRow + 2 To Round(BottomRow + 2 + (TotalChallanDetailsNew - 4))
                    For i = TopRowImport To TopRowImport
                        If CStr(xlWorksheet2.cells(i, 1).Value) = "" Then
                            Exit For
                        End If

                        ' Indexes 1 to 58 take source columns 2 to 59, the same letter in both
                        ' books; index 0 is the recomputed serial r - 1.
                        SheetSalary.Cells(r, 0).SetValue(r - 1) 'A   Sr No.
                        SheetSalary.Cells(r, 1).SetValue(xlWorksheet2.Cells(i, 2).Value) 'A   Deductee Sr/ No.
                        SheetSalary.Cells(r, 2).SetValue(xlWorksheet2.cells(i, 3).Value) 'B   Std_Challan_Code
                        SheetSalary.Cells(r, 3).SetValue(xlWorksheet2.cells(i, 4).Value) 'C   Book_Entry_Challan_No
                        SheetSalary.Cells(r, 4).SetValue(xlWorksheet2.cells(i, 5).Value) 'D   Induction Id
                        SheetSalary.Cells(r, 5).SetValue(xlWorksheet2.cells(i, 6).Value) 'E   Employee Code
                        SheetSalary.Cells(r, 6).SetValue(xlWorksheet2.cells(i, 7).Value) 'F   Existing_PAN_Of_The_Employee
                        SheetSalary.Cells(r, 7).SetValue(xlWorksheet2.cells(i, 8).Value) 'G   Employee_Salutation_Code  
                        SheetSalary.Cells(r, 8).SetValue(xlWorksheet2.cells(i, 9).Value) 'H   Name_Of_The_Deductee/___Buyer
                        SheetSalary.Cells(r, 9).SetValue(xlWorksheet2.cells(i, 10).Value) 'I   Aadhar_No
                        SheetSalary.Cells(r, 10).SetValue(xlWorksheet2.cells(i, 11).Value) 'J   For_The_Quarter
                        SheetSalary.Cells(r, 11).SetValue(xlWorksheet2.cells(i, 12).Value) 'K   Financial_Year
                        SheetSalary.Cells(r, 12).SetValue(xlWorksheet2.cells(i, 13).Value) 'L   Paid Or Credited Amount
                        SheetSalary.Cells(r, 13).SetValue(xlWorksheet2.cells(i, 14).Value) 'M   TDS_Deposited
                        SheetSalary.Cells(r, 14).SetValue(xlWorksheet2.cells(i, 15).Value) 'N   Date_Campus_Credited_to_Escrow
                        SheetSalary.Cells(r, 15).SetValue(xlWorksheet2.cells(i, 16).Value) 'O   TDS_Deposited
                        SheetSalary.Cells(r, 16).SetValue(xlWorksheet2.cells(i, 17).Value) 'P   TDS_Deposited
                        SheetSalary.Cells(r, 17).SetValue(xlWorksheet2.cells(i, 18).Value) 'Q   TDS_Deposited
                        SheetSalary.Cells(r, 18).SetValue(xlWorksheet2.cells(i, 19).Value) 'R   TDS_Deposited
                        SheetSalary.Cells(r, 19).SetValue(xlWorksheet2.cells(i, 20).Value) 'S   TDS_Deposited
                        SheetSalary.Cells(r, 20).SetValue(xlWorksheet2.cells(i, 21).Value) 'T   TDS_Deposited
                        SheetSalary.Cells(r, 21).SetValue(xlWorksheet2.cells(i, 22).Value) 'U   TDS_Deposited
                        SheetSalary.Cells(r, 22).SetValue(xlWorksheet2.cells(i, 23).Value) 'U   TDS_Deposited
                        SheetSalary.Cells(r, 23).SetValue(xlWorksheet2.cells(i, 24).Value) 'U   TDS_Deposited
                        SheetSalary.Cells(r, 24).SetValue(xlWorksheet2.cells(i, 25).Value) 'U   TDS_Deposited
                        SheetSalary.Cells(r, 25).SetValue(xlWorksheet2.cells(i, 26).Value) 'W   TDS_Deposited
                        SheetSalary.Cells(r, 26).SetValue(xlWorksheet2.cells(i, 27).Value) 'W   TDS_Deposited
                        SheetSalary.Cells(r, 27).SetValue(xlWorksheet2.cells(i, 28).Value) 'W   TDS_Deposited
                        SheetSalary.Cells(r, 28).SetValue(xlWorksheet2.cells(i, 29).Value) 'W   TDS_Deposited
                        SheetSalary.Cells(r, 29).SetValue(xlWorksheet2.cells(i, 30).Value) 'W   TDS_Deposited
                        SheetSalary.Cells(r, 30).SetValue(xlWorksheet2.cells(i, 31).Value) 'W   TDS_Deposited
                        SheetSalary.Cells(r, 31).SetValue(xlWorksheet2.cells(i, 32).Value) 'W   TDS_Deposited
                        SheetSalary.Cells(r, 32).SetValue(xlWorksheet2.cells(i, 33).Value) 'Perquisites_Otherthan_Income_from_ESOP

                        SheetSalary.Cells(r, 33).SetValue(xlWorksheet2.cells(i, 34).Value) 'Date_Of_Acquiring_Stock_Options
                        SheetSalary.Cells(r, 34).SetValue(xlWorksheet2.cells(i, 35).Value) 'Value_Of_Benefit_Or_Perquisite
                        SheetSalary.Cells(r, 35).SetValue(xlWorksheet2.cells(i, 36).Value) 'Amount_Of_TDS_By_Employer_On_ESOP
                        SheetSalary.Cells(r, 36).SetValue(xlWorksheet2.cells(i, 37).Value) 'Income_From_Lonterm_Employment_Contracual
                        SheetSalary.Cells(r, 37).SetValue(xlWorksheet2.cells(i, 38).Value) 'DeductionAmt_U_S_16IA_ETC
                        SheetSalary.Cells(r, 38).SetValue(xlWorksheet2.cells(i, 39).Value) 'Deduction_U_C_VIA
                        SheetSalary.Cells(r, 39).SetValue(xlWorksheet2.cells(i, 40).Value) 'Aggregate_Deductions
                        SheetSalary.Cells(r, 40).SetValue(xlWorksheet2.cells(i, 41).Value) 'Aggregate_Of_Deductions
                        SheetSalary.Cells(r, 41).SetValue(xlWorksheet2.cells(i, 42).Value) 'Income_Chargeable_U_H_Salaries

                        SheetSalary.Cells(r, 42).SetValue(xlWorksheet2.cells(i, 43).Value) 'Tax_On_Aggregate_Of_Income
                        SheetSalary.Cells(r, 43).SetValue(xlWorksheet2.cells(i, 44).Value) 'Surcharge
                        SheetSalary.Cells(r, 44).SetValue(xlWorksheet2.cells(i, 45).Value) 'Education_Cess
                        SheetSalary.Cells(r, 45).SetValue(xlWorksheet2.cells(i, 46).Value) 'Relief_U_S89
                        SheetSalary.Cells(r, 46).SetValue(xlWorksheet2.cells(i, 47).Value) 'Relief_U_S90_90A
                        SheetSalary.Cells(r, 47).SetValue(xlWorksheet2.cells(i, 48).Value) 'Relief_U_S91
                        SheetSalary.Cells(r, 48).SetValue(xlWorksheet2.cells(i, 49).Value) 'Total_Adj_In_Respect_Of_Previous_Emp
                        SheetSalary.Cells(r, 49).SetValue(xlWorksheet2.cells(i, 50).Value) 'Net_Tax_Payable_Or_Refundable

                        SheetSalary.Cells(r, 50).SetValue(xlWorksheet2.cells(i, 51).Value) 'Amount_Of_TDS_By_Employer_On_ESOP
                        SheetSalary.Cells(r, 51).SetValue(xlWorksheet2.cells(i, 52).Value) 'Amount_Of_TDS_By_Employer_On_ESOP
                        SheetSalary.Cells(r, 52).SetValue(xlWorksheet2.cells(i, 53).Value) 'Amount_Of_TDS_By_Employer_On_ESOP
                        SheetSalary.Cells(r, 53).SetValue(xlWorksheet2.cells(i, 54).Value) 'Amount_Of_TDS_By_Employer_On_ESOP
                        SheetSalary.Cells(r, 54).SetValue(xlWorksheet2.cells(i, 55).Value) 'Amount_Of_TDS_By_Employer_On_ESOP
                        SheetSalary.Cells(r, 55).SetValue(xlWorksheet2.cells(i, 56).Value) 'Amount_Of_TDS_By_Employer_On_ESOP
                        SheetSalary.Cells(r, 56).SetValue(xlWorksheet2.cells(i, 57).Value) 'Amount_Of_TDS_By_Employer_On_ESOP
                        SheetSalary.Cells(r, 57).SetValue(xlWorksheet2.cells(i, 58).Value) 'Amount_Of_TDS_By_Employer_On_ESOP
                        SheetSalary.Cells(r, 58).SetValue(xlWorksheet2.cells(i, 59).Value) 'Total_TDS_Deposited
                        ' Index 59 holds the "Add" mark; the fill ranges below stop at BG (index
                        ' 58), so this cell is not coloured.
                        SheetSalary.Cells(r, 59).SetValue("Add")

                        ' Only pre-existing rows are compared; a match is coloured red, but unlike
                        ' in the newer layout it gets no "Delete" mark.
                        For iExistRow As Integer = 2 To BottomRow + 1
                            Dim strChlnExists As String = SheetSalary.Cells(iExistRow, 1).Value.ToString '<-- Challan No
                            If strChlnExists = xlApp.Worksheets("Salary Details New").Cells(i, 2).Value.ToString Then
                                Dim objImportDeducteesNote1 As String = (iExistRow + 1)
                                Dim RangeImport1 As String = "A" & objImportDeducteesNote1 & ":BG" & objImportDeducteesNote1
                                workbook.BeginUpdate()
                                SheetSalary.Range(RangeImport1).FillColor = Drawing.Color.Red
                                workbook.EndUpdate()
                            End If
                        Next

                        Dim objImportDeducteesNote As String = r + 1
                        Dim RangeImport As String = "A" & objImportDeducteesNote & ":BG" & objImportDeducteesNote
                        workbook.BeginUpdate()
                        SheetSalary.Range(RangeImport).FillColor = Drawing.Color.LightGreen
                        workbook.EndUpdate()
                    Next i
                    TopRowImport = TopRowImport + 1
                Next
            End If

            ' The source is closed without saving, so nothing is written back to the file that was
            ' read.
            xlApp.Close(savechanges:=False)
            xlApp = Nothing

            FinishWaiting()
            ' Every row copied and coloured above is kept only through this call, which writes the
            ' control's document to FileName in xlsm format.
            SpreadsheetControl1.Document.SaveDocument(FileName, DevExpress.Spreadsheet.DocumentFormat.Xlsm)
            ' End stops the whole process once the message is dismissed, so no code after this
            ' handler runs in this session.
            MessageBox.Show("File Imported Successfully." & Environment.NewLine & "Please restart revise excel application.", "Web-e-TDS", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
            End
        Catch ex As Exception
            ' Any failure closes the progress indicator and shows the error message, and rows
            ' already written stay in the control without being saved.
            FinishWaiting()
            MessageBox.Show(ex.Message, "Web-e-TDS", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' xlApp is still Nothing when the failure came before GetObject (in the challan scan,
            ' for example), so only an opened source gets closed.
            If xlApp IsNot Nothing Then
                xlApp.Close(savechanges:=False)
                xlApp = Nothing
            End If
        End Try
    End Sub

End Class
