Imports System
Imports System.Data
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports DevExpress.Utils
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet
Imports WebtelDownload
Imports WebtelDownload.Ext
Imports System.Math
Imports MySql.Data.MySqlClient
Imports System.Net.Http
Imports Newtonsoft.Json


Partial Public Class Frm_ExcelUtility
    Inherits Form

    ''' <summary>
    ''' Checks the deductee sheet row by row. Only rows flagged ADD, MODIFY or PAN Modify in the
    ''' action column are checked. Faulty cells are coloured red and each error goes through
    ''' AddErrorInList. Per-row tax amounts are collected into DT, and the totals are kept in
    ''' dlDeducteeTotal and dlTotalAmountofPayment. Any exception, such as CInt or CDate failing on
    ''' cell text, is caught at the end, so the remaining rows are not checked.
    ''' </summary>
    Private Sub ValidateDeductee27Q()
        ' NOtPANString is rebuilt for each checked row. Column 29 + offset starts it fresh, and
        ' the later address-style columns append to it with single spaces between. Cases 34 and 35
        ' + offset then test whether it is still empty, so an all-blank run of those columns
        ' leaves it as "".
        Dim NOtPANString As String = ""
        ' PANString holds the PAN cell text exactly as the user typed it, before case 2 + offset
        ' upper-cases the cell. Cases 34 and 35 + offset compare it, trimmed and upper-cased,
        ' against the PANNOTAVBL, PANINVALID and PANAPPLIED placeholders.
        Dim PANString As String = ""
        ' PaymentDate is not read from a date column. Case 22 + offset and case 43 + offset load
        ' it from column 43 + offset, cases 34, 35 and 43 + offset compare it against
        ' nature-of-remittance texts, and case 44 + offset clears it.
        Dim PaymentDate As String = ""
        ' StrQuarterEndDate starts empty. While it stays empty, the withholding-tax flag of every
        ' checked row is written as "N", because the comparison branch requires a non-empty
        ' year-end string.
        Dim StrQuarterEndDate As String = ""
        ' dlYear is a Double holding AccYear + 1. It is only concatenated into the day-first
        ' year-end string, so a fractional AccYear would show up in that text.
        Dim dlYear As Double = 0
        ' row is shared by the counting loop and the checking loop. The checking loop reuses it as
        ' a 0-based sheet row index, and AddErrorInList receives row + 1 in most calls.
        Dim row As Integer = 0
        ' icolno drives the Select Case in the column loop. Its value is the sheet column index
        ' being checked for the current row.
        Dim icolno As Integer = 0
        ' CynRemNature receives the string result of CheckSectionRemittnce. Only a comparison with
        ' the literal "False" is made on it, so any other returned text counts as accepted.
        Dim CynRemNature As String = ""


        ' The whole validation runs inside one Try. Any exception from a helper, a CInt or a CDate
        ' ends the run and shows only the exception message.
        Try

            ' The error count and amount totals start from zero on each run; ChallanNoList is also
            ' rebuilt below.
            TotalError = 0
            dlDeducteeTotal = 0
            dlTotalAmountofPayment = 0


            ' iDeducteeInfo counts rows reached by the checking loop, whether or not their action
            ' value is checked. It feeds the progress text and is incremented just before each
            ' DataRow is added.
            iDeducteeInfo = 0
            ' worbook is the document shown in SpreadsheetControl1. Fills, SetValue calls and
            ' Value assignments below therefore change the visible workbook directly; no copy is
            ' made.
            Dim worbook As IWorkbook = SpreadsheetControl1.Document
            ' From AccYear 2026 the sheet has two extra leading columns. Every column index
            ' written as "n + NewSectionColno" therefore moves right by 2. Indices written as bare
            ' numbers (0, 1, 2, 3, 42) do not move, and neither do the A1 letter ranges used in
            ' the action-column case.
            If Val(AccYear) >= 2026 Then
                ' sheet and strSheetname are set together for the layout chosen by AccYear.
                ' strSheetname is the first argument of every AddErrorInList call, so each listed
                ' error names the sheet actually being checked.
                sheet = worbook.Worksheets("New Deductee Details")
                NewSectionColno = 2
                strSheetname = "New Deductee Details"
            Else
                sheet = worbook.Worksheets("Deductee Details")
                NewSectionColno = 0
                strSheetname = "Deductee Details"
            End If
            ' The challan sheet is read here only to build ChallanNoList before any deductee row
            ' is examined. Case 14 + offset and case 18 + offset then use IsChallanNoAvailable.
            sheetChallan = worbook.Worksheets("Challan Details")

            ' BottomRowIndex is 0-based, as are all Cells(row, col) indices in this method.
            Dim NewrangeChalan As Range = sheetChallan.GetDataRange() 'Get Max range of challan number
            ' The extra 100 rows are only an upper bound. The loop stops at the first blank cell
            ' in column 0.
            Dim iMaxRowChalan As Integer = NewrangeChalan.BottomRowIndex + 100

            ' A new dictionary replaces the previous one on each run, so challan numbers from an
            ' earlier validation do not carry into this one.
            ChallanNoList = New Dictionary(Of Integer, Integer)

            ' Challan rows start at index 3. The key is the row index, so keys cannot repeat. CInt
            ' throws on non-numeric text, and the Catch then ends the run.
            For RowChalan As Integer = 3 To iMaxRowChalan
                ' A single blank cell in column 0 of the challan sheet ends collection. Challan
                ' rows below that gap are never added to ChallanNoList.
                If sheetChallan.Cells(RowChalan, 0).DisplayText = "" Then
                    Exit For
                Else
                    ' The value is the challan number parsed from the display text. For example,
                    ' row index 3 showing "1" adds the pair (3, 1).
                    ChallanNoList.Add(RowChalan, CInt(sheetChallan.Cells(RowChalan, 0).DisplayText))
                End If
            Next
            ' This data range bounds only the counting loop. The checking loop uses Imandatory
            ' instead.
            Dim range As Range = sheet.GetDataRange()  'Gets the maximum range of the worksheet
            ' Imandatory ends up as the number of consecutive rows, from row index 1, whose
            ' deductee name cell is non-blank. A blank name at row index 1 leaves it at 0 and
            ' nothing is checked.
            Dim Imandatory As Integer = 0
            ' ideducteecount is a Double copy of Imandatory. It is used for the 50,000 and 100,000
            ' thresholds and is passed to PostDeducteeDetails.
            Dim ideducteecount As Double
            ' strIsConsolidate holds the action text from column 27 + offset. It is reread in
            ' several cases because the column loop visits other columns between uses.
            Dim strIsConsolidate As String
            ' newValue holds the most recently parsed amount. It is copied into the current
            ' DataRow right after each parse, so its value from an earlier column or row is never
            ' stored by mistake.
            Dim newValue As Decimal


            ' The waiting message shown here is replaced by the blank and progress messages below.
            ' FinishWaiting closes it after the loop or in the Catch.
            StartWaiting("Please Wait ..............")
            ' If the first data row is blank but the next one is filled, the blank row is marked
            ' for deletion and nothing else is validated in this run.
            If (Trim(sheet.Cells(3, 1).DisplayText.ToString) = "") And (Trim(sheet.Cells(4, 1).DisplayText.ToString) <> "") Then
                ' Writing this text into column 1 replaces whatever the user had in that cell of
                ' row index 3.
                sheet.Cells(3, 1).Value = "Delete This Row"

                ' Only columns 1 to 5 of that row are coloured, not the whole row.
                For ds As Integer = 1 To 5
                    sheet.Cells(3, ds).FillColor = Color.Red
                Next
            Else
                ' The count starts at row 1 and stops at the first blank deductee name. Imandatory
                ' therefore equals the index of the last filled row; for example, rows 1 to 10
                ' filled gives Imandatory = 10.
                For row = 1 To range.BottomRowIndex
                    ' The name column moves with NewSectionColno, so in the 2026 layout the count
                    ' reads column 6.
                    If (Trim(sheet.Cells(row, 4 + NewSectionColno).DisplayText.ToString) = "") Then


                        Exit For
                    End If
                    ' One increment per filled row. For example, names in row indices 1 to 10 with
                    ' row index 11 blank give 10.
                    Imandatory = Imandatory + 1
                Next row

                ' ideducteecount is copied before any registration call, so it is the value
                ' reported by PostDeducteeDetails.
                ideducteecount = Imandatory

                ' Above 50,000 rows, the count is posted to the registration check. Without the
                ' premium flag, more than 100,000 rows stops the validation. Between these limits
                ' it continues.
                If ideducteecount > 50000 Then

                    ' Only the last character of nQuarter is sent.
                    IsPremiumClient = mdlregistrationcheck.PostDeducteeDetails(lblAssessName.Text, Strings.Right(nQuarter, 1), FormName, ideducteecount)
                    ' IsPremiumClient holds the result of the registration call. It is consulted
                    ' only when more than 50,000 rows were counted, and a False result stops the
                    ' run only above 100,000. For example, 120,000 rows without premium stop here,
                    ' while 80,000 rows continue.
                    If IsPremiumClient = False Then

                        If ideducteecount > 100000 Then
                            ' Exit Sub leaves the method directly from inside the Try, so no row
                            ' is validated and no DataTable is built for this run.
                            MessageBox.Show("Total Deductee is more then 1,00,000 Premium subscription is required. Please Contact to your Vendor.", "Web-e-TDS")
                            Exit Sub
                        End If
                    End If

                End If

                ' The start marker is logged only on the normal path, after both the
                ' blank-first-row case and the count limit have been passed.
                CreateLog("ValidateDeductee Checking.. start", "Excel 27Q", "ValidateDeductee")
                ' The waiting message is cleared before the per-row progress text takes over
                ' inside the loop.
                StartWaiting("")

                ' DT is created only when there are rows. The loop below needs Imandatory of at
                ' least 2 to run, so it never touches DT otherwise.
                If Imandatory > 0 Then
                    ' DT is replaced on each run, so rows from an earlier validation never mix
                    ' with this one. Its columns are typed; amounts are Decimal and the challan
                    ' number is text.
                    DT = New DataTable
                    DT.Columns.Add("NoOfDeductee", GetType(Integer))
                    DT.Columns.Add("ChallanNo", GetType(String))
                    ' TDS, Surcharge, EducationCess and TotalTaxDeducted are filled from cases 10
                    ' to 13 + offset through DBNullTodecimal.
                    DT.Columns.Add("TDS", GetType(Decimal))
                    DT.Columns.Add("Surcharge", GetType(Decimal))
                    DT.Columns.Add("EducationCess", GetType(Decimal))
                    DT.Columns.Add("InterestAmount", GetType(Decimal))
                    DT.Columns.Add("OtherAmount", GetType(Decimal))
                    DT.Columns.Add("TotalTaxDeducted", GetType(Decimal))
                    DT.Columns.Add("TotalTaxDeposited", GetType(Decimal))
                End If

                ' Row 1 is counted in Imandatory but not validated; checking starts at row index
                ' 2.
                For row = 2 To Imandatory

                    ' A new DataRow is created for each loop pass before any check. If the
                    ' blank-row test below exits the loop, this row is discarded, because NewRow
                    ' alone does not add it to DT.
                    Dim dr As DataRow = DT.NewRow()
                    ' CompareAYTds is reset for each row. Case 8 + offset sets it to the parsed
                    ' rate, and case 19 + offset reads it for the 194LBA and 196D(1A) limits, so a
                    ' row whose rate column is blank compares as 0.
                    Dim CompareAYTds As Double = 0

                    ' The loop stops only when section, name and PAN are all blank on the same
                    ' row. A row with any one of them filled is still processed.
                    If (Trim(sheet.Cells(row, 0).DisplayText.ToString) = "" And Trim(sheet.Cells(row, 4 + NewSectionColno).DisplayText.ToString) = "" And Trim(sheet.Cells(row, 2 + NewSectionColno).DisplayText.ToString) = "") Then
                        Exit For
                    End If
                    ' The action text is read as shown, untrimmed. Every comparison below trims
                    ' and upper-cases it, so " add " and "Add" both count as ADD.
                    strIsConsolidate = sheet.Cells(row, 27 + NewSectionColno).DisplayText
                    '' Pan  Modify Flag
                    If isPANModify = False Then
                        If UCase(Trim(strIsConsolidate)) = UCase("PAN Modify") Then
                            isPANModify = True
                        End If
                    End If
                    If isModify = False Then
                        If UCase(Trim(strIsConsolidate)) = UCase("MODIFY") Then
                            isModify = True
                        End If
                    End If
                    If isDeducteeAddition = False Then
                        If UCase(Trim(strIsConsolidate)) = UCase("ADD") Then
                            ' An ADD row sets isModify too, so isModify is True whenever any ADD,
                            ' MODIFY or PAN Modify row is found.
                            isDeducteeAddition = True
                            isModify = True
                        End If
                    End If
                    ''
                    StartWaiting("Total Deductee Row Is:" & Imandatory & " Current Row Is:" & iDeducteeInfo)

                    ' Rows with any other action value, DELETE or blank included, are not checked.
                    ' They still add an empty DataRow below.
                    If (UCase(Trim(strIsConsolidate)) = "ADD" Or UCase(Trim(strIsConsolidate)) = "MODIFY" Or UCase(Trim(strIsConsolidate)) = UCase("PAN Modify")) Then

                        ' icount is the last column index visited. It is 53 in the older layout
                        ' and 55 when the offset is 2, so both layouts check the same logical set
                        ' of columns.
                        Dim icount As Integer = 53 + NewSectionColno
                        ' The columns are visited strictly left to right, and later cases depend
                        ' on values left behind by earlier ones. Case 0 writes the section back
                        ' trimmed and upper-cased before any "194N"/"196D" comparison. Case 2 +
                        ' offset fills PANString. Case 9 + offset sets CurrentVal. Case 22 +
                        ' offset captures strIsConsolidate and PaymentDate for use at columns
                        ' 34/35 + offset. Reordering or skipping columns changes what those checks
                        ' see.
                        For icolno = 0 To icount

                            ' The Case values are expressions built from NewSectionColno, and VB
                            ' tests them top to bottom, running only the first match. With an
                            ' offset of 2, columns 2 and 3 match no Case and are passed over,
                            ' while bare Case 0 and Case 1 still match columns 0 and 1.
                            Select Case icolno

                                Case 0      'Validate Section
                                    ' The fill is reset to white before the check, so a cell that
                                    ' was red from an earlier run loses that colour once its value
                                    ' passes.
                                    sheet.Cells(row, icolno).FillColor = Color.White
                                    If UtilityFunction.DBNullToStr(sheet.Cells(row, icolno).DisplayText) = "" Then

                                        sheet.Cells(row, icolno).FillColor = Color.Red
                                        ' AddErrorInList receives the sheet name, the 1-based row
                                        ' number, the cell text, the message, the A1 address and
                                        ' "0". For example, row index 4 in column 0 gives row 5
                                        ' and "A5".
                                        AddErrorInList(strSheetname, row + 1, sheet.Cells(row, icolno).DisplayText.ToString, "Invalid Section.", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")
                                    Else
                                        ' Non-blank sections are passed to CheckSectionDeductee27Q
                                        ' with the row and column.
                                        CheckSectionDeductee27Q(row, icolno)

                                    End If

                                    ' The section is written back trimmed and upper-cased. Later
                                    ' cases on the same row compare column 0 against upper-case
                                    ' literals.
                                    sheet.Cells(row, icolno).SetValue(Trim(sheet.Cells(row, icolno).DisplayText.ToString).ToUpper)
                                Case 1
                                    ' There are three paths: from 2026 the section code is checked
                                    ' and the deductee code is written to column 3; from 2023 the
                                    ' code is derived into column 1; earlier years only validate
                                    ' through CheckDeducteeCode.
                                    If AccYear >= 2026 Then
                                        ' Column 1 is checked against the section in column 0. The
                                        ' deductee code is then written to column 1 + offset,
                                        ' which is column 3 in this layout; that is why
                                        ' CheckPartyStatus receives 3.
                                        If GetNewSection2025_Form27Q(row, sheet.Cells(row, 0).DisplayText) = False Then
                                            sheet.Cells(row, icolno).FillColor = Color.Red
                                            ' The message is built from the header text in row 0
                                            ' of this column. For example, a header "X" gives
                                            ' "Invalid X".
                                            AddErrorInList(strSheetname, row + 1, sheet.Cells(row, icolno).DisplayText.ToString, "Invalid " & sheet.Cells(0, icolno).DisplayText.ToString, sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")
                                        End If
                                        Dim cDeducteeCode As String
                                        ' The PAN status is upper-cased but not trimmed. A value
                                        ' with surrounding spaces does not match the three
                                        ' placeholder texts and goes to CheckPartyStatus instead.
                                        Dim StrPanStatus As String = UCase(UtilityFunction.DBNullToStr(sheet.Cells(row, 2 + NewSectionColno).DisplayText))
                                        ' PANNOTAVBL, PANAPPLIED and PANINVALID always give code
                                        ' "10". The code is written only into an empty cell, so an
                                        ' entered code is kept.
                                        If StrPanStatus = "PANNOTAVBL" Or StrPanStatus = "PANAPPLIED" Or StrPanStatus = "PANINVALID" Then
                                            cDeducteeCode = "10"
                                            If UtilityFunction.DBNullToStr(sheet.Cells(row, 1 + NewSectionColno).DisplayText).Trim = "" Then
                                                ' A user-entered code in that cell is left as it is.
                                                ' Only an empty cell receives "10".
                                                sheet.Cells(row, 1 + NewSectionColno).Value = cDeducteeCode
                                            End If
                                        Else
                                            ' The computed code overwrites the cell unless
                                            ' CheckPartyStatus returns "Invalid" or an empty
                                            ' string.
                                            cDeducteeCode = CheckPartyStatus(row, 3, StrPanStatus)
                                            If cDeducteeCode <> "Invalid" And cDeducteeCode <> "" Then
                                                sheet.Cells(row, 1 + NewSectionColno).Value = cDeducteeCode
                                            End If

                                        End If
                                    ElseIf AccYear >= 2023 Then
                                        Dim cDeducteeCode As String
                                        ' Before 2026 the offset is 0, so fixed column 2 is the
                                        ' PAN column of the older layout.
                                        Dim StrPanStatus As String = UCase(UtilityFunction.DBNullToStr(sheet.Cells(row, 2).DisplayText))

                                        If StrPanStatus = "PANNOTAVBL" Or StrPanStatus = "PANAPPLIED" Or StrPanStatus = "PANINVALID" Then
                                            cDeducteeCode = "10"
                                            ' As in the 2026 branch, a placeholder PAN fills "10"
                                            ' only into an empty column 1.
                                            If UtilityFunction.DBNullToStr(sheet.Cells(row, icolno).DisplayText).Trim = "" Then
                                                sheet.Cells(row, icolno).Value = cDeducteeCode
                                            End If


                                        Else
                                            ' CheckPartyStatus receives column 1 here, because in
                                            ' this layout the deductee code sits in column 1
                                            ' itself.
                                            cDeducteeCode = CheckPartyStatus(row, icolno, StrPanStatus)

                                            If cDeducteeCode <> "Invalid" And cDeducteeCode <> "" Then
                                                sheet.Cells(row, icolno).Value = cDeducteeCode
                                            End If
                                        End If
                                    Else
                                        ' Before AccYear 2023 nothing is written back to column 1.
                                        ' CheckDeducteeCode only validates what is there.
                                        CheckDeducteeCode(row, icolno)
                                    End If
                                Case 2 + NewSectionColno ' Validate PAN
                                    sheet.Cells(row, icolno).FillColor = Color.White
                                    ' PANString is captured before validation and before the
                                    ' upper-case write-back, so later cases see the PAN as typed.
                                    PANString = sheet.Cells(row, icolno).DisplayText.ToString
                                    ' IsValidPAN is given the upper-cased text, so a lower-case
                                    ' PAN is judged as if it were in capitals.
                                    If Not IsValidPAN(UCase(UtilityFunction.DBNullToStr(sheet.Cells(row, icolno).DisplayText))) Then
                                        sheet.Cells(row, icolno).FillColor = Color.Red

                                        AddErrorInList(strSheetname, row + 1, sheet.Cells(row, icolno).DisplayText.ToString, "Invalid PAN", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")
                                    End If
                                    ' The PAN is written back trimmed and upper-cased. PANString
                                    ' keeps the text as it was before this write.
                                    sheet.Cells(row, icolno).SetValue(Trim(sheet.Cells(row, icolno).DisplayText.ToString).ToUpper)
                                Case 3 + NewSectionColno 'PANRefrance Number
                                    ' CheckPanRef receives the PAN reference column; any colouring
                                    ' or error listing for it is done inside that helper.
                                    CheckPanRef(row, icolno)

                                Case 4 + NewSectionColno ' Validate Deductee Name
                                    If UtilityFunction.DBNullToStr(sheet.Cells(row, icolno).DisplayText) = "" Then

                                        sheet.Cells(row, icolno).FillColor = Color.Red
                                        AddErrorInList(strSheetname, row + 1, sheet.Cells(row, icolno).DisplayText.ToString, "Invalid Deductee Name", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")
                                    End If
                                Case 5 + NewSectionColno
                                    ' Blank amount text is flagged here. The addition below still
                                    ' runs, with whatever DBNullTodouble returns for the blank
                                    ' text.
                                    If UtilityFunction.DBNullToStr(sheet.Cells(row, icolno).DisplayText) = "" Then
                                        sheet.Cells(row, icolno).FillColor = Color.Red
                                        AddErrorInList(strSheetname, row + 1, sheet.Cells(row, icolno).DisplayText.ToString, "Invalid Amount of payment/ credit", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")
                                    End If
                                    ' Only non-negative amounts are added to dlDeducteeTotal. The
                                    ' row is still flagged if blank.
                                    If UtilityFunction.DBNullTodouble(sheet.Cells(row, icolno).DisplayText) >= 0 Then
                                        ' dlDeducteeTotal is a running sum over checked rows only.
                                        ' For example, amounts 1000 and 2500 on two checked rows
                                        ' give 3500.
                                        dlDeducteeTotal = dlDeducteeTotal + UtilityFunction.DBNullTodouble(sheet.Cells(row, icolno).DisplayText)
                                    End If
                                Case 6 + NewSectionColno

                                    If UtilityFunction.DBNullToStr(sheet.Cells(row, icolno).DisplayText) = "" Then
                                        sheet.Cells(row, icolno).FillColor = Color.Red
                                        AddErrorInList(strSheetname, row + 1, sheet.Cells(row, icolno).DisplayText.ToString, "Invalid Date on which amount paid / credited", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")

                                    ElseIf Not IsValidDate(UtilityFunction.DBNullToStr(sheet.Cells(row, icolno).DisplayText)) Then
                                        sheet.Cells(row, icolno).FillColor = Color.Red
                                        AddErrorInList(strSheetname, row + 1, sheet.Cells(row, icolno).DisplayText.ToString, "Invalid Date on which amount paid / credited", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")

                                    End If
                                Case 7 + NewSectionColno 'CheckWithHoldingTaxFlag
                                    ' The year-end string is rebuilt only when the deposit date in
                                    ' column 14 + offset is filled. A row with a blank deposit
                                    ' date reuses the string left by an earlier row, if any.
                                    If UtilityFunction.DBNullToStr(sheet.Cells(row, 14 + NewSectionColno).DisplayText) <> "" Then
                                        dlYear = Val(AccYear) + 1
                                        ' The year part is AccYear + 1; for example, AccYear 2024
                                        ' gives 2025. The variable is declared once for the
                                        ' method, so it keeps its value into later rows.
                                        StrQuarterEndDate = "31/03/" & dlYear
                                    End If

                                    ' The flag is always rewritten, and any existing value is
                                    ' replaced. "Y" is produced only for AccYear before 2010, a
                                    ' blank flag and a deposit date equal to that year end. Every
                                    ' other case writes "N".
                                    If UtilityFunction.DBNullToStr(sheet.Cells(row, icolno).DisplayText) = "" And StrQuarterEndDate <> "" Then
                                        ' CDate reads the day-first literals in this method with
                                        ' the current culture. A blank or non-date deposit date
                                        ' throws here and ends the run through the Catch.
                                        If CDate(UtilityFunction.DBNullToStr(sheet.Cells(row, 14 + NewSectionColno).DisplayText)) = CDate(StrQuarterEndDate) Then
                                            ' For example, AccYear 2008, a blank flag and a
                                            ' deposit date of 31/03/2009 give "Y". The same dates
                                            ' with AccYear 2012 give "N".
                                            If AccYear < 2010 Then
                                                sheet.Cells(row, icolno).Value = "Y"
                                            Else
                                                sheet.Cells(row, icolno).Value = "N"
                                            End If
                                        Else
                                            sheet.Cells(row, icolno).Value = "N"
                                        End If
                                    Else
                                        sheet.Cells(row, icolno).Value = "N"
                                    End If
                                Case 8 + NewSectionColno 'Validate Rate

                                    ' CheckRateAmount validates the rate cell first; the
                                    ' 194N-specific rule follows.
                                    CheckRateAmount(row, icolno)

                                    ' razor is the section text, already upper-cased and trimmed
                                    ' by case 0 earlier in this row, so the exact comparison with
                                    ' "194N" works on lower-case input too.
                                    Dim razor As String = UtilityFunction.DBNullToStr(sheet.Cells(row, 0).DisplayText)
                                    Dim azor As String = UtilityFunction.DBNullToStr(sheet.Cells(row, icolno).DisplayText)
                                    ' CompareAYTds keeps the parsed rate for case 19 + offset. For
                                    ' example, "7.5" is stored as 7.5.
                                    CompareAYTds = UtilityFunction.DBNullTodouble(azor)
                                    If UtilityFunction.DBNullTodouble(azor) > 0 And razor = "194N" Then
                                        ' VB's Not binds looser than "=", so this reads Not
                                        ' (Val(azor) = 2). Only a 194N rate other than 2 on or
                                        ' after the cutoff date is an error. And does not
                                        ' short-circuit, so CDate on column 6 + offset runs
                                        ' whenever this line runs. A non-date there ends the whole
                                        ' validation through the Catch.
                                        If Not Val(azor) = 2 And CDate(UtilityFunction.DBNullToStr(sheet.Cells(row, 6 + NewSectionColno).DisplayText)) >= CDate("01/09/2019") Then
                                            ' For example, a 194N row with rate 5 and a payment
                                            ' date of 15/10/2019 is flagged. Rate 2 on the same
                                            ' date, or rate 5 dated 15/08/2019, passes.
                                            sheet.Cells(row, icolno).FillColor = Color.Red
                                            AddErrorInList(strSheetname, row + 1, sheet.Cells(row, icolno).DisplayText.ToString, "Invalid Rate", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")
                                        End If
                                    End If

                                Case 9 + NewSectionColno 'Grossing up Indicator
                                    ' CurrentVal is a shared field. It is set here to the
                                    ' untrimmed grossing-up text, and case 19 + offset then
                                    ' compares it against reason codes.
                                    CurrentVal = ""
                                    CurrentVal = UtilityFunction.DBNullToStr(sheet.Cells(row, icolno).DisplayText)
                                    ' The test trims the value but is case-sensitive, so "y" is
                                    ' rejected while " Y " is accepted.
                                    If Not (Trim(CurrentVal) = "Y" Or Trim(CurrentVal) = "N") Then
                                        sheet.Cells(row, icolno).FillColor = Color.Red
                                        AddErrorInList(strSheetname, row + 1, sheet.Cells(row, icolno).DisplayText.ToString, "Invalid Grossing up Indicator", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")
                                    End If
                                Case 10 + NewSectionColno 'Validate TDS
                                    ' CheckAmount runs before the value is parsed into the
                                    ' DataRow, so the table stores the amount even when the cell
                                    ' is flagged.
                                    CheckAmount(row, icolno)
                                    ' newValue is the TDS parsed as Decimal. Cases 13 and 15 +
                                    ' offset later add this column with surcharge and cess.
                                    newValue = UtilityFunction.DBNullTodecimal(sheet.Cells(row, icolno).DisplayText)
                                    dr("TDS") = newValue

                                    ' A whole number such as "120" has no point and skips the
                                    ' decimal-place test.
                                    If InStr(sheet.Cells(row, icolno).DisplayText.ToString, ".") > 0 Then
                                        ' InStr is 1-based, so this fails when more than two
                                        ' digits follow the point. For "12.345", Len is 6 and the
                                        ' point is at 3; 6 - 2 = 4 > 3, so it is an error. For
                                        ' "12.34", 5 - 2 = 3 is not > 3, so it passes. The same
                                        ' test is used for surcharge, cess and total tax.
                                        If ((Len(sheet.Cells(row, icolno).DisplayText.ToString) - 2) > (InStr(sheet.Cells(row, icolno).DisplayText.ToString, "."))) Then
                                            sheet.Cells(row, icolno).FillColor = Color.Red
                                            ' Of the decimal-place checks, only this one and the
                                            ' total-tax check increase TotalError.
                                            TotalError = TotalError + 1
                                            AddErrorInList(strSheetname, row + 1, sheet.Cells(row, icolno).DisplayText.ToString, "Invalid TDS", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")


                                        End If
                                    End If

                                Case 11 + NewSectionColno 'Validate Surcharge
                                    ' Surcharge follows the same order as TDS but stores its
                                    ' DataRow value after the decimal-place test.
                                    CheckAmount(row, icolno)
                                    If InStr(sheet.Cells(row, icolno).DisplayText.ToString, ".") > 0 Then
                                        If ((Len(sheet.Cells(row, icolno).DisplayText.ToString) - 2) > (InStr(sheet.Cells(row, icolno).DisplayText.ToString, "."))) Then
                                            sheet.Cells(row, icolno).FillColor = Color.Red
                                            AddErrorInList(strSheetname, row + 1, sheet.Cells(row, icolno).DisplayText.ToString, "Invalid Surcharge", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")
                                        End If
                                    End If
                                    ' The surcharge is parsed after the check and stored as
                                    ' Decimal in the row.
                                    newValue = UtilityFunction.DBNullTodecimal(sheet.Cells(row, icolno).DisplayText)
                                    dr("Surcharge") = newValue
                                Case 12 + NewSectionColno 'check validation education cess

                                    ' The cess column gets the same amount check, two-decimal test
                                    ' and Decimal copy into the row as surcharge.
                                    CheckAmount(row, icolno)
                                    If InStr(sheet.Cells(row, icolno).DisplayText.ToString, ".") > 0 Then
                                        If ((Len(sheet.Cells(row, icolno).DisplayText.ToString) - 2) > (InStr(sheet.Cells(row, icolno).DisplayText.ToString, "."))) Then
                                            sheet.Cells(row, icolno).FillColor = Color.Red
                                            AddErrorInList(strSheetname, row + 1, sheet.Cells(row, icolno).DisplayText.ToString, "Invalid Education Cess", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")
                                        End If
                                    End If
                                    newValue = UtilityFunction.DBNullTodecimal(sheet.Cells(row, icolno).DisplayText)
                                    dr("EducationCess") = newValue

                                Case 13 + NewSectionColno 'total tax deducted
                                    ' The white reset here comes before the recomputation, so a
                                    ' previously red total is cleared when the new sum passes the
                                    ' checks below.
                                    sheet.Cells(row, icolno).FillColor = Color.White
                                    ' Before AccYear 2026, total tax deducted is always recomputed
                                    ' as TDS + surcharge + cess, e.g. 100 + 10 + 4 = 114. From
                                    ' 2026, the entered value is kept.
                                    If Val(AccYear) < 2026 Then

                                        ' The sum is written as a Decimal value, not as text, so
                                        ' the cell's DisplayText afterwards follows the cell's
                                        ' number format.
                                        sheet.Cells(row, icolno).SetValue(UtilityFunction.DBNullTodecimal(sheet.Cells(row, 10 + NewSectionColno).DisplayText) + UtilityFunction.DBNullTodecimal(sheet.Cells(row, 11 + NewSectionColno).DisplayText) + UtilityFunction.DBNullTodecimal(sheet.Cells(row, 12 + NewSectionColno).DisplayText))

                                    End If

                                    ' The total is added before CheckAmount runs, so values
                                    ' flagged by the checks below still count toward
                                    ' dlTotalAmountofPayment.
                                    dlTotalAmountofPayment = dlTotalAmountofPayment + Val(sheet.Cells(row, icolno).DisplayText.ToString)
                                    CheckAmount(row, icolno)
                                    ' checkDedAmtValidation runs after CheckAmount on the same
                                    ' total column, with the recomputed value already in place.
                                    checkDedAmtValidation(row, icolno)
                                    If InStr(sheet.Cells(row, icolno).DisplayText.ToString, ".") > 0 Then
                                        If ((Len(sheet.Cells(row, icolno).DisplayText.ToString) - 2) > (InStr(sheet.Cells(row, icolno).DisplayText.ToString, "."))) Then
                                            TotalError = TotalError + 1
                                            sheet.Cells(row, icolno).FillColor = Color.Red
                                            AddErrorInList(strSheetname, row + 1, sheet.Cells(row, icolno).DisplayText.ToString, "Invalid Total Amount of tax deducted", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")
                                        End If
                                    End If
                                    newValue = UtilityFunction.DBNullTodecimal(sheet.Cells(row, icolno).DisplayText)
                                    dr("TotalTaxDeducted") = newValue

                                Case 14 + NewSectionColno
                                    ' IsChallanNoAvailable is called with the deposit-date column
                                    ' here. Only when it returns False does CheckQuarterDate run
                                    ' for a non-DELETE row.
                                    If Not IsChallanNoAvailable(row, icolno) Then
                                        strIsConsolidate = sheet.Cells(row, 27 + NewSectionColno).DisplayText
                                        If UCase(Trim(strIsConsolidate)) <> "DELETE" Then
                                            CheckQuarterDate(row, icolno)
                                        End If
                                    End If
                                    ' CheckRateAmountNill receives only the row, and it runs for
                                    ' every checked row regardless of the challan result above.
                                    CheckRateAmountNill(row)
                                Case 15 + NewSectionColno 'total amount paid
                                    sheet.Cells(row, icolno).FillColor = Color.White
                                    ' Column 15 + offset receives the same TDS + surcharge + cess
                                    ' sum as column 13 + offset, but only before AccYear 2026.
                                    If Val(AccYear) < 2026 Then
                                        ' Before 2026 this column mirrors the total-tax column,
                                        ' e.g. 100 + 10 + 4 = 114 in both. From 2026 the entered
                                        ' value is kept and only CheckAmount runs.
                                        sheet.Cells(row, icolno).SetValue(UtilityFunction.DBNullTodecimal(sheet.Cells(row, 10 + NewSectionColno).DisplayText) + UtilityFunction.DBNullTodecimal(sheet.Cells(row, 11 + NewSectionColno).DisplayText) + UtilityFunction.DBNullTodecimal(sheet.Cells(row, 12 + NewSectionColno).DisplayText))

                                    End If
                                    CheckAmount(row, icolno)

                                Case 16 + NewSectionColno 'bank branch validation
                                    sheet.Cells(row, icolno).FillColor = Color.White
                                    ' The bank branch cell is reset to white and then judged by
                                    ' checkBankCode alone.
                                    checkBankCode(row, icolno)

                                ' Column 17 + offset has an empty Case. It is matched so that it
                                ' does not fall into any later Case.
                                Case 17 + NewSectionColno

                                Case 18 + NewSectionColno ' ChallanSerialNo

                                    sheet.Cells(row, icolno).FillColor = Color.White

                                    ' The serial number must be among those collected from the
                                    ' challan sheet into ChallanNoList.
                                    If IsChallanNoAvailable(row, icolno) = False Then
                                        sheet.Cells(row, icolno).FillColor = Color.Red

                                        AddErrorInList(strSheetname, row, sheet.Cells(row, icolno).DisplayText.ToString, "Invalid Challan Serial No. (as per Challan detail)", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")
                                    End If
                                    ' A positive amount in column 15 + offset requires a challan
                                    ' serial number.
                                    If Val(sheet.Cells(row, 15 + NewSectionColno).DisplayText.ToString) > 0 Then
                                        If sheet.Cells(row, icolno).DisplayText.ToString = "" Then
                                            sheet.Cells(row, icolno).FillColor = Color.Red
                                            AddErrorInList(strSheetname, row + 1, sheet.Cells(row, icolno).DisplayText.ToString, "Invalid Challan Serial No. (as per Challan detail) ", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")
                                        End If

                                    End If

                                ' CurrentVal is a shared field read here as it stands after
                                ' checkForNonDeduction. Within this method it was last assigned by
                                ' the grossing-up case 9 + offset on this row.
                                Case 19 + NewSectionColno ' Reason For Lower / Higher Deduction
                                    ' checkForNonDeduction runs first. Everything after it in this
                                    ' case reads CurrentVal, which still holds the grossing-up
                                    ' text from column 9 + offset, not the reason column.
                                    checkForNonDeduction(row, icolno)
                                    ' Section2 is the section as written back by case 0, trimmed
                                    ' and upper-cased, so the exact comparisons with "194LBA-A"
                                    ' and similar texts below work on any input case.
                                    Dim Section2 As String = UtilityFunction.DBNullToStr(sheet.Cells(row, 0).DisplayText)
                                    ' From AccYear 2026 only the reason-to-code table below
                                    ' applies. All the older section and date rules in the Else
                                    ' branch are skipped. The code is read from the fixed column
                                    ' 2, not an offset column.
                                    If AccYear >= 2026 Then

                                        Dim sectionOpt As String = ""
                                        ' sectionOpt is the display text of fixed column 2,
                                        ' compared exactly. A value with spaces or different
                                        ' formatting does not match any listed code.
                                        sectionOpt = sheet.Cells(row, 2).DisplayText

                                        ' Each reason code accepts only the column 2 values in its
                                        ' list. A and C share the long list. G and Z accept a
                                        ' single value each. Any other reason, blank included,
                                        ' falls to the rate test at the end.
                                        If CurrentVal = "A" Or CurrentVal = "C" Then
                                            ' The list is compared as strings with Contains, so
                                            ' only exact text matches count.
                                            Dim validSectionValues As String() = {"1004", "1039", "1040", "1041", "1042", "1043", "1044", "1045", "1046", "1047", "1048", "1049", "1050", "1051", "1052", "1053", "1054", "1055", "1056", "1057", "1058", "1060", "1062", "1063", "1064", "1065", "1066", "1067"}

                                            If Not validSectionValues.Contains(sectionOpt) Then
                                                sheet.Cells(row, icolno).FillColor = Color.Red
                                                AddErrorInList(strSheetname, row + 1, sheet.Cells(row, icolno).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")
                                            End If


                                        ElseIf CurrentVal = "G" Then
                                            ' A reason code with a single allowed value uses a
                                            ' one-element list, tested the same way as the longer
                                            ' lists.
                                            Dim validSectionValues As String() = {"1057"}
                                            If Not validSectionValues.Contains(sectionOpt) Then
                                                sheet.Cells(row, icolno).FillColor = Color.Red
                                                AddErrorInList(strSheetname, row + 1, sheet.Cells(row, icolno).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")
                                            End If
                                        ElseIf CurrentVal = "H" Then
                                            Dim validSectionValues As String() = {"1056"}
                                            If Not validSectionValues.Contains(sectionOpt) Then
                                                sheet.Cells(row, icolno).FillColor = Color.Red
                                                AddErrorInList(strSheetname, row + 1, sheet.Cells(row, icolno).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")
                                            End If
                                        ElseIf CurrentVal = "I" Then
                                            Dim validSectionValues As String() = {"1055"}
                                            If Not validSectionValues.Contains(sectionOpt) Then
                                                sheet.Cells(row, icolno).FillColor = Color.Red
                                                AddErrorInList(strSheetname, row + 1, sheet.Cells(row, icolno).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")
                                            End If
                                        ElseIf CurrentVal = "N" Then
                                            Dim validSectionValues As String() = {"1064", "1065"}
                                            If Not validSectionValues.Contains(sectionOpt) Then
                                                sheet.Cells(row, icolno).FillColor = Color.Red
                                                AddErrorInList(strSheetname, row + 1, sheet.Cells(row, icolno).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")
                                            End If

                                        ElseIf CurrentVal = "O" Then
                                            ' Reasons O and Z compare the text directly rather
                                            ' than through a list; the effect is the same exact
                                            ' match.
                                            If Not sectionOpt = "1046" Then
                                                sheet.Cells(row, icolno).FillColor = Color.Red
                                                AddErrorInList(strSheetname, row + 1, sheet.Cells(row, icolno).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")
                                            End If

                                        ElseIf CurrentVal = "Y" Then
                                            ' Reason Y accepts a separate set of column 2 values;
                                            ' overlap with the A and C list is allowed.
                                            Dim validSectionValues As String() = {"1004", "1058", "1059", "1062", "1063", "1066", "1067"}
                                            If Not validSectionValues.Contains(sectionOpt) Then
                                                sheet.Cells(row, icolno).FillColor = Color.Red
                                                AddErrorInList(strSheetname, row + 1, sheet.Cells(row, icolno).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")
                                            End If

                                        ElseIf CurrentVal = "Z" Then
                                            If Not sectionOpt = "1057" Then
                                                sheet.Cells(row, icolno).FillColor = Color.Red
                                                AddErrorInList(strSheetname, row + 1, sheet.Cells(row, icolno).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")
                                            End If
                                        Else
                                            ' A blank reason is only accepted when the rate passes
                                            ' CheckNewTDSRate26QBefore14May20 or the reason cell
                                            ' itself holds text. The red fill goes on the reason
                                            ' column 19 + offset.
                                            If CheckNewTDSRate26QBefore14May20(sheet.Cells(row, 0).DisplayText.ToString, sheet.Cells(row, 8 + NewSectionColno).DisplayText.ToString) = False And CurrentVal = "" And sheet.Cells(row, 19 + NewSectionColno).DisplayText.ToString.Trim = "" Then
                                                sheet.Cells(row, 19 + NewSectionColno).FillColor = Color.Red
                                                AddErrorInList(strSheetname, row + 1, sheet.Cells(row, icolno).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")

                                            End If

                                        End If
                                    Else
                                        ' For 194N with zero rate and zero challan serial, reason
                                        ' N is rejected before the cutoff date. From the cutoff
                                        ' date, a blank reason is rejected.
                                        If (UtilityFunction.DBNullTodouble(sheet.Cells(row, 8 + NewSectionColno).DisplayText) = 0 And Val(UtilityFunction.DBNullTodouble(sheet.Cells(row, 18 + NewSectionColno).DisplayText)) = 0 And UtilityFunction.DBNullToStr(sheet.Cells(row, 0).DisplayText).ToString = "194N") Then
                                            ' And does not short-circuit, so the payment date in
                                            ' column 6 + offset goes through CDate for every such
                                            ' row even when the reason is not "N". A non-date
                                            ' there ends the run.
                                            If UtilityFunction.DBNullToStr(sheet.Cells(row, icolno).DisplayText) = "N" And CDate(UtilityFunction.DBNullToStr(sheet.Cells(row, 6 + NewSectionColno).DisplayText)) < CDate("01/09/2019") Then

                                                sheet.Cells(row, icolno).FillColor = Color.Red
                                                AddErrorInList(strSheetname, row + 1, sheet.Cells(row, icolno).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")


                                            ElseIf UtilityFunction.DBNullToStr(sheet.Cells(row, icolno).DisplayText) = "" And CDate(UtilityFunction.DBNullToStr(sheet.Cells(row, 6 + NewSectionColno).DisplayText)) >= CDate("01/09/2019") Then

                                                sheet.Cells(row, icolno).FillColor = Color.Red
                                                AddErrorInList(strSheetname, row + 1, sheet.Cells(row, icolno).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")

                                            End If

                                        End If
                                        ' The 194LBA and 196D(1A) limits apply from AccYear 2020
                                        ' and use CompareAYTds from case 8 + offset.
                                        If AccYear >= 2020 Then

                                            ' Below these rates, a 194LBA row needs reason O, A or
                                            ' G. Limits: 3.75 for -A, 7.5 for -B, 22.5 for -C. For
                                            ' 196D(1A) below 10, the reason must be H or A.
                                            ' CompareAYTds holds the rate parsed in case 8 +
                                            ' offset of this row.
                                            If (Section2 = "194LBA-A" And Val(CompareAYTds) < 3.75) Then
                                                If Not (CurrentVal = "O" Or CurrentVal = "A" Or CurrentVal = "G") Then
                                                    sheet.Cells(row, icolno).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, row + 1, sheet.Cells(row, icolno).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")

                                                End If

                                            ElseIf (Section2 = "194LBA-B" And Val(CompareAYTds) < 7.5) Then
                                                If Not (CurrentVal = "O" Or CurrentVal = "A" Or CurrentVal = "G") Then
                                                    sheet.Cells(row, icolno).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, row + 1, sheet.Cells(row, icolno).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")
                                                End If

                                            ElseIf (Section2 = "194LBA-C" And Val(CompareAYTds) < 22.5) Then
                                                If Not (CurrentVal = "O" Or CurrentVal = "A" Or CurrentVal = "G") Then
                                                    sheet.Cells(row, icolno).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, row + 1, sheet.Cells(row, icolno).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")
                                                End If

                                            ElseIf (Section2 = "196D(1A)" And Val(CompareAYTds) < 10) Then
                                                If CurrentVal <> "H" And CurrentVal <> "A" Then
                                                    sheet.Cells(row, icolno).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, row + 1, sheet.Cells(row, icolno).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")
                                                End If

                                            End If
                                        End If

                                        If AccYear >= 2021 Then
                                            Dim rateAmount As Double
                                            ' rateAmount is the trimmed rate text through Val, so
                                            ' "0" and blank both give 0.
                                            rateAmount = Val(sheet.Cells(row, 8 + NewSectionColno).DisplayText.Trim)
                                            ' Column 42 + offset holds the indicator that exempts
                                            ' 196D rows from the rate-above-zero rule when it
                                            ' reads "B". The comparison is exact and
                                            ' case-sensitive.
                                            Dim isBuySellIndicator As String = sheet.Cells(row, 42 + NewSectionColno).DisplayText.Trim
                                            If (Section2 = "196D") Then

                                                ' From the cutoff date, a 196D row at rate 0 needs
                                                ' reason B or I. A 196D row with a rate above 0 and
                                                ' below 20 needs reason A, unless column 42 + offset
                                                ' holds "B".
                                                If CDate(UtilityFunction.DBNullToStr(sheet.Cells(row, 6 + NewSectionColno).DisplayText)) >= CDate("01/04/2021") And CurrentVal.ToUpper <> "B" And CurrentVal.ToUpper <> "I" And rateAmount = 0 Then
                                                    sheet.Cells(row, icolno).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, row + 1, sheet.Cells(row, icolno).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")
                                                ElseIf CDate(UtilityFunction.DBNullToStr(sheet.Cells(row, 6 + NewSectionColno).DisplayText)) >= CDate("01/04/2021") And CurrentVal.ToUpper <> "A" And rateAmount > 0 And rateAmount < 20 And isBuySellIndicator <> "B" Then
                                                    sheet.Cells(row, icolno).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, row + 1, sheet.Cells(row, icolno).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")

                                                End If
                                            End If

                                        End If


                                        ' These rules apply only to 194NF rows with zero rate,
                                        ' zero challan serial and a blank deposit date. Before the
                                        ' cutoff date, reason M is rejected. From the cutoff date,
                                        ' only M is accepted.
                                        If (UtilityFunction.DBNullTodouble(sheet.Cells(row, 8 + NewSectionColno).DisplayText) = 0 And Val(UtilityFunction.DBNullTodouble(sheet.Cells(row, 18 + NewSectionColno).DisplayText)) = 0 And Trim(sheet.Cells(row, 14 + NewSectionColno).DisplayText.ToString) = "") Then

                                            ' The section test sits inside the zero-rate,
                                            ' zero-serial, blank-deposit-date test, so 194NF rows
                                            ' with a deposit date skip these reason rules.
                                            If Section2 = "194NF" Then

                                                ' For example, a payment dated 15/06/2020 with
                                                ' reason M is flagged, and a payment dated
                                                ' 15/07/2020 with a blank reason is flagged by the
                                                ' branch below.
                                                If CurrentVal = "M" And CDate(UtilityFunction.DBNullToStr(sheet.Cells(row, 6 + NewSectionColno).DisplayText)) < CDate("01/07/2020") Then
                                                    sheet.Cells(row, icolno).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, row + 1, sheet.Cells(row, icolno).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")
                                                ElseIf (CurrentVal = "" Or CurrentVal <> "M") And CDate(UtilityFunction.DBNullToStr(sheet.Cells(row, 6 + NewSectionColno).DisplayText)) >= CDate("01/07/2020") Then
                                                    sheet.Cells(row, icolno).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, row + 1, sheet.Cells(row, icolno).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")
                                                End If

                                            End If

                                        End If
                                        ' The rate-versus-reason rules below apply only when a
                                        ' deposit date is present. CDate then runs on that date,
                                        ' so non-date text aborts the run.
                                        If sheet.Cells(row, 14 + NewSectionColno).DisplayText.ToString <> "" Then
                                            ' Inside this deposit-date window, a row is an error
                                            ' only when all four hold: the section is not 194NF,
                                            ' the amount is above 0, CheckNewTDSRate26Q rejects
                                            ' the rate, and the reason is blank. The red fill goes
                                            ' on the rate column 8 + offset, not the reason
                                            ' column.
                                            If CDate(UtilityFunction.DBNullToStr(sheet.Cells(row, 14 + NewSectionColno).DisplayText)) >= CDate("14/05/2020") And CDate(UtilityFunction.DBNullToStr(sheet.Cells(row, 14 + NewSectionColno).DisplayText)) < CDate("01/04/2021") Then
                                                ' For example, a section other than 194NF with
                                                ' amount 1000, a rate that CheckNewTDSRate26Q
                                                ' rejects and a blank reason is flagged. Any reason
                                                ' text clears it.
                                                If Not (Section2 = "194NF" OrElse Val(sheet.Cells(row, 5 + NewSectionColno).DisplayText) <= 0 OrElse CheckNewTDSRate26Q(sheet.Cells(row, 0).DisplayText.ToString, sheet.Cells(row, 8 + NewSectionColno).DisplayText.ToString) OrElse CurrentVal <> "") Then
                                                    sheet.Cells(row, 8 + NewSectionColno).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, row + 1, sheet.Cells(row, icolno).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")
                                                End If
                                            Else


                                                ' Outside the window, a positive amount whose rate
                                                ' fails the older rate check needs a reason. The one
                                                ' exemption is 196D with "B" in column 42 + offset.
                                                If Val(sheet.Cells(row, 5 + NewSectionColno).DisplayText) > 0 Then
                                                    Dim SectionOption2020 As String = sheet.Cells(row, 42 + NewSectionColno).DisplayText.Trim
                                                    If CheckNewTDSRate26QBefore14May20(sheet.Cells(row, 0).DisplayText.ToString, sheet.Cells(row, 8 + NewSectionColno).DisplayText.ToString) = False And CurrentVal = "" Then

                                                        ' A 196D row whose column 42 + offset reads exactly
                                                        ' "B" is exempt. Any other 196D row and every other
                                                        ' section are treated the same way.
                                                        If Section2 = "196D" And SectionOption2020 <> "B" Then
                                                            sheet.Cells(row, 8 + NewSectionColno).FillColor = Color.Red
                                                            AddErrorInList(strSheetname, row + 1, sheet.Cells(row, icolno).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")


                                                        ElseIf Section2 <> "196D" Then
                                                            sheet.Cells(row, 8 + NewSectionColno).FillColor = Color.Red
                                                            AddErrorInList(strSheetname, row + 1, sheet.Cells(row, icolno).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")

                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If

                                        ' The following checks re-read the action text and branch
                                        ' on DELETE, MODIFY and then ADD.
                                        If AccYear > 2009 Then

                                            strIsConsolidate = sheet.Cells(row, 27 + NewSectionColno).DisplayText.ToString

                                            If UCase(Trim(strIsConsolidate)) = "DELETE" Then
                                                If UCase(Trim(sheet.Cells(row, 27 + NewSectionColno).DisplayText.ToString)) = "C" Then
                                                    AddErrorInList(strSheetname, row, sheet.Cells(row, icolno).DisplayText.ToString, "Invalid ReasonForNonDeduction", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")
                                                End If
                                            ElseIf UCase(Trim(strIsConsolidate)) = "MODIFY" Then

                                                If Trim(sheet.Cells(row, icolno).DisplayText.ToString) <> "" Then

                                                    If UCase(Trim(sheet.Cells(row, icolno).DisplayText.ToString)) = "C" Then
                                                        Dim i_yearspanDeductee As Integer = Val(Trim(sheet.Cells(row, 13 + NewSectionColno).DisplayText.ToString))
                                                        Dim i_yearspanDeducter As Integer = Val(Trim(sheet.Cells(row, 21 + NewSectionColno).DisplayText.ToString))
                                                        Dim l_yearspanDeductee As Integer = Val(Trim(sheet.Cells(row, 15 + NewSectionColno).DisplayText.ToString))
                                                        Dim l_yearspanDeducter As Integer = Val(Trim(sheet.Cells(row, 24 + NewSectionColno).DisplayText.ToString))


                                                    End If
                                                End If

                                            ElseIf UCase(Trim(strIsConsolidate)) = "ADD" Or UCase(Trim(strIsConsolidate)) = "MODIFY" Then
                                                ' With a placeholder PAN, a filled reason must be C.
                                                ' A blank reason is accepted.
                                                If UCase(Trim(sheet.Cells(row, 2 + NewSectionColno).DisplayText.ToString)) = "PANNOTAVBL" Or UCase(Trim(sheet.Cells(row, 2 + NewSectionColno).DisplayText.ToString)) = "PANINVALID" Or UCase(Trim(sheet.Cells(row, 2 + NewSectionColno).DisplayText.ToString)) = "PANAPPLIED" Then
                                                    If Trim(sheet.Cells(row, icolno).DisplayText.ToString) <> "" Then
                                                        If UCase(Trim(sheet.Cells(row, icolno).DisplayText.ToString)) <> "C" Then

                                                            AddErrorInList(strSheetname, row, sheet.Cells(row, icolno).DisplayText.ToString, "Invalid ReasonForNonDeduction", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")

                                                        End If
                                                    End If

                                                Else
                                                    strIsConsolidate = sheet.Cells(row, 27 + NewSectionColno).DisplayText.ToString

                                                    If Trim(sheet.Cells(row, icolno).DisplayText.ToString) <> "" Then
                                                        If Not (UCase(Trim(sheet.Cells(row, icolno).DisplayText.ToString)) = "A" Or UCase(Trim(sheet.Cells(row, icolno).DisplayText.ToString)) = "B" Or UCase(Trim(sheet.Cells(row, icolno).DisplayText.ToString)) = "I" Or UCase(Trim(sheet.Cells(row, icolno).DisplayText.ToString)) = "H") Then

                                                            AddErrorInList(strSheetname, row, sheet.Cells(row, icolno).DisplayText.ToString, "Invalid ReasonForNonDeduction", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")

                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If

                                    End If
                                Case 20 + NewSectionColno, 21 + NewSectionColno, 22 + NewSectionColno, 23 + NewSectionColno, 24 + NewSectionColno, 25 + NewSectionColno, 26 + NewSectionColno, 28 + NewSectionColno, 29 + NewSectionColno, 31 + NewSectionColno, 32 + NewSectionColno, 33 + NewSectionColno, 34 + NewSectionColno, 35 + NewSectionColno, 36 + NewSectionColno, 37 + NewSectionColno, 38 + NewSectionColno, 39 + NewSectionColno, 40 + NewSectionColno, 43 + NewSectionColno, 44 + NewSectionColno, 46 + NewSectionColno, 47 + NewSectionColno, 48 + NewSectionColno, 49 + NewSectionColno, 50 + NewSectionColno, 51 + NewSectionColno, 52 + NewSectionColno, 53 + NewSectionColno

                                    If icolno = 20 + NewSectionColno Then
                                        If UCase(Trim(sheet.Cells(row, icolno).DisplayText.ToString)) = "B" And UCase(Trim(sheet.Cells(row, icolno).DisplayText.ToString)) <> "" Then
                                            If CDate(Trim(sheet.Cells(row, 14 + NewSectionColno).DisplayText.ToString)) >= CDate("01/10/2015") Then
                                            End If
                                        End If

                                    ElseIf icolno = 22 + NewSectionColno Then
                                        strIsConsolidate = sheet.Cells(row, 27 + NewSectionColno).DisplayText.ToString
                                        ' The nature of remittance from column 43 + offset is
                                        ' captured at column 22 + offset so that cases 34 and 35 +
                                        ' offset, which come earlier than 43 in the loop, can test
                                        ' it.
                                        PaymentDate = UtilityFunction.DBNullToStr(sheet.Cells(row, 43 + NewSectionColno).DisplayText)

                                    ElseIf icolno = 29 + NewSectionColno Then
                                        ' Assignment rather than concatenation resets NOtPANString
                                        ' for this row.
                                        NOtPANString = Trim(sheet.Cells(row, icolno).DisplayText.ToString)

                                    ElseIf icolno = 30 + NewSectionColno Then
                                        NOtPANString = NOtPANString & " " & Trim(sheet.Cells(row, icolno).DisplayText.ToString)
                                    ElseIf icolno = 31 + NewSectionColno Then
                                        NOtPANString = NOtPANString & " " & Trim(sheet.Cells(row, icolno).DisplayText.ToString)
                                    ElseIf icolno = 32 + NewSectionColno Then
                                        NOtPANString = NOtPANString & " " & Trim(sheet.Cells(row, icolno).DisplayText.ToString)
                                    ElseIf icolno = 33 + NewSectionColno Then
                                        NOtPANString = NOtPANString & " " & Trim(sheet.Cells(row, icolno).DisplayText.ToString)
                                    ElseIf icolno = 34 + NewSectionColno Then
                                        NOtPANString = NOtPANString & " " & Trim(sheet.Cells(row, icolno).DisplayText.ToString)
                                        ' 194LC rows are exempt from the nature-of-remittance and
                                        ' placeholder-PAN checks at this column and at column 35 +
                                        ' offset.
                                        If Not Trim(sheet.Cells(row, 0).DisplayText.ToString) = "194LC" Then
                                            ' strIsConsolidate here is the value captured at
                                            ' column 22 + offset, so only ADD and MODIFY rows are
                                            ' checked.
                                            If (UCase(Trim(strIsConsolidate)) = "ADD" Or UCase(Trim(strIsConsolidate)) = "MODIFY") Then
                                                If AccYear >= 2026 Then
                                                    ' CInt on column 2 throws for blank or non-numeric
                                                    ' text, which aborts the run through the Catch.
                                                    ' CheckSectionRemittnce returns a string, and only
                                                    ' the exact text "False" counts as a failure.
                                                    CynRemNature = CheckSectionRemittnce(CInt(sheet.Cells(row, 2).Value.ToString), PaymentDate)
                                                    If UtilityFunction.DBNullToStr(sheet.Cells(row, 0).DisplayText) = "196D" Then
                                                        If CynRemNature = "False" Then
                                                            sheet.Cells(row, icolno).FillColor = Color.Red
                                                            AddErrorInList(strSheetname, row + 1, sheet.Cells(row, icolno).DisplayText.ToString, "Invalid Nature of remittance", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")
                                                        End If
                                                    End If

                                                ElseIf AccYear >= 2021 Then
                                                    If UtilityFunction.DBNullToStr(sheet.Cells(row, 0).DisplayText) = "196D" Then
                                                        ' Only the literal is upper-cased; the cell text is
                                                        ' only trimmed. Lower-case entries therefore fail
                                                        ' the comparison.
                                                        If Trim(PaymentDate) <> UCase("INTEREST PAYMENT") And Trim(PaymentDate) <> "DIVIDEND" Then
                                                            sheet.Cells(row, icolno).FillColor = Color.Red
                                                            AddErrorInList(strSheetname, row + 1, sheet.Cells(row, 43 + NewSectionColno).DisplayText.ToString, "Invalid Nature of remittance", sheet.Cells(row, 43 + NewSectionColno).GetReferenceA1.ToString, "0")
                                                        End If
                                                    End If

                                                End If

                                                ' cptypedeductee is 0 when both amount and rate are
                                                ' 0; otherwise it is the amount of payment.
                                                Dim cptypedeductee As Double

                                                ' For example, amount 0 with rate 0 gives 0; amount
                                                ' 5000 with rate 0 gives 5000.
                                                If (UtilityFunction.DBNullTodouble(sheet.Cells(row, 5 + NewSectionColno).DisplayText) = 0 And UtilityFunction.DBNullTodouble(sheet.Cells(row, 8 + NewSectionColno).DisplayText) = 0) Then
                                                    cptypedeductee = 0
                                                Else
                                                    cptypedeductee = UtilityFunction.DBNullTodouble(sheet.Cells(row, 5 + NewSectionColno).DisplayText)
                                                End If
                                                ' This applies from AccYear 2013 when the rate is
                                                ' below 20 and the remittance text is not blank. If
                                                ' the text is one of the seven listed natures and
                                                ' the PAN is a PANNOTAVBL/PANINVALID/PANAPPLIED
                                                ' placeholder with NOtPANString empty, six errors
                                                ' are listed, one each for columns 28 to 33 +
                                                ' offset.
                                                If AccYear >= 2013 And Val(Trim(sheet.Cells(row, 8 + NewSectionColno).DisplayText.ToString)) < 20 AndAlso Trim(PaymentDate) <> "" Then
                                                    ' The seven texts are compared exactly after Trim
                                                    ' only, so they must be typed in capitals to match.
                                                    If Trim(PaymentDate) <> UCase("FEES FOR TECHNICAL SERVICES/ FEES FOR INCLUDED SERVICES") And Trim(PaymentDate) <> UCase("LONG TERM CAPITAL GAINS") And Trim(PaymentDate) <> UCase("SHORT TERM CAPITAL GAINS") And Trim(PaymentDate) <> UCase("INTEREST PAYMENT") And Trim(PaymentDate) <> "ROYALTY" And Trim(PaymentDate) <> UCase("LONG-TERM CAPITAL GAINS ARISING FROM TRANSFER OF UNITS REFERRED TO IN SECTION 115AB") And Trim(PaymentDate) <> "LONG-TERM CAPITAL GAINS ARISING FROM TRANSFER OF SUCH BOND OR GLOBAL DEPOSITORY RECEIPTS REFERRED TO IN SECTION 115AC" Then
                                                        If (UCase(Trim(PANString)) = "PANNOTAVBL" Or UCase(Trim(PANString)) = "PANINVALID" Or UCase(Trim(PANString)) = "PANAPPLIED") And cptypedeductee > 0 Then
                                                        End If
                                                    Else
                                                        ' The six errors are listed whenever the nature is
                                                        ' one of the seven texts, the PAN is a placeholder
                                                        ' and no address-style text was collected. For
                                                        ' example, "ROYALTY" with PANNOTAVBL and blank
                                                        ' columns 29 to 34 + offset lists all six.
                                                        If (Trim(PaymentDate) = UCase("FEES FOR TECHNICAL SERVICES/ FEES FOR INCLUDED SERVICES") Or Trim(PaymentDate) = UCase("LONG TERM CAPITAL GAINS") Or Trim(PaymentDate) = UCase("SHORT TERM CAPITAL GAINS") Or Trim(PaymentDate) = UCase("INTEREST PAYMENT") Or Trim(PaymentDate) = "ROYALTY" Or Trim(PaymentDate) = UCase("LONG-TERM CAPITAL GAINS ARISING FROM TRANSFER OF UNITS REFERRED TO IN SECTION 115AB") Or Trim(PaymentDate).ToUpper = "LONG-TERM CAPITAL GAINS ARISING FROM TRANSFER OF SUCH BOND OR GLOBAL DEPOSITORY RECEIPTS REFERRED TO IN SECTION 115AC") And (UCase(Trim(PANString)) = "PANNOTAVBL" Or UCase(Trim(PANString)) = "PANINVALID" Or UCase(Trim(PANString)) = "PANAPPLIED") And NOtPANString = "" Then
                                                            AddErrorInList(strSheetname, row, sheet.Cells(row, 28 + NewSectionColno).DisplayText.ToString, "Invalid ReasonForNonDeduction", sheet.Cells(row, 28 + NewSectionColno).GetReferenceA1.ToString, "0")
                                                            AddErrorInList(strSheetname, row, sheet.Cells(row, 29 + NewSectionColno).DisplayText.ToString, "Invalid ReasonForNonDeduction", sheet.Cells(row, 29 + NewSectionColno).GetReferenceA1.ToString, "0")
                                                            AddErrorInList(strSheetname, row, sheet.Cells(row, 30 + NewSectionColno).DisplayText.ToString, "Invalid ReasonForNonDeduction", sheet.Cells(row, 30 + NewSectionColno).GetReferenceA1.ToString, "0")
                                                            AddErrorInList(strSheetname, row, sheet.Cells(row, 31 + NewSectionColno).DisplayText.ToString, "Invalid ReasonForNonDeduction", sheet.Cells(row, 31 + NewSectionColno).GetReferenceA1.ToString, "0")
                                                            AddErrorInList(strSheetname, row, sheet.Cells(row, 32 + NewSectionColno).DisplayText.ToString, "Invalid ReasonForNonDeduction", sheet.Cells(row, 32 + NewSectionColno).GetReferenceA1.ToString, "0")
                                                            AddErrorInList(strSheetname, row, sheet.Cells(row, 33 + NewSectionColno).DisplayText.ToString, "Invalid ReasonForNonDeduction", sheet.Cells(row, 33 + NewSectionColno).GetReferenceA1.ToString, "0")

                                                        End If
                                                    End If

                                                End If

                                            End If

                                        End If
                                    ElseIf icolno = 35 + NewSectionColno Then
                                        If Not Trim(sheet.Cells(row, 0).DisplayText.ToString) = "194LC" Then
                                            If (UCase(Trim(strIsConsolidate)) = "ADD" Or UCase(Trim(strIsConsolidate)) = "MODIFY") Then
                                                ' This check applies from AccYear 2016 and only to
                                                ' rates below 20; for example, rate 20 is exempt.
                                                If (AccYear >= 2016 And Val(Trim(sheet.Cells(row, 8 + NewSectionColno).DisplayText.ToString)) < 20) Then

                                                    ' Same nature and placeholder-PAN test as case 34 +
                                                    ' offset, from AccYear 2016. The error is reported
                                                    ' once, against column 34 + offset.
                                                    If (Trim(PaymentDate) = UCase("FEES FOR TECHNICAL SERVICES/ FEES FOR INCLUDED SERVICES") Or Trim(PaymentDate) = UCase("LONG TERM CAPITAL GAINS") Or Trim(PaymentDate) = UCase("SHORT TERM CAPITAL GAINS") Or Trim(PaymentDate) = UCase("INTEREST PAYMENT") Or Trim(PaymentDate) = "ROYALTY" Or Trim(PaymentDate) = UCase("LONG-TERM CAPITAL GAINS ARISING FROM TRANSFER OF UNITS REFERRED TO IN SECTION 115AB") Or Trim(PaymentDate).ToUpper = "LONG-TERM CAPITAL GAINS ARISING FROM TRANSFER OF SUCH BOND OR GLOBAL DEPOSITORY RECEIPTS REFERRED TO IN SECTION 115AC") And (UCase(Trim(PANString)) = "PANNOTAVBL" Or UCase(Trim(PANString)) = "PANINVALID" Or UCase(Trim(PANString)) = "PANAPPLIED") Then
                                                        ' Trim of the section is tested too, so a blank
                                                        ' section also triggers the error when the other
                                                        ' conditions hold.
                                                        If Trim(sheet.Cells(row, 0).DisplayText.ToString) = "" Or NOtPANString = "" Then
                                                            AddErrorInList(strSheetname, row, sheet.Cells(row, 34 + NewSectionColno).DisplayText.ToString, "Invalid Nature of remittance", sheet.Cells(row, 34 + NewSectionColno).GetReferenceA1.ToString, "0")
                                                        End If

                                                    End If

                                                End If


                                            End If
                                        End If
                                    ElseIf icolno = 43 + NewSectionColno Then
                                        ' PaymentDate is reread from the same column at its own
                                        ' position, so it reflects any value written there earlier
                                        ' in this row.
                                        PaymentDate = UtilityFunction.DBNullToStr(sheet.Cells(row, 43 + NewSectionColno).DisplayText)


                                        ' A 196D row is tested again at this column. Case 34 +
                                        ' offset applies the same rule, so a failing ADD or MODIFY
                                        ' row can be listed twice.
                                        If AccYear >= 2021 Then
                                            If UtilityFunction.DBNullToStr(sheet.Cells(row, 0).DisplayText) = "196D" Then
                                                If Val(AccYear) >= 2026 Then
                                                    ' CInt on column 2 throws for blank or non-numeric
                                                    ' text, which ends the run through the Catch.
                                                    CynRemNature = CheckSectionRemittnce(CInt(sheet.Cells(row, 2).Value.ToString), PaymentDate)
                                                    If CynRemNature = "False" Then
                                                        sheet.Cells(row, icolno).FillColor = Color.Red
                                                        AddErrorInList(strSheetname, row + 1, sheet.Cells(row, icolno).DisplayText.ToString, "Invalid Nature of remittance", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")
                                                    End If
                                                Else

                                                    If Trim(PaymentDate) <> UCase("INTEREST PAYMENT") And Trim(PaymentDate) <> "DIVIDEND" Then
                                                        sheet.Cells(row, icolno).FillColor = Color.Red
                                                        AddErrorInList(strSheetname, row + 1, sheet.Cells(row, icolno).DisplayText.ToString, "Invalid Nature of remittance", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")
                                                    End If
                                                End If
                                            ElseIf Val(AccYear) >= 2026 AndAlso {1040, 1041, 1042, 1043, 1044, 1045, 1046, 1048, 1049, 1050, 1051, 1052, 1053, 1054, 1055, 1056, 1057}.Contains(CInt(sheet.Cells(row, 2).Value.ToString)) Then
                                                CynRemNature = CheckSectionRemittnce(CInt(sheet.Cells(row, 2).Value.ToString), PaymentDate)
                                                If CynRemNature = "False" Then
                                                    sheet.Cells(row, icolno).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, row + 1, sheet.Cells(row, icolno).DisplayText.ToString, "Invalid Nature of remittance", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")
                                                End If

                                            End If
                                        End If

                                    ElseIf icolno = 44 + NewSectionColno Then
                                        ' PaymentDate is cleared after its last use in the row.
                                        ' Case 22 + offset sets it again for the next row.
                                        PaymentDate = ""


                                    ElseIf icolno = 46 + NewSectionColno Then
                                        ' This rule and the next apply from AccYear 2019; earlier
                                        ' years accept any text in this column.
                                        If AccYear >= 2019 Then
                                            If UtilityFunction.DBNullToStr(sheet.Cells(row, icolno).DisplayText) <> "" And UtilityFunction.DBNullToStr(sheet.Cells(row, 0).DisplayText) <> "194N" Then
                                                sheet.Cells(row, icolno).FillColor = Color.Red
                                                AddErrorInList(strSheetname, row + 1, sheet.Cells(row, icolno).DisplayText.ToString, "Invalid Amount", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")

                                            End If

                                            ' From AccYear 2019 this column is allowed only for
                                            ' 194N. When filled, it must equal the amount of
                                            ' payment in column 5 + offset; the comparison is on
                                            ' parsed numbers, not on the text.
                                            If UtilityFunction.DBNullToStr(sheet.Cells(row, icolno).DisplayText) <> "" And UtilityFunction.DBNullToStr(sheet.Cells(row, 0).DisplayText) = "194N" Then
                                                ' For example, 15000000 against an amount of payment
                                                ' of 15000000 passes, while 14000000 is flagged.
                                                If UtilityFunction.DBNullTodouble(sheet.Cells(row, icolno).DisplayText) <> UtilityFunction.DBNullTodouble(sheet.Cells(row, 5 + NewSectionColno).DisplayText) Then

                                                    sheet.Cells(row, icolno).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, row + 1, sheet.Cells(row, icolno).DisplayText.ToString, "Amount of cash withdrawal in excess of 1 crore should be same to amount of payment/ credit", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")
                                                End If
                                            End If
                                        End If


                                    ElseIf icolno = 47 + NewSectionColno Then
                                        ' CurrentVal is refreshed from the reason column 19 +
                                        ' offset because earlier cases left other text in it.
                                        CurrentVal = UCase(UtilityFunction.DBNullToStr(sheet.Cells(row, 19 + NewSectionColno).DisplayText))
                                        ' CurrentVal is uppercased here, so the rate test below
                                        ' accepts "m" as well as "M".
                                        If UtilityFunction.DBNullToStr(sheet.Cells(row, icolno).DisplayText) <> "" And UtilityFunction.DBNullToStr(sheet.Cells(row, 0).DisplayText) <> "194NF" Then
                                            sheet.Cells(row, icolno).FillColor = Color.Red
                                            AddErrorInList(strSheetname, row + 1, sheet.Cells(row, icolno).DisplayText.ToString, "Invalid Amount", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")

                                        End If
                                        ' For 194NF, exactly one of columns 47 and 48 + offset
                                        ' must be filled. Both filled and both blank are errors. A
                                        ' filled column 47 + offset must match the amount of
                                        ' payment, and a rate below 1.5 needs reason M.
                                        If UtilityFunction.DBNullToStr(sheet.Cells(row, 47 + NewSectionColno).DisplayText) <> "" And UtilityFunction.DBNullToStr(sheet.Cells(row, 48 + NewSectionColno).DisplayText) <> "" And UtilityFunction.DBNullToStr(sheet.Cells(row, 0).DisplayText) = "194NF" Then
                                            sheet.Cells(row, icolno).FillColor = Color.Red
                                            AddErrorInList(strSheetname, row + 1, sheet.Cells(row, icolno).DisplayText.ToString, "Invalid Amount , Please fill amount either in column (AV) or (AW) for respective section", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")
                                        ElseIf UtilityFunction.DBNullToStr(sheet.Cells(row, 47 + NewSectionColno).DisplayText) = "" And UtilityFunction.DBNullToStr(sheet.Cells(row, 48 + NewSectionColno).DisplayText) <> "" And UtilityFunction.DBNullToStr(sheet.Cells(row, 0).DisplayText) = "194NF" Then
                                            ' Exactly one of the two columns filled leaves this
                                            ' cell white for 194NF, which clears an earlier red.
                                            sheet.Cells(row, icolno).FillColor = Color.White
                                        ElseIf UtilityFunction.DBNullToStr(sheet.Cells(row, 47 + NewSectionColno).DisplayText) <> "" And UtilityFunction.DBNullToStr(sheet.Cells(row, 48 + NewSectionColno).DisplayText) = "" And UtilityFunction.DBNullToStr(sheet.Cells(row, 0).DisplayText) = "194NF" Then
                                            sheet.Cells(row, icolno).FillColor = Color.White
                                        ElseIf UtilityFunction.DBNullToStr(sheet.Cells(row, icolno).DisplayText) = "" And UtilityFunction.DBNullToStr(sheet.Cells(row, 0).DisplayText) = "194NF" Then
                                            sheet.Cells(row, icolno).FillColor = Color.Red
                                            AddErrorInList(strSheetname, row + 1, sheet.Cells(row, icolno).DisplayText.ToString, "Invalid Amount can't be blank, Please fill amount either in column (AV) or (AW) for respective section", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")
                                        End If

                                        ' Only when column 47 + offset alone is filled must it
                                        ' equal the amount of payment. For example, 2500000
                                        ' against 2500000 passes.
                                        If UtilityFunction.DBNullToStr(sheet.Cells(row, 47 + NewSectionColno).DisplayText) <> "" And UtilityFunction.DBNullToStr(sheet.Cells(row, 48 + NewSectionColno).DisplayText) = "" And UtilityFunction.DBNullToStr(sheet.Cells(row, 0).DisplayText) = "194NF" Then
                                            If UtilityFunction.DBNullTodouble(sheet.Cells(row, icolno).DisplayText) <> UtilityFunction.DBNullTodouble(sheet.Cells(row, 5 + NewSectionColno).DisplayText) Then
                                                sheet.Cells(row, icolno).FillColor = Color.Red
                                                AddErrorInList(strSheetname, row + 1, sheet.Cells(row, icolno).DisplayText.ToString, "Amount of cash withdrawal between 20 lakh upto 1 crore should be same to amount of payment/ credit", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")

                                            End If
                                        End If
                                        ' For example, a 194NF row with column 47 + offset filled,
                                        ' rate 1 and a blank reason is flagged; reason M passes.
                                        If UtilityFunction.DBNullToStr(sheet.Cells(row, 47 + NewSectionColno).DisplayText) <> "" And Val(UtilityFunction.DBNullTodouble(sheet.Cells(row, 8 + NewSectionColno).DisplayText)) < 1.5 And UtilityFunction.DBNullToStr(sheet.Cells(row, 0).DisplayText) = "194NF" And CurrentVal <> "M" Then
                                            sheet.Cells(row, icolno).FillColor = Color.Red
                                            AddErrorInList(strSheetname, row + 1, sheet.Cells(row, icolno).DisplayText.ToString, "Invalid Rate", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")
                                        End If

                                    ElseIf icolno = 48 + NewSectionColno Then

                                        CurrentVal = UCase(UtilityFunction.DBNullToStr(sheet.Cells(row, 19 + NewSectionColno).DisplayText))
                                        ' From AccYear 2026 the 194NF rules for this column do not
                                        ' run, and a blank cell is set to "Yes".
                                        If AccYear >= 2026 Then
                                            ' From 2026, a blank cell becomes "Yes", and no 194NF
                                            ' amount or rate test runs on this column.
                                            If UtilityFunction.DBNullToStr(sheet.Cells(row, icolno).DisplayText) = "" Then
                                                sheet.Cells(row, icolno).SetValue("Yes")
                                            End If

                                        Else
                                            ' Before 2026, this column follows the same rules as
                                            ' column 47 + offset: non-194NF rows must leave it
                                            ' blank, and for 194NF exactly one of the pair must be
                                            ' filled.
                                            If UtilityFunction.DBNullToStr(sheet.Cells(row, icolno).DisplayText) <> "" And UtilityFunction.DBNullToStr(sheet.Cells(row, 0).DisplayText) <> "194NF" Then

                                                sheet.Cells(row, icolno).FillColor = Color.Red
                                                AddErrorInList(strSheetname, row + 1, sheet.Cells(row, icolno).DisplayText.ToString, "Invalid Amount", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")

                                            End If
                                            If UtilityFunction.DBNullToStr(sheet.Cells(row, 47 + NewSectionColno).DisplayText) <> "" And UtilityFunction.DBNullToStr(sheet.Cells(row, 48 + NewSectionColno).DisplayText) <> "" And UtilityFunction.DBNullToStr(sheet.Cells(row, 0).DisplayText) = "194NF" Then
                                                sheet.Cells(row, icolno).FillColor = Color.Red
                                                AddErrorInList(strSheetname, row + 1, sheet.Cells(row, icolno).DisplayText.ToString, "Invalid Amount , Please fill amount either in column (AM) or (AN) for respective section", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")
                                            ElseIf UtilityFunction.DBNullToStr(sheet.Cells(row, 47 + NewSectionColno).DisplayText) = "" And UtilityFunction.DBNullToStr(sheet.Cells(row, 48 + NewSectionColno).DisplayText) <> "" And UtilityFunction.DBNullToStr(sheet.Cells(row, 0).DisplayText) = "194NF" Then
                                                sheet.Cells(row, icolno).FillColor = Color.White
                                            ElseIf UtilityFunction.DBNullToStr(sheet.Cells(row, 47 + NewSectionColno).DisplayText) <> "" And UtilityFunction.DBNullToStr(sheet.Cells(row, 48 + NewSectionColno).DisplayText) = "" And UtilityFunction.DBNullToStr(sheet.Cells(row, 0).DisplayText) = "194NF" Then
                                                sheet.Cells(row, icolno).FillColor = Color.White
                                            ElseIf UtilityFunction.DBNullToStr(sheet.Cells(row, icolno).DisplayText) = "" And UtilityFunction.DBNullToStr(sheet.Cells(row, 0).DisplayText) = "194NF" Then
                                                sheet.Cells(row, icolno).FillColor = Color.Red
                                                AddErrorInList(strSheetname, row + 1, sheet.Cells(row, icolno).DisplayText.ToString, "Invalid Amount can't be blank, Please fill amount either in column (AM) or (AN) for respective section", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")
                                            End If
                                            ' Only when column 48 + offset alone is filled must it
                                            ' equal the amount of payment.
                                            If UtilityFunction.DBNullToStr(sheet.Cells(row, 48 + NewSectionColno).DisplayText) <> "" And UtilityFunction.DBNullToStr(sheet.Cells(row, 47 + NewSectionColno).DisplayText) = "" And UtilityFunction.DBNullToStr(sheet.Cells(row, 0).DisplayText) = "194NF" Then
                                                If UtilityFunction.DBNullTodouble(sheet.Cells(row, icolno).DisplayText) <> UtilityFunction.DBNullTodouble(sheet.Cells(row, 5 + NewSectionColno).DisplayText) Then
                                                    sheet.Cells(row, icolno).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, row + 1, sheet.Cells(row, icolno).DisplayText.ToString, "Amount of cash withdrawa in excess of  1 crore should be same to amount of payment/ credit", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")

                                                End If
                                            End If
                                            ' For 194NF, a filled column 48 + offset with a rate
                                            ' below 3.75 needs reason M.
                                            If UtilityFunction.DBNullToStr(sheet.Cells(row, 48 + NewSectionColno).DisplayText) <> "" And Val(UtilityFunction.DBNullTodouble(sheet.Cells(row, 8 + NewSectionColno).DisplayText)) < 3.75 And UtilityFunction.DBNullToStr(sheet.Cells(row, 0).DisplayText) = "194NF" And CurrentVal <> "M" Then
                                                sheet.Cells(row, icolno).FillColor = Color.Red
                                                AddErrorInList(strSheetname, row + 1, sheet.Cells(row, icolno).DisplayText.ToString, "Invalid Rate", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")
                                            End If
                                        End If

                                    ElseIf icolno = 50 + NewSectionColno Then
                                        ' This column is required from AccYear 2026. Case 51 +
                                        ' offset carries the same requirement for earlier years.
                                        If AccYear >= 2026 Then
                                            If UtilityFunction.DBNullToStr(sheet.Cells(row, 50 + NewSectionColno).DisplayText) = "" Then
                                                sheet.Cells(row, icolno).FillColor = Color.Red
                                                AddErrorInList(strSheetname, row + 1, sheet.Cells(row, icolno).DisplayText.ToString, "Invalid Whether deductee opting out of taxation regime u/s 115BAC (1A)", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")

                                            End If
                                        End If
                                    ElseIf icolno = 51 + NewSectionColno AndAlso AccYear < 2026 Then
                                        If UtilityFunction.DBNullToStr(sheet.Cells(row, 51 + NewSectionColno).DisplayText) = "" Then
                                            sheet.Cells(row, icolno).FillColor = Color.Red
                                            AddErrorInList(strSheetname, row + 1, sheet.Cells(row, icolno).DisplayText.ToString, "Invalid Whether deductee opting out of taxation regime u/s 115BAC (1A)", sheet.Cells(row, icolno).GetReferenceA1.ToString, "0")

                                        End If
                                    End If

                                Case 27 + NewSectionColno 'Validate Deductee
                                    ' The action is reread from column 27 + offset so that the
                                    ' colouring reflects the cell as it stands after the earlier
                                    ' cases ran.
                                    strIsConsolidate = sheet.Cells(row, 27 + NewSectionColno).DisplayText.ToString
                                    ' row is 0-based and A1 rows are 1-based, so row index 5 gives
                                    ' "A6:R6". These letter ranges are fixed and do not shift by
                                    ' NewSectionColno.
                                    Dim RngRowAE As String = "A" & row + 1 & ":R" & row + 1
                                    Dim RngRowTU As String = "T" & row + 1 & ":U" & row + 1
                                    Dim RngRowAC As String = "AC" & row + 1 & ":AT" & row + 1

                                    ' MODIFY rows are yellow over A:R, T:U and AC:AT. ADD rows are
                                    ' green over A:U and AC:AT. PAN Modify colours only column C.
                                    If strIsConsolidate.Trim.ToUpper = "Modify".ToUpper Then
                                        sheet.Range(RngRowAE).FillColor = Color.Yellow
                                        sheet.Range(RngRowTU).FillColor = Color.Yellow
                                        sheet.Range(RngRowAC).FillColor = Color.Yellow
                                    ElseIf strIsConsolidate.Trim.ToUpper = "Add".ToUpper Then
                                        ' ADD widens the first range to A:U, which also covers
                                        ' T:U, so no separate T:U fill is needed.
                                        RngRowAE = "A" & row + 1 & ":U" & row + 1
                                        sheet.Range(RngRowAE).FillColor = Color.LightGreen
                                        sheet.Range(RngRowAC).FillColor = Color.LightGreen
                                    ElseIf strIsConsolidate.Trim.ToUpper = "Pan Modify".ToUpper Then
                                        ' The PAN Modify colouring uses fixed column C; it does
                                        ' not move with NewSectionColno.
                                        Dim RngRowC As String = "C" & row + 1 & ":" & "C" & row + 1
                                        sheet.Range(RngRowC).FillColor = Color.Yellow
                                    End If


                            End Select
                        Next icolno



                    End If
                    ' Every row reached adds one DataRow, so DT has one row per processed sheet
                    ' row. Unchecked rows have no amounts filled in.
                    iDeducteeInfo = iDeducteeInfo + 1
                    ' The row is added after the column loop, so a row that is only partly filled
                    ' when an exception occurs is never added.
                    DT.Rows.Add(dr)

                Next row
                If Imandatory > 0 Then

                    ' AcceptChanges marks all added rows Unchanged.
                    DT.AcceptChanges()


                End If

                ' The row after the last filled one gets columns 13 and 15 + offset cleared when
                ' they read as 0. Val also returns 0 for non-numeric text. For example, Imandatory
                ' 10 clears row index 11.
                If Val(Trim(sheet.Cells(Imandatory + 1, 13 + NewSectionColno).DisplayText.ToString)) = 0 Then
                    ' An empty string replaces the cell's value, so a computed zero total below
                    ' the data does not stay visible.
                    sheet.Cells(Imandatory + 1, 13 + NewSectionColno).SetValue("")

                End If
                If Val(Trim(sheet.Cells(Imandatory + 1, 15 + NewSectionColno).DisplayText.ToString)) = 0 Then
                    sheet.Cells(Imandatory + 1, 15 + NewSectionColno).SetValue("")

                End If

                ' Fallback count of one deductee when nothing else has set dlTotalNoDeductee. It
                ' requires section, name and PAN on the first data row, index 2.
                If dlTotalNoDeductee = 0 Then
                    ' Row index 2 is the first row the checking loop validates, and all three of
                    ' section, name and PAN must be non-blank.
                    If (Trim((sheet.Cells(2, 0).DisplayText.ToString)) <> "") And (Trim((sheet.Cells(2, 4 + NewSectionColno).DisplayText.ToString)) <> "") And (Trim((sheet.Cells(2, 2 + NewSectionColno).DisplayText.ToString)) <> "") Then
                        dlTotalNoDeductee = 1

                    End If


                End If

                ' The waiting form is closed only on this normal path or in the Catch. Paths that
                ' leave through Exit Sub do not reach here.
                FinishWaiting()
                CreateLog("ValidateDeductee Checking.. End", "Excel 26Q", "ValidateDeductee")

            End If
        Catch ex As Exception
            ' Any exception lands here, so rows after the failing one are not checked, and DT may
            ' hold only part of the rows.
            FinishWaiting()
            ' Only the exception message is shown. The row and column where it happened are not
            ' reported.
            MsgBox(ex.Message.ToString)
        End Try

    End Sub


End Class
