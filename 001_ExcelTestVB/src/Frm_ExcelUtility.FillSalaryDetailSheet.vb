' Copies the in-memory salary records into the spreadsheet control, choosing the target worksheet
' and its column layout from FinYear. The one method reads FinYear, SalaryCounter and salaryarray,
' none of which are declared here, so they must be filled in before the call. It shows one of
' three salary sheets and hides the other two, keeps the chosen sheet in SheetSalary, then writes
' one row per record starting at zero-based row 2. Amounts pass through Val so they land as
' numbers, a few columns are computed from several fields, and records whose PANStatus exceeds 1
' get a "NO" flag and a red font. All writes happen between BeginUpdate and EndUpdate, and any
' exception ends the run with a message box.
Imports ExcelTestVB.MdlMain
Imports ExcelTestVB.mdlData

Imports DevExpress.Spreadsheet

Imports System.Runtime.InteropServices

Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports BrasatiaDownload

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

#Region "Private Sub FillSheetSalaryDetail()"

    ''' <summary>
    ''' Chooses the salary worksheet for FinYear, shows it and hides the other two, then
    ''' writes one row for each entry of salaryarray from index 1 to SalaryCounter. Each year band
    ''' has its own column layout, and the sheet choice and the layout choice use the same
    ''' thresholds.
    ''' </summary>
    Private Sub FillSalaryDetailSheet()

        ' Errors from any step below, whether a worksheet lookup or a cell write, are caught at
        ' the end and only shown to the user; rows written before the failure stay in the sheet.
        Try

            ' This is the zero-based index of the next row to write. Starting at 2 leaves the
            ' first two rows untouched, and it goes up by one per record, so record ipointer
            ' always lands on row index ipointer + 1. For example, record 1 goes to index 2, which
            ' is row 3 in the spreadsheet's own numbering.
            Dim iserialnumber As Double = 2
            ' This is the loop index into salaryarray, running from 1 to SalaryCounter, so element
            ' 0 is never read. When SalaryCounter is below 1 no row is written, although the sheet
            ' visibility has already been changed by then.
            Dim ipointer As Double
            ' The first If sets this name in each of its three branches, so the worksheet lookup
            ' after it always has a name to use.
            Dim strSalaryDetail As String

            ' Everything inside acts on the workbook held by the spreadsheet control, so
            ' .Worksheets, .BeginUpdate and .EndUpdate all refer to that one document.
            With SpreadsheetControl1.Document
                ' BeginUpdate holds back redraw and recalculation until the EndUpdate call in
                ' the Finally block below.
                .BeginUpdate()
                ' This inner Try has no Catch. It exists only to pair EndUpdate with BeginUpdate,
                ' so an error first closes the update and then passes on to the outer handler.
                Try

                ' The three bands are 2018 and later, 2013 to 2017, and everything before 2013.
                ' The test order matters, because testing 2013 first would also catch 2018 and
                ' later. For example, FinYear 2015 fails this test and passes the next, so it gets
                ' "Salary Details New".
                If FinYear >= 2018 Then
                    .Worksheets("SalaryDetailsNew").Visible = True
                    .Worksheets("Salary Details New").Visible = False
                    .Worksheets("Salary Detail").Visible = False
                    strSalaryDetail = "SalaryDetailsNew"
                ElseIf FinYear >= 2013 Then
                    .Worksheets("Salary Details New").Visible = True
                    .Worksheets("SalaryDetailsNew").Visible = False
                    .Worksheets("Salary Detail").Visible = False
                    strSalaryDetail = "Salary Details New"
                Else
                    ' Any FinYear below 2013 falls through to the oldest sheet and, further down,
                    ' to the oldest column layout.
                    strSalaryDetail = "Salary Detail"
                    .Worksheets("SalaryDetailsNew").Visible = False
                    .Worksheets("Salary Details New").Visible = False
                    .Worksheets("Salary Detail").Visible = True
                End If

                ' SheetSalary is not a local, so the chosen sheet stays reachable after this
                ' method returns. The row loops below write through it rather than looking the
                ' sheet up by name again.
                SheetSalary = .Worksheets(strSalaryDetail)

                ' These are the same thresholds as the sheet choice above, so the layout always
                ' matches the sheet that was shown. Changing a threshold means changing both If
                ' chains together.
                If FinYear >= 2018 Then
                    ' The With target here is the worksheet, so .Cells.Item(row, column) takes
                    ' zero-based row and column indexes on that sheet.
                    With SheetSalary
                        ' Each pass writes one full row for salaryarray(ipointer), then moves
                        ' iserialnumber down by one.
                        For ipointer = 1 To SalaryCounter
                            ' record number
                            .Cells.Item(iserialnumber, 96).SetValue(salaryarray(ipointer).EmpRecordNo)

                            ' In this layout columns 0 to 6 hold identity and period fields,
                            ' PANRef sits at column 2, and column 96 holds the record number.
                            .Cells.Item(iserialnumber, 0).SetValue(salaryarray(ipointer).EmpSerial)
                            .Cells.Item(iserialnumber, 1).SetValue(salaryarray(ipointer).EmpPAN)
                            .Cells.Item(iserialnumber, 2).SetValue(salaryarray(ipointer).PANRef)
                            .Cells.Item(iserialnumber, 3).SetValue(salaryarray(ipointer).EmpName)
                            .Cells.Item(iserialnumber, 4).SetValue(salaryarray(ipointer).EmpCategory)
                            ' EmpFrom and EmpTo, like the other identity fields, are written
                            ' without Val, so each cell keeps whatever the record holds rather
                            ' than a parsed number.
                            .Cells.Item(iserialnumber, 5).SetValue(salaryarray(ipointer).EmpFrom)
                            .Cells.Item(iserialnumber, 6).SetValue(salaryarray(ipointer).EmpTo)
                            ' From here on each amount goes through Val, which reads the leading
                            ' number of the field's text. Blank text becomes 0, and every cell
                            ' receives a Double.
                            .Cells.Item(iserialnumber, 7).SetValue(Val(salaryarray(ipointer).GrossSalary_undersection_171))
                            .Cells.Item(iserialnumber, 8).SetValue(Val(salaryarray(ipointer).Valueofperquisites_Us_172))
                            .Cells.Item(iserialnumber, 9).SetValue(Val(salaryarray(ipointer).Profitsinlieuofsalary_US_173_asForm12BA))
                            .Cells.Item(iserialnumber, 10).SetValue(Val(salaryarray(ipointer).TaxableAmtonwhichtaxdeduct))
                            .Cells.Item(iserialnumber, 11).SetValue(Val(salaryarray(ipointer).ReportedTaxableAmtonwhichtaxdeduct))
                            .Cells.Item(iserialnumber, 12).SetValue(Val(salaryarray(ipointer).TotalSalary))
                            .Cells.Item(iserialnumber, 13).SetValue(Val(salaryarray(ipointer).TravelConcession_us_105))
                            .Cells.Item(iserialnumber, 14).SetValue(Val(salaryarray(ipointer).Deathcumretirementgratuity_us_1010))
                            .Cells.Item(iserialnumber, 15).SetValue(Val(salaryarray(ipointer).CommutedPension_us_1010A))
                            .Cells.Item(iserialnumber, 16).SetValue(Val(salaryarray(ipointer).Leavesalaryencashment_us_1010AA))
                            .Cells.Item(iserialnumber, 17).SetValue(Val(salaryarray(ipointer).HouseRentallowance_us_1013A))
                            .Cells.Item(iserialnumber, 18).SetValue(Val(salaryarray(ipointer).OtherExemption_us_10))
                            .Cells.Item(iserialnumber, 19).SetValue(Val(salaryarray(ipointer).TotalExemption_us_10))
                            .Cells.Item(iserialnumber, 20).SetValue(Val(salaryarray(ipointer).Deduction16ia_stddeduction))
                            .Cells.Item(iserialnumber, 21).SetValue(Val(salaryarray(ipointer).Deduction16ii))
                            .Cells.Item(iserialnumber, 22).SetValue(Val(salaryarray(ipointer).Deduction16iii))

                            ' This column is computed, not copied: the taxable amount plus the
                            ' reported amount, minus the total section 10 exemption and the three
                            ' section 16 deductions. For example, 500000 + 100000 - (20000 + 50000
                            ' + 0 + 2500) gives 527500. The result goes negative when the
                            ' subtracted items exceed the two amounts.
                            .Cells.Item(iserialnumber, 23).SetValue(Val(salaryarray(ipointer).TaxableAmtonwhichtaxdeduct) + Val(salaryarray(ipointer).ReportedTaxableAmtonwhichtaxdeduct) - (Val(salaryarray(ipointer).TotalExemption_us_10) + Val(salaryarray(ipointer).Deduction16ia_stddeduction) + Val(salaryarray(ipointer).Deduction16ii) + Val(salaryarray(ipointer).Deduction16iii)))

                            .Cells.Item(iserialnumber, 24).SetValue(Val(salaryarray(ipointer).OtherIncome))
                            .Cells.Item(iserialnumber, 25).SetValue(Val(salaryarray(ipointer).Income_from_othersources))
                            .Cells.Item(iserialnumber, 26).SetValue(Val(salaryarray(ipointer).GrossTotalIncome))

                            ' Column 27 picks one of three sources. When Deduction80C is 0,
                            ' Ded80CCE is used if it is positive, and Deductible80C otherwise. For
                            ' example, Deduction80C 0 with Ded80CCE 150000 writes 150000, while
                            ' both at 0 writes Deductible80C.
                            If Val(salaryarray(ipointer).Deduction80C) = 0 Then
                                If Val(salaryarray(ipointer).Ded80CCE) > 0 Then
                                    .Cells.Item(iserialnumber, 27).SetValue(Val(salaryarray(ipointer).Ded80CCE))
                                Else
                                    .Cells.Item(iserialnumber, 27).SetValue(Val(salaryarray(ipointer).Deductible80C))
                                End If
                            Else
                                ' Deduction80C is non-zero here. A positive value is written as it
                                ' is, and only a negative value falls back to Deductible80C.
                                If Val(salaryarray(ipointer).Deduction80C) > 0 Then
                                    .Cells.Item(iserialnumber, 27).SetValue(Val(salaryarray(ipointer).Deduction80C))
                                Else
                                    .Cells.Item(iserialnumber, 27).SetValue(Val(salaryarray(ipointer).Deductible80C))
                                End If
                            End If


                            ' Column 28 always holds Deductible80C, whichever source column 27
                            ' used.
                            .Cells.Item(iserialnumber, 28).SetValue(Val(salaryarray(ipointer).Deductible80C))

                            ' This follows the column 27 rule without the Ded80CCE step: a
                            ' positive Deduction80CCC wins, and 0 or a negative value falls back
                            ' to Deductible80CCC.
                            If Val(salaryarray(ipointer).Deduction80CCC) > 0 Then
                                .Cells.Item(iserialnumber, 29).SetValue(Val(salaryarray(ipointer).Deduction80CCC))
                            Else
                                .Cells.Item(iserialnumber, 29).SetValue(Val(salaryarray(ipointer).Deductible80CCC))
                            End If

                            ' Columns 30 to 49 write Deduction and Deductible pairs section by
                            ' section. The 80G, 80TTA and other Chapter VIA groups also put their
                            ' Qual field between the two.
                            .Cells.Item(iserialnumber, 30).SetValue(Val(salaryarray(ipointer).Deductible80CCC))
                            .Cells.Item(iserialnumber, 31).SetValue(Val(salaryarray(ipointer).Deduction80CCD_1))
                            .Cells.Item(iserialnumber, 32).SetValue(Val(salaryarray(ipointer).Deductible80CCD_1))
                            .Cells.Item(iserialnumber, 33).SetValue(Val(salaryarray(ipointer).Deduction80CCD_IB))
                            .Cells.Item(iserialnumber, 34).SetValue(Val(salaryarray(ipointer).Deductible80CCD_IB))
                            .Cells.Item(iserialnumber, 35).SetValue(Val(salaryarray(ipointer).Deduction80CCD_2))
                            .Cells.Item(iserialnumber, 36).SetValue(Val(salaryarray(ipointer).Deductible80CCD_2))
                            .Cells.Item(iserialnumber, 37).SetValue(Val(salaryarray(ipointer).Deduction80D))
                            .Cells.Item(iserialnumber, 38).SetValue(Val(salaryarray(ipointer).Deductible80D))
                            .Cells.Item(iserialnumber, 39).SetValue(Val(salaryarray(ipointer).Deduction80E))
                            .Cells.Item(iserialnumber, 40).SetValue(Val(salaryarray(ipointer).Deductible80E))
                            .Cells.Item(iserialnumber, 41).SetValue(Val(salaryarray(ipointer).Deduction80G))
                            .Cells.Item(iserialnumber, 42).SetValue(Val(salaryarray(ipointer).Qual80G))
                            .Cells.Item(iserialnumber, 43).SetValue(Val(salaryarray(ipointer).Deductible80G))
                            .Cells.Item(iserialnumber, 44).SetValue(Val(salaryarray(ipointer).Deduction80TTA))
                            .Cells.Item(iserialnumber, 45).SetValue(Val(salaryarray(ipointer).Qual80TTA))
                            .Cells.Item(iserialnumber, 46).SetValue(Val(salaryarray(ipointer).Deductible80TTA))
                            .Cells.Item(iserialnumber, 47).SetValue(Val(salaryarray(ipointer).OtherDeduction_chapterVIA))
                            .Cells.Item(iserialnumber, 48).SetValue(Val(salaryarray(ipointer).OtherQual_chapterVIA))
                            .Cells.Item(iserialnumber, 49).SetValue(Val(salaryarray(ipointer).OtherDeductible_chapterVIA))

                            ' Column 50 adds ten terms: Deductible80C, an 80CCC amount, the three
                            ' 80CCD Deductible fields, Deductible80D, Deduction80E, Deductible80G,
                            ' Deductible80TTA and OtherDeductible_chapterVIA. The two sums differ
                            ' only in the 80CCC term, which is Deductible80CCC when Deduction80C
                            ' is 0 and Deduction80CCC otherwise. The sum does not reuse the value
                            ' chosen for column 27.
                            If Val(salaryarray(ipointer).Deduction80C) = 0 Then
                                .Cells.Item(iserialnumber, 50).SetValue(Val(salaryarray(ipointer).Deductible80C) + Val(salaryarray(ipointer).Deductible80CCC) + Val(salaryarray(ipointer).Deductible80CCD_1) + Val(salaryarray(ipointer).Deductible80CCD_IB) + Val(salaryarray(ipointer).Deductible80CCD_2) + Val(salaryarray(ipointer).Deductible80D) + Val(salaryarray(ipointer).Deduction80E) + Val(salaryarray(ipointer).Deductible80G) + Val(salaryarray(ipointer).Deductible80TTA) + Val(salaryarray(ipointer).OtherDeductible_chapterVIA))
                            Else
                                .Cells.Item(iserialnumber, 50).SetValue(Val(salaryarray(ipointer).Deductible80C) + Val(salaryarray(ipointer).Deduction80CCC) + Val(salaryarray(ipointer).Deductible80CCD_1) + Val(salaryarray(ipointer).Deductible80CCD_IB) + Val(salaryarray(ipointer).Deductible80CCD_2) + Val(salaryarray(ipointer).Deductible80D) + Val(salaryarray(ipointer).Deduction80E) + Val(salaryarray(ipointer).Deductible80G) + Val(salaryarray(ipointer).Deductible80TTA) + Val(salaryarray(ipointer).OtherDeductible_chapterVIA))
                            End If

                            ' Columns 51 to 57 copy the tax computation fields unchanged.
                            ' NetIncomeTax in column 57 is also the starting figure for the
                            ' balance written to column 61.
                            .Cells.Item(iserialnumber, 51).SetValue(Val(salaryarray(ipointer).TotalTaxableIncome))
                            .Cells.Item(iserialnumber, 52).SetValue(Val(salaryarray(ipointer).IncomeTax))
                            .Cells.Item(iserialnumber, 53).SetValue(Val(salaryarray(ipointer).Rebateus87A))
                            .Cells.Item(iserialnumber, 54).SetValue(Val(salaryarray(ipointer).Surcharge))
                            .Cells.Item(iserialnumber, 55).SetValue(Val(salaryarray(ipointer).Cess))
                            .Cells.Item(iserialnumber, 56).SetValue(Val(salaryarray(ipointer).Reliefus89))
                            .Cells.Item(iserialnumber, 57).SetValue(Val(salaryarray(ipointer).NetIncomeTax))

                            ' This holds NetIncomeTax for the column 61 balance and is declared
                            ' and reset to 0 again on every pass of the loop.
                            Dim iTotaldepositedwithuslb As Double = 0
                            iTotaldepositedwithuslb = Val(salaryarray(ipointer).NetIncomeTax)

                            ' Columns 58 and 59 hold the two TDS amounts separately. Column 60
                            ' adds them together with Taxdeducted_superannuationfund.
                            .Cells.Item(iserialnumber, 58).SetValue(Val(salaryarray(ipointer).TotalAmtofTDSbyCurrentEmployer))
                            .Cells.Item(iserialnumber, 59).SetValue(Val(salaryarray(ipointer).ReportedAmtofTDSbyPreviousEmployer))

                            .Cells.Item(iserialnumber, 60).SetValue(Val(salaryarray(ipointer).TotalAmtofTDSbyCurrentEmployer) + Val(salaryarray(ipointer).ReportedAmtofTDSbyPreviousEmployer) + Val(salaryarray(ipointer).Taxdeducted_superannuationfund))

                            'ICT / total TDS deposited with us 

                            Dim iTotaldepositedwithus As Double = 0
                            ' This is the same sum as column 60, kept in a variable so that column
                            ' 61 can subtract it. For example, 20000 from the current employer,
                            ' 5000 reported from the previous one and 0 from the fund gives 25000.
                            iTotaldepositedwithus = (Val(salaryarray(ipointer).TotalAmtofTDSbyCurrentEmployer)) _
                         + (Val(salaryarray(ipointer).ReportedAmtofTDSbyPreviousEmployer)) _
                         + (Val(salaryarray(ipointer).Taxdeducted_superannuationfund))

                            ' Column 61 is NetIncomeTax minus the total deducted. With
                            ' NetIncomeTax 30000 and the 25000 above it is 5000, and it turns
                            ' negative when more was deducted than the net tax.
                            .Cells.Item(iserialnumber, 61).SetValue(Val(iTotaldepositedwithuslb - iTotaldepositedwithus))
                            ' This flag is written without Val, so it keeps its original text
                            ' instead of becoming a number.
                            .Cells.Item(iserialnumber, 62).SetValue(salaryarray(ipointer).Whethertaxdeducted_at_higher_rate)

                            ' Columns 63 to 90 carry the landlord, lender and superannuation
                            ' details, with up to four PAN and name pairs each for landlords and
                            ' lenders. All of them are copied without Val.
                            If FinYear >= 2016 Then
                                .Cells.Item(iserialnumber, 63).SetValue(salaryarray(ipointer).Whether_RentPayment_Exceeds_1Lakh)
                                .Cells.Item(iserialnumber, 64).SetValue(salaryarray(ipointer).PANCount_Landlord)
                                .Cells.Item(iserialnumber, 65).SetValue(salaryarray(ipointer).PAN_Landlord1)
                                .Cells.Item(iserialnumber, 66).SetValue(salaryarray(ipointer).Name_Landlord1)
                                .Cells.Item(iserialnumber, 67).SetValue(salaryarray(ipointer).PAN_Landlord2)
                                .Cells.Item(iserialnumber, 68).SetValue(salaryarray(ipointer).Name_Landlord2)
                                .Cells.Item(iserialnumber, 69).SetValue(salaryarray(ipointer).PAN_Landlord3)
                                .Cells.Item(iserialnumber, 70).SetValue(salaryarray(ipointer).Name_Landlord3)
                                .Cells.Item(iserialnumber, 71).SetValue(salaryarray(ipointer).PAN_Landlord4)
                                .Cells.Item(iserialnumber, 72).SetValue(salaryarray(ipointer).Name_Landlord4)
                                .Cells.Item(iserialnumber, 73).SetValue(salaryarray(ipointer).Whether_Interestpaid_to_Lender)
                                .Cells.Item(iserialnumber, 74).SetValue(salaryarray(ipointer).PANCount_Lender)
                                .Cells.Item(iserialnumber, 75).SetValue(salaryarray(ipointer).PAN_Lender1)
                                .Cells.Item(iserialnumber, 76).SetValue(salaryarray(ipointer).Name_Lender1)
                                .Cells.Item(iserialnumber, 77).SetValue(salaryarray(ipointer).PAN_Lender2)
                                .Cells.Item(iserialnumber, 78).SetValue(salaryarray(ipointer).Name_Lender2)
                                .Cells.Item(iserialnumber, 79).SetValue(salaryarray(ipointer).PAN_Lender3)
                                .Cells.Item(iserialnumber, 80).SetValue(salaryarray(ipointer).Name_Lender3)
                                .Cells.Item(iserialnumber, 81).SetValue(salaryarray(ipointer).PAN_Lender4)
                                .Cells.Item(iserialnumber, 82).SetValue(salaryarray(ipointer).Name_Lender4)
                                .Cells.Item(iserialnumber, 83).SetValue(salaryarray(ipointer).Whether_contributions_paid_by_trustees)
                                .Cells.Item(iserialnumber, 84).SetValue(salaryarray(ipointer).Name_superannuationfund)
                                .Cells.Item(iserialnumber, 85).SetValue(salaryarray(ipointer).Datefrom_Contributions)
                                .Cells.Item(iserialnumber, 86).SetValue(salaryarray(ipointer).Dateto_Contributions)
                                .Cells.Item(iserialnumber, 87).SetValue(salaryarray(ipointer).AmountPaid_Contributions)
                                .Cells.Item(iserialnumber, 88).SetValue(salaryarray(ipointer).RateofDeduction)
                                .Cells.Item(iserialnumber, 89).SetValue(salaryarray(ipointer).Taxdeducted_superannuationfund)
                                .Cells.Item(iserialnumber, 90).SetValue(salaryarray(ipointer).GrossTotalIncome_superannuationfund)
                            End If

                            'write porformas
                            If Val(salaryarray(ipointer).PANStatus) > 1 Then
                                ' A PANStatus above 1, read through Val, flags the row: column 95
                                ' gets "NO" and the PAN cell in column 1 turns red. A status of 2
                                ' flags the row, while 1, 0 or blank text does not.
                                .Cells.Item(iserialnumber, 95).SetValue("NO")
                                .Cells.Item(iserialnumber, 1).Font.Color = Drawing.Color.Red
                            Else
                                ' An unflagged row gets an empty string in column 95 rather than
                                ' being left alone, so an earlier "NO" in that cell does not
                                ' survive.
                                .Cells.Item(iserialnumber, 95).SetValue("")
                            End If
                            '<----end of writing porformas----->
                            iserialnumber = iserialnumber + 1
                        Next ipointer
                    End With
                ElseIf FinYear >= 2013 Then
                    ' The 2013 to 2017 layout has no PANRef column, so EmpName sits in column 2.
                    ' Amounts start at column 6 with no section 17 or section 10 breakdown, and
                    ' the record number and raw PANStatus go to columns 80 and 81.
                    With SheetSalary
                        For ipointer = 1 To SalaryCounter
                            .Cells.Item(iserialnumber, 0).SetValue(salaryarray(ipointer).EmpSerial)
                            .Cells.Item(iserialnumber, 1).SetValue(salaryarray(ipointer).EmpPAN)
                            .Cells.Item(iserialnumber, 2).SetValue(salaryarray(ipointer).EmpName)
                            .Cells.Item(iserialnumber, 3).SetValue(salaryarray(ipointer).EmpCategory)
                            .Cells.Item(iserialnumber, 4).SetValue(salaryarray(ipointer).EmpFrom)
                            .Cells.Item(iserialnumber, 5).SetValue(salaryarray(ipointer).EmpTo)
                            .Cells.Item(iserialnumber, 6).SetValue(Val(salaryarray(ipointer).TaxableAmtonwhichtaxdeduct))
                            .Cells.Item(iserialnumber, 7).SetValue(Val(salaryarray(ipointer).ReportedTaxableAmtonwhichtaxdeduct))
                            .Cells.Item(iserialnumber, 8).SetValue(Val(salaryarray(ipointer).TotalSalary))
                            .Cells.Item(iserialnumber, 9).SetValue(Val(salaryarray(ipointer).Deduction16ii))
                            .Cells.Item(iserialnumber, 10).SetValue(Val(salaryarray(ipointer).Deduction16iii))
                            If FinYear >= 2018 Then
                                .Cells.Item(iserialnumber, 11).SetValue(Val(salaryarray(ipointer).Deduction16ia_stddeduction))
                            End If

                            ' Column 12 is TotalSalary less the two section 16 deductions. For
                            ' example, 400000 - (2400 + 2500) gives 395100.
                            .Cells.Item(iserialnumber, 12).SetValue((Val(salaryarray(ipointer).TotalSalary)) - ((Val(salaryarray(ipointer).Deduction16ii)) + (Val(salaryarray(ipointer).Deduction16iii))))
                            .Cells.Item(iserialnumber, 13).SetValue(Val(salaryarray(ipointer).OtherIncome))
                            .Cells.Item(iserialnumber, 14).SetValue(Val(salaryarray(ipointer).GrossTotalIncome))

                            Dim dTempValine As Double
                            dTempValine = Val(.Cells(iserialnumber, 11).DisplayText & "") + Val(salaryarray(ipointer).OtherIncome)
                            .Cells.Item(iserialnumber, 15).SetValue(dTempValine)

                            .Cells.Item(iserialnumber, 15).SetValue(Val(salaryarray(ipointer).Ded80CCE))
                            ' Columns 16 to 28 are copied straight from the record, including
                            ' TotalTaxDeposited and Shortfall. No balance is computed in this
                            ' layout, unlike column 61 of the newest one.
                            .Cells.Item(iserialnumber, 16).SetValue(Val(salaryarray(ipointer).Ded80CCF))
                            .Cells.Item(iserialnumber, 17).SetValue(Val(salaryarray(ipointer).OtherDeduction))
                            .Cells.Item(iserialnumber, 18).SetValue(Val(salaryarray(ipointer).TotalDeductionsChapterVIA))
                            .Cells.Item(iserialnumber, 19).SetValue(Val(salaryarray(ipointer).TotalTaxableIncome))
                            .Cells.Item(iserialnumber, 20).SetValue(Val(salaryarray(ipointer).IncomeTax))
                            .Cells.Item(iserialnumber, 21).SetValue(Val(salaryarray(ipointer).Surcharge))
                            .Cells.Item(iserialnumber, 22).SetValue(Val(salaryarray(ipointer).Cess))
                            .Cells.Item(iserialnumber, 23).SetValue(Val(salaryarray(ipointer).Reliefus89))
                            .Cells.Item(iserialnumber, 24).SetValue(Val(salaryarray(ipointer).NetIncomeTax))
                            .Cells.Item(iserialnumber, 25).SetValue(Val(salaryarray(ipointer).TotalTaxDeposited))
                            .Cells.Item(iserialnumber, 26).SetValue(Val(salaryarray(ipointer).ReportedAmtofTDSbyPreviousEmployer))
                            .Cells.Item(iserialnumber, 27).SetValue(Val(salaryarray(ipointer).TotalAmtofTDSbyCurrentEmployer))
                            .Cells.Item(iserialnumber, 28).SetValue(Val(salaryarray(ipointer).Shortfall))
                            ' Columns 29 and 30 are written without Val, so GrossTotalIncome lands
                            ' in column 30 in its raw form while column 14 holds its parsed value.
                            .Cells.Item(iserialnumber, 29).SetValue(salaryarray(ipointer).Whethertaxdeducted_at_higher_rate)
                            .Cells.Item(iserialnumber, 30).SetValue(salaryarray(ipointer).GrossTotalIncome)

                            ' Within this band the test splits the years. 2016 and 2017 also get
                            ' the landlord, lender and superannuation details in columns 31 to 58,
                            ' while 2013 to 2015 leave those columns as they were.
                            If FinYear >= 2016 Then
                                .Cells.Item(iserialnumber, 31).SetValue(salaryarray(ipointer).Whether_RentPayment_Exceeds_1Lakh)
                                .Cells.Item(iserialnumber, 32).SetValue(salaryarray(ipointer).PANCount_Landlord)
                                .Cells.Item(iserialnumber, 33).SetValue(salaryarray(ipointer).PAN_Landlord1)
                                .Cells.Item(iserialnumber, 34).SetValue(salaryarray(ipointer).Name_Landlord1)
                                .Cells.Item(iserialnumber, 35).SetValue(salaryarray(ipointer).PAN_Landlord2)
                                .Cells.Item(iserialnumber, 36).SetValue(salaryarray(ipointer).Name_Landlord2)
                                .Cells.Item(iserialnumber, 37).SetValue(salaryarray(ipointer).PAN_Landlord3)
                                .Cells.Item(iserialnumber, 38).SetValue(salaryarray(ipointer).Name_Landlord3)
                                .Cells.Item(iserialnumber, 39).SetValue(salaryarray(ipointer).PAN_Landlord4)
                                .Cells.Item(iserialnumber, 40).SetValue(salaryarray(ipointer).Name_Landlord4)
                                .Cells.Item(iserialnumber, 41).SetValue(salaryarray(ipointer).Whether_Interestpaid_to_Lender)
                                .Cells.Item(iserialnumber, 42).SetValue(salaryarray(ipointer).PANCount_Lender)
                                .Cells.Item(iserialnumber, 43).SetValue(salaryarray(ipointer).PAN_Lender1)
                                .Cells.Item(iserialnumber, 44).SetValue(salaryarray(ipointer).Name_Lender1)
                                .Cells.Item(iserialnumber, 45).SetValue(salaryarray(ipointer).PAN_Lender2)
                                .Cells.Item(iserialnumber, 46).SetValue(salaryarray(ipointer).Name_Lender2)
                                .Cells.Item(iserialnumber, 47).SetValue(salaryarray(ipointer).PAN_Lender3)
                                .Cells.Item(iserialnumber, 48).SetValue(salaryarray(ipointer).Name_Lender3)
                                .Cells.Item(iserialnumber, 49).SetValue(salaryarray(ipointer).PAN_Lender4)
                                .Cells.Item(iserialnumber, 50).SetValue(salaryarray(ipointer).Name_Lender4)
                                .Cells.Item(iserialnumber, 51).SetValue(salaryarray(ipointer).Whether_contributions_paid_by_trustees)
                                .Cells.Item(iserialnumber, 52).SetValue(salaryarray(ipointer).Name_superannuationfund)
                                .Cells.Item(iserialnumber, 53).SetValue(salaryarray(ipointer).Datefrom_Contributions)
                                .Cells.Item(iserialnumber, 54).SetValue(salaryarray(ipointer).Dateto_Contributions)
                                .Cells.Item(iserialnumber, 55).SetValue(salaryarray(ipointer).AmountPaid_Contributions)
                                .Cells.Item(iserialnumber, 56).SetValue(salaryarray(ipointer).RateofDeduction)
                                .Cells.Item(iserialnumber, 57).SetValue(salaryarray(ipointer).Taxdeducted_superannuationfund)
                                .Cells.Item(iserialnumber, 58).SetValue(salaryarray(ipointer).GrossTotalIncome_superannuationfund)
                            End If
                            ' The record number and PANStatus are written for every record,
                            ' flagged or not. PANStatus goes in raw, while the flag test below
                            ' parses it with Val.
                            .Cells.Item(iserialnumber, 80).SetValue(salaryarray(ipointer).EmpRecordNo)
                            ' record number
                            .Cells.Item(iserialnumber, 81).SetValue(salaryarray(ipointer).PANStatus)
                            'write porformas
                            If Val(salaryarray(ipointer).PANStatus) > 1 Then

                                ' A flagged row gets "NO" in column 61 and a red EmpName cell in
                                ' column 2. This branch has no Else, so an unflagged row leaves
                                ' column 61 as it was.
                                .Cells(iserialnumber, 61).SetValue("NO")
                                .Cells(iserialnumber, 2).Font.Color = Drawing.Color.Red

                            End If
                            '<----end of writing porformas----->
                            iserialnumber = iserialnumber + 1
                        Next ipointer
                    End With
                Else
                    ' The pre-2013 layout keeps PANRef in column 2. It writes the record number
                    ' through Val at column 49 and the raw PANStatus at column 50.
                    With SheetSalary
                        For ipointer = 1 To SalaryCounter
                            .Cells.Item(iserialnumber, 0).SetValue(salaryarray(ipointer).EmpSerial)
                            .Cells.Item(iserialnumber, 1).SetValue(salaryarray(ipointer).EmpPAN)
                            .Cells.Item(iserialnumber, 2).SetValue(salaryarray(ipointer).PANRef)
                            .Cells.Item(iserialnumber, 3).SetValue(salaryarray(ipointer).EmpName)
                            .Cells.Item(iserialnumber, 4).SetValue(salaryarray(ipointer).EmpCategory)
                            .Cells.Item(iserialnumber, 5).SetValue(salaryarray(ipointer).EmpFrom)
                            .Cells.Item(iserialnumber, 6).SetValue(salaryarray(ipointer).EmpTo)
                            .Cells.Item(iserialnumber, 7).SetValue(Val(salaryarray(ipointer).TotalSalary))
                            .Cells.Item(iserialnumber, 8).SetValue(Val(salaryarray(ipointer).Deduction16ii))
                            .Cells.Item(iserialnumber, 9).SetValue(Val(salaryarray(ipointer).Deduction16iii))

                            ' Column 10 is the sum of the two section 16 deductions, for example
                            ' 2400 + 2500 = 4900.
                            .Cells.Item(iserialnumber, 10).SetValue(Val(salaryarray(ipointer).Deduction16ii) + Val(salaryarray(ipointer).Deduction16iii))
                            ' Column 11 reads column 10 back through its display text and Val
                            ' instead of recomputing the sum. With TotalSalary 400000 and the 4900
                            ' above it gives 395100.
                            .Cells.Item(iserialnumber, 11).SetValue(Val(salaryarray(ipointer).TotalSalary) - Val(.Cells(iserialnumber, 10).DisplayText))
                            .Cells.Item(iserialnumber, 12).SetValue(Val(salaryarray(ipointer).OtherIncome))
                            .Cells.Item(iserialnumber, 13).SetValue(Val(salaryarray(ipointer).GrossTotalIncome))
                            Dim dTempValine As Double
                            dTempValine = (Val(.Cells(iserialnumber, 11).DisplayText)) + Val(salaryarray(ipointer).OtherIncome)
                            .Cells.Item(iserialnumber, 14).SetValue(Val(dTempValine))

                            .Cells.Item(iserialnumber, 14).SetValue(Val(salaryarray(ipointer).Ded80CCE))
                            ' Columns 15 to 25 copy deduction totals and tax figures. Shortfall
                            ' comes from the record rather than being computed.
                            .Cells.Item(iserialnumber, 15).SetValue(Val(salaryarray(ipointer).Ded80CCF))
                            .Cells.Item(iserialnumber, 16).SetValue(Val(salaryarray(ipointer).OtherDeduction))
                            .Cells.Item(iserialnumber, 17).SetValue(Val(salaryarray(ipointer).TotalDeductionsChapterVIA))
                            .Cells.Item(iserialnumber, 18).SetValue(Val(salaryarray(ipointer).TotalTaxableIncome))
                            .Cells.Item(iserialnumber, 19).SetValue(Val(salaryarray(ipointer).IncomeTax))
                            .Cells.Item(iserialnumber, 20).SetValue(Val(salaryarray(ipointer).Surcharge))
                            .Cells.Item(iserialnumber, 21).SetValue(Val(salaryarray(ipointer).Cess))
                            .Cells.Item(iserialnumber, 22).SetValue(Val(salaryarray(ipointer).Reliefus89))
                            .Cells.Item(iserialnumber, 23).SetValue(Val(salaryarray(ipointer).NetIncomeTax))
                            .Cells.Item(iserialnumber, 24).SetValue(Val(salaryarray(ipointer).TotalTaxDeposited))
                            .Cells.Item(iserialnumber, 25).SetValue(Val(salaryarray(ipointer).Shortfall))

                            ' Column 26 repeats GrossTotalIncome, which was already written to
                            ' column 13.
                            .Cells.Item(iserialnumber, 26).SetValue(Val(salaryarray(ipointer).GrossTotalIncome))
                            .Cells.Item(iserialnumber, 49).SetValue(Val(salaryarray(ipointer).EmpRecordNo)) ' record number

                            .Cells.Item(iserialnumber, 50).SetValue(salaryarray(ipointer).PANStatus)
                            If Val(salaryarray(ipointer).PANStatus) > 1 Then

                                ' In this layout the "NO" flag and the red font go on the same
                                ' cell, column 29, instead of on the PAN or name cell.
                                .Cells.Item(iserialnumber, 29).SetValue("NO")
                                .Cells.Item(iserialnumber, 29).Font.Color = Drawing.Color.Red

                            Else
                                ' Unflagged rows get an empty string in column 29, matching what
                                ' column 95 gets in the newest layout.
                                .Cells.Item(iserialnumber, 29).SetValue("")
                            End If
                            ' The row advances after each record in all three layouts, so every
                            ' loop leaves iserialnumber at SalaryCounter + 2.
                            iserialnumber = iserialnumber + 1
                        Next ipointer
                    End With
                End If
                Finally
                ' This Finally sits inside the outer Try, so EndUpdate runs before the Catch below
                ' shows any message. The pending update is therefore closed even when a write
                ' fails part way.
                .EndUpdate()
                End Try
            End With

        Catch ex As Exception
            ' Only the message text is shown and the error is not rethrown, so the caller gets no
            ' sign that the fill stopped part way.
            MsgBox(ex.Message)
        End Try
    End Sub
#End Region
End Class
