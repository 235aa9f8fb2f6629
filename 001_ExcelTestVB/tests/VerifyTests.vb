Imports Xunit
Imports System.IO
Imports System.Drawing
Imports System.Globalization
Imports System.Threading
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet

''' <summary>
''' Verify data. A user's Verify stops at the licence check; behind it, VerifyData_Brasatia_ETDS is
''' called as BtnVerify_Click calls it, on sample returns whose rows are marked "Modify" (the checks
''' look at the rows marked for change). The checks read dates day first (CDate), as on the Indian
''' systems the program is made for, so these tests run in en-IN.
''' </summary>
Public Class VerifyTests
    Implements IDisposable

    Private ReadOnly savedCulture As CultureInfo = Thread.CurrentThread.CurrentCulture

    Public Sub New()
        Thread.CurrentThread.CurrentCulture = New CultureInfo("en-IN")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Thread.CurrentThread.CurrentCulture = savedCulture
    End Sub

    ''' <summary>Sets the type of change of the sample's four deductee rows, its two challans and (24Q) its salary rows.</summary>
    Private Shared Sub Mark(h As FormHarness, form As String, deducteeSheet As String, marker As Integer, modify As String)
        For r = 2 To 5
            h.Sheet(deducteeSheet).Cells(r, marker).SetValue(modify)
        Next
        For r = 3 To 4
            h.Sheet("Challan Details").Cells(r, If(form = "27EQ", 30, 29)).SetValue(modify)
        Next
        If form = "24Q" Then
            For r = 2 To 3
                h.Sheet("SalaryDetailsNew").Cells(r, 94).SetValue(If(modify = "", "", "Add"))
            Next
        End If
    End Sub

    Private Shared Function Errors(h As FormHarness) As List(Of String)
        Return h.Form.LVErrorList.Items.Cast(Of ListViewItem)().
            Select(Function(i) i.SubItems(1).Text & "!" & i.SubItems(5).Text & "=" & i.SubItems(4).Text).ToList()
    End Function

    Private Shared Function RedCells(ws As Worksheet, firstRow As Integer, lastRow As Integer, lastCol As Integer) As List(Of String)
        Dim red As New List(Of String)
        For r = firstRow To lastRow
            For c = 0 To lastCol
                If ws.Cells(r, c).FillColor.ToArgb() = Color.Red.ToArgb() Then red.Add(ws.Cells(r, c).GetReferenceA1())
            Next
        Next
        Return red
    End Function

    Private Shared Function IsRed(ws As Worksheet, cell As String) As Boolean
        Return ws.Range(cell).FillColor.ToArgb() = Color.Red.ToArgb()
    End Function

    <Fact>
    Public Sub Verify_Stops_At_Licence_Message()
        Using h As New FormHarness("Sample26Q_Q2_2024-25.xlsm", "26Q")
            Mark(h, "26Q", "Deductee Details", 27, "Modify")
            h.Sheet("Deductee Details").Range("C3").SetValue("ABCDE1234")
            h.Form.BtnVerifyData.PerformClick()
            FormHarness.Pump(100)
            Assert.Equal({"You are not authorised to generate your file"}, h.Messages)
            Assert.Empty(h.Form.LVErrorList.Items)
            Assert.False(h.Form.pnlErrorList.Visible)
            Assert.False(IsRed(h.Sheet("Deductee Details"), "C3"))
        End Using
    End Sub

    <Theory>
    <InlineData("24Q", "Sample24Q_Q4_2024-25.xlsm", "Deductee Details", 21)>
    <InlineData("26Q", "Sample26Q_Q2_2024-25.xlsm", "Deductee Details", 27)>
    <InlineData("26Q", "Sample26Q_Q2_2026-27.xlsm", "New Deductee Details", 29)>
    <InlineData("27Q", "Sample27Q_Q2_2024-25.xlsm", "Deductee Details", 27)>
    <InlineData("27EQ", "Sample27EQ_Q2_2024-25.xlsm", "Collectee Details", 28)>
    Public Sub Clean_Return_Gives_No_Error_And_Each_Run_Reads_Its_Own_Changes(form As String, file As String, deducteeSheet As String, marker As Integer)
        Using h As New FormHarness(file, form)
            Mark(h, form, deducteeSheet, marker, "Modify")
            h.Invoke("VerifyData_Brasatia_ETDS")
            Assert.Empty(Errors(h))
            Assert.Empty(RedCells(h.Sheet(deducteeSheet), 2, 5, 60))
            Assert.Empty(RedCells(h.Sheet("Challan Details"), 3, 4, 50))
            Assert.Empty(RedCells(MdlMain.sheetDeductor, 0, 39, 3))
            ' The deductor's total amount (B34) is the sum of the checked rows' total tax deducted.
            If form = "26Q" OrElse form = "27Q" Then
                Dim totalCol = If(deducteeSheet = "New Deductee Details", 15, 13)
                Assert.Equal(Enumerable.Range(2, 4).Sum(Function(r) Val(h.Sheet(deducteeSheet).Cells(r, totalCol).DisplayText)), Val(MdlMain.sheetDeductor.Cells(33, 1).DisplayText))
            End If
            Assert.True(MdlMain.isModify AndAlso MdlMain.isChallanModify AndAlso (form <> "24Q" OrElse MdlMain.isSalaryC4))
            ' Unmarked again: the next verify finds no change (BtnVerify_Click then asks for one).
            Mark(h, form, deducteeSheet, marker, "")
            h.Invoke("VerifyData_Brasatia_ETDS")
            Assert.False(MdlMain.isModify OrElse MdlMain.isChallanModify OrElse MdlMain.isSalaryC4)
            Assert.Empty(h.Messages)
        End Using
    End Sub

    ''' <summary>
    ''' Row 3 gets a bad PAN, row 4 a bad date, row 5 a rate below its section's minimum (26Q: a
    ''' deductee without PAN, below the 20 % such rows need, row 4 also 194H at 1 %, below its 2 %, and
    ''' row 6 a section not yet in force; 27EQ: also a government collector without AIN;
    ''' 24Q rows have no section or rate: its salary row gets a standard deduction above the 16(ia)
    ''' limit; 27Q: row 5 also a deductee without PAN whose address and e-mail are blank
    ''' though its interest payment needs them),
    ''' row 6 a new tax amount, so challan 2 no longer matches its deductees. Each error is listed
    ''' with its sheet and cell; double-clicking it activates that sheet and selects the cell, red.
    ''' (On 24Q and 27Q the checks paint a marked deductee row yellow after checking it, so its red
    ''' shows on the double-click.)
    ''' </summary>
    <Theory>
    <InlineData("24Q", "Sample24Q_Q4_2024-25.xlsm", "Deductee Details", 21, "D3=ABCDE1234;N4=30/02/2025;SalaryDetailsNew!U3=100000;H6=3000",
        "Deductee Details!D3=Invalid PAN;Deductee Details!N4=Invalid Date of Deduction;SalaryDetailsNew!U3=Invalid Standard deduction;Challan Details!W5=Invalid Total Tax Deducted as per Deductee Details;Challan Details!X5=Invalid Total Tax Deposited as per Deductee Details")>
    <InlineData("26Q", "Sample26Q_Q2_2024-25.xlsm", "Deductee Details", 27, "C3=ABCDE1234;O4=15/06/2024;A4=194H;C5=PANNOTAVBL;D5=SEEMA01;I5=10;A6=194T;K6=14000",
        "Deductee Details!A6=Invalid Section. Applicable w.e.f - 01/04/2025 Onward;Deductee Details!C3=Invalid PAN;Deductee Details!O4=Invalid Date on which tax deducted;Deductee Details!T4=Invalid Reason for Lower / Higher Deduction;Deductee Details!I5=Invalid Rate;Challan Details!X5=Invalid Total Tax Deducted as per Deductee Details;Challan Details!Y5=Invalid Total Tax Deposited as per Deductee Details")>
    <InlineData("27Q", "Sample27Q_Q2_2024-25.xlsm", "Deductee Details", 27, "C3=ABCDE1234;O4=15/06/2024;A5=194E;I5=10;C5=PANNOTAVBL;AD5=;AE5=;AF5=;AG5=;AH5=;AI5=;K6=29000",
        "Deductee Details!C3=Invalid PAN;Deductee Details!O4=Invalid Date on which tax deducted;Deductee Details!T5=Invalid Reason for Lower / Higher Deduction;Deductee Details!AC5=Invalid ReasonForNonDeduction;Deductee Details!AD5=Invalid ReasonForNonDeduction;Deductee Details!AE5=Invalid ReasonForNonDeduction;Deductee Details!AF5=Invalid ReasonForNonDeduction;Deductee Details!AG5=Invalid ReasonForNonDeduction;Deductee Details!AH5=Invalid ReasonForNonDeduction;Deductee Details!AI5=Invalid Nature of remittance;Deductee Details!D5=Invalid PAN Ref;Challan Details!X5=Invalid Total Tax Deducted as per Deductee Details;Challan Details!Y5=Invalid Total Tax Deposited as per Deductee Details")>
    <InlineData("27EQ", "Sample27EQ_Q2_2024-25.xlsm", "Collectee Details", 28, "C3=ABCDE1234;P4=15/06/2024;J5=0.5;L6=11000;Collector Details!B16=A",
        "Collectee Details!C3=Invalid PAN;Collectee Details!P4=Invalid Date on which tax deducted;Collectee Details!U5=Invalid Reason for Lower / Higher Deduction;Challan Details!X5=Invalid Total Tax Deducted as per Deductee Details;Collector Details!B53=Invalid AIN Number.")>
    Public Sub Bad_Values_Are_Listed_Coloured_And_Reached_By_Double_Click(form As String, file As String, deducteeSheet As String, marker As Integer, edits As String, expected As String)
        Using h As New FormHarness(file, form)
            Mark(h, form, deducteeSheet, marker, "Modify")
            For Each edit In edits.Split(";"c)
                Dim target = edit.Split("="c)(0), value = edit.Split("="c)(1)
                Dim ws = If(target.Contains("!"), h.Sheet(target.Split("!"c)(0)), h.Sheet(deducteeSheet))
                Dim d As Date, n As Double
                If Date.TryParseExact(value, "dd/MM/yyyy", CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then
                    ws.Range(target.Split("!"c).Last()).SetValue(d)
                ElseIf Double.TryParse(value, NumberStyles.Any, CultureInfo.InvariantCulture, n) Then
                    ws.Range(target.Split("!"c).Last()).SetValue(n)
                Else
                    ws.Range(target.Split("!"c).Last()).SetValue(value)
                End If
            Next
            h.Invoke("VerifyData_Brasatia_ETDS")

            Dim listed = Errors(h)
            Assert.Equal(expected.Split(";"c).OrderBy(Function(e) e), listed.OrderBy(Function(e) e))
            ' The challan check colours the total it finds wrong.
            Assert.True(IsRed(h.Sheet("Challan Details"), "X5"))

            For Each item As ListViewItem In h.Form.LVErrorList.Items
                Dim sheetName = item.SubItems(1).Text, cell = item.SubItems(5).Text
                h.Form.LVErrorList.FocusedItem = item
                h.Invoke("LVErrorList_DoubleClick", h.Form.LVErrorList, EventArgs.Empty)
                FormHarness.Pump(50)
                Dim active = h.Book.Worksheets.ActiveWorksheet
                Assert.Equal(sheetName, active.Name)
                Assert.Equal(cell, active.SelectedCell.GetReferenceA1())
                Assert.True(IsRed(active, cell))
            Next
        End Using
    End Sub

    ''' <summary>
    ''' A 27EQ return of FY 2026-27 (the sample's year and its first two collectees moved to the new
    ''' collectee sheet, with collection codes B and O): the verify writes the Income-tax Act, 2025
    ''' section and code of each row, the code the one GetPartySection reads back as the collection code.
    ''' The rows' totals are the new sheet's TCS + surcharge + cess (N + O + P into Q), so the challan
    ''' matches and no surcharge is touched.
    ''' </summary>
    <Fact>
    Public Sub FY2026_27EQ_Gets_New_Act_Section_And_Code_Of_Collection_Code()
        Dim book = Path.Combine(Path.GetTempPath(), "Return27EQ_Q2_2026-27-" & Guid.NewGuid().ToString("N") & ".xlsm")
        Using c As New SpreadsheetControl()
            c.Document.LoadDocument(Path.Combine(FormHarness.DataDir, "Sample27EQ_Q2_2024-25.xlsm"), DocumentFormat.Xlsm)
            c.Document.Worksheets("Collector Details").Range("B30").SetValue("2026-2027")
            Dim n = c.Document.Worksheets("New Collectee Details")
            n.Range("D3:BC4").CopyFrom(c.Document.Worksheets("Collectee Details").Range("B3:BA4"), PasteSpecial.Values)
            n.Range("A3").SetValue("B")
            n.Range("A4").SetValue("O")
            n.Range("AE3:AE4").SetValue("Modify")
            ' In the FY 2026 quarter, under challan 1 (challan 2, left without collectees, goes), book entry "C".
            n.Range("J3:J4").SetValue(New Date(2026, 7, 15)) : n.Range("R3:R4").SetValue(New Date(2026, 7, 15))
            c.Document.Worksheets("Challan Details").Range("A5:AX5").Clear()
            c.Document.Worksheets("Challan Details").Range("M4").SetValue("C")
            c.Document.SaveDocument(book, DocumentFormat.Xlsm)
        End Using
        Try
            Using h As New FormHarness(book, "27EQ")
                h.Invoke("VerifyData_Brasatia_ETDS")
                Dim n = h.Sheet("New Collectee Details")
                Assert.Equal({"394(1) [Table: Sl. No. 3]", "1072", "394(1) [Table Sl.No. 8.D(a)]", "1088"},
                             {n.Range("B3").DisplayText, n.Range("C3").DisplayText, n.Range("B4").DisplayText, n.Range("C4").DisplayText})
                Assert.Equal({"B", "O"}, {h.Invoke("GetPartySection", "1072"), h.Invoke("GetPartySection", "1088")})
                Assert.Empty(Errors(h))
                Assert.Equal({"0.00", "2000.00"}, {n.Range("O4").DisplayText, n.Range("Q4").DisplayText})
            End Using
        Finally
            File.Delete(book)
        End Try
    End Sub

    ''' <summary>
    ''' A row whose payment date is blank (27Q: under section 194N, whose rules read that date) is
    ''' listed for its date, and the verify goes on to the next rows: row 5's bad PAN is listed too,
    ''' and no error box ends the run.
    ''' </summary>
    <Theory>
    <InlineData("26Q", "Sample26Q_Q2_2024-25.xlsm", "Deductee Details", 27, "G4", "")>
    <InlineData("27Q", "Sample27Q_Q2_2024-25.xlsm", "Deductee Details", 27, "G4", "194N")>
    <InlineData("27EQ", "Sample27EQ_Q2_2024-25.xlsm", "Collectee Details", 28, "H4", "")>
    Public Sub Blank_Payment_Date_Is_Listed_And_The_Run_Goes_On(form As String, file As String, deducteeSheet As String, marker As Integer, dateCell As String, section As String)
        Using h As New FormHarness(file, form)
            Mark(h, form, deducteeSheet, marker, "Modify")
            Dim ws = h.Sheet(deducteeSheet)
            ws.Range(dateCell).SetValue("")
            If section <> "" Then ws.Range("A4").SetValue(section)
            ws.Range("C5").SetValue("ABCDE1234")
            h.Invoke("VerifyData_Brasatia_ETDS")
            Assert.Empty(h.Messages)
            Dim listed = Errors(h)
            Assert.Contains(deducteeSheet & "!" & dateCell & "=Invalid Date on which amount paid / credited", listed)
            Assert.Contains(deducteeSheet & "!C5=Invalid PAN", listed)
            Assert.DoesNotContain(deducteeSheet & "!A4=Invalid Section.", listed)
        End Using
    End Sub

    ''' <summary>
    ''' 26Q: a row's tax deducted (N) is recomputed as TDS + surcharge + cess; the deductor's total
    ''' tax deducted (B34) adds the recomputed amounts, 14000 for row 6 instead of the 15000 typed.
    ''' </summary>
    <Fact>
    Public Sub Deductor_Total_Adds_The_Recomputed_Tax()
        Using h As New FormHarness("Sample26Q_Q2_2024-25.xlsm", "26Q")
            Mark(h, "26Q", "Deductee Details", 27, "Modify")
            Dim total = Enumerable.Range(2, 4).Sum(Function(r) Val(h.Sheet("Deductee Details").Cells(r, 13).DisplayText))
            h.Sheet("Deductee Details").Range("K6").SetValue(14000)
            h.Invoke("VerifyData_Brasatia_ETDS")
            Assert.Equal(14000, Val(h.Sheet("Deductee Details").Range("N6").DisplayText))
            Assert.Equal(total - 1000, Val(MdlMain.sheetDeductor.Range("B34").DisplayText))
        End Using
    End Sub

    ''' <summary>
    ''' 24Q Q4 salary rows: a PAN of the wrong length is listed and marks the row's "tax deducted at
    ''' higher rate" column (BK) Y, and a landlord PAN past the two landlords declared is listed.
    ''' </summary>
    <Fact>
    Public Sub Salary_Bad_PAN_Marks_Higher_Rate_And_PAN_Past_The_Landlord_Count_Is_Listed()
        Using h As New FormHarness("Sample24Q_Q4_2024-25.xlsm", "24Q")
            Mark(h, "24Q", "Deductee Details", 21, "Modify")
            Dim s = h.Sheet("SalaryDetailsNew")
            Dim shortfall = s.Range("BJ3").DisplayText
            s.Range("B3").SetValue("ABCDE123")
            s.Range("BL3").SetValue("Y") : s.Range("BM3").SetValue(2)
            s.Range("BN3").SetValue("AAAPL1234C") : s.Range("BO3").SetValue("A")
            s.Range("BP3").SetValue("AAAPL5678D") : s.Range("BQ3").SetValue("B")
            s.Range("BR3").SetValue("AAAPL9012E")
            h.Invoke("VerifyData_Brasatia_ETDS")
            Dim listed = Errors(h)
            Assert.Contains("SalaryDetailsNew!B3=Invalid PAN", listed)
            Assert.Equal({"Y", shortfall}, {s.Range("BK3").DisplayText, s.Range("BJ3").DisplayText})
            Assert.Contains("SalaryDetailsNew!BR3=Invalid  PAN of Landlord 3", listed)
        End Using
    End Sub

    ''' <summary>
    ''' 24Q Q4 194P row, on a workbook of nine sheets (fewer skip the 194P check): a blank net tax
    ''' payable (BP) gets tax payable less relief (BN - BO), the 80CCD(2) amounts of the 194P table
    ''' stay 0 (the sheet has no such columns), and a financial year too short to read is listed
    ''' rather than ending the check silently.
    ''' </summary>
    <Fact>
    Public Sub Section194P_Blank_Net_Tax_Is_Computed_And_A_Short_Year_Is_Listed()
        Dim book = Path.Combine(Path.GetTempPath(), "Return24Q_194P-" & Guid.NewGuid().ToString("N") & ".xlsm")
        ' The sample has seven sheets; two empty ones are added through ClosedXML (the stub's store).
        Dim x = Activator.CreateInstance(Type.GetType("ClosedXML.Excel.XLWorkbook, ClosedXML"), Path.Combine(FormHarness.DataDir, "Sample24Q_Q4_2024-25.xlsm"))
        x.AddWorksheet("Sheet8") : x.AddWorksheet("Sheet9") : x.SaveAs(book) : x.Dispose()
        Try
            Using h As New FormHarness(book, "24Q")
                Dim p = h.Sheet("Section 194P Details")
                p.Range("A3").SetValue(1) : p.Range("B3").SetValue("ABCPS1234K") : p.Range("C3").SetValue("RAM LAL") : p.Range("D3").SetValue("S") : p.Range("E3").SetValue("NO")
                p.Range("F3").SetValue(600000) : p.Range("X3").SetValue(50000) : p.Range("BJ3").SetValue(20000) : p.Range("BO3").SetValue(5000)
                h.Invoke("VerifyData_Brasatia_ETDS")
                Assert.Equal(15000.0, Val(p.Range("BP3").DisplayText))
                h.Invoke("FillSalarySection194P_DT")
                Dim row = CType(h.GetField("DT_SalarySection194P"), System.Data.DataTable).Rows(0)
                Assert.Equal({50000D, 0D}, {CDec(row("Deduction80CCD_IB")), CDec(row("Deduction80CCD_2"))})
                h.Sheet("Deductor Details").Range("B31").SetValue("24")
                h.Form.LVErrorList.Items.Clear()
                h.Invoke("verifySection194P_Details")
                Assert.Contains(Errors(h), Function(e) e.StartsWith("Section 194P Details!"))
            End Using
        Finally
            File.Delete(book)
        End Try
    End Sub

End Class
