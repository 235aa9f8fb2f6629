' Builds the salary detail lines of a delimited text return, one line per salary row, and returns
' them as a single string. For each SalaryInf entry from 1 to SalaryRows, the function fills the
' shared SD fields, most of which end in AddDelimiter(). AccYear chooses which fields are filled
' and which are left blank. The fields are joined into one line, and then the text from
' set16Details and the deduction detail routines for that row is appended. After each helper call,
' the running line number in iLineCount is reloaded from the shared salaryiLineCount, so the
' helpers must leave that field current.
#Region "Import"
Imports System.Data.OleDb
Imports Microsoft.VisualBasic.Compatibility
Imports System.Drawing.Printing
Imports Microsoft.VisualBasic

#End Region
Partial Public Class Frm_ExcelUtility
  Inherits System.Windows.Forms.Form
  ''' <summary>
  ''' Returns every salary row's detail line plus its helper lines, in row order. iLineCount is the
  ''' first line number to use. BH3 and savewhere are only passed on to the helpers. AccYear above
  ''' 2012 selects the wider record, and above 2015 it adds the landlord and lender fields.
  ''' </summary>
  Private Function setSalaryDetailNew(iLineCount As Double, BH3 As String, savewhere As String, AccYear As Double) As String
    Dim iCount As Double
    Dim sbDetailT As New Text.StringBuilder
    Dim SFolder As New Scripting.FileSystemObject
    Dim FromDate As Date
    Dim FromDateString As String = ""

    ' SalaryInf is read from index 1. When SalaryRows is 0 the loop does not run and the function
    ' returns an empty string.
    For iCount = 1 To SalaryRows
        '========Salary Detail File ================
        SD1 = iLineCount & AddDelimiter()
        SD2 = "SD" & AddDelimiter()
        SD3 = "1" & AddDelimiter()
        ' SD4 is the row's serial within the salary detail block. It is also passed, delimiter
        ' included, to every helper call for this row.
        SD4 = iCount & AddDelimiter()
        SD5 = "A" & AddDelimiter()
        SD6 = AddDelimiter() & ""

        SD7 = SalaryInf(iCount).EmpPAN & AddDelimiter()

        ' Only the three placeholder PAN values allow a PAN reference. Any other PAN leaves field
        ' 8 blank.
        If (UCase(Trim(SalaryInf(iCount).EmpPAN)) = "PANNOTAVBL" Or UCase(Trim(SalaryInf(iCount).EmpPAN)) = "PANAPPLIED" Or UCase(Trim(SalaryInf(iCount).EmpPAN)) = "PANINVALID") Then
            ' Val reads leading digits only. For example, "123" gives 123 and is kept, "12AB"
            ' gives 12 and is kept, and "ABC" gives 0 and leaves the field blank.
            If (Val(Trim(SalaryInf(iCount).PANRef))) > 0 Then
                ' The trimmed, upper-cased reference is passed to AddZero with a width of 10.
                SD8 = AddZero(UCase(Trim(SalaryInf(iCount).PANRef)) & "", 10) & AddDelimiter()
            Else
                SD8 = AddDelimiter() & ""
            End If
        Else
            SD8 = AddDelimiter() & ""
        End If
        SD9 = SalaryInf(iCount).EmpName & AddDelimiter()
        SD10 = SalaryInf(iCount).EmpCategory & AddDelimiter()

        ' The string is converted to Date implicitly, so a value that cannot be parsed as a date
        ' throws here and stops the whole export.
        FromDate = Trim(SalaryInf(iCount).EmpFrom)
        ' Formatting yields digits only; for example, 1 April 2015 becomes "01042015". xplace is
        ' then also applied with "/", "\" and "-" each paired with an empty string.
        FromDateString = FromDate.ToString("ddMMyyyy")
        SD11 = xplace(xplace(xplace(FromDateString, "/", ""), "\", ""), "-", "") & AddDelimiter()

        FromDate = Trim(SalaryInf(iCount).EmpTo)
        FromDateString = FromDate.ToString("ddMMyyyy")
        SD12 = xplace(xplace(xplace(FromDateString, "/", ""), "\", ""), "-", "") & AddDelimiter()

        ' This FormatNumber call shows two decimals, keeps the leading zero, writes negatives with
        ' a minus sign and uses no group separators. For example, Val("12345.6") gives "12345.60",
        ' Val("") gives "0.00", and Val("1,200") stops at the comma and gives "1.00".
        SD13 = FormatNumber(Val(SalaryInf(iCount).TotalSalary) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()

        'Salary Amount Deductions
        SD14 = AddDelimiter() & ""

        'Chapter VI Deduction Section
        SD15 = getNoDeduction16(iCount) & AddDelimiter()
        ' This line uses the same two-decimal format as the other amounts. The count before it
        ' comes from getNoDeduction16 for the same row.
        SD16 = FormatNumber(Val(SalaryInf(iCount).Total16Deduction), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()

        'Income
        SD17 = FormatNumber(Val(SalaryInf(iCount).IncomeChargeableAmount), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
        ' Each amount in this run passes through Val first, so text that is not numeric is written
        ' as "0.00" rather than raising an error.
        SD18 = FormatNumber(Val(SalaryInf(iCount).OtherIncomeandLossfromProperty) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
        SD19 = FormatNumber(Val(SalaryInf(iCount).GrossTotalIncome) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()

        'carry Forward and Set off of Losses of Previous Years
        SD20 = AddDelimiter() & ""

        'Deduction
        SD22 = FormatNumber(Val(SalaryInf(iCount).TotalDeduction_chapterVIA) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
        SD23 = FormatNumber(Val(SalaryInf(iCount).TotalTaxableIncome) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()

        'Tax
        SD24 = FormatNumber(Val(SalaryInf(iCount).IncomeTax) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
        SD25 = FormatNumber(Val(SalaryInf(iCount).Surcharge) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
        SD26 = FormatNumber(Val(SalaryInf(iCount).Cess) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
        SD27 = FormatNumber(Val(SalaryInf(iCount).Reliefus89) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
        SD28 = FormatNumber(Val(SalaryInf(iCount).NetIncomeTax) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
        ' From AccYear 2013 onward, field 29 takes the whole-year tax deducted. Earlier years take
        ' the tax deposited.
        If AccYear > 2012 Then
            SD29 = FormatNumber(Val(SalaryInf(iCount).TotalTaxDeducted_WholeYear) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
        Else
            SD29 = FormatNumber(Val(SalaryInf(iCount).TotalTaxDeposited) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
        End If
        SD30 = FormatNumber(Val(SalaryInf(iCount).Shortfall) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()

        ' This branch writes the extended layout, which ends at field 78. The Else branch ends at
        ' field 67.
        If AccYear > 2012 Then
            ' The three deductible amounts are added before formatting. For example, 100000 +
            ' 20000 + 5000 is written as "125000.00".
            SD31 = FormatNumber(Val(SalaryInf(iCount).Deductible80C) + Val(SalaryInf(iCount).Deductible80CCC) + Val(SalaryInf(iCount).Deductible80CCD_1) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
            SD32 = AddDelimiter() & ""
            SD33 = AddDelimiter() & ""
            ' The three gross salary parts are summed the same way. The same parts are written
            ' separately again in fields 67 to 69.
            SD34 = FormatNumber(Val(SalaryInf(iCount).GrossSalary_undersection_171) + Val(SalaryInf(iCount).Valueofperquisites_Us_172) + Val(SalaryInf(iCount).Profitsinlieuofsalary_US_173_asForm12BA) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
            SD35 = FormatNumber(Val(SalaryInf(iCount).ReportedTaxableAmount) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
            SD36 = FormatNumber(Val(SalaryInf(iCount).TotalTaxDeducted) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
            SD37 = FormatNumber(Val(SalaryInf(iCount).ReportedAmountofTDS) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
            SD38 = SalaryInf(iCount).TaxDeductedatHigherRate & AddDelimiter()
            ' The landlord, lender and trustee-contribution fields are only filled from AccYear
            ' 2016. Earlier years get blanks, with field 59 set to "N".
            If (AccYear > 2015) Then
                SD39 = SalaryInf(iCount).Whether_RentPayment_Exceeds_1Lakh & AddDelimiter()
                ' The test is on the trimmed value and is case-sensitive. Only "N" forces the
                ' count to "0", while anything else, including "n", uses Val of the stored count,
                ' which is 0 when empty.
                If Trim(SalaryInf(iCount).Whether_RentPayment_Exceeds_1Lakh) = "N" Then
                    SD40 = "0" & AddDelimiter()
                Else
                    SD40 = Val(SalaryInf(iCount).PANCount_Landlord) & AddDelimiter()
                End If

                SD41 = SalaryInf(iCount).PAN_Landlord1 & AddDelimiter()
                SD42 = SalaryInf(iCount).Name_Landlord1 & AddDelimiter()
                SD43 = SalaryInf(iCount).PAN_Landlord2 & AddDelimiter()
                SD44 = SalaryInf(iCount).Name_Landlord2 & AddDelimiter()
                SD45 = SalaryInf(iCount).PAN_Landlord3 & AddDelimiter()
                SD46 = SalaryInf(iCount).Name_Landlord3 & AddDelimiter()
                SD47 = SalaryInf(iCount).PAN_Landlord4 & AddDelimiter()
                SD48 = SalaryInf(iCount).Name_Landlord4 & AddDelimiter()
                SD49 = SalaryInf(iCount).Whether_Interestpaid_to_Lender & AddDelimiter()
                ' This uses the same rule as the landlord count: "N" gives "0", and otherwise Val
                ' of the lender count is used.
                If Trim(SalaryInf(iCount).Whether_Interestpaid_to_Lender) = "N" Then
                    SD50 = "0" & AddDelimiter()
                Else
                    SD50 = Val(SalaryInf(iCount).PANCount_Lender) & AddDelimiter()
                End If

                SD51 = SalaryInf(iCount).PAN_Lender1 & AddDelimiter()
                SD52 = SalaryInf(iCount).Name_Lender1 & AddDelimiter()
                SD53 = SalaryInf(iCount).PAN_Lender2 & AddDelimiter()
                SD54 = SalaryInf(iCount).Name_Lender2 & AddDelimiter()
                SD55 = SalaryInf(iCount).PAN_Lender3 & AddDelimiter()
                SD56 = SalaryInf(iCount).Name_Lender3 & AddDelimiter()
                SD57 = SalaryInf(iCount).PAN_Lender4 & AddDelimiter()
                SD58 = SalaryInf(iCount).Name_Lender4 & AddDelimiter()
                SD59 = SalaryInf(iCount).Whether_contributions_paid_by_trustees & AddDelimiter()
            Else
                SD39 = AddDelimiter() & ""
                SD40 = AddDelimiter() & ""
                SD41 = AddDelimiter() & ""
                SD42 = AddDelimiter() & ""
                SD43 = AddDelimiter() & ""
                SD44 = AddDelimiter() & ""
                SD45 = AddDelimiter() & ""
                SD46 = AddDelimiter() & ""
                SD47 = AddDelimiter() & ""
                SD48 = AddDelimiter() & ""
                SD49 = AddDelimiter() & ""
                SD50 = AddDelimiter() & ""
                SD51 = AddDelimiter() & ""
                SD52 = AddDelimiter() & ""
                SD53 = AddDelimiter() & ""
                SD54 = AddDelimiter() & ""
                SD55 = AddDelimiter() & ""
                SD56 = AddDelimiter() & ""
                SD57 = AddDelimiter() & ""
                SD58 = AddDelimiter() & ""
                ' "N" here makes the check on field 59 below fail, so fields 60 to 66 are blank
                ' for years before 2016.
                SD59 = "N" & AddDelimiter()
            End If
            If (AccYear >= 2013) Then
                ' SD59 already carries its trailing delimiter, so only its first character is
                ' tested. A value such as "y" also passes, because it is upper-cased first.
                If UCase(Strings.Left(SD59, 1)) = "Y" Then
                    SD60 = SalaryInf(iCount).Name_superannuationfund & AddDelimiter()
                    SD61 = "" & xplace(xplace(xplace(Format(Trim(SalaryInf(iCount).Datefrom_Contributions), "ddMMyyyy"), "/", ""), "\", ""), "-", "") & AddDelimiter()
                    SD62 = "" & xplace(xplace(xplace(Format(Trim(SalaryInf(iCount).Dateto_Contributions), "ddMMyyyy"), "/", ""), "\", ""), "-", "") & AddDelimiter()
                    SD63 = FormatNumber(Val(SalaryInf(iCount).AmountPaid_Contributions) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                    ' The rate is shown to four decimals. For example, 10 becomes "10.0000".
                    SD64 = FormatNumber(Val(SalaryInf(iCount).RateofDeduction) & "", 4, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                    SD65 = FormatNumber(Val(SalaryInf(iCount).Taxdeducted_superannuationfund) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                    SD66 = FormatNumber(Val(SalaryInf(iCount).GrossTotalIncome_superannuationfund) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                    SD67 = ""
                Else
                    SD60 = AddDelimiter() & ""
                    SD61 = AddDelimiter() & ""
                    SD62 = AddDelimiter() & ""
                    SD63 = AddDelimiter() & ""
                    SD64 = AddDelimiter() & ""
                    SD65 = AddDelimiter() & ""
                    SD66 = AddDelimiter() & ""
                End If
            Else
                SD60 = AddDelimiter() & ""
                SD61 = AddDelimiter() & ""
                SD62 = AddDelimiter() & ""
                SD63 = AddDelimiter() & ""
                SD64 = AddDelimiter() & ""
                SD65 = AddDelimiter() & ""
                SD66 = AddDelimiter() & ""
                SD67 = ""
            End If
            ' Field 67 is always reassigned here, whatever the superannuation branch set it to.
            SD67 = FormatNumber(Val(SalaryInf(iCount).GrossSalary_undersection_171) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
            SD68 = FormatNumber(Val(SalaryInf(iCount).Valueofperquisites_Us_172) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
            SD69 = FormatNumber(Val(SalaryInf(iCount).Profitsinlieuofsalary_US_173_asForm12BA) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
            SD70 = FormatNumber(Val(SalaryInf(iCount).TravelConcession_us_105) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
            SD71 = FormatNumber(Val(SalaryInf(iCount).Deathcumretirementgratuity_us_1010) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
            SD72 = FormatNumber(Val(SalaryInf(iCount).CommutedPension_us_1010A) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
            SD73 = FormatNumber(Val(SalaryInf(iCount).Leavesalaryencashment_us_1010AA) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
            SD74 = FormatNumber(Val(SalaryInf(iCount).HouseRentallowance_us_1013A) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
            SD75 = FormatNumber(Val(SalaryInf(iCount).OtherExemption_us_10) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
            SD76 = FormatNumber(Val(SalaryInf(iCount).TotalExemption_us_10) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
            SD77 = FormatNumber(Val(SalaryInf(iCount).Income_from_othersources) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
            SD78 = FormatNumber(Val(SalaryInf(iCount).Rebateus87A) & "", 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
            ' SD79 is set but is not part of the concatenated line below, which stops at SD78.
            SD79 = "" 'Remarks new
            '-----Salary Detail File-----
            sbDetailT.Append(xplace(xplace(SD1 & SD2 & SD3 & SD4 & SD5 & SD6 & SD7 & SD8 & SD9 & SD10 & SD11 & SD12 & SD13 & SD14 & SD15 & SD16 & SD17 & SD18 & SD19 & SD20 & SD21 & SD22 & SD23 & SD24 & SD25 & SD26 & SD27 & SD28 & SD29 & SD30 & SD31 & SD32 & SD33 & SD34 & SD35 & SD36 & SD37 & SD38 & SD39 & SD40 & SD41 & SD42 & SD43 & SD44 & SD45 & SD46 & SD47 & SD48 & SD49 & SD50 & SD51 & SD52 & SD53 & SD54 & SD55 & SD56 & SD57 & SD58 & SD59 & SD60 & SD61 & SD62 & SD63 & SD64 & SD65 & SD66 & SD67 & SD68 & SD69 & SD70 & SD71 & SD72 & SD73 & SD74 & SD75 & SD76 & SD77 & SD78, vbTab, ""), vbCr, "") & Environment.NewLine)

            'IF 16 Part B data is avaliable
            sbDetailT.Append(set16Details(iLineCount, BH3, SD4, savewhere, iCount))
            ' The shared counter is read back so that the deduction lines continue numbering after
            ' the Form 16 lines.
            iLineCount = salaryiLineCount

            'Here Set the Deduction Detail Line
            sbDetailT.Append(setDeductionDetailsNew(iLineCount, BH3, SD4, savewhere, iCount))
            ' This picks up the number of the last line the deduction routine wrote. The increment
            ' at the end of the loop then moves past it.
            iLineCount = salaryiLineCount
        Else
            ' These fields are blank in the shorter layout, so the joined line still has its fixed
            ' delimiter positions even though it ends at field 67.
            SD31 = AddDelimiter() & ""
            SD32 = AddDelimiter() & ""
            SD33 = AddDelimiter() & ""
            SD34 = AddDelimiter() & ""
            SD35 = AddDelimiter() & ""
            SD36 = AddDelimiter() & ""
            SD37 = AddDelimiter() & ""
            SD38 = AddDelimiter() & ""

            SD39 = AddDelimiter() & ""
            SD40 = AddDelimiter() & ""
            SD41 = AddDelimiter() & ""
            SD42 = AddDelimiter() & ""
            SD43 = AddDelimiter() & ""
            SD44 = AddDelimiter() & ""
            SD45 = AddDelimiter() & ""
            SD46 = AddDelimiter() & ""
            SD47 = AddDelimiter() & ""
            SD48 = AddDelimiter() & ""
            SD49 = AddDelimiter() & ""
            SD50 = AddDelimiter() & ""
            SD51 = AddDelimiter() & ""
            SD52 = AddDelimiter() & ""
            SD53 = AddDelimiter() & ""
            SD54 = AddDelimiter() & ""
            SD55 = AddDelimiter() & ""
            SD56 = AddDelimiter() & ""
            SD57 = AddDelimiter() & ""
            SD58 = AddDelimiter() & ""
            SD59 = AddDelimiter() & ""

            ' In this layout, field 60 holds "N" only when AccYear is above 2013. Otherwise it is
            ' left blank.
            If AccYear > 2013 Then
                SD60 = "N" & AddDelimiter()
            Else
                SD60 = AddDelimiter() & ""
            End If

            SD61 = AddDelimiter() & ""
            SD62 = AddDelimiter() & ""
            SD63 = AddDelimiter() & ""
            SD64 = AddDelimiter() & ""
            SD65 = AddDelimiter() & ""
            SD66 = AddDelimiter() & ""

            ' SD67 has no delimiter, so the shorter line ends right after the delimiter of field
            ' 66.
            SD67 = ""
            '-----Salary Detail File-----
            sbDetailT.Append(xplace(xplace(SD1 & SD2 & SD3 & SD4 & SD5 & SD6 & SD7 & SD8 & SD9 & SD10 & SD11 & SD12 & SD13 & SD14 & SD15 & SD16 & SD17 & SD18 & SD19 & SD20 & SD21 & SD22 & SD23 & SD24 & SD25 & SD26 & SD27 & SD28 & SD29 & SD30 & SD31 & SD32 & SD33 & SD34 & SD35 & SD36 & SD37 & SD38 & SD39 & SD40 & SD41 & SD42 & SD43 & SD44 & SD45 & SD46 & SD47 & SD48 & SD49 & SD50 & SD51 & SD52 & SD53 & SD54 & SD55 & SD56 & SD57 & SD58 & SD59 & SD60 & SD61 & SD62 & SD63 & SD64 & SD65 & SD66 & SD67, vbTab, ""), vbCr, "") & Environment.NewLine)

            'IF 16 Part B data is avaliable
            sbDetailT.Append(set16Details(iLineCount, BH3, SD4, savewhere, iCount))
            ' As in the extended layout, the counter is refreshed after the Form 16 lines.
            iLineCount = salaryiLineCount

            'Here Set the Deduction Detail Line
            iLineCount = setDeductionDetails(iLineCount, BH3, SD4, savewhere, iCount)
            sbDetailT.Append(setDeductionDetailsNew(iLineCount, BH3, SD4, savewhere, iCount))
            ' Whatever the two deduction calls return, the counter is taken from salaryiLineCount
            ' afterwards.
            iLineCount = salaryiLineCount
        End If

        ' boolCreated only moves from False to True here. Once any row has a non-empty
        ' TypeOfChange, it stays True for the remaining rows and after the function returns.
        If Not boolCreated Then
            If SalaryInf(iCount).TypeOfChange <> "" Then
                boolCreated = True
            Else
                boolCreated = False
            End If
        End If
        ' The counter advances by one per row, after the helper lines, so the next row's detail
        ' line gets the next free number.
        iLineCount = iLineCount + 1
    Next

    ' Every line in the result ends with Environment.NewLine, because each detail line had tabs
    ' and carriage returns removed before its own newline was added.
    Return sbDetailT.ToString

  End Function
End Class
