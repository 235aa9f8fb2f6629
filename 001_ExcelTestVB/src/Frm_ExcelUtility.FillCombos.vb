' Fills the employee, deductee and challan drop-downs on the form from rows of the loaded
' spreadsheet. Each method picks a worksheet by FormName (and, for deductees and challans, by
' AccYear), walks row indexes from 2 to the bottom row of the sheet's data range, collects cell
' text, removes duplicates and binds the result as the combo's DataSource. The sheet choice is
' written back into the shared fields sheet, SheetSalary, NewSectionColno and strSheetname, so
' later code reading them sees whichever method ran last. Errors go to CreateLog and are not
' rethrown.
Imports WatiN.Core
Imports ExtExpress
Imports Express
Imports System.Web
Imports System.Net.Http
Imports BrasatiaDownload.movefile
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports System.Security.Cryptography
Imports System.Math
Imports System.Collections.Concurrent

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' colname picks both the worksheet and the column holding employee names: column 3 for
    ''' Salary2018 and Salary2010, column 2 for Salary2013; any other colname reads the sheet but
    ''' binds nothing.
    ''' </summary>
    Public Sub FillSalaryCombo(colname As String)
        Dim EmployeeList As New List(Of String)
        Dim I As Double = 0
        Dim DR As DataRow
        Try

            If FormName = "24Q" Then
                If colname = "Salary2018" Then
                    SheetSalary = workbook.Worksheets("SalaryDetailsNew")
                ElseIf colname = "Salary2013" Then
                    SheetSalary = workbook.Worksheets("Salary Details New")
                Else
                    ' Salary2010 and every colname not named above land on this sheet.
                    SheetSalary = workbook.Worksheets("Salary Detail")
                End If
                Dim myRange1 As DevExpress.Spreadsheet.Range = SheetSalary.GetDataRange
                I = 0
                ' The loop starts at index 2, skipping the first two rows; if the data range ends
                ' at row index 51 it reads 50 cells, blank ones included.
                I = myRange1.BottomRowIndex
            End If
            If colname = "Salary2018" Or colname = "Salary2010" Then
                EmployeeList.Clear()
                For j = 2 To I
                    EmployeeList.Add(SheetSalary.Cells(j, 3).DisplayText)
                Next

                ' Distinct keeps the first occurrence of each name in sheet order, so an employee
                ' on many salary rows shows once, and all blank cells collapse into one empty
                ' entry.
                EmployeeList = EmployeeList.Distinct().ToList()
                cboEmployee.DisplayMember = "Employee"
                cboEmployee.ValueMember = "Employee"
                cboEmployee.DataSource = EmployeeList
                cboEmployee.Text = "Select Employee"

            ElseIf colname = "Salary2013" Then
                EmployeeList.Clear()
                For j = 2 To I
                    EmployeeList.Add(SheetSalary.Cells(j, 2).DisplayText)
                Next

                EmployeeList = EmployeeList.Distinct().ToList()
                cboEmployee.DisplayMember = "Employee"
                cboEmployee.ValueMember = "Employee"
                cboEmployee.DataSource = EmployeeList
                cboEmployee.Text = "Select Employee"
            End If
        Catch ex As Exception
            ' A failure such as a missing worksheet name is logged and swallowed; since this
            ' method does not unbind the combo first, it keeps its previous list.
            CreateLog(ex, Name, "FillSalaryCombo")
        End Try
    End Sub

    ''' <summary>
    ''' Builds the deductee and challan lists in one pass over one sheet. Deductee names come from
    ''' column 4 plus NewSectionColno; challan numbers come from column 19 plus the offset for 27EQ,
    ''' column 11 for 24Q, and column 18 plus the offset for every other form.
    ''' </summary>
    Public Sub FillDeducteeCombo()
        Dim I As Double
        Dim DTDeductee As New DataTable
        Dim dtChallan As New DataTable
        Dim dr As DataRow
        Try
            ' Challan values are kept as text here, so "05" and "5" stay separate entries, except
            ' on 24Q where Val turns both into 5 before storing.
            dtChallan.Columns.Add("SNo", GetType(String))
            DTDeductee.Columns.Add("SNo", GetType(Integer))
            DTDeductee.Columns.Add("Deductee", GetType(String))
            ' Unbinding both combos first means a failure while reading the sheet leaves them
            ' empty rather than showing the previous form's lists.
            cboChallanNo.DataSource = Nothing
            cboChallanNo.DataBindings.Clear()
            cboDeductee.DataSource = Nothing
            cboDeductee.DataBindings.Clear()

            If FormName = "27EQ" Then
                ' Val reads only the leading number, so an AccYear like "2026-27" gives 2026 and
                ' selects the New sheet with its columns shifted two to the right; text with no
                ' leading digits gives 0 and the older layout.
                If Val(AccYear) >= 2026 Then
                    sheet = workbook.Worksheets("New Collectee Details")
                    ' With offset 2 the deductee column becomes 6 and the challan column 21.
                    NewSectionColno = 2
                    strSheetname = "New Collectee Details"
                Else
                    sheet = workbook.Worksheets("Collectee Details")
                    NewSectionColno = 0
                    strSheetname = "Collectee Details"
                End If
                Dim WS As DevExpress.Spreadsheet.Worksheet = SpreadsheetControl1.Document.Worksheets(4)
                Dim myRange1 As DevExpress.Spreadsheet.Range = sheet.GetDataRange
                Dim strDeductee As String = ""

                I = myRange1.BottomRowIndex
                For J = 2 To I
                    If Not sheet.Cells(J, 4 + NewSectionColno).DisplayText.Trim = "" Then
                        Dim rowcol1 As DataRow = DTDeductee.NewRow()
                        ' SNo records the sheet row index, but it is dropped when the list below
                        ' is projected to names only.
                        rowcol1("SNo") = J
                        rowcol1("Deductee") = sheet.Cells(J, 4 + NewSectionColno).DisplayText.Trim
                        DTDeductee.Rows.Add(rowcol1)
                    End If

                    If Not sheet.Cells(J, 19 + NewSectionColno).DisplayText.Trim = "" Then
                        Dim rowcol1 As DataRow = dtChallan.NewRow()
                        rowcol1("SNo") = sheet.Cells(J, 19 + NewSectionColno).DisplayText.Trim
                        dtChallan.Rows.Add(rowcol1)
                    End If
                Next
            ElseIf FormName = "24Q" Then
                ' The 24Q branch leaves NewSectionColno and strSheetname as the last call set
                ' them; its columns are fixed and do not use the offset.
                sheet = workbook.Worksheets("Deductee Details")
                Dim WS As DevExpress.Spreadsheet.Worksheet = SpreadsheetControl1.Document.Worksheets(4)
                Dim myRange1 As DevExpress.Spreadsheet.Range = sheet.GetDataRange
                Dim strDeductee As String = ""

                I = myRange1.BottomRowIndex
                For J = 2 To I
                    If Not sheet.Cells(J, 4).DisplayText.Trim = "" Then
                        Dim rowcol1 As DataRow = DTDeductee.NewRow()
                        rowcol1("SNo") = J
                        rowcol1("Deductee") = sheet.Cells(J, 4).DisplayText.Trim
                        DTDeductee.Rows.Add(rowcol1)
                    End If

                    If Not sheet.Cells(J, 11).DisplayText.Trim = "" Then
                        Dim rowcol1 As DataRow = dtChallan.NewRow()
                        ' Val yields a Double, which the string column stores in its text form, so
                        ' a cell showing "012" is kept as "12".
                        rowcol1("SNo") = Val(sheet.Cells(J, 11).DisplayText.Trim)
                        dtChallan.Rows.Add(rowcol1)
                    End If
                Next
            Else
                If Val(AccYear) >= 2026 Then
                    sheet = workbook.Worksheets("New Deductee Details")
                    NewSectionColno = 2
                    strSheetname = "New Deductee Details"
                Else
                    sheet = workbook.Worksheets("Deductee Details")
                    NewSectionColno = 0
                    strSheetname = "Deductee Details"
                End If

                Dim WS As DevExpress.Spreadsheet.Worksheet = SpreadsheetControl1.Document.Worksheets(4)
                Dim myRange1 As DevExpress.Spreadsheet.Range = sheet.GetDataRange
                Dim strDeductee As String = ""

                I = myRange1.BottomRowIndex
                For J = 2 To I
                    If Not sheet.Cells(J, 4 + NewSectionColno).DisplayText.Trim = "" Then
                        Dim rowcol1 As DataRow = DTDeductee.NewRow()
                        rowcol1("SNo") = J
                        rowcol1("Deductee") = sheet.Cells(J, 4 + NewSectionColno).DisplayText.Trim
                        DTDeductee.Rows.Add(rowcol1)
                    End If

                    If Not sheet.Cells(J, 18 + NewSectionColno).DisplayText.Trim = "" Then
                        Dim rowcol1 As DataRow = dtChallan.NewRow()
                        rowcol1("SNo") = sheet.Cells(J, 18 + NewSectionColno).DisplayText.Trim
                        dtChallan.Rows.Add(rowcol1)
                    End If
                Next
            End If

            dtChallan.AcceptChanges()
            DTDeductee.AcceptChanges()
            ' Only names are bound, de-duplicated in first-seen order, so several rows for the
            ' same deductee give one entry.
            Dim Deducteelist As List(Of String) = (From row In DTDeductee.AsEnumerable() Select row.Field(Of String)("Deductee")).Distinct.ToList
            cboDeductee.DisplayMember = "Deductee"
            cboDeductee.ValueMember = "Deductee"
            cboDeductee.DataSource = Deducteelist
            cboDeductee.Text = "Select Deductee"
            ' Challan entries are compared as strings, so duplicates are removed only when their
            ' text matches exactly.
            Dim challanlist As List(Of String) = (From row In dtChallan.AsEnumerable() Select row.Field(Of String)("SNo")).Distinct.ToList
            cboChallanNo.DisplayMember = "SNo"
            cboChallanNo.ValueMember = "SNo"
            cboChallanNo.DataSource = challanlist
            cboChallanNo.Text = "Select Challan no"
        Catch ex As Exception
            CreateLog(ex, Name, "FillDeducteeCombo")
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes only the challan list, reading from SpreadsheetControl1.Document rather than the
    ''' workbook field used by the other two methods, and storing numbers instead of text.
    ''' </summary>
    Public Sub FillChallanCombo()
        Dim I As Double
        Dim dtChallan As New DataTable
        Try

            ' The Integer column makes values compare as numbers: "007" and "7" both become 7 and
            ' appear once after Distinct, and a cell with no leading digits becomes 0.
            dtChallan.Columns.Add("SNo", GetType(Integer))
            Dim docWorkbook As DevExpress.Spreadsheet.IWorkbook = SpreadsheetControl1.Document

            cboChallanNo.DataSource = Nothing
            cboChallanNo.DataBindings.Clear()

            If FormName = "27EQ" Then
                ' The sheet here is chosen by form and by AccYear, as in FillDeducteeCombo.
                If Val(AccYear) >= 2026 Then
                    sheet = docWorkbook.Worksheets("New Collectee Details")
                    NewSectionColno = 2
                    strSheetname = "New Collectee Details"
                Else
                    sheet = docWorkbook.Worksheets("Collectee Details")
                    NewSectionColno = 0
                    strSheetname = "Collectee Details"
                End If
                Dim WS As DevExpress.Spreadsheet.Worksheet = SpreadsheetControl1.Document.Worksheets(4)
                Dim myRange1 As DevExpress.Spreadsheet.Range = sheet.GetDataRange
                Dim strDeductee As String = ""

                I = myRange1.BottomRowIndex
                For J = 2 To I
                    If Not sheet.Cells(J, 19 + NewSectionColno).DisplayText.Trim = "" Then
                        Dim rowcol1 As DataRow = dtChallan.NewRow()
                        rowcol1("SNo") = Val(sheet.Cells(J, 19 + NewSectionColno).DisplayText.Trim)
                        dtChallan.Rows.Add(rowcol1)
                    End If
                Next
            Else
                ' 24Q reads column 11 with no offset and, as in FillDeducteeCombo, does not change
                ' NewSectionColno or strSheetname.
                If FormName = "24Q" Then
                    sheet = docWorkbook.Worksheets("Deductee Details")
                    Dim WS As DevExpress.Spreadsheet.Worksheet = SpreadsheetControl1.Document.Worksheets(4)
                    Dim myRange1 As DevExpress.Spreadsheet.Range = sheet.GetDataRange
                    Dim strDeductee As String = ""

                    I = myRange1.BottomRowIndex
                    For J = 2 To I
                        If Not sheet.Cells(J, 11).DisplayText.Trim = "" Then
                            Dim rowcol1 As DataRow = dtChallan.NewRow()
                            rowcol1("SNo") = Val(sheet.Cells(J, 11).DisplayText.Trim)
                            dtChallan.Rows.Add(rowcol1)
                        End If
                    Next
                Else
                    If Val(AccYear) >= 2026 Then
                        sheet = docWorkbook.Worksheets("New Deductee Details")
                        NewSectionColno = 2
                        strSheetname = "New Deductee Details"
                    Else
                        sheet = docWorkbook.Worksheets("Deductee Details")
                        NewSectionColno = 0
                        strSheetname = "Deductee Details"
                    End If
                    Dim WS As DevExpress.Spreadsheet.Worksheet = SpreadsheetControl1.Document.Worksheets(4)
                    Dim myRange1 As DevExpress.Spreadsheet.Range = sheet.GetDataRange
                    Dim strDeductee As String = ""

                    I = myRange1.BottomRowIndex
                    ' For example, with AccYear 2026 the challan column is 20, and with earlier
                    ' years it is 18.
                    For J = 2 To I
                        If Not sheet.Cells(J, 18 + NewSectionColno).DisplayText.Trim = "" Then
                            Dim rowcol1 As DataRow = dtChallan.NewRow()
                            rowcol1("SNo") = Val(sheet.Cells(J, 18 + NewSectionColno).DisplayText.Trim)
                            dtChallan.Rows.Add(rowcol1)
                        End If
                    Next
                End If
            End If
            dtChallan.AcceptChanges()
            ' Distinct keeps the challan numbers in the order first met on the sheet; they are not
            ' sorted.
            Dim challanlist As List(Of Integer) = (From row In dtChallan.AsEnumerable() Select row.Field(Of Integer)("SNo")).Distinct.ToList
            cboChallanNo.DisplayMember = "SNo"
            cboChallanNo.ValueMember = "SNo"
            cboChallanNo.DataSource = challanlist
            cboChallanNo.Text = "Select Challan no"
        Catch ex As Exception
            ' Exceptions are logged and swallowed; because the combo was unbound at the start, it
            ' stays empty after a failure.
            CreateLog(ex, Name, "FillChallanCombo")
        End Try
    End Sub
End Class
