' Builds the deductee-detail lines of a delimited text return for one challan from the
' DT_DeducteeDetails table and streams them to the shared writer sw_txt. CreateDeducteeDetail27Q
' picks a worksheet and one of two field layouts from the accounting year. It then walks the
' challan's non-MODIFY rows in Identifier order, fills the shared DD record field by field and
' joins the fields with AddDelimiter. Each line takes its number from the shared counter
' mdlData.iLineCount, so the order of calls fixes the line numbers in the file. Lines collect in a
' StringBuilder that is written out in batches. When the challan is the highest-numbered one and a
' zero-TDS row exists, text from CreateNilDeducteeDetail27Q follows them.
Imports System.Text
Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.Office.Interop
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions.Regex
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports Microsoft.Office.Interop.Excel
Imports MySql
Imports MySql.Data.MySqlClient
Imports System.Security.Permissions
Imports System.Security
Imports System.Security.Cryptography
Imports System.Security.Cryptography.Xml
Imports System.Linq
Imports System.Convert
Partial Public Class Frm_ExcelUtility
    Inherits Form

    ''' <summary>
    ''' Writes the deductee-detail (DD) lines for one challan to sw_txt in batches and returns any
    ''' text still held in the buffer. After the final flush that text is empty. If an error is
    ''' caught, the return value is Nothing.
    ''' </summary>
    Private Function CreateDeducteeDetail27Q(ByVal ChallanNo As Double, ByVal RecordNumber As Double, ByVal AccYear As String, ByVal TotalNoChallan As Double) As String
        ' Holds finished lines until they are written to sw_txt; each write is followed by Clear,
        ' so at any moment it holds only the lines added since the last write.
        Dim sb As New StringBuilder
        ' Holds one DD line while it is built; it is reset to empty at the start of each row, so
        ' fields from the previous row never carry over.
        Dim str As String = ""
        Dim DeducteeAddress As String
        Dim RemittanceCode As String = ""
        Dim FSO As New Scripting.FileSystemObject

        ' Accounting years from 2026 read the New Deductee Details sheet and set NewSectionColno
        ' to 2; earlier years use Deductee Details with 0. These are form-level fields, so
        ' anything that reads them after this call sees the sheet chosen here.
        If Val(AccYear) >= 2026 Then
            sheet = workbook.Worksheets("New Deductee Details")
            NewSectionColno = 2
            strSheetname = "New Deductee Details"
        Else
            sheet = workbook.Worksheets("Deductee Details")
            NewSectionColno = 0
            strSheetname = "Deductee Details"
        End If

        sheet.GetDataRange()

        ' Reset on each call and set again below, so the nil-line decision depends only on the
        ' table as it stands now.
        isChallanWithNil = False
        ' Counts lines appended since the last batch write; as a local Double it starts at 0 on
        ' each call.
        Dim dlcnt As Double
        ' Serial of the last deductee written in the older layout, handed on to the nil-line
        ' builder; the 2026 layout never updates it, so under that layout it stays 0.
        Dim deducteeRecordno As Integer = 0
        deducteeRecordno = 0
        ' Declared outside the Try so the error handler can name the row that was being written.
        Dim drow As DataRow = Nothing
        Try
            ' Scans the whole table, not only this challan, for a non-MODIFY row whose TDS is
            ' zero, and stops at the first one found. Field(Of Decimal) needs TDS to be a non-null
            ' Decimal column; a DBNull value throws and lands in the handler.
            For Each NilRow As DataRow In (From D In DT_DeducteeDetails Where D.Field(Of String)("TypeofChange") <> "MODIFY" And D.Field(Of Decimal)("TDS") = 0 Select D)
                If NilRow("TDS") = 0 Then
                    isChallanWithNil = True
                    Exit For
                End If
            Next
            ' Highest ChallanSerialNo among rows whose TypeofChange is not empty; Val of the
            ' null-checked result gives 0 when no row qualifies. Nil lines are added only when
            ' RecordNumber equals this value, so for challans 1, 2 and 3 only the call with
            ' RecordNumber 3 appends them.
            Dim CHNNO As Double = Val(NullCheckString(DT_DeducteeDetails.Compute("MAX(ChallanSerialNo)", "TypeofChange <> ''")))
            ' Rows of this challan, excluding MODIFY, are written in ascending Identifier order,
            ' so the output follows Identifier rather than table order. Identifier must be an
            ' Int32 column and ChallanSerialNo a Decimal one for the Field calls to succeed.
            For Each drow In (From P In DT_DeducteeDetails Where P.Field(Of String)("TypeofChange") <> "MODIFY" And P.Field(Of Decimal)("ChallanSerialNo") = ChallanNo).OrderBy(Function(P) P.Field(Of Int32)("Identifier")).Select(Function(P) P)
                If drow("ChallanSerialNo") = ChallanNo Then
                    str = ""
                    ' iLineCount is shared across the whole file, so each DD line takes the next
                    ' number after whatever was written before it; if the previous line was number
                    ' 5, this row becomes 6.
                    mdlData.iLineCount = mdlData.iLineCount + 1
                    DD.D1 = iLineCount
                    ' Every field is followed by AddDelimiter, so field positions depend on the
                    ' exact number of appends; adding or removing one shifts every later field.
                    str = str & DD.D1 & AddDelimiter()
                    DD.D2 = "DD"
                    str = str & DD.D2 & AddDelimiter()
                    ' The batch number comes from the form-level CountBatchNumber, not from a
                    ' parameter.
                    DD.D3 = CountBatchNumber
                    str = str & DD.D3 & AddDelimiter()
                    ' From 2026 the layout puts the deductee serial in D4 and the challan record
                    ' number in D5. The older layout below swaps the two and arranges later fields
                    ' differently, so the two branches share only D1 to D3 and the D6 mapping.
                    If Val(AccYear) >= 2026 Then
                        If drow.Item("TypeofChange") = "ADD" Then
                            ' New rows get a fresh serial from getMaxDeducteeRecord for their
                            ' challan; other rows keep the SerialNo they already have.
                            DD.D4 = getMaxDeducteeRecord(drow.Item("ChallanSerialNo"))
                        Else
                            DD.D4 = drow.Item("SerialNo")
                        End If
                        str = str & DD.D4 & AddDelimiter()
                        DD.D5 = RecordNumber
                        str = str & DD.D5 & AddDelimiter()
                        ' TypeofChange maps to U, D or A; any other value writes an empty field
                        ' but still keeps the delimiter, so the column count does not change.
                        If drow.Item("TypeofChange") = "MODIFY" Then
                            DD.D6 = "U"
                            str = str & DD.D6 & AddDelimiter()
                        ElseIf drow.Item("TypeofChange") = "Delete" Then
                            DD.D6 = "D"
                            str = str & DD.D6 & AddDelimiter()
                        ElseIf drow.Item("TypeofChange") = "ADD" Then
                            DD.D6 = "A"
                            str = str & DD.D6 & AddDelimiter()
                        Else
                            DD.D6 = ""
                            str = str & DD.D6 & AddDelimiter()
                        End If
                        ' ADD rows leave the previous-PAN field empty. Other rows use the current
                        ' PAN when PANAvailableinC5 accepts it and fall back to LastPanOfEmployee
                        ' otherwise.
                        If drow.Item("TypeofChange") = "ADD" Then
                            DD.D7 = ""
                            str = str & DD.D7 & AddDelimiter()
                        Else
                            If PANAvailableinC5(drow.Item("PermanentAccountNumber")) Then
                                DD.D7 = ReplaceSplChr(drow.Item("PermanentAccountNumber")).Replace(" ", "").Trim.ToUpper
                            Else
                                DD.D7 = ReplaceSplChr(drow.Item("LastPanOfEmployee")).Trim.ToUpper
                            End If

                            str = str & DD.D7 & AddDelimiter()
                        End If
                        ' Spaces are removed anywhere in the value, not only at the ends, before
                        ' it is upper-cased.
                        DD.D8 = ReplaceSplChr(drow.Item("PermanentAccountNumber")).Replace(" ", "").Trim.ToUpper
                        str = str & DD.D8 & AddDelimiter()
                        DD.D9 = ReplaceSplChr("" & drow.Item("NameOfDeductee"))
                        str = str & DD.D9 & AddDelimiter()

                        DD.D10 = ""
                        str = str & DD.D10 & AddDelimiter()

                        DD.D11 = ""
                        str = str & DD.D11 & AddDelimiter()

                        ' Val makes the deductee code numeric, so 01 is written as 1 and empty
                        ' text as 0.
                        DD.D12 = Val(drow.Item("DeducteeCode"))
                        str = str & DD.D12 & AddDelimiter()

                        DD.D13 = ""
                        str = str & DD.D13 & AddDelimiter()

                        ' Trimmed and upper-cased, so a cell holding " y " is written as Y.
                        DD.D14 = Trim(UCase(drow.Item("TAXATION_115BAC")))
                        str = str & DD.D14 & AddDelimiter()

                        DD.D15 = ReplaceSplChr(Trim(drow.Item("CodeNewITAct")))
                        str = str & DD.D15 & AddDelimiter()

                        ' The remittance code is looked up only for codes 1040 to 1057 except
                        ' 1047; any other code, including an empty one, writes an empty field.
                        If DD.D15 = "1040" Or DD.D15 = "1041" Or DD.D15 = "1042" Or DD.D15 = "1043" Or DD.D15 = "1044" Or DD.D15 = "1045" Or DD.D15 = "1046" Or DD.D15 = "1048" Or DD.D15 = "1049" Or DD.D15 = "1050" Or DD.D15 = "1051" Or DD.D15 = "1052" Or DD.D15 = "1053" Or DD.D15 = "1053" Or DD.D15 = "1054" Or DD.D15 = "1055" Or DD.D15 = "1056" Or DD.D15 = "1057" Then
                            RemittanceCode = getRemittanceCode(Trim(drow.Item("Remittancecode")))
                        Else
                            RemittanceCode = ""
                        End If

                        DD.D16 = RemittanceCode
                        str = str & DD.D16 & AddDelimiter()

                        DD.D17 = mdlData.getCountryCode(Trim(drow.Item("CountryCode")))
                        str = str & DD.D17 & AddDelimiter()

                        ' Joining with an empty string turns a DBNull cell into empty text instead
                        ' of failing; the same idiom guards many fields below.
                        DD.D18 = "" & drow.Item("WhetherTotalTaxDeposited")
                        str = str & DD.D18 & AddDelimiter()


                        ' Rows whose change type compares equal to DELETE leave the payment date
                        ' and amount empty; all other rows format them.
                        If drow.Item("TypeofChange") = "DELETE" Then
                            DD.D19 = ""
                            str = str & DD.D19 & AddDelimiter()
                        Else
                            DD.D19 = DateToText("" & drow.Item("DateOnWhichAmountPaid"))
                            str = str & DD.D19 & AddDelimiter()
                        End If

                        If drow.Item("TypeofChange") = "DELETE" Then
                            DD.D20 = ""
                            str = str & DD.D20 & AddDelimiter()
                        Else
                            ' FormatNumber with two decimals, a leading zero, no parentheses and
                            ' no digit grouping: 1234.5 becomes 1234.50, 0.5 becomes 0.50, and an
                            ' empty cell becomes 0.00 because Val turns it into 0 first.
                            DD.D20 = FormatNumber(Val("" & drow.Item("AmountofPaymentCredit")), 2, True, False, False)
                            str = str & DD.D20 & AddDelimiter()
                        End If

                        DD.D21 = DBNullToStr(drow.Item("GrossingUpIndicator"))
                        str = str & DD.D21 & AddDelimiter()

                        ' The cash-withdrawal amount lands in D22 for section 194N and in D23 for
                        ' 194-N, and only when it is positive. So section 194N with 250000 gives
                        ' D22 = 250000.00 and an empty D23, while a zero amount leaves both empty.
                        If drow.Item("section").Trim = "194N" Then
                            If Val(drow.Item("AmountCash_Withdrawal")) > 0 Then
                                DD.D22 = FormatNumber(Val(drow.Item("AmountCash_Withdrawal")), 2, True, False, False)
                            Else
                                DD.D22 = ""
                            End If
                        Else
                            DD.D22 = ""
                        End If
                        str = str & DD.D22 & AddDelimiter()

                        If drow.Item("section").Trim = "194-N" Then
                            If Val(drow.Item("AmountCash_Withdrawal")) > 0 Then
                                DD.D23 = FormatNumber(Val(drow.Item("AmountCash_Withdrawal")), 2, True, False, False)
                            Else
                                DD.D23 = ""
                            End If
                        Else
                            DD.D23 = ""
                        End If
                        str = str & DD.D23 & AddDelimiter()

                        DD.D24 = FormatNumber(Val("" & drow.Item("TotalAmountOfTaxDeducted")), 2, True, False, False)
                        str = str & DD.D24 & AddDelimiter()

                        ' For ADD rows Val turns empty or non-numeric text into 0 first; for other
                        ' rows the cell text goes straight to FormatNumber, so it must already be
                        ' a number.
                        If drow.Item("TypeofChange") = "ADD" Then
                            DD.D25 = FormatNumber(Val("" & drow.Item("TotalTaxDeposited")), 2, True, False, False)
                            str = str & DD.D25 & AddDelimiter()
                        Else
                            DD.D25 = FormatNumber(("" & drow.Item("TotalTaxDeposited")), 2, True, False, False)
                            str = str & DD.D25 & AddDelimiter()
                        End If

                        ' ADD rows have no earlier figure, so the last-deducted field stays empty
                        ' for them.
                        If drow.Item("TypeofChange") = "ADD" Then
                            DD.D26 = ""
                            str = str & DD.D26 & AddDelimiter()
                        Else

                            DD.D26 = FormatNumber(Val("" & drow.Item("LastTotalTaxDeducted")), 2, True, False, False)
                            str = str & DD.D26 & AddDelimiter()
                        End If
                        ' The deduction date is written only when a date is present and the tax
                        ' just formatted into D24 is above zero. D24 has no group separators, so
                        ' Val reads 1234.50 as 1234.5; with grouping, Val would stop at the comma
                        ' of 1,234.50 and see 1.
                        If drow.Item("TypeofChange") = "DELETE" Then
                            DD.D27 = ""
                        ElseIf drow.Item("DateOnWhicheTaxDeducted").ToString() <> "" And Val(DD.D24) > 0 Then

                            DD.D27 = DateToText("" & drow.Item("DateOnWhicheTaxDeducted"))
                        Else
                            DD.D27 = ""

                        End If
                        str = str & DD.D27 & AddDelimiter()

                        If drow.Item("TypeofChange") = "DELETE" Then
                            DD.D28 = ""
                            str = str & DD.D28 & AddDelimiter()
                        Else
                            ' The rate uses four decimals, so 10 becomes 10.0000 and 0.5 becomes
                            ' 0.5000.
                            DD.D28 = FormatNumber(Val("" & drow.Item("RateAtWhichTaxDeducted")), 4, True, False, False)
                            str = str & DD.D28 & AddDelimiter()
                        End If

                        DD.D29 = ""
                        str = str & DD.D29 & AddDelimiter()

                        DD.D30 = Trim(drow.Item("TDSCODE"))
                        str = str & DD.D30 & AddDelimiter()

                        DD.D31 = Trim(drow.Item("AckNoForm15CA"))

                        str = str & DD.D31 & AddDelimiter()
                        ' On rows marked D, the reasons A, B and Y are blanked and any other
                        ' reason is kept; all other rows keep the reason unchanged.
                        If DD.D6 = "D" Then
                            If UCase("" & drow.Item("ReasonForNonDeduction")) = "A" Or UCase("" & drow.Item("ReasonForNonDeduction")) = "B" Or UCase("" & drow.Item("ReasonForNonDeduction")) = "Y" Then
                                DD.D32 = ""
                            Else
                                DD.D32 = ("" & drow.Item("ReasonForNonDeduction"))
                            End If
                        Else
                            DD.D32 = "" & drow.Item("ReasonForNonDeduction")
                        End If

                        str = str & DD.D32 & AddDelimiter()

                        ' Accounting years after 2012 carry the certificate number except for rows
                        ' marked Delete; D34 is empty in every case in this layout.
                        If CDbl(AccYear) > 2012 Then
                            If drow.Item("TypeofChange") = "Delete" Then
                                DD.D33 = ""
                                DD.D34 = ""
                            Else
                                DD.D33 = drow.Item("CertificateNo")
                                DD.D34 = ""
                            End If
                        Else
                            DD.D33 = ""
                            DD.D34 = ""
                        End If
                        str = str & DD.D33 & AddDelimiter()
                        str = str & DD.D34 & AddDelimiter()

                        ' D35 and D36 are empty on every path. For Delete rows D37 and D38 are
                        ' also cleared here, but both are assigned again below before they are
                        ' written.
                        If CDbl(AccYear) > 2012 Then
                            If drow.Item("TypeofChange") = "Delete" Then
                                DD.D35 = ""
                                DD.D36 = ""
                                DD.D37 = ""
                                DD.D38 = ""
                            Else
                                DD.D35 = ""
                                DD.D36 = ""
                            End If
                        End If
                        str = str & DD.D35 & AddDelimiter()
                        str = str & DD.D36 & AddDelimiter()
                        ' The address is built by adding each part after a single space and
                        ' trimming after every step, so empty parts leave no doubled or edge
                        ' spaces; parts A, empty and B give "A B".
                        DeducteeAddress = ""
                        DeducteeAddress = Trim("" & drow.Item("NameOfPremises"))
                        DeducteeAddress = Trim(DeducteeAddress)
                        DeducteeAddress = DeducteeAddress & " " & Trim("" & drow.Item("RoadStreetLane"))
                        DeducteeAddress = Trim(DeducteeAddress)
                        DeducteeAddress = DeducteeAddress & " " & Trim("" & drow.Item("AreaLocality"))
                        DeducteeAddress = Trim(DeducteeAddress)
                        DeducteeAddress = DeducteeAddress & " " & Trim("" & drow.Item("TownDistrictCity"))
                        DeducteeAddress = Trim(DeducteeAddress)
                        DeducteeAddress = DeducteeAddress & " " & Trim("" & drow.Item("State"))
                        DeducteeAddress = Trim(DeducteeAddress)
                        ' A pin that Val reads as 0, whether empty, zero or non-numeric, is left
                        ' out of the address.
                        If Val(drow.Item("pin")) = 0 Then
                            DeducteeAddress = DeducteeAddress & " "
                        Else
                            DeducteeAddress = DeducteeAddress & " " & Trim("" & drow.Item("pin"))
                        End If
                        DeducteeAddress = Trim(DeducteeAddress)
                        ' Address, email, contact and TIN are written only from 2016 and only for
                        ' the placeholder PANs PANNOTAVBL, PANINVALID and PANAPPLIED; all other
                        ' rows send these fields empty.
                        If CDbl(AccYear) >= 2016 And (Trim(drow.Item("PermanentAccountNumber")) = "PANNOTAVBL" Or Trim(drow.Item("PermanentAccountNumber")) = "PANINVALID" Or Trim(drow.Item("PermanentAccountNumber")) = "PANAPPLIED") Then
                            DD.D37 = ReplaceSplChr(DeducteeAddress)
                            DD.D38 = Trim(ReplaceSplChr(drow.Item("EmailId")) & "")
                            DD.D39 = Trim(ReplaceSplChr(drow.Item("ContactNo")) & "")
                            DD.D40 = ""
                            DD.D41 = Trim("" & drow.Item("TIN_UID"))
                            ' ADD rows have no earlier deposit, so the last-deposited field is
                            ' empty for them; other rows format it to two decimals through Val.
                            If drow.Item("TypeofChange") = "ADD" Then
                                DD.D42 = ""
                            Else
                                DD.D42 = FormatNumber(Val("" & drow.Item("LasttotalTaxDeposited")), 2, True, False, False)
                            End If
                            DD.D43 = ""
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
                            str = str & DD.D37 & AddDelimiter()
                            str = str & DD.D38 & AddDelimiter()
                            str = str & DD.D39 & AddDelimiter()
                            str = str & DD.D40 & AddDelimiter()
                            str = str & DD.D41 & AddDelimiter()
                            str = str & DD.D42 & AddDelimiter()
                            str = str & DD.D43 & AddDelimiter()
                            str = str & DD.D44 & AddDelimiter()
                            ' D45 to D53 are appended with no delimiter between them and are all
                            ' empty, so they add no text. The line therefore ends with D44's
                            ' delimiter before xplaceHidetxt is applied to the whole line and the
                            ' line break is added.
                            str &= DD.D45
                            str &= DD.D46
                            str &= DD.D47
                            str &= DD.D48
                            str &= DD.D49
                            str &= DD.D50
                            str &= DD.D51
                            str &= DD.D52
                            str = xplaceHidetxt(str & DD.D53) + Environment.NewLine
                        Else
                            DD.D37 = ""
                            DD.D38 = ""
                            DD.D39 = ""
                            DD.D40 = ""
                            DD.D41 = ""
                            If drow.Item("TypeofChange") = "ADD" Then
                                DD.D42 = ""
                            Else
                                DD.D42 = FormatNumber(Val("" & drow.Item("LasttotalTaxDeposited")), 2, True, False, False)
                            End If
                            ' Here D43 carries the cash withdrawal for section 194N, and an empty
                            ' cell is written as 0.00; other sections leave it empty. The value
                            ' reaches FormatNumber without Val, so when present it must be numeric
                            ' text.
                            If drow.Item("section") = "194N" Then
                                If ("" & drow.Item("AmountCash_Withdrawal")) <> "" Then
                                    DD.D43 = FormatNumber(("" & drow.Item("AmountCash_Withdrawal")), 2, True, False, False)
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
                            str = str & DD.D37 & AddDelimiter()
                            str = str & DD.D38 & AddDelimiter()
                            str = str & DD.D39 & AddDelimiter()
                            str = str & DD.D40 & AddDelimiter()
                            str = str & DD.D41 & AddDelimiter()
                            str = str & DD.D42 & AddDelimiter()
                            str = str & DD.D43 & AddDelimiter()
                            str = str & DD.D44 & AddDelimiter()
                            str &= DD.D45
                            str &= DD.D46
                            str &= DD.D47
                            str &= DD.D48
                            str &= DD.D49
                            str &= DD.D50
                            str &= DD.D51
                            str &= DD.D52
                            str = xplaceHidetxt(str & DD.D53) + Environment.NewLine
                        End If
                    Else

                        ' The older layout puts the challan record number first and the deductee
                        ' serial second.
                        DD.D4 = RecordNumber
                        str = str & DD.D4 & AddDelimiter()
                        If drow.Item("TypeofChange") = "ADD" Then
                            DD.D5 = getMaxDeducteeRecord(drow.Item("ChallanSerialNo"))
                        Else
                            DD.D5 = drow.Item("SerialNo")
                        End If
                        ' Remembered for the nil-line builder, which receives the serial of the
                        ' last row written for this challan.
                        deducteeRecordno = Val(DD.D5)
                        str = str & DD.D5 & AddDelimiter()
                        If drow.Item("TypeofChange") = "MODIFY" Then
                            DD.D6 = "U"
                            str = str & DD.D6 & AddDelimiter()
                        ElseIf drow.Item("TypeofChange") = "Delete" Then
                            DD.D6 = "D"
                            str = str & DD.D6 & AddDelimiter()
                        ElseIf drow.Item("TypeofChange") = "ADD" Then
                            DD.D6 = "A"
                            str = str & DD.D6 & AddDelimiter()
                        Else
                            DD.D6 = ""
                            str = str & DD.D6 & AddDelimiter()
                        End If

                        DD.D7 = ""
                        str = str & DD.D7 & AddDelimiter()


                        ' Deleted rows leave the deductee code empty; the previous-PAN slot before
                        ' it is empty for every row in this layout.
                        If drow.Item("TypeofChange") = "Delete" Then
                            DD.D8 = ""
                            str = str & DD.D8 & AddDelimiter()
                        Else
                            DD.D8 = Trim("" & drow.Item("DeducteeCode"))
                            str = str & DD.D8 & AddDelimiter()
                        End If
                        ' ADD rows leave the previous PAN empty; other rows prefer the current PAN
                        ' when PANAvailableinC5 accepts it and fall back to LastPanOfEmployee.
                        ' Unlike the 2026 layout, these PANs are not passed through ReplaceSplChr.
                        If drow.Item("TypeofChange") = "ADD" Then
                            DD.D9 = ""
                            str = str & DD.D9 & AddDelimiter()
                        Else
                            If PANAvailableinC5(drow.Item("PermanentAccountNumber")) Then
                                DD.D9 = drow.Item("PermanentAccountNumber").Trim.ToUpper
                            Else
                                DD.D9 = drow.Item("LastPanOfEmployee").Trim.ToUpper
                            End If

                            str = str & DD.D9 & AddDelimiter()
                        End If
                        If drow.Item("TypeofChange") = "ADD" Then
                            DD.D10 = drow.Item("PermanentAccountNumber").Trim.ToUpper
                        Else
                            DD.D10 = drow.Item("PermanentAccountNumber").Trim.ToUpper
                        End If
                        str = str & DD.D10 & AddDelimiter()
                        ' The last reference number goes through mdlMain.AddZero with 10 for every
                        ' row except ADD, which leaves it empty.
                        If drow.Item("TypeofChange") = "ADD" Then
                            DD.D11 = ""
                        Else
                            DD.D11 = mdlMain.AddZero(drow.Item("LstPartyEmpPANRefNo"), 10)
                        End If
                        str = str & DD.D11 & AddDelimiter()
                        ' ADD and MODIFY rows use the current PanRefNo. Delete rows use the last
                        ' reference only when it is non-empty. Any other row uses the current
                        ' PanRefNo only when the trimmed last reference is non-empty, and
                        ' otherwise writes an empty field.
                        If drow.Item("TypeofChange") = "ADD" Or drow.Item("TypeofChange") = "MODIFY" Then
                            DD.D12 = mdlMain.AddZero(drow.Item("PanRefNo"), 10)
                        ElseIf drow.Item("TypeofChange") = "Delete" Then
                            If Len(drow.Item("LstPartyEmpPANRefNo")) > 0 Then
                                DD.D12 = AddZero(drow.Item("LstPartyEmpPANRefNo"), 10)
                            Else
                                DD.D12 = ""
                            End If

                        Else
                            If Len(Trim(drow.Item("LstPartyEmpPANRefNo"))) > 0 Then
                                DD.D12 = AddZero(drow.Item("PanRefNo"), 10)
                            Else
                                DD.D12 = ""
                            End If
                        End If
                        str = str & DD.D12 & AddDelimiter()

                        If drow.Item("TypeofChange") = "Delete" Then
                            DD.D13 = ""
                            str = str & DD.D13 & AddDelimiter()
                        Else
                            DD.D13 = ReplaceSplChr("" & drow.Item("NameOfDeductee"))
                            str = str & DD.D13 & AddDelimiter()
                        End If

                        ' Tax, surcharge, cess and total are formatted through Val to two decimals
                        ' for every row, deletions included, so an empty cell is written as 0.00.
                        DD.D14 = FormatNumber(Val("" & drow.Item("TDS")), 2, True, False, False)
                        str = str & DD.D14 & AddDelimiter()

                        DD.D15 = FormatNumber(Val("" & drow.Item("Surcharge")), 2, True, False, False)
                        str = str & DD.D15 & AddDelimiter()

                        DD.D16 = FormatNumber(Val("" & drow.Item("EducationCess")), 2, True, False, False)
                        str = str & DD.D16 & AddDelimiter()

                        DD.D17 = FormatNumber(Val("" & drow.Item("TotalAmountOfTaxDeducted")), 2, True, False, False)
                        str = str & DD.D17 & AddDelimiter()

                        ' For ADD rows the last-deducted and last-deposited fields are empty and
                        ' the deposit goes through Val. For other rows the deposit and last
                        ' deposit reach FormatNumber as text and must be numeric.
                        If drow.Item("TypeofChange") = "ADD" Then
                            DD.D18 = ""
                            str = str & DD.D18 & AddDelimiter()
                        Else
                            DD.D18 = FormatNumber(Val("" & drow.Item("LastTotalTaxDeducted")), 2, True, False, False)
                            str = str & DD.D18 & AddDelimiter()
                        End If

                        If drow.Item("TypeofChange") = "ADD" Then
                            DD.D19 = FormatNumber(Val("" & drow.Item("TotalTaxDeposited")), 2, True, False, False)
                            str = str & DD.D19 & AddDelimiter()
                        Else
                            DD.D19 = FormatNumber(("" & drow.Item("TotalTaxDeposited")), 2, True, False, False)
                            str = str & DD.D19 & AddDelimiter()
                        End If

                        If drow.Item("TypeofChange") = "ADD" Then
                            DD.D20 = ""
                            str = str & DD.D20 & AddDelimiter()
                        Else
                            DD.D20 = FormatNumber(("" & drow.Item("LasttotalTaxDeposited")), 2, True, False, False)
                            str = str & DD.D20 & AddDelimiter()
                        End If
                        DD.D21 = ""
                        str = str & DD.D21 & AddDelimiter()

                        If drow.Item("TypeofChange") = "Delete" Then
                            DD.D22 = ""
                            str = str & DD.D22 & AddDelimiter()
                        Else
                            ' The amount paid is formatted from the raw text without Val, so a
                            ' value that is present must be numeric.
                            DD.D22 = FormatNumber(("" & drow.Item("AmountofPaymentCredit")), 2, True, False, False)
                            str = str & DD.D22 & AddDelimiter()
                        End If

                        If drow.Item("TypeofChange") = "Delete" Then
                            DD.D23 = ""
                            str = str & DD.D23 & AddDelimiter()
                        Else
                            DD.D23 = DateToText(drow.Item("DateOnWhichAmountPaid"))
                            str = str & DD.D23 & AddDelimiter()
                        End If

                        If drow.Item("TypeofChange") = "Delete" Then
                            DD.D24 = ""
                            str = str & DD.D24 & AddDelimiter()
                        Else
                            ' The deduction date depends on the total tax just formatted into D17
                            ' being above zero; D17 has no group separators, so Val reads it in
                            ' full.
                            If Val(DD.D17) > 0 Then
                                DD.D24 = DateToText("" & drow.Item("DateOnWhicheTaxDeducted"))
                            Else
                                DD.D24 = ""
                            End If
                            str = str & DD.D24 & AddDelimiter()
                        End If

                        DD.D25 = ""
                        str = str & DD.D25 & AddDelimiter()

                        If drow.Item("TypeofChange") = "Delete" Then
                            DD.D26 = ""
                            str = str & DD.D26 & AddDelimiter()
                        Else
                            DD.D26 = FormatNumber(("" & drow.Item("RateAtWhichTaxDeducted")), 4, True, False, False)
                            str = str & DD.D26 & AddDelimiter()
                        End If

                        'temporary as per verion 3.0
                        DD.D27 = ""
                        str = str & DD.D27 & AddDelimiter()

                        ' Paid-by-cash-or-cheque is written only for years up to 2012 and only for
                        ' rows not marked Delete; later years leave it empty on every row.
                        If CDbl(AccYear) > 2012 Then
                            DD.D28 = ""
                            str = str & DD.D28 & AddDelimiter()
                        Else
                            If drow.Item("TypeofChange") = "Delete" Then
                                DD.D28 = ""
                                str = str & DD.D28 & AddDelimiter()
                            Else
                                DD.D28 = "" & drow.Item("paidByCashCheque")
                                str = str & DD.D28 & AddDelimiter()
                            End If
                        End If

                        DD.D29 = ""
                        str = str & DD.D29 & AddDelimiter()

                        ' A, B and Y are blanked only on rows marked D, the same reason rule as in
                        ' the 2026 layout.
                        If DD.D6 = "D" Then
                            If UCase("" & drow.Item("ReasonForNonDeduction")) = "A" Or UCase("" & drow.Item("ReasonForNonDeduction")) = "B" Or UCase("" & drow.Item("ReasonForNonDeduction")) = "Y" Then
                                DD.D30 = ""
                            Else
                                DD.D30 = ("" & drow.Item("ReasonForNonDeduction"))
                            End If
                        Else
                            DD.D30 = "" & drow.Item("ReasonForNonDeduction")
                        End If
                        str = str & DD.D30 & AddDelimiter()

                        DD.D31 = ""
                        str = str & DD.D31 & AddDelimiter()

                        DD.D32 = ""
                        str = str & DD.D32 & AddDelimiter()

                        ' After 2012, non-Delete rows carry the section code from getSectionCode27
                        ' and the certificate number; earlier years and Delete rows leave both
                        ' empty.
                        If CDbl(AccYear) > 2012 Then
                            If drow.Item("TypeofChange") = "Delete" Then
                                DD.D33 = ""
                                DD.D34 = ""
                            Else
                                DD.D33 = getSectionCode27(Trim(drow.Item("section")))
                                DD.D34 = drow.Item("CertificateNo")
                            End If
                        Else
                            DD.D33 = ""
                            DD.D34 = ""
                        End If
                        str = str & DD.D33 & AddDelimiter()
                        str = str & DD.D34 & AddDelimiter()

                        ' After 2012, non-Delete rows carry TDSCODE, the remittance code, the Form
                        ' 15CA acknowledgement number and the country code. Here the remittance
                        ' code is looked up for every such row, not only for a set of codes.
                        If CDbl(AccYear) > 2012 Then
                            If drow.Item("TypeofChange") = "Delete" Then
                                DD.D35 = ""
                                DD.D36 = ""
                                DD.D37 = ""
                                DD.D38 = ""
                            Else
                                DD.D35 = Trim("" & drow.Item("TDSCODE"))
                                DD.D36 = getRemittanceCode(Trim("" & drow.Item("Remittancecode")))
                                DD.D37 = Trim("" & drow.Item("AckNoForm15CA"))
                                DD.D38 = getCountryCode("" & drow.Item("CountryCode"))
                            End If
                        Else
                            DD.D35 = ""
                            DD.D36 = ""
                            DD.D37 = ""
                            DD.D38 = ""

                        End If
                        str = str & DD.D35 & AddDelimiter()
                        str = str & DD.D36 & AddDelimiter()
                        str = str & DD.D37 & AddDelimiter()
                        str = str & DD.D38 & AddDelimiter()

                        ' From 2016 the address is built the same way as in the 2026 layout.
                        If CDbl(AccYear) >= 2016 Then
                            DeducteeAddress = ""
                            DeducteeAddress = Trim("" & drow.Item("NameOfPremises"))
                            DeducteeAddress = Trim(DeducteeAddress)
                            DeducteeAddress = DeducteeAddress & " " & Trim("" & drow.Item("RoadStreetLane"))
                            DeducteeAddress = Trim(DeducteeAddress)
                            DeducteeAddress = DeducteeAddress & " " & Trim("" & drow.Item("AreaLocality"))
                            DeducteeAddress = Trim(DeducteeAddress)
                            DeducteeAddress = DeducteeAddress & " " & Trim("" & drow.Item("TownDistrictCity"))
                            DeducteeAddress = Trim(DeducteeAddress)
                            DeducteeAddress = DeducteeAddress & " " & Trim("" & drow.Item("State"))
                            DeducteeAddress = Trim(DeducteeAddress)
                            If Val(drow.Item("pin")) = 0 Then
                                DeducteeAddress = DeducteeAddress & " "
                            Else
                                DeducteeAddress = DeducteeAddress & " " & Trim("" & drow.Item("pin"))
                            End If
                            DeducteeAddress = Trim(DeducteeAddress)

                            ' The year test repeats the enclosing one, so only the placeholder-PAN
                            ' check decides between the two branches.
                            If CDbl(AccYear) >= 2016 And (Trim(drow.Item("PermanentAccountNumber")) = "PANNOTAVBL" Or Trim(drow.Item("PermanentAccountNumber")) = "PANINVALID" Or Trim(drow.Item("PermanentAccountNumber")) = "PANAPPLIED") Then
                                DD.D39 = Trim(ReplaceSplChr(drow.Item("EmailId")) & "")
                                DD.D40 = Trim(ReplaceSplChr(drow.Item("ContactNo")) & "")
                                DD.D41 = ReplaceSplChr(DeducteeAddress)
                                DD.D42 = Trim("" & drow.Item("TIN_UID"))
                                ' D43 gets the cash withdrawal under the same rule in all three
                                ' branches of this layout.
                                If drow.Item("section") = "194N" Then
                                    If ("" & drow.Item("AmountCash_Withdrawal")) <> "" Then
                                        DD.D43 = FormatNumber(("" & drow.Item("AmountCash_Withdrawal")), 2, True, False, False)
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
                                ' From 2023 D49 carries TAXATION_115BAC, trimmed but not
                                ' upper-cased as the 2026 layout does.
                                If CDbl(AccYear) >= 2023 Then
                                    DD.D49 = Trim(("" & drow.Item("TAXATION_115BAC")))
                                Else
                                    DD.D49 = ""
                                End If
                                DD.D50 = ""
                                DD.D51 = ""
                                DD.D52 = ""
                                DD.D53 = ""
                                str = str & DD.D39 & AddDelimiter()
                                str = str & DD.D40 & AddDelimiter()
                                str = str & DD.D41 & AddDelimiter()
                                str = str & DD.D42 & AddDelimiter()
                                str = str & DD.D43 & AddDelimiter()
                                str = str & DD.D44 & AddDelimiter()
                                str = str & DD.D45 & AddDelimiter()
                                str = str & DD.D46 & AddDelimiter()
                                str = str & DD.D47 & AddDelimiter()
                                str = str & DD.D48 & AddDelimiter()
                                str = str & DD.D49 & AddDelimiter()
                                str = str & DD.D50 & AddDelimiter()
                                str = str & DD.D51 & AddDelimiter()
                                str = str & DD.D52 & AddDelimiter()
                                ' In this layout D45 to D53 each get a delimiter, so the line ends
                                ' with one after D53; xplaceHidetxt then processes the whole line
                                ' before the line break.
                                str = xplaceHidetxt(str & DD.D53 & AddDelimiter()) + Environment.NewLine
                            Else
                                ' Without a placeholder PAN the contact, address and TIN fields
                                ' stay empty while the field count stays the same.
                                DD.D39 = ""
                                DD.D40 = "" : DD.D41 = ""
                                DD.D42 = ""
                                DD.D42 = ""
                                If drow.Item("section") = "194N" Then
                                    If ("" & drow.Item("AmountCash_Withdrawal")) <> "" Then
                                        DD.D43 = FormatNumber(("" & drow.Item("AmountCash_Withdrawal")), 2, True, False, False)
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
                                If CDbl(AccYear) >= 2023 Then
                                    DD.D49 = Trim(("" & drow.Item("TAXATION_115BAC")))
                                Else
                                    DD.D49 = ""
                                End If
                                DD.D50 = ""
                                DD.D51 = ""
                                DD.D52 = ""
                                DD.D53 = ""
                                str = str & DD.D39 & AddDelimiter()
                                str = str & DD.D40 & AddDelimiter()
                                str = str & DD.D41 & AddDelimiter()
                                str = str & DD.D42 & AddDelimiter()
                                str = str & DD.D43 & AddDelimiter()
                                str = str & DD.D44 & AddDelimiter()
                                str = str & DD.D45 & AddDelimiter()
                                str = str & DD.D46 & AddDelimiter()
                                str = str & DD.D47 & AddDelimiter()
                                str = str & DD.D48 & AddDelimiter()
                                str = str & DD.D49 & AddDelimiter()
                                str = str & DD.D50 & AddDelimiter()
                                str = str & DD.D51 & AddDelimiter()
                                str = str & DD.D52 & AddDelimiter()
                                str = xplaceHidetxt(str & DD.D53 & AddDelimiter()) + Environment.NewLine
                            End If
                        Else
                            DD.D39 = ""
                            DD.D40 = "" : DD.D41 = ""
                            DD.D42 = ""
                            DD.D42 = ""
                            ' Before 2016 no address is built; the section cell is joined with an
                            ' empty string, so a DBNull section is compared as empty text.
                            If ("" & drow.Item("section")) = "194N" Then
                                If ("" & drow.Item("AmountCash_Withdrawal")) <> "" Then
                                    DD.D43 = FormatNumber(("" & drow.Item("AmountCash_Withdrawal")), 2, True, False, False)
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
                            If CDbl(AccYear) >= 2023 Then
                                DD.D49 = Trim(("" & drow.Item("TAXATION_115BAC")))
                            Else
                                DD.D49 = ""
                            End If
                            DD.D50 = ""
                            DD.D51 = ""
                            DD.D52 = ""
                            DD.D53 = ""
                            str = str & DD.D39 & AddDelimiter()
                            str = str & DD.D40 & AddDelimiter()
                            str = str & DD.D41 & AddDelimiter()
                            str = str & DD.D42 & AddDelimiter()
                            str = str & DD.D43 & AddDelimiter()
                            str = str & DD.D44 & AddDelimiter()
                            str = str & DD.D45 & AddDelimiter()
                            str = str & DD.D46 & AddDelimiter()
                            str = str & DD.D47 & AddDelimiter()
                            str = str & DD.D48 & AddDelimiter()
                            str = str & DD.D49 & AddDelimiter()
                            str = str & DD.D50 & AddDelimiter()
                            str = str & DD.D51 & AddDelimiter()
                            str = str & DD.D52 & AddDelimiter()
                            str = xplaceHidetxt(str & DD.D53 & AddDelimiter()) + Environment.NewLine
                        End If

                    End If

                    ' The flush test runs before the counter is incremented, so the first write
                    ' holds 50001 lines and each later one 50000. After 50000 rows the counter is
                    ' 50000; the 50001st row is appended and written, and the counter restarts at
                    ' 0 and then becomes 1.
                    sb.Append(str)
                    If dlcnt = 50000 Then
                        dlcnt = 0
                        sw_txt.Write(sb)
                        sb.Clear()
                    End If
                    dlcnt = dlcnt + 1
                End If
            Next

            ' Nil lines are added only when a zero-TDS row was found anywhere in the table, the
            ' year is after 2012 and this challan's record number equals the highest challan
            ' serial, so they follow the last challan's own lines.
            If (isChallanWithNil) And CDbl(AccYear) > 2012 And CHNNO = RecordNumber Then
                ' dlDeducteeNo and dlDeducteeCount are shared fields; the count is set to 1 only
                ' when dlDeducteeNo is 0 and is otherwise left as it is.
                If dlDeducteeNo = 0 Then
                    dlDeducteeCount = 1
                End If

                ' After any row the counter is at most 50000, so this test always passes and the
                ' buffered lines are written before the nil text is added behind them.
                If dlcnt <= 50000 Then
                    dlcnt = 0
                    sw_txt.Write(sb)
                    sb.Clear()
                End If
                ' The serial passed is the last one recorded by the older layout, or 0 under the
                ' 2026 layout.
                sb.Append(CreateNilDeducteeDetail27Q(ChallanNo, RecordNumber, AccYear, deducteeRecordno))
            End If
            ' The same test passes here, so whatever is still buffered, nil text included, is
            ' written out, and the buffer is empty when it is turned into the return value.
            If dlcnt <= 50000 Then
                dlcnt = 0
                If sb.Length > 0 Then
                    sw_txt.Write(sb)
                    sb.Clear()
                End If
            End If

            CreateDeducteeDetail27Q = sb.ToString()
        Catch ex As Exception
            FinishWaiting()
            ' iLineCount already includes the failing row once its number was taken, so the
            ' message points at that line; the name and PAN come from the row being processed, and
            ' no return value is assigned on this path.
            MsgBox("Error in Deductee Details - Line No:" & iLineCount & ", Deductee name: " & drow.Item("NameOfDeductee") & ", PAN No :  " & drow.Item("PermanentAccountNumber") & "  , Error Type : " & ex.Message)
        End Try
    End Function
End Class
