' Builds one delimited batch-header line, marked "BH", from the form's shared state: the Deductor
' object, the sheetDeductor worksheet, the DT_ChallanDetails and DT_DeducteeDetails tables,
' FormName, nQuarter and the running iLineCount. CreateBatchHeader appends fields in a fixed
' order, each followed by UtilityFunction.AddDelimiter, and ends the line with a newline. It picks
' each field's content from strType (C1, C2, C3, C4, C5, C6 or C9), from the "Modify without TAN"
' setting, and from AccYear limits of 2009, 2012, 2021 and 2026. Many deductor fields are filled
' only in the modify case and are left empty for C4, C5, C6 and C9. The function also writes
' shared state: it advances iLineCount, may fill Deductor.LastTANNO, and sets boolCreated and
' govsec, so code that reads those flags depends on this call having run first.
Imports DevExpress.Spreadsheet
Imports DevExpress.CodeParser
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.Spreadsheet.Functions
Imports DevExpress.XtraSpreadsheet.Model
Imports System.Security.Permissions
Imports System.Web

Imports DevExpress.Spreadsheet.Core
Imports System.Text

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns the whole header line, including its trailing newline. AccYear is year text: the
    ''' implicit numeric comparisons below throw on non-numeric text, and that ends in the Catch.
    ''' </summary>
    Function CreateBatchHeader(ByVal strType As String, ByVal AccYear As String) As String
        Dim sb As New Text.StringBuilder

        Dim sChallanCount As String = ""

        Try
            ' The shared line counter is advanced before any field is built, so it stays advanced
            ' even if a later step throws. The new value is the line's first field.
            iLineCount = iLineCount + 1
            sb.Append(iLineCount & UtilityFunction.AddDelimiter)

            ' Each field is written as its value followed by one delimiter, and each
            ' Append(AddDelimiter() & "") writes one empty field. Field positions are counted by
            ' delimiters, so every branch of each If block below appends the same number of
            ' fields. Keep that balance when changing a branch.
            sb.Append("BH" & UtilityFunction.AddDelimiter())
            ' CountBatchNumber is written as it stands; this function does not change it.
            sb.Append(CountBatchNumber & UtilityFunction.AddDelimiter())

            sChallanCount = ""
            If strType = "C2" Then
                Dim counter As Integer = 0
                ' For C2 the count is the number of MODIFY challans that have no matching deductee
                ' row. Each challan adds at most 1 to counter, because the inner loop exits on its
                ' first match. Example: 5 MODIFY challans, 3 of them with deductee rows, gives 5 -
                ' 3 = 2.
                Dim details = From C In DT_ChallanDetails.AsEnumerable Where C.Field(Of String)("TypeofChange") = "MODIFY" Select C
                For Each row In details
                    Dim DeducteeDetails = From P In DT_DeducteeDetails.AsEnumerable.Where(Function(f) f.Field(Of Decimal)("ChallanSerialNo") = row("SerialNo")) Distinct
                    For Each DedRow In DeducteeDetails
                        If DedRow("ChallanSerialNo") = row("SerialNo") Then
                            counter = counter + 1
                            Exit For
                        End If
                    Next
                Next
                ' details is a deferred LINQ query, so Count enumerates the challan table again
                ' here.
                sChallanCount = details.Count - counter
            ElseIf strType = "C3" Then
                sChallanCount = getNumberOfChallan()
            ElseIf strType = "C5" Then

                sChallanCount = getNumberOfChallanC5()
            ElseIf strType = "C9" Then
                ' For C9 only rows whose TypeOfChange is ADD are counted. C1, C4 and C6 leave the
                ' count field empty.
                sChallanCount = DT_ChallanDetails.Select("TypeOfChange = 'ADD'").Count

            Else
                sChallanCount = ""
            End If
            sb.Append(sChallanCount & UtilityFunction.AddDelimiter())

            ' From accounting year 2026 each form name is replaced by a numeric code; before that
            ' the form name itself is written. When FormName matches none of the four names, no
            ' field is appended here.
            If FormName = "24Q" Then
                ' Val gives 0 for non-numeric text, so such input takes the pre-2026 branch here.
                ' The implicit comparisons in the other three branches would throw instead.
                If Val(AccYear) >= 2026 Then
                    sb.Append("138" & UtilityFunction.AddDelimiter())
                Else
                    sb.Append("24Q" & UtilityFunction.AddDelimiter())
                End If

            ElseIf FormName = "26Q" Then

                If AccYear >= 2026 Then
                    sb.Append("140" & UtilityFunction.AddDelimiter())
                Else

                    sb.Append("26Q" & UtilityFunction.AddDelimiter())
                End If

            ElseIf FormName = "27Q" Then

                If AccYear >= 2026 Then
                    sb.Append("144" & UtilityFunction.AddDelimiter())
                Else

                    sb.Append("27Q" & UtilityFunction.AddDelimiter())
                End If

            ElseIf FormName = "27EQ" Then
                If AccYear >= 2026 Then
                    sb.Append("143" & UtilityFunction.AddDelimiter())
                Else

                    sb.Append("27EQ" & UtilityFunction.AddDelimiter())
                End If

            End If
            ' The correction type follows the form code.
            sb.Append(strType & UtilityFunction.AddDelimiter())

            Dim strModify As String = ""


            ' strModify is empty for C1, C4, C5, C6 and C9; for the other types it is "1" or "0",
            ' taken from Deductor.Modify. Later fields test it both as text and through Val, where
            ' the empty string counts as 0.
            If strType = "C5" Or strType = "C1" Or strType = "C9" Or strType = "C4" Or strType = "C6" Then
                strModify = ""
            ElseIf Deductor.Modify = "Modify without TAN" Then
                strModify = "1"
            Else
                strModify = "0"
            End If
            sb.Append(strModify & UtilityFunction.AddDelimiter())
            ' Both receipt numbers go through AddZero15 with length 15 and then ReplaceSplChr.
            sb.Append(ReplaceSplChr(AddZero15(Deductor.ReceiptNoofOriginalReturn, 15)) & UtilityFunction.AddDelimiter())
            sb.Append(ReplaceSplChr(AddZero15(Deductor.PreviousReceiptNo, 15)) & UtilityFunction.AddDelimiter())

            ' Two fields that are always empty follow the receipt numbers.
            sb.Append(UtilityFunction.AddDelimiter() & "")
            sb.Append(UtilityFunction.AddDelimiter() & "")

            ' A blank LastTANNO is filled from cell B1 and stored back on Deductor, so the
            ' fallback stays in place after this call. Cells takes zero-based row and column
            ' indexes.
            If Deductor.LastTANNO.Trim() = "" Then
                Deductor.LastTANNO = sheetDeductor.Cells(0, 1).DisplayText.ToString()
            End If
            sb.Append(ReplaceSplChr(Deductor.LastTANNO) & UtilityFunction.AddDelimiter())
            ' boolCreated is set from the text of cell C2, not from Deductor.Modify, and this
            ' function never reads it.
            Dim ModifyTan As String = sheetDeductor.Cells(1, 2).DisplayText.ToString()
            If ModifyTan = "Modify without TAN" Then
                boolCreated = True
            Else
                boolCreated = False
            End If
            ' C5 gets an empty field here; every other type repeats the text of cell B1.
            If strType = "C5" Then
                sb.Append(UtilityFunction.AddDelimiter() & "")
            Else
                sb.Append(ReplaceSplChr(sheetDeductor.Cells(0, 1).DisplayText.ToString()) & UtilityFunction.AddDelimiter())
            End If

            sb.Append(UtilityFunction.AddDelimiter() & "")
            ' C1 is not in this exclusion list, so for C1 this field depends on Deductor.Modify,
            ' as it does for C2 and C3.
            If strType = "C5" Or strType = "C9" Or strType = "C4" Or strType = "C6" Then
                sb.Append(UtilityFunction.AddDelimiter() & "")
            ElseIf Deductor.Modify = "Modify without TAN" Then
                sb.Append(ReplaceSplChr(Trim(sheetDeductor.Cells(1, 1).DisplayText.ToString())) & UtilityFunction.AddDelimiter())
            Else
                sb.Append(UtilityFunction.AddDelimiter() & "")
            End If

            ' AccYear and AccYear + 1 are joined with a dash and split back into two items; +
            ' binds tighter than &. Example with "2024": the array is ("2024", "2025"). The first
            ' field becomes 2025 & "26" = "202526", and the second becomes "2024" & "25" =
            ' "202425".
            Dim arrFinYear() As String = Split(AccYear & "-" & Val(AccYear) + 1, "-", -1, CompareMethod.Text)
            Dim StartYear As String = arrFinYear(0)
            Dim endYear As String = arrFinYear(1)
            sb.Append(Val(arrFinYear(0)) + 1 & Microsoft.VisualBasic.Right((Val(arrFinYear(1)) + 1), 2) & UtilityFunction.AddDelimiter())
            sb.Append(arrFinYear(0) & Microsoft.VisualBasic.Right((arrFinYear(1)), 2) & UtilityFunction.AddDelimiter())
            ' The period is trimmed and cleaned; cell B3 follows it for every type.
            sb.Append(ReplaceSplChr(Trim(Deductor.Period)) & UtilityFunction.AddDelimiter())
            sb.Append(Trim(ReplaceSplChr(sheetDeductor.Cells(2, 1).Value.ToString())) & UtilityFunction.AddDelimiter())

            Dim strDeductee As String = ""
            ' The branch field is filled only when strModify is "1" or the type is C1. From 2026
            ' it always comes from cell C24. Before 2026 it comes from DeductorBranch, or "N.A"
            ' when that is blank. C9, and C2 or C3 with strModify "0", get an empty field.
            If strType = "C5" Or strType = "C4" Or strType = "C6" Then
                strDeductee = ""
            ElseIf Val(strModify) = 1 Or strType = "C1" Then
                If Trim(Deductor.DeductorBranch) = "" Then
                    strDeductee = "N.A"
                    If Val(AccYear) >= 2026 Then
                        strDeductee = ReplaceSplChr(Trim(sheetDeductor.Cells(23, 2).Value.ToString()))
                    Else
                        strDeductee = "N.A"
                    End If
                Else
                    strDeductee = ReplaceSplChr(Trim(Deductor.DeductorBranch))
                    If Val(AccYear) >= 2026 Then
                        strDeductee = ReplaceSplChr(Trim(sheetDeductor.Cells(23, 2).Value.ToString()))
                    Else
                        strDeductee = ReplaceSplChr(Trim(Deductor.DeductorBranch))
                    End If

                End If

            Else
                strDeductee = ""
            End If
            sb.Append(Trim(strDeductee) & UtilityFunction.AddDelimiter())


            Dim strAddress As String = ""
            If strType = "C5" Or strType = "C9" Or strType = "C4" Or strType = "C6" Then
                strAddress = ""
            ElseIf Deductor.Modify = "Modify without TAN" Then
                strAddress = ReplaceSplChr(Deductor.DeductorAdd1)
            Else
                strAddress = ""
            End If
            sb.Append(Trim(strAddress) & UtilityFunction.AddDelimiter())

            ' Four more address fields: DeductorAdd2 and cells B7 to B9. C1 gets them even without
            ' the modify setting, because the test is Val(strModify) = 1 Or C1.
            If strType = "C5" Or strType = "C9" Or strType = "C4" Or strType = "C6" Then
                sb.Append(UtilityFunction.AddDelimiter() & "")
                sb.Append(UtilityFunction.AddDelimiter() & "")
                sb.Append(UtilityFunction.AddDelimiter() & "")
                sb.Append(UtilityFunction.AddDelimiter() & "")

            ElseIf Val(strModify) = 1 Or strType = "C1" Then
                sb.Append(ReplaceSplChr(Deductor.DeductorAdd2) & UtilityFunction.AddDelimiter())
                sb.Append(ReplaceSplChr(Trim(sheetDeductor.Cells(6, 1).Value.ToString())) & UtilityFunction.AddDelimiter())
                sb.Append(ReplaceSplChr(Trim(sheetDeductor.Cells(7, 1).Value.ToString())) & UtilityFunction.AddDelimiter())
                sb.Append(ReplaceSplChr(Trim(sheetDeductor.Cells(8, 1).Value.ToString())) & UtilityFunction.AddDelimiter())
            Else
                sb.Append(UtilityFunction.AddDelimiter() & "")
                sb.Append(UtilityFunction.AddDelimiter() & "")
                sb.Append(UtilityFunction.AddDelimiter() & "")
                sb.Append(UtilityFunction.AddDelimiter() & "")
            End If

            ' The state code from cell B10 is written for every type. GetState maps it and AddZero
            ' pads it to width 2.
            sb.Append(ReplaceSplChr(AddZero(GetState(Trim(sheetDeductor.Cells(9, 1).Value.ToString())), 2)) & UtilityFunction.AddDelimiter())

            ' In the modify case these five fields are cell B11, cell B14, then C22 from 2026 or
            ' B12 before, then B13, then an empty field from 2026 or B15 before.
            If strType = "C5" Or strType = "C9" Or strType = "C4" Or strType = "C6" Then
                sb.Append(UtilityFunction.AddDelimiter() & "")
                sb.Append(UtilityFunction.AddDelimiter() & "")
                sb.Append(UtilityFunction.AddDelimiter() & "")
                sb.Append(UtilityFunction.AddDelimiter() & "")
                sb.Append(UtilityFunction.AddDelimiter() & "")
            ElseIf Deductor.Modify = "Modify without TAN" Then

                sb.Append(ReplaceSplChr(Trim(sheetDeductor.Cells(10, 1).Value.ToString())) & UtilityFunction.AddDelimiter())
                sb.Append(ReplaceSplChr(Trim(sheetDeductor.Cells(13, 1).Value.ToString())) & UtilityFunction.AddDelimiter())
                If Val(AccYear) >= 2026 Then
                    sb.Append(ReplaceSplChr(Trim(sheetDeductor.Cells(21, 2).Value.ToString())) & UtilityFunction.AddDelimiter())
                Else
                    sb.Append(ReplaceSplChr(Trim(sheetDeductor.Cells(11, 1).Value.ToString())) & UtilityFunction.AddDelimiter())
                End If
                sb.Append(ReplaceSplChr(Trim(sheetDeductor.Cells(12, 1).Value.ToString())) & UtilityFunction.AddDelimiter())

                If Val(AccYear) >= 2026 Then
                    sb.Append(UtilityFunction.AddDelimiter() & "")
                Else
                    sb.Append(ReplaceSplChr(Trim(sheetDeductor.Cells(14, 1).Value.ToString())) & UtilityFunction.AddDelimiter())
                End If

            Else
                sb.Append(UtilityFunction.AddDelimiter() & "")
                sb.Append(UtilityFunction.AddDelimiter() & "")
                sb.Append(UtilityFunction.AddDelimiter() & "")
                sb.Append(UtilityFunction.AddDelimiter() & "")
                sb.Append(UtilityFunction.AddDelimiter() & "")
            End If
            ' Cell B16 is written for every type; the same cell decides govsec further down.
            sb.Append(ReplaceSplChr(Trim(sheetDeductor.Cells(15, 1).Value.ToString())) & UtilityFunction.AddDelimiter())

            ' Ten responsible-person fields, filled only in the modify case. Their state code is
            ' read from cell B24 through GetState, not from Deductor.
            If strType = "C5" Or strType = "C9" Or strType = "C4" Or strType = "C6" Then
                sb.Append(UtilityFunction.AddDelimiter() & "")
                sb.Append(UtilityFunction.AddDelimiter() & "")
                sb.Append(UtilityFunction.AddDelimiter() & "")
                sb.Append(UtilityFunction.AddDelimiter() & "")
                sb.Append(UtilityFunction.AddDelimiter() & "")
                sb.Append(UtilityFunction.AddDelimiter() & "")
                sb.Append(UtilityFunction.AddDelimiter() & "")
                sb.Append(UtilityFunction.AddDelimiter() & "")
                sb.Append(UtilityFunction.AddDelimiter() & "")
                sb.Append(UtilityFunction.AddDelimiter() & "")
            ElseIf Deductor.Modify = "Modify without TAN" Then
                sb.Append(ReplaceSplChr(Deductor.RespName) & UtilityFunction.AddDelimiter())
                sb.Append(ReplaceSplChr(Deductor.RespDesig) & UtilityFunction.AddDelimiter())
                sb.Append(ReplaceSplChr(Deductor.RespAdd1) & UtilityFunction.AddDelimiter())
                sb.Append(ReplaceSplChr(Deductor.RespAdd2) & UtilityFunction.AddDelimiter())
                sb.Append(ReplaceSplChr(Deductor.RespAdd3) & UtilityFunction.AddDelimiter())
                sb.Append(ReplaceSplChr(Deductor.RespAdd4) & UtilityFunction.AddDelimiter())
                sb.Append(ReplaceSplChr(Deductor.RespAdd5) & UtilityFunction.AddDelimiter())
                sb.Append(AddZero(GetState(Trim(sheetDeductor.Cells(23, 1).Value.ToString())), 2) & UtilityFunction.AddDelimiter())
                sb.Append(Deductor.RespPIN & UtilityFunction.AddDelimiter())
                sb.Append(Deductor.RespEmail & UtilityFunction.AddDelimiter())
            Else
                sb.Append(UtilityFunction.AddDelimiter() & "")
                sb.Append(UtilityFunction.AddDelimiter() & "")
                sb.Append(UtilityFunction.AddDelimiter() & "")
                sb.Append(UtilityFunction.AddDelimiter() & "")
                sb.Append(UtilityFunction.AddDelimiter() & "")
                sb.Append(UtilityFunction.AddDelimiter() & "")
                sb.Append(UtilityFunction.AddDelimiter() & "")
                sb.Append(UtilityFunction.AddDelimiter() & "")
                sb.Append(UtilityFunction.AddDelimiter() & "")
                sb.Append(UtilityFunction.AddDelimiter() & "")
            End If


            ' Mobile field: empty for years up to 2009 and for the excluded types. For C2 and C3
            ' it is empty unless strModify is "1"; other types reaching here, such as C1, always
            ' get it. From 2026 it comes from cell C30, before that from Deductor.MobileNo.
            If strType = "C5" Or strType = "C9" Or strType = "C4" Or strType = "C6" Then
                sb.Append(UtilityFunction.AddDelimiter() & "")
            ElseIf AccYear > 2009 Then
                If strType = "C2" Or strType = "C3" Then
                    If strModify = "0" Then
                        sb.Append(UtilityFunction.AddDelimiter() & "")

                    ElseIf AccYear >= 2026 Then
                        sb.Append(ReplaceSplChr(Trim(sheetDeductor.Cells(29, 2).Value.ToString())) & UtilityFunction.AddDelimiter())
                    Else
                        sb.Append(Deductor.MobileNo & UtilityFunction.AddDelimiter())
                    End If
                Else
                    If AccYear >= 2026 Then
                        sb.Append(ReplaceSplChr(Trim(sheetDeductor.Cells(29, 2).Value.ToString())) & UtilityFunction.AddDelimiter())
                    Else
                        sb.Append(Deductor.MobileNo & UtilityFunction.AddDelimiter())
                    End If

                End If
            Else
                sb.Append(UtilityFunction.AddDelimiter() & "")
            End If

            ' STD and telephone fields, written only in the modify case after 2009. The STD code
            ' comes from C28 from 2026, otherwise from RespSTD. A telephone of 7 characters or
            ' fewer is replaced by MobileNo; for example, a 6-character number falls back to the
            ' mobile number.
            If strType = "C5" Or strType = "C9" Or strType = "C4" Or strType = "C6" Then
                sb.Append(UtilityFunction.AddDelimiter() & "")
                sb.Append(UtilityFunction.AddDelimiter() & "")
            ElseIf Deductor.Modify = "Modify without TAN" Then
                If AccYear > 2009 Then
                    If AccYear >= 2026 Then
                        sb.Append(ReplaceSplChr(Trim(sheetDeductor.Cells(27, 2).Value.ToString())) & UtilityFunction.AddDelimiter())
                    Else
                        sb.Append(ReplaceSplChr(Deductor.RespSTD) & UtilityFunction.AddDelimiter())
                    End If
                    If Deductor.RespTelephone.Length > 7 Then
                        sb.Append(ReplaceSplChr(Deductor.RespTelephone) & UtilityFunction.AddDelimiter())
                    Else
                        sb.Append(ReplaceSplChr(Deductor.MobileNo) & UtilityFunction.AddDelimiter())
                    End If

                Else
                    sb.Append(UtilityFunction.AddDelimiter() & "")
                    sb.Append(UtilityFunction.AddDelimiter() & "")
                End If

            Else
                sb.Append(UtilityFunction.AddDelimiter() & "")
                sb.Append(UtilityFunction.AddDelimiter() & "")
            End If

            ' Change-of-address flag: before 2026, ChngAddResp is written when it is exactly "Y"
            ' or "N", and DeductorChAddress otherwise. From 2026 the field is empty.
            If strType = "C5" Or strType = "C9" Or strType = "C4" Or strType = "C6" Then
                sb.Append(UtilityFunction.AddDelimiter() & "")
            ElseIf Deductor.Modify = "Modify without TAN" Then

                If AccYear >= 2026 Then
                    sb.Append(UtilityFunction.AddDelimiter() & "")
                Else
                    If Deductor.ChngAddResp = "Y" Or Deductor.ChngAddResp = "N" Then
                        sb.Append(Deductor.ChngAddResp & UtilityFunction.AddDelimiter())
                    Else
                        sb.Append(Deductor.DeductorChAddress & UtilityFunction.AddDelimiter())
                    End If

                End If
            Else
                sb.Append(UtilityFunction.AddDelimiter() & "")
            End If

            ' govsec becomes True only when cell B16, trimmed, is exactly "A" or "S". This
            ' function sets the shared flag but does not read it.
            If Trim(sheetDeductor.Cells(15, 1).Value.ToString()) = "A" Or Trim(sheetDeductor.Cells(15, 1).Value.ToString()) = "S" Then
                govsec = True
            Else
                govsec = False
            End If
            ' Totals are rounded to a whole number first; then FormatNumber adds two decimals,
            ' with no grouping and no parentheses. Math.Round sends halves to the even number, so
            ' 1234.5 gives "1234.00" and 1235.5 gives "1236.00".
            If strType = "C3" Then
                sb.Append(FormatNumber(Math.Round(getTotalDepositedAmount, 0), 2, True, False, False) & UtilityFunction.AddDelimiter())
            ElseIf strType = "C2" Then
                sb.Append(FormatNumber(Math.Round(getTotalDepositedAmountC2, 0), 2, True, False, False) & UtilityFunction.AddDelimiter())
            ElseIf strType = "C5" Then
                sb.Append(UtilityFunction.AddDelimiter() & "")
            ElseIf strType = "C9" Then
                sb.Append(FormatNumber(Math.Round(getTotalDepositedAmountC9, 0), 2, True, False, False) & UtilityFunction.AddDelimiter())
            ElseIf strType = "C4" Then
                sb.Append(UtilityFunction.AddDelimiter() & "")
            Else
                sb.Append(UtilityFunction.AddDelimiter() & "")
            End If

            ' This field is always empty.
            sb.Append(UtilityFunction.AddDelimiter() & "")
            ' Gross income count: written only for 24Q. C5 writes the count in Q4 and "0" in other
            ' quarters, C4 writes it only in Q4, and every other case is empty.
            If FormName = "24Q" Then
                If strType = "C5" Then

                    If nQuarter = "Q4" Then
                        sb.Append(CountofGrossIncomeForC5() & UtilityFunction.AddDelimiter())
                    Else
                        sb.Append("0" & UtilityFunction.AddDelimiter())
                    End If

                ElseIf strType = "C4" And nQuarter = "Q4" Then

                    If nQuarter = "Q4" Then
                        sb.Append(CountofGrossIncomeForC4() & UtilityFunction.AddDelimiter())
                    Else
                        sb.Append("0" & UtilityFunction.AddDelimiter())
                    End If
                Else
                    sb.Append(UtilityFunction.AddDelimiter() & "")
                End If
            Else
                sb.Append(UtilityFunction.AddDelimiter() & "")
            End If
            ' Total salary is written for C4 in Q4, whatever the form name. It gets two decimals
            ' but, unlike the totals above, is not rounded first.
            If strType = "C4" And nQuarter = "Q4" Then
                sb.Append(FormatNumber(getTotalSalary(), 2, True, False, False) & UtilityFunction.AddDelimiter())
            Else
                sb.Append(UtilityFunction.AddDelimiter() & "")

            End If
            ' Before 2026 this field is the constant "N"; from 2026 it is empty.
            If AccYear >= 2026 Then
                sb.Append(UtilityFunction.AddDelimiter() & "")
            Else
                sb.Append("N" & UtilityFunction.AddDelimiter())
            End If

            sb.Append(UtilityFunction.AddDelimiter() & "")

            ' In the modify case, DeductorType is written here, and the next fields branch on its
            ' value.
            If strType = "C5" Or strType = "C9" Or strType = "C4" Or strType = "C6" Then
                sb.Append(UtilityFunction.AddDelimiter() & "")
            ElseIf Deductor.Modify = "Modify without TAN" Then
                sb.Append(Deductor.DeductorType & UtilityFunction.AddDelimiter())
            Else
                sb.Append(UtilityFunction.AddDelimiter() & "")

            End If

            If strType = "C5" Or strType = "C9" Or strType = "C4" Or strType = "C6" Then
                sb.Append(UtilityFunction.AddDelimiter() & "")
            ElseIf Deductor.Modify = "Modify without TAN" Then
                ' The state code from B10 is repeated here only for deductor types S, E, H and N.
                If Deductor.DeductorType = "S" Or Deductor.DeductorType = "E" Or Deductor.DeductorType = "H" Or Deductor.DeductorType = "N" Then
                    sb.Append(AddZero(GetState(Trim(sheetDeductor.Cells(9, 1).Value.ToString())), 2) & UtilityFunction.AddDelimiter())
                Else
                    sb.Append(UtilityFunction.AddDelimiter() & "")
                End If
            Else
                sb.Append(UtilityFunction.AddDelimiter() & "")
            End If

            If strType = "C5" Or strType = "C9" Or strType = "C4" Or strType = "C6" Then
                sb.Append(UtilityFunction.AddDelimiter() & "")
            ElseIf Deductor.Modify = "Modify without TAN" Then
                ' For deductor type A before 2026, a blank PAO code becomes the placeholder text
                ' PAOCDNOTAVBL. From 2026 the field is empty either way.
                If Deductor.DeductorType = "A" Then
                    If Trim(Deductor.PAOCode) = "" Then
                        If AccYear >= 2026 Then
                            sb.Append(UtilityFunction.AddDelimiter() & "")
                        Else
                            sb.Append("PAOCDNOTAVBL" & UtilityFunction.AddDelimiter())
                        End If

                    Else
                        If AccYear >= 2026 Then
                            sb.Append(UtilityFunction.AddDelimiter() & "")
                        Else
                            sb.Append(Deductor.PAOCode & UtilityFunction.AddDelimiter())
                        End If
                    End If
                Else
                    sb.Append(UtilityFunction.AddDelimiter() & "")
                End If
            Else
                sb.Append(UtilityFunction.AddDelimiter() & "")
            End If

            If strType = "C5" Or strType = "C9" Or strType = "C4" Or strType = "C6" Then
                sb.Append(UtilityFunction.AddDelimiter() & "")
            ElseIf Deductor.Modify = "Modify without TAN" Then
                ' Same rule as the PAO code: for type A before 2026, a blank DDO code becomes
                ' DDOCDNOTAVBL, and from 2026 the field is empty.
                If Deductor.DeductorType = "A" Then
                    If Trim(Deductor.DDOCode) = "" Then
                        If AccYear >= 2026 Then
                            sb.Append(UtilityFunction.AddDelimiter() & "")
                        Else
                            sb.Append("DDOCDNOTAVBL" & UtilityFunction.AddDelimiter())
                        End If
                    Else


                        If AccYear >= 2026 Then
                            sb.Append(UtilityFunction.AddDelimiter() & "")
                        Else
                            sb.Append(Deductor.DDOCode & UtilityFunction.AddDelimiter())
                        End If
                    End If


                Else
                    sb.Append(UtilityFunction.AddDelimiter() & "")
                End If
            Else
                sb.Append(UtilityFunction.AddDelimiter() & "")

            End If


            If strType = "C5" Or strType = "C9" Or strType = "C4" Or strType = "C6" Then
                sb.Append(UtilityFunction.AddDelimiter() & "")
                sb.Append(UtilityFunction.AddDelimiter() & "")
            ElseIf Deductor.Modify = "Modify without TAN" Then
                ' For deductor types A, D and G, cell B49 is upper-cased and written. A value of
                ' "99" adds "Other" as the next field; otherwise that next field is empty.
                If Deductor.DeductorType = "A" Or Deductor.DeductorType = "D" Or Deductor.DeductorType = "G" Then
                    Dim sCode As String = UCase(Trim(sheetDeductor.Cells(48, 1).Value.ToString()))
                    sb.Append(sCode & UtilityFunction.AddDelimiter())
                    If sCode = "99" Then
                        sb.Append("Other" & UtilityFunction.AddDelimiter())
                    Else
                        sb.Append(UtilityFunction.AddDelimiter() & "")
                    End If
                Else
                    sb.Append(UtilityFunction.AddDelimiter() & "")
                    sb.Append(UtilityFunction.AddDelimiter() & "")
                End If
            Else
                sb.Append(UtilityFunction.AddDelimiter() & "")
                sb.Append(UtilityFunction.AddDelimiter() & "")
            End If


            ' Cell C18 is written for every type.
            sb.Append(ReplaceSplChr(Trim(sheetDeductor.Cells(17, 2).Value.ToString())) & UtilityFunction.AddDelimiter())

            If strType = "C5" Or strType = "C9" Or strType = "C4" Or strType = "C6" Then
                sb.Append(UtilityFunction.AddDelimiter() & "")
                sb.Append(UtilityFunction.AddDelimiter() & "")
            ElseIf Deductor.Modify = "Modify without TAN" Then
                ' Before 2026, cells B51 and B52 are written trimmed but without ReplaceSplChr.
                ' From 2026 both fields are empty.
                If AccYear >= 2026 Then
                    sb.Append(UtilityFunction.AddDelimiter() & "")
                    sb.Append(UtilityFunction.AddDelimiter() & "")
                Else
                    sb.Append(Trim(sheetDeductor.Cells(50, 1).Value.ToString()) & UtilityFunction.AddDelimiter())
                    sb.Append(Trim(sheetDeductor.Cells(51, 1).Value.ToString()) & UtilityFunction.AddDelimiter())
                End If
            Else
                sb.Append(UtilityFunction.AddDelimiter() & "")
                sb.Append(UtilityFunction.AddDelimiter() & "")
            End If

            ' Six fields that are always empty.
            sb.Append(UtilityFunction.AddDelimiter() & "")
            sb.Append(UtilityFunction.AddDelimiter() & "")
            sb.Append(UtilityFunction.AddDelimiter() & "")
            sb.Append(UtilityFunction.AddDelimiter() & "")
            sb.Append(UtilityFunction.AddDelimiter() & "")
            sb.Append(UtilityFunction.AddDelimiter() & "")

            ' AIN number: only after 2012, only for types outside C4, C5, C6 and C9, and only when
            ' strModify is "1". So it can be filled only for C2 or C3.
            If (AccYear > 2012) Then
                If strType = "C4" Or strType = "C5" Or strType = "C9" Or strType = "C6" Then
                    sb.Append(UtilityFunction.AddDelimiter() & "")
                Else

                    If strModify = "1" Then
                        sb.Append(ReplaceSplChr(Deductor.AIN_number) + UtilityFunction.AddDelimiter())
                    Else
                        sb.Append(UtilityFunction.AddDelimiter() & "")
                    End If

                End If
            Else
                sb.Append(UtilityFunction.AddDelimiter() & "")
            End If


            ' Cell C20 is written on both year branches. The field after it depends on year, form
            ' and quarter, and the line always closes with a delimiter and a newline.
            If AccYear > 2009 Then
                sb.Append(Trim(sheetDeductor.Cells(19, 2).Value.ToString()) & UtilityFunction.AddDelimiter())

                If AccYear >= 2021 Then

                    If FormName = "24Q" Then
                        ' From 2021, in Q4 of 24Q, C4 and C6 get an empty field and C5 gets "0".
                        ' The first test already takes C4 and C6, so the second one matches only
                        ' C5.
                        If nQuarter = "Q4" And (strType = "C6" Or strType = "C4") Then
                            sb.Append(UtilityFunction.AddDelimiter() & "")
                        ElseIf nQuarter = "Q4" And (strType = "C6" Or strType = "C5" Or strType = "C4") Then
                            sb.Append("0" & UtilityFunction.AddDelimiter())
                        Else
                            sb.Append(UtilityFunction.AddDelimiter() & "")
                        End If
                    Else
                        sb.Append(UtilityFunction.AddDelimiter() & "")
                    End If


                Else
                    ' Before 2021, only C5 of 24Q in Q4 gets "0" here.
                    If strType = "C5" And FormName = "24Q" And nQuarter = "Q4" Then
                        sb.Append("0" & UtilityFunction.AddDelimiter())
                    Else

                        sb.Append(UtilityFunction.AddDelimiter() & "")
                    End If
                End If

                ' Every path appends the same closing delimiter and newline.
                If (strType = "C6" Or strType = "C4") And nQuarter = "Q4" Then
                    If AccYear >= 2021 Then
                        sb.Append(UtilityFunction.AddDelimiter() & Environment.NewLine)
                    Else
                        sb.Append(UtilityFunction.AddDelimiter() & Environment.NewLine)
                    End If
                Else
                    sb.Append(UtilityFunction.AddDelimiter() & Environment.NewLine)
                End If
            Else
                ' For years up to 2009 the same trailing layout is written: cell C20, one empty
                ' field, then the closing delimiter and newline.
                sb.Append(Trim(sheetDeductor.Cells(19, 2).Value.ToString()) & UtilityFunction.AddDelimiter())
                sb.Append(UtilityFunction.AddDelimiter() & "")
                sb.Append(UtilityFunction.AddDelimiter() & Environment.NewLine)
            End If

            '305D
            If strType = "C6" And nQuarter = "Q4" Then
                ' After a C6 header in Q4, the shared counter is overwritten with
                ' salaryiLineCount. The next line number then continues from that value, not from
                ' this header's number.
                iLineCount = salaryiLineCount
            End If

            CreateBatchHeader = sb.ToString

        Catch ex As Exception
            ' The exception is not rethrown. Because the return value is assigned only at the end
            ' of the Try, the caller receives Nothing after the wait state ends and the error is
            ' logged.
            FinishWaiting()
            CreateLog(ex, Me.Name, "CreateBatchHeader")
        End Try
    End Function

End Class
