Imports System.IO
Imports Xunit
Imports DevExpress.Spreadsheet

''' <summary>The program started on a blank return workbook with a consolidated statement (tests/Data/Import_*.tds).</summary>
Public Class ImportTests

    ''' <summary>
    ''' Builds the path of a blank workbook shipped beside the tests, e.g. Blank("24Q") gives
    ''' &lt;base&gt;\Workbooks\Revise24Q.xlsm. The path is rooted, so FormHarness copies that file
    ''' instead of looking in tests/Data.
    ''' </summary>
    Private Shared Function Blank(ByVal form As String) As String
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Workbooks", "Revise" & form & ".xlsm")
    End Function

    ''' <summary>
    ''' Reads a cell by 0-based row and column, e.g. T(d, 29, 1) is B30. DisplayText returns the
    ''' text as shown, so dates compare in dd/MM/yyyy form; numbers are passed through Val so
    ''' "14040" and "14040.00" both pass.
    ''' </summary>
    Private Shared Function T(ByVal ws As Worksheet, ByVal r As Integer, ByVal c As Integer) As String
        Return ws.Cells(r, c).DisplayText
    End Function

    ''' <summary>
    ''' The statement goes in as the consolidated file, so the import runs inside the harness
    ''' constructor's Timer1 load. Every message box has already been answered and recorded before
    ''' the first assertion.
    ''' </summary>
    <Fact>
    Public Sub Import_24Q_Q4_Fills_Deductor_Challans_Deductees_And_Salary()
        Using h As New FormHarness(Blank("24Q"), "24Q", "Import_24Q_Q4.tds")
            ' Comparing the whole array also proves that no other box, such as an error, came
            ' before or after the success message.
            Assert.Equal({"File Imported Successfully"}, h.Messages.ToArray())
            Assert.Contains("SHAKTI TOOLS PRIVATE LIMITED - 2024-2025 - 24Q - Q4", h.Form.Text)
            Dim d = h.Sheet("Deductor Details")
            Assert.Equal("DELS12345C", T(d, 0, 1))
            Assert.Equal("DELHI", T(d, 9, 1))
            Assert.Equal("31/03/2025", T(d, 29, 1))
            Assert.Equal("TRUE", T(d, 19, 4))
            Assert.Equal("92B", T(d, 15, 11))
            Dim c = h.Sheet("Challan Details")
            Assert.Equal("2", T(c, 4, 0))
            Assert.Equal(14040.0, Val(T(c, 4, 7)))
            Assert.Equal("07/03/2025", T(c, 4, 10))
            Assert.Equal("00093", T(c, 4, 12))
            ' Last values the verify and generate code compare against.
            Assert.Equal(14040.0, Val(T(c, 4, 24)))
            Assert.Equal("00093", T(c, 4, 27))
            Assert.Equal("Matched", T(c, 3, 31))
            Dim e = h.Sheet("Deductee Details")
            Assert.Equal("MANOJ KUMAR", T(e, 6, 4))
            Assert.Equal("28/02/2025", T(e, 6, 5))
            Assert.Equal(60000.0, Val(T(e, 6, 6)))
            Assert.Equal(1040.0, Val(T(e, 6, 10)))
            Assert.Equal("2", T(e, 6, 11))
            Assert.Equal("07/03/2025", T(e, 6, 14))
            Assert.Equal("CKLPM2231D", T(e, 6, 18))
            ' The row below the only imported deductee must stay empty, so the import wrote no
            ' extra rows.
            Assert.Equal("", T(e, 7, 4))
            Dim s = h.Sheet("SalaryDetailsNew")
            Assert.Equal("BQNPG5562H", T(s, 3, 1))
            Assert.Equal(900000.0, Val(T(s, 3, 7)))
            Assert.Equal(75000.0, Val(T(s, 3, 20)))
            Assert.Equal(30000.0, Val(T(s, 3, 35)))
            ' Record number where FillSalaryNewfromfy2018_DT reads it, the type-of-change column left free.
            Assert.Equal("2", T(s, 3, 96))
            Assert.Equal("", T(s, 3, 94))
            ' The pickers are filled from the sheets after the import: two challans and two
            ' employees here.
            Assert.Equal(2, h.Form.cboChallanNo.Items.Count)
            Assert.Equal(2, h.Form.cboEmployee.Items.Count)

            ' Generate reads the deductor back from the sheet.
            MdlMain.SaveConsilidat = ""
            ' The routine is Private, so the harness finds it by name and argument count through
            ' reflection and calls it with no arguments.
            h.Invoke("getDeductorData24Q")
            ' The year reads back in compact form ("202425"), although the sheet shows it as
            ' "2024-2025".
            Assert.Equal("202425", MdlMain.Deductor.FinancialYear)
            Assert.Equal("Q4", MdlMain.Deductor.Period)
            Assert.Equal("2", MdlMain.Deductor.ExptChallanNo)
            Assert.Equal("00000000004567891234", h.Form.GetHashValueConsolidated)
            Assert.EndsWith("Import_24Q_Q4.tds", MdlMain.SaveConsilidat)
        End Using
    End Sub

    <Fact>
    Public Sub Import_26Q_Turns_Section_Codes_Into_Sections()
        ' Same path as the 24Q test: a blank 26Q workbook, with its statement imported during the
        ' harness start.
        Using h As New FormHarness(Blank("26Q"), "26Q", "Import_26Q.tds")
            Assert.Equal({"File Imported Successfully"}, h.Messages.ToArray())
            Dim d = h.Sheet("Deductor Details")
            Assert.Equal("2024-2025", T(d, 29, 1))
            Assert.Equal("30/09/2024", T(d, 30, 1))
            Assert.Equal("TRUE", T(d, 13, 5))
            Dim c = h.Sheet("Challan Details")
            ' Challan rows show the section as a name (194C, 194JB), not as the code stored in the
            ' statement.
            Assert.Equal("194C", T(c, 3, 1))
            Assert.Equal("194JB", T(c, 4, 1))
            Assert.Equal("6390340", T(c, 4, 10))
            Dim e = h.Sheet("Deductee Details")
            Assert.Equal("194C", T(e, 3, 0))
            Assert.Equal("194A", T(e, 6, 0))
            ' The deductee's section code is shown with its leading zero, so it is compared as
            ' text.
            Assert.Equal("02", T(e, 6, 1))
            Assert.Equal("KAMLA DEVI", T(e, 6, 4))
            Assert.Equal("30/08/2024", T(e, 6, 6))
            Assert.Equal(6000.0, Val(T(e, 6, 13)))
            Assert.Equal(2.0, Val(T(e, 6, 18)))
            ' Five deductee rows produce five picker entries.
            Assert.Equal(5, h.Form.cboDeductee.Items.Count)
        End Using
    End Sub

    <Fact>
    Public Sub Import_27Q_Keeps_Non_Resident_Details()
        ' Non-resident fields sit far right on the deductee sheet (columns 28 to 55). These checks
        ' show that the import fills them for 27Q.
        Using h As New FormHarness(Blank("27Q"), "27Q", "Import_27Q.tds")
            Assert.Equal({"File Imported Successfully"}, h.Messages.ToArray())
            Dim e = h.Sheet("Deductee Details")
            Assert.Equal("195", T(e, 3, 0))
            ' The placeholder PAN is carried into the sheet unchanged.
            Assert.Equal("PANNOTAVBL", T(e, 3, 2))
            Assert.Equal(41600.0, Val(T(e, 3, 13)))
            Assert.Equal("12 KING STREET FLOOR 3 CITY OF LONDON LONDON", T(e, 3, 28))
            Assert.Equal("1234567890", T(e, 3, 36))
            Assert.Equal("A", T(e, 3, 42))
            Assert.Equal("21", T(e, 3, 55))
            Assert.Equal("195", T(h.Sheet("Challan Details"), 3, 1))
        End Using
    End Sub

    <Fact>
    Public Sub Import_27EQ_Fills_Collector_And_Collectee_Sheets()
        ' 27EQ uses Collector and Collectee sheet names in place of Deductor and Deductee, but the
        ' same challan layout shifted by one column.
        Using h As New FormHarness(Blank("27EQ"), "27EQ", "Import_27EQ.tds")
            Assert.Equal({"File Imported Successfully"}, h.Messages.ToArray())
            Assert.Equal("DELS12346D", T(h.Sheet("Collector Details"), 0, 1))
            Dim c = h.Sheet("Challan Details")
            Assert.Equal("206C", T(c, 4, 1))
            Assert.Equal("L", T(c, 4, 25))
            Assert.Equal("Matched", T(c, 4, 32))
            Dim e = h.Sheet("Collectee Details")
            Assert.Equal("ARUN MEHTA", T(e, 6, 4))
            Assert.Equal("27/09/2024", T(e, 6, 7))
            Assert.Equal("2", T(e, 6, 19))
            Assert.Equal("No", T(e, 6, 43))

            ' 27EQ reads its header through the same routine as 26Q and 27Q. The TAN and year come
            ' from the Collector sheet.
            h.Invoke("getDeductorData2627Q")
            Assert.Equal("DELS12346D", MdlMain.Deductor.TANNo)
            Assert.Equal("202425", MdlMain.Deductor.FinancialYear)
            Assert.Equal("2", MdlMain.Deductor.ExptChallanNo)
        End Using
    End Sub

    <Fact>
    Public Sub Statement_Of_Another_Form_Ends_In_Message_And_Leaves_Workbook_Blank()
        ' A 26Q statement is given to a 24Q workbook. The import refuses it with a single message
        ' and writes nothing.
        Using h As New FormHarness(Blank("24Q"), "24Q", "Import_26Q.tds")
            Assert.Equal({"Please Select Consolidated File Name"}, h.Messages.ToArray())
            Assert.Equal("", T(h.Sheet("Deductor Details"), 0, 1))
            Assert.Equal("", T(h.Sheet("Challan Details"), 3, 0))
            Assert.Equal("", T(h.Sheet("Deductee Details"), 2, 4))
            ' The load still ends on the deductor sheet, as it does after a successful start.
            Assert.Equal("Deductor Details", h.Book.Worksheets.ActiveWorksheet.Name)
        End Using
    End Sub

End Class
