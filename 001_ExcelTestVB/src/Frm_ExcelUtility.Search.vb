' Handles the form's search, error-navigation and filter events around a spreadsheet of deductee
' data. The search handlers check which radio button is selected and reject the matching input if
' it is still the placeholder text. They then pass a search value and a mode key ("PARTY NAME",
' "PAN" or "CHALLANNO") to SearchDeducteebyFilter. Double-clicking a row in LVErrorList opens the
' worksheet named in that row, selects the reported cell, fills it red and scrolls to it. The
' FormName value "27EQ" changes which worksheet holds the first details block. The filter and
' clear commands hand off to DeducteeFilter and ClearDeducteeFilter, and getEmployeeSerialNo does
' a linear lookup in the shared partyArray.
Imports System.Data.SqlClient
Imports System.Web
Imports DevExpress.Office.Utils
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.Spreadsheet
Imports Microsoft.CSharp
Imports DevExpress.XtraSpreadsheet

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Scans partyArray from index 0 for the first entry whose pname equals PartyName and returns
    ''' its SrNo. The bound is inclusive, so TotalRecord is the last index checked: for example,
    ''' TotalRecord 3 checks indices 0, 1, 2 and 3.
    ''' </summary>
    Private Function getEmployeeSerialNo(ByVal PartyName As String, ByVal TotalRecord As Double) As Double

        Dim i As Double
        For i = 0 To TotalRecord
            If partyArray(i).pname = PartyName Then
                getEmployeeSerialNo = partyArray(i).SrNo
                Exit Function
            End If
        Next

        ' Reached only when no entry matched, so 0 is the not-found result.
        getEmployeeSerialNo = 0

    End Function

    Private Sub BtnClearSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnClearSearch.Click
        ClearDeducteeFilter()
    End Sub

    Private Sub BtnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSearch.Click
        Try
            If rdoNameofParty.Checked = True Then

                ' The placeholder text counts as no selection; any other text, including typed
                ' text, goes to the search.
                If cboDeductee.Text = "Select Deductee" Then
                    MsgBox("Please Select Deductee Name")
                    Exit Sub
                End If
                ' Substring(0, Len(text)) yields the whole text, so the full party name is the
                ' search value.
                SearchDeducteebyFilter(cboDeductee.Text.Substring(0, Len(cboDeductee.Text)), "PARTY NAME")
            ElseIf rdoPAN.Checked = True Then
                If txtPAN.Text = "" Then
                    MsgBox("Please Fill PAN")
                    Exit Sub
                End If
                ' Only the first five characters of the upper-cased PAN are searched, so
                ' "abcde1234f" searches "ABCDE". Input shorter than five characters makes
                ' Substring throw, and the Catch below shows that message.
                SearchDeducteebyFilter(txtPAN.Text.ToUpper.Substring(0, 5), "PAN")

            ElseIf rbochallanno.Checked = True Then
                If cboChallanNo.Text = "Select Challan no" Then
                    MsgBox("Please Select Challan no")
                    Exit Sub
                End If
                SearchDeducteebyFilter(cboChallanNo.Text.Substring(0, Len(cboChallanNo.Text)), "CHALLANNO")
            End If
        Catch ex As Exception
            ' Any exception from validation or from the filter call is shown in a message box
            ' instead of propagating.
            MsgBox(ex.Message)
        End Try
    End Sub 'Search Text Box
    ''' <summary>
    ''' Typing in the PAN box switches the mode to PAN, so the next search uses the PAN branch.
    ''' </summary>
    Private Sub txtPAN_EditValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPAN.TextChanged
        rdoPAN.Checked = True
    End Sub

    Private Sub cboDeductee_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboDeductee.SelectedIndexChanged
    End Sub
    ''' <summary>
    ''' Uses the same dispatch as BtnSearch_Click but has no Try block, so exceptions are not caught
    ''' here. The party-name branch also searches only the first four characters of the combo text,
    ''' so "Alpha Traders" becomes "Alph".
    ''' </summary>
    Private Sub cmdSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        If rdoNameofParty.Checked = True Then

            If cboDeductee.Text = "Select Deductee" Then
                MsgBox("Please Select Name")
                Exit Sub
            End If
            SearchDeducteebyFilter(cboDeductee.Text.Substring(0, 4), "PARTY NAME")
        ElseIf rdoPAN.Checked = True Then
            If txtPAN.Text = "" Then
                MsgBox("Please Fill PAN")
                Exit Sub
            End If
            SearchDeducteebyFilter(txtPAN.Text.ToUpper.Substring(0, 5), "PAN")

        ElseIf rbochallanno.Checked = True Then
            If cboChallanNo.Text = "Select Challan no" Then
                MsgBox("Please Select Challan no")
                Exit Sub
            End If
            SearchDeducteebyFilter(cboChallanNo.Text.Substring(0, Len(cboChallanNo.Text)), "CHALLANNO")
        End If
    End Sub

    Private Sub SearchDeducteeToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchDeducteeToolStripMenuItem.Click

    End Sub

    Private Sub RecentFilesToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RecentFilesToolStripMenuItem1.Click
        ' The dialog is modal, so this call returns only after the recent-file list is closed.
        Dim frm As New RecentFileList
        frm.ShowDialog()
    End Sub

    ''' <summary>
    ''' Each error row holds a sheet label in subitem 1 and a cell reference such as "C7" in subitem
    ''' 5. The label is tested against each case in order and the handler exits at the first match.
    ''' A label that matches no case leaves the workbook unchanged.
    ''' </summary>
    Private Sub LVErrorList_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LVErrorList.DoubleClick
        Dim Range As String = ""
        FinishWaiting()

        ' The spreadsheet gets focus before the SendKeys calls, so the queued keystrokes reach it.
        SpreadsheetControl1.Focus()
        ' For FormName "27EQ" the first case is the "Collector Details" sheet. For any other form,
        ' the label "Deductor Detail" opens the worksheet "Deductor Details".
        If FormName = "27EQ" Then
            If LVErrorList.FocusedItem.SubItems(1).Text = "Collector Details" Then

                workbook = SpreadsheetControl1.Document
                workbook.Worksheets.ActiveWorksheet = workbook.Worksheets("Collector Details")
                Range = LVErrorList.FocusedItem.SubItems(5).Text
                ' The cell is selected through sheetDeductor and also through the document's
                ' active worksheet; the red fill goes through sheetDeductor's selection.
                sheetDeductor.SelectedCell = sheetDeductor.Range(Range)
                workbook.Worksheets.ActiveWorksheet.SelectedCell = workbook.Worksheets.ActiveWorksheet.Cells(Range)
                sheetDeductor.SelectedCell.FillColor = Color.Red

                ' A Down key press followed by Up moves the selection away and back to the same
                ' cell. The selection is then set once more and scrolled into view.
                SendKeys.Send("{DOWN}")
                SendKeys.Send("{UP}")
                SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Cells(Range)
                SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)


                Exit Sub
            End If
        Else
            If LVErrorList.FocusedItem.SubItems(1).Text = "Deductor Detail" Then
                workbook = SpreadsheetControl1.Document
                workbook.Worksheets.ActiveWorksheet = workbook.Worksheets("Deductor Details")
                Range = LVErrorList.FocusedItem.SubItems(5).Text
                sheetDeductor.SelectedCell = sheetDeductor.Range(Range)
                workbook.Worksheets.ActiveWorksheet.SelectedCell = workbook.Worksheets.ActiveWorksheet.Cells(Range)
                sheetDeductor.SelectedCell.FillColor = Color.Red
                SendKeys.Send("{DOWN}")
                SendKeys.Send("{UP}")
                SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Cells(Range)
                SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)

                Exit Sub
            End If

        End If
        ' Challan rows are handled the same way for every FormName, using sheetChallan to select
        ' and colour the cell.
        If LVErrorList.FocusedItem.SubItems(1).Text = "Challan Details" Then
            SpreadsheetControl1.Focus()

            workbook = SpreadsheetControl1.Document

            workbook.Worksheets.ActiveWorksheet = workbook.Worksheets("Challan Details")
            Range = LVErrorList.FocusedItem.SubItems(5).Text
            sheetChallan.SelectedCell = sheetChallan.Range(Range)
            workbook.Worksheets.ActiveWorksheet.SelectedCell = workbook.Worksheets.ActiveWorksheet.Cells(Range)
            sheetChallan.SelectedCell.FillColor = Color.Red
            SendKeys.Send("{DOWN}")
            SendKeys.Send("{UP}")
            SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Cells(Range)
            SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)

            Exit Sub
        End If

        ' Both branches run identical steps for the worksheet named by strSheetname, so the
        ' FormName test does not change the outcome here.
        If FormName = "27EQ" Then
            If LVErrorList.FocusedItem.SubItems(1).Text = strSheetname Then
                SpreadsheetControl1.Focus()

                Range = LVErrorList.FocusedItem.SubItems(5).Text
                With SpreadsheetControl1.Document
                    .Worksheets.ActiveWorksheet = .Worksheets(strSheetname)
                    sheet.SelectedCell = sheet.Range(Range)
                    .Worksheets.ActiveWorksheet.SelectedCell = .Worksheets.ActiveWorksheet.Cells(Range)
                    sheet.SelectedCell.FillColor = Color.Red


                    ' Clearing Locked lets the user edit the flagged cell when the worksheet is
                    ' protected.
                    sheet.Range(Range).Protection.Locked = False

                End With
                SendKeys.Send("{DOWN}")
                SendKeys.Send("{UP}")
                SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Cells(Range)
                SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)

                Exit Sub


            End If
        Else
            If LVErrorList.FocusedItem.SubItems(1).Text = strSheetname Then
                SpreadsheetControl1.Focus()

                Range = LVErrorList.FocusedItem.SubItems(5).Text
                With SpreadsheetControl1.Document
                    .Worksheets.ActiveWorksheet = .Worksheets(strSheetname)
                    ' Same selection, fill and unlock sequence as the 27EQ branch above.
                    sheet.SelectedCell = sheet.Range(Range)
                    .Worksheets.ActiveWorksheet.SelectedCell = .Worksheets.ActiveWorksheet.Cells(Range)
                    sheet.SelectedCell.FillColor = Color.Red


                    sheet.Range(Range).Protection.Locked = False

                End With
                SendKeys.Send("{DOWN}")
                SendKeys.Send("{UP}")
                SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Cells(Range)
                SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)

                Exit Sub
            End If
        End If
        ' Each of the three salary labels opens the worksheet with the same name and marks the
        ' cell through SheetSalary. None of them unlocks the cell.
        If LVErrorList.FocusedItem.SubItems(1).Text = "SalaryDetailsNew" Then
            SpreadsheetControl1.Focus()

            Range = LVErrorList.FocusedItem.SubItems(5).Text
            With SpreadsheetControl1.Document
                .Worksheets.ActiveWorksheet = .Worksheets("SalaryDetailsNew")
                ' The active worksheet's selection is set before and after SheetSalary is updated,
                ' so it ends on the reported cell either way.
                .Worksheets.ActiveWorksheet.SelectedCell = .Worksheets.ActiveWorksheet.Cells(Range)
                SheetSalary.SelectedCell = SheetSalary.Range(Range)
                .Worksheets.ActiveWorksheet.SelectedCell = .Worksheets.ActiveWorksheet.Cells(Range)
                SheetSalary.SelectedCell.FillColor = Color.Red

            End With
            SendKeys.Send("{DOWN}")
            SendKeys.Send("{UP}")
            SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Cells(Range)
            SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)

            Exit Sub
        End If
        ' A second spelling of the salary sheet label; the steps match the previous case.
        If LVErrorList.FocusedItem.SubItems(1).Text = "Salary Details New" Then
            SpreadsheetControl1.Focus()

            Range = LVErrorList.FocusedItem.SubItems(5).Text
            With SpreadsheetControl1.Document
                .Worksheets.ActiveWorksheet = .Worksheets("Salary Details New")
                .Worksheets.ActiveWorksheet.SelectedCell = .Worksheets.ActiveWorksheet.Cells(Range)
                SheetSalary.SelectedCell = SheetSalary.Range(Range)
                .Worksheets.ActiveWorksheet.SelectedCell = .Worksheets.ActiveWorksheet.Cells(Range)
                SheetSalary.SelectedCell.FillColor = Color.Red

            End With
            SendKeys.Send("{DOWN}")
            SendKeys.Send("{UP}")
            SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Cells(Range)
            SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)

            Exit Sub
        End If
        ' A third spelling of the salary sheet label; the steps match the previous cases.
        If LVErrorList.FocusedItem.SubItems(1).Text = "Salary Detail" Then
            SpreadsheetControl1.Focus()

            Range = LVErrorList.FocusedItem.SubItems(5).Text
            With SpreadsheetControl1.Document
                .Worksheets.ActiveWorksheet = .Worksheets("Salary Detail")
                .Worksheets.ActiveWorksheet.SelectedCell = .Worksheets.ActiveWorksheet.Cells(Range)
                SheetSalary.SelectedCell = SheetSalary.Range(Range)
                .Worksheets.ActiveWorksheet.SelectedCell = .Worksheets.ActiveWorksheet.Cells(Range)
                SheetSalary.SelectedCell.FillColor = Color.Red

            End With
            SendKeys.Send("{DOWN}")
            SendKeys.Send("{UP}")
            SpreadsheetControl1.ActiveWorksheet.SelectedCell = SpreadsheetControl1.ActiveWorksheet.Cells(Range)
            SpreadsheetControl1.ActiveWorksheet.ScrollTo(SpreadsheetControl1.ActiveWorksheet.SelectedCell)

            Exit Sub
        End If

    End Sub

    Private Sub SpreadsheetControl1_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles SpreadsheetControl1.Leave
        ' When focus leaves the control, any open cell editor is closed and its value is entered
        ' in default mode. This commits a pending edit before another control acts on the sheet.
        SpreadsheetControl1.CloseCellEditor(CellEditorEnterValueMode.Default)
    End Sub

    Private Sub FilterMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FilterMenuItem1.Click
        ' Applies the deductee filter through the shared DeducteeFilter routine.
        DeducteeFilter()
    End Sub
    Private Sub ClearFilterMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClearFilterMenuItem.Click
        ' The clear-search button, this menu item and the employee clear button all call
        ' ClearDeducteeFilter, so they reset the same filter.
        ClearDeducteeFilter()
    End Sub
    Private Sub BtnClearSearchEmp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnClearSearchEmp.Click
        ClearDeducteeFilter()
    End Sub
End Class
