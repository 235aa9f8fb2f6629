' Copies deductee rows from the spreadsheet control's deductee worksheet into the
' DT_DeducteeDetails table used for 26Q processing. FillDeductee26Q_Data rebuilds the table, picks
' the worksheet and a column shift from AccYear, then scans rows until it meets a blank row. Only
' rows with a type-of-change entry become table rows. While scanning it sets the shared form flags
' isPANModify, isModify and isDeducteeAddition, counts MODIFY rows in tmpExptDeducteeSrNo, and may
' raise dlTotalNoDeductee to 1 for later steps.
Imports System.IO
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.Utils
Imports System.Data.OleDb
Imports AxWMPLib
Imports WebtelPostActivity
Imports Newtonsoft.Json
Imports System.Security.Cryptography
Imports System.Text
Imports WebtelDownload
Imports DevExpress.XtraEditors
Imports MySql.Data.MySqlClient
Imports System.Net.Mail
Imports DevExpress.Office.Utils
Imports DevExpress.Spreadsheet.Implementation
Imports System.Net.Http

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

#Region "Variables for Form 26Q-Deductee"

#End Region

#Region "Functions for 26Q Validation"

    ''' <summary>
    ''' Expects AccYear to be set and the workbook to hold the worksheet chosen below, because every
    ''' cell read is by fixed column index. Any exception is logged and shown to the user, together
    ''' with the row reached.
    ''' </summary>
    Private Sub FillDeductee26Q_Data()

        'Call function for creating Deductee data table
        CreateDeducteeDetails_table()

        'Declare objects of class Stringbuilder and assign them memory
        Dim sqlStmnt_DeducteeDetails As New System.Text.StringBuilder
        ' Declared outside the Try so the Catch block can report the row being read when the
        ' failure happened.
        Dim iRow As Integer = 0
        Dim iCol As Integer = 0

        Try

            iDeducteeInfo = 0
            workbook = SpreadsheetControl1.Document

            ' From 2026 the newer sheet is used and NewSectionColno is 2. This moves every
            ' offset-based column two places right, so the PAN is read from column 4 instead of 2.
            ' Columns 1 and 2 then hold the new-act section and code.
            If Val(AccYear) >= 2026 Then
                sheet = workbook.Worksheets.Item("New Deductee Details")
                NewSectionColno = 2
                strSheetname = "New Deductee Details"
            Else
                sheet = workbook.Worksheets.Item("Deductee Details")
                NewSectionColno = 0
                strSheetname = "Deductee Details"
            End If
            sheet.GetDataRange()

            Dim iMaxDeducteeCount As Integer = 0
            ' Upper bound of the scan is the data range's bottom row index plus 100. For example,
            ' a bottom index of 500 gives 600, though the loop normally stops earlier at the first
            ' blank row.
            iMaxDeducteeCount = sheet.GetDataRange.BottomRowIndex + 100

            StartWaiting("Please Wait ..............")

            Dim addsrno As Integer = 0
            ' This event is never signalled here, so the per-row CoWaitForMultipleHandles call
            ' with a zero timeout returns without waiting.
            Dim eventX As New Threading.ManualResetEvent(False)
            Dim waitHandles(0) As IntPtr
            waitHandles(0) = eventX.SafeWaitHandle.DangerousGetHandle
            Dim index As Integer = 0

            ' Reset here, then incremented once for each row whose type of change reads MODIFY.
            tmpExptDeducteeSrNo = 0

            CreateLog("Filling in Deductee26Q_Datatable.. Start", "Excel 26Q", "CreateDeductee26Q_Data")

            Dim str(70 + NewSectionColno) As String

            ' Row indexes are zero-based, so scanning starts at the third sheet row and rows 0 and
            ' 1 are never read.
            For iRow = 2 To iMaxDeducteeCount

                ' The scan ends at the first row where the section (column 0, never shifted), the
                ' name and the PAN are all blank. Rows after that gap are ignored.
                If Trim(sheet.Cells.Item(iRow, 0).DisplayText.ToString) = "" And Trim(sheet.Cells.Item(iRow, 4 + NewSectionColno).DisplayText.ToString) = "" And Trim(sheet.Cells.Item(iRow, 2 + NewSectionColno).DisplayText.ToString) = "" Then Exit For

                StartWaiting("Generating file - Total Deductee Row Is:" & iMaxDeducteeCount & " Current Row Is:" & iDeducteeInfo)

                Dim dRow As DataRow
                Dim strTypeChange As String

                ' Only rows with a non-blank type of change are added to the table. Rows with a
                ' blank type are still counted in iDeducteeInfo.
                strTypeChange = sheet.Cells.Item(iRow, 27 + NewSectionColno).DisplayText.ToString.ToUpper
                If Trim(strTypeChange) <> "" Then

                    ' These flags are only ever set to True in this method, never cleared.
                    ' Matching ignores case because strTypeChange is already upper-cased.
                    If isPANModify = False Then
                        If UCase(Trim(strTypeChange)) = UCase("PAN Modify") Then
                            isPANModify = True
                        End If
                    End If

                    If isModify = False Then
                        If UCase(Trim(strTypeChange)) = UCase("MODIFY") Then
                            isModify = True
                        End If
                    End If

                    If isDeducteeAddition = False Then
                        If UCase(Trim(strTypeChange)) = UCase("ADD") Then
                            ' An ADD row also counts as a modification, so isModify is set as
                            ' well.
                            isDeducteeAddition = True
                            isModify = True
                        End If
                    End If

                    dRow = DT_DeducteeDetails.NewRow

                    addsrno = 0
                    ' The serial number prefers column 49 (shifted) when it holds a positive
                    ' number, and otherwise falls back to column 22. A blank column 49 gives Val =
                    ' 0, so column 22 is used.
                    addsrno = Val(sheet.Cells.Item(iRow, 49 + NewSectionColno).DisplayText)
                    If addsrno > 0 Then
                        dRow("SerialNo") = addsrno
                    Else
                        'Deductee Serial Number
                        dRow("SerialNo") = Val(sheet.Cells.Item(iRow, 22 + NewSectionColno).DisplayText)
                    End If

                    'If 26Q Where Serial No is Blank if Modify.

                    If Val(dRow("SerialNo")) = 0 And (Trim(strTypeChange) = UCase("Modify") Or Trim(strTypeChange) = UCase("Pan Modify")) Then
                        dRow("SerialNo") = Val(sheet.Cells.Item(iRow, 22 + NewSectionColno).DisplayText)
                    End If

                    ' The section always comes from column 0, whatever the layout.
                    dRow("section") = CType(sheet.Cells.Item(iRow, 0).DisplayText, String)

                    ' The new-act columns are read at fixed indexes 1, 2 and 30, and the deposit
                    ' flag at 31 plus the shift. Any text other than YES stores N. Older years
                    ' store empty strings for the three new-act fields.
                    If AccYear >= 2026 Then
                        dRow("SectionNewITAct") = CType(sheet.Cells.Item(iRow, 1).DisplayText, String)
                        dRow("CodeNewITAct") = CType(sheet.Cells.Item(iRow, 2).DisplayText, String)
                        dRow("Form121") = CType(sheet.Cells.Item(iRow, 30).DisplayText, String)

                        If CType(sheet.Cells.Item(iRow, 31 + NewSectionColno).DisplayText.Trim.ToUpper, String) = "YES" Then
                            dRow("WhetherTotalTaxDeposited") = "Y"
                        Else
                            dRow("WhetherTotalTaxDeposited") = "N"
                        End If
                    Else
                        dRow("SectionNewITAct") = ""
                        dRow("CodeNewITAct") = ""
                        dRow("Form121") = ""
                    End If

                    'Next Column
                    dRow("SrNo") = Val(sheet.Cells.Item(iRow, 22 + NewSectionColno).DisplayText)

                    'Deductee Code
                    dRow("DeducteeCode") = CType(sheet.Cells.Item(iRow, 1 + NewSectionColno).DisplayText, String)

                    'Deductee PAN
                    dRow("PermanentAccountNumber") = CType(sheet.Cells.Item(iRow, 2 + NewSectionColno).DisplayText.ToUpper, String)

                    'Deductee PAN Ref No
                    dRow("PanRefNo") = CType(sheet.Cells.Item(iRow, 3 + NewSectionColno).DisplayText, String)

                    dRow("LastPanOfEmployee") = CType(sheet.Cells.Item(iRow, 23 + NewSectionColno).DisplayText, String)
                    dRow("LastTotalTaxDeducted") = Val(sheet.Cells.Item(iRow, 24 + NewSectionColno).DisplayText)
                    dRow("LasttotalTaxDeposited") = Val(sheet.Cells.Item(iRow, 25 + NewSectionColno).DisplayText)

                    ' Spaces are stripped after upper-casing, so "PAN Modify" is stored as
                    ' "PANMODIFY".
                    dRow("TypeofChange") = CType(sheet.Cells.Item(iRow, 27 + NewSectionColno).DisplayText.ToUpper.Replace(" ", ""), String)

                    dRow("LastTDS") = Val(sheet.Cells.Item(iRow, 37 + NewSectionColno).DisplayText)
                    dRow("LastSurcharge") = Val(sheet.Cells.Item(iRow, 38 + NewSectionColno).DisplayText)
                    dRow("LastCess") = Val(sheet.Cells.Item(iRow, 39 + NewSectionColno).DisplayText)

                    dRow("LstPartyEmpPANRefNo") = CType(sheet.Cells.Item(iRow, 53 + NewSectionColno).DisplayText, String)

                    ' ADD maps to 2 and MODIFY to 1. Every other value, including PANMODIFY, maps
                    ' to 3.
                    If dRow("TypeofChange").ToString.Trim.ToUpper = "ADD" Then
                        dRow("Identifier") = 2
                    ElseIf dRow("TypeofChange").ToString.Trim.ToUpper = "MODIFY" Then
                        dRow("Identifier") = 1
                    Else
                        dRow("Identifier") = 3
                    End If

                    'Expt Delete Challan No
                    If Trim(CType(sheet.Cells.Item(iRow, 70 + NewSectionColno).DisplayText, String)) = "" Then
                        ' A blank deleted-challan column is stored as the text "-1" rather than
                        ' left empty.
                        dRow("TmpDeletedChallanNo") = "-1"
                    Else
                        dRow("TmpDeletedChallanNo") = CType(sheet.Cells.Item(iRow, 70 + NewSectionColno).DisplayText, String)
                    End If

                    ' Only MODIFY is counted; PAN Modify rows do not increase tmpExptDeducteeSrNo.
                    If CType(sheet.Cells.Item(iRow, 27 + NewSectionColno).DisplayText.ToUpper.Replace(" ", ""), String) = "MODIFY" Then
                        tmpExptDeducteeSrNo = tmpExptDeducteeSrNo + 1
                    End If

                    dRow("NameOfDeductee") = CType(sheet.Cells.Item(iRow, 4 + NewSectionColno).DisplayText, String)

                    ' Val reads only the leading number of the display text. "2500.50" gives
                    ' 2500.5, while "1,000" gives 1 because parsing stops at the comma.
                    dRow("AmountofPaymentCredit") = Val(sheet.Cells.Item(iRow, 5 + NewSectionColno).DisplayText.ToString.Trim)

                    'Amount Paid Or Credit.
                    dRow("DateOnWhichAmountPaid") = CType(sheet.Cells.Item(iRow, 6 + NewSectionColno).DisplayText, String)
                    dRow("paidByCashCheque") = CType(sheet.Cells.Item(iRow, 7 + NewSectionColno).DisplayText, String)
                    dRow("RateAtWhichTaxDeducted") = Val(sheet.Cells.Item(iRow, 8 + NewSectionColno).DisplayText)

                    dRow("GrossingUpIndicator") = sheet.Cells.Item(iRow, 9 + NewSectionColno).DisplayText.ToString

                    dRow("TDS") = Val(sheet.Cells.Item(iRow, 10 + NewSectionColno).DisplayText.ToString().Trim())
                    dRow("Surcharge") = Val(sheet.Cells.Item(iRow, 11 + NewSectionColno).DisplayText.ToString().Trim())
                    dRow("EducationCess") = Val(sheet.Cells.Item(iRow, 12 + NewSectionColno).DisplayText.ToString().Trim())

                    dRow("TotalAmountOfTaxDeducted") = Val(sheet.Cells.Item(iRow, 13 + NewSectionColno).DisplayText.ToString.Trim())
                    dRow("DateOnWhicheTaxDeducted") = CType(sheet.Cells.Item(iRow, 14 + NewSectionColno).DisplayText, String)

                    dRow("TotalTaxDeposited") = Val(sheet.Cells.Item(iRow, 15 + NewSectionColno).DisplayText)

                    dRow("BankBranchCode") = CType(sheet.Cells.Item(iRow, 16 + NewSectionColno).DisplayText, String)
                    dRow("ChallanNoGivenByBank") = CType(sheet.Cells.Item(iRow, 17 + NewSectionColno).DisplayText, String)
                    ' A blank challan serial column is stored as 0 explicitly, which lets the
                    ' lookup below detect it.
                    If Trim(sheet.Cells.Item(iRow, 18 + NewSectionColno).DisplayText.ToString) = "" Then
                        dRow("ChallanSerialNo") = 0
                    Else
                        dRow("ChallanSerialNo") = Val(sheet.Cells.Item(iRow, 18 + NewSectionColno).DisplayText.ToString)
                    End If

                    If Val(sheet.Cells.Item(iRow, 18 + NewSectionColno).DisplayText.ToString) = 9 Then
                        dRow("ChallanSerialNo") = Val(sheet.Cells.Item(iRow, 18 + NewSectionColno).DisplayText.ToString)
                    End If

                    dRow("ReasonForNonDeduction") = CType(sheet.Cells.Item(iRow, 19 + NewSectionColno).DisplayText, String)
                    dRow("CertificateNo") = CType(sheet.Cells.Item(iRow, 20 + NewSectionColno).DisplayText, String)

                    dRow("TotalTDS") = Val(sheet.Cells.Item(iRow, 21 + NewSectionColno).DisplayText.ToString.Trim)

                    ' These assignments repeat the earlier ones with trimmed text, and the values
                    ' set here are the ones kept in the row.
                    dRow("SrNo") = Val(sheet.Cells.Item(iRow, 22 + NewSectionColno).DisplayText.ToString.Trim)
                    dRow("LastPanOfEmployee") = CType(sheet.Cells.Item(iRow, 23 + NewSectionColno).DisplayText, String)
                    dRow("LastTotalTaxDeducted") = Val(sheet.Cells.Item(iRow, 24 + NewSectionColno).DisplayText.ToString.Trim)
                    dRow("LasttotalTaxDeposited") = Val(sheet.Cells.Item(iRow, 25 + NewSectionColno).DisplayText.ToString.Trim)

                    ' The cash-withdrawal amounts come from columns 29 to 31 plus the shift. In
                    ' the 2026 layout, column 33 feeds both the last of these and the deposit
                    ' flag.
                    dRow("AmountCash_Withdrawal") = Val(sheet.Cells.Item(iRow, 29 + NewSectionColno).DisplayText.ToString.Trim)
                    dRow("AmountCash_Withdrawal_20Lac") = Val(sheet.Cells.Item(iRow, 30 + NewSectionColno).DisplayText.ToString.Trim)
                    dRow("AmountCash_Withdrawal_1Crore") = Val(sheet.Cells.Item(iRow, 31 + NewSectionColno).DisplayText.ToString.Trim)

                    ' When both the amount and the challan serial are 0 but a bank challan number
                    ' is present, the serial is looked up from the numeric challan number. For
                    ' example, a challan number "00123" is passed as 123.
                    If Val(dRow("AmountofPaymentCredit")) = 0 And Val(dRow("ChallanSerialNo")) = 0 And sheet.Cells.Item(iRow, 17 + NewSectionColno).DisplayText <> "" Then
                        dRow("ChallanSerialNo") = GetChallanSrNo(Val(dRow("ChallanNoGivenByBank")))
                    End If

                    DT_DeducteeDetails.Rows.Add(dRow)

                End If

                ' Counts every row scanned, added or not, and feeds the progress text shown on the
                ' next pass.
                iDeducteeInfo = iDeducteeInfo + 1
                ' Called once per row, so each row ends with this zero-timeout wait before the
                ' next is read.
                CoWaitForMultipleHandles(0, 0, waitHandles.Length, waitHandles, index)
            Next iRow

            If iMaxDeducteeCount > 0 Then
                ' Marks the added rows as unchanged, so their RowState no longer reads Added after
                ' this point.
                DT_DeducteeDetails.AcceptChanges()
            End If

            ' When no deductee total is set yet but a modify or PAN-modify row was seen, the total
            ' becomes 1.
            If dlTotalNoDeductee = 0 And (isPANModify = True Or isModify = True) Then
                dlTotalNoDeductee = 1
            End If

            Dim DV_DeducteeDetails As New DataView(DT_DeducteeDetails)

            CreateLog("Filling in Deductee26Q_Datatable.. End", "Excel 26Q", "CreateDeductee26Q_Data")

        Catch ex As Exception

            ' The wait display is closed before the error is logged and shown. The first message
            ' box reports the row index reached.
            FinishWaiting()
            CreateLog(ex, Name, "ValidateDeductee26Q")
            MsgBox("R:" & iRow & ",C" & iCol)
            MsgBox((ex.Message).ToString)
        End Try

    End Sub

#End Region

End Class
