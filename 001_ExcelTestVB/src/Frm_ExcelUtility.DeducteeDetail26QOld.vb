' Builds the deductee detail lines for one challan of a 26Q text file from the worksheet "Deductee
' Details" and the in-memory array DeducteeC3. A first pass over the sheet only decides whether a
' nil challan exists. A second pass walks DeducteeC3 and writes one delimited record, fields D1 to
' D53, for each entry of the requested challan. Each record is staged in the shared DD structure
' and a string. The shared counter iLineCount must carry the running line number across calls,
' because each record's first field comes from it. For the last challan of an accounting year
' after 2012, a nil deductee block is appended after the records.
Imports System.Text
Imports Scripting
Imports System.Runtime.InteropServices
Imports Newtonsoft.Json
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils
Imports MySql.Data.MySqlClient
Imports MySql.Data

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

#Region "Create Deductee 26Q"
    ''' <summary>
    ''' Returns all matching records joined, each ending in a newline. ChallanNo selects entries by
    ''' ChallanSerialNo, and RecordNumber is written as field 4. RecordNumber is also compared with
    ''' the last challan's serial number to decide on the nil block. AccYear must be numeric text,
    ''' because CDbl on anything else throws into the Catch. On any exception the result is never
    ''' assigned, so the caller gets Nothing.
    ''' </summary>
    Private Function CreateDeducteeDetail26Q_old(ByVal ChallanNo As Double, ByVal RecordNumber As Double, ByVal AccYear As String, ByVal TotalNoChallan As Double) As String
        Dim st As String
        Dim i As Double
        Dim sb As New System.Text.StringBuilder
        Dim fsto As FileSystemObject = New FileSystemObject
        sheet = workbook.Worksheets("Deductee Details")
        Dim rng As Range = sheet.GetDataRange()
        Dim DeducteeMaxRow As Double
        ' Reset on every call. Only the sheet scan below can set it, and the nil block at the end
        ' reads it.
        isChallanWithNil = False
        ' Ends up holding the D5 serial of the last record written, and is handed to
        ' CreateNilDeducteeDetail26Q as its starting point.
        Dim iTotalner As Integer = 0
        iTotalner = 0
        Dim strModify As String
        Try
            DeducteeMaxRow = rng.BottomRowIndex
            ' Scanning stops at an "End of Data" marker in column 1 or a blank column 2. A row
            ' counts as nil when column 10 is zero or negative, column 18 is zero and column 27 is
            ' not MODIFY. For example, column 10 "0", column 18 empty and column 27 empty gives
            ' Val("") = 0, so the flag is set.
            For l = 2 To DeducteeMaxRow
                strModify = UCase(Trim(sheet.Cells(l, 27).DisplayText))
                If (UCase(Trim(sheet.Cells(l, 1).DisplayText)) = UCase("End of Data")) Or (UCase(Trim(sheet.Cells(l, 2).DisplayText)) = "") Then
                    Exit For
                Else
                    If Val(sheet.Cells(l, 10).DisplayText) <= 0 And Val(sheet.Cells(l, 18).DisplayText) = 0 And strModify <> "MODIFY" Then
                        isChallanWithNil = True
                        Exit For
                    End If
                End If
            Next
            Dim upperBound As Double = UBound(DeducteeC3)
            For i = 0 To upperBound
                ' Val returns 0 for blank or non-numeric text, so entries whose TDS is empty or
                ' unreadable are skipped just like zero-tax entries.
                If (DeducteeC3(i).ChallanSerialNo = ChallanNo) And Val(DeducteeC3(i).TDS) > 0 Then
                    st = ""
                    ' iLineCount is shared state and is incremented before use, so a call that
                    ' starts at 10 numbers its first record 11.
                    iLineCount = iLineCount + 1

                    DD.D1 = CStr(iLineCount)
                    st = st & DD.D1 & AddDelimiter()

                    DD.D2 = "DD"
                    st = st & DD.D2 & AddDelimiter()

                    DD.D3 = CountBatchNumber
                    st = st & DD.D3 & AddDelimiter()

                    DD.D4 = RecordNumber
                    st = st & DD.D4 & AddDelimiter()
                    ' Added entries get a fresh serial from getMaxDeducteeRecord for their
                    ' challan. Modified and deleted entries keep the SerialNo they already carry.
                    If DeducteeC3(i).Identifier = "Add" Then
                        DD.D5 = getMaxDeducteeRecord(DeducteeC3(i).ChallanSerialNo)
                    Else
                        DD.D5 = DeducteeC3(i).SerialNo
                    End If
                    iTotalner = Val(DD.D5)
                    If iLineCount = 154 Then
                        iTotalner = Val(DD.D5)
                    End If
                    st = st & DD.D5 & AddDelimiter()
                    ' The identifier maps to a one-letter flag: Modify to U, Delete to D and Add
                    ' to A. D30 later tests the D value.
                    If DeducteeC3(i).Identifier = "Modify" Then
                        DD.D6 = "U"
                        st = st & DD.D6 & AddDelimiter()
                    ElseIf DeducteeC3(i).Identifier = "Delete" Then
                        DD.D6 = "D"
                        st = st & DD.D6 & AddDelimiter()
                    ElseIf DeducteeC3(i).Identifier = "Add" Then
                        DD.D6 = "A"
                        st = st & DD.D6 & AddDelimiter()
                    End If

                    DD.D7 = ""
                    st = st & DD.D7 & AddDelimiter()

                    If DeducteeC3(i).Identifier = "Delete" Then
                        DD.D8 = ""
                        st = st & DD.D8 & AddDelimiter()
                    Else
                        DD.D8 = DeducteeC3(i).deducteeCode
                        st = st & DD.D8 & AddDelimiter()
                    End If

                    If DeducteeC3(i).Identifier = "Add" Then
                        DD.D9 = ""
                        st = st & DD.D9 & AddDelimiter()
                    Else
                        ' For non-Add entries, the current PAN is used when PANAvailableinC5
                        ' accepts it; otherwise LastPanOfEmployee is written.
                        If PANAvailableinC5(DeducteeC3(i).PermanentAccountNumber) = True Then
                            DD.D9 = DeducteeC3(i).PermanentAccountNumber
                        Else
                            DD.D9 = DeducteeC3(i).LastPanOfEmployee
                        End If

                        st = st & DD.D9 & AddDelimiter()
                    End If

                    If DeducteeC3(i).Identifier = "Add" Then
                        DD.D10 = DeducteeC3(i).PermanentAccountNumber
                    Else
                        DD.D10 = DeducteeC3(i).PermanentAccountNumber
                    End If
                    st = st & DD.D10 & AddDelimiter()

                    If DeducteeC3(i).Identifier = "Add" Then
                        DD.D11 = ""
                    Else
                        DD.D11 = AddZero(DeducteeC3(i).LstPartyEmpPANRefNo, 10)
                    End If
                    st = st & DD.D11 & AddDelimiter()

                    ' Add and Modify take PanRefNo. Delete takes LstPartyEmpPANRefNo only when it
                    ' is non-empty. Any other identifier takes PanRefNo, but only if the trimmed
                    ' LstPartyEmpPANRefNo is non-empty. Every non-empty value is zero-padded by
                    ' AddZero to width 10.
                    If DeducteeC3(i).Identifier = "Add" Or DeducteeC3(i).Identifier = "Modify" Then
                        DD.D12 = AddZero(DeducteeC3(i).PanRefNo, 10)
                    ElseIf DeducteeC3(i).Identifier = "Delete" Then
                        If Len(DeducteeC3(i).LstPartyEmpPANRefNo) > 0 Then
                            DD.D12 = AddZero(DeducteeC3(i).LstPartyEmpPANRefNo, 10)
                        Else
                            DD.D12 = ""
                        End If
                    Else
                        If Len(Trim(DeducteeC3(i).LstPartyEmpPANRefNo)) > 0 Then
                            DD.D12 = AddZero(DeducteeC3(i).PanRefNo, 10)
                        Else
                            DD.D12 = ""
                        End If
                    End If

                    st = st & DD.D12 & AddDelimiter()

                    If DeducteeC3(i).Identifier = "Delete" Then
                        DD.D13 = ""
                        st = st & DD.D13 & AddDelimiter()
                    Else
                        DD.D13 = ReplaceSplChr(DeducteeC3(i).NameOfDeductee)
                        st = st & DD.D13 & AddDelimiter()
                    End If


                    ' The FormatNumber arguments mean: two decimals, a leading zero, no
                    ' parentheses for negatives and no digit grouping. The lack of grouping lets
                    ' Val read the text back later.
                    DD.D14 = FormatNumber(Val(DeducteeC3(i).TDS), 2, TriState.True, TriState.False, TriState.False)
                    st = st & DD.D14 & AddDelimiter()

                    DD.D15 = FormatNumber(Val(DeducteeC3(i).Surcharge), 2, TriState.True, TriState.False, TriState.False)
                    st = st & DD.D15 & AddDelimiter()

                    DD.D16 = FormatNumber(Val(DeducteeC3(i).EducationCess), 2, TriState.True, TriState.False, TriState.False)
                    st = st & DD.D16 & AddDelimiter()


                    DD.D17 = FormatNumber(Val(DeducteeC3(i).TotalAmountOfTaxDeducted), 2, TriState.True, TriState.False, TriState.False)
                    st = st & DD.D17 & AddDelimiter()

                    ' Added entries have no earlier totals, so the "last" amounts D18 and D20 stay
                    ' blank. Other identifiers format LastTotalTaxDeducted and
                    ' LasttotalTaxDeposited.
                    If DeducteeC3(i).Identifier = "Add" Then
                        DD.D18 = ""
                        st = st & DD.D18 & AddDelimiter()
                    Else
                        DD.D18 = FormatNumber(Val(DeducteeC3(i).LastTotalTaxDeducted), 2, TriState.True, TriState.False, TriState.False)
                        st = st & DD.D18 & AddDelimiter()
                    End If

                    If DeducteeC3(i).Identifier = "Add" Then
                        DD.D19 = FormatNumber(Val(DeducteeC3(i).TotalTaxDeposited), 2, TriState.True, TriState.False, TriState.False)
                        st = st & DD.D19 & AddDelimiter()
                    Else
                        DD.D19 = FormatNumber(Val(DeducteeC3(i).TotalTaxDeposited), 2, TriState.True, TriState.False, TriState.False)
                        st = st & DD.D19 & AddDelimiter()
                    End If

                    If DeducteeC3(i).Identifier = "Add" Then
                        DD.D20 = ""
                        st = st & DD.D20 & AddDelimiter()
                    Else
                        DD.D20 = FormatNumber(Val(DeducteeC3(i).LasttotalTaxDeposited), 2, TriState.True, TriState.False, TriState.False)
                        st = st & DD.D20 & AddDelimiter()
                    End If

                    DD.D21 = ""
                    st = st & DD.D21 & AddDelimiter()

                    If DeducteeC3(i).Identifier = "Delete" Then
                        DD.D22 = ""
                        st = st & DD.D22 & AddDelimiter()
                    Else
                        DD.D22 = FormatNumber(Val(DeducteeC3(i).AmountofPaymentCredit), 2, TriState.True, TriState.False, TriState.False)
                        st = st & DD.D22 & AddDelimiter()
                    End If

                    If DeducteeC3(i).Identifier = "Delete" Then
                        DD.D23 = ""
                        st = st & DD.D23 & AddDelimiter()
                    Else
                        DD.D23 = DateToText(DeducteeC3(i).DateOnWhichAmountPaid)
                        st = st & DD.D23 & AddDelimiter()
                    End If

                    If DeducteeC3(i).Identifier = "Delete" Then
                        DD.D24 = ""
                        st = st & DD.D24 & AddDelimiter()
                    Else
                        ' This relies on the ungrouped text from D17. For example, "1500.00" gives
                        ' Val 1500, so the deduction date is written. A grouped "1,500.00" would
                        ' have stopped Val at the comma and read 1, while "0.00" leaves the date
                        ' blank.
                        If Val(DD.D17) > 0 Then
                            DD.D24 = DateToText(DeducteeC3(i).DateOnWhicheTaxDeducted)
                        Else
                            DD.D24 = ""
                        End If
                        st = st & DD.D24 & AddDelimiter()
                    End If
                    DD.D25 = ""

                    st = st & DD.D25 & AddDelimiter()


                    If DeducteeC3(i).Identifier = "Delete" Then
                        DD.D26 = ""
                        st = st & DD.D26 & AddDelimiter()
                    Else
                        ' The rate uses four decimals, unlike the two used for the amounts.
                        DD.D26 = FormatNumber(DeducteeC3(i).RateAtWhichTaxDeducted, 4, TriState.True, TriState.False, TriState.False)
                        st = st & DD.D26 & AddDelimiter()
                    End If

                    DD.D27 = ""
                    st = st & DD.D27 & AddDelimiter()

                    ' An accounting year above 2012, such as "2013", always blanks D28. Earlier
                    ' years write paidByCashCheque, except for deleted entries.
                    If CDbl(AccYear) > 2012 Then
                        DD.D28 = ""
                        st = st & DD.D28 & AddDelimiter()
                    Else
                        If DeducteeC3(i).Identifier = "Delete" Then
                            DD.D28 = ""
                            st = st & DD.D28 & AddDelimiter()
                        Else
                            DD.D28 = DeducteeC3(i).paidByCashCheque
                            st = st & DD.D28 & AddDelimiter()
                        End If
                    End If

                    'Blank 29
                    DD.D29 = ""
                    st = st & DD.D29 & AddDelimiter()

                    If DD.D6 = "D" Then
                        ' On deleted records, reason codes A, B and Y are blanked regardless of
                        ' case, while any other code passes through. Non-deleted records always
                        ' keep the reason as given.
                        If UCase(DeducteeC3(i).ReasonForNonDeduction) = "A" Or
                        UCase(DeducteeC3(i).ReasonForNonDeduction) = "B" Or
                        UCase(DeducteeC3(i).ReasonForNonDeduction) = "Y" Then
                            DD.D30 = ""
                        Else
                            DD.D30 = DeducteeC3(i).ReasonForNonDeduction
                        End If
                    Else
                        DD.D30 = DeducteeC3(i).ReasonForNonDeduction
                    End If


                    st = st & DD.D30 & AddDelimiter()

                    DD.D31 = ""
                    st = st & DD.D31 & AddDelimiter()
                    DD.D32 = ""
                    st = st & DD.D32 & AddDelimiter()

                    ' Section and certificate number are filled only for years after 2012 and only
                    ' for entries that are not deleted. The section text is trimmed and mapped
                    ' through getSection.
                    If CDbl(AccYear) > 2012 Then 'changes for blank
                        If DeducteeC3(i).Identifier = "Delete" Then
                            DD.D33 = ""
                            DD.D34 = ""
                        Else
                            DD.D33 = getSection(Trim(DeducteeC3(i).section))
                            DD.D34 = DeducteeC3(i).CertificateNo
                        End If
                    Else
                        DD.D33 = ""
                        DD.D34 = ""
                    End If

                    st = st & DD.D33 & AddDelimiter()
                    st = st & DD.D34 & AddDelimiter()

                    ' D38 is set here but appended further down after D37's delimiter, so the
                    ' record still runs D1 to D53 in order.
                    DD.D35 = ""
                    DD.D36 = ""
                    DD.D37 = ""
                    DD.D38 = ""
                    st = st & DD.D35 & AddDelimiter()
                    st = st & DD.D36 & AddDelimiter()
                    st = st & DD.D37 & AddDelimiter()

                    DD.D39 = ""
                    DD.D40 = ""
                    DD.D41 = ""
                    DD.D42 = ""

                    ' Only section "194N" carries the cash withdrawal amount, and an empty amount
                    ' becomes "0.00". Every other section leaves D43 blank.
                    If DeducteeC3(i).section = "194N" Then
                        If DeducteeC3(i).AmountCash_Withdrawal <> "" Then
                            DD.D43 = FormatNumber(DeducteeC3(i).AmountCash_Withdrawal, 2, TriState.True, TriState.False, TriState.False)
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
                    DD.D48 = ""
                    DD.D49 = ""
                    DD.D50 = ""
                    DD.D51 = ""
                    DD.D52 = ""
                    DD.D53 = ""


                    st = st & DD.D38 & AddDelimiter()
                    st = st & DD.D39 & AddDelimiter()
                    st = st & DD.D40 & AddDelimiter()
                    st = st & DD.D41 & AddDelimiter()
                    st = st & DD.D42 & AddDelimiter()
                    st = st & DD.D43 & AddDelimiter()

                    st = st & DD.D44 & AddDelimiter()
                    st = st & DD.D45 & AddDelimiter()
                    st = st & DD.D46 & AddDelimiter()
                    st = st & DD.D47 & AddDelimiter()
                    st = st & DD.D48 & AddDelimiter()
                    st = st & DD.D49 & AddDelimiter()
                    st = st & DD.D50 & AddDelimiter()
                    st = st & DD.D51 & AddDelimiter()
                    st = st & DD.D52 & AddDelimiter()
                    ' xplaceHidetxt is applied to the finished record, including its final
                    ' delimiter, before the newline is added.
                    st = xplaceHidetxt(st & DD.D53 & AddDelimiter()) & Environment.NewLine
                    sb.Append(st)
                End If
            Next

            'if challan with nil
            If (isChallanWithNil = True And CDbl(AccYear) > 2012) And (CDbl(ChallanC3(UBound(ChallanC3)).SerialNo) = RecordNumber) Then
                ' When dlDeducteeNo is zero, dlDeducteeCount is set to 1 before the nil records
                ' are built.
                If dlDeducteeNo = 0 Then
                    dlDeducteeCount = 1
                End If

                sb.Append(CreateNilDeducteeDetail26Q(ChallanNo, RecordNumber, AccYear, iTotalner))
            End If
            CreateDeducteeDetail26Q_old = sb.ToString()
        Catch ex As Exception
            FinishWaiting()
            Dim strErrName As String = ""
            Dim strErrPan As String = ""
            ' The bounds check guards the report. After the loop completes, i is one past UBound,
            ' so an error raised later reports no name or PAN. An error before the loop leaves i
            ' at 0.
            If DeducteeC3 IsNot Nothing AndAlso i >= 0 AndAlso i <= UBound(DeducteeC3) Then
                strErrName = "" & DeducteeC3(i).NameOfDeductee
                strErrPan = "" & DeducteeC3(i).PermanentAccountNumber
            End If
            ' The message shows the running line number at the time of failure, which matches the
            ' record being built when the error came from inside the loop.
            MsgBox("Error in Deductee Details - Line No:" & iLineCount & ", Deductee name: " & strErrName & " , PAN No : " & strErrPan & "  , Error Type : " & ex.Message)
            CreateLog(ex.Message.ToString(), "Excel " & FormName, "CreateDeducteeDetail26Q")
        End Try

    End Function
#End Region
End Class
