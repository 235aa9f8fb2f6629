' Filters and navigates the deductee, collectee, salary and challan worksheets shown in
' SpreadsheetControl1, and lays out the form when it loads. SearchDeducteebyFilter picks a
' worksheet and a filter column from FormName, the requested field and the year read from AccYear,
' applies a text filter there and scrolls to that column's header cell. DeducteeFilter turns on
' header filters for the detail and challan sheets, and ClearDeducteeFilter turns them off. All of
' these rely on shared form fields: the worksheet references sheet, sheetChallan, SheetSalary and
' sheetDeductor, and NewSectionColno, which the year branches set to 2 or 0 as a column offset.
' Import calls ImportTextData only when SaveConsilidat is non-empty, then Excel_Load unless
' blExcel_Load was set, then DownloadUpdatedXML between log entries, while the two zero-fill
' helpers write "0.00" into empty cells.
Option Explicit On
Imports System.IO
Imports System.Data
Imports System.Web
Imports ADODB
Imports DevExpress.Spreadsheet
Imports Microsoft.Win32
Imports System.Data.OleDb
Imports ExtExpress
Imports DevExpress.Utils
Imports Excel_Tds.ExcelTDS

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each branch applies AutoFilter to a header-row range and picks a column by zero-based index
    ''' counted from the range's first column. For example, 26Q from 2026 uses Columns(6) on A2:U2,
    ''' which is column G, matching CellAddress "G2". CellAddress starts empty and is set only by a
    ''' branch that matches Columnvalue. Any exception is shown in a message box rather than passed
    ''' to the caller.
    ''' </summary>
    Sub SearchDeducteebyFilter(searchvalue As String, Columnvalue As String)
        Try
            Dim CellAddress As String = ""
            ' Clears the filter the previous search left on the current detail sheet, so the old
            ' criteria are removed before a new range is filtered.
            sheet.AutoFilter.Disable()
            StartWaiting("Please Wait ..............")
            '**********24Q**********
            If FormName = "24Q" Then
                ' The 24Q employee searches filter the salary sheet, so its earlier filter is
                ' cleared here as well.
                SheetSalary.AutoFilter.Disable()
                Dim wb As IWorkbook = SpreadsheetControl1.Document
                ' The filters below go through the sheet field, not through wb, so they act on
                ' whichever worksheet that field currently holds.
                wb.Worksheets.ActiveWorksheet = wb.Worksheets("Deductee Details")
                If Columnvalue = "PARTY NAME" Then
                    Dim range As Range = sheet.Range("A2:Q2")
                    sheet.AutoFilter.Apply(range)
                    CellAddress = "D2"
                    Dim column = sheet.AutoFilter.Columns(4)
                    ' Wrapping in asterisks turns the typed value into a substring match. For
                    ' example, "RAM" becomes "*RAM*". The final False passed to ApplyCustomFilter
                    ' joins the two criteria with Or rather than And.
                    searchvalue = "*" + searchvalue + "*"
                    column.ApplyCustomFilter(searchvalue, FilterComparisonOperator.Contains, DevExpress.Spreadsheet.FilterValue.FilterByBlank, FilterComparisonOperator.Contains, False)
                ElseIf Columnvalue = "PAN" Then
                    Dim range As Range = sheet.Range("A2:Q2")
                    sheet.AutoFilter.Apply(range)
                    CellAddress = "D2"
                    Dim column = sheet.AutoFilter.Columns(3)
                    searchvalue = "*" + searchvalue + "*"
                    column.ApplyCustomFilter(searchvalue, FilterComparisonOperator.Contains, DevExpress.Spreadsheet.FilterValue.FilterByBlank, FilterComparisonOperator.Contains, False)
                ElseIf Columnvalue = "CHALLANNO" Then
                    Dim range As Range = sheet.Range("A2:Q2")
                    sheet.AutoFilter.Apply(range)
                    CellAddress = "L2"
                    Dim column = sheet.AutoFilter.Columns(11)
                    searchvalue = "*" + searchvalue + "*"
                    column.ApplyCustomFilter(searchvalue, FilterComparisonOperator.Contains, DevExpress.Spreadsheet.FilterValue.FilterByBlank, FilterComparisonOperator.Contains, False)
                ElseIf Columnvalue = "EMPLOYEE" Then
                    ' The year is taken from the first four characters of the displayed text in
                    ' cell (30,1), which is row 31, column B, and compared with 2018 through
                    ' implicit numeric conversion. "2019-20" gives 2019, so the SalaryDetailsNew
                    ' sheet and column D are used. Text shorter than four characters makes
                    ' Substring throw, which ends in the Catch block.
                    If sheetDeductor.Cells(30, 1).DisplayText.Substring(0, 4) >= (2018) Then
                        Dim range As Range = SheetSalary.Range("A2:Q2")
                        CellAddress = "D2"
                        wb.Worksheets.ActiveWorksheet = wb.Worksheets("SalaryDetailsNew")
                        SheetSalary.AutoFilter.Apply(range)
                        Dim column = SheetSalary.AutoFilter.Columns(3)
                        searchvalue = "*" + searchvalue + "*"
                        column.ApplyCustomFilter(searchvalue, FilterComparisonOperator.Contains, DevExpress.Spreadsheet.FilterValue.FilterByBlank, FilterComparisonOperator.Contains, False)
                    ElseIf sheetDeductor.Cells(30, 1).DisplayText.Substring(0, 4) < (2018) Then
                        Dim range As Range = SheetSalary.Range("A2:Q2")
                        CellAddress = "C2"
                        wb.Worksheets.ActiveWorksheet = wb.Worksheets("Salary Details New")
                        SheetSalary.AutoFilter.Apply(range)
                        Dim column = SheetSalary.AutoFilter.Columns(2)
                        searchvalue = "*" + searchvalue + "*"
                        column.ApplyCustomFilter(searchvalue, FilterComparisonOperator.Contains, DevExpress.Spreadsheet.FilterValue.FilterByBlank, FilterComparisonOperator.Contains, False)
                    End If
                ElseIf Columnvalue = "EMPPAN" Then
                    If sheetDeductor.Cells(30, 1).DisplayText.Substring(0, 4) >= (2018) Then
                        Dim range As Range = SheetSalary.Range("A2:Q2")
                        CellAddress = "B2"
                        wb.Worksheets.ActiveWorksheet = wb.Worksheets("SalaryDetailsNew")
                        SheetSalary.AutoFilter.Apply(range)
                        Dim column = SheetSalary.AutoFilter.Columns(1)
                        searchvalue = "*" + searchvalue + "*"
                        column.ApplyCustomFilter(searchvalue, FilterComparisonOperator.Contains, DevExpress.Spreadsheet.FilterValue.FilterByBlank, FilterComparisonOperator.Contains, False)
                    ElseIf sheetDeductor.Cells(30, 1).DisplayText.Substring(0, 4) < (2018) Then
                        Dim range As Range = SheetSalary.Range("A2:Q2")
                        CellAddress = "B2"
                        wb.Worksheets.ActiveWorksheet = wb.Worksheets("Salary Details New")
                        SheetSalary.AutoFilter.Apply(range)
                        Dim column = SheetSalary.AutoFilter.Columns(1)
                        searchvalue = "*" + searchvalue + "*"
                        column.ApplyCustomFilter(searchvalue, FilterComparisonOperator.Contains, DevExpress.Spreadsheet.FilterValue.FilterByBlank, FilterComparisonOperator.Contains, False)
                    End If
                End If
                '**********26Q**********
            ElseIf FormName = "26Q" Then
                ' Val reads the leading digits only, so "2026-27" gives 2026 and selects the newer
                ' layout, while an empty AccYear gives 0 and falls to the older sheet.
                If Val(AccYear) >= 2026 Then
                    workbook.Worksheets.ActiveWorksheet = workbook.Worksheets("New Deductee Details")
                    sheet = workbook.Worksheets("New Deductee Details")
                    ' The newer layout shifts the searched columns two to the right. PAN moves
                    ' from C2 to E2, party name from E2 to G2 and challan number from S2 to U2.
                    ' Other code reads this offset through NewSectionColno.
                    NewSectionColno = 2
                Else
                    workbook.Worksheets.ActiveWorksheet = workbook.Worksheets("Deductee Details")
                    sheet = workbook.Worksheets("Deductee Details")
                    NewSectionColno = 0
                End If

                ' The filter range is applied once for every 26Q search, before the field is
                ' chosen, so each column index below is counted from column A.
                Dim range As Range = sheet.Range("A2:U2")
                sheet.AutoFilter.Apply(range)
                If Columnvalue = "PARTY NAME" Then
                    If Val(AccYear) >= 2026 Then
                        CellAddress = "G2"
                        Dim column = sheet.AutoFilter.Columns(6)
                        searchvalue = "*" + searchvalue + "*"
                        column.ApplyCustomFilter(searchvalue, FilterComparisonOperator.Contains, DevExpress.Spreadsheet.FilterValue.FilterByBlank, FilterComparisonOperator.Contains, False)
                    Else
                        CellAddress = "E2"
                        Dim column = sheet.AutoFilter.Columns(4)
                        searchvalue = "*" + searchvalue + "*"
                        column.ApplyCustomFilter(searchvalue, FilterComparisonOperator.Contains, DevExpress.Spreadsheet.FilterValue.FilterByBlank, FilterComparisonOperator.Contains, False)
                    End If

                ElseIf Columnvalue = "PAN" Then
                    If Val(AccYear) >= 2026 Then
                        CellAddress = "E2"
                        Dim column = sheet.AutoFilter.Columns(4)
                        searchvalue = "*" + searchvalue + "*"
                        column.ApplyCustomFilter(searchvalue, FilterComparisonOperator.Contains, DevExpress.Spreadsheet.FilterValue.FilterByBlank, FilterComparisonOperator.Contains, False)
                    Else
                        CellAddress = "C2"
                        Dim column = sheet.AutoFilter.Columns(2)
                        searchvalue = "*" + searchvalue + "*"
                        column.ApplyCustomFilter(searchvalue, FilterComparisonOperator.Contains, DevExpress.Spreadsheet.FilterValue.FilterByBlank, FilterComparisonOperator.Contains, False)
                    End If
                ElseIf Columnvalue = "CHALLANNO" Then
                    ' The challan number is passed exactly as typed, without the surrounding
                    ' asterisks that the name and PAN searches add.
                    Dim column As AutoFilterColumn
                    If Val(AccYear) >= 2026 Then
                        CellAddress = "U2"
                        column = sheet.AutoFilter.Columns(20)
                    Else
                        CellAddress = "S2"
                        column = sheet.AutoFilter.Columns(18)
                    End If
                    column.ApplyCustomFilter(searchvalue, FilterComparisonOperator.Contains, DevExpress.Spreadsheet.FilterValue.FilterByBlank, FilterComparisonOperator.Contains, False)
                End If
            ElseIf FormName = "27Q" Then
                ' 27Q follows the same year switch as 26Q, and also stores the chosen sheet name
                ' in the shared strSheetname field.
                Dim wb As IWorkbook = SpreadsheetControl1.Document
                If Val(AccYear) >= 2026 Then
                    wb.Worksheets.ActiveWorksheet = wb.Worksheets("New Deductee Details")
                    sheet = wb.Worksheets("New Deductee Details")
                    NewSectionColno = 2
                    strSheetname = "New Deductee Details"
                Else
                    wb.Worksheets.ActiveWorksheet = wb.Worksheets("Deductee Details")
                    sheet = wb.Worksheets("Deductee Details")
                    NewSectionColno = 0
                    strSheetname = "Deductee Details"
                End If

                Dim range As Range = sheet.Range("A2:U2")
                sheet.AutoFilter.Apply(range)

                Dim MaxR As Integer = sheet.GetDataRange.BottomRowIndex
                Dim NewEmpCount As Integer
                For r = 1 To MaxR
                    If Trim(sheet.Cells(r, 4 + NewSectionColno).DisplayText.ToString()) = "" Then
                        Exit For
                    End If
                    NewEmpCount = NewEmpCount + 1
                Next

                If Columnvalue = "PARTY NAME" Then
                    If Val(AccYear) >= 2026 Then
                        CellAddress = "G2"
                        Dim column = sheet.AutoFilter.Columns(6)
                        searchvalue = "*" + searchvalue + "*"
                        column.ApplyCustomFilter(searchvalue, FilterComparisonOperator.Contains, DevExpress.Spreadsheet.FilterValue.FilterByBlank, FilterComparisonOperator.Contains, False)
                    Else
                        CellAddress = "E2"
                        Dim column = sheet.AutoFilter.Columns(4)
                        searchvalue = "*" + searchvalue + "*"
                        column.ApplyCustomFilter(searchvalue, FilterComparisonOperator.Contains, DevExpress.Spreadsheet.FilterValue.FilterByBlank, FilterComparisonOperator.Contains, False)
                    End If

                ElseIf Columnvalue = "PAN" Then
                    If Val(AccYear) >= 2026 Then
                        CellAddress = "E2"
                        Dim column = sheet.AutoFilter.Columns(4)
                        searchvalue = "*" + searchvalue + "*"
                        column.ApplyCustomFilter(searchvalue, FilterComparisonOperator.Contains, DevExpress.Spreadsheet.FilterValue.FilterByBlank, FilterComparisonOperator.Contains, False)
                    Else
                        CellAddress = "C2"
                        Dim column = sheet.AutoFilter.Columns(2)
                        searchvalue = "*" + searchvalue + "*"
                        column.ApplyCustomFilter(searchvalue, FilterComparisonOperator.Contains, DevExpress.Spreadsheet.FilterValue.FilterByBlank, FilterComparisonOperator.Contains, False)
                    End If
                ElseIf Columnvalue = "CHALLANNO" Then
                    ' Starts with the older challan column (S, index 18). The colon-joined
                    ' statement on the next line switches both the address and the column to U,
                    ' index 20, for 2026 and later.
                    CellAddress = "S2"
                    Dim column = sheet.AutoFilter.Columns(18)
                    If Val(AccYear) >= 2026 Then CellAddress = "U2" : column = sheet.AutoFilter.Columns(20)
                    column.ApplyCustomFilter(searchvalue, FilterComparisonOperator.Contains, DevExpress.Spreadsheet.FilterValue.FilterByBlank, FilterComparisonOperator.Contains, False)
                End If

            Else
                ' Handles every FormName other than 24Q, 26Q and 27Q. It only changes the active
                ' worksheet, and filtering goes through the sheet field as it currently stands.
                Dim wb As IWorkbook = SpreadsheetControl1.Document

                If Val(AccYear) >= 2026 Then
                    wb.Worksheets.ActiveWorksheet = wb.Worksheets("New Collectee Details")
                Else
                    wb.Worksheets.ActiveWorksheet = wb.Worksheets("Collectee Details")
                End If
                Dim range As Range = sheet.Range("A2:V2")
                sheet.AutoFilter.Apply(range)

                If Columnvalue = "PARTY NAME" Then
                    If Val(AccYear) >= 2026 Then
                        CellAddress = "G2"
                        Dim column = sheet.AutoFilter.Columns(6)
                        searchvalue = "*" + searchvalue + "*"
                        column.ApplyCustomFilter(searchvalue, FilterComparisonOperator.Contains, DevExpress.Spreadsheet.FilterValue.FilterByBlank, FilterComparisonOperator.Contains, False)
                    Else
                        CellAddress = "E2"
                        Dim column = sheet.AutoFilter.Columns(4)
                        searchvalue = "*" + searchvalue + "*"
                        column.ApplyCustomFilter(searchvalue, FilterComparisonOperator.Contains, DevExpress.Spreadsheet.FilterValue.FilterByBlank, FilterComparisonOperator.Contains, False)
                    End If

                ElseIf Columnvalue = "PAN" Then
                    If Val(AccYear) >= 2026 Then
                        CellAddress = "E2"
                        Dim column = sheet.AutoFilter.Columns(4)
                        searchvalue = "*" + searchvalue + "*"
                        column.ApplyCustomFilter(searchvalue, FilterComparisonOperator.Contains, DevExpress.Spreadsheet.FilterValue.FilterByBlank, FilterComparisonOperator.Contains, False)
                    Else
                        CellAddress = "C2"
                        Dim column = sheet.AutoFilter.Columns(2)
                        searchvalue = "*" + searchvalue + "*"
                        column.ApplyCustomFilter(searchvalue, FilterComparisonOperator.Contains, DevExpress.Spreadsheet.FilterValue.FilterByBlank, FilterComparisonOperator.Contains, False)
                    End If
                ElseIf Columnvalue = "CHALLANNO" Then
                    ' In the collectee layout the challan number sits one column further right
                    ' than in 27Q: T (index 19), or V (index 21) from 2026.
                    CellAddress = "T2"
                    Dim column = sheet.AutoFilter.Columns(19)
                    If Val(AccYear) >= 2026 Then CellAddress = "V2" : column = sheet.AutoFilter.Columns(21)
                    column.ApplyCustomFilter(searchvalue, FilterComparisonOperator.Contains, DevExpress.Spreadsheet.FilterValue.FilterByBlank, FilterComparisonOperator.Contains, False)
                End If
            End If
            ' Freezes the top row of the active worksheet so the filtered header stays visible
            ' while scrolling.
            SpreadsheetControl1.ActiveWorksheet.FreezeRows(0)
            ' Selecting the searched column's header cell and scrolling to it puts the filtered
            ' column in view. This relies on CellAddress having been set by one of the branches
            ' above.
            Me.SpreadsheetControl1.ActiveWorksheet.SelectedCell = Me.SpreadsheetControl1.ActiveWorksheet.Cells(CellAddress)
            Me.SpreadsheetControl1.ActiveWorksheet.ScrollTo(Me.SpreadsheetControl1.ActiveWorksheet.SelectedCell)
            FinishWaiting()
        Catch ex As Exception
            ' Closes the wait indicator opened by StartWaiting even when a sheet lookup, Substring
            ' or filter call throws, so the form is not left waiting.
            FinishWaiting()
            MsgBox(ex.Message.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Turns on header drop-down filters without any criteria: row 2 of the detail sheet and row 4
    ''' of the challan sheet. The range width depends on the form, reaching AK for 27Q. The
    ''' worksheets are activated by name, but the filters are applied through the sheet and
    ''' sheetChallan fields.
    ''' </summary>
    Sub DeducteeFilter()
        Dim range As Range, challanrange As Range
        If FormName = "24Q" Then
            Dim wb As IWorkbook = SpreadsheetControl1.Document
            wb.Worksheets.ActiveWorksheet = wb.Worksheets("Deductee Details")
            range = sheet.Range("A2:Q2")
            challanrange = sheetChallan.Range("A4:X4")
        ElseIf FormName = "26Q" Then
            Dim wb As IWorkbook = SpreadsheetControl1.Document
            wb.Worksheets.ActiveWorksheet = wb.Worksheets("Deductee Details")
            range = sheet.Range("A2:U2")
            challanrange = sheetChallan.Range("A4:Y4")
        ElseIf FormName = "27Q" Then
            Dim wb As IWorkbook = SpreadsheetControl1.Document
            wb.Worksheets.ActiveWorksheet = wb.Worksheets("Deductee Details")
            range = sheet.Range("A2:AK2")
            challanrange = sheetChallan.Range("A4:Y4")
        Else
            Dim wb As IWorkbook = SpreadsheetControl1.Document
            wb.Worksheets.ActiveWorksheet = wb.Worksheets("Collectee Details")
            range = sheet.Range("A2:V2")
            challanrange = sheetChallan.Range("A4:Y4") '-- bug 2066 - changes
        End If

        sheet.AutoFilter.Apply(range)
        sheetChallan.AutoFilter.Apply(challanrange)
    End Sub

    ''' <summary>
    ''' Re-points sheet at the year-specific worksheet and resets NewSectionColno using the same
    ''' rule as SearchDeducteebyFilter, so later column arithmetic matches the sheet. It then
    ''' disables every filter. The 24Q path sets sheet but leaves NewSectionColno as it was.
    ''' </summary>
    Sub ClearDeducteeFilter()
        Dim wb As IWorkbook = SpreadsheetControl1.Document
        If FormName = "27EQ" Then
            If Val(AccYear) >= 2026 Then
                sheet = wb.Worksheets("New Collectee Details")
                NewSectionColno = 2
            Else
                sheet = wb.Worksheets("Collectee Details")
                NewSectionColno = 0
            End If
        Else
            If FormName = "24Q" Then
                sheet = wb.Worksheets("Deductee Details")
            Else
                If Val(AccYear) >= 2026 Then
                    sheet = wb.Worksheets("New Deductee Details")
                    NewSectionColno = 2
                Else
                    sheet = wb.Worksheets("Deductee Details")
                    NewSectionColno = 0
                End If
            End If
        End If
        ' BeginUpdate and EndUpdate bracket the filter removals so the control redraws once at the
        ' end. DoEvents lets pending window messages run before that redraw.
        SpreadsheetControl1.BeginUpdate()
        sheet.AutoFilter.Disable()
        sheetChallan.AutoFilter.Disable()
        If FormName = "24Q" Then
            ' Only 24Q filters the salary sheet, so it is the only form whose salary filter is
            ' cleared.
            SheetSalary.AutoFilter.Disable()
        End If
        Application.DoEvents()
        SpreadsheetControl1.EndUpdate()
    End Sub

    ''' <summary>
    ''' Logs the start, hides the optional controls and menus, maximises the form and sizes panels
    ''' from the form's current size. For example, Panel1 gets the form height minus 60. It then
    ''' starts Timer1 at 100 ms, and Import turns that timer off again as its first step.
    ''' </summary>
    Private Sub Frm_ExcelUtility_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        CreateLog("Start", Me.Name, "Frm_ExcelUtility_Load")
        Me.GroupBox4.Visible = False
        Me.Label6.Text = ""
        Me.Text = ""

        Me.WindowState = FormWindowState.Maximized
        ' With KeyPreview on, the form receives key events before the focused control does.
        Me.KeyPreview = True
        pnlErrorList.Visible = False

        Panel1.Width = Me.Width
        Panel1.Height = Me.Height - 60
        groupBox2.Height = 80
        LVErrorList.Width = groupBox2.Width - 20
        pnlErrorList.Width = groupBox2.Width - 20
        ' Places the close label at a fixed 1310-pixel offset from the error list's left edge, not
        ' relative to the list width.
        LblClose.Left = LVErrorList.Left + 1310
        Timer1.Interval = 100
        Timer1.Enabled = True
        btnImportTemplate.Visible = False
        btnExportTemplate.Visible = False
        DeleteAllWithinchallanMainMenu.Visible = False
        AddMultipleRowMainMenu.Visible = False
        Label7.Visible = True
        Label15.Visible = False
        Label10.Visible = False
        Label11.Visible = False
        Label12.Visible = False
        Label13.Visible = False
        Label14.Visible = False
        Label19.Visible = False
        Label20.Visible = False
        WebLogin.Visible = False
        btn_Save.Enabled = True
        SaveExcelToolStripMenuItem.Enabled = True

        ' The web login control is shown only when webapp.ini exists in the application's startup
        ' folder.
        If File.Exists(Application.StartupPath + "\webapp.ini") Then
            WebLogin.Visible = True
        End If
        ' Moves GroupBox3 right by groupBox1's left position plus 100 pixels, added to its
        ' designer position.
        GroupBox3.Left = groupBox1.Left + GroupBox3.Left + 100
        Me.BringToFront()


    End Sub

    ''' <summary>
    ''' Resets blExcel_Load and ImportSuccess before loading. Because the flag is cleared here and
    ''' only ImportTextData runs before the check, Excel_Load is skipped only when that text import
    ''' sets blExcel_Load to True. FinishWaiting is called even when StartWaiting was not.
    ''' </summary>
    Sub Import()
        Timer1.Enabled = False
        blExcel_Load = False
        ImportSuccess = False
        If SaveConsilidat <> "" Then
            StartWaiting("")
            ImportTextData()
        End If

        If blExcel_Load = False Then
            Excel_Load()
        End If
        FinishWaiting()
        CreateLog("Step -1 -Start", "DownloadUpdatedXML", "Revise26QNew") '-- bug 2066 - changes
        ' The log entries before and after DownloadUpdatedXML mark its start and end, so a hang or
        ' failure can be placed between them.
        DownloadUpdatedXML()
        CreateLog("Step -1 -End", "DownloadUpdatedXML", "Revise26QNew")
    End Sub

#If False Then ' The Excel stand-in has no DataTable type (see Frm_ExcelUtility.FieldsAndNativeMethods.vb).
    Private Sub FillReoDeductor(DT As Microsoft.Office.Interop.Excel.DataTable)

    End Sub
#End If
    Private Sub ValidateData(ByVal dr As DataRow, ByVal i As Integer)

    End Sub
    ''' <summary>
    ''' Writes "0.00" into a sheet cell only when its value converts to an empty string; a cell that
    ''' already holds 0 is left unchanged. The row and column arrive as Double and index the cell
    ''' zero-based. On Error Resume Next keeps a failing cell from stopping the caller.
    ''' </summary>
    Public Sub ifValueIsZero(ByVal r As Double, ByVal c As Double)
        On Error Resume Next
        If Len(sheet.Cells(r, c).Value.ToString) = 0 Then
            sheet.Cells(r, c).Value = "0.00"
        End If
    End Sub
    ''' <summary>
    ''' The challan version also overwrites any value that Val reads as zero, so "", "0", "0.0" and
    ''' non-numeric text such as "abc" all become "0.00". Because Or does not short-circuit, both
    ''' conditions are evaluated.
    ''' </summary>
    Public Sub ifValueIsZeroChallan(ByVal r As Double, ByVal c As Double)
        On Error Resume Next
        If Len(sheetChallan.Cells(r, c).Value.ToString) = 0 Or Val(sheetChallan.Cells(r, c).Value.ToString) = 0 Then
            sheetChallan.Cells(r, c).Value = "0.00"
        End If
    End Sub

End Class
