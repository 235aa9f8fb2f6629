Imports Xunit
Imports DevExpress.Spreadsheet

Public Class OpenWorkbookTests

    <Fact>
    Public Sub Start_On_24Q_Workbook_Shows_Deductor_And_Fills_Pickers()
        Using h As New FormHarness("Sample24Q_Q4_2024-25.xlsm", "24Q")
            Assert.Contains("SHAKTI TOOLS PRIVATE LIMITED - 2024-2025 - 24Q - Q4", h.Form.Text)
            Assert.Equal("Deductor Details", h.Book.Worksheets.ActiveWorksheet.Name)
            Assert.Equal("2024", MdlMain.AccYear)
            Assert.Equal(2, h.Form.cboChallanNo.Items.Count)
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
        Using h As New FormHarness("Sample26Q_Q2_2024-25.xlsm", "26Q")
            Assert.Contains("26Q - Q2", h.Form.Text)
            Assert.Equal("2024", MdlMain.AccYear)
            Assert.Equal("Deductee Details", MdlMain.sheet.Name)
            Assert.Equal(2, h.Form.cboChallanNo.Items.Count)
            Assert.Empty(h.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub Switching_Sheets_Sets_Edit_Menu_For_The_Sheet()
        Using h As New FormHarness("Sample24Q_Q4_2024-25.xlsm", "24Q")
            h.ActivateSheet("Challan Details")
            Assert.Equal("Modify Challan", h.Form.ModifyEditMenuItem.Text)
            ' A company deductor (type K) cannot add challans.
            Assert.False(h.Form.AddEditMenuItem.Available)
            h.ActivateSheet("Deductee Details")
            Assert.Equal("Add Deductee", h.Form.AddEditMenuItem.Text)
            Assert.True(h.Form.AddEditMenuItem.Available)
            Assert.Equal("Mark Deductee Amt as Zero", h.Form.MarkDeducteeAndDeleteaddSalaryMenuItem.Text)
            h.ActivateSheet("SalaryDetailsNew")
            Assert.Equal("Add Salary Details", h.Form.AddEditMenuItem.Text)
            Assert.Equal("Delete and Add", h.Form.MarkDeducteeAndDeleteaddSalaryMenuItem.Text)
            Assert.Empty(h.Messages)
        End Using
    End Sub

End Class
