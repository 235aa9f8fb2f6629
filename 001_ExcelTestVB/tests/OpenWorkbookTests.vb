Imports System.IO
Imports System.Drawing
Imports Xunit
Imports DevExpress.Spreadsheet

''' <summary>
''' Starts the program on filled sample workbooks from tests/Data, with no statement, and checks the
''' state the load leaves behind.
''' </summary>
Public Class OpenWorkbookTests

    <Fact>
    Public Sub Start_On_24Q_Workbook_Shows_Deductor_And_Fills_Pickers()
        ' A bare file name, so the harness copies it from tests/Data.
        Using h As New FormHarness("Sample24Q_Q4_2024-25.xlsm", "24Q")
            Assert.Contains("SHAKTI TOOLS PRIVATE LIMITED - 2024-2025 - 24Q - Q4", h.Form.Text)
            Assert.Equal("Deductor Details", h.Book.Worksheets.ActiveWorksheet.Name)
            ' AccYear holds the first year of the 2024-25 financial year.
            Assert.Equal("2024", MdlMain.AccYear)
            Assert.Equal(2, h.Form.cboChallanNo.Items.Count)
            ' Only presence is checked here, since the count depends on the sample rows.
            Assert.True(h.Form.cboDeductee.Items.Count > 0)
            Assert.True(h.Form.cboEmployee.Items.Count > 0)
            ' FY 2024-25 Q4: the new salary sheet is shown, the older layouts are hidden.
            Assert.True(h.Sheet("SalaryDetailsNew").Visible)
            Assert.False(h.Sheet("Salary Detail").Visible)
            Assert.Empty(h.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub Start_On_26Q_Workbook_Prepares_Deductee_Sheet()
        ' Starts on a second-quarter 26Q sample; the caption carries the form and quarter.
        Using h As New FormHarness("Sample26Q_Q2_2024-25.xlsm", "26Q")
            Assert.Contains("26Q - Q2", h.Form.Text)
            Assert.Equal("2024", MdlMain.AccYear)
            ' After loading a 26Q workbook, the module's current sheet points at the deductee
            ' sheet.
            Assert.Equal("Deductee Details", MdlMain.sheet.Name)
            Assert.Equal(2, h.Form.cboChallanNo.Items.Count)
            Assert.Empty(h.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub Switching_Sheets_Sets_Edit_Menu_For_The_Sheet()
        Using h As New FormHarness("Sample24Q_Q4_2024-25.xlsm", "24Q")
            ' The harness sets the active sheet and then calls the form's ActiveSheetChanged
            ' handler directly, because that handler is what rewrites the Edit menu.
            h.ActivateSheet("Challan Details")
            Assert.Equal("Modify Challan", h.Form.ModifyEditMenuItem.Text)
            ' A company deductor (type K) cannot add challans.
            Assert.False(h.Form.AddEditMenuItem.Available)
            h.ActivateSheet("Deductee Details")
            Assert.Equal("Add Deductee", h.Form.AddEditMenuItem.Text)
            Assert.True(h.Form.AddEditMenuItem.Available)
            ' The same menu item is relabelled per sheet: here it marks deductee amounts, and on
            ' the salary sheet it becomes "Delete and Add".
            Assert.Equal("Mark Deductee Amt as Zero", h.Form.MarkDeducteeAndDeleteaddSalaryMenuItem.Text)
            h.ActivateSheet("SalaryDetailsNew")
            Assert.Equal("Add Salary Details", h.Form.AddEditMenuItem.Text)
            Assert.Equal("Delete and Add", h.Form.MarkDeducteeAndDeleteaddSalaryMenuItem.Text)
            Assert.Empty(h.Messages)
        End Using
    End Sub

    ''' <summary>
    ''' A 24Q third quarter has no salary rows, so the employee picker stays empty; the load still fills
    ''' the other pickers and opens on the deductor sheet locked and coloured as a fourth quarter does.
    ''' </summary>
    <Fact>
    Public Sub Start_On_24Q_Q3_Return_Locks_And_Colours_Deductor_Sheet()
        ' A blank 24Q workbook filled by importing a third-quarter statement, so the Q3 layout
        ' comes from the import.
        Using h As New FormHarness(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Workbooks", "Revise24Q.xlsm"), "24Q", "Import_24Q_Q3.tds")
            Assert.Contains("24Q - Q3", h.Form.Text)
            Assert.Empty(h.Form.cboEmployee.Items)
            ' The challan picker has its first entry selected after the load.
            Assert.Equal(0, h.Form.cboChallanNo.SelectedIndex)
            Assert.Equal("Deductor Details", h.Book.Worksheets.ActiveWorksheet.Name)
            Dim d = h.Sheet("Deductor Details")
            Assert.True(d.IsProtected)
            ' The sheet is protected with B2 locked, while B16 stays editable and yellow (as does
            ' C15), marking the cells the user may fill.
            Assert.True(d.Range("B2").Protection.Locked)
            Assert.False(d.Range("B16").Protection.Locked)
            Assert.Equal(Color.Yellow.ToArgb(), d.Range("B16").FillColor.ToArgb())
            Assert.Equal(Color.Yellow.ToArgb(), d.Range("C15").FillColor.ToArgb())
        End Using
    End Sub

End Class
