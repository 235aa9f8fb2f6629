Option Explicit On

Imports mshtml
Imports System.Data.OleDb
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet.Model
Imports System.Drawing
Imports DevExpress.Utils

Imports System.Net.Http
Imports Newtonsoft.Json
Imports DevExpress.Office.Utils
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    Private Sub ValidateDeductee27EQ()
        Dim CheckSection As String
        Dim strChallanTaxDepDate As String = ""
        Dim NextYear As Double = 0.0
        Dim k As Integer = 0
        Dim r0 As Integer = 0
        Dim c0 As Integer = 0
        Dim partyStatus As String = ""
        Dim iPanNo As String
        Dim iRateAmount As String
        Try

            TotalError = 0
            dlDeducteeTotal = 0
            dlTotalAmountofPayment = 0
            iDeducteeInfo = 0.0
            Dim workbook As DevExpress.Spreadsheet.IWorkbook = SpreadsheetControl1.Document
            sheetChallan = workbook.Worksheets.Item("Challan Details")
            k = sheetChallan.GetDataRange.BottomRowIndex
            k = k + 100

            ChallanNoList = New Dictionary(Of Integer, Integer)
            For i As Integer = 3 To k
                If CStr(sheetChallan.Cells(i, 0).DisplayText) = "" Then
                    Exit For
                Else
                    ChallanNoList.Add(i, CInt(sheetChallan.Cells(i, 0).DisplayText))
                End If
            Next

            'Validate Deductee 27EQ
            If Val(AccYear) >= 2026.0 Then
                sheet = workbook.Worksheets.Item("New Collectee Details")
                NewSectionColno = 2
                strSheetname = "New Collectee Details"
            Else
                sheet = workbook.Worksheets.Item("Collectee Details")
                NewSectionColno = 0
                strSheetname = "Collectee Details"
            End If

            Dim DeducteeDetails As DevExpress.Spreadsheet.Range = sheet.GetDataRange()

            k = 0
            For r0 = 1 To DeducteeDetails.BottomRowIndex
                If Trim(sheet.Cells(r0, 0).DisplayText.ToString()) = "" And Trim(sheet.Cells(r0, 4 + NewSectionColno).DisplayText.ToString()) = "" Then
                    Exit For
                End If
                k = k + 1
            Next
            TotalDeducteeCount = k

            If TotalDeducteeCount > 50000.0 Then
                IsPremiumClient = PostDeducteeDetails(lblAssessName.Text, Microsoft.VisualBasic.Strings.Right(nQuarter, 1), FormName, TotalDeducteeCount)
                If IsPremiumClient = False Then
                    If TotalDeducteeCount > 100000.0 Then
                        MessageBox.Show("Total Deductee is more then 1,00,000 Premium subscription is required. Please Contact to your Vendor.", "Web-e-TDS")
                        Exit Sub
                    End If
                End If
            End If

            If Trim(sheet.Cells(3, 1).DisplayText.ToString()) = "" And Trim(sheet.Cells(4, 1).DisplayText.ToString()) <> "" Then
                sheet.Cells(3, 1).Value = "Delete This Row"
                For i As Integer = 1 To 5
                    sheet.Cells(3, i).FillColor = Color.Red
                Next
            Else
                CreateLog("ValidateDeductee Checking.. start", "Excel 27EQ", "ValidateDeductee")

                StartWaiting("")
                If k > 0 Then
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

                    sheet.Range("AZ4:AZ" & (k + 2).ToString).Formula = "=SUM(L4,M4,N4)"
                    sheet.Range("O4:O" & (k + 2).ToString).CopyFrom(sheet.Range("AZ4:AZ" & (k + 2).ToString), PasteSpecial.Values)
                    sheet.Range("AZ4:AZ" & (k + 2).ToString).Clear()
                End If
                For r0 = 2 To k
                    Dim drr As DataRow = DT.NewRow
                    Dim iTDSRate As Double = 0.0
                    dlTotalNoDeductee = r0 - 2

                    If Trim(sheet.Cells(r0, 0).DisplayText.ToString()) = "" Then
                        Exit For
                    End If
                    CheckSection = sheet.Cells(r0, 28 + NewSectionColno).DisplayText
                    If isPANModify = False Then
                        If (UCase(Trim(CheckSection)) = UCase("PAN Modify")) Then
                            isPANModify = True
                        End If
                    End If
                    If isModify = False Then
                        If (UCase(Trim(CheckSection)) = UCase("MODIFY")) Then
                            isModify = True
                        End If
                    End If
                    If isDeducteeAddition = False Then
                        If (UCase(Trim(CheckSection)) = UCase("ADD")) Then
                            isDeducteeAddition = True
                            isModify = True
                        End If
                    End If

                    StartWaiting("Total Collectee Row Is:" & k & " Current Row Is:" & iDeducteeInfo)
                    System.Windows.Forms.Application.DoEvents()
                    If UCase(Trim(CheckSection)) = "ADD" Or UCase(Trim(CheckSection)) = "MODIFY" Or UCase(Trim(CheckSection)) = UCase("PAN Modify") Then
                        For c0 = 0 To 47 + NewSectionColno
                            Select Case c0
                                Case 0
                                    sheet.Cells(r0, c0).FillColor = Color.White
                                    If UtilityFunction.DBNullToStr(sheet.Cells(r0, c0).DisplayText) = "" Then
                                        sheet.Cells(r0, c0).FillColor = Color.Red
                                        AddErrorInList(strSheetname, r0 + 1,
                                            sheet.Cells(r0, c0).DisplayText.ToString(),
                                            "Invalid Section.", sheet.Cells(r0, c0).GetReferenceA1().ToString, "0")
                                    Else
                                        Call CheckSectionDeductee27EQ(r0, c0)
                                    End If

                                    iRateAmount = sheet.Cells(r0, 16 + NewSectionColno).DisplayText

                                    sheet.Cells(r0, c0).SetValue(Trim(sheet.Cells(r0, c0).DisplayText.ToString()).ToUpper())
                                Case 1
                                    If AccYear >= 2026.0 Then
                                        If Not GetNewSection2025_Form27EQ(r0, sheet.Cells(r0, 0).DisplayText) Then
                                            sheet.Cells(r0, c0).FillColor = Color.Red
                                            AddErrorInList(strSheetname, r0 + 1,
                                                sheet.Cells(r0, c0).DisplayText.ToString(),
                                                "Invalid " & sheet.Cells(0, c0).DisplayText.ToString(),
                                                sheet.Cells(r0, c0).GetReferenceA1().ToString, "0")
                                        End If
                                        Dim strCode As String = UCase(UtilityFunction.DBNullToStr(sheet.Cells(r0, 2 + NewSectionColno).DisplayText))
                                        Dim strValue As String
                                        If strCode = "PANNOTAVBL" Or strCode = "PANAPPLIED" Or strCode = "PANINVALID" Then
                                            strValue = "10" 'For Reson for lower dedution
                                            If UtilityFunction.DBNullToStr(sheet.Cells(r0, c0 + NewSectionColno).DisplayText).Trim() = "" Then
                                                sheet.Cells(r0, c0 + NewSectionColno).Value = strValue
                                            End If
                                        Else
                                            strValue = CheckPartyStatus(r0, c0, strCode)
                                            If strValue <> "Invalid" And strValue <> "" Then
                                                sheet.Cells(r0, c0 + NewSectionColno).SetValue(strValue)
                                            End If
                                        End If

                                    Else
                                        If AccYear >= 2023.0 Then
                                            Dim strCode As String = UCase(UtilityFunction.DBNullToStr(sheet.Cells(r0, 2).DisplayText))
                                            Dim Res = CheckPartyStatus(r0, c0, strCode)
                                            If Res <> "Invalid" And Res <> "" Then
                                                sheet.Cells(r0, c0).Value = Res
                                            End If
                                        Else
                                            Call CheckDeducteeCode(r0, c0)
                                        End If
                                        iRateAmount = sheet.Cells(r0, 16).DisplayText
                                    End If
                                Case 2 + NewSectionColno
                                    sheet.Cells(r0, c0).SetValue(Trim(sheet.Cells(r0, c0).DisplayText.ToString()).ToUpper())
                                    iPanNo = Microsoft.VisualBasic.Strings.UCase(UtilityFunction.DBNullToStr(sheet.Cells(r0, c0).DisplayText))
                                    If IsValidPAN(iPanNo) = False Then
                                        sheet.Cells(r0, c0).FillColor = Color.Red
                                        AddErrorInList(strSheetname, r0 + 1,
                                            sheet.Cells(r0, c0).DisplayText.ToString(),
                                            "Invalid PAN", sheet.Cells(r0, c0).GetReferenceA1().ToString, "0")
                                    End If
                                Case 3 + NewSectionColno
                                    Call CheckPanRef(r0, c0)
                                Case 4 + NewSectionColno
                                    If UtilityFunction.DBNullToStr(sheet.Cells(r0, c0).DisplayText) = "" Then
                                        sheet.Cells(r0, c0).FillColor = Color.Red
                                        AddErrorInList(strSheetname, r0 + 1,
                                            sheet.Cells(r0, c0).DisplayText.ToString(),
                                            "Invalid Deductee Name", sheet.Cells(r0, c0).GetReferenceA1().ToString, "0")
                                    End If
                                Case 5 + NewSectionColno
                                Case 6 + NewSectionColno
                                    If UtilityFunction.DBNullToStr(sheet.Cells(r0, c0).DisplayText) = "" Then
                                        sheet.Cells(r0, c0).FillColor = Color.Red
                                        AddErrorInList(strSheetname, r0 + 1,
                                            sheet.Cells(r0, c0).DisplayText.ToString(),
                                            "Invalid Amount of payment/ credit", sheet.Cells(r0, c0).GetReferenceA1().ToString, "0")
                                    End If
                                    If UtilityFunction.DBNulltodouble(sheet.Cells(r0, c0).DisplayText) >= 0 Then
                                        dlDeducteeTotal = dlDeducteeTotal + UtilityFunction.DBNulltodouble(sheet.Cells(r0, c0).DisplayText)
                                    End If
                                    iRateAmount = sheet.Cells(r0, 16).DisplayText
                                Case 7 + NewSectionColno
                                    If UtilityFunction.DBNullToStr(sheet.Cells(r0, c0).DisplayText) = "" Then
                                        sheet.Cells(r0, c0).FillColor = Color.Red
                                        AddErrorInList(strSheetname, r0 + 1,
                                            sheet.Cells(r0, c0).DisplayText.ToString(),
                                            "Invalid Date on which amount paid / credited",
                                            sheet.Cells(r0, c0).GetReferenceA1().ToString, "0")
                                    Else
                                        If IsValidDate(UtilityFunction.DBNullToStr(sheet.Cells(r0, c0).DisplayText)) = False Then
                                            sheet.Cells(r0, c0).FillColor = Color.Red
                                            AddErrorInList(strSheetname, r0 + 1,
                                                sheet.Cells(r0, c0).DisplayText.ToString(),
                                                "Invalid Date on which amount paid / credited",
                                                sheet.Cells(r0, c0).GetReferenceA1().ToString, "0")
                                        End If
                                    End If
                                Case 8 + NewSectionColno
                                    If UtilityFunction.DBNullToStr(sheet.Cells(r0, 15 + NewSectionColno).DisplayText) <> "" Then
                                        NextYear = Val(AccYear) + 1
                                        strChallanTaxDepDate = "31/03/" & NextYear
                                    End If

                                    Dim mtax As Integer = Val(sheet.Cells(r0, 11 + NewSectionColno).DisplayText)
                                    If UtilityFunction.DBNullToStr(sheet.Cells(r0, c0).DisplayText) = "" Then
                                        If sheet.Cells(r0, 15 + NewSectionColno).DisplayText <> "" Then
                                            If CDate(UtilityFunction.DBNullToStr(sheet.Cells(r0, 15 + NewSectionColno).DisplayText)) = CDate(strChallanTaxDepDate) Then
                                                If AccYear < 2010 Then
                                                    sheet.Cells(r0, c0).SetValue("Y")
                                                Else
                                                    sheet.Cells(r0, c0).SetValue("N")
                                                End If
                                            Else
                                                sheet.Cells(r0, c0).SetValue("N")
                                            End If
                                        Else
                                            If sheet.Cells(r0, 15 + NewSectionColno).DisplayText = "" And mtax > 0 Then
                                                sheet.Cells(r0, c0).FillColor = Color.Red
                                                AddErrorInList(strSheetname, r0 + 1,
                                                    sheet.Cells(r0, c0).DisplayText.ToString(),
                                                    "Invalid Date on which tax deducted", sheet.Cells(r0, c0).GetReferenceA1().ToString, "0")
                                            End If
                                        End If
                                    End If
                                    iRateAmount = sheet.Cells(r0, 16 + NewSectionColno).DisplayText
                                Case 9 + NewSectionColno
                                    Dim StrFu As String = UtilityFunction.DBNullToStr(sheet.Cells(r0, 0).DisplayText)
                                    Call CheckRateAmount(r0, c0)

                                    Dim varDeduct As String = Microsoft.VisualBasic.Strings.UCase(UtilityFunction.DBNullToStr(sheet.Cells(r0, 20 + NewSectionColno).DisplayText))
                                    Dim varPartyStatus As String = UCase(UtilityFunction.DBNullToStr(sheet.Cells(r0, 2 + NewSectionColno).DisplayText))
                                    If AccYear > 2016.0 Then
                                        If varPartyStatus = "PANNOTAVBL" Or varPartyStatus = "PANINVALID" Or varPartyStatus = "PANAPPLIED" Then
                                            If StrFu.Trim().ToUpper() <> "R" Then
                                                If UtilityFunction.DBNulltodouble(sheet.Cells(r0, 9 + NewSectionColno).DisplayText) < 5 Then
                                                    sheet.Cells(r0, 9 + NewSectionColno).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, r0 + 1, sheet.Cells(r0, 9 + NewSectionColno).DisplayText.ToString(), "Invalid Rate", sheet.Cells(r0, 9 + NewSectionColno).GetReferenceA1().ToString, "0")
                                                End If
                                            End If

                                            If AccYear >= 2021.0 Then
                                                Dim StrNewHigher As Double
                                                StrNewHigher = GetHigherTCSRate27EQ(sheet.Cells(r0, 0).DisplayText.Trim())
                                                If StrNewHigher < 5 Then
                                                    StrNewHigher = 5
                                                End If
                                                If CDate(UtilityFunction.DBNullToStr(sheet.Cells(r0, 7 + NewSectionColno).DisplayText)) >= CDate("01/07/2021") And
                                                    varDeduct.ToUpper = "I" And
                                                    Val(sheet.Cells(r0, c0).DisplayText.Trim()) < StrNewHigher Then
                                                    sheet.Cells(r0, c0).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, r0 + 1, sheet.Cells(r0, c0).DisplayText.ToString(), "Invalid Higher deduction rate", sheet.Cells(r0, c0).GetReferenceA1().ToString, "0")
                                                End If
                                            End If
                                        End If
                                        If AccYear >= 2021.0 And varPartyStatus <> "PANNOTAVBL" And varPartyStatus <> "PANINVALID" And varPartyStatus <> "PANAPPLIED" Then
                                            Dim StrNewHigher As Double
                                            StrNewHigher = GetHigherTCSRate27EQ(sheet.Cells(r0, 0).DisplayText.Trim())
                                            If StrNewHigher < 5 Then
                                                StrNewHigher = 5
                                            End If
                                            If CDate(UtilityFunction.DBNullToStr(sheet.Cells(r0, 7 + NewSectionColno).DisplayText)) >= CDate("01/07/2021") And
                                                            varDeduct.ToUpper = "I" And
                                                            Val(sheet.Cells(r0, c0).DisplayText.Trim()) < StrNewHigher Then
                                                sheet.Cells(r0, c0).FillColor = Color.Red
                                                AddErrorInList(strSheetname, r0 + 1, sheet.Cells(r0, c0).DisplayText.ToString(), "Invalid Higher deduction rate", sheet.Cells(r0, c0).GetReferenceA1().ToString, "0")
                                            End If
                                        End If
                                    End If
                                    iRateAmount = sheet.Cells(r0, 16 + NewSectionColno).DisplayText
                                Case 10 + NewSectionColno
                                    sheet.Cells(r0, c0).SetValue("")
                                Case 11 + NewSectionColno
                                    Call CheckAmount(r0, c0)
                                    drr("TDS") = UtilityFunction.DBNullTodecimal(sheet.Cells(r0, 11 + NewSectionColno).DisplayText)
                                    If InStr(sheet.Cells(r0, c0).DisplayText.ToString(), ".") > 0 Then
                                        If Len(sheet.Cells(r0, c0).DisplayText.ToString()) - 2 > InStr(sheet.Cells(r0, c0).DisplayText.ToString(), ".") Then
                                            sheet.Cells(r0, c0).FillColor = Color.Red
                                            TotalError = TotalError + 1
                                            AddErrorInList(strSheetname, r0 + 1, sheet.Cells(r0, c0).DisplayText.ToString(), "Invalid TDS", sheet.Cells(r0, c0).GetReferenceA1().ToString, "0")
                                        End If
                                    End If
                                    iRateAmount = sheet.Cells(r0, 16 + NewSectionColno).DisplayText
                                Case 12 + NewSectionColno
                                    Call CheckAmount(r0, c0)
                                    If InStr(sheet.Cells(r0, c0).DisplayText.ToString(), ".") > 0 Then
                                        If Len(sheet.Cells(r0, c0).DisplayText.ToString()) - 2 > InStr(sheet.Cells(r0, c0).DisplayText.ToString(), ".") Then
                                            sheet.Cells(r0, c0).FillColor = Color.Red
                                            AddErrorInList(strSheetname, r0 + 1, sheet.Cells(r0, c0).DisplayText.ToString(), "Invalid Surcharge", sheet.Cells(r0, c0).GetReferenceA1().ToString, "0")
                                        End If
                                    End If
                                    drr("Surcharge") = UtilityFunction.DBNullTodecimal(sheet.Cells(r0, c0).DisplayText)
                                    iRateAmount = sheet.Cells(r0, 16 + NewSectionColno).DisplayText
                                Case 13 + NewSectionColno
                                    Call CheckAmount(r0, c0)
                                    If InStr(sheet.Cells(r0, c0).DisplayText.ToString(), ".") > 0 Then
                                        If Len(sheet.Cells(r0, c0).DisplayText.ToString()) - 2 > InStr(sheet.Cells(r0, c0).DisplayText.ToString(), ".") Then
                                            sheet.Cells(r0, c0).FillColor = Color.Red
                                            AddErrorInList(strSheetname, r0 + 1, sheet.Cells(r0, c0).DisplayText.ToString(), "Invalid Education Cess", sheet.Cells(r0, c0).GetReferenceA1().ToString, "0")
                                        End If
                                    End If
                                    drr("EducationCess") = UtilityFunction.DBNullTodecimal(sheet.Cells(r0, c0).DisplayText)
                                    iRateAmount = sheet.Cells(r0, 16 + NewSectionColno).DisplayText
                                Case 14 + NewSectionColno
                                    sheet.Cells(r0, c0).FillColor = Color.White
                                    sheet.Cells(r0, c0).SetValue(UtilityFunction.DBNullTodecimal(sheet.Cells(r0,
                                                                    11 + NewSectionColno).DisplayText) +
                                                                    UtilityFunction.DBNullTodecimal(sheet.Cells(r0,
                                                                    12 + NewSectionColno).DisplayText) +
                                                                    UtilityFunction.DBNullTodecimal(sheet.Cells(r0,
                                                                    13 + NewSectionColno).DisplayText))

                                    dlTotalAmountofPayment = dlTotalAmountofPayment + Val(sheet.Cells(r0, c0).DisplayText.ToString())

                                    Call CheckAmount(r0, c0)
                                    If InStr(sheet.Cells(r0, c0).DisplayText.ToString(), ".") > 0 Then
                                        If Len(sheet.Cells(r0, c0).DisplayText.ToString()) - 2 > InStr(sheet.Cells(r0, c0).DisplayText.ToString(), ".") Then
                                            sheet.Cells(r0, c0).FillColor = Color.Red
                                            AddErrorInList(strSheetname, r0 + 1, sheet.Cells(r0, c0).DisplayText.ToString(), "Invalid Total Amount of tax deducted", sheet.Cells(r0, c0).GetReferenceA1().ToString, "0")
                                        End If
                                    End If
                                    iRateAmount = sheet.Cells(r0, 16 + NewSectionColno).DisplayText
                                    drr("TotalTaxDeducted") = UtilityFunction.DBNullTodecimal(sheet.Cells(r0, c0).DisplayText)
                                Case 15 + NewSectionColno
                                    iTDSRate = Val(sheet.Cells(r0, 11 + NewSectionColno).DisplayText.ToString())
                                    If (Val(sheet.Cells(r0, 9 + NewSectionColno).DisplayText.ToString()) = 0.0 Or
                                        iTDSRate = 0.0) Then
                                        sheet.Cells(r0, c0).SetValue("")
                                    End If
                                    If Val(sheet.Cells(r0, 11 + NewSectionColno).DisplayText.ToString()) > 0.0 And Val(sheet.Cells(r0, c0).DisplayText.ToString()) = 0.0 Then
                                        sheet.Cells(r0, c0).FillColor = Color.Red
                                        AddErrorInList(strSheetname, r0 + 1, sheet.Cells(r0, c0).DisplayText.ToString(), "Invalid Date on which tax deducted", sheet.Cells(r0, c0).GetReferenceA1().ToString, "0")
                                    ElseIf Val(sheet.Cells(r0, c0).DisplayText.ToString()) = 0.0 Then
                                        sheet.Cells(r0, c0).SetValue("")
                                    ElseIf Val(sheet.Cells(r0, 9 + NewSectionColno).DisplayText.ToString()) = 0.0 Then
                                        sheet.Cells(r0, c0).SetValue("")
                                    Else
                                        Call CheckQuarterDate(r0, c0)
                                    End If
                                    CheckRateAmountNill(r0)
                                    iRateAmount = sheet.Cells(r0, 16 + NewSectionColno).DisplayText
                                Case 16 + NewSectionColno
                                    sheet.Cells(r0, c0).FillColor = Color.White
                                    Call CheckAmount(r0, c0)
                                    Call checkDepositAmtValidation(r0, c0)
                                    If InStr(sheet.Cells(r0, c0).DisplayText.ToString(), ".") > 0 Then
                                        If Len(sheet.Cells(r0, c0).DisplayText.ToString()) - 2 > InStr(sheet.Cells(r0, c0).DisplayText.ToString(), ".") Then
                                            sheet.Cells(r0, c0).FillColor = Color.Red
                                            AddErrorInList(strSheetname, r0 + 1, sheet.Cells(r0, c0).DisplayText.ToString(), "Invalid Total tax deposited", sheet.Cells(r0, c0).GetReferenceA1().ToString, "0")
                                        End If
                                    End If
                                    drr("TotalTaxDeposited") = UtilityFunction.DBNullTodecimal(sheet.Cells(r0, c0).DisplayText)
                                Case 17 + NewSectionColno
                                    sheet.Cells(r0, c0).FillColor = Color.White
                                    Call checkBankCode(r0, c0)
                                Case 18 + NewSectionColno
                                Case 19 + NewSectionColno
                                    sheet.Cells(r0, c0).FillColor = Color.White
                                    If IsChallanNoAvailable(r0, c0) = False Then
                                        sheet.Cells(r0, c0).FillColor = Color.Red
                                        AddErrorInList(strSheetname, r0 + 1, sheet.Cells(r0, c0).DisplayText.ToString(), "Invalid Challan Serial No. (as per Challan detail)", sheet.Cells(r0, c0).GetReferenceA1().ToString, "0")
                                    End If
                                    If Val(sheet.Cells(r0, 16 + NewSectionColno).DisplayText.ToString()) > 0 Then
                                        If sheet.Cells(r0, c0).DisplayText.ToString() = "" Then
                                            sheet.Cells(r0, c0).FillColor = Color.Red
                                            AddErrorInList(strSheetname, r0 + 1, sheet.Cells(r0, c0).DisplayText.ToString(), "Invalid Challan Serial No. (as per Challan detail) ", sheet.Cells(r0, c0).GetReferenceA1().ToString, "0")
                                        End If
                                    End If
                                    drr("ChallanNo") = Val(UtilityFunction.DBNullToStr(sheet.Cells(r0, c0).DisplayText))
                                Case 20 + NewSectionColno
                                    Dim varDeduct As String = UtilityFunction.DBNullToStr(sheet.Cells(r0, 0).DisplayText)
                                    partyStatus = UtilityFunction.DBNullToStr(sheet.Cells(r0, 2 + NewSectionColno).DisplayText)

                                    Call checkForNonDeduction(r0, c0)

                                    Dim mtax As Integer = Val(sheet.Cells(r0, 11 + NewSectionColno).DisplayText)

                                    Dim varNDA As String = Microsoft.VisualBasic.Strings.UCase(UtilityFunction.DBNullToStr(sheet.Cells(r0, 44 + NewSectionColno).DisplayText))
                                    iTDSRate = 0.0
                                    iTDSRate = Val(sheet.Cells(r0, 6 + NewSectionColno).DisplayText.ToString())
                                    CurrentVal = Microsoft.VisualBasic.Strings.UCase(UtilityFunction.DBNullToStr(sheet.Cells(r0, c0).DisplayText))
                                    If AccYear >= 2026.0 Then
                                        Dim strSelction As String = ""
                                        strSelction = sheet.Cells(r0, 2).DisplayText
                                        If partyStatus = "PANNOTAVBL" Or partyStatus = "PANINVALID" Or partyStatus = "PANAPPLIED" Then
                                            If CurrentVal <> "C" Then
                                                sheet.Cells(r0, c0).FillColor = Color.Red
                                                AddErrorInList(strSheetname, r0 + 1, sheet.Cells(r0, c0).DisplayText.ToString(), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(r0, c0).GetReferenceA1().ToString, "0")
                                            ElseIf CurrentVal = "" Then
                                                sheet.Cells(r0, c0).FillColor = Color.Red
                                                AddErrorInList(strSheetname, r0 + 1, sheet.Cells(r0, c0).DisplayText.ToString(), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(r0, c0).GetReferenceA1().ToString, "0")
                                            End If
                                        Else
                                            If CurrentVal = "A" Or CurrentVal = "C" Then
                                                Dim listAArr As String() = New String() {"1068", "1069", "1070", "1071", "1072", "1073", "1074", "1075", "1076", "1077", "1078", "1079", "1080", "1081", "1082", "1083", "1084", "1085", "1086", "1087", "1088", "1089", "1090", "1091", "1092"}

                                                If listAArr.Contains(strSelction) = False Then
                                                    sheet.Cells(r0, c0).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, r0 + 1, sheet.Cells(r0, c0).DisplayText.ToString(), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(r0, c0).GetReferenceA1().ToString, "0")
                                                End If
                                            ElseIf CurrentVal = "B" Then
                                                Dim listBArr As String() = New String() {"1068", "1069", "1070", "1071", "1072", "1073", "1074"}
                                                If listBArr.Contains(strSelction) = False Then
                                                    sheet.Cells(r0, c0).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, r0 + 1, sheet.Cells(r0, c0).DisplayText.ToString(), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(r0, c0).GetReferenceA1().ToString, "0")
                                                End If
                                            ElseIf CurrentVal = "F" Then
                                                Dim listFArr As String() = New String() {"1086", "1087", "1088", "1089"}
                                                If listFArr.Contains(strSelction) = False Then
                                                    sheet.Cells(r0, c0).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, r0 + 1, sheet.Cells(r0, c0).DisplayText.ToString(), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(r0, c0).GetReferenceA1().ToString, "0")
                                                End If
                                            ElseIf CurrentVal = "K" Or CurrentVal = "Y" Then
                                                Dim listKArr As String() = New String() {"1086", "1087"}
                                                If listKArr.Contains(strSelction) = False Then
                                                    sheet.Cells(r0, c0).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, r0 + 1, sheet.Cells(r0, c0).DisplayText.ToString(), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(r0, c0).GetReferenceA1().ToString, "0")
                                                End If
                                            ElseIf CurrentVal = "Z" Then
                                                Dim listZArr As String() = New String() {"1075", "1076", "1077", "1078", "1079", "1080", "1081", "1082", "1083", "1084", "1085"}
                                                If listZArr.Contains(strSelction) = False Then
                                                    sheet.Cells(r0, c0).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, r0 + 1, sheet.Cells(r0, c0).DisplayText.ToString(), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(r0, c0).GetReferenceA1().ToString, "0")
                                                End If
                                            End If
                                        End If
                                    Else
                                        If CurrentVal = "C" Then
                                            If partyStatus = "PANNOTAVBL" Or partyStatus = "PANINVALID" Or partyStatus = "PANAPPLIED" Then
                                                If AccYear > 2016.0 Then
                                                    If CurrentVal = "C" Then
                                                        sheet.Cells(r0, c0).FillColor = Color.White
                                                    ElseIf CurrentVal = "" Then
                                                        sheet.Cells(r0, c0).FillColor = Color.Red
                                                        AddErrorInList(strSheetname, r0 + 1, sheet.Cells(r0, c0).DisplayText.ToString(), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(r0, c0).GetReferenceA1().ToString, "0")
                                                    Else
                                                        sheet.Cells(r0, c0).FillColor = Color.Red
                                                        AddErrorInList(strSheetname, r0 + 1, sheet.Cells(r0, c0).DisplayText.ToString(), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(r0, c0).GetReferenceA1().ToString, "0")
                                                    End If
                                                End If
                                                If varDeduct.Trim().ToUpper() = "P" Then
                                                    If UtilityFunction.DBNulltodouble(sheet.Cells(r0, 9 + NewSectionColno).DisplayText) < 5 Then
                                                        sheet.Cells(r0, 9 + NewSectionColno).FillColor = Color.Red
                                                        AddErrorInList(strSheetname, r0 + 1, sheet.Cells(r0, 9 + NewSectionColno).DisplayText.ToString(), "Invalid Rate", sheet.Cells(r0, 9 + NewSectionColno).GetReferenceA1().ToString, "0")
                                                    End If
                                                ElseIf varDeduct.Trim().ToUpper() = "Q" Or varDeduct.Trim().ToUpper() = "O" Then
                                                    If UtilityFunction.DBNulltodouble(sheet.Cells(r0, 9 + NewSectionColno).DisplayText) < 10 Then
                                                        sheet.Cells(r0, 9 + NewSectionColno).FillColor = Color.Red
                                                        AddErrorInList(strSheetname, r0 + 1, sheet.Cells(r0, 9 + NewSectionColno).DisplayText.ToString(), "Invalid Rate", sheet.Cells(r0, 9 + NewSectionColno).GetReferenceA1().ToString, "0")
                                                    End If
                                                End If
                                                If varDeduct.Trim().ToUpper() = "R" Then
                                                    If CDate(Trim(sheet.Cells(r0, 7 + NewSectionColno).DisplayText.ToString())) < CDate("01/04/2021") Then
                                                        If UtilityFunction.DBNulltodouble(sheet.Cells(r0, 9 + NewSectionColno).DisplayText) > 1 Then
                                                            sheet.Cells(r0, 9 + NewSectionColno).FillColor = Color.Red
                                                            AddErrorInList(strSheetname, r0 + 1, sheet.Cells(r0, 9 + NewSectionColno).DisplayText.ToString(), "Invalid Rate", sheet.Cells(r0, 9 + NewSectionColno).GetReferenceA1().ToString, "0")
                                                        End If
                                                    End If
                                                End If
                                                If varDeduct.Trim().ToUpper() <> "P" And varDeduct.Trim().ToUpper() <> "Q" And varDeduct.Trim().ToUpper() <> "O" And varDeduct.Trim().ToUpper() <> "R" Then
                                                    If UtilityFunction.DBNulltodouble(sheet.Cells(r0, 9 + NewSectionColno).DisplayText) < 5 Then
                                                        sheet.Cells(r0, 9 + NewSectionColno).FillColor = Color.Red
                                                        AddErrorInList(strSheetname, r0 + 1, sheet.Cells(r0, 9 + NewSectionColno).DisplayText.ToString(), "Invalid Rate", sheet.Cells(r0, 9 + NewSectionColno).GetReferenceA1().ToString, "0")
                                                    End If
                                                End If
                                            End If
                                        ElseIf CurrentVal <> "" Then
                                            If varNDA.ToUpper() = "NO" And CurrentVal = "I" Then
                                                sheet.Cells(r0, c0).FillColor = Color.Red
                                                AddErrorInList(strSheetname, r0 + 1, sheet.Cells(r0, c0).DisplayText.ToString(), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(r0, c0).GetReferenceA1().ToString, "0")
                                            ElseIf CurrentVal <> "A" And CurrentVal <> "I" And varDeduct.Trim().ToUpper() <> "R" And mtax > 0 Then
                                                sheet.Cells(r0, c0).FillColor = Color.Red
                                                AddErrorInList(strSheetname, r0 + 1, sheet.Cells(r0, c0).DisplayText.ToString(), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(r0, c0).GetReferenceA1().ToString, "0")
                                            End If
                                            If varDeduct.Trim().ToUpper() = "O" Then
                                                If (CurrentVal <> "D" And CurrentVal <> "E" And CurrentVal <> "F" And CurrentVal <> "C" And CurrentVal <> "I") Then
                                                    sheet.Cells(r0, c0).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, r0 + 1, sheet.Cells(r0, c0).DisplayText.ToString(), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(r0, c0).GetReferenceA1().ToString, "0")
                                                End If
                                            ElseIf varDeduct.Trim().ToUpper() = "P" Or varDeduct.Trim().ToUpper() = "Q" Then
                                                If (CurrentVal <> "C" And CurrentVal <> "D" And CurrentVal <> "E" And CurrentVal <> "F" And CurrentVal <> "I") Then
                                                    sheet.Cells(r0, c0).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, r0 + 1, sheet.Cells(r0, c0).DisplayText.ToString(), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(r0, c0).GetReferenceA1().ToString, "0")
                                                End If
                                            ElseIf varDeduct.Trim().ToUpper() = "R" Then
                                                If Val(sheet.Cells(r0, 6 + NewSectionColno).DisplayText) > 5000000.0 And mtax = 0 Then
                                                    If (CurrentVal <> "G" And CurrentVal <> "H") Then
                                                        sheet.Cells(r0, c0).FillColor = Color.Red
                                                        AddErrorInList(strSheetname, r0 + 1, sheet.Cells(r0, c0).DisplayText.ToString(), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(r0, c0).GetReferenceA1().ToString, "0")
                                                    End If
                                                ElseIf CDate(UtilityFunction.DBNullToStr(sheet.Cells(r0, 7 + NewSectionColno).DisplayText)) < CDate("01/10/2024") And CurrentVal.ToUpper() = "J" Then
                                                    sheet.Cells(r0, c0).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, r0 + 1, sheet.Cells(r0, c0).DisplayText.ToString(), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(r0, c0).GetReferenceA1().ToString, "0")
                                                End If
                                            ElseIf (CurrentVal <> "A" And CurrentVal <> "B" And CurrentVal <> "F" And CurrentVal <> "G" And CurrentVal <> "H" And CurrentVal <> "I") Then
                                                sheet.Cells(r0, c0).FillColor = Color.Red
                                                AddErrorInList(strSheetname, r0 + 1, sheet.Cells(r0, c0).DisplayText.ToString(), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(r0, c0).GetReferenceA1().ToString, "0")
                                            End If
                                        ElseIf CurrentVal = "" And iTDSRate > 0 And mtax > 0 Then
                                            If partyStatus = "PANNOTAVBL" Or partyStatus = "PANINVALID" Or partyStatus = "PANAPPLIED" Then
                                                sheet.Cells(r0, c0).FillColor = Color.Red
                                                AddErrorInList(strSheetname, r0 + 1, sheet.Cells(r0, c0).DisplayText.ToString(), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(r0, c0).GetReferenceA1().ToString, "0")
                                            End If
                                        ElseIf CurrentVal = "" And iTDSRate = 0.0 And mtax = 0 Then
                                            If partyStatus = "PANNOTAVBL" Or partyStatus = "PANINVALID" Or partyStatus = "PANAPPLIED" Then

                                            End If
                                        End If

                                        If sheet.Cells(r0, 15 + NewSectionColno).DisplayText.ToString() <> "" Then
                                            If CDate(UtilityFunction.DBNullToStr(sheet.Cells(r0, 15 + NewSectionColno).DisplayText)) >= CDate("14/05/2020") And
                                                CDate(UtilityFunction.DBNullToStr(sheet.Cells(r0, 15 + NewSectionColno).DisplayText)) < CDate("01/04/2021") Then
                                                If Val(sheet.Cells(r0, 6 + NewSectionColno).DisplayText) > 0.0 Then
                                                    If CheckNewTDSRate27EQ(sheet.Cells(r0, 0).DisplayText.ToString(), sheet.Cells(r0, 9 + NewSectionColno).DisplayText.ToString()) = False Then
                                                        If CurrentVal = "" Then
                                                            sheet.Cells(r0, c0).FillColor = Color.Red
                                                            AddErrorInList(strSheetname, r0 + 1, sheet.Cells(r0, c0).DisplayText.ToString(), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(r0, c0).GetReferenceA1().ToString, "0")
                                                        End If
                                                    End If
                                                End If
                                            Else
                                                If Val(sheet.Cells(r0, 6 + NewSectionColno).DisplayText) > 0.0 Then
                                                    If CheckNewTDSRate27EQBefore14May20(sheet.Cells(r0, 0).DisplayText.ToString(), sheet.Cells(r0, 9 + NewSectionColno).DisplayText.ToString()) = False Then
                                                        If CurrentVal = "" Then
                                                            sheet.Cells(r0, c0).FillColor = Color.Red
                                                            AddErrorInList(strSheetname, r0 + 1, sheet.Cells(r0, c0).DisplayText.ToString(), "Invalid Reason for Lower / Higher Deduction", sheet.Cells(r0, c0).GetReferenceA1().ToString, "0")
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If

                                Case 21 + NewSectionColno, 22 + NewSectionColno,
                                23 + NewSectionColno, 24 + NewSectionColno,
                                25 + NewSectionColno, 26 + NewSectionColno,
                                27 + NewSectionColno, 29 + NewSectionColno,
                                31 + NewSectionColno, 32 + NewSectionColno, 33 + NewSectionColno, 34 + NewSectionColno, 35 + NewSectionColno, 36 + NewSectionColno, 38 + NewSectionColno, 40 + NewSectionColno, 41 + NewSectionColno, 42 + NewSectionColno, 43 + NewSectionColno, 44 + NewSectionColno, 45 + NewSectionColno, 46 + NewSectionColno
                                    If c0 = 21 + NewSectionColno Then
                                    ElseIf c0 = 33 + NewSectionColno Then '==============B2

                                        If Val(AccYear) >= 2026.0 Then
                                            sheet.Cells(r0, 33 + NewSectionColno).SetValue("Yes")
                                        End If
                                    ElseIf c0 = 43 + NewSectionColno Then
                                        partyStatus = UtilityFunction.DBNullToStr(sheet.Cells(r0, 2 + NewSectionColno).DisplayText)
                                        CurrentVal = Microsoft.VisualBasic.Strings.UCase(UtilityFunction.DBNullToStr(sheet.Cells(r0, c0).DisplayText))
                                        If AccYear >= 2017.0 Then
                                            If UCase(partyStatus) = "PANNOTAVBL" Or UCase(partyStatus) = "PANINVALID" Or UCase(partyStatus) = "PANAPPLIED" Then
                                                If CurrentVal = "" Then
                                                    sheet.Cells(r0, c0).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, r0 + 1, sheet.Cells(r0, c0).DisplayText.ToString(), "Invalid Whether Collectee is Non -Resident", sheet.Cells(r0, c0).GetReferenceA1().ToString, "0")
                                                ElseIf UCase(CurrentVal) = "YES" Or UCase(CurrentVal) = "NO" Then

                                                End If
                                            End If
                                        End If
                                        If AccYear >= 2026.0 Then
                                            If CurrentVal = "" Then
                                                sheet.Cells(r0, c0).FillColor = Color.Red
                                                AddErrorInList(strSheetname, r0 + 1, sheet.Cells(r0, c0).DisplayText.ToString(), "Invalid Whether Collectee is Non -Resident", sheet.Cells(r0, c0).GetReferenceA1().ToString, "0")
                                            ElseIf UCase(CurrentVal) = "YES" Or UCase(CurrentVal) = "NO" Then

                                            End If
                                        End If
                                    ElseIf c0 = 44 + NewSectionColno Then
                                        If AccYear >= 2017.0 Then
                                            CurrentVal = Microsoft.VisualBasic.Strings.UCase(UtilityFunction.DBNullToStr(sheet.Cells(r0, c0).DisplayText))

                                            If UtilityFunction.DBNullToStr(sheet.Cells(r0, 43 + NewSectionColno).DisplayText).ToUpper() = "YES" Then
                                                If CurrentVal = "" Then
                                                    sheet.Cells(r0, c0).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, r0 + 1, sheet.Cells(r0, c0).DisplayText.ToString(), "Invalid Permanent Establishment in India", sheet.Cells(r0, c0).GetReferenceA1().ToString, "0")
                                                End If
                                            End If
                                        End If
                                    ElseIf c0 = 45 + NewSectionColno Then
                                        If AccYear >= 2023.0 Then
                                            If UtilityFunction.DBNullToStr(sheet.Cells(r0, 45 + NewSectionColno).DisplayText) = "" Then
                                                sheet.Cells(r0, c0).FillColor = Color.Red
                                                AddErrorInList(strSheetname, r0 + 1, sheet.Cells(r0, c0).DisplayText.ToString(), "Invalid Whether deductee opting out of taxation regime u/s 115BAC (1A)", sheet.Cells(r0, c0).GetReferenceA1().ToString, "0")
                                            End If
                                        End If
                                    End If
                                    If c0 = 33 + NewSectionColno Then '==============B1
                                        CheckSection = sheet.Cells(r0, 28 + NewSectionColno).DisplayText.ToString()
                                        Dim fillbg As String = "A" & (r0 + 1) & ":S" & (r0 + 1)
                                        Dim fillbg1 As String = "AD" & (r0 + 1) & ":AS" & (r0 + 1)
                                        Dim fillbg2 As String = "U" & (r0 + 1) & ":U" & (r0 + 1)
                                        If AccYear >= 2026.0 Then
                                            fillbg2 = "W" & (r0 + 1) & ":W" & (r0 + 1)
                                            fillbg1 = "AJ" & (r0 + 1) & ":AV" & (r0 + 1)
                                        End If
                                        If CheckSection.Trim().ToUpper() = "Modify".ToUpper() Then
                                            sheet.Range(fillbg).FillColor = Color.Yellow
                                            sheet.Range(fillbg2).FillColor = Color.Yellow
                                            sheet.Range(fillbg1).FillColor = Color.Yellow
                                        ElseIf CheckSection.Trim().ToUpper() = "Add".ToUpper() Then
                                            fillbg = "A" & (r0 + 1) & ":U" & (r0 + 1)
                                            If AccYear >= 2026.0 Then
                                                fillbg = "A" & (r0 + 1) & ":W" & (r0 + 1)
                                            End If
                                            sheet.Range(fillbg).FillColor = Color.LightGreen
                                            sheet.Range(fillbg1).FillColor = Color.LightGreen
                                        ElseIf CheckSection.Trim().ToUpper() = "Pan Modify".ToUpper() Then
                                            Dim fillbg3 = "C" & (r0 + 1) & ":C" & (r0 + 1)
                                            If AccYear >= 2026.0 Then
                                                fillbg3 = "E" & (r0 + 1) & ":E" & (r0 + 1)
                                            End If
                                            sheet.Range(fillbg3).FillColor = Color.Yellow
                                        End If
                                    ElseIf c0 = 34 + NewSectionColno Then
                                        If IsValidDate(UtilityFunction.DBNullToStr(sheet.Cells(r0, 7 + NewSectionColno).DisplayText)) AndAlso CDate(UtilityFunction.DBNullToStr(sheet.Cells(r0, 7 + NewSectionColno).DisplayText)) >= CDate("01/10/2020") Then
                                            Dim strDeductionReson = Microsoft.VisualBasic.Strings.UCase(UtilityFunction.DBNullToStr(sheet.Cells(r0, 20 + NewSectionColno).DisplayText))
                                            If strDeductionReson = "F" Or strDeductionReson = "G" Then
                                                If sheet.Cells(r0, c0).DisplayText.Trim().ToUpper() <> "YES" And sheet.Cells(r0, c0).DisplayText.Trim().ToUpper() <> "NO" Then
                                                    sheet.Cells(r0, c0).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, r0 + 1,
                                                     sheet.Cells(r0, c0).DisplayText.ToString(),
                                                     "Invalid whether TDS Deducted",
                                                      sheet.Cells(r0, c0).GetReferenceA1().ToString, "0")
                                                End If
                                            End If
                                        End If
                                    ElseIf c0 = 35 + NewSectionColno Then
                                        If sheet.Cells(r0, 35 + NewSectionColno).DisplayText <> "" Then
                                            If Not IsNumeric(sheet.Cells(r0, 35 + NewSectionColno).DisplayText) Then
                                                sheet.Cells(r0, c0).FillColor = Color.Red
                                                AddErrorInList(strSheetname, r0 + 1,
                                                sheet.Cells(r0, c0).DisplayText.ToString(),
                                                "Invalid Challan Number",
                                                 sheet.Cells(r0, c0).GetReferenceA1().ToString, "0")
                                            End If
                                        End If

                                        If IsValidDate(UtilityFunction.DBNullToStr(sheet.Cells(r0, 7 + NewSectionColno).DisplayText)) AndAlso CDate(UtilityFunction.DBNullToStr(sheet.Cells(r0, 7 + NewSectionColno).DisplayText)) >= CDate("01/10/2020") Then
                                            If sheet.Cells(r0, 34 + NewSectionColno).DisplayText.Trim().ToUpper() = "YES" And sheet.Cells(r0, c0).DisplayText = "" Then
                                                sheet.Cells(r0, c0).FillColor = Color.Red
                                                AddErrorInList(strSheetname, r0 + 1,
                                                 sheet.Cells(r0, c0).DisplayText.ToString(),
                                                 "Invalid Challan Number",
                                                  sheet.Cells(r0, c0).GetReferenceA1().ToString, "0")
                                            ElseIf sheet.Cells(r0, 34 + NewSectionColno).DisplayText.Trim().ToUpper() = "YES" And sheet.Cells(r0, c0).DisplayText.Trim().Length > 5 Then
                                                sheet.Cells(r0, c0).FillColor = Color.Red
                                                AddErrorInList(strSheetname, r0 + 1,
                                                 sheet.Cells(r0, c0).DisplayText.ToString(),
                                                 "Invalid Challan Number",
                                                  sheet.Cells(r0, c0).GetReferenceA1().ToString, "0")
                                            End If
                                            If sheet.Cells(r0, 34 + NewSectionColno).DisplayText.Trim().ToUpper() = "NO" And sheet.Cells(r0, c0).DisplayText.Trim().Length > 0 Then
                                                sheet.Cells(r0, c0).FillColor = Color.Red
                                                AddErrorInList(strSheetname, r0 + 1,
                                                 sheet.Cells(r0, c0).DisplayText.ToString(),
                                                 "Invalid Challan Number",
                                                  sheet.Cells(r0, c0).GetReferenceA1().ToString, "0")
                                            End If
                                        End If
                                    ElseIf c0 = 36 + NewSectionColno Then
                                        '==============Date of payment Q
                                        If IsValidDate(UtilityFunction.DBNullToStr(sheet.Cells(r0, 7 + NewSectionColno).DisplayText)) AndAlso CDate(UtilityFunction.DBNullToStr(sheet.Cells(r0, 7 + NewSectionColno).DisplayText)) >= CDate("01/10/2020") Then
                                            If sheet.Cells(r0, 34 + NewSectionColno).DisplayText.Trim().ToUpper() = "YES" And sheet.Cells(r0, c0).DisplayText = "" Then
                                                sheet.Cells(r0, c0).FillColor = Color.Red
                                                AddErrorInList(strSheetname, r0 + 1,
                                                 sheet.Cells(r0, c0).DisplayText.ToString(),
                                                 "Invalid Date of payment",
                                                  sheet.Cells(r0, c0).GetReferenceA1().ToString, "0")
                                            End If
                                            If sheet.Cells(r0, 34 + NewSectionColno).DisplayText.Trim().ToUpper() = "NO" And sheet.Cells(r0, c0).DisplayText <> "" Then
                                                sheet.Cells(r0, c0).FillColor = Color.Red
                                                AddErrorInList(strSheetname, r0 + 1,
                                                 sheet.Cells(r0, c0).DisplayText.ToString(),
                                                 "Invalid Date of payment",
                                                  sheet.Cells(r0, c0).GetReferenceA1().ToString, "0")
                                            End If

                                        End If
                                    ElseIf c0 = 42 + NewSectionColno Then 'Certificate no
                                        If AccYear > 2012.0 Then
                                            If Microsoft.VisualBasic.Strings.UCase(UtilityFunction.DBNullToStr(sheet.Cells(r0, 20 + NewSectionColno).DisplayText)) = "A" Then
                                                If UtilityFunction.DBNullToStr(sheet.Cells(r0, c0).DisplayText) = "" Then
                                                    sheet.Cells(r0, c0).FillColor = Color.Red
                                                    AddErrorInList(strSheetname, r0 + 1,
                                                    sheet.Cells(r0, c0).DisplayText.ToString(),
                                                    "Invalid Certificate Number",
                                                        sheet.Cells(r0, c0).GetReferenceA1().ToString, "0")
                                                End If
                                            ElseIf Microsoft.VisualBasic.Strings.UCase(UtilityFunction.DBNullToStr(sheet.Cells(r0, 20 + NewSectionColno).DisplayText)) = "B" Then
                                                sheet.Cells(r0, c0).SetValue("")
                                            End If
                                        End If
                                    End If
                                Case 28 + NewSectionColno

                                Case Else
                            End Select
                        Next
                    End If
                    iDeducteeInfo = iDeducteeInfo + 1
                    DT.Rows.Add(drr)
                Next
                If k > 0 Then
                    DT.AcceptChanges()
                End If

                If Val(Trim(sheet.Cells(k + 1, 14 + NewSectionColno).DisplayText.ToString())) = 0.0 Then
                    sheet.Cells(k + 1, 14 + NewSectionColno).SetValue("")
                End If
                If Val(Trim(sheet.Cells(k + 1, 16 + NewSectionColno).DisplayText.ToString())) = 0.0 Then
                    sheet.Cells(k + 1, 16 + NewSectionColno).SetValue("")
                End If

                If dlTotalNoDeductee = 0.0 Then
                    If Trim(sheet.Cells(2, 0).DisplayText.ToString()) <> "" And Trim(sheet.Cells(2, 4 + NewSectionColno).DisplayText.ToString()) <> "" And Trim(sheet.Cells(2, 2 + NewSectionColno).DisplayText.ToString()) <> "" Then
                        dlTotalNoDeductee = 1.0
                    End If
                End If
                FinishWaiting()

                CreateLog("ValidateDeductee Checking.. End", "Excel 27EQ", "ValidateDeductee")

            End If
        Catch ex As Exception
            CreateLog(ex, "Excel 27EQ", "ValidateDeductee27EQ")
            FinishWaiting()
            MsgBox(ex.Message.ToString())
        End Try
        CreateLog("Test 1", "Excel 27EQ", "ValidateDeductee")
    End Sub

End Class
