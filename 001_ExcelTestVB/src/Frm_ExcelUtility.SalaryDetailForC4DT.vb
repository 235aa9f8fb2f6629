Imports WebUplodertds247
Imports ExcelTestVB.UtilityFunction

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Appends one SD line per added (A) or deleted (D) row of DT_SalaryDetails, followed for each
    ''' added row by its breakdown records, then writes the whole text to sw_txt. iLineCount is the
    ''' running line number shared with the caller through ByRef. BH3 is written as the third field
    ''' of every line.
    ''' </summary>
    Private Function setSalaryDetailForC4_DT(ByRef iLineCount As Double, ByVal BH3 As String) As String

        Dim salarycount As Double
        Dim Sd_String As New System.Text.StringBuilder
        Dim FSO As New Scripting.FileSystemObject
        Dim lvar_frmDate As String = ""
        Dim xplace2 As String = ""
        Dim dtrow As DataRow
        Dim querydaterange As IEnumerable(Of DataRow)

        Try
            ' Only rows whose TypeofChange is exactly A or D pass. The comparison is
            ' case-sensitive, so a lower-case a or d row is not written at all. Rows are handled
            ' in table order, which fixes both the line numbers and the order in which new record
            ' numbers are given out.
            querydaterange = From P In DT_SalaryDetails.AsEnumerable()
                             Where P.Field(Of String)("TypeofChange") = "A" Or P.Field(Of String)("TypeofChange") = "D"
                             Select P

            For Each dtrow In querydaterange


                'SD1	Sr.No	N	9	TOTAL NO. OF SALARY RECORDS CONTAINED 
                If (dtrow("TypeofChange").ToString().ToUpper = "D" Or dtrow("TypeofChange").ToString().ToUpper = "A") Then
                    ' Every SD field is a class member and is not reset between rows, so each
                    ' branch must assign every field it appends, or the previous row's value is
                    ' written again. The count is raised before use: called with iLineCount 3, the
                    ' first line here is numbered 4, and the caller sees the last number used.
                    iLineCount = iLineCount + 1.0
                    ' iLineCount is a Double, and a whole value such as 4.0 becomes the text 4
                    ' when joined into SD1.
                    SD1 = iLineCount & AddDelimiter
                    SD2 = "SD" & AddDelimiter()
                    SD3 = BH3 & AddDelimiter()
                    SD4 = salarycount & AddDelimiter()

                    'SD4	Annexure II Sr. No	N	4	SL

                    If (dtrow("TypeofChange").ToString.ToUpper = "A") Then
                        ' NewEmpSalaryRecordNo is a class-level counter that is not reset here, so
                        ' added rows continue the numbering from earlier calls. With the counter
                        ' at 7 and two added rows, they get 8 and 9. A deleted row keeps its
                        ' existing EmpRecordNo instead.
                        NewEmpSalaryRecordNo = NewEmpSalaryRecordNo + 1
                        SD4 = NewEmpSalaryRecordNo & AddDelimiter()
                    ElseIf (dtrow("TypeofChange").ToString.ToUpper = "D") Then
                        SD4 = "" & dtrow("EmpRecordNo") & AddDelimiter()
                    End If

                    If (dtrow("TypeofChange").ToString.ToUpper = "D") Then
                        SD5 = "D" & AddDelimiter()
                    ElseIf (dtrow("TypeofChange").ToString.ToUpper = "A") Then
                        SD5 = "A" & AddDelimiter()
                    ElseIf (dtrow("TypeofChange").ToString.ToUpper = "M") Then
                        SD5 = "M" & AddDelimiter()
                    ElseIf (dtrow("TypeofChange").ToString.ToUpper = "PM") Then
                        SD5 = vbNullString & AddDelimiter()
                    End If

                    'SD6	Blank field		1	blank
                    SD6 = vbNullString & AddDelimiter()

                    'SD7	PAN of the employee	AN	10	Mandatory if CTrlDeduction = “A” or 
                    'Blank in case of Annexure I

                    If dtrow("TypeofChange").ToString.ToUpper = "A" Then
                        SD7 = "" & dtrow("EmpPAN") & AddDelimiter()
                    Else
                        SD7 = vbNullString & AddDelimiter()
                    End If


                    If (dtrow("TypeofChange").ToString.ToUpper = "D") Then
                        SD8 = vbNullString & AddDelimiter()
                    ElseIf (dtrow("TypeofChange").ToString.ToUpper = "A") Then
                        If UCase(Trim("" & dtrow("EmpPAN"))) = "PANNOTAVBL" Or UCase(Trim("" & dtrow("EmpPAN"))) = "PANAPPLIED" Or UCase(Trim("" & dtrow("EmpPAN"))) = "PANINVALID" Then
                            ' The reference is used only when EmpPAN holds one of the three
                            ' placeholder words and PANRef starts with a positive number. It is
                            ' passed to AddZero with width 10.
                            If Val(Trim("" & dtrow("PANRef"))) > 0 Then
                                SD8 = AddZero(UCase(Trim("" & dtrow("PANRef"))) & "", 10) & AddDelimiter()
                            Else
                                SD8 = vbNullString & AddDelimiter()
                            End If
                        Else
                            SD8 = vbNullString & AddDelimiter()
                        End If

                    End If

                    'SD9	Name of the employee	AN	40	Mandatory if CTrlDeduction = “A”, 
                    'Blank in case of Annexure I

                    'SD10	Employment Category	N	2	Blank in case of Annexure I

                    If (dtrow("TypeofChange").ToString.ToUpper = "A") Then
                        ' Trim runs on the raw cell before the empty-string prefix is added, so
                        ' EmpName must not be null for an added row; a null raises an error
                        ' instead of printing a blank.
                        SD9 = "" & dtrow("EmpName").Trim & AddDelimiter()
                    ElseIf (dtrow("TypeofChange").ToString.ToUpper = "D") Then
                        SD9 = vbNullString & AddDelimiter()
                    End If

                    If (dtrow("TypeofChange").ToString.ToUpper = "A") Then
                        SD10 = "" & dtrow("EmpCategory") & AddDelimiter()
                    ElseIf (dtrow("TypeofChange").ToString.ToUpper = "D") Then
                        SD10 = vbNullString & AddDelimiter()
                    End If

                    'SD11	Start Date of Employee Career
                    If dtrow("TypeofChange").ToString.ToUpper = "A" Then
                        Dim EmpFromDtobj As DateTime = Trim("" & dtrow("EmpFrom"))
                        lvar_frmDate = EmpFromDtobj.ToString("ddMMyyyy")

                        SD11 = xplace(xplace(xplace(lvar_frmDate, "/", ""), "\", ""), "-", "") & AddDelimiter()

                        'SD12	End Date of Employee Career
                        Dim EmpToDtobj As DateTime = Trim("" & dtrow("EmpTo"))
                        lvar_frmDate = EmpToDtobj.ToString("ddMMyyyy")

                        SD12 = xplace(xplace(xplace(lvar_frmDate, "/", ""), "\", ""), "-", "") & AddDelimiter()

                    ElseIf dtrow("TypeofChange").ToString.ToUpper = "D" Then

                        SD11 = vbNullString & AddDelimiter()
                        SD12 = vbNullString & AddDelimiter()
                    End If


                    'SD13	Total Salary (Income)	N	18.02	Blank in case of Annexure I

                    If dtrow("TypeofChange").ToString.ToUpper = "A" Then
                        ' TotalSalary goes to FormatNumber without Val, so it must hold a number;
                        ' an empty value raises an error where the fields below would print 0.00.
                        ' The flags give two decimals, a leading zero, no parentheses and no digit
                        ' grouping: 125000.5 becomes 125000.50 and -300 becomes -300.00.
                        SD13 = FormatNumber("" & dtrow("TotalSalary"), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                    ElseIf dtrow("TypeofChange").ToString.ToUpper = "D" Then
                        SD13 = vbNullString & AddDelimiter()
                    End If

                    'SD14	Blank field		16	blank
                    SD14 = vbNullString & AddDelimiter()

                    'SD15	No. of 16 Deduction Subgroup	N	1	Blank in case of Annexure I
                    '(Mandatory in case of Annexure II)

                    If dtrow("TypeofChange").ToString.ToUpper = "A" Then

                        'Mandatory in case of Annexure II
                        Dim varSubgroup As Integer = 0
                        ' SD15 counts how many of the three Deduction16 amounts are above zero, so
                        ' it ranges from 0 to 3. With 2500 and 50000 set and the third blank, it
                        ' is 2.
                        If Val(NullCheckString(dtrow("Deduction16ii"))) > 0 Then varSubgroup = varSubgroup + 1
                        If Val(NullCheckString(dtrow("Deduction16iii"))) > 0 Then varSubgroup = varSubgroup + 1
                        If Val(NullCheckString(dtrow("Deduction16ia_stddeduction"))) > 0 Then varSubgroup = varSubgroup + 1
                        SD15 = varSubgroup & AddDelimiter()
                    ElseIf dtrow("TypeofChange").ToString.ToUpper = "D" Then
                        SD15 = vbNullString & AddDelimiter()
                    End If

                    'SD16.	Amount of 16 Deduction Subgroup	N	18.02	Mandatory in case of Annexure II
                    'Total of Section A Sub Section 1, 2 and 3 if number of deductions is at least 1
                    If dtrow("TypeofChange").ToString.ToUpper = "A" Then
                        ' Val reads only the leading number of its text and gives 0 for blank or
                        ' non-numeric input. A stored 1,250.00 is read as 1, and a blank amount
                        ' prints 0.00. The same holds for every amount below that goes through
                        ' Val.
                        SD16 = FormatNumber(Val("" & dtrow("Total16Deduction")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                    ElseIf dtrow("TypeofChange").ToString.ToUpper = "D" Then
                        SD16 = vbNullString & AddDelimiter()
                    End If

                    'SD17.	Total of 17(1), (2) & (3)	N	18.02		Blank in case of Annexure I
                    'Mandatory in case of Annexure II
                    If dtrow("TypeofChange").ToString.ToUpper = "A" Then
                        SD17 = FormatNumber(Val("" & dtrow("TaxableSalary")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                    ElseIf dtrow("TypeofChange").ToString.ToUpper = "D" Then
                        SD17 = vbNullString & AddDelimiter()
                    End If

                    'SD18.	Any other Income reported by employee	N	18.02		Blank in case of Annexure I
                    'Total of Section B
                    If (dtrow("TypeofChange").ToString.ToUpper = "A") Then
                        SD18 = FormatNumber(Val("" & dtrow("OtherIncome") & "") & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                    ElseIf (dtrow("TypeofChange").ToString.ToUpper = "D") Then
                        SD18 = vbNullString & AddDelimiter()
                    End If

                    'SD19.	Gross total income		N	18.02		Blank in case of Annexure I
                    'Mandatory in case of Annexure II
                    If (dtrow("TypeofChange").ToString.ToUpper = "A") Or (dtrow("TypeofChange").ToString.ToUpper = "D") Then
                        ' SD19 is filled for deleted rows as well as added ones, unlike the
                        ' neighbouring income fields, which are blank for D rows.
                        SD19 = FormatNumber(Val("" & dtrow("GrossTotalIncome") & "") & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                    End If

                    'SD20.	Previous gross total income	N	18.02	Blank in case of Annexure I

                    If dtrow("TypeofChange").ToString.ToUpper = "A" Then
                        SD20 = vbNullString & AddDelimiter()
                    ElseIf dtrow("TypeofChange").ToString.ToUpper = "D" Then
                        ' In years after 2012, a deleted row's previous gross total comes from
                        ' GrossTotalIncome, the same column as SD19. PreviousGrossTotal is read
                        ' only for 2012 and earlier.
                        If AccYear > 2012 Then
                            SD20 = FormatNumber(Val("" & dtrow("GrossTotalIncome") & "") & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                        Else
                            SD20 = FormatNumber(Val("" & dtrow("PreviousGrossTotal") & "") & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                        End If
                    End If


                    'SD21	Chapter VIA (Qualifying) Deductions	N	8.02	Blank in case of Annexure I
                    If (dtrow("TypeofChange").ToString.ToUpper = "A") Then

                        SD21 = getNoChapterVIA(dtrow) & AddDelimiter()

                    ElseIf (dtrow("TypeofChange").ToString.ToUpper = "D") Then
                        SD21 = vbNullString & AddDelimiter()
                    End If

                    'SD23	Net Taxable Income	N	18.02	Blank in case of Annexure I

                    If dtrow("TypeofChange").ToString.ToUpper = "A" Then
                        SD22 = FormatNumber(Val("" & dtrow("TotalDeduction")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                        SD23 = FormatNumber(Val("" & dtrow("TotalTax")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()

                        'SD24	Income tax on total income	N	18.02	Blank in case of Annexure I

                        SD24 = FormatNumber(Val("" & dtrow("IncomeTax")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                        SD25 = FormatNumber(Val("" & dtrow("Surcharge")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                        SD26 = FormatNumber(Val("" & dtrow("Cess")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()


                        'SD28	Net Income Tax Payable (after Rebate u/s 89)	N	18.02	Blank in case of Annexure I

                        SD27 = FormatNumber(Val("" & dtrow("Reliefus89")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                        SD28 = FormatNumber(Val("" & dtrow("NetIncomeTax")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()

                        'SD29	Total of TDS for the current Employer	N	18.02	Mandatory in case of Annexure II
                        If AccYear > 2012 Then
                            ' The TDS column switches with the year:
                            ' TotalAmtofTDSbyCurrentEmployer after 2012, TotalTaxDeposited for
                            ' 2012 and earlier.
                            SD29 = FormatNumber(Val("" & dtrow("TotalAmtofTDSbyCurrentEmployer") & "") & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                        Else
                            SD29 = FormatNumber(Val("" & dtrow("TotalTaxDeposited") & "") & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                        End If


                        'SD30	Shortfall	N	16.02	Mandatory in case of Annexure II


                        SD30 = FormatNumber(Val("" & dtrow("Shortfall") & "") & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()

                        'SD31	Income chargeable under the head “Salaries” paid outside India	N	18.02	Blank in case of Annexure I
                        SD31 = vbNullString & AddDelimiter()

                    ElseIf dtrow("TypeofChange").ToString.ToUpper = "D" Then
                        SD22 = vbNullString & AddDelimiter()
                        SD23 = vbNullString & AddDelimiter()
                        SD24 = vbNullString & AddDelimiter()
                        SD25 = vbNullString & AddDelimiter()
                        SD26 = vbNullString & AddDelimiter()
                        SD27 = vbNullString & AddDelimiter()
                        SD28 = vbNullString & AddDelimiter()
                        SD29 = vbNullString & AddDelimiter()
                        SD30 = vbNullString & AddDelimiter()
                        SD31 = vbNullString & AddDelimiter()
                    End If


                    'SD32	Details of Tax paid to Central/State Government/local authority
                    SD32 = vbNullString & AddDelimiter()
                    'SD33	Serial No	N	2	Blank in case of Annexure I
                    SD33 = vbNullString & AddDelimiter()


                    'SD34	Amount paid	N	18.02	Mandatory in case of Annexure II (repeating) if serial no is not blank and details 
                    'according to FVU Validation manual 

                    If AccYear > 2012 Then
                        If dtrow("TypeofChange").ToString.ToUpper = "A" Then
                            ' SD34 adds three amounts before formatting, each read through Val, so
                            ' a blank part counts as 0. For example, 500000 + 20000 + blank gives
                            ' 520000.00.
                            SD34 = FormatNumber(Val("" & dtrow("TaxableAmtonwhichtaxdeduct")) + Val("" & dtrow("Valueofperquisites_Us_172")) + Val("" & dtrow("Profitsinlieuofsalary_US_173_asForm12BA")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                            'SD35	Reported tax
                            SD35 = FormatNumber(Val("" & dtrow("ReportedTaxableAmtonwhichtaxdeduct")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                            'SD36	Tax deducted
                            SD36 = FormatNumber(Val("" & dtrow("TotalTaxDeducted")), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                            'SD37	Reported tax paid
                            SD37 = FormatNumber(Val("" & dtrow("ReportedAmtofTDSbyPreviousEmployer") & "") & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                            'SD38	Whether tax deducted at higher rate
                            SD38 = "" & dtrow("Whethertaxdeducted_at_higher_rate") & AddDelimiter()

                        ElseIf dtrow("TypeofChange").ToString.ToUpper = "D" Then
                            SD34 = vbNullString & AddDelimiter()
                            SD35 = vbNullString & AddDelimiter()
                            SD36 = vbNullString & AddDelimiter()
                            SD37 = vbNullString & AddDelimiter()
                            SD38 = vbNullString & AddDelimiter()
                        End If

                        ' Rent, lender and trustee details are filled only for years after 2015.
                        ' For 2013 to 2015 they are all blank, and an added row reports N for
                        ' trustee contributions.
                        If AccYear > 2015 Then
                            If dtrow("TypeofChange").ToString.ToUpper = "A" Then
                                'SD39	Whether rent payment exceeds rupees one lakh
                                SD39 = "" & dtrow("Whether_RentPayment_Exceeds_1Lakh") & AddDelimiter()

                                'SD40	PAN Count_Landlord
                                'This field will be blank only if “Whether_RentPayment_Exceeds_1Lakh” value is “N”. Mandatory if Employer category is Govt and if “Whether_RentPayment_Exceeds_1Lakh” value is “Y”. For other employer categories, may or may not be furnished by the employer, if “Whether_RentPayment_Exceeds_1Lakh” value is “Y”

                                If Trim("" & dtrow("Whether_RentPayment_Exceeds_1Lakh")) = "N" Then
                                    SD40 = "0" & AddDelimiter()
                                Else
                                    SD40 = Val(dtrow("PANCount_Landlord") & "") & AddDelimiter()
                                End If

                                'SD41	PAN_Landlord1 
                                'This field will be blank only if “Whether_RentPayment_Exceeds_1Lakh” value is “N”. Mandatory if Employer category is Govt and if “Whether_RentPayment_Exceeds_1Lakh” value is “Y”. For other employer categories, may or may not be furnished by the employer, if “Whether_RentPayment_Exceeds_1Lakh” value is “Y”.
                                SD41 = Trim("" & dtrow("PAN_Landlord1") & "") & AddDelimiter()
                                'SD42	Name_Landlord1 
                                'This field will be blank only if “Whether_RentPayment_Exceeds_1Lakh” value is “N”. Mandatory if Employer category is Govt and if “Whether_RentPayment_Exceeds_1Lakh” value is “Y”. For other employer categories, may or may not be furnished by the employer, if “Whether_RentPayment_Exceeds_1Lakh” value is “Y”.
                                SD42 = Trim("" & dtrow("Name_Landlord1") & "") & AddDelimiter()

                                'SD43	PAN_Landlord2 
                                'Not Mandatory, to be entered only if Name_Landlord2  is entered. Else should be left blank
                                SD43 = Trim("" & dtrow("PAN_Landlord2") & "") & AddDelimiter()
                                'SD44	Name_Landlord2
                                'Not Mandatory, to be entered only if Name_Landlord1  is entered. Else should be left blank
                                SD44 = Trim("" & dtrow("Name_Landlord2") & "") & AddDelimiter()

                                'SD45	PAN_Landlord3 
                                'Not Mandatory, to be entered only if Name_Landlord3  is entered. Else should be left blank.
                                SD45 = Trim("" & dtrow("PAN_Landlord3") & "") & AddDelimiter()
                                'SD46	Name_Landlord3
                                'Not Mandatory, to be entered only if Name_Landlord3 is entered. Else should be left blank.
                                SD46 = Trim("" & dtrow("Name_Landlord3") & "") & AddDelimiter()

                                'SD47	PAN_Landlord4 
                                'Not Mandatory, to be entered only if Name_Landlord4 is entered. Else should be left blank.
                                SD47 = Trim("" & dtrow("PAN_Landlord4") & "") & AddDelimiter()
                                'SD48	Name_Landlord 4
                                'Not Mandatory, to be entered only if Name_Landlord4 is entered. Else should be left blank.
                                SD48 = Trim("" & dtrow("Name_Landlord4") & "") & AddDelimiter()

                                'SD49	Whether Interest paid to lender
                                'This field will be blank only if Previous employer category is “GOVT”. Mandatory for other employer categories.
                                SD49 = "" & dtrow("Whether_Interestpaid_to_Lender") & AddDelimiter()

                                'SD50	PAN Count_Lender
                                'This field will be blank only if (a) Previous employer category is “GOVT” or (b) if Whether_Interestpaid_to_Lender = “N”. Mandatory for other employer categories if Whether_Interestpaid_to_Lender = “Y”

                                If Trim("" & dtrow("Whether_Interestpaid_to_Lender")) = "N" Then
                                    SD50 = "0" & AddDelimiter()
                                Else
                                    SD50 = "" & Val("" & dtrow("PANCount_Lender") & "") & AddDelimiter()
                                End If
                                'SD51	PAN_Lender 1
                                'This field will be blank only if (a) Previous employer category is “GOVT” or (b) if Whether_Interestpaid_to_Lender = “N”. Mandatory for other employer categories if Whether_Interestpaid_to_Lender = “Y”
                                SD51 = Trim("" & dtrow("PAN_Lender1") & "") & AddDelimiter()

                                'SD52	Name_Lender 1
                                'This field will be blank only if (a) Previous employer category is “GOVT” or (b) if Whether_Interestpaid_to_Lender = “N”. Mandatory for other employer categories if Whether_Interestpaid_to_Lender = “Y”

                                SD52 = Trim("" & dtrow("Name_Lender1") & "") & AddDelimiter()

                                'SD53	PAN_Lender 2

                                'Not Mandatory, to be entered only if Name_Lender2 is entered. Else should be left blank.
                                SD53 = Trim("" & dtrow("PAN_Lender2") & "") & AddDelimiter()
                                'SD54	Name_Lender 2
                                'Not Mandatory, to be entered only if Name_Lender2 is entered. Else should be left blank.
                                SD54 = Trim("" & dtrow("Name_Lender2") & "") & AddDelimiter()

                                'SD55	PAN_Lender 3
                                'Not Mandatory, to be entered only if Name_Lender3 is entered. Else should be left blank.
                                SD55 = Trim("" & dtrow("PAN_Lender3") & "") & AddDelimiter()
                                'SD56	Name_Lender 3

                                'Not Mandatory, to be entered only if Name_Lender3 is entered. Else should be left blank.
                                SD56 = Trim("" & dtrow("Name_Lender3") & "") & AddDelimiter()

                                'SD57	PAN_Lender 4
                                'Not Mandatory, to be entered only if Name_Lender4 is entered. Else should be left blank.
                                SD57 = Trim("" & dtrow("PAN_Lender4") & "") & AddDelimiter()
                                'SD58	Name_Lender 4
                                'Not Mandatory, to be entered only if Name_Lender4 is entered. Else should be left blank.
                                SD58 = Trim("" & dtrow("Name_Lender4") & "") & AddDelimiter()

                                'SD59	Whether contributions paid by trustees
                                'This field will be blank only if (a) Previous employer category is “GOVT” or (b) Employer category is “OTH”. Mandatory for other employer categories
                                SD59 = "" & dtrow("Whether_contributions_paid_by_trustees") & AddDelimiter()

                            ElseIf dtrow("TypeofChange").ToString.ToUpper = "D" Then
                                SD39 = vbNullString & AddDelimiter()
                                SD40 = vbNullString & AddDelimiter()
                                SD41 = vbNullString & AddDelimiter()
                                SD42 = vbNullString & AddDelimiter()
                                SD43 = vbNullString & AddDelimiter()
                                SD44 = vbNullString & AddDelimiter()
                                SD45 = vbNullString & AddDelimiter()
                                SD46 = vbNullString & AddDelimiter()
                                SD47 = vbNullString & AddDelimiter()
                                SD48 = vbNullString & AddDelimiter()
                                SD49 = vbNullString & AddDelimiter()
                                SD50 = vbNullString & AddDelimiter()
                                SD51 = vbNullString & AddDelimiter()
                                SD52 = vbNullString & AddDelimiter()
                                SD53 = vbNullString & AddDelimiter()
                                SD54 = vbNullString & AddDelimiter()
                                SD55 = vbNullString & AddDelimiter()
                                SD56 = vbNullString & AddDelimiter()
                                SD57 = vbNullString & AddDelimiter()
                                SD58 = vbNullString & AddDelimiter()
                                SD59 = vbNullString & AddDelimiter()

                            End If
                        Else
                            SD39 = vbNullString & AddDelimiter()
                            SD40 = vbNullString & AddDelimiter()
                            SD41 = vbNullString & AddDelimiter()
                            SD42 = vbNullString & AddDelimiter()
                            SD43 = vbNullString & AddDelimiter()
                            SD44 = vbNullString & AddDelimiter()
                            SD45 = vbNullString & AddDelimiter()
                            SD46 = vbNullString & AddDelimiter()
                            SD47 = vbNullString & AddDelimiter()
                            SD48 = vbNullString & AddDelimiter()
                            SD49 = vbNullString & AddDelimiter()
                            SD50 = vbNullString & AddDelimiter()
                            SD51 = vbNullString & AddDelimiter()
                            SD52 = vbNullString & AddDelimiter()
                            SD53 = vbNullString & AddDelimiter()
                            SD54 = vbNullString & AddDelimiter()
                            SD55 = vbNullString & AddDelimiter()
                            SD56 = vbNullString & AddDelimiter()
                            SD57 = vbNullString & AddDelimiter()
                            SD58 = vbNullString & AddDelimiter()
                            'SD59	Whether contributions paid by trustees
                            If AccYear > 2012 Then
                                If dtrow("TypeofChange").ToString.ToUpper = "A" Then
                                    'This field will be blank only if (a) Previous employer category is “GOVT” or (b) Employer category is “OTH”. Mandatory for other employer categories
                                    SD59 = "" & "N" & AddDelimiter()
                                Else
                                    SD59 = vbNullString & AddDelimiter()
                                End If
                            Else
                                SD59 = vbNullString & AddDelimiter()
                            End If

                        End If

                        '2013-14 SuperAnnuation Details
                        If AccYear >= 2013 Then
                            ' SD59 already holds its delimiter, so only its first character is
                            ' tested, and Y or y fills the superannuation fields. Anything else
                            ' leaves them blank. That includes the N written for 2013 to 2015 and
                            ' the blank written for deleted rows.
                            If Microsoft.VisualBasic.Left(UCase(SD59), 1) = "Y" Then
                                If dtrow("TypeofChange").ToString.ToUpper = "A" Then
                                    'SD60	Name of superannuation fund

                                    SD60 = "" & dtrow("Name_superannuationfund") & AddDelimiter()

                                    'SD61	Contributions paid during the period from

                                    Dim SAPaidFromobj As DateTime = Trim("" & dtrow("Datefrom_Contributions"))
                                    xplace2 = SAPaidFromobj.ToString("ddMMyyyy")

                                    SD61 = xplace(xplace(xplace(xplace2, "/", ""), "\", ""), "-", "") & AddDelimiter()

                                    'SD62	Contributions paid during the period to

                                    Dim SAPaidToobj As DateTime = Trim("" & dtrow("Dateto_Contributions"))
                                    xplace2 = SAPaidToobj.ToString("ddMMyyyy")

                                    SD62 = xplace(xplace(xplace(xplace2, "/", ""), "\", ""), "-", "") & AddDelimiter()

                                    'SD63	Amount paid
                                    'Not Mandatory. For little endian storage of values, N 11.02 could be used.

                                    SD63 = FormatNumber(Val("" & dtrow("AmountPaid_Contributions") & "") & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()

                                    'SD64	Rate of deduction
                                    '(not > 1) This field should always be 0.0000

                                    SD64 = FormatNumber(Val("" & dtrow("RateofDeduction") & "") & "", 4, TriState.True, TriState.False, TriState.False) & AddDelimiter()

                                    'SD65	Tax deducted

                                    SD65 = FormatNumber(Val("" & dtrow("Taxdeducted_superannuationfund") & "") & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()

                                    'SD66	Gross Total Income
                                    'This field should be equal to SD19

                                    SD66 = FormatNumber(Val("" & dtrow("GrossTotalIncome_superannuationfund") & "") & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()

                                Else
                                    SD60 = vbNullString & AddDelimiter()
                                    SD61 = vbNullString & AddDelimiter()
                                    SD62 = vbNullString & AddDelimiter()
                                    SD63 = vbNullString & AddDelimiter()
                                    SD64 = vbNullString & AddDelimiter()
                                    SD65 = vbNullString & AddDelimiter()
                                    SD66 = vbNullString & AddDelimiter()
                                End If

                            Else
                                SD60 = vbNullString & AddDelimiter()
                                SD61 = vbNullString & AddDelimiter()
                                SD62 = vbNullString & AddDelimiter()
                                SD63 = vbNullString & AddDelimiter()
                                SD64 = vbNullString & AddDelimiter()
                                SD65 = vbNullString & AddDelimiter()
                                SD66 = vbNullString & AddDelimiter()
                            End If
                        Else
                            SD60 = vbNullString & AddDelimiter()
                            SD61 = vbNullString & AddDelimiter()
                            SD62 = vbNullString & AddDelimiter()
                            SD63 = vbNullString & AddDelimiter()
                            SD64 = vbNullString & AddDelimiter()
                            SD65 = vbNullString & AddDelimiter()
                            SD66 = vbNullString & AddDelimiter()
                            SD67 = ""
                        End If

                        'SD67	Whether the employee has received any bonus from the employer during FY
                        If dtrow("TypeofChange").ToString.ToUpper = "A" Then
                            'in case of Annexure II
                            SD67 = vbNullString & AddDelimiter()
                            SD68 = vbNullString & AddDelimiter()
                            SD69 = vbNullString & AddDelimiter()
                            SD70 = vbNullString & AddDelimiter()
                            SD71 = vbNullString & AddDelimiter()
                            SD72 = vbNullString & AddDelimiter()
                            SD73 = vbNullString & AddDelimiter()
                            SD74 = vbNullString & AddDelimiter()
                            SD75 = vbNullString & AddDelimiter()
                            SD76 = vbNullString & AddDelimiter()
                            SD77 = vbNullString & AddDelimiter()
                            SD78 = vbNullString & AddDelimiter()
                            SD79 = vbNullString & AddDelimiter()

                            If AccYear >= 2010 Then
                                ' SD80 becomes 0.00 from AccYear 2023, but SD81 only from 2024.
                                ' For 2023 the line carries 0.00 and then a blank; for 2024 both
                                ' fields are 0.00.
                                If AccYear >= 2023 Then
                                    SD80 = "0.00" & AddDelimiter
                                Else

                                    SD80 = vbNullString & AddDelimiter()
                                End If
                                If AccYear > 2023 Then
                                    SD81 = "0.00" & AddDelimiter()
                                Else
                                    SD81 = vbNullString & AddDelimiter()
                                End If
                                SD82 = vbNullString & AddDelimiter()
                                SD83 = vbNullString & AddDelimiter()
                                SD84 = vbNullString & AddDelimiter()
                                SD85 = vbNullString & AddDelimiter()
                                SD86 = vbNullString & AddDelimiter()
                                SD87 = vbNullString & AddDelimiter()
                            End If


                        ElseIf dtrow("TypeofChange").ToString.ToUpper = "D" Then
                            SD67 = vbNullString & AddDelimiter()
                            SD68 = vbNullString & AddDelimiter()
                            SD69 = vbNullString & AddDelimiter()
                            SD70 = vbNullString & AddDelimiter()
                            SD71 = vbNullString & AddDelimiter()
                            SD72 = vbNullString & AddDelimiter()
                            SD73 = vbNullString & AddDelimiter()
                            SD74 = vbNullString & AddDelimiter()
                            SD75 = vbNullString & AddDelimiter()
                            SD76 = vbNullString & AddDelimiter()
                            SD77 = vbNullString & AddDelimiter()
                            SD78 = vbNullString & AddDelimiter()
                            SD79 = vbNullString & AddDelimiter()
                            If AccYear >= 2010 Then
                                ' Deleted rows follow the same year rules for SD80 and SD81 as
                                ' added rows, so both kinds of line keep the same field count.
                                If AccYear >= 2023 Then
                                    SD80 = "0.00" & AddDelimiter
                                Else

                                    SD80 = vbNullString & AddDelimiter()
                                End If
                                If AccYear > 2023 Then
                                    SD81 = "0.00" & AddDelimiter()
                                Else
                                    SD81 = vbNullString & AddDelimiter()
                                End If
                                SD82 = vbNullString & AddDelimiter()
                                SD83 = vbNullString & AddDelimiter()
                                SD84 = vbNullString & AddDelimiter()
                                SD85 = vbNullString & AddDelimiter()
                                SD86 = vbNullString & AddDelimiter()
                                SD87 = vbNullString & AddDelimiter()
                            End If

                        End If

                        If AccYear >= 2010 Then
                            ' Tabs and carriage returns are removed from the joined fields before
                            ' the newline is added, so those characters from any value never reach
                            ' the file.
                            Sd_String.Append(xplace(xplace(SD1 & SD2 & SD3 & SD4 & SD5 & SD6 & SD7 & SD8 & SD9 & SD10 & SD11 & SD12 & SD13 & SD14 & SD15 & SD16 & SD17 & SD18 & SD19 & SD20 & SD21 & SD22 & SD23 & SD24 & SD25 & SD26 & SD27 & SD28 & SD29 & SD30 & SD31 & SD32 & SD33 & SD34 & SD35 & SD36 & SD37 & SD38 & SD39 & SD40 & SD41 & SD42 & SD43 & SD44 & SD45 & SD46 & SD47 & SD48 & SD49 & SD50 & SD51 & SD52 & SD53 & SD54 & SD55 & SD56 & SD57 & SD58 & SD59 & SD60 & SD61 & SD62 & SD63 & SD64 & SD65 & SD66 & SD67 & SD68 & SD69 & SD70 & SD71 & SD72 & SD73 & SD74 & SD75 & SD76 & SD77 & SD78 & SD79 & SD80 & SD81 & SD82 & SD83 & SD84 & SD85 & SD86 & SD87, vbTab, ""), vbCr, "") & Environment.NewLine)
                        Else
                            Sd_String.Append(xplace(xplace(SD1 & SD2 & SD3 & SD4 & SD5 & SD6 & SD7 & SD8 & SD9 & SD10 & SD11 & SD12 & SD13 & SD14 & SD15 & SD16 & SD17 & SD18 & SD19 & SD20 & SD21 & SD22 & SD23 & SD24 & SD25 & SD26 & SD27 & SD28 & SD29 & SD30 & SD31 & SD32 & SD33 & SD34 & SD35 & SD36 & SD37 & SD38 & SD39 & SD40 & SD41 & SD42 & SD43 & SD44 & SD45 & SD46 & SD47 & SD48 & SD49 & SD50 & SD51 & SD52 & SD53 & SD54 & SD55 & SD56 & SD57 & SD58 & SD59 & SD60 & SD61 & SD62 & SD63 & SD64 & SD65 & SD66 & SD67 & SD68 & SD69 & SD70 & SD71 & SD72 & SD73 & SD74 & SD75 & SD76 & SD77 & SD78 & SD79, vbTab, ""), vbCr, "") & Environment.NewLine)
                        End If
                        If dtrow("TypeofChange").ToString.ToUpper = "A" Then
                            ' Only added rows get breakdown records; a deleted row produces its
                            ' single SD line and nothing else. SD4 is passed with its delimiter
                            ' attached, so the breakdown lines carry the same record number as the
                            ' salary line. The 16 details come before the deduction details,
                            ' directly after their SD line.
                            Sd_String.Append(set16Details_DT(iLineCount, BH3, SD4, savewhere, dtrow))
                            ' The running count is taken from salaryiLineCount after each helper
                            ' call, so the next line number continues from whatever the helpers
                            ' leave in that field, not from iLineCount.
                            iLineCount = salaryiLineCount
                            Sd_String.Append(setDeductionDetails_DT(iLineCount, BH3, SD4, savewhere, dtrow))
                            iLineCount = salaryiLineCount
                        End If
                    Else

                        SD31 = vbNullString & AddDelimiter()

                        'SD32	Details of Tax paid to Central/State Government/local authority
                        SD32 = vbNullString & AddDelimiter()
                        'SD33	Serial No	N	2	Blank in case of Annexure I
                        SD33 = vbNullString & AddDelimiter()


                        'SD34	Amount paid	N	18.02	Mandatory in case of Annexure II (repeating) if serial no is not blank and details 
                        'according to FVU Validation manual 

                        SD34 = vbNullString & AddDelimiter()
                        'SD35	Reported tax
                        SD35 = vbNullString & AddDelimiter()
                        'SD36	Tax deducted
                        SD36 = vbNullString & AddDelimiter()
                        'SD37	Reported tax paid
                        SD37 = vbNullString & AddDelimiter()
                        'SD38	Whether tax deducted at higher rate
                        SD38 = vbNullString & AddDelimiter()

                        SD39 = vbNullString & AddDelimiter()
                        'SD40	PAN Count_Landlord
                        'This field will be blank only if “Whether_RentPayment_Exceeds_1Lakh” value is “N”. Mandatory if Employer category is Govt and if “Whether_RentPayment_Exceeds_1Lakh” value is “Y”. For other employer categories, may or may not be furnished by the employer, if “Whether_RentPayment_Exceeds_1Lakh” value is “Y”

                        SD40 = vbNullString & AddDelimiter()
                        'SD41	PAN_Landlord1 
                        'This field will be blank only if “Whether_RentPayment_Exceeds_1Lakh” value is “N”. Mandatory if Employer category is Govt and if “Whether_RentPayment_Exceeds_1Lakh” value is “Y”. For other employer categories, may or may not be furnished by the employer, if “Whether_RentPayment_Exceeds_1Lakh” value is “Y”.
                        SD41 = vbNullString & AddDelimiter()
                        'SD42	Name_Landlord1 
                        'This field will be blank only if “Whether_RentPayment_Exceeds_1Lakh” value is “N”. Mandatory if Employer category is Govt and if “Whether_RentPayment_Exceeds_1Lakh” value is “Y”. For other employer categories, may or may not be furnished by the employer, if “Whether_RentPayment_Exceeds_1Lakh” value is “Y”.
                        SD42 = vbNullString & AddDelimiter()

                        'SD43	PAN_Landlord2 
                        'Not Mandatory, to be entered only if Name_Landlord2  is entered. Else should be left blank
                        SD43 = vbNullString & AddDelimiter()
                        'SD44	Name_Landlord2
                        'Not Mandatory, to be entered only if Name_Landlord1  is entered. Else should be left blank
                        SD44 = vbNullString & AddDelimiter()

                        'SD45	PAN_Landlord3 
                        'Not Mandatory, to be entered only if Name_Landlord3  is entered. Else should be left blank.
                        SD45 = vbNullString & AddDelimiter()
                        'SD46	Name_Landlord3
                        'Not Mandatory, to be entered only if Name_Landlord3 is entered. Else should be left blank.
                        SD46 = vbNullString & AddDelimiter()

                        'SD47	PAN_Landlord4 
                        'Not Mandatory, to be entered only if Name_Landlord4 is entered. Else should be left blank.
                        SD47 = vbNullString & AddDelimiter()
                        'SD48	Name_Landlord 4
                        'Not Mandatory, to be entered only if Name_Landlord4 is entered. Else should be left blank.
                        SD48 = vbNullString & AddDelimiter()

                        'SD49	Whether Interest paid to lender
                        'This field will be blank only if Previous employer category is “GOVT”. Mandatory for other employer categories.
                        SD49 = vbNullString & AddDelimiter()
                        'SD50	PAN Count_Lender
                        'This field will be blank only if (a) Previous employer category is “GOVT” or (b) if Whether_Interestpaid_to_Lender = “N”. Mandatory for other employer categories if Whether_Interestpaid_to_Lender = “Y”

                        SD50 = vbNullString & AddDelimiter()

                        'SD51	PAN_Lender 1
                        'This field will be blank only if (a) Previous employer category is “GOVT” or (b) if Whether_Interestpaid_to_Lender = “N”. Mandatory for other employer categories if Whether_Interestpaid_to_Lender = “Y”
                        SD51 = vbNullString & AddDelimiter()

                        'SD52	Name_Lender 1
                        'This field will be blank only if (a) Previous employer category is “GOVT” or (b) if Whether_Interestpaid_to_Lender = “N”. Mandatory for other employer categories if Whether_Interestpaid_to_Lender = “Y”

                        SD52 = vbNullString & AddDelimiter()

                        'SD53	PAN_Lender 2

                        'Not Mandatory, to be entered only if Name_Lender2 is entered. Else should be left blank.
                        SD53 = vbNullString & AddDelimiter()
                        'SD54	Name_Lender 2
                        'Not Mandatory, to be entered only if Name_Lender2 is entered. Else should be left blank.
                        SD54 = vbNullString & AddDelimiter()

                        'SD55	PAN_Lender 3
                        'Not Mandatory, to be entered only if Name_Lender3 is entered. Else should be left blank.
                        SD55 = vbNullString & AddDelimiter()
                        'SD56	Name_Lender 3

                        'Not Mandatory, to be entered only if Name_Lender3 is entered. Else should be left blank.
                        SD56 = vbNullString & AddDelimiter()

                        'SD57	PAN_Lender 4
                        'Not Mandatory, to be entered only if Name_Lender4 is entered. Else should be left blank.
                        SD57 = vbNullString & AddDelimiter()
                        'SD58	Name_Lender 4
                        'Not Mandatory, to be entered only if Name_Lender4 is entered. Else should be left blank.
                        SD58 = vbNullString & AddDelimiter()

                        'SD59	Whether contributions paid by trustees
                        'This field will be blank only if (a) Previous employer category is “GOVT” or (b) Employer category is “OTH”. Mandatory for other employer categories
                        SD59 = vbNullString & AddDelimiter()


                        'SD60	Name of superannuation fund
                        'This field will be blank only if (a) Previous employer category is “GOVT” or (b) Employer category is “OTH”. Mandatory for other employer categories
                        If AccYear > 2013 Then
                            SD60 = "N" & AddDelimiter()
                        Else
                            SD60 = vbNullString & AddDelimiter()
                        End If

                        'SD61	Contributions paid during the period from
                        SD61 = vbNullString & AddDelimiter()

                        'SD62	Contributions paid during the period to
                        SD62 = vbNullString & AddDelimiter()

                        'SD63	Amount paid
                        'Not Mandatory. For little endian storage of values, N 11.02 could be used.
                        SD63 = vbNullString & AddDelimiter()

                        'SD64	Rate of deduction
                        '(not > 1) This field should always be 0.0000
                        SD64 = vbNullString & AddDelimiter()

                        'SD65	Tax deducted
                        SD65 = vbNullString & AddDelimiter()

                        'SD66	Gross Total Income
                        'This field should be equal to SD19
                        SD66 = vbNullString & AddDelimiter()

                        'SD67	Whether the employee has received any bonus from the employer during FY
                        SD67 = vbNullString & AddDelimiter()

                        'SD68	Quantum of bonus received during the financial year

                        SD68 = vbNullString & AddDelimiter()

                        'SD69	Exempt portion of the bonus

                        SD69 = vbNullString & AddDelimiter()

                        'SD70	Taxable amount of the bonus

                        SD70 = vbNullString & AddDelimiter()

                        'SD71	Quantum of bonus deduction claimed by the employer during the current Financial Year

                        SD71 = vbNullString & AddDelimiter()

                        'SD72	Exempt Income details of Payment for change of Job on Employer contributions under Specific Relief Act, 1963 as deduction under section 80C
                        '(as Exempt Income under Chapter VIA u/s 80C)	N	

                        SD72 = vbNullString & AddDelimiter()

                        'SD73	Exempt Income details of Employer’s Contribution to Pension Scheme under VIA-80CCD(2)	N	11.02		Blank in case of Annexure I
                        SD73 = vbNullString & AddDelimiter()

                        'SD74
                        SD74 = vbNullString & AddDelimiter()

                        'SD75
                        SD75 = vbNullString & AddDelimiter()

                        'SD76
                        SD76 = vbNullString & AddDelimiter()
                        'SD77
                        SD77 = vbNullString & AddDelimiter()
                        'SD78
                        SD78 = vbNullString & AddDelimiter()
                        'SD79	Whether the employee has any other source of income other than salary (To capture IncomeHP, IncomeOS fields)	AN	1	
                        SD79 = vbNullString & AddDelimiter()

                        If AccYear >= 2023 Then
                            SD80 = "0.00" & AddDelimiter()
                        Else
                            SD80 = vbNullString & AddDelimiter()
                        End If
                        SD81 = vbNullString & AddDelimiter()
                        SD82 = vbNullString & AddDelimiter()
                        SD83 = vbNullString & AddDelimiter()
                        SD84 = vbNullString & AddDelimiter()
                        SD85 = vbNullString & AddDelimiter()
                        SD86 = vbNullString & AddDelimiter()
                        SD87 = vbNullString & AddDelimiter()


                        ' The same tab and carriage-return removal applies here. From 2010 every
                        ' field through SD87 is appended, as in the later-year layout; earlier
                        ' years stop at SD79.
                        If AccYear >= 2010 Then
                            Sd_String.Append(xplace(xplace(SD1 & SD2 & SD3 & SD4 & SD5 & SD6 & SD7 & SD8 & SD9 & SD10 & SD11 & SD12 & SD13 & SD14 & SD15 & SD16 & SD17 & SD18 & SD19 & SD20 & SD21 & SD22 & SD23 & SD24 & SD25 & SD26 & SD27 & SD28 & SD29 & SD30 & SD31 & SD32 & SD33 & SD34 & SD35 & SD36 & SD37 & SD38 & SD39 & SD40 & SD41 & SD42 & SD43 & SD44 & SD45 & SD46 & SD47 & SD48 & SD49 & SD50 & SD51 & SD52 & SD53 & SD54 & SD55 & SD56 & SD57 & SD58 & SD59 & SD60 & SD61 & SD62 & SD63 & SD64 & SD65 & SD66 & SD67 & SD68 & SD69 & SD70 & SD71 & SD72 & SD73 & SD74 & SD75 & SD76 & SD77 & SD78 & SD79 & SD80 & SD81 & SD82 & SD83 & SD84 & SD85 & SD86 & SD87, vbTab, ""), vbCr, "") & Environment.NewLine)
                        Else
                            Sd_String.Append(xplace(xplace(SD1 & SD2 & SD3 & SD4 & SD5 & SD6 & SD7 & SD8 & SD9 & SD10 & SD11 & SD12 & SD13 & SD14 & SD15 & SD16 & SD17 & SD18 & SD19 & SD20 & SD21 & SD22 & SD23 & SD24 & SD25 & SD26 & SD27 & SD28 & SD29 & SD30 & SD31 & SD32 & SD33 & SD34 & SD35 & SD36 & SD37 & SD38 & SD39 & SD40 & SD41 & SD42 & SD43 & SD44 & SD45 & SD46 & SD47 & SD48 & SD49 & SD50 & SD51 & SD52 & SD53 & SD54 & SD55 & SD56 & SD57 & SD58 & SD59 & SD60 & SD61 & SD62 & SD63 & SD64 & SD65 & SD66 & SD67 & SD68 & SD69 & SD70 & SD71 & SD72 & SD73 & SD74 & SD75 & SD76 & SD77 & SD78 & SD79, vbTab, ""), vbCr, "") & Environment.NewLine)
                        End If

                        If dtrow("TypeofChange").ToString.ToUpper = "A" Then
                            ' As in the later-year branch, the count after each breakdown call
                            ' comes from salaryiLineCount, and the 16 details precede the
                            ' deduction details.
                            Sd_String.Append(set16Details_DT(iLineCount, BH3, SD4, savewhere, dtrow))
                            iLineCount = salaryiLineCount
                            Sd_String.Append(setDeductionDetails_DT(iLineCount, BH3, SD4, savewhere, dtrow))
                            iLineCount = salaryiLineCount

                        End If

                    End If

                    ' boolCreated is only ever set here, never cleared. The first row reaching
                    ' this point sets it, because the filter leaves no row with a blank
                    ' TypeofChange.
                    If boolCreated = False Then
                        If dtrow("TypeofChange").ToString.ToUpper <> "" Then boolCreated = True Else boolCreated = False
                    End If


                End If
            Next
            ' All lines from this call are written in one step after the loop. Nothing reaches the
            ' file until every row has been built, and sw_txt must be open at this point.
            sw_txt.Write(Sd_String)

            'Clear memory.
            Sd_String.Clear()
            ' The lines reach the file only through sw_txt above. The builder is cleared before
            ' this return, so a successful call always returns an empty string.
            Return Sd_String.ToString
        Catch EX As Exception

            ' An exception in any row lands here before sw_txt.Write runs, so none of this call's
            ' lines are written. iLineCount and NewEmpSalaryRecordNo keep the increments already
            ' made for earlier rows, and the function then returns Nothing after the message box.
            MsgBox(EX.Message.ToString)

        End Try
    End Function


End Class
