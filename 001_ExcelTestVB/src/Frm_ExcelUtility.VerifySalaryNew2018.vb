Imports DevExpress.Spreadsheet
Imports System.Windows
Imports DevExpress.Office.Utils
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports ExcelDataReader
Imports ExcelTestVB.Frm_ExcelUtility
Imports ExcelTestVB.MdlMain
Imports Microsoft.Office.Interop.Excel
Imports Newtonsoft.Json
Imports WebControlCS.Classes
Imports WebtelDownload
Imports WinDev27
Imports WebtelARESv1
Imports WebtelDownload.CommonClasses.MySQLClasses
Imports WebtelDownload.CommonClasses.NoteClasses
Imports Constants =WebtelDownload.CommonClasses.Constants
Imports RegistrationCommn
Imports MySql.Data.MySqlClient
Imports ParallelTask

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Checks every data row of the SalaryDetailsNew sheet, column by column. It marks each failing
    ''' cell red and logs one entry per failed test, so a single cell can log more than one entry.
    ''' Total columns are rewritten in place, and some text cells are normalised, as the scan goes.
    ''' Any exception stops the scan; whatever was already rewritten or coloured stays that way.
    ''' </summary>
    Sub verifySalaryNew_2018()
        ' Both counters are Doubles but only hold whole numbers: i is the zero-based sheet row and
        ' flagFillRed is the zero-based column index that the Select Case below switches on.
        Dim i, flagFillRed As Double
        ' Holds the landlord count from column 64, then the lender count from column 74, within
        ' the same row.
        Dim k As Integer
        Dim strValue As String
        ' Holds the latest Y/N answer (rent, lender or superannuation) for the columns after it.
        ' It is declared once for the whole sheet, but each row reassigns it before use.
        Dim strValueE As String = ""

        ' Holds the upper-cased text of the cell being checked in columns 84 to 92. Each of those
        ' columns assigns it before reading it, so no value carries from one row to the next
        ' through it.
        Dim m As String = ""
        ' Holds the PAN column just read, so that the name column after it can tell whether a name
        ' is required.
        Dim pann As String = ""

        Dim iTotalLoop As Integer = 0
        Dim iRoW As Double = 0
        Dim iRoW1 As Double = 0

        ' Row counter for the progress message; it restarts at zero each time the sheet is
        ' checked.
        iDeducteeInfo = 0

        Try

            ' SalaryRows restarts at zero, and SalaryInf is re-dimensioned without Preserve, so
            ' its earlier contents are dropped and it holds a single element.
            SalaryRows = 0
            ReDim SalaryInf(SalaryRows)
            ' Called once per scan, after the salary array is reset and before the accounting year
            ' is read.
            InitiateSalaryType()

            ' The year is the first four characters of the deductor sheet's cell at row index 30,
            ' column index 1 (cell B31). If that text is shorter than four characters, Substring
            ' throws before any row is checked, and the Catch below reports it. Every year
            ' comparison in the loop uses this value.
            AccYear = sheetDeductor.Cells(30, 1).DisplayText.ToString.Substring(0, 4)

            ' The workbook comes from the spreadsheet control's document. Every SetValue and
            ' FillColor change below therefore lands in the workbook the user is looking at, not
            ' in a copy.
            workbook = SpreadsheetControl1.Document

            ' The sheet is looked up by name. The same name is passed as the first argument of
            ' every error entry, so renaming the sheet means changing both.
            SheetSalary = workbook.Worksheets.Item("SalaryDetailsNew")

            ' Receives column 94 of each row, which holds the row's action text. Only rows whose
            ' text is exactly "Add" are validated below.
            Dim strFlagle As String
            Dim dlTotalSalaryRows As Integer
            ' BottomRowIndex is zero-based, and the loop includes it. Scanning starts at index 2,
            ' so the first two sheet rows are never checked.
            dlTotalSalaryRows = SheetSalary.GetDataRange.BottomRowIndex
            ' Declared outside the row loop. It is reassigned on every column pass of an "Add" row
            ' and read only inside such a row, so its value for non-Add rows does not matter.
            Dim strFlagAddDeleteC4 As String = ""

            ' Logs the start of the scan. The matching end entry is written only when the loop
            ' finishes without an exception.
            CreateLog("ValidateSalary Checking.. start", "Excel 26Q", "ValidateSalary")

            ' Called here without text and again on every row with a progress message.
            ' FinishWaiting is called on both the normal path and in the Catch.
            StartWaiting()

            ' i starts at zero-based row 2 and steps by one. The Exit For below can end the scan
            ' before BottomRowIndex is reached.
            For i = 2 To dlTotalSalaryRows Step 1
                If i = 71 Then
                    i = i
                End If
                ' Scanning stops at the first row where both column A (serial number) and column D
                ' are blank after trimming. Filled rows below such a gap are never checked, even
                ' if they lie within the data range.
                If (Trim(SheetSalary.Cells(i, 0).DisplayText.ToString) = "" And Trim(SheetSalary.Cells(i, 3).DisplayText.ToString) = "") Then
                    Exit For
                End If
                If dlTotalNoDeductee = 0 Then dlTotalNoDeductee = (i) - 2
                ' Shows the data-range size as a one-based row count beside the number of rows
                ' already scanned.
                StartWaiting("Total Salary Details Row Is:" & (dlTotalSalaryRows + 1) & " Current Row Is:" & (iDeducteeInfo))


                ' This text is used two ways. The isSalaryC4 test below trims it and ignores case,
                ' while the "Add" test inside the column loop compares it exactly. For example, "
                ' add" sets isSalaryC4 but does not get the row validated.
                strFlagle = SheetSalary.Cells(i, 94).DisplayText.ToString


                ' isSalaryC4 is only ever set to True here, never back to False. One "Add" or
                ' "Delete" row anywhere on the sheet, trimmed and in any case, is enough to set
                ' it.
                If isSalaryC4 = False Then
                    If (UCase(Trim(strFlagle)) = UCase("Delete")) Or (UCase(Trim(strFlagle)) = UCase("Add")) Then
                        isSalaryC4 = True
                    End If
                End If


                ' Resets the column index for the new row, so each row is scanned from column 0
                ' again.
                flagFillRed = 0
                ' Columns 0 to 94 are visited strictly left to right, and that order carries
                ' state. Totals read columns rewritten earlier in the same pass, and strValueE, k,
                ' pann and m are set by one column and read by the ones after it. Moving or
                ' renumbering a case changes what the later cases see. Column 94 has no case, so
                ' the last pass does nothing.
                Do While flagFillRed <= 94


                    ' The comparison is exact and untrimmed. "ADD", "add" or "Add " skip every
                    ' check on the row, so none of its cells are coloured, rewritten or logged.
                    If strFlagle = "Add" Then
                        ' This is read again on every pass of an Add row, so the regime checks in
                        ' columns 13 to 49 use the row's own column 93 even though that column is
                        ' validated last. It is compared exactly with "YES" and "NO". A blank or
                        ' any other text matches neither restricted branch, so the ordinary limits
                        ' below apply.
                        strFlagAddDeleteC4 = SheetSalary.Cells(i, 93).DisplayText.Trim().ToUpper()
                        ' The order of the Case blocks in this Select does not matter; only the
                        ' column index does. For example, Case 23 is written before Case 22 but
                        ' still runs after it, because the loop reaches column 22 first.
                        Select Case flagFillRed
                            ' The employee serial number is only required to be non-empty. Its
                            ' format and uniqueness are not tested here.
                            Case 0  ''FOR EMPLOYYEE serial NO
                                ' The red fill is cleared first so that a cell fixed since the
                                ' last run loses its mark. Only a fill whose known-colour name is
                                ' Red is reset, so any other fill the user applied is kept.
                                If SheetSalary.Cells(i, flagFillRed).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                    SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                End If

                                If (DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText) = "") Then
                                    SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                    ' AddErrorInList takes the sheet name, the one-based sheet row
                                    ' (i + 1, because i is a zero-based index), the cell's
                                    ' displayed text, the message, the A1 reference and "0". Every
                                    ' error entry below uses the same argument order.
                                    Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Employee Serial No .", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")

                                End If
                            Case 1
                                ' The PAN is trimmed and upper-cased in the sheet before it is
                                ' tested, so the corrected text is what stays in the workbook.
                                SheetSalary.Cells(i, flagFillRed).SetValue(Trim(SheetSalary.Cells(i, flagFillRed).DisplayText.ToString).ToUpper)
                                ' The test reads the cell again after the rewrite, so the entry
                                ' logged below records the trimmed, upper-cased PAN.
                                If IsValidPAN(UCase(DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText))) = False Then
                                    SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                    Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid PAN", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")

                                End If
                                ' CheckHigherRatePan runs for every Add row, whether or not the
                                ' PAN passed IsValidPAN.
                                CheckHigherRatePan(i, flagFillRed)
                            Case 2
                                ' Blank cells are left blank; only non-empty values are rewritten
                                ' through AddZero.
                                If (Len(DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText))) > 0 Then
                                    SheetSalary.Cells(i, flagFillRed).SetValue(AddZero(DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText), 10))
                                End If
                            Case 3
                                ' Column 3 is never flagged. Its text is passed through xplaceName
                                ' and written back on every Add row, including when it is blank.
                                SheetSalary.Cells(i, flagFillRed).SetValue(xplaceName(DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText)))
                            ' An empty category gets one entry here. A non-empty value gets its
                            ' entry from the test below, so the two tests never both fire for the
                            ' same cell.
                            Case 4
                                If DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText) = "" Then
                                    SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                    Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Employee Category", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                End If
                                ' The category must be exactly W, S, O or G: there is no trimming
                                ' and no case folding. A blank cell is reported once, by the test
                                ' above.
                                If DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText) <> "" And Not (DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText) = "W" Or DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText) = "S" Or DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText) = "O" Or DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText) = "G") Then
                                    SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                    Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Employee Category", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                End If
                            Case 5, 6
                                ' Only emptiness is tested for the two date columns; a non-empty
                                ' value is trimmed and kept, and no date format is checked here.
                                If DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText) = "" Then
                                    SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                    ' Both date columns share this message. The A1 reference in
                                    ' the entry tells them apart.
                                    Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Date on which amount paid / credited", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                Else
                                    SheetSalary.Cells(i, flagFillRed).SetValue(Trim(SheetSalary.Cells(i, flagFillRed).DisplayText.ToString))
                                End If
                            Case 7  'gross salrywithouout value
                                ' The amount check runs first. A positive amount then reaches the
                                ' ElseIf below, which turns a red fill White even if the check
                                ' above had just coloured it.
                                CheckAmountSalary(i, flagFillRed)
                                ' Val reads the display text only up to the first character it
                                ' cannot parse. These amount comparisons therefore expect cells
                                ' that display plain numbers. The row fails only when columns 7, 8
                                ' and 9 all read zero. For example, 7 = 0, 8 = 12000 and 9 = 0
                                ' passes.
                                If Val(DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText)) = 0 And Val(DBNullToStr(SheetSalary.Cells(i, 8).DisplayText)) = 0 And Val(DBNullToStr(SheetSalary.Cells(i, 9).DisplayText)) = 0 Then
                                    SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                    Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Gross Salary", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                ElseIf Val(DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText)) > 0 Then
                                    If SheetSalary.Cells(i, flagFillRed).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                    End If
                                End If
                            Case 8, 9 'value of prk=ivide perquistes, profit from balnce sheeet
                                ' Columns 8 and 9 only go through the amount check here. Their
                                ' part in the all-zero rule is tested in column 7's case, which
                                ' reads them directly.
                                CheckAmountSalary(i, flagFillRed)
                            Case 10 'Total Gross  salry
                                CheckAmountSalary(i, flagFillRed)
                                ' Any value typed in column 10 is replaced by the total of columns
                                ' 7, 8 and 9. CheckAmountSalary above sees the cell before it is
                                ' overwritten.
                                SheetSalary.Cells(i, flagFillRed).SetValue(CalculateTotal(i, flagFillRed, "7,8,9"))
                            Case 11
                                ' Column 11 is an input to the column 12 total and to the first
                                ' total in column 23.
                                CheckAmountSalary(i, flagFillRed)
                            ' Example: column 10 rewritten to 480000 and column 11 at 20000 gives
                            ' 500000 in column 12.
                            Case 12 'profit in lieu
                                CheckAmountSalary(i, flagFillRed)
                                ' Column 10 was rewritten earlier in this pass, so this total uses
                                ' the fresh value.
                                SheetSalary.Cells(i, flagFillRed).SetValue(CalculateTotal(i, flagFillRed, "10,11"))
                            ' These four columns get the amount check but no election test, unlike
                            ' columns 13 and 17. All four still feed the column 19 total.
                            Case 14, 15, 16, 18
                                CheckAmountSalary(i, flagFillRed)
                            Case 13, 17
                                CheckAmountSalary(i, flagFillRed)
                                ' Two combinations forbid a positive amount: an accounting year
                                ' from 2023 with column 93 "NO", and a year from 2020 to 2022 with
                                ' column 93 "YES". The same pair of conditions guards columns 13,
                                ' 17, 21, 22, 24 and 27 to 49. The meaning of "YES" and "NO"
                                ' therefore flips at 2023, and both pairs must be changed
                                ' together.
                                If (AccYear >= 2023 And strFlagAddDeleteC4 = "NO") Then
                                    ' Val reads the display text as it is, so a blank reads as 0
                                    ' and passes. Only an amount above zero is flagged under the
                                    ' matching election.
                                    If Val(SheetSalary.Cells(i, flagFillRed).DisplayText) > 0 Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If
                                ElseIf (Val(AccYear) >= 2020 And Val(AccYear) <= 2022 And strFlagAddDeleteC4 = "YES") Then
                                    If Val(SheetSalary.Cells(i, flagFillRed).DisplayText) > 0 Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If
                                End If
                            ' Column 19 has no amount check of its own; each input is checked in
                            ' its own column. Example: 14 = 20000, 18 = 2500 and the other inputs
                            ' 0 give 22500.
                            Case 19 '17 total 13,14,15,16,17,18 ke sum hoga
                                ' Column 91 lies to the right of this one. It is read here before
                                ' case 91 fills or clears it later in the same pass, so this total
                                ' uses column 91 as the sheet held it when the pass began.
                                SheetSalary.Cells(i, flagFillRed).SetValue(CalculateTotal(i, flagFillRed, "13,14,15,16,17,18,91"))
                            Case 20 'std deduction under sec 16(ia)
                                ' The branch order matters. The two 2024 branches must come before
                                ' the ">= 2019" branch, or a 2024 row would get the 50000 cap
                                ' whatever its election. A year from 2024 with column 93 neither
                                ' "YES" nor "NO" still falls through to the 50000 cap. Years
                                ' before 2018 get no cap at all. Worked numbers: for 2024 with
                                ' "NO", 75000 passes and 75001 is flagged; for 2018, 40001 is
                                ' flagged.
                                If AccYear >= 2024 And strFlagAddDeleteC4 = "NO" Then
                                    If Val(DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText)) > 75000 Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Standard deduction", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If
                                ElseIf AccYear >= 2024 And strFlagAddDeleteC4 = "YES" Then
                                    If Val(DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText)) > 50000 Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Standard deduction", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If
                                ElseIf AccYear = 2018 Then
                                    ' CheckAmountSalary runs for column 20 only in the 2018 and
                                    ' 2019-onwards branches. The two 2024 branches test only the
                                    ' cap.
                                    CheckAmountSalary(i, flagFillRed)
                                    If Val(DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText)) > 40000 Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Standard deduction", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If
                                ElseIf AccYear >= 2019 Then
                                    CheckAmountSalary(i, flagFillRed)
                                    If Val(DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText)) > 50000 Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Standard deduction", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If
                                End If
                            ' Follows the same sequence as columns 13 and 17: the amount check
                            ' first, then the two election tests.
                            Case 21 'entertainmnet al
                                CheckAmountSalary(i, flagFillRed)
                                If (AccYear >= 2023 And strFlagAddDeleteC4 = "NO") Then
                                    If Val(SheetSalary.Cells(i, flagFillRed).DisplayText) > 0 Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If
                                ElseIf (Val(AccYear) >= 2020 And Val(AccYear) <= 2022 And strFlagAddDeleteC4 = "YES") Then
                                    If Val(SheetSalary.Cells(i, flagFillRed).DisplayText) > 0 Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If
                                End If
                            ' Column 23 gets no amount check. Its typed value is always replaced
                            ' by the difference computed below.
                            Case 23
                                Dim dlitmrValue As Double = 0.0
                                Dim dlitmrrValue As Double = 0.0

                                ' Columns 10 and 11 are added again here rather than reading
                                ' column 12, which column 12's case set to this same sum earlier
                                ' in the pass.
                                dlitmrValue = CalculateTotal(i, flagFillRed, "10,11")
                                ' Column 19 was rewritten earlier in this pass; columns 20 to 22
                                ' are the amounts checked above.
                                dlitmrrValue = CalculateTotal(i, flagFillRed, "19,20,21,22")

                                ' The result is the first total less the second. With totals of
                                ' 500000 and 52500, the cell becomes 447500. A negative result is
                                ' written as it stands.
                                SheetSalary.Cells(i, flagFillRed).SetValue(Val(dlitmrValue - dlitmrrValue))
                            ' Column 22 is checked before case 23 reads it through the
                            ' "19,20,21,22" total. The checks here colour the cell but never
                            ' change its value.
                            Case 22
                                CheckAmountSalary(i, flagFillRed)
                                If (Val(AccYear) >= 2023 And strFlagAddDeleteC4 = "NO") Then
                                    If Val(SheetSalary.Cells(i, flagFillRed).DisplayText) > 0 Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If
                                ElseIf (Val(AccYear) >= 2020 And Val(AccYear) <= 2022 And strFlagAddDeleteC4 = "YES") Then
                                    If Val(SheetSalary.Cells(i, flagFillRed).DisplayText) > 0 Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If
                                End If
                            ' Column 24 skips the amount check. Outside the two elections it is
                            ' not tested at all, so a negative value passes then.
                            Case 24
                                If (Val(AccYear) >= 2023 And strFlagAddDeleteC4 = "NO") Then
                                    ' Under the restricted election, column 24 is flagged only
                                    ' when it is negative; a positive amount passes here, unlike
                                    ' the neighbouring columns.
                                    If Val(SheetSalary.Cells(i, flagFillRed).DisplayText) < 0 Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If
                                ElseIf (Val(AccYear) >= 2020 And Val(AccYear) <= 2022 And strFlagAddDeleteC4 = "YES") Then
                                    If Val(SheetSalary.Cells(i, flagFillRed).DisplayText) < 0 Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If
                                End If
                            ' Column 25 is an input to the column 26 total, alongside columns 23
                            ' and 24.
                            Case 25
                                CheckAmountSalary(i, flagFillRed)
                            ' Example: column 23 = 447500, 24 = 0 and 25 = 2500 make column 26
                            ' read 450000.
                            Case 26 'INCOME FRON SALRY
                                CheckAmountSalary(i, flagFillRed)
                                ' Column 23 was written earlier in this pass, so the order of
                                ' cases 23 and 26 must be kept.
                                SheetSalary.Cells(i, flagFillRed).SetValue(CalculateTotal(i, flagFillRed, "23,24,25"))
                            ' Column 27 is the gross figure that column 28's deductible amount is
                            ' compared against in the next case.
                            Case 27
                                CheckAmountSalary(i, flagFillRed)
                                If (Val(AccYear) >= 2023 And strFlagAddDeleteC4 = "NO") Then
                                    If Val(SheetSalary.Cells(i, flagFillRed).DisplayText) > 0 Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If
                                ElseIf (Val(AccYear) >= 2020 And Val(AccYear) <= 2022 And strFlagAddDeleteC4 = "YES") Then
                                    If Val(SheetSalary.Cells(i, flagFillRed).DisplayText) > 0 Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If
                                End If
                            Case 28 'deduction under sec 80 C
                                CheckAmountSalary(i, flagFillRed)
                                If (Val(AccYear) >= 2023 And strFlagAddDeleteC4 = "NO") Then
                                    If Val(SheetSalary.Cells(i, flagFillRed).DisplayText) > 0 Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If
                                ElseIf (Val(AccYear) >= 2020 And Val(AccYear) <= 2022 And strFlagAddDeleteC4 = "YES") Then
                                    If Val(SheetSalary.Cells(i, flagFillRed).DisplayText) > 0 Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If
                                Else
                                    ' The 150000 cap applies only to years after 2013, and only
                                    ' when neither restricted election matches. Under a restricted
                                    ' election the only test is that the amount is not above zero.
                                    If AccYear > 2013 Then
                                        ' Worked numbers: 150000 passes and 150001 is flagged,
                                        ' provided the year is after 2013 and neither election
                                        ' matched.
                                        If Val(DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText)) > 150000 Then
                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                            Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Deduction in 80C", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                        End If
                                    End If

                                    ' The deductible amount in column 28 may equal but never
                                    ' exceed the gross amount in column 27. This branch sets White
                                    ' outright, so a red mark from the cap test above is replaced
                                    ' even though its error entry remains.
                                    If Val(DBNullToStr(SheetSalary.Cells(i, 27).DisplayText)) >= Val(DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText)) Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                    Else
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid deductible Deduction in 80C", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If
                                End If


                            ' The gross columns 29, 31 and 33 get only the amount check and the
                            ' election test. Their deductible partners 30, 32 and 34 are compared
                            ' against them in the following cases.
                            Case 29, 31, 33 'deduction at 80CCC @cd.1. ,@cd.1b
                                CheckAmountSalary(i, flagFillRed)
                                If (Val(AccYear) >= 2023 And strFlagAddDeleteC4 = "NO") Then
                                    If Val(SheetSalary.Cells(i, flagFillRed).DisplayText) > 0 Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If
                                ElseIf (Val(AccYear) >= 2020 And Val(AccYear) <= 2022 And strFlagAddDeleteC4 = "YES") Then
                                    If Val(SheetSalary.Cells(i, flagFillRed).DisplayText) > 0 Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If
                                End If
                            ' Column 35 gets the amount check only, with no election test. Column
                            ' 36 is still compared with it.
                            Case 35  'deduvtion;e amoung 57E
                                CheckAmountSalary(i, flagFillRed)
                            ' Column 30 gets no amount check of its own; it is tested against
                            ' column 29 and then against the election.
                            Case 30 'kari deduvtion undder 80CCCD(1B)
                                ' Each gross/deductible pair follows this rule: the right-hand
                                ' column may equal but not exceed the left-hand one. A blank reads
                                ' as 0 and always passes. The same test pairs columns 31/32,
                                ' 33/34, 35/36, 37/38 and 39/40.
                                If Val(DBNullToStr(SheetSalary.Cells(i, 29).DisplayText)) >= Val(DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText)) Then
                                    If SheetSalary.Cells(i, flagFillRed).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                    End If
                                Else
                                    SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                    Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid deductible Deduction in 80CCC", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                End If

                                ' The election test runs after the pair test. A cell that fails
                                ' both logs two entries, and a positive amount under a restricted
                                ' election ends up red even when the pair test passed.
                                If (Val(AccYear) >= 2023 And strFlagAddDeleteC4 = "NO") Then
                                    If Val(SheetSalary.Cells(i, flagFillRed).DisplayText) > 0 Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If
                                ElseIf (Val(AccYear) >= 2020 And Val(AccYear) <= 2022 And strFlagAddDeleteC4 = "YES") Then
                                    If Val(SheetSalary.Cells(i, flagFillRed).DisplayText) > 0 Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If
                                End If
                            ' Example: column 31 = 50000 lets column 32 hold up to 50000. A value
                            ' of 50001 is flagged and logged.
                            Case 32  'deduction under 80CCD'@cd.2a
                                If Val(DBNullToStr(SheetSalary.Cells(i, 31).DisplayText)) >= Val(DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText)) Then
                                    If SheetSalary.Cells(i, flagFillRed).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                    End If
                                Else
                                    SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                    Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid deductible Deduction in 80CCD(1)", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                End If

                                If (Val(AccYear) >= 2023 And strFlagAddDeleteC4 = "NO") Then
                                    If Val(SheetSalary.Cells(i, flagFillRed).DisplayText) > 0 Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If
                                ElseIf (Val(AccYear) >= 2020 And Val(AccYear) <= 2022 And strFlagAddDeleteC4 = "YES") Then
                                    If Val(SheetSalary.Cells(i, flagFillRed).DisplayText) > 0 Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If
                                End If
                            ' The same pair test as the two before it, with column 33 as the
                            ' limit.
                            Case 34 'employer contribution under NPS @c.2b  ded under 80CCD
                                If Val(DBNullToStr(SheetSalary.Cells(i, 33).DisplayText)) >= Val(DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText)) Then
                                    If SheetSalary.Cells(i, flagFillRed).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                    End If
                                Else
                                    SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                    Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid deductible Deduction in 80CCD(1B)", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                End If

                                If (Val(AccYear) >= 2023 And strFlagAddDeleteC4 = "NO") Then
                                    If Val(SheetSalary.Cells(i, flagFillRed).DisplayText) > 0 Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If
                                ElseIf (Val(AccYear) >= 2020 And Val(AccYear) <= 2022 And strFlagAddDeleteC4 = "YES") Then
                                    If Val(SheetSalary.Cells(i, flagFillRed).DisplayText) > 0 Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If
                                End If
                            ' Column 36 is compared with column 35 but has no election test. Under
                            ' either restricted election it can therefore still hold a positive
                            ' amount, as long as it does not exceed column 35.
                            Case 36 'deduction under 80E
                                If Val(DBNullToStr(SheetSalary.Cells(i, 35).DisplayText)) >= Val(DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText)) Then
                                    If SheetSalary.Cells(i, flagFillRed).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                    End If
                                Else
                                    SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                    Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid deductible Deduction in 80CCD(1B)", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                End If

                            ' Column 37 is the gross figure for column 38. It gets the amount
                            ' check and the election test.
                            Case 37 'deduction in respect of interest on loan 80E
                                CheckAmountSalary(i, flagFillRed)
                                If (Val(AccYear) >= 2023 And strFlagAddDeleteC4 = "NO") Then
                                    If Val(SheetSalary.Cells(i, flagFillRed).DisplayText) > 0 Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If
                                ElseIf (Val(AccYear) >= 2020 And Val(AccYear) <= 2022 And strFlagAddDeleteC4 = "YES") Then
                                    If Val(SheetSalary.Cells(i, flagFillRed).DisplayText) > 0 Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If
                                End If
                            ' Column 38 may not exceed column 37. The election test after it can
                            ' add a second entry for the same cell.
                            Case 38 'deduction undder 80G
                                If Val(DBNullToStr(SheetSalary.Cells(i, 37).DisplayText)) >= Val(DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText)) Then
                                    If SheetSalary.Cells(i, flagFillRed).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                    End If
                                Else
                                    SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                    Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid deductible Deduction in 80D", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                End If

                                If (Val(AccYear) >= 2023 And strFlagAddDeleteC4 = "NO") Then
                                    If Val(SheetSalary.Cells(i, flagFillRed).DisplayText) > 0 Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If
                                ElseIf (Val(AccYear) >= 2020 And Val(AccYear) <= 2022 And strFlagAddDeleteC4 = "YES") Then
                                    If Val(SheetSalary.Cells(i, flagFillRed).DisplayText) > 0 Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If
                                End If
                            ' Column 39 gets only the election test, with no amount check. Outside
                            ' the two elections it is not tested here, though column 40 is
                            ' compared with it.
                            Case 39  'deduction in respect of interest onpurses of residental house poperay 80EE 2018
                                If (Val(AccYear) >= 2023 And strFlagAddDeleteC4 = "NO") Then
                                    If Val(SheetSalary.Cells(i, flagFillRed).DisplayText) > 0 Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If
                                ElseIf (Val(AccYear) >= 2020 And Val(AccYear) <= 2022 And strFlagAddDeleteC4 = "YES") Then
                                    If Val(SheetSalary.Cells(i, flagFillRed).DisplayText) > 0 Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If
                                End If
                            ' Column 40 is the last deductible column of the pairs and is one of
                            ' the inputs to the column 50 total.
                            Case 40 'deductibel deuction under 80TTA
                                If Val(DBNullToStr(SheetSalary.Cells(i, 39).DisplayText)) >= Val(DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText)) Then
                                    If SheetSalary.Cells(i, flagFillRed).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                    End If
                                Else
                                    SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                    Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid deductible Deduction in 80E", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                End If

                                If (Val(AccYear) >= 2023 And strFlagAddDeleteC4 = "NO") Then
                                    If Val(SheetSalary.Cells(i, flagFillRed).DisplayText) > 0 Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If
                                ElseIf (Val(AccYear) >= 2020 And Val(AccYear) <= 2022 And strFlagAddDeleteC4 = "YES") Then
                                    If Val(SheetSalary.Cells(i, flagFillRed).DisplayText) > 0 Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If
                                End If
                            ' Column 41 heads the 41, 42, 43 chain. Like column 39 it has only the
                            ' election test.
                            Case 41 '65 deduction in respect of interet on deposits
                                If (Val(AccYear) >= 2023 And strFlagAddDeleteC4 = "NO") Then
                                    If Val(SheetSalary.Cells(i, flagFillRed).DisplayText) > 0 Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If
                                ElseIf (Val(AccYear) >= 2020 And Val(AccYear) <= 2022 And strFlagAddDeleteC4 = "YES") Then
                                    If Val(SheetSalary.Cells(i, flagFillRed).DisplayText) > 0 Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If
                                End If
                            Case 42 'deductione in respect of interest on deposits
                                ' Columns 41, 42 and 43 form a chain: 42 may not exceed 41, and 43
                                ' may not exceed 42.
                                If Val(DBNullToStr(SheetSalary.Cells(i, 41).DisplayText)) >= Val(DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText)) Then
                                    If SheetSalary.Cells(i, flagFillRed).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                    End If
                                Else
                                    SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                    Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Qualifying Deduction in 80G", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                End If

                                If (Val(AccYear) >= 2023 And strFlagAddDeleteC4 = "NO") Then
                                    If Val(SheetSalary.Cells(i, flagFillRed).DisplayText) > 0 Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If
                                ElseIf (Val(AccYear) >= 2020 And Val(AccYear) <= 2022 And strFlagAddDeleteC4 = "YES") Then
                                    If Val(SheetSalary.Cells(i, flagFillRed).DisplayText) > 0 Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If
                                End If
                            ' Column 43 is the end of the chain and the only one of columns 41 to
                            ' 43 that feeds the column 50 total.
                            Case 43 'deduction in respect of interest on 80g
                                If Val(DBNullToStr(SheetSalary.Cells(i, 42).DisplayText)) >= Val(DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText)) Then

                                    If SheetSalary.Cells(i, flagFillRed).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                    End If
                                Else
                                    SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                    Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid deductible Deduction in 80G", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                End If
                                If (Val(AccYear) >= 2023 And strFlagAddDeleteC4 = "NO") Then
                                    If Val(SheetSalary.Cells(i, flagFillRed).DisplayText) > 0 Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If
                                ElseIf (Val(AccYear) >= 2020 And Val(AccYear) <= 2022 And strFlagAddDeleteC4 = "YES") Then
                                    If Val(SheetSalary.Cells(i, flagFillRed).DisplayText) > 0 Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If
                                End If
                            ' Column 44 heads the 44, 45, 46 chain and has only the election test.
                            Case 44 'deductionin respect of dibilty etc
                                If (Val(AccYear) >= 2023 And strFlagAddDeleteC4 = "NO") Then
                                    If Val(SheetSalary.Cells(i, flagFillRed).DisplayText) > 0 Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If
                                ElseIf (Val(AccYear) >= 2020 And Val(AccYear) <= 2022 And strFlagAddDeleteC4 = "YES") Then
                                    If Val(SheetSalary.Cells(i, flagFillRed).DisplayText) > 0 Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If
                                End If
                            Case 45 'deduction in respect of interst on 80u etc
                                ' Columns 44, 45 and 46 form the same kind of chain: 45 may not
                                ' exceed 44, and 46 may not exceed 45.
                                If Val(DBNullToStr(SheetSalary.Cells(i, 44).DisplayText)) >= Val(DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText)) Then
                                    If SheetSalary.Cells(i, flagFillRed).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                    End If
                                Else
                                    SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                    Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Qualifying Deduction in 80TTA", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                End If
                                If (Val(AccYear) >= 2023 And strFlagAddDeleteC4 = "NO") Then
                                    If Val(SheetSalary.Cells(i, flagFillRed).DisplayText) > 0 Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If
                                ElseIf (Val(AccYear) >= 2020 And Val(AccYear) <= 2022 And strFlagAddDeleteC4 = "YES") Then
                                    If Val(SheetSalary.Cells(i, flagFillRed).DisplayText) > 0 Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If
                                End If

                            ' Column 46 may not exceed column 45. It is the member of this chain
                            ' that enters the column 50 total.
                            Case 46 'deduction under sec 80TTA
                                If Val(DBNullToStr(SheetSalary.Cells(i, 45).DisplayText)) >= Val(DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText)) Then
                                    If SheetSalary.Cells(i, flagFillRed).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                    End If
                                Else
                                    SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                    Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid deductible Deduction in 80TTA", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                End If

                                If (Val(AccYear) >= 2023 And strFlagAddDeleteC4 = "NO") Then
                                    If Val(SheetSalary.Cells(i, flagFillRed).DisplayText) > 0 Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If
                                ElseIf (Val(AccYear) >= 2020 And Val(AccYear) <= 2022 And strFlagAddDeleteC4 = "YES") Then
                                    If Val(SheetSalary.Cells(i, flagFillRed).DisplayText) > 0 Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If
                                End If
                            ' Column 47 is tested only under the two elections. In every other
                            ' case it serves as the limit for column 48.
                            Case 47 'ANY other 'section w/d 80u etc
                                If (Val(AccYear) >= 2023 And strFlagAddDeleteC4 = "NO") Then
                                    If Val(SheetSalary.Cells(i, flagFillRed).DisplayText) > 0 Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If
                                ElseIf (Val(AccYear) >= 2020 And Val(AccYear) <= 2022 And strFlagAddDeleteC4 = "YES") Then
                                    If Val(SheetSalary.Cells(i, flagFillRed).DisplayText) > 0 Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If
                                End If
                            Case 48 'any other section w/d
                                If (Val(AccYear) >= 2023 And strFlagAddDeleteC4 = "NO") Then
                                    If Val(SheetSalary.Cells(i, flagFillRed).DisplayText) > 0 Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If
                                ElseIf (Val(AccYear) >= 2020 And Val(AccYear) <= 2022 And strFlagAddDeleteC4 = "YES") Then
                                    If Val(SheetSalary.Cells(i, flagFillRed).DisplayText) > 0 Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If
                                Else
                                    ' Column 48 may not exceed column 47, and column 49 may not
                                    ' exceed column 48. These limits are tested only when neither
                                    ' restricted election matches; under such an election the only
                                    ' test is that the amount is not above zero.
                                    If Val(DBNullToStr(SheetSalary.Cells(i, 47).DisplayText)) >= Val(DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText)) Then
                                        If SheetSalary.Cells(i, flagFillRed).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                        End If
                                    Else
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Qualifying Any Other Deduction", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If
                                End If
                            ' Column 49 is the member of columns 47 to 49 that enters the column
                            ' 50 total. It is compared with column 48 only when neither election
                            ' matched.
                            Case 49    'any other section w/d
                                If (Val(AccYear) >= 2023 And strFlagAddDeleteC4 = "NO") Then
                                    If Val(SheetSalary.Cells(i, flagFillRed).DisplayText) > 0 Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If
                                ElseIf (Val(AccYear) >= 2020 And Val(AccYear) <= 2022 And strFlagAddDeleteC4 = "YES") Then
                                    If Val(SheetSalary.Cells(i, flagFillRed).DisplayText) > 0 Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Amount due to opting taxtion", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If
                                Else
                                    If Val(DBNullToStr(SheetSalary.Cells(i, 48).DisplayText)) >= Val(DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText)) Then
                                        If SheetSalary.Cells(i, flagFillRed).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                        End If
                                    Else
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid deductible Any Other Deduction", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If
                                End If

                            ' Column 50's typed value goes through the amount check and is then
                            ' replaced. Example: 28 = 150000 and 32 = 50000, with the other listed
                            ' columns 0, give 200000.
                            Case 50 ''total deducation under svec 80c,80ccc
                                CheckAmountSalary(i, flagFillRed)
                                ' Only the last column of each group enters this total. Gross
                                ' columns (27, 29, …) and qualifying columns (42, 45, 48) are left
                                ' out, so changing a group's width means changing this list.
                                SheetSalary.Cells(i, flagFillRed).SetValue(CalculateTotal(i, flagFillRed, "28,30, 32, 34, 36, 38, 40, 43, 46, 49"))
                            Case 51 'iitme;d:50-47
                                ' Both inputs, columns 26 and 50, were rewritten earlier in this
                                ' pass, so this result always reflects the current row.
                                SheetSalary.Cells(i, flagFillRed).SetValue(CalculateSubstract(i, flagFillRed, "26,50"))

                            ' Columns 52 to 56 are inputs to the column 57 figure. Only the amount
                            ' check applies to them.
                            Case 52, 53, 54, 55, 56
                                CheckAmountSalary(i, flagFillRed)

                            Case 57
                                Dim dlitmrValue As Double = 0.0
                                Dim dlitmrrValue As Double = 0.0

                                ' Columns 52, 54 and 55 are added and columns 53 and 56
                                ' subtracted. For example, 300000 + 0 + 0 less 15000 + 0 writes
                                ' 285000.
                                dlitmrValue = CalculateTotal(i, flagFillRed, "52,54,55")
                                dlitmrrValue = CalculateTotal(i, flagFillRed, "53,56")

                                ' A negative difference is written as it stands. Column 61 reads
                                ' this cell later in the same pass.
                                SheetSalary.Cells(i, flagFillRed).SetValue(Val(dlitmrValue - dlitmrrValue))

                                '===================== income under salary
                            Case 58, 59
                                CheckAmountSalary(i, flagFillRed)
                            Case 60
                                ' Columns 89 and 92 lie to the right, so this pass reads them
                                ' before cases 89 and 92 normalise them. Column 92 joins the total
                                ' only when it reads above zero. A blank or "0.00" column 92 gives
                                ' the same result either way.
                                If Val(SheetSalary.Cells(i, 92).DisplayText) > 0 Then
                                    ' Example: 58 = 50000, 59 = 0, 89 = 0 and 92 = 25000 write
                                    ' 75000. With 92 blank the other branch writes 50000.
                                    SheetSalary.Cells(i, flagFillRed).SetValue(CalculateTotal(i, flagFillRed, "58,59,89,92"))
                                Else
                                    SheetSalary.Cells(i, flagFillRed).SetValue(CalculateTotal(i, flagFillRed, "58,59,89"))
                                End If


                            Case 61
                                ' Columns 57 and 60 are both rewritten earlier in this pass, so
                                ' this must stay after them in column order.
                                SheetSalary.Cells(i, flagFillRed).SetValue(CalculateSubstract(i, flagFillRed, "57,60"))


                            Case 62 'landlord son

                                ' Column 62 must be "Y" or "N" in either case for years after
                                ' 2015. Blank is flagged.
                                strValueE = SheetSalary.Cells(i, flagFillRed).DisplayText
                                ' For years up to 2015 the answer is still read into strValueE,
                                ' but nothing is tested.
                                If AccYear > 2015 Then
                                    If UCase(strValueE) = "Y" Or UCase(strValueE) = "N" Then
                                        If SheetSalary.Cells(i, flagFillRed).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                        End If
                                    Else
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Whether tax deducted at higher rate", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If
                                End If
                            Case 63
                                ' strValueE is overwritten here whatever the year, so the landlord
                                ' checks in columns 64 to 72 key on this column's answer, not on
                                ' column 62's. Column 62's text is only validated; it is never
                                ' used later.
                                strValueE = SheetSalary.Cells(i, flagFillRed).DisplayText
                                ' For years up to 2015 this column is not validated, yet its text
                                ' still drives the count and PAN columns that follow. Those are
                                ' also skipped for such years.
                                If AccYear > 2015 Then
                                    If UCase(strValueE) = "Y" Or UCase(strValueE) = "N" Then
                                        If SheetSalary.Cells(i, flagFillRed).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                        End If
                                    Else
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Whether aggregate rent payment exceeds Rs. 1 lakh ", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If

                                End If
                            Case 64
                                ' k is the landlord count, read even for years up to 2015 so that
                                ' later columns can test it. When column 63 is "Y", only 1 to 4
                                ' passes. A blank reads as 0 and is flagged, and 5 or more is
                                ' flagged.
                                k = Val(SheetSalary.Cells(i, flagFillRed).DisplayText)
                                If AccYear > 2015 Then

                                    ' When column 63 is "N" or anything but "Y", the count is not
                                    ' tested, so any value there passes.
                                    If UCase(strValueE) = "Y" Then
                                        If (Val(k) > 0 And Val(k) < 5) Then

                                            If SheetSalary.Cells(i, flagFillRed).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                                SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                            End If
                                        Else
                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                            Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Total No. of PAN of the landlord ", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                        End If

                                    End If
                                End If
                            Case 65
                                ' pann keeps landlord 1's PAN so that column 66 can decide whether
                                ' a landlord name is required. It is read before the red fill is
                                ' cleared, and the cell is not upper-cased here.
                                pann = DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText)

                                If SheetSalary.Cells(i, flagFillRed).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                    SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                End If

                                ' All landlord and lender checks apply only to years after 2015;
                                ' for earlier years these columns are left as they are.
                                If AccYear > 2015 Then
                                    ' k > 0 means column 64 held a positive count. With "Y" and a
                                    ' count of 0, column 64 has already been flagged and the PAN
                                    ' here is left untested.
                                    If UCase(strValueE) = "Y" And k > 0 Then
                                        ' For landlord 1 these three texts are rejected outright.
                                        ' A blank is also rejected, through the Else branch, once
                                        ' column 63 is "Y" and k is above zero.
                                        If pann = "PANNOTAVBL" Or pann = "PANINVALID" Or pann = "PANAPPLIED" Then
                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                            Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Total No. of PAN of the landlord ", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                        Else
                                            If pann <> "" Then
                                                If SheetSalary.Cells(i, flagFillRed).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                                    SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                                End If
                                            Else
                                                SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                                Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Total No. of PAN of the landlord ", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                            End If
                                        End If

                                        ' GOVERNMENT, NONRESDENT and OTHERVALUE skip the PAN
                                        ' format test. Any other non-blank text must pass
                                        ' IsValidPAN, so one cell can log both a landlord error
                                        ' and an "Invalid PAN" error.
                                        If pann <> "" And pann <> "GOVERNMENT" And pann <> "NONRESDENT" And pann <> "OTHERVALUE" Then
                                            If IsValidPAN(UCase(DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText))) = False Then
                                                SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                                Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid PAN", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                            End If
                                        End If
                                    End If
                                End If
                            ' Column 66 is tested only from 2016 on. The red fill is cleared
                            ' first, so a name fixed since the last scan loses its mark.
                            Case 66
                                If AccYear > 2015 Then

                                    If SheetSalary.Cells(i, flagFillRed).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                    End If
                                    If UCase(strValueE) = "Y" Then
                                        ' The name is required only when the PAN column just
                                        ' before it held text. This relies on pann having been set
                                        ' by case 65 in the same pass, so the PAN column must stay
                                        ' to the left of its name column.
                                        If pann <> "" Then
                                            ' The name test does not look at k. A PAN in column 65
                                            ' requires a name even when the count is 0, as long as
                                            ' column 63 is "Y".
                                            If DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText) = "" Then
                                                SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                                Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid  Name of Landlord 1", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                            ElseIf SheetSalary.Cells(i, flagFillRed).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                                SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                            End If
                                        End If
                                    End If

                                End If
                            ' Landlord 2's PAN is checked only when column 63's answer is "Y". The
                            ' red fill is cleared first for years from 2016.
                            Case 67
                                pann = ""
                                ' pann now holds landlord 2's PAN and replaces landlord 1's, for
                                ' the name test in column 68.
                                pann = DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText)

                                If AccYear > 2015 Then
                                    If SheetSalary.Cells(i, flagFillRed).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                    End If

                                    If UCase(strValueE) = "Y" Then
                                        ' pann was captured before this upper-casing. The literal
                                        ' comparisons below therefore see the text as typed, while
                                        ' IsValidPAN re-reads the cell after it has been
                                        ' upper-cased. The same holds for columns 69 and 71.
                                        SheetSalary.Cells(i, flagFillRed).SetValue(Trim(SheetSalary.Cells(i, flagFillRed).DisplayText.ToString).ToUpper)

                                        ' Landlord 2 is expected only when the count is at least
                                        ' 2. Example: k = 3 with a blank column 67 logs "Invalid
                                        ' PAN of Landlord 2".
                                        If Val(k) > 1 Then
                                            ' The empty Then branch only skips the blank test for
                                            ' these three texts. They still reach the IsValidPAN
                                            ' test below, because they are not in the exempt list
                                            ' there. Landlord 1 in column 65 rejects them outright
                                            ' instead.
                                            If pann = "PANNOTAVBL" Or pann = "PANINVALID" Or pann = "PANAPPLIED" Then
                                            Else
                                                If pann = "" Then
                                                    SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                                    Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid  PAN of Landlord 2", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")

                                                End If
                                            End If

                                            ' The same exempt list as landlord 1. Any other
                                            ' non-blank text must pass IsValidPAN once the count
                                            ' reaches 2.
                                            If pann <> "" And pann <> "GOVERNMENT" And pann <> "NONRESDENT" And pann <> "OTHERVALUE" Then
                                                If IsValidPAN(UCase(DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText))) = False Then
                                                    SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                                    Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid PAN", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                                End If
                                            End If

                                        ElseIf Val(k) < 2 And pann <> "" Then
                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                            Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid  PAN of Landlord 2", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                        End If
                                    End If
                                End If
                            Case 68
                                If AccYear > 2015 Then
                                    If SheetSalary.Cells(i, flagFillRed).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                    End If
                                    ' Landlord 2's name is required only when column 63 is "Y",
                                    ' landlord 2's PAN is non-blank and the count is at least 2.
                                    ' This branch sets White outright, replacing any other fill
                                    ' colour.
                                    If UCase(strValueE) = "Y" And pann <> "" And k > 1 Then
                                        If DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText) = "" Then
                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                            Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid  Name of Landlord 2", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                        Else
                                            ' Sets White outright, replacing any fill the user
                                            ' applied to this cell.
                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                        End If
                                    End If
                                End If
                            ' Landlord 3 follows landlord 2's rules with the count thresholds
                            ' raised by one. Its PAN is required from k = 3 and flagged when
                            ' present while k is below 3.
                            Case 69
                                pann = ""
                                pann = DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText)

                                If AccYear > 2015 Then
                                    If SheetSalary.Cells(i, flagFillRed).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                    End If

                                    If UCase(strValueE) = "Y" Then
                                        SheetSalary.Cells(i, flagFillRed).SetValue(Trim(SheetSalary.Cells(i, flagFillRed).DisplayText.ToString).ToUpper)

                                        If Val(k) > 2 Then
                                            If pann = "PANNOTAVBL" Or pann = "PANINVALID" Or pann = "PANAPPLIED" Then
                                            Else
                                                If pann = "" Then
                                                    SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                                    Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid  PAN of Landlord 3", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                                End If
                                            End If

                                            If pann <> "" And pann <> "GOVERNMENT" And pann <> "NONRESDENT" And pann <> "OTHERVALUE" Then
                                                If IsValidPAN(UCase(DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText))) = False Then
                                                    SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                                    Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid PAN", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                                End If
                                            End If

                                        ElseIf Val(k) < 3 And pann <> "" Then
                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                            Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid  PAN of Landlord 3", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                        End If
                                    End If
                                End If
                            ' Landlord 3's name is required when the PAN just read from column 69
                            ' is non-blank and k is at least 3.
                            Case 70
                                If AccYear > 2015 Then
                                    If SheetSalary.Cells(i, flagFillRed).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                    End If
                                    If UCase(strValueE) = "Y" And pann <> "" And k > 2 Then
                                        If DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText) = "" Then
                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                            Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid  Name of Landlord 3", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                        ElseIf SheetSalary.Cells(i, flagFillRed).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                        End If
                                    End If
                                End If
                            ' Landlord 4's PAN is required only at k = 4. Column 64 accepts no
                            ' higher count, so this is the last landlord slot.
                            Case 71
                                pann = ""
                                pann = DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText)

                                If AccYear > 2015 Then
                                    If SheetSalary.Cells(i, flagFillRed).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                    End If

                                    If UCase(strValueE) = "Y" Then

                                        SheetSalary.Cells(i, flagFillRed).SetValue(Trim(SheetSalary.Cells(i, flagFillRed).DisplayText.ToString).ToUpper)

                                        If Val(k) > 3 Then
                                            If pann = "PANNOTAVBL" Or pann = "PANINVALID" Or pann = "PANAPPLIED" Then
                                            Else
                                                If pann = "" Then
                                                    SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                                    Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid  PAN of Landlord 4", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                                End If
                                            End If

                                            If pann <> "" And pann <> "GOVERNMENT" And pann <> "NONRESDENT" And pann <> "OTHERVALUE" Then
                                                If IsValidPAN(UCase(DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText))) = False Then
                                                    SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                                    Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid PAN", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                                End If
                                            End If

                                        ElseIf Val(k) < 4 And pann <> "" Then
                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                            Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid  PAN of Landlord 4", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                        End If
                                    End If
                                End If
                            ' Landlord 4's name is tested against the PAN read from column 71 and
                            ' a count of 4.
                            Case 72
                                If AccYear > 2015 Then
                                    If SheetSalary.Cells(i, flagFillRed).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                    End If

                                    If UCase(strValueE) = "Y" And pann <> "" And k > 3 Then
                                        If DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText) = "" Then
                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                            Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid  Name of Landlord 4", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                        ElseIf SheetSalary.Cells(i, flagFillRed).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                        End If
                                    End If
                                End If
                            Case 73
                                If AccYear > 2015 Then
                                    ' From here on, strValueE holds the lender answer in column
                                    ' 73, so columns 74 to 82 key on it and no longer on the rent
                                    ' answer. The reset happens only for years after 2015; all the
                                    ' checks that read it sit under the same year test.
                                    strValueE = ""
                                    strValueE = DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText)

                                    ' Column 73 is compared as typed, without upper-casing. A
                                    ' lowercase "y" or "n" is flagged here, while columns 62, 63
                                    ' and 83 accept either case.
                                    If strValueE = "" Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid  Interest paid  to the lender under the head 'Income from house property'", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    ElseIf strValueE <> "Y" And strValueE <> "N" Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid  Interest paid  to the lender under the head 'Income from house property'", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    ElseIf SheetSalary.Cells(i, flagFillRed).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                    End If
                                    ' m is cleared here. Each of columns 84 to 92 assigns it again
                                    ' before reading it.
                                    m = ""
                                End If
                            Case 74
                                ' k is reused as the lender count, replacing the landlord count,
                                ' and is read even for years up to 2015. As with landlords, 1 to 4
                                ' passes when column 73 is "Y".
                                k = Val(DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText))
                                If AccYear > 2015 Then
                                    ' Only a "Y" answer triggers the count test. Because this test
                                    ' upper-cases, a lowercase "y" still counts as yes here, even
                                    ' though column 73 flagged it.
                                    If UCase(strValueE) = "Y" Then
                                        If (Val(k) > 0 And Val(k) < 5) Then
                                            ' A count from 1 to 4 sets White outright, replacing
                                            ' any other fill.
                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                        Else

                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                            Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid  Total No. of PAN of the lender", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                        End If
                                    End If
                                End If
                            ' The lender rules differ from the landlord rules. A blank PAN is
                            ' flagged once a lender is expected, and no text is rejected outright
                            ' before the format test.
                            Case 75
                                pann = ""
                                pann = DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText)
                                If AccYear > 2015 Then
                                    If SheetSalary.Cells(i, flagFillRed).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                    End If

                                    ' Lender PANs treat PANNOTAVBL, PANINVALID and PANAPPLIED like
                                    ' any other text, so these go through IsValidPAN. Only the
                                    ' three exempt texts below skip the format test.
                                    If UCase(strValueE) = "Y" And k > 0 Then
                                        If pann <> "" Then
                                            ' The cell is upper-cased only when it holds text.
                                            ' pann keeps the text as typed for the comparisons
                                            ' that follow.
                                            SheetSalary.Cells(i, flagFillRed).SetValue(Trim(SheetSalary.Cells(i, flagFillRed).DisplayText.ToString).ToUpper)

                                            If pann <> "GOVERNMENT" And pann <> "NONRESDENT" And pann <> "OTHERVALUE" Then
                                                If IsValidPAN(UCase(DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText))) = False Then
                                                    SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                                    Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid  PAN of lender 1", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                                End If
                                            End If
                                        Else
                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                            Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid  PAN of lender 1", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                        End If
                                    End If
                                End If
                            Case 76
                                If AccYear > 2015 Then
                                    If SheetSalary.Cells(i, flagFillRed).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                    End If
                                    ' Lender 1's name is required whenever its PAN is non-blank;
                                    ' unlike the later lenders, there is no count test here.
                                    If UCase(strValueE) = "Y" And pann <> "" Then
                                        If DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText) = "" Then
                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                            Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid   Name of lender 1", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                        ElseIf SheetSalary.Cells(i, flagFillRed).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then

                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                        End If
                                    End If
                                End If
                            ' Lender 2 is expected when the count is at least 2. A blank PAN is
                            ' flagged outright then, and a non-blank one must pass IsValidPAN
                            ' unless it is one of the three exempt texts.
                            Case 77
                                pann = ""
                                pann = DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText)

                                If AccYear > 2015 Then
                                    If SheetSalary.Cells(i, flagFillRed).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                    End If

                                    If UCase(strValueE) = "Y" Then
                                        If Val(k) > 1 Then
                                            If pann <> "" Then
                                                SheetSalary.Cells(i, flagFillRed).SetValue(Trim(SheetSalary.Cells(i, flagFillRed).DisplayText.ToString).ToUpper)
                                                If pann <> "GOVERNMENT" And pann <> "NONRESDENT" And pann <> "OTHERVALUE" Then
                                                    If IsValidPAN(UCase(DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText))) = False Then
                                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid  PAN of lender 2", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                                    End If
                                                End If
                                            Else
                                                SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                                Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid  PAN of lender 2", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                            End If


                                        ElseIf Val(k) < 2 And pann <> "" Then
                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                            Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid  PAN of lender 2", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                        End If
                                    End If
                                End If
                            ' Lender 2's name is required when the PAN from column 77 is non-blank
                            ' and k is at least 2. The Else sets White outright.
                            Case 78
                                If AccYear > 2015 Then
                                    If SheetSalary.Cells(i, flagFillRed).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                    End If
                                    If UCase(strValueE) = "Y" And pann <> "" And k > 1 Then
                                        If DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText) = "" Then
                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                            Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid   Name of lender 2", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                        Else
                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                        End If
                                    End If
                                End If
                            ' Lender 3 follows lender 2's rules with the thresholds raised by one:
                            ' the PAN is required from k = 3.
                            Case 79
                                pann = ""
                                pann = DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText)

                                If AccYear > 2015 Then
                                    If SheetSalary.Cells(i, flagFillRed).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                    End If

                                    If UCase(strValueE) = "Y" Then
                                        If Val(k) > 2 Then
                                            If pann <> "" Then
                                                SheetSalary.Cells(i, flagFillRed).SetValue(Trim(SheetSalary.Cells(i, flagFillRed).DisplayText.ToString).ToUpper)

                                                If pann <> "GOVERNMENT" And pann <> "NONRESDENT" And pann <> "OTHERVALUE" Then
                                                    If IsValidPAN(UCase(DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText))) = False Then
                                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid  PAN of lender 3", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                                    End If
                                                End If
                                            Else
                                                SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                                Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid  PAN of lender 3", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                            End If

                                        ElseIf Val(k) < 3 And pann <> "" Then
                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                            Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid  PAN of lender 3", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                        End If
                                    End If
                                End If
                            ' Lender 3's name is tested against the PAN read from column 79 and a
                            ' count of at least 3.
                            Case 80
                                If AccYear > 2015 Then
                                    If SheetSalary.Cells(i, flagFillRed).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                    End If
                                    If UCase(strValueE) = "Y" And pann <> "" And k > 2 Then
                                        If DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText) = "" Then
                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                            Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid   Name of lender 3", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                        ElseIf SheetSalary.Cells(i, flagFillRed).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                        End If
                                    End If
                                End If
                            ' Lender 4's PAN is required only at k = 4, the highest count column
                            ' 74 accepts.
                            Case 81
                                pann = ""
                                pann = DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText)
                                If AccYear > 2015 Then
                                    If SheetSalary.Cells(i, flagFillRed).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                    End If
                                    If UCase(strValueE) = "Y" Then
                                        If Val(k) > 3 Then
                                            If pann <> "" Then
                                                SheetSalary.Cells(i, flagFillRed).SetValue(Trim(SheetSalary.Cells(i, flagFillRed).DisplayText.ToString).ToUpper)
                                                If pann <> "GOVERNMENT" And pann <> "NONRESDENT" And pann <> "OTHERVALUE" Then
                                                    If IsValidPAN(UCase(DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText))) = False Then
                                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid  PAN of lender 4", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                                    End If
                                                End If
                                            Else
                                                SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                                Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid  PAN of lender 4", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                            End If

                                        ElseIf Val(k) < 4 And pann <> "" Then

                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                            Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid  PAN of lender 4", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                        End If
                                    End If
                                End If
                            ' Lender 4's name closes the lender block. After this, column 83
                            ' replaces strValueE with the superannuation answer.
                            Case 82
                                If AccYear > 2015 Then
                                    If SheetSalary.Cells(i, flagFillRed).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                    End If
                                    If UCase(strValueE) = "Y" And pann <> "" And k > 3 Then
                                        If DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText) = "" Then
                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                            Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid   Name of lender 4", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                        ElseIf SheetSalary.Cells(i, flagFillRed).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                        End If
                                    End If
                                End If
                            Case 83
                                If AccYear > 2015 Then
                                    strValueE = ""
                                    ' Upper-cased before comparing, so "y" and "n" pass. From here
                                    ' on, strValueE holds the superannuation answer that columns
                                    ' 84 to 90 key on.
                                    strValueE = UCase(DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText))
                                    If strValueE = "" Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid   Whether contributions paid by the trustees", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    ElseIf strValueE <> "Y" And strValueE <> "N" Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid  Whether contributions paid by the trustees", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    ElseIf SheetSalary.Cells(i, flagFillRed).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                    End If
                                    ' m is cleared so that the superannuation columns start from
                                    ' blank.
                                    m = ""
                                End If
                            Case 84
                                m = ""
                                If AccYear > 2015 Then
                                    m = UCase(DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText))
                                    ' When column 83 is "Y", the fund name must be filled.
                                    ' Otherwise it must be blank, and a non-blank name is flagged
                                    ' even though it is not needed. Columns 85 and 86 follow the
                                    ' same two-way rule.
                                    If UCase(strValueE) = "Y" Then
                                        If m = "" Then

                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                            Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid  Name of superannuation fund", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                        Else
                                            ' Both outcomes of this test set White outright,
                                            ' replacing any other fill.
                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                        End If
                                    Else
                                        If m <> "" Then
                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                            Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid  Name of superannuation fund", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                        Else
                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                        End If
                                    End If
                                End If

                            ' Column 85 follows the two-way rule: it is required with "Y" and must
                            ' be blank otherwise. No date format is tested.
                            Case 85
                                m = ""
                                If AccYear > 2015 Then
                                    m = UCase(DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText))
                                    If UCase(strValueE) = "Y" Then
                                        If m = "" Then
                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                            Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid  Date from which the employee has contributed", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                        ElseIf SheetSalary.Cells(i, flagFillRed).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                        End If
                                    Else
                                        If m <> "" Then
                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                            Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid  Date from which the employee has contributed", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                        ElseIf SheetSalary.Cells(i, flagFillRed).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                        End If
                                    End If

                                End If
                            ' Column 86 follows the same rule as column 85. The ElseIf form gives
                            ' the same outcome as column 85's nested If.
                            Case 86
                                m = ""
                                If AccYear > 2015 Then
                                    m = UCase(DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText))
                                    If UCase(strValueE) = "Y" Then
                                        If m = "" Then
                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                            Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid  Date to which the employee has contributed", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                        ElseIf SheetSalary.Cells(i, flagFillRed).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                        End If
                                    ElseIf m <> "" Then


                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid  Date to which the employee has contributed", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    ElseIf SheetSalary.Cells(i, flagFillRed).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                    End If
                                End If

                            ' Columns 87 to 90 differ from columns 84 to 86. When the answer is
                            ' not "Y", a "0" is also accepted, and the cell is cleared to blank.
                            Case 87
                                m = ""
                                If AccYear > 2015 Then
                                    m = UCase(DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText))
                                    If UCase(strValueE) = "Y" Then
                                        If m = "" Then
                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                            Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Contribution Amount", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                        ElseIf SheetSalary.Cells(i, flagFillRed).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                        End If
                                    Else
                                        ' When no contribution is declared, a "0" is cleared to
                                        ' blank and accepted. m still holds "0" after the clear,
                                        ' so the test below passes for it. Columns 88 to 90 do the
                                        ' same.
                                        If m = "0" Then
                                            ' Example: with column 83 "N", a column 87 of "0"
                                            ' becomes blank and logs nothing, while "500" is
                                            ' flagged.
                                            SheetSalary.Cells(i, flagFillRed).SetValue("")
                                        End If

                                        ' Any value other than blank or "0" is flagged when column
                                        ' 83 is not "Y".
                                        If m <> "" And m <> "0" Then


                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                            Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Contribution Amount", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")

                                        ElseIf SheetSalary.Cells(i, flagFillRed).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                        End If
                                    End If

                                End If
                            ' The contribution rate follows the same rule as column 87. Its value
                            ' is not range-checked.
                            Case 88  'contribution rate
                                m = ""
                                If AccYear > 2015 Then
                                    m = UCase(DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText))
                                    If UCase(strValueE) = "Y" Then
                                        If m = "" Then
                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                            Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Contribution Rate", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                        ElseIf SheetSalary.Cells(i, flagFillRed).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                        End If
                                    Else
                                        If m = "0" Then
                                            SheetSalary.Cells(i, flagFillRed).SetValue("")
                                        End If

                                        If m <> "" And m <> "0" Then
                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                            Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Contribution Rate", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")

                                        ElseIf SheetSalary.Cells(i, flagFillRed).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                        End If
                                    End If

                                End If
                            ' Column 60 has already added this cell into its total earlier in the
                            ' pass. Clearing a "0" here does not change that total.
                            Case 89
                                m = ""
                                If AccYear > 2015 Then
                                    m = UCase(DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText))
                                    If UCase(strValueE) = "Y" Then
                                        If m = "" Then
                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                            Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Contribution amount of tax deducted", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                        ElseIf SheetSalary.Cells(i, flagFillRed).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                        End If
                                    Else

                                        If m = "0" Then
                                            SheetSalary.Cells(i, flagFillRed).SetValue("")

                                        End If
                                        If m <> "" And m <> "0" Then
                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                            Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Contribution amount of tax deducted", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")

                                        ElseIf SheetSalary.Cells(i, flagFillRed).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                        End If
                                    End If

                                End If
                            Case 90
                                m = ""
                                If AccYear > 2015 Then
                                    ' When column 83 is "Y", this cell is overwritten with the
                                    ' total of columns 26 and 87 before the required test, so any
                                    ' typed value is replaced. Otherwise the typed value stays and
                                    ' must be blank or "0".
                                    If UCase(strValueE) = "Y" Then
                                        ' Example: column 26 = 450000 and column 87 = 10000 write
                                        ' 460000 here.
                                        SheetSalary.Cells(i, flagFillRed).SetValue(CalculateTotal(i, flagFillRed, "26,87"))
                                    End If
                                    ' m is read after the rewrite, so with "Y" the required test
                                    ' below sees the computed total, not the typed value.
                                    m = UCase(DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText))

                                    If UCase(strValueE) = "Y" Then
                                        If m = "" Then
                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                            Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Gross total income including contribution repaid", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                        ElseIf SheetSalary.Cells(i, flagFillRed).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                        End If
                                    Else
                                        If m = "0" Then
                                            SheetSalary.Cells(i, flagFillRed).SetValue("")
                                        End If

                                        If m <> "" And m <> "0" Then
                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                            Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Gross total income including contribution repaid", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                        ElseIf SheetSalary.Cells(i, flagFillRed).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                            SheetSalary.Cells(i, flagFillRed).FillColor = Color.White
                                        End If
                                    End If

                                End If
                            Case 91
                                m = UCase(DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText))

                                ' From 2023 a blank column 91 becomes "0.00"; before 2023 any
                                ' value in it is cleared. Column 19 has already read this cell
                                ' earlier in the pass.
                                If m = "" And AccYear >= 2023 Then
                                    SheetSalary.Cells(i, flagFillRed).SetValue("0.00")
                                ElseIf m <> "" And AccYear < 2023 Then
                                    SheetSalary.Cells(i, flagFillRed).SetValue("")
                                End If

                            ' Column 92 decides, in column 60's case, whether it joins the column
                            ' 60 total. That case runs before this normalisation.
                            Case 92
                                m = UCase(DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText))
                                ' The same rule as column 91, with 2024 as the cut-over year.
                                ' Column 60 has already read this cell earlier in the pass.
                                If m = "" And AccYear >= 2024 Then
                                    SheetSalary.Cells(i, flagFillRed).SetValue("0.00")
                                ElseIf m <> "" And AccYear < 2024 Then
                                    SheetSalary.Cells(i, flagFillRed).SetValue("")
                                End If
                            ' This is the YES/NO value read at the start of every Add pass. Only a
                            ' blank is flagged, from 2020, so any other text passes here and then
                            ' matches neither restricted election.
                            Case 93
                                If (AccYear >= 2020) Then
                                    If DBNullToStr(SheetSalary.Cells(i, flagFillRed).DisplayText) = "" Then
                                        SheetSalary.Cells(i, flagFillRed).FillColor = Color.Red
                                        Call AddErrorInList("SalaryDetailsNew", i + 1, SheetSalary.Cells(i, flagFillRed).DisplayText.ToString, "Invalid Value", SheetSalary.Cells(i, flagFillRed).GetReferenceA1.ToString, "0")
                                    End If
                                End If
                        End Select
                    End If
                    ' Passes run for every column of the row, even for rows that are not "Add",
                    ' because the row filter sits inside the loop.
                    flagFillRed = flagFillRed + 1
                Loop
                ' Counts every scanned row, Add or not; it is the "Current Row" figure in the
                ' progress text.
                iDeducteeInfo = iDeducteeInfo + 1
            Next
            ' Reached after the last row, or after the blank-row Exit For.
            FinishWaiting()
            ' Reached only when every row was scanned without an exception.
            CreateLog("verifySalary Checking.. End", "Excel 24Q", "verifySalaryNew24Q")
        Catch ex As Exception
            ' The progress display is closed on failure too. The rows before the failing one keep
            ' their colours, rewritten totals and error entries.
            FinishWaiting()
            ' The exception is logged under the form's Name before the message box appears.
            CreateLog(ex, Name, "verifySalaryNew_2018")
            ' Only the exception's message is shown.
            MsgBox(ex.Message.ToString)
        End Try
    End Sub

End Class
