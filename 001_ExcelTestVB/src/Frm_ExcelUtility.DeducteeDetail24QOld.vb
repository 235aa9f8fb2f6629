' Builds the "DD" (deductee detail) lines of a delimited text return for one challan, from the
' shared DeducteeC3 array and the "Deductee Details" worksheet. It first scans the worksheet to
' set the shared isChallanWithNil flag. It then writes one line for each DeducteeC3 entry that
' belongs to the challan, using the shared DD record as scratch space and advancing the shared
' iLineCount. For the challan whose serial number matches the last ChallanC3 entry, it can also
' append a nil-deductee record through CreateNilDeducteeDetail_24Q. Callers must have loaded
' workbook, DeducteeC3 and ChallanC3, and set CountBatchNumber, before calling.
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet
Imports Newtonsoft.Json
Imports ExcelTestVB.WebConnection
Imports System.Net.Http
Imports ExcelTestVB.MdlMain
Imports System.Text

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set to 1 just before a nil-deductee record is appended, when dlDeducteeNo is zero; this file
    ''' never reads it.
    ''' </summary>
    Dim dlDeducteeCount As Double
#Region "Deductee Details"

#Region "Create Deductee Details Record 24Q for 2007-Apr To 2009-Mar"
    ''' <summary>
    ''' Returns one newline-terminated line per matching deductee, each with 47 fields and a
    ''' delimiter after every field. The DD values come from the entry's Identifier ("Add", "Modify"
    ''' or "Delete") and from AccYear. On an exception it shows a message and returns Nothing.
    ''' </summary>
    Private Function CreateDeducteeDetail24Q_old(ByVal ChallanNo As Double, ByVal RecordNumber As Double, ByVal AccYear As String, ByVal TotalNoChallan As Double, ByVal DepositDate As String) As String
        Dim sRecord As New StringBuilder
        Dim fso As New Scripting.FileSystemObject
        Dim str As String
        Dim strDepositDate As String = ""
        ' Reassigns the shared Sheet field, so any code that later reads Sheet sees this
        ' worksheet.
        Sheet = workbook.Worksheets("Deductee Details")
        Dim TotalRow As Range = Sheet.GetDataRange()
        Dim i As Double
        Dim J As Double
        Dim DeductectStatus As String
        ' Reset before the scan so a nil result from an earlier challan does not carry into this
        ' one.
        isChallanWithNil = False
        Try
            ' DevExpress cell indexes are zero-based, so the scan starts at row index 2.
            ' BottomRowIndex bounds the scan to the used range.
            For J = 2 To TotalRow.BottomRowIndex
                DeductectStatus = UCase(Trim(Sheet.Cells(J, 21).DisplayText))
                ' The scan ends at an "End of Data" marker in column index 1 or at a blank cell in
                ' column index 3. The nil check below only sees rows above that point.
                If UCase(Trim(Sheet.Cells(J, 1).DisplayText)) = UCase("End of Data") Or UCase(Trim(Sheet.Cells(J, 3).DisplayText)) = "" Then
                    Exit For
                Else
                    ' Val reads blank text as 0. So a row with column 7 showing "0" and column 11
                    ' blank counts as nil, unless its status column reads MODIFY. Any exception in
                    ' this scan is swallowed, and the flag keeps whatever value it had reached.
                    If (Val(Sheet.Cells(J, 7).DisplayText) <= 0 And Val(Sheet.Cells(J, 11).DisplayText) = 0) And (Not DeductectStatus = "MODIFY") Then
                        isChallanWithNil = True
                        Exit For
                    End If
                End If
            Next
        Catch ex As Exception

        End Try


        Try
            ' Holds the D5 serial of the last line written; it is passed to the nil record. It
            ' stays 0 when no entry matches the challan.
            Dim by As Integer = 0
            For i = 0 To UBound(DeducteeC3)
                If DeducteeC3(i).ChallanSerialNo = ChallanNo Then
                    str = ""
                    ' iLineCount is shared and never reset here, so line numbers continue across
                    ' challans and across calls.
                    iLineCount = iLineCount + 1
                    DD.D1 = iLineCount
                    str = str & DD.D1 & AddDelimiter()
                    DD.D2 = "DD"
                    str = str & DD.D2 & AddDelimiter()
                    DD.D3 = CountBatchNumber
                    str = str & DD.D3 & AddDelimiter()
                    DD.D4 = RecordNumber
                    str = str & DD.D4 & AddDelimiter()
                    ' New rows take the next serial from getMaxDeducteeRecord for their challan.
                    ' Other rows keep their existing SerialNo; non-numeric text becomes 0 through
                    ' Val.
                    If DeducteeC3(i).Identifier = "Add" Then
                        DD.D5 = getMaxDeducteeRecord(DeducteeC3(i).ChallanSerialNo)
                    Else
                        DD.D5 = Val(DeducteeC3(i).SerialNo)
                    End If
                    by = DD.D5
                    str = str & DD.D5 & AddDelimiter()
                    ' An Identifier other than the three values appends nothing here, so every
                    ' later field on that line sits one column earlier.
                    If DeducteeC3(i).Identifier = "Modify" Then
                        DD.D6 = "U"
                        str = str & DD.D6 & AddDelimiter()
                    ElseIf DeducteeC3(i).Identifier = "Delete" Then
                        DD.D6 = "D"
                        str = str & DD.D6 & AddDelimiter()
                    ElseIf DeducteeC3(i).Identifier = "Add" Then
                        DD.D6 = "A"
                        str = str & DD.D6 & AddDelimiter()
                    End If

                    ' AccYear is a String, and late-bound comparison converts it to a number. For
                    ' example, "2010" > 2009 is true.
                    If AccYear > 2009 Then
                        If Trim(UCase(DeducteeC3(i).PermanentAccountNumber)) = "PANNOTAVBL" _
                        Or Trim(UCase(DeducteeC3(i).PermanentAccountNumber)) = "PANINVALID" _
                        Or Trim(UCase(DeducteeC3(i).PermanentAccountNumber)) = "PANAPPLIED" Then
                            DD.D7 = AddZero(DeducteeC3(i).PanRefNo, 9)
                        Else
                            DD.D7 = ""
                        End If
                    Else
                        ' Before the cut-off, only Add and Modify rows carry a reference number.
                        ' It is written for a placeholder PAN, or when the reference is non-blank
                        ' and numerically above zero.
                        If DeducteeC3(i).Identifier = "Add" Or DeducteeC3(i).Identifier = "Modify" Then
                            If Trim(UCase(DeducteeC3(i).PermanentAccountNumber)) = "PANNOTAVBL" _
                            Or Trim(UCase(DeducteeC3(i).PermanentAccountNumber)) = "PANINVALID" _
                            Or Trim(UCase(DeducteeC3(i).PermanentAccountNumber)) = "PANAPPLIED" Then
                                DD.D7 = AddZero(DeducteeC3(i).PanRefNo, 9)
                            ElseIf Len(Trim(DeducteeC3(i).PanRefNo)) > 0 Then
                                If Val(Trim(DeducteeC3(i).PanRefNo)) > 0 Then
                                    DD.D7 = AddZero(DeducteeC3(i).PanRefNo, 9)
                                Else
                                    DD.D7 = ""
                                End If
                            Else
                                DD.D7 = ""
                            End If
                        Else
                            DD.D7 = ""
                        End If
                    End If
                    str = str & DD.D7 & AddDelimiter()
                    If DeducteeC3(i).Identifier = "Delete" Then
                        DD.D8 = ""
                        str = str & DD.D8 & AddDelimiter()
                    Else
                        DD.D8 = DeducteeC3(i).deducteeCode
                        str = str & DD.D8 & AddDelimiter()
                    End If
                    If DeducteeC3(i).Identifier = "Add" Then
                        DD.D9 = ""
                        str = str & DD.D9 & AddDelimiter()
                    Else
                        ' For existing rows, the PAN goes out only if PANAvailableinC5 accepts it;
                        ' otherwise the previously filed PAN (LastPanOfEmployee) is written.
                        If PANAvailableinC5(DeducteeC3(i).PermanentAccountNumber) Then
                            DD.D9 = DeducteeC3(i).PermanentAccountNumber
                        Else
                            DD.D9 = DeducteeC3(i).LastPanOfEmployee
                        End If
                        str = str & DD.D9 & AddDelimiter()
                    End If


                    If DeducteeC3(i).Identifier = "Add" Then
                        DD.D10 = DeducteeC3(i).PermanentAccountNumber
                    Else
                        DD.D10 = DeducteeC3(i).PermanentAccountNumber
                    End If
                    str = str & DD.D10 & AddDelimiter()
                    If DeducteeC3(i).Identifier = "Add" Then
                        DD.D11 = ""
                    Else
                        DD.D11 = ""
                    End If
                    str = str & DD.D11 & AddDelimiter()
                    ' After 2009, Add and Modify rows use PanRefNo and Delete rows use
                    ' LstPartyEmpPANRefNo, both with width 10. Any other identifier gets PanRefNo
                    ' only when LstPartyEmpPANRefNo is non-blank. In earlier years only Delete
                    ' rows fill this field.
                    If AccYear > 2009 Then
                        If DeducteeC3(i).Identifier = "Add" Or DeducteeC3(i).Identifier = "Modify" Then
                            DD.D12 = AddZero(DeducteeC3(i).PanRefNo, 10)
                        ElseIf DeducteeC3(i).Identifier = "Delete" Then 'IPN TDS On Salary
                            If Len(DeducteeC3(i).LstPartyEmpPANRefNo) > 0 Then
                                DD.D12 = AddZero(DeducteeC3(i).LstPartyEmpPANRefNo, 10)
                            Else
                                DD.D12 = ""
                            End If
                        ElseIf Len(Trim(DeducteeC3(i).LstPartyEmpPANRefNo)) > 0 Then
                            DD.D12 = AddZero(DeducteeC3(i).PanRefNo, 10)
                        Else
                            DD.D12 = ""
                        End If
                    Else
                        If DeducteeC3(i).Identifier = "Delete" Then 'IPN TDS On Salary
                            If Len(DeducteeC3(i).LstPartyEmpPANRefNo) > 0 Then
                                DD.D12 = AddZero(DeducteeC3(i).LstPartyEmpPANRefNo, 10)
                            Else
                                DD.D12 = ""
                            End If
                        Else
                            DD.D12 = ""
                        End If
                    End If

                    str = str & DD.D12 & AddDelimiter()
                    If DeducteeC3(i).Identifier = "Delete" Then
                        DD.D13 = ""
                        str = str & DD.D13 & AddDelimiter()
                    Else
                        DD.D13 = ReplaceSplChr(DeducteeC3(i).NameOfDeductee)
                        str = str & DD.D13 & AddDelimiter()
                    End If
                    ' Two decimals, a leading zero, no parentheses and no digit grouping. For
                    ' example, Val("1234.5") becomes "1234.50" and Val(".5") becomes "0.50".
                    DD.D14 = FormatNumber(Val(DeducteeC3(i).TDS), 2, TriState.True, TriState.False, TriState.False)
                    str = str & DD.D14 & AddDelimiter()
                    DD.D15 = FormatNumber(Val(DeducteeC3(i).Surcharge), 2, TriState.True, TriState.False, TriState.False)
                    str = str & DD.D15 & AddDelimiter()
                    DD.D16 = FormatNumber(Val(DeducteeC3(i).EducationCess), 2, TriState.True, TriState.False, TriState.False)
                    str = str & DD.D16 & AddDelimiter()
                    DD.D17 = FormatNumber(Val(DeducteeC3(i).TotalAmountOfTaxDeducted), 2, TriState.True, TriState.False, TriState.False)
                    str = str & DD.D17 & AddDelimiter()
                    If DeducteeC3(i).Identifier = "Add" Then
                        DD.D18 = ""
                        str = str & DD.D18 & AddDelimiter()
                    Else
                        DD.D18 = FormatNumber(Val(DeducteeC3(i).LastTotalTaxDeducted), 2, TriState.True, TriState.False, TriState.False)
                        str = str & DD.D18 & AddDelimiter()
                    End If
                    If DeducteeC3(i).Identifier = "Add" Then
                        DD.D19 = FormatNumber(Val(DeducteeC3(i).TotalTaxDeposited), 2, TriState.True, TriState.False, TriState.False)
                        str = str & DD.D19 & AddDelimiter()
                    Else
                        ' For non-Add rows the value goes to FormatNumber without Val, so
                        ' FormatNumber does the conversion itself. Text it cannot convert raises
                        ' an exception, which is handled by the outer Catch.
                        DD.D19 = FormatNumber((DeducteeC3(i).TotalTaxDeposited), 2, TriState.True, TriState.False, TriState.False)
                        str = str & DD.D19 & AddDelimiter()
                    End If
                    If DeducteeC3(i).Identifier = "Add" Then
                        DD.D20 = ""
                        str = str & DD.D20 & AddDelimiter()
                    Else
                        DD.D20 = FormatNumber(DeducteeC3(i).LasttotalTaxDeposited, 2, TriState.True, TriState.False, TriState.False)
                        str = str & DD.D20 & AddDelimiter()
                    End If
                    DD.D21 = ""
                    str = str & DD.D21 & AddDelimiter()
                    If DeducteeC3(i).Identifier = "Delete" Then
                        DD.D22 = ""
                        str = str & DD.D22 & AddDelimiter()
                    Else
                        DD.D22 = FormatNumber(DeducteeC3(i).AmountofPaymentCredit, 2, TriState.True, TriState.False, TriState.False)
                        str = str & DD.D22 & AddDelimiter()
                    End If
                    If DeducteeC3(i).Identifier = "Delete" Then
                        DD.D23 = ""
                        str = str & DD.D23 & AddDelimiter()
                    Else
                        DD.D23 = DateToText(DeducteeC3(i).DateOnWhichAmountPaid)
                        str = str & DD.D23 & AddDelimiter()
                    End If
                    If DeducteeC3(i).Identifier = "Delete" Then
                        DD.D24 = ""
                        str = str & DD.D24 & AddDelimiter()
                    Else
                        ' D17 holds formatted text such as "0.00", so Val turns it back into a
                        ' number. The tax-deducted date is written only when that total is above
                        ' zero.
                        If Val(DD.D17) > 0 Then
                            If DeducteeC3(i).DateOnWhicheTaxDeducted <> "" Then
                                DD.D24 = DateToText(DeducteeC3(i).DateOnWhicheTaxDeducted)
                            Else
                                DD.D24 = ""
                            End If
                        Else
                            DD.D24 = ""
                        End If
                        str = str & DD.D24 & AddDelimiter()
                    End If
                    If DeducteeC3(i).Identifier = "Delete" Then
                        DD.D25 = ""
                        str = str & DD.D25 & AddDelimiter()
                    Else
                        ' Uses the row's own deposit date when one is given, otherwise the
                        ' DepositDate argument. Only row dates are remembered in strDepositDate,
                        ' so the nil record gets the last non-blank row date, or "" if there was
                        ' none.
                        If DeducteeC3(i).DateofDepositOfTax <> "" Then
                            DD.D25 = DateToText(DeducteeC3(i).DateofDepositOfTax)
                            strDepositDate = DeducteeC3(i).DateofDepositOfTax
                        Else
                            DD.D25 = DateToText(CDate(DepositDate))
                        End If
                        str = str & DD.D25 & AddDelimiter()
                    End If
                    If DeducteeC3(i).Identifier = "Delete" Then
                        DD.D26 = ""
                        str = str & DD.D26 & AddDelimiter()
                    Else
                        DD.D26 = ""
                        str = str & DD.D26 & AddDelimiter()
                    End If
                    DD.D27 = ""
                    str = str & DD.D27 & AddDelimiter()
                    If DeducteeC3(i).Identifier = "Delete" Then
                        DD.D28 = ""
                        str = str & DD.D28 & AddDelimiter()
                    Else
                        ' After 2012 this cash/cheque column is left blank. The same
                        ' paidByCashCheque value still drives D33 further down.
                        If AccYear > 2012 Then
                            DD.D28 = ""
                        Else
                            DD.D28 = DeducteeC3(i).paidByCashCheque
                        End If
                        str = str & DD.D28 & AddDelimiter()
                    End If
                    DD.D29 = ""
                    str = str & DD.D29 & AddDelimiter()
                    If AccYear > 2009 Then
                        DD.D30 = DeducteeC3(i).ReasonForNonDeduction
                    Else
                        ' Before the cut-off, a reason code of "C" (any case, trimmed) is written
                        ' as blank; other codes pass through unchanged.
                        If Trim(UCase(DeducteeC3(i).ReasonForNonDeduction)) = "C" Then
                            DD.D30 = ""
                        Else
                            DD.D30 = DeducteeC3(i).ReasonForNonDeduction
                        End If
                    End If
                    str = str & DD.D30 & AddDelimiter()
                    DD.D31 = ""
                    str = str & DD.D31 & AddDelimiter()
                    DD.D32 = ""
                    str = str & DD.D32 & AddDelimiter()
                    ' After 2012, non-Delete rows get "92A" when paidByCashCheque trims to "Y" and
                    ' "92B" otherwise, plus the certificate number. All other cases leave both
                    ' fields blank.
                    If AccYear > 2012 Then
                        If DeducteeC3(i).Identifier = "Delete" Then
                            DD.D33 = "" '92 required or not
                            DD.D34 = "" 'Certificate Number
                        Else
                            If Trim(DeducteeC3(i).paidByCashCheque) = "Y" Then
                                DD.D33 = Trim("92A")
                            Else
                                DD.D33 = Trim("92B")
                            End If
                            DD.D34 = DeducteeC3(i).CertificateNo
                        End If
                    Else
                        DD.D33 = "" '92 required or not
                        DD.D34 = "" 'Certificate Number
                    End If
                    str = str & DD.D33 & AddDelimiter()
                    str = str & DD.D34 & AddDelimiter()
                    DD.D35 = ""
                    DD.D36 = "" 'Remarks1
                    DD.D37 = "" 'Remarks2
                    ' D38 is assigned here but appended after D37, so the fields stay in D35 to
                    ' D47 order.
                    DD.D38 = ""
                    str = str & DD.D35 & AddDelimiter()
                    str = str & DD.D36 & AddDelimiter()
                    str = str & DD.D37 & AddDelimiter()
                    DD.D39 = ""
                    DD.D40 = ""
                    DD.D41 = ""
                    DD.D42 = ""
                    DD.D43 = ""
                    DD.D44 = ""
                    DD.D45 = ""
                    DD.D46 = ""
                    DD.D47 = ""

                    str = str & DD.D38 & AddDelimiter()
                    str = str & DD.D39 & AddDelimiter()
                    str = str & DD.D40 & AddDelimiter()
                    str = str & DD.D41 & AddDelimiter()
                    str = str & DD.D42 & AddDelimiter()
                    str = str & DD.D43 & AddDelimiter()
                    str = str & DD.D44 & AddDelimiter()
                    str = str & DD.D45 & AddDelimiter()
                    str = str & DD.D46 & AddDelimiter()
                    ' The last field also ends with a delimiter. xplaceHidetxt is applied to the
                    ' whole line before the newline is added.
                    str = xplaceHidetxt(str & DD.D47 & AddDelimiter()) & Environment.NewLine
                    sRecord.Append(str)
                End If
            Next i
            ' The nil record is added only after 2012, when the scan found a nil row and this
            ' challan's RecordNumber equals the SerialNo of the last ChallanC3 entry. As a result,
            ' it is appended once, after the final challan's deductees.
            If isChallanWithNil = True And AccYear > 2012 And CDbl(ChallanC3(ChallanC3.Length - 1).SerialNo) = RecordNumber Then
                If dlDeducteeNo = 0 Then
                    dlDeducteeCount = 1
                End If
                ' Receives the last row deposit date and the last D5 serial, so the nil record
                ' follows on from the lines written above.
                sRecord.Append(CreateNilDeducteeDetail_24Q(ChallanNo, RecordNumber, strDepositDate, AccYear, by))
            End If
            ' Assigning to the function name sets the return value. The exception path skips this,
            ' so the function returns Nothing.
            CreateDeducteeDetail24Q_old = sRecord.ToString
        Catch ex As Exception
            ' The deductee name and PAN appear only when i still indexes DeducteeC3. Otherwise the
            ' message gives only the running line count and the error text.
            FinishWaiting()
            If DeducteeC3 IsNot Nothing AndAlso i >= 0 AndAlso i <= UBound(DeducteeC3) Then
                MsgBox("Error in Deductee Details - Line No:" & iLineCount & ", Deductee name: " & DeducteeC3(i).NameOfDeductee & " , PAN No : " & DeducteeC3(i).PermanentAccountNumber & "  , Error Type : " & ex.Message)
            Else
                MsgBox("Error in Deductee Details - Line No:" & iLineCount & "  , Error Type : " & ex.Message)
            End If
        End Try

    End Function
#End Region

#End Region

End Class
