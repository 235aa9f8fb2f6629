' Reads the "Section 194P Details" worksheet of the spreadsheet control's workbook into an
' in-memory DataTable with one row per employee. FillSalarySection194P_DT first calls
' CreateSalaryDetails194P_table to rebuild the table's schema, then walks the sheet from row index
' 2, copying each cell's display text into a named column and passing numbers through Val. Reading
' stops at the first row whose first three cells are blank, and the form-level counter
' iDeducteeInfo ends up holding the number of rows added. Sheet access is batched between
' BeginUpdate and EndUpdate, and in the fill routine any error is logged and shown in a message
' box rather than thrown to the caller.
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraPrinting.Native

Imports Newtonsoft.Json
Imports System.Text
Imports System.Xml.XPath

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reset to 0 at the start of every fill; the fill routine does not otherwise change it.
    ''' </summary>
    Dim SalaryRows As Double

    ''' <summary>
    ''' Rebuilt from scratch on every fill, so it only ever holds the rows of the most recent read
    ''' of the 194P sheet.
    ''' </summary>
    Private DT_SalarySection194P As DataTable

    ''' <summary>
    ''' Loads the 194P sheet into DT_SalarySection194P and sets iDeducteeInfo to the number of rows
    ''' loaded; callers read both afterwards instead of a return value.
    ''' </summary>
    Private Sub FillSalarySection194P_DT()
        Dim currRow As Double, RowsCnt As Integer
        Dim dtTmp As DataTable
        Dim bUpdating As Boolean = False
        Dim sPAN, sAmt, sTmp, sQry As String

        ' The schema is built before any early exit, so even when the workbook is rejected below
        ' the table exists, empty, with all its columns.
        CreateSalaryDetails194P_table()

        Dim lastrow As System.Text.StringBuilder

        lastrow = New System.Text.StringBuilder
        ' Zeroed here so the count reflects only this fill, since it is a form-level field
        ' incremented once per added row.
        iDeducteeInfo = 0
        Try
            RowsCnt = 0
            dtTmp = Nothing
            SalaryRows = 0

            ' A workbook with fewer than eight sheets leaves the method at once, with an empty
            ' table and iDeducteeInfo at 0, and without a log entry or message.
            If workbook.Sheets.Count < 8 Then Exit Sub


            ' Takes the first four characters of the text shown in row 31, column B of the
            ' deductor sheet; text shorter than four characters makes Substring throw, which lands
            ' in the Catch block.
            AccYear = sheetDeductor.Cells.Item(30, 1).DisplayText.ToString.Substring(0, 4)
            ' From here the sheet lookup and the update batch act on the control's current
            ' document.
            workbook = SpreadsheetControl1.Document

            SheetSalary194P = workbook.Worksheets.Item("Section 194P Details")

            ' BottomRowIndex is zero-based, so with data ending at index 10 the loop below visits
            ' indices 2 to 10, at most nine employee rows; if the data ends at index 1 or above,
            ' the loop does not run at all.
            RowsCnt = SheetSalary194P.GetDataRange.BottomRowIndex

            ' Batches sheet access until EndUpdate, which runs after the loop or in the Catch block.
            workbook.BeginUpdate()
            ' Tells the Catch block whether EndUpdate is still owed, so the batch is closed
            ' exactly once on every path.
            bUpdating = True

            Dim dRow As DataRow
            ' Indices 0 and 1 are skipped; reading starts at the third row of the sheet.
            For currRow = 2 To RowsCnt
                ' The first row with blank serial, PAN and name ends the read even if later rows
                ' hold data; with rows 2 to 5 filled and row 6 blank, four rows are loaded.
                If Trim(SheetSalary194P.Cells.Item(currRow, 0).DisplayText.ToString) = "" And Trim(SheetSalary194P.Cells.Item(currRow, 1).DisplayText.ToString) = "" And Trim(SheetSalary194P.Cells.Item(currRow, 2).DisplayText.ToString) = "" Then Exit For

                dRow = DT_SalarySection194P.NewRow
                sTmp = SheetSalary194P.Cells.Item(currRow, 4).DisplayText.Trim.ToUpper

                ' Val reads the leading number of the display text and gives 0 for blank or
                ' non-numeric text, so bad cells become zeros rather than errors.
                dRow("EmpSerial") = Val(SheetSalary194P.Cells.Item(currRow, 0).DisplayText)
                ' Text fields are kept exactly as displayed, without trimming or case change.
                dRow("EmpPAN") = SheetSalary194P.Cells.Item(currRow, 1).DisplayText.ToString
                dRow("EmpName") = SheetSalary194P.Cells.Item(currRow, 2).DisplayText.ToString
                dRow("EmpCategory") = SheetSalary194P.Cells.Item(currRow, 3).DisplayText.ToString
                dRow("Whether_Opting_Taxtion") = SheetSalary194P.Cells.Item(currRow, 4).DisplayText.ToString
                dRow("GrossPension") = Val(SheetSalary194P.Cells.Item(currRow, 5).DisplayText.ToString)
                dRow("Countofsection16") = Val(SheetSalary194P.Cells.Item(currRow, 6).DisplayText.ToString)
                dRow("Deduction16ia_stddeduction") = Val(SheetSalary194P.Cells.Item(currRow, 7).DisplayText.ToString)
                dRow("Deduction16iii") = Val(SheetSalary194P.Cells.Item(currRow, 8).DisplayText.ToString)
                ' The total is computed from the two deduction cells rather than read from the
                ' sheet, and column 9 is never read; 50000 in column 7 and 2500 in column 8 give
                ' 52500.
                dRow("Total16Deduction") = Val(SheetSalary194P.Cells.Item(currRow, 7).DisplayText.ToString) + Val(SheetSalary194P.Cells.Item(currRow, 8).DisplayText.ToString)
                dRow("TotalIncomeSalary") = Val(SheetSalary194P.Cells.Item(currRow, 10).DisplayText.ToString)
                dRow("Income_from_othersources") = Val(SheetSalary194P.Cells.Item(currRow, 11).DisplayText.ToString)
                dRow("GrossTotalIncome") = Val(SheetSalary194P.Cells.Item(currRow, 12).DisplayText.ToString)
                dRow("CountofDeduction80") = Val(SheetSalary194P.Cells.Item(currRow, 13).DisplayText.ToString)
                ' From here each deduction takes three adjacent sheet columns in the order amount,
                ' qualifying, deductible (80C reads 14, 15 and 16), matching the order of the
                ' table columns.
                dRow("Deduction80C") = Val(SheetSalary194P.Cells.Item(currRow, 14).DisplayText.ToString)
                dRow("Qual80C") = Val(SheetSalary194P.Cells.Item(currRow, 15).DisplayText.ToString)
                dRow("Deductible80C") = Val(SheetSalary194P.Cells.Item(currRow, 16).DisplayText.ToString)
                dRow("Deduction80CCC") = Val(SheetSalary194P.Cells.Item(currRow, 17).DisplayText.ToString)
                dRow("Qual80CCC") = Val(SheetSalary194P.Cells.Item(currRow, 18).DisplayText.ToString)
                dRow("Deductible80CCC") = Val(SheetSalary194P.Cells.Item(currRow, 19).DisplayText.ToString)
                dRow("Deduction80CCD_1") = Val(SheetSalary194P.Cells.Item(currRow, 20).DisplayText.ToString)
                dRow("Qual80CCD_1") = Val(SheetSalary194P.Cells.Item(currRow, 21).DisplayText.ToString)
                dRow("Deductible80CCD_1") = Val(SheetSalary194P.Cells.Item(currRow, 22).DisplayText.ToString)
                dRow("Deduction80CCD_IB") = Val(SheetSalary194P.Cells.Item(currRow, 23).DisplayText.ToString)
                dRow("Qual80CCD_IB") = Val(SheetSalary194P.Cells.Item(currRow, 24).DisplayText.ToString)
                dRow("Deductible80CCD_IB") = Val(SheetSalary194P.Cells.Item(currRow, 25).DisplayText.ToString)
                ' The sheet has no 80CCD(2) columns (80D follows 80CCD(1B)), so these stay 0.
                dRow("Deduction80CCD_2") = 0
                dRow("Qual80CCD_2") = 0
                dRow("Deductible80CCD_2") = 0
                dRow("Deduction80D") = Val(SheetSalary194P.Cells.Item(currRow, 26).DisplayText.ToString)
                dRow("Qual80D") = Val(SheetSalary194P.Cells.Item(currRow, 27).DisplayText.ToString)
                dRow("Deductible80D") = Val(SheetSalary194P.Cells.Item(currRow, 28).DisplayText.ToString)
                dRow("Deduction80E") = Val(SheetSalary194P.Cells.Item(currRow, 29).DisplayText.ToString)
                dRow("Qual80E") = Val(SheetSalary194P.Cells.Item(currRow, 30).DisplayText.ToString)
                dRow("Deductible80E") = Val(SheetSalary194P.Cells.Item(currRow, 31).DisplayText.ToString)
                dRow("Deduction80G") = Val(SheetSalary194P.Cells.Item(currRow, 32).DisplayText.ToString)
                dRow("Qual80G") = Val(SheetSalary194P.Cells.Item(currRow, 33).DisplayText.ToString)
                dRow("Deductible80G") = Val(SheetSalary194P.Cells.Item(currRow, 34).DisplayText.ToString)
                dRow("Deduction80TTB") = Val(SheetSalary194P.Cells.Item(currRow, 35).DisplayText.ToString)
                dRow("Qual80TTB") = Val(SheetSalary194P.Cells.Item(currRow, 36).DisplayText.ToString)
                dRow("Deductible80TTB") = Val(SheetSalary194P.Cells.Item(currRow, 37).DisplayText.ToString)
                dRow("Deduction80DD") = Val(SheetSalary194P.Cells.Item(currRow, 38).DisplayText.ToString)
                dRow("Qual80DD") = Val(SheetSalary194P.Cells.Item(currRow, 39).DisplayText.ToString)
                dRow("Deductible80DD") = Val(SheetSalary194P.Cells.Item(currRow, 40).DisplayText.ToString)
                dRow("Deduction80EE") = Val(SheetSalary194P.Cells.Item(currRow, 41).DisplayText.ToString)
                dRow("Qual80EE") = Val(SheetSalary194P.Cells.Item(currRow, 42).DisplayText.ToString)
                dRow("Deductible80EE") = Val(SheetSalary194P.Cells.Item(currRow, 43).DisplayText.ToString)
                dRow("Deduction80EEA") = Val(SheetSalary194P.Cells.Item(currRow, 44).DisplayText.ToString)
                dRow("Qual80EEA") = Val(SheetSalary194P.Cells.Item(currRow, 45).DisplayText.ToString)
                dRow("Deductible80EEA") = Val(SheetSalary194P.Cells.Item(currRow, 46).DisplayText.ToString)
                dRow("Deduction80GG") = Val(SheetSalary194P.Cells.Item(currRow, 47).DisplayText.ToString)
                dRow("Qual80GG") = Val(SheetSalary194P.Cells.Item(currRow, 48).DisplayText.ToString)
                dRow("Deductible80GG") = Val(SheetSalary194P.Cells.Item(currRow, 49).DisplayText.ToString)
                dRow("Deduction80GGC") = Val(SheetSalary194P.Cells.Item(currRow, 50).DisplayText.ToString)
                dRow("Qual80GGC") = Val(SheetSalary194P.Cells.Item(currRow, 51).DisplayText.ToString)
                dRow("Deductible80GGC") = Val(SheetSalary194P.Cells.Item(currRow, 52).DisplayText.ToString)
                dRow("Deduction80U") = Val(SheetSalary194P.Cells.Item(currRow, 53).DisplayText.ToString)
                dRow("Qual80U") = Val(SheetSalary194P.Cells.Item(currRow, 54).DisplayText.ToString)
                dRow("Deductible80U") = Val(SheetSalary194P.Cells.Item(currRow, 55).DisplayText.ToString)
                ' Any other Chapter VI-A deductions follow the same three-column pattern, at
                ' indices 56 to 58, after 80U ends at 55.
                dRow("OtherDeduction_chapterVIA") = Val(SheetSalary194P.Cells.Item(currRow, 56).DisplayText.ToString)
                dRow("OtherQual_chapterVIA") = Val(SheetSalary194P.Cells.Item(currRow, 57).DisplayText.ToString)
                dRow("OtherDeductible_chapterVIA") = Val(SheetSalary194P.Cells.Item(currRow, 58).DisplayText.ToString)
                ' The aggregate and all tax figures from here on are copied as shown on the sheet;
                ' nothing is recomputed or checked against the deduction columns.
                dRow("Aggregate_deductible_chapterVIA") = Val(SheetSalary194P.Cells.Item(currRow, 59).DisplayText.ToString)
                dRow("TotalTaxableIncome") = Val(SheetSalary194P.Cells.Item(currRow, 60).DisplayText.ToString)
                dRow("IncomeTax") = Val(SheetSalary194P.Cells.Item(currRow, 61).DisplayText.ToString)
                dRow("Rebateus87A") = Val(SheetSalary194P.Cells.Item(currRow, 62).DisplayText.ToString)
                dRow("Surcharge") = Val(SheetSalary194P.Cells.Item(currRow, 63).DisplayText.ToString)
                dRow("Cess") = Val(SheetSalary194P.Cells.Item(currRow, 64).DisplayText.ToString)
                dRow("TaxPayable") = Val(SheetSalary194P.Cells.Item(currRow, 65).DisplayText.ToString)
                dRow("Reliefus89") = Val(SheetSalary194P.Cells.Item(currRow, 66).DisplayText.ToString)
                dRow("NetIncomeTax") = Val(SheetSalary194P.Cells.Item(currRow, 67).DisplayText.ToString)
                ' A row is added only after every assignment succeeds; an exception mid-row
                ' abandons that row and the rest of the sheet, but rows already added stay in the
                ' table.
                DT_SalarySection194P.Rows.Add(dRow)
                ' Counts added rows only, so it matches DT_SalarySection194P.Rows.Count after a
                ' successful fill.
                iDeducteeInfo += 1
            Next


            workbook.EndUpdate()
            ' Cleared right after EndUpdate so that an exception from the lines below does not
            ' make the Catch block end the batch a second time.
            bUpdating = False
            ' AcceptChanges marks the loaded rows as Unchanged, so later edits to the table can be
            ' told apart from the initial load.
            If iDeducteeInfo > 0 Then DT_SalarySection194P.AcceptChanges()
            CreateLog("Filling Salary .. End", "Excel 24Q", "FillSalarySection194P_DT")

        Catch ex As Exception
            ' Closes the update batch only if BeginUpdate ran and EndUpdate did not; an exception
            ' before BeginUpdate leaves the flag False.
            If bUpdating Then workbook.EndUpdate()
            ' Ends the wait state so the form does not stay busy after a failed read.
            FinishWaiting()
            CreateLog(ex, Me.Name, "FillSalarySection194P_DT")
            ' The user sees only the exception message; the full exception goes to the log on the
            ' line above.
            MsgBox(ex.Message.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces DT_SalarySection194P with a new table holding only the column schema; every column
    ''' name written by the fill routine must exist here, because assigning to a missing name throws
    ''' inside the fill loop.
    ''' </summary>
    Private Sub CreateSalaryDetails194P_table()
        Try
            DT_SalarySection194P = Nothing
            DT_SalarySection194P = New DataTable
            ' The numeric columns are Decimal, so the Double values returned by Val are converted
            ' on assignment; a serial shown as "3" is stored as 3.
            DT_SalarySection194P.Columns.Add("EmpSerial", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("EmpPAN", GetType(String))
            DT_SalarySection194P.Columns.Add("PANRef", GetType(String))
            DT_SalarySection194P.Columns.Add("EmpName", GetType(String))
            DT_SalarySection194P.Columns.Add("EmpCategory", GetType(String))
            ' The opting choice is stored as free text in the form it is shown on the sheet.
            DT_SalarySection194P.Columns.Add("Whether_Opting_Taxtion", GetType(String))
            DT_SalarySection194P.Columns.Add("GrossPension", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("Countofsection16", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("Deduction16ia_stddeduction", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("Deduction16iii", GetType(Decimal))
            ' Holds the sum computed in the fill routine, not a sheet value.
            DT_SalarySection194P.Columns.Add("Total16Deduction", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("TotalIncomeSalary", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("Income_from_othersources", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("GrossTotalIncome", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("CountofDeduction80", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("Deduction80C", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("Qual80C", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("Deductible80C", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("Deduction80CCC", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("Qual80CCC", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("Deductible80CCC", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("Deduction80CCD_1", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("Qual80CCD_1", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("Deductible80CCD_1", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("Deduction80CCD_IB", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("Qual80CCD_IB", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("Deductible80CCD_IB", GetType(Decimal))
            ' The 80CCD(2) triplet keeps its place in the schema even though the fill routine
            ' always writes zeros to it.
            DT_SalarySection194P.Columns.Add("Deduction80CCD_2", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("Qual80CCD_2", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("Deductible80CCD_2", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("Deduction80D", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("Qual80D", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("Deductible80D", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("Deduction80E", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("Qual80E", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("Deductible80E", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("Deduction80G", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("Qual80G", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("Deductible80G", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("Deduction80TTB", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("Qual80TTB", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("Deductible80TTB", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("Deduction80DD", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("Qual80DD", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("Deductible80DD", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("Deduction80EE", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("Qual80EE", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("Deductible80EE", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("Deduction80EEA", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("Qual80EEA", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("Deductible80EEA", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("Deduction80GG", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("Qual80GG", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("Deductible80GG", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("Deduction80GGC", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("Qual80GGC", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("Deductible80GGC", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("Deduction80U", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("Qual80U", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("Deductible80U", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("OtherDeduction_chapterVIA", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("OtherQual_chapterVIA", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("OtherDeductible_chapterVIA", GetType(Decimal))
            ' The columns from here to the end take their values straight from sheet columns 59 to
            ' 67 in the same order.
            DT_SalarySection194P.Columns.Add("Aggregate_deductible_chapterVIA", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("TotalTaxableIncome", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("IncomeTax", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("Rebateus87A", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("Surcharge", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("Cess", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("TaxPayable", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("Reliefus89", GetType(Decimal))
            DT_SalarySection194P.Columns.Add("NetIncomeTax", GetType(Decimal))
        Catch ex As Exception

        End Try
    End Sub


End Class
