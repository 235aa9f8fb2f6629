' Builds the deductee-detail lines of a delimited return file for deductees who have no tax
' deducted and no challan serial, with one text line for each matching row. The function walks the
' Deductee array and, for each match, reads the same index of DeducteeC3 to fill fields D1 to D47
' of the shared DD record. Each field is appended followed by AddDelimiter. The shared counter
' iLineCount advances once per emitted line and CountBatchNumber supplies the batch number, so the
' caller must keep both in step with the other lines it writes. AccYear switches field groups on
' above 2012 and from 2016, and the lines are returned joined as one string.
Imports Microsoft.Office.Interop
Imports System.Data.OleDb
Imports ExcelTestVB.mdlData
Imports System.Text
Imports ExcelTestVB.MdlMain
Imports System.Data.SqlClient
Imports MySql.Data.MySqlClient
Imports System.Net.Mail
Imports System.Security.Cryptography

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns one line per matching deductee, each ending in a newline, or an empty string when no
    ''' row matches. RecordNumber is copied into every line. Deductee serials continue upward from
    ''' DeducteeSRNo, but the last serial used is not passed back to the caller.
    ''' </summary>
    Private Function CreateNilDeducteeDetail27Q_OLD(ByVal ChallanNo As Double, _
                                                    ByVal RecordNumber As Double, ByVal AccYear As String,
                                                    ByVal DeducteeSRNo As Double _
                                                    ) As String
        Dim objStringBuilder As New StringBuilder
        Dim objFSO As New Scripting.FileSystemObject
        Dim strTemp As String
        Dim strTemp1 As String
        Dim intI As Double
        Dim strTempRecord As String = ""
        Dim intNoOfDeductee As Double
        Dim IntC1 As Double

        intI = 0
        intNoOfDeductee = 0
        Dim j As Double

        ' j holds the running deductee serial. It is raised before each line is written, so with
        ' DeducteeSRNo = 5 three matching rows get serials 6, 7 and 8.
        j = DeducteeSRNo
        ' The bounds come from Deductee while the field values come from DeducteeC3 at the same
        ' index, so the two arrays must stay aligned row for row.
        For IntC1 = 0 To UBound(Deductee)
            ' Val turns blank or non-numeric text into 0, so a row with TDS "" or "0" and challan
            ' serial "" passes the filter. A row with TDS "10" is skipped.
            If Val(Deductee(IntC1).TDS) <= 0 And Val(Deductee(IntC1).ChallanSerialNo) = 0 Then
                strTemp = ""

                ' iLineCount is shared state and is not reset here, so line numbers continue from
                ' whatever the caller wrote before.
                iLineCount = iLineCount + 1
                DD.D1 = iLineCount 'Line number
                strTemp = strTemp & DD.D1 & AddDelimiter()
                DD.D2 = "DD" 'Detail type
                strTemp = strTemp & DD.D2 & AddDelimiter()
                DD.D3 = CountBatchNumber 'Batch number
                strTemp = strTemp & DD.D3 & AddDelimiter()
                DD.D4 = RecordNumber 'Record number
                strTemp = strTemp & DD.D4 & AddDelimiter()
                j = j + 1
                DD.D5 = j 'Deductee Sr. Number
                strTemp = strTemp & DD.D5 & AddDelimiter()


                ' Maps the identifier to a one-letter code: Modify becomes U, Delete becomes D and
                ' Add becomes A. The Delete test further down, on reason codes, reads this DD.D6
                ' value.
                If DeducteeC3(IntC1).Identifier = "Modify" Then
                    DD.D6 = "U" 'Record identifier
                    strTemp = strTemp & DD.D6 & AddDelimiter()
                ElseIf DeducteeC3(IntC1).Identifier = "Delete" Then
                    DD.D6 = "D" 'Record identifier
                    strTemp = strTemp & DD.D6 & AddDelimiter()
                ElseIf DeducteeC3(IntC1).Identifier = "Add" Then
                    DD.D6 = "A" 'Record identifier
                    strTemp = strTemp & DD.D6 & AddDelimiter()
                End If

                DD.D7 = "" 'Deductee code reference number
                strTemp = strTemp & DD.D7 & AddDelimiter()
                ' Delete lines carry no deductee code, and the fields below follow the same
                ' pattern: most descriptive fields are blanked for Delete.
                If DeducteeC3(IntC1).Identifier = "Delete" Then
                    DD.D8 = ""
                    strTemp = strTemp & DD.D8 & AddDelimiter()
                Else
                    DD.D8 = DeducteeC3(IntC1).deducteeCode 'Deductee code
                    strTemp = strTemp & DD.D8 & AddDelimiter()
                End If
                ' New (Add) lines leave the challan PAN blank. For other lines, PANAvailableinC5
                ' decides whether the current PAN or LastPanOfEmployee is written.
                If DeducteeC3(IntC1).Identifier = "Add" Then
                    DD.D9 = "" 'PAN in Challan
                    strTemp = strTemp & DD.D9 & AddDelimiter()
                Else
                    If PANAvailableinC5(DeducteeC3(IntC1).PermanentAccountNumber) Then
                        DD.D9 = DeducteeC3(IntC1).PermanentAccountNumber 'PAN in Challan
                    Else
                        DD.D9 = DeducteeC3(IntC1).LastPanOfEmployee
                    End If
                    strTemp = strTemp & DD.D9 & AddDelimiter()
                End If

                If DeducteeC3(IntC1).Identifier = "Add" Then
                    DD.D10 = DeducteeC3(IntC1).PermanentAccountNumber 'PAN of Deductee
                Else
                    DD.D10 = DeducteeC3(IntC1).PermanentAccountNumber 'PAN of Deductee
                End If
                strTemp = strTemp & DD.D10 & AddDelimiter()

                strTempRecord = ""

                ' The previous PAN reference is blank for Add. Otherwise it is passed to AddZero
                ' with width 10.
                If DeducteeC3(IntC1).Identifier = "Add" Then
                    DD.D11 = "" 'Last PAN of Deductee(10)
                Else
                    DD.D11 = AddZero(DeducteeC3(IntC1).LstPartyEmpPANRefNo, 10) 'Last PAN of Deductee(10)
                End If
                strTemp = strTemp & DD.D11 & AddDelimiter()

                'C.No.5 In Rule 31AA
                'PAN Ref. No.
                If DeducteeC3(IntC1).Identifier = "Add" Or DeducteeC3(IntC1).Identifier = "Modify" Then
                    ' For Add and Modify the current PAN reference is written. Delete writes the
                    ' previous reference instead.
                    DD.D12 = AddZero(DeducteeC3(IntC1).PanRefNo, 10) 'PAN Ref. No.
                ElseIf DeducteeC3(IntC1).Identifier = "Delete" Then
                    DD.D12 = AddZero(DeducteeC3(IntC1).LstPartyEmpPANRefNo, 10) 'PAN Ref. No.
                Else
                    ' Reached only for identifiers other than Add, Modify or Delete. The current
                    ' reference is written only if a previous reference exists, and blank
                    ' otherwise.
                    If Len(Trim(DeducteeC3(IntC1).LstPartyEmpPANRefNo)) > 0 Then
                        DD.D12 = AddZero(DeducteeC3(IntC1).PanRefNo, 10) 'PAN Ref. No.
                    Else
                        DD.D12 = ""
                    End If
                End If

                strTemp = strTemp & DD.D12 & AddDelimiter()

                If DeducteeC3(IntC1).Identifier = "Delete" Then
                    DD.D13 = "" 'Name of Deductee
                    strTemp = strTemp & DD.D13 & AddDelimiter()
                Else
                    DD.D13 = ReplaceSplChr(DeducteeC3(IntC1).NameOfDeductee) 'Name of Deductee
                    strTemp = strTemp & DD.D13 & AddDelimiter()
                End If
                ' FormatNumber with 2 decimals, a leading zero, no parentheses for negatives and
                ' no digit grouping. For example, 1234.5 becomes "1234.50" and 0.5 becomes "0.50".
                ' Val makes non-numeric input 0.00.
                DD.D14 = FormatNumber(Val(DeducteeC3(IntC1).TDS), 2, TriState.True, TriState.False, TriState.False) 'Tax deducted
                strTemp = strTemp & DD.D14 & AddDelimiter()

                '15. Surcharge (`)
                DD.D15 = FormatNumber(Val(DeducteeC3(IntC1).Surcharge), 2, TriState.True, TriState.False, TriState.False) 'Surcharge
                strTemp = strTemp & DD.D15 & AddDelimiter()

                '16. Education Cess (`)
                DD.D16 = FormatNumber(Val(DeducteeC3(IntC1).EducationCess), 2, TriState.True, TriState.False, TriState.False) 'Education Cess
                strTemp = strTemp & DD.D16 & AddDelimiter()

                '17. Total Tax Deducted(` )

                'Total Tax Deducted
                DD.D17 = FormatNumber(Val(DeducteeC3(IntC1).TotalAmountOfTaxDeducted), 2, TriState.True, TriState.False, TriState.False) 'Amount of tax deducted 
                ' This formatted total is read again below to decide whether the book-entry date
                ' is written.
                strTemp = strTemp & DD.D17 & AddDelimiter()

                '18. Last Total Tax Deducted(` )
                If DeducteeC3(IntC1).Identifier = "Add" Then
                    ' Previous-value fields (last tax deducted, last tax deposited) are blank on
                    ' Add lines because there is no earlier value.
                    DD.D18 = "" 'Amount of tax deposited
                    strTemp = strTemp & DD.D18 & AddDelimiter()
                Else
                    DD.D18 = FormatNumber(Val(DeducteeC3(IntC1).LastTotalTaxDeducted), 2, TriState.True, TriState.False, TriState.False) 'Amount of tax deposited
                    strTemp = strTemp & DD.D18 & AddDelimiter()
                End If

                '19. Total Tax Deposited (`)
                If DeducteeC3(IntC1).Identifier = "Add" Then
                    DD.D19 = FormatNumber(Val(DeducteeC3(IntC1).TotalTaxDeposited), 2, TriState.True, TriState.False, TriState.False) 'Amount of tax deposited
                    strTemp = strTemp & DD.D19 & AddDelimiter()
                Else
                    ' Here the raw value goes to FormatNumber without Val, so it must already be
                    ' numeric text. The same holds for fields D20, D22 and D26.
                    DD.D19 = FormatNumber(DeducteeC3(IntC1).TotalTaxDeposited, 2, TriState.True, TriState.False, TriState.False)
                    strTemp = strTemp & DD.D19 & AddDelimiter()
                End If

                '20. Last Total Tax Deposited (`)
                If DeducteeC3(IntC1).Identifier = "Add" Then
                    DD.D20 = "" 'Amount of tax deposited
                    strTemp = strTemp & DD.D20 & AddDelimiter()
                Else
                    DD.D20 = FormatNumber(DeducteeC3(IntC1).LasttotalTaxDeposited, 2, TriState.True, TriState.False, TriState.False) 'Amount of tax deposited
                    strTemp = strTemp & DD.D20 & AddDelimiter()
                End If

                '21. Interest (`)
                DD.D21 = ""
                strTemp = strTemp & DD.D21 & AddDelimiter()

                '22. Total amount paid or payment credited(`)
                If DeducteeC3(IntC1).Identifier = "Delete" Then
                    DD.D22 = ""
                    strTemp = strTemp & DD.D22 & AddDelimiter()
                Else
                    DD.D22 = FormatNumber(DeducteeC3(IntC1).AmountofPaymentCredit, 2, TriState.True, TriState.False, TriState.False) 'Total amount paid or payment credited
                    strTemp = strTemp & DD.D22 & AddDelimiter()
                End If

                '23. Date on which amount paid/credited
                If DeducteeC3(IntC1).Identifier = "Delete" Then
                    DD.D23 = ""
                    strTemp = strTemp & DD.D23 & AddDelimiter()
                Else
                    ' CDate requires a parseable date in DateOnWhichAmountPaid for every
                    ' non-Delete row. DateToText then produces the written form.
                    DD.D23 = DateToText(CDate(DeducteeC3(IntC1).DateOnWhichAmountPaid)) 'Date on which amount paid/credited
                    strTemp = strTemp & DD.D23 & AddDelimiter()
                End If
                '24. Date on which book entry is made
                If DeducteeC3(IntC1).Identifier = "Delete" Then
                    DD.D24 = ""
                    strTemp = strTemp & DD.D24 & AddDelimiter()
                Else
                    ' Val reads the D17 text formatted above. Because grouping is off, "1500.00"
                    ' reads as 1500; a grouped "1,500.00" would stop at the comma and read as 1. A
                    ' zero total such as "0.00" leaves the date blank.
                    If Val(DD.D17) > 0 Then
                        DD.D24 = DateToText(CDate(DeducteeC3(IntC1).DateOnWhicheTaxDeducted)) 'Date on which book entry is made
                    Else
                        DD.D24 = ""
                    End If
                    strTemp = strTemp & DD.D24 & AddDelimiter()
                End If
                '25. Remarks
                DD.D25 = ""
                strTemp = strTemp & DD.D25 & AddDelimiter()
                '26. Rate at which deduction made(%)
                If DeducteeC3(IntC1).Identifier = "Delete" Then
                    DD.D26 = ""
                    strTemp = strTemp & DD.D26 & AddDelimiter()
                Else
                    ' The rate keeps 4 decimals, so 10 becomes "10.0000" and 7.5 becomes "7.5000".
                    DD.D26 = FormatNumber(DeducteeC3(IntC1).RateAtWhichTaxDeducted, 4, TriState.True, TriState.False, TriState.False) 'Rate at which Tax deducted
                    strTemp = strTemp & DD.D26 & AddDelimiter()
                End If

                '27. Certificate Number
                DD.D27 = ""
                strTemp = strTemp & DD.D27 & AddDelimiter()
                '28. Whether tax paid by cash, cheque, debit card, credit card, net banking, etc.
                If AccYear > 2012 Then
                    DD.D28 = ""
                    strTemp = strTemp & DD.D28 & AddDelimiter()
                Else
                    If DeducteeC3(IntC1).Identifier = "Delete" Then
                        DD.D28 = ""
                        strTemp = strTemp & DD.D28 & AddDelimiter()
                    Else
                        DD.D28 = DeducteeC3(IntC1).paidByCashCheque
                        strTemp = strTemp & DD.D28 & AddDelimiter()
                    End If
                End If
                '29. Book entry voucher number and date (interest schedule reference number)
                DD.D29 = ""
                strTemp = strTemp & DD.D29 & AddDelimiter()
                '30. Reason for non deduction/lower deduction(where DC is N or L)

                If DD.D6 = "D" Then
                    ' For Delete lines, reason codes A, B and Y (in either case) are blanked. Any
                    ' other reason is kept, and non-Delete lines always keep the reason as given.
                    If UCase(DeducteeC3(IntC1).ReasonForNonDeduction) = "A" Or UCase(DeducteeC3(IntC1).ReasonForNonDeduction) = "B" Or UCase(DeducteeC3(IntC1).ReasonForNonDeduction) = "Y" Then
                        DD.D30 = ""
                    Else
                        DD.D30 = DeducteeC3(IntC1).ReasonForNonDeduction 'Reason for non deduction/ lower deduction
                    End If
                Else
                    DD.D30 = DeducteeC3(IntC1).ReasonForNonDeduction 'Reason for non deduction/ lower deduction
                End If

                strTemp = strTemp & DD.D30 & AddDelimiter()

                '31. TAN of the Original Deductor

                DD.D31 = ""
                strTemp = strTemp & DD.D31 & AddDelimiter()

                '32. Storing The Original Acknowledgement Number In the field
                DD.D32 = ""
                strTemp = strTemp & DD.D32 & AddDelimiter()

                '33. Code for the nature of deductee’s income in the respective head of income ( including the reason ‘Any other income’)
                If AccYear > 2012 Then

                    If DeducteeC3(IntC1).Identifier = "Delete" Then
                        DD.D33 = ""
                        DD.D34 = ""
                    Else
                        ' The section is trimmed before getSectionCode27 maps it to the code
                        ' written here.
                        DD.D33 = getSectionCode27(Trim(DeducteeC3(IntC1).section))
                        DD.D34 = DeducteeC3(IntC1).CertificateNo 'Certificate Number
                    End If
                Else
                    DD.D33 = ""
                    DD.D34 = ""
                End If

                strTemp = strTemp & DD.D33 & AddDelimiter()
                strTemp = strTemp & DD.D34 & AddDelimiter()

                '35. TDS Code
                If AccYear > 2012 Then
                    If DeducteeC3(IntC1).Identifier = "Delete" Then
                        DD.D35 = "" 'TDS Code
                        DD.D36 = "" 'Remittance Code
                        DD.D37 = "" ' Ack No Form 15CA
                        DD.D38 = "" 'Country Code
                    Else
                        ' Fields D35 to D38 are filled only above 2012 and for non-Delete rows.
                        ' The remittance and country values pass through their lookup helpers,
                        ' while the TDS code and acknowledgement number are only trimmed.
                        DD.D35 = Trim(DeducteeC3(IntC1).TDSCODE)
                        DD.D36 = getRemittanceCode(Trim(DeducteeC3(IntC1).Remittancecode))
                        DD.D37 = Trim(DeducteeC3(IntC1).AckNoForm15CA)
                        DD.D38 = getCountryCode(DeducteeC3(IntC1).CountryCode)
                    End If
                Else
                    DD.D35 = ""
                    DD.D36 = ""
                    DD.D37 = ""
                    DD.D38 = ""
                End If

                ' D35 to D37 are written now. D38 is written after the 2016 block so that it is
                ' followed directly by D39 to D47.
                strTemp = strTemp & DD.D35 & AddDelimiter()
                strTemp = strTemp & DD.D36 & AddDelimiter()
                strTemp = strTemp & DD.D37 & AddDelimiter()

                'NewColumnAdd
                If AccYear >= 2016 Then
                    Dim str_v_Address As String
                    str_v_Address = ""
                    ' Each address part is appended with a space and the result is trimmed every
                    ' time, so blank parts leave no extra spaces. Premises "A", street "" and area
                    ' "B" give "A", then "A", then "A B".
                    str_v_Address = Trim(DeducteeC3(IntC1).NameOfPremises)
                    str_v_Address = Trim(str_v_Address)
                    str_v_Address = str_v_Address & " " & Trim(DeducteeC3(IntC1).RoadStreetLane)
                    str_v_Address = Trim(str_v_Address)
                    str_v_Address = str_v_Address & " " & Trim(DeducteeC3(IntC1).AreaLocality)
                    str_v_Address = Trim(str_v_Address)
                    str_v_Address = str_v_Address & " " & Trim(DeducteeC3(IntC1).TownDistrictCity)
                    str_v_Address = Trim(str_v_Address)
                    str_v_Address = str_v_Address & " " & Trim(DeducteeC3(IntC1).State)
                    str_v_Address = Trim(str_v_Address)
                    str_v_Address = str_v_Address & " " & Trim(DeducteeC3(IntC1).pin)
                    str_v_Address = Trim(str_v_Address)

                    ' Contact details (email, phone, address, TIN_UID) are written only when the
                    ' PAN field holds one of the three placeholder values. Lines with a real PAN
                    ' leave these fields blank.
                    If AccYear >= 2016 And (Trim(DeducteeC3(IntC1).PermanentAccountNumber) = "PANNOTAVBL" Or Trim(DeducteeC3(IntC1).PermanentAccountNumber) = "PANINVALID" Or Trim(DeducteeC3(IntC1).PermanentAccountNumber) = "PANAPPLIED") Then

                        DD.D39 = Trim(DeducteeC3(IntC1).EmailId)
                        DD.D40 = Trim(DeducteeC3(IntC1).ContactNo)
                        DD.D41 = str_v_Address
                        DD.D42 = Trim(DeducteeC3(IntC1).TIN_UID)
                        ' For section 194N a blank cash-withdrawal amount is written as "0.00".
                        ' Other sections leave D43 blank.
                        If DeducteeC3(IntC1).section = "194N" Then
                            If DeducteeC3(IntC1).AmountCash_Withdrawal <> "" Then
                                DD.D43 = FormatNumber(DeducteeC3(IntC1).AmountCash_Withdrawal, 2, TriState.True, TriState.False, TriState.False)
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
                        If DeducteeC3(IntC1).section = "194N" Then
                            If DeducteeC3(IntC1).AmountCash_Withdrawal <> "" Then
                                DD.D43 = FormatNumber(DeducteeC3(IntC1).AmountCash_Withdrawal, 2, TriState.True, TriState.False, TriState.False)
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
                    If DeducteeC3(IntC1).section = "194N" Then
                        If DeducteeC3(IntC1).AmountCash_Withdrawal <> "" Then
                            DD.D43 = FormatNumber(DeducteeC3(IntC1).AmountCash_Withdrawal, 2, TriState.True, TriState.False, TriState.False)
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
                ' These assignments run on every path, so they decide what D43 to D47 hold when
                ' written below. D43 ends up as the 194N cash amount, or else blank.
                If DeducteeC3(IntC1).section = "194N" Then
                    If DeducteeC3(IntC1).AmountCash_Withdrawal <> "" Then
                        DD.D43 = FormatNumber(DeducteeC3(IntC1).AmountCash_Withdrawal, 2, TriState.True, TriState.False, TriState.False)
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
                ' Field order on the line runs D38 through D47, each followed by a delimiter, so
                ' the last field also ends with one.
                strTemp = strTemp & DD.D38 & AddDelimiter()
                strTemp = strTemp & DD.D39 & AddDelimiter()
                strTemp = strTemp & DD.D40 & AddDelimiter()
                strTemp = strTemp & DD.D41 & AddDelimiter()
                strTemp = strTemp & DD.D42 & AddDelimiter()
                strTemp = strTemp & DD.D43 & AddDelimiter()
                strTemp = strTemp & DD.D44 & AddDelimiter()
                strTemp = strTemp & DD.D45 & AddDelimiter()
                strTemp = strTemp & DD.D46 & AddDelimiter()
                ' The whole assembled line, including its trailing delimiter, goes through
                ' xplaceHidetxt before the newline is added.
                strTemp = xplaceHidetxt(strTemp & DD.D47 & AddDelimiter()) & Environment.NewLine
                ' The shared DD record is overwritten on each pass. Only the text appended here
                ' keeps each line's values.
                objStringBuilder.Append(strTemp)
            End If

        Next IntC1
        ' Returns the lines in Deductee array order. If no row matched, the result is an empty
        ' string.
        CreateNilDeducteeDetail27Q_OLD = objStringBuilder.ToString


    End Function

End Class
