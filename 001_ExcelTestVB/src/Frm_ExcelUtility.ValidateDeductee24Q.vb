' Validates the deductee rows of a quarterly 24Q return loaded in the form's spreadsheet control.
' It first reads the serial numbers from the "Challan Details" sheet and counts the rows on the
' "Deductee Details" sheet. It then checks each deductee row marked ADD, MODIFY or PAN Modify
' column by column. Faulty cells are painted red and reported through AddErrorInList, while totals
' and per-row amounts are collected in form-level fields and the DT table. The helper calls
' (CheckAmount, CheckQuarterDate, IsChallanNoAvailable and others) work on the shared sheet field
' set here, so it must be assigned before the row loop runs.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports DevExpress.Spreadsheet
Imports DevExpress.Spreadsheet.Programmability
Imports DevExpress.Data.Utils
Imports DevExpress.XtraCharts.Designer.Native
Imports DevExpress.XtraRichEdit.Model
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Reflection.Assembly
Imports DevExpress.XtraEditors
Imports DevExpress.Mvvm.Native
Imports System.Management
Imports System.Security
Imports System.Security.Cryptography
Imports Microsoft.Win32
Imports DevExpress.Office.Utils
Imports DevExpress.XtraSpreadsheet.Model
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports DevExpress.Utils
Imports MySql.Data.MySqlClient
Imports System.Drawing
Imports Newtonsoft.Json
Imports System.Net.Http
Imports DevExpress.XtraRichEdit.Commands
Imports System.Web

Imports WatiN.Core
Imports WatiN.Core.Native
Imports ExtExpress
Imports Express
Imports System.Web.Services
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Needs SpreadsheetControl1 to hold worksheets named "Deductee Details" and "Challan Details".
    ''' Cell indexes are zero-based throughout: index 0 is column A, 7 is H, 10 is K, 21 is V and 50
    ''' is AY. Data starts at row index 2, which is row 3 in A1 notation.
    ''' </summary>
    Private Sub ValidateDeductee24Q()
        Dim DeducteeAdd As String = ""
        Dim strModify As String = ""
        Dim Columnchk As Integer = 0
        Dim iDeducteeTotal As Integer = 0
        Dim rngChallan As Range
        Dim rngSheet As Range
        Dim ReferenceCell As String


        Try
            ' These form-level totals are built up with += further down, so they are reset here to
            ' stop a second run from adding to the first run's figures.
            TotalError = 0
            dlDeducteeTotal = 0
            dlTotalAmountofPayment = 0
            iDeducteeInfo = 0
            workbook = SpreadsheetControl1.Document
            sheet = workbook.Worksheets("Deductee Details")
            ' The sheet is unlocked so cells can be written and recoloured. It is locked again
            ' with the same password after the row loop.
            If sheet.IsProtected = True Then sheet.Unprotect("456webtel123")
            Dim i As Integer = 0
            sheetChallan = workbook.Worksheets("Challan Details")
            rngChallan = sheetChallan.GetDataRange()
            ' The upper bound is only a cap. The loop below stops at the first blank cell in
            ' column A of the challan sheet.
            Dim iTotalRow As Integer = rngChallan.BottomRowIndex + 100
            ' The key is the zero-based row index in the challan sheet and the value is the serial
            ' number read from column A. Reading starts at index 3, which is row 4.
            ChallanNoList = New Dictionary(Of Integer, Integer)
            For cR As Integer = 3 To iTotalRow
                If sheetChallan.Cells(cR, 0).DisplayText = "" Then
                    Exit For
                Else
                    ' CInt throws on text that is not numeric. Control then goes to the Catch
                    ' block and validation is abandoned.
                    ChallanNoList.Add(cR, CInt(sheetChallan.Cells(cR, 0).DisplayText))
                End If
            Next
            rngSheet = sheet.GetDataRange()
            StartWaiting("Please Wait ..............")
            ' Counts deductee rows from index 2 until it reaches a row where columns A, C and D
            ' are all blank. Example: data in rows 3–7 followed by an empty row 8 gives i = 5.
            For iRowCount As Integer = 2 To rngSheet.BottomRowIndex
                If Trim(sheet.Cells(iRowCount, 0).DisplayText.ToString) = "" And Trim(sheet.Cells(iRowCount, 2).DisplayText.ToString) = "" And Trim(sheet.Cells(iRowCount, 3).DisplayText.ToString) = "" Then
                    Exit For
                End If
                i += 1
            Next
            dlTotalNoDeductee = i
            ' From here on iTotalRow is the last used zero-based row of the deductee sheet, not
            ' the deductee count held in dlTotalNoDeductee.
            iTotalRow = rngSheet.BottomRowIndex
            Dim dTotalRow As Double = iTotalRow
            ' Sheets whose last used row index is above 50000 are reported through
            ' PostDeducteeDetails, which gets the last character of nQuarter. Only when that call
            ' returns False and the index is also above 100000 does validation stop with a
            ' message.
            If dTotalRow > 50000 Then
                IsPremiumClient = PostDeducteeDetails(lblAssessName.Text, Strings.Right(nQuarter, 1), FormName, dTotalRow)
                If IsPremiumClient = False Then
                    If dTotalRow > 100000 Then
                        MessageBox.Show("Total Deductee is more then 1,00,000 Premium subscription is required. Please Contact to your Vendor.", "Web-e-TDS")
                        Exit Sub
                    End If
                End If
            End If
            ' When row 4 has no value in column B but row 5 does, row 4 is labelled for deletion.
            ' Cells B4:F4 are painted red and validation stops without checking any row.
            If Trim(sheet.Cells(3, 1).DisplayText.ToString) = "" And Trim(sheet.Cells(4, 1).DisplayText.ToString) <> "" Then 'Ticket Id :9127 Alert: To validate Deducte started with Row Number 2.
                sheet.Cells(3, 1).Value = "Delete This Row"
                For colcunt As Integer = 1 To 5
                    sheet.Cells(3, colcunt).FillColor = Color.Red
                Next
                Exit Sub
            End If
            CreateLog("ValidateDeductee Checking.. start", "Excel 24Q", "ValidateDeductee24Q")
            StartWaiting("")

            ' DT receives one row per validated deductee. It holds the challan number and the tax
            ' amounts read back after each column has been checked and possibly rewritten.
            If iTotalRow > 0 Then
                DT = New DataTable()
                DT.Columns.Add("NoOfDeductee", GetType(Integer))
                DT.Columns.Add("ChallanNo", GetType(String))
                DT.Columns.Add("TDS", GetType(Decimal))
                DT.Columns.Add("Surcharge", GetType(Decimal))
                DT.Columns.Add("EducationCess", GetType(Decimal))

                DT.Columns.Add("InterestAmount", GetType(Decimal))
                DT.Columns.Add("OtherAmount", GetType(Decimal))

                DT.Columns.Add("TotalTaxDeducted", GetType(Decimal))
                DT.Columns.Add("TotalTaxDeposited", GetType(Decimal))


                ' The formula is written to the whole range, so its relative references move with
                ' the row. AE3 gets SUM(H3,I3,J3) and AE10 gets SUM(H10,I10,J10). The +1 turns the
                ' zero-based last index into an A1 row number.
                sheet.Range("AE3:AE" + (iTotalRow + 1).ToString).Formula = "=SUM(H3,I3,J3)"
                ' When AccYear is below 2026, columns K and M are overwritten with the pasted
                ' values (not formulas) of H+I+J. For example, H=1000, I=100 and J=40 give 1140 in
                ' both K and M.
                If Val(AccYear) < 2026 Then
                    sheet.Range("K3:K" + (iTotalRow + 1).ToString).CopyFrom(sheet.Range("AE3:AE" + (iTotalRow + 1).ToString), PasteSpecial.Values)

                    sheet.Range("M3:M" + (iTotalRow + 1).ToString).CopyFrom(sheet.Range("AE3:AE" + (iTotalRow + 1).ToString), PasteSpecial.Values)
                End If

                ' AE is only a scratch column for the sums above and is emptied once they have
                ' been copied.
                sheet.Range("AE3:AE" + (iTotalRow + 1).ToString).Clear()
            End If


            ' These formats apply only to the single cells F2, N2 and O2. That is row 2 in A1
            ' notation, above the first data row.
            sheet.Range("F2:F2").NumberFormat = "#####"
            sheet.Range("N2:N2").NumberFormat = "#####"
            sheet.Range("O2:O2").NumberFormat = "#####"

            ' This loop ends at the first row with column A empty, which can come earlier than the
            ' all-blank rule used in the counting loop above.
            For iRowCount As Integer = 2 To iTotalRow

                If Trim(sheet.Cells(iRowCount, 0).DisplayText.ToString) = "" Then
                    Exit For
                End If
                Dim drNewRow As DataRow = DT.NewRow()

                ' iDeducteeInfo shows how many rows have already been validated, not the current
                ' sheet row.
                StartWaiting("Total Deductee Row Is:" & iTotalRow & " Current Row Is:" & iDeducteeInfo)
                ' Column V holds the row's action. Only ADD, MODIFY and PAN Modify rows are
                ' validated and added to DT; all other rows are skipped.
                DeducteeAdd = sheet.Cells(iRowCount, 21).DisplayText.ToString
                ' These flags are only ever set to True here and never cleared in this method. One
                ' matching row anywhere in the sheet is enough to raise them, and they are not
                ' reset between runs. ADD also raises isModify.
                If isPANModify = False Then
                    If UCase(Trim(DeducteeAdd)) = UCase("PAN Modify") Then isPANModify = True
                End If
                If isModify = False Then
                    If UCase(Trim(DeducteeAdd)) = UCase("MODIFY") Then isModify = True
                End If
                If isDeducteeAddition = False Then
                    If UCase(Trim(DeducteeAdd)) = UCase("ADD") Then
                        isDeducteeAddition = True
                        isModify = True
                    End If
                End If
                If UCase(Trim(DeducteeAdd)) = "ADD" Or UCase(Trim(DeducteeAdd)) = "MODIFY" Or UCase(Trim(DeducteeAdd)) = UCase("PAN Modify") Then
                    ' K runs from 0 to 21 in order, so case 21 (row highlighting) always runs
                    ' after the checks for that row. Indexes without a case are not checked here.
                    For K As Integer = 0 To 21
                        Select Case K
                            Case 2
                                If UCase(Trim(DeducteeAdd)) = "MODIFY" Or UCase(Trim(DeducteeAdd)) = UCase("PAN Modify") Then
                                    CheckPanRefSalary(iRowCount, K)
                                End If
                            Case 3
                                ' A red fill left over from an earlier run is cleared first. A
                                ' cell that has since been corrected therefore does not stay
                                ' marked, and only a failure in this run paints it red again.
                                If sheet.Cells(iRowCount, K).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                    sheet.Cells(iRowCount, K).FillColor = Color.White
                                End If
                                If IsValidPAN(UCase(DBNullToStr(sheet.Cells(iRowCount, K).DisplayText))) = False Then
                                    sheet.Cells(iRowCount, K).FillColor = Color.Red
                                    AddErrorInList("Deductee Details", iRowCount + 1, sheet.Cells(iRowCount, K).DisplayText.ToString, "Invalid PAN", sheet.Cells(iRowCount, K).GetReferenceA1.ToString, "0")
                                End If
                                If UCase(Trim(DeducteeAdd)) = UCase("PAN Modify") Then
                                    ' For PAN Modify rows, a value above 1 in column AY marks the
                                    ' PAN as invalid and sets flgExceedPAN.
                                    If Val(Trim(sheet.Cells(iRowCount, 50).DisplayText.ToString)) > 1 Then
                                        flgExceedPAN = True
                                        sheet.Cells(iRowCount, K).FillColor = Color.Red
                                        AddErrorInList("Deductee Details", iRowCount + 1, sheet.Cells(iRowCount, K).DisplayText.ToString, "Invalid PAN", sheet.Cells(iRowCount, K).GetReferenceA1.ToString, "0")
                                    End If
                                End If

                            Case 4
                                ' A deductee name in column E fails when it is empty or longer
                                ' than 75 characters.
                                If DBNullToStr(sheet.Cells(iRowCount, K).DisplayText) = "" Or DBNullToStr(sheet.Cells(iRowCount, K).DisplayText).Length > 75 Then
                                    sheet.Cells(iRowCount, K).FillColor = Color.Red
                                    AddErrorInList("Deductee Details", iRowCount + 1, sheet.Cells(iRowCount, K).DisplayText.ToString, "Invalid Deductee Name", sheet.Cells(iRowCount, K).GetReferenceA1.ToString, "0")
                                End If
                            Case 5
                                If sheet.Cells(iRowCount, K).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                    sheet.Cells(iRowCount, K).FillColor = Color.White
                                End If
                                CheckQuarterDate(iRowCount, K)

                            Case 6
                                If DBNullToStr(sheet.Cells(iRowCount, K).DisplayText) = "" Then
                                    sheet.Cells(iRowCount, K).FillColor = Color.Red
                                    AddErrorInList("Deductee Details", iRowCount + 1, sheet.Cells(iRowCount, K).DisplayText.ToString, "Invalid Gross Amount on which tax deducted", sheet.Cells(iRowCount, K).GetReferenceA1.ToString, "0")
                                End If
                                ' Only non-negative gross amounts from column G go into
                                ' dlDeducteeTotal. A blank or negative amount is reported by the
                                ' checks instead of being summed.
                                If DBNullTodouble(sheet.Cells(iRowCount, K).DisplayText) >= 0 Then
                                    dlDeducteeTotal += DBNullTodouble(sheet.Cells(iRowCount, K).DisplayText)
                                End If

                                CheckAmount(iRowCount, K)

                            Case 7
                                If DBNullToStr(sheet.Cells(iRowCount, K).DisplayText) = "" Then
                                    sheet.Cells(iRowCount, K).SetValue("0.00")
                                End If
                                CheckAmount(iRowCount, K)
                                drNewRow("TDS") = DBNullTodecimal(sheet.Cells(iRowCount, K).DisplayText)
                            Case 8
                                If DBNullToStr(sheet.Cells(iRowCount, K).DisplayText) = "" Then
                                    sheet.Cells(iRowCount, K).SetValue("0.00")
                                End If
                                CheckAmount(iRowCount, K)
                                drNewRow("Surcharge") = DBNullTodecimal(sheet.Cells(iRowCount, K).DisplayText)
                            Case 9
                                If DBNullToStr(sheet.Cells(iRowCount, K).DisplayText) = "" Then
                                    sheet.Cells(iRowCount, K).SetValue("0.00")
                                End If
                                CheckAmount(iRowCount, K)
                                drNewRow("EducationCess") = DBNullTodecimal(sheet.Cells(iRowCount, K).DisplayText)
                            Case 10

                                If DBNullToStr(sheet.Cells(iRowCount, K).DisplayText) = "" Then
                                    sheet.Cells(iRowCount, K).SetValue("0.00")
                                End If
                                ' When AccYear is below 2026, column K is set again from H+I+J
                                ' taken from the already defaulted cells. This sum also goes into
                                ' dlTotalAmountofPayment. For later years K is kept as entered and
                                ' is not added to that total.
                                If Val(AccYear) < 2026 Then
                                    sheet.Cells(iRowCount, K).SetValue(Val(DBNullTodecimal(sheet.Cells(iRowCount, 7).DisplayText)) + Val(DBNullTodecimal(sheet.Cells(iRowCount, 8).DisplayText)) + Val(DBNullTodecimal(sheet.Cells(iRowCount, 9).DisplayText)))
                                    dlTotalAmountofPayment += Val(sheet.Cells(iRowCount, K).DisplayText.ToString)
                                End If
                                drNewRow("TotalTaxDeducted") = DBNullTodecimal(sheet.Cells(iRowCount, K).DisplayText)
                            Case 11
                                If sheet.Cells(iRowCount, K).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                    sheet.Cells(iRowCount, K).FillColor = Color.White
                                End If
                                If IsChallanNoAvailable(iRowCount, K) = False Then
                                    sheet.Cells(iRowCount, K).FillColor = Color.Red
                                    AddErrorInList("Deductee Details", iRowCount + 1, sheet.Cells(iRowCount, K).DisplayText.ToString, "Invalid Challan Serial No. (as per Challan detail)", sheet.Cells(iRowCount, K).GetReferenceA1.ToString, "0")
                                End If
                                ' Val keeps only the numeric part of the challan serial text, and
                                ' that number is stored as a string in DT.
                                drNewRow("ChallanNo") = DBNullToStr(Val(sheet.Cells(iRowCount, K).DisplayText))
                            Case 12
                                CheckAmount(iRowCount, K)
                                If Val(AccYear) < 2026 Then
                                    ' Column M (tax deposited) is set again from H+I+J after
                                    ' CheckAmount, so checkDepositAmtValidation sees the
                                    ' recomputed figure.
                                    sheet.Cells(iRowCount, K).SetValue(Val(DBNullTodecimal(sheet.Cells(iRowCount, 7).DisplayText)) + Val(DBNullTodecimal(sheet.Cells(iRowCount, 8).DisplayText)) + Val(DBNullTodecimal(sheet.Cells(iRowCount, 9).DisplayText)))
                                End If
                                checkDepositAmtValidation(iRowCount, K)

                                drNewRow("TotalTaxDeposited") = DBNullTodecimal(sheet.Cells(iRowCount, K).DisplayText)
                            Case 13
                                If sheet.Cells(iRowCount, K).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                    sheet.Cells(iRowCount, K).FillColor = Color.White
                                End If
                                ' Val reads the leading digits of the date text in column N, so
                                ' any filled date counts as non-zero. When column K has tax but N
                                ' is empty, N is an error. When K is zero, N is emptied unless the
                                ' row is MODIFY. In all other cases the date goes to
                                ' CheckQTRDateDeductee.
                                If Val(sheet.Cells(iRowCount, 10).DisplayText.ToString()) > 0 And Val(sheet.Cells(iRowCount, K).DisplayText.ToString()) = 0 Then
                                    sheet.Cells(iRowCount, K).FillColor = Color.Red
                                    AddErrorInList("Deductee Details", iRowCount + 1, sheet.Cells(iRowCount, K).DisplayText.ToString, "Invalid Date of Deduction", sheet.Cells(iRowCount, K).GetReferenceA1.ToString, "0")
                                ElseIf Val(sheet.Cells(iRowCount, 10).DisplayText.ToString()) = 0 And UCase(Trim(DeducteeAdd)) <> "MODIFY" Then
                                    sheet.Cells(iRowCount, K).SetValue("")
                                ElseIf Val(sheet.Cells(iRowCount, 10).DisplayText.ToString()) > 0 And UCase(Trim(DeducteeAdd)) <> "DELETE" Then
                                    CheckQTRDateDeductee(iRowCount, K)
                                End If
                            Case 14
                                If sheet.Cells(iRowCount, K).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                    sheet.Cells(iRowCount, K).FillColor = Color.White
                                End If
                                ' When column H has tax, a blank deposit date in O is an error.
                                ' When H is zero and O is blank on a MODIFY row, O is filled from
                                ' ChallanDepositdate.
                                If Val(sheet.Cells(iRowCount, 7).DisplayText.ToString()) > 0 Then
                                    If sheet.Cells(iRowCount, K).DisplayText.ToString() = "" Then
                                        sheet.Cells(iRowCount, K).FillColor = Color.Red
                                        AddErrorInList("Deductee Details", iRowCount + 1, sheet.Cells(iRowCount, K).DisplayText.ToString, "Invalid Date of Deposit", sheet.Cells(iRowCount, K).GetReferenceA1.ToString, "0")
                                    End If
                                ElseIf sheet.Cells(iRowCount, K).DisplayText.ToString() = "" And UCase(Trim(DeducteeAdd)) = "MODIFY" Then
                                    ReferenceCell = ChallanDepositdate(iRowCount, K)
                                    sheet.Cells(iRowCount, K).SetValue(ReferenceCell)
                                End If
                            Case 15
                                Dim sDeducteeRefNo As String = DBNullToStr(sheet.Cells(iRowCount, 0).DisplayText) 'Deductee RefNo with Suffix ie: (1/1/A)
                                ' Despite its name, sYear holds the PAN text from column D. Its
                                ' placeholder values decide which reason codes column P may hold.
                                Dim sYear As String = DBNullToStr(sheet.Cells(iRowCount, 3).DisplayText) 'Deductee PAN NO.
                                CurrentVal = UCase(DBNullToStr(sheet.Cells(iRowCount, K).DisplayText))

                                ' For ADD rows, column AX is emptied before the reason code is
                                ' checked.
                                If UCase(Trim(DeducteeAdd)) = "ADD" Then
                                    sheet.Cells(iRowCount, 49).SetValue("")
                                End If
                                If sheet.Cells(iRowCount, K).FillColor.ToKnownColor.ToString.ToUpper = "RED" Then
                                    sheet.Cells(iRowCount, K).FillColor = Color.White
                                End If
                                ' When AccYear is above 2009, a placeholder PAN must have reason
                                ' C, and any other PAN may have a blank reason or A or B. For
                                ' earlier years a blank reason or A, B or C is accepted. Example:
                                ' PANNOTAVBL with a blank or A reason is reported, but with C it
                                ' is not.
                                If AccYear > 2009 Then
                                    If sYear = "PANNOTAVBL" Or sYear = "PANINVALID" Or sYear = "PANAPPLIED" Then
                                        If CurrentVal = "" Then
                                            sheet.Cells(iRowCount, K).FillColor = Color.Red
                                            AddErrorInList("Deductee Details", iRowCount + 1, sheet.Cells(iRowCount, K).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(iRowCount, K).GetReferenceA1.ToString, "0")
                                        End If
                                        If CurrentVal <> "" Then
                                            If CurrentVal <> "C" Then
                                                sheet.Cells(iRowCount, K).FillColor = Color.Red
                                                AddErrorInList("Deductee Details", iRowCount + 1, sheet.Cells(iRowCount, K).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(iRowCount, K).GetReferenceA1.ToString, "0")
                                            End If
                                        End If
                                    Else
                                        If CurrentVal <> "" Then
                                            If Not (CurrentVal = "A" Or CurrentVal = "B") Then
                                                sheet.Cells(iRowCount, K).FillColor = Color.Red
                                                AddErrorInList("Deductee Details", iRowCount + 1, sheet.Cells(iRowCount, K).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(iRowCount, K).GetReferenceA1.ToString, "0")
                                            End If
                                        End If
                                    End If
                                Else
                                    If CurrentVal <> "" Then
                                        If Not (CurrentVal = "A" Or CurrentVal = "B" Or CurrentVal = "C") Then
                                            sheet.Cells(iRowCount, K).FillColor = Color.Red
                                            AddErrorInList("Deductee Details", iRowCount + 1, sheet.Cells(iRowCount, K).DisplayText.ToString, "Invalid Reason for Lower / Higher Deduction", sheet.Cells(iRowCount, K).GetReferenceA1.ToString, "0")
                                        End If
                                    End If
                                End If
                            Case 21
                                DeducteeAdd = sheet.Cells(iRowCount, 21).DisplayText.ToString

                                ' iRowCount + 1 turns the zero-based index into the A1 row. Index
                                ' 4 gives "A5:K5" and "M5:P5". Column L is left out of the MODIFY
                                ' highlight.
                                ReferenceCell = "A" & iRowCount + 1 & ":" & "K" & iRowCount + 1
                                Dim ReferenceCell2 As String = "M" & (iRowCount + 1) & ":" & "P" & (iRowCount + 1)
                                If DeducteeAdd.Trim.ToUpper = "Modify".ToUpper Then
                                    ' This fill runs after the column checks, so it repaints cells
                                    ' in these ranges that were marked red for this row. The
                                    ' errors stay recorded in the list built by AddErrorInList.
                                    sheet.Range(ReferenceCell).FillColor = Color.Yellow
                                    sheet.Range(ReferenceCell2).FillColor = Color.Yellow
                                ElseIf DeducteeAdd.Trim.ToUpper = "Add".ToUpper Then
                                    ReferenceCell = "A" & iRowCount + 1 & ":" & "P" & iRowCount + 1
                                    sheet.Range(ReferenceCell).FillColor = Color.LightGreen
                                ElseIf DeducteeAdd.Trim.ToUpper = ("Pan Modify").ToUpper() Then
                                    Dim celpan As String = "D" & (iRowCount + 1) & ":" & "D" & (iRowCount + 1)
                                    sheet.Range(celpan).FillColor = Color.Yellow
                                End If
                        End Select
                    Next K

                    ' The row counter and the DT row are added only for rows that went through the
                    ' column checks.
                    iDeducteeInfo = iDeducteeInfo + 1
                    DT.Rows.Add(drNewRow)
                End If
            Next
            ' AcceptChanges marks every row added to DT as unchanged.
            If iTotalRow > 0 Then DT.AcceptChanges()
            ' The sheet is relocked only if it is not already protected, using the password that
            ' was used to unlock it.
            If sheet.IsProtected = False Then sheet.Protect("456webtel123", WorksheetProtectionPermissions.Default)

            CreateLog("ValidateDeductee24Q Checking.. End", "Excel 24Q", "ValidateDeductee")
        Catch ex As Exception
            ' On any exception the wait indicator is closed, the error is logged and its message
            ' is shown. The sheet may then stay unprotected, and any cells already changed keep
            ' their new values and colours.
            FinishWaiting()
            CreateLog(ex, Me.Name, "ValidateDeductee24Q")
            MsgBox(ex.Message.ToString)
        End Try

    End Sub



End Class
