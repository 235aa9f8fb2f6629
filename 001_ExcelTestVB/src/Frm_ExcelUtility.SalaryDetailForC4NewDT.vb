Imports System.Text

Partial Public Class Frm_ExcelUtility
    Inherits Form


    ''' <summary>
    ''' Builds the SD lines of the correction statement for employees added ("A") or deleted ("D")
    ''' and returns them joined. Each line is a delimited list of fields from SD1 onward, and
    ''' AccYear decides which fields it has. Up to 2012 the line stops after field 66. From 2013 it
    ''' runs to field 79 plus eight more. Deleted rows keep every column but leave most of them
    ''' empty. The SD field variables belong to the form and are overwritten for each row.
    ''' </summary>
    Private Function setSalaryDetailForC4New_DT(ByRef iLineCount As Double, ByVal BH3 As String) As String

        ' strBuilder collects every SD line and every line returned by the two child section
        ' methods, in the order the rows are read. Its text becomes the function result only when
        ' the loop finishes without an exception.
        Dim strBuilder As New StringBuilder
        Dim fs As New Scripting.FileSystemObject
        ' strDate and strContributionDate hold the ddMMyyyy text of the date converted just
        ' before. Each is reused for several fields, so every value is written into its SD field
        ' straight after it is set.
        Dim strDate As String = ""
        Dim strContributionDate As String = ""
        ' dtDate receives each date column through implicit conversion from text, which follows
        ' the current culture's date order. A blank or unreadable date raises, and the Catch then
        ' ends the whole method, not just that row.
        Dim dtDate As Date
        Dim dblTotal As Double
        ' These eight trailing fields appear only in the 2013-and-later layout. Unlike SD1 to SD79
        ' they are locals, so they start as Nothing on each call and are assigned for every row
        ' before that layout's line is assembled.
        Dim SD80E, SD80CCDDot2, SD80_Other_Ded_sec80E, SD80_Total_Ded_sec80C_DDot2,
            SD80_Total_Ded_sec80C_CCC_CCD1, SD80_Total_Ded_sec80C_CCC, SD80_Total_Ded_sec80C_CCD1,
            SD80_Total_Ded_sec80C_CCC_CCD1B As String
        ' The Try covers the query and the whole loop. A conversion failure on any row stops that
        ' row and every later one, and nothing is returned for the rows already built.
        Try
            ' Only rows whose TypeofChange is exactly "A" or "D" are read. This comparison does
            ' not upper-case, so rows marked "a" or "d", and rows with a null change type, are
            ' never written. Every later branch therefore sees only A or D.
            Dim rsDTTBL_Grd_Salary_Q4 = From P In DT_SalaryDetails
                               Where P.Field(Of String)("TypeofChange") = "A" Or P.Field(Of String)("TypeofChange") = "D"
                               Select P
            ' Rows are visited in the order DT_SalaryDetails holds them. Added employees therefore
            ' receive their record numbers, and every row its line number, in that order.
            For Each rsSalary In rsDTTBL_Grd_Salary_Q4
                If rsSalary("TypeofChange").ToString.ToUpper = "D" Or rsSalary("TypeofChange").ToString.ToUpper = "A" Then
                    ' iLineCount is the caller's running line number, passed ByRef. Each salary
                    ' line takes the next number. After the child sections it is reset from
                    ' salaryiLineCount, so numbering continues after their lines.
                    iLineCount = iLineCount + 1
                    If iLineCount = 275 Then
                        iLineCount = iLineCount
                    End If
                    ' BH3 is copied unchanged into field 3 of every line.
                    SD1 = iLineCount & AddDelimiter()
                    ' Field 2 is always the literal record type SD, whatever the change type or
                    ' year.
                    SD2 = "SD" & AddDelimiter()
                    SD3 = BH3 + AddDelimiter()

                    SD4 = dblTotal & AddDelimiter()
                    If rsSalary("TypeofChange").ToString.ToUpper = "A" Then
                        ' NewEmpSalaryRecordNo is not reset in this method, so added employees
                        ' keep counting on from the value it already holds, e.g. 3 before the call
                        ' gives 4, 5 and 6 to three added rows.
                        NewEmpSalaryRecordNo = NewEmpSalaryRecordNo + 1
                        SD4 = NewEmpSalaryRecordNo & AddDelimiter()
                    ElseIf rsSalary("TypeofChange").ToString.ToUpper = "D" Then
                        ' Val returns 0 for a blank or non-numeric record number, so such a
                        ' deleted row is written as record 1.
                        If Val(rsSalary("EmpRecordNo")) = 0 Then
                            SD4 = "1" & AddDelimiter()
                        Else
                            ' EmpRecordNo is written as stored, without trimming or padding, e.g.
                            ' "7" stays "7". Only a value that Val reads as 0, such as blank or
                            ' text starting with a letter, is replaced by "1".
                            SD4 = rsSalary("EmpRecordNo") & AddDelimiter()
                        End If
                    End If

                    If rsSalary("TypeofChange").ToString.ToUpper = "D" Then
                        ' Field 5 repeats the change type in upper case, so it always reads A or D
                        ' for the rows that get this far.
                        SD5 = "D" & AddDelimiter()
                    ElseIf rsSalary("TypeofChange").ToString.ToUpper = "A" Then
                        SD5 = "A" & AddDelimiter()
                    ElseIf rsSalary("TypeofChange").ToString.ToUpper = "M" Then
                        SD5 = "M" & AddDelimiter()
                    ElseIf rsSalary("TypeofChange").ToString.ToUpper = "PM" Then
                        SD5 = "" & AddDelimiter()
                    End If

                    ' Field 6 is empty on every line, for both change types and all years.
                    SD6 = "" & AddDelimiter()
                    If rsSalary("TypeofChange").ToString.ToUpper = "A" Then
                        ' PAN, name, category, dates and amounts are written only for added rows.
                        ' Deleted rows keep these columns empty so field positions stay the same.
                        SD7 = "" & rsSalary("EmpPAN") & AddDelimiter()
                    Else
                        SD7 = "" & AddDelimiter()
                    End If
                    If rsSalary("TypeofChange").ToString.ToUpper = "D" Then
                        SD8 = "" & AddDelimiter()
                    ElseIf rsSalary("TypeofChange").ToString.ToUpper = "A" Then
                        ' A PAN reference is written only when the PAN field holds one of these
                        ' three placeholder words and PANRef reads as a number above zero. Any
                        ' other PAN leaves this field blank.
                        If UCase(Trim("" & rsSalary("EmpPAN"))) = "PANNOTAVBL" Or UCase(Trim("" & rsSalary("EmpPAN"))) = "PANAPPLIED" Or UCase(Trim("" & rsSalary("EmpPAN"))) = "PANINVALID" Then
                            ' Val reads the reference from its leading digits. For example,
                            ' "12345" passes the test, while a reference that begins with a letter
                            ' reads as 0 and leaves the field blank. A passing value is trimmed,
                            ' upper-cased and given to AddZero with 10.
                            If Val(Trim("" & rsSalary("PANRef"))) > 0 Then
                                SD8 = AddZero("" & UCase(Trim("" & rsSalary("PANRef"))), 10) & AddDelimiter()
                            Else
                                SD8 = "" & AddDelimiter()
                            End If
                        Else
                            SD8 = "" & AddDelimiter()
                        End If
                    End If

                    If rsSalary("TypeofChange").ToString.ToUpper = "A" Then
                        ' The name goes through ReplaceSplChr before it is written. It is not
                        ' trimmed here, unlike the landlord and lender names further down, which
                        ' are trimmed after ReplaceSplChr.
                        SD9 = ReplaceSplChr("" & rsSalary("EmpName")) & AddDelimiter()
                    ElseIf rsSalary("TypeofChange").ToString.ToUpper = "D" Then
                        SD9 = "" & AddDelimiter()
                    End If

                    If rsSalary("TypeofChange").ToString.ToUpper = "A" Then
                        ' The category is copied exactly as stored, with no trimming or mapping. A
                        ' null category becomes an empty field through the "" & prefix.
                        SD10 = "" & rsSalary("EmpCategory") & AddDelimiter()
                    ElseIf rsSalary("TypeofChange").ToString.ToUpper = "D" Then
                        SD10 = "" & AddDelimiter()
                    End If

                    If rsSalary("TypeofChange").ToString.ToUpper = "A" Then
                        ' The employment start and end are each converted to a Date and written as
                        ' a two-digit day, a two-digit month and a four-digit year with no
                        ' separators. A blank value raises, so every added row needs both dates.
                        dtDate = Trim("" & rsSalary("EmpFrom"))
                        strDate = dtDate.ToString("ddMMyyyy")
                        SD11 = xplace(xplace(xplace(strDate, "/", ""), "\", ""), "-", "") & AddDelimiter()
                        dtDate = Trim("" & rsSalary("EmpTo"))
                        strDate = dtDate.ToString("ddMMyyyy")
                        SD12 = xplace(xplace(xplace(strDate, "/", ""), "\", ""), "-", "") & AddDelimiter()
                    ElseIf rsSalary("TypeofChange").ToString.ToUpper = "D" Then
                        SD11 = "" & AddDelimiter()
                        SD12 = "" & AddDelimiter()
                    End If

                    If rsSalary("TypeofChange").ToString.ToUpper = "A" Then
                        ' Unlike the other amounts, TotalSalary is not passed through Val, so a
                        ' blank value on an added row raises instead of printing 0.00.
                        SD13 = FormatNumber("" & rsSalary("TotalSalary"), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                    ElseIf rsSalary("TypeofChange").ToString.ToUpper = "D" Then
                        SD13 = "" & AddDelimiter()
                    End If
                    ' Field 14 is empty on every line, for both change types and all years.
                    SD14 = "" & AddDelimiter()
                    ' Counts how many of the three section 16 deductions are above zero, e.g.
                    ' 50000 standard deduction, 2500 under 16(iii) and nothing under 16(ii) gives
                    ' 2.
                    If rsSalary("TypeofChange").ToString.ToUpper = "A" Then
                        Dim ded_ii_iii_1a As Integer = 0
                        ' Each column goes through "" & and Val, so a null or blank deduction
                        ' reads as 0 and is not counted. A negative amount is not counted either,
                        ' because the test is strictly above zero.
                        If Val("" & rsSalary("Deduction16ii")) > 0 Then
                            ded_ii_iii_1a = ded_ii_iii_1a + 1
                        End If
                        If Val("" & rsSalary("Deduction16iii")) > 0 Then
                            ded_ii_iii_1a = ded_ii_iii_1a + 1
                        End If

                        If Val("" & rsSalary("Deduction16ia_stddeduction")) > 0 Then
                            ded_ii_iii_1a = ded_ii_iii_1a + 1
                        End If
                        ' The count, from 0 to 3, is written as a bare integer without decimals,
                        ' unlike the amount fields around it.
                        SD15 = ded_ii_iii_1a & AddDelimiter()
                    ElseIf rsSalary("TypeofChange").ToString.ToUpper = "D" Then
                        SD15 = "" & AddDelimiter()
                    End If
                    If rsSalary("TypeofChange").ToString.ToUpper = "A" Then
                        ' FormatNumber here prints two decimals, a leading zero and a minus sign,
                        ' and no grouping, e.g. 125000.5 becomes "125000.50". Val stops at the
                        ' first character it cannot read, so a stored "1,25,000" reads as 1.
                        ' Amounts must be stored without separators.
                        SD16 = FormatNumber(Val(rsSalary("Total16Deduction")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                    ElseIf rsSalary("TypeofChange").ToString.ToUpper = "D" Then
                        SD16 = "" & AddDelimiter()
                    End If
                    If rsSalary("TypeofChange").ToString.ToUpper = "A" Then
                        ' A blank chargeable income reads as 0 through Val and prints as 0.00. The
                        ' Deleted branch leaves the column empty instead.
                        SD17 = FormatNumber(Val("" & rsSalary("IncomeChargeableAmount")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                    ElseIf rsSalary("TypeofChange").ToString.ToUpper = "D" Then
                        SD17 = "" & AddDelimiter()
                    End If

                    If rsSalary("TypeofChange").ToString.ToUpper = "A" Then
                        ' Whether_Opting_Taxtion is read here with a late-bound Trim for every
                        ' added row in every year. A null value therefore raises at this point,
                        ' before any of the later fields that test it.
                        If rsSalary("Whether_Opting_Taxtion").Trim.ToUpper = "YES" And AccYear >= 2020 Then
                            SD18 = FormatNumber("" & Val(rsSalary("OtherIncomeandLossfromProperty")) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                        Else
                            SD18 = FormatNumber("" & Val(rsSalary("OtherIncomeandLossfromProperty")) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                        End If
                    ElseIf rsSalary("TypeofChange").ToString.ToUpper = "D" Then
                        SD18 = "" & AddDelimiter()
                    End If

                    If rsSalary("TypeofChange").ToString.ToUpper = "A" Or rsSalary("TypeofChange").ToString.ToUpper = "D" Then
                        ' Gross total income is the one amount written for deleted rows as well as
                        ' added ones. A deleted row therefore carries that value in field 19, and
                        ' from 2013 again in field 20.
                        SD19 = FormatNumber("" & Val(rsSalary("GrossTotalIncome")) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                    End If

                    ' Deleted rows fill this field from 2013 with the current GrossTotalIncome,
                    ' and before that with PreviousGrossTotal.
                    If rsSalary("TypeofChange").ToString.ToUpper = "A" Then
                        SD20 = "" & AddDelimiter()
                    ElseIf rsSalary("TypeofChange").ToString.ToUpper = "D" Then
                        If AccYear > 2012 Then
                            SD20 = FormatNumber("" & Val(rsSalary("GrossTotalIncome")) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                        Else
                            SD20 = FormatNumber("" & Val(rsSalary("PreviousGrossTotal")) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                        End If
                    End If
                    If rsSalary("TypeofChange").ToString.ToUpper = "A" Then
                        ' Field 21 takes whatever getNoChapterVIA returns for the row, written
                        ' without formatting.
                        SD21 = getNoChapterVIA(rsSalary) & AddDelimiter()
                    ElseIf rsSalary("TypeofChange").ToString.ToUpper = "D" Then
                        SD21 = "" & AddDelimiter()
                    End If
                    If rsSalary("TypeofChange").ToString.ToUpper = "A" Then
                        ' Fields 22 to 30 are single amounts read through Val. A blank one prints
                        ' 0.00, and a negative one keeps its minus sign, e.g. -500 becomes
                        ' "-500.00".
                        SD22 = FormatNumber("" & Val(rsSalary("TotalDeduction_chapterVIA")) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                        SD23 = FormatNumber("" & Val(rsSalary("TotalTaxableIncome")) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                        SD24 = FormatNumber("" & Val(rsSalary("IncomeTax")) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                        SD25 = FormatNumber("" & Val(rsSalary("Surcharge")) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                        SD26 = FormatNumber("" & Val(rsSalary("Cess")) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()

                        SD27 = FormatNumber("" & Val(rsSalary("Reliefus89")) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                        SD28 = FormatNumber("" & Val(rsSalary("NetIncomeTax")) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                        ' From 2013 the tax deducted for the whole year is reported; earlier years
                        ' use the deposited total.
                        If AccYear > 2012 Then
                            SD29 = FormatNumber("" & Val(rsSalary("TotalTaxDeducted_WholeYear")) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                        Else
                            SD29 = FormatNumber("" & Val(rsSalary("TotalTaxDeposited")) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                        End If

                        SD30 = FormatNumber("" & Val(rsSalary("Shortfall")) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                        ' Sum of the three deductible amounts, e.g. 100000 + 20000 + 30000 gives
                        ' "150000.00".
                        SD31 = FormatNumber("" & Val(rsSalary("Deductible80C")) + Val(rsSalary("Deductible80CCC")) + Val(rsSalary("Deductible80CCD_1")) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                    ElseIf rsSalary("TypeofChange").ToString.ToUpper = "D" Then
                        ' Deleted rows leave fields 22 to 31 empty but keep their delimiters, so
                        ' the fields that follow stay in the same positions.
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
                    ' Fields 32 and 33 are empty on every line, for both change types and all
                    ' years.
                    SD32 = "" & AddDelimiter()
                    SD33 = "" & AddDelimiter()
                    ' This test chooses the layout. When it is true, the long line with 87 fields
                    ' is written and child sections follow only for added rows. The Else far below
                    ' writes the short line and adds child sections after both change types.
                    If AccYear > 2012 Then
                        If rsSalary("TypeofChange").ToString.ToUpper = "A" Then
                            ' Sum of the three salary components, e.g. 600000 + 40000 + 0 gives
                            ' "640000.00".
                            SD34 = FormatNumber("" & Val(rsSalary("GrossSalary_undersection_171")) + Val(rsSalary("Valueofperquisites_Us_172")) + Val(rsSalary("Profitsinlieuofsalary_US_173_asForm12BA")) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                            ' Fields 35 to 37 are single amounts read through Val, so blank values
                            ' print as 0.00.
                            SD35 = FormatNumber("" & Val(rsSalary("ReportedTaxableAmount")) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                            SD36 = FormatNumber("" & Val(rsSalary("TotalTaxDeducted")) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                            SD37 = FormatNumber("" & Val(rsSalary("ReportedAmountofTDS")) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                            ' Field 38 copies the stored text as it is, not formatted as an amount
                            ' and not trimmed.
                            SD38 = "" & rsSalary("TaxDeductedatHigherRate") & AddDelimiter()
                        ElseIf rsSalary("TypeofChange").ToString.ToUpper = "D" Then
                            SD34 = "" & AddDelimiter()
                            SD35 = "" & AddDelimiter()
                            SD36 = "" & AddDelimiter()
                            SD37 = "" & AddDelimiter()
                            SD38 = "" & AddDelimiter()
                        End If

                        ' Only after 2015 are the landlord, lender and trustee fields filled from
                        ' the row. Each of the two blocks holds a flag, a PAN count and four PAN
                        ' and name pairs.
                        If AccYear > 2015 Then
                            If rsSalary("TypeofChange").ToString.ToUpper = "A" Then
                                SD39 = "" & rsSalary("Whether_RentPayment_Exceeds_1Lakh") & AddDelimiter()
                                ' The flag is trimmed and then compared case-sensitively. Only "N"
                                ' forces a count of 0. Any other value, including blank or "n",
                                ' writes the stored landlord PAN count. The lender flag below
                                ' follows the same rule.
                                If Trim("" & rsSalary("Whether_RentPayment_Exceeds_1Lakh")) = "N" Then
                                    SD40 = "0" & AddDelimiter()
                                Else
                                    ' For example, flag "Y" with count "2" writes 2, and flag "N"
                                    ' with count "2" writes 0. A blank count with a non-N flag
                                    ' reads as 0 through Val.
                                    SD40 = Val("" & rsSalary("PANCount_Landlord")) & AddDelimiter()
                                End If
                                ' Each landlord PAN and name goes through ReplaceSplChr and is
                                ' then trimmed. Spaces around the stored text therefore do not
                                ' reach the line.
                                SD41 = ReplaceSplChr("" & rsSalary("PAN_Landlord1")).Trim & AddDelimiter()
                                SD42 = ReplaceSplChr("" & rsSalary("Name_Landlord1")).Trim & AddDelimiter()

                                SD43 = ReplaceSplChr("" & rsSalary("PAN_Landlord2")).Trim & AddDelimiter()
                                SD44 = ReplaceSplChr("" & rsSalary("Name_Landlord2")).Trim & AddDelimiter()

                                SD45 = ReplaceSplChr("" & rsSalary("PAN_Landlord3")).Trim & AddDelimiter()
                                SD46 = ReplaceSplChr("" & rsSalary("Name_Landlord3")).Trim & AddDelimiter()

                                SD47 = ReplaceSplChr("" & rsSalary("PAN_Landlord4")).Trim & AddDelimiter()
                                SD48 = ReplaceSplChr("" & rsSalary("Name_Landlord4")).Trim & AddDelimiter()

                                ' Field 49 is the lender flag passed through ReplaceSplChr but not
                                ' trimmed, while the test below trims the raw value before
                                ' comparing it.
                                SD49 = ReplaceSplChr("" & rsSalary("Whether_Interestpaid_to_Lender")) & AddDelimiter()
                                If Trim("" & rsSalary("Whether_Interestpaid_to_Lender")) = "N" Then
                                    SD50 = "0" & AddDelimiter()
                                Else
                                    SD50 = Val("" & rsSalary("PANCount_Lender")) & AddDelimiter()
                                End If

                                SD51 = ReplaceSplChr("" & rsSalary("PAN_Lender1")).Trim & AddDelimiter()
                                SD52 = ReplaceSplChr("" & rsSalary("Name_Lender1")).Trim & AddDelimiter()

                                SD53 = ReplaceSplChr("" & rsSalary("PAN_Lender2")).Trim & AddDelimiter()
                                SD54 = ReplaceSplChr("" & rsSalary("Name_Lender2")).Trim & AddDelimiter()


                                SD55 = ReplaceSplChr("" & rsSalary("PAN_Lender3")).Trim & AddDelimiter()
                                SD56 = ReplaceSplChr("" & rsSalary("Name_Lender3")).Trim & AddDelimiter()

                                SD57 = ReplaceSplChr("" & rsSalary("PAN_Lender4")).Trim & AddDelimiter()
                                SD58 = ReplaceSplChr("" & rsSalary("Name_Lender4")).Trim & AddDelimiter()

                                ' The trustee flag is copied as stored. Its first character later
                                ' decides whether the superannuation fields 60 to 66 are filled
                                ' from the row.
                                SD59 = rsSalary("Whether_contributions_paid_by_trustees") & AddDelimiter()
                            ElseIf rsSalary("TypeofChange").ToString.ToUpper = "D" Then
                                ' Deleted rows after 2015 leave fields 39 to 59 as empty columns.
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
                            ' From 2013 to 2015 the landlord, lender and trustee fields stay in
                            ' the line as empty columns, and added rows report "N" for the trustee
                            ' flag.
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
                                If rsSalary("TypeofChange").ToString.ToUpper = "A" Then
                                    SD59 = "N" & AddDelimiter()
                                Else
                                    SD59 = "" & AddDelimiter()
                                End If
                            Else
                                SD59 = "" & AddDelimiter()
                            End If
                        End If


                        If AccYear >= 2013 Then
                            ' Superannuation details are filled only when SD59 starts with Y in
                            ' either case. SD59 is "N" or blank up to 2015, so these details can
                            ' appear only on added rows for years after 2015.
                            If UCase(Strings.Left(SD59, 1)) = "Y" Then
                                If rsSalary("TypeofChange").ToString.ToUpper = "A" Then
                                    ' The fund name is copied as stored, without ReplaceSplChr or
                                    ' trimming.
                                    SD60 = "" & rsSalary("Name_superannuationfund") & AddDelimiter()

                                    ' The contribution start and end dates are converted like the
                                    ' employment dates. A blank one raises, so a row whose trustee
                                    ' flag begins with Y needs both dates.
                                    dtDate = Trim("" & rsSalary("Datefrom_Contributions"))
                                    strContributionDate = dtDate.ToString("ddMMyyyy")
                                    SD61 = xplace(xplace(xplace(strContributionDate, "/", ""), "\", ""), "-", "") & AddDelimiter()

                                    dtDate = Trim("" & rsSalary("Dateto_Contributions"))
                                    strContributionDate = dtDate.ToString("ddMMyyyy")
                                    SD62 = xplace(xplace(xplace(strContributionDate, "/", ""), "\", ""), "-", "") & AddDelimiter()

                                    ' The paid amount, the tax deducted and the fund's gross total
                                    ' income use two decimals. Only the rate in between uses four.
                                    SD63 = FormatNumber("" & Val("" & rsSalary("AmountPaid_Contributions")) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                                    ' The rate keeps four decimals, e.g. 12.5 becomes "12.5000".
                                    SD64 = FormatNumber("" & Val("" & rsSalary("RateofDeduction")) & "", 4, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                                    SD65 = FormatNumber("" & Val("" & rsSalary("Taxdeducted_superannuationfund")) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                                    SD66 = FormatNumber("" & Val("" & rsSalary("GrossTotalIncome_superannuationfund")) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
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
                                ' When the trustee flag does not begin with Y, fields 60 to 66 are
                                ' still present but empty, which keeps the later columns in
                                ' position.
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
                        If rsSalary("TypeofChange").ToString.ToUpper = "A" Then
                            ' The three salary components are written separately here as well as
                            ' summed into field 34. For example, 600000, 40000 and 0 give
                            ' "600000.00", "40000.00" and "0.00" here and "640000.00" there.
                            SD67 = FormatNumber(Val("" & rsSalary("GrossSalary_undersection_171")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                            SD68 = FormatNumber(Val("" & rsSalary("Valueofperquisites_Us_172")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                            SD69 = FormatNumber(Val("" & rsSalary("Profitsinlieuofsalary_US_173_asForm12BA")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                            ' Whether_Opting_Taxtion is read with a late-bound Trim, so on added
                            ' rows it must hold text; a null value raises. Travel concession is
                            ' left blank for a "NO"/"N" choice from 2023 and for a "YES"/"Y"
                            ' choice from 2020 to 2022. Every other combination, including years
                            ' before 2020, prints the amount.
                            If (rsSalary("Whether_Opting_Taxtion").Trim.ToUpper = "NO" _
                                Or rsSalary("Whether_Opting_Taxtion").Trim.ToUpper = "N") And AccYear >= 2023 Then
                                ' Worked cases: "No" with AccYear 2023 blanks the field, and "No"
                                ' with 2021 prints the amount. "Yes" with 2021 blanks it, and
                                ' "Yes" with 2023 prints it. The value is trimmed and upper-cased
                                ' first, so " yes" counts as YES.
                                SD70 = "" & AddDelimiter()
                            ElseIf (("" & rsSalary("Whether_Opting_Taxtion").Trim.ToUpper) = "YES" _
                                Or rsSalary("Whether_Opting_Taxtion").Trim.ToUpper = "Y") And Val(AccYear) >= 2020 And Val(AccYear) <= 2022 Then
                                SD70 = "" & AddDelimiter()
                            Else
                                SD70 = FormatNumber(Val("" & rsSalary("TravelConcession_us_105")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                            End If

                            ' Fields 71 to 73 and 75 to 78 have no year or choice rule. For added
                            ' rows they are always printed from their own columns through Val.
                            SD71 = FormatNumber(Val("" & rsSalary("Deathcumretirementgratuity_us_1010")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                            SD72 = FormatNumber(Val("" & rsSalary("CommutedPension_us_1010A")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                            SD73 = FormatNumber(Val("" & rsSalary("Leavesalaryencashment_us_1010AA")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                            ' Same blanking rule as the travel concession above, applied to house
                            ' rent allowance.
                            If (rsSalary("Whether_Opting_Taxtion").Trim.ToUpper = "NO" _
                                Or rsSalary("Whether_Opting_Taxtion").Trim.ToUpper = "N") And AccYear >= 2023 Then
                                SD74 = "" & AddDelimiter()
                            ElseIf (("" & rsSalary("Whether_Opting_Taxtion").Trim.ToUpper) = "YES" _
                                Or rsSalary("Whether_Opting_Taxtion").Trim.ToUpper = "Y") And Val(AccYear) >= 2020 And Val(AccYear) <= 2022 Then
                                SD74 = "" & AddDelimiter()
                            Else
                                SD74 = FormatNumber(Val("" & rsSalary("HouseRentallowance_us_1013A")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                            End If

                            SD75 = FormatNumber(Val("" & rsSalary("OtherExemption_us_10")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                            ' The exemption total is read from its own column, not added up from
                            ' fields 70 to 75. The line therefore shows the stored total as it is.
                            SD76 = FormatNumber(Val("" & rsSalary("TotalExemption_us_10")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                            SD77 = FormatNumber(Val("" & rsSalary("Income_from_othersources")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                            SD78 = FormatNumber(Val("" & rsSalary("Rebateus87A")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()

                            SD79 = ""
                            ' The choice is written as Y or N only from 2020. Earlier years, and
                            ' any other text, give an empty column.
                            If (("" & rsSalary("Whether_Opting_Taxtion").Trim.ToUpper) = "YES" Or rsSalary("Whether_Opting_Taxtion").Trim.ToUpper = "Y") And Val(AccYear) >= 2020 Then
                                ' Worked cases: " yes" with AccYear 2021 writes Y, and "N" with
                                ' 2021 writes N. "Yes" with 2019 gives an empty field, and text
                                ' such as "Maybe" gives an empty field in any year.
                                SD79 = "Y" & AddDelimiter()
                            ElseIf (rsSalary("Whether_Opting_Taxtion").Trim.ToUpper = "NO" Or rsSalary("Whether_Opting_Taxtion").Trim.ToUpper = "N") And Val(AccYear) >= 2020 Then
                                SD79 = "N" & AddDelimiter()
                            Else
                                SD79 = "" & AddDelimiter()
                            End If

                            ' From 2023 the OtherSplAllow amount is written, and only after 2023
                            ' is Reported_TDS_TCS added. The remaining six fields are always empty
                            ' but keep the column count fixed.
                            If AccYear >= 2010 Then
                                If AccYear >= 2023 Then
                                    ' For example, AccYear 2022 leaves both of these fields blank.
                                    ' 2023 prints OtherSplAllow and leaves Reported_TDS_TCS blank,
                                    ' and 2024 prints both amounts.
                                    SD80E = FormatNumber(Val("" & rsSalary("OtherSplAllow")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                                Else
                                    SD80E = "" & AddDelimiter()
                                End If
                                If AccYear > 2023 Then
                                    SD80CCDDot2 = FormatNumber(Val("" & rsSalary("Reported_TDS_TCS")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                                Else
                                    SD80CCDDot2 = "" & AddDelimiter()
                                End If
                                SD80_Other_Ded_sec80E = "" & AddDelimiter()
                                SD80_Total_Ded_sec80C_DDot2 = "" & AddDelimiter()
                                SD80_Total_Ded_sec80C_CCC_CCD1 = "" & AddDelimiter()
                                SD80_Total_Ded_sec80C_CCC = "" & AddDelimiter()
                                SD80_Total_Ded_sec80C_CCD1 = "" & AddDelimiter()
                                SD80_Total_Ded_sec80C_CCC_CCD1B = "" & AddDelimiter()
                            End If
                        ElseIf rsSalary("TypeofChange").ToString.ToUpper = "D" Then
                            ' Deleted rows keep fields 67 to 79 and the eight trailing fields as
                            ' empty columns. Their line therefore has the same 87 positions as an
                            ' added row's line.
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
                            If AccYear >= 2010 Then
                                SD80E = "" & AddDelimiter()
                                If AccYear > 2023 Then
                                    SD80CCDDot2 = "" & AddDelimiter()
                                Else
                                    SD80CCDDot2 = "" & AddDelimiter()
                                End If
                                SD80_Other_Ded_sec80E = "" & AddDelimiter()
                                SD80_Total_Ded_sec80C_DDot2 = "" & AddDelimiter()
                                SD80_Total_Ded_sec80C_CCC_CCD1 = "" & AddDelimiter()
                                SD80_Total_Ded_sec80C_CCC = "" & AddDelimiter()
                                SD80_Total_Ded_sec80C_CCD1 = "" & AddDelimiter()
                                SD80_Total_Ded_sec80C_CCC_CCD1B = "" & AddDelimiter()
                            End If
                        End If

                        ' The line is SD1 to SD79 followed by the eight trailing fields, 87 in
                        ' all. Because each field ends with the delimiter, the line also ends with
                        ' one before the newline.
                        If AccYear >= 2010 Then
                            ' Tabs and carriage returns are removed from the whole assembled line,
                            ' so one inside a name or PAN cannot split a field or the line. Line
                            ' feeds are not removed.
                            strBuilder.Append(xplace(xplace(SD1 + SD2 + SD3 + SD4 + SD5 + SD6 + SD7 + SD8 + SD9 + SD10 + SD11 + SD12 + SD13 + SD14 + SD15 + SD16 + SD17 + SD18 + SD19 + SD20 + SD21 + SD22 + SD23 + SD24 + SD25 + SD26 + SD27 + SD28 + SD29 + SD30 + SD31 + SD32 + SD33 + SD34 + SD35 + SD36 + SD37 + SD38 + SD39 + SD40 + SD41 + SD42 + SD43 + SD44 + SD45 + SD46 + SD47 + SD48 + SD49 + SD50 + SD51 + SD52 + SD53 + SD54 + SD55 + SD56 + SD57 + SD58 + SD59 + SD60 + SD61 + SD62 + SD63 + SD64 + SD65 + SD66 + SD67 + SD68 + SD69 + SD70 + SD71 +
                                     SD72 + SD73 + SD74 + SD75 + SD76 + SD77 + SD78 + SD79 + SD80E + SD80CCDDot2 + SD80_Other_Ded_sec80E + SD80_Total_Ded_sec80C_DDot2 + SD80_Total_Ded_sec80C_CCC_CCD1 + SD80_Total_Ded_sec80C_CCC + SD80_Total_Ded_sec80C_CCD1 + SD80_Total_Ded_sec80C_CCC_CCD1B, vbTab, ""), vbCr, "") & Environment.NewLine)
                        Else
                            strBuilder.Append(xplace(xplace(SD1 + SD2 + SD3 + SD4 + SD5 + SD6 + SD7 + SD8 + SD9 + SD10 + SD11 + SD12 + SD13 + SD14 + SD15 + SD16 + SD17 + SD18 + SD19 + SD20 + SD21 + SD22 + SD23 + SD24 + SD25 + SD26 + SD27 + SD28 + SD29 + SD30 + SD31 + SD32 + SD33 + SD34 + SD35 + SD36 + SD37 + SD38 + SD39 + SD40 + SD41 + SD42 + SD43 + SD44 + SD45 + SD46 + SD47 + SD48 + SD49 + SD50 + SD51 + SD52 + SD53 + SD54 + SD55 + SD56 + SD57 + SD58 + SD59 + SD60 + SD61 + SD62 + SD63 + SD64 + SD65 + SD66 + SD67 + SD68 + SD69 + SD70 + SD71 +
                                     SD72 + SD73 + SD74 + SD75 + SD76 + SD77 + SD78 + SD79, vbTab, ""), vbCr, "") & Environment.NewLine)
                        End If
                        ' Only added employees get the section 16 and deduction lines. SD4 is
                        ' passed with its delimiter, so those lines carry the same record number.
                        If rsSalary("TypeofChange").ToString.ToUpper = "A" Then
                            ' The section 16 lines come first, then the deduction lines, and both
                            ' follow the employee's own SD line directly. iLineCount is refreshed
                            ' between the two calls, so the deduction section starts from
                            ' salaryiLineCount as it stands after the section 16 call.
                            strBuilder.Append(set16Details_DT(iLineCount, BH3, SD4, savewhere, rsSalary))
                            iLineCount = salaryiLineCount
                            strBuilder.Append(setDeductionDetailsNew_DT(iLineCount, BH3, SD4, savewhere, rsSalary))
                            iLineCount = salaryiLineCount
                        End If


                    Else
                        ' For years up to 2012 fields 31 through 66 are blank, which also drops
                        ' the deduction total computed above. SD67 is empty, so the line ends
                        ' after the SD66 delimiter. In this path the child sections are written
                        ' for deleted rows as well.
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
                        If AccYear > 2013 Then
                            SD60 = "N" & AddDelimiter()
                        Else
                            SD60 = "" & AddDelimiter()
                        End If
                        ' Fields 61 to 66 are empty in the short layout, as are fields 31 to 59.
                        SD61 = "" & AddDelimiter()
                        SD62 = "" & AddDelimiter()
                        SD63 = "" & AddDelimiter()
                        SD64 = "" & AddDelimiter()
                        SD65 = "" & AddDelimiter()
                        SD66 = "" & AddDelimiter()
                        SD67 = ""

                        ' The short line is SD1 to SD66 with their delimiters. SD67 adds nothing,
                        ' and none of SD68 to SD79 or the trailing fields are appended. Tabs and
                        ' carriage returns are stripped as in the long line.
                        strBuilder.Append(xplace(xplace(SD1 + SD2 + SD3 + SD4 + SD5 + SD6 + SD7 + SD8 + SD9 + SD10 + SD11 + SD12 + SD13 + SD14 + SD15 + SD16 + SD17 + SD18 + SD19 + SD20 + SD21 + SD22 + SD23 + SD24 + SD25 + SD26 + SD27 + SD28 + SD29 + SD30 + SD31 + SD32 + SD33 + SD34 + SD35 + SD36 + SD37 + SD38 + SD39 + SD40 + SD41 + SD42 + SD43 + SD44 + SD45 + SD46 + SD47 + SD48 + SD49 + SD50 + SD51 + SD52 + SD53 + SD54 + SD55 + SD56 + SD57 + SD58 + SD59 + SD60 + SD61 + SD62 + SD63 + SD64 + SD65 + SD66 + SD67, vbTab, ""), vbCr, "") & Environment.NewLine)

                        ' SD4 passed here is an added row's new record number, or a deleted row's
                        ' stored EmpRecordNo or "1". The child lines therefore carry the same
                        ' value as their SD line.
                        strBuilder.Append(set16Details_DT(iLineCount, BH3, SD4, savewhere, rsSalary))
                        iLineCount = salaryiLineCount
                        strBuilder.Append(setDeductionDetailsNew_DT(iLineCount, BH3, SD4, savewhere, rsSalary))
                        iLineCount = salaryiLineCount

                    End If
                    ' boolCreated is only ever set to True here, once the first A or D row has
                    ' been written. It is not cleared when the query returns no rows.
                    If boolCreated = False Then
                        If rsSalary("TypeofChange").ToString.ToUpper <> "" Then
                            boolCreated = True
                        Else
                            boolCreated = False
                        End If
                    End If
                End If
            Next



            ' With no matching rows the loop never runs and an empty string is returned.
            setSalaryDetailForC4New_DT = strBuilder.ToString()
        Catch exp As Exception
            ' On an exception, the line count reached is shown first and then the message. The
            ' assignment above is skipped, so the function returns Nothing and the lines built so
            ' far are discarded. iLineCount keeps the value it had reached, and the caller sees
            ' that value through ByRef.
            MsgBox(iLineCount)
            MsgBox(exp.Message.ToString)
        End Try

    End Function


End Class
