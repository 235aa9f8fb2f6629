' Turns the deductee rows of one challan into delimited text lines and writes them to the form's
' shared output writer. CreateDeducteeDetailC9 filters DT_DeducteeDetails by challan serial, fills
' the form-level DD record field by field for each row, joins the fields with AddDelimiter into
' one line, and collects the lines in a StringBuilder. The form-wide iLineCount numbers every line
' of the output, so calls must come in the order the lines are to appear. A failure in any row
' writes nothing for that challan.
Imports System.Data.OleDb
Imports DevExpress.Data
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils
Imports Newtonsoft.Json
Imports System.Text
Imports System.Web
Imports System.Net.Http
Imports System.Linq

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Form-level record reused for every row. After a return it still holds the last row's values,
    ''' and the Catch reads D5 from it.
    ''' </summary>
    Dim DD As mdlData.DeducteeDetail
    Dim isChallanWithNil As Boolean

    ''' <summary>
    ''' ChallanNo selects the rows, RecordNumber is copied into every line as field 4, and AccYear
    ''' decides which year-dependent fields are filled.
    ''' </summary>
    Private Function CreateDeducteeDetailC9(ByVal ChallanNo As Double, ByVal RecordNumber As Double, ByVal AccYear As String, ByVal TotalNoChallan As Double) As String
        Dim DeducteeDetailC9 As String = ""
        Dim sbbtach As New System.Text.StringBuilder
        Dim lineValue As String = ""
        Dim fso As Scripting.FileSystemObject
        fso = New Scripting.FileSystemObject

        ' Points the form-level sheet at the "Deductee Details" worksheet. It stays set after this
        ' method returns.
        sheet = workbook.Worksheets("Deductee Details")
        Dim cellRange As CellRange = sheet.GetDataRange()
        Dim DeducteeRecordNumber As Double
        Dim oCount As Double
        Dim count As Double
        Dim ii As Integer
        Dim DT As DataTable
        isChallanWithNil = False
        Try

            ' The query is deferred and runs during the For Each, so an error in the Where
            ' comparison also ends in the Catch. A challan with no matching rows writes nothing
            ' and leaves iLineCount unchanged.
            Dim filteredDataRows As IEnumerable(Of DataRow) =
           (From row In DT_DeducteeDetails
            Where row("ChallanSerialNo") = ChallanNo
            Select row)

            ' If any row throws, control jumps to the Catch before sw_txt.Write, so no line of
            ' this challan is written. iLineCount is then set back by the increments already made.
            For Each r As DataRow In filteredDataRows
                If r("ChallanSerialNo") = ChallanNo Then
                    lineValue = ""
                    oCount = oCount + 1
                    ' Example: iLineCount enters as 7 and the challan has 3 rows. The lines get D1
                    ' = 8, 9, 10 and D5 = 1, 2, 3, and iLineCount leaves as 10.
                    iLineCount = iLineCount + 1
                    DD.D1 = iLineCount
                    lineValue = lineValue & DD.D1 & AddDelimiter()
                    DD.D2 = "DD"
                    lineValue = lineValue & DD.D2 & AddDelimiter()
                    DD.D3 = CStr(CountBatchNumber)
                    lineValue = lineValue & DD.D3 & AddDelimiter()
                    DD.D4 = CStr(RecordNumber)
                    lineValue = lineValue & DD.D4 & AddDelimiter()
                    DD.D5 = CStr(oCount)
                    DeducteeRecordNumber = CInt(DD.D5)
                    lineValue = lineValue & DD.D5 & AddDelimiter()
                    DD.D6 = "O"
                    lineValue = lineValue & DD.D6 & AddDelimiter()
                    DD.D7 = ""

                    ' For the three placeholder PAN values, or whenever PanRefNo is non-blank,
                    ' PanRefNo goes through AddZero with width 9. Otherwise the field is empty.
                    If Trim(UCase(r("PermanentAccountNumber"))) = "PANNOTAVBL" Or Trim(UCase(r("PermanentAccountNumber"))) = "PANINVALID" Or Trim(UCase(r("PermanentAccountNumber"))) = "PANAPPLIED" Then
                        DD.D7 = AddZero(CStr(r("PanRefNo")), 9)
                    ElseIf Len(Trim(r("PanRefNo"))) > 0 Then
                        DD.D7 = AddZero(CStr(r("PanRefNo")), 9)
                    Else
                        DD.D7 = ""
                    End If
                    lineValue = lineValue & DD.D7 & AddDelimiter()
                    DD.D8 = CStr(r("DeducteeCode"))
                    lineValue = lineValue & DD.D8 & AddDelimiter()
                    ' Default Exempt Section
                    DD.D9 = ""
                    lineValue = lineValue & DD.D9 & AddDelimiter()

                    DD.D10 = UCase(r("PermanentAccountNumber"))
                    lineValue = lineValue & DD.D10 & AddDelimiter()

                    DD.D11 = ""
                    lineValue = lineValue & DD.D11 & AddDelimiter()

                    ' The same PanRefNo rule applies here with width 10, but only when
                    ' Val(AccYear) exceeds 2009. Val reads the leading digits, so "2013" gives
                    ' 2013.
                    If Val(AccYear) > 2009 Then
                        If Trim(UCase(r("PermanentAccountNumber"))) = "PANNOTAVBL" Or Trim(UCase(r("PermanentAccountNumber"))) = "PANINVALID" Or Trim(UCase(r("PermanentAccountNumber"))) = "PANAPPLIED" Then
                            DD.D12 = AddZero(CStr(r("PanRefNo")), 10)
                        ElseIf Len(Trim(r("PanRefNo"))) > 0 Then
                            DD.D12 = AddZero(CStr(r("PanRefNo")), 10)
                        Else
                            DD.D12 = ""
                        End If
                    Else
                        DD.D12 = ""
                    End If

                    lineValue = lineValue & DD.D12 & AddDelimiter()

                    DD.D13 = CStr(r("NameOfDeductee"))
                    lineValue = lineValue & DD.D13 & AddDelimiter()

                    ' Two decimals, a leading zero and no digit grouping, so Val("1234.5") becomes
                    ' "1234.50" rather than "1,234.50".
                    DD.D14 = FormatNumber(Val(r("TDS")), 2, TriState.True, TriState.False, TriState.False)
                    lineValue = lineValue & DD.D14 & AddDelimiter()

                    DD.D15 = FormatNumber(Val(r("Surcharge")), 2, TriState.True, TriState.False, TriState.False)
                    lineValue = lineValue & DD.D15 & AddDelimiter()

                    DD.D16 = FormatNumber(Val(r("EducationCess")), 2, TriState.True, TriState.False, TriState.False)
                    lineValue = lineValue & DD.D16 & AddDelimiter()

                    DD.D17 = FormatNumber(Val(r("TotalAmountOfTaxDeducted")), 2, TriState.True, TriState.False, TriState.False)
                    lineValue = lineValue & DD.D17 & AddDelimiter()

                    DD.D18 = ""
                    lineValue = lineValue & DD.D18 & AddDelimiter()

                    DD.D19 = FormatNumber(Val(r("TotalTaxDeposited")), 2, TriState.True, TriState.False, TriState.False)
                    lineValue = lineValue & DD.D19 & AddDelimiter()

                    DD.D20 = ""
                    lineValue = lineValue & DD.D20 & AddDelimiter()

                    DD.D21 = ""
                    lineValue = lineValue & DD.D21 & AddDelimiter()

                    ' Unlike the amounts above, this cell is formatted without Val, so its value
                    ' must convert to a number directly.
                    DD.D22 = FormatNumber(r("AmountofPaymentCredit"), 2, TriState.True, TriState.False, TriState.False)
                    lineValue = lineValue & DD.D22 & AddDelimiter()

                    DD.D23 = DateToText(CDate(r("DateOnWhichAmountPaid")))
                    lineValue = lineValue & DD.D23 & AddDelimiter()

                    ' D17 is already the formatted text, so "0.00" gives Val 0 and leaves the
                    ' deduction date empty.
                    If Val(DD.D17) > 0 Then
                        ' Concatenating with "" turns a null cell into "", and CDate("") raises.
                        DD.D24 = DateToText(CDate("" & r("DateOnWhicheTaxDeducted")))
                    Else
                        DD.D24 = ""
                    End If
                    lineValue = lineValue & DD.D24 & AddDelimiter()

                    If mdlregistrationcheck.NullCheckString(r("DateofDepositOfTax")) <> "" Then
                        DD.D25 = DateToText(CDate("" & r("DateofDepositOfTax")))
                    Else
                        DD.D25 = ""
                    End If
                    lineValue = lineValue & DD.D25 & AddDelimiter()

                    ' For form "24Q" the rate is empty. Otherwise it gets four decimals, so 10
                    ' becomes "10.0000".
                    If FormName = "24Q" Then
                        DD.D26 = ""
                    Else
                        DD.D26 = FormatNumber(r("RateAtWhichTaxDeducted"), 4, TriState.True, TriState.False, TriState.False)
                    End If
                    lineValue = lineValue & DD.D26 & AddDelimiter()

                    DD.D27 = ""
                    lineValue = lineValue & DD.D27 & AddDelimiter()
                    'Deducted 
                    If AccYear > 2012 Then
                        DD.D28 = ""
                    Else
                        DD.D28 = CStr(r("paidByCashCheque"))
                    End If
                    lineValue = lineValue & DD.D28 & AddDelimiter()

                    DD.D29 = ""
                    lineValue = lineValue & DD.D29 & AddDelimiter()

                    If AccYear > 2009 Then
                        DD.D30 = CStr(r("ReasonForNonDeduction"))
                    Else
                        ' For years up to 2009, a reason of "C" (after trimming and upper-casing)
                        ' is written as empty, and any other reason is kept as it is.
                        If Trim(UCase(r("ReasonForNonDeduction"))) = "C" Then
                            DD.D30 = ""
                        Else
                            DD.D30 = CStr(r("ReasonForNonDeduction"))
                        End If
                    End If

                    lineValue = lineValue & DD.D30 & AddDelimiter()


                    DD.D31 = ""
                    lineValue = lineValue & DD.D31 & AddDelimiter()

                    DD.D32 = ""
                    lineValue = lineValue & DD.D32 & AddDelimiter()

                    ' After 2012, a paidByCashCheque of "Y" gives "92A" and anything else gives
                    ' "92B", with the certificate number alongside. Earlier years leave both
                    ' fields empty.
                    If Val(AccYear) > 2012 Then
                        'Deducted 
                        If Trim(r("paidByCashCheque")) = "Y" Then
                            DD.D33 = Trim("92A")
                        Else
                            DD.D33 = Trim("92B")
                        End If
                        DD.D34 = CStr(r("CertificateNo"))
                    Else
                        DD.D33 = ""
                        DD.D34 = ""
                    End If
                    lineValue = lineValue & DD.D33 & AddDelimiter()
                    lineValue = lineValue & DD.D34 & AddDelimiter()
                    DD.D35 = ""
                    DD.D36 = ""
                    DD.D37 = ""
                    DD.D38 = ""
                    lineValue = lineValue & DD.D35 & AddDelimiter()
                    lineValue = lineValue & DD.D36 & AddDelimiter()
                    lineValue = lineValue & DD.D37 & AddDelimiter()
                    DD.D39 = ""

                    DD.D40 = ""
                    DD.D41 = ""
                    DD.D42 = ""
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
                    ' Column order comes from these appends, not from the assignments above. D38
                    ' is written after D37 even though it was set earlier.
                    lineValue = lineValue & DD.D38 & AddDelimiter()
                    lineValue = lineValue & DD.D39 & AddDelimiter()
                    lineValue = lineValue & DD.D40 & AddDelimiter()
                    lineValue = lineValue & DD.D41 & AddDelimiter()
                    lineValue = lineValue & DD.D42 & AddDelimiter()
                    lineValue = lineValue & DD.D43 & AddDelimiter()
                    lineValue = lineValue & DD.D44 & AddDelimiter()
                    lineValue = lineValue & DD.D45 & AddDelimiter()
                    lineValue = lineValue & DD.D46 & AddDelimiter()
                    lineValue = lineValue & DD.D47 & AddDelimiter()
                    lineValue = lineValue & DD.D48 & AddDelimiter()
                    lineValue = lineValue & DD.D49 & AddDelimiter()
                    lineValue = lineValue & DD.D50 & AddDelimiter()
                    lineValue = lineValue & DD.D51 & AddDelimiter()
                    lineValue = lineValue & DD.D52 & AddDelimiter()
                    ' xplaceHidetxt gets the whole line, including the delimiter after D53, and
                    ' the newline is added after that call. So every line has 53 fields, each
                    ' followed by a delimiter.
                    lineValue = xplaceHidetxt(lineValue & DD.D53 & AddDelimiter()) & System.Environment.NewLine
                    sbbtach.Append(lineValue)
                End If

            Next
            ' Lines are written only after every row has been built, so one bad row leaves no
            ' partial challan in the output.
            sw_txt.Write(sbbtach)
            sbbtach.Clear()
            ' The builder was cleared on the line above, so the lines reach the output only
            ' through sw_txt.
            DeducteeDetailC9 = sbbtach.ToString
        Catch ex As Exception
            ' D5 is set before the first cell lookup in the loop body, so the message normally
            ' shows the serial of the row being built when the error occurred.
            MsgBox(ii & "," & "Line No:" & iLineCount & ", Deductee Sr.no:" & DD.D5)
            iLineCount = iLineCount - oCount
        End Try
        Return DeducteeDetailC9
    End Function
End Class
