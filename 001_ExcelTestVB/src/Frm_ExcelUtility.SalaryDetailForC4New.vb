' Turns each row of the shared SalaryInf array whose TypeOfChange is "A" or "D" into one delimited
' "SD" text line and returns all such lines joined by newlines. The line is assembled from the
' form-level fields SD1 to SD79, which are overwritten for every row, and AccYear decides how many
' fields the line carries. After each SD line, set16Details and setDeductionDetailsNew append
' their own lines. The running line number passes through the ByRef iLineCount, is handed to those
' calls, and is read back from the shared salaryiLineCount, so record numbers stay sequential
' across both kinds of line.
Option Strict Off
Option Explicit On
Imports DevExpress.Spreadsheet
Imports VB = Microsoft.VisualBasic
Imports System.IO
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' iLineCount is both input and output: it holds the last line number written before the call
    ''' and the last one written after it, including child lines. BH3 is copied unchanged into the
    ''' third field of every SD line and is passed on to the child builders.
    ''' </summary>
    Private Function setSalaryDetailForC4New(ByRef iLineCount As Double, ByVal BH3 As String) As String
        'This function is used to set salary information

        Dim strTemp1 As New System.Text.StringBuilder
        Dim fsoEmp As Scripting.FileSystemObject
        Dim i As Double
        Dim DOJ As String
        fsoEmp = New Scripting.FileSystemObject
        DOJ = ""
        Dim strSD As String = ""

        Try
            ' Covers every index of SalaryInf. An array with no elements has UBound -1, so the
            ' loop never runs and an empty string is returned. Rows with any other TypeOfChange
            ' are skipped completely and use no line number.
            For i = 0 To UBound(SalaryInf)
                If SalaryInf(i).TypeOfChange = "D" Or SalaryInf(i).TypeOfChange = "A" Then
                    ' Each emitted SD line gets the next sequence number. For example, an incoming
                    ' count of 7 makes SD1 read "8" followed by the delimiter.
                    iLineCount = iLineCount + 1
                    SD1 = CStr(iLineCount) + AddDelimiter()
                    SD2 = "SD" + AddDelimiter()
                    SD3 = BH3 + AddDelimiter()
                    ' The loop index written here is only a starting value. Both branches below
                    ' replace it, because only "A" and "D" rows reach this point.
                    SD4 = i & AddDelimiter()
                    If SalaryInf(i).TypeOfChange = "A" Then
                        ' NewEmpSalaryRecordNo is a shared counter that persists between rows and
                        ' between calls. Each added employee gets the next number from it, while a
                        ' deleted employee keeps its existing EmpRecordNo.
                        NewEmpSalaryRecordNo = NewEmpSalaryRecordNo + 1
                        SD4 = NewEmpSalaryRecordNo & AddDelimiter()
                    ElseIf SalaryInf(i).TypeOfChange = "D" Then
                        SD4 = SalaryInf(i).EmpRecordNo + AddDelimiter()
                    End If

                    If SalaryInf(i).TypeOfChange = "D" Then
                        SD5 = "D" + AddDelimiter()
                    ElseIf SalaryInf(i).TypeOfChange = "A" Then
                        SD5 = "A" + AddDelimiter()
                    ElseIf SalaryInf(i).TypeOfChange = "M" Then
                        SD5 = "M" + AddDelimiter()
                    ElseIf SalaryInf(i).TypeOfChange = "PM" Then
                        SD5 = "" + AddDelimiter()
                    End If

                    ' Field 6 is always empty, but it is still followed by a delimiter so that
                    ' every later field keeps its column position.
                    SD6 = "" & AddDelimiter()


                    If SalaryInf(i).TypeOfChange = "A" Then
                        SD7 = SalaryInf(i).EmpPAN + AddDelimiter()
                    Else
                        SD7 = "" + AddDelimiter()
                    End If


                    ' The PAN reference is written only for an added employee whose trimmed,
                    ' upper-cased PAN is one of the three placeholder values and whose PANRef has
                    ' a positive numeric prefix. For example, a PANRef of "0" or "" gives an empty
                    ' field. Otherwise PANRef is upper-cased, trimmed and passed to
                    ' MdlMain.AddZero with 10.
                    If SalaryInf(i).TypeOfChange = "D" Then
                        SD8 = "" & AddDelimiter()
                    ElseIf SalaryInf(i).TypeOfChange = "A" Then
                        If UCase(Trim(SalaryInf(i).EmpPAN)) = "PANNOTAVBL" Or UCase(Trim(SalaryInf(i).EmpPAN)) = "PANAPPLIED" Or UCase(Trim(SalaryInf(i).EmpPAN)) = "PANINVALID" Then
                            If Val(Trim(SalaryInf(i).PANRef)) > 0 Then
                                SD8 = MdlMain.AddZero(UCase(Trim(SalaryInf(i).PANRef)) & "", 10) + AddDelimiter()
                            Else
                                SD8 = "" & AddDelimiter()
                            End If
                        Else
                            SD8 = "" & AddDelimiter()
                        End If
                    End If


                    If SalaryInf(i).TypeOfChange = "A" Then
                        ' ReplaceSplChr is applied to the free-text name before it goes into the
                        ' delimited line. The same call is used below for the landlord and lender
                        ' PANs and names.
                        SD9 = ReplaceSplChr(SalaryInf(i).EmpName) + AddDelimiter()
                    ElseIf SalaryInf(i).TypeOfChange = "D" Then
                        SD9 = "" & AddDelimiter()
                    End If


                    If SalaryInf(i).TypeOfChange = "A" Then
                        SD10 = SalaryInf(i).EmpCategory + AddDelimiter()
                    ElseIf SalaryInf(i).TypeOfChange = "D" Then
                        SD10 = "" & AddDelimiter()
                    End If

                    '-----------------------------

                    If SalaryInf(i).TypeOfChange = "A" Then

                        ' CDate parses the trimmed EmpFrom text, and the result is formatted as
                        ' day, month and four-digit year with no separators. For example, 5 April
                        ' 2021 becomes "05042021". A blank or unparseable value makes CDate throw,
                        ' which sends control to the Catch block. The xplace calls then remove any
                        ' "/", "\" or "-" from the result.
                        DOJ = CDate(Trim(SalaryInf(i).EmpFrom)).ToString("ddMMyyyy")
                        SD11 = xplace(xplace(xplace(DOJ, "/", ""), "\", ""), "-", "") & AddDelimiter()

                        DOJ = CDate(Trim(SalaryInf(i).EmpTo)).ToString("ddMMyyyy")
                        SD12 = xplace(xplace(xplace(DOJ, "/", ""), "\", ""), "-", "") & AddDelimiter()


                    ElseIf SalaryInf(i).TypeOfChange = "D" Then
                        SD11 = "" & AddDelimiter()
                        SD12 = "" & AddDelimiter()
                    End If
                    '-----------------------------

                    If SalaryInf(i).TypeOfChange = "A" Then
                        ' TotalSalary goes through Val first, so a blank or non-numeric
                        ' value is formatted as 0.00.
                        SD13 = FormatNumber(Val(SalaryInf(i).TotalSalary) & "", 2, TriState.True, TriState.False, TriState.False) + AddDelimiter()
                    ElseIf SalaryInf(i).TypeOfChange = "D" Then
                        SD13 = "" & AddDelimiter()
                    End If


                    ' Field 14 is always empty but still takes up a column.
                    SD14 = "" & AddDelimiter()

                    If SalaryInf(i).TypeOfChange = "A" Then
                        ' The value of field 15 comes from getNoDeduction16 for the same row
                        ' index, converted to text with CStr.
                        SD15 = CStr(getNoDeduction16(i)) + AddDelimiter()
                    ElseIf SalaryInf(i).TypeOfChange = "D" Then
                        SD15 = "" & AddDelimiter()
                    End If

                    If SalaryInf(i).TypeOfChange = "A" Then
                        SD16 = FormatNumber(Val(SalaryInf(i).Total16Deduction), 2, TriState.True, TriState.False, TriState.False) + AddDelimiter()
                    ElseIf SalaryInf(i).TypeOfChange = "D" Then
                        SD16 = "" & AddDelimiter()
                    End If


                    If SalaryInf(i).TypeOfChange = "A" Then
                        SD17 = FormatNumber(Val(SalaryInf(i).IncomeChargeableAmount), 2, TriState.True, TriState.False, TriState.False) + AddDelimiter()
                    ElseIf SalaryInf(i).TypeOfChange = "D" Then
                        SD17 = "" & AddDelimiter()
                    End If


                    If SalaryInf(i).TypeOfChange = "A" Then

                        ' An added employee who answers "YES" (trimmed, any case) for the new
                        ' taxation option, in an AccYear of 2020 or later, reports "0.00" here
                        ' whatever OtherIncomeandLossfromProperty holds. Every other case formats
                        ' that field's numeric value.
                        If SalaryInf(i).Whether_Opting_Taxtion.Trim.ToUpper = "YES" And AccYear >= 2020 Then
                            SD18 = "0.00" & AddDelimiter()
                        Else
                            SD18 = FormatNumber(Val(SalaryInf(i).OtherIncomeandLossfromProperty) & "", 2, TriState.True, TriState.False, TriState.False) + AddDelimiter()
                        End If

                    ElseIf SalaryInf(i).TypeOfChange = "D" Then
                        SD18 = "" & AddDelimiter()
                    End If

                    If SalaryInf(i).TypeOfChange = "A" Or SalaryInf(i).TypeOfChange = "D" Then
                        ' Gross total income is written for both change types. A deleted row
                        ' therefore still carries this amount, even though most of its other
                        ' amounts are left blank.
                        SD19 = FormatNumber(Val(SalaryInf(i).GrossTotalIncome) & "", 2, TriState.True, TriState.False, TriState.False) + AddDelimiter()
                    End If


                    If SalaryInf(i).TypeOfChange = "A" Then
                        SD20 = "" & AddDelimiter()
                    ElseIf SalaryInf(i).TypeOfChange = "D" Then
                        ' For a deleted employee, this field repeats GrossTotalIncome when AccYear
                        ' is above 2012 and uses PreviousGrossTotal otherwise. An added employee
                        ' always leaves it empty.
                        If AccYear > 2012 Then
                            SD20 = FormatNumber(Val(SalaryInf(i).GrossTotalIncome) & "", 2, TriState.True, TriState.False, TriState.False) + AddDelimiter()
                        Else
                            SD20 = FormatNumber(Val(SalaryInf(i).PreviousGrossTotal) & "", 2, TriState.True, TriState.False, TriState.False) + AddDelimiter()
                        End If
                    End If

                    If SalaryInf(i).TypeOfChange <> "A" Then
                        If SalaryInf(i).TypeOfChange = "D" Then SD21 = "" & AddDelimiter()
                    End If

                    If SalaryInf(i).TypeOfChange = "A" Then
                        ' Each amount passes through Val and then FormatNumber with two decimals,
                        ' a leading zero, no parentheses and no digit grouping. For example,
                        ' "1234.5" becomes "1234.50", and "12,000" becomes "12.00" because Val
                        ' stops reading at the comma.
                        SD22 = FormatNumber(Val(SalaryInf(i).TotalDeduction_chapterVIA) & "", 2, TriState.True, TriState.False, TriState.False) + AddDelimiter()
                        SD23 = FormatNumber(Val(SalaryInf(i).TotalTaxableIncome) & "", 2, TriState.True, TriState.False, TriState.False) + AddDelimiter()
                        SD24 = FormatNumber(Val(SalaryInf(i).IncomeTax) & "", 2, TriState.True, TriState.False, TriState.False) + AddDelimiter()
                        SD25 = FormatNumber(Val(SalaryInf(i).Surcharge) & "", 2, TriState.True, TriState.False, TriState.False) + AddDelimiter()
                        SD26 = FormatNumber(Val(SalaryInf(i).Cess) & "", 2, TriState.True, TriState.False, TriState.False) + AddDelimiter()
                        SD27 = FormatNumber(Val(SalaryInf(i).Reliefus89) & "", 2, TriState.True, TriState.False, TriState.False) + AddDelimiter()
                        SD28 = FormatNumber(Val(SalaryInf(i).NetIncomeTax) & "", 2, TriState.True, TriState.False, TriState.False) + AddDelimiter()
                        ' AccYear above 2012 takes the whole-year tax deducted, and earlier years
                        ' take the tax deposited figure instead.
                        If AccYear > 2012 Then
                            SD29 = FormatNumber(Val(SalaryInf(i).TotalTaxDeducted_WholeYear) & "", 2, TriState.True, TriState.False, TriState.False) + AddDelimiter()
                        Else
                            SD29 = FormatNumber(Val(SalaryInf(i).TotalTaxDeposited) & "", 2, TriState.True, TriState.False, TriState.False) + AddDelimiter()
                        End If
                        SD30 = FormatNumber(Val(SalaryInf(i).Shortfall) & "", 2, TriState.True, TriState.False, TriState.False) + AddDelimiter()
                        ' Three deductible amounts are added before formatting. For example,
                        ' 150000, an empty value and 50000 give "200000.00".
                        SD31 = FormatNumber(Val(SalaryInf(i).Deductible80C) + Val(SalaryInf(i).Deductible80CCC) + Val(SalaryInf(i).Deductible80CCD_1) & "", 2, TriState.True, TriState.False, TriState.False) + AddDelimiter()

                    ElseIf SalaryInf(i).TypeOfChange = "D" Then
                        SD22 = "" & AddDelimiter()
                        SD23 = "" & AddDelimiter()
                        SD24 = "" & AddDelimiter()
                        SD25 = "" & AddDelimiter()
                        SD26 = "" & AddDelimiter()
                        SD27 = "" & AddDelimiter()
                        SD28 = "" & AddDelimiter()
                        SD29 = "" & AddDelimiter()
                        SD30 = "" & AddDelimiter()
                        SD31 = "" & AddDelimiter()
                    End If

                    SD32 = "" & AddDelimiter() 'Chapter XII-G If opted for New Tax regime u/s 115BAC
                    SD33 = "" & AddDelimiter() 'Whether opts for new tax regime u/s 115BAC(Yes/No)

                    ' Everything from here down to the first SD line's Append applies only to
                    ' AccYear above 2012. Older years go to the Else branch further down, which
                    ' builds a shorter line.
                    If AccYear > 2012 Then
                        If SalaryInf(i).TypeOfChange = "A" Then

                            ' Fills this field with the sum of the three salary components,
                            ' formatted to two decimals. For example, 500000 + 20000 + 0 gives
                            ' "520000.00".
                            SD34 = FormatNumber(Val(SalaryInf(i).GrossSalary_undersection_171) + Val(SalaryInf(i).Valueofperquisites_Us_172) + Val(SalaryInf(i).Profitsinlieuofsalary_US_173_asForm12BA) & "", 2, TriState.True, TriState.False, TriState.False) + AddDelimiter()
                            SD35 = FormatNumber(Val(SalaryInf(i).ReportedTaxableAmount) & "", 2, TriState.True, TriState.False, TriState.False) + AddDelimiter()
                            SD36 = FormatNumber(Val(SalaryInf(i).TotalTaxDeducted) & "", 2, TriState.True, TriState.False, TriState.False) + AddDelimiter()
                            SD37 = FormatNumber(Val(SalaryInf(i).ReportedAmountofTDS) & "", 2, TriState.True, TriState.False, TriState.False) + AddDelimiter()
                            ' The higher-rate flag is copied as text without Val or FormatNumber,
                            ' so whatever the field holds appears as it is.
                            SD38 = SalaryInf(i).TaxDeductedatHigherRate + AddDelimiter()

                        ElseIf SalaryInf(i).TypeOfChange = "D" Then
                            SD34 = "" & AddDelimiter()
                            SD35 = "" & AddDelimiter()
                            SD36 = "" & AddDelimiter()
                            SD37 = "" & AddDelimiter()
                            SD38 = "" & AddDelimiter()
                        End If


                        ' The landlord, lender and trustee-contribution fields are filled only
                        ' when AccYear is above 2015. For years 2013 to 2015 they are written as
                        ' empty columns. In those years field 59 is "N" for an added employee and
                        ' empty for a deleted one.
                        If AccYear > 2015 Then
                            If SalaryInf(i).TypeOfChange = "A" Then

                                SD39 = SalaryInf(i).Whether_RentPayment_Exceeds_1Lakh + AddDelimiter()
                                ' Only an exact "N" (after Trim, and case-sensitive) forces the
                                ' landlord count to "0". Any other answer uses the numeric value
                                ' of PANCount_Landlord, so a blank count also gives "0".
                                If Trim(SalaryInf(i).Whether_RentPayment_Exceeds_1Lakh) = "N" Then
                                    SD40 = "0" + AddDelimiter()
                                Else
                                    SD40 = CStr(Val(SalaryInf(i).PANCount_Landlord)) + AddDelimiter()
                                End If

                                SD41 = ReplaceSplChr(SalaryInf(i).PAN_Landlord1) + AddDelimiter()
                                SD42 = ReplaceSplChr(SalaryInf(i).Name_Landlord1) + AddDelimiter()
                                SD43 = ReplaceSplChr(SalaryInf(i).PAN_Landlord2) + AddDelimiter()
                                SD44 = ReplaceSplChr(SalaryInf(i).Name_Landlord2) + AddDelimiter()
                                SD45 = ReplaceSplChr(SalaryInf(i).PAN_Landlord3) + AddDelimiter()
                                SD46 = ReplaceSplChr(SalaryInf(i).Name_Landlord3) + AddDelimiter()
                                SD47 = ReplaceSplChr(SalaryInf(i).PAN_Landlord4) + AddDelimiter()
                                SD48 = ReplaceSplChr(SalaryInf(i).Name_Landlord4) + AddDelimiter()


                                SD49 = ReplaceSplChr(SalaryInf(i).Whether_Interestpaid_to_Lender) + AddDelimiter()
                                ' This follows the same rule as the landlord count. An exact "N"
                                ' gives "0", and anything else takes Val of PANCount_Lender.
                                If Trim(SalaryInf(i).Whether_Interestpaid_to_Lender) = "N" Then
                                    SD50 = "0" + AddDelimiter()
                                Else
                                    SD50 = CStr(Val(SalaryInf(i).PANCount_Lender)) + AddDelimiter()
                                End If
                                SD51 = ReplaceSplChr(SalaryInf(i).PAN_Lender1) + AddDelimiter()
                                SD52 = ReplaceSplChr(SalaryInf(i).Name_Lender1) + AddDelimiter()
                                SD53 = ReplaceSplChr(SalaryInf(i).PAN_Lender2) + AddDelimiter()
                                SD54 = ReplaceSplChr(SalaryInf(i).Name_Lender2) + AddDelimiter()
                                SD55 = ReplaceSplChr(SalaryInf(i).PAN_Lender3) + AddDelimiter()
                                SD56 = ReplaceSplChr(SalaryInf(i).Name_Lender3) + AddDelimiter()
                                SD57 = ReplaceSplChr(SalaryInf(i).PAN_Lender4) + AddDelimiter()
                                SD58 = ReplaceSplChr(SalaryInf(i).Name_Lender4) + AddDelimiter()

                                SD59 = SalaryInf(i).Whether_contributions_paid_by_trustees + AddDelimiter()

                            ElseIf SalaryInf(i).TypeOfChange = "D" Then
                                SD39 = "" & AddDelimiter()
                                SD40 = "" & AddDelimiter()
                                SD41 = "" & AddDelimiter()
                                SD42 = "" & AddDelimiter()
                                SD43 = "" & AddDelimiter()
                                SD44 = "" & AddDelimiter()
                                SD45 = "" & AddDelimiter()
                                SD46 = "" & AddDelimiter()
                                SD47 = "" & AddDelimiter()
                                SD48 = "" & AddDelimiter()
                                SD49 = "" & AddDelimiter()
                                SD50 = "" & AddDelimiter()
                                SD51 = "" & AddDelimiter()
                                SD52 = "" & AddDelimiter()
                                SD53 = "" & AddDelimiter()
                                SD54 = "" & AddDelimiter()
                                SD55 = "" & AddDelimiter()
                                SD56 = "" & AddDelimiter()
                                SD57 = "" & AddDelimiter()
                                SD58 = "" & AddDelimiter()
                                SD59 = "" & AddDelimiter()
                            End If
                        Else
                            SD39 = "" & AddDelimiter()
                            SD40 = "" & AddDelimiter()
                            SD41 = "" & AddDelimiter()
                            SD42 = "" & AddDelimiter()
                            SD43 = "" & AddDelimiter()
                            SD44 = "" & AddDelimiter()
                            SD45 = "" & AddDelimiter()
                            SD46 = "" & AddDelimiter()
                            SD47 = "" & AddDelimiter()
                            SD48 = "" & AddDelimiter()
                            SD49 = "" & AddDelimiter()
                            SD50 = "" & AddDelimiter()
                            SD51 = "" & AddDelimiter()
                            SD52 = "" & AddDelimiter()
                            SD53 = "" & AddDelimiter()
                            SD54 = "" & AddDelimiter()
                            SD55 = "" & AddDelimiter()
                            SD56 = "" & AddDelimiter()
                            SD57 = "" & AddDelimiter()
                            SD58 = "" & AddDelimiter()
                            If AccYear > 2012 Then
                                If SalaryInf(i).TypeOfChange = "A" Then
                                    SD59 = "N" + AddDelimiter()
                                Else
                                    SD59 = "" & AddDelimiter()
                                End If
                            Else
                                SD59 = "" & AddDelimiter()
                            End If
                        End If
                        ' VB.Left reads the first character of SD59 as it now stands, including
                        ' its delimiter. The superannuation fund fields 60 to 66 are filled only
                        ' when that character is "Y" in any case and the row is an added employee.
                        ' Every other combination writes seven empty columns.
                        If AccYear >= 2013 Then
                            If UCase(VB.Left(SD59, 1)) = "Y" Then 'For Recieval of Funds from Retirement Benefit Funds specified u/s 192A
                                If SalaryInf(i).TypeOfChange = "A" Then

                                    SD60 = SalaryInf(i).Name_superannuationfund + AddDelimiter()

                                    ' The contribution period dates go through the same CDate and
                                    ' ddMMyyyy conversion as the join and leave dates. A blank or
                                    ' invalid date here also ends the whole call in the Catch
                                    ' block.
                                    strSD = CDate(Trim(SalaryInf(i).Datefrom_Contributions)).ToString("ddMMyyyy")
                                    SD61 = xplace(xplace(xplace(strSD, "/", ""), "\", ""), "-", "") & AddDelimiter()

                                    strSD = CDate(Trim(SalaryInf(i).Dateto_Contributions)).ToString("ddMMyyyy")
                                    SD62 = xplace(xplace(xplace(strSD, "/", ""), "\", ""), "-", "") & AddDelimiter()


                                    SD63 = FormatNumber(Val(SalaryInf(i).AmountPaid_Contributions) & "", 2, TriState.True, TriState.False, TriState.False) + AddDelimiter()
                                    ' The rate of deduction is the only amount formatted to four
                                    ' decimals. For example, "10" becomes "10.0000".
                                    SD64 = FormatNumber(Val(SalaryInf(i).RateofDeduction) & "", 4, TriState.True, TriState.False, TriState.False) + AddDelimiter()
                                    SD65 = FormatNumber(Val(SalaryInf(i).Taxdeducted_superannuationfund) & "", 2, TriState.True, TriState.False, TriState.False) + AddDelimiter()
                                    SD66 = FormatNumber(Val(SalaryInf(i).GrossTotalIncome_superannuationfund) & "", 2, TriState.True, TriState.False, TriState.False) + AddDelimiter()


                                Else
                                    SD60 = "" & AddDelimiter()
                                    SD61 = "" & AddDelimiter()
                                    SD62 = "" & AddDelimiter()
                                    SD63 = "" & AddDelimiter()
                                    SD64 = "" & AddDelimiter()
                                    SD65 = "" & AddDelimiter()
                                    SD66 = "" & AddDelimiter()
                                End If
                            Else
                                SD60 = "" & AddDelimiter()
                                SD61 = "" & AddDelimiter()
                                SD62 = "" & AddDelimiter()
                                SD63 = "" & AddDelimiter()
                                SD64 = "" & AddDelimiter()
                                SD65 = "" & AddDelimiter()
                                SD66 = "" & AddDelimiter()
                            End If
                        Else
                            SD60 = "" & AddDelimiter()
                            SD61 = "" & AddDelimiter()
                            SD62 = "" & AddDelimiter()
                            SD63 = "" & AddDelimiter()
                            SD64 = "" & AddDelimiter()
                            SD65 = "" & AddDelimiter()
                            SD66 = "" & AddDelimiter()
                            SD67 = ""
                        End If

                        ' Fields 67 to 79 give a breakdown of salary and exemptions for an added
                        ' employee. A deleted employee gets thirteen empty columns.
                        If SalaryInf(i).TypeOfChange = "A" Then
                            SD67 = FormatNumber(Val(SalaryInf(i).GrossSalary_undersection_171) & "", 2, TriState.True, TriState.False, TriState.False) + AddDelimiter()
                            SD68 = FormatNumber(Val(SalaryInf(i).Valueofperquisites_Us_172) & "", 2, TriState.True, TriState.False, TriState.False) + AddDelimiter()
                            SD69 = FormatNumber(Val(SalaryInf(i).Profitsinlieuofsalary_US_173_asForm12BA) & "", 2, TriState.True, TriState.False, TriState.False) + AddDelimiter()

                            ' When an added employee opts "YES" in an AccYear of 2020 or later,
                            ' the travel concession and house rent allowance columns are left
                            ' empty instead of being formatted.
                            If SalaryInf(i).Whether_Opting_Taxtion.Trim.ToUpper = "YES" And AccYear >= 2020 Then
                                SD70 = "" & AddDelimiter()
                            Else
                                SD70 = FormatNumber(Val(SalaryInf(i).TravelConcession_us_105) & "", 2, TriState.True, TriState.False, TriState.False) + AddDelimiter()
                            End If

                            SD71 = FormatNumber(Val(SalaryInf(i).Deathcumretirementgratuity_us_1010) & "", 2, TriState.True, TriState.False, TriState.False) + AddDelimiter()
                            SD72 = FormatNumber(Val(SalaryInf(i).CommutedPension_us_1010A) & "", 2, TriState.True, TriState.False, TriState.False) + AddDelimiter()
                            SD73 = FormatNumber(Val(SalaryInf(i).Leavesalaryencashment_us_1010AA) & "", 2, TriState.True, TriState.False, TriState.False) + AddDelimiter()

                            If SalaryInf(i).Whether_Opting_Taxtion.Trim.ToUpper = "YES" And AccYear >= 2020 Then
                                SD74 = "" & AddDelimiter()
                            Else
                                SD74 = FormatNumber(Val(SalaryInf(i).HouseRentallowance_us_1013A) & "", 2, TriState.True, TriState.False, TriState.False) + AddDelimiter()
                            End If

                            SD75 = FormatNumber(Val(SalaryInf(i).OtherExemption_us_10) & "", 2, TriState.True, TriState.False, TriState.False) + AddDelimiter()
                            SD76 = FormatNumber(Val(SalaryInf(i).TotalExemption_us_10) & "", 2, TriState.True, TriState.False, TriState.False) + AddDelimiter()
                            SD77 = FormatNumber(Val(SalaryInf(i).Income_from_othersources) & "", 2, TriState.True, TriState.False, TriState.False) + AddDelimiter()
                            SD78 = FormatNumber(Val(SalaryInf(i).Rebateus87A) & "", 2, TriState.True, TriState.False, TriState.False) + AddDelimiter()
                            SD79 = ""

                            ' Field 79 records the regime choice as "Y" or "N" only from AccYear
                            ' 2020 onward. Before 2020, or for any answer other than YES or NO,
                            ' the field is empty.
                            If SalaryInf(i).Whether_Opting_Taxtion.Trim.ToUpper = "YES" And AccYear >= 2020 Then
                                SD79 = "Y" + AddDelimiter()

                            ElseIf SalaryInf(i).Whether_Opting_Taxtion.Trim.ToUpper = "NO" And AccYear >= 2020 Then
                                SD79 = "N" + AddDelimiter()
                            Else
                                SD79 = "" & AddDelimiter()
                            End If

                        ElseIf SalaryInf(i).TypeOfChange = "D" Then
                            SD67 = "" & AddDelimiter()
                            SD68 = "" & AddDelimiter()
                            SD69 = "" & AddDelimiter()
                            SD70 = "" & AddDelimiter()
                            SD71 = "" & AddDelimiter()
                            SD72 = "" & AddDelimiter()
                            SD73 = "" & AddDelimiter()
                            SD74 = "" & AddDelimiter()
                            SD75 = "" & AddDelimiter()
                            SD76 = "" & AddDelimiter()
                            SD77 = "" & AddDelimiter()
                            SD78 = "" & AddDelimiter()
                            SD79 = "" & AddDelimiter()
                        End If

                        '------------set formate and 26Q file
                        strTemp1.Append(xplace(xplace(SD1 + SD2 + SD3 + SD4 + SD5 + SD6 + SD7 + SD8 + SD9 + SD10 + SD11 + SD12 + SD13 + SD14 + SD15 + SD16 + SD17 + SD18 + SD19 + SD20 + SD21 + SD22 + SD23 + SD24 + SD25 + SD26 + SD27 + SD28 + SD29 + SD30 + SD31 + SD32 + SD33 + SD34 + SD35 + SD36 + SD37 + SD38 + SD39 + SD40 + SD41 + SD42 + SD43 + SD44 + SD45 + SD46 + SD47 + SD48 + SD49 + SD50 + SD51 + SD52 + SD53 + SD54 + SD55 + SD56 + SD57 + SD58 + SD59 + SD60 + SD61 + SD62 + SD63 + SD64 + SD65 + SD66 + SD67 + SD68 + SD69 + SD70 + SD71 + SD72 + SD73 + SD74 + SD75 + SD76 + SD77 + SD78 + SD79, vbTab, ""), vbCr, "") & Environment.NewLine)

                        ' The SD line has been appended with tabs and carriage returns removed and
                        ' a newline added. When AccYear is above 2012, only added employees get
                        ' child detail lines. Each builder receives the current count and the
                        ' record-number field SD4. The count is then reloaded from
                        ' salaryiLineCount, so whatever that shared value holds after each call
                        ' becomes the base for the next line number.
                        If SalaryInf(i).TypeOfChange = "A" Then
                            strTemp1.Append(set16Details(iLineCount, BH3, SD4, MdlMain.savewhere, i))
                            iLineCount = salaryiLineCount

                            strTemp1.Append(setDeductionDetailsNew(iLineCount, BH3, SD4, MdlMain.savewhere, i))
                            iLineCount = salaryiLineCount
                        End If
                    Else
                        ' This branch handles AccYear of 2012 or earlier. It resets fields 31 to
                        ' 67, so values left over from an earlier row do not leak into this
                        ' shorter layout.
                        SD31 = "" & AddDelimiter()
                        SD32 = "" & AddDelimiter()
                        SD33 = "" & AddDelimiter()
                        SD34 = "" & AddDelimiter()
                        SD35 = "" & AddDelimiter()
                        SD36 = "" & AddDelimiter()
                        SD37 = "" & AddDelimiter()
                        SD38 = "" & AddDelimiter()
                        SD39 = "" & AddDelimiter()
                        SD40 = "" & AddDelimiter()
                        SD41 = "" & AddDelimiter()
                        SD42 = "" & AddDelimiter()
                        SD43 = "" & AddDelimiter()
                        SD44 = "" & AddDelimiter()
                        SD45 = "" & AddDelimiter()
                        SD46 = "" & AddDelimiter()
                        SD47 = "" & AddDelimiter()
                        SD48 = "" & AddDelimiter()
                        SD49 = "" & AddDelimiter()
                        SD50 = "" & AddDelimiter()
                        SD51 = "" & AddDelimiter()
                        SD52 = "" & AddDelimiter()
                        SD53 = "" & AddDelimiter()
                        SD54 = "" & AddDelimiter()
                        SD55 = "" & AddDelimiter()
                        SD56 = "" & AddDelimiter()
                        SD57 = "" & AddDelimiter()
                        SD58 = "" & AddDelimiter()
                        SD59 = "" & AddDelimiter()
                        ' Field 60 is "N" only when AccYear is above 2013. Since this branch runs
                        ' only for AccYear of 2012 or earlier, field 60 is empty here.
                        If AccYear > 2013 Then
                            SD60 = "N" + AddDelimiter()
                        Else
                            SD60 = "" & AddDelimiter()
                        End If
                        SD61 = "" & AddDelimiter()
                        SD62 = "" & AddDelimiter()
                        SD63 = "" & AddDelimiter()
                        SD64 = "" & AddDelimiter()
                        SD65 = "" & AddDelimiter()
                        SD66 = "" & AddDelimiter()
                        SD67 = ""

                        ' The older layout stops at SD67, which is set to an empty string with no
                        ' delimiter, so the line has no trailing separator.
                        strTemp1.Append(xplace(xplace(SD1 + SD2 + SD3 + SD4 + SD5 + SD6 + SD7 + SD8 + SD9 + SD10 + SD11 + SD12 + SD13 + SD14 + SD15 + SD16 + SD17 + SD18 + SD19 + SD20 + SD21 + SD22 + SD23 + SD24 + SD25 + SD26 + SD27 + SD28 + SD29 + SD30 + SD31 + SD32 + SD33 + SD34 + SD35 + SD36 + SD37 + SD38 + SD39 + SD40 + SD41 + SD42 + SD43 + SD44 + SD45 + SD46 + SD47 + SD48 + SD49 + SD50 + SD51 + SD52 + SD53 + SD54 + SD55 + SD56 + SD57 + SD58 + SD59 + SD60 + SD61 + SD62 + SD63 + SD64 + SD65 + SD66 + SD67, vbTab, ""), vbCr, "") & Environment.NewLine)

                        ' In the older layout, child detail lines are appended for deleted rows as
                        ' well as added ones. After each call the count is reloaded from
                        ' salaryiLineCount, just as in the newer layout.
                        strTemp1.Append(set16Details(iLineCount, BH3, SD4, MdlMain.savewhere, i))
                        iLineCount = salaryiLineCount

                        strTemp1.Append(setDeductionDetailsNew(iLineCount, BH3, SD4, MdlMain.savewhere, i))
                        iLineCount = salaryiLineCount
                    End If

                    ' boolCreated acts as a one-way flag. Once any processed row has a non-empty
                    ' TypeOfChange it is set to True, and it is never cleared here. Because only
                    ' "A" and "D" rows reach this point, the first emitted row always sets it.
                    If boolCreated = False Then
                        If SalaryInf(i).TypeOfChange <> "" Then
                            boolCreated = True
                        Else
                            boolCreated = False
                        End If
                    End If
                End If
            Next i

            ' This is reached only if every row was processed. The result is all SD lines and
            ' child lines in array order, each ending in a newline.
            setSalaryDetailForC4New = strTemp1.ToString
        Catch ex As Exception
            ' On any exception, the line count reached so far and the error message are shown in
            ' message boxes. The function result is never assigned, so the caller receives
            ' Nothing. Increments already made to the ByRef iLineCount and to NewEmpSalaryRecordNo
            ' stay in place.
            MsgBox(iLineCount)
            MsgBox(ex.Message.ToString)
        End Try

    End Function

End Class
