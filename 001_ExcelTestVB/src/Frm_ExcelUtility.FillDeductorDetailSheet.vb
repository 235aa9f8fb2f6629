' Copies the deductor record held in Deductordetails onto a fixed grid of cells in one worksheet
' of the shared workbook, along with header values from FHH and the path in SaveConsilidat. The
' layout is chosen by FormName. 24Q, 26Q and 27Q write to the "Deductor Details" sheet, 27EQ
' writes to "Collector Details", and any other FormName writes nothing. The method reads only
' form-level fields, so the workbook and those fields must be filled before it runs, and
' sheetDeductor is left pointing at the sheet used. It finishes with workbook.EndUpdate, and any
' failure is logged through CreateLog instead of being raised.
Imports System.IO
Imports System.Data.OleDb
Imports ExcelTestVB.ExpressInterfaceExcel
Imports ExcelTestVB.RegistrationCommnClass
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.Utils
Imports MySql.Data
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports MySql.Data.MySqlClient
Imports System.Runtime.InteropServices.Marshal
Imports System.Security.Cryptography
Imports System.Net.Http
Imports Newtonsoft.Json

Partial Public Class Frm_ExcelUtility
    Inherits Form

    ''' <summary>
    ''' Takes no arguments and returns nothing. Its only effects are the worksheet cells it sets,
    ''' the sheetDeductor field it reassigns, and the log entries it writes.
    ''' </summary>
    Private Sub FillDeductorDetailSheet()
        ' Everything, EndUpdate included, sits inside this Try. An exception from any cell write
        ' skips the EndUpdate call, and only the message reaches the log.
        Try
            Dim sYear As String
            ' iCouter stays 1 for the whole method and is used as a column index. Cells takes a
            ' zero-based row and then a column, so (r, iCouter) is column B and (r, 2) is column
            ' C. Changing iCouter would move most fields but not the ones hard-coded to columns 1,
            ' 2, 4 or 5.
            Dim iCouter As Integer = 0
            iCouter = 1

            ' Each branch repeats the same core rows 0 to 27. The rows for the year and
            ' quarter-end date, and where the header labels and values go, differ between 24Q and
            ' the other three forms, so an edit to one branch does not carry over to the others.
            If FormName = "24Q" Then
                ' The sheet is found by its tab name. sheetDeductor is a form-level field, so it
                ' keeps pointing at this sheet after the method returns.
                sheetDeductor = workbook.Worksheets.Item("Deductor Details")
                With sheetDeductor
                    ' The TAN is written to row 0 here and written again to row 43 of column B
                    ' near the end of the branch.
                    .Cells(0, 1).SetValue(Deductordetails.TANNo)
                    .Cells(1, iCouter).SetValue(Deductordetails.PANNo)
                    .Cells(2, iCouter).SetValue(Deductordetails.NameOFDeductor)
                    .Cells(3, iCouter).SetValue(Deductordetails.DeductorBranch)
                    .Cells(4, iCouter).SetValue(Deductordetails.DeductorAdd1)
                    .Cells(5, iCouter).SetValue(Deductordetails.DeductorAdd2)
                    .Cells(6, iCouter).SetValue(Deductordetails.DeductorAdd3)
                    .Cells(7, iCouter).SetValue(Deductordetails.DeductorAdd4)
                    .Cells(8, iCouter).SetValue(Deductordetails.DeductorAdd5)
                    .Cells(9, iCouter).SetValue(Deductordetails.DeductorState)
                    .Cells(10, iCouter).SetValue(Deductordetails.DeductorPinCode)
                    .Cells(11, iCouter).SetValue(Deductordetails.DeductorSTD)
                    .Cells(12, iCouter).SetValue(Deductordetails.DeductorTelePhone)
                    .Cells(13, iCouter).SetValue(Deductordetails.DeductorEmailID)
                    .Cells(14, iCouter).SetValue(Deductordetails.DeductorChAddress)
                    .Cells(15, iCouter).SetValue(Deductordetails.DeductorType) 'Sd>Type by which deductor is identified 
                    .Cells(16, iCouter).SetValue(Deductordetails.RespName)
                    .Cells(17, iCouter).SetValue(Deductordetails.RespDesig) 'BD > Designation
                    ' Row 17 carries two fields, the designation in column B and the responsible
                    ' person's PAN beside it in column C.
                    .Cells(17, 2).SetValue(Deductordetails.PANNo_RespPerson) 'BDP > Resposible Person Pan
                    ' The responsible person's address lines take rows 18 to 22 of column B, and
                    ' the state follows on row 23.
                    .Cells(18, iCouter).SetValue(Deductordetails.RespAdd1)
                    .Cells(19, iCouter).SetValue(Deductordetails.RespAdd2)
                    .Cells(20, iCouter).SetValue(Deductordetails.RespAdd3)
                    .Cells(21, iCouter).SetValue(Deductordetails.RespAdd4)
                    .Cells(22, iCouter).SetValue(Deductordetails.RespAdd5) 'BD > 5 Address line
                    .Cells(23, iCouter).SetValue(Deductordetails.RespState)
                    ' When FinYear is 2026 or later, four more fields go into column C.
                    ' Column B of those rows keeps its own values, so a layout change must keep
                    ' the two columns apart.
                    If FinYear >= 2026 Then
                        ' FinYear, the value tested just above, is a form-level number. It is
                        ' separate from the Deductordetails.FinancialYear string used for the year
                        ' and date cells below. In this branch the four column C cells sit beside
                        ' RespAdd4, RespState, RespEmail and the quarter-end date in column B.
                        .Cells(21, 2).SetValue(Deductordetails.DeductorCode) 'Sd>Code-
                        .Cells(23, 2).SetValue(Deductordetails.DeductorCountry) 'Sd> Country
                        .Cells(29, 2).SetValue(Deductordetails.RespCountry) 'BD > country
                        .Cells(27, 2).SetValue(Deductordetails.RespCode) 'BD > Code
                    End If
                    .Cells(24, iCouter).SetValue(Deductordetails.RespPIN) 'BD>Pin Code
                    .Cells(25, iCouter).SetValue(Deductordetails.RespSTD) 'BDT>T3
                    ' Row 25 spreads RespSTD and RespTelephone1 across columns B and C, and row 26
                    ' column C then takes RespTelephone.
                    .Cells(25, 2).SetValue(Deductordetails.RespTelephone1) 'BDT> by default 
                    ' Order matters here. MobileNo is written after RespTelephone goes into this
                    ' same cell, so row 26 column B ends holding MobileNo.
                    .Cells(26, 2).SetValue(Deductordetails.RespTelephone) 'BDT> by default 
                    .Cells(26, 1).SetValue(Deductordetails.RespTelephone) 'BDT> by default 
                    .Cells(26, iCouter).SetValue(Deductordetails.MobileNo) 'BDT>
                    .Cells(27, iCouter).SetValue(Deductordetails.RespEmail) 'BDE>
                    ' Row 31 column B gets Period here and again a few lines below, and both
                    ' writes store the same value.
                    .Cells(31, iCouter).SetValue(Deductordetails.Period) 'BDR>
                    ' Turns a compact year into a range: the first four characters, then "-20",
                    ' then the characters from position 5 onward. An Assessmentyear of "202526"
                    ' would give "2025-2026". The result has that shape only for a six-character
                    ' value.
                    .Cells(28, iCouter).SetValue(Mid(Deductordetails.Assessmentyear, 1, 4) & "-20" & Mid(Deductordetails.Assessmentyear, 5, 6))
                    ' In 24Q the financial year goes to row 30 and the quarter-end date to row 29.
                    ' The 26Q, 27Q and 27EQ branches swap these two rows.
                    .Cells(30, iCouter).SetValue(Mid(Deductordetails.FinancialYear, 1, 4) & "-20" & Mid(Deductordetails.FinancialYear, 5, 6)) 'BDY>
                    ' sYear is the first four characters of FinancialYear, taken as the start
                    ' year. For "202425" it is "2024", and the quarter dates below are built from
                    ' it.
                    sYear = Mid(Deductordetails.FinancialYear, 1, 4)
                    .Cells(31, iCouter).SetValue(Deductordetails.Period) 'BDR>
                    ' Only the exact strings Q1 to Q4 are matched. Any other Period, an empty one
                    ' included, leaves row 29 column B and row 4 columns E and F holding whatever
                    ' they had before.
                    If Deductordetails.Period = "Q1" Then

                        ' Q1 covers April to June of the start year. With sYear "2024", row 29
                        ' gets "30/06/2024", and row 4 reads "01/04/2024 To " in column E and
                        ' "30/06/2024" in column F.
                        .Cells(29, 1).SetValue("30/06/" & sYear)
                        .Cells(4, 4).SetValue("01/04/" & sYear & " To ")
                        .Cells(4, 5).SetValue("30/06/" & sYear)
                    ElseIf Deductordetails.Period = "Q2" Then
                        .Cells(29, 1).SetValue("30/09/" & sYear)
                        .Cells(4, 4).SetValue("01/07/" & sYear & " To ")
                        .Cells(4, 5).SetValue("30/09/" & sYear)

                    ElseIf Deductordetails.Period = "Q3" Then
                        .Cells(29, 1).SetValue("31/12/" & sYear)
                        .Cells(4, 4).SetValue("01/10/" & sYear & " To ")
                        .Cells(4, 5).SetValue("31/12/" & sYear)
                    ElseIf Deductordetails.Period = "Q4" Then
                        ' Q4 falls in the next calendar year. Because + binds tighter than &,
                        ' sYear + 1 is evaluated first with the string converted to a number, so
                        ' "2024" gives "31/03/2025". The next two lines reach the same year
                        ' through Val. A non-numeric sYear throws here and goes to the Catch.
                        .Cells(29, 1).SetValue("31/03/" & sYear + 1)
                        .Cells(4, 4).SetValue("01/01/" & Val(sYear) + 1 & " To ")
                        .Cells(4, 5).SetValue("31/03/" & Val(sYear) + 1)
                    End If
                    ' Row 38 takes the original return's receipt number and row 44 the previous
                    ' receipt number. Both are written whatever their values, empty included.
                    .Cells(38, iCouter).SetValue(Deductordetails.ReceiptNoofOriginalReturn)
                    .Cells(44, iCouter).SetValue(Deductordetails.PreviousReceiptNo) 'BR> Provisional Receipt number-Must Bin Revised Return
                    ' In 24Q each header item takes two rows of column E: a text label, then its
                    ' value on the row below, from row 8 down to row 23. The other forms instead
                    ' put the value in column F on the label's own row.
                    .Cells(8, 4).SetValue("BH>Expected Challan Record No")
                    .Cells(9, 4).SetValue(Deductordetails.ExptChallanNo)
                    .Cells(10, 4).SetValue("BH>Expected Salary Record No")
                    ' This value is written only when it is non-empty. The subtraction converts
                    ' the string to a number, so "25" is stored as 24, while a non-numeric string
                    ' throws and goes to the Catch. When it is empty, row 11 column E keeps what
                    ' it held before.
                    If Len(Deductordetails.LastSalaryDetailsRecordNo) > 0 Then
                        .Cells(11, 4).SetValue(Deductordetails.LastSalaryDetailsRecordNo - 1)
                    End If
                    ' ChngAddResp goes to row 14 column C, beside DeductorChAddress in column B.
                    .Cells(14, 2).SetValue(Deductordetails.ChngAddResp)
                    .Cells(12, 4).SetValue("FH>File Type")
                    .Cells(13, 4).SetValue(FHH.f3)
                    .Cells(14, 4).SetValue("FH>Uploader Type")
                    .Cells(15, 4).SetValue(FHH.F7)
                    ' Only 24Q writes this cell: the TaxSection of the first element of
                    ' challandetails goes to row 15 column L. If challandetails holds no elements,
                    ' the indexing throws, which skips every later write and EndUpdate.
                    .Cells(15, 11).SetValue(challandetails(0).TaxSection)
                    .Cells(16, 4).SetValue("FH>Count of Line in file")
                    .Cells(17, 4).SetValue(FHH.F10)
                    .Cells(18, 4).SetValue("ConsolidateFlage")
                    .Cells(19, 4).SetValue(FHH.FlagConsolidated)
                    .Cells(20, 4).SetValue("HashValueConsolidate")
                    .Cells(21, 4).SetValue(FHH.HashValueConsolidated)
                    .Cells(22, 4).SetValue("ConsolidatePath")
                    ' SaveConsilidat, a form-level value, is the last header value and sits under
                    ' the ConsolidatePath label.
                    .Cells(23, 4).SetValue(SaveConsilidat)
                    .Cells(42, iCouter).SetValue(Deductordetails.Remark)
                    .Cells(43, iCouter).SetValue(Deductordetails.TANNo) 'TN- Tan Number
                    .Cells(46, iCouter).SetValue(Deductordetails.PAOCode) 'PAOC>PAO CODE
                    .Cells(47, iCouter).SetValue(Deductordetails.DDOCode) 'DDOC> DDO CODE
                    .Cells(48, iCouter).SetValue(Deductordetails.Ministry) 'MC > Ministry
                    ' OtherMinistry is written only when Ministry is exactly "99". For any other
                    ' code, row 49 keeps whatever it held before.
                    If Deductordetails.Ministry = "99" Then
                        .Cells(49, iCouter).SetValue(Deductordetails.OtherMinistry) 'MC > If Ministry is other than Central or State Government, select 99.THEN COLUMN F> Other Details of Ministry
                    End If
                    ' PAORegNo and DDORegNo end the branch on rows 50 and 51 of column B.
                    .Cells(50, iCouter).SetValue(Deductordetails.PAORegNo) 'PR
                    .Cells(51, iCouter).SetValue(Deductordetails.DDORegNo) 'DR
                End With
            ElseIf FormName = "26Q" Then
                ' 26Q writes rows 0 to 28 the same way as 24Q, except for row 26 columns B and C.
                ' It uses row 29 for the financial year and row 30 for the quarter end, and places
                ' header values in column F beside their labels.
                sheetDeductor = workbook.Worksheets.Item("Deductor Details")
                With sheetDeductor
                    .Cells(0, 1).SetValue(Deductordetails.TANNo)
                    .Cells(1, iCouter).SetValue(Deductordetails.PANNo)
                    .Cells(2, iCouter).SetValue(Deductordetails.NameOFDeductor)
                    .Cells(3, iCouter).SetValue(Deductordetails.DeductorBranch)
                    .Cells(4, iCouter).SetValue(Deductordetails.DeductorAdd1)
                    .Cells(5, iCouter).SetValue(Deductordetails.DeductorAdd2)
                    .Cells(6, iCouter).SetValue(Deductordetails.DeductorAdd3)
                    .Cells(7, iCouter).SetValue(Deductordetails.DeductorAdd4)
                    .Cells(8, iCouter).SetValue(Deductordetails.DeductorAdd5)
                    .Cells(9, iCouter).SetValue(Deductordetails.DeductorState)
                    .Cells(10, iCouter).SetValue(Deductordetails.DeductorPinCode)
                    .Cells(11, iCouter).SetValue(Deductordetails.DeductorSTD)
                    .Cells(12, iCouter).SetValue(Deductordetails.DeductorTelePhone)
                    .Cells(13, iCouter).SetValue(Deductordetails.DeductorEmailID)
                    .Cells(14, iCouter).SetValue(Deductordetails.DeductorChAddress)
                    .Cells(15, iCouter).SetValue(Deductordetails.DeductorType) 'Sd>Type by which deductor is identified 
                    .Cells(16, iCouter).SetValue(Deductordetails.RespName)
                    .Cells(17, iCouter).SetValue(Deductordetails.RespDesig) 'BD > Designation
                    .Cells(17, 2).SetValue(Deductordetails.PANNo_RespPerson) 'BDP > Resposible Person Pan
                    .Cells(18, iCouter).SetValue(Deductordetails.RespAdd1)
                    .Cells(19, iCouter).SetValue(Deductordetails.RespAdd2)
                    .Cells(20, iCouter).SetValue(Deductordetails.RespAdd3)
                    .Cells(21, iCouter).SetValue(Deductordetails.RespAdd4)
                    .Cells(22, iCouter).SetValue(Deductordetails.RespAdd5) 'BD > 5 Address line
                    .Cells(23, iCouter).SetValue(Deductordetails.RespState)
                    .Cells(24, iCouter).SetValue(Deductordetails.RespPIN) 'BD>Pin Code
                    .Cells(25, iCouter).SetValue(Deductordetails.RespSTD) 'BDT>T3
                    ' The next line writes MobileNo to this same cell, so in this form row 26
                    ' column B ends holding MobileNo, as in the 24Q branch.
                    .Cells(26, iCouter).SetValue(Deductordetails.RespTelephone) 'BDT> by default 
                    .Cells(26, iCouter).SetValue(Deductordetails.MobileNo) 'BDT>
                    .Cells(27, iCouter).SetValue(Deductordetails.RespEmail) 'BDE>
                    .Cells(31, iCouter).SetValue(Deductordetails.Period) 'BDR>
                    .Cells(28, iCouter).SetValue(Mid(Deductordetails.Assessmentyear, 1, 4) & "-20" & Mid(Deductordetails.Assessmentyear, 5, 6))
                    ' Row 29 column B holds the financial year here, so in this form the
                    ' RespCountry cell written below in column C sits beside it.
                    .Cells(29, iCouter).SetValue(Mid(Deductordetails.FinancialYear, 1, 4) & "-20" & Mid(Deductordetails.FinancialYear, 5, 6)) 'BDY>

                    If FinYear >= 2026 Then
                        .Cells(21, 2).SetValue(Deductordetails.DeductorCode) 'Sd>Code-
                        .Cells(23, 2).SetValue(Deductordetails.DeductorCountry) 'Sd> Country
                        .Cells(29, 2).SetValue(Deductordetails.RespCountry) 'BD > country
                        .Cells(27, 2).SetValue(Deductordetails.RespCode) 'BD > Code
                    End If
                    sYear = Mid(Deductordetails.FinancialYear, 1, 4)
                    .Cells(31, iCouter).SetValue(Deductordetails.Period) 'BDR>
                    ' The quarter table matches 24Q, but the quarter-end date goes to row 30
                    ' column B. With sYear "2024", Q2 gives "30/09/2024", and row 4 reads
                    ' "01/07/2024 To " and "30/09/2024".
                    If Deductordetails.Period = "Q1" Then
                        .Cells(30, 1).SetValue("30/06/" & sYear)
                        .Cells(4, 4).SetValue("01/04/" & sYear & " To ")
                        .Cells(4, 5).SetValue("30/06/" & sYear)
                    ElseIf Deductordetails.Period = "Q2" Then
                        .Cells(30, 1).SetValue("30/09/" & sYear)
                        .Cells(4, 4).SetValue("01/07/" & sYear & " To ")
                        .Cells(4, 5).SetValue("30/09/" & sYear)
                    ElseIf Deductordetails.Period = "Q3" Then
                        .Cells(30, 1).SetValue("31/12/" & sYear)
                        .Cells(4, 4).SetValue("01/10/" & sYear & " To ")
                        .Cells(4, 5).SetValue("31/12/" & sYear)
                    ElseIf Deductordetails.Period = "Q4" Then
                        ' For sYear "2024", Q4 writes "31/03/2025" to row 30 and the range
                        ' "01/01/2025 To " to "31/03/2025" in row 4.
                        .Cells(30, 1).SetValue("31/03/" & sYear + 1)
                        .Cells(4, 4).SetValue("01/01/" & Val(sYear) + 1 & " To ")
                        .Cells(4, 5).SetValue("31/03/" & Val(sYear) + 1)
                    End If
                    .Cells(38, iCouter).SetValue(Deductordetails.ReceiptNoofOriginalReturn)
                    .Cells(44, iCouter).SetValue(Deductordetails.PreviousReceiptNo) 'BR> Provisional Receipt number-Must Bin Revised Return
                    .Cells(8, 4).SetValue("BH>Expected Challan Record No")
                    ' The value sits in column F on the label's row, where 24Q puts ExptChallanNo
                    ' one row lower in column E. 26Q writes no expected salary record entry.
                    .Cells(8, 5).SetValue(Deductordetails.ExptChallanNo)
                    ' Row 14 is shared: column C gets ChngAddResp, while columns E and F of the
                    ' same row get the HashValueConsolidate label and value.
                    .Cells(14, 2).SetValue(Deductordetails.ChngAddResp)

                    .Cells(10, 4).SetValue("FH>File Type")
                    .Cells(10, 5).SetValue(FHH.f3)
                    .Cells(11, 4).SetValue("FH>Uploader Type")
                    .Cells(11, 5).SetValue(FHH.F7)
                    .Cells(12, 4).SetValue("FH>Count of Line in file")
                    .Cells(12, 5).SetValue(FHH.F10)
                    .Cells(13, 4).SetValue("ConsolidateFlage")
                    .Cells(13, 5).SetValue(FHH.FlagConsolidated)
                    .Cells(14, 4).SetValue("HashValueConsolidate")
                    .Cells(14, 5).SetValue(FHH.HashValueConsolidated)
                    .Cells(15, 4).SetValue("ConsolidatePath")
                    .Cells(15, 5).SetValue(SaveConsilidat)
                    ' From here on, column 1 is hard-coded instead of iCouter. Both address column
                    ' B, so rows 42 to 51 land where 24Q puts them.
                    .Cells(42, 1).SetValue(Deductordetails.Remark)
                    .Cells(43, 1).SetValue(Deductordetails.TANNo) 'TN- Tan Number
                    .Cells(46, 1).SetValue(Deductordetails.PAOCode) 'PAOC>PAO CODE
                    .Cells(47, 1).SetValue(Deductordetails.DDOCode) 'DDOC> DDO CODE
                    .Cells(48, 1).SetValue(Deductordetails.Ministry) 'MC > Ministry
                    If Deductordetails.Ministry = "99" Then
                        .Cells(49, 1).SetValue(Deductordetails.OtherMinistry) 'MC > If Ministry is other than Central or State Government, select 99.THEN COLUMN F> Other Details of Ministry
                    End If
                    .Cells(50, 1).SetValue(Deductordetails.PAORegNo) 'PR
                    .Cells(51, 1).SetValue(Deductordetails.DDORegNo) 'DR
                End With
            ElseIf FormName = "27Q" Then
                ' 27Q writes the same cells as 26Q, one for one. That includes the double write to
                ' row 26 column B, where MobileNo replaces RespTelephone.
                sheetDeductor = workbook.Worksheets.Item("Deductor Details")
                With sheetDeductor
                    .Cells(0, 1).SetValue(Deductordetails.TANNo)
                    .Cells(1, iCouter).SetValue(Deductordetails.PANNo)
                    .Cells(2, iCouter).SetValue(Deductordetails.NameOFDeductor)
                    .Cells(3, iCouter).SetValue(Deductordetails.DeductorBranch)
                    .Cells(4, iCouter).SetValue(Deductordetails.DeductorAdd1)
                    .Cells(5, iCouter).SetValue(Deductordetails.DeductorAdd2)
                    .Cells(6, iCouter).SetValue(Deductordetails.DeductorAdd3)
                    .Cells(7, iCouter).SetValue(Deductordetails.DeductorAdd4)
                    .Cells(8, iCouter).SetValue(Deductordetails.DeductorAdd5)
                    .Cells(9, iCouter).SetValue(Deductordetails.DeductorState)
                    .Cells(10, iCouter).SetValue(Deductordetails.DeductorPinCode)
                    .Cells(11, iCouter).SetValue(Deductordetails.DeductorSTD)
                    .Cells(12, iCouter).SetValue(Deductordetails.DeductorTelePhone)
                    .Cells(13, iCouter).SetValue(Deductordetails.DeductorEmailID)
                    .Cells(14, iCouter).SetValue(Deductordetails.DeductorChAddress)
                    .Cells(15, iCouter).SetValue(Deductordetails.DeductorType) 'Sd>Type by which deductor is identified 
                    .Cells(16, iCouter).SetValue(Deductordetails.RespName)
                    .Cells(17, iCouter).SetValue(Deductordetails.RespDesig) 'BD > Designation
                    .Cells(17, 2).SetValue(Deductordetails.PANNo_RespPerson) 'BDP > Resposible Person Pan
                    .Cells(18, iCouter).SetValue(Deductordetails.RespAdd1)
                    .Cells(19, iCouter).SetValue(Deductordetails.RespAdd2)
                    .Cells(20, iCouter).SetValue(Deductordetails.RespAdd3)
                    .Cells(21, iCouter).SetValue(Deductordetails.RespAdd4)
                    .Cells(22, iCouter).SetValue(Deductordetails.RespAdd5) 'BD > 5 Address line
                    .Cells(23, iCouter).SetValue(Deductordetails.RespState)
                    .Cells(24, iCouter).SetValue(Deductordetails.RespPIN) 'BD>Pin Code
                    .Cells(25, iCouter).SetValue(Deductordetails.RespSTD) 'BDT>T3
                    .Cells(26, iCouter).SetValue(Deductordetails.RespTelephone) 'BDT> by default 
                    .Cells(26, iCouter).SetValue(Deductordetails.MobileNo) 'BDT>
                    .Cells(27, iCouter).SetValue(Deductordetails.RespEmail) 'BDE>
                    .Cells(31, iCouter).SetValue(Deductordetails.Period) 'BDR>
                    .Cells(28, iCouter).SetValue(Mid(Deductordetails.Assessmentyear, 1, 4) & "-20" & Mid(Deductordetails.Assessmentyear, 5, 6))
                    .Cells(29, iCouter).SetValue(Mid(Deductordetails.FinancialYear, 1, 4) & "-20" & Mid(Deductordetails.FinancialYear, 5, 6)) 'BDY>
                    ' As in 26Q, these four column C cells are written after row 29 column B has
                    ' received the financial year.
                    If FinYear >= 2026 Then
                        .Cells(21, 2).SetValue(Deductordetails.DeductorCode) 'Sd>Code-
                        .Cells(23, 2).SetValue(Deductordetails.DeductorCountry) 'Sd> Country
                        .Cells(29, 2).SetValue(Deductordetails.RespCountry) 'BD > country
                        .Cells(27, 2).SetValue(Deductordetails.RespCode) 'BD > Code
                    End If
                    sYear = Mid(Deductordetails.FinancialYear, 1, 4)
                    .Cells(31, iCouter).SetValue(Deductordetails.Period) 'BDR>
                    ' Row 30 column B gets the quarter-end date. A Period outside Q1 to Q4 leaves
                    ' it and row 4 unchanged.
                    If Deductordetails.Period = "Q1" Then
                        .Cells(30, 1).SetValue("30/06/" & sYear)
                        .Cells(4, 4).SetValue("01/04/" & sYear & " To ")
                        .Cells(4, 5).SetValue("30/06/" & sYear)
                    ElseIf Deductordetails.Period = "Q2" Then
                        .Cells(30, 1).SetValue("30/09/" & sYear)
                        .Cells(4, 4).SetValue("01/07/" & sYear & " To ")
                        .Cells(4, 5).SetValue("30/09/" & sYear)
                    ElseIf Deductordetails.Period = "Q3" Then
                        .Cells(30, 1).SetValue("31/12/" & sYear)
                        .Cells(4, 4).SetValue("01/10/" & sYear & " To ")
                        .Cells(4, 5).SetValue("31/12/" & sYear)
                    ElseIf Deductordetails.Period = "Q4" Then
                        .Cells(30, 1).SetValue("31/03/" & sYear + 1)
                        .Cells(4, 4).SetValue("01/01/" & Val(sYear) + 1 & " To ")
                        .Cells(4, 5).SetValue("31/03/" & Val(sYear) + 1)
                    End If
                    .Cells(38, iCouter).SetValue(Deductordetails.ReceiptNoofOriginalReturn)
                    .Cells(44, iCouter).SetValue(Deductordetails.PreviousReceiptNo) 'BR> Provisional Receipt number-Must Bin Revised Return
                    .Cells(8, 4).SetValue("BH>Expected Challan Record No")
                    ' The expected challan value goes in column F of row 8. Rows 10 to 15 repeat
                    ' the same label-and-value pairing for the file header fields.
                    .Cells(8, 5).SetValue(Deductordetails.ExptChallanNo)
                    .Cells(14, 2).SetValue(Deductordetails.ChngAddResp)

                    .Cells(10, 4).SetValue("FH>File Type")
                    .Cells(10, 5).SetValue(FHH.f3)
                    .Cells(11, 4).SetValue("FH>Uploader Type")
                    .Cells(11, 5).SetValue(FHH.F7)
                    .Cells(12, 4).SetValue("FH>Count of Line in file")
                    .Cells(12, 5).SetValue(FHH.F10)
                    .Cells(13, 4).SetValue("ConsolidateFlage")
                    .Cells(13, 5).SetValue(FHH.FlagConsolidated)
                    .Cells(14, 4).SetValue("HashValueConsolidate")
                    .Cells(14, 5).SetValue(FHH.HashValueConsolidated)
                    .Cells(15, 4).SetValue("ConsolidatePath")
                    .Cells(15, 5).SetValue(SaveConsilidat)
                    ' Rows 42 to 51 of column B hold the remark, a second copy of the TAN, and the
                    ' PAO, DDO and ministry fields. Row 49 is written only for ministry "99".
                    .Cells(42, 1).SetValue(Deductordetails.Remark)
                    .Cells(43, 1).SetValue(Deductordetails.TANNo) 'TN- Tan Number
                    .Cells(46, 1).SetValue(Deductordetails.PAOCode) 'PAOC>PAO CODE
                    .Cells(47, 1).SetValue(Deductordetails.DDOCode) 'DDOC> DDO CODE
                    .Cells(48, 1).SetValue(Deductordetails.Ministry) 'MC > Ministry
                    If Deductordetails.Ministry = "99" Then
                        .Cells(49, 1).SetValue(Deductordetails.OtherMinistry) 'MC > If Ministry is other than Central or State Government, select 99.THEN COLUMN F> Other Details of Ministry
                    End If
                    .Cells(50, 1).SetValue(Deductordetails.PAORegNo) 'PR
                    .Cells(51, 1).SetValue(Deductordetails.DDORegNo) 'DR
                End With
            ElseIf FormName = "27EQ" Then

                ' 27EQ writes the same fields to the same cells as 26Q and 27Q, but on a sheet
                ' named "Collector Details", and still reads from Deductordetails.
                sheetDeductor = workbook.Worksheets.Item("Collector Details")
                With sheetDeductor


                    .Cells(0, 1).SetValue(Deductordetails.TANNo)
                    .Cells(1, iCouter).SetValue(Deductordetails.PANNo)
                    .Cells(2, iCouter).SetValue(Deductordetails.NameOFDeductor)
                    .Cells(3, iCouter).SetValue(Deductordetails.DeductorBranch)
                    .Cells(4, iCouter).SetValue(Deductordetails.DeductorAdd1)
                    .Cells(5, iCouter).SetValue(Deductordetails.DeductorAdd2)
                    .Cells(6, iCouter).SetValue(Deductordetails.DeductorAdd3)
                    .Cells(7, iCouter).SetValue(Deductordetails.DeductorAdd4)
                    .Cells(8, iCouter).SetValue(Deductordetails.DeductorAdd5)
                    .Cells(9, iCouter).SetValue(Deductordetails.DeductorState)
                    .Cells(10, iCouter).SetValue(Deductordetails.DeductorPinCode)
                    .Cells(11, iCouter).SetValue(Deductordetails.DeductorSTD)
                    .Cells(12, iCouter).SetValue(Deductordetails.DeductorTelePhone)
                    .Cells(13, iCouter).SetValue(Deductordetails.DeductorEmailID)
                    .Cells(14, iCouter).SetValue(Deductordetails.DeductorChAddress)
                    .Cells(15, iCouter).SetValue(Deductordetails.DeductorType) 'Sd>Type by which deductor is identified 
                    .Cells(16, iCouter).SetValue(Deductordetails.RespName)
                    .Cells(17, iCouter).SetValue(Deductordetails.RespDesig) 'BD > Designation
                    .Cells(17, 2).SetValue(Deductordetails.PANNo_RespPerson) 'BDP > Resposible Person Pan
                    .Cells(18, iCouter).SetValue(Deductordetails.RespAdd1)
                    .Cells(19, iCouter).SetValue(Deductordetails.RespAdd2)
                    .Cells(20, iCouter).SetValue(Deductordetails.RespAdd3)
                    .Cells(21, iCouter).SetValue(Deductordetails.RespAdd4)
                    .Cells(22, iCouter).SetValue(Deductordetails.RespAdd5) 'BD > 5 Address line
                    .Cells(23, iCouter).SetValue(Deductordetails.RespState)
                    .Cells(24, iCouter).SetValue(Deductordetails.RespPIN) 'BD>Pin Code
                    .Cells(25, iCouter).SetValue(Deductordetails.RespSTD) 'BDT>T3
                    ' Two writes go to one cell. MobileNo on the next line replaces RespTelephone,
                    ' so row 26 column B holds the mobile number.
                    .Cells(26, iCouter).SetValue(Deductordetails.RespTelephone) 'BDT> by default 
                    .Cells(26, iCouter).SetValue(Deductordetails.MobileNo) 'BDT>
                    .Cells(27, iCouter).SetValue(Deductordetails.RespEmail) 'BDE>

                    ' The four column C extras again depend on the form-level FinYear, not on the
                    ' FinancialYear string used for the dates below.
                    If FinYear >= 2026 Then
                        .Cells(21, 2).SetValue(Deductordetails.DeductorCode) 'Sd>Code-
                        .Cells(23, 2).SetValue(Deductordetails.DeductorCountry) 'Sd> Country
                        .Cells(29, 2).SetValue(Deductordetails.RespCountry) 'BD > country
                        .Cells(27, 2).SetValue(Deductordetails.RespCode) 'BD > Code
                    End If
                    .Cells(31, iCouter).SetValue(Deductordetails.Period) 'BDR>
                    .Cells(28, iCouter).SetValue(Mid(Deductordetails.Assessmentyear, 1, 4) & "-20" & Mid(Deductordetails.Assessmentyear, 5, 6))
                    .Cells(29, iCouter).SetValue(Mid(Deductordetails.FinancialYear, 1, 4) & "-20" & Mid(Deductordetails.FinancialYear, 5, 6)) 'BDY>
                    ' sYear comes from FinancialYear, just as in the other branches. For "202324"
                    ' it is "2023", and Q4 then writes "31/03/2024" to row 30.
                    sYear = Mid(Deductordetails.FinancialYear, 1, 4)
                    .Cells(31, iCouter).SetValue(Deductordetails.Period) 'BDR>
                    If Deductordetails.Period = "Q1" Then
                        .Cells(30, 1).SetValue("30/06/" & sYear)
                        .Cells(4, 4).SetValue("01/04/" & sYear & " To ")
                        .Cells(4, 5).SetValue("30/06/" & sYear)
                    ElseIf Deductordetails.Period = "Q2" Then
                        .Cells(30, 1).SetValue("30/09/" & sYear)
                        .Cells(4, 4).SetValue("01/07/" & sYear & " To ")
                        .Cells(4, 5).SetValue("30/09/" & sYear)
                    ElseIf Deductordetails.Period = "Q3" Then
                        .Cells(30, 1).SetValue("31/12/" & sYear)
                        .Cells(4, 4).SetValue("01/10/" & sYear & " To ")
                        .Cells(4, 5).SetValue("31/12/" & sYear)
                    ElseIf Deductordetails.Period = "Q4" Then
                        .Cells(30, 1).SetValue("31/03/" & sYear + 1)
                        .Cells(4, 4).SetValue("01/01/" & Val(sYear) + 1 & " To ")
                        .Cells(4, 5).SetValue("31/03/" & Val(sYear) + 1)
                    End If

                    .Cells(38, iCouter).SetValue(Deductordetails.ReceiptNoofOriginalReturn)
                    .Cells(44, iCouter).SetValue(Deductordetails.PreviousReceiptNo) 'BR> Provisional Receipt number-Must Bin Revised Return
                    ' Labels go in column E and values in column F, on rows 8 and 10 to 15,
                    ' matching 26Q and 27Q.
                    .Cells(8, 4).SetValue("BH>Expected Challan Record No")
                    .Cells(8, 5).SetValue(Deductordetails.ExptChallanNo)
                    .Cells(14, 2).SetValue(Deductordetails.ChngAddResp)
                    .Cells(10, 4).SetValue("FH>File Type")
                    .Cells(10, 5).SetValue(FHH.f3)
                    .Cells(11, 4).SetValue("FH>Uploader Type")
                    .Cells(11, 5).SetValue(FHH.F7)
                    .Cells(12, 4).SetValue("FH>Count of Line in file")
                    .Cells(12, 5).SetValue(FHH.F10)
                    .Cells(13, 4).SetValue("ConsolidateFlage")
                    .Cells(13, 5).SetValue(FHH.FlagConsolidated)
                    .Cells(14, 4).SetValue("HashValueConsolidate")
                    .Cells(14, 5).SetValue(FHH.HashValueConsolidated)
                    .Cells(15, 4).SetValue("ConsolidatePath")
                    .Cells(15, 5).SetValue(SaveConsilidat)
                    ' As in 26Q and 27Q, column 1 is hard-coded for rows 42 to 51, which is the
                    ' same column B that iCouter addresses.
                    .Cells(42, 1).SetValue(Deductordetails.Remark)
                    .Cells(43, 1).SetValue(Deductordetails.TANNo) 'TN- Tan Number
                    .Cells(46, 1).SetValue(Deductordetails.PAOCode) 'PAOC>PAO CODE
                    .Cells(47, 1).SetValue(Deductordetails.DDOCode) 'DDOC> DDO CODE
                    .Cells(48, 1).SetValue(Deductordetails.Ministry) 'MC > Ministry
                    If Deductordetails.Ministry = "99" Then
                        .Cells(49, 1).SetValue(Deductordetails.OtherMinistry) 'MC > If Ministry is other than Central or State Government, select 99.THEN COLUMN F> Other Details of Ministry
                    End If
                    .Cells(50, 1).SetValue(Deductordetails.PAORegNo) 'PR
                    .Cells(51, 1).SetValue(Deductordetails.DDORegNo) 'DR
                End With


            End If
            ' The two log entries bracket EndUpdate, so a failure inside it shows up as a Step-1
            ' entry with no Step-2. Both entries are logged under the name ImportTextfile, not
            ' this method's name.
            CreateLog("Step-1 start", "Before  workbook.EndUpdate() ", "ImportTextfile")
            ' EndUpdate closes a DevExpress batch update on the workbook and balances a
            ' BeginUpdate that this method does not call itself. It runs whichever branch was
            ' taken, or when none was.
            workbook.EndUpdate()
            CreateLog("Step-2 start", "After  workbook.EndUpdate() ", "ImportTextfile")
        Catch ex As Exception
            ' Only the exception message is logged, tagged with the form's name and this method's
            ' name. The error is not rethrown, so the caller receives no signal that the sheet may
            ' be only partly filled.
            CreateLog(ex.Message, Me.Name, "FillDeductorDetailSheet")
        End Try
    End Sub

End Class
