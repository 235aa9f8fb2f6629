' Builds a correction text file from spreadsheet data. GetTextdata deletes and reopens the output
' file at savewhere and writes a file header. It then emits batches in a fixed order (C5, C2, C3,
' C9, C4, C1), choosing each from shared form-level flags and the DT_DeducteeDetails table. A
' batch header is written to sw_txt at once, but C5, C2, C3 and C9 detail text stays in a
' StringBuilder until the next header is written. getC9data and getDeducteeDetailForC9 copy
' challans marked ADD, and their linked deductees, into ChallanC9 and DeducteeC9 while adding to
' running totals.
Option Strict Off
Option Explicit On

Imports DevExpress.Spreadsheet
Imports System.IO
Imports System.Runtime.InteropServices
Imports DevExpress.XtraEditors
Imports DevExpress.XtraSpreadsheet
Imports System.Drawing.Printing
Imports System.Text
Imports System
Imports Microsoft.Office.Interop
Imports BrasatiaDownload.Ext
Imports System.Net.Mail
Imports System.Threading.SynchronizationContext
Imports System.Web.Mail
Imports BrasatiaDownload
Imports DevExpress.XtraGrid
Imports DevExpress.Spreadsheet.Worksheet
Imports DevExpress.XtraGrid.Views.Grid

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set True by GetTextdata whenever it emits any batch; GetTextdata checks it to decide between
    ''' returning text and asking the user for a change.
    ''' </summary>
    Public boolCreated As Boolean

    ''' <summary>
    ''' Sum of AmountofPaymentCredit over deductees copied by getDeducteeDetailForC9, excluding
    ''' those whose Identifier is "Delete".
    ''' </summary>
    Private TotalAmountPaymentCredit As Double
    ''' <summary>
    ''' Reset at the start of GetTextdata and raised by one per batch header; it is also passed to
    ''' the C4 salary detail builders.
    ''' </summary>
    Private CountBatchNumber As Double

    ''' <summary>
    ''' Deductee rows whose PAN was changed, filled by GetTextdata; a non-empty result turns on the
    ''' C5 batch.
    ''' </summary>
    Private DDPanAvblCheck_Challan_C5() As DataRow

    Private Sub getC9data()
        ' j counts only the copied challans, so ChallanC9 stays compact while i walks every
        ' Challan entry.
        Dim i As Double, j As Double
        DeductorForC3 = Deductor
        ' The Challan array counts as empty when it holds no elements.
        If IsArrayChallanEmpty() = False Then

            For i = 0 To UBound(Challan)

                ' The comparison is case-sensitive, so "add" is skipped here, unlike
                ' DeducteeForNewChallan, which upper-cases first.
                If Challan(i).Identifier = "ADD" Then

                    ' ReDim Preserve grows the array one slot per match. Example: Identifiers ADD,
                    ' MODIFY, ADD put Challan(0) and Challan(2) into ChallanC9(0) and
                    ' ChallanC9(1).
                    ReDim Preserve ChallanC9(j)
                    ChallanC9(j).SerialNo = Challan(i).SerialNo
                    ChallanC9(j).section = Challan(i).section
                    ChallanC9(j).TDSInChallan = Challan(i).TDSInChallan
                    ChallanC9(j).Surcharge = Challan(i).Surcharge
                    ChallanC9(j).EducationCess = Challan(i).EducationCess
                    ChallanC9(j).InterestInChallan = Challan(i).InterestInChallan
                    ChallanC9(j).OtherAmountInChallan = Challan(i).OtherAmountInChallan
                    ChallanC9(j).TotalTAxDepositedInChallan = Challan(i).TotalTAxDepositedInChallan
                    ChallanC9(j).Cheque_DDNo = Challan(i).Cheque_DDNo
                    ChallanC9(j).BSRCode = Challan(i).BSRCode
                    ChallanC9(j).DAteOnWhichTAxDeposited = Challan(i).DAteOnWhichTAxDeposited
                    ChallanC9(j).WhetherTdsDepositedbyBookEntry = Challan(i).WhetherTdsDepositedbyBookEntry
                    ChallanC9(j).BankChallanNo = Challan(i).BankChallanNo
                    ChallanC9(j).TransferVoucherNo = Challan(i).TransferVoucherNo
                    ChallanC9(j).Remarks = Challan(i).Remarks
                    ChallanC9(j).NoOfDeductee = Challan(i).NoOfDeductee
                    ChallanC9(j).TDSAsPerDeductee = Challan(i).TDSAsPerDeductee
                    ChallanC9(j).SurchargeAsPerDeductee = Challan(i).SurchargeAsPerDeductee
                    ChallanC9(j).EducationCessAsPerDeducteeDetails = Challan(i).EducationCessAsPerDeducteeDetails
                    ChallanC9(j).InterestAmount = Challan(i).InterestAmount
                    ChallanC9(j).OtherAmount = Challan(i).OtherAmount
                    ChallanC9(j).InterestAmtThisQtr = Challan(i).InterestAmtThisQtr
                    ChallanC9(j).OtherAmtThisQtr = Challan(i).OtherAmtThisQtr
                    ChallanC9(j).TotalTaxDeductedasPerDeductee = Challan(i).TotalTaxDeductedasPerDeductee
                    ChallanC9(j).TotalTaxDepositedAsPerDeductee = Challan(i).TotalTaxDepositedAsPerDeductee
                    ChallanC9(j).LasttotalTaxDeposited = Challan(i).LasttotalTaxDeposited
                    ChallanC9(j).LastBSRCode = Challan(i).LastBSRCode
                    ChallanC9(j).LastDateOnWhichTaxDeposited = Challan(i).LastDateOnWhichTaxDeposited
                    ChallanC9(j).LastChallanOrTransfer = Challan(i).LastChallanOrTransfer
                    ChallanC9(j).Identifier = Challan(i).Identifier()
                    ChallanC9(j).Latefee = Challan(i).Latefee()
                    ChallanC9(j).Minorhead = Challan(i).Minorhead()

                    ChallanC9(j).ChallanMatchingInd = Challan(i).ChallanMatchingInd

                    ' TotalTaxDeposited is not reset in this method, so each call keeps adding to
                    ' the earlier total.
                    TotalTaxDeposited = TotalTaxDeposited + Challan(i).TotalTAxDepositedInChallan

                    ' Deductees are appended right after their challan, so DeducteeC9 ends up
                    ' grouped in the same order as ChallanC9.
                    getDeducteeDetailForC9(ChallanC9(j).SerialNo)

                    j += 1
                End If

            Next i
        End If
    End Sub

    ''' <summary>
    ''' Appends every Deductee whose ChallanSerialNo matches SerialNo to the end of DeducteeC9. It
    ''' also adds to TotalDeducteeCount, TotalAmountPaymentCredit and TotalTaxDeducted.
    ''' </summary>
    Private Sub getDeducteeDetailForC9(ByVal SerialNo As Double)

        Dim Size As Double, TotalDeductee As Double, X As Double, q As Double

        ' Gives the last index to scan. One element (UBound 0) gives 0, so only Deductee(0) is
        ' checked; five elements give UBound 4, so indexes 0 to 4 are checked.
        If IsArrayDedEmpty() = True Then
            TotalDeductee = 0
        ElseIf UBound(Deductee) = 0 Then
            TotalDeductee = 0
        Else
            TotalDeductee = UBound(Deductee)
        End If
        Size = 0

        For X = 0 To TotalDeductee
            ' Val reads the leading number of the text field, so "3" matches a SerialNo of 3.
            If Val(Deductee(X).ChallanSerialNo) = SerialNo Then
                ' The slot is recomputed from the array's current end on every match, so entries
                ' from earlier challans are kept and new ones go after them.
                If IsArrayD9Empty() = True Then
                    Size = 0
                Else
                    Size = UBound(DeducteeC9) + 1
                End If

                ReDim Preserve DeducteeC9(Size)

                ' Counts every matched deductee, including those marked "Delete".
                TotalDeducteeCount = TotalDeducteeCount + 1

                DeducteeC9(Size).SerialNo = Deductee(X).SerialNo
                DeducteeC9(Size).section = Deductee(X).section
                DeducteeC9(Size).deducteeCode = Deductee(X).deducteeCode
                DeducteeC9(Size).PermanentAccountNumber = Deductee(X).PermanentAccountNumber
                DeducteeC9(Size).PanRefNo = Deductee(X).PanRefNo
                DeducteeC9(Size).LstPartyEmpPANRefNo = Deductee(X).LstPartyEmpPANRefNo
                DeducteeC9(Size).NameOfDeductee = Deductee(X).NameOfDeductee
                DeducteeC9(Size).AmountofPaymentCredit = Deductee(X).AmountofPaymentCredit
                DeducteeC9(Size).DateOnWhichAmountPaid = Deductee(X).DateOnWhichAmountPaid
                DeducteeC9(Size).paidByCashCheque = Deductee(X).paidByCashCheque
                DeducteeC9(Size).RateAtWhichTaxDeducted = Deductee(X).RateAtWhichTaxDeducted
                DeducteeC9(Size).GrossingUpIndicator = Deductee(X).GrossingUpIndicator
                DeducteeC9(Size).TDS = Deductee(X).TDS
                DeducteeC9(Size).Surcharge = Deductee(X).Surcharge
                DeducteeC9(Size).EducationCess = Deductee(X).EducationCess
                DeducteeC9(Size).TotalAmountOfTaxDeducted = Deductee(X).TotalAmountOfTaxDeducted
                DeducteeC9(Size).DateOnWhicheTaxDeducted = Deductee(X).DateOnWhicheTaxDeducted
                DeducteeC9(Size).DateofDepositOfTax = Deductee(X).DateofDepositOfTax
                DeducteeC9(Size).TotalTaxDeposited = Deductee(X).TotalTaxDeposited
                DeducteeC9(Size).BankBranchCode = Deductee(X).BankBranchCode
                DeducteeC9(Size).ChallanNoGivenByBank = Deductee(X).ChallanNoGivenByBank
                DeducteeC9(Size).ChallanSerialNo = Deductee(X).ChallanSerialNo
                DeducteeC9(Size).ReasonForNonDeduction = Deductee(X).ReasonForNonDeduction
                DeducteeC9(Size).CertificateNo = Deductee(X).CertificateNo
                DeducteeC9(Size).TotalTDS = Deductee(X).TotalTDS
                DeducteeC9(Size).SrNo = Deductee(X).SrNo
                DeducteeC9(Size).LastPanOfEmployee = Deductee(X).LastPanOfEmployee
                DeducteeC9(Size).LastTotalTaxDeducted = Deductee(X).LastTotalTaxDeducted
                DeducteeC9(Size).LasttotalTaxDeposited = Deductee(X).LasttotalTaxDeposited
                DeducteeC9(Size).Identifier = Deductee(X).Identifier()

                ' The "Delete" test is case-sensitive. Deleted rows are left out of the payment
                ' total but still add to TotalTaxDeducted below.
                If Deductee(X).Identifier <> "Delete" Then
                    TotalAmountPaymentCredit += Val(Deductee(X).AmountofPaymentCredit)
                End If
                TotalTaxDeducted += Val(Deductee(X).TotalAmountOfTaxDeducted)

                Size = Size + 1


            End If

        Next

    End Sub

    ''' <summary>
    ''' Returns True when some challan with this serial number is marked ADD in any letter case, and
    ''' False when none is or when an exception occurs.
    ''' </summary>
    Private Function DeducteeForNewChallan(ByVal SerialNo As Double) As Boolean

        Try

            Dim Size As Double, TotalChallan As Double, X As Double

            ' IsArrayCEmpty treats a single-element Challan as empty, but TotalChallan 0 still
            ' checks Challan(0). An unallocated Challan makes Challan(0) throw, which the Catch
            ' turns into False.
            If IsArrayCEmpty() = True Then
                TotalChallan = 0
            ElseIf UBound(Challan) = 0 Then
                TotalChallan = 0
            Else
                TotalChallan = UBound(Challan)
            End If

            For X = 0 To TotalChallan

                If (Val(Challan(X).SerialNo) = SerialNo) Then
                    If (Challan(X).Identifier.ToUpper = "ADD") Then
                        Return True
                    End If
                End If

            Next

            Return False

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Like the other IsArray helpers, relies on On Error Resume Next. UBound on an unallocated
    ''' array raises an error that is skipped, so Size keeps its start value and decides the result.
    ''' </summary>
    Private Function IsArrayDedEmpty() As Boolean

        On Error Resume Next
        ' Starting at -1 makes an unallocated or zero-length Deductee report empty.
        Dim Size As Long = -1
        Size = UBound(Deductee)
        If Size >= 0 Then
            IsArrayDedEmpty = False
        Else
            IsArrayDedEmpty = True
        End If
    End Function

    ''' <summary>
    ''' Checks ChallanC3. Zero-length or unallocated arrays are empty, and one element or more is
    ''' not.
    ''' </summary>
    Private Function IsArrayEmpty() As Boolean
        On Error Resume Next
        Dim Size As Long = -1
        Size = UBound(ChallanC3)
        If Size >= 0 Then
            IsArrayEmpty = False
        Else
            IsArrayEmpty = True
        End If
    End Function

    ''' <summary>
    ''' Whatever UBound(ChallanC5) gives, the second If overwrites the result, so the function
    ''' returns the opposite of isPANModify.
    ''' </summary>
    Private Function IsArrayC5Empty() As Boolean
        On Error Resume Next
        Dim Size As Long
        Size = UBound(ChallanC5)
        If Size >= 0 Then
            IsArrayC5Empty = False
        Else
            IsArrayC5Empty = True
        End If

        If isPANModify = True Then
            IsArrayC5Empty = False
        Else
            IsArrayC5Empty = True
        End If
    End Function
    Private Function IsArrayChallanEmpty() As Boolean
        On Error Resume Next
        Dim Size As Long = -1
        Size = UBound(Challan)
        If Size >= 0 Then
            IsArrayChallanEmpty = False
        Else
            IsArrayChallanEmpty = True
        End If
    End Function
    ''' <summary>
    ''' Uses Size &gt; 0, so a DeducteeC5 with one element (UBound 0) also reports empty.
    ''' </summary>
    Private Function IsArrayD5Empty() As Boolean
        On Error Resume Next
        Dim Size As Long
        Size = UBound(DeducteeC5)
        If Size > 0 Then
            IsArrayD5Empty = False
        Else
            IsArrayD5Empty = True
        End If
    End Function
    ''' <summary>
    ''' Same threshold as IsArrayD5Empty: an allocated Challan needs at least two elements to count
    ''' as non-empty.
    ''' </summary>
    Private Function IsArrayCEmpty() As Boolean
        On Error Resume Next
        Dim Size As Long
        Size = UBound(Challan)
        If Size > 0 Then
            IsArrayCEmpty = False
        Else
            IsArrayCEmpty = True
        End If
    End Function
    ''' <summary>
    ''' Checks DeducteeC3 with the same greater-than-zero threshold as IsArrayD5Empty.
    ''' </summary>
    Private Function IsArrayDC3Empty() As Boolean
        On Error Resume Next
        Dim Size As Long
        Size = UBound(DeducteeC3)
        If Size > 0 Then
            IsArrayDC3Empty = False
        Else
            IsArrayDC3Empty = True
        End If
    End Function

    ''' <summary>
    ''' Checks ChallanC9 with a greater-or-equal-to-zero threshold, so one element counts as
    ''' non-empty.
    ''' </summary>
    Private Function IsArrayC9Empty() As Boolean
        On Error Resume Next
        Dim Size As Long
        Size = UBound(ChallanC9)
        If Size >= 0 Then
            IsArrayC9Empty = False
        Else
            IsArrayC9Empty = True
        End If
    End Function

    ''' <summary>
    ''' Uses Try/Catch instead of On Error, so an unallocated DeducteeC9 leaves the preset True in
    ''' place.
    ''' </summary>
    Private Function IsArrayD9Empty() As Boolean

        Try

            IsArrayD9Empty = True
            If UBound(DeducteeC9) >= 0 Then IsArrayD9Empty = False

        Catch ex As Exception
            IsArrayD9Empty = True
        End Try
    End Function

    ''' <summary>
    ''' Builds a single nil challan entry through setTotalChallan. It is used when the C3 batch has
    ''' deductee changes but getCountChallanC3 reports no challans.
    ''' </summary>
    Private Function setNilChallanEntry() As String
        On Error Resume Next
        Dim SectionList(20) As String
        Dim i As Double
        Dim RetVal As Integer = 0
        Dim sb As New StringBuilder("")
        i = 0
        RetVal = 0
        i = 0

        ' Selects deductee rows with no challan serial number and zero TDS. Both columns are read
        ' as Decimal, and the query runs when the loop below enumerates it.
        Dim resultC3 = (From P In DT_DeducteeDetails
                       Where P.Field(Of Decimal)("ChallanSerialNo") = 0 And P.Field(Of Decimal)("TDS") = 0
                       Select P)


        Dim section As String = ""
        ' Only the first non-blank trimmed section is kept; the rest are ignored.
        For Each row In resultC3
            If Trim(row("section")) <> "" Then
                section = Trim(row("section"))
                Exit For
            End If
        Next

        ' Both branches pass a count of 1. For 24Q with no section found, entry 0 is "192B". For
        ' other forms, entry 0 is the found section, which may be blank.
        If FormName = "24Q" Then
            If section = "" Then
                SectionList(i) = "192B"
            End If
            i = i + 1
            sb.Append(setTotalChallan(i, SectionList))
        Else
            SectionList(i) = section
            i = i + 1
            i = 1
            RetVal = 1
            sb.Append(setTotalChallan(RetVal, SectionList))
        End If

        Return sb.ToString()
    End Function

    Public Function GetTextdata() As String
        Dim sb As New StringBuilder("")
        Dim lastchallenC3 As String = ""

        CountBatchNumber = 0


        CreateLog("Step 1", "Before savewhere file delete", "GetTextdata - Revise Excel")

        ' The writer below opens in append mode, so the old file must be deleted first or new text
        ' would follow its earlier content.
        If File.Exists(savewhere) Then
            File.Delete(savewhere)
        End If

        CreateLog("Step 2", "After savewhere file delete", "GetTextdata - Revise Excel")


        sw_txt = New IO.StreamWriter(savewhere, True)

        CreateLog("Text File Generation.. start", "Excel -" & FormName, "Before CreateFileheader")
        sb.Append(CreateFileheader())
        sw_txt.Write(sb)
        sb.Clear()
        CreateLog("Text File Generation.. start", "Excel -" & FormName, "After CreateFileheader")

        DDPanAvblCheck_Challan_C5 = Nothing
        ' Picks rows marked PANMODIFY or whose PAN differs from LastPanOfEmployee, but only when
        ' LastPanOfEmployee is not blank.
        DDPanAvblCheck_Challan_C5 = DT_DeducteeDetails.Select("(TypeOfChange = 'PANMODIFY' OR PermanentAccountNumber <> LastPanOfEmployee) AND LastPanOfEmployee <> ''")


        ' isPANModify is only ever set True here, never reset to False.
        If DDPanAvblCheck_Challan_C5.Count > 0 Then
            isPANModify = True
        End If


        If isPANModify = True Then
            CreateLog("Text File Generation.. start", "Excel -" & FormName, "Before CreateBatchHeader -C5")
            BatchForC1 = True
            CountBatchNumber += 1
            sb.Append(CreateBatchHeader("C5", AccYear))
            sw_txt.Write(sb)
            sb.Clear()
            ' C5 detail stays in sb and reaches the file together with the next batch header
            ' written.
            sb.Append(CreateChallanDetails_C5(AccYear))
            boolCreated = True
        End If

        ' VB's And is not short-circuit, so IsChallanEdit() runs even when isChallanModify is
        ' False.
        If IsChallanEdit() And isChallanModify Then
            BatchForC1 = False
            lastchallenC3 = "NO"
            CountBatchNumber += 1
            sb.Append(CreateBatchHeader("C2", AccYear))
            sw_txt.Write(sb)
            sb.Clear()
            sb.Append(CreateChallanDetail_C2(AccYear))
            boolCreated = True
        End If
        Dim dr3 As DataRow() = DT_DeducteeDetails.Select("TypeofChange = 'MODIFY' OR TypeofChange = 'ADD'")
        ' C3 needs MODIFY or ADD deductee rows, isModify set, and no challan addition pending.
        If dr3.Count > 0 And isModify = True And isChallanAdd = False Then
            CreateLog("Text File Generation.. start", "Excel -" & FormName, "Before  -C3")
            If dr3.Count > 0 Then
                ' With challans present, C3 gets full challan detail; with a count of zero, it
                ' gets a nil challan entry instead.
                If getCountChallanC3() > 0 Then
                    BatchForC1 = False
                    lastchallenC3 = "NO"
                    CountBatchNumber += 1
                    CreateLog("Text File Generation.. start", "Excel -" & FormName, "Before  CreateBatchHeader-C3")
                    sb.Append(CreateBatchHeader("C3", AccYear))
                    sw_txt.Write(sb)
                    sb.Clear()
                    CreateLog("Text File Generation.. start", "Excel -" & FormName, "Before  CreateChallanDetailC3-C3")

                    sb.Append(CreateChallanDetailC3(AccYear))
                    boolCreated = True
                ElseIf getCountChallanC3() = 0 And dr3.Count > 0 Then
                    BatchForC1 = False
                    lastchallenC3 = "NO"
                    CountBatchNumber += 1
                    CreateLog("Text File Generation.. start", "Excel -" & FormName, "Before  CreateBatchHeader-C3")
                    sb.Append(CreateBatchHeader("C3", AccYear))
                    sw_txt.Write(sb)
                    sb.Clear()
                    CreateLog("Text File Generation.. start", "Excel -" & FormName, "Before  CreateChallanDetailC3-C3")
                    sb.Append(setNilChallanEntry())

                    boolCreated = True
                End If
            End If
        End If
        CreateLog("Text File Generation.. start", "Excel -" & FormName, "After  CreateChallanDetailC3-C3")
        ' Adding challans produces a C9 batch. BatchForC1 stays False only if C2 or C3 ran earlier
        ' in this call, which is marked by lastchallenC3 = "NO".
        If IsChallanAddition() And isChallanAdd Then
            If BatchForC1 = False And lastchallenC3 = "NO" Then
                BatchForC1 = False
            Else
                BatchForC1 = True
            End If
            CountBatchNumber += 1
            sb.Append(CreateBatchHeader("C9", AccYear))
            sw_txt.Write(sb)
            sb.Clear()
            sb.Append(CreateChallanDetailC9(AccYear))
            boolCreated = True
        End If

        ' The C4 salary batch is only for form 24Q in quarter Q4, and only when
        ' CountofGrossIncomeForC4 finds rows.
        If FormName = "24Q" And nQuarter = "Q4" Then
            If CountofGrossIncomeForC4() > 0 And nQuarter = "Q4" Then
                If BatchForC1 = False And lastchallenC3 = "NO" Then
                    BatchForC1 = False
                Else
                    BatchForC1 = True
                End If
                CountBatchNumber = CountBatchNumber + 1
                sb.Append(CreateBatchHeader("C4", AccYear))
                sw_txt.Write(sb)
                sb.Clear()
                ' Chooses the salary detail layout by year: AccYear 2018 or later uses the New
                ' builder, and 2017 uses the older one.
                If AccYear >= 2018 Then

                    sb.Append(setSalaryDetailForC4New_DT(iLineCount, CountBatchNumber))
                    sw_txt.Write(sb)
                    sb.Clear()
                    If workbook.Sheets.Count > 7 Then
                    End If
                Else
                    sb.Append(setSalaryDetailForC4_DT(iLineCount, CountBatchNumber))
                End If
                sw_txt.Write(sb)
                sb.Clear()
                boolCreated = True
            End If
        End If

        CreateLog("Text File Generation.. start", "Excel -" & FormName, "BatchForC1 :" & BatchForC1 & " , Deductor.Modify :" & Deductor.Modify.Trim.ToUpper)

        ' Trim and ToUpper make the test case-insensitive, so " modify without tan " matches. A C1
        ' header is added when an earlier batch left BatchForC1 True.
        If (BatchForC1 = True) And (Deductor.Modify.Trim.ToUpper = UCase("Modify without TAN")) Then
            CountBatchNumber = CountBatchNumber + 1
            sb.Clear()
            sb.Append(CreateBatchHeader("C1", AccYear))
            sw_txt.Write(sb)

            boolCreated = True
        End If


        CreateLog("Text File Generation.. start", "Excel -" & FormName, "boolCreated :" & boolCreated & " , Deductor.Modify :" & Deductor.Modify.Trim.ToUpper)


        ' Fallback C1 batch for "Modify without TAN" when nothing else was emitted. The block
        ' above sets boolCreated, so the two C1 blocks cannot both run.
        If (boolCreated = False) And (Deductor.Modify.Trim.ToUpper = UCase("Modify without TAN")) Then
            CountBatchNumber = CountBatchNumber + 1
            sb.Clear()
            sb.Append(CreateBatchHeader("C1", AccYear))
            sw_txt.Write(sb)
            boolCreated = True
        End If

        FinishWaiting()


        ' The returned text is whatever is still in sb (detail not yet written to sw_txt). When no
        ' batch was made, the user is told and Nothing is returned.
        If boolCreated = False Then
            MsgBox("Please make atleast one change")
        Else
            Return sb.ToString
        End If
        Return Nothing
    End Function

End Class
