Imports System.IO
Imports System.Data.OleDb
Imports System.Xml
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet
Imports Microsoft.VisualBasic.DateAndTime

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adapts the loaded return workbook to FormName and its financial year. It picks the deductee
    ''' or collectee sheet, shows or hides columns and sheets, rewrites headers, and sets number and
    ''' date formats. It then fills the challan, deductee and employee pickers and applies locking.
    ''' Any exception after the settings step is logged with the current sheet name rather than
    ''' rethrown.
    ''' </summary>
    Public Sub Excel_Load()
        ' Create File Object
        Dim FileObj As Scripting.FileSystemObject
        FileObj = New Scripting.FileSystemObject
        Dim dd As String
        dd = Today.ToShortDateString
        Dim FileU As String
        Dim FileL As String
        ' Application.StartupPath is the folder of the running executable. The two paths differ
        ' only by the Config subfolder: FileU is where a new settings file is dropped, and FileL
        ' is the only copy that is ever read.
        FileU = Application.StartupPath & "\WebeTDSExcel.xml"
        FileL = Application.StartupPath & "\Config\WebeTDSExcel.xml"

        ' The XML document is created before the Try but loaded only when the Config copy exists.
        ' With no settings file at all, nothing is parsed and varsion keeps its earlier value.
        Dim ObjXmlDoc As XmlDocument
        ObjXmlDoc = New XmlDocument()
        ' Records that BeginUpdate has been called, so the catch at the end can close the batch
        ' after a failure. It is set straight after BeginUpdate. It is cleared only once every
        ' form branch has finished, not at each branch's own EndUpdate call.
        Dim updateStarted As Boolean = False
        ' This first Try covers only the settings file. Whatever goes wrong here, the empty catch
        ' lets the workbook load below run anyway.
        Try

            ' When a copy of the settings file sits beside the executable, it replaces the one in
            ' Config. The old Config copy is deleted first because File.Copy without an overwrite
            ' flag throws IOException when the destination already exists. The source is deleted
            ' only after the copy succeeds, so a failed copy leaves it in place for the next load.
            If System.IO.File.Exists(FileU) Then
                If System.IO.File.Exists(FileL) Then
                    System.IO.File.Delete(FileL)
                End If
                System.IO.File.Copy(FileU, FileL)
                System.IO.File.Delete(FileU)

            End If

            ' This check runs whether the Config copy was just moved in or was already there. If
            ' the move above threw, the catch skips this read as well.
            If System.IO.File.Exists(FileL) Then
                ' Malformed XML makes Load throw. The empty catch below absorbs that too, so a
                ' damaged settings file is treated the same as a missing one.
                ObjXmlDoc.Load(FileL)
                ' A missing ReviseExcel element, or text that Double.Parse cannot read in the
                ' current culture, throws here. The empty catch below swallows it, so varsion
                ' keeps whatever value it already had.
                varsion = Double.Parse(ObjXmlDoc.GetElementsByTagName("ReviseExcel")(0).InnerText)
            End If

        Catch ex As Exception

        End Try

        ' The second Try spans the whole workbook setup. Its catch closes any open batch and
        ' writes a log entry instead of rethrowing, so the caller never sees an exception from
        ' this part.
        Try

            ' Reopening from the recent list clears the current sheet and starts a new document
            ' before loading, so the old workbook's content is gone first. The file is always read
            ' as a macro-enabled workbook.
            If (IsOpenfromRecentfile) Then
                Me.SpreadsheetControl1.ActiveWorksheet.Clear(Me.SpreadsheetControl1.ActiveWorksheet.GetDataRange)
                Me.SpreadsheetControl1.CreateNewDocument()
                ' The file named by FileName is loaded into the blank document just created,
                ' replacing it rather than merging with it.
                SpreadsheetControl1.Document.LoadDocument(FileName, DocumentFormat.Xlsm)
                ' Any cell editor still open is closed right after the reload, so editing state
                ' from the earlier document does not carry into the new one.
                SpreadsheetControl1.CloseCellEditor(CellEditorEnterValueMode.Default)

            End If
            ' workbook is taken only after any reload, so it refers to the document now in the
            ' control.
            workbook = Me.SpreadsheetControl1.Document


            ' Batches the many header, visibility and format changes below so the control does not
            ' redraw after each one. The branches that format the sheets call EndUpdate.
            workbook.BeginUpdate()
            updateStarted = True
            ' Once a return workbook is on screen, the template import and export buttons are
            ' hidden and Label7 is shown, whatever form is loaded.
            btnImportTemplate.Visible = False
            btnExportTemplate.Visible = False
            Label7.Visible = True

            ' The log entries marked Step A, B, 1 and 2 trace progress through the method. If the
            ' log stops after one of them, the failure lies past that point.
            CreateLog("Step -A ", "Excel_Load", "Revise26QNew")
            ' Cells(row, column) indexes are zero-based, so Cells(2, 1) is B3, Cells(30, 1) is B31
            ' and Cells(31, 1) is B32. 24Q reads its year from row index 30, while the other forms
            ' read it from row index 29.
            If FormName = "24Q" Then
                ' 24Q always uses "Deductee Details" and never switches to a new deductee sheet.
                ' NewSectionColno is not assigned in this branch, so it keeps whatever value it
                ' already held.
                sheet = workbook.Worksheets("Deductee Details")

                ' sheetDeductor stays set after this method returns. The year and quarter read
                ' further down, and the salary sheet choice, all go through it.
                sheetDeductor = workbook.Worksheets("Deductor Details")
                ' The name in B3 feeds both this label and the empty check that decides the window
                ' caption below.
                lblAssessName.Text = sheetDeductor.Cells(2, 1).DisplayText.ToString()
                lblFinYear.Text = sheetDeductor.Cells(30, 1).DisplayText.ToString()
                Label6.Text = FormName
                ' Label5 shows the quarter text from B32. The same cell is later tested for "Q4"
                ' and copied into nQuarter.
                Label5.Text = sheetDeductor.Cells(31, 1).DisplayText.ToString
                ' Only the first four characters are kept, so a year text such as "2026-27" gives
                ' "2026".
                FinYear = Strings.Left(lblFinYear.Text, 4)
                ' With no deductor name, the caption falls back to a generic title and the name
                ' labels are blanked.
                If sheetDeductor.Cells(2, 1).DisplayText.ToString() <> "" Then
                    ' The caption joins name, year text, form and quarter with " - " inside
                    ' brackets. For example, name ABC, year 2026-27 and quarter Q4 give "(ABC -
                    ' 2026-27 - 24Q - Q4)" after the fixed title.
                    Me.Text = "Web-e-TDS Revise Excel" & " (" & sheetDeductor.Cells(2, 1).DisplayText.ToString() & " - " & sheetDeductor.Cells(30, 1).DisplayText.ToString() & " - " & FormName & " - " & sheetDeductor.Cells(31, 1).DisplayText.ToString() & ")"
                    Label3.Text = "Name of Deductor :"
                Else
                    Me.Text = "Web-e-TDS Revise Excel "
                    Label3.Text = ""
                    lblAssessName.Text = ""

                End If

                ' sheetChallan is also kept in a field. Every branch sets it to the same "Challan
                ' Details" sheet before formatting it.
                sheetChallan = workbook.Worksheets("Challan Details")
                Dim rowLast As Integer
                ' BottomRowIndex is zero-based, but the range strings below use rowLast as a
                ' one-based row number. With the +100, data whose last row is sheet row 50 (index
                ' 49) gives rowLast 149, so "F3:F149" is formatted. That leaves about 100 empty
                ' rows ready for new entries.
                rowLast = sheet.GetDataRange.BottomRowIndex + 100

                ' After a successful import, formatting only runs while rowLast is below
                ' txtfilelength. If an import succeeded and rowLast is not below it, only
                ' EndUpdate runs.
                If ImportSuccess = True And rowLast < txtfilelength Then
                    ' Challan formats cover a fixed band, rows 4 to 1000, whatever the data
                    ' length. Only the deductee ranges follow rowLast.
                    sheetChallan.Range("K4:K1000").NumberFormat = "dd/MM/yyyy"
                    sheetChallan.Range("B4:B1000").Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                    sheetChallan.Range("H4:H1000").Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right


                    ' Years from 2026 use the newer layout: some columns are hidden and the
                    ' challan headers become totals. Earlier years make the same columns visible
                    ' again and restore the older headers, so switching a workbook back and forth
                    ' is reversible for these cells.
                    If FinYear >= 2026 Then
                        ' Column indexes are zero-based: 2 is C and 7 to 9 are H to J on the
                        ' deductee sheet.
                        sheet.Columns(2).Visible = False
                        sheet.Columns(7).Visible = False
                        sheet.Columns(8).Visible = False
                        sheet.Columns(9).Visible = False
                        ' K1 carries the tax total header. The older-year branch writes its own
                        ' text back into K1, so this header always matches the year.
                        sheet.Cells("K1").Value = "Total Income Tax Deducted at Source"

                        ' On the challan sheet, 2 and 3 are C and D, and 8 is I.
                        sheetChallan.Columns(2).Visible = False
                        sheetChallan.Columns(3).Visible = False
                        ' The challan headers in B, E, F and G are renamed as totals. The columns
                        ' beside them, C, D and I, are hidden just above and below.
                        sheetChallan.Cells("B1").Value = "Total Tax Deducted"
                        sheetChallan.Cells("E1").Value = "Total Interest"
                        sheetChallan.Cells("F1").Value = "Total Panalty/Other"
                        sheetChallan.Cells("G1").Value = "Total Fee"

                        sheetChallan.Columns(8).Visible = False
                        ' L1 is relabelled for the payment mode. The older layout restores the
                        ' book-entry question in the same cell.
                        sheetChallan.Cells("L1").Value = "Mode Of Payment Of Tax By Way Of Challan/Book Adjustment"
                        ' Column C rows 21, 23, 27 and 29 (indexes 20, 22, 26, 28) take a label on
                        ' a green fill. The row just below each is filled yellow as its entry
                        ' cell.
                        sheetDeductor.Cells(26, 0).Value = "Responsible Person Contact No"
                        sheetDeductor.Cells(20, 2).Value = "Deductor Country Code"
                        sheetDeductor.Cells(20, 2).FillColor = Color.FromArgb(205, 255, 205)
                        sheetDeductor.Cells(21, 2).FillColor = Color.FromArgb(255, 255, 153)
                        sheetDeductor.Cells(22, 2).Value = "Deductor Country Name"
                        sheetDeductor.Cells(22, 2).FillColor = Color.FromArgb(205, 255, 205)
                        sheetDeductor.Cells(23, 2).FillColor = Color.FromArgb(255, 255, 153)
                        sheetDeductor.Cells(26, 2).Value = "Responsible Person Country Code"
                        sheetDeductor.Cells(26, 2).FillColor = Color.FromArgb(205, 255, 205)
                        sheetDeductor.Cells(27, 2).FillColor = Color.FromArgb(255, 255, 153)

                        sheetDeductor.Cells(28, 2).Value = "Responsible Person Country Name"
                        sheetDeductor.Cells(28, 2).FillColor = Color.FromArgb(205, 255, 205)
                    Else
                        ' These four deductee columns and the three challan columns are made
                        ' visible again in this branch. A workbook last saved with the newer
                        ' layout therefore shows them once more.
                        sheet.Columns(2).Visible = True
                        sheet.Columns(7).Visible = True
                        sheet.Columns(8).Visible = True
                        sheet.Columns(9).Visible = True
                        sheet.Cells("K1").Value = "Total Tax DEDUCTED (319+320+321) (Rs.)"

                        sheetChallan.Columns(2).Visible = True
                        sheetChallan.Columns(3).Visible = True
                        sheetChallan.Cells("B1").Value = "TDS in Challan (Rs.)"
                        sheetChallan.Cells("E1").Value = "Interest in Challan(Rs.)"
                        sheetChallan.Cells("F1").Value = "Other Amount in Challan(Rs.)"
                        sheetChallan.Cells("G1").Value = "Late Fee"
                        sheetChallan.Columns(8).Visible = True
                        sheetChallan.Cells("L1").Value = "Whether TDS deposited by book entry ?"
                        ' A27 goes back to "Mobile No". The newer layout writes the contact number
                        ' label into the same cell.
                        sheetDeductor.Cells(26, 0).Value = "Mobile No"

                        ' In 24Q the older layout clears values as well as labels. Every cell from
                        ' C21 to C30 except C26 loses its text, so anything typed into the entry
                        ' cells is lost. C21, C23, C25, C27, C29 and C30 are also filled white.
                        sheetDeductor.Cells(20, 2).Value = ""
                        sheetDeductor.Cells(20, 2).FillColor = Color.White
                        sheetDeductor.Cells(21, 2).Value = ""
                        sheetDeductor.Cells(22, 2).Value = ""
                        sheetDeductor.Cells(22, 2).FillColor = Color.White
                        sheetDeductor.Cells(23, 2).Value = ""
                        ' C25 and C26 (indexes 24 and 25) are reset only here. The newer-year
                        ' branch never writes to them.
                        sheetDeductor.Cells(24, 2).Value = ""
                        sheetDeductor.Cells(24, 2).FillColor = Color.White
                        sheetDeductor.Cells(25, 2).FillColor = Color.White

                        sheetDeductor.Cells(26, 2).Value = ""
                        sheetDeductor.Cells(26, 2).FillColor = Color.White
                        sheetDeductor.Cells(27, 2).Value = ""
                        sheetDeductor.Cells(28, 2).Value = ""
                        sheetDeductor.Cells(28, 2).FillColor = Color.White
                        sheetDeductor.Cells(29, 2).Value = ""
                        sheetDeductor.Cells(29, 2).FillColor = Color.White

                    End If

                    ' "#####0.00" always shows two decimals and at least one integer digit: 1234.5
                    ' shows as 1234.50 and 0.5 as 0.50.
                    sheetChallan.Range("B4:H1000").NumberFormat = "#####0.00"
                    ' "#####" shows a whole number with no decimals. 12.6 shows as 13 and zero
                    ' shows as an empty cell.
                    sheetChallan.Range("P4:P1000").NumberFormat = "#####"

                    ' A fixed "dd/MM/yyyy" pattern keeps these dates in day-first order whatever
                    ' the Windows regional settings are.
                    sheet.Range("F3:F" & rowLast).NumberFormat = "dd/MM/yyyy"
                    sheet.Range("N3:N" & rowLast).NumberFormat = "dd/MM/yyyy"
                    sheet.Range("O3:O" & rowLast).NumberFormat = "dd/MM/yyyy"

                    ' G to M take two decimals here. The L range on the next line is applied
                    ' afterwards, so for rows 3 to rowLast column L ends with "#####.00", not
                    ' "#####0.00".
                    sheet.Range("G3:M" & rowLast).NumberFormat = "#####0.00"
                    ' "#####.00" has no required integer digit, so 0.5 shows as .50. This range
                    ' starts at row 2 and runs one row past rowLast, unlike the ranges above.
                    sheet.Range("L2:L" & rowLast + 1).NumberFormat = "#####.00"
                    ' Right alignment uses the same two ranges as the number formats above, so the
                    ' L column from row 2 is aligned as well.
                    sheet.Range("G3:M" & rowLast).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                    sheet.Range("L2:L" & rowLast + 1).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right

                    ' This closes the batch opened at BeginUpdate for this path. The salary
                    ' formatting further down calls EndUpdate of its own after its work.
                    workbook.EndUpdate()

                ElseIf ImportSuccess = False Then

                    ' When no import took place, the same year layout is applied with no length
                    ' check, so a workbook of any length is formatted.
                    If FinYear >= 2026 Then
                        sheet.Columns(2).Visible = False
                        sheet.Columns(7).Visible = False
                        sheet.Columns(8).Visible = False
                        sheet.Columns(9).Visible = False
                        sheet.Cells("K1").Value = "Total Income Tax Deducted at Source"

                        sheetChallan.Columns(2).Visible = False
                        sheetChallan.Columns(3).Visible = False
                        sheetChallan.Cells("B1").Value = "Total Tax Deducted"
                        sheetChallan.Cells("E1").Value = "Total Interest"
                        sheetChallan.Cells("F1").Value = "Total Panelty/Other"
                        sheetChallan.Cells("G1").Value = "Total Fee"

                        sheetChallan.Columns(8).Visible = False
                        sheetChallan.Cells("L1").Value = "Mode Of Payment Of Tax By Way Of Challan/Book Adjustment"
                        sheetDeductor.Cells(26, 0).Value = "Responsible Person Contact No"
                        sheetDeductor.Cells(20, 2).Value = "Deductor Country Code"
                        sheetDeductor.Cells(20, 2).FillColor = Color.FromArgb(205, 255, 205)
                        sheetDeductor.Cells(21, 2).FillColor = Color.FromArgb(255, 255, 153)
                        sheetDeductor.Cells(22, 2).Value = "Deductor Country Name"
                        sheetDeductor.Cells(22, 2).FillColor = Color.FromArgb(205, 255, 205)
                        sheetDeductor.Cells(23, 2).FillColor = Color.FromArgb(255, 255, 153)
                        sheetDeductor.Cells(26, 2).Value = "Responsible Person Country Code"
                        sheetDeductor.Cells(26, 2).FillColor = Color.FromArgb(205, 255, 205)
                        sheetDeductor.Cells(27, 2).FillColor = Color.FromArgb(255, 255, 153)

                        sheetDeductor.Cells(28, 2).Value = "Responsible Person Country Name"
                        sheetDeductor.Cells(28, 2).FillColor = Color.FromArgb(205, 255, 205)
                    Else
                        sheet.Columns(2).Visible = True
                        sheet.Columns(7).Visible = True
                        sheet.Columns(8).Visible = True
                        sheet.Columns(9).Visible = True
                        sheet.Cells("K1").Value = "Total Tax DEDUCTED (319+320+321) (Rs.)"
                        sheetChallan.Columns(2).Visible = True
                        sheetChallan.Columns(3).Visible = True
                        sheetChallan.Cells("B1").Value = "TDS in Challan (Rs.)"
                        sheetChallan.Cells("E1").Value = "Interest in Challan(Rs.)"
                        sheetChallan.Cells("F1").Value = "Other Amount in Challan(Rs.)"
                        sheetChallan.Cells("G1").Value = "Late Fee"
                        sheetChallan.Columns(8).Visible = True
                        sheetChallan.Cells("L1").Value = "Mode Of Payment Of Tax By Way Of Challan/Book Adjustment"
                        sheetChallan.Cells("L1").Value = "Whether TDS deposited by book entry ?"
                        sheetDeductor.Cells(26, 0).Value = "Mobile No"

                        sheetDeductor.Cells(20, 2).Value = ""
                        sheetDeductor.Cells(20, 2).FillColor = Color.White
                        sheetDeductor.Cells(21, 2).Value = ""
                        sheetDeductor.Cells(22, 2).Value = ""
                        sheetDeductor.Cells(22, 2).FillColor = Color.White
                        sheetDeductor.Cells(23, 2).Value = ""
                        sheetDeductor.Cells(24, 2).Value = ""
                        sheetDeductor.Cells(24, 2).FillColor = Color.White
                        sheetDeductor.Cells(25, 2).FillColor = Color.White

                        sheetDeductor.Cells(26, 2).Value = ""
                        sheetDeductor.Cells(26, 2).FillColor = Color.White
                        sheetDeductor.Cells(27, 2).Value = ""
                        sheetDeductor.Cells(28, 2).Value = ""
                        sheetDeductor.Cells(28, 2).FillColor = Color.White
                        sheetDeductor.Cells(29, 2).Value = ""
                        sheetDeductor.Cells(29, 2).FillColor = Color.White

                    End If

                    ' Here the challan formats come after the year switch, the reverse of the
                    ' import path. The two touch different cells (headers and visibility versus
                    ' rows 4 and down), so the outcome is the same.
                    sheetChallan.Range("K4:K1000").NumberFormat = "dd/MM/yyyy"
                    sheetChallan.Range("B4:B1000").Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                    sheetChallan.Range("H4:H1000").Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right

                    sheetChallan.Range("B4:H1000").NumberFormat = "#####0.00"
                    sheetChallan.Range("P4:P1000").NumberFormat = "#####"

                    sheet.Range("F3:F" & rowLast).NumberFormat = "dd/MM/yyyy"
                    sheet.Range("N3:N" & rowLast).NumberFormat = "dd/MM/yyyy"
                    sheet.Range("O3:O" & rowLast).NumberFormat = "dd/MM/yyyy"

                    sheet.Range("G3:M" & rowLast).NumberFormat = "#####0.00"
                    sheet.Range("L2:L" & rowLast + 1).NumberFormat = "#####.00"
                    sheet.Range("G3:M" & rowLast).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                    sheet.Range("L2:L" & rowLast + 1).Alignment.Horizontal = SpreadsheetHorizontalAlignment.Right
                    workbook.EndUpdate()
                Else
                    ' Reached only after an import whose rowLast is at least txtfilelength. No
                    ' header, visibility or format changes are made; only the batch is closed.
                    workbook.EndUpdate()
                End If

                ' Salary sheets are only formatted for a fourth-quarter 24Q return. The quarter
                ' text is trimmed and upper-cased before the comparison.
                If sheetDeductor.Cells(31, 1).DisplayText.ToString().ToUpper().Trim() = "Q4" Then
                    ' The first four characters of the year text are compared as a number. Text
                    ' shorter than four characters makes Substring throw
                    ' ArgumentOutOfRangeException, which ends in the catch at the bottom.
                    If sheetDeductor.Cells(30, 1).DisplayText.Substring(0, 4) >= 2018 Then
                        ' The salary sheet is chosen by year band: 2018 and later, 2013 to 2017,
                        ' and earlier. The three sheet names differ only in spacing and wording,
                        ' so each must match the workbook exactly. The same bands are used again
                        ' when the employee picker is filled.
                        SheetSalary = workbook.Worksheets("SalaryDetailsNew")
                        ' rowLast is recomputed from the salary sheet, so the date columns below
                        ' follow that sheet's own length, not the deductee sheet's.
                        rowLast = SheetSalary.GetDataRange.BottomRowIndex + 100
                        ' The same import and length rule as the deductee sheet. It is tested
                        ' against the salary sheet's own rowLast, so one sheet can be formatted
                        ' while the other is not.
                        If ImportSuccess = True And rowLast < txtfilelength Then
                            ' In the 2018 and later salary layout, the dates sit in F, G, BT and
                            ' BU. Each range runs from row 3 to rowLast.
                            SheetSalary.Range("F3:F" & rowLast).NumberFormat = "dd/MM/yyyy"
                            SheetSalary.Range("G3:G" & rowLast).NumberFormat = "dd/MM/yyyy"
                            SheetSalary.Range("BT3:BT" & rowLast).NumberFormat = "dd/MM/yyyy"
                            SheetSalary.Range("BU3:BU" & rowLast).NumberFormat = "dd/MM/yyyy"

                        ElseIf ImportSuccess = False Then
                            SheetSalary.Range("F3:F" & rowLast).NumberFormat = "dd/MM/yyyy"
                            SheetSalary.Range("G3:G" & rowLast).NumberFormat = "dd/MM/yyyy"
                            SheetSalary.Range("BT3:BT" & rowLast).NumberFormat = "dd/MM/yyyy"
                            SheetSalary.Range("BU3:BU" & rowLast).NumberFormat = "dd/MM/yyyy"
                        End If
                        ' EndUpdate runs whether or not either formatting branch matched, so a
                        ' large import still reaches it.
                        workbook.EndUpdate()
                    ElseIf sheetDeductor.Cells(30, 1).DisplayText.Substring(0, 4) >= 2013 Then
                        ' For years 2013 to 2017, the salary dates sit in E, F, BB and BC instead.
                        SheetSalary = workbook.Worksheets("Salary Details New")

                        rowLast = SheetSalary.GetDataRange.BottomRowIndex + 100
                        If ImportSuccess = True And rowLast < txtfilelength Then

                            SheetSalary.Range("E3:E" & rowLast).NumberFormat = "dd/MM/yyyy"
                            SheetSalary.Range("F3:F" & rowLast).NumberFormat = "dd/MM/yyyy"
                            SheetSalary.Range("BB3:BB" & rowLast).NumberFormat = "dd/MM/yyyy"
                            SheetSalary.Range("BC3:BC" & rowLast).NumberFormat = "dd/MM/yyyy"


                        ElseIf ImportSuccess = False Then

                            SheetSalary.Range("E3:E" & rowLast).NumberFormat = "dd/MM/yyyy"
                            SheetSalary.Range("F3:F" & rowLast).NumberFormat = "dd/MM/yyyy"
                            SheetSalary.Range("BB3:BB" & rowLast).NumberFormat = "dd/MM/yyyy"
                            SheetSalary.Range("BC3:BC" & rowLast).NumberFormat = "dd/MM/yyyy"
                        End If

                        workbook.EndUpdate()
                    Else
                        ' Years before 2013 use "Salary Detail". That layout also gets two-decimal
                        ' amounts in H to AA, which the newer salary layouts do not set here.
                        SheetSalary = workbook.Worksheets("Salary Detail")
                        rowLast = SheetSalary.GetDataRange.BottomRowIndex + 100

                        If ImportSuccess = True And rowLast < txtfilelength Then

                            SheetSalary.Range("F3:F" & rowLast).NumberFormat = "dd/MM/yyyy"
                            SheetSalary.Range("G3:G" & rowLast).NumberFormat = "dd/MM/yyyy"
                            SheetSalary.Range("H3:AA" & rowLast).NumberFormat = "#####0.00"
                        ElseIf ImportSuccess = False Then

                            SheetSalary.Range("F3:F" & rowLast).NumberFormat = "dd/MM/yyyy"
                            SheetSalary.Range("G3:G" & rowLast).NumberFormat = "dd/MM/yyyy"
                            SheetSalary.Range("H3:AA" & rowLast).NumberFormat = "#####0.00"

                        End If

                        workbook.EndUpdate()
                    End If

                End If

            ElseIf FormName = "26Q" Then
                ' Step B marks entry into the 26Q branch. Steps 1 and 2 below bracket the header
                ' and caption work.
                CreateLog("Step -B ", "Excel_Load", "Revise26QNew")
                sheet = workbook.Worksheets("Deductee Details")
                sheetDeductor = workbook.Worksheets("Deductor Details")
                lblAssessName.Text = sheetDeductor.Cells(2, 1).DisplayText.ToString()
                ' 26Q, 27Q and the collection returns read their year from row index 29 (B30), one
                ' row above 24Q.
                lblFinYear.Text = sheetDeductor.Cells(29, 1).DisplayText.ToString()
                Label6.Text = FormName
                CreateLog("Step -1 start 26Q ", "Excel_load ,Name :" & sheetDeductor.Cells(2, 1).DisplayText.ToString(), "Import26Q")
                Label5.Text = sheetDeductor.Cells(31, 1).DisplayText.ToString
                If sheetDeductor.Cells(2, 1).DisplayText.ToString() <> "" Then
                    Me.Text = "Web-e-TDS Revise Excel" & " (" & sheetDeductor.Cells(2, 1).DisplayText.ToString() & " - " & sheetDeductor.Cells(29, 1).DisplayText.ToString() & " - " & FormName & " - " & sheetDeductor.Cells(31, 1).DisplayText.ToString() & ")"
                    Label3.Text = "Name of Deductor :"
                Else
                    Me.Text = "Web-e-TDS Revise Excel "
                    Label3.Text = ""
                    lblAssessName.Text = ""

                End If
                CreateLog("Step -2 start 26Q ", "Excel_load ,Name :" & sheetDeductor.Cells(2, 1).DisplayText.ToString(), "Import26Q")
                ' FinYear is taken from the label, so it holds the first four characters of the
                ' year text. For example, "2025-26" gives "2025", and Val turns that into 2025,
                ' which picks the older sheet.
                FinYear = Strings.Left(lblFinYear.Text, 4)
                ' Val returns 0 for empty or non-numeric text, so an unreadable year falls through
                ' to the older layout instead of throwing.
                If Val(FinYear) >= 2026 Then

                    ' From here on, sheet points at whichever deductee sheet is visible.
                    ' NewSectionColno and strSheetname are set in the same branch and must stay in
                    ' step with it. The sheet not in use is hidden rather than removed, so its
                    ' data survives a change of year.
                    sheet = workbook.Worksheets("New Deductee Details")
                    sheet.VisibilityType = WorksheetVisibilityType.Visible
                    NewSectionColno = 2
                    strSheetname = "New Deductee Details"
                    ' The sheet not chosen is hidden by name. Both "Deductee Details" and "New
                    ' Deductee Details" must therefore exist in the workbook, or this lookup
                    ' throws into the catch.
                    Tmpsheet = workbook.Worksheets("Deductee Details")
                    Tmpsheet.VisibilityType = WorksheetVisibilityType.Hidden

                    ' The "New Section Code" sheet is shown only with the new deductee layout and
                    ' is hidden otherwise, so its visibility always follows the year.
                    Tmpsheet1 = workbook.Worksheets("New Section Code")
                    Tmpsheet1.VisibilityType = WorksheetVisibilityType.Visible
                Else
                    sheet = workbook.Worksheets("Deductee Details")
                    NewSectionColno = 0
                    strSheetname = "Deductee Details"
                    sheet.VisibilityType = WorksheetVisibilityType.Visible
                    Tmpsheet = workbook.Worksheets("New Deductee Details")
                    Tmpsheet.VisibilityType = WorksheetVisibilityType.Hidden

                    Tmpsheet1 = workbook.Worksheets("New Section Code")
                    Tmpsheet1.VisibilityType = WorksheetVisibilityType.Hidden

                End If

                ' The selection is set after the sheet switch, so it lands on the first data row
                ' of the sheet actually shown.
                sheet.SelectedCell = sheet.Range("A3")

                sheetChallan = workbook.Worksheets("Challan Details")
                Dim rowLast As Integer
                ' rowLast is read after the switch above, so it measures the sheet that is
                ' actually shown.
                rowLast = sheet.GetDataRange.BottomRowIndex + 100
                ' Formatting happens after a successful import only when rowLast is below
                ' txtfilelength, or whenever no import took place. After a larger import only
                ' EndUpdate runs.
                If ImportSuccess = True And rowLast < txtfilelength Then
                    sheetChallan.Range("L4:L1000").NumberFormat = "dd/MM/yyyy"
                    sheetChallan.Range("Q4:Q1000").NumberFormat = "#####"
                    sheetChallan.Range("C4:I1000").NumberFormat = "#####0.00"
                    sheetChallan.Range("I4:I1000").NumberFormat = "#####0.00"
                    If Val(FinYear) >= 2026 Then
                        sheet.Range("I3:I" & rowLast).NumberFormat = "dd/MM/yyyy"
                        sheet.Range("Q3:Q" & rowLast).NumberFormat = "dd/MM/yyyy"
                        sheet.Range("H3:H" & rowLast).NumberFormat = "#####0.00"
                        sheet.Range("M3:P" & rowLast).NumberFormat = "#####0.00"
                        sheet.Range("R3:R" & rowLast).NumberFormat = "#####0.00"
                        ' Four fixed decimals: 10 shows as 10.0000.
                        sheet.Range("K3:K" & rowLast + 1).NumberFormat = "#####0.0000"
                        ' U takes two decimals with no required integer digit. Like K above, its
                        ' range runs one row past rowLast.
                        sheet.Range("U3:U" & rowLast + 1).NumberFormat = "#####.00"

                        ' On the challan sheet, 3 and 4 are D and E, 9 is J and 15 is P.
                        sheetChallan.Columns(3).Visible = False
                        sheetChallan.Columns(4).Visible = False
                        sheetChallan.Columns(9).Visible = False
                        sheetChallan.Columns(15).Visible = False

                        sheetChallan.Cells("C1").Value = "Total Tax Deducted"
                        sheetChallan.Cells("F1").Value = "Total Interest"
                        sheetChallan.Cells("G1").Value = "Total Panelty/Other"
                        sheetChallan.Cells("H1").Value = "Total Fee"
                        sheetChallan.Cells("I1").Value = "Total Tax Deposited in Challan (Rs.)"
                        ' M1 is relabelled as the mode of payment. The older 26Q branch does not
                        ' write M1, so the new label stays after a switch back.
                        sheetChallan.Cells("M1").Value = "Mode of payment"


                        ' The 26Q deductor sheet uses the same C21 to C29 label and fill layout as
                        ' 24Q, with the labels on a green fill and the entry cells below them on
                        ' yellow.
                        sheetDeductor.Cells(20, 2).Value = "Deductor Country Code"
                        sheetDeductor.Cells(20, 2).FillColor = Color.FromArgb(205, 255, 205)
                        sheetDeductor.Cells(21, 2).FillColor = Color.FromArgb(255, 255, 153)
                        sheetDeductor.Cells(22, 2).Value = "Deductor Country Name"
                        sheetDeductor.Cells(22, 2).FillColor = Color.FromArgb(205, 255, 205)
                        sheetDeductor.Cells(23, 2).FillColor = Color.FromArgb(255, 255, 153)
                        sheetDeductor.Cells(26, 2).Value = "Responsible Person Country Code"
                        sheetDeductor.Cells(26, 2).FillColor = Color.FromArgb(205, 255, 205)
                        sheetDeductor.Cells(27, 2).FillColor = Color.FromArgb(255, 255, 153)

                        sheetDeductor.Cells(28, 2).Value = "Responsible Person Country Name"
                        sheetDeductor.Cells(28, 2).FillColor = Color.FromArgb(205, 255, 205)
                        sheetDeductor.Cells(27, 2).FillColor = Color.FromArgb(255, 255, 153)

                    Else
                        sheet.Range("G3:G" & rowLast).NumberFormat = "dd/MM/yyyy"
                        sheet.Range("O3:O" & rowLast).NumberFormat = "dd/MM/yyyy"
                        sheet.Range("F3:F" & rowLast).NumberFormat = "#####0.00"
                        sheet.Range("K3:N" & rowLast).NumberFormat = "#####0.00"
                        sheet.Range("P3:P" & rowLast).NumberFormat = "#####0.00"
                        sheet.Range("I3:I" & rowLast + 1).NumberFormat = "#####0.0000"
                        sheet.Range("S3:S" & rowLast + 1).NumberFormat = "#####.00"
                        ' Challan columns D, E, J and P are shown again, and the C and F to H
                        ' headers go back to per-challan wording.
                        sheetChallan.Columns(3).Visible = True
                        sheetChallan.Columns(4).Visible = True
                        sheetChallan.Columns(9).Visible = True
                        sheetChallan.Columns(15).Visible = True
                        sheetChallan.Cells("C1").Value = "TDS  in Challan (Rs.)"
                        sheetChallan.Cells("F1").Value = "Interest in Challan (Rs.)"
                        sheetChallan.Cells("G1").Value = "Other Amount in Challan (Rs.) "
                        sheetChallan.Cells("H1").Value = "Late Fee"

                        ' In 26Q and later forms the older layout blanks only the labels and
                        ' fills. Values already typed in the entry cells below them are kept.
                        sheetDeductor.Cells(20, 2).Value = ""
                        sheetDeductor.Cells(20, 2).FillColor = Color.White
                        sheetDeductor.Cells(21, 2).FillColor = Color.White
                        sheetDeductor.Cells(22, 2).Value = ""
                        sheetDeductor.Cells(22, 2).FillColor = Color.White
                        sheetDeductor.Cells(23, 2).FillColor = Color.White

                        sheetDeductor.Cells(26, 2).Value = ""
                        sheetDeductor.Cells(26, 2).FillColor = Color.White
                        sheetDeductor.Cells(27, 2).FillColor = Color.White

                        sheetDeductor.Cells(28, 2).Value = ""
                        sheetDeductor.Cells(28, 2).FillColor = Color.White

                        sheetDeductor.Cells(27, 2).FillColor = Color.White
                        sheetDeductor.Cells(29, 2).FillColor = Color.White


                    End If
                    ' This closes the batch for the import path of 26Q. The no-import path below
                    ' applies the same formats and calls its own EndUpdate.
                    workbook.EndUpdate()
                ElseIf ImportSuccess = False Then
                    ' Without an import, the same challan and deductee formats are applied with no
                    ' length check.
                    sheetChallan.Range("L4:L1000").NumberFormat = "dd/MM/yyyy"
                    sheetChallan.Range("Q4:Q1000").NumberFormat = "#####"
                    sheetChallan.Range("C4:I1000").NumberFormat = "#####0.00"
                    sheetChallan.Range("I4:I1000").NumberFormat = "#####0.00"
                    If Val(FinYear) >= 2026 Then
                        sheet.Range("I3:I" & rowLast).NumberFormat = "dd/MM/yyyy"
                        sheet.Range("Q3:Q" & rowLast).NumberFormat = "dd/MM/yyyy"
                        sheet.Range("H3:H" & rowLast).NumberFormat = "#####0.00"


                        sheet.Range("M3:P" & rowLast).NumberFormat = "#####0.00"
                        sheet.Range("R3:R" & rowLast).NumberFormat = "#####0.00"
                        sheet.Range("K3:K" & rowLast + 1).NumberFormat = "#####0.0000"
                        sheet.Range("U3:U" & rowLast + 1).NumberFormat = "#####.00"

                        sheetChallan.Columns(3).Visible = False
                        sheetChallan.Columns(4).Visible = False
                        sheetChallan.Columns(9).Visible = False
                        sheetChallan.Columns(15).Visible = False

                        sheetChallan.Cells("C1").Value = "Total Tax Deducted"
                        sheetChallan.Cells("F1").Value = "Total Interest"
                        sheetChallan.Cells("G1").Value = "Total Panelty/Other"
                        sheetChallan.Cells("H1").Value = "Total Fee"
                        sheetChallan.Cells("I1").Value = "Total Tax Deposited in Challan (Rs.)"
                        sheetChallan.Cells("M1").Value = "Mode of payment"


                        sheetDeductor.Cells(20, 2).Value = "Deductor Country Code"
                        sheetDeductor.Cells(20, 2).FillColor = Color.FromArgb(205, 255, 205)
                        sheetDeductor.Cells(21, 2).FillColor = Color.FromArgb(255, 255, 153)
                        sheetDeductor.Cells(22, 2).Value = "Deductor Country Name"
                        sheetDeductor.Cells(22, 2).FillColor = Color.FromArgb(205, 255, 205)
                        sheetDeductor.Cells(23, 2).FillColor = Color.FromArgb(255, 255, 153)
                        sheetDeductor.Cells(26, 2).Value = "Responsible Person Country Code"
                        sheetDeductor.Cells(26, 2).FillColor = Color.FromArgb(205, 255, 205)
                        sheetDeductor.Cells(27, 2).FillColor = Color.FromArgb(255, 255, 153)
                        sheetDeductor.Cells(28, 2).Value = "Responsible Person Country Name"
                        sheetDeductor.Cells(28, 2).FillColor = Color.FromArgb(205, 255, 205)
                        sheetDeductor.Cells(27, 2).FillColor = Color.FromArgb(255, 255, 153)

                    Else
                        sheet.Range("G3:G" & rowLast).NumberFormat = "dd/MM/yyyy"
                        sheet.Range("O3:O" & rowLast).NumberFormat = "dd/MM/yyyy"
                        sheet.Range("F3:F" & rowLast).NumberFormat = "#####0.00"
                        sheet.Range("K3:N" & rowLast).NumberFormat = "#####0.00"
                        sheet.Range("P3:P" & rowLast).NumberFormat = "#####0.00"
                        sheet.Range("I3:I" & rowLast + 1).NumberFormat = "#####0.0000"
                        sheet.Range("S3:S" & rowLast + 1).NumberFormat = "#####.00"
                        sheetChallan.Columns(3).Visible = True
                        sheetChallan.Columns(4).Visible = True
                        sheetChallan.Columns(9).Visible = True
                        sheetChallan.Columns(15).Visible = True
                        sheetChallan.Cells("C1").Value = "TDS  in Challan (Rs.)"
                        sheetChallan.Cells("F1").Value = "Interest in Challan (Rs.)"
                        sheetChallan.Cells("G1").Value = "Other Amount in Challan (Rs.) "
                        sheetChallan.Cells("H1").Value = "Late Fee"
                        sheetDeductor.Cells(20, 2).Value = ""
                        sheetDeductor.Cells(20, 2).FillColor = Color.White
                        sheetDeductor.Cells(21, 2).FillColor = Color.White
                        sheetDeductor.Cells(22, 2).Value = ""
                        sheetDeductor.Cells(22, 2).FillColor = Color.White
                        sheetDeductor.Cells(23, 2).FillColor = Color.White
                        sheetDeductor.Cells(26, 2).Value = ""
                        sheetDeductor.Cells(26, 2).FillColor = Color.White
                        sheetDeductor.Cells(27, 2).FillColor = Color.White
                        sheetDeductor.Cells(28, 2).Value = ""
                        sheetDeductor.Cells(28, 2).FillColor = Color.White
                        sheetDeductor.Cells(27, 2).FillColor = Color.White

                        sheetDeductor.Cells(29, 2).FillColor = Color.White
                    End If

                    workbook.EndUpdate()
                Else
                    ' After an import whose rowLast reaches txtfilelength, 26Q makes no format or
                    ' header changes and only ends the batch.
                    workbook.EndUpdate()
                End If
            ElseIf FormName = "27Q" Then
                ' 27Q follows the 26Q pattern: the same deductor cells, the same year row at index
                ' 29, and the same switch to "New Deductee Details" from 2026.
                sheet = workbook.Worksheets("Deductee Details")
                sheetDeductor = workbook.Worksheets("Deductor Details")
                lblAssessName.Text = sheetDeductor.Cells(2, 1).DisplayText.ToString()
                lblFinYear.Text = sheetDeductor.Cells(29, 1).DisplayText.ToString()
                Label6.Text = FormName
                Label5.Text = sheetDeductor.Cells(31, 1).DisplayText.ToString
                If sheetDeductor.Cells(2, 1).DisplayText.ToString() <> "" Then
                    Me.Text = "Web-e-TDS Revise Excel" & " (" & sheetDeductor.Cells(2, 1).DisplayText.ToString() & " - " & sheetDeductor.Cells(29, 1).DisplayText.ToString() & " - " & FormName & " - " & sheetDeductor.Cells(31, 1).DisplayText.ToString() & ")"
                    Label3.Text = "Name of Deductor :"
                Else
                    Me.Text = "Web-e-TDS Revise Excel "
                    Label3.Text = ""
                    lblAssessName.Text = ""
                End If
                ' A3 is selected on the sheet held at this point, which is "Deductee Details". The
                ' year switch comes after this line.
                sheet.SelectedCell = sheet.Range("A3")
                sheetChallan = workbook.Worksheets("Challan Details")
                Dim rowLast As Integer
                ' In 27Q the challan date and amount formats are applied on every load, before the
                ' import and length check. Unlike 26Q and the collection returns, no whole-number
                ' format is set on column Q.
                sheetChallan.Range("L4:L1000").NumberFormat = "dd/MM/yyyy"
                sheetChallan.Range("C4:I1000").NumberFormat = "#####0.00"
                ' This first reading is taken before the sheet switch below. rowLast is read
                ' again after the switch, from the sheet actually shown and with the same
                ' 100-row margin as 26Q.
                rowLast = sheet.GetDataRange.BottomRowIndex
                ' FinYear comes from the label text, as in 26Q, so a blank year gives Val 0 and
                ' the older deductee sheet.
                FinYear = Strings.Left(lblFinYear.Text, 4)
                If Val(FinYear) >= 2026 Then
                    sheet = workbook.Worksheets("New Deductee Details")
                    sheet.VisibilityType = WorksheetVisibilityType.Visible
                    NewSectionColno = 2
                    strSheetname = "New Deductee Details"
                    Tmpsheet = workbook.Worksheets("Deductee Details")
                    Tmpsheet.VisibilityType = WorksheetVisibilityType.Hidden

                    Tmpsheet1 = workbook.Worksheets("New Section Code")
                    Tmpsheet1.VisibilityType = WorksheetVisibilityType.Visible
                Else
                    sheet = workbook.Worksheets("Deductee Details")
                    NewSectionColno = 0
                    strSheetname = "Deductee Details"
                    sheet.VisibilityType = WorksheetVisibilityType.Visible
                    Tmpsheet = workbook.Worksheets("New Deductee Details")
                    Tmpsheet.VisibilityType = WorksheetVisibilityType.Hidden

                    Tmpsheet1 = workbook.Worksheets("New Section Code")
                    Tmpsheet1.VisibilityType = WorksheetVisibilityType.Hidden

                End If
                rowLast = sheet.GetDataRange.BottomRowIndex + 100
                ' Row index 1 is sheet row 2, made visible here regardless of year.
                sheet.Rows(1).Visible = True
                If ImportSuccess = True And rowLast < txtfilelength Then

                    If Val(FinYear) >= 2026 Then
                        sheet.Range("I3:I" & rowLast).NumberFormat = "dd/MM/yyyy"
                        sheet.Range("Q3:Q" & rowLast).NumberFormat = "dd/MM/yyyy"
                        sheet.Range("H3:H" & rowLast).NumberFormat = "#####0.00"
                        sheet.Range("M3:P" & rowLast).NumberFormat = "#####0.00"
                        sheet.Range("R3:R" & rowLast).NumberFormat = "#####0.00"
                        ' "#####.0000" has no required integer digit, so 0.5 shows as .5000. The
                        ' 26Q branch above uses "#####0.0000" and shows 0.5000.
                        sheet.Range("K3:K" & rowLast + 1).NumberFormat = "#####.0000"
                        sheet.Range("U3:U" & rowLast + 1).NumberFormat = "#####.00"

                        ' The same four challan columns as in 26Q are hidden: D, E, J and P.
                        sheetChallan.Columns(3).Visible = False
                        sheetChallan.Columns(4).Visible = False
                        sheetChallan.Columns(9).Visible = False
                        sheetChallan.Columns(15).Visible = False


                        sheetChallan.Cells("C1").Value = "Total Tax Deducted"
                        sheetChallan.Cells("F1").Value = "Total Interest"
                        sheetChallan.Cells("G1").Value = "Total Panelty/Other"
                        sheetChallan.Cells("H1").Value = "Total Fee"
                        sheetChallan.Cells("I1").Value = "Total Tax Deposited in Challan (Rs.)"
                        ' M1 is relabelled here. The older 27Q branch writes the book-entry
                        ' question back into M1, so that header follows the year.
                        sheetChallan.Cells("M1").Value = "Mode of payment"


                        sheetDeductor.Cells(20, 2).Value = "Deductor Country Code"
                        sheetDeductor.Cells(20, 2).FillColor = Color.FromArgb(205, 255, 205)
                        sheetDeductor.Cells(21, 2).FillColor = Color.FromArgb(255, 255, 153)
                        sheetDeductor.Cells(22, 2).Value = "Deductor Country Name"
                        sheetDeductor.Cells(22, 2).FillColor = Color.FromArgb(205, 255, 205)
                        sheetDeductor.Cells(23, 2).FillColor = Color.FromArgb(255, 255, 153)
                        sheetDeductor.Cells(26, 2).Value = "Responsible Person Country Code"
                        sheetDeductor.Cells(26, 2).FillColor = Color.FromArgb(205, 255, 205)
                        sheetDeductor.Cells(27, 2).FillColor = Color.FromArgb(255, 255, 153)
                        sheetDeductor.Cells(28, 2).Value = "Responsible Person Country Name"
                        sheetDeductor.Cells(28, 2).FillColor = Color.FromArgb(205, 255, 205)
                        sheetDeductor.Cells(27, 2).FillColor = Color.FromArgb(255, 255, 153)

                        ' In 27Q the newer layout also fills C30 (index 29) yellow. The older
                        ' branch turns it white again.
                        sheetDeductor.Cells(29, 2).FillColor = Color.FromArgb(255, 255, 153)


                    Else
                        sheet.Range("G3:G" & rowLast).NumberFormat = "dd/MM/yyyy"
                        sheet.Range("O3:O" & rowLast).NumberFormat = "dd/MM/yyyy"
                        sheet.Range("F3:F" & rowLast).NumberFormat = "#####0.00"
                        sheet.Range("K3:N" & rowLast).NumberFormat = "#####0.00"
                        sheet.Range("P3:P" & rowLast).NumberFormat = "#####0.00"
                        sheet.Range("I3:I" & rowLast + 1).NumberFormat = "#####.0000"
                        sheet.Range("S3:S" & rowLast + 1).NumberFormat = "#####.00"
                        sheetChallan.Columns(3).Visible = True
                        sheetChallan.Columns(4).Visible = True
                        sheetChallan.Columns(9).Visible = True
                        sheetChallan.Columns(15).Visible = True
                        ' The older 27Q challan headers differ slightly in wording from 26Q: the
                        ' late fee header carries "(Rs.)", and I1 and M1 are rewritten too.
                        sheetChallan.Cells("C1").Value = "TDS  in Challan (Rs.)"
                        sheetChallan.Cells("F1").Value = "Interest in Challan(Rs.)"
                        sheetChallan.Cells("G1").Value = "Other Amount in Challan (Rs.)"
                        sheetChallan.Cells("H1").Value = "Late Fee (Rs.)"
                        sheetChallan.Cells("I1").Value = "Total Tax Deposited in Challan (Rs.)  (403+404+405+406+407)"
                        sheetChallan.Cells("M1").Value = "Whether TDS deposited by book entry ?"

                        sheetDeductor.Cells(20, 2).Value = ""
                        sheetDeductor.Cells(20, 2).FillColor = Color.White
                        sheetDeductor.Cells(21, 2).FillColor = Color.White
                        sheetDeductor.Cells(22, 2).Value = ""
                        sheetDeductor.Cells(22, 2).FillColor = Color.White
                        sheetDeductor.Cells(23, 2).FillColor = Color.White
                        sheetDeductor.Cells(26, 2).Value = ""
                        sheetDeductor.Cells(26, 2).FillColor = Color.White
                        sheetDeductor.Cells(27, 2).FillColor = Color.White
                        sheetDeductor.Cells(28, 2).Value = ""
                        sheetDeductor.Cells(28, 2).FillColor = Color.White
                        sheetDeductor.Cells(27, 2).FillColor = Color.White
                        sheetDeductor.Cells(29, 2).FillColor = Color.White
                    End If
                    ' This ends the batch for the import path of 27Q. Row 2 was already made
                    ' visible before the import check.
                    workbook.EndUpdate()
                ElseIf ImportSuccess = False Then
                    sheet.Rows(1).Visible = True
                    If Val(FinYear) >= 2026 Then
                        sheet.Range("I3:I" & rowLast).NumberFormat = "dd/MM/yyyy"
                        sheet.Range("Q3:Q" & rowLast).NumberFormat = "dd/MM/yyyy"
                        sheet.Range("H3:H" & rowLast).NumberFormat = "#####0.00"
                        sheet.Range("M3:P" & rowLast).NumberFormat = "#####0.00"

                        sheet.Range("R3:R" & rowLast).NumberFormat = "#####0.00"
                        sheet.Range("K3:K" & rowLast + 1).NumberFormat = "#####.0000"
                        sheet.Range("U3:U" & rowLast + 1).NumberFormat = "#####.00"

                        sheetChallan.Columns(3).Visible = False
                        sheetChallan.Columns(4).Visible = False
                        sheetChallan.Columns(9).Visible = False
                        sheetChallan.Columns(15).Visible = False


                        sheetChallan.Cells("C1").Value = "Total Tax Deducted"
                        sheetChallan.Cells("F1").Value = "Total Interest"
                        sheetChallan.Cells("G1").Value = "Total Panelty/Other"
                        sheetChallan.Cells("H1").Value = "Total Fee"
                        sheetChallan.Cells("I1").Value = "Total Tax Deposited in Challan (Rs.)"
                        sheetChallan.Cells("M1").Value = "Mode of payment"
                        sheetDeductor.Cells(20, 2).Value = "Deductor Country Code"
                        sheetDeductor.Cells(20, 2).FillColor = Color.FromArgb(205, 255, 205)
                        sheetDeductor.Cells(21, 2).FillColor = Color.FromArgb(255, 255, 153)
                        sheetDeductor.Cells(22, 2).Value = "Deductor Country Name"
                        sheetDeductor.Cells(22, 2).FillColor = Color.FromArgb(205, 255, 205)
                        sheetDeductor.Cells(23, 2).FillColor = Color.FromArgb(255, 255, 153)
                        sheetDeductor.Cells(26, 2).Value = "Responsible Person Country Code"
                        sheetDeductor.Cells(26, 2).FillColor = Color.FromArgb(205, 255, 205)
                        sheetDeductor.Cells(27, 2).FillColor = Color.FromArgb(255, 255, 153)
                        sheetDeductor.Cells(28, 2).Value = "Responsible Person Country Name"
                        sheetDeductor.Cells(28, 2).FillColor = Color.FromArgb(205, 255, 205)
                        sheetDeductor.Cells(29, 2).FillColor = Color.FromArgb(255, 255, 153)

                        sheetDeductor.Cells(27, 2).FillColor = Color.FromArgb(255, 255, 153)

                    Else
                        sheet.Range("G3:G" & rowLast).NumberFormat = "dd/MM/yyyy"
                        sheet.Range("O3:O" & rowLast).NumberFormat = "dd/MM/yyyy"
                        sheet.Range("F3:F" & rowLast).NumberFormat = "#####0.00"
                        sheet.Range("K3:N" & rowLast).NumberFormat = "#####0.00"
                        sheet.Range("P3:P" & rowLast).NumberFormat = "#####0.00"
                        sheet.Range("I3:I" & rowLast + 1).NumberFormat = "#####.0000"
                        sheet.Range("S3:S" & rowLast + 1).NumberFormat = "#####.00"
                        sheetChallan.Columns(3).Visible = True
                        sheetChallan.Columns(4).Visible = True
                        sheetChallan.Columns(9).Visible = True
                        sheetChallan.Columns(15).Visible = True
                        sheetChallan.Cells("C1").Value = "TDS  in Challan (Rs.)"
                        sheetChallan.Cells("F1").Value = "Interest in Challan(Rs.)"
                        sheetChallan.Cells("G1").Value = "Other Amount in Challan (Rs.)"
                        sheetChallan.Cells("H1").Value = "Late Fee (Rs.)"
                        sheetChallan.Cells("I1").Value = "Total Tax Deposited in Challan (Rs.)  (403+404+405+406+407)"
                        sheetChallan.Cells("M1").Value = "Whether TDS deposited by book entry ?"
                        sheetDeductor.Cells(20, 2).Value = ""
                        sheetDeductor.Cells(20, 2).FillColor = Color.White
                        sheetDeductor.Cells(21, 2).FillColor = Color.White
                        sheetDeductor.Cells(22, 2).Value = ""
                        sheetDeductor.Cells(22, 2).FillColor = Color.White
                        sheetDeductor.Cells(23, 2).FillColor = Color.White
                        sheetDeductor.Cells(26, 2).Value = ""
                        sheetDeductor.Cells(26, 2).FillColor = Color.White
                        sheetDeductor.Cells(27, 2).FillColor = Color.White
                        sheetDeductor.Cells(28, 2).Value = ""
                        sheetDeductor.Cells(28, 2).FillColor = Color.White
                        sheetDeductor.Cells(27, 2).FillColor = Color.White
                        sheetDeductor.Cells(29, 2).FillColor = Color.White
                    End If
                    workbook.EndUpdate()
                Else
                    ' An import whose rowLast is not below txtfilelength skips all 27Q formatting.
                    ' Only the batch is closed.
                    workbook.EndUpdate()
                End If
            Else
                ' Any FormName other than 24Q, 26Q and 27Q is treated as a collection return and
                ' uses the collector and collectee sheets.
                sheet = workbook.Worksheets("Collectee Details")
                ' For collection returns, "Collector Details" plays the deductor sheet's role.
                ' sheetDeductor points at it, and the same cell positions (B3, B30, B32) are read.
                sheetDeductor = workbook.Worksheets("Collector Details")
                lblAssessName.Text = sheetDeductor.Cells(2, 1).DisplayText.ToString()
                lblFinYear.Text = sheetDeductor.Cells(29, 1).DisplayText.ToString()
                Label6.Text = FormName
                Label5.Text = sheetDeductor.Cells(31, 1).DisplayText.ToString

                If sheetDeductor.Cells(2, 1).DisplayText.ToString() <> "" Then
                    Me.Text = "Web-e-TDS Revise Excel" & " (" & sheetDeductor.Cells(2, 1).DisplayText.ToString() & " - " & sheetDeductor.Cells(29, 1).DisplayText.ToString() & " - " & FormName & " - " & sheetDeductor.Cells(31, 1).DisplayText.ToString() & ")"
                    ' The name label says "Collector" for these returns. It is blanked, together
                    ' with the name, when B3 is empty.
                    Label3.Text = "Name of Collector :"

                Else
                    Me.Text = "Web-e-TDS Revise Excel "
                    Label3.Text = ""
                    lblAssessName.Text = ""

                End If
                FinYear = Strings.Left(lblFinYear.Text, 4)
                ' Row 2 is shown here on "Collectee Details" and again below on whichever sheet is
                ' picked. From 2026, both collectee sheets therefore end with row 2 visible.
                sheet.Rows(1).Visible = True
                ' Only the collectee sheets are switched here. The "New Collectee Code" sheet is
                ' shown or hidden inside the formatting branches below, so it keeps its saved
                ' visibility when neither branch runs.
                If Val(FinYear) >= 2026 Then
                    ' Collection returns switch only between the two collectee sheets.
                    ' NewSectionColno 2 still marks the two-column shift that the column formats
                    ' below follow.
                    sheet = workbook.Worksheets("New Collectee Details")
                    sheet.VisibilityType = WorksheetVisibilityType.Visible
                    Tmpsheet = workbook.Worksheets("Collectee Details")
                    Tmpsheet.VisibilityType = WorksheetVisibilityType.Hidden
                    NewSectionColno = 2
                    strSheetname = "New Collectee Details"
                Else
                    sheet = workbook.Worksheets("Collectee Details")
                    sheet.VisibilityType = WorksheetVisibilityType.Visible
                    Tmpsheet = workbook.Worksheets("New Collectee Details")
                    Tmpsheet.VisibilityType = WorksheetVisibilityType.Hidden
                    NewSectionColno = 0
                    strSheetname = "Collectee Details"
                End If

                sheet.SelectedCell = sheet.Range("A3")
                sheetChallan = workbook.Worksheets("Challan Details")
                Dim rowLast As Integer
                ' As in 24Q and 26Q, rowLast keeps a 100-row margin past the last used row of the
                ' visible collectee sheet.
                rowLast = sheet.GetDataRange.BottomRowIndex + 100
                sheet.Rows(1).Visible = True
                If ImportSuccess = True And rowLast < txtfilelength Then
                    ' The collection challan formats are the same as in 26Q: dates in L, amounts
                    ' in C to I, and a whole-number count in Q.
                    sheetChallan.Range("L4:L1000").NumberFormat = "dd/MM/yyyy"
                    sheetChallan.Range("C4:I1000").NumberFormat = "#####0.00"
                    sheetChallan.Range("Q4:Q1000").NumberFormat = "#####"

                    If Val(FinYear) >= 2026 Then
                        ' The new collectee layout moves each column two places right. H and P
                        ' become J and R, F:G becomes H:I, L:O becomes N:Q, Q becomes S, J becomes
                        ' L, and the single cell T2 becomes V2.
                        sheet.Range("J3:J" & rowLast).NumberFormat = "dd/MM/yyyy"
                        sheet.Range("R3:R" & rowLast).NumberFormat = "dd/MM/yyyy"
                        sheet.Range("H3:I" & rowLast).NumberFormat = "#####0.00"
                        sheet.Range("N3:Q" & rowLast).NumberFormat = "#####0.00"
                        sheet.Range("S3:S" & rowLast).NumberFormat = "#####0.00"
                        ' Unlike the deductee sheets, the four-decimal column stops at rowLast
                        ' rather than one row past it.
                        sheet.Range("L3:L" & rowLast).NumberFormat = "#####0.0000"
                        ' Only the single cell V2 is formatted, not a column range.
                        sheet.Range("V2:V2").NumberFormat = "#####.00"

                        sheetChallan.Columns(3).Visible = False
                        sheetChallan.Columns(4).Visible = False
                        sheetChallan.Columns(9).Visible = False
                        sheetChallan.Columns(15).Visible = False


                        ' The C header reads "collected" rather than "deducted". F to H become
                        ' totals, as in the deduction forms.
                        sheetChallan.Cells("C1").Value = "Total Tax collected"
                        sheetChallan.Cells("F1").Value = "Total Interest"
                        sheetChallan.Cells("G1").Value = "Total Panelty/Other"
                        sheetChallan.Cells("H1").Value = "Total Fee"
                        ' The "New Collectee Code" sheet is shown only inside this formatting
                        ' branch. After a large import it keeps whatever visibility it was saved
                        ' with.
                        Tmpsheet1 = workbook.Worksheets("New Collectee Code")
                        Tmpsheet1.VisibilityType = WorksheetVisibilityType.Visible
                        ' Labels on the collector sheet say "Collector" in C21 and C23. The
                        ' responsible person labels in C27 and C29 match the deduction forms.
                        sheetDeductor.Cells(20, 2).Value = "Collector Country Code"
                        sheetDeductor.Cells(20, 2).FillColor = Color.FromArgb(205, 255, 205)
                        sheetDeductor.Cells(21, 2).FillColor = Color.FromArgb(255, 255, 153)
                        sheetDeductor.Cells(22, 2).Value = "Collector Country Name"
                        sheetDeductor.Cells(22, 2).FillColor = Color.FromArgb(205, 255, 205)
                        sheetDeductor.Cells(23, 2).FillColor = Color.FromArgb(255, 255, 153)
                        sheetDeductor.Cells(26, 2).Value = "Responsible Person Country Code"
                        sheetDeductor.Cells(26, 2).FillColor = Color.FromArgb(205, 255, 205)
                        sheetDeductor.Cells(27, 2).FillColor = Color.FromArgb(255, 255, 153)
                        sheetDeductor.Cells(28, 2).Value = "Responsible Person Country Name"
                        sheetDeductor.Cells(28, 2).FillColor = Color.FromArgb(205, 255, 205)

                    Else
                        ' The older collectee layout keeps dates in H and P, amounts in F:G, L:O
                        ' and Q, and four decimals in J.
                        sheet.Range("H3:H" & rowLast).NumberFormat = "dd/MM/yyyy"
                        sheet.Range("P3:P" & rowLast).NumberFormat = "dd/MM/yyyy"
                        sheet.Range("F3:G" & rowLast).NumberFormat = "#####0.00"
                        sheet.Range("L3:O" & rowLast).NumberFormat = "#####0.00"
                        sheet.Range("Q3:Q" & rowLast).NumberFormat = "#####0.00"
                        sheet.Range("J3:J" & rowLast).NumberFormat = "#####0.0000"
                        ' This is the older layout's counterpart of V2, two columns to the left.
                        ' Only the single cell T2 gets the format.
                        sheet.Range("T2:T2").NumberFormat = "#####.00"

                        sheetChallan.Columns(3).Visible = True
                        sheetChallan.Columns(4).Visible = True
                        sheetChallan.Columns(9).Visible = True
                        sheetChallan.Columns(15).Visible = True
                        ' The C header returns to the per-challan TCS wording, and F to H go back
                        ' to their older headers.
                        sheetChallan.Cells("C1").Value = "TCS  in Challan (Rs.)"
                        sheetChallan.Cells("F1").Value = "Interest in Challan(Rs.) "
                        sheetChallan.Cells("G1").Value = "Other Amount in Challan(Rs.)"
                        sheetChallan.Cells("H1").Value = "Late Fee"


                        sheetDeductor.Cells(20, 2).Value = ""
                        sheetDeductor.Cells(20, 2).FillColor = Color.White
                        sheetDeductor.Cells(21, 2).FillColor = Color.White
                        sheetDeductor.Cells(22, 2).Value = ""
                        sheetDeductor.Cells(22, 2).FillColor = Color.White

                        sheetDeductor.Cells(23, 2).FillColor = Color.White

                        sheetDeductor.Cells(26, 2).Value = ""
                        sheetDeductor.Cells(26, 2).FillColor = Color.White
                        sheetDeductor.Cells(27, 2).FillColor = Color.White

                        sheetDeductor.Cells(28, 2).Value = ""
                        sheetDeductor.Cells(28, 2).FillColor = Color.White

                        ' The code sheet is hidden with the older collectee layout, matching the
                        ' sheet switch made above.
                        Tmpsheet1 = workbook.Worksheets("New Collectee Code")
                        Tmpsheet1.VisibilityType = WorksheetVisibilityType.Hidden


                    End If
                    ' This ends the batch for the import path of the collection returns.
                    workbook.EndUpdate()
                ElseIf ImportSuccess = False Then
                    ' Without an import, the collection return gets the same challan, collectee
                    ' and header changes with no length check.
                    sheetChallan.Range("L4:L1000").NumberFormat = "dd/MM/yyyy"
                    sheetChallan.Range("C4:I1000").NumberFormat = "#####0.00"
                    sheetChallan.Range("Q4:Q1000").NumberFormat = "#####"
                    If Val(FinYear) >= 2026 Then
                        sheet.Range("J3:J" & rowLast).NumberFormat = "dd/MM/yyyy"
                        sheet.Range("R3:R" & rowLast).NumberFormat = "dd/MM/yyyy"
                        sheet.Range("H3:I" & rowLast).NumberFormat = "#####0.00"
                        sheet.Range("N3:Q" & rowLast).NumberFormat = "#####0.00"
                        sheet.Range("S3:S" & rowLast).NumberFormat = "#####0.00"
                        sheet.Range("L3:L" & rowLast).NumberFormat = "#####0.0000"
                        sheet.Range("V2:V2").NumberFormat = "#####.00"


                        sheetChallan.Columns(3).Visible = False
                        sheetChallan.Columns(4).Visible = False
                        sheetChallan.Columns(9).Visible = False
                        sheetChallan.Columns(15).Visible = False


                        sheetChallan.Cells("C1").Value = "Total Tax collected"
                        sheetChallan.Cells("F1").Value = "Total Interest"
                        sheetChallan.Cells("G1").Value = "Total Panelty/Other"
                        sheetChallan.Cells("H1").Value = "Total Fee"
                        Tmpsheet1 = workbook.Worksheets("New Collectee Code")
                        Tmpsheet1.VisibilityType = WorksheetVisibilityType.Visible
                        sheetDeductor.Cells(20, 2).Value = "Collector Country Code"
                        sheetDeductor.Cells(20, 2).FillColor = Color.FromArgb(205, 255, 205)
                        sheetDeductor.Cells(21, 2).FillColor = Color.FromArgb(255, 255, 153)
                        sheetDeductor.Cells(22, 2).Value = "Collector Country Name"
                        sheetDeductor.Cells(22, 2).FillColor = Color.FromArgb(205, 255, 205)
                        sheetDeductor.Cells(23, 2).FillColor = Color.FromArgb(255, 255, 153)
                        sheetDeductor.Cells(26, 2).Value = "Responsible Person Country Code"
                        sheetDeductor.Cells(26, 2).FillColor = Color.FromArgb(205, 255, 205)
                        sheetDeductor.Cells(27, 2).FillColor = Color.FromArgb(255, 255, 153)
                        sheetDeductor.Cells(28, 2).Value = "Responsible Person Country Name"
                        sheetDeductor.Cells(28, 2).FillColor = Color.FromArgb(205, 255, 205)

                    Else
                        sheet.Range("H3:H" & rowLast).NumberFormat = "dd/MM/yyyy"
                        sheet.Range("P3:P" & rowLast).NumberFormat = "dd/MM/yyyy"
                        sheet.Range("F3:G" & rowLast).NumberFormat = "#####0.00"
                        sheet.Range("L3:O" & rowLast).NumberFormat = "#####0.00"
                        sheet.Range("Q3:Q" & rowLast).NumberFormat = "#####0.00"
                        sheet.Range("J3:J" & rowLast).NumberFormat = "#####0.0000"
                        sheet.Range("T2:T2").NumberFormat = "#####.00"
                        sheetChallan.Columns(3).Visible = True
                        sheetChallan.Columns(4).Visible = True
                        sheetChallan.Columns(9).Visible = True
                        sheetChallan.Columns(15).Visible = True
                        sheetChallan.Cells("C1").Value = "TCS  in Challan (Rs.)"
                        sheetChallan.Cells("F1").Value = "Interest in Challan(Rs.) "
                        sheetChallan.Cells("G1").Value = "Other Amount in Challan(Rs.)"
                        sheetChallan.Cells("H1").Value = "Late Fee"

                        sheetDeductor.Cells(20, 2).Value = ""
                        sheetDeductor.Cells(20, 2).FillColor = Color.White
                        sheetDeductor.Cells(21, 2).FillColor = Color.White
                        sheetDeductor.Cells(22, 2).Value = ""
                        sheetDeductor.Cells(22, 2).FillColor = Color.White
                        sheetDeductor.Cells(23, 2).FillColor = Color.White
                        sheetDeductor.Cells(26, 2).Value = ""
                        sheetDeductor.Cells(26, 2).FillColor = Color.White
                        sheetDeductor.Cells(27, 2).FillColor = Color.White
                        sheetDeductor.Cells(28, 2).Value = ""
                        sheetDeductor.Cells(28, 2).FillColor = Color.White
                        Tmpsheet1 = workbook.Worksheets("New Collectee Code")
                        Tmpsheet1.VisibilityType = WorksheetVisibilityType.Hidden


                    End If
                    workbook.EndUpdate()
                Else
                    ' An import whose rowLast is not below txtfilelength makes no collection
                    ' formatting changes; only EndUpdate runs.
                    workbook.EndUpdate()
                End If
            End If
            ' Clearing the flag here means that a failure in the year, picker or locking steps
            ' below no longer makes the catch call EndUpdate.
            updateStarted = False

            ' For 24Q the year sits in row index 30 and the quarter is also kept. Other forms use
            ' row index 29. Substring throws on text shorter than four characters. Strings.Left in
            ' the other branch returns whatever text there is instead.
            If FormName = "24Q" Then
                ' AccYear is later compared with Val against 2026 to pick the deductee or
                ' collectee sheet. For 26Q, 27Q and the collection returns it comes from the same
                ' B30 text that drove the switch above.
                AccYear = sheetDeductor.Cells(30, 1).DisplayText.ToString().Substring(0, 4)
                ' nQuarter is set only for 24Q. Other forms leave it with the value from an
                ' earlier load.
                nQuarter = sheetDeductor.Cells(31, 1).DisplayText.ToString()
            Else
                AccYear = Strings.Left(sheetDeductor.Cells(29, 1).DisplayText.ToString(), 4)
            End If
            ' Saving is enabled only once the workbook has been set up. An exception anywhere
            ' above jumps to the catch and skips this line.
            btn_Save.Enabled = True
            ' The pickers are cleared before refilling so that a second load does not append
            ' duplicate entries.
            cboChallanNo.Items.Clear()
            ' The deductee and employee pickers are emptied even for forms that never refill the
            ' employee picker, so no names from an earlier 24Q load remain.
            cboDeductee.Items.Clear()
            cboEmployee.Items.Clear()

            ' The pickers are filled after a successful import only when txtfilelength is below
            ' 450000, or whenever no import took place. Otherwise they stay empty after the Clear
            ' calls above.
            If ImportSuccess = True And txtfilelength < 450000 Then


                ' FillDeducteeCombo runs for every form. The salary call below is limited to 24Q
                ' with a non-blank year.
                FillDeducteeCombo()
                ' The empty-text check comes before Substring, so a blank year skips the employee
                ' picker instead of throwing.
                If FormName = "24Q" And sheetDeductor.Cells(30, 1).DisplayText <> "" Then
                    ' The same year bands as the salary sheet choice above. The four-character
                    ' text is converted to a number for the comparison, so "2015" selects
                    ' "Salary2013" and "2010" selects "Salary2010".
                    If sheetDeductor.Cells(30, 1).DisplayText.Substring(0, 4) >= 2018 Then
                        FillSalaryCombo("Salary2018")
                    ElseIf sheetDeductor.Cells(30, 1).DisplayText.Substring(0, 4) >= 2013 Then
                        FillSalaryCombo("Salary2013")
                    Else
                        FillSalaryCombo("Salary2010")
                    End If

                    ' A quarter without salary rows leaves the employee picker empty, with no index 0.
                    If cboEmployee.Items.Count > 0 Then cboEmployee.SelectedIndex = 0
                End If

                cboDeductee.SelectedIndex = 0


                cboChallanNo.SelectedIndex = 0

            ElseIf ImportSuccess = False Then

                ' With no import, the pickers are filled with no length limit, in the same order
                ' as the import path.
                FillDeducteeCombo()
                If FormName = "24Q" And sheetDeductor.Cells(30, 1).DisplayText <> "" Then
                    If sheetDeductor.Cells(30, 1).DisplayText.Substring(0, 4) >= 2018 Then
                        FillSalaryCombo("Salary2018")
                    ElseIf sheetDeductor.Cells(30, 1).DisplayText.Substring(0, 4) >= 2013 Then
                        FillSalaryCombo("Salary2013")
                    Else
                        FillSalaryCombo("Salary2010")
                    End If

                    If cboEmployee.Items.Count > 0 Then cboEmployee.SelectedIndex = 0
                End If

                cboDeductee.SelectedIndex = 0


                cboChallanNo.SelectedIndex = 0

            End If

            ' Only "27EQ" opens on the collector sheet. Every other form name opens on "Deductor
            ' Details", even though the collection branch above also handles other names.
            If FormName = "27EQ" Then
                ' The active sheet is set after the pickers are filled, so a successful load
                ' always ends on the header sheet rather than the sheet last formatted.
                workbook.Worksheets.ActiveWorksheet = workbook.Worksheets("Collector Details")
            Else
                workbook.Worksheets.ActiveWorksheet = workbook.Worksheets("Deductor Details")
            End If
            ' Locking is applied only when ExcelVersion is not 15. It follows the same import and
            ' size conditions as the picker filling above.
            If ExcelVersion <> 15 Then

                If ImportSuccess = True And txtfilelength < 450000 Then
                    ' After an import with txtfilelength of 450000 or more, neither condition
                    ' holds, so this lock step is skipped along with the pickers.
                    ModifywithoutTANFreeLock()
                ElseIf ImportSuccess = False Then
                    ModifywithoutTANFreeLock()
                End If
            End If
            ' This runs only when nothing above threw. The catch path does not reach it.
            FinishWaiting()

        Catch ex As Exception
            ' A failure before BeginUpdate, or after the flag was cleared, leaves no batch to
            ' close, so EndUpdate is skipped in those cases.
            If updateStarted Then workbook.EndUpdate()

            ' sheet is whatever was last assigned before the failure, so the logged name shows how
            ' far the load got.
            CreateLog(ex.Message, Me.Name, "Excel_Load -sheet name" & sheet.Name)
        End Try



    End Sub

End Class
