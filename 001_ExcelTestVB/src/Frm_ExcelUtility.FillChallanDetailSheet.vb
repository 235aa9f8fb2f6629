' Copies the in-memory challan records into the "Challan Details" worksheet of the spreadsheet
' control's document, one row per challan, then records how many challans were written. Each
' record's amounts go through Val, so text amounts become numbers, while identifiers, dates and
' remarks are written as they stand. The layout depends on FormName: for "27EQ" the section is
' forced to "206C" and the summary block from column 25 gains a section column, which moves the
' status label from column 31 to 32. Rows whose matching indicator is "U" get red font across
' columns 0 to 22. The method reads the form fields NumberOfChallan, challandetails and FormName,
' and reassigns the shared workbook and sheetChallan fields before writing.
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet


Partial Public Class Frm_ExcelUtility
    Inherits Form

    ''' <summary>
    ''' Needs challandetails to hold at least NumberOfChallan entries, indexed from 0, and a sheet
    ''' named exactly "Challan Details" in the control's document.
    ''' </summary>
    Private Sub FillChallanDetailSheet()
        Dim k As Integer
        Dim row As Double


        ' Cells is zero-based, so the first challan lands on the fourth sheet row, and row always
        ' equals row0 + 3 because both advance once per record.
        row = 3
        workbook = Me.SpreadsheetControl1.Document

        sheetChallan = workbook.Worksheets("Challan Details")

        With sheetChallan

            ' With NumberOfChallan at 0 the body never runs and only the count cell at the end is
            ' written.
            For row0 As Double = 0 To NumberOfChallan - 1

                CType(.Cells(row, 0), Range).SetValue(challandetails(row0).SerialNo)

                ' Form 27EQ writes the literal section "206C" for every challan; other forms copy
                ' each record's own TaxSection.
                If FormName = "27EQ" Then
                    CType(.Cells(row, 1), Range).SetValue("206C")

                Else
                    CType(.Cells(row, 1), Range).SetValue(challandetails(row0).TaxSection)
                End If


                ' BookEntry "N" or blank puts the challan number in column 13; "Y" clears column
                ' 13 and fills column 14; any other value leaves both columns untouched.
                If (UCase(challandetails(row0).BookEntry) = "N" Or UCase(challandetails(row0).BookEntry) = "") Then
                    CType(.Cells(row, 13), Range).SetValue(challandetails(row0).BranchChallanNo)
                ElseIf (UCase(challandetails(row0).BookEntry) = "Y") Then
                    CType(.Cells(row, 13), Range).SetValue("")
                    ' When no voucher number exists, the branch challan number is used as the
                    ' fallback for column 14.
                    If Trim(challandetails(row0).VoucherNo) = "" Then
                        CType(.Cells(row, 14), Range).SetValue(challandetails(row0).BranchChallanNo)
                    Else
                        CType(.Cells(row, 14), Range).SetValue(challandetails(row0).VoucherNo)
                    End If

                End If

                CType(.Cells(row, 11), Range).SetValue(challandetails(row0).dateOfPayment)
                CType(.Cells(row, 9), Range).SetValue(challandetails(row0).OthChqno)
                CType(.Cells(row, 10), Range).SetValue(challandetails(row0).BranchCode)

                ' Val reads only the leading numeric part and gives 0 for blank or non-numeric
                ' text, so "1500.50abc" is written as 1500.5 and "" as 0.
                CType(.Cells(row, 5), Range).SetValue(Val(challandetails(row0).InterestAmt))
                CType(.Cells(row, 18), Range).SetValue(Val(challandetails(row0).TotalTaxAmt))

                ' TotalTaxAmt feeds both column 8 and column 18, so the two always show the same
                ' number.
                CType(.Cells(row, 8), Range).SetValue(Val(challandetails(row0).TotalTaxAmt)) 'Total 1
                CType(.Cells(row, 2), Range).SetValue(Val(challandetails(row0).RateAmount))
                CType(.Cells(row, 3), Range).SetValue(Val(challandetails(row0).SurchargeAmount))
                CType(.Cells(row, 4), Range).SetValue(Val(challandetails(row0).CessAmount))

                CType(.Cells(row, 6), Range).SetValue(Val(challandetails(row0).Others))
                ' A blank late fee is written as the text "0"; anything else is parsed by Val into
                ' a number.
                If Trim(challandetails(row0).Latefee) <> "" Then
                    CType(.Cells(row, 7), Range).SetValue(Val(challandetails(row0).Latefee))
                Else
                    CType(.Cells(row, 7), Range).SetValue("0")
                End If
                CType(.Cells(row, 12), Range).SetValue(challandetails(row0).BookEntry)
                CType(.Cells(row, 15), Range).SetValue(challandetails(row0).Remarks)
                ' A blank minor head skips the write, so column 16 keeps whatever the sheet
                ' already held in that cell.
                If Trim(challandetails(row0).MinorHead) <> "" Then
                    CType(.Cells(row, 16), Range).SetValue(challandetails(row0).MinorHead)
                End If

                CType(.Cells(row, 21), Range).SetValue(Val(challandetails(row0).InterestAmtthisChallan))

                CType(.Cells(row, 22), Range).SetValue(Val(challandetails(row0).OtherAmtthisChallan))
                ' The 27EQ layout holds section, amount, BSR code, payment date and challan number
                ' in columns 25 to 29; the other layout holds the same data without the section in
                ' columns 25 to 28.
                If FormName = "27EQ" Then

                    CType(.Cells(row, 25), Range).SetValue(challandetails(row0).TaxSection)
                    ' IIf evaluates both arguments and writes the raw field text: a TotalTaxAmt of
                    ' "0" or "-10" gives AmountDeducted, and "2500" gives "2500".
                    CType(.Cells(row, 26), Range).SetValue(IIf(Val(challandetails(row0).TotalTaxAmt) <= 0, challandetails(row0).AmountDeducted, challandetails(row0).TotalTaxAmt))

                    CType(.Cells(row, 27), Range).SetValue(challandetails(row0).BranchCode) 'BSR
                    CType(.Cells(row, 28), Range).SetValue(challandetails(row0).dateOfPayment)
                    ' Len is 0 for an empty or Nothing string, so the voucher number is used only
                    ' when no branch challan number exists.
                    CType(.Cells(row, 29), Range).SetValue(IIf(Len(challandetails(row0).BranchChallanNo) > 0, challandetails(row0).BranchChallanNo, challandetails(row0).VoucherNo))
                    CType(.Cells(row, 49), Range).SetValue(challandetails(row0).Line4)

                    ' Status codes map to labels and fills: M is Matched on silver, U is Unmatched
                    ' on white with red text, P is Provisionally booked on green, O is Over booked
                    ' on silver, and any other code gives a blank label on white.
                    If challandetails(row0).ChallanMatchingInd = "M" Then
                        CType(.Cells(row, 32), Range).SetValue("Matched")
                        CType(.Cells(row, 32), Range).FillColor = Color.Silver
                    ElseIf challandetails(row0).ChallanMatchingInd = "U" Then
                        CType(.Cells(row, 32), Range).SetValue("Unmatched")
                        CType(.Cells(row, 32), Range).FillColor = Color.White
                        CType(.Cells(row, 32), Range).Font.Color = Color.Red

                        For k = 0 To 22
                            CType(.Cells(row, k), Range).Font.Color = Color.Red
                        Next k
                    ElseIf challandetails(row0).ChallanMatchingInd = "P" Then
                        CType(.Cells(row, 32), Range).SetValue("Provisionally booked")
                        CType(.Cells(row, 32), Range).FillColor = Color.Green
                    ElseIf challandetails(row0).ChallanMatchingInd = "O" Then
                        CType(.Cells(row, 32), Range).SetValue("Over booked")
                        CType(.Cells(row, 32), Range).FillColor = Color.Silver
                    Else

                        CType(.Cells(row, 32), Range).SetValue("")
                        CType(.Cells(row, 32), Range).FillColor = Color.White
                    End If

                    ' CDbl fails on a blank or non-numeric ExptDeducteeSrNo; a value of "5" is
                    ' written as 4.
                    CType(.Cells(row, 46), Range).SetValue(CDbl(challandetails(row0).ExptDeducteeSrNo) - 1)
                    CType(.Cells(row, 47), Range).SetValue(challandetails(row0).ChallanMatchingInd)
                    ' The raw indicator and the balance amount go to columns 47 and 33 in both
                    ' layouts.
                    CType(.Cells(row, 33), Range).SetValue(challandetails(row0).BalanceChallanAmt)

                Else

                    CType(.Cells(row, 25), Range).SetValue(IIf(Val(challandetails(row0).TotalTaxAmt) <= 0, challandetails(row0).AmountDeducted, challandetails(row0).TotalTaxAmt))
                    CType(.Cells(row, 26), Range).SetValue(challandetails(row0).BranchCode) 'BSR
                    CType(.Cells(row, 27), Range).SetValue(challandetails(row0).dateOfPayment)
                    CType(.Cells(row, 28), Range).SetValue(IIf(Len(challandetails(row0).BranchChallanNo) > 0, challandetails(row0).BranchChallanNo, challandetails(row0).VoucherNo))
                    ' Column 29 is cleared here because this layout has no section column, so
                    ' challan data stops at column 28.
                    CType(.Cells(row, 29), Range).SetValue("")
                    CType(.Cells(row, 49), Range).SetValue(challandetails(row0).Line4)

                    ' Same status mapping as the 27EQ layout, one column to the left at column 31.
                    If challandetails(row0).ChallanMatchingInd = "M" Then
                        CType(.Cells(row, 31), Range).SetValue("Matched")
                        CType(.Cells(row, 31), Range).FillColor = Color.Silver
                    ElseIf challandetails(row0).ChallanMatchingInd = "U" Then
                        CType(.Cells(row, 31), Range).SetValue("Unmatched")
                        CType(.Cells(row, 31), Range).FillColor = Color.White
                        CType(.Cells(row, 31), Range).Font.Color = Color.Red
                        For k = 0 To 22
                            CType(.Cells(row, k), Range).Font.Color = Color.Red
                        Next k
                    ElseIf challandetails(row0).ChallanMatchingInd = "P" Then
                        CType(.Cells(row, 31), Range).SetValue("Provisionally booked")
                        CType(.Cells(row, 31), Range).FillColor = Color.Green
                    ElseIf challandetails(row0).ChallanMatchingInd = "O" Then
                        CType(.Cells(row, 31), Range).SetValue("Over booked")
                        CType(.Cells(row, 31), Range).FillColor = Color.Silver
                    Else
                        CType(.Cells(row, 31), Range).SetValue("")
                        CType(.Cells(row, 31), Range).FillColor = Color.White
                    End If
                    CType(.Cells(row, 46), Range).SetValue(CDbl(challandetails(row0).ExptDeducteeSrNo) - 1)
                    CType(.Cells(row, 47), Range).SetValue(challandetails(row0).ChallanMatchingInd)
                    CType(.Cells(row, 33), Range).SetValue(challandetails(row0).BalanceChallanAmt)

                End If

                ' Applies to both layouts, turning the font red on columns 0 to 22 for every
                ' unmatched challan.
                If (challandetails(row0).ChallanMatchingInd = "U") Then
                    CType(.Cells(row, 0), Range).Font.Color = Color.Red
                    CType(.Cells(row, 1), Range).Font.Color = Color.Red
                    CType(.Cells(row, 2), Range).Font.Color = Color.Red
                    CType(.Cells(row, 3), Range).Font.Color = Color.Red
                    CType(.Cells(row, 4), Range).Font.Color = Color.Red
                    CType(.Cells(row, 5), Range).Font.Color = Color.Red
                    CType(.Cells(row, 6), Range).Font.Color = Color.Red
                    CType(.Cells(row, 7), Range).Font.Color = Color.Red
                    CType(.Cells(row, 8), Range).Font.Color = Color.Red
                    CType(.Cells(row, 9), Range).Font.Color = Color.Red
                    CType(.Cells(row, 10), Range).Font.Color = Color.Red
                    CType(.Cells(row, 11), Range).Font.Color = Color.Red
                    CType(.Cells(row, 12), Range).Font.Color = Color.Red
                    CType(.Cells(row, 13), Range).Font.Color = Color.Red
                    CType(.Cells(row, 14), Range).Font.Color = Color.Red
                    CType(.Cells(row, 15), Range).Font.Color = Color.Red
                    CType(.Cells(row, 16), Range).Font.Color = Color.Red

                    CType(.Cells(row, 17), Range).Font.Color = Color.Red
                    CType(.Cells(row, 18), Range).Font.Color = Color.Red
                    CType(.Cells(row, 19), Range).Font.Color = Color.Red
                    CType(.Cells(row, 20), Range).Font.Color = Color.Red
                    CType(.Cells(row, 21), Range).Font.Color = Color.Red
                    CType(.Cells(row, 22), Range).Font.Color = Color.Red
                End If

                ' Moves the output to the next sheet row before the next record is read.
                row = row + 1
            Next

            ' Written once after the loop to zero-based cell (1, 39), which is AN2, holding the
            ' count of challans written.
            CType(.Cells(1, 39), Range).SetValue(NumberOfChallan)


        End With
    End Sub

End Class
