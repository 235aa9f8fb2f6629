' Copies each in-memory challan record into one row of the "Challan Details" sheet in the
' spreadsheet control's document, and then writes the record count into a fixed cell. It relies on
' form-level state set elsewhere: workbook, sheetChallan, NumberOfChallan and the challandetails
' array. The first NumberOfChallan entries of that array must be filled before the call. Any
' exception stops the fill partway and is shown in a message box, and rows already written stay in
' the sheet.
Imports DevExpress.Spreadsheet

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    Private Sub FillChallanDetailSheet24Q()
        ' x is the zero-based row index into the worksheet and is advanced once per record.
        Dim x As Double = 0
        Dim p As Integer = 0
        Try
            ' Rows are zero-based, so writing starts at the fourth sheet row and leaves the rows
            ' above untouched; record j lands on row 3 + j, so the fifth record (j = 4) goes to
            ' row index 7.
            x = 3
            workbook = SpreadsheetControl1.Document
            ' If no sheet has exactly this name, the exception goes to the Catch below and nothing
            ' is written.
            sheetChallan = workbook.Worksheets("Challan Details")
            With sheetChallan
                For j = 0 To NumberOfChallan - 1
                    .Cells(x, 0).SetValue(challandetails(j).SerialNo)
                    StartWaiting("Filling Challan details  Row No :" & j)
                    ' For book entry "Y", column 13 gets whichever of voucher and branch challan
                    ' number is non-blank, taking the voucher when both are set, and column 12
                    ' then holds the branch number or a single space. If both are blank, neither
                    ' column is written. For any other book entry, the two numbers are copied
                    ' straight to columns 12 and 13.
                    If challandetails(j).BookEntry = "Y" Then
                        If challandetails(j).VoucherNo.Trim = "" And challandetails(j).BranchChallanNo.Trim <> "" Then
                            .Cells(x, 13).SetValue(challandetails(j).BranchChallanNo)
                            .Cells(x, 12).SetValue(" ")
                        ElseIf challandetails(j).VoucherNo.Trim <> "" And challandetails(j).BranchChallanNo.Trim = "" Then
                            .Cells(x, 13).SetValue(challandetails(j).VoucherNo)
                            .Cells(x, 12).SetValue(" ")
                        ElseIf challandetails(j).VoucherNo.Trim <> "" And challandetails(j).BranchChallanNo.Trim <> "" Then
                            .Cells(x, 13).SetValue(challandetails(j).VoucherNo)
                            .Cells(x, 12).SetValue(challandetails(j).BranchChallanNo)
                        End If
                    Else
                        .Cells(x, 12).SetValue(challandetails(j).BranchChallanNo)
                        .Cells(x, 13).SetValue(challandetails(j).VoucherNo)
                    End If
                    .Cells(x, 10).SetValue(challandetails(j).dateOfPayment)
                    ' Val turns text amounts into Doubles: "12.5" gives 12.5, and text that does
                    ' not begin with a number gives 0.
                    .Cells(x, 8).SetValue(Val(challandetails(j).OthChqno))
                    .Cells(x, 9).SetValue(challandetails(j).BranchCode)
                    .Cells(x, 4).SetValue(Val(challandetails(j).InterestAmt))
                    ' The same total tax amount is written to columns 7, 17 and 24.
                    .Cells(x, 17).SetValue(Val(challandetails(j).TotalTaxAmt))
                    .Cells(x, 7).SetValue(Val(challandetails(j).TotalTaxAmt))
                    .Cells(x, 1).SetValue(Val(challandetails(j).RateAmount))
                    .Cells(x, 2).SetValue(Val(challandetails(j).SurchargeAmount))
                    .Cells(x, 3).SetValue(Val(challandetails(j).CessAmount))
                    .Cells(x, 5).SetValue(Val(challandetails(j).Others))
                    ' A blank late fee writes the text "0" rather than a number.
                    If Trim(challandetails(j).Latefee) <> "" Then
                        .Cells(x, 6).SetValue(Val(challandetails(j).Latefee))
                    Else
                        .Cells(x, 6).SetValue("0")
                    End If
                    .Cells(x, 11).SetValue(challandetails(j).BookEntry)
                    .Cells(x, 14).SetValue(challandetails(j).Remarks)
                    ' A blank minor head leaves whatever column 15 already holds.
                    If Trim(challandetails(j).MinorHead) <> "" Then
                        .Cells(x, 15).SetValue(challandetails(j).MinorHead)
                    End If
                    .Cells(x, 20).SetValue(Val(challandetails(j).InterestAmtthisChallan))
                    .Cells(x, 21).SetValue(Val(challandetails(j).OtherAmtthisChallan))
                    .Cells(x, 24).SetValue(Val(challandetails(j).TotalTaxAmt))
                    .Cells(x, 25).SetValue(challandetails(j).BranchCode)
                    .Cells(x, 26).SetValue(challandetails(j).dateOfPayment)
                    ' Column 27 takes the branch challan number when it has any characters, spaces
                    ' included, and otherwise the voucher number; unlike the book-entry test
                    ' above, this check does not trim.
                    .Cells(x, 27).SetValue(IIf(Len(challandetails(j).BranchChallanNo) > 0, challandetails(j).BranchChallanNo, challandetails(j).VoucherNo))
                    .Cells(x, 49).SetValue(challandetails(j).Line4)
                    .Cells(x, 29).SetValue("")
                    ' Only the first data row can get "Modify", and only when column 30 currently
                    ' shows nothing, so an existing value is kept.
                    If .Cells(x, 30).DisplayText = "" And x = 3 Then
                        .Cells(x, 30).SetValue("Modify")
                    End If
                    ' Column 31 gets a label from the matching indicator. "M", "P" and "O" get a
                    ' silver fill. "U" gets a white fill with red text in column 31 and in columns
                    ' 0 to 22. Any other value clears the cell to white.
                    If challandetails(j).ChallanMatchingInd = "M" Then
                        .Cells(x, 31).SetValue("Matched")
                        .Cells(x, 31).FillColor = System.Drawing.Color.Silver
                    ElseIf challandetails(j).ChallanMatchingInd = "U" Then
                        .Cells(x, 31).SetValue("Unmatched")
                        .Cells(x, 31).FillColor = System.Drawing.Color.White
                        .Cells(x, 31).SetValue("Unmatched")
                        .Cells(x, 31).FillColor = System.Drawing.Color.White
                        .Cells(x, 31).Font.Color = System.Drawing.Color.Red
                        For p = 0 To 22
                            .Cells(x, p).Font.Color = System.Drawing.Color.Red
                        Next
                    ElseIf challandetails(j).ChallanMatchingInd = "P" Then
                        .Cells(x, 31).SetValue("Provisionally booked")
                        .Cells(x, 31).FillColor = System.Drawing.Color.Silver
                    ElseIf challandetails(j).ChallanMatchingInd = "O" Then
                        .Cells(x, 31).SetValue("Over booked")
                        .Cells(x, 31).FillColor = System.Drawing.Color.Silver
                    Else
                        .Cells(x, 31).SetValue("")
                        .Cells(x, 31).FillColor = System.Drawing.Color.White
                    End If
                    ' Column 46 holds the deductee serial number minus one, so 5 is stored as 4;
                    ' column 47 keeps the raw indicator behind the label in column 31.
                    .Cells(x, 46).SetValue(challandetails(j).ExptDeducteeSrNo - 1)
                    .Cells(x, 47).SetValue(challandetails(j).ChallanMatchingInd)
                    .Cells(x, 32).SetValue(challandetails(j).BalanceChallanAmt)
                    If challandetails(j).ChallanMatchingInd = "U" Then
                        .Cells(x, 0).Font.Color = System.Drawing.Color.Red
                        .Cells(x, 1).Font.Color = System.Drawing.Color.Red
                        .Cells(x, 2).Font.Color = System.Drawing.Color.Red
                        .Cells(x, 3).Font.Color = System.Drawing.Color.Red
                        .Cells(x, 4).Font.Color = System.Drawing.Color.Red
                        .Cells(x, 5).Font.Color = System.Drawing.Color.Red
                        .Cells(x, 6).Font.Color = System.Drawing.Color.Red
                        .Cells(x, 7).Font.Color = System.Drawing.Color.Red
                        .Cells(x, 8).Font.Color = System.Drawing.Color.Red
                        .Cells(x, 9).Font.Color = System.Drawing.Color.Red
                        .Cells(x, 10).Font.Color = System.Drawing.Color.Red
                        .Cells(x, 11).Font.Color = System.Drawing.Color.Red
                        .Cells(x, 12).Font.Color = System.Drawing.Color.Red
                        .Cells(x, 13).Font.Color = System.Drawing.Color.Red
                        .Cells(x, 14).Font.Color = System.Drawing.Color.Red
                        .Cells(x, 15).Font.Color = System.Drawing.Color.Red
                        .Cells(x, 16).Font.Color = System.Drawing.Color.Red
                        .Cells(x, 17).Font.Color = System.Drawing.Color.Red
                        .Cells(x, 18).Font.Color = System.Drawing.Color.Red
                        .Cells(x, 19).Font.Color = System.Drawing.Color.Red
                        .Cells(x, 20).Font.Color = System.Drawing.Color.Red
                        .Cells(x, 21).Font.Color = System.Drawing.Color.Red
                        .Cells(x, 22).Font.Color = System.Drawing.Color.Red
                    End If
                    ' Moves down one row for the next record.
                    x = x + 1
                Next

                ' The count goes to row index 1, column 40, after the loop, so it is set only when
                ' every record was written without an exception.
                .Cells(1, 40).SetValue(NumberOfChallan)
            End With
        Catch ex As Exception
            ' The error is only displayed and not rethrown, so the caller cannot tell that the
            ' fill stopped early.
            MsgBox(ex.Message.ToString)
        End Try
    End Sub
End Class
