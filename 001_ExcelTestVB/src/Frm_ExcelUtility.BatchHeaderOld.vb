' Builds one delimited batch header ("BH") record for a return file, taking values from the
' Deductor object, the sheetDeductor worksheet and form-level fields such as FormName, nQuarter,
' CountBatchNumber and the challan arrays. Many fields depend on strType: C4, C5 and C9 blank most
' deductor and responsible-person fields, while C2 and C3 fill them only when Deductor.Modify is
' "Modify without TAN". Besides returning the line, the method advances iLineCount and sets
' boolCreated and govsec, so Deductor and the sheet must be loaded before it runs. Calling it
' again therefore also changes those fields.
Imports System.Data.OleDb
Imports System.Text
Imports WebTel.Ext
Imports System.Net.Mail
Imports WebTel.Helper
Imports WebTel.DAL
Imports ExtExpress
Imports System.Net.NetworkInformation
Imports Newtonsoft.Json

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Returns one header line ending in a newline, with fields appended in a fixed column order;
    ''' every branch appends the same number of fields for a column, so changing one branch without
    ''' the others would shift all later columns.
    ''' </summary>
    Function CreateBatchHeader_old(ByVal strType As String, ByVal AccYear As String) As String
        Dim builder As New System.Text.StringBuilder()
        Dim ChallanCount As String = ""
        ' Form-level record counter, incremented before use, so two calls in a row advance it
        ' twice and each header gets the next sequence number.
        iLineCount = iLineCount + 1
        '1st Column Start
        builder.Append(iLineCount & AddDelimiter)
        '1st Column End
        '2nd Column start
        builder.Append("BH" & AddDelimiter)
        '2nd Column End
        '3rd Column start
        builder.Append(CountBatchNumber & AddDelimiter)
        '3rd Column End
        ''4th Column Start
        ChallanCount = ""
        ' Challan count column: C2 and C5 count array elements, C3 and C9 ask helper functions,
        ' and any other type (C1, C4) gets an empty field.
        If strType = "C2" Then
            ' UBound plus one gives the element count, e.g. ChallanC2 with indices 0 to 2 gives 3;
            ' the Integer is turned into text when assigned to the String.
            ChallanCount = UBound(ChallanC2) + 1
        ElseIf strType = "C3" Then
            ChallanCount = getNumberOfChallan()
        ElseIf strType = "C5" Then
            ' Checked first because UBound on an unallocated ChallanC5 would raise an error
            ' instead of returning a count.
            If IsArrayC5Empty() Then
                ChallanCount = "0"
            Else
                ChallanCount = UBound(ChallanC5) + 1
            End If

        ElseIf strType = "C9" Then
            ChallanCount = getNumberOfChallanC9()
        Else
            ChallanCount = ""
        End If

        builder.Append(ChallanCount & AddDelimiter)
        '4th Column End

        '5th Column Start
        If FormName = "24Q" Then
            ' Only these four form names write this column; for any other FormName nothing is
            ' appended here, not even a delimiter.
            builder.Append("24Q" & AddDelimiter)
        ElseIf FormName = "26Q" Then
            builder.Append("26Q" & AddDelimiter)
        ElseIf FormName = "27Q" Then
            builder.Append("27Q" & AddDelimiter)
        ElseIf FormName = "27EQ" Then
            builder.Append("27EQ" & AddDelimiter)
        End If
        '5th Column End

        '6th Column Start
        builder.Append(strType & AddDelimiter)
        '6th Column End

        '7th Column Start
        Dim modify As String = ""
        ' modify is "" for C1, C4, C5 and C9, otherwise "1" or "0" from Deductor.Modify; Val("")
        ' is 0, so later Val(modify) = 1 checks are false for those types.
        If strType = "C5" Or strType = "C1" Or strType = "C9" Or strType = "C4" Then
            modify = ""
        Else
            If Deductor.Modify = "Modify without TAN" Then
                modify = "1"
            Else
                modify = "0"
            End If
        End If

        builder.Append(modify & AddDelimiter)
        ' Both receipt numbers go through AddZero15 with a width of 15.
        builder.Append(AddZero15(Deductor.ReceiptNoofOriginalReturn, 15) & AddDelimiter)
        builder.Append(AddZero15(Deductor.PreviousReceiptNo, 15) & AddDelimiter)
        ' Appending AddDelimiter() with an empty string writes a blank field, keeping the column
        ' position.
        builder.Append(AddDelimiter() & "")
        builder.Append(AddDelimiter() & "")
        builder.Append(Deductor.LastTANNO & AddDelimiter)

        ' boolCreated is read from sheet cell (1,2) text, not from Deductor.Modify, so the two can
        ' disagree if the sheet and object differ.
        If sheetDeductor.Cells(1, 2).DisplayText.ToString = "Modify without TAN" Then
            boolCreated = True
        Else
            boolCreated = False

        End If

        If strType = "C5" Then
            builder.Append(AddDelimiter() & "")
        Else
            ' C5 writes a blank here; all other types copy the display text of sheet cell (0,1).
            builder.Append(sheetDeductor.Cells(0, 1).DisplayText.ToString & AddDelimiter)
        End If

        builder.Append(AddDelimiter() & "")

        If strType = "C5" Or strType = "C9" Or strType = "C4" Then
            builder.Append(AddDelimiter() & "")
        Else
            If Deductor.Modify = "Modify without TAN" Then
                ' Cell (1,1) is written only for types outside C5, C9 and C4 and only in "Modify
                ' without TAN" mode.
                builder.Append(Trim(CStr(sheetDeductor.Cells(1, 1).Value.ToString)) & AddDelimiter)
            Else
                builder.Append(AddDelimiter() & "")
            End If

        End If

        Dim acYear() As String
        ' & binds looser than +, so "2012" becomes "2012-2013" and splits into "2012" and "2013";
        ' AccYear must be numeric text for Val to give the year.
        acYear = Split(AccYear & "-" & Val(AccYear) + 1, "-", -1, CompareMethod.Text)
        Dim arryy1, arryy2 As String
        arryy1 = acYear(0)
        arryy2 = acYear(1)
        ' For "2012" this writes 2013 followed by the last two digits of 2014, giving "201314".
        builder.Append(Val(arryy1) + 1 & Strings.Right(Val(arryy2) + 1, 2) & AddDelimiter)
        ' For "2012" this writes "2012" followed by "13", giving "201213".
        builder.Append(arryy1 & Strings.Right(arryy2, 2) & AddDelimiter)

        builder.Append(Trim(Deductor.Period) & AddDelimiter)
        ' The name from sheet row 2 is trimmed and passed through ReplaceSplChr before writing.
        builder.Append(ReplaceSplChr(Trim(CStr(sheetDeductor.Cells(2, 1).Value.ToString))) & AddDelimiter)

        Dim branch As String

        ' Branch is filled for modify "1" or type C1, with "N.A" when the deductor branch is
        ' blank; C9 falls to the empty case because its modify is "".
        If strType = "C5" Or strType = "C4" Then
            branch = ""
        ElseIf Val(modify) = 1 Or strType = "C1" Then
            If Trim(Deductor.DeductorBranch) = "" Then
                branch = "N.A"
            Else
                branch = ReplaceSplChr(Trim(Deductor.DeductorBranch))
            End If

        Else
            branch = ""
        End If
        builder.Append(Trim(branch) & AddDelimiter)

        Dim Add1 As String
        ' The first address line follows Deductor.Modify only, so a C1 header outside modify mode
        ' leaves it blank even though C1 fills the next address fields.
        If strType = "C5" Or strType = "C9" Or strType = "C4" Then
            Add1 = ""
        ElseIf Deductor.Modify = "Modify without TAN" Then
            Add1 = ReplaceSplChr(Deductor.DeductorAdd1)
        Else
            Add1 = ""
        End If

        builder.Append(Trim(Add1) & AddDelimiter)

        If strType = "C5" Or strType = "C9" Or strType = "C4" Then
            builder.Append(AddDelimiter() & "")
            builder.Append(AddDelimiter() & "")
            builder.Append(AddDelimiter() & "")
            builder.Append(AddDelimiter() & "")

        ElseIf Val(modify) = 1 Or strType = "C1" Then
            builder.Append(ReplaceSplChr(Deductor.DeductorAdd2) & AddDelimiter)
            builder.Append(ReplaceSplChr(Trim(CStr(sheetDeductor.Cells(6, 1).Value.ToString))) & AddDelimiter)
            builder.Append(ReplaceSplChr(Trim(CStr(sheetDeductor.Cells(7, 1).Value.ToString))) & AddDelimiter)
            builder.Append(ReplaceSplChr(Trim(CStr(sheetDeductor.Cells(8, 1).Value.ToString))) & AddDelimiter)

        Else
            builder.Append(AddDelimiter() & "")
            builder.Append(AddDelimiter() & "")
            builder.Append(AddDelimiter() & "")
            builder.Append(AddDelimiter() & "")
        End If

        ' State code from sheet row 9 is written for every type, converted by GetState and padded
        ' by AddZero to width 2; Value.ToString throws if the cell value is Nothing.
        builder.Append(AddZero(GetState(Trim(sheetDeductor.Cells(9, 1).Value.ToString)), 2) & AddDelimiter)

        If strType = "C5" Or strType = "C9" Or strType = "C4" Then
            builder.Append(AddDelimiter() & "")
            builder.Append(AddDelimiter() & "")
            builder.Append(AddDelimiter() & "")
            builder.Append(AddDelimiter() & "")
            builder.Append(AddDelimiter() & "")
        ElseIf Deductor.Modify = "Modify without TAN" Then
            ' Rows are read in the order 10, 13, 11, 12, 14 to match the output column order, not
            ' the sheet order.
            builder.Append(Trim(CStr(sheetDeductor.Cells(10, 1).Value.ToString)) & AddDelimiter)
            builder.Append(Trim(CStr(sheetDeductor.Cells(13, 1).Value.ToString)) & AddDelimiter)
            builder.Append(Trim(CStr(sheetDeductor.Cells(11, 1).Value.ToString)) & AddDelimiter)
            builder.Append(Trim(CStr(sheetDeductor.Cells(12, 1).Value.ToString)) & AddDelimiter)
            builder.Append(Trim(CStr(sheetDeductor.Cells(14, 1).Value.ToString)) & AddDelimiter)

        Else
            builder.Append(AddDelimiter() & "")
            builder.Append(AddDelimiter() & "")
            builder.Append(AddDelimiter() & "")
            builder.Append(AddDelimiter() & "")
            builder.Append(AddDelimiter() & "")
        End If

        ' Sheet row 15 is written for every type; the same cell later sets govsec.
        builder.Append(Trim(CStr(sheetDeductor.Cells(15, 1).Value.ToString)) & AddDelimiter)

        If strType = "C5" Or strType = "C9" Or strType = "C4" Then
            builder.Append(AddDelimiter() & "")
            builder.Append(AddDelimiter() & "")
            builder.Append(AddDelimiter() & "")
            builder.Append(AddDelimiter() & "")
            builder.Append(AddDelimiter() & "")
            builder.Append(AddDelimiter() & "")
            builder.Append(AddDelimiter() & "")
            builder.Append(AddDelimiter() & "")
            builder.Append(AddDelimiter() & "")
            builder.Append(AddDelimiter() & "")

        ElseIf Deductor.Modify = "Modify without TAN" Then
            ' Responsible-person block of ten fields: name, designation, five address lines,
            ' state, PIN and email; the blank branches write exactly ten empty fields to match.
            builder.Append(ReplaceSplChr(Deductor.RespName) & AddDelimiter)
            builder.Append(ReplaceSplChr(Deductor.RespDesig) & AddDelimiter)
            builder.Append(ReplaceSplChr(Deductor.RespAdd1) & AddDelimiter)
            builder.Append(ReplaceSplChr(Deductor.RespAdd2) & AddDelimiter)
            builder.Append(ReplaceSplChr(Deductor.RespAdd3) & AddDelimiter)
            builder.Append(ReplaceSplChr(Deductor.RespAdd4) & AddDelimiter)
            builder.Append(ReplaceSplChr(Deductor.RespAdd5) & AddDelimiter)
            ' The responsible person's state comes from sheet row 23 through the same GetState and
            ' AddZero conversion as the deductor's state.
            builder.Append(AddZero(GetState(Trim(CStr(sheetDeductor.Cells(23, 1).Value.ToString))), 2) & AddDelimiter)
            builder.Append(Deductor.RespPIN & AddDelimiter)
            builder.Append(Deductor.RespEmail & AddDelimiter)

        Else
            builder.Append(AddDelimiter() & "")
            builder.Append(AddDelimiter() & "")
            builder.Append(AddDelimiter() & "")
            builder.Append(AddDelimiter() & "")
            builder.Append(AddDelimiter() & "")
            builder.Append(AddDelimiter() & "")
            builder.Append(AddDelimiter() & "")
            builder.Append(AddDelimiter() & "")
            builder.Append(AddDelimiter() & "")
            builder.Append(AddDelimiter() & "")
        End If

        ' CDbl raises an error if AccYear is not a plain number; years up to 2009 always leave the
        ' mobile field blank.
        If strType = "C5" Or strType = "C9" Or strType = "C4" Then
            builder.Append(AddDelimiter() & "")
        ElseIf CDbl(AccYear) > 2009 Then
            ' For C2 and C3 the mobile number is written only when modify is "1"; other types such
            ' as C1 always write it after 2009.
            If strType = "C2" Or strType = "C3" Then
                If modify = "0" Then
                    builder.Append(AddDelimiter() & "")
                Else
                    builder.Append(Deductor.MobileNo & AddDelimiter)
                End If
            Else
                builder.Append(Deductor.MobileNo & AddDelimiter)
            End If

        Else
            builder.Append(AddDelimiter() & "")
        End If
        If strType = "C5" Or strType = "C9" Or strType = "C4" Then
            builder.Append(AddDelimiter() & "")
            builder.Append(AddDelimiter() & "")
        ElseIf Deductor.Modify = "Modify without TAN" Then
            ' STD code and telephone are written only in modify mode and only for years after
            ' 2009.
            If CDbl(AccYear) > 2009 Then
                builder.Append(Deductor.RespSTD & AddDelimiter)
                builder.Append(Deductor.RespTelephone & AddDelimiter)
            Else
                builder.Append(AddDelimiter() & "")
                builder.Append(AddDelimiter() & "")
            End If

        Else
            builder.Append(AddDelimiter() & "")
            builder.Append(AddDelimiter() & "")
        End If

        If strType = "C5" Or strType = "C9" Or strType = "C4" Then
            builder.Append(AddDelimiter() & "")
        ElseIf Deductor.Modify = "Modify without TAN" Then
            ' A "Y" or "N" in ChngAddResp takes priority; any other value falls back to
            ' DeductorChAddress.
            If Deductor.ChngAddResp = "Y" Or Deductor.ChngAddResp = "N" Then
                builder.Append(Deductor.ChngAddResp & AddDelimiter)
            Else
                builder.Append(Deductor.DeductorChAddress & AddDelimiter)
            End If
        Else
            builder.Append(AddDelimiter() & "")
        End If

        ' govsec is True only for row-15 values "A" or "S", after trimming.
        If Trim(CStr(sheetDeductor.Cells(15, 1).Value.ToString)) = "A" Or Trim(CStr(sheetDeductor.Cells(15, 1).Value.ToString)) = "S" Then
            govsec = True
        Else
            govsec = False
        End If

        If strType = "C3" Then
            ' The total is rounded to a whole number, then shown with two decimals, a leading
            ' digit and no grouping, e.g. 1234.56 becomes "1235.00".
            builder.Append(FormatNumber(Math.Round(getTotalDepositedAmount(), 0), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter)
        ElseIf strType = "C2" Then
            builder.Append(FormatNumber(Math.Round(getTotalDepositedAmountC2(), 0), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter)
        ElseIf strType = "C5" Then
            builder.Append(AddDelimiter() & "")
        ElseIf strType = "C9" Then
            builder.Append(FormatNumber(Math.Round(getTotalDepositedAmountC9(), 0), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter)
        ElseIf strType = "C4" Then
            builder.Append(AddDelimiter() & "")
        Else
            builder.Append(AddDelimiter() & "")
        End If
        ' Blank field that follows the total-deposited column for every type.
        builder.Append(AddDelimiter() & "")

        If FormName = "24Q" Then
            ' For 24Q, C5 writes the gross income count only in Q4 and "0" otherwise; C4 outside
            ' Q4 falls to the blank case.
            If strType = "C5" Then
                If nQuarter = "Q4" Then
                    builder.Append(CountofGrossIncomeForC5() & AddDelimiter)
                Else
                    builder.Append("0" & AddDelimiter)
                End If

            ElseIf strType = "C4" And (nQuarter = "Q4") Then
                If nQuarter = "Q4" Then
                    builder.Append(CountofGrossIncomeForC4() & AddDelimiter)
                Else
                    builder.Append("0" & AddDelimiter)
                End If
            Else
                builder.Append(AddDelimiter() & "")
            End If
        Else
            builder.Append(AddDelimiter() & "")
        End If

        If strType = "C4" And nQuarter = "Q4" Then
            ' Total salary for C4 in Q4 is not rounded first, so 1234.56 is written as "1234.56".
            builder.Append(FormatNumber(getTotalSalary(), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter)
        Else
            builder.Append(AddDelimiter() & "")
        End If

        ' Fixed "N" flag written for every type.
        builder.Append("N" & AddDelimiter)

        builder.Append(AddDelimiter() & "")

        If strType = "C5" Or strType = "C9" Or strType = "C4" Then
            builder.Append(AddDelimiter() & "")
        ElseIf Deductor.Modify = "Modify without TAN" Then
            builder.Append(Deductor.DeductorType & AddDelimiter)
        Else
            builder.Append(AddDelimiter() & "")
        End If
        If strType = "C5" Or strType = "C9" Or strType = "C4" Then
            builder.Append(AddDelimiter() & "")
        ElseIf Deductor.Modify = "Modify without TAN" Then
            ' The deductor state code is repeated only for deductor types S, E, H and N.
            If Deductor.DeductorType = "S" Or Deductor.DeductorType = "E" Or Deductor.DeductorType = "H" Or Deductor.DeductorType = "N" Then
                builder.Append((AddZero(GetState(Trim(sheetDeductor.Cells(9, 1).Value.ToString)), 2)) & AddDelimiter)
            Else
                builder.Append(AddDelimiter() & "")
            End If

        Else
            builder.Append(AddDelimiter() & "")
        End If
        If strType = "C5" Or strType = "C9" Or strType = "C4" Then
            builder.Append(AddDelimiter() & "")
        ElseIf Deductor.Modify = "Modify without TAN" Then
            If Deductor.DeductorType = "A" Then
                If Trim(Deductor.PAOCode) = "" Then
                    ' Type A with a blank PAO code writes the placeholder "PAOCDNOTAVBL" instead
                    ' of an empty field; the DDO code below follows the same rule.
                    builder.Append("PAOCDNOTAVBL" & AddDelimiter)
                Else
                    builder.Append(Deductor.PAOCode & AddDelimiter)
                End If

            Else
                builder.Append(AddDelimiter() & "")
            End If
        Else
            builder.Append(AddDelimiter() & "")
        End If
        If strType = "C5" Or strType = "C9" Or strType = "C4" Then
            builder.Append(AddDelimiter() & "")
        ElseIf Deductor.Modify = "Modify without TAN" Then
            If Deductor.DeductorType = "A" Then
                If Trim(Deductor.DDOCode) = "" Then
                    builder.Append("DDOCDNOTAVBL" & AddDelimiter)
                Else
                    builder.Append(Deductor.DDOCode & AddDelimiter)
                End If

            Else
                builder.Append(AddDelimiter() & "")
            End If
        Else
            builder.Append(AddDelimiter() & "")
        End If
        If strType = "C5" Or strType = "C9" Or strType = "C4" Then
            builder.Append(AddDelimiter() & "")
            builder.Append(AddDelimiter() & "")
        ElseIf Deductor.Modify = "Modify without TAN" Then
            If Deductor.DeductorType = "A" Or Deductor.DeductorType = "D" Or Deductor.DeductorType = "G" Then

                Dim strMinOfı As String
                ' Value from sheet row 48 is trimmed and upper-cased; "99" also writes "Other" in
                ' the next field, any other value leaves it blank, so both paths write two fields.
                strMinOfı = UCase(Trim(CStr(sheetDeductor.Cells(48, 1).Value.ToString)))
                builder.Append(strMinOfı & AddDelimiter)
                If strMinOfı = "99" Then
                    builder.Append("Other" & AddDelimiter)
                Else
                    builder.Append(AddDelimiter() & "")
                End If

            Else
                builder.Append(AddDelimiter() & "")
                builder.Append(AddDelimiter() & "")
            End If

        Else
            builder.Append(AddDelimiter() & "")
            builder.Append(AddDelimiter() & "")
        End If
        ' Sheet cell (17,2) is written for every type and mode.
        builder.Append(Trim(CStr(sheetDeductor.Cells(17, 2).Value.ToString)) & AddDelimiter())

        If strType = "C5" Or strType = "C9" Or strType = "C4" Then
            builder.Append(AddDelimiter() & "")
            builder.Append(AddDelimiter() & "")
        ElseIf Deductor.Modify = "Modify without TAN" Then
            ' Sheet rows 50 and 51 are copied only in modify mode.
            builder.Append(Trim(CStr(sheetDeductor.Cells(50, 1).Value.ToString)) & AddDelimiter)
            builder.Append(Trim(CStr(sheetDeductor.Cells(51, 1).Value.ToString)) & AddDelimiter)

        Else
            builder.Append(AddDelimiter() & "")
            builder.Append(AddDelimiter() & "")
        End If

        ' Six blank fields written for every type.
        builder.Append(AddDelimiter() & "")
        builder.Append(AddDelimiter() & "")
        builder.Append(AddDelimiter() & "")
        builder.Append(AddDelimiter() & "")
        builder.Append(AddDelimiter() & "")
        builder.Append(AddDelimiter() & "")
        ' AIN is written only for years after 2012, outside C4, C5 and C9, and only when modify is
        ' "1", so C1, whose modify is "", never gets it.
        If CDbl(AccYear) > 2012 Then
            If strType = "C4" Or strType = "C5" Or strType = "C9" Then
                builder.Append(AddDelimiter() & "")
            ElseIf modify = "1" Then
                builder.Append(Deductor.AIN_number & AddDelimiter)
            Else
                builder.Append(AddDelimiter() & "")
            End If

        Else
            builder.Append(AddDelimiter() & "")
        End If

        ' The last field, from sheet cell (19,2), is followed by a delimiter and a newline that
        ' end the record.
        builder.Append(Trim(CStr(sheetDeductor.Cells(19, 2).Value.ToString)) & AddDelimiter() & System.Environment.NewLine)

        Dim strHeader As String
        strHeader = builder.ToString()
        Return strHeader

    End Function

End Class
