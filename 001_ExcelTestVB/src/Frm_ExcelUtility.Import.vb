Imports System.IO

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

#Region "Import consolidated file"

    ''' <summary>
    ''' The consolidated file is read first because that read clears and refills every record the
    ''' Fill steps use, and a failed read stops the import. The salary sheet is filled only when the
    ''' period, trimmed and upper-cased, is Q4.
    ''' </summary>
    Private Sub Import24Q()
        If ReadConsolidatedFile() = False Then Exit Sub
        FillExcelSheet()
        FillChallanDetailSheet24Q()
        FillDeducteeDetailSheet24Q()
        If UCase(Trim(Deductordetails.Period)) = "Q4" Then
            FillSalaryDetailSheet()
        End If
    End Sub

    ''' <summary>
    ''' Same read-then-fill order as Import24Q, with the 27EQ deductee layout and no salary sheet.
    ''' </summary>
    Private Sub Import27EQ()
        If ReadConsolidatedFile() = False Then Exit Sub
        FillExcelSheet()
        FillChallanDetailSheet()
        FillDeducteeDetailSheet27EQ()
    End Sub

    ''' <summary>
    ''' Same read-then-fill order, with the generic challan and deductee sheets.
    ''' </summary>
    Private Sub Import2627()
        If ReadConsolidatedFile() = False Then Exit Sub
        FillExcelSheet()
        FillChallanDetailSheet()
        FillDeducteeDetailSheet()
    End Sub

    ''' <summary>
    ''' Reads the consolidated statement SaveConsilidat into the records the Fill pieces write:
    ''' FHH, Deductordetails, challandetails, partyArray and salaryarray (1-based). Field n of a
    ''' record is f(n), numbered as the text-file writers number them (FH, BH BatchHeader, CD
    ''' ChallanDetailC2, DD DeducteeDetail24Q/26Q/27Q/27EQ, SD SalaryDetailForC4NewDT, S16
    ''' Form16Details, C6A DeductionDetailsNewDT). False, after the message, when the
    ''' file is not a consolidated statement of FormName.
    ''' </summary>
    Private Function ReadConsolidatedFile() As Boolean
        ' Starts empty so that a missing or unselected file gives zero loop passes and then fails
        ' the check after the loop with the message.
        Dim lines() As String = {}
        Dim f() As String
        ' Stays -1 until the first CD record. DD records use it to reach the current challan, and
        ' the final check needs it to be at least 0.
        Dim iChallan As Integer = -1
        ' Set by each BH record, so only the last BH decides whether the file belongs to FormName.
        Dim isForm As Boolean = False

        ' The button can import with no file given at the start: it is asked for as Validate does.
        If Not File.Exists(SaveConsilidat) Then
            Dim dg As New OpenFileDialog With {.Title = "Select Consolidated TDS/FVU File", .Filter = "TDS File|*.TDS| FVU File|*.FVU"}
            ' Cancelling leaves SaveConsilidat unchanged, so a path that still does not exist is
            ' not read.
            If dg.ShowDialog() = DialogResult.OK Then SaveConsilidat = dg.FileName
        End If
        If File.Exists(SaveConsilidat) Then lines = File.ReadAllLines(SaveConsilidat)

        ' Cleared before parsing so that every Return False path leaves it False.
        ImportSuccess = False

        ' Each array is reset to one slot at index 0. Challans and deductees fill from index 0,
        ' while salary records start at index 1 and leave slot 0 unused.
        ReDim challandetails(0), partyArray(0), salaryarray(0)
        ' The counters restart with the arrays, because the loop uses them as indexes into those
        ' arrays.
        NumberOfChallan = 0 : partyCounter = 0 : SalaryCounter = 0
        ' Clears the header and deductor records so that nothing read by an earlier import is
        ' carried into this one.
        Deductordetails = Nothing : FHH = Nothing

        For Each sLine As String In lines
            ' The leading delimiter makes f(1) the line number and f(2) the record type.
            f = Split("^" & sLine, "^")
            ' Fld returns "" for a line too short to have field 2, so blank or broken lines match
            ' no Case and are skipped.
            Select Case Fld(f, 2)
                Case "FH"
                    FHH.f3 = Fld(f, 3)
                    FHH.F7 = Fld(f, 7)
                    ' Holds the count of all lines in the file, not just one record type.
                    FHH.F10 = CStr(lines.Length)
                    FHH.FlagConsolidated = "TRUE"
                    FHH.HashValueConsolidated = Fld(f, 18)
                Case "BH"
                    ' An exact, case-sensitive match of the trimmed field 5 against FormName.
                    isForm = Fld(f, 5) = FormName
                    With Deductordetails
                        .ExptChallanNo = Fld(f, 4)
                        .ReceiptNoofOriginalReturn = Fld(f, 8)
                        .PreviousReceiptNo = Fld(f, 9)
                        .LastTANNO = Fld(f, 12)
                        .TANNo = Fld(f, 13)
                        .PANNo = Fld(f, 15)
                        .Assessmentyear = Fld(f, 16)
                        .FinancialYear = Fld(f, 17)
                        .Period = Fld(f, 18)
                        .NameOFDeductor = Fld(f, 19)
                        .DeductorBranch = Fld(f, 20)
                        .DeductorAdd1 = Fld(f, 21)
                        .DeductorAdd2 = Fld(f, 22)
                        .DeductorAdd3 = Fld(f, 23)
                        .DeductorAdd4 = Fld(f, 24)
                        .DeductorAdd5 = Fld(f, 25)
                        ' Val and CStr turn a padded code into its plain number before the lookup:
                        ' "09" becomes "9", and a blank field becomes "0".
                        .DeductorState = GetStateName(CStr(Val(Fld(f, 26))))
                        .DeductorPinCode = Fld(f, 27)
                        .DeductorEmailID = Fld(f, 28)
                        .DeductorSTD = Fld(f, 29)
                        .DeductorTelePhone = Fld(f, 30)
                        .DeductorChAddress = Fld(f, 31)
                        .DeductorType = Fld(f, 32)
                        .RespName = Fld(f, 33)
                        .RespDesig = Fld(f, 34)
                        .RespAdd1 = Fld(f, 35)
                        .RespAdd2 = Fld(f, 36)
                        .RespAdd3 = Fld(f, 37)
                        .RespAdd4 = Fld(f, 38)
                        .RespAdd5 = Fld(f, 39)
                        .RespState = GetStateName(CStr(Val(Fld(f, 40))))
                        .RespPIN = Fld(f, 41)
                        .RespEmail = Fld(f, 42)
                        .MobileNo = Fld(f, 43)
                        .RespSTD = Fld(f, 44)
                        .RespTelephone = Fld(f, 45)
                        .ChngAddResp = Fld(f, 46)
                        .PAOCode = Fld(f, 55)
                        .DDOCode = Fld(f, 56)
                        .Ministry = Fld(f, 57)
                        .OtherMinistry = Fld(f, 58)
                        .PANNo_RespPerson = Fld(f, 59)
                        .PAORegNo = Fld(f, 60)
                        .DDORegNo = Fld(f, 61)
                        .AIN_number = Fld(f, 68)
                        .GSTN_Deductor = Fld(f, 69)
                    End With
                Case "CD"
                    ' Incremented before the resize, so the first CD lands in index 0 and
                    ' overwrites the empty slot left by the reset.
                    iChallan = iChallan + 1
                    ReDim Preserve challandetails(iChallan)
                    With challandetails(iChallan)
                        .SerialNo = Fld(f, 4)
                        .Line4 = Fld(f, 5)
                        ' The next expected deductee number is the count in field 5 plus one. For
                        ' example, "12" gives "13" and a blank field gives "1".
                        .ExptDeducteeSrNo = CStr(Val(Fld(f, 5)) + 1)
                        .BranchChallanNo = Fld(f, 12)
                        .VoucherNo = Fld(f, 14)
                        .BranchCode = Fld(f, 16)
                        .dateOfPayment = TextToDate(Fld(f, 18), "dd'/'MM'/'yyyy")
                        .TaxSection = SectionOfCode(Fld(f, 21))
                        .RateAmount = Fld(f, 22)
                        .SurchargeAmount = Fld(f, 23)
                        .CessAmount = Fld(f, 24)
                        .InterestAmt = Fld(f, 25)
                        .Others = Fld(f, 26)
                        .TotalTaxAmt = Fld(f, 27)
                        .AmountDeducted = Fld(f, 29)
                        ' Total tax (field 27) minus the amount deducted (field 29). For example,
                        ' 5000 and 4200 give "800"; a blank field counts as 0.
                        .BalanceChallanAmt = CStr(Val(Fld(f, 27)) - Val(Fld(f, 29)))
                        .InterestAmtthisChallan = Fld(f, 34)
                        .OtherAmtthisChallan = Fld(f, 35)
                        .OthChqno = Fld(f, 36)
                        .BookEntry = Fld(f, 37)
                        .Remarks = Fld(f, 38)
                        .Latefee = Fld(f, 39)
                        .MinorHead = Fld(f, 40)
                        ' Matching status (M, U, P, O) of the statement, after the minor head.
                        .ChallanMatchingInd = Fld(f, 41)
                    End With
                Case "DD"
                    ' partyCounter is used as the index and only then incremented. Entries
                    ' therefore run from 0 to partyCounter-1, and partyCounter ends as the
                    ' deductee count.
                    ReDim Preserve partyArray(partyCounter)
                    With partyArray(partyCounter)
                        .taxdepno = Fld(f, 4)
                        .SrNo = Fld(f, 5)
                        .DDSerialNum = Fld(f, 5)
                        .DeducteeCode = Fld(f, 8)
                        .status = Fld(f, 8)
                        .PANNo = Fld(f, 10)
                        .PANREFNO = Fld(f, 12)
                        .Line7 = Fld(f, 12)
                        .pname = Fld(f, 13)
                        .RateAmount = Fld(f, 14)
                        .SurchargeAmount = Fld(f, 15)
                        .CessAmount = Fld(f, 16)
                        .TotalTDS = Fld(f, 17)
                        .AmountPaid = Fld(f, 19)
                        .AmtOfTax = Fld(f, 22)
                        ' The Fill pieces turn these with CDate, so they are written in a form every
                        ' culture reads.
                        .DteAmountPaid = TextToDate(Fld(f, 23), "yyyy-MM-dd")
                        .DteOfDeduction = TextToDate(Fld(f, 24), "yyyy-MM-dd")
                        .dteofdeposit = TextToDate(Fld(f, 25), "yyyy-MM-dd")
                        .RateOfTax = Fld(f, 26)
                        .GrossUpIndicator = Fld(f, 27)
                        .Line27 = Fld(f, 27)
                        .PaidbyBookEntry = Fld(f, 28)
                        .Reason = Fld(f, 30)
                        .Line29 = Fld(f, 30)
                        .CollecteeNonResident = Fld(f, 31)
                        .Permanent_Establishment_India = Fld(f, 32)
                        .SectionDetail = SectionOfCode(Fld(f, 33))
                        .CertificateNo = Fld(f, 34)
                        .TDSCODE = Fld(f, 35)
                        .Remittancecode = Fld(f, 36)
                        .AckNoForm15CA = Fld(f, 37)
                        .CountryCode = Fld(f, 38)
                        .Email_Id = Fld(f, 39)
                        .Contact_No = Fld(f, 40)
                        .block1 = Fld(f, 41)
                        .TIN_UID = Fld(f, 42)
                        ' From the statement's own section code when the challan holds none.
                        If iChallan >= 0 AndAlso challandetails(iChallan).TaxSection = "" Then challandetails(iChallan).TaxSection = .SectionDetail
                    End With
                    partyCounter = partyCounter + 1
                Case "SD"
                    ' Incremented before the resize, so salary records occupy indexes 1 to
                    ' SalaryCounter and the counter equals their number.
                    SalaryCounter = SalaryCounter + 1
                    ReDim Preserve salaryarray(SalaryCounter)
                    With salaryarray(SalaryCounter)
                        .EmpRecordNo = Fld(f, 4)
                        .EmpSerial = Fld(f, 4)
                        .EmpPAN = Fld(f, 7)
                        .PANRef = Fld(f, 8)
                        .EmpName = Fld(f, 9)
                        .EmpCategory = Fld(f, 10)
                        .EmpFrom = TextToDate(Fld(f, 11), "dd'/'MM'/'yyyy")
                        .EmpTo = TextToDate(Fld(f, 12), "dd'/'MM'/'yyyy")
                        .TotalSalary = Fld(f, 13)
                        .Total16Deduction = Fld(f, 16)
                        .IncomeChargeableAmount = Fld(f, 17)
                        .OtherIncome = Fld(f, 18)
                        .OtherIncomeandLossfromProperty = Fld(f, 18)
                        .GrossTotalIncome = Fld(f, 19)
                        .TotalDeduction_chapterVIA = Fld(f, 22)
                        .TotalTaxableIncome = Fld(f, 23)
                        .IncomeTax = Fld(f, 24)
                        .Surcharge = Fld(f, 25)
                        .Cess = Fld(f, 26)
                        .Reliefus89 = Fld(f, 27)
                        .NetIncomeTax = Fld(f, 28)
                        .TotalTaxDeducted_WholeYear = Fld(f, 29)
                        .Shortfall = Fld(f, 30)
                        .TaxableAmtonwhichtaxdeduct = Fld(f, 34)
                        .ReportedTaxableAmtonwhichtaxdeduct = Fld(f, 35)
                        .TotalAmtofTDSbyCurrentEmployer = Fld(f, 36)
                        .ReportedAmtofTDSbyPreviousEmployer = Fld(f, 37)
                        .Whethertaxdeducted_at_higher_rate = Fld(f, 38)
                        .Whether_RentPayment_Exceeds_1Lakh = Fld(f, 39)
                        .PANCount_Landlord = Fld(f, 40)
                        .PAN_Landlord1 = Fld(f, 41)
                        .Name_Landlord1 = Fld(f, 42)
                        .PAN_Landlord2 = Fld(f, 43)
                        .Name_Landlord2 = Fld(f, 44)
                        .PAN_Landlord3 = Fld(f, 45)
                        .Name_Landlord3 = Fld(f, 46)
                        .PAN_Landlord4 = Fld(f, 47)
                        .Name_Landlord4 = Fld(f, 48)
                        .Whether_Interestpaid_to_Lender = Fld(f, 49)
                        .PANCount_Lender = Fld(f, 50)
                        .PAN_Lender1 = Fld(f, 51)
                        .Name_Lender1 = Fld(f, 52)
                        .PAN_Lender2 = Fld(f, 53)
                        .Name_Lender2 = Fld(f, 54)
                        .PAN_Lender3 = Fld(f, 55)
                        .Name_Lender3 = Fld(f, 56)
                        .PAN_Lender4 = Fld(f, 57)
                        .Name_Lender4 = Fld(f, 58)
                        .Whether_contributions_paid_by_trustees = Fld(f, 59)
                        .Name_superannuationfund = Fld(f, 60)
                        .Datefrom_Contributions = TextToDate(Fld(f, 61), "dd'/'MM'/'yyyy")
                        .Dateto_Contributions = TextToDate(Fld(f, 62), "dd'/'MM'/'yyyy")
                        .AmountPaid_Contributions = Fld(f, 63)
                        .RateofDeduction = Fld(f, 64)
                        .Taxdeducted_superannuationfund = Fld(f, 65)
                        .GrossTotalIncome_superannuationfund = Fld(f, 66)
                        .GrossSalary_undersection_171 = Fld(f, 67)
                        .Valueofperquisites_Us_172 = Fld(f, 68)
                        .Profitsinlieuofsalary_US_173_asForm12BA = Fld(f, 69)
                        .TravelConcession_us_105 = Fld(f, 70)
                        .Deathcumretirementgratuity_us_1010 = Fld(f, 71)
                        .CommutedPension_us_1010A = Fld(f, 72)
                        .Leavesalaryencashment_us_1010AA = Fld(f, 73)
                        .HouseRentallowance_us_1013A = Fld(f, 74)
                        .OtherExemption_us_10 = Fld(f, 75)
                        .TotalExemption_us_10 = Fld(f, 76)
                        .Income_from_othersources = Fld(f, 77)
                        .Rebateus87A = Fld(f, 78)
                        .Whether_Opting_Taxtion = Fld(f, 79)
                    End With
                Case "S16"
                    ' Section 16 deductions of the salary record just read.
                    With salaryarray(SalaryCounter)
                        ' Labels other than these three are ignored. Field 7 carries the amount.
                        Select Case Fld(f, 6)
                            Case "16(ia)" : .Deduction16ia_stddeduction = Fld(f, 7)
                            Case "16(ii)" : .Deduction16ii = Fld(f, 7)
                            Case "16(iii)" : .Deduction16iii = Fld(f, 7)
                        End Select
                    End With
                Case "C6A"
                    ' Chapter VI-A deductions: deductible, gross and qualifying amounts.
                    With salaryarray(SalaryCounter)
                        ' Fields 7 and 8 fill the deductible and deduction values. Field 9 is read
                        ' only for 80G, 80TTA and OTHERS, and unlisted sections are ignored.
                        Select Case Fld(f, 6)
                            Case "80C" : .Deductible80C = Fld(f, 7) : .Deduction80C = Fld(f, 8)
                            Case "80CCC" : .Deductible80CCC = Fld(f, 7) : .Deduction80CCC = Fld(f, 8)
                            Case "80CCD(1)" : .Deductible80CCD_1 = Fld(f, 7) : .Deduction80CCD_1 = Fld(f, 8)
                            Case "80CCD(1B)" : .Deductible80CCD_IB = Fld(f, 7) : .Deduction80CCD_IB = Fld(f, 8)
                            Case "80CCD(2)" : .Deductible80CCD_2 = Fld(f, 7) : .Deduction80CCD_2 = Fld(f, 8)
                            Case "80D" : .Deductible80D = Fld(f, 7) : .Deduction80D = Fld(f, 8)
                            Case "80E" : .Deductible80E = Fld(f, 7) : .Deduction80E = Fld(f, 8)
                            Case "80G" : .Deductible80G = Fld(f, 7) : .Deduction80G = Fld(f, 8) : .Qual80G = Fld(f, 9)
                            Case "80TTA" : .Deductible80TTA = Fld(f, 7) : .Deduction80TTA = Fld(f, 8) : .Qual80TTA = Fld(f, 9)
                            Case "OTHERS" : .OtherDeductible_chapterVIA = Fld(f, 7) : .OtherDeduction_chapterVIA = Fld(f, 8) : .OtherQual_chapterVIA = Fld(f, 9)
                        End Select
                    End With
            End Select
        Next

        ' Checked only after the whole file is parsed. The first line, split without the extra
        ' delimiter so that index 1 is the record type, must be FH. A BH must have matched
        ' FormName, and there must be at least one CD. Records already filled stay in memory on
        ' failure, but ImportSuccess stays False.
        If lines.Length = 0 OrElse Split(lines(0), "^").Length < 2 OrElse Split(lines(0), "^")(1) <> "FH" OrElse isForm = False OrElse iChallan < 0 Then
            MsgBox("Please Select Consolidated File Name")
            Return False
        End If

        ' Converts the last 0-based challan index into a count. For example, three CD records give
        ' 3.
        NumberOfChallan = iChallan + 1
        ' Set only when SD records exist, to one past the last salary record. For example, three
        ' SD records give "4".
        If SalaryCounter > 0 Then Deductordetails.LastSalaryDetailsRecordNo = CStr(SalaryCounter + 1)
        ' Takes the first four characters of the financial year as a number; Val yields 0 if they
        ' are not digits.
        FinYear = Val(Strings.Left(Deductordetails.FinancialYear, 4))
        ' The sheets are written only through this workbook reference, so it is set only when the
        ' read succeeds.
        workbook = SpreadsheetControl1.Document
        ImportSuccess = True
        ' FileLen gives the size in bytes of the file just read.
        txtfilelength = FileLen(SaveConsilidat)
        Return True
    End Function

    Private Function Fld(ByVal f() As String, ByVal n As Integer) As String
        ' A field past the end of a short record reads as blank, so optional trailing fields never
        ' raise an index error.
        If n > UBound(f) Then Return ""
        Return Trim(f(n))
    End Function

    ''' <summary>A ddmmyyyy date of the statement in the given format; blank stays blank.</summary>
    Private Function TextToDate(ByVal s As String, ByVal format As String) As String
        ' Any value that is not exactly eight characters is returned unchanged, so blanks and
        ' dates that are already formatted pass through.
        If Len(s) <> 8 Then Return s
        ' Characters 1–2 are the day, 3–4 the month and 5–8 the year, and the result is
        ' re-rendered in the requested format. DateSerial rolls an out-of-range day or month into
        ' the next month or year.
        Return DateSerial(Val(Mid(s, 5, 4)), Val(Mid(s, 3, 2)), Val(Mid(s, 1, 2))).ToString(format)
    End Function

    ''' <summary>
    ''' The section the 26Q/27Q sheets hold for a section code of the statement, the reverse of
    ''' getSection and getSectionCode27 (SectionCodes.vb). Other forms keep the code.
    ''' </summary>
    Private Function SectionOfCode(ByVal code As String) As String
        ' Uses the form's module-level name, so 24Q and 27EQ codes are kept as written.
        If FormName <> "26Q" And FormName <> "27Q" Then Return code
        ' The explicit codes must be tested before the patterns below, which would give other
        ' results: "9BA" would become "19BA", "94L" "194L" and "4BA" "194BA".
        Select Case UCase(code)
            Case "2AA" : Return "192A"
            Case "9BA" : Return "194BA"
            Case "4BA" : Return "194LBA"
            Case "BA1" : Return "194LBA(A)"
            Case "BA2" : Return "194LBA(B)"
            Case "BA3" : Return "194LBA(C)"
            ' For example, "lbc" gives "194LBC".
            Case "LBB", "LBC" : Return "194" & UCase(code)
            Case "94L" : Return "194LA"
            Case "9IA" : Return "194-IA"
            Case "6DA" : Return "196D(1A)"
        End Select
        ' Like is compared here without UCase. A code of 9 followed by a digit or capital letter
        ' gains a leading 1; for example, "94C" gives "194C".
        If code Like "9[0-9A-Z]*" Then Return "1" & code
        ' A 4 followed by a capital letter gains "19"; for example, "4BB" gives "194BB".
        If code Like "4[A-Z]*" Then Return "19" & code
        Return code
    End Function

    ''' <summary>
    ''' Deductor for the 24Q layout: the cells getDeductorData27Q reads, except the year (B31), the
    ''' quarter end (B30) and the file-header values under their labels in column E (FillDeductorDetailSheet.vb).
    ''' </summary>
    Private Sub getDeductorData24Q()
        ' Runs the shared reader first so that the lines below can overwrite the fields whose
        ' cells differ in the 24Q layout.
        getDeductorData27Q()
        With sheetDeductor
            Deductor.PreviousYear = .Cells(30, 1).DisplayText
            ' Joins the first four and the last two characters of B31. A text of four digits, a
            ' dash and two digits therefore becomes six digits.
            Deductor.FinancialYear = Strings.Left(.Cells(30, 1).DisplayText, 4) & Strings.Right(.Cells(30, 1).DisplayText, 2)
            Deductor.ReturnForPeriodEnding = .Cells(29, 1).DisplayText
            If Trim(.Cells(21, 4).DisplayText) <> "" Then
                ' Left-pads the hash with zeros to 20 characters. For example, "123" becomes 17
                ' zeros followed by "123"; a longer value keeps only its last 20 characters.
                Me.GetHashValueConsolidated = Strings.Right(New String("0"c, 20) & Trim(.Cells(21, 4).DisplayText), 20)
            End If
            If Trim(.Cells(23, 4).DisplayText) <> "" Then
                ' A non-blank E24 replaces the consolidated file path that ReadConsolidatedFile
                ' opens.
                SaveConsilidat = .Cells(23, 4).DisplayText
            End If
        End With
    End Sub

    ''' <summary>
    ''' Deductor for 26Q, 27Q and 27EQ: the layout getDeductorData27Q reads, with the expected
    ''' challan number in F9 (FillDeductorDetailSheet.vb).
    ''' </summary>
    Private Sub getDeductorData2627Q()
        getDeductorData27Q()
        ' Val of F9's display text, so a blank cell gives 0 and trailing text after the digits is
        ' dropped.
        Deductor.ExptChallanNo = Val(sheetDeductor.Cells(8, 5).DisplayText)
    End Sub

#End Region

End Class
