' Copies each entry of partyArray into one row of the collectee or deductee worksheet in the
' spreadsheet control's document, moving down one row per entry. FormName picks the sheet and
' decides what column 9 holds. Numeric text passes through Val and dates through CDate before
' being written, and combined tax totals are summed from the rate, surcharge and cess amounts. Red
' fonts mark PAN problems, and the Newconsolfile() result and Line30 decide whether the PANStatus
' check runs for a row.
Imports WMPLib
Imports DevExpress.Spreadsheet
Imports DevExpress.Utils
Imports System.Drawing.Text

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    Private Sub FillDeducteeDetailSheet()
        Dim ctr As Double
        ' alp is the zero-based row index, so starting at 2 puts the first party on the sheet's
        ' third row.
        Dim alp As Double = 2
        workbook = SpreadsheetControl1.Document
        If FormName = "27EQ" Then
            sheet = workbook.Worksheets("Collectee Details")
        Else
            sheet = workbook.Worksheets("Deductee Details")
        End If
        With sheet
            ' When partyCounter is 0, no row is written, and entries past partyCounter - 1 are
            ' ignored.
            For ctr = 0 To partyCounter - 1
                .Cells(alp, 0).SetValue(partyArray(ctr).SectionDetail)
                .Cells(alp, 4).SetValue(partyArray(ctr).pname)
                .Cells(alp, 28).SetValue(partyArray(ctr).block1)
                .Cells(alp, 29).SetValue(partyArray(ctr).build2)
                .Cells(alp, 31).SetValue(partyArray(ctr).subdivi4)
                .Cells(alp, 32).SetValue(partyArray(ctr).district)
                .Cells(alp, 32).SetValue(partyArray(ctr).StateName)
                .Cells(alp, 33).SetValue(partyArray(ctr).pincode)
                .Cells(alp, 53).SetValue(partyArray(ctr).PANREFNO)
                .Cells(alp, 3).SetValue(partyArray(ctr).PANREFNO)
                .Cells(alp, 2).SetValue(partyArray(ctr).PANNo)
                .Cells(alp, 1).SetValue(partyArray(ctr).DeducteeCode)
                .Cells(alp, 4).SetValue(partyArray(ctr).pname)
                ' Val gives 0 for blank or non-numeric text and reads only leading digits, so
                ' "12abc" becomes 12.
                .Cells(alp, 5).SetValue(Val(partyArray(ctr).AmtOfTax))
                .Cells(alp, 6).SetValue(CDate(partyArray(ctr).DteAmountPaid))
                .Cells(alp, 7).SetValue(partyArray(ctr).PaidbyBookEntry)
                .Cells(alp, 8).SetValue(Val(partyArray(ctr).RateOfTax))
                ' An empty deduction date falls back to the payment date. For example,
                ' DteOfDeduction "" with DteAmountPaid "01/04/2020" writes the payment date, and
                ' IIf evaluates both branches before choosing.
                .Cells(alp, 14).SetValue(CDate(IIf(Len(partyArray(ctr).DteOfDeduction) <= 0, partyArray(ctr).DteAmountPaid, partyArray(ctr).DteOfDeduction)))
                .Cells(alp, 15).SetValue(Val(partyArray(ctr).AmountPaid))
                If FormName = "27Q" Then
                    ' Under 27Q, a blank or whitespace-only Line27 is written as "N". Other forms
                    ' write the gross-up indicator instead.
                    .Cells(alp, 9).SetValue(IIf(Len(Trim(partyArray(ctr).Line27)) <= 0, "N", partyArray(ctr).Line27))
                Else
                    .Cells(alp, 9).SetValue(partyArray(ctr).GrossUpIndicator)
                End If
                .Cells(alp, 16).SetValue(partyArray(ctr).BankBrCode)
                .Cells(alp, 17).SetValue(partyArray(ctr).ChallanNo)
                .Cells(alp, 18).SetValue(Val(partyArray(ctr).taxdepno))
                .Cells(alp, 19).SetValue(partyArray(ctr).Reason)
                .Cells(alp, 12).SetValue(Val(partyArray(ctr).CessAmount))
                .Cells(alp, 11).SetValue(Val(partyArray(ctr).SurchargeAmount))
                .Cells(alp, 10).SetValue(Val(partyArray(ctr).RateAmount))
                ' The total tax is the sum of the three amounts: rate 100, surcharge 10 and cess 4
                ' give 114. Column 24 repeats the same sum.
                .Cells(alp, 13).SetValue(Val(partyArray(ctr).CessAmount) + Val(partyArray(ctr).SurchargeAmount) + Val(partyArray(ctr).RateAmount))
                .Cells(alp, 20).SetValue(partyArray(ctr).CertificateNo)
                .Cells(alp, 21).SetValue(Val(partyArray(ctr).TotalTDS))
                .Cells(alp, 22).SetValue(partyArray(ctr).SrNo)
                .Cells(alp, 23).SetValue(partyArray(ctr).PANNo)
                .Cells(alp, 24).SetValue(Val(partyArray(ctr).CessAmount) + Val(partyArray(ctr).SurchargeAmount) + Val(partyArray(ctr).RateAmount))
                .Cells(alp, 25).SetValue(Val(partyArray(ctr).AmountPaid))
                .Cells(alp, 54).SetValue(partyArray(ctr).TDSCODE)
                .Cells(alp, 55).SetValue(partyArray(ctr).Remittancecode)
                .Cells(alp, 56).SetValue(partyArray(ctr).AckNoForm15CA)
                .Cells(alp, 57).SetValue(partyArray(ctr).CountryCode)
                .Cells(alp, 42).SetValue(partyArray(ctr).TDSCODE)
                .Cells(alp, 44).SetValue(partyArray(ctr).AckNoForm15CA)
                .Cells(alp, 34).SetValue(partyArray(ctr).Email_Id)
                .Cells(alp, 35).SetValue(partyArray(ctr).Contact_No)
                .Cells(alp, 30).SetValue(partyArray(ctr).AreaLocality)
                .Cells(alp, 36).SetValue(partyArray(ctr).TIN_UID)
                .Cells(alp, 37).SetValue(partyArray(ctr).RateAmount)
                .Cells(alp, 38).SetValue(partyArray(ctr).SurchargeAmount)
                .Cells(alp, 39).SetValue(partyArray(ctr).CessAmount)
                .Cells(alp, 49).SetValue(partyArray(ctr).SrNo)
                .Cells(alp, 50).SetValue(partyArray(ctr).PANStatus)
                .Cells(alp, 27).SetValue("")
                ' A PANStatus whose numeric value exceeds 1 writes a red "NO" in column 40.
                ' Otherwise that cell is set to "".
                If Val(partyArray(ctr).PANStatus) > 1 Then
                    .Cells(alp, 40).SetValue("NO")
                    .Cells(alp, 40).Font.Color = Color.Red
                Else
                    .Cells(alp, 40).SetValue("")
                End If
                ' When Newconsolfile() returns True, only rows whose Line30 is "N" get column 2
                ' coloured red and go on to the PANStatus check. Every other row advances alp and
                ' skips that check.
                If Newconsolfile() = True Then
                    If Newconsolfile() = True And partyArray(ctr).Line30 = "N" Then
                        .Cells(alp, 2).Font.Color = Color.Red
                    Else
                        alp = alp + 1
                        Continue For
                    End If
                End If
                ' A trimmed PANStatus of "0" colours the PAN cell in column 2 red.
                If Trim(partyArray(ctr).PANStatus) = "0" Then
                    .Cells(alp, 2).Font.Color = Color.Red
                End If
                ' Each party takes exactly one row, both here and on the Continue path.
                alp = alp + 1
            Next
        End With
    End Sub
End Class
