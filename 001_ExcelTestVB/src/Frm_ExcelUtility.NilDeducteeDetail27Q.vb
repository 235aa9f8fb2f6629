' Writes one delimited "DD" text line for each row of DT_DeducteeDetails that is marked ADD or
' MODIFY, has challan serial 0 and has zero TDS, and sends those lines to sw_txt. The method reads
' and updates form-level state. It numbers lines from the shared iLineCount, stamps each line with
' CountBatchNumber, fills the DD fields before joining them, and sets isChallanWithNil when a
' non-MODIFY row has zero TDS. AccYear selects one of two field layouts: from 2026 the record and
' serial numbers and the new income-tax code fields come first, while earlier years use an older
' order with PAN reference numbers and tax split into TDS, surcharge and cess. Lines are buffered
' in a StringBuilder and flushed to sw_txt in blocks, so sw_txt must be open before the call.
Imports DevExpress.Utils
Imports DevExpress.Spreadsheet
Imports DevExpress.Spreadsheet.Model
Imports System.Data.OleDb
Imports DevExpress.XtraEditors
Imports MySql.Data.MySqlClient
Imports DevExpress.XtraSpreadsheet.Commands
Imports Microsoft.Office.Interop
Imports System.Data.SqlClient
Imports BrasatiaDownload
Imports BrasatiaPostActivity.NewActivity
Imports Scripting
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' ChallanNo is used only by getMaxDeducteeRecord for ADD rows in the 2026 layout. RecordNumber
    ''' fills D5 in the 2026 layout and D4 in the older one, and DeducteeSRNo seeds the running
    ''' serial of the older layout. AccYear is text but is compared with numbers throughout, so it
    ''' must hold a numeric year. Val at the layout check turns other text into 0, but the later
    ''' implicit comparisons would then fail with a cast error.
    ''' </summary>
    Private Function CreateNilDeducteeDetail27Q(ChallanNo As Double, RecordNumber As Double, AccYear As String, DeducteeSRNo As Double) As String
        Dim NilRowCount As Double
        Dim Line As String
        Dim FileName27Q As String
        ' Holds the lines built so far; it is written to sw_txt and cleared in blocks, so sw_txt
        ' gets one write per block rather than one per row.
        Dim SB27Q As New Text.StringBuilder
        Dim Fs As New FileSystemObject
        Dim Address As String
        ' Counts the lines added since the last flush; it starts at 0 and is compared with the
        ' block size after each append.
        Dim sk As Double
        Dim type2, sectioncode, remittacode As String

        Dim SrNo As Double = DeducteeSRNo

        ' Deferred query, evaluated when the loop below enumerates it. Only rows whose change type
        ' is MODIFY or ADD, whose ChallanSerialNo is 0 and whose TDS is 0 pass. Field(Of Decimal)
        ' throws on DBNull, so ChallanSerialNo and TDS need values in every row; VB's And and Or
        ' evaluate both sides, so this holds even for rows that the change type already rejects.
        Dim NilDeductees = From P In DT_DeducteeDetails
                           Where (P.Field(Of String)("TypeofChange") = "MODIFY" Or P.Field(Of String)("TypeofChange") = "ADD") And
                           P.Field(Of Decimal)("ChallanSerialNo") = 0 And P.Field(Of Decimal)("TDS") = 0
                           Select P

        ' Unlike the query above, this one ignores ChallanSerialNo and excludes only MODIFY. An
        ' ADD row with zero TDS, or a row with any other change type, counts here even if it is
        ' not written below.
        Dim OtherDeductees = From D In DT_DeducteeDetails Where D.Field(Of String)("TypeofChange") <> "MODIFY" And D.Field(Of Decimal)("TDS") = 0 Select D

        ' Stops at the first zero-TDS match; this method only ever sets the shared flag to True
        ' and never sets it back to False.
        For Each row As DataRow In OtherDeductees
            If row("TDS") = 0 Then
                isChallanWithNil = True
                Exit For
            End If
        Next

        For Each row As DataRow In NilDeductees
            ' Val on the concatenated text guards each line; every field below is built only for
            ' rows that pass, and sk counts only those rows.
            If Val("" & row.Item("TDS")) <= 0 Then
                Line = ""
                ' iLineCount is shared form state, so numbering continues from lines already
                ' written by other code, and each DD line takes exactly one number.
                iLineCount = iLineCount + 1
                DD.D1 = iLineCount
                Line = Line + DD.D1 & AddDelimiter()

                DD.D2 = "DD"
                Line = Line + DD.D2 & AddDelimiter()

                ' The batch number comes from form state rather than a parameter, so it must be
                ' set before this method runs.
                DD.D3 = CountBatchNumber
                Line = Line & DD.D3 & AddDelimiter()

                ' Val(AccYear) picks the layout: "2026" or later takes this branch, and "2025"
                ' falls to the older layout in the Else branch further down.
                If Val(AccYear) >= 2026 Then
                    If row("TypeofChange") = "ADD" Then
                        ' New rows get the challan's next record number from getMaxDeducteeRecord;
                        ' rows already on file keep their stored SerialNo.
                        DD.D4 = (getMaxDeducteeRecord(ChallanNo))
                    Else
                        DD.D4 = (row("SerialNo"))
                    End If

                    Line = Line + DD.D4 & AddDelimiter()

                    ' In this layout RecordNumber goes in the fifth field; the older layout puts
                    ' it fourth.
                    DD.D5 = RecordNumber
                    Line = Line + DD.D5 & AddDelimiter()

                    ' Maps the change type to a one-letter code. Because the query yields only ADD
                    ' and MODIFY rows, D6 is A or U here, and it must be set before the reason
                    ' check further down reads it.
                    If row("TypeofChange") = "MODIFY" Then
                        DD.D6 = ("U")
                        Line = Line + DD.D6 & AddDelimiter()
                    ElseIf row("TypeofChange") = "Delete" Then
                        DD.D6 = ("D")
                        Line = Line + DD.D6 & AddDelimiter()
                    ElseIf row("TypeofChange") = "ADD" Then
                        DD.D6 = ("A")
                        Line = Line + DD.D6 & AddDelimiter()
                    End If

                    ' ADD rows leave the previous-PAN field as a single space. Other rows use the
                    ' current PAN when PANAvailableinC5 accepts it, and LastPanOfEmployee
                    ' otherwise.
                    If row("TypeofChange") = "ADD" Then
                        DD.D7 = (" ")
                        Line = Line + DD.D7 & AddDelimiter()
                    Else
                        If PANAvailableinC5(row("PermanentAccountNumber")) Then
                            DD.D7 = (ReplaceSplChr(row("PermanentAccountNumber"))).Replace(" ", "").Trim.ToUpper
                        Else
                            DD.D7 = (ReplaceSplChr(row("LastPanOfEmployee"))).Trim.ToUpper
                        End If
                        Line = Line + DD.D7 & AddDelimiter()
                    End If

                    ' All spaces are removed and the result is upper-cased, so embedded blanks in
                    ' the PAN never reach the file.
                    DD.D8 = (ReplaceSplChr(row("PermanentAccountNumber"))).Replace(" ", "").Trim.ToUpper
                    Line = Line + DD.D8 & AddDelimiter()

                    DD.D9 = ReplaceSplChr("" & row("NameOfDeductee"))
                    Line = Line + DD.D9 & AddDelimiter()

                    DD.D10 = ("")
                    Line = Line + DD.D10 & AddDelimiter()

                    DD.D11 = ("")
                    Line = Line + DD.D11 & AddDelimiter()

                    ' Val makes the code numeric, so "02" is written as 2 and non-numeric text as
                    ' 0.
                    DD.D12 = Val(row("DeducteeCode"))
                    Line = Line + DD.D12 & AddDelimiter()

                    DD.D13 = ("")
                    Line = Line + DD.D13 & AddDelimiter()

                    ' Trim and UCase convert the raw cell to String, which fails on DBNull, so
                    ' TAXATION_115BAC must be filled. The same holds below for cells passed
                    ' straight to Trim, such as CodeNewITAct, CountryCode, TDSCODE and
                    ' AckNoForm15CA.
                    DD.D14 = Trim(UCase(row("TAXATION_115BAC")))
                    Line = Line + DD.D14 & AddDelimiter()

                    DD.D15 = ReplaceSplChr(Trim(row("CodeNewITAct")))
                    Line = Line + DD.D15 & AddDelimiter()

                    ' Only codes 1040 to 1057, apart from 1047, get a remittance code through
                    ' getRemittanceCode. For any other code D16 is empty and Remittancecode is not
                    ' read at all.
                    If DD.D15 = "1040" Or DD.D15 = "1041" Or DD.D15 = "1042" Or DD.D15 = "1043" Or DD.D15 = "1044" Or DD.D15 = "1045" Or DD.D15 = "1046" Or DD.D15 = "1048" Or DD.D15 = "1049" Or DD.D15 = "1050" Or DD.D15 = "1051" Or DD.D15 = "1052" Or DD.D15 = "1053" Or DD.D15 = "1053" Or DD.D15 = "1054" Or DD.D15 = "1055" Or DD.D15 = "1056" Or DD.D15 = "1057" Then
                        remittacode = getRemittanceCode(Trim(row("Remittancecode")))
                    Else
                        remittacode = ""
                    End If

                    DD.D16 = (remittacode)
                    Line = Line + DD.D16 & AddDelimiter()

                    DD.D17 = getCountryCode(Trim(row("CountryCode")))
                    Line = Line + DD.D17 & AddDelimiter()

                    DD.D18 = ("" & row("WhetherTotalTaxDeposited"))
                    Line = Line + DD.D18 & AddDelimiter()

                    If row("TypeofChange") = "DELETE" Then
                        DD.D19 = ("")
                        Line = Line + DD.D19 & AddDelimiter()
                    Else
                        ' The "" & prefix turns a DBNull date cell into empty text before
                        ' DateToText sees it.
                        DD.D19 = DateToText("" & row("DateOnWhichAmountPaid"))
                        Line = Line + DD.D19 & AddDelimiter()
                    End If

                    If row("TypeofChange") = "DELETE" Then
                        DD.D20 = ("")
                        Line = Line + DD.D20 & AddDelimiter()
                    Else
                        ' FormatNumber with 2 decimals, a leading zero, and no parentheses or
                        ' grouping: 1234.5 becomes "1234.50" and 0.5 becomes "0.50". Val turns an
                        ' empty cell into 0.00.
                        DD.D20 = FormatNumber(Val("" & row("AmountofPaymentCredit")), 2, TriState.True, TriState.False, TriState.False)
                        Line = Line + DD.D20 & AddDelimiter()
                    End If

                    DD.D21 = (DBNullToStr(row("GrossingUpIndicator")))
                    Line = Line + DD.D21 & AddDelimiter()

                    ' The cash-withdrawal amount goes in D22 only when the trimmed section is
                    ' exactly "194N", and in D23 only when it is "194-N". For example, section
                    ' "194N" with 2500000 gives D22 "2500000.00" and D23 empty. A zero amount
                    ' leaves both empty, and the late-bound Trim on the cell fails if section is
                    ' DBNull.
                    If row("section").Trim = "194N" Then
                        If Val(row("AmountCash_Withdrawal")) > 0 Then
                            DD.D22 = FormatNumber(Val(row("AmountCash_Withdrawal")), 2, TriState.True, TriState.False, TriState.False)
                        Else
                            DD.D22 = ("")
                        End If
                    Else
                        DD.D22 = ("")
                    End If
                    Line = Line + DD.D22 & AddDelimiter()

                    If row("section").Trim = "194-N" Then
                        If Val(row("AmountCash_Withdrawal")) > 0 Then
                            DD.D23 = FormatNumber(Val(row("AmountCash_Withdrawal")), 2, TriState.True, TriState.False, TriState.False)
                        Else
                            DD.D23 = ("")
                        End If
                    Else
                        DD.D23 = ("")
                    End If
                    Line = Line + DD.D23 & AddDelimiter()

                    DD.D24 = FormatNumber(Val("" & row("TotalAmountOfTaxDeducted")), 2, TriState.True, TriState.False, TriState.False)
                    Line = Line + DD.D24 & AddDelimiter()

                    ' For ADD rows the deposited tax goes through Val, so blank text gives 0.00.
                    ' For MODIFY rows the raw text goes to FormatNumber, which throws on blank or
                    ' non-numeric text, so modified rows must carry a numeric TotalTaxDeposited.
                    If row("TypeofChange") = "ADD" Then
                        DD.D25 = FormatNumber(Val("" & row("TotalTaxDeposited")), 2, TriState.True, TriState.False, TriState.False)
                        Line = Line + DD.D25 & AddDelimiter()
                    Else
                        DD.D25 = FormatNumber("" & row("TotalTaxDeposited"), 2, TriState.True, TriState.False, TriState.False)
                        Line = Line + DD.D25 & AddDelimiter()
                    End If

                    If row("TypeofChange") = "ADD" Then
                        DD.D26 = ("")
                        Line = Line + DD.D26 & AddDelimiter()
                    Else
                        ' Non-ADD rows report the previously filed tax deducted; ADD rows leave
                        ' this field empty.
                        DD.D26 = FormatNumber(Val("" & row("LastTotalTaxDeducted")), 2, TriState.True, TriState.False, TriState.False)
                        Line = Line + DD.D26 & AddDelimiter()
                    End If

                    If row("TypeofChange") = "DELETE" Then
                        DD.D27 = ("")
                    Else
                        ' Val reads D24 back from the text built above. Because grouping is off,
                        ' "1500.00" parses as 1500, and the deduction date is written only when
                        ' that amount is above zero and the date cell is not empty.
                        If Val(DD.D24) > 0.0 Then
                            If row("DateOnWhicheTaxDeducted").ToString <> "" Then
                                DD.D27 = DateToText("" & row("DateOnWhicheTaxDeducted"))
                            Else
                                DD.D27 = ("")
                            End If
                        Else
                            DD.D27 = ("")
                        End If
                    End If
                    Line = Line + DD.D27 & AddDelimiter()

                    If row("TypeofChange") = "DELETE" Then
                        DD.D28 = ("")
                        Line = Line + DD.D28 & AddDelimiter()
                    Else
                        ' Rates keep four decimals, so 10 becomes "10.0000".
                        DD.D28 = FormatNumber(Val("" & row("RateAtWhichTaxDeducted")), 4, TriState.True, TriState.False, TriState.False)
                        Line = Line + DD.D28 & AddDelimiter()
                    End If

                    DD.D29 = ("")
                    Line = Line + DD.D29 & AddDelimiter()

                    DD.D30 = Trim(row("TDSCODE"))
                    Line = Line + DD.D30 & AddDelimiter()

                    DD.D31 = Trim(row("AckNoForm15CA"))
                    Line = Line + DD.D31 & AddDelimiter()

                    ' For D rows the reasons A, B and Y are blanked; for all other rows the reason
                    ' is copied as it stands.
                    If DD.D6 = "D" Then
                        If UCase("" & row("ReasonForNonDeduction")) = "A" Or UCase("" & row("ReasonForNonDeduction")) = "B" Or UCase("" & row("ReasonForNonDeduction")) = "Y" Then
                            DD.D32 = ("")
                        Else
                            DD.D32 = ("" & row("ReasonForNonDeduction"))
                        End If
                    Else
                        DD.D32 = ("" & row("ReasonForNonDeduction"))
                    End If
                    Line = Line + DD.D32 & AddDelimiter()

                    ' AccYear is converted implicitly here. For years after 2012 the certificate
                    ' number fills D33, and D34 stays empty.
                    If AccYear > 2012 Then
                        If row("TypeofChange") = "Delete" Then
                            DD.D33 = ""
                            DD.D34 = ""
                        Else
                            DD.D33 = row("CertificateNo")
                            DD.D34 = ""
                        End If
                    Else
                        DD.D33 = ""
                        DD.D34 = ""
                    End If
                    Line = Line + DD.D33 & AddDelimiter()
                    Line = Line + DD.D34 & AddDelimiter()

                    ' Only D35 and D36 are appended at this point; D37 and D38 are reassigned
                    ' below before they are used.
                    If AccYear > 2012 Then
                        If row("TypeofChange") = "Delete" Then
                            DD.D35 = ""
                            DD.D36 = ""
                            DD.D37 = ""
                            DD.D38 = ""
                        Else
                            DD.D35 = ""
                            DD.D36 = ""
                        End If

                    End If
                    Line = Line + DD.D35 & AddDelimiter()
                    Line = Line + DD.D36 & AddDelimiter()

                    ' Builds the address from premises, road, area, town, state and pin, trimming
                    ' after each join so missing parts leave no double spaces: premises "A", an
                    ' empty road and area "C" give "A C".
                    Address = ""
                    Address = Trim("" & row("NameOfPremises"))
                    Address = Trim(Address)
                    Address = Address & " " & Trim("" & row("RoadStreetLane"))
                    Address = Trim(Address)
                    Address = Address & " " & Trim("" & row("AreaLocality"))
                    Address = Trim(Address)
                    Address = Address & " " & Trim("" & row("TownDistrictCity"))
                    Address = Trim(Address)
                    Address = Address & " " & Trim("" & row("State"))
                    Address = Trim(Address)
                    ' A pin whose Val is 0 is left out, so an empty or zero pin adds nothing after
                    ' the final trim.
                    If Val(row("pin")) = 0 Then
                        Address = Address & " "
                    Else
                        Address = Address & " " & Trim("" & row("pin"))
                    End If
                    Address = Trim(Address)

                    ' Address and contact details are written only from 2016 on, and only when the
                    ' PAN is one of the values PANNOTAVBL, PANINVALID or PANAPPLIED; otherwise
                    ' these fields are blank.
                    If (AccYear >= 2016 And (Trim(row("PermanentAccountNumber")) = "PANNOTAVBL" Or Trim(row("PermanentAccountNumber")) = "PANINVALID" Or Trim(row("PermanentAccountNumber")) = "PANAPPLIED")) Then
                        DD.D37 = (ReplaceSplChr((Address)))
                        DD.D38 = (Trim(ReplaceSplChr(row("EmailId")) & ""))
                        DD.D39 = (Trim(ReplaceSplChr(row("ContactNo")) & ""))
                        DD.D40 = ("")
                        DD.D41 = (Trim("" & row("TIN_UID")))

                        ' For non-ADD rows D42 carries LasttotalTaxDeposited through Val. ADD rows
                        ' leave it empty here, but get a single space in the branch below.
                        If row("TypeofChange") = "ADD" Then
                            DD.D42 = ""
                        Else
                            DD.D42 = FormatNumber(Val("" & row("LasttotalTaxDeposited")), 2, TriState.True, TriState.False, TriState.False)
                        End If
                        DD.D43 = ("")
                        DD.D44 = ("")
                        DD.D45 = ("")
                        DD.D46 = ("")
                        DD.D47 = ("")
                        DD.D48 = ("")
                        DD.D49 = ("")
                        DD.D50 = ("")
                        DD.D51 = ("")
                        DD.D52 = ("")
                        DD.D53 = ("")


                        ' D37 to D44 are each followed by a delimiter, but D45 to D53 are joined
                        ' with none. In this branch they are all empty, so the line ends right
                        ' after D44's delimiter.
                        Line = Line + DD.D37 & AddDelimiter()
                        Line = Line + DD.D38 & AddDelimiter()
                        Line = Line + DD.D39 & AddDelimiter()
                        Line = Line + DD.D40 & AddDelimiter()
                        Line = Line + DD.D41 & AddDelimiter()
                        Line = Line + DD.D42 & AddDelimiter()
                        Line = Line + DD.D43 & AddDelimiter()
                        Line = Line + DD.D44 & AddDelimiter()
                        Line = Line + DD.D45
                        Line = Line + DD.D46
                        Line = Line + DD.D47
                        Line = Line + DD.D48
                        Line = Line + DD.D49
                        Line = Line + DD.D50
                        Line = Line + DD.D51
                        Line = Line + DD.D52
                        ' The finished line goes through xplaceHidetxt before the newline is
                        ' added, so the newline itself is never passed to it.
                        Line = xplaceHidetxt(Line + DD.D53) & Environment.NewLine
                    Else
                        ' For other PANs the contact fields are blank, while D42 and D43 still
                        ' carry the last deposited tax and the 194N cash withdrawal.
                        DD.D37 = ("")
                        DD.D38 = ("")
                        DD.D39 = ("")
                        DD.D40 = ("")
                        DD.D41 = ("")

                        If row("TypeofChange") = "ADD" Then
                            DD.D42 = (" ")
                        Else
                            DD.D42 = FormatNumber(Val("" & row("LasttotalTaxDeposited")), 2, TriState.True, TriState.False, TriState.False)
                        End If

                        ' The section is compared untrimmed here. An empty withdrawal cell gives
                        ' "0.00", and any other text goes straight to FormatNumber, so that text
                        ' must be numeric.
                        If row("section") = "194N" Then
                            If "" & row("AmountCash_Withdrawal") <> "" Then
                                DD.D43 = FormatNumber("" & row("AmountCash_Withdrawal"), 2, TriState.True, TriState.False, TriState.False)
                            Else
                                DD.D43 = "0.00"
                            End If
                        Else
                            DD.D43 = ""
                        End If
                        ' These are single spaces, not empty strings. With no delimiters between
                        ' D45 and D53, they add nine spaces after D44's delimiter.
                        DD.D44 = (" ")
                        DD.D45 = (" ")
                        DD.D46 = (" ")
                        DD.D47 = (" ")
                        DD.D48 = (" ")
                        DD.D49 = (" ")
                        DD.D50 = (" ")
                        DD.D51 = (" ")
                        DD.D52 = (" ")
                        DD.D53 = (" ")

                        Line = Line + DD.D37 & AddDelimiter()
                        Line = Line + DD.D38 & AddDelimiter()
                        Line = Line + DD.D39 & AddDelimiter()
                        Line = Line + DD.D40 & AddDelimiter()
                        Line = Line + DD.D41 & AddDelimiter()
                        Line = Line + DD.D42 & AddDelimiter()
                        Line = Line + DD.D43 & AddDelimiter()
                        Line = Line + DD.D44 & AddDelimiter()
                        Line = Line + DD.D45
                        Line = Line + DD.D46
                        Line = Line + DD.D47
                        Line = Line + DD.D48
                        Line = Line + DD.D49
                        Line = Line + DD.D50
                        Line = Line + DD.D51
                        Line = Line + DD.D52
                        Line = xplaceHidetxt(Line + DD.D53) & Environment.NewLine
                    End If
                Else
                    ' Older layout: RecordNumber goes fourth and the running SrNo fifth, the
                    ' reverse of the branch above.
                    DD.D4 = RecordNumber
                    Line = Line + DD.D4 & AddDelimiter()

                    ' SrNo advances only for lines in this layout, so the serials stay consecutive
                    ' across the lines this call writes.
                    SrNo = SrNo + 1
                    DD.D5 = SrNo
                    Line = Line + DD.D5 & AddDelimiter()

                    If row("TypeofChange") = "MODIFY" Then
                        DD.D6 = ("U")
                        Line = Line + DD.D6 & AddDelimiter()
                    ElseIf row("TypeofChange") = "DELETE" Then
                        DD.D6 = ("D")
                        Line = Line + DD.D6 & AddDelimiter()
                    ElseIf row("TypeofChange") = "ADD" Then
                        DD.D6 = ("A")
                        Line = Line + DD.D6 & AddDelimiter()
                    End If

                    ' The previous-PAN slot of the 2026 layout has no counterpart here; this
                    ' position is always empty.
                    DD.D7 = ("")
                    Line = Line + DD.D7 & AddDelimiter()

                    If row("TypeofChange") = "DELETE" Then
                        DD.D8 = ("")
                        Line = Line + DD.D8 & AddDelimiter()
                    Else
                        DD.D8 = ("" & row("DeducteeCode"))
                        Line = Line + DD.D8 & AddDelimiter()
                    End If

                    If row("TypeofChange") = "ADD" Then
                        DD.D9 = ("")
                        Line = Line + DD.D9 & AddDelimiter()
                    Else
                        ' Same fallback as the 2026 layout: the current PAN when PANAvailableinC5
                        ' accepts it, else LastPanOfEmployee, while ADD rows get an empty field.
                        If PANAvailableinC5(row("PermanentAccountNumber")) Then
                            DD.D9 = row("PermanentAccountNumber")
                        Else
                            DD.D9 = ("" & row("LastPanOfEmployee"))
                        End If
                        Line = Line + DD.D9 & AddDelimiter()
                    End If

                    If row("TypeofChange") = "ADD" Then
                        DD.D10 = row("PermanentAccountNumber")
                    Else
                        DD.D10 = row("PermanentAccountNumber")
                    End If
                    Line = Line + DD.D10 & AddDelimiter()

                    If row("TypeofChange") = "ADD" Then
                        DD.D11 = ("")
                    Else
                        ' For non-ADD rows the previous PAN reference number passes through
                        ' AddZero with 10; ADD rows leave it empty.
                        DD.D11 = AddZero(("" & row("LstPartyEmpPANRefNo")), 10)
                    End If
                    Line = Line + DD.D11 & AddDelimiter()

                    ' ADD and MODIFY rows take the current PanRefNo, also passed through AddZero
                    ' with 10.
                    If row("TypeofChange") = "ADD" Or row("TypeofChange") = "MODIFY" Then
                        DD.D12 = AddZero(("" & row("PanRefNo")), 10)
                    ElseIf row("TypeofChange") = "DELETE" Then
                        DD.D12 = AddZero(("" & row("LstPartyEmpPANRefNo")), 10)
                    Else
                        If Len(Trim("" & row("LstPartyEmpPANRefNo"))) > 0 Then
                            DD.D12 = AddZero(("" & row("PanRefNo")), 10)
                        Else
                            DD.D12 = (" ")
                        End If
                    End If
                    Line = Line + DD.D12 & AddDelimiter()

                    If row("TypeofChange") = "DELETE" Then
                        DD.D13 = ("")
                        Line = Line + DD.D13 & AddDelimiter()
                    Else
                        DD.D13 = (ReplaceSplChr(row("NameOfDeductee")))
                        Line = Line + DD.D13 & AddDelimiter()
                    End If

                    ' Tax is written in four parts, TDS, surcharge, cess and total, each with two
                    ' decimals. Since the query admits only zero TDS, D14 is "0.00" on every line.
                    DD.D14 = (FormatNumber(Val("" & row("TDS")), 2, TriState.True, TriState.False, TriState.False))
                    Line = Line + DD.D14 & AddDelimiter()

                    DD.D15 = (FormatNumber(Val("" & row("Surcharge")), 2, TriState.True, TriState.False, TriState.False))
                    Line = Line + DD.D15 & AddDelimiter()

                    DD.D16 = (FormatNumber(Val("" & row("EducationCess")), 2, TriState.True, TriState.False, TriState.False))
                    Line = Line + DD.D16 & AddDelimiter()

                    DD.D17 = (FormatNumber(Val("" & row("TotalAmountOfTaxDeducted")), 2, TriState.True, TriState.False, TriState.False))
                    Line = Line + DD.D17 & AddDelimiter()

                    If row("TypeofChange") = "ADD" Then
                        DD.D18 = ("")
                        Line = Line + DD.D18 & AddDelimiter()
                    Else
                        DD.D18 = FormatNumber(Val("" & row("LastTotalTaxDeducted")), 2, TriState.True, TriState.False, TriState.False)
                        Line = Line + DD.D18 & AddDelimiter()
                    End If

                    If row("TypeofChange") = "ADD" Then
                        DD.D19 = (FormatNumber(Val("" & row("TotalTaxDeposited")), 2, TriState.True, TriState.False, TriState.False))
                        Line = Line + DD.D19 & AddDelimiter()
                    Else
                        DD.D19 = FormatNumber("" & row("TotalTaxDeposited"), 2, TriState.True, TriState.False, TriState.False)
                        Line = Line + DD.D19 & AddDelimiter()
                    End If

                    If row("TypeofChange") = "ADD" Then
                        DD.D20 = ""
                        Line = Line + DD.D20 & AddDelimiter()
                    Else
                        ' Without Val, FormatNumber throws on blank or non-numeric text, so MODIFY
                        ' rows must carry a numeric LasttotalTaxDeposited.
                        DD.D20 = FormatNumber("" & row("LasttotalTaxDeposited"), 2, TriState.True, TriState.False, TriState.False)
                        Line = Line + DD.D20 & AddDelimiter()
                    End If

                    DD.D21 = (" ")
                    Line = Line + DD.D21 & AddDelimiter()

                    If row("TypeofChange") = "DELETE" Then
                        DD.D22 = ("")
                        Line = Line + DD.D22 & AddDelimiter()
                    Else
                        ' The amount paid also skips Val, so even ADD rows need numeric
                        ' AmountofPaymentCredit text.
                        DD.D22 = (FormatNumber("" & row("AmountofPaymentCredit"), 2, TriState.True, TriState.False, TriState.False))
                        Line = Line + DD.D22 & AddDelimiter()
                    End If

                    If row("TypeofChange") = "DELETE" Then
                        DD.D23 = ("")
                        Line = Line + DD.D23 & AddDelimiter()
                    Else
                        DD.D23 = DateToText("" & row("DateOnWhichAmountPaid"))
                        Line = Line + DD.D23 & AddDelimiter()
                    End If

                    If row("TypeofChange") = "DELETE" Then
                        DD.D24 = ("")
                        Line = Line + DD.D24 & AddDelimiter()
                    Else
                        ' Same rule as the 2026 layout, keyed on the total in D17. When the total
                        ' is not positive the field is a single space rather than empty, and a
                        ' blank date cell is not checked here.
                        If Val(DD.D17) > 0.0 Then
                            DD.D24 = DateToText("" & row("DateOnWhicheTaxDeducted"))
                        Else
                            DD.D24 = (" ")
                        End If
                        Line = Line + DD.D24 & AddDelimiter()
                    End If

                    DD.D25 = (" ")
                    Line = Line + DD.D25 & AddDelimiter()

                    If row("TypeofChange") = "DELETE" Then
                        DD.D26 = ("")
                        Line = Line + DD.D26 & AddDelimiter()
                    Else
                        DD.D26 = FormatNumber(Val("" & row("RateAtWhichTaxDeducted")), 4, TriState.True, TriState.False, TriState.False)
                        Line = Line + DD.D26 & AddDelimiter()
                    End If

                    DD.D27 = (" ")
                    Line = Line + DD.D27 & AddDelimiter()

                    ' After 2012 the cash-or-cheque field is always empty; only earlier years copy
                    ' paidByCashCheque.
                    If AccYear > 2012 Then
                        DD.D28 = ("")
                        Line = Line + DD.D28 & AddDelimiter()
                    Else
                        If row("TypeofChange") = "DELETE" Then
                            DD.D28 = ("")
                            Line = Line + DD.D28 & AddDelimiter()
                        Else
                            DD.D28 = row("paidByCashCheque")
                            Line = Line + DD.D28 & AddDelimiter()
                        End If
                    End If

                    DD.D29 = (" ")
                    Line = Line + DD.D29 & AddDelimiter()

                    If DD.D6 = "D" Then
                        If UCase("" & row("ReasonForNonDeduction")) = "A" Or UCase("" & row("ReasonForNonDeduction")) = "B" Or UCase("" & row("ReasonForNonDeduction")) = "Y" Then
                            DD.D30 = ("")
                        Else
                            DD.D30 = ("" & row("ReasonForNonDeduction"))
                        End If
                    Else
                        DD.D30 = ("" & row("ReasonForNonDeduction"))
                    End If
                    Line = Line + DD.D30 & AddDelimiter()

                    DD.D31 = (" ")
                    Line = Line + DD.D31 & AddDelimiter()

                    DD.D32 = (" ")
                    Line = Line + DD.D32 & AddDelimiter()

                    ' This layout puts the section code from getSectionCode27 in D33 and the
                    ' certificate number in D34. The 2026 layout instead uses CodeNewITAct in D15
                    ' and puts the certificate in D33.
                    If AccYear > 2012 Then
                        If row("TypeofChange") = "DELETE" Then
                            DD.D33 = ("")
                            DD.D34 = ("")
                        Else
                            DD.D33 = getSectionCode27(Trim("" & row("section")))
                            DD.D34 = row("CertificateNo")
                        End If
                    Else
                        DD.D33 = ("")
                        DD.D34 = ("")
                    End If
                    Line = Line + DD.D33 & AddDelimiter()
                    Line = Line + DD.D34 & AddDelimiter()

                    ' From 2013 on, the TDS code, remittance code, Form 15CA acknowledgement and
                    ' country code fill D35 to D38. Here every row calls getRemittanceCode
                    ' whatever its code, so Remittancecode must be filled.
                    If AccYear > 2012 Then
                        If row("TypeofChange") = "DELETE" Then
                            DD.D35 = ("")
                            DD.D36 = ("")
                            DD.D37 = ("")
                            DD.D38 = ("")
                        Else
                            DD.D35 = Trim("" & row("TDSCODE"))
                            DD.D36 = getRemittanceCode(Trim(row("Remittancecode")))
                            DD.D37 = Trim(row("AckNoForm15CA"))
                            DD.D38 = getCountryCode(row("CountryCode"))
                        End If

                    Else
                        DD.D35 = ("")
                        DD.D36 = ("")
                        DD.D37 = ("")
                        DD.D38 = ("")
                    End If
                    ' D38 is held back; it is appended at the start of the final block, after D39
                    ' to D53 are set.
                    Line = Line + DD.D35 & AddDelimiter()
                    Line = Line + DD.D36 & AddDelimiter()
                    Line = Line + DD.D37 & AddDelimiter()

                    ' Unlike the 2026 layout, the pin is always appended here, so a pin stored as
                    ' 0 appears as "0" at the end of the address.
                    If AccYear >= 2016 Then
                        Address = ""
                        Address = Trim("" & row("NameOfPremises"))
                        Address = Trim(Address)
                        Address = Address & " " & Trim("" & row("RoadStreetLane"))
                        Address = Trim(Address)
                        Address = Address & " " & Trim("" & row("AreaLocality"))
                        Address = Trim(Address)
                        Address = Address & " " & Trim("" & row("TownDistrictCity"))
                        Address = Trim(Address)
                        Address = Address & " " & Trim("" & row("State"))
                        Address = Trim(Address)
                        Address = Address & " " & Trim("" & row("pin"))
                        Address = Trim(Address)

                        ' For the PAN values PANNOTAVBL, PANINVALID and PANAPPLIED, D39 to D42
                        ' hold email, contact number, address and TIN in that order, whereas the
                        ' 2026 layout puts the address first, in D37.
                        If (AccYear >= 2016 And (Trim(row("PermanentAccountNumber")) = "PANNOTAVBL" Or Trim(row("PermanentAccountNumber")) = "PANINVALID" Or Trim(row("PermanentAccountNumber")) = "PANAPPLIED")) Then
                            DD.D39 = (Trim("" & row("EmailId")))
                            DD.D40 = (Trim("" & row("ContactNo")))
                            DD.D41 = (Address)
                            DD.D42 = (Trim("" & row("TIN_UID")))

                            If row("section") = "194N" Then
                                If Val("" & row("AmountCash_Withdrawal")) > 0 Then
                                    DD.D43 = FormatNumber(Val("" & row("AmountCash_Withdrawal")), 2, TriState.True, TriState.False, TriState.False)
                                Else
                                    DD.D43 = "0.00"
                                End If
                            Else
                                DD.D43 = ("")
                            End If

                            DD.D44 = ("")
                            DD.D45 = ("")
                            DD.D46 = ("")
                            DD.D47 = ("")
                            DD.D48 = ("")
                            'Added Condition as a requirement from 2023 onwards, Topic- Ref No. XXXXX 515
                            If AccYear >= 2023 Then
                                DD.D49 = (Trim("" & row("TAXATION_115BAC")))
                            Else
                                DD.D49 = ("")
                            End If
                            DD.D50 = ("")
                            DD.D51 = ("")
                            DD.D52 = ("")
                            DD.D53 = ("")
                        Else
                            DD.D39 = ("")
                            DD.D40 = ("")
                            DD.D41 = ("")
                            DD.D42 = ("")

                            If row("section") = "194N" Then
                                If Val("" & row("AmountCash_Withdrawal")) > 0 Then
                                    DD.D43 = FormatNumber(Val("" & row("AmountCash_Withdrawal")), 2, TriState.True, TriState.False, TriState.False)
                                Else
                                    DD.D43 = "0.00"
                                End If
                            Else
                                DD.D43 = ""
                            End If
                            DD.D44 = ("")
                            DD.D45 = ("")
                            DD.D46 = ("")
                            DD.D47 = ("")
                            DD.D48 = ("")
                            'Added Condition as a requirement from 2023 onwards, Topic- Ref No. XXXXX 515
                            If AccYear >= 2023 Then
                                DD.D49 = (Trim("" & row("TAXATION_115BAC")))
                            Else
                                DD.D49 = ("")
                            End If
                            DD.D50 = ("")
                            DD.D51 = ("")
                            DD.D52 = ("")
                            DD.D53 = ("")
                        End If
                    Else
                        DD.D39 = ("")
                        DD.D40 = ("")
                        DD.D41 = ("")
                        DD.D42 = ("")

                        If row("section") = "194N" Then
                            If Val("" & row("AmountCash_Withdrawal")) > 0 Then
                                DD.D43 = FormatNumber(Val("" & row("AmountCash_Withdrawal")), 2, TriState.True, TriState.False, TriState.False)
                            Else
                                DD.D43 = "0.00"
                            End If
                        Else
                            DD.D43 = ""
                        End If
                        DD.D44 = ("")
                        DD.D45 = ("")
                        DD.D46 = ("")
                        DD.D47 = ("")
                        DD.D48 = ("")
                        'Added Condition as a requirement from 2023 onwards, Topic- Ref No. XXXXX 515
                        If AccYear >= 2023 Then
                            DD.D49 = (Trim("" & row("TAXATION_115BAC")))
                        Else
                            DD.D49 = ("")
                        End If
                        DD.D50 = ("")
                        DD.D51 = ("")
                        DD.D52 = ("")
                        DD.D53 = ("")
                    End If

                    ' These assignments run after every branch above and give the same results, so
                    ' they decide what is written for D43 to D53. A change to those fields made
                    ' only inside the branches above would not reach the file.
                    If row("section") = "194N" Then
                        If Val("" & row("AmountCash_Withdrawal")) > 0 Then
                            DD.D43 = FormatNumber(Val("" & row("AmountCash_Withdrawal")), 2, TriState.True, TriState.False, TriState.False)
                        Else
                            DD.D43 = "0.00"
                        End If
                    Else
                        DD.D43 = ""
                    End If

                    DD.D44 = ("")
                    DD.D45 = ("")
                    DD.D46 = ("")
                    DD.D47 = ("")
                    DD.D48 = ("")

                    ' The value is trimmed but, unlike D14 in the 2026 layout, not upper-cased.
                    If AccYear >= 2023 Then
                        DD.D49 = (Trim("" & row("TAXATION_115BAC")))
                    Else
                        DD.D49 = ("")
                    End If

                    DD.D50 = ("")
                    DD.D51 = ("")
                    DD.D52 = ("")
                    DD.D53 = ("")

                    ' Unlike the 2026 layout, every field from D38 to D53 gets its own delimiter
                    ' here, including the last one before the newline.
                    Line = Line + DD.D38 & AddDelimiter()
                    Line = Line + DD.D39 & AddDelimiter()
                    Line = Line + DD.D40 & AddDelimiter()
                    Line = Line + DD.D41 & AddDelimiter()
                    Line = Line + DD.D42 & AddDelimiter()
                    Line = Line + DD.D43 & AddDelimiter()
                    Line = Line + DD.D44 & AddDelimiter()
                    Line = Line + DD.D45 & AddDelimiter()
                    Line = Line + DD.D46 & AddDelimiter()
                    Line = Line + DD.D47 & AddDelimiter()
                    Line = Line + DD.D48 & AddDelimiter()
                    Line = Line + DD.D49 & AddDelimiter()
                    Line = Line + DD.D50 & AddDelimiter()
                    Line = Line + DD.D51 & AddDelimiter()
                    Line = Line + DD.D52 & AddDelimiter()
                    Line = xplaceHidetxt(Line + DD.D53 & AddDelimiter()) & Environment.NewLine
                End If

                ' Each line is added to the buffer before the block check, so the line that
                ' triggers a flush is written in that block.
                SB27Q.Append(Line)
                ' sk is checked before it is incremented. The first flush therefore comes on the
                ' 10001st line, with 10001 lines in the buffer; after the reset to 0 and the
                ' increment to 1, each later flush carries 10000 lines.
                If sk = 10000 Then
                    sk = 0
                    sw_txt.Write(SB27Q)
                    SB27Q.Clear()
                End If
                sk += 1
            End If

        Next

        ' sk never goes past 10000, so this final flush always runs and writes whatever remains,
        ' which is nothing when no row passed.
        If sk <= 10000 Then
            sk = 0
            sw_txt.Write(SB27Q)
            SB27Q.Clear()
        End If

        ' The buffer has just been cleared, so the returned string is empty; the lines reach the
        ' output only through sw_txt.
        Return SB27Q.ToString
    End Function


End Class
