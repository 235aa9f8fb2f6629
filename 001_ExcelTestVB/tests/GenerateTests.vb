Imports System.IO
Imports Xunit

Public Class GenerateTests

    ''' <summary>
    ''' The generate step behind the licence checks of Verify and Generatefile, as it runs after a
    ''' clean Verify answered Yes: the tables Verify fills, the deductor record, then GetTextdata.
    ''' Returns the records of the text file.
    ''' </summary>
    Private Shared Function Generate(ByVal h As FormHarness, ByVal ParamArray fills() As String) As String()()
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        Try
            ' The sheets' dates are dd/MM/yyyy: the program runs under the Indian locale (LANG=en_IN.UTF-8).
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
            ' The change flags are shared and start False in a new program.
            MdlMain.isChallanModify = False : MdlMain.isChallanAdd = False : MdlMain.isModify = False : MdlMain.isPANModify = False : MdlMain.isDeducteeAddition = False
            For Each fill As String In fills
                h.Invoke(fill)
            Next
            ' Generatefile reads the deductor record through getDeductorData24Q/2627Q (import job); the
            ' Deductor Details reader stands in, and for 27EQ the two fields the writers trim.
            If MdlMain.FormName = "27EQ" Then
                MdlMain.Deductor.Modify = "" : MdlMain.Deductor.LastTANNO = ""
            Else
                h.Invoke("getDeductorData27Q")
            End If
            MdlMain.savewhere = Path.Combine(h.Folder, "eTDS.txt")
            h.Invoke("GetTextdata")
            mdlregistrationcheck.sw_txt.Close()
            Return File.ReadAllLines(MdlMain.savewhere).Select(Function(l) l.Split("^"c)).ToArray()
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Function

    ''' <summary>Record types in file order, a batch header with its batch type ("BH:C5").</summary>
    Private Shared Function Kinds(ByVal records()() As String) As String
        Return String.Join(" ", records.Select(Function(f) f(1) & If(f(1) = "BH", ":" & f(5), "")))
    End Function

    Private Shared Sub SetRow(ByVal sheet As DevExpress.Spreadsheet.Worksheet, ByVal row As Integer, ByVal values() As Object)
        For c = 0 To values.Length - 1
            sheet.Cells(row, c).SetValue(values(c))
        Next
    End Sub

    <Fact>
    Public Sub Generate_26Q_Writes_PAN_Challan_And_Deductee_Corrections()
        Using h As New FormHarness("Sample26Q_Q2_2024-25.xlsm", "26Q")
            ' Challan 1: interest added. Challan 2: a deductee's PAN corrected, a deductee added.
            Dim ch = h.Sheet("Challan Details")
            ch.Cells(3, 5).SetValue(100) : ch.Cells(3, 8).SetValue(6300) : ch.Cells(3, 29).SetValue("Modify")
            Dim d = h.Sheet("Deductee Details")
            d.Cells(4, 2).SetValue("AFGPS4322L") : d.Cells(4, 27).SetValue("Modify")
            SetRow(d, 6, {"194JB", "2", "AHKPM1234Q", "", "MOHAN LAL", 50000, "20/08/2024", "N", 10, "N", 5000, 0, 0, 5000, "20/08/2024", 5000, "6390340", "00218", 2})
            d.Cells(6, 27).SetValue("Add")
            ' Generatefile sets this from the deductor sheet's consolidation flag (F14 TRUE).
            h.SetField("FlagConsolidate", True)

            Dim r = Generate(h, "FillDeductee26Q_Data", "CreateChallan26Q_Data")

            Assert.Equal("FH BH:C5 CD DD BH:C2 CD BH:C3 CD DD DD", Kinds(r))
            Assert.Equal(Enumerable.Range(1, 10).Select(Function(n) CStr(n)), r.Select(Function(f) f(0)))
            ' File header: correction file of the TAN with three batches and the consolidated file's hash.
            Assert.Equal({"NS1", "C", "1", "D", "DELS12345C", "3"}, {r(0)(2), r(0)(3), r(0)(5), r(0)(6), r(0)(7), r(0)(8)})
            Assert.Equal("00000000004567891234", r(0)(17))
            ' C5: challan 2 with the one deductee whose PAN changed.
            Assert.Equal({"1", "1"}, {r(1)(2), r(1)(3)})
            Assert.Equal({"2", "1", "00218"}, {r(2)(3), r(2)(4), r(2)(10)})
            Assert.Equal({"2", "1", "AFGPS4322L", "8000.00"}, {r(3)(3), r(3)(4), r(3)(9), r(3)(17)})
            ' C2: challan 1 (no deductee changed), its new interest and total; batch total 6300.
            Assert.Equal({"2", "1", "6300.00"}, {r(4)(2), r(4)(3), r(4)(46)})
            Assert.Equal({"1", "100.00", "6300.00", "6200.00", "07082024"}, {r(5)(3), r(5)(24), r(5)(26), r(5)(27), r(5)(17)})
            ' C3: challan 2 with two deductees; its totals as per deductees now include the added 5000.
            Assert.Equal({"3", "1", "23000.00"}, {r(6)(2), r(6)(3), r(6)(46)})
            Assert.Equal({"2", "2", "0", "23000.00", "28000.00", "28000.00", "28000.00"}, {r(7)(3), r(7)(4), r(7)(6), r(7)(26), r(7)(28), r(7)(29), r(7)(32)})
            ' The modified deductee: its last PAN is the one C5 already corrected.
            Assert.Equal({"1", "U", "AFGPS4322L", "AFGPS4322L", "8000.00"}, {r(8)(4), r(8)(5), r(8)(8), r(8)(9), r(8)(13)})
            ' The added deductee takes the record number after the challan's last one (2).
            Assert.Equal({"3", "A", "", "AHKPM1234Q", "MOHAN LAL", "5000.00", "50000.00", "20082024", "4JB"},
                         {r(9)(4), r(9)(5), r(9)(8), r(9)(9), r(9)(12), r(9)(13), r(9)(21), r(9)(22), r(9)(32)})
            Assert.Empty(h.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub Generate_24Q_Q4_Writes_PAN_Challan_Added_Challan_And_Salary_Batches()
        Using h As New FormHarness("Sample24Q_Q4_2024-25.xlsm", "24Q")
            Dim ch = h.Sheet("Challan Details")
            ch.Cells(3, 4).SetValue(150) : ch.Cells(3, 7).SetValue(13150) : ch.Cells(3, 29).SetValue("Modify")
            SetRow(ch, 5, {3, 2000, 0, 80, 0, 0, 0, 2080, "", "0510308", "07/03/2025", "N", "00118", "", "", "200"})
            ch.Cells(5, 29).SetValue("Add")
            Dim d = h.Sheet("Deductee Details")
            d.Cells(4, 3).SetValue("AMRPS7782L") : d.Cells(4, 21).SetValue("Pan Modify")
            SetRow(d, 6, {"5", "2", "", "CKLPR4455M", "RAVI KUMAR", "28/02/2025", 60000, 2000, 0, 80, 2080, 3, 2080, "28/02/2025", "07/03/2025"})
            d.Cells(6, 21).SetValue("Add")
            ' A new employee on the salary sheet, with an 80C deduction.
            Dim s = h.Sheet("SalaryDetailsNew")
            SetRow(s, 4, Enumerable.Range(0, 94).Select(Function(c) s.Cells(3, c).Value).ToArray())
            s.Cells(4, 0).SetValue(3) : s.Cells(4, 1).SetValue("CKLPR4455M") : s.Cells(4, 3).SetValue("RAVI KUMAR") : s.Cells(4, 27).SetValue(150000)
            s.Cells(4, 94).SetValue("Add")

            Dim r = Generate(h, "FillDeducteeDetails24Q_DT", "FillChallanDetails24Q_DT", "FillSalaryNewfromfy2018_DT", "FillSalarySection194P_DT")

            ' An added challan sends the added deductee in C9 (not C3); the salary record follows in C4.
            Assert.Equal("FH BH:C5 CD DD BH:C2 CD BH:C9 CD DD BH:C4 SD S16 C6A", Kinds(r))
            Assert.Equal("4", r(0)(8))
            Assert.Equal({"3", "1", "2080.00"}, {r(7)(3), r(7)(4), r(7)(26)})
            Assert.Equal("CKLPR4455M", r(8)(9))
            ' C4 batch header: one salary record; SD: one Chapter VI-A record.
            Assert.Equal({"4", "1"}, {r(9)(2), r(9)(48)})
            Assert.Equal({"A", "CKLPR4455M", "1"}, {r(10)(4), r(10)(6), r(10)(20)})
        End Using
    End Sub

    <Fact>
    Public Sub Generate_27Q_Sends_A_Modified_Challan_Whose_Deductees_Changed_In_C3()
        Using h As New FormHarness("Sample27Q_Q2_2024-25.xlsm", "27Q")
            h.Sheet("Challan Details").Cells(4, 5).SetValue(100) : h.Sheet("Challan Details").Cells(4, 29).SetValue("Modify")
            Dim d = h.Sheet("Deductee Details")
            d.Cells(2, 2).SetValue("AAACZ9999Q") : d.Cells(2, 27).SetValue("Pan Modify")
            SetRow(d, 6, Enumerable.Range(0, 56).Select(Function(c) d.Cells(5, c).Value).ToArray())
            d.Cells(6, 2).SetValue("AAACW1111R") : d.Cells(6, 4).SetValue("WEST CORP") : d.Cells(6, 22).SetValue("") : d.Cells(6, 23).SetValue("")
            d.Cells(6, 24).SetValue(0) : d.Cells(6, 25).SetValue(0) : d.Cells(6, 27).SetValue("Add")

            Dim r = Generate(h, "FillDeductee27Q_Data", "CreateChallan26Q_Data")

            Assert.Equal("FH BH:C5 CD DD BH:C3 CD DD", Kinds(r))
            ' The challan is sent with its update flag and new interest; no C2 batch.
            Assert.Equal({"2", "1", "1", "100.00"}, {r(5)(3), r(5)(4), r(5)(6), r(5)(24)})
            ' Nature of remittance and country go as their codes.
            Assert.Equal({"A", "AAACW1111R", "49", "265"}, {r(6)(5), r(6)(9), r(6)(35), r(6)(37)})
        End Using
    End Sub

    <Fact>
    Public Sub Generate_27EQ_Writes_PAN_Challan_And_Collectee_Corrections()
        Using h As New FormHarness("Sample27EQ_Q2_2024-25.xlsm", "27EQ")
            h.Sheet("Challan Details").Cells(3, 5).SetValue(100) : h.Sheet("Challan Details").Cells(3, 30).SetValue("Modify")
            Dim d = h.Sheet("Collectee Details")
            d.Cells(5, 2).SetValue("AACCV7789R") : d.Cells(5, 28).SetValue("Modify")
            SetRow(d, 6, Enumerable.Range(0, 56).Select(Function(c) d.Cells(5, c).Value).ToArray())
            d.Cells(6, 2).SetValue("AAFCK3333P") : d.Cells(6, 4).SetValue("KAPOOR SCRAP") : d.Cells(6, 24).SetValue("") : d.Cells(6, 28).SetValue("Add")

            Dim r = Generate(h, "FillDeductee27EQ_Data", "CreateChallan26Q_Data")

            Assert.Equal("FH BH:C5 CD DD BH:C2 CD BH:C3 CD DD DD", Kinds(r))
            Assert.Equal({"U", "A"}, {r(8)(5), r(9)(5)})
        End Using
    End Sub

    <Fact>
    Public Sub Changed_Nil_Deduction_Row_Without_Challan_Goes_Under_One_Nil_Challan()
        Using h As New FormHarness("Sample26Q_Q2_2024-25.xlsm", "26Q")
            Dim d = h.Sheet("Deductee Details")
            SetRow(d, 6, {"194JB", "2", "AHKPM1234Q", "", "MOHAN LAL", 50000, "20/08/2024", "N", 0, "N", 0, 0, 0, 0, "20/08/2024", 0, "", "", "", "B", "CERT123456"})
            d.Cells(6, 27).SetValue("Add")

            Dim r = Generate(h, "FillDeductee26Q_Data", "CreateChallan26Q_Data")

            Assert.Equal("FH BH:C3 CD DD", Kinds(r))
            ' One nil challan (no deposit) holding the one deductee.
            Assert.Equal({"1", "1", "Y", "B"}, {r(1)(3), r(2)(4), r(2)(5), r(3)(29)})
        End Using
    End Sub

    <Fact>
    Public Sub Generate_Text_File_Menu_Starts_Verify_Which_Stops_At_The_Licence()
        Using h As New FormHarness("Sample26Q_Q2_2024-25.xlsm", "26Q")
            h.Form.GenerateTextFileToolStripMenuItem.PerformClick()
            FormHarness.Pump(300)
            Assert.Contains("You are not authorised to generate your file", h.Messages)
        End Using
    End Sub

End Class
