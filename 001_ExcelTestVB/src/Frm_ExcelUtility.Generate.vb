Imports System.Text

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

#Region "Generate Text file"

    ''' <summary>
    ''' File › Generate Text file and the Generate Text button. The text file is written only after a
    ''' clean verification (Verify asks whether to generate it), so both start Verify.
    ''' </summary>
    Private Sub GenerateTextFileToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles GenerateTextFileToolStripMenuItem.Click, btn_GenerateText.Click
        BtnVerify_Click(sender, e)
    End Sub

#End Region

#Region "Challan table"

    ''' <summary>Challan fields of the challan sheet in column order, from the TDS in the challan to the last bank challan / transfer voucher no.</summary>
    Private ReadOnly ChallanFields() As String = {"TDSInChallan", "Surcharge", "EducationCess", "InterestInChallan", "OtherAmountInChallan", "Latefee",
        "TotalTAxDepositedInChallan", "Cheque_DDNo", "BSRCode", "DAteOnWhichTAxDeposited", "WhetherTdsDepositedbyBookEntry", "BankChallanNo",
        "TransferVoucherNo", "Remarks", "Minorhead", "NoOfDeductee", "TDSAsPerDeductee", "SurchargeAsPerDeductee", "EducationCessAsPerDeducteeDetails",
        "InterestAmount", "OtherAmount", "TotalTaxDeductedasPerDeductee", "TotalTaxDepositedAsPerDeductee",
        "LasttotalTaxDeposited", "LastBSRCode", "LastDateOnWhichTaxDeposited", "LastChallanOrTransfer"}

    Private Sub FillChallanDetails24Q_DT()
        CreateChallan26Q_Data()
    End Sub

    ''' <summary>
    ''' Builds DT_ChallanDetails from the challan sheet, one row per challan (the writers need the
    ''' unchanged challans too). TypeofChange is stored upper-cased (ADD, MODIFY) and sets the
    ''' challan change flags, as the deductee tables do for theirs.
    ''' </summary>
    Private Sub CreateChallan26Q_Data()
        DT_ChallanDetails = New DataTable
        DT_ChallanDetails.Columns.Add("SerialNo", GetType(Integer))
        For Each Name As String In ChallanFields.Concat({"section", "TypeofChange", "MaxDedSlNo"})
            DT_ChallanDetails.Columns.Add(Name, GetType(String))
        Next
        Try
            sheetChallan = SpreadsheetControl1.Document.Worksheets("Challan Details")
            ' 24Q has no section column, so its fields start one column left. 27EQ keeps its
            ' collection code in column 25, so its last values sit one column further right.
            Dim FirstCol As Integer = If(FormName = "24Q", 1, 2)
            For r As Integer = 3 To sheetChallan.GetDataRange.BottomRowIndex
                If Trim(sheetChallan.Cells(r, 0).DisplayText) = "" Then Exit For
                Dim dRow As DataRow = DT_ChallanDetails.NewRow
                dRow("SerialNo") = Val(sheetChallan.Cells(r, 0).DisplayText)
                For k As Integer = 0 To ChallanFields.Length - 1
                    dRow(ChallanFields(k)) = Trim(sheetChallan.Cells(r, FirstCol + k + If(FormName = "27EQ" And k > 22, 1, 0)).DisplayText)
                Next
                If FormName = "24Q" Then
                    dRow("section") = getSectionData
                Else
                    dRow("section") = Trim(sheetChallan.Cells(r, If(FormName = "27EQ", 25, 1)).DisplayText)
                End If
                dRow("TypeofChange") = sheetChallan.Cells(r, If(FormName = "27EQ", 30, 29)).DisplayText.Trim.ToUpper
                dRow("MaxDedSlNo") = Val(sheetChallan.Cells(r, 49).DisplayText)
                If dRow("TypeofChange") = "MODIFY" Then isChallanModify = True
                If dRow("TypeofChange") = "ADD" Then isChallanAdd = True
                DT_ChallanDetails.Rows.Add(dRow)
            Next
        Catch ex As Exception
            CreateLog(ex, Me.Name, "CreateChallan26Q_Data")
        End Try
    End Sub

    ''' <summary>The challan record of DT_ChallanDetails with this serial, as the C3/C5 writers read it.</summary>
    Private Function ChallanOf(ByVal SerialNo As Double) As mdlData.ChallanInfo
        Dim C As New mdlData.ChallanInfo
        For Each Row As DataRow In DT_ChallanDetails.Select("SerialNo = " & SerialNo)
            C.SerialNo = Row("SerialNo") : C.section = Row("section")
            C.TDSInChallan = Row("TDSInChallan") : C.Surcharge = Row("Surcharge") : C.EducationCess = Row("EducationCess")
            C.InterestInChallan = Row("InterestInChallan") : C.OtherAmountInChallan = Row("OtherAmountInChallan") : C.Latefee = Row("Latefee")
            C.TotalTAxDepositedInChallan = Row("TotalTAxDepositedInChallan") : C.Cheque_DDNo = Row("Cheque_DDNo") : C.BSRCode = Row("BSRCode")
            C.DAteOnWhichTAxDeposited = Row("DAteOnWhichTAxDeposited") : C.WhetherTdsDepositedbyBookEntry = Row("WhetherTdsDepositedbyBookEntry")
            C.BankChallanNo = Row("BankChallanNo") : C.TransferVoucherNo = Row("TransferVoucherNo") : C.Minorhead = Row("Minorhead")
            C.LasttotalTaxDeposited = Row("LasttotalTaxDeposited") : C.LastBSRCode = Row("LastBSRCode")
            C.LastDateOnWhichTaxDeposited = Row("LastDateOnWhichTaxDeposited") : C.LastChallanOrTransfer = Row("LastChallanOrTransfer")
            ' The C3 writer compares the identifier with "Modify" and "Add".
            C.Identifier = StrConv(Row("TypeofChange"), VbStrConv.ProperCase)
        Next
        Return C
    End Function

    ''' <summary>A field of the challan with this serial in DT_ChallanDetails, "" when there is none.</summary>
    Private Function ChallanValue(ByVal SerialNo As Double, ByVal Column As String) As String
        For Each Row As DataRow In DT_ChallanDetails.Select("SerialNo = " & SerialNo)
            Return "" & Row(Column)
        Next
        Return ""
    End Function

    ''' <summary>Serial numbers of the challans whose deductees were modified or added (the C3 batch).</summary>
    Private Function ChallansC3() As Double()
        Return DT_DeducteeDetails.Select("(TypeofChange = 'MODIFY' OR TypeofChange = 'ADD') AND ChallanSerialNo > 0").
            Select(Function(P) CDbl(P("ChallanSerialNo"))).Distinct.Where(Function(S) DT_ChallanDetails.Select("SerialNo = " & S).Length > 0).OrderBy(Function(S) S).ToArray
    End Function

    ''' <summary>Modified challans none of whose deductees changed (the C2 batch).</summary>
    Private Function ChallansC2() As DataRow()
        Return DT_ChallanDetails.Select("TypeofChange = 'MODIFY'").Where(Function(C) DT_DeducteeDetails.Select("ChallanSerialNo = " & C("SerialNo")).Length = 0).ToArray
    End Function

#End Region

#Region "File header and batch header counts"

    ''' <summary>
    ''' The FH record, line 1 of the file: file type, correction upload, date of creation, uploader
    ''' type, TAN, the number of batches GetTextdata writes after it, the utility id, and for a
    ''' consolidated return the hash of the consolidated file. The file type, uploader type and
    ''' utility id are those of the consolidated file, kept on the deductor sheet.
    ''' </summary>
    Private Function CreateFileheader() As String
        Dim FileType, UploaderType, UtilityId As String
        If FormName = "24Q" Then
            ' 24Q keeps each value in column E below its label.
            FileType = sheetDeductor.Cells(13, 4).DisplayText : UploaderType = sheetDeductor.Cells(15, 4).DisplayText : UtilityId = sheetDeductor.Cells(17, 4).DisplayText
        Else
            FileType = sheetDeductor.Cells(10, 5).DisplayText : UploaderType = sheetDeductor.Cells(11, 5).DisplayText : UtilityId = sheetDeductor.Cells(12, 5).DisplayText
        End If

        ' Batches in the order GetTextdata writes them.
        Dim C5 As Boolean = isPANModify Or DT_DeducteeDetails.Select("(TypeOfChange = 'PANMODIFY' OR PermanentAccountNumber <> LastPanOfEmployee) AND LastPanOfEmployee <> ''").Length > 0
        Dim C2 As Boolean = IsChallanEdit() And isChallanModify
        Dim C3 As Boolean = DT_DeducteeDetails.Select("TypeofChange = 'MODIFY' OR TypeofChange = 'ADD'").Length > 0 And isModify And Not isChallanAdd
        Dim C9 As Boolean = IsChallanAddition() And isChallanAdd
        Dim C4 As Boolean = FormName = "24Q" And nQuarter = "Q4" AndAlso CountofGrossIncomeForC4() > 0
        ' "Modify without TAN" adds a C1 batch unless a C2 or C3 batch carries the deductor.
        Dim C1 As Boolean = Deductor.Modify IsNot Nothing AndAlso Deductor.Modify.Trim.ToUpper = UCase("Modify without TAN") And Not (C2 Or C3)
        Dim Batches As Integer = {C5, C2, C3, C9, C4, C1}.Count(Function(b) b)

        iLineCount = 1
        Dim Fields() As String = {iLineCount, "FH", If(Trim(FileType) = "", "NS1", Trim(FileType)), "C", Format(Now, "ddMMyyyy"), "1",
            If(Trim(UploaderType) = "", "D", Trim(UploaderType)), ReplaceSplChr(sheetDeductor.Cells(0, 1).DisplayText), Batches, ReplaceSplChr(UtilityId),
            "", "", "", "", "", "", "", If(FlagConsolidate, Trim(GetHashValueConsolidated), "")}
        ' Record hash, FVU version, file hash, SAM and SCM versions and hashes stay empty.
        Return Join(Fields, AddDelimiter()) & AddDelimiter() & Environment.NewLine
    End Function

    Private Function TotalNochallan() As Double
        Return dlTotalNoChallan
    End Function

    ''' <summary>Challans of the C3 batch; with none, the changed nil-deduction rows go under one nil challan.</summary>
    Private Function getNumberOfChallan() As Double
        Return Math.Max(getCountChallanC3(), 1)
    End Function

    Private Function getNumberOfChallanC9() As Double
        Return DT_ChallanDetails.Select("TypeOfChange = 'ADD'").Length
    End Function

    ''' <summary>Challans whose deductees were modified or added; 0 sends the changed nil-deduction rows to a nil challan.</summary>
    Private Function getCountChallanC3() As Integer
        Return ChallansC3().Length
    End Function

    ''' <summary>Deposit total of the challans of the C3 batch.</summary>
    Private Function getTotalDepositedAmount() As Double
        Return ChallansC3().Sum(Function(S) Val(ChallanValue(S, "TotalTAxDepositedInChallan")))
    End Function

    Private Function getTotalDepositedAmountC2() As Double
        Return ChallansC2().Sum(Function(C) Val(C("TotalTAxDepositedInChallan")))
    End Function

    Private Function getTotalDepositedAmountC9() As Double
        Return DT_ChallanDetails.Select("TypeofChange = 'ADD'").Sum(Function(C) Val(C("TotalTAxDepositedInChallan")))
    End Function

    ''' <summary>Salary records of the C4 batch: the rows added or deleted on the salary sheet.</summary>
    Private Function CountofGrossIncomeForC4() As Double
        If DT_SalaryDetails Is Nothing Then Return 0
        Return DT_SalaryDetails.Select("TypeofChange = 'A' OR TypeofChange = 'D'").Length
    End Function

    ''' <summary>Salary records of the C5 batch: the rows marked Pan Modify on the salary sheet.</summary>
    Private Function CountofGrossIncomeForC5() As Double
        If DT_SalaryDetails Is Nothing Then Return 0
        Return DT_SalaryDetails.Select("TypeofChange = 'PM'").Length
    End Function

#End Region

#Region "C5, C3 and C9 batches"

    ''' <summary>The C5 (PAN correction) batch: the challans of the rows whose PAN changed, through the C5 writer.</summary>
    Private Function CreateChallanDetails_C5(ByVal AccYear As String) As String
        ReDim ChallanC5(-1)
        For Each S As Double In DDPanAvblCheck_Challan_C5.Select(Function(P) CDbl(P("ChallanSerialNo"))).Distinct.OrderBy(Function(x) x)
            If ChallanValue(S, "SerialNo") <> "" Then
                ReDim Preserve ChallanC5(UBound(ChallanC5) + 1)
                ChallanC5(UBound(ChallanC5)) = ChallanOf(S)
            End If
        Next
        Return CreateChallanDetails_C5_old(Val(AccYear))
    End Function

    ''' <summary>The C3 (deductee) batch: the challans whose deductees were modified or added, through the C3 writer.</summary>
    Private Function CreateChallanDetailC3(ByVal AccYear As String) As String
        ReDim ChallanC3(-1)
        For Each S As Double In ChallansC3()
            FillChallanAgainstDeductee(S)
        Next
        Return CreateChallanDetailC3_old(AccYear)
    End Function

    ''' <summary>Adds the challan of a changed deductee to ChallanC3 once (the C3 twin of FillChallanAgainstDeducteeC5).</summary>
    Private Sub FillChallanAgainstDeductee(ByVal SerialNo As Double)
        If NotExistinC3(SerialNo) AndAlso ChallanValue(SerialNo, "SerialNo") <> "" Then
            ReDim Preserve ChallanC3(UBound(ChallanC3) + 1)
            ChallanC3(UBound(ChallanC3)) = ChallanOf(SerialNo)
        End If
    End Sub

    ''' <summary>
    ''' The C9 (challan addition) batch: one CD record per challan added on the challan sheet,
    ''' written before the DD records of its deductees.
    ''' </summary>
    Private Function CreateChallanDetailC9(ByVal AccYear As String) As String
        Dim Amount = Function(v As Object) FormatNumber(Val("" & v), 2, TriState.True, TriState.False, TriState.False)
        Try
            For Each C As DataRow In DT_ChallanDetails.Select("TypeofChange = 'ADD'", "SerialNo ASC")
                Dim Deductees() As DataRow = DT_DeducteeDetails.Select("ChallanSerialNo = " & C("SerialNo"))
                Dim BookEntry As String = Trim(C("WhetherTdsDepositedbyBookEntry"))
                iLineCount = iLineCount + 1
                ' Fields 1-40 of the CD record; a new challan has no last values. Book-entry
                ' challans carry the transfer voucher instead of bank challan and BSR code.
                Dim Fields() As String = {iLineCount, "CD", CountBatchNumber, C("SerialNo"), Deductees.Length,
                    If(Val(C("TotalTAxDepositedInChallan")) > 0, "N", "Y"), "", "", "", "",
                    "", If(BookEntry = "Y", "", AddZero(C("BankChallanNo"), 5)), "", If(BookEntry = "Y", C("TransferVoucherNo"), ""),
                    "", If(BookEntry = "Y", "", AddZero(C("BSRCode"), 7)), "", DateToText(C("DAteOnWhichTAxDeposited")), "", "",
                    If(Val(AccYear) > 2012, "", C("section")), Amount(C("TDSInChallan")), Amount(C("Surcharge")), Amount(C("EducationCess")),
                    Amount(C("InterestInChallan")), Amount(C("OtherAmountInChallan")), Amount(C("TotalTAxDepositedInChallan")), "",
                    Amount(Deductees.Sum(Function(D) Val(D("TotalTaxDeposited")))), Amount(Deductees.Sum(Function(D) Val(D("TDS")))),
                    Amount(Deductees.Sum(Function(D) Val(D("Surcharge")))), Amount(Deductees.Sum(Function(D) Val(D("EducationCess")))),
                    Amount(Deductees.Sum(Function(D) Val(D("TotalAmountOfTaxDeducted")))), Amount(C("InterestAmount")), Amount(C("OtherAmount")),
                    If(Val(AccYear) > 2012, "", C("Cheque_DDNo")), BookEntry, "", Amount(C("Latefee")), If(BookEntry = "Y", "", C("Minorhead"))}
                sw_txt.Write(xplaceHidetxt(Join(Fields, AddDelimiter()) & AddDelimiter()) & Environment.NewLine)
                CreateDeducteeDetailC9(C("SerialNo"), C("SerialNo"), AccYear, DT_ChallanDetails.Rows.Count)
            Next
        Catch ex As Exception
            CreateLog(ex, Me.Name, "CreateChallanDetailC9")
        End Try
        Return ""
    End Function

#End Region

#Region "Per-challan figures of the C3 challan record"

    ''' <summary>Deductee records of the challan in this file.</summary>
    Private Function getNumberOfDeductee(ByVal ChallanNo As Double) As Double
        Return DT_DeducteeDetails.Select("ChallanSerialNo = " & ChallanNo).Length
    End Function

    ''' <summary>Deductee records of the challan plus the changed nil-deduction rows written after it.</summary>
    Private Function GetTotalDeducteeWithNilRecord(ByVal ChallanRow As Double) As Double
        Return getNumberOfDeductee(ChallanRow) + DT_DeducteeDetails.Select("(TypeofChange = 'MODIFY' OR TypeofChange = 'ADD') AND ChallanSerialNo = 0 AND TDS = 0").Length
    End Function

    ' The challan's deductee totals below are the challan sheet's "as per deductee details" totals,
    ' which already hold the deductee rows as they now stand, changed and added rows included
    ' (Verify checks the deducted and deposited totals against them).
    Private Function gettotalTaxDeposited(ByVal ChallanSerialNo As Double) As Double
        Return Val(ChallanValue(ChallanSerialNo, "TotalTaxDepositedAsPerDeductee"))
    End Function

    Private Function getRevisedTDS(ByVal ChallanSerialNo As Double) As Double
        Return Val(ChallanValue(ChallanSerialNo, "TDSAsPerDeductee"))
    End Function

    Private Function getRevisedSURCHARGE(ByVal ChallanSerialNo As Double) As Double
        Return Val(ChallanValue(ChallanSerialNo, "SurchargeAsPerDeductee"))
    End Function

    Private Function getRevisedCess(ByVal ChallanSerialNo As Double) As Double
        Return Val(ChallanValue(ChallanSerialNo, "EducationCessAsPerDeducteeDetails"))
    End Function

    Private Function getRevisedDeducted(ByVal ChallanSerialNo As Double) As Double
        Return Val(ChallanValue(ChallanSerialNo, "TotalTaxDeductedasPerDeductee"))
    End Function

    Private Function GetInterestAmtThisQtr(ByVal ChallanSerialNo As Double) As Double
        Return C2GetInterestAmtThisQtr(ChallanSerialNo)
    End Function

    Private Function GetOtherAmtThisQtr(ByVal ChallanSerialNo As Double) As Double
        Return Val(ChallanValue(ChallanSerialNo, "OtherAmount"))
    End Function

    Private Function CheckModifyDeductee(ByVal ChallanSerialNo As Double) As Boolean
        Return DT_DeducteeDetails.Select("TypeofChange = 'MODIFY' AND ChallanSerialNo = " & ChallanSerialNo).Length > 0
    End Function

    ''' <summary>Interest of the challan, which has to be sent again when its deductees are modified.</summary>
    Private Function CheckInterestAmtforModifyFlag(ByVal ChallanSerialNo As Double) As Double
        Return GetInterestAmtThisQtr(ChallanSerialNo)
    End Function

    Private Function CheckOtherAmtforModifyFlag(ByVal ChallanSerialNo As Double) As Double
        Return GetOtherAmtThisQtr(ChallanSerialNo)
    End Function

#End Region

#Region "Deductee record helpers"

    ''' <summary>
    ''' Record number of a deductee added under a challan: one above the highest record number of
    ''' the challan (challan sheet), counted on for each added deductee.
    ''' </summary>
    Private Function getMaxDeducteeRecord(ByVal ChallanSerialNo As Double) As Double
        For Each Row As DataRow In DT_ChallanDetails.Select("SerialNo = " & ChallanSerialNo)
            Row("MaxDedSlNo") = Val(Row("MaxDedSlNo")) + 1
            Return Val(Row("MaxDedSlNo"))
        Next
        Return 1
    End Function

    ''' <summary>True when the PAN is a corrected PAN of this file's C5 batch, so later records already carry it as the last PAN.</summary>
    Private Function PANAvailableinC5(ByVal PAN As String) As Boolean
        If DDPanAvblCheck_Challan_C5 Is Nothing Then Return False
        Return DDPanAvblCheck_Challan_C5.Any(Function(P) UCase(Trim("" & P("PermanentAccountNumber"))) = UCase(Trim(PAN)))
    End Function

    ''' <summary>Deductees of the nil challan (no challan serial, no tax) in a section; a blank section on either side matches.</summary>
    Private Function getTotalDeducteeforChallan(ByVal section As String) As Double
        Return DT_DeducteeDetails.Select("ChallanSerialNo = 0 AND TDS = 0").Count(Function(P) Trim(section) = "" Or Trim("" & P("section")) = "" Or Trim("" & P("section")) = Trim(section))
    End Function

    Private Function getSectionCode(ByVal section As String) As String
        Return getSection(section)
    End Function

    Private Function getSectionCodeFY2013(ByVal section As String) As String
        Return getSection(section)
    End Function

    ''' <summary>Code of a nature of remittance (the reverse of GetRemittanceName); a code is kept as it is.</summary>
    Private Function getRemittanceCode(ByVal value As String) As String
        If Trim(value) = "" Then Return ""
        For Code As Integer = 1 To 99
            If GetRemittanceName(CStr(Code)) = UCase(Trim(value)) Then Return CStr(Code)
        Next
        Return Trim(value)
    End Function

    Private Function makeTenDigit(ByVal value As String) As String
        Return PreAddZero(value, 10)
    End Function

    ''' <summary>A column of the first 24Q deductee row whose PAN (column D) or name (column E) is the given one.</summary>
    Private Function DeducteeValue(ByVal KeyColumn As Integer, ByVal Key As String, ByVal ValueColumn As Integer) As String
        For r As Integer = 2 To sheet.GetDataRange.BottomRowIndex
            If UCase(Trim(sheet.Cells(r, KeyColumn).DisplayText)) = UCase(Trim(Key)) Then Return Trim(sheet.Cells(r, ValueColumn).DisplayText)
        Next
        Return ""
    End Function

    Private Function getPANREFNoPAN(ByVal PAN As String) As String
        Return DeducteeValue(3, PAN, 2)
    End Function

    Private Function getPANREFNoName(ByVal Name As String) As String
        Return DeducteeValue(4, Name, 2)
    End Function

    Private Function getSerialNoName(ByVal Name As String) As String
        Return DeducteeValue(4, Name, 0)
    End Function

    Private Function getSerialNoPAN(ByVal PAN As String) As String
        Return DeducteeValue(3, PAN, 0)
    End Function

#End Region

#Region "Salary records"

    ''' <summary>Chapter VI-A deduction records the C4 writers add after an employee's salary record.</summary>
    Private Function getNoChapterVIA(ByVal row As DataRow) As Double
        Dim Sections() As String = If(row.Table.Columns.Contains("Ded80CCE"), {"Ded80CCE", "Ded80CCF", "OtherDeduction"},
            {"OtherDeduction_chapterVIA", "Deduction80C", "Deduction80CCC", "Deduction80CCD_1", "Deduction80CCD_IB", "Deduction80CCD_2", "Deduction80D", "Deduction80E", "Deduction80G", "Deduction80TTA"})
        Return Sections.Count(Function(s) Val("" & row(s)) > 0)
    End Function

    ''' <summary>Section 16 deduction records of an employee of SalaryInf.</summary>
    Private Function getNoDeduction16(ByVal row As Double) As Double
        Return {SalaryInf(row).Deduction16ii, SalaryInf(row).Deduction16iii, SalaryInf(row).Deduction16ia_stddeduction}.Count(Function(v) Val(v) > 0)
    End Function

    Private Function setDeductionDetails(ByVal iLineno As Double, ByVal BH3 As String, ByVal SD4 As String, ByVal savewhere As String, ByVal Currentindex As Double) As String
        Return setDeductionDetailsNew(iLineno, BH3, SD4, savewhere, Currentindex)
    End Function

    ''' <summary>Writes a finished deduction line to the text file.</summary>
    Private Sub Insertintoarray(ByVal line As String)
        sw_txt.Write(line)
    End Sub

#End Region

End Class
