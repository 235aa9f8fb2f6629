' Checks and normalises the "Section 194P Details" sheet of the loaded workbook row by row,
' painting bad cells red and reporting each one through AddErrorInList with the sheet name, the
' one-based row, the cell text, a message and the A1 reference. For each row, columns 0 to 70 are
' visited from left to right, so the derived columns (9, 10, 12, 60, 65, 67) are written only
' after the columns they read have been checked or defaulted. The counts in columns 6 and 13 read
' their source columns as the user entered them. Whether column 4 reads YES and the accounting
' year taken from sheetDeductor is 2020 or later decides whether the amount columns must stay at
' zero. The pass leaves the number of rows read in iDeducteeInfo and the last row index read in
' dlTotalNoSalary, both form fields.
#Region "Imports"
Imports System.Data.OleDb
Imports DevExpress.Spreadsheet
Imports Microsoft.Office.Interop.Excel

Imports BrasatiaDownload
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.XtraSpreadsheet.Model
Imports DevExpress.XtraSpreadsheet.Services
Imports DevExpress.XtraSpreadsheet.Commands.Internal
Imports DevExpress.XtraSpreadsheet.Utils
Imports DevExpress.XtraSpreadsheet.Export.Xlsb
Imports DevExpress.Office
Imports DevExpress.Export
Imports DevExpress.XtraSpreadsheet.Services.Implementation
Imports DevExpress.Spreadsheet.Functions
Imports Microsoft.Win32
Imports WinSCP
Imports System.Net.Mail
Imports Newtonsoft.Json

Imports Excel = Microsoft.Office.Interop.Excel

#End Region

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs one pass over the sheet and returns nothing. It reads workbook and sheetDeductor, and
    ''' reports only through cell fills, rewritten cells, AddErrorInList and CreateLog.
    ''' </summary>
    Public Sub verifySection194P_Details()
        ' The loop indexes are Double and become whole numbers when used as Cells(row, column)
        ' indexes. They are declared outside the Try, so the Catch block can still see the row and
        ' column being processed.
        Dim i As Double
        Dim k As Double
        ' Scratch sums, used only by the calculations for columns 65 and 67.
        Dim TotalAA As Double = 0
        Dim TotalBB As Double = 0
        ' Reset here and raised once for each row that passes the blank-row test, so after the
        ' pass it equals the number of rows read.
        iDeducteeInfo = 0
        Dim strSec11 As String

        Try
            ' SalaryRows is reset even when the sheet-count check below returns early. Nothing
            ' else in this method changes it.
            SalaryRows = 0
            ' With fewer than nine sheets, the sub returns without checking anything, listing no
            ' errors and writing no log entry.
            If (workbook.Sheets.Count < 9) Then
                Exit Sub
            End If

            ' The first four characters of the deductor sheet cell at row 30, column 1 serve
            ' as the accounting year for the 2020 comparisons. Text shorter than four
            ' characters makes Substring throw, which ends the check in the Catch block, listed
            ' as an error, before any row is read.
            SheetSalary194P = workbook.Worksheets("Section 194P Details")
            AccYear = sheetDeductor.Cells(30, 1).DisplayText.ToString.Substring(0, 4)
            ' This is the zero-based index of the last used row. Data starts at index 2, the third
            ' sheet row, so if the last used row is above index 2 the row loop never runs.
            Dim Rows = SheetSalary194P.GetDataRange().BottomRowIndex
            ' Ends as the zero-based index of the last row read. With data in rows 2 to 5 it ends
            ' at 5, while iDeducteeInfo ends at 4.
            dlTotalNoSalary = 0
            strSec11 = ""
            For i = 2 To Rows
                ' The scan stops at the first row whose columns 0 and 2 are both blank after
                ' trimming, so rows below such a gap are never checked. A row with only one of the
                ' two filled is still checked.
                If Trim(SheetSalary194P.Cells(i, 0).DisplayText.ToString) = "" And Trim(SheetSalary194P.Cells(i, 2).DisplayText.ToString) = "" Then
                    Exit For
                Else
                    ' This is set before the row's columns are checked, so a row that throws
                    ' part-way is counted here but not in iDeducteeInfo.
                    dlTotalNoSalary = i
                End If
                'below for is used for verification section 194P
                For k = 0 To 70
                    ' Column 4 is trimmed and upper-cased, so " Yes " becomes YES. It is re-read
                    ' for every column, but no case writes to column 4, so the value stays the
                    ' same across the row.
                    strSec11 = SheetSalary194P.Cells(i, 4).DisplayText.Trim.ToUpper
                    ' Every cell in columns 0 to 70 is repainted white before its check, which
                    ' clears red left by an earlier pass. Columns 68 to 70 have no case and get
                    ' only this reset.
                    SheetSalary194P.Cells(i, k).FillColor = Color.White
                    Select Case k
                        Case 0
                            SheetSalary194P.Cells(i, k).FillColor = Color.White
                            ' Both a blank cell and text that IsNumeric rejects give the same
                            ' message. Any text IsNumeric accepts, such as 1.5, passes.
                            If DBNullToStr(SheetSalary194P.Cells(i, k).DisplayText) = "" Then
                                SheetSalary194P.Cells(i, k).FillColor = Color.Red
                                ' The row is passed as i + 1, the one-based sheet row, because
                                ' Cells indexes from zero. Every AddErrorInList call in this
                                ' method passes "0" as the last argument.
                                AddErrorInList("Section 194P Details", i + 1, SheetSalary194P.Cells(i, k).DisplayText.ToString, "Invalid Serial No .", SheetSalary194P.Cells(i, k).GetReferenceA1.ToString, "0")
                            ElseIf Not IsNumeric(DBNullToStr(SheetSalary194P.Cells(i, k).DisplayText)) Then
                                SheetSalary194P.Cells(i, k).FillColor = Color.Red
                                AddErrorInList("Section 194P Details", i + 1, SheetSalary194P.Cells(i, k).DisplayText.ToString, "Invalid Serial No .", SheetSalary194P.Cells(i, k).GetReferenceA1.ToString, "0")
                            End If

                        Case 1  'Verifying PAN No
                            ' The PAN is trimmed, upper-cased and written back before validation,
                            ' so the cell keeps the normalised text even when IsValidPAN rejects
                            ' it.
                            SheetSalary194P.Cells(i, k).SetValue(Trim(SheetSalary194P.Cells(i, k).DisplayText.ToString).ToUpper)
                            If Not IsValidPAN(UCase(DBNullToStr(SheetSalary194P.Cells(i, k).DisplayText))) Then
                                SheetSalary194P.Cells(i, k).FillColor = Color.Red
                                AddErrorInList("Section 194P Details", i + 1, SheetSalary194P.Cells(i, k).DisplayText.ToString, "Invalid PAN", SheetSalary194P.Cells(i, k).GetReferenceA1.ToString, "0")
                            End If

                        Case 2  'Verifying Name of individual


                            ' The name is replaced by whatever xplaceName returns for it. This
                            ' column never raises an error.
                            SheetSalary194P.Cells(i, k).SetValue(xplaceName(DBNullToStr(SheetSalary194P.Cells(i, k).DisplayText)))

                        Case 3
                            ' Only a blank value is checked; any non-blank category passes.
                            If DBNullToStr(SheetSalary194P.Cells(i, k).DisplayText) = "" Then
                                SheetSalary194P.Cells(i, k).FillColor = Color.Red
                                AddErrorInList("Section 194P Details", i + 1, SheetSalary194P.Cells(i, k).DisplayText.ToString, "Invalid Employee Category", SheetSalary194P.Cells(i, k).GetReferenceA1.ToString, "0")
                            End If

                        Case 4
                            ' Column 4 only has to be non-blank here. A YES value turns on the
                            ' stricter zero-amount rule for columns 7, 8, 14 to 22 and 26 to 58.
                            If DBNullToStr(SheetSalary194P.Cells(i, k).DisplayText) = "" Then
                                SheetSalary194P.Cells(i, k).FillColor = Color.Red
                                AddErrorInList("Section 194P Details", i + 1, SheetSalary194P.Cells(i, k).DisplayText.ToString, "Please Select for taxation u/s 115BAC", SheetSalary194P.Cells(i, k).GetReferenceA1.ToString, "0")
                            End If

                        Case 5
                            ' Val reads only the leading number in the display text. Blank or
                            ' non-numeric text therefore gives 0 and is reported, and text such as
                            ' "12,000" counts as 12. A negative amount matches neither branch, so
                            ' it is not reported and stays white.
                            If Val(DBNullToStr(SheetSalary194P.Cells(i, k).DisplayText)) = 0 Then
                                SheetSalary194P.Cells(i, k).FillColor = Color.Red
                                AddErrorInList("Section 194P Details", i + 1, SheetSalary194P.Cells(i, k).DisplayText.ToString, "Invalid Gross Pension", SheetSalary194P.Cells(i, k).GetReferenceA1.ToString, "0")
                            ElseIf Val(DBNullToStr(SheetSalary194P.Cells(i, k).DisplayText)) > 0 Then
                                SheetSalary194P.Cells(i, k).FillColor = Color.White
                            End If

                        Case 6
                            Dim Sect16Count As Integer = 0
                            ' This tests the count as it was entered, before the recomputed count
                            ' replaces it at the end of this case.
                            If Val(DBNullToStr(SheetSalary194P.Cells(i, k).DisplayText)) = 0 Then
                                SheetSalary194P.Cells(i, k).FillColor = Color.Red
                                AddErrorInList("Section 194P Details", i + 1, SheetSalary194P.Cells(i, k).DisplayText.ToString, "Invalid Count of Section 16 Detail Records ", SheetSalary194P.Cells(i, k).GetReferenceA1.ToString, "0")
                            ElseIf Val(DBNullToStr(SheetSalary194P.Cells(i, k).DisplayText)) > 0 Then
                                SheetSalary194P.Cells(i, k).FillColor = Color.White
                            End If
                            ' The count is rebuilt from columns 7 and 8. Those columns are not yet
                            ' processed in this row, so their entered values are used: 50000 in
                            ' column 7 with a blank column 8 gives 1.
                            If Val(SheetSalary194P.Cells(i, 7).DisplayText) > 0 Then
                                Sect16Count = Sect16Count + 1
                            End If
                            If Val(SheetSalary194P.Cells(i, 8).DisplayText) > 0 Then
                                Sect16Count = Sect16Count + 1
                            End If
                            ' The entered count is overwritten with the computed one, whether or
                            ' not the entered count was reported above.
                            SheetSalary194P.Cells(i, k).SetValue(Sect16Count)

                        Case 7  '' Standard Deduction
                            ' AccYear is compared here as a number. When it is 2020 or later and
                            ' column 4 reads YES, any positive amount is an error. Otherwise only
                            ' amounts above 50000 are errors, so 50000 passes and 50001 is
                            ' reported.
                            If AccYear >= 2020 And strSec11 = "YES" Then
                                If Val(SheetSalary194P.Cells(i, k).DisplayText) > 0 Then
                                    SheetSalary194P.Cells(i, k).FillColor = Color.Red
                                    AddErrorInList("Section 194P Details", i + 1, SheetSalary194P.Cells(i, k).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary194P.Cells(i, k).GetReferenceA1.ToString, "0")
                                End If
                            Else
                                ' A blank or non-numeric deduction gives 0 and passes. Unlike
                                ' column 8, it is not defaulted to 0.00 here.
                                If Val(DBNullToStr(SheetSalary194P.Cells(i, k).DisplayText)) > 50000 Then
                                    SheetSalary194P.Cells(i, k).FillColor = Color.Red
                                    AddErrorInList("Section 194P Details", i + 1, SheetSalary194P.Cells(i, k).DisplayText.ToString, "Invalid Standard deduction", SheetSalary194P.Cells(i, k).GetReferenceA1.ToString, "0")
                                End If
                            End If

                        Case 8 '' Family Pension
                            ' Uses the same YES rule as column 7. Outside that rule, a blank cell
                            ' is set to 0.00 before column 9 reads it.
                            If AccYear >= 2020 And strSec11 = "YES" Then
                                If Val(SheetSalary194P.Cells(i, k).DisplayText) > 0 Then
                                    SheetSalary194P.Cells(i, k).FillColor = Color.Red
                                    AddErrorInList("Section 194P Details", i + 1, SheetSalary194P.Cells(i, k).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary194P.Cells(i, k).GetReferenceA1.ToString, "0")
                                End If
                            Else
                                If SheetSalary194P.Cells(i, k).DisplayText.Trim = "" Then
                                    SheetSalary194P.Cells(i, k).SetValue("0.00")
                                End If
                            End If

                        Case 9
                            ' Column 9 is computed after columns 7 and 8 in the same row, so it
                            ' sees column 8 already defaulted. The result of CalculateTotal194P
                            ' over those two columns replaces whatever was entered.
                            SheetSalary194P.Cells(i, k).SetValue(CalculateTotal194P(i, k, "7,8"))

                        Case 10
                            ' Reads column 5 together with column 9, which was rewritten one step
                            ' earlier in this row, through CalculateSubstract_194P.
                            SheetSalary194P.Cells(i, k).SetValue(CalculateSubstract_194P(i, k, "5,9"))

                        Case 11
                            ' A blank cell becomes 0.00 before column 12 reads it.
                            If SheetSalary194P.Cells(i, k).DisplayText.Trim = "" Then
                                SheetSalary194P.Cells(i, k).SetValue("0.00")
                            End If

                        Case 12
                            ' Both inputs are settled by this point: column 10 was just computed
                            ' and column 11 was just defaulted.
                            SheetSalary194P.Cells(i, k).SetValue(CalculateTotal194P(i, k, "10,11"))

                        Case 13
                            ' Counts the filled allowance groups: column 14 on its own, then
                            ' fourteen groups of three columns from 17-19 through 56-58. The
                            ' result is between 0 and 15, and columns 15 and 16 are not counted.
                            ' For example, positive values in columns 14, 18 and 30 give 3. Column
                            ' 13 is processed before all of these columns, so their entered values
                            ' are used.
                            Dim SelectAlowance As Integer = 0 '' For Select allowance
                            If Val(SheetSalary194P.Cells(i, 14).DisplayText) > 0 Then
                                SelectAlowance = SelectAlowance + 1
                            End If
                            If Val(SheetSalary194P.Cells(i, 17).DisplayText) > 0 Or _
                                                Val(SheetSalary194P.Cells(i, 18).DisplayText) > 0 Or _
                                                    Val(SheetSalary194P.Cells(i, 19).DisplayText) > 0 Then
                                SelectAlowance = SelectAlowance + 1
                            End If
                            If Val(SheetSalary194P.Cells(i, 20).DisplayText) > 0 Or _
                                                Val(SheetSalary194P.Cells(i, 21).DisplayText) > 0 Or _
                                                    Val(SheetSalary194P.Cells(i, 22).DisplayText) > 0 Then
                                SelectAlowance = SelectAlowance + 1
                            End If
                            If Val(SheetSalary194P.Cells(i, 23).DisplayText) > 0 Or _
                                                Val(SheetSalary194P.Cells(i, 24).DisplayText) > 0 Or _
                                                    Val(SheetSalary194P.Cells(i, 25).DisplayText) > 0 Then
                                SelectAlowance = SelectAlowance + 1
                            End If
                            If Val(SheetSalary194P.Cells(i, 26).DisplayText) > 0 Or _
                                                Val(SheetSalary194P.Cells(i, 27).DisplayText) > 0 Or _
                                                    Val(SheetSalary194P.Cells(i, 28).DisplayText) > 0 Then
                                SelectAlowance = SelectAlowance + 1
                            End If
                            If Val(SheetSalary194P.Cells(i, 29).DisplayText) > 0 Or _
                                                Val(SheetSalary194P.Cells(i, 30).DisplayText) > 0 Or _
                                                    Val(SheetSalary194P.Cells(i, 31).DisplayText) > 0 Then
                                SelectAlowance = SelectAlowance + 1
                            End If
                            If Val(SheetSalary194P.Cells(i, 32).DisplayText) > 0 Or _
                                                Val(SheetSalary194P.Cells(i, 33).DisplayText) > 0 Or _
                                                    Val(SheetSalary194P.Cells(i, 34).DisplayText) > 0 Then
                                SelectAlowance = SelectAlowance + 1
                            End If
                            If Val(SheetSalary194P.Cells(i, 35).DisplayText) > 0 Or _
                                                Val(SheetSalary194P.Cells(i, 36).DisplayText) > 0 Or _
                                                    Val(SheetSalary194P.Cells(i, 37).DisplayText) > 0 Then
                                SelectAlowance = SelectAlowance + 1
                            End If
                            If Val(SheetSalary194P.Cells(i, 38).DisplayText) > 0 Or _
                                                Val(SheetSalary194P.Cells(i, 39).DisplayText) > 0 Or _
                                                    Val(SheetSalary194P.Cells(i, 40).DisplayText) > 0 Then
                                SelectAlowance = SelectAlowance + 1
                            End If
                            If Val(SheetSalary194P.Cells(i, 41).DisplayText) > 0 Or _
                                                Val(SheetSalary194P.Cells(i, 42).DisplayText) > 0 Or _
                                                    Val(SheetSalary194P.Cells(i, 43).DisplayText) > 0 Then
                                SelectAlowance = SelectAlowance + 1
                            End If
                            If Val(SheetSalary194P.Cells(i, 44).DisplayText) > 0 Or _
                                                Val(SheetSalary194P.Cells(i, 45).DisplayText) > 0 Or _
                                                    Val(SheetSalary194P.Cells(i, 46).DisplayText) > 0 Then
                                SelectAlowance = SelectAlowance + 1
                            End If
                            If Val(SheetSalary194P.Cells(i, 47).DisplayText) > 0 Or _
                                                Val(SheetSalary194P.Cells(i, 48).DisplayText) > 0 Or _
                                                    Val(SheetSalary194P.Cells(i, 49).DisplayText) > 0 Then
                                SelectAlowance = SelectAlowance + 1
                            End If
                            If Val(SheetSalary194P.Cells(i, 50).DisplayText) > 0 Or _
                                                Val(SheetSalary194P.Cells(i, 51).DisplayText) > 0 Or _
                                                    Val(SheetSalary194P.Cells(i, 52).DisplayText) > 0 Then
                                SelectAlowance = SelectAlowance + 1
                            End If
                            If Val(SheetSalary194P.Cells(i, 53).DisplayText) > 0 Or _
                                                Val(SheetSalary194P.Cells(i, 54).DisplayText) > 0 Or _
                                                    Val(SheetSalary194P.Cells(i, 55).DisplayText) > 0 Then
                                SelectAlowance = SelectAlowance + 1
                            End If
                            If Val(SheetSalary194P.Cells(i, 56).DisplayText) > 0 Or _
                                                Val(SheetSalary194P.Cells(i, 57).DisplayText) > 0 Or _
                                                    Val(SheetSalary194P.Cells(i, 58).DisplayText) > 0 Then
                                SelectAlowance = SelectAlowance + 1
                            End If

                            ' The entered value is replaced by the count without any check.
                            SheetSalary194P.Cells(i, k).SetValue(SelectAlowance)
                        Case 14
                            ' Columns 14, 15, 17, 19 and 20 share one pattern. Under the YES rule
                            ' any positive amount is reported; otherwise a blank cell becomes
                            ' 0.00.
                            If AccYear >= 2020 And strSec11 = "YES" Then
                                If Val(SheetSalary194P.Cells(i, k).DisplayText) > 0 Then
                                    SheetSalary194P.Cells(i, k).FillColor = Color.Red
                                    AddErrorInList("Section 194P Details", i + 1, SheetSalary194P.Cells(i, k).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary194P.Cells(i, k).GetReferenceA1.ToString, "0")
                                End If
                            Else
                                If SheetSalary194P.Cells(i, k).DisplayText.Trim = "" Then
                                    SheetSalary194P.Cells(i, k).SetValue("0.00")
                                End If
                            End If
                        Case 15
                            If AccYear >= 2020 And strSec11 = "YES" Then
                                If Val(SheetSalary194P.Cells(i, k).DisplayText) > 0 Then
                                    SheetSalary194P.Cells(i, k).FillColor = Color.Red
                                    AddErrorInList("Section 194P Details", i + 1, SheetSalary194P.Cells(i, k).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary194P.Cells(i, k).GetReferenceA1.ToString, "0")
                                End If
                            Else
                                If SheetSalary194P.Cells(i, k).DisplayText.Trim = "" Then
                                    SheetSalary194P.Cells(i, k).SetValue("0.00")
                                End If
                            End If
                        Case 16
                            If AccYear >= 2020 And strSec11 = "YES" Then
                                If Val(SheetSalary194P.Cells(i, k).DisplayText) > 0 Then
                                    SheetSalary194P.Cells(i, k).FillColor = Color.Red
                                    AddErrorInList("Section 194P Details", i + 1, SheetSalary194P.Cells(i, k).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary194P.Cells(i, k).GetReferenceA1.ToString, "0")
                                End If
                            Else
                                ' Outside the YES rule the amount may not exceed 150000: 150000
                                ' passes and 150001 is reported. A blank cell passes this check
                                ' because Val gives 0, and it is then set to 0.00.
                                If Val(DBNullToStr(SheetSalary194P.Cells(i, k).DisplayText)) > 150000 Then
                                    SheetSalary194P.Cells(i, k).FillColor = Color.Red
                                    AddErrorInList("Section 194P Details", i + 1, SheetSalary194P.Cells(i, k).DisplayText.ToString, "Invalid Deduction in 80C", SheetSalary194P.Cells(i, k).GetReferenceA1.ToString, "0")
                                End If
                                If SheetSalary194P.Cells(i, k).DisplayText.Trim = "" Then
                                    SheetSalary194P.Cells(i, k).SetValue("0.00")
                                End If
                            End If
                        Case 17
                            If AccYear >= 2020 And strSec11 = "YES" Then
                                If Val(SheetSalary194P.Cells(i, k).DisplayText) > 0 Then
                                    SheetSalary194P.Cells(i, k).FillColor = Color.Red
                                    AddErrorInList("Section 194P Details", i + 1, SheetSalary194P.Cells(i, k).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary194P.Cells(i, k).GetReferenceA1.ToString, "0")
                                End If
                            Else
                                If SheetSalary194P.Cells(i, k).DisplayText.Trim = "" Then
                                    SheetSalary194P.Cells(i, k).SetValue("0.00")
                                End If
                            End If
                        Case 18
                            If AccYear >= 2020 And strSec11 = "YES" Then
                                If Val(SheetSalary194P.Cells(i, k).DisplayText) > 0 Then
                                    SheetSalary194P.Cells(i, k).FillColor = Color.Red
                                    AddErrorInList("Section 194P Details", i + 1, SheetSalary194P.Cells(i, k).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary194P.Cells(i, k).GetReferenceA1.ToString, "0")
                                End If
                            Else
                                ' CheckAmountSalary_194P runs for columns 18, 21 and 22, only
                                ' outside the YES rule, and before the blank default is applied.
                                CheckAmountSalary_194P(i, k)
                                If SheetSalary194P.Cells(i, k).DisplayText.Trim = "" Then
                                    SheetSalary194P.Cells(i, k).SetValue("0.00")
                                End If
                            End If
                        Case 19
                            If AccYear >= 2020 And strSec11 = "YES" Then
                                If Val(SheetSalary194P.Cells(i, k).DisplayText) > 0 Then
                                    SheetSalary194P.Cells(i, k).FillColor = Color.Red
                                    AddErrorInList("Section 194P Details", i + 1, SheetSalary194P.Cells(i, k).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary194P.Cells(i, k).GetReferenceA1.ToString, "0")
                                End If
                            Else
                                If SheetSalary194P.Cells(i, k).DisplayText.Trim = "" Then
                                    SheetSalary194P.Cells(i, k).SetValue("0.00")
                                End If
                            End If
                        Case 20
                            If AccYear >= 2020 And strSec11 = "YES" Then
                                If Val(SheetSalary194P.Cells(i, k).DisplayText) > 0 Then
                                    SheetSalary194P.Cells(i, k).FillColor = Color.Red
                                    AddErrorInList("Section 194P Details", i + 1, SheetSalary194P.Cells(i, k).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary194P.Cells(i, k).GetReferenceA1.ToString, "0")
                                End If
                            Else
                                If SheetSalary194P.Cells(i, k).DisplayText.Trim = "" Then
                                    SheetSalary194P.Cells(i, k).SetValue("0.00")
                                End If
                            End If

                        Case 21
                            If AccYear >= 2020 And strSec11 = "YES" Then
                                If Val(SheetSalary194P.Cells(i, k).DisplayText) > 0 Then
                                    SheetSalary194P.Cells(i, k).FillColor = Color.Red
                                    AddErrorInList("Section 194P Details", i + 1, SheetSalary194P.Cells(i, k).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary194P.Cells(i, k).GetReferenceA1.ToString, "0")
                                End If
                            Else
                                CheckAmountSalary_194P(i, k)
                                If SheetSalary194P.Cells(i, k).DisplayText.Trim = "" Then
                                    SheetSalary194P.Cells(i, k).SetValue("0.00")
                                End If
                            End If

                        Case 22
                            If AccYear >= 2020 And strSec11 = "YES" Then
                                If Val(SheetSalary194P.Cells(i, k).DisplayText) > 0 Then
                                    SheetSalary194P.Cells(i, k).FillColor = Color.Red
                                    AddErrorInList("Section 194P Details", i + 1, SheetSalary194P.Cells(i, k).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary194P.Cells(i, k).GetReferenceA1.ToString, "0")
                                End If
                            Else
                                CheckAmountSalary_194P(i, k)
                                If SheetSalary194P.Cells(i, k).DisplayText.Trim = "" Then
                                    SheetSalary194P.Cells(i, k).SetValue("0.00")
                                End If
                            End If

                        Case 23, 24, 25 '' For Annual loan
                            ' Columns 23 to 25 are defaulted whatever column 4 says. The YES rule
                            ' is not applied to them here, although column 13 counts them as one
                            ' group.
                            If SheetSalary194P.Cells(i, k).DisplayText.Trim = "" Then
                                SheetSalary194P.Cells(i, k).SetValue("0.00")
                            End If

                        Case 26, 27, 28, 29, 30, 31, 32, 33, 34, 35, 36, 37, 38 _
                        , 39, 40, 41, 42, 43, 44, 45, 46, 47, 48, 49, 50, 51, 52 _
                        , 53, 54, 55, 56, 57, 58  '' For voilation on Allowance specified for Section 17
                            ' For columns 26 to 58 only the YES rule applies. Outside it these
                            ' cells are neither checked nor defaulted, so blanks stay blank.
                            If AccYear >= 2020 And strSec11 = "YES" Then
                                If Val(SheetSalary194P.Cells(i, k).DisplayText) > 0 Then
                                    SheetSalary194P.Cells(i, k).FillColor = Color.Red
                                    AddErrorInList("Section 194P Details", i + 1, SheetSalary194P.Cells(i, k).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary194P.Cells(i, k).GetReferenceA1.ToString, "0")
                                End If
                            End If

                        Case 59
                            ' A blank cell is defaulted before column 60 reads it.
                            If SheetSalary194P.Cells(i, k).DisplayText.Trim = "" Then
                                SheetSalary194P.Cells(i, k).SetValue("0.00")
                            End If

                        Case 60
                            ' Reads column 12 and column 59, both of which were settled earlier in
                            ' this row.
                            SheetSalary194P.Cells(i, k).SetValue(CalculateSubstract_194P(i, k, "12,59"))

                        Case 61, 62, 63, 64 'or other exempt income
                            ' Blank cells in columns 61 to 64 are defaulted before column 65 reads
                            ' them.
                            If SheetSalary194P.Cells(i, k).DisplayText.Trim = "" Then
                                SheetSalary194P.Cells(i, k).SetValue("0.00")
                            End If

                        Case 65
                            ' Both scratch sums are reset for each row. Column 65 receives
                            ' CalculateTotal194P over columns 61 and 63 plus
                            ' CalculateSubstract_194P over columns 64 and 62, with the operands in
                            ' the order passed.
                            TotalAA = 0
                            TotalBB = 0
                            TotalAA = CalculateTotal194P(i, k, "61,63")
                            TotalBB = CalculateSubstract_194P(i, k, "64,62")
                            SheetSalary194P.Cells(i, k).SetValue(Val(TotalAA + TotalBB))
                            '' Adding all in 65

                        Case 66
                            ' A blank cell is defaulted one step before column 67 reads it.
                            If SheetSalary194P.Cells(i, k).DisplayText.Trim = "" Then
                                SheetSalary194P.Cells(i, k).SetValue("0.00")
                            End If

                        Case 67
                            TotalBB = 0
                            ' Every cell gets column 65 less column 66, as column 60 does.
                            TotalBB = CalculateSubstract_194P(i, k, "65,66")
                            SheetSalary194P.Cells(i, k).SetValue(TotalBB)

                    End Select
                Next

                ' The row is counted only after all 71 of its columns finish without an exception.
                iDeducteeInfo = iDeducteeInfo + 1
            Next
            ' Written only when the scan ends normally, either at a blank row or on reaching Rows.
            CreateLog("verifySection194P_Details Checking.. End", "Excel 24Q", "verifySection194P_Details")
        Catch ex As Exception
            ' Any exception ends the whole pass and is listed as an error. Rows after the
            ' failing one are left unchecked, fills and values already written stay, and the
            ' end-of-check log entry is not written.
            FinishWaiting()
            ' The exception is logged under this form's name before it is added to the error list.
            CreateLog(ex, Me.Name, "verifySection194P_Details")
            ' i and k still hold the row and column being processed when the exception was thrown,
            ' so the entry points at that cell. A failure before the row loop, such as while
            ' reading AccYear, leaves both at zero and reports row 1 and cell A1.
            AddErrorInList("Section 194P Details", i + 1, "", ex.Message, SheetSalary194P.Cells(i, k).GetReferenceA1.ToString, "0")
        End Try

    End Sub

End Class
