' Reads the Deductee Details worksheet of the 24Q workbook row by row into DT_DeducteeDetails,
' after CreateDeducteeDetails_table has rebuilt that table. Every row gets the same section code,
' taken from the Deductor Details sheet either as typed or derived from a one-letter deductor
' category. The counters iDeducteeInfo and tmpExptDeducteeSrNo are reset and then incremented
' here. The flags isModify, isDeducteeAddition and isPANModify are set from each row's change type
' for later steps to read. Workbook updates are bracketed by BeginUpdate and EndUpdate, and the
' isUpdating flag makes sure EndUpdate runs exactly once, even when an exception is thrown.
Imports DevExpress
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet
Imports System.Text
Imports System.Web
Imports System.Math
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Net.Mime.MediaTypeNames
Imports System.Data.SqlClient
Imports System.Security.Permissions
Imports System.Xml.Serialization
Imports Controllar
Imports System.Data.OleDb
Imports System.ComponentModel.Design
Imports Microsoft.Win32
Imports MySql.Data.MySqlClient
Imports WebControlCS.WebControlInterOPADO
Imports DevExpress.Utils
Imports DevExpress.Office.Utils
Imports RegistrationCommn

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Section code copied onto every row: either the text typed on Deductor Details or "92A"/"92B"
    ''' derived from the deductor category.
    ''' </summary>
    Private getSectionData As String
    Private dlTotalAmountofPayment As Double

#Region "--Fill Data 24Q --"

    '''--------‐-----------‐-----------‐-----------‐---------
    '''Usage : Fill deductee details DataTable from the Deductee Details sheet
    '''--------‐-----------‐-----------‐-----------‐---------

    Private Sub FillDeducteeDetails24Q_DT()
        ' The table is rebuilt before any rows are added, so a repeated fill does not append to
        ' the rows from an earlier run.
        Call CreateDeducteeDetails_table()
        Dim sb14 As StringBuilder = New StringBuilder
        Dim newDR14 As DataRow
        Dim iRowCount As Integer = 0
        Dim tmpIsModify As String = ""
        Dim isUpdating As Boolean = False
        Try
            ' Counters are zeroed so each fill counts only the rows it reads itself.
            TotalError = 0
            dlDeducteeTotal = 0
            dlTotalAmountofPayment = 0
            iDeducteeInfo = 0
            tmpExptDeducteeSrNo = 0
            workbook = SpreadsheetControl1.Document
            sheet = workbook.Worksheets("Deductee Details")
            ' The sheet is unprotected so cells can be written and recoloured; protection is
            ' restored after a successful read.
            If sheet.IsProtected Then sheet.Unprotect("YOUR_SHEET_PASSWORD")
            sheetDeductor = workbook.Worksheets("Deductor Details")
            ' While isUpdating is True, a matching EndUpdate is still owed, either below or in
            ' Finally.
            workbook.BeginUpdate()
            isUpdating = True
            ' Cell indices are zero-based, so (15,11) is row 16, column L. An explicit section
            ' there wins; otherwise the category in row 17, column C decides, e.g. "s" becomes "S"
            ' and gives "92A", while "K" or blank gives "92B".
            If Trim(sheetDeductor.Cells(15, 11).DisplayText) <> "" Then
                getSectionData = sheetDeductor.Cells(15, 11).DisplayText
            Else
                Select Case Trim(UCase(sheetDeductor.Cells(16, 2).DisplayText))
                    Case "A", "S", "D", "G", "L", "E", "H", "N"
                        getSectionData = "92A"
                    Case Else
                        getSectionData = "92B"
                End Select
            End If
            Dim dataRange As DevExpress.Spreadsheet.Range = sheet.GetDataRange()
            Dim rowsCount As Integer = 0
            StartWaiting("Please Wait ..............")
            ' BottomRowIndex is the zero-based index of the last used row, so the loop runs up to
            ' and including it.
            rowsCount = dataRange.BottomRowIndex
            ' If the first data row's column B is blank but the next row has data, that cell is
            ' marked "Delete This Row" and columns B to F are filled red, and no rows are read at
            ' all.
            If Trim(sheet.Cells(3, 1).DisplayText.ToString) = "" And Trim(sheet.Cells(4, 1).DisplayText.ToString) <> "" Then
                sheet.Cells(3, 1).Value = "Delete This Row"
                For col As Integer = 1 To 5
                    sheet.Cells(3, col).FillColor = Color.Red
                Next
            Else
                Dim tmpSrNo2 As Integer = 0
                Call CreateLog("ValidateDeductee Checking.. start", "Excel 24Q", "ValidateDeductee24Q")
                ' Data starts at index 2, the third sheet row, below the headers.
                For iRowCount = 2 To rowsCount
                    ' Reading stops at the first row where columns A, E and C are all blank, so
                    ' rows after such a gap are ignored.
                    If Trim(sheet.Cells(iRowCount, 0).DisplayText.ToString) = "" And Trim(sheet.Cells(iRowCount, 4).DisplayText.ToString) = "" And Trim(sheet.Cells(iRowCount, 2).DisplayText.ToString) = "" Then
                        Exit For
                    Else
                        tmpIsModify = sheet.Cells(iRowCount, 21).DisplayText.ToString
                        isPANModify = False
                        ' Only rows with text in the change-type column (index 21, column V) are
                        ' added; a blank there skips the row without ending the loop.
                        If UCase(Trim(tmpIsModify)) <> "" Then
                            ' isPANModify is reset for each row, but isModify and
                            ' isDeducteeAddition are not reset here, so once True they stay True.
                            If isPANModify = False Then
                                If (UCase(Trim(tmpIsModify)) = UCase("PAN Modify")) = True Or UCase(Trim(tmpIsModify)) = UCase("PANModify") Then
                                    isPANModify = True
                                End If

                            End If
                            If isModify = False Then
                                If UCase(Trim(tmpIsModify)) = UCase("MODIFY") Then
                                    isModify = True
                                End If
                            End If
                            If isDeducteeAddition = False Then
                                If UCase(Trim(tmpIsModify)) = UCase("ADD") Then
                                    ' An ADD row also counts as a modification.
                                    isDeducteeAddition = True
                                    isModify = True
                                End If
                            End If


                            newDR14 = DT_DeducteeDetails.NewRow()
                            tmpSrNo2 = 0
                            ' Val reads the leading number and gives 0 for blank text. E.g. "12"
                            ' in column 49 gives SerialNo 12, while blank or 0 falls back to the
                            ' column 17 value, which is also stored as SrNo.
                            tmpSrNo2 = CInt(Val(sheet.Cells(iRowCount, 49).DisplayText))

                            If tmpSrNo2 > 0 Then
                                newDR14("SerialNo") = tmpSrNo2
                            Else
                                newDR14("SerialNo") = Val(sheet.Cells(iRowCount, 17).DisplayText)
                            End If


                            newDR14("SrNo") = Val(sheet.Cells(iRowCount, 17).DisplayText)
                            newDR14("section") = getSectionData

                            ' These fields are always blank for 24Q rows filled here.
                            newDR14("DeducteeCode") = ""
                            newDR14("paidByCashCheque") = ""
                            newDR14("GrossingUpIndicator") = ""

                            newDR14("PanRefNo") = sheet.Cells(iRowCount, 2).DisplayText
                            newDR14("LastPanOfEmployee") = sheet.Cells(iRowCount, 18).DisplayText
                            newDR14("LastTotalTaxDeducted") = Val(sheet.Cells(iRowCount, 19).DisplayText)
                            newDR14("LasttotalTaxDeposited") = Val(sheet.Cells(iRowCount, 20).DisplayText)
                            ' Stored upper-cased with spaces removed, so "Pan Modify" becomes
                            ' "PANMODIFY".
                            newDR14("TypeofChange") = sheet.Cells(iRowCount, 21).DisplayText.ToUpper.Replace(" ", "")
                            newDR14("LastTDS") = Val(sheet.Cells(iRowCount, 23).DisplayText)
                            newDR14("LastSurcharge") = Val(sheet.Cells(iRowCount, 24).DisplayText)
                            newDR14("LastCess") = Val(sheet.Cells(iRowCount, 25).DisplayText)

                            ' ADD maps to 2 and MODIFY to 1; anything else, including PANMODIFY,
                            ' maps to 3.
                            If newDR14("TypeofChange").ToString.Trim.ToUpper = "ADD" Then
                                newDR14("Identifier") = 2
                            ElseIf newDR14("TypeofChange").ToString.Trim.ToUpper = "MODIFY" Then
                                newDR14("Identifier") = 1
                            Else
                                newDR14("Identifier") = 3
                            End If

                            ' tmpExptDeducteeSrNo counts MODIFY rows only.
                            If sheet.Cells(iRowCount, 21).DisplayText.ToUpper.Replace(" ", "") = "MODIFY" Then
                                tmpExptDeducteeSrNo = tmpExptDeducteeSrNo + 1
                            End If

                            newDR14("PermanentAccountNumber") = sheet.Cells(iRowCount, 3).DisplayText.ToUpper
                            newDR14("NameOfDeductee") = sheet.Cells(iRowCount, 4).DisplayText
                            newDR14("DateOnWhichAmountPaid") = sheet.Cells(iRowCount, 5).DisplayText
                            ' Amounts go through Val, so blank or non-numeric cells become 0.
                            newDR14("AmountofPaymentCredit") = Val(sheet.Cells(iRowCount, 6).DisplayText)
                            newDR14("TDS") = Val(sheet.Cells(iRowCount, 7).DisplayText)
                            newDR14("Surcharge") = Val(sheet.Cells(iRowCount, 8).DisplayText)
                            newDR14("EducationCess") = Val(sheet.Cells(iRowCount, 9).DisplayText)
                            newDR14("TotalAmountOfTaxDeducted") = Val(sheet.Cells(iRowCount, 10).DisplayText)
                            newDR14("ChallanSerialNo") = Val(sheet.Cells(iRowCount, 11).DisplayText)
                            newDR14("TotalTaxDeposited") = Val(sheet.Cells(iRowCount, 12).DisplayText)
                            newDR14("DateOnWhicheTaxDeducted") = sheet.Cells(iRowCount, 13).DisplayText
                            newDR14("DateofDepositOfTax") = sheet.Cells(iRowCount, 14).DisplayText
                            newDR14("ReasonForNonDeduction") = sheet.Cells(iRowCount, 15).DisplayText
                            newDR14("TotalTDS") = Val(sheet.Cells(iRowCount, 16).DisplayText)
                            newDR14("CertificateNo") = sheet.Cells(iRowCount, 27).DisplayText


                            ' iDeducteeInfo counts the rows actually added to the table.
                            iDeducteeInfo = iDeducteeInfo + 1
                            DT_DeducteeDetails.Rows.Add(newDR14)
                        End If
                    End If
                Next
                ' Clearing isUpdating after the normal EndUpdate stops Finally from calling it a
                ' second time.
                workbook.EndUpdate()
                isUpdating = False
                If rowsCount > 0 Then
                    ' AcceptChanges marks the added rows as Unchanged.
                    DT_DeducteeDetails.AcceptChanges()
                End If
                If sheet.IsProtected = False Then
                    ' Re-protected with the default permissions minus Sort, so users cannot sort
                    ' the sheet.
                    sheet.Protect("YOUR_SHEET_PASSWORD", DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default And Not DevExpress.Spreadsheet.WorksheetProtectionPermissions.Sort)
                End If

                Call CreateLog("Filling in Deductee26Q_Datatable.. End", "Excel 24Q", "CreateDeductee24Q_Data")
            End If


        Catch ex As Exception
            ' On failure, the wait indicator is closed, the error is logged and the message is
            ' shown; rows added before the failure remain in the table.
            FinishWaiting()
            Call CreateLog(ex, Me.Name, "CreateDeductee24Q_Data")
            MsgBox(ex.Message.ToString)
        Finally
            ' This also closes the update when the gap-marking branch ran, because that branch
            ' never calls EndUpdate itself.
            If isUpdating Then workbook.EndUpdate()
        End Try
    End Sub

#End Region


End Class
