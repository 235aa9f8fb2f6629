' Builds the challan section of a delimited return text from the "Challan Details" worksheet: one
' CD line per challan row, each followed by the deductee lines that the form-specific
' setDeducteeInfo function returns for that challan. Form 24Q sheets are read in one column layout
' and stop at an "End Of Data" marker or a blank first cell. The 26Q, 27Q and 27EQ sheets hold the
' same fields one column further right and stop after the count from TotalNochallan. The numeric
' AccYear and the deductor's company type code decide which fields are filled and which are left
' empty. The method also updates shared form fields (iLineCount, CD4, govsec, boolCreated) and can
' write into the sheet, so sheetDeductor and AccYear must be set before it runs.
Imports System.Text
Imports ExcelTestVB.UtilityFunction
Imports DevExpress.Spreadsheet

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns every CD record plus its deductee records as one string. If the deductee check
    ''' raises bMsg, or any exception is caught, a message box is shown and the function returns
    ''' Nothing because its result is never assigned.
    ''' </summary>
    Function CreateChallanDetails() As String

        Try
            ' None of the values kept across rows below (cou, gvcou, bMsg) are reset inside the
            ' loop. They carry state from one challan row to the next.
            Dim htcount As Integer = 0
            Dim BottomRow As Integer = 0
            Dim sb As New StringBuilder

            Dim cDefNill As Double = 0.0
            ' i is the zero-based worksheet row index. It is a Double only because of its
            ' declaration, and it is converted when passed to Cells(row, column).
            Dim i As Double = 2
            Dim bMsg As Boolean = False
            Dim gvcou As Integer = 0
            Dim cou As Integer = 0

            ' The worksheet is looked up by its tab name. If the tab is missing, the lookup fails
            ' and the Catch block reports the error.
            sheetChallan = SpreadsheetControl1.Document.Worksheets.Item("Challan Details")

            With sheetChallan
                ' BottomRowIndex is zero-based. A value of 2 means no used rows below the header
                ' rows, which start at index 0.
                BottomRow = .GetDataRange.BottomRowIndex
            End With

            ' This is the only place this method advances iLineCount. Any later change to the
            ' serial written at the start of each CD record comes from the deductee calls that
            ' receive it.
            iLineCount = iLineCount + 1

            If FormName = "24Q" Then

                'Totalno = Total no of challan paid
                Dim totalno As Integer
                ' In the 24Q branch, totalno is used only to recognise the last challan. The loop
                ' itself ends on the end marker or a blank cell.
                totalno = CInt(TotalNochallan())

                ' Data starts at row index 3, the fourth sheet row.
                For i = 3 To BottomRow


                    ' A 24Q row ends the section if column 1 holds the literal "End Of Data" or
                    ' column 0 (the key passed to the deductee builder) is blank. Both checks trim
                    ' the text first.
                    If Trim(sheetChallan.Cells(i, 1).DisplayText.ToString) = "End Of Data" OrElse Trim(sheetChallan.Cells(i, 0).DisplayText.ToString) = "" Then
                        Exit For
                    End If

                    ' cou is the 1-based challan sequence number. For example, the third processed
                    ' row gets 3, and that number is written both here and into the deductee call.
                    cou = cou + 1

                    ' sr no.
                    sb.Append(iLineCount & AddDelimiter)

                    ' record type
                    sb.Append("CD" & AddDelimiter)

                    'batch no
                    sb.Append("1" & AddDelimiter)

                    'sequence no 23 track
                    CD4 = cou & AddDelimiter

                    ' CD4 keeps the last sequence number with its delimiter for code outside this
                    ' method. The same number is written into the record here.
                    sb.Append(cou & AddDelimiter)

                    'Tds Rate field CD5

                    If CDbl(AccYear) > 2012 And cou = totalno Then
                        ' On the last challan with AccYear above 2012 (for example cou = totalno =
                        ' 4), this field comes from GetTotalDeducteeWithNilRecord instead of
                        ' column 16.
                        cDefNill = GetTotalDeducteeWithNilRecord(cou)
                        sb.Append(cDefNill & AddDelimiter)
                        Dim cDefNill1 As Double = Val(Replace(cDefNill, "^", ""))
                    Else
                        ' Every other row copies column 16's display text as it appears, with no
                        ' trimming or number formatting.
                        sb.Append(sheetChallan.Cells(i, 16).DisplayText & AddDelimiter)
                    End If

                    'deductoters status 24 Track
                    sb.Append("N" & AddDelimiter)

                    ' cd 23 track for constraint
                    sb.Append(AddDelimiter & "") ' tracks 23,24,25
                    ' Each Append of AddDelimiter alone adds one empty field, because the previous
                    ' field already ended with its own delimiter.
                    sb.Append(AddDelimiter & "")

                    ' 3 empty field
                    sb.Append(AddDelimiter & "") ' track 26 
                    sb.Append(AddDelimiter & "") ' track 27 
                    sb.Append(AddDelimiter & "") ' track 28


                    ' bsr code
                    If Len(Trim(sheetChallan.Cells(i, 12).DisplayText)) > 0 Then
                        ' A non-blank BSR code from column 12 is trimmed and passed through
                        ' AddZero with width 5. A blank cell gives an empty field.
                        sb.Append(AddZero(Trim(sheetChallan.Cells(i, 12).DisplayText), 5) & AddDelimiter)
                    Else
                        sb.Append(AddDelimiter & "")
                    End If

                    'empty field
                    sb.Append(AddDelimiter & "") ' track 32

                    ' The column 13 value gets the same width-5 AddZero treatment. IIf evaluates
                    ' both branches, which is harmless here because Trim and AddZero on blank text
                    ' are only chosen when the length test passes.
                    sb.Append("" & IIf(Len(Trim(sheetChallan.Cells(i, 13).DisplayText)) > 0, AddZero(Trim(sheetChallan.Cells(i, 13).DisplayText), 5), "") & AddDelimiter)

                    ' empty field
                    sb.Append(AddDelimiter & "") ' track 35 


                    ' The column 9 field is written only when column 9 is non-blank. For rows
                    ' whose column 11 is "Y", it is also written only when AccYear is after 2009;
                    ' otherwise the field is left empty.
                    If Len(sheetChallan.Cells(i, 9).DisplayText.ToString.Trim) > 0 Then


                        ' Column 11 is compared case-sensitively here, so "y" falls to the Else
                        ' path and is written regardless of year.
                        If sheetChallan.Cells(i, 11).DisplayText.ToString.Trim = "Y" Then

                            If CDbl(AccYear) > 2009 Then
                                sb.Append(AddZero(sheetChallan.Cells(i, 9).DisplayText.ToString.Trim, 7) & AddDelimiter)
                            Else
                                sb.Append(AddDelimiter & "") ' track 36 
                            End If

                        Else
                            sb.Append(AddZero(sheetChallan.Cells(i, 9).DisplayText.ToString.Trim, 7) & AddDelimiter)
                        End If

                    Else
                        sb.Append(AddDelimiter & "") ' track 36 
                    End If

                    ' govsec stays "True" only while every row so far has "Y" in column 11. The
                    ' first non-"Y" row sets gvcou to 1, and every later row then gets "False".
                    ' For example, rows Y, Y, N, Y give True, True, False, False.
                    If sheetChallan.Cells(i, 11).DisplayText.ToString.Trim = "Y" Then

                        If gvcou = 1 Then
                            govsec = "False"
                        Else
                            govsec = "True"
                        End If

                    Else
                        gvcou = 1
                        govsec = "False"
                    End If

                    'empty field
                    sb.Append(AddDelimiter & "") ' track 37 

                    Dim dtConverDat As Date

                    ' The display text is converted to Date using the current culture. A blank or
                    ' unparsable date throws, which ends the whole method through the Catch block.
                    dtConverDat = sheetChallan.Cells(i, 10).DisplayText

                    Dim strdat As String

                    ' The date becomes eight digits, for example 5 March 2014 gives "05032014".
                    ' The same string is passed to setDeducteeInfo24Q.
                    strdat = dtConverDat.ToString("ddMMyyyy")

                    sb.Append(xplace(xplace(xplace(strdat, "/", ""), "\", ""), "-", "") & AddDelimiter)

                    ' empty field
                    sb.Append(AddDelimiter & "")

                    ' empty field
                    sb.Append(AddDelimiter & "")

                    ' empty field
                    If CDbl(AccYear) > 2012 Then

                        ' From AccYear 2013 on, this field is always empty.
                        sb.Append(AddDelimiter & "")

                    ElseIf Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString))) = "A" Or Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString))) = "S" Or Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString))) = "D" Or Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString))) = "E" Or Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString))) = "G" Or Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString))) = "H" Or Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString))) = "L" Or Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString))) = "N" Then
                        ' For earlier years, "92A" is written when the deductor's company type
                        ' code (from sheetDeductor row 15, column 1) is A, S, D, E, G, H, L or N,
                        ' and "92B" otherwise. Each comparison calls GetCompTypeCode again on the
                        ' same cell.
                        sb.Append("92A" & AddDelimiter)

                    Else
                        sb.Append("92B" & AddDelimiter)

                    End If

                    ' The first six amounts (columns 1 to 5 and 7) are written with two decimals,
                    ' a leading zero and no grouping, so "1500" becomes "1500.00" and ".5" becomes
                    ' "0.50". These are not defaulted when blank, so a blank cell makes
                    ' FormatNumber throw.
                    sb.Append(FormatNumber(Trim(sheetChallan.Cells(i, 1).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter)

                    'Education Cess
                    sb.Append(FormatNumber(Trim(sheetChallan.Cells(i, 2).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter)

                    ' Higher Education Cess
                    sb.Append(FormatNumber(Trim(sheetChallan.Cells(i, 3).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter)

                    '234E Amount
                    sb.Append(FormatNumber(Trim(sheetChallan.Cells(i, 4).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter)

                    'Penalty 
                    sb.Append(FormatNumber(Trim(sheetChallan.Cells(i, 5).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter)

                    '  Total Amount form interest, penalty etc
                    sb.Append(FormatNumber(Trim(sheetChallan.Cells(i, 7).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter)

                    ' AO code

                    sb.Append(AddDelimiter & "") ' track 54

                    ' Unlike the amounts above, these optional amounts (columns 23, 17, 18, 19,
                    ' 22, 20 and 21, in that order) treat a blank cell as 0 and come out as
                    ' "0.00".
                    sb.Append(FormatNumber(IIf(Trim(sheetChallan.Cells(i, 23).DisplayText) = "", "0", Trim(sheetChallan.Cells(i, 23).DisplayText)), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter)

                    sb.Append(FormatNumber(IIf(Trim(sheetChallan.Cells(i, 17).DisplayText) = "", 0, Trim(sheetChallan.Cells(i, 17).DisplayText)), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter)

                    sb.Append(FormatNumber(IIf(Trim(sheetChallan.Cells(i, 18).DisplayText) = "", 0, Trim(sheetChallan.Cells(i, 18).DisplayText)), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter)

                    sb.Append(FormatNumber(IIf(Trim(sheetChallan.Cells(i, 19).DisplayText) = "", "0", Trim(sheetChallan.Cells(i, 19).DisplayText)), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter)

                    sb.Append(FormatNumber(IIf(Trim(sheetChallan.Cells(i, 22).DisplayText) = "", "0", Trim(sheetChallan.Cells(i, 22).DisplayText)), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter)

                    sb.Append(FormatNumber(IIf(Trim(sheetChallan.Cells(i, 20).DisplayText) = "", "0", Trim(sheetChallan.Cells(i, 20).DisplayText)), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter)

                    sb.Append(FormatNumber(IIf(Trim(sheetChallan.Cells(i, 21).DisplayText) = "", 0, Trim(sheetChallan.Cells(i, 21).DisplayText)), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter)

                    'check NilDeducte
                    If UCase(Trim(sheetChallan.Cells(i, 11).DisplayText)) = "N" AndAlso Trim(sheetChallan.Cells(i, 8).DisplayText) = "" Then

                        ' This writes into the workbook itself. A column 11 value of "N" (checked
                        ' after upper-casing) with a blank column 8 leaves a "0" in the sheet, and
                        ' the rest of this row then reads that value.
                        sheetChallan.Cells(i, 8).SetValue("0")

                    End If

                    ' For the listed company type codes, this field is empty when column 11 is "Y"
                    ' or AccYear is after 2012. Other company types get it only before 2013.
                    If Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString))) = "A" Or Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString))) = "S" Or Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString))) = "D" Or Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString))) = "E" Or Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString))) = "G" Or Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString))) = "H" Or Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString))) = "L" Or Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString))) = "N" Then


                        If sheetChallan.Cells(i, 11).DisplayText.ToUpper = "Y" Then
                            sb.Append(AddDelimiter & "")

                        ElseIf CDbl(AccYear) > 2012 Then
                            sb.Append(AddDelimiter & "")

                        Else
                            ' If column 13 has more than one character, column 8 is copied as
                            ' trimmed text. Otherwise it goes through Val, so "0012" becomes "12"
                            ' and blank becomes "0".
                            sb.Append(IIf(Len(Trim(sheetChallan.Cells(i, 13).DisplayText)) > 1, Trim(sheetChallan.Cells(i, 8).DisplayText), CStr(Val(Trim(sheetChallan.Cells(i, 8).DisplayText)))) & AddDelimiter)


                        End If
                    Else

                        If CDbl(AccYear) < 2013 Then

                            sb.Append(IIf(Len(Trim(sheetChallan.Cells(i, 13).DisplayText)) > 1, Trim(sheetChallan.Cells(i, 8).DisplayText), CStr(Val(Trim(sheetChallan.Cells(i, 8).DisplayText)))) & AddDelimiter)
                        Else
                            sb.Append(AddDelimiter & "")
                        End If

                    End If

                    ' Column 11's flag and column 14 are copied trimmed, without validation.
                    sb.Append(sheetChallan.Cells(i, 11).DisplayText.Trim & AddDelimiter)

                    sb.Append(sheetChallan.Cells(i, 14).DisplayText.Trim & AddDelimiter)

                    ' The record tail depends on the year. Before 2012 there are two empty fields.
                    ' In 2012 it is column 6 as an amount plus one empty field. After 2012 it is
                    ' column 6 plus either an empty field ("Y" rows) or column 15 (200 when
                    ' blank). Every case ends the line with NewLine.
                    If CDbl(AccYear) < 2012 Then

                        sb.Append(AddDelimiter & "")

                        sb.Append(AddDelimiter & System.Environment.NewLine)

                    ElseIf CDbl(AccYear) = 2012 Then
                        sb.Append(FormatNumber(IIf(sheetChallan.Cells(i, 6).DisplayText = "", 0, sheetChallan.Cells(i, 6).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter)
                        sb.Append(AddDelimiter & System.Environment.NewLine)
                    ElseIf CDbl(AccYear) > 2012 Then
                        sb.Append(FormatNumber(IIf(sheetChallan.Cells(i, 6).DisplayText = "", 0, sheetChallan.Cells(i, 6).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter)

                        If UCase(Trim(sheetChallan.Cells(i, 11).DisplayText)) = "Y" Then
                            sb.Append(AddDelimiter & System.Environment.NewLine)
                        Else

                            sb.Append(IIf(sheetChallan.Cells(i, 15).DisplayText = "", 200, sheetChallan.Cells(i, 15).DisplayText) & AddDelimiter & System.Environment.NewLine)
                        End If

                    End If

                    ' boolCreated becomes True as soon as any processed row has text in column 29.
                    ' This method never sets it back to False once it is True.
                    If boolCreated = False Then
                        If sheetChallan.Cells(i, 29).DisplayText <> "" Then
                            boolCreated = True
                        Else
                            boolCreated = False
                        End If

                    End If

                    ' The deductee lines for this challan are appended right after its CD line.
                    ' The call gets the column 0 key, the current serial, the sequence number with
                    ' delimiter, bMsg, isNilChallan and the eight-digit date.
                    sb.Append(setDeducteeInfo24Q(sheetChallan.Cells(i, 0).DisplayText, "1", iLineCount, cou & AddDelimiter, bMsg, isNilChallan, strdat))

                    iLineCount = iLineCount

                    ' If the deductee call leaves bMsg True, the message is shown and the function
                    ' exits. The text already built is discarded and Nothing is returned.
                    If bMsg = True Then
                        MsgBox("You haven't deposit Amount inspite of deduction (Rate greater than zero)")
                        Exit Function
                    End If

                Next
            Else
                ' For 26Q, 27Q and 27EQ, a sheet with no used rows below index 2 returns Nothing
                ' at once.
                If BottomRow = 2 Then Exit Function

                'Totalno = Total no of challan paid

                Dim totalno As Integer
                ' In this branch, totalno bounds the loop. Rows past the reported challan count
                ' are never read, even if they hold data.
                totalno = CInt(TotalNochallan())

                For i = 3 To BottomRow


                    cou = cou + 1

                    ' cou is incremented before this test, so with totalno = 3 the rows at indexes
                    ' 3, 4 and 5 are processed and the fourth row exits.
                    If cou > totalno Then

                        Exit For

                    End If


                    ' sr no.
                    sb.Append(iLineCount & AddDelimiter)


                    ' record type
                    sb.Append("CD" & AddDelimiter)

                    'batch no
                    sb.Append("1" & AddDelimiter)


                    'sequence no 23 track
                    CD4 = cou & AddDelimiter

                    ' From here on, each field reads the column one to the right of its 24Q
                    ' counterpart (for example TDS from 17 instead of 16, BSR from 13 instead of
                    ' 12). Column 1 holds the value passed to getSectionCode.
                    sb.Append(cou & AddDelimiter)


                    'Tds Rate field CD5
                    If CDbl(AccYear) > 2012 And cou = totalno Then

                        ' This is the same last-challan rule as in 24Q, and it only applies after
                        ' 2012.
                        cDefNill = GetTotalDeducteeWithNilRecord(cou)

                        sb.Append(cDefNill & AddDelimiter)

                        Dim cDefNill1 As Double = Val(Replace(cDefNill, "^", ""))
                    Else

                        sb.Append(sheetChallan.Cells(i, 17).DisplayText & AddDelimiter)

                    End If


                    'deductoters status 24 Track
                    sb.Append("N" & AddDelimiter)

                    ' cd 23 track for constraint
                    sb.Append(AddDelimiter & "") ' tracks 23,24,25
                    sb.Append(AddDelimiter & "")

                    ' 3 empty field
                    sb.Append(AddDelimiter & "") ' track 26 
                    sb.Append(AddDelimiter & "") ' track 27 
                    sb.Append(AddDelimiter & "") ' track 28


                    ' bsr code
                    If Len(Trim(sheetChallan.Cells(i, 13).DisplayText)) > 0 Then
                        ' Non-24Q forms pad the BSR code and the column 10 value through
                        ' PreAddZero instead of AddZero.
                        sb.Append(PreAddZero(Trim(sheetChallan.Cells(i, 13).DisplayText), 5) & AddDelimiter)
                    Else

                        sb.Append(AddDelimiter & "")
                    End If

                    'empty field
                    sb.Append(AddDelimiter & "") ' track 32

                    'challan No
                    sb.Append("" & IIf(Len(Trim(sheetChallan.Cells(i, 14).DisplayText)) > 0, AddZero(Trim(sheetChallan.Cells(i, 14).DisplayText), 5), "") & AddDelimiter)

                    ' empty field
                    sb.Append(AddDelimiter & "") ' track 35 


                    ' This is the same year and "Y" rule as in 24Q, read from columns 10 and 12. A
                    ' "Y" row before 2010 gets an empty field.
                    If Len(sheetChallan.Cells(i, 10).DisplayText.ToString.Trim) > 0 Then


                        If sheetChallan.Cells(i, 12).DisplayText.ToString.Trim = "Y" Then

                            If CDbl(AccYear) > 2009 Then
                                sb.Append(PreAddZero(sheetChallan.Cells(i, 10).DisplayText.ToString.Trim, 7) & AddDelimiter)
                            Else
                                sb.Append(AddDelimiter & "") ' track 36 
                            End If

                        Else
                            sb.Append(PreAddZero(sheetChallan.Cells(i, 10).DisplayText.ToString.Trim, 7) & AddDelimiter)
                        End If

                    Else
                        sb.Append(AddDelimiter & "") ' track 36 
                    End If

                    ' This repeats the 24Q govsec rule on column 12, so govsec stays "True" only
                    ' while every row so far is "Y".
                    If sheetChallan.Cells(i, 12).DisplayText.ToString.Trim = "Y" Then

                        If gvcou = 1 Then
                            govsec = "False"
                        Else
                            govsec = "True"
                        End If

                    Else
                        gvcou = 1
                        govsec = "False"
                    End If

                    'empty field
                    sb.Append(AddDelimiter & "") ' track 37 

                    Dim dtConverDat As Date

                    ' The challan date is read from column 11. A blank or unparsable date raises
                    ' an exception and aborts the method.
                    dtConverDat = sheetChallan.Cells(i, 11).DisplayText

                    Dim strdat As String

                    strdat = dtConverDat.ToString("ddMMyyyy")

                    sb.Append(xplace(xplace(xplace(strdat, "/", ""), "\", ""), "-", "") & AddDelimiter)

                    ' empty field
                    sb.Append(AddDelimiter & "")

                    ' empty field
                    sb.Append(AddDelimiter & "")

                    ' empty field 
                    If CDbl(AccYear) > 2012 Then
                        sb.Append(AddDelimiter & "")
                        ' more than 2012
                    Else
                        ' Up to AccYear 2012, this field is the section code derived from column
                        ' 1. The 24Q branch writes 92A or 92B here instead.
                        sb.Append(Trim(getSectionCode(sheetChallan.Cells(i, 1).DisplayText)) & AddDelimiter) ' track 38 


                    End If

                    ' Columns 2 to 6 and 8 are formatted to two decimals without a blank default,
                    ' so a blank cell throws and ends the method.
                    sb.Append(FormatNumber(Trim(sheetChallan.Cells(i, 2).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter)

                    sb.Append(FormatNumber(Trim(sheetChallan.Cells(i, 3).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter)

                    sb.Append(FormatNumber(Trim(sheetChallan.Cells(i, 4).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter)

                    sb.Append(FormatNumber(Trim(sheetChallan.Cells(i, 5).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter)

                    sb.Append(FormatNumber(Trim(sheetChallan.Cells(i, 6).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter)

                    sb.Append(FormatNumber(Trim(sheetChallan.Cells(i, 8).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter)

                    ' This empty field sits where the 24Q branch's track 54 field is.
                    sb.Append(AddDelimiter & "")

                    ' These optional amounts are read in the order 24, 18, 19, 20, 23, 21, 22,
                    ' with blank treated as 0.
                    sb.Append(FormatNumber(IIf(Trim(sheetChallan.Cells(i, 24).DisplayText) = "", "0", Trim(sheetChallan.Cells(i, 24).DisplayText)), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter)

                    sb.Append(FormatNumber(IIf(Trim(sheetChallan.Cells(i, 18).DisplayText) = "", 0, Trim(sheetChallan.Cells(i, 18).DisplayText)), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter)

                    sb.Append(FormatNumber(IIf(Trim(sheetChallan.Cells(i, 19).DisplayText) = "", 0, Trim(sheetChallan.Cells(i, 19).DisplayText)), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter)

                    sb.Append(FormatNumber(IIf(Trim(sheetChallan.Cells(i, 20).DisplayText) = "", "0", Trim(sheetChallan.Cells(i, 20).DisplayText)), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter)

                    sb.Append(FormatNumber(IIf(Trim(sheetChallan.Cells(i, 23).DisplayText) = "", "0", Trim(sheetChallan.Cells(i, 23).DisplayText)), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter)

                    sb.Append(FormatNumber(IIf(Trim(sheetChallan.Cells(i, 21).DisplayText) = "", "0", Trim(sheetChallan.Cells(i, 21).DisplayText)), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter)

                    sb.Append(FormatNumber(IIf(Trim(sheetChallan.Cells(i, 22).DisplayText) = "", 0, Trim(sheetChallan.Cells(i, 22).DisplayText)), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter)


                    ' Before 2013, this field is empty only for the listed company types when
                    ' column 12 is "Y". From 2013 on, it is always empty.
                    If CDbl(AccYear) < 2013 Then
                        If Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString))) = "A" Or Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString))) = "S" Or Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString))) = "D" Or Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString))) = "E" Or Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString))) = "G" Or Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString))) = "H" Or Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString))) = "L" Or Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString))) = "N" Then

                            If sheetChallan.Cells(i, 12).DisplayText.ToUpper = "Y" Then

                                sb.Append(AddDelimiter & "")
                            Else
                                ' The value comes from aChallanInfo indexed by row minus one (row
                                ' 3 reads element 2), so that array must cover every row up to
                                ' BottomRow - 1. It is copied as is when column 14 is longer than
                                ' one character, and through Val otherwise.
                                sb.Append(IIf(Len(Trim(sheetChallan.Cells(i, 14).DisplayText)) > 1, aChallanInfo(i - 1).Cheque_DDNo, CStr(Val(aChallanInfo(i - 1).Cheque_DDNo))) & AddDelimiter)
                            End If


                        Else
                            sb.Append(IIf(Len(Trim(sheetChallan.Cells(i, 14).DisplayText)) > 1, aChallanInfo(i - 1).Cheque_DDNo, CStr(Val(aChallanInfo(i - 1).Cheque_DDNo))) & AddDelimiter)
                        End If

                    Else
                        sb.Append(AddDelimiter & "")

                    End If

                    sb.Append(sheetChallan.Cells(i, 12).DisplayText.Trim & AddDelimiter)

                    sb.Append(sheetChallan.Cells(i, 15).DisplayText.Trim & AddDelimiter)

                    ' This is the same year-dependent record tail as in 24Q, using column 7 for
                    ' the amount and column 16 (default 200) for the final field.
                    If CDbl(AccYear) < 2012 Then
                        sb.Append(AddDelimiter & "")
                        sb.Append(AddDelimiter & System.Environment.NewLine)
                    ElseIf CDbl(AccYear) = 2012 Then
                        sb.Append(FormatNumber(IIf(sheetChallan.Cells(i, 7).DisplayText = "", 0, sheetChallan.Cells(i, 7).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter)
                        sb.Append(AddDelimiter & System.Environment.NewLine)
                    ElseIf CDbl(AccYear) > 2012 Then
                        sb.Append(FormatNumber(IIf(sheetChallan.Cells(i, 7).DisplayText = "", 0, sheetChallan.Cells(i, 7).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter)
                        If UCase(Trim(sheetChallan.Cells(i, 12).DisplayText)) = "Y" Then
                            sb.Append(AddDelimiter & System.Environment.NewLine)
                        Else


                            ' Blank column 16 text writes the number 200. Any other text is
                            ' written as displayed.
                            sb.Append(IIf(sheetChallan.Cells(i, 16).DisplayText.ToString = "", 200, sheetChallan.Cells(i, 16).DisplayText) & AddDelimiter & System.Environment.NewLine)


                        End If

                    End If


                    ' The deductee builder is chosen by FormName. Any other form name appends no
                    ' deductee lines but still writes the CD record.
                    If FormName = "26Q" Then
                        sb.Append(setDeducteeInfo(sheetChallan.Cells(i, 0).DisplayText, "1", iLineCount, cou & AddDelimiter, bMsg, isNilChallan))
                    ElseIf FormName = "27Q" Then
                        sb.Append(setDeducteeInfo27Q(sheetChallan.Cells(i, 0).DisplayText, "1", iLineCount, cou & AddDelimiter, bMsg, isNilChallan))
                    ElseIf FormName = "27EQ" Then
                        sb.Append(setDeducteeInfo27EQ(sheetChallan.Cells(i, 0).DisplayText, "1", iLineCount, cou & AddDelimiter, bMsg, isNilChallan))
                    End If

                    iLineCount = iLineCount

                    ' As in 24Q, a raised bMsg discards everything built so far and returns
                    ' Nothing.
                    If bMsg = True Then
                        MsgBox("You haven't deposit Amount inspite of deduction (Rate greater than zero)")
                        Exit Function
                    End If

                Next

            End If

            ' The result is assigned only after every row completes, so any early exit above
            ' leaves the function returning Nothing.
            CreateChallanDetails = sb.ToString
        Catch ex As Exception
            ' Any exception, including bad dates, blank amounts or a missing worksheet, is shown
            ' as a message box, and the caller receives Nothing.
            MsgBox(ex.Message.ToString)
        End Try
    End Function

End Class
