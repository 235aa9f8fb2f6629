Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Validates the deductee sheet of a 27Q workbook one row at a time. Each row whose action
    ''' column reads ADD, MODIFY or PAN Modify goes through a Select Case over columns 0 to 53 plus
    ''' NewSectionColno, and bad cells are turned red and reported through AddErrorInList. AccYear
    ''' picks the sheet and that column offset up front, and every column past 1 is addressed as
    ''' base plus offset. Values such as strPAN, Answer, strPanStatus, dRate194LBA_A and CurrentVal
    ''' are set at a lower column and read at a higher one in the same row, so columns must be
    ''' visited in ascending order. Payment totals and a per-row DataTable of tax amounts are
    ''' collected along the way.
    ''' </summary>
    Private Sub ValidateDeductee27Q()


        ' strPAN, Answer, strDeductionDate, strPanStatus and NatureOfRemittance are declared once
        ' for the whole method, not once per row. A value written while scanning one row is still
        ' there when the next row starts, until that row's own column overwrites it. strPAN is set
        ' at the PAN column, Answer at columns 22 and 43 plus the offset, and strPanStatus from
        ' column 29 plus the offset onward. The remittance checks at columns 34 to 44 plus the
        ' offset read them back.
        Dim strPAN As String = ""
        Dim Answer As String = ""
        Dim strDeductionDate As String = ""
        Dim iDYear As Double = 0
        Dim iRow As Integer = 0
        Dim iColumn As Integer = 0

        Dim strPanStatus As String = ""
        Dim NatureOfRemittance As String = ""

        ' The whole run sits in one Try. Any exception from a cell conversion (CDate, CInt or an
        ' implicit Integer conversion) stops validation of all remaining rows. The Catch closes
        ' the wait display and shows only the exception message, and cells already coloured and
        ' errors already listed stay as they are.
        Try

            ' These form-level counters and totals are reset on every run, so they describe only
            ' this pass. The flags isPANModify, isModify and isDeducteeAddition are not reset in
            ' this method, so once any row has set them they stay True.
            TotalError = 0
            dlDeducteeTotal = 0
            dlTotalAmountofPayment = 0
            iDeducteeInfo = 0

            'Challan List
            Dim doc As IWorkbook = SpreadsheetControl1.Document
            ' The layout depends on AccYear. From 2026 the "New Deductee Details" sheet is used
            ' with NewSectionColno 2; otherwise "Deductee Details" is used with offset 0. Every
            ' column written below as base + NewSectionColno moves right by that offset. For
            ' example the PAN column, base 2, is index 4 (letter E) in the new layout and index 2
            ' (letter C) in the old one. strSheetname is the label passed to every AddErrorInList
            ' call.
            If Val(AccYear) >= 2026 Then
                sheet = doc.Worksheets("New Deductee Details")
                NewSectionColno = 2
                strSheetname = "New Deductee Details"
            Else
                sheet = doc.Worksheets("Deductee Details")
                NewSectionColno = 0
                strSheetname = "Deductee Details"
            End If

            ' The challan sheet has the same name in both layouts, and its column 0 supplies the
            ' challan numbers collected below.
            sheetChallan = doc.Worksheets("Challan Details")

            Dim oRange2 As Range
            oRange2 = sheetChallan.GetDataRange()


            ' GetDataRange bounds the challan scan, with 100 extra rows allowed past its bottom
            ' index. The loop still ends at the first blank cell in column 0, so the extra rows
            ' matter only when that range stops short of the real data.
            Dim iRowChallan As Integer = oRange2.BottomRowIndex + 100

            ' ChallanNoList maps a challan-sheet row index to the challan number in column 0 of
            ' that row, starting at row index 3 (sheet row 4). It is rebuilt on every run. The
            ' value type is Integer, so the display text is converted implicitly, and text that
            ' cannot be read as a number raises an exception that ends the run in the outer Catch.
            ' Example: numbers 1, 2 and 3 in sheet rows 4 to 6 give keys 3, 4 and 5 with values 1,
            ' 2 and 3.
            ChallanNoList = New Dictionary(Of Integer, Integer)

            For iRowChallanList As Integer = 3 To iRowChallan
                If (sheetChallan.Cells(iRowChallanList, 0).DisplayText = "") Then
                    Exit For
                Else
                    ChallanNoList.Add(iRowChallanList, sheetChallan.Cells(iRowChallanList, 0).DisplayText)
                End If
            Next


            Dim oRange As Range
            oRange = sheet.GetDataRange()
            Dim iTotalRow As Integer = 0
            iTotalRow = 0
            ' This first value of iTotalRow comes from the data range only; it is replaced below
            ' by a count of filled rows before anything uses it.
            iTotalRow = oRange.BottomRowIndex


            StartWaiting("Please Wait ..............")


            ' This guard handles a gap at row index 3 (sheet row 4). When column 1 there is empty
            ' but the same column of the next row is filled, the cell gets the text "Delete This
            ' Row" and columns 1 to 5 are painted red. Validation then stops before any row is
            ' checked, so the user has to close the gap and run again.
            If Trim(sheet.Cells(3, 1).DisplayText.ToString) = "" And Trim(sheet.Cells(4, 1).DisplayText.ToString) <> "" Then
                sheet.Cells(3, 1).Value = "Delete This Row"
                For iclr As Integer = 1 To 5
                    sheet.Cells(3, iclr).FillColor = Color.Red
                Next
                Exit Sub
            End If

            ' iTotalRow becomes the number of consecutive rows from row index 1 whose name column
            ' (4 + NewSectionColno) is filled. Counting stops at the first blank name. Example:
            ' names in row indexes 1 to 10 and 12 give iTotalRow 10, so row 12 is never validated.
            ' The main loop runs from 2 to iTotalRow, so this count also serves as the last row
            ' index checked.
            iTotalRow = 0
            For iRow = 1 To oRange.BottomRowIndex
                If Trim(sheet.Cells(iRow, 4 + NewSectionColno).DisplayText.ToString) <> "" Then
                    iTotalRow = iTotalRow + 1
                Else
                    Exit For
                End If
            Next


            Dim TDeductee As Double = iTotalRow

            ' Row counts above 50000 are reported through PostDeducteeDetails, with the quarter
            ' taken as the last character of nQuarter; its result sets IsPremiumClient. The run
            ' stops only when that result is False and the count is also above 100000. Example:
            ' 60000 rows continue whatever the answer, while 120000 rows stop unless the client is
            ' premium.
            If TDeductee > 50000 Then

                IsPremiumClient = PostDeducteeDetails(lblAssessName.Text, Microsoft.VisualBasic.Right(nQuarter, 1), FormName, TDeductee)

                If IsPremiumClient = False And TDeductee > 100000 Then
                    MessageBox.Show("Total Deductee is more then 1,00,000 Premium subscription is required. Please Contact to your Vendor.", "Web-e-TDS")
                    Exit Sub
                End If
            End If

            ' The start of the check is logged before the wait text is cleared and the table is
            ' built.
            CreateLog("ValidateDeductee Checking.. start", "Excel 27Q", "ValidateDeductee")
            StartWaiting("")
            ' DT is created only when at least one row was counted. When iTotalRow is 0 or 1 the
            ' range 2 To iTotalRow is empty, so the loop never touches a DT that this run did not
            ' create. NoOfDeductee, ChallanNo and TotalTaxDeposited are declared, but this method
            ' fills only TDS, Surcharge, EducationCess and TotalTaxDeducted.
            If iTotalRow > 0 Then
                DT = New DataTable

                DT.Columns.Add("NoOfDeductee", GetType(Integer))
                DT.Columns.Add("ChallanNo", GetType(String))
                DT.Columns.Add("TDS", GetType(Decimal))
                DT.Columns.Add("Surcharge", GetType(Decimal))
                DT.Columns.Add("EducationCess", GetType(Decimal))
                DT.Columns.Add("InterestAmount", GetType(Decimal))
                DT.Columns.Add("OtherAmount", GetType(Decimal))
                DT.Columns.Add("TotalTaxDeducted", GetType(Decimal))
                DT.Columns.Add("TotalTaxDeposited", GetType(Decimal))
            End If

            ' This is the main row loop, which first reads row index 2. Each row gets a fresh
            ' DataRow and a fresh dRate194LBA_A. The DataRow is added to DT at the end of the
            ' iteration whether or not the row was validated.
            For iRow = 2 To iTotalRow

                Dim dRow As DataRow = DT.NewRow

                ' dRate194LBA_A is filled from the rate column (8 + offset) when that column is
                ' visited. The column 19 + offset branch reads it for the 194LBA-A/B/C and
                ' 196D(1A) floors. It holds the row's rate whatever the section is, and stays 0
                ' for rows that are not validated.
                Dim dRate194LBA_A As Double = 0

                ' A row whose section, name and PAN are all blank ends the loop. An empty row
                ' inside the counted block therefore stops validation of every row after it.
                If Trim(sheet.Cells(iRow, 0).DisplayText.ToString) = "" And Trim(sheet.Cells(iRow, 4 + NewSectionColno).DisplayText.ToString) = "" And Trim(sheet.Cells(iRow, 2 + NewSectionColno).DisplayText.ToString) = "" Then
                    Exit For
                End If
                Dim CCode As String

                ' CCode is the row's action code from column 27 + offset. It is compared trimmed
                ' and upper-cased, so "add", " Add " and "ADD" are treated alike.
                CCode = sheet.Cells(iRow, 27 + NewSectionColno).DisplayText

                ' These three form-level flags only move from False to True here, and one row
                ' carrying the code is enough. An ADD row sets isModify as well as
                ' isDeducteeAddition.
                If isPANModify = False Then
                    If UCase(Trim(CCode)) = UCase("PAN Modify") Then
                        isPANModify = True
                    End If
                End If

                If isModify = False Then
                    If UCase(Trim(CCode)) = UCase("MODIFY") Then
                        isModify = True
                    End If
                End If

                If isDeducteeAddition = False Then
                    If UCase(Trim(CCode)) = UCase("ADD") Then
                        isDeducteeAddition = True
                        isModify = True
                    End If
                End If
                ' The progress text shows iDeducteeInfo, which is incremented only after a row
                ' finishes. It therefore reports how many rows are already done, not the index of
                ' the current row.
                StartWaiting("Total Deductee Row Is:" & CStr(iTotalRow) & " Current Row Is:" & CStr(iDeducteeInfo))

                ' Only rows marked ADD, MODIFY or PAN Modify are validated. Rows with any other
                ' code, blank or DELETE included, skip every column check but are still counted
                ' and still add a DataRow with no amounts to DT.
                If UCase(Trim(CCode)) = "ADD" Or UCase(Trim(CCode)) = "MODIFY" Or UCase(Trim(CCode)) = UCase("PAN Modify") Then
                    ' Columns 0 to iColMax are visited in ascending order, and each goes to the
                    ' first Case it matches. In the new layout columns 2 and 3 match no Case, so
                    ' they get no check of their own; column 3 is written by the column 1 branch
                    ' instead. Any other column that appears in no Case is only read by other
                    ' branches, if at all.
                    Dim iColMax As Integer = 53 + NewSectionColno
                    For iColumn = 0 To iColMax

                        Select Case iColumn

                            Case 0

                                ' The fill is reset to white first, so a cell left red by an
                                ' earlier run clears once it is fixed. A blank section is an
                                ' error; any other value is judged by CheckSectionDeductee27Q.
                                ' Either way the trimmed, upper-cased text is written back after
                                ' the check, so " 196d" becomes "196D".
                                sheet.Cells(iRow, iColumn).FillColor = Color.White
                                If UtilityFunction.DBNullToStr(sheet.Cells(iRow, iColumn).DisplayText) = "" Then
                                    sheet.Cells(iRow, iColumn).FillColor = Color.Red
                                    'errStrInvalidDeducteeCode
                                    AddErrorInList(strSheetname, iRow + 1, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid Section.", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")
                                Else

                                    CheckSectionDeductee27Q(iRow, iColumn)
                                End If
                                sheet.Cells(iRow, iColumn).SetValue(Trim(sheet.Cells(iRow, iColumn).DisplayText.ToString).ToUpper)
                            Case 1
                                ' From AccYear 2026, GetNewSection2025_Form27Q checks this column
                                ' against the section in column 0, and the error text is built
                                ' from the header cell in row 0. Then column 3 (1 + offset) gets a
                                ' status derived from the PAN in column 4 (2 + offset). The three
                                ' placeholder PAN codes give "10", which is written only into an
                                ' empty cell. Any other PAN goes to CheckPartyStatus, and its
                                ' answer is written unless it is "Invalid" or blank.
                                If AccYear >= 2026 Then
                                    'Section Name Check (Issued on 22. October 2025 (10th Amendment))
                                    If GetNewSection2025_Form27Q(iRow, sheet.Cells(iRow, 0).DisplayText, sheet) = False Then

                                        sheet.Cells(iRow, iColumn).FillColor = Color.Red
                                        AddErrorInList(strSheetname, iRow + 1, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid " + sheet.Cells(0, iColumn).DisplayText.ToString, sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")

                                    End If
                                    Dim strDCode As String = UCase(UtilityFunction.DBNullToStr(sheet.Cells(iRow, 2 + NewSectionColno).DisplayText))
                                    Dim oStrStatus As String
                                    If strDCode = "PANNOTAVBL" Or strDCode = "PANAPPLIED" Or strDCode = "PANINVALID" Then
                                        oStrStatus = "10"
                                        If UtilityFunction.DBNullToStr(sheet.Cells(iRow, 1 + NewSectionColno).DisplayText).Trim() = "" Then
                                            sheet.Cells(iRow, 1 + NewSectionColno).Value = oStrStatus
                                        End If
                                    Else
                                        oStrStatus = CheckPartyStatus(iRow, 3, strDCode)

                                        If oStrStatus <> "Invalid" And oStrStatus <> "" Then
                                            sheet.Cells(iRow, 1 + NewSectionColno).Value = oStrStatus
                                        End If
                                    End If

                                ElseIf AccYear >= 2023 Then
                                    ' For AccYear 2023 to 2025 the same status rule applies to the
                                    ' old layout: the PAN is read from column 2 and the status is
                                    ' written into column 1 itself. Example: PAN "PANNOTAVBL" with
                                    ' an empty column 1 writes "10", while a filled column 1 is
                                    ' left as it is. Before 2023 the column goes to
                                    ' CheckDeducteeCode instead.
                                    Dim strDCode As String = UCase(UtilityFunction.DBNullToStr(sheet.Cells(iRow, 2).DisplayText))
                                    Dim oStrStatus As String
                                    If strDCode = "PANNOTAVBL" Or strDCode = "PANAPPLIED" Or strDCode = "PANINVALID" Then
                                        oStrStatus = "10"
                                        If UtilityFunction.DBNullToStr(sheet.Cells(iRow, iColumn).DisplayText).Trim() = "" Then
                                            sheet.Cells(iRow, iColumn).Value = oStrStatus
                                        End If
                                    Else
                                        oStrStatus = CheckPartyStatus(iRow, iColumn, strDCode)

                                        If oStrStatus <> "Invalid" And oStrStatus <> "" Then
                                            sheet.Cells(iRow, iColumn).Value = oStrStatus
                                        End If
                                    End If

                                Else
                                    'Deductee Code
                                    CheckDeducteeCode(iRow, iColumn)

                                End If
                            Case 2 + NewSectionColno

                                sheet.Cells(iRow, iColumn).FillColor = Color.White
                                ' strPAN keeps the raw PAN text for the remittance checks at
                                ' columns 34, 35 and 44 plus the offset later in this row.
                                ' IsValidPAN is given the upper-cased text, so it never sees
                                ' lower-case letters. After the check the trimmed, upper-cased
                                ' value is written back into the cell.
                                strPAN = sheet.Cells(iRow, iColumn).DisplayText.ToString
                                If IsValidPAN(UCase(UtilityFunction.DBNullToStr(sheet.Cells(iRow, iColumn).DisplayText))) = False Then
                                    sheet.Cells(iRow, iColumn).FillColor = Color.Red
                                    'errStrInvalidPanStatus
                                    AddErrorInList(strSheetname, iRow + 1, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid PAN", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")

                                End If
                                sheet.Cells(iRow, iColumn).SetValue(Trim(sheet.Cells(iRow, iColumn).DisplayText.ToString).ToUpper)
                            Case 3 + NewSectionColno

                                CheckPanRef(iRow, iColumn)

                            Case 4 + NewSectionColno
                                ' A blank deductee name is the only failure for this column; its
                                ' content is not otherwise checked here.
                                If UtilityFunction.DBNullToStr(sheet.Cells(iRow, iColumn).DisplayText) = "" Then
                                    sheet.Cells(iRow, iColumn).FillColor = Color.Red

                                    'errStrInvalidDeducteeName
                                    AddErrorInList(strSheetname, iRow + 1, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid Deductee Name", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")

                                End If

                            Case 5 + NewSectionColno

                                ' A blank amount is an error. The amount is added to
                                ' dlDeducteeTotal whenever DBNullTodouble reads it as zero or
                                ' more, so negative values stay out of the total. Example: rows of
                                ' 1500.50, 2000 and -100 add 3500.50.
                                If UtilityFunction.DBNullToStr(sheet.Cells(iRow, iColumn).DisplayText) = "" Then
                                    sheet.Cells(iRow, iColumn).FillColor = Color.Red
                                    'errStrAmountExceedOneCrore
                                    'errStrAmountpayment
                                    AddErrorInList(strSheetname, iRow + 1, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid Amount of payment/ credit", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")
                                End If
                                If UtilityFunction.DBNullTodouble(sheet.Cells(iRow, iColumn).DisplayText) >= 0 Then
                                    dlDeducteeTotal = dlDeducteeTotal + UtilityFunction.DBNullTodouble(sheet.Cells(iRow, iColumn).DisplayText)
                                End If

                            Case 6 + NewSectionColno

                                ' The payment date must be present and must pass IsValidDate. Both
                                ' failures give the same message, so the error list does not tell
                                ' a missing date from a malformed one.
                                If UtilityFunction.DBNullToStr(sheet.Cells(iRow, iColumn).DisplayText) = "" Then
                                    sheet.Cells(iRow, iColumn).FillColor = Color.Red
                                    'errStrInvalidDateAmountPaid
                                    AddErrorInList(strSheetname, iRow + 1, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid Date on which amount paid / credited", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")

                                Else

                                    If IsValidDate(UtilityFunction.DBNullToStr(sheet.Cells(iRow, iColumn).DisplayText)) = False Then
                                        sheet.Cells(iRow, iColumn).FillColor = Color.Red
                                        'errStrInvalidDateAmountPaid
                                        AddErrorInList(strSheetname, iRow + 1, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid Date on which amount paid / credited", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")
                                    End If

                                End If

                            Case 7 + NewSectionColno

                                ' In a validated row, column 7 + offset always ends as "Y" or "N",
                                ' whatever was typed. strDeductionDate is built as "31/03/" plus
                                ' AccYear + 1 (AccYear 2024 gives year 2025) when column 14 +
                                ' offset has a value. Being method-level, it stays set for later
                                ' rows. "Y" is written only when AccYear is below 2010, the cell
                                ' was blank and column 14 equals that date; every other path
                                ' writes "N".
                                If UtilityFunction.DBNullToStr(sheet.Cells(iRow, 14 + NewSectionColno).DisplayText) <> "" Then
                                    iDYear = Val(AccYear) + 1
                                    strDeductionDate = "31/03/" & iDYear
                                End If
                                If UtilityFunction.DBNullToStr(sheet.Cells(iRow, iColumn).DisplayText) = "" And strDeductionDate <> "" And UtilityFunction.DBNullToStr(sheet.Cells(iRow, 14 + NewSectionColno).DisplayText) <> "" Then
                                    If CDate(UtilityFunction.DBNullToStr(sheet.Cells(iRow, 14 + NewSectionColno).DisplayText)) = CDate(strDeductionDate) Then
                                        If Val(AccYear) < 2010 Then
                                            sheet.Cells(iRow, iColumn).Value = "Y"
                                        Else
                                            sheet.Cells(iRow, iColumn).Value = "N"
                                        End If

                                    Else
                                        sheet.Cells(iRow, iColumn).Value = "N"
                                    End If
                                Else
                                    sheet.Cells(iRow, iColumn).Value = "N"
                                End If


                            ' CheckRateAmount judges the rate cell before the section-specific
                            ' rate rules that follow.
                            Case 8 + NewSectionColno
                                'Check Rate Amount
                                CheckRateAmount(iRow, iColumn)

                                If AccYear > 2009 Then
                                    If UCase(UtilityFunction.DBNullToStr(sheet.Cells(iRow, 2 + NewSectionColno).DisplayText)) = "PANNOTAVBL" Or UCase(UtilityFunction.DBNullToStr(sheet.Cells(iRow, 2 + NewSectionColno).DisplayText)) = "PANINVALID" _
                                    Or UCase(UtilityFunction.DBNullToStr(sheet.Cells(iRow, 2 + NewSectionColno).DisplayText)) = "PANAPPLIED" Then

                                        If UtilityFunction.DBNullToStr(sheet.Cells(iRow, 0).DisplayText).ToString() = "194LC" Then
                                        End If
                                        Dim lstTDSRate As Double = UtilityFunction.DBNullTodouble(sheet.Cells(iRow, iColumn).DisplayText)

                                    End If
                                End If
                                ' currentValue is the rate text, and it is copied into
                                ' dRate194LBA_A for the column 19 + offset checks. For 194N, a
                                ' rate above 0 must be exactly 2 when the payment date in column 6
                                ' + offset is on or after the cutoff literal. Example: 194N at
                                ' rate 5 on such a date is red, while 2 passes and 0 is left to
                                ' other checks. The date is parsed only after the rate and section
                                ' tests succeed and the date is not blank.
                                Dim strSectionName As String = UtilityFunction.DBNullToStr(sheet.Cells(iRow, 0).DisplayText)
                                Dim currentValue As String = UtilityFunction.DBNullToStr(sheet.Cells(iRow, iColumn).DisplayText)

                                'Check Rate 194LBA-A
                                dRate194LBA_A = UtilityFunction.DBNullTodouble(currentValue)

                                If ((UtilityFunction.DBNullTodouble(currentValue) > 0) And (strSectionName = "194N")) AndAlso (Not (Val(currentValue) = 2) And UtilityFunction.DBNullToStr(sheet.Cells(iRow, 6 + NewSectionColno).DisplayText) <> "" AndAlso CDate(UtilityFunction.DBNullToStr(sheet.Cells(iRow, 6 + NewSectionColno).DisplayText)) >= CDate("01/09/2019")) Then
                                    sheet.Cells(iRow, iColumn).FillColor = Color.Red
                                    'errStrInvalidRate
                                    AddErrorInList(strSheetname, iRow + 1, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid Rate", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")
                                End If
                            Case 9 + NewSectionColno

                                'Grossing up 25-11-2024

                                CurrentVal = ""
                                ' CurrentVal is a shared field. It is set here to the grossing-up
                                ' text, compared by the column 19 + offset branch, and reloaded
                                ' from column 19 + offset at columns 47 and 48 plus the offset.
                                ' Only an exact "Y" or "N" after trimming passes, so "y" is an
                                ' error.
                                CurrentVal = UtilityFunction.DBNullToStr(sheet.Cells(iRow, iColumn).DisplayText)
                                If Trim(CurrentVal) = "Y" Or Trim(CurrentVal) = "N" Then
                                Else
                                    sheet.Cells(iRow, iColumn).FillColor = Color.Red
                                    'errStrInvalidGrossingByDeductor
                                    AddErrorInList(strSheetname, iRow + 1, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid Grossing up Indicator", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")
                                End If

                            Case 10 + NewSectionColno

                                ' The TDS amount is stored in DT as Decimal and then tested for
                                ' more than two decimals. InStr gives the 1-based position of the
                                ' point, and the text fails when its length minus 2 exceeds that
                                ' position. Example: "12.345" has length 6 and the point at 3, and
                                ' 6 - 2 = 4 > 3, so it fails; "12.34" gives 3, which is not
                                ' greater than 3, so it passes. This column and the total at 13 +
                                ' offset are the only places in this method that add to
                                ' TotalError.
                                CheckAmount(iRow, iColumn)
                                dRow("TDS") = UtilityFunction.DBNullTodecimal(sheet.Cells(iRow, iColumn).DisplayText)

                                If InStr(sheet.Cells(iRow, iColumn).DisplayText.ToString, ".") > 0 Then
                                    If Len(sheet.Cells(iRow, iColumn).DisplayText.ToString) - 2 > InStr(sheet.Cells(iRow, iColumn).DisplayText.ToString, ".") Then
                                        sheet.Cells(iRow, iColumn).FillColor = Color.Red
                                        TotalError = TotalError + 1
                                        AddErrorInList(strSheetname, iRow + 1, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid TDS", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")
                                    End If
                                End If

                            Case 11 + NewSectionColno

                                ' The surcharge gets the same two-decimal rule as the TDS column.
                                ' It is stored in DT after the check, which only colours and
                                ' reports and does not change the value.
                                CheckAmount(iRow, iColumn)
                                If InStr(sheet.Cells(iRow, iColumn).DisplayText.ToString, ".") > 0 Then
                                    If Len(sheet.Cells(iRow, iColumn).DisplayText.ToString) - 2 > InStr(sheet.Cells(iRow, iColumn).DisplayText.ToString, ".") Then
                                        sheet.Cells(iRow, iColumn).FillColor = Color.Red
                                        AddErrorInList(strSheetname, iRow + 1, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid Surcharge", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")
                                    End If
                                End If
                                dRow("Surcharge") = UtilityFunction.DBNullTodecimal(sheet.Cells(iRow, iColumn).DisplayText)

                            Case 12 + NewSectionColno

                                ' The education cess gets the same two-decimal rule and is also
                                ' stored in DT afterwards.
                                CheckAmount(iRow, iColumn)
                                If InStr(sheet.Cells(iRow, iColumn).DisplayText.ToString, ".") > 0 Then
                                    If Len(sheet.Cells(iRow, iColumn).DisplayText.ToString) - 2 > InStr(sheet.Cells(iRow, iColumn).DisplayText.ToString, ".") Then
                                        sheet.Cells(iRow, iColumn).FillColor = Color.Red
                                        AddErrorInList(strSheetname, iRow + 1, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid Education Cess", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")
                                    End If
                                End If
                                dRow("EducationCess") = UtilityFunction.DBNullTodecimal(sheet.Cells(iRow, iColumn).DisplayText)

                            Case 13 + NewSectionColno
                                ' Before AccYear 2026 the total tax deducted is recomputed as TDS
                                ' + surcharge + cess (columns 10 to 12 plus the offset) instead of
                                ' taken from the user, for example 1000 + 0 + 40 = 1040. From 2026
                                ' the typed value stays. The amount checks and the two-decimal
                                ' rule then run on whatever value is now in the cell, and the
                                ' result is stored in DT as TotalTaxDeducted.
                                sheet.Cells(iRow, iColumn).FillColor = Color.White
                                'Set Value 

                                If Val(AccYear) < 2026 Then
                                    sheet.Cells(iRow, iColumn).SetValue(UtilityFunction.DBNullTodecimal(sheet.Cells(iRow, 10 + NewSectionColno).DisplayText) + UtilityFunction.DBNullTodecimal(sheet.Cells(iRow, 11 + NewSectionColno).DisplayText) + UtilityFunction.DBNullTodecimal(sheet.Cells(iRow, 12 + NewSectionColno).DisplayText))
                                End If
                                dlTotalAmountofPayment = dlTotalAmountofPayment + Val(sheet.Cells(iRow, iColumn).DisplayText.ToString)

                                CheckAmount(iRow, iColumn)
                                ' checkDedAmtValidation runs after CheckAmount on the same cell,
                                ' so it sees the recomputed total when AccYear is before 2026.
                                checkDedAmtValidation(iRow, iColumn)

                                If InStr(sheet.Cells(iRow, iColumn).DisplayText.ToString, ".") > 0 Then
                                    If Len(sheet.Cells(iRow, iColumn).DisplayText.ToString) - 2 > InStr(sheet.Cells(iRow, iColumn).DisplayText.ToString, ".") Then
                                        TotalError = TotalError + 1
                                        sheet.Cells(iRow, iColumn).FillColor = Color.Red
                                        'errStrInvalidAmount
                                        AddErrorInList(strSheetname, iRow + 1, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid Total Amount of tax deducted", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")
                                    End If
                                End If
                                dRow("TotalTaxDeducted") = UtilityFunction.DBNullTodecimal(sheet.Cells(iRow, iColumn).DisplayText)

                            Case 14 + NewSectionColno

                                ' CheckQuarterDate runs on this column only when
                                ' IsChallanNoAvailable does not accept it and the row is not
                                ' marked DELETE. CheckRateAmountNill then runs for every validated
                                ' row, whatever the outcome above.
                                If IsChallanNoAvailable(iRow, iColumn) = True Then

                                    If Val(sheet.Cells(iRow, iColumn).DisplayText) = 0 Then

                                    End If


                                Else

                                    CCode = sheet.Cells(iRow, 27 + NewSectionColno).DisplayText
                                    If UCase(Trim(CCode)) <> "DELETE" Then
                                        CheckQuarterDate(iRow, iColumn)
                                    End If
                                End If

                                CheckRateAmountNill(iRow)

                            Case 15 + NewSectionColno
                                ' Before AccYear 2026 this column is overwritten with the same TDS
                                ' + surcharge + cess sum as column 13 + offset, so the two hold
                                ' equal values. From 2026 the typed value is only passed to
                                ' CheckAmount. This value also decides, at column 18 + offset,
                                ' whether a challan serial is required.
                                sheet.Cells(iRow, iColumn).FillColor = Color.White
                                'Set Value 
                                If Val(AccYear) < 2026 Then
                                    sheet.Cells(iRow, iColumn).SetValue(UtilityFunction.DBNullTodecimal(sheet.Cells(iRow, 10 + NewSectionColno).DisplayText) + UtilityFunction.DBNullTodecimal(sheet.Cells(iRow, 11 + NewSectionColno).DisplayText) + UtilityFunction.DBNullTodecimal(sheet.Cells(iRow, 12 + NewSectionColno).DisplayText))
                                End If

                                CheckAmount(iRow, iColumn)

                            Case 16 + NewSectionColno
                                sheet.Cells(iRow, iColumn).FillColor = Color.White
                                'check Bank  Code

                                checkBankCode(iRow, iColumn)

                            Case 17 + NewSectionColno

                            Case 18 + NewSectionColno
                                ' The challan serial must satisfy IsChallanNoAvailable. In
                                ' addition, when column 15 + offset holds a positive amount such
                                ' as 500, a blank serial is reported by the second check even if
                                ' the first passes.
                                sheet.Cells(iRow, iColumn).FillColor = Color.White
                                If IsChallanNoAvailable(iRow, iColumn) = False Then
                                    sheet.Cells(iRow, iColumn).FillColor = Color.Red
                                    'errinvalidChallanSrNo
                                    AddErrorInList(strSheetname, iRow, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid Challan Serial No. (as per Challan detail)", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")
                                End If

                                If Val(sheet.Cells(iRow, 15 + NewSectionColno).DisplayText.ToString) > 0 Then
                                    If sheet.Cells(iRow, iColumn).DisplayText.ToString = "" Then
                                        sheet.Cells(iRow, iColumn).FillColor = Color.Red
                                        'errinvalidChallanSrNo
                                        AddErrorInList(strSheetname, iRow + 1, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid Challan Serial No. (as per Challan detail) ", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")
                                    End If
                                End If


                            Case 19 + NewSectionColno

                                ' checkForNonDeduction runs first on the reason cell. The checks
                                ' after it use CurrentVal as it stands after that call and report
                                ' against this cell. sectionCode is the raw column 0 text, so
                                ' every section comparison below is exact and case-sensitive.
                                checkForNonDeduction(iRow, iColumn)

                                'Reason for Lower / Higher Deduction 02-01-2023
                                'Get Section Code for comparison
                                Dim sectionCode As String
                                sectionCode = UtilityFunction.DBNullToStr(sheet.Cells(iRow, 0).DisplayText)

                                If AccYear >= 2026 Then 'Reason for Lower/Higher deduction 31st Dec 2024
                                    Dim strRateCode As String = ""
                                    strRateCode = sheet.Cells(iRow, 2).DisplayText

                                    If CurrentVal = "A" Or CurrentVal = "C" Then
                                        Dim ValList As String()
                                        ' Contains on these arrays is an exact string match on the
                                        ' untrimmed display text of column 2, so "1004 " with a
                                        ' trailing space is not found and the cell turns red.
                                        ValList = New String() {"1004", "1039", "1040", "1041", "1042", "1043", "1044", "1045", "1046", "1047", "1048", "1049", "1050", "1051", "1052", "1053", "1054", "1055", "1056", "1057", "1058", "1060", "1062", "1063", "1064", "1065", "1066", "1067"}
                                        If ValList.Contains(strRateCode) = False Then
                                            sheet.Cells(iRow, iColumn).FillColor = Color.Red
                                            AddErrorInList(strSheetname, iRow + 1, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")
                                        End If

                                    ElseIf CurrentVal = "G" Then  'Reason G Invalid in 26QB and 27Q after 1st April 2024
                                        Dim ValList As String()
                                        ValList = New String() {"1057"}
                                        If ValList.Contains(strRateCode) = False Then
                                            sheet.Cells(iRow, iColumn).FillColor = Color.Red
                                            AddErrorInList(strSheetname, iRow + 1, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")
                                        End If

                                    ElseIf CurrentVal = "H" Then  'Reason H Invalid in 26QB and 27Q after 1st April 2024

                                        Dim ValList As String()
                                        ValList = New String() {"1056"}
                                        If ValList.Contains(strRateCode) = False Then
                                            sheet.Cells(iRow, iColumn).FillColor = Color.Red
                                            AddErrorInList(strSheetname, iRow + 1, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")
                                        End If

                                    ElseIf CurrentVal = "I" Then  'Reason i Invalid in 26QB and 27Q after 1st April 2024

                                        Dim ValList As String()
                                        ValList = New String() {"1055"}
                                        If ValList.Contains(strRateCode) = False Then
                                            sheet.Cells(iRow, iColumn).FillColor = Color.Red
                                            AddErrorInList(strSheetname, iRow + 1, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")
                                        End If

                                    ElseIf CurrentVal = "N" Then  'Reason N Invalid in 26QB and 27Q after 1st April 2024

                                        Dim ValList As String()
                                        ValList = New String() {"1064", "1065"}
                                        If ValList.Contains(strRateCode) = False Then
                                            sheet.Cells(iRow, iColumn).FillColor = Color.Red
                                            AddErrorInList(strSheetname, iRow + 1, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")
                                        End If

                                    ElseIf CurrentVal = "O" Then  'Reason O Valid only for 1046 (in 26QB and 27Q after 1st April 2024

                                        If strRateCode <> "1046" Then
                                            sheet.Cells(iRow, iColumn).FillColor = Color.Red
                                            AddErrorInList(strSheetname, iRow + 1, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")
                                        End If

                                    ElseIf CurrentVal = "Y" Then  'Reason Y Invalid in 26QB and 27Q after 1st April 2024

                                        Dim ValList As String()
                                        ValList = New String() {"1004", "1058", "1059", "1062", "1063", "1066", "1067"}
                                        If ValList.Contains(strRateCode) = False Then
                                            sheet.Cells(iRow, iColumn).FillColor = Color.Red
                                            AddErrorInList(strSheetname, iRow + 1, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")
                                        End If

                                    ElseIf CurrentVal = "Z" Then  'Reason Z Invalid in 26QB and 27Q after 1st April 2024


                                        If strRateCode <> "1057" Then

                                            sheet.Cells(iRow, iColumn).FillColor = Color.Red
                                            AddErrorInList(strSheetname, iRow + 1, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")
                                        End If

                                    ElseIf (CheckNewTDSRate26QBefore14May20(sheet.Cells(iRow, 0).DisplayText.ToString, sheet.Cells(iRow, 8 + NewSectionColno).DisplayText.ToString) = False) Then

                                        If CurrentVal = "" And ((sheet.Cells(iRow, 19 + NewSectionColno).DisplayText.ToString.Trim = "")) Then
                                            sheet.Cells(iRow, 19 + NewSectionColno).FillColor = Color.Red
                                            AddErrorInList(strSheetname, iRow + 1, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")
                                        End If

                                    End If

                                Else
                                    ' Before AccYear 2026, a 194N row with rate 0 and no challan
                                    ' serial (column 18 + offset read as 0) is checked against the
                                    ' payment date in column 6 + offset. Before the cutoff literal
                                    ' the reason must not be "N"; on or after it the reason must
                                    ' not be blank. Example: rate 0 with a blank reason, paid
                                    ' after the cutoff, is red.
                                    If (UtilityFunction.DBNullTodouble(sheet.Cells(iRow, 8 + NewSectionColno).DisplayText) = 0) And Val(UtilityFunction.DBNullTodouble(sheet.Cells(iRow, 18 + NewSectionColno).DisplayText)) = 0 Then
                                        If UtilityFunction.DBNullToStr(sheet.Cells(iRow, 0).DisplayText).ToString = "194N" Then
                                            If UtilityFunction.DBNullToStr(sheet.Cells(iRow, iColumn).DisplayText) = "N" And UtilityFunction.DBNullToStr(sheet.Cells(iRow, 6 + NewSectionColno).DisplayText) <> "" AndAlso CDate(UtilityFunction.DBNullToStr(sheet.Cells(iRow, 6 + NewSectionColno).DisplayText)) < CDate("01/09/2019") Then
                                                sheet.Cells(iRow, iColumn).FillColor = Color.Red
                                                AddErrorInList(strSheetname, iRow + 1, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")
                                                'errStrInvalidReasonForLessHigherDeduction
                                            ElseIf UtilityFunction.DBNullToStr(sheet.Cells(iRow, iColumn).DisplayText) = "" And UtilityFunction.DBNullToStr(sheet.Cells(iRow, 6 + NewSectionColno).DisplayText) <> "" AndAlso CDate(UtilityFunction.DBNullToStr(sheet.Cells(iRow, 6 + NewSectionColno).DisplayText)) >= CDate("01/09/2019") Then
                                                sheet.Cells(iRow, iColumn).FillColor = Color.Red
                                                AddErrorInList(strSheetname, iRow + 1, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")
                                                'errStrInvalidReasonForLessHigherDeduction
                                            End If
                                        End If
                                    End If

                                    ' From AccYear 2020 a rate below a fixed floor needs a reason
                                    ' letter. The floors are 3.75 for 194LBA-A, 7.5 for 194LBA-B,
                                    ' 22.5 for 194LBA-C and 10 for 196D(1A). The 194LBA sections
                                    ' accept O, A or G, and 196D(1A) accepts H or A. Example:
                                    ' 194LBA-B at 5 with reason "A" passes, and with a blank
                                    ' reason it is red; at 7.5 no reason is needed.
                                    If AccYear >= 2020 Then
                                        If sectionCode = "194LBA-A" And Val(dRate194LBA_A) < 3.75 Then

                                            'errStrInvalidReasonForLessHigherDeduction
                                            If Not (CurrentVal = "O" Or CurrentVal = "A" Or CurrentVal = "G") Then
                                                sheet.Cells(iRow, iColumn).FillColor = Color.Red
                                                AddErrorInList(strSheetname, iRow + 1, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")
                                            End If

                                        ElseIf sectionCode = "194LBA-B" And Val(dRate194LBA_A) < 7.5 Then

                                            'errStrInvalidReasonForLessHigherDeduction
                                            If Not (CurrentVal = "O" Or CurrentVal = "A" Or CurrentVal = "G") Then
                                                'errStrInvalidReasonForLessHigherDeduction
                                                sheet.Cells(iRow, iColumn).FillColor = Color.Red
                                                AddErrorInList(strSheetname, iRow + 1, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")
                                            End If

                                        ElseIf sectionCode = "194LBA-C" And Val(dRate194LBA_A) < 22.5 Then

                                            'errStrInvalidReasonForLessHigherDeduction
                                            If Not (CurrentVal = "O" Or CurrentVal = "A" Or CurrentVal = "G") Then
                                                sheet.Cells(iRow, iColumn).FillColor = Color.Red
                                                'errStrInvalidReasonForLessHigherDeduction
                                                AddErrorInList(strSheetname, iRow + 1, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")
                                            End If

                                        ElseIf sectionCode = "196D(1A)" And Val(dRate194LBA_A) < 10 Then

                                            'errStrInvalidReasonForLessHigherDeduction
                                            If Not (CurrentVal = "H" Or CurrentVal = "A") Then
                                                sheet.Cells(iRow, iColumn).FillColor = Color.Red
                                                'errStrInvalidReasonForLessHigherDeduction
                                                AddErrorInList(strSheetname, iRow + 1, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")
                                            End If

                                        End If
                                    End If

                                    If AccYear >= 2021 Then
                                        Dim lstDRate384B As Double = Val(sheet.Cells(iRow, 8 + NewSectionColno).DisplayText.Trim)
                                        Dim lstrRemittance As String = sheet.Cells(iRow, 42 + NewSectionColno).DisplayText.Trim
                                        If sectionCode = "196D" Then
                                            If UtilityFunction.DBNullToStr(sheet.Cells(iRow, 6 + NewSectionColno).DisplayText) <> "" AndAlso CDate(UtilityFunction.DBNullToStr(sheet.Cells(iRow, 6 + NewSectionColno).DisplayText)) >= CDate("01/04/2021") And CurrentVal.ToUpper <> "B" And CurrentVal.ToUpper <> "I" And lstDRate384B = 0 Then
                                                sheet.Cells(iRow, iColumn).FillColor = Color.Red
                                                AddErrorInList(strSheetname, iRow + 1, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")
                                            ElseIf UtilityFunction.DBNullToStr(sheet.Cells(iRow, 6 + NewSectionColno).DisplayText) <> "" AndAlso CDate(UtilityFunction.DBNullToStr(sheet.Cells(iRow, 6 + NewSectionColno).DisplayText)) >= CDate("01/04/2021") And CurrentVal.ToUpper <> "A" And lstDRate384B > 0 And lstDRate384B < 20 And lstrRemittance <> "B" Then
                                                sheet.Cells(iRow, iColumn).FillColor = Color.Red
                                                'errStrInvalidReasonForLessHigherDeduction
                                                AddErrorInList(strSheetname, iRow + 1, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")
                                            End If
                                        End If
                                    End If

                                    ' This rule covers 194NF rows with rate 0, no challan serial
                                    ' and nothing in column 14 + offset. Before the cutoff literal
                                    ' reason "M" is wrong; on or after it "M" is required, and any
                                    ' other value, blank included, is red.
                                    If UtilityFunction.DBNullTodouble(sheet.Cells(iRow, 8 + NewSectionColno).DisplayText) = 0 And Val(UtilityFunction.DBNullTodouble(sheet.Cells(iRow, 18 + NewSectionColno).DisplayText)) = 0 And Trim(sheet.Cells(iRow, 14 + NewSectionColno).DisplayText.ToString) = "" Then
                                        If sectionCode = "194NF" Then
                                            If CurrentVal = "M" And UtilityFunction.DBNullToStr(sheet.Cells(iRow, 6 + NewSectionColno).DisplayText) <> "" AndAlso CDate(UtilityFunction.DBNullToStr(sheet.Cells(iRow, 6 + NewSectionColno).DisplayText)) < CDate("01/07/2020") Then
                                                sheet.Cells(iRow, iColumn).FillColor = Color.Red
                                                'errStrInvalidReasonForLessHigherDeduction
                                                AddErrorInList(strSheetname, iRow + 1, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")
                                            ElseIf (CurrentVal = "" Or CurrentVal <> "M") And UtilityFunction.DBNullToStr(sheet.Cells(iRow, 6 + NewSectionColno).DisplayText) <> "" AndAlso CDate(UtilityFunction.DBNullToStr(sheet.Cells(iRow, 6 + NewSectionColno).DisplayText)) >= CDate("01/07/2020") Then
                                                sheet.Cells(iRow, iColumn).FillColor = Color.Red
                                                'errStrInvalidReasonForLessHigherDeduction
                                                AddErrorInList(strSheetname, iRow + 1, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")
                                            End If
                                        End If
                                    End If

                                    'Check Date
                                    If sheet.Cells(iRow, 14 + NewSectionColno).DisplayText.ToString <> "" Then

                                        ' When column 14 + offset holds a date, one of two rate
                                        ' functions applies depending on whether it falls between
                                        ' the two literals. Inside that window, non-194NF rows
                                        ' with a positive amount whose rate fails
                                        ' CheckNewTDSRate26Q need a reason. Outside it, rows with
                                        ' a positive amount whose rate fails
                                        ' CheckNewTDSRate26QBefore14May20 need one, except 196D
                                        ' rows whose column 42 + offset is "B". In both cases the
                                        ' rate cell (8 + offset) is painted red while the error is
                                        ' logged against this cell.
                                        If CDate(UtilityFunction.DBNullToStr(sheet.Cells(iRow, 14 + NewSectionColno).DisplayText)) >= CDate("14/05/2020") And CDate(UtilityFunction.DBNullToStr(sheet.Cells(iRow, 14 + NewSectionColno).DisplayText)) < CDate("01/04/2021") Then

                                            If (sectionCode <> "194NF") Then
                                                If (Val(sheet.Cells(iRow, 5 + NewSectionColno).DisplayText) > 0) AndAlso (CheckNewTDSRate26Q(sheet.Cells(iRow, 0).DisplayText.ToString, sheet.Cells(iRow, 8 + NewSectionColno).DisplayText.ToString) = False) Then
                                                    If (CurrentVal = "") Then
                                                        sheet.Cells(iRow, 8 + NewSectionColno).FillColor = Color.Red
                                                        AddErrorInList(strSheetname, iRow + 1, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")
                                                    End If
                                                End If
                                            End If
                                        ElseIf Val(sheet.Cells(iRow, 5 + NewSectionColno).DisplayText) > 0 Then

                                            Dim lstDRate384B As String = sheet.Cells(iRow, 42 + NewSectionColno).DisplayText.Trim
                                            If CheckNewTDSRate26QBefore14May20(sheet.Cells(iRow, 0).DisplayText.ToString, sheet.Cells(iRow, 8 + NewSectionColno).DisplayText.ToString) = False Then
                                                If (CurrentVal = "") Then
                                                    If sectionCode = "196D" And lstDRate384B <> "B" Then
                                                        sheet.Cells(iRow, 8 + NewSectionColno).FillColor = Color.Red
                                                        'errStrInvalidReasonForLessHigherDeduction
                                                        AddErrorInList(strSheetname, iRow + 1, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")
                                                    ElseIf sectionCode <> "196D" Then
                                                        sheet.Cells(iRow, 8 + NewSectionColno).FillColor = Color.Red
                                                        'errStrInvalidReasonForLessHigherDeduction
                                                        AddErrorInList(strSheetname, iRow + 1, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If

                                    ' From AccYear 2010 the reason is compared with the action
                                    ' code re-read from column 27 + offset. The MODIFY branch
                                    ' comes first, so only ADD rows reach the ADD-or-MODIFY branch
                                    ' further down.
                                    If Val(AccYear) > 2009 Then

                                        CCode = sheet.Cells(iRow, 27 + NewSectionColno).DisplayText.ToString
                                        If UCase(Trim(CCode)) = "DELETE" Then
                                            If UCase(Trim(sheet.Cells(iRow, 27 + NewSectionColno).DisplayText.ToString)) = "C" Then
                                                AddErrorInList(strSheetname, iRow, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid ReasonForNonDeduction", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")
                                            End If
                                        ElseIf UCase(Trim(CCode)) = "MODIFY" Then
                                            If Trim(sheet.Cells(iRow, iColumn).DisplayText.ToString) <> "" Then
                                                If UCase(Trim(sheet.Cells(iRow, iColumn).DisplayText.ToString)) = "C" Then
                                                    Dim lstrOldTDSRate As Integer = Val(Trim(sheet.Cells(iRow, 13 + NewSectionColno).DisplayText.ToString))
                                                    Dim lstrNewTDSRate As Integer = Val(Trim(sheet.Cells(iRow, 21 + NewSectionColno).DisplayText.ToString))
                                                    Dim lstrOldCOCase As Integer = Val(Trim(sheet.Cells(iRow, 15 + NewSectionColno).DisplayText.ToString))
                                                    Dim lstrNewCOCase As Integer = Val(Trim(sheet.Cells(iRow, 24 + NewSectionColno).DisplayText.ToString))
                                                End If
                                            Else
                                                If Trim(sheet.Cells(iRow, iColumn).DisplayText.ToString) = "" Then
                                                    If UCase(Trim(sheet.Cells(iRow, 3 + NewSectionColno).DisplayText.ToString)) = "PANNOTAVBL" Or UCase(Trim(sheet.Cells(iRow, 3 + NewSectionColno).DisplayText.ToString)) = "PANINVALID" Or UCase(Trim(sheet.Cells(iRow, 3 + NewSectionColno).DisplayText.ToString)) = "PANAPPLIED" Then
                                                        If Val(Trim(sheet.Cells(iRow, 9 + NewSectionColno).DisplayText.ToString)) > 19 Then
                                                            If Trim(sheet.Cells(iRow, iColumn).DisplayText.ToString) <> "" Then
                                                            End If

                                                        End If
                                                    End If
                                                    If Trim(sheet.Cells(iRow, iColumn).DisplayText.ToString) <> "" Then
                                                        If UCase(Trim(sheet.Cells(iRow, iColumn).DisplayText.ToString)) <> "C" Then
                                                            AddErrorInList(strSheetname, iRow, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid ReasonForNonDeduction", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")
                                                        End If
                                                    End If

                                                End If
                                            End If
                                        ElseIf UCase(Trim(CCode)) = "ADD" Or UCase(Trim(CCode)) = "MODIFY" Then
                                            If UCase(Trim(sheet.Cells(iRow, 2 + NewSectionColno).DisplayText.ToString)) = "PANNOTAVBL" Or UCase(Trim(sheet.Cells(iRow, 2 + NewSectionColno).DisplayText.ToString)) = "PANINVALID" Or UCase(Trim(sheet.Cells(iRow, 2 + NewSectionColno).DisplayText.ToString)) = "PANAPPLIED" Then
                                                If Val(Trim(sheet.Cells(iRow, 8 + NewSectionColno).DisplayText.ToString)) > 19 Then
                                                    If Trim(sheet.Cells(iRow, iColumn).DisplayText.ToString) <> "" Then
                                                    End If
                                                Else
                                                End If
                                                If Trim(sheet.Cells(iRow, iColumn).DisplayText.ToString) <> "" Then
                                                    If UCase(Trim(sheet.Cells(iRow, iColumn).DisplayText.ToString)) <> "C" Then
                                                        AddErrorInList(strSheetname, iRow, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid ReasonForNonDeduction", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")
                                                    End If
                                                End If
                                            Else
                                                CCode = sheet.Cells(iRow, 27 + NewSectionColno).DisplayText.ToString
                                                If UCase(Trim(CCode)) = "DELETE" Then
                                                    If Trim(sheet.Cells(iRow, iColumn).DisplayText.ToString) <> "" Then

                                                    End If
                                                End If

                                                If Trim(sheet.Cells(iRow, iColumn).DisplayText.ToString) <> "" Then
                                                    'checking condition for important fields
                                                    If Not (UCase(Trim(sheet.Cells(iRow, iColumn).DisplayText.ToString)) = "A" Or UCase(Trim(sheet.Cells(iRow, iColumn).DisplayText.ToString)) = "B" _
                                                                Or UCase(Trim(sheet.Cells(iRow, iColumn).DisplayText.ToString)) = "I" Or UCase(Trim(sheet.Cells(iRow, iColumn).DisplayText.ToString)) = "H") Then
                                                        AddErrorInList(strSheetname, iRow, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid ReasonForNonDeduction", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")
                                                    End If
                                                End If
                                            End If
                                        End If

                                    End If
                                End If
                            ' Columns from 20 + offset upward, except 27 + offset, are grouped in
                            ' this Case and split again by the inner Select Case. A listed column
                            ' with no inner Case gets no check.
                            Case 20 + NewSectionColno, 21 + NewSectionColno, 22 + NewSectionColno, 23 + NewSectionColno, 24 + NewSectionColno, 25 + NewSectionColno, 26 + NewSectionColno, 28 + NewSectionColno, 29 + NewSectionColno, 31 + NewSectionColno, 32 + NewSectionColno, 33 + NewSectionColno, 34 + NewSectionColno, 35 + NewSectionColno, 36 + NewSectionColno, 37 + NewSectionColno, 38 + NewSectionColno, 39 + NewSectionColno, 40 + NewSectionColno, 43 + NewSectionColno, 44 + NewSectionColno, 46 + NewSectionColno, 47 + NewSectionColno, 48 + NewSectionColno, 49 + NewSectionColno, 50 + NewSectionColno, 51 + NewSectionColno, 52 + NewSectionColno, 53 + NewSectionColno

                                Select Case iColumn

                                    Case 20 + NewSectionColno
                                        If UCase(Trim(sheet.Cells(iRow, iColumn).DisplayText.ToString)) = "B" AndAlso Not (UCase(Trim(sheet.Cells(iRow, iColumn).DisplayText.ToString)) = "") Then
                                            If CDate(Trim(sheet.Cells(iRow, 14 + NewSectionColno).DisplayText.ToString)) >= CDate("01/10/2015") Then
                                                If (Microsoft.VisualBasic.Left(UCase(Trim(sheet.Cells(iRow, 20 + NewSectionColno).DisplayText.ToString)), 1) = "G" Or Microsoft.VisualBasic.Left(UCase(Trim(sheet.Cells(iRow, 20 + NewSectionColno).DisplayText.ToString)), 1) = "H") _
                                                                And Len(Trim(sheet.Cells(iRow, iColumn).DisplayText.ToString)) = 10 Then
                                                End If
                                            End If
                                        End If

                                    Case 22 + NewSectionColno

                                        ' At column 22 + offset, Answer is loaded from the
                                        ' nature-of-remittance column (43 + offset) ahead of that
                                        ' column's own Case. This lets columns 34 to 37 plus the
                                        ' offset test the nature earlier in the same row.
                                        ' Re-reading CCode keeps it equal to this row's action
                                        ' code.
                                        CCode = sheet.Cells(iRow, 27 + NewSectionColno).DisplayText.ToString
                                        If UCase(Trim(CCode)) = "ADD" Then
                                            'Check Nature of Remittance 

                                        End If
                                        Answer = UtilityFunction.DBNullToStr(sheet.Cells(iRow, 43 + NewSectionColno).DisplayText)

                                    Case 29 + NewSectionColno
                                        ' strPanStatus starts again from column 29 + offset, and
                                        ' the next Cases append their columns joined by single
                                        ' spaces. The column 34 and 35 checks read it as one
                                        ' string.
                                        strPanStatus = Trim(sheet.Cells(iRow, iColumn).DisplayText.ToString)
                                    Case 30 + NewSectionColno
                                        strPanStatus = strPanStatus & " " & Trim(sheet.Cells(iRow, iColumn).DisplayText.ToString)
                                    Case 31 + NewSectionColno
                                        strPanStatus = strPanStatus & " " & Trim(sheet.Cells(iRow, iColumn).DisplayText.ToString)
                                    Case 32 + NewSectionColno
                                        strPanStatus = strPanStatus & " " & Trim(sheet.Cells(iRow, iColumn).DisplayText.ToString)
                                    Case 33 + NewSectionColno
                                        strPanStatus = strPanStatus & " " & Trim(sheet.Cells(iRow, iColumn).DisplayText.ToString)
                                    Case 34 + NewSectionColno
                                        strPanStatus = strPanStatus & " " & Trim(sheet.Cells(iRow, iColumn).DisplayText.ToString)
                                        ' 194LC rows skip every remittance check in this column.
                                        ' For ADD and MODIFY rows from AccYear 2026,
                                        ' CheckSectionRemittnce takes the code in column 2 and
                                        ' Answer and returns text, and a 196D row is flagged only
                                        ' when that text is "False". For 2021 to 2025, a 196D row
                                        ' needs the trimmed Answer to be exactly "INTEREST
                                        ' PAYMENT" or "DIVIDEND"; the error names column 43 +
                                        ' offset, but this cell is the one painted.
                                        If Trim(sheet.Cells(iRow, 0).DisplayText.ToString) = "194LC" Then

                                        ElseIf UCase(Trim(CCode)) = "ADD" Or UCase(Trim(CCode)) = "MODIFY" Then
                                            If AccYear >= 2026 Then ' 26th Amendment
                                                NatureOfRemittance = CheckSectionRemittnce(sheet.Cells(iRow, 2).Value.ToString(), Answer)

                                                If UtilityFunction.DBNullToStr(sheet.Cells(iRow, 0).DisplayText) = "196D" AndAlso NatureOfRemittance = "False" Then
                                                    sheet.Cells(iRow, iColumn).FillColor = Color.Red
                                                    'errStrInvalidNatureofRemi
                                                    AddErrorInList(strSheetname, iRow + 1, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid Nature of remittance", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")
                                                End If
                                            ElseIf AccYear >= 2021 Then 'Changes in 25th amendment

                                                If UtilityFunction.DBNullToStr(sheet.Cells(iRow, 0).DisplayText) = "196D" Then
                                                    If Trim(Answer) <> UCase("INTEREST PAYMENT") And Trim(Answer) <> "DIVIDEND" Then
                                                        sheet.Cells(iRow, iColumn).FillColor = Color.Red
                                                        'errStrInvalidNatureofRemi
                                                        AddErrorInList(strSheetname, iRow + 1, sheet.Cells(iRow, 43 + NewSectionColno).DisplayText.ToString, "Invalid Nature of remittance", sheet.Cells(iRow, 43 + NewSectionColno).GetReferenceA1().ToString, "0")
                                                    End If
                                                End If
                                            End If

                                            ' lRateAmount20 is 0 when both the amount and the rate
                                            ' are 0 and equals the amount otherwise. Example:
                                            ' amount 0 with rate 5 gives 0, and amount 800 with
                                            ' rate 0 gives 800.
                                            Dim lRateAmount20 As Double
                                            If UtilityFunction.DBNullTodouble(sheet.Cells(iRow, 5 + NewSectionColno).DisplayText) = 0 And UtilityFunction.DBNullTodouble(sheet.Cells(iRow, 8 + NewSectionColno).DisplayText) = 0 Then
                                                lRateAmount20 = 0
                                            Else
                                                lRateAmount20 = UtilityFunction.DBNullTodouble(sheet.Cells(iRow, 5 + NewSectionColno).DisplayText)
                                            End If

                                            ' From AccYear 2013, with a rate under 20, Answer is
                                            ' compared with seven natures: technical services
                                            ' fees, long- and short-term capital gains, interest,
                                            ' royalty, and the two 115AB/115AC gains. When it
                                            ' matches one and the PAN is a placeholder with an
                                            ' empty strPanStatus, errors are logged for columns 28
                                            ' to 33 plus the offset. Apart from the last 115AC
                                            ' test, the trimmed Answer is compared as typed, so
                                            ' lower-case text does not match.
                                            If AccYear >= 2013 And Val(Trim(sheet.Cells(iRow, 8 + NewSectionColno).DisplayText.ToString)) < 20 Then
                                                If Trim(Answer) <> "" Then
                                                    If Trim(Answer) <> UCase("FEES FOR TECHNICAL SERVICES/ FEES FOR INCLUDED SERVICES") And Trim(Answer) <> UCase("LONG TERM CAPITAL GAINS") _
                                                        And Trim(Answer) <> UCase("SHORT TERM CAPITAL GAINS") And Trim(Answer) <> UCase("INTEREST PAYMENT") And Trim(Answer) <> "ROYALTY" And Trim(Answer) <> UCase("LONG-TERM CAPITAL GAINS ARISING FROM TRANSFER OF UNITS REFERRED TO IN SECTION 115AB") _
                                                        And Trim(Answer) <> "LONG-TERM CAPITAL GAINS ARISING FROM TRANSFER OF SUCH BOND OR GLOBAL DEPOSITORY RECEIPTS REFERRED TO IN SECTION 115AC" Then

                                                        If (UCase(Trim(strPAN)) = "PANNOTAVBL" Or UCase(Trim(strPAN)) = "PANINVALID" Or UCase(Trim(strPAN)) = "PANAPPLIED") And lRateAmount20 > 0 Then

                                                        End If
                                                    Else
                                                        If Trim(Answer) = UCase("FEES FOR TECHNICAL SERVICES/ FEES FOR INCLUDED SERVICES") Or Trim(Answer) = UCase("LONG TERM CAPITAL GAINS") _
                                                    Or Trim(Answer) = UCase("SHORT TERM CAPITAL GAINS") Or Trim(Answer) = UCase("INTEREST PAYMENT") Or Trim(Answer) = "ROYALTY" Or Trim(Answer) = UCase("LONG-TERM CAPITAL GAINS ARISING FROM TRANSFER OF UNITS REFERRED TO IN SECTION 115AB") _
                                                    Or Trim(Answer).ToUpper = "LONG-TERM CAPITAL GAINS ARISING FROM TRANSFER OF SUCH BOND OR GLOBAL DEPOSITORY RECEIPTS REFERRED TO IN SECTION 115AC" Then
                                                            If (UCase(Trim(strPAN)) = "PANNOTAVBL" Or UCase(Trim(strPAN)) = "PANINVALID" Or UCase(Trim(strPAN)) = "PANAPPLIED") And Trim(strPanStatus) = "" Then

                                                                AddErrorInList(strSheetname, iRow, sheet.Cells(iRow, 28 + NewSectionColno).DisplayText.ToString, "Invalid ReasonForNonDeduction", sheet.Cells(iRow, (28 + NewSectionColno)).GetReferenceA1().ToString, "0")
                                                                AddErrorInList(strSheetname, iRow, sheet.Cells(iRow, 29 + NewSectionColno).DisplayText.ToString, "Invalid ReasonForNonDeduction", sheet.Cells(iRow, (29 + NewSectionColno)).GetReferenceA1().ToString, "0")
                                                                AddErrorInList(strSheetname, iRow, sheet.Cells(iRow, 30 + NewSectionColno).DisplayText.ToString, "Invalid ReasonForNonDeduction", sheet.Cells(iRow, (30 + NewSectionColno)).GetReferenceA1().ToString, "0")
                                                                AddErrorInList(strSheetname, iRow, sheet.Cells(iRow, 31 + NewSectionColno).DisplayText.ToString, "Invalid ReasonForNonDeduction", sheet.Cells(iRow, (31 + NewSectionColno)).GetReferenceA1().ToString, "0")
                                                                AddErrorInList(strSheetname, iRow, sheet.Cells(iRow, 32 + NewSectionColno).DisplayText.ToString, "Invalid ReasonForNonDeduction", sheet.Cells(iRow, (32 + NewSectionColno)).GetReferenceA1().ToString, "0")
                                                                AddErrorInList(strSheetname, iRow, sheet.Cells(iRow, 33 + NewSectionColno).DisplayText.ToString, "Invalid ReasonForNonDeduction", sheet.Cells(iRow, (33 + NewSectionColno)).GetReferenceA1().ToString, "0")


                                                            End If
                                                        End If
                                                    End If
                                                End If


                                            End If

                                        End If

                                    Case 35 + NewSectionColno
                                        ' Column 35 + offset applies that nature list to non-194LC
                                        ' ADD and MODIFY rows from AccYear 2016 with a rate under
                                        ' 20. A placeholder PAN with a blank section or an empty
                                        ' strPanStatus then logs an error against column 34 +
                                        ' offset.
                                        If Trim(sheet.Cells(iRow, 0).DisplayText.ToString) <> "194LC" Then
                                            If UCase(Trim(CCode)) = "ADD" Or UCase(Trim(CCode)) = "MODIFY" Then
                                                If AccYear >= 2016 And Val(Trim(sheet.Cells(iRow, 8 + NewSectionColno).DisplayText.ToString)) < 20 Then
                                                    If Trim(Answer) = UCase("FEES FOR TECHNICAL SERVICES/ FEES FOR INCLUDED SERVICES") Or Trim(Answer) = UCase("LONG TERM CAPITAL GAINS") _
                                                                                Or Trim(Answer) = UCase("SHORT TERM CAPITAL GAINS") Or Trim(Answer) = UCase("INTEREST PAYMENT") Or Trim(Answer) = "ROYALTY" Or Trim(Answer) = UCase("LONG-TERM CAPITAL GAINS ARISING FROM TRANSFER OF UNITS REFERRED TO IN SECTION 115AB") _
                                                    Or Trim(Answer).ToUpper = "LONG-TERM CAPITAL GAINS ARISING FROM TRANSFER OF SUCH BOND OR GLOBAL DEPOSITORY RECEIPTS REFERRED TO IN SECTION 115AC" Then
                                                        If (UCase(Trim(strPAN)) = "PANNOTAVBL" Or UCase(Trim(strPAN)) = "PANINVALID" Or UCase(Trim(strPAN)) = "PANAPPLIED") And (Trim(sheet.Cells(iRow, 0).DisplayText.ToString) = "" Or Trim(strPanStatus) = "") Then

                                                            'errStrInvalidNatureofRemi
                                                            AddErrorInList(strSheetname, iRow, sheet.Cells(iRow, 34 + NewSectionColno).DisplayText.ToString, "Invalid Nature of remittance", sheet.Cells(iRow, (34 + NewSectionColno)).GetReferenceA1().ToString, "0")
                                                        End If
                                                    End If

                                                End If
                                            End If
                                        End If
                                    Case 36 + NewSectionColno
                                        If Trim(sheet.Cells(iRow, 0).DisplayText.ToString) <> "194LC" Then
                                            If UCase(Trim(CCode)) = "ADD" Or UCase(Trim(CCode)) = "MODIFY" Then
                                                If AccYear >= 2016 And Val(Trim(sheet.Cells(iRow, 8 + NewSectionColno).DisplayText.ToString)) < 20 Then
                                                    If Trim(Answer) = UCase("FEES FOR TECHNICAL SERVICES/ FEES FOR INCLUDED SERVICES") Or Trim(Answer) = UCase("LONG TERM CAPITAL GAINS") _
                                                          Or Trim(Answer) = UCase("SHORT TERM CAPITAL GAINS") Or Trim(Answer) = UCase("INTEREST PAYMENT") Or Trim(Answer) = "ROYALTY" Or Trim(Answer) = UCase("LONG-TERM CAPITAL GAINS ARISING FROM TRANSFER OF UNITS REFERRED TO IN SECTION 115AB") _
                                                    Or Trim(Answer).ToUpper = "LONG-TERM CAPITAL GAINS ARISING FROM TRANSFER OF SUCH BOND OR GLOBAL DEPOSITORY RECEIPTS REFERRED TO IN SECTION 115AC" Then

                                                        If (UCase(Trim(strPAN)) = "PANNOTAVBL" Or UCase(Trim(strPAN)) = "PANINVALID" Or UCase(Trim(strPAN)) = "PANAPPLIED") And (Trim(sheet.Cells(iRow, iColumn).DisplayText.ToString) = "" Or strPanStatus = "") Then

                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Case 37 + NewSectionColno

                                        If Trim(sheet.Cells(iRow, 0).DisplayText.ToString) <> "194LC" Then
                                            If UCase(Trim(CCode)) = "ADD" Or UCase(Trim(CCode)) = "MODIFY" Then
                                                If AccYear >= 2016 And Val(Trim(sheet.Cells(iRow, 8 + NewSectionColno).DisplayText.ToString)) < 20 Then
                                                    If Trim(Answer) = UCase("FEES FOR TECHNICAL SERVICES/ FEES FOR INCLUDED SERVICES") Or Trim(Answer) = UCase("LONG TERM CAPITAL GAINS") _
                                               Or Trim(Answer) = UCase("SHORT TERM CAPITAL GAINS") Or Trim(Answer) = UCase("INTEREST PAYMENT") Or Trim(Answer) = "ROYALTY" Or Trim(Answer) = UCase("LONG-TERM CAPITAL GAINS ARISING FROM TRANSFER OF UNITS REFERRED TO IN SECTION 115AB") _
                                                    Or Trim(Answer).ToUpper = "LONG-TERM CAPITAL GAINS ARISING FROM TRANSFER OF SUCH BOND OR GLOBAL DEPOSITORY RECEIPTS REFERRED TO IN SECTION 115AC" Then

                                                        If (UCase(Trim(strPAN)) = "PANNOTAVBL" Or UCase(Trim(strPAN)) = "PANINVALID" Or UCase(Trim(strPAN)) = "PANAPPLIED") And (Trim(sheet.Cells(iRow, iColumn).DisplayText.ToString) = "" Or strPanStatus = "") Then

                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If

                                    Case 43 + NewSectionColno
                                        ' Answer is re-read here. From AccYear 2021, 196D rows are
                                        ' judged by CheckSectionRemittnce from 2026 and by the
                                        ' interest-or-dividend rule before that. Other sections
                                        ' are checked by CheckSectionRemittnce only when column 2
                                        ' holds one of the TDSRateWithoutPAN codes.
                                        Answer = UtilityFunction.DBNullToStr(sheet.Cells(iRow, 43 + NewSectionColno).DisplayText)

                                        If AccYear >= 2021 Then
                                            If UtilityFunction.DBNullToStr(sheet.Cells(iRow, 0).DisplayText) = "196D" Then
                                                If Val(AccYear) >= 2026 Then ' 26th Amendment
                                                    NatureOfRemittance = CheckSectionRemittnce(sheet.Cells(iRow, 2).Value.ToString(), Answer)
                                                    If NatureOfRemittance = "False" Then
                                                        sheet.Cells(iRow, iColumn).FillColor = Color.Red
                                                        'errStrInvalidNatureofRemi
                                                        AddErrorInList(strSheetname, iRow + 1, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid Nature of remittance", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")
                                                    End If
                                                Else
                                                    If Trim(Answer) <> UCase("INTEREST PAYMENT") And Trim(Answer) <> "DIVIDEND" Then
                                                        sheet.Cells(iRow, iColumn).FillColor = Color.Red
                                                        'errStrInvalidNatureofRemi
                                                        AddErrorInList(strSheetname, iRow + 1, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid Nature of remittance", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")
                                                    End If
                                                End If
                                            Else
                                                ' The array is typed Integer but written with string
                                                ' literals, so each literal is converted to a
                                                ' number. Val reads column 2 as 0 when it holds a
                                                ' PAN (the layout before 2026), so no code matches.
                                                Dim TDSRateWithoutPAN As Integer() = {"1040", "1041", "1042", "1043", "1044", "1045", "1046", "1048", "1049", "1050", "1051", "1052", "1053", "1054", "1055", "1056", "1057"}
                                                If (TDSRateWithoutPAN.Contains(Val(sheet.Cells(iRow, 2).Value.ToString()))) Then
                                                    NatureOfRemittance = CheckSectionRemittnce(sheet.Cells(iRow, 2).Value.ToString(), Answer)
                                                    If NatureOfRemittance = "False" Then
                                                        sheet.Cells(iRow, iColumn).FillColor = Color.Red
                                                        'errStrInvalidNatureofRemi
                                                        AddErrorInList(strSheetname, iRow + 1, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid Nature of remittance", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")
                                                    End If
                                                End If
                                            End If
                                        End If

                                        'Nature of Remittance
                                        If AccYear > 2012 Then
                                            If UCase(Trim(sheet.Cells(iRow, iColumn).DisplayText.ToString)) = "" Then
                                                If UCase(Trim(CCode)) = "ADD" Or UCase(Trim(CCode)) = "MODIFY" Then
                                                End If
                                            ElseIf UCase(Trim(sheet.Cells(iRow, iColumn).DisplayText.ToString)) = "A" Or UCase(Trim(sheet.Cells(iRow, iColumn).DisplayText.ToString)) = "B" Then
                                            End If
                                        End If
                                    Case 44 + NewSectionColno

                                        Answer = ""
                                        If AccYear > 2012 AndAlso Trim(sheet.Cells(iRow, 0).DisplayText.ToString) <> "194LC" Then

                                            CCode = sheet.Cells(iRow, 27 + NewSectionColno).DisplayText.ToString
                                            If UCase(Trim(CCode)) = "ADD" Or UCase(Trim(CCode)) = "MODIFY" Then
                                                If Trim(Answer) = "" Then
                                                End If
                                            End If
                                        End If


                                        If Trim(sheet.Cells(iRow, 0).DisplayText.ToString) <> "194LC" Then
                                            If UCase(Trim(CCode)) = "ADD" Or UCase(Trim(CCode)) = "MODIFY" Then
                                                If Trim(Answer) <> "" Then
                                                    If Trim(Answer) = UCase("FEES FOR TECHNICAL SERVICES/ FEES FOR INCLUDED SERVICES") Or Trim(Answer) = UCase("LONG TERM CAPITAL GAINS") _
                                                                Or Trim(Answer) = UCase("SHORT TERM CAPITAL GAINS") Or Trim(Answer) = UCase("INTEREST PAYMENT") Or Trim(Answer) = "ROYALTY" Or Trim(Answer) = UCase("LONG-TERM CAPITAL GAINS ARISING FROM TRANSFER OF UNITS REFERRED TO IN SECTION 115AB") _
                                                        Or Trim(Answer).ToUpper = "LONG-TERM CAPITAL GAINS ARISING FROM TRANSFER OF SUCH BOND OR GLOBAL DEPOSITORY RECEIPTS REFERRED TO IN SECTION 115AC" Then
                                                        If (UCase(Trim(strPAN)) = "PANNOTAVBL" Or UCase(Trim(strPAN)) = "PANINVALID" Or UCase(Trim(strPAN)) = "PANAPPLIED") And AccYear >= 2016 And Val(Trim(sheet.Cells(iRow, 8 + NewSectionColno).DisplayText.ToString)) < 20 Then
                                                            If Trim(strPanStatus) = "" Or UCase(Trim(sheet.Cells(iRow, 34 + NewSectionColno).DisplayText.ToString)) = "" Or UCase(Trim(sheet.Cells(iRow, 35 + NewSectionColno).DisplayText.ToString)) = "" Or UCase(Trim(sheet.Cells(iRow, 36 + NewSectionColno).DisplayText.ToString)) = "" Then
                                                            End If
                                                        End If

                                                    End If
                                                End If
                                            End If
                                        End If

                                    Case 46 + NewSectionColno
                                        ' From AccYear 2019, column 46 + offset may be filled only
                                        ' for 194N, and then it must equal the amount in column 5
                                        ' + offset. Example: an amount of 12000000 with 11000000
                                        ' here is red. An empty cell is never an error.
                                        If AccYear >= 2019 Then
                                            If UtilityFunction.DBNullToStr(sheet.Cells(iRow, iColumn).DisplayText) <> "" And UtilityFunction.DBNullToStr(sheet.Cells(iRow, 0).DisplayText) <> "194N" Then
                                                sheet.Cells(iRow, iColumn).FillColor = Color.Red
                                                AddErrorInList(strSheetname, iRow + 1, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid Amount", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")
                                            End If
                                            If UtilityFunction.DBNullToStr(sheet.Cells(iRow, iColumn).DisplayText) <> "" And UtilityFunction.DBNullToStr(sheet.Cells(iRow, 0).DisplayText) = "194N" AndAlso UtilityFunction.DBNullTodouble(sheet.Cells(iRow, iColumn).DisplayText) <> UtilityFunction.DBNullTodouble(sheet.Cells(iRow, 5 + NewSectionColno).DisplayText) Then
                                                sheet.Cells(iRow, iColumn).FillColor = Color.Red
                                                AddErrorInList(strSheetname, iRow + 1, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Amount of cash withdrawal in excess of 1 crore should be same to amount of payment/ credit", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")
                                            End If
                                        End If

                                    Case 47 + NewSectionColno
                                        ' CurrentVal is reloaded from the reason column (19 +
                                        ' offset) and upper-cased, so "m" counts as "M". Column 47
                                        ' + offset belongs only to 194NF, and exactly one of
                                        ' columns 47 and 48 plus the offset may be filled. When
                                        ' both are filled the cell is red, when only one is filled
                                        ' its colour is reset to white, and when both are empty it
                                        ' is red.
                                        CurrentVal = UCase(UtilityFunction.DBNullToStr(sheet.Cells(iRow, 19 + NewSectionColno).DisplayText))
                                        If UtilityFunction.DBNullToStr(sheet.Cells(iRow, iColumn).DisplayText) <> "" And UtilityFunction.DBNullToStr(sheet.Cells(iRow, 0).DisplayText) <> "194NF" Then
                                            sheet.Cells(iRow, iColumn).FillColor = Color.Red
                                            AddErrorInList(strSheetname, iRow + 1, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid Amount", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")
                                        End If
                                        If (UtilityFunction.DBNullToStr(sheet.Cells(iRow, 47 + NewSectionColno).DisplayText) <> "" And UtilityFunction.DBNullToStr(sheet.Cells(iRow, 48 + NewSectionColno).DisplayText) <> "") And UtilityFunction.DBNullToStr(sheet.Cells(iRow, 0).DisplayText) = "194NF" Then
                                            sheet.Cells(iRow, iColumn).FillColor = Color.Red
                                            AddErrorInList(strSheetname, iRow + 1, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid Amount , Please fill amount either in column (AV) or (AW) for respective section", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")
                                        ElseIf (UtilityFunction.DBNullToStr(sheet.Cells(iRow, 47 + NewSectionColno).DisplayText) = "" And UtilityFunction.DBNullToStr(sheet.Cells(iRow, 48 + NewSectionColno).DisplayText) <> "") And UtilityFunction.DBNullToStr(sheet.Cells(iRow, 0).DisplayText) = "194NF" Then
                                            sheet.Cells(iRow, iColumn).FillColor = Color.White
                                        ElseIf (UtilityFunction.DBNullToStr(sheet.Cells(iRow, 47 + NewSectionColno).DisplayText) <> "" And UtilityFunction.DBNullToStr(sheet.Cells(iRow, 48 + NewSectionColno).DisplayText) = "") And UtilityFunction.DBNullToStr(sheet.Cells(iRow, 0).DisplayText) = "194NF" Then
                                            sheet.Cells(iRow, iColumn).FillColor = Color.White
                                        ElseIf UtilityFunction.DBNullToStr(sheet.Cells(iRow, iColumn).DisplayText) = "" And UtilityFunction.DBNullToStr(sheet.Cells(iRow, 0).DisplayText) = "194NF" Then
                                            sheet.Cells(iRow, iColumn).FillColor = Color.Red
                                            AddErrorInList(strSheetname, iRow + 1, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid Amount can't be blank, Please fill amount either in column (AV) or (AW) for respective section", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")
                                        End If
                                        ' When column 47 + offset is filled and 48 is empty, it
                                        ' must equal the amount in column 5 + offset. Separately,
                                        ' whenever 47 is filled and the reason is not M, the rate
                                        ' in column 8 + offset must be at least 1.5. Example: rate
                                        ' 1 with a blank reason is red, and rate 2 passes.
                                        If UtilityFunction.DBNullToStr(sheet.Cells(iRow, 47 + NewSectionColno).DisplayText) <> "" And UtilityFunction.DBNullToStr(sheet.Cells(iRow, 48 + NewSectionColno).DisplayText) = "" And UtilityFunction.DBNullToStr(sheet.Cells(iRow, 0).DisplayText) = "194NF" AndAlso UtilityFunction.DBNullTodouble(sheet.Cells(iRow, iColumn).DisplayText) <> UtilityFunction.DBNullTodouble(sheet.Cells(iRow, 5 + NewSectionColno).DisplayText) Then
                                            sheet.Cells(iRow, iColumn).FillColor = Color.Red
                                            AddErrorInList(strSheetname, iRow + 1, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Amount of cash withdrawal between 20 lakh upto 1 crore should be same to amount of payment/ credit", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")
                                        End If
                                        If (UtilityFunction.DBNullToStr(sheet.Cells(iRow, 47 + NewSectionColno).DisplayText) <> "" And Val(UtilityFunction.DBNullTodouble(sheet.Cells(iRow, 8 + NewSectionColno).DisplayText)) < 1.5) And UtilityFunction.DBNullToStr(sheet.Cells(iRow, 0).DisplayText) = "194NF" And CurrentVal <> "M" Then
                                            sheet.Cells(iRow, iColumn).FillColor = Color.Red
                                            AddErrorInList(strSheetname, iRow + 1, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid Rate", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")
                                        End If

                                    Case 48 + NewSectionColno
                                        CurrentVal = UCase(UtilityFunction.DBNullToStr(sheet.Cells(iRow, 19 + NewSectionColno).DisplayText))
                                        ' From AccYear 2026, column 48 + offset is no longer
                                        ' treated as an amount: a blank cell gets "Yes" and
                                        ' nothing else is checked. Before that it mirrors column
                                        ' 47 + offset with a rate floor of 3.75. Example: a 194NF
                                        ' row with 48 filled, rate 2 and a blank reason is red.
                                        If AccYear >= 2026 Then
                                            If UtilityFunction.DBNullToStr(sheet.Cells(iRow, iColumn).DisplayText) = "" Then
                                                sheet.Cells(iRow, iColumn).SetValue("Yes")
                                            End If
                                        Else
                                            If UtilityFunction.DBNullToStr(sheet.Cells(iRow, iColumn).DisplayText) <> "" And UtilityFunction.DBNullToStr(sheet.Cells(iRow, 0).DisplayText) <> "194NF" Then
                                                sheet.Cells(iRow, iColumn).FillColor = Color.Red
                                                AddErrorInList(strSheetname, iRow + 1, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid Amount", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")
                                            End If
                                            If (UtilityFunction.DBNullToStr(sheet.Cells(iRow, 47 + NewSectionColno).DisplayText) <> "" And UtilityFunction.DBNullToStr(sheet.Cells(iRow, 48 + NewSectionColno).DisplayText) <> "") And UtilityFunction.DBNullToStr(sheet.Cells(iRow, 0).DisplayText) = "194NF" Then
                                                sheet.Cells(iRow, iColumn).FillColor = Color.Red
                                                AddErrorInList(strSheetname, iRow + 1, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid Amount , Please fill amount either in column (AM) or (AN) for respective section", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")
                                            ElseIf (UtilityFunction.DBNullToStr(sheet.Cells(iRow, 47 + NewSectionColno).DisplayText) = "" And UtilityFunction.DBNullToStr(sheet.Cells(iRow, 48 + NewSectionColno).DisplayText) <> "") And UtilityFunction.DBNullToStr(sheet.Cells(iRow, 0).DisplayText) = "194NF" Then
                                                sheet.Cells(iRow, iColumn).FillColor = Color.White
                                            ElseIf (UtilityFunction.DBNullToStr(sheet.Cells(iRow, 47 + NewSectionColno).DisplayText) <> "" And UtilityFunction.DBNullToStr(sheet.Cells(iRow, 48 + NewSectionColno).DisplayText) = "") And UtilityFunction.DBNullToStr(sheet.Cells(iRow, 0).DisplayText) = "194NF" Then
                                                sheet.Cells(iRow, iColumn).FillColor = Color.White
                                            ElseIf UtilityFunction.DBNullToStr(sheet.Cells(iRow, iColumn).DisplayText) = "" And UtilityFunction.DBNullToStr(sheet.Cells(iRow, 0).DisplayText) = "194NF" Then
                                                sheet.Cells(iRow, iColumn).FillColor = Color.Red
                                                AddErrorInList(strSheetname, iRow + 1, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid Amount can't be blank, Please fill amount either in column (AM) or (AN) for respective section", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")
                                            End If
                                            If UtilityFunction.DBNullToStr(sheet.Cells(iRow, 48 + NewSectionColno).DisplayText) <> "" And UtilityFunction.DBNullToStr(sheet.Cells(iRow, 47 + NewSectionColno).DisplayText) = "" And UtilityFunction.DBNullToStr(sheet.Cells(iRow, 0).DisplayText) = "194NF" AndAlso UtilityFunction.DBNullTodouble(sheet.Cells(iRow, iColumn).DisplayText) <> UtilityFunction.DBNullTodouble(sheet.Cells(iRow, 5 + NewSectionColno).DisplayText) Then
                                                sheet.Cells(iRow, iColumn).FillColor = Color.Red
                                                AddErrorInList(strSheetname, iRow + 1, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Amount of cash withdrawa in excess of  1 crore should be same to amount of payment/ credit", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")
                                            End If
                                            If (UtilityFunction.DBNullToStr(sheet.Cells(iRow, 48 + NewSectionColno).DisplayText) <> "" And Val(UtilityFunction.DBNullTodouble(sheet.Cells(iRow, 8 + NewSectionColno).DisplayText)) < 3.75) And UtilityFunction.DBNullToStr(sheet.Cells(iRow, 0).DisplayText) = "194NF" And CurrentVal <> "M" Then
                                                sheet.Cells(iRow, iColumn).FillColor = Color.Red
                                                AddErrorInList(strSheetname, iRow + 1, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid Rate", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")
                                            End If
                                        End If

                                    Case 50 + NewSectionColno
                                        ' From AccYear 2026, column 50 + offset must not be blank.
                                        If AccYear >= 2026 AndAlso UtilityFunction.DBNullToStr(sheet.Cells(iRow, 50 + NewSectionColno).DisplayText) = "" Then
                                            sheet.Cells(iRow, iColumn).FillColor = Color.Red
                                            AddErrorInList(strSheetname, iRow + 1, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid Whether deductee opting out of taxation regime u/s 115BAC (1A)", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")
                                        End If

                                    Case 51 + NewSectionColno
                                        ' Before AccYear 2026 the same non-blank rule applies one
                                        ' column to the right, at 51 + offset, with the same
                                        ' opting-out message.
                                        If AccYear < 2026 AndAlso UtilityFunction.DBNullToStr(sheet.Cells(iRow, 51 + NewSectionColno).DisplayText) = "" Then
                                            sheet.Cells(iRow, iColumn).FillColor = Color.Red
                                            AddErrorInList(strSheetname, iRow + 1, sheet.Cells(iRow, iColumn).DisplayText.ToString, "Invalid Whether deductee opting out of taxation regime u/s 115BAC (1A)", sheet.Cells(iRow, iColumn).GetReferenceA1().ToString, "0")
                                        End If


                                End Select

                            Case 27 + NewSectionColno
                                ' At column 27 + offset the action code tints the row. Ranges are
                                ' built as A1 text from the 1-based row number, so row index 5
                                ' gives "A6:R6". MODIFY paints A:R, T:U and AC:AT yellow, and PAN
                                ' Modify paints only column C yellow.
                                CCode = sheet.Cells(iRow, 27 + NewSectionColno).DisplayText.ToString
                                Dim strRange1 As String = "A" & (iRow + 1) & ":R" & (iRow + 1)
                                Dim strRange2 As String = "T" & (iRow + 1) & ":U" & (iRow + 1)
                                Dim strRange3 As String = "AC" & (iRow + 1) & ":AT" & (iRow + 1)
                                If CCode.Trim.ToUpper = "Modify".ToUpper Then
                                    sheet.Range(strRange1).FillColor = Color.Yellow
                                    sheet.Range(strRange2).FillColor = Color.Yellow
                                    sheet.Range(strRange3).FillColor = Color.Yellow
                                ElseIf CCode.Trim.ToUpper = "Add".ToUpper Then
                                    ' For ADD the first range is widened to end at U, so column S,
                                    ' which MODIFY leaves alone, is painted light green along with
                                    ' A:R, T:U and AC:AT.
                                    strRange1 = "A" & (iRow + 1) & ":U" & (iRow + 1)
                                    sheet.Range(strRange1).FillColor = Color.LightGreen
                                    sheet.Range(strRange3).FillColor = Color.LightGreen
                                ElseIf CCode.Trim.ToUpper = "Pan Modify".ToUpper Then
                                    Dim strRange4 As String = "C" & (iRow + 1) & ":C" & (iRow + 1)
                                    sheet.Range(strRange4).FillColor = Color.Yellow
                                End If

                        End Select

                    Next
                End If

                ' Every row that passes the blank-row test is counted and added to DT, validated
                ' or not, so DT ends with one DataRow per scanned row.
                iDeducteeInfo = iDeducteeInfo + 1
                DT.Rows.Add(dRow)

            Next

            ' AcceptChanges marks the added rows Unchanged. It is guarded because DT is created
            ' only when rows were counted.
            If iTotalRow > 0 Then
                DT.AcceptChanges()
            End If


            ' Row iTotalRow + 1 is the first row after the counted block, normally the first row
            ' with no name. A zero or empty value in columns 13 and 15 plus the offset is cleared
            ' there. Example: with iTotalRow 10 the cells checked are in row index 11, sheet row
            ' 12.
            If Val(Trim(sheet.Cells(iTotalRow + 1, 13 + NewSectionColno).DisplayText.ToString)) = 0 Then
                sheet.Cells(iTotalRow + 1, 13 + NewSectionColno).SetValue("")
            End If
            If Val(Trim(sheet.Cells(iTotalRow + 1, 15 + NewSectionColno).DisplayText.ToString)) = 0 Then
                sheet.Cells(iTotalRow + 1, 15 + NewSectionColno).SetValue("")
            End If
            ' If no deductee count has been set yet, a row index 2 holding section, name and PAN
            ' sets dlTotalNoDeductee to 1.
            If dlTotalNoDeductee = 0 Then
                If Trim(sheet.Cells(2, 0).DisplayText.ToString) <> "" And Trim(sheet.Cells(2, 4 + NewSectionColno).DisplayText.ToString) <> "" And Trim(sheet.Cells(2, 2 + NewSectionColno).DisplayText.ToString) <> "" Then
                    dlTotalNoDeductee = 1
                End If
            End If

            ' FinishWaiting closes the wait display started above, and the end of the check is
            ' then logged.
            FinishWaiting()
            CreateLog("ValidateDeductee Checking.. End", "Excel 26Q", "ValidateDeductee")
        Catch ex As Exception
            ' The wait display is closed before the message box so the error is not hidden behind
            ' it.
            FinishWaiting()
            MsgBox(ex.Message.ToString)
        End Try

    End Sub

End Class
