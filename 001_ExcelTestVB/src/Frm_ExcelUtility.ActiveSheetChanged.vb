' Reacts to the user switching worksheet tabs in the spreadsheet control by adapting the form to
' the new sheet, and freezes its header rows. Each switch first resets the selection to the
' top-left and freezes panes. A first If/ElseIf chain then swaps the group boxes and import/export
' buttons and sets worksheet and workbook protection. A second chain picks the right-click menu,
' the Edit menu captions and the F-key hint labels. Both chains run on every switch and write the
' same form-level labels and menu items, so what one sheet's branch leaves behind stays unless a
' later switch overwrites it.
Imports System.Data.OleDb
Imports System.Math
Imports System.Runtime.InteropServices
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.Utils

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

#Region "SheetActiveChanged Event"

    ''' <summary>
    ''' Runs on every active-sheet change. The branches test exact sheet names, so a renamed sheet
    ''' falls through to the Else branch of the first chain and matches no branch of the second.
    ''' </summary>
    Private Sub SpreadsheetControl1_ActiveSheetChanged(ByVal sender As Object, ByVal e As DevExpress.Spreadsheet.ActiveSheetChangedEventArgs) Handles SpreadsheetControl1.ActiveSheetChanged
        ' Lets the form receive key presses before the spreadsheet control does, so form-level
        ' handling of the F-key shortcuts named in the hint labels is possible.
        KeyPreview = True
        Try
            CreateLog("Step -1 -Start", "SpreadsheetControl1_ActiveSheetChanged", "Revise26QNew")

            ' Keeps the sheet that has just become active; every protect and unprotect call below
            ' acts on this reference.
            Dim wkSheetactiveChangedEvent As DevExpress.Spreadsheet.Worksheet = workbook.Worksheets.ActiveWorksheet
            ' Selecting A1 and scrolling to it first puts the visible range at row 0, column 0.
            ' FreezePanes then measures its freeze offsets from that corner before it moves the
            ' selection to A3 or A4.
            SpreadsheetControl1.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Range("A1")
            SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)
            FreezePanes()
            ' Batches the sheet changes below until the EndUpdate at the end of the Try block.
            workbook.BeginUpdate()
            ' The first chain handles the salary sheets, which stay editable, and protects every
            ' other sheet. The "Salary Details New" name is already caught by this first test.
            If workbook.Worksheets.ActiveWorksheet.Name = "SalaryDetailsNew" Or workbook.Worksheets.ActiveWorksheet.Name = "Salary Details New" Then
                ' GroupBox4 is moved onto GroupBox3's position and replaces it on screen for
                ' salary sheets.
                GroupBox4.Left = GroupBox3.Left
                GroupBox4.Top = GroupBox3.Top
                GroupBox3.Visible = False
                GroupBox4.Visible = True
                rdoNameofEmployee.Checked = True
                btnImportTemplate.Visible = True
                btnExportTemplate.Visible = True
                BtnVerifyData.Left = BtnVerifyData.Left
                btnExportTemplate.Left = BtnVerifyData.Left - 150
                btnImportTemplate.Left = btnExportTemplate.Left - 150
                Label7.Visible = False
                BtnImport.Visible = False
                ' These absolute positions matter later: the salary branch of the second chain
                ' works out Label10 to Label14 from Label13's 836.
                Label10.Left = 391
                Label11.Left = 521
                Label12.Left = 668
                Label13.Left = 836
                Label14.Left = 1041
                Label17.Left = 1150
                Label17.Top = Label14.Top
                ' Cells(30, 1) is zero-based, so this reads cell B31 of the deductor sheet and
                ' compares its first four characters with 2023. For example, text starting "2023"
                ' picks the opting-out caption and "2022" picks the older one. The caption goes to
                ' row 1, column index 93, which is column CP. Text shorter than four characters
                ' makes Substring throw and ends up in the Catch.
                If sheetDeductor.Cells(30, 1).DisplayText.Substring(0, 4) >= 2023 Then
                    SheetSalary.Cells(0, 93).SetValue("Whether opting out from taxation u/s 115BAC(1A) ?")
                Else
                    SheetSalary.Cells(0, 93).SetValue("Whether opting for taxation u/s 115BA ?")
                End If

                ' Salary sheets are unprotected so the user can edit their cells directly.
                If wkSheetactiveChangedEvent.IsProtected = True Then
                    wkSheetactiveChangedEvent.Unprotect("456webtel123")
                End If

            ElseIf workbook.Worksheets.ActiveWorksheet.Name = "Salary Detail" Then
                Label10.Visible = False
                Label11.Visible = False
                Label12.Visible = False
                Label13.Visible = False
                Label14.Visible = False
                Label15.Visible = False
                ' Unprotected for the same reason as the other salary sheet.
                If wkSheetactiveChangedEvent.IsProtected = True Then
                    wkSheetactiveChangedEvent.Unprotect("456webtel123")
                End If
            ElseIf workbook.Worksheets.ActiveWorksheet.Name = "Salary Details New" Then
                GroupBox4.Left = GroupBox3.Left
                GroupBox4.Top = GroupBox3.Top
                GroupBox3.Visible = False
                GroupBox4.Visible = True
                rdoNameofEmployee.Checked = True
                btnImportTemplate.Visible = True
                btnExportTemplate.Visible = True
                Label7.Visible = False
                If wkSheetactiveChangedEvent.IsProtected = True Then
                    wkSheetactiveChangedEvent.Unprotect("456webtel123")
                End If
            Else

                ' Any sheet not matched above gets workbook structure locked (windows left
                ' unlocked) and sheet protection with default permissions. Both calls are skipped
                ' when protection is already on, so repeated switches do not protect twice.
                If workbook.IsProtected <> True Then
                    workbook.Protect("456webtel123", True, False)
                End If
                If wkSheetactiveChangedEvent.IsProtected <> True Then
                    wkSheetactiveChangedEvent.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                End If
                ' Puts back GroupBox3 and the default buttons that the salary branches swapped
                ' out.
                GroupBox4.Visible = False
                GroupBox3.Visible = True
                btnImportTemplate.Visible = False
                btnExportTemplate.Visible = False
                Label7.Visible = True
            End If

            ' The second chain runs separately from the first and sets menu captions, visibility
            ' and hint labels by sheet name. Label10 to Label20 are shared by all sheets, so each
            ' branch sets the text, position and visibility it needs.
            ' The right-click menu is the one for the sheet's rows, as the Edit menu routers pick.
            SpreadsheetControl1.ContextMenuStrip = Nothing
            ' Deductor and Collector sheets keep the context menu at Nothing, set just above, so
            ' they have no right-click menu. They also get the deductee captions and hide every
            ' hint label.
            If workbook.Worksheets.ActiveWorksheet.Name = "Deductor Details" Or workbook.Worksheets.ActiveWorksheet.Name = "Collector Details" Then
                'Structure Dedicated to Deductor 
                DeleteEditMenuItem.Visible = True
                MarkDeducteeAndDeleteaddSalaryMenuItem.Visible = True
                PANModifyDeducteeMenuItem.Visible = True
                MarkDeducteeAndDeleteaddSalaryMenuItem.Visible = True
                DeleteBlankAddedRecordMenuItem.Visible = True
                AddEditMenuItem.Text = "Add Deductee"
                ModifyEditMenuItem.Text = "Modify Deductee"
                DeleteEditMenuItem.Text = "Delete Added Record"
                MarkDeducteeAndDeleteaddSalaryMenuItem.Text = "Mark Deductee Amt as Zero"
                PANModifyDeducteeMenuItem.Text = "PAN Modify"
                Label10.Visible = False
                Label11.Visible = False
                Label12.Visible = False
                Label13.Visible = False
                Label14.Visible = False
                Label15.Visible = False
                Label17.Visible = False
                Label19.Visible = False
                Label20.Visible = False

            ElseIf workbook.Worksheets.ActiveWorksheet.Name = "Challan Details" Then
                'Structure Dedicated to Challan Details 
                SpreadsheetControl1.ContextMenuStrip = CmsChallanDetails

                ' B16 of the deductor sheet holds the status code tested below.
                Dim DeductorStatus As String
                DeductorStatus = sheetDeductor.Cells(15, 1).DisplayText

                Dim FormPeriod As String
                ' First four characters of B31, the same cell the salary caption test reads.
                FormPeriod = sheetDeductor.Cells(30, 1).DisplayText.ToString.Substring(0, 4)
                EditMenuItem1.Visible = True
                AddEditMenuItem.Text = "Add Challan"
                ModifyEditMenuItem.Text = "Modify Challan"
                DeleteEditMenuItem.Visible = False
                MarkDeducteeAndDeleteaddSalaryMenuItem.Visible = False
                PANModifyDeducteeMenuItem.Visible = False
                DeleteBlankAddedRecordMenuItem.Visible = False
                Label10.Visible = False
                ' Add Challan and its F2 hint start hidden and are shown only when the condition
                ' below holds.
                AddEditMenuItem.Visible = False
                ' Example: status "A" with a period starting "2012" gives Val 2012, so Add is
                ' shown. "2013" hides it. Text that Val cannot read as a number gives 0, which is
                ' <= 2012 and shows it.
                If (DeductorStatus = "A" Or DeductorStatus = "S") And Val(FormPeriod) <= 2012 Then
                    Label10.Visible = True
                    AddEditMenuItem.Visible = True
                End If


                Label11.Visible = True
                Label12.Visible = False
                Label13.Visible = False
                Label14.Visible = False
                Label15.Visible = True

                Label10.Text = "F2 : Add Challan"
                Label11.Text = "F3 : Modify Challan"

                ' The challan sheet is read-only to direct edits; changes go through the menu
                ' actions.
                If wkSheetactiveChangedEvent.IsProtected <> True Then
                    wkSheetactiveChangedEvent.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                End If


            ElseIf workbook.Worksheets.ActiveWorksheet.Name = "SalaryDetailsNew" Then

                'Structure Dedicated to SalaryDetailsNew
                SpreadsheetControl1.ContextMenuStrip = cmsSalarynew

                ' Shows the salary captions and all six hint labels, matching the F2 to F6 order
                ' of the menu items.
                EditMenuItem1.Visible = True
                PANModifyDeducteeMenuItem.Visible = False
                DeleteBlankAddedRecordMenuItem.Visible = False
                AddEditMenuItem.Text = "Add Salary Details"
                ModifyEditMenuItem.Text = "Modify Added Record"
                DeleteEditMenuItem.Visible = True
                DeleteEditMenuItem.Text = "Delete Salary Details"
                MarkDeducteeAndDeleteaddSalaryMenuItem.Visible = True
                MarkDeducteeAndDeleteaddSalaryMenuItem.Text = "Delete and Add"
                AddEditMenuItem.Visible = True
                Label10.Visible = True
                Label11.Visible = True
                Label12.Visible = True
                Label13.Visible = True
                Label14.Visible = True
                Label15.Visible = True
                Label10.Text = "F2 : Add Salary Details"
                Label11.Text = "F3 : Modify Added Record"
                Label12.Text = "F4 : Delete Salary Details"
                Label13.Text = "F5 : Delete and Add"
                Label14.Text = "F6 : Delete Added Record"
                Label13.BackColor = Color.Tomato
                ' Positions are chained from Label13. With Label13 at 836, as the first chain sets
                ' for this sheet, Label12 = 668, Label11 = 500, Label10 = 350 and Label14 = 976.
                Label12.Left = Label13.Left - 168
                Label11.Left = Label12.Left - 168
                Label10.Left = Label11.Left - 150
                Label14.Left = Label13.Left + 140

                Me.BtnImport.Visible = False
                If wkSheetactiveChangedEvent.IsProtected <> True Then
                    wkSheetactiveChangedEvent.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                End If

            ElseIf workbook.Worksheets.ActiveWorksheet.Name = "Deductee Details" Then
                'Structure Dedicated to Deductee Details
                SpreadsheetControl1.ContextMenuStrip = cmsDeductee
                Label19.Visible = False
                Label20.Visible = False
                ' Import and export of added deductees exist only for these three forms. The
                ' import button appears for 26Q and 27Q but not for 24Q.
                If FormName = "24Q" Or FormName = "26Q" Or FormName = "27Q" Then
                    btnExportTemplate.Visible = True
                    BtnImport.Visible = False
                    BtnVerifyData.Left = 611
                    If FormName <> "24Q" Then
                        btnImportTemplate.Visible = True
                        btnImportTemplate.Left = btnExportTemplate.Left - 5
                    End If
                    btnExportTemplate.Left = 442
                    btnExportTemplate.Width = 163
                    btnExportTemplate.Text = "&Export Added Deductee"
                    btnImportTemplate.Text = "&Import Added Deductee"
                    Label20.Text = "F9 : Import Added Deductee"
                    Label19.Visible = True
                    Label20.Visible = True
                    ' Bulk row actions are shown in both the context menu and the main menu for
                    ' these forms. Nothing here hides them again on other sheets.
                    DeleteAllWithinChallanMenu.Visible = True
                    AddmultipleRowMenu.Visible = True
                    DeleteAllWithinchallanMainMenu.Visible = True
                    AddMultipleRowMainMenu.Visible = True
                End If

                EditMenuItem1.Visible = True
                PANModifyDeducteeMenuItem.Visible = True
                DeleteBlankAddedRecordMenuItem.Visible = True
                AddEditMenuItem.Text = "Add Deductee"
                ModifyEditMenuItem.Text = "Modify Deductee"
                DeleteEditMenuItem.Visible = True
                DeleteEditMenuItem.Text = "Delete Added Record"
                MarkDeducteeAndDeleteaddSalaryMenuItem.Visible = True
                MarkDeducteeAndDeleteaddSalaryMenuItem.Text = "Mark Deductee Amt as Zero"
                PANModifyDeducteeMenuItem.Text = "PAN Modify"
                AddEditMenuItem.Visible = True
                Label10.Visible = True
                Label11.Visible = True
                Label12.Visible = True
                Label13.Visible = True
                Label14.Visible = True
                Label15.Visible = True
                ' Label17 is placed on Label14's row, to its right.
                Label17.Visible = True

                Label10.Text = "F2 : Add Deductee "
                Label11.Text = "F3 : Modify Deductee "
                Label12.Text = "F4 : Delete Added Record"
                Label13.Text = "F5 : Mark Deductee Amt as Zero"
                Label14.Text = "F6 : PAN Modify"

                Label10.Left = 391
                Label11.Left = 521
                Label12.Left = 668
                Label13.Left = 836
                Label14.Left = 1041
                Label17.Left = 1150
                Label17.Top = Label14.Top
                ' Label13 is shared with the salary sheets, which paint it Tomato, so this branch
                ' resets its colour.
                Label13.BackColor = Color.LemonChiffon


                ' Deductee rows are locked against direct typing; changes go through the menu
                ' actions.
                If Not wkSheetactiveChangedEvent.IsProtected Then
                    wkSheetactiveChangedEvent.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                End If
                workbook.EndUpdate()

            ElseIf workbook.Worksheets.ActiveWorksheet.Name = "New Deductee Details" Then
                SpreadsheetControl1.ContextMenuStrip = cmsDeductee
                ' Also stores the sheet in the form-level field sheet, which this file shares with
                ' other code of the class.
                sheet = workbook.Worksheets("New Deductee Details")
                sheet.GetDataRange()
                Dim lastInvoiceRow As Integer =
            sheet.GetDataRange.BottomRowIndex + 500
                Label19.Visible = False
                Label20.Visible = False
                ' Same deductee set-up as the "Deductee Details" branch; the two branches must be
                ' kept in step when either changes.
                If FormName = "24Q" Or FormName = "26Q" Or FormName = "27Q" Then
                    btnExportTemplate.Visible = True
                    BtnImport.Visible = False
                    BtnVerifyData.Left = 611
                    If FormName <> "24Q" Then
                        btnImportTemplate.Visible = True
                        btnImportTemplate.Left = btnExportTemplate.Left - 5
                    End If
                    btnExportTemplate.Left = 442
                    btnExportTemplate.Width = 163
                    btnExportTemplate.Text = "&Export Added Deductee"
                    btnImportTemplate.Text = "&Import Added Deductee"
                    Label20.Text = "F9 : Import Added Deductee"
                    Label19.Visible = True
                    Label20.Visible = True
                    DeleteAllWithinChallanMenu.Visible = True
                    AddmultipleRowMenu.Visible = True
                    DeleteAllWithinchallanMainMenu.Visible = True
                    AddMultipleRowMainMenu.Visible = True
                End If

                EditMenuItem1.Visible = True
                PANModifyDeducteeMenuItem.Visible = True
                DeleteBlankAddedRecordMenuItem.Visible = True
                AddEditMenuItem.Text = "Add Deductee"
                ModifyEditMenuItem.Text = "Modify Deductee"
                DeleteEditMenuItem.Visible = True
                DeleteEditMenuItem.Text = "Delete Added Record"
                MarkDeducteeAndDeleteaddSalaryMenuItem.Visible = True
                MarkDeducteeAndDeleteaddSalaryMenuItem.Text = "Mark Deductee Amt as Zero"
                PANModifyDeducteeMenuItem.Text = "PAN Modify"
                AddEditMenuItem.Visible = True
                Label10.Visible = True
                Label11.Visible = True
                Label12.Visible = True
                Label13.Visible = True
                Label14.Visible = True
                Label15.Visible = True
                Label17.Visible = True

                Label10.Text = "F2 : Add Deductee "
                Label11.Text = "F3 : Modify Deductee "
                Label12.Text = "F4 : Delete Added Record"
                Label13.Text = "F5 : Mark Deductee Amt as Zero"
                Label14.Text = "F6 : PAN Modify"

                Label10.Left = 391
                Label11.Left = 521
                Label12.Left = 668
                Label13.Left = 836
                Label14.Left = 1041
                Label17.Left = 1150
                Label17.Top = Label14.Top
                Label13.BackColor = Color.LemonChiffon


                If Not wkSheetactiveChangedEvent.IsProtected Then
                    wkSheetactiveChangedEvent.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                End If
                workbook.EndUpdate()

            ElseIf workbook.Worksheets.ActiveWorksheet.Name = "Collectee Details" Or workbook.Worksheets.ActiveWorksheet.Name = "New Collectee Details" Then
                SpreadsheetControl1.ContextMenuStrip = cmsDeductee
                ' Only 27EQ gets the bulk row items and export. Import stays hidden, though its
                ' caption and the F9 hint label are still set.
                If FormName = "27EQ" Then
                    DeleteAllWithinChallanMenu.Visible = True
                    AddmultipleRowMenu.Visible = True
                    DeleteAllWithinchallanMainMenu.Visible = True
                    AddMultipleRowMainMenu.Visible = True
                    btnImportTemplate.Visible = False

                    btnExportTemplate.Visible = True
                    BtnImport.Visible = False
                    BtnVerifyData.Left = 611
                    btnExportTemplate.Left = 442
                    btnExportTemplate.Width = 163
                    btnExportTemplate.Text = "&Export Added Deductee"
                    btnImportTemplate.Text = "&Import Added Deductee"
                    Label20.Text = "F9 : Import Added Collectee"
                    Label19.Visible = True
                    Label20.Visible = True
                    Label19.Top = Label20.Top
                    Label11.Left = Label10.Left + 10
                    Label19.Left = 620
                    Label20.Left = 441
                End If

                EditMenuItem1.Visible = True
                PANModifyDeducteeMenuItem.Visible = True
                DeleteBlankAddedRecordMenuItem.Visible = True
                AddEditMenuItem.Text = "Add Collectee"
                ModifyEditMenuItem.Text = "Modify Collectee"
                DeleteEditMenuItem.Visible = True
                DeleteEditMenuItem.Text = "Delete Added Record"
                MarkDeducteeAndDeleteaddSalaryMenuItem.Visible = True
                MarkDeducteeAndDeleteaddSalaryMenuItem.Text = "Mark Deductee Amt as Zero"
                PANModifyDeducteeMenuItem.Text = "PAN Modify"
                AddEditMenuItem.Visible = True
                Label10.Visible = True
                Label11.Visible = True
                Label12.Visible = True
                Label13.Visible = True
                Label14.Visible = True
                Label15.Visible = True
                Label10.Text = "F2 : Add Collectee "
                Label11.Text = "F3 : Modify Collectee "
                Label12.Text = "F4 : Delete Added Record"
                Label13.Text = "F5 : Mark Collectee Amt as Zero"
                Label14.Text = "F6 : PAN Modify"
                ' Collectee hints sit 50 pixels right of the deductee positions (441 against 391
                ' and so on), making room for the moved Label19 and Label20.
                Label10.Left = 441
                Label11.Left = 571
                Label12.Left = 718
                Label13.Left = 886
                Label14.Left = 1091

                If Not wkSheetactiveChangedEvent.IsProtected Then
                    wkSheetactiveChangedEvent.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                End If

            ElseIf workbook.Worksheets.ActiveWorksheet.Name = "Salary Details New" Or workbook.Worksheets.ActiveWorksheet.Name = "Salary Detail" Then

                'Structure Dedicated to Salary Details 
                SpreadsheetControl1.ContextMenuStrip = cmsSalarynew
                EditMenuItem1.Visible = True
                PANModifyDeducteeMenuItem.Visible = True
                DeleteBlankAddedRecordMenuItem.Visible = False
                ' The PAN Modify menu item is reused on salary sheets under the caption "Delete
                ' Added Record", which matches the F6 hint.
                PANModifyDeducteeMenuItem.Text = "Delete Added Record"
                AddEditMenuItem.Text = "Add Salary Details"
                ModifyEditMenuItem.Text = "Modify Added Record"
                DeleteEditMenuItem.Visible = True
                DeleteEditMenuItem.Text = "Delete Salary Details"
                MarkDeducteeAndDeleteaddSalaryMenuItem.Visible = True
                MarkDeducteeAndDeleteaddSalaryMenuItem.Text = "Delete and Add"
                DeleteAddedRecord_Salary_MenuItem.Visible = True
                AddEditMenuItem.Visible = True

                Label10.Visible = True
                Label11.Visible = True
                Label12.Visible = True
                Label13.Visible = True
                Label14.Visible = True
                Label15.Visible = True

                Label10.Text = "F2 : Add Salary Details"
                Label11.Text = "F3 : Modify Added Record"
                Label12.Text = "F4 : Delete Salary Details"
                Label13.Text = "F5 : Delete and Add"
                Label14.Text = "F6 : Delete Added Record"
                Label13.BackColor = Color.Tomato
                ' Same chaining as the SalaryDetailsNew branch. For "Salary Detail" the first
                ' chain does not set Label13.Left, so these positions start from wherever Label13
                ' was last left.
                Label12.Left = Label13.Left - 168
                Label11.Left = Label12.Left - 168
                Label10.Left = Label11.Left - 150
                Label14.Left = Label13.Left + 140

            End If
            ' Closes the batch opened by BeginUpdate so the control redraws once with all changes.
            workbook.EndUpdate()
        Catch ex As Exception
            ' Any failure in the steps above is shown to the user and the rest of the handler is
            ' skipped.
            MsgBox(ex.Message.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Removes any frozen rows or columns from the active sheet.
    ''' </summary>
    Private Sub UnFreezePanes()
        Dim wkFreeze As DevExpress.Spreadsheet.Worksheet = workbook.Worksheets.ActiveWorksheet
        wkFreeze.UnfreezePanes()
    End Sub
    ''' <summary>
    ''' Freezes the header area of the active sheet. It uses the selected cell as the split point
    ''' and offsets measured from the visible range's top-left corner.
    ''' </summary>
    Private Sub FreezePanes()
        Dim wkSheetFreeze As DevExpress.Spreadsheet.Worksheet = workbook.Worksheets.ActiveWorksheet
        ' Deductor and Collector sheets are forms rather than tables, so they get no frozen area.
        If wkSheetFreeze.Name = "Deductor Details" Or wkSheetFreeze.Name = "Collector Details" Then
            wkSheetFreeze.UnfreezePanes()
            Exit Sub
        Else
            ' The sheet with code name Sheet2 has one more header row, so it splits at A4 instead
            ' of A3.
            If wkSheetFreeze.CodeName = "Sheet2" Then
                SpreadsheetControl1.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Range("A4")
            Else
                SpreadsheetControl1.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Range("A3")
            End If

            Dim visibleRange As DevExpress.Spreadsheet.Range = SpreadsheetControl1.VisibleRange
            Dim activeCell As DevExpress.Spreadsheet.Cell = SpreadsheetControl1.ActiveCell
            ' Example: A3 selected with the view at the top gives row = 2 - 0 - 1 = 1 and column =
            ' 0 - 0 - 1 = -1. For A4 the row offset is 2.
            Dim row As Integer = activeCell.RowIndex - visibleRange.TopRowIndex - 1
            Dim column As Integer = activeCell.ColumnIndex - visibleRange.LeftColumnIndex - 1
            ' Nothing is frozen when the chosen cell is scrolled out of view.
            If visibleRange.IsIntersecting(activeCell) Then
                ' In the first visible column only rows can be frozen: A3 freezes the two rows
                ' above it. A selected cell on the top row of the view leaves nothing to freeze.
                If activeCell.ColumnIndex = visibleRange.LeftColumnIndex Then
                    If activeCell.RowIndex <> visibleRange.TopRowIndex Then
                        wkSheetFreeze.FreezeRows(row, visibleRange)
                    End If
                Else
                    ' On the top visible row only the columns to the left of the cell are frozen.
                    If activeCell.RowIndex = visibleRange.TopRowIndex Then
                        wkSheetFreeze.FreezeColumns(column, visibleRange)
                    Else
                        ' Otherwise both the rows above and the columns to the left of the
                        ' selected cell are frozen.
                        wkSheetFreeze.FreezePanes(row, column, visibleRange)
                    End If
                End If
            End If
        End If
    End Sub
#End Region
End Class
