' Builds the deductee detail ("DD") lines of a delimited return file for one challan from the
' entries in DeducteeC3, and provides a helper that strips tabs and line breaks from text.
' CreateDeducteeDetail27Q_Old first scans the "Deductee Details" worksheet to set the shared
' isChallanWithNil flag. It then writes one line for each deductee whose ChallanSerialNo matches,
' filling the shared DD record field by field and advancing the shared iLineCount. Field content
' depends on each entry's Identifier (Add, Modify or Delete) and on AccYear thresholds of 2012 and
' 2016. When the flag is set and the record is the last challan, a nil deductee line is appended.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System
Imports DevExpress.Spreadsheet
Imports System.Data.SqlClient
Imports VB1 = Microsoft.VisualBasic
Imports Excel = Microsoft.Office.Interop.Excel
Imports ADODB
Imports Scripting
Imports System.Text
Imports System.Linq
Imports Microsoft.VisualBasic.FileIO
Imports System.Runtime.InteropServices.Marshal
Imports mshtml
Imports WebControlCS
Imports System.Web.UI.WebControls
Imports System.Runtime.InteropServices
Imports ExcelTestVB.MdlMain
Imports ExcelTestVB.mdlData
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns the concatenated DD lines for ChallanNo, each ending in Environment.NewLine, or
    ''' Nothing if any step fails. The workbook, DeducteeC3 and ChallanC3 must already be loaded.
    ''' iLineCount is not reset here, so line numbers continue from earlier calls.
    ''' </summary>
    Private Function CreateDeducteeDetail27Q_Old(ByVal ChallanNo As Double, ByVal RecordNumber As Double, ByVal AccYear As String, ByVal TotalNoChallan As Double) As String
        Dim sLine As String
        Dim DeducteeMode As String
        Dim ReturnStr As New StringBuilder
        Dim fs As New FileSystemObject
        Dim IC As Double
        Dim IC1 As Double
        Dim NewArray As String
        ' sheet is a shared field; it is repointed to the deductee sheet on every call.
        sheet = workbook.Worksheets("Deductee Details")
        Dim dataRange As Range = sheet.GetDataRange()
        ' Reset on each call so the flag reflects only the scan below.
        isChallanWithNil = False
        Dim iModify As Integer = 0
        iModify = 0
        Try

            ' Walks the sheet's data rows from index 2 until a stop condition or the first nil row
            ' is met.
            For IC1 = 2 To dataRange.BottomRowIndex
                DeducteeMode = UCase(Trim(sheet.Cells(IC1, 27).DisplayText))
                ' The "End of Data" marker in column 1, in any case, or a blank column 2 ends the
                ' data, so later rows are never examined.
                If UCase(Trim(sheet.Cells(IC1, 1).DisplayText)) = UCase("End of Data") Or UCase(Trim(sheet.Cells(IC1, 2).DisplayText)) = "" Then
                    Exit For
                End If

                ' A row counts as nil when column 10 is zero or less, column 18 is zero and the
                ' mode is not MODIFY. For example, "0" and "" both give Val = 0, so a blank row
                ' with a non-MODIFY mode sets the flag. The first such row stops the scan.
                If Val(sheet.Cells(IC1, 10).DisplayText) <= 0 And Val(sheet.Cells(IC1, 18).DisplayText) = 0 And DeducteeMode <> "MODIFY" Then
                    isChallanWithNil = True
                    Exit For
                End If
            Next

            ' Every entry is examined, but only those belonging to this challan produce a line.
            For IC = 0 To UBound(DeducteeC3)
                If DeducteeC3(IC).ChallanSerialNo = ChallanNo Then
                    sLine = ""
                    ' The shared counter gives each DD line a running number across all challans
                    ' written so far.
                    iLineCount = iLineCount + 1
                    DD.D1 = CStr(iLineCount)
                    ' Every field, including the last, is followed by AddDelimiter(), so each line
                    ' also ends with a delimiter.
                    sLine = sLine & DD.D1 & AddDelimiter()
                    DD.D2 = "DD"
                    sLine = sLine & DD.D2 & AddDelimiter()
                    DD.D3 = CountBatchNumber
                    sLine = sLine & DD.D3 & AddDelimiter()
                    DD.D4 = CStr(RecordNumber)
                    sLine = sLine & DD.D4 & AddDelimiter()
                    If DeducteeC3(IC).Identifier = "Add" Then
                        ' Add entries take their number from getMaxDeducteeRecord for the challan;
                        ' other entries keep their own SerialNo.
                        DD.D5 = getMaxDeducteeRecord(DeducteeC3(IC).ChallanSerialNo)
                    Else
                        DD.D5 = CStr(DeducteeC3(IC).SerialNo)
                    End If
                    ' Keeps the last matching entry's record number for the nil line appended
                    ' after the loop. A non-numeric value gives 0.
                    iModify = Val(DD.D5)
                    sLine = sLine & DD.D5 & AddDelimiter()
                    ' The action code is U for Modify, D for Delete and A for Add.
                    If DeducteeC3(IC).Identifier = "Modify" Then
                        DD.D6 = "U"
                        sLine = sLine & DD.D6 & AddDelimiter()
                    ElseIf DeducteeC3(IC).Identifier = "Delete" Then
                        DD.D6 = "D"
                        sLine = sLine & DD.D6 & AddDelimiter()
                    ElseIf DeducteeC3(IC).Identifier = "Add" Then
                        DD.D6 = "A"
                        sLine = sLine & DD.D6 & AddDelimiter()
                    End If
                    DD.D7 = ""
                    sLine = sLine & DD.D7 & AddDelimiter()
                    If DeducteeC3(IC).Identifier = "Delete" Then
                        DD.D8 = ""
                        sLine = sLine & DD.D8 & AddDelimiter()
                    Else
                        DD.D8 = DeducteeC3(IC).deducteeCode
                        sLine = sLine & DD.D8 & AddDelimiter()
                    End If
                    If DeducteeC3(IC).Identifier = "Add" Then
                        DD.D9 = ""
                        sLine = sLine & DD.D9 & AddDelimiter()
                    Else
                        ' The earlier PAN field uses the current PAN when PANAvailableinC5 accepts
                        ' it, and otherwise falls back to LastPanOfEmployee.
                        If PANAvailableinC5(DeducteeC3(IC).PermanentAccountNumber) = True Then
                            DD.D9 = DeducteeC3(IC).PermanentAccountNumber
                        Else
                            DD.D9 = DeducteeC3(IC).LastPanOfEmployee
                        End If

                        sLine = sLine & DD.D9 & AddDelimiter()
                    End If
                    If DeducteeC3(IC).Identifier = "Add" Then
                        DD.D10 = DeducteeC3(IC).PermanentAccountNumber
                    Else
                        DD.D10 = DeducteeC3(IC).PermanentAccountNumber
                    End If

                    sLine = sLine & DD.D10 & AddDelimiter()
                    If DeducteeC3(IC).Identifier = "Add" Then
                        DD.D11 = ""
                    Else
                        ' Reference numbers go through AddZero with width 10.
                        DD.D11 = AddZero(DeducteeC3(IC).LstPartyEmpPANRefNo, 10)
                    End If
                    sLine = sLine & DD.D11 & AddDelimiter()
                    ' Add and Modify use the current reference number. Delete uses the last one,
                    ' and only when it is non-empty.
                    If DeducteeC3(IC).Identifier = "Add" Or DeducteeC3(IC).Identifier = "Modify" Then
                        DD.D12 = AddZero(DeducteeC3(IC).PanRefNo, 10)

                    ElseIf DeducteeC3(IC).Identifier = "Delete" Then
                        If Len(DeducteeC3(IC).LstPartyEmpPANRefNo) > 0 Then
                            DD.D12 = AddZero(DeducteeC3(IC).LstPartyEmpPANRefNo, 10)
                        Else
                            DD.D12 = ""
                        End If
                    Else
                        If Len(Trim(DeducteeC3(IC).LstPartyEmpPANRefNo)) > 0 Then
                            DD.D12 = AddZero(DeducteeC3(IC).PanRefNo, 10)
                        Else
                            DD.D12 = ""
                        End If
                    End If
                    sLine = sLine & DD.D12 & AddDelimiter()
                    If DeducteeC3(IC).Identifier = "Delete" Then
                        DD.D13 = ""
                        sLine = sLine & DD.D13 & AddDelimiter()
                    Else
                        DD.D13 = ReplaceSplChr(DeducteeC3(IC).NameOfDeductee)
                        sLine = sLine & DD.D13 & AddDelimiter()
                    End If
                    ' Amounts use two decimals, a leading zero, no parentheses and no digit
                    ' grouping. For example, Val("1234.5") gives "1234.50" and Val("") gives
                    ' "0.00".
                    DD.D14 = FormatNumber(Val(DeducteeC3(IC).TDS), 2, TriState.True, TriState.False, TriState.False)
                    sLine = sLine & DD.D14 & AddDelimiter()
                    DD.D15 = FormatNumber(Val(DeducteeC3(IC).Surcharge), 2, TriState.True, TriState.False, TriState.False)
                    sLine = sLine & DD.D15 & AddDelimiter()
                    DD.D16 = FormatNumber(Val(DeducteeC3(IC).EducationCess), 2, TriState.True, TriState.False, TriState.False)
                    sLine = sLine & DD.D16 & AddDelimiter()
                    DD.D17 = FormatNumber(Val(DeducteeC3(IC).TotalAmountOfTaxDeducted), 2, TriState.True, TriState.False, TriState.False)
                    sLine = sLine & DD.D17 & AddDelimiter()
                    If DeducteeC3(IC).Identifier = "Add" Then
                        DD.D18 = ""
                        sLine = sLine & DD.D18 & AddDelimiter()
                    Else
                        DD.D18 = FormatNumber(Val(DeducteeC3(IC).LastTotalTaxDeducted), 2, TriState.True, TriState.False, TriState.False)
                        sLine = sLine & DD.D18 & AddDelimiter()
                    End If
                    If DeducteeC3(IC).Identifier = "Add" Then
                        DD.D19 = FormatNumber(Val(DeducteeC3(IC).TotalTaxDeposited), 2, TriState.True, TriState.False, TriState.False)
                        sLine = sLine & DD.D19 & AddDelimiter()
                    Else
                        ' Unlike the Add branch, the value goes to FormatNumber without Val, so
                        ' here it must convert to a number on its own.
                        DD.D19 = FormatNumber((DeducteeC3(IC).TotalTaxDeposited), 2, TriState.True, TriState.False, TriState.False)
                        sLine = sLine & DD.D19 & AddDelimiter()
                    End If
                    If DeducteeC3(IC).Identifier = "Add" Then
                        DD.D20 = ""
                        sLine = sLine & DD.D20 & AddDelimiter()
                    Else
                        DD.D20 = FormatNumber((DeducteeC3(IC).LasttotalTaxDeposited), 2, TriState.True, TriState.False, TriState.False)
                        sLine = sLine & DD.D20 & AddDelimiter()
                    End If
                    DD.D21 = ""
                    sLine = sLine & DD.D21 & AddDelimiter()
                    If DeducteeC3(IC).Identifier = "Delete" Then
                        DD.D22 = ""
                        sLine = sLine & DD.D22 & AddDelimiter()
                    Else
                        DD.D22 = FormatNumber((DeducteeC3(IC).AmountofPaymentCredit), 2, TriState.True, TriState.False, TriState.False)
                        sLine = sLine & DD.D22 & AddDelimiter()
                    End If

                    If DeducteeC3(IC).Identifier = "Delete" Then
                        DD.D23 = ""
                        sLine = sLine & DD.D23 & AddDelimiter()
                    Else
                        DD.D23 = DateToText(DeducteeC3(IC).DateOnWhichAmountPaid)
                        sLine = sLine & DD.D23 & AddDelimiter()

                    End If
                    If DeducteeC3(IC).Identifier = "Delete" Then
                        DD.D24 = ""
                        sLine = sLine & DD.D24 & AddDelimiter()
                    Else
                        ' Reads the already formatted D17. Because grouping is off, "1234.00"
                        ' reads as 1234, while "0.00" leaves the deduction date blank.
                        If Val(DD.D17) > 0 Then
                            DD.D24 = DateToText(DeducteeC3(IC).DateOnWhicheTaxDeducted)
                        Else
                            DD.D24 = ""
                        End If
                        sLine = sLine & DD.D24 & AddDelimiter()
                    End If

                    DD.D25 = ""
                    sLine = sLine & DD.D25 & AddDelimiter()
                    If DeducteeC3(IC).Identifier = "Delete" Then
                        DD.D26 = ""
                        sLine = sLine & DD.D26 & AddDelimiter()
                    Else
                        ' The rate is written with four decimals, so 10 becomes "10.0000".
                        DD.D26 = FormatNumber((DeducteeC3(IC).RateAtWhichTaxDeducted), 4, TriState.True, TriState.False, TriState.False)
                        sLine = sLine & DD.D26 & AddDelimiter()
                    End If
                    DD.D27 = ""
                    sLine = sLine & DD.D27 & AddDelimiter()
                    ' AccYear is a String compared with a number, so with Option Strict Off it is
                    ' converted numerically ("2013" > 2012 is True). For years after 2012 this
                    ' field is always blank.
                    If AccYear > 2012 Then


                        DD.D28 = ""
                        sLine = sLine & DD.D28 & AddDelimiter()

                    Else
                        If DeducteeC3(IC).Identifier = "Delete" Then
                            DD.D28 = ""
                            sLine = sLine & DD.D28 & AddDelimiter()
                        Else
                            DD.D28 = DeducteeC3(IC).paidByCashCheque
                            sLine = sLine & DD.D28 & AddDelimiter()
                        End If
                    End If

                    DD.D29 = ""
                    sLine = sLine & DD.D29 & AddDelimiter()
                    ' On deleted entries, reason codes A, B and Y (in any case) are blanked; other
                    ' codes pass through.
                    If DD.D6 = "D" Then
                        If UCase(DeducteeC3(IC).ReasonForNonDeduction) = "A" Or UCase(DeducteeC3(IC).ReasonForNonDeduction) = "B" Or UCase(DeducteeC3(IC).ReasonForNonDeduction) = "Y" Then
                            DD.D30 = ""
                        Else
                            DD.D30 = DeducteeC3(IC).ReasonForNonDeduction
                        End If
                    Else
                        DD.D30 = DeducteeC3(IC).ReasonForNonDeduction

                    End If
                    sLine = sLine & DD.D30 & AddDelimiter()
                    DD.D31 = ""
                    sLine = sLine & DD.D31 & AddDelimiter()
                    DD.D32 = ""
                    sLine = sLine & DD.D32 & AddDelimiter()

                    ' Section code and certificate number are filled only for years after 2012 and
                    ' for entries that are not Delete.
                    If AccYear > 2012 Then

                        If DeducteeC3(IC).Identifier = "Delete" Then
                            DD.D33 = ""


                            DD.D34 = ""

                        Else
                            DD.D33 = getSectionCode27(Trim(DeducteeC3(IC).section))

                            DD.D34 = DeducteeC3(IC).CertificateNo

                        End If
                    Else
                        DD.D33 = ""


                        DD.D34 = ""

                    End If
                    sLine = sLine & DD.D33 & AddDelimiter()

                    sLine = sLine & DD.D34 & AddDelimiter()
                    ' D35 to D38 follow the same year and Delete rule. D38 is computed here but
                    ' appended only after D37, further down.
                    If AccYear > 2012 Then

                        If DeducteeC3(IC).Identifier = "Delete" Then
                            DD.D35 = ""
                            DD.D36 = ""
                            DD.D37 = ""
                            DD.D38 = ""
                        Else
                            DD.D35 = Trim(DeducteeC3(IC).TDSCODE)
                            DD.D36 = getRemittanceCode(Trim(DeducteeC3(IC).Remittancecode))
                            DD.D37 = Trim(DeducteeC3(IC).AckNoForm15CA)
                            DD.D38 = getCountryCode(DeducteeC3(IC).CountryCode)
                        End If
                    Else
                        DD.D35 = ""
                        DD.D36 = ""
                        DD.D37 = ""
                        DD.D38 = ""
                    End If

                    sLine = sLine & DD.D35 & AddDelimiter()
                    sLine = sLine & DD.D36 & AddDelimiter()
                    sLine = sLine & DD.D37 & AddDelimiter()
                    ' Joins the address parts with single spaces, trimming after each step so
                    ' empty parts collapse. For example, premises "A", an empty road and area "C"
                    ' give "A C".
                    If AccYear >= 2016 Then
                        NewArray = ""
                        NewArray = Trim(DeducteeC3(IC).NameOfPremises)
                        NewArray = Trim(NewArray)
                        NewArray = NewArray & " " & Trim(DeducteeC3(IC).RoadStreetLane)
                        NewArray = Trim(NewArray)
                        NewArray = NewArray & " " & Trim(DeducteeC3(IC).AreaLocality)
                        NewArray = Trim(NewArray)
                        NewArray = NewArray & " " & Trim(DeducteeC3(IC).TownDistrictCity)
                        NewArray = Trim(NewArray)
                        NewArray = NewArray & " " & Trim(DeducteeC3(IC).State)
                        NewArray = Trim(NewArray)
                        NewArray = NewArray & " " & Trim(DeducteeC3(IC).pin)
                        NewArray = Trim(NewArray)

                        ' Email, contact number, address and TIN_UID are written only when the PAN
                        ' holds one of these three placeholder values; otherwise they stay blank.
                        If (AccYear >= 2016) And (Trim(DeducteeC3(IC).PermanentAccountNumber) = "PANNOTAVBL" Or Trim(DeducteeC3(IC).PermanentAccountNumber) = "PANINVALID" Or Trim(DeducteeC3(IC).PermanentAccountNumber) = "PANAPPLIED") Then


                            DD.D39 = Trim(DeducteeC3(IC).EmailId)
                            DD.D40 = Trim(DeducteeC3(IC).ContactNo)
                            DD.D41 = NewArray
                            DD.D42 = Trim(DeducteeC3(IC).TIN_UID)
                            ' For section 194N, the cash withdrawal amount is formatted with two
                            ' decimals, or "0.00" when empty. Other sections leave the field
                            ' blank.
                            If DeducteeC3(IC).section = "194N" Then
                                If DeducteeC3(IC).AmountCash_Withdrawal <> "" Then

                                    DD.D43 = FormatNumber(DeducteeC3(IC).AmountCash_Withdrawal, 2, TriState.True, TriState.False, TriState.False)
                                Else
                                    DD.D43 = "0.00"
                                End If
                            Else
                                DD.D43 = ""
                            End If


                            DD.D44 = ""
                            DD.D45 = ""
                            DD.D46 = ""
                            DD.D47 = ""
                        Else
                            DD.D39 = ""
                            DD.D40 = ""
                            DD.D41 = ""
                            DD.D42 = ""
                            DD.D42 = ""
                            If DeducteeC3(IC).section = "194N" Then
                                If DeducteeC3(IC).AmountCash_Withdrawal <> "" Then

                                    DD.D43 = FormatNumber(DeducteeC3(IC).AmountCash_Withdrawal, 2, TriState.True, TriState.False, TriState.False)
                                Else
                                    DD.D43 = "0.00"
                                End If
                            Else
                                DD.D43 = ""
                            End If

                            DD.D44 = ""
                            DD.D45 = ""
                            DD.D46 = ""
                            DD.D47 = ""
                        End If
                    Else
                        DD.D39 = ""
                        DD.D40 = ""
                        DD.D41 = ""
                        DD.D42 = ""
                        DD.D42 = ""
                        If DeducteeC3(IC).section = "194N" Then
                            If DeducteeC3(IC).AmountCash_Withdrawal <> "" Then

                                DD.D43 = FormatNumber(DeducteeC3(IC).AmountCash_Withdrawal, 2, TriState.True, TriState.False, TriState.False)
                            Else
                                DD.D43 = "0.00"
                            End If
                        Else
                            DD.D43 = ""
                        End If

                        DD.D44 = ""
                        DD.D45 = ""
                        DD.D46 = ""
                        DD.D47 = ""
                    End If
                    ' D38 and D39 to D47 are appended in field order after all the branches have
                    ' set them.
                    sLine = sLine & DD.D38 & AddDelimiter()
                    sLine = sLine & DD.D39 & AddDelimiter()
                    sLine = sLine & DD.D40 & AddDelimiter()
                    sLine = sLine & DD.D41 & AddDelimiter()
                    sLine = sLine & DD.D42 & AddDelimiter()
                    sLine = sLine & DD.D43 & AddDelimiter()
                    sLine = sLine & DD.D44 & AddDelimiter()
                    sLine = sLine & DD.D45 & AddDelimiter()
                    sLine = sLine & DD.D46 & AddDelimiter()
                    ' xplaceHidetxt is applied to the whole assembled line, trailing delimiter
                    ' included, before the line break.
                    sLine = xplaceHidetxt(sLine & DD.D47 & AddDelimiter()) & Environment.NewLine
                    ReturnStr.Append(sLine)
                End If
            Next

            'if with nil challan and Deductee = Challan SI No and Last Recod
            If isChallanWithNil = True And AccYear > 2012 And ChallanC3(UBound(ChallanC3)).SerialNo = RecordNumber Then
                ' Runs only for a nil challan after 2012 whose RecordNumber equals the SerialNo of
                ' the last ChallanC3 entry. iModify passes the last D5 written, or 0 when no
                ' deductee matched.
                If dlDeducteeNo = 0 Then dlDeducteeCount = 1
                ReturnStr.Append(CreateNilDeducteeDetail27Q(ChallanNo, RecordNumber, AccYear, iModify))
            End If


            ' Lines from all matching deductees, plus any nil line, are returned as one string.
            CreateDeducteeDetail27Q_Old = ReturnStr.ToString

        Catch ex As Exception
            ' The message shows the current iLineCount and the name and PAN of entry IC. Exit
            ' Function then returns Nothing, not the partial text.
            FinishWaiting()
            MsgBox("Error in Deductee Details " & "- Line No:" & iLineCount & ", Deductee name: " & DeducteeC3(IC).NameOfDeductee & " , PAN No : " & DeducteeC3(IC).PermanentAccountNumber & "  , Error Type : " & ex.Message)
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Trims spaces from both ends, then removes every tab, line feed and carriage return.
    ''' </summary>
    Function SpaceReplace(sValue As String) As String

        ' Any error leaves the result unassigned, so the function returns Nothing.
        On Error Resume Next

        ' VB Trim removes only spaces, and it runs before the removals. So " a " followed by a tab
        ' trims to "a " plus the tab, and the result is "a " with the space kept.
        SpaceReplace = Replace(Replace(Replace(Trim(sValue), vbTab, ""), vbLf, ""), vbCr, "")
    End Function
End Class
