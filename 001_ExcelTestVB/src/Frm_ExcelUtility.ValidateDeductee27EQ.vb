Imports System.Runtime.InteropServices
Imports System.Text
Imports Newtonsoft.Json
Imports DevExpress.Spreadsheet
Imports System.Text.RegularExpressions
Imports ExcelTestVB.Frm_ExcelUtility.ModuleConstant
Imports TSR = System.Text.RegularExpressions.Regex
Imports System.Net.Http.Headers

Partial Public Class Frm_ExcelUtility
    Inherits Form

    ''' <summary>
    ''' Validates every collectee row of the statement in one pass. It first reads the challan
    ''' serials from the "Challan Details" sheet, then picks the collectee sheet and a column offset
    ''' from AccYear, and counts the filled rows. Each row marked ADD, MODIFY or PAN Modify is then
    ''' checked column by column: wrong cells are filled red and reported through AddErrorInList,
    ''' and some cells are normalised or filled in place. Per-row amounts and the challan serial go
    ''' into a new DT row, while dlDeducteeTotal and dlTotalAmountofPayment accumulate totals. The
    ''' counters, totals and flags it resets or sets are form fields shared with the rest of the
    ''' form.
    ''' </summary>
    Private Sub ValidateDeductee27EQ()
        Dim sDeducteeCode As String = ""
        ' learningDate holds "31/03/" followed by AccYear + 1, used for the automatic Y/N fill of
        ' the column at 8 + NewSectionColno. It is assigned only when the deduction-date cell is
        ' filled, and it is read only in that same situation.
        Dim currentAge As Double = 0
        Dim learningDate As String = ""
        Dim i, j As Integer
        Dim sChallanNo As String = ""
        Try
            ' These counters and totals are form fields, so they are zeroed here before each run.
            ' iDeducteeInfo also drives the per-row progress text.
            TotalError = 0
            dlDeducteeTotal = 0
            dlTotalAmountofPayment = 0
            iDeducteeInfo = 0
            Dim workbook As IWorkbook = SpreadsheetControl1.Document
            sheetChallan = workbook.Worksheets.Item("Challan Details")
            ' The bound is only a ceiling: the loop below reads challan rows from index 3 (sheet
            ' row 4) and stops at the first blank in column A. For a bottom data index of 9 the
            ' loop may reach 109, but a blank at index 6 ends it after three entries.
            Dim ch_total_row As Integer = sheetChallan.GetDataRange.BottomRowIndex + 100
            ' ChallanNoList is keyed by row index, with the displayed serial converted to Integer
            ' by the assignment. The keys cannot repeat, because each row index is visited once.
            ChallanNoList = New Dictionary(Of Integer, Integer)
            For i = 3 To ch_total_row
                If sheetChallan.Cells(i, 0).DisplayText = "" Then Exit For
                ChallanNoList.Add(i, sheetChallan.Cells(i, 0).DisplayText)
            Next
            ' Val(AccYear) picks the layout. The newer sheet has two extra columns after column B,
            ' so NewSectionColno = 2 shifts every offset column: the PAN check at 2 +
            ' NewSectionColno reads column E instead of C, and the name at 4 + NewSectionColno
            ' reads G instead of E. Columns 0 and 1 are never shifted.
            If Val(AccYear) >= 2026 Then
                sheet = workbook.Worksheets.Item("New Collectee Details")
                NewSectionColno = 2
                strSheetname = "New Collectee Details"
            Else
                sheet = workbook.Worksheets.Item("Collectee Details")
                NewSectionColno = 0
                strSheetname = "Collectee Details"
            End If
            ' count is the number of consecutive rows from index 1 up to the first row where both
            ' column A and the name column are blank. For example, data through index 7 with index
            ' 8 empty gives count = 7, which later bounds the row loop.
            Dim count As Integer = 0
            Dim total_row As Integer
            total_row = sheet.GetDataRange.BottomRowIndex
            For i = 1 To total_row
                If Trim(sheet.Cells(i, 0).DisplayText.ToString) = "" And Trim(sheet.Cells(i, 4 + NewSectionColno).DisplayText.ToString) = "" Then
                    Exit For
                End If
                count = count + 1
            Next
            TotalDeducteeCount = count
            ' Above 50,000 rows, PostDeducteeDetails is sent the assessee, the last character of
            ' nQuarter, the form and the row count, and its answer sets IsPremiumClient. The run
            ' stops only when that answer is False and the count exceeds 100,000, so a 70,000-row
            ' file proceeds either way.
            If TotalDeducteeCount > 50000 Then
                IsPremiumClient = PostDeducteeDetails(lblAssessName.Text, Strings.Right(nQuarter, 1), FormName, TotalDeducteeCount)
                If IsPremiumClient = False And TotalDeducteeCount > 100000 Then
                    MessageBox.Show("Total Deductee is more then 1,00,000 Premium subscription is required. Please Contact to your Vendor.", "Web-e-TDS")
                    Exit Sub
                End If
            End If

            ' An empty column-B cell at row index 3 with a filled one at index 4 marks a stray
            ' empty row. That row is tagged "Delete This Row", its columns B to F turn red, and no
            ' validation runs at all, because everything else sits in the Else branch.
            If Trim(sheet.Cells(3, 1).DisplayText.ToString) = "" And Trim(sheet.Cells(4, 1).DisplayText.ToString) <> "" Then
                sheet.Cells(3, 1).Value = "Delete This Row"
                For iVal = 1 To 5
                    sheet.Cells(3, iVal).FillColor = Color.Red
                Next
            Else
                CreateLog("ValidateDeductee Checking.. start", "Excel 27EQ", "ValidateDeductee")
                StartWaiting()
                ' DT is rebuilt on every run. One DataRow is added per iterated sheet row, checked
                ' or not, so DT rows follow sheet order.
                If count > 0 Then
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
                    ' The total column (O, Q on the new sheet) gets the values of TCS + surcharge +
                    ' cess (L + M + N, N + O + P) for rows 4 to count + 2. A relative SUM formula is
                    ' written into the scratch column (AZ, BB on the new sheet), only its values are
                    ' pasted over the total, and the scratch column is then cleared. With count = 10
                    ' this covers rows 4 to 12.
                    Dim scratchColumn As String = sheet.Cells(3, 51 + NewSectionColno).GetReferenceA1() & ":" & sheet.Cells(count + 1, 51 + NewSectionColno).GetReferenceA1()
                    sheet.Range(scratchColumn).Formula = "=SUM(" & sheet.Cells(3, 11 + NewSectionColno).GetReferenceA1() & "," & sheet.Cells(3, 12 + NewSectionColno).GetReferenceA1() & "," & sheet.Cells(3, 13 + NewSectionColno).GetReferenceA1() & ")"
                    sheet.Range(sheet.Cells(3, 14 + NewSectionColno).GetReferenceA1() & ":" & sheet.Cells(count + 1, 14 + NewSectionColno).GetReferenceA1()).CopyFrom(sheet.Range(scratchColumn), PasteSpecial.Values)
                    sheet.Range(scratchColumn).Clear()
                End If
                ' Rows from index 2 (sheet row 3) to count are visited, and an empty column A ends
                ' the loop early. dlTotalNoDeductee is set to i - 2 at the start of each pass, so
                ' it ends as the last visited index minus two.
                For i = 2 To count
                    Dim dr As DataRow = DT.NewRow
                    Dim iLowerDeduction As Double = 0
                    dlTotalNoDeductee = i - 2
                    If Trim(sheet.Cells(i, 0).DisplayText.ToString) = "" Then
                        Exit For
                    End If
                    sChallanNo = sheet.Cells(i, 28 + NewSectionColno).DisplayText
                    ' The marker column at 28 + NewSectionColno decides which rows are checked and
                    ' also sets three form flags. This method only ever sets the flags to True and
                    ' never clears them, so a single matching row leaves a flag True for the whole
                    ' run. An ADD row also sets isModify.
                    If isPANModify = False AndAlso UCase(Trim(sChallanNo)) = UCase("PAN Modify") Then isPANModify = True
                    If isModify = False AndAlso UCase(Trim(sChallanNo)) = UCase("MODIFY") Then isModify = True
                    If isDeducteeAddition = False AndAlso UCase(Trim(sChallanNo)) = UCase("ADD") Then
                        isDeducteeAddition = True
                        isModify = True
                    End If
                    ' The message shows iDeducteeInfo, which counts the rows already finished, so
                    ' the first row reports 0. DoEvents lets the form repaint the progress text
                    ' during a long loop.
                    StartWaiting("Total Collectee Row Is:" + CStr(count) + " Current Row Is:" + CStr(iDeducteeInfo))
                    Application.DoEvents()
                    ' Only rows whose marker is ADD, MODIFY or PAN Modify (ignoring case and
                    ' surrounding spaces) get column checks. Other rows go straight to adding an
                    ' empty DT row.
                    If UCase(Trim(sChallanNo)) = "ADD" Or UCase(Trim(sChallanNo)) = "MODIFY" Or UCase(Trim(sChallanNo)) = UCase("PAN Modify") Then
                        ' Columns are visited in ascending order, so the computed total at 14 +
                        ' offset reads tax, surcharge and cess after their own checks have run.
                        ' Select Case takes the first matching arm, and columns with no matching
                        ' arm fall into the empty Case Else.
                        For j = 0 To 47 + NewSectionColno
                            Select Case j
                                Case 0
                                    ' The fill is reset to white first, so a cell corrected since
                                    ' the last run loses its red. An empty section is an error;
                                    ' otherwise CheckSectionDeductee27EQ checks it. The value is
                                    ' trimmed and upper-cased in place only after the check.
                                    sheet.Cells(i, j).FillColor = Color.White
                                    If DBNullToStr(sheet.Cells(i, j).DisplayText) = "" Then
                                        sheet.Cells(i, j).FillColor = Color.Red
                                        AddErrorInList(strSheetname, i + 1, sheet.Cells(i, j).DisplayText.ToString, "Invalid Section.", sheet.Cells(i, j).GetReferenceA1.ToString, "0")
                                    Else
                                        CheckSectionDeductee27EQ(i, j)
                                    End If
                                    sDeducteeCode = sheet.Cells(i, 16 + NewSectionColno).DisplayText
                                    sheet.Cells(i, j).SetValue(Trim(sheet.Cells(i, j).DisplayText.ToString).ToUpper())
                                Case 1
                                    ' In the newer layout, GetNewSection2025_Form27EQ checks
                                    ' column B against column A, and a False result marks column B
                                    ' red. The status value is then written to column D (j +
                                    ' NewSectionColno = 3).
                                    If AccYear >= 2026 Then
                                        Dim sectionresult As Boolean
                                        sectionresult = GetNewSection2025_Form27EQ(i, sheet.Cells(i, 0).DisplayText)
                                        If sectionresult = False Then
                                            sheet.Cells(i, j).FillColor = Color.Red
                                            AddErrorInList(strSheetname, i + 1, sheet.Cells(i, j).DisplayText.ToString, "Invalid " + sheet.Cells(0, j).DisplayText.ToString, sheet.Cells(i, j).GetReferenceA1.ToString, "0")

                                        End If

                                        Dim sPanStatus As String = UCase(DBNullToStr(sheet.Cells(i, 2 + NewSectionColno).DisplayText))
                                        Dim sPanValue As String
                                        ' If the PAN column holds PANNOTAVBL, PANAPPLIED or
                                        ' PANINVALID, column D gets "10", but only when column D
                                        ' is blank. Any other status takes CheckPartyStatus's
                                        ' answer, unless that answer is empty or "Invalid".
                                        If sPanStatus = "PANNOTAVBL" Or sPanStatus = "PANAPPLIED" Or sPanStatus = "PANINVALID" Then
                                            sPanValue = "10"
                                            If DBNullToStr(sheet.Cells(i, j + NewSectionColno).DisplayText).Trim = "" Then
                                                sheet.Cells(i, j + NewSectionColno).Value = sPanValue
                                            End If

                                        Else
                                            sPanValue = CheckPartyStatus(i, 3, sPanStatus)
                                            If sPanValue <> "Invalid" And sPanValue <> "" Then sheet.Cells(i, j + NewSectionColno).SetValue(sPanValue)
                                        End If
                                    Else
                                        ' In the older layout the status value lands in column B
                                        ' itself. CheckPartyStatus is used from the 2023 AccYear
                                        ' threshold on, and CheckDeducteeCode before it.
                                        If AccYear >= 2023 Then
                                            Dim sPanStatus As String = UCase(DBNullToStr(sheet.Cells(i, 2).DisplayText))
                                            Dim sPanValue As String
                                            sPanValue = CheckPartyStatus(i, j, sPanStatus)
                                            If sPanValue <> "Invalid" And sPanValue <> "" Then sheet.Cells(i, j).Value = sPanValue
                                        Else
                                            CheckDeducteeCode(i, j)
                                        End If
                                        sDeducteeCode = sheet.Cells(i, 16).DisplayText
                                    End If

                                Case 2 + NewSectionColno 'PAN
                                    ' The PAN is trimmed and upper-cased in place before
                                    ' IsValidPAN runs. Lowercase or padded input is therefore
                                    ' corrected rather than flagged, and only a value that still
                                    ' fails is marked red.
                                    sheet.Cells(i, j).SetValue(Trim(sheet.Cells(i, j).DisplayText.ToString).ToUpper())
                                    If Not IsValidPAN(UCase(DBNullToStr(sheet.Cells(i, j).DisplayText))) Then
                                        sheet.Cells(i, j).FillColor = Color.Red
                                        AddErrorInList(strSheetname, i + 1, sheet.Cells(i, j).DisplayText.ToString, "Invalid PAN", sheet.Cells(i, j).GetReferenceA1.ToString, "0")
                                    End If
                                Case 3 + NewSectionColno
                                    CheckPanRef(i, j)
                                Case 4 + NewSectionColno
                                    ' A blank collectee name is an error. Its content is not
                                    ' checked further.
                                    If DBNullToStr(sheet.Cells(i, j).DisplayText) = "" Then
                                        sheet.Cells(i, j).FillColor = Color.Red
                                        AddErrorInList(strSheetname, i + 1, sheet.Cells(i, j).DisplayText.ToString, "Invalid Deductee Name", sheet.Cells(i, j).GetReferenceA1.ToString, "0")
                                    End If
                                Case 5 + NewSectionColno
                                Case 6 + NewSectionColno
                                    ' A blank amount is reported, yet it still passes through
                                    ' DBNullTodouble. Only values of zero or more are added to
                                    ' dlDeducteeTotal, so a negative amount is left out of the
                                    ' total without an error from this arm.
                                    If DBNullToStr(sheet.Cells(i, j).DisplayText) = "" Then
                                        sheet.Cells(i, j).FillColor = Color.Red
                                        AddErrorInList(strSheetname, i + 1, sheet.Cells(i, j).DisplayText.ToString, "Invalid Amount of payment/ credit", sheet.Cells(i, j).GetReferenceA1.ToString, "0")
                                    End If
                                    If DBNullTodouble(sheet.Cells(i, j).DisplayText) >= 0 Then
                                        dlDeducteeTotal = dlDeducteeTotal + (DBNullTodouble(sheet.Cells(i, j).DisplayText))
                                    End If
                                    sDeducteeCode = sheet.Cells(i, 16).DisplayText
                                Case 7 + NewSectionColno

                                    ' The payment date must be present and must pass IsValidDate.
                                    ' Both failures carry the same message, so the error list
                                    ' cannot tell them apart.
                                    If DBNullToStr(sheet.Cells(i, j).DisplayText) = "" Then
                                        sheet.Cells(i, j).FillColor = Color.Red
                                        AddErrorInList(strSheetname, i + 1, sheet.Cells(i, j).DisplayText.ToString, "Invalid Date on which amount paid / credited", sheet.Cells(i, j).GetReferenceA1.ToString, "0")
                                    ElseIf Not IsValidDate(DBNullToStr(sheet.Cells(i, j).DisplayText)) Then
                                        sheet.Cells(i, j).FillColor = Color.Red
                                        AddErrorInList(strSheetname, i + 1, sheet.Cells(i, j).DisplayText.ToString, "Invalid Date on which amount paid / credited", sheet.Cells(i, j).GetReferenceA1.ToString, "0")
                                    End If

                                Case 8 + NewSectionColno
                                    ' When the deduction date (15 + offset) is filled,
                                    ' learningDate becomes "31/03/" plus AccYear + 1. For example,
                                    ' AccYear 2024 gives a string ending in /2025.
                                    If (DBNullToStr(sheet.Cells(i, 15 + NewSectionColno).DisplayText) <> "") Then
                                        currentAge = Val(AccYear) + 1
                                        learningDate = "31/03/" & currentAge
                                    End If
                                    Dim noDeductee As Integer = Val(sheet.Cells(i, 11 + NewSectionColno).DisplayText)
                                    ' A blank cell at 8 + offset is filled rather than flagged. It
                                    ' gets "Y" only when the deduction date equals learningDate
                                    ' and AccYear is below 2010, and "N" otherwise. If the
                                    ' deduction date is also blank and the tax collected (11 +
                                    ' offset) is above zero, the cell is reported instead. With no
                                    ' tax and no date it stays blank.
                                    If DBNullToStr(sheet.Cells(i, j).DisplayText) = "" Then
                                        If sheet.Cells(i, 15 + NewSectionColno).DisplayText <> "" Then
                                            If CDate(DBNullToStr(sheet.Cells(i, 15 + NewSectionColno).DisplayText)) = CDate(learningDate) Then
                                                If AccYear < 2010 Then
                                                    sheet.Cells(i, j).SetValue("Y")
                                                Else
                                                    sheet.Cells(i, j).SetValue("N")
                                                End If
                                            Else
                                                sheet.Cells(i, j).SetValue("N")
                                            End If
                                        ElseIf sheet.Cells(i, 15 + NewSectionColno).DisplayText = "" And noDeductee > 0 Then
                                            sheet.Cells(i, j).FillColor = Color.Red
                                            AddErrorInList(strSheetname, i + 1, sheet.Cells(i, j).DisplayText.ToString, "Invalid Date on which tax deducted", sheet.Cells(i, j).GetReferenceA1.ToString, "0")
                                        End If
                                    End If
                                    sDeducteeCode = sheet.Cells(i, 16 + NewSectionColno).DisplayText
                                Case 9 + NewSectionColno
                                    Dim sDeducteeStatus As String = DBNullToStr(sheet.Cells(i, 0).DisplayText)
                                    ' CheckRateAmount runs first. The extra rules below apply only
                                    ' from AccYear 2017 on, and they read the reason column (20 +
                                    ' offset) and the PAN column (2 + offset) upper-cased.
                                    CheckRateAmount(i, j)
                                    Dim sTaxRate As String = UCase(DBNullToStr(sheet.Cells(i, 20 + NewSectionColno).DisplayText))
                                    Dim sPANType As String = UCase(DBNullToStr(sheet.Cells(i, 2 + NewSectionColno).DisplayText))
                                    If AccYear > 2016 Then
                                        ' With a PAN-less status and column A other than "R", a
                                        ' rate below 5 is an error. For example, rate 1 with "P"
                                        ' in column A is flagged.
                                        If sPANType = "PANNOTAVBL" Or sPANType = "PANINVALID" Or sPANType = "PANAPPLIED" Then
                                            If sDeducteeStatus.Trim.ToUpper() <> "R" Then
                                                If DBNullTodouble(sheet.Cells(i, 9 + NewSectionColno).DisplayText) < 5 Then
                                                    sheet.Cells(i, 9 + NewSectionColno).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, i + 1, sheet.Cells(i, 9 + NewSectionColno).DisplayText.ToString, "Invalid Rate", sheet.Cells(i, 9 + NewSectionColno).GetReferenceA1.ToString, "0")
                                                End If
                                            End If
                                            If AccYear >= 2021 Then
                                                Dim curvall = GetHigherTCSRate27EQ(sheet.Cells(i, 0).DisplayText.Trim())

                                                If (curvall < 5) Then

                                                    curvall = 5

                                                End If
                                                If IsValidDate(DBNullToStr(sheet.Cells(i, 7 + NewSectionColno).DisplayText)) AndAlso CDate(DBNullToStr(sheet.Cells(i, 7 + NewSectionColno).DisplayText)) >= CDate("01/07/2021") And sTaxRate.ToUpper() = "I" And Val(sheet.Cells(i, j).DisplayText.Trim()) < curvall Then
                                                    sheet.Cells(i, j).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, i + 1, sheet.Cells(i, j).DisplayText.ToString, "Invalid Higher deduction rate", sheet.Cells(i, j).GetReferenceA1.ToString, "0")
                                                End If

                                            End If
                                        End If
                                        ' From AccYear 2021 on, the floor for a higher rate is
                                        ' GetHigherTCSRate27EQ's value for column A, but never
                                        ' below 5. A row paid on or after the date in the
                                        ' condition, with reason "I", must carry at least that
                                        ' rate. A helper result of 1 raises the floor to 5, so
                                        ' rate 2 is flagged; a result of 10 flags anything below
                                        ' 10. PAN-less statuses were checked above.
                                        If AccYear >= 2021 And sPANType <> "PANNOTAVBL" And sPANType <> "PANINVALID" And sPANType <> "PANAPPLIED" Then
                                            Dim curvall = GetHigherTCSRate27EQ(sheet.Cells(i, 0).DisplayText.Trim())

                                            If (curvall < 5) Then

                                                curvall = 5

                                            End If
                                            If IsValidDate(DBNullToStr(sheet.Cells(i, 7 + NewSectionColno).DisplayText)) AndAlso CDate(DBNullToStr(sheet.Cells(i, 7 + NewSectionColno).DisplayText)) >= CDate("01/07/2021") And sTaxRate.ToUpper() = "I" And Val(sheet.Cells(i, j).DisplayText.Trim()) < curvall Then
                                                sheet.Cells(i, j).FillColor = Color.Red
                                                AddErrorInList(strSheetname, i + 1, sheet.Cells(i, j).DisplayText.ToString, "Invalid Higher deduction rate", sheet.Cells(i, j).GetReferenceA1.ToString, "0")
                                            End If

                                        End If
                                    End If
                                    sDeducteeCode = sheet.Cells(i, 16 + NewSectionColno).DisplayText
                                Case 10 + NewSectionColno

                                    ' The column at 10 + offset is always cleared on checked rows,
                                    ' whatever it held.
                                    sheet.Cells(i, j).SetValue("")

                                Case 11 + NewSectionColno
                                    ' After CheckAmount, the tax collected goes into DT's TDS
                                    ' column, and more than two decimal places is an error. The
                                    ' test compares the length minus 2 with the 1-based position
                                    ' of the dot: "12.345" gives 6 - 2 = 4 > 3 and is flagged,
                                    ' while "12.34" gives 3 and is accepted. Only this arm also
                                    ' raises TotalError directly.
                                    CheckAmount(i, j)
                                    dr("TDS") = DBNullTodecimal(sheet.Cells(i, 11 + NewSectionColno).DisplayText)
                                    If InStr(sheet.Cells(i, j).DisplayText.ToString, ".") > 0 Then
                                        If Len(sheet.Cells(i, j).DisplayText.ToString) - 2 > InStr(sheet.Cells(i, j).DisplayText.ToString, ".") Then
                                            sheet.Cells(i, j).FillColor = Color.Red
                                            TotalError = TotalError + 1
                                            AddErrorInList(strSheetname, i + 1, sheet.Cells(i, j).DisplayText.ToString, "Invalid TDS", sheet.Cells(i, j).GetReferenceA1.ToString, "0")
                                        End If
                                    End If
                                    sDeducteeCode = sheet.Cells(i, 16 + NewSectionColno).DisplayText
                                Case 12 + NewSectionColno
                                    ' Surcharge follows the same two-decimal rule. Its DT value is
                                    ' stored after the check, so a flagged value is still
                                    ' recorded.
                                    CheckAmount(i, j)
                                    If InStr(sheet.Cells(i, j).DisplayText.ToString, ".") > 0 Then
                                        If Len(sheet.Cells(i, j).DisplayText.ToString) - 2 > InStr(sheet.Cells(i, j).DisplayText.ToString, ".") Then
                                            sheet.Cells(i, j).FillColor = Color.Red
                                            AddErrorInList(strSheetname, i + 1, sheet.Cells(i, j).DisplayText.ToString, "Invalid Surcharge", sheet.Cells(i, j).GetReferenceA1.ToString, "0")
                                        End If
                                    End If
                                    dr("Surcharge") = DBNullTodecimal(sheet.Cells(i, j).DisplayText)
                                    sDeducteeCode = sheet.Cells(i, 16 + NewSectionColno).DisplayText
                                Case 13 + NewSectionColno
                                    ' Education cess uses the same two-decimal rule and is stored
                                    ' in DT's EducationCess column, even when flagged.
                                    CheckAmount(i, j)
                                    If InStr(sheet.Cells(i, j).DisplayText.ToString, ".") > 0 Then
                                        If Len(sheet.Cells(i, j).DisplayText.ToString) - 2 > InStr(sheet.Cells(i, j).DisplayText.ToString, ".") Then
                                            sheet.Cells(i, j).FillColor = Color.Red
                                            AddErrorInList(strSheetname, i + 1, sheet.Cells(i, j).DisplayText.ToString, "Invalid Education Cess", sheet.Cells(i, j).GetReferenceA1.ToString, "0")
                                        End If
                                    End If
                                    dr("EducationCess") = DBNullTodecimal(sheet.Cells(i, j).DisplayText)
                                    sDeducteeCode = sheet.Cells(i, 16 + NewSectionColno).DisplayText
                                Case 14 + NewSectionColno
                                    ' The total is always recomputed as tax + surcharge + cess and
                                    ' written back, replacing what was typed; for example, 1000, 0
                                    ' and 40 give 1040. It is added to dlTotalAmountofPayment
                                    ' before CheckAmount and the decimal test run, so a flagged
                                    ' total still counts.
                                    sheet.Cells(i, j).FillColor = Color.White
                                    sheet.Cells(i, j).SetValue(DBNullTodecimal(sheet.Cells(i, 11 + NewSectionColno).DisplayText) + DBNullTodecimal(sheet.Cells(i, 12 + NewSectionColno).DisplayText) + DBNullTodecimal(sheet.Cells(i, 13 + NewSectionColno).DisplayText))
                                    dlTotalAmountofPayment = dlTotalAmountofPayment + Val(sheet.Cells(i, j).DisplayText.ToString)
                                    CheckAmount(i, j)
                                    If InStr(sheet.Cells(i, j).DisplayText.ToString, ".") > 0 Then
                                        If Len(sheet.Cells(i, j).DisplayText.ToString) - 2 > InStr(sheet.Cells(i, j).DisplayText.ToString, ".") Then
                                            sheet.Cells(i, j).FillColor = Color.Red
                                            AddErrorInList(strSheetname, i + 1, sheet.Cells(i, j).DisplayText.ToString, "Invalid Total Amount of tax deducted", sheet.Cells(i, j).GetReferenceA1.ToString, "0")
                                        End If
                                    End If
                                    sDeducteeCode = sheet.Cells(i, 16 + NewSectionColno).DisplayText
                                    dr("TotalTaxDeducted") = DBNullTodecimal(sheet.Cells(i, j).DisplayText)

                                Case 15 + NewSectionColno
                                    ' The deduction date is cleared when the rate (9 + offset) or
                                    ' the tax collected is zero. A positive tax with a date whose
                                    ' Val is zero is then an error, and a zero-Val date or a zero
                                    ' rate is cleared. Only a date with both tax and rate present
                                    ' goes to CheckQuarterDate. CheckRateAmountNill runs for the
                                    ' row in every case.
                                    iLowerDeduction = Val(sheet.Cells(i, 11 + NewSectionColno).DisplayText.ToString)
                                    If Val(sheet.Cells(i, 9 + NewSectionColno).DisplayText.ToString) = 0 Or iLowerDeduction = 0 Then
                                        sheet.Cells(i, j).SetValue("")
                                    End If


                                    If Val(sheet.Cells(i, 11 + NewSectionColno).DisplayText.ToString) > 0 And Val(sheet.Cells(i, j).DisplayText.ToString) = 0 Then
                                        sheet.Cells(i, j).FillColor = Color.Red
                                        AddErrorInList(strSheetname, i + 1, sheet.Cells(i, j).DisplayText.ToString, "Invalid Date on which tax deducted", sheet.Cells(i, j).GetReferenceA1.ToString, "0")
                                    ElseIf Val(sheet.Cells(i, j).DisplayText.ToString) = 0 Then
                                        sheet.Cells(i, j).SetValue("")
                                    ElseIf Val(sheet.Cells(i, 9 + NewSectionColno).DisplayText.ToString) = 0 Then
                                        sheet.Cells(i, j).SetValue("")
                                    Else
                                        CheckQuarterDate(i, j)
                                    End If
                                    CheckRateAmountNill(i)
                                    sDeducteeCode = sheet.Cells(i, 16 + NewSectionColno).DisplayText
                                Case 16 + NewSectionColno
                                    ' The fill is reset before CheckAmount and
                                    ' checkDepositAmtValidation run, then the two-decimal rule
                                    ' applies. The value is stored in DT's TotalTaxDeposited
                                    ' column.
                                    sheet.Cells(i, j).FillColor = Color.White
                                    CheckAmount(i, j)
                                    checkDepositAmtValidation(i, j)
                                    If InStr(sheet.Cells(i, j).DisplayText.ToString, ".") > 0 Then
                                        If Len(sheet.Cells(i, j).DisplayText.ToString) - 2 > InStr(sheet.Cells(i, j).DisplayText.ToString, ".") Then
                                            sheet.Cells(i, j).FillColor = Color.Red
                                            AddErrorInList(strSheetname, i + 1, sheet.Cells(i, j).DisplayText.ToString, "Invalid Total tax deposited", sheet.Cells(i, j).GetReferenceA1.ToString, "0")
                                        End If
                                    End If
                                    dr("TotalTaxDeposited") = DBNullTodecimal(sheet.Cells(i, j).DisplayText)
                                Case 17 + NewSectionColno
                                    ' Resetting the fill first means only a current checkBankCode
                                    ' failure leaves the cell red.
                                    sheet.Cells(i, j).FillColor = Color.White
                                    checkBankCode(i, j)
                                Case 18 + NewSectionColno
                                Case 19 + NewSectionColno
                                    sheet.Cells(i, j).FillColor = Color.White
                                    ' The challan serial must pass IsChallanNoAvailable.
                                    ' Separately, a positive deposit with a blank serial is
                                    ' reported. Val turns a blank serial into 0 before it is
                                    ' stored in DT.
                                    If IsChallanNoAvailable(i, j) = False Then
                                        sheet.Cells(i, j).FillColor = Color.Red
                                        AddErrorInList(strSheetname, i + 1, sheet.Cells(i, j).DisplayText.ToString, "Invalid Challan Serial No. (as per Challan detail)", sheet.Cells(i, j).GetReferenceA1.ToString, "0")
                                    End If
                                    If Val(sheet.Cells(i, 16 + NewSectionColno).DisplayText.ToString) > 0 AndAlso sheet.Cells(i, j).DisplayText.ToString = "" Then
                                        sheet.Cells(i, j).FillColor = Color.Red
                                        AddErrorInList(strSheetname, i + 1, sheet.Cells(i, j).DisplayText.ToString, "Invalid Challan Serial No. (as per Challan detail) ", sheet.Cells(i, j).GetReferenceA1.ToString, "0")
                                    End If
                                    dr("ChallanNo") = Val(DBNullToStr(sheet.Cells(i, j).DisplayText))
                                Case 20 + NewSectionColno
                                    Dim sDeducteeStatus As String = DBNullToStr(sheet.Cells(i, 0).DisplayText)
                                    Dim sPanStatus As String = DBNullToStr(sheet.Cells(i, 2 + NewSectionColno).DisplayText)
                                    ' checkForNonDeduction runs before the layout-specific rules.
                                    ' iLowerDeduction is reused to hold the amount paid (6 +
                                    ' offset), noDeductee holds the tax collected, and
                                    ' befor2009Na27 reads column 44 + offset. CurrentVal is the
                                    ' upper-cased reason.
                                    checkForNonDeduction(i, j)
                                    Dim noDeductee As Integer = Val(sheet.Cells(i, 11 + NewSectionColno).DisplayText)
                                    Dim befor2009Na27 As String = UCase(DBNullToStr(sheet.Cells(i, 44 + NewSectionColno).DisplayText))
                                    iLowerDeduction = 0
                                    iLowerDeduction = Val(sheet.Cells(i, 6 + NewSectionColno).DisplayText.ToString)
                                    CurrentVal = UCase(DBNullToStr(sheet.Cells(i, j).DisplayText))
                                    ' In the newer layout the reason is matched against the code
                                    ' in column C (index 2, not shifted). A PAN-less status
                                    ' accepts only "C", so a blank or any other letter is an
                                    ' error.
                                    If AccYear >= 2026 Then
                                        Dim reasonSection = ""
                                        reasonSection = sheet.Cells(i, 2).DisplayText
                                        If sPanStatus = "PANNOTAVBL" Or sPanStatus = "PANINVALID" Or sPanStatus = "PANAPPLIED" Then
                                            If CurrentVal = "C" Then

                                            ElseIf CurrentVal = "" Then
                                                sheet.Cells(i, j).FillColor = Color.Red
                                                AddErrorInList(strSheetname, i + 1, sheet.Cells(i, j).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i, j).GetReferenceA1.ToString, "0")
                                            Else
                                                sheet.Cells(i, j).FillColor = Color.Red
                                                AddErrorInList(strSheetname, i + 1, sheet.Cells(i, j).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i, j).GetReferenceA1.ToString, "0")
                                            End If

                                        Else
                                            ' For other statuses, each letter has its own allowed
                                            ' set of column-C codes: A and C the widest list, B
                                            ' its first seven codes, F four, K and Y two, and Z
                                            ' eleven. A letter outside these, or a blank, raises
                                            ' no error here. For example, "B" with code "1075" is
                                            ' flagged, because "1075" is only in the A/C and Z
                                            ' lists.
                                            If CurrentVal = "A" Or CurrentVal = "C" Then
                                                Dim lst() As String = {"1068", "1069", "1070", "1071", "1072", "1073", "1074", "1075", "1076", "1077", "1078", "1079", "1080", "1081", "1082", "1083", "1084", "1085", "1086", "1087", "1088", "1089", "1090", "1091", "1092"}
                                                If lst.Contains(reasonSection) Then
                                                Else
                                                    sheet.Cells(i, j).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, i + 1, sheet.Cells(i, j).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i, j).GetReferenceA1.ToString, "0")
                                                End If
                                            ElseIf CurrentVal = "B" Then
                                                Dim lst() As String = {"1068", "1069", "1070", "1071", "1072", "1073", "1074"}
                                                If lst.Contains(reasonSection) Then
                                                Else
                                                    sheet.Cells(i, j).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, i + 1, sheet.Cells(i, j).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i, j).GetReferenceA1.ToString, "0")
                                                End If
                                            ElseIf CurrentVal = "F" Then


                                                Dim lst() As String = {"1086", "1087", "1088", "1089"}
                                                If lst.Contains(reasonSection) Then

                                                ElseIf Not lst.Contains(reasonSection) Then


                                                    sheet.Cells(i, j).FillColor = Color.Red

                                                    AddErrorInList(strSheetname, i + 1, sheet.Cells(i, j).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i, j).GetReferenceA1.ToString, "0")

                                                End If

                                            ElseIf CurrentVal = "K" Or CurrentVal = "Y" Then

                                                Dim lst() As String = {"1086", "1087"}
                                                If lst.Contains(reasonSection) Then

                                                Else
                                                    sheet.Cells(i, j).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, i + 1, sheet.Cells(i, j).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i, j).GetReferenceA1.ToString, "0")
                                                End If
                                            ElseIf CurrentVal = "Z" Then
                                                Dim lst() As String = {"1075", "1076", "1077", "1078", "1079", "1080", "1081", "1082", "1083", "1084", "1085"}
                                                If lst.Contains(reasonSection) Then

                                                Else
                                                    sheet.Cells(i, j).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, i + 1, sheet.Cells(i, j).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i, j).GetReferenceA1.ToString, "0")
                                                End If
                                            End If
                                        End If
                                    Else
                                        ' In the older layout, "C" with a PAN-less status is
                                        ' whitened (the inner test only ever sees "C" here), and
                                        ' the rate is then checked against floors keyed by column
                                        ' A.
                                        If CurrentVal = "C" Then
                                            If sPanStatus = "PANNOTAVBL" Or sPanStatus = "PANINVALID" Or sPanStatus = "PANAPPLIED" Then
                                                If AccYear > 2016 Then
                                                    If CurrentVal = "C" Then
                                                        sheet.Cells(i, j).FillColor = Color.White
                                                    ElseIf CurrentVal = "" Then
                                                        sheet.Cells(i, j).FillColor = Color.Red
                                                        AddErrorInList(strSheetname, i + 1, sheet.Cells(i, j).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i, j).GetReferenceA1.ToString, "0")
                                                    Else
                                                        sheet.Cells(i, j).FillColor = Color.Red
                                                        AddErrorInList(strSheetname, i + 1, sheet.Cells(i, j).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i, j).GetReferenceA1.ToString, "0")
                                                    End If
                                                End If

                                                ' The rate floors are: "P" needs 5, "Q" or "O" need
                                                ' 10, and any value other than P, Q, O or R needs 5.
                                                ' "R" is flagged only when paid before the date in
                                                ' the condition with a rate above 1. For example,
                                                ' "Q" with rate 5 is flagged, while "R" with rate
                                                ' 0.5 passes.
                                                If sDeducteeStatus.Trim.ToUpper() = "P" Then
                                                    If DBNullTodouble(sheet.Cells(i, 9 + NewSectionColno).DisplayText) < 5 Then
                                                        sheet.Cells(i, 9 + NewSectionColno).FillColor = Color.Red
                                                        AddErrorInList(strSheetname, i + 1, sheet.Cells(i, 9 + NewSectionColno).DisplayText.ToString, "Invalid Rate", sheet.Cells(i, 9 + NewSectionColno).GetReferenceA1.ToString, "0")
                                                    End If
                                                ElseIf sDeducteeStatus.Trim.ToUpper() = "Q" Or sDeducteeStatus.Trim.ToUpper() = "O" Then
                                                    If DBNullTodouble(sheet.Cells(i, 9 + NewSectionColno).DisplayText) < 10 Then
                                                        sheet.Cells(i, 9 + NewSectionColno).FillColor = Color.Red
                                                        AddErrorInList(strSheetname, i + 1, sheet.Cells(i, 9 + NewSectionColno).DisplayText.ToString, "Invalid Rate", sheet.Cells(i, 9 + NewSectionColno).GetReferenceA1.ToString, "0")
                                                    End If
                                                End If
                                                If sDeducteeStatus.Trim.ToUpper() = "R" AndAlso IsValidDate(sheet.Cells(i, 7 + NewSectionColno).DisplayText) AndAlso CDate(Trim(sheet.Cells(i, 7 + NewSectionColno).DisplayText.ToString)) < CDate("01/04/2021") AndAlso DBNullTodouble(sheet.Cells(i, 9 + NewSectionColno).DisplayText) > 1 Then

                                                    sheet.Cells(i, 9 + NewSectionColno).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, i + 1, sheet.Cells(i, 9 + NewSectionColno).DisplayText.ToString, "Invalid Rate", sheet.Cells(i, 9 + NewSectionColno).GetReferenceA1.ToString, "0")

                                                End If
                                                If Not (sDeducteeStatus.Trim.ToUpper() = "P" Or sDeducteeStatus.Trim.ToUpper() = "Q" Or sDeducteeStatus.Trim.ToUpper() = "O" Or sDeducteeStatus.Trim.ToUpper() = "R") Then
                                                    If DBNullTodouble(sheet.Cells(i, 9 + NewSectionColno).DisplayText) < 5 Then
                                                        sheet.Cells(i, 9 + NewSectionColno).FillColor = Color.Red
                                                        AddErrorInList(strSheetname, i + 1, sheet.Cells(i, 9 + NewSectionColno).DisplayText.ToString, "Invalid Rate", sheet.Cells(i, 9 + NewSectionColno).GetReferenceA1.ToString, "0")
                                                    End If

                                                End If
                                            End If
                                        ElseIf CurrentVal <> "" Then
                                            ' Any other non-blank reason goes through two
                                            ' independent tests, so one cell can be reported
                                            ' twice. First, "I" with "NO" in column 44 + offset is
                                            ' an error; otherwise, when column A is not "R" and
                                            ' tax is above zero, only "A" or "I" pass. For
                                            ' example, "B" with "O" in column A and positive tax
                                            ' fails both tests.
                                            If befor2009Na27.ToUpper = "NO" And CurrentVal = "I" Then
                                                sheet.Cells(i, j).FillColor = Color.Red
                                                AddErrorInList(strSheetname, i + 1, sheet.Cells(i, j).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i, j).GetReferenceA1.ToString, "0")
                                            ElseIf CurrentVal <> "A" And CurrentVal <> "I" And sDeducteeStatus.Trim.ToUpper() <> "R" And noDeductee > 0 Then
                                                sheet.Cells(i, j).FillColor = Color.Red
                                                AddErrorInList(strSheetname, i + 1, sheet.Cells(i, j).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i, j).GetReferenceA1.ToString, "0")
                                            End If
                                            ' Allowed letters by column A: "O", "P" and "Q" accept
                                            ' C, D, E, F or I. "R" demands G or H when the amount
                                            ' exceeds 5,000,000 and no tax was collected, and
                                            ' otherwise rejects "J" paid before the date in the
                                            ' condition. Any other value accepts A, B, F, G, H or
                                            ' I. For example, "R" with amount 6,000,000, tax 0 and
                                            ' reason "A" is flagged.
                                            If sDeducteeStatus.Trim.ToUpper() = "O" Then
                                                If CurrentVal <> "D" And CurrentVal <> "E" And CurrentVal <> "F" And CurrentVal <> "C" And CurrentVal <> "I" Then
                                                    sheet.Cells(i, j).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, i + 1, sheet.Cells(i, j).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i, j).GetReferenceA1.ToString, "0")
                                                End If
                                            ElseIf sDeducteeStatus.Trim.ToUpper() = "P" Or sDeducteeStatus.Trim.ToUpper() = "Q" Then
                                                If CurrentVal <> "C" And CurrentVal <> "D" And CurrentVal <> "E" And CurrentVal <> "F" And CurrentVal <> "I" Then
                                                    sheet.Cells(i, j).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, i + 1, sheet.Cells(i, j).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i, j).GetReferenceA1.ToString, "0")
                                                End If
                                            ElseIf sDeducteeStatus.Trim.ToUpper() = "R" Then
                                                If Val(sheet.Cells(i, 6 + NewSectionColno).DisplayText) > 5000000 And noDeductee = 0 Then
                                                    If Not (CurrentVal = "G" Or CurrentVal = "H") Then
                                                        sheet.Cells(i, j).FillColor = Color.Red
                                                        AddErrorInList(strSheetname, i + 1, sheet.Cells(i, j).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i, j).GetReferenceA1.ToString, "0")
                                                    End If
                                                ElseIf IsValidDate(DBNullToStr(sheet.Cells(i, 7 + NewSectionColno).DisplayText)) AndAlso CDate(DBNullToStr(sheet.Cells(i, 7 + NewSectionColno).DisplayText)) < CDate("01/10/2024") And CurrentVal.ToUpper = "J" Then
                                                    sheet.Cells(i, j).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, i + 1, sheet.Cells(i, j).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i, j).GetReferenceA1.ToString, "0")
                                                End If
                                            Else
                                                If CurrentVal <> "A" And CurrentVal <> "B" And CurrentVal <> "F" And CurrentVal <> "G" And CurrentVal <> "H" And CurrentVal <> "I" Then
                                                    sheet.Cells(i, j).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, i + 1, sheet.Cells(i, j).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i, j).GetReferenceA1.ToString, "0")
                                                End If
                                            End If
                                        ElseIf CurrentVal = "" And iLowerDeduction > 0 And noDeductee > 0 Then
                                            If sPanStatus = "PANNOTAVBL" Or sPanStatus = "PANINVALID" Or sPanStatus = "PANAPPLIED" Then
                                                sheet.Cells(i, j).FillColor = Color.Red
                                                AddErrorInList(strSheetname, i + 1, sheet.Cells(i, j).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i, j).GetReferenceA1.ToString, "0")
                                            End If

                                        ElseIf CurrentVal = "" And iLowerDeduction = 0 And noDeductee = 0 Then
                                            If sPanStatus = "PANNOTAVBL" Or sPanStatus = "PANINVALID" Or sPanStatus = "PANAPPLIED" Then

                                            End If
                                        End If

                                        ' When a deduction date exists, the rate is tested by
                                        ' CheckNewTDSRate27EQ for dates inside the window between
                                        ' the two dates in the condition, and by
                                        ' CheckNewTDSRate27EQBefore14May20 otherwise. A failing
                                        ' rate with a positive amount needs a reason, so a blank
                                        ' reason is reported.
                                        If sheet.Cells(i, 15 + NewSectionColno).DisplayText.ToString <> "" Then

                                            If CDate(DBNullToStr(sheet.Cells(i, 15 + NewSectionColno).DisplayText)) >= CDate("14/05/2020") And CDate(DBNullToStr(sheet.Cells(i, 15 + NewSectionColno).DisplayText)) < CDate("01/04/2021") Then
                                                If Val(sheet.Cells(i, 6 + NewSectionColno).DisplayText) > 0 AndAlso CheckNewTDSRate27EQ(sheet.Cells(i, 0).DisplayText.ToString, sheet.Cells(i, 9 + NewSectionColno).DisplayText.ToString) = False Then

                                                    If CurrentVal = "" Then
                                                        sheet.Cells(i, j).FillColor = Color.Red
                                                        AddErrorInList(strSheetname, i + 1, sheet.Cells(i, j).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i, j).GetReferenceA1.ToString, "0")
                                                    End If

                                                End If
                                            Else
                                                If Val(sheet.Cells(i, 6 + NewSectionColno).DisplayText) > 0 AndAlso CheckNewTDSRate27EQBefore14May20(sheet.Cells(i, 0).DisplayText.ToString, sheet.Cells(i, 9 + NewSectionColno).DisplayText.ToString) = False Then

                                                    If CurrentVal = "" Then
                                                        sheet.Cells(i, j).FillColor = Color.Red
                                                        AddErrorInList(strSheetname, i + 1, sheet.Cells(i, j).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(i, j).GetReferenceA1.ToString, "0")
                                                    End If

                                                End If

                                            End If

                                        End If


                                    End If

                                    sDeducteeCode = sheet.Cells(i, 16 + NewSectionColno).DisplayText
                                Case 21 + NewSectionColno,
                                    22 + NewSectionColno,
                                    23 + NewSectionColno,
                                    24 + NewSectionColno, 25 + NewSectionColno,
                                    26 + NewSectionColno, 27 + NewSectionColno, 29 + NewSectionColno, 31 + NewSectionColno, 32 + NewSectionColno, 33 + NewSectionColno, 34 + NewSectionColno, 35 + NewSectionColno, 36 + NewSectionColno, 38 + NewSectionColno, 40 + NewSectionColno, 41 + NewSectionColno, 42 + NewSectionColno, 43 + NewSectionColno, 44 + NewSectionColno, 45 + NewSectionColno, 46 + NewSectionColno
                                    ' Column 21 + offset has nothing to check. Each other listed
                                    ' column is handled by its matching ElseIf below.
                                    If j <> 21 + NewSectionColno Then
                                        If j = 33 + NewSectionColno Then
                                            ' In the newer layout, column 33 + offset is set to
                                            ' "Yes" on every checked row.
                                            If Val(AccYear) >= 2026 Then
                                                sheet.Cells(i, 33 + NewSectionColno).SetValue("Yes")
                                            End If

                                        ElseIf j = 43 + NewSectionColno Then
                                            ' A blank non-resident flag is an error for PAN-less
                                            ' statuses from AccYear 2017 on, and for every row in
                                            ' the newer layout, so a PAN-less row there is
                                            ' reported twice. Any non-blank value is accepted.
                                            Dim sPanStatus As String = DBNullToStr(sheet.Cells(i, 2 + NewSectionColno).DisplayText)
                                            CurrentVal = UCase(DBNullToStr(sheet.Cells(i, j).DisplayText))
                                            If AccYear >= 2017 AndAlso (UCase(sPanStatus) = "PANNOTAVBL" Or UCase(sPanStatus) = "PANINVALID" Or UCase(sPanStatus) = "PANAPPLIED") Then
                                                If CurrentVal = "" Then
                                                    sheet.Cells(i, j).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, i + 1, sheet.Cells(i, j).DisplayText.ToString, "Invalid Whether Collectee is Non -Resident", sheet.Cells(i, j).GetReferenceA1.ToString, "0")
                                                Else
                                                    If UCase(CurrentVal) = "YES" Or UCase(CurrentVal) = "NO" Then
                                                    Else
                                                    End If

                                                End If
                                            End If
                                            If AccYear >= 2026 Then
                                                If CurrentVal = "" Then
                                                    sheet.Cells(i, j).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, i + 1, sheet.Cells(i, j).DisplayText.ToString, "Invalid Whether Collectee is Non -Resident", sheet.Cells(i, j).GetReferenceA1.ToString, "0")
                                                Else
                                                    If UCase(CurrentVal) = "YES" Or UCase(CurrentVal) = "NO" Then
                                                    Else
                                                    End If

                                                End If
                                            End If

                                        ElseIf j = 44 + NewSectionColno Then
                                            ' The permanent-establishment value is required only
                                            ' when the non-resident column reads YES in any case,
                                            ' from AccYear 2017 on.
                                            If AccYear >= 2017 Then
                                                CurrentVal = UCase(DBNullToStr(sheet.Cells(i, j).DisplayText))
                                                If DBNullToStr(sheet.Cells(i, 43 + NewSectionColno).DisplayText).ToUpper = "YES" Then
                                                    If CurrentVal = "" Then
                                                        sheet.Cells(i, j).FillColor = Color.Red
                                                        AddErrorInList(strSheetname, i + 1, sheet.Cells(i, j).DisplayText.ToString, "Invalid Permanent Establishment in India", sheet.Cells(i, j).GetReferenceA1.ToString, "0")
                                                    Else
                                                    End If
                                                End If
                                            End If

                                        ElseIf j = 45 + NewSectionColno Then
                                            ' From AccYear 2023 on, this column must not be blank.
                                            ' Its content is not checked.
                                            If AccYear >= 2023 Then
                                                If DBNullToStr(sheet.Cells(i, 45 + NewSectionColno).DisplayText) = "" Then
                                                    sheet.Cells(i, j).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, i + 1, sheet.Cells(i, j).DisplayText.ToString, "Invalid Whether deductee opting out of taxation regime u/s 115BAC (1A)", sheet.Cells(i, j).GetReferenceA1.ToString, "0")
                                                End If
                                            End If
                                        End If
                                        If j = 33 + NewSectionColno Then
                                            sChallanNo = sheet.Cells(i, 28 + NewSectionColno).DisplayText.ToString
                                            Dim slbl As String = "A" & i + 1 & ":S" & i + 1
                                            Dim slbl2 As String = "AD" & i + 1 & ":AS" & i + 1
                                            Dim slbnl2 As String = "U" & i + 1 & ":U" & i + 1
                                            If AccYear >= 2026 Then
                                                slbnl2 = "W" & i + 1 & ":W" & i + 1
                                                slbl2 = "AJ" & i + 1 & ":AV" & i + 1
                                            End If
                                            If sChallanNo.Trim.ToUpper() = "Modify".ToUpper() Then
                                                sheet.Range(slbl).FillColor = Color.Yellow
                                                sheet.Range(slbnl2).FillColor = Color.Yellow
                                                sheet.Range(slbl2).FillColor = Color.Yellow
                                            ElseIf sChallanNo.Trim.ToUpper() = "Add".ToUpper() Then
                                                slbl = "A" & i + 1 & ":U" & i + 1
                                                If AccYear >= 2026 Then
                                                    slbl = "A" & i + 1 & ":W" & i + 1
                                                End If
                                                sheet.Range(slbl).FillColor = Color.LightGreen
                                                sheet.Range(slbl2).FillColor = Color.LightGreen
                                            ElseIf sChallanNo.Trim.ToUpper() = "Pan Modify".ToUpper() Then
                                                slbl = "C" & i + 1 & ":C" & i + 1
                                                If AccYear >= 2026 Then
                                                    slbl = "E" & i + 1 & ":E" & i + 1
                                                End If
                                                sheet.Range(slbl).FillColor = Color.Yellow
                                            End If

                                        ElseIf j = 34 + NewSectionColno Then
                                            ' For payments on or after the date in the condition
                                            ' with reason F or G, this column must be YES or NO,
                                            ' ignoring case and surrounding spaces. Other reasons
                                            ' leave it unchecked.
                                            If IsValidDate(DBNullToStr(sheet.Cells(i, 7 + NewSectionColno).DisplayText)) AndAlso CDate(DBNullToStr(sheet.Cells(i, 7 + NewSectionColno).DisplayText)) >= CDate("01/10/2020") Then


                                                Dim sTCS As String = UCase(DBNullToStr(sheet.Cells(i, 20 + NewSectionColno).DisplayText))
                                                If sTCS = "F" Or sTCS = "G" Then


                                                    If sheet.Cells(i, j).DisplayText.Trim().ToUpper() <> "YES" And sheet.Cells(i, j).DisplayText.Trim().ToUpper() <> "NO" Then


                                                        sheet.Cells(i, j).FillColor = Color.Red

                                                        AddErrorInList(strSheetname, i + 1, sheet.Cells(i, j).DisplayText.ToString, "Invalid whether TDS Deducted", sheet.Cells(i, j).GetReferenceA1.ToString, "0")


                                                    End If

                                                End If
                                            End If
                                        ElseIf j = 35 + NewSectionColno Then
                                            If sheet.Cells(i, 35 + NewSectionColno).DisplayText <> "" AndAlso IsNumeric(sheet.Cells(i, 35 + NewSectionColno).DisplayText) = False Then
                                                sheet.Cells(i, j).FillColor = Color.Red
                                                AddErrorInList(strSheetname, i + 1, sheet.Cells(i, j).DisplayText.ToString, "Invalid Challan Number", sheet.Cells(i, j).GetReferenceA1.ToString, "0")

                                            End If

                                            If IsValidDate(DBNullToStr(sheet.Cells(i, 7 + NewSectionColno).DisplayText)) AndAlso CDate(DBNullToStr(sheet.Cells(i, 7 + NewSectionColno).DisplayText)) >= CDate("01/10/2020") Then
                                                If sheet.Cells(i, 34 + NewSectionColno).DisplayText.Trim().ToUpper() = "YES" And sheet.Cells(i, j).DisplayText = "" Then
                                                    sheet.Cells(i, j).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, i + 1, sheet.Cells(i, j).DisplayText.ToString, "Invalid Challan Number", sheet.Cells(i, j).GetReferenceA1.ToString, "0")
                                                ElseIf sheet.Cells(i, 34 + NewSectionColno).DisplayText.Trim().ToUpper() = "YES" And sheet.Cells(i, j).DisplayText.Trim().Length > 5 Then
                                                    sheet.Cells(i, j).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, i + 1, sheet.Cells(i, j).DisplayText.ToString, "Invalid Challan Number", sheet.Cells(i, j).GetReferenceA1.ToString, "0")

                                                End If
                                                If sheet.Cells(i, 34 + NewSectionColno).DisplayText.Trim().ToUpper() = "NO" And sheet.Cells(i, j).DisplayText.Trim().Length > 0 Then
                                                    sheet.Cells(i, j).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, i + 1, sheet.Cells(i, j).DisplayText.ToString, "Invalid Challan Number", sheet.Cells(i, j).GetReferenceA1.ToString, "0")
                                                End If
                                            End If
                                        ElseIf j = 36 + NewSectionColno Then
                                            If IsValidDate(DBNullToStr(sheet.Cells(i, 7 + NewSectionColno).DisplayText)) AndAlso CDate(DBNullToStr(sheet.Cells(i, 7 + NewSectionColno).DisplayText)) >= CDate("01/10/2020") Then
                                                If sheet.Cells(i, 34 + NewSectionColno).DisplayText.Trim().ToUpper() = "YES" And sheet.Cells(i, j).DisplayText = "" Then
                                                    sheet.Cells(i, j).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, i + 1, sheet.Cells(i, j).DisplayText.ToString, "Invalid Date of payment", sheet.Cells(i, j).GetReferenceA1.ToString, "0")
                                                End If
                                                If sheet.Cells(i, 34 + NewSectionColno).DisplayText.Trim().ToUpper() = "NO" And sheet.Cells(i, j).DisplayText <> "" Then
                                                    sheet.Cells(i, j).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, i + 1, sheet.Cells(i, j).DisplayText.ToString, "Invalid Date of payment", sheet.Cells(i, j).GetReferenceA1.ToString, "0")
                                                End If
                                            End If
                                        ElseIf j = 42 + NewSectionColno Then
                                            ' From AccYear 2013 on, reason "A" requires a
                                            ' certificate number and reason "B" clears whatever
                                            ' certificate was entered.
                                            If AccYear > 2012 Then
                                                If UCase(DBNullToStr(sheet.Cells(i, 20 + NewSectionColno).DisplayText)) = "A" Then
                                                    If DBNullToStr(sheet.Cells(i, j).DisplayText) = "" Then
                                                        sheet.Cells(i, j).FillColor = Color.Red
                                                        AddErrorInList(strSheetname, i + 1, sheet.Cells(i, j).DisplayText.ToString, "Invalid Certificate Number", sheet.Cells(i, j).GetReferenceA1.ToString, "0")
                                                    End If
                                                ElseIf UCase(DBNullToStr(sheet.Cells(i, 20 + NewSectionColno).DisplayText)) = "B" Then
                                                    sheet.Cells(i, j).SetValue("")
                                                End If
                                            End If
                                        End If
                                    End If
                                Case Else
                                    Select Case j
                                        Case 28 + NewSectionColno

                                    End Select
                            End Select
                        Next
                    End If
                    ' This counts every iterated row, checked or not, alongside its DT row. Rows
                    ' with no marker add a DT row with no values.
                    iDeducteeInfo = iDeducteeInfo + 1
                    DT.Rows.Add(dr)
                Next
                If count > 0 Then
                    ' AcceptChanges marks all added rows as unchanged, so DT's change tracking
                    ' starts from this state.
                    DT.AcceptChanges()
                End If
                ' In the row just after the last counted one, a zero or non-numeric value in the
                ' total and deposited columns is blanked.
                If Val(Trim(sheet.Cells(count + 1, 14 + NewSectionColno).DisplayText.ToString)) = 0 Then
                    sheet.Cells(count + 1, 14 + NewSectionColno).SetValue("")
                End If
                If Val(Trim(sheet.Cells(count + 1, 16 + NewSectionColno).DisplayText.ToString)) = 0 Then
                    sheet.Cells(count + 1, 16 + NewSectionColno).SetValue("")
                End If
                ' When the last pass ended at index 2, a row at index 2 with section, name and PAN
                ' filled still counts as one collectee.
                If dlTotalNoDeductee = 0 Then
                    If Trim(sheet.Cells(2, 0).DisplayText.ToString) <> "" And Trim(sheet.Cells(2, 4 + NewSectionColno).DisplayText.ToString) <> "" And Trim(sheet.Cells(2, 2 + NewSectionColno).DisplayText.ToString) <> "" Then
                        dlTotalNoDeductee = 1
                    End If
                End If
                FinishWaiting()
                CreateLog("ValidateDeductee Checking.. End", "Excel 27EQ", "ValidateDeductee")
            End If
        Catch ex As Exception
            ' Any exception ends the run: it is logged, the waiting indicator is closed and the
            ' message is shown. DT and the totals keep whatever was built before the failure.
            CreateLog(ex, "Excel 27EQ", "ValidateDeductee27EQ")
            FinishWaiting()
            MsgBox(ex.Message.ToString)
        End Try
        ' This log entry is written on every path that reaches the end, including after a caught
        ' exception, but not after the early exit for the row limit.
        CreateLog("Test 1", "Excel 27EQ", "ValidateDeductee")
    End Sub


End Class
