' Reads the deductor or collector header sheet of the workbook in SpreadsheetControl1 into the
' Deductor object and a few form-level fields. getDeductorData27Q picks the sheet by FormName,
' then checks the text of cell (1,2) to choose between two fixed cell layouts. In the "Modify Only
' TAN" layout most values sit in column 2 from row 2. In the default layout they sit in column 1
' from row 1, and that marker cell instead supplies Deductor.Modify. Both layouts also read extra
' fields from nearby columns, pad a consolidated hash to 20 characters and set a starting salary
' record number.
Imports DevExpress.Spreadsheet
Imports WebControlCS

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds the hash read from the sheet, padded to 20 characters; it is public so other code can
    ''' read it after getDeductorData27Q runs.
    ''' </summary>
    Public GetHashValueConsolidated As String

    ''' <summary>
    ''' Cells takes zero-based row and column indexes, so Cells(1, 2) is the second row, third
    ''' column; every value is read as its formatted DisplayText string.
    ''' </summary>
    Private Sub getDeductorData27Q()
        ' workbook and sheetDeductor are declared outside this method, so they stay set to this
        ' document and sheet after it returns.
        workbook = Me.SpreadsheetControl1.Document
        ' FormName "27EQ" reads the "Collector Details" sheet; every other form name reads
        ' "Deductor Details".
        sheetDeductor = workbook.Worksheets(If(FormName = "27EQ", "Collector Details", "Deductor Details"))
        Dim lastRow As Integer = sheetDeductor.GetDataRange.BottomRowIndex
        ' m is only the counter for the zero-padding loops below.
        Dim m As Integer
        With sheetDeductor
            ' The marker text selects the layout: in this branch most values sit one row lower and
            ' one column further right than in the default layout, e.g. PAN at (2,2) here versus
            ' (1,1) there.
            If .Cells(1, 2).DisplayText = "Modify Only TAN" Then
                Deductor.Modify = "Modify Only TAN"
                Deductor.TANNo = .Cells(1, 1).DisplayText
                ' A blank PAN is stored as the literal PANNOTREQD, so the field is not left empty.
                If Trim(.Cells(2, 2).DisplayText) = "" Then
                    Deductor.PANNo = "PANNOTREQD"
                Else
                    Deductor.PANNo = .Cells(2, 2).DisplayText
                End If
                Deductor.NameOFDeductor = .Cells(3, 2).DisplayText
                Deductor.DeductorBranch = .Cells(4, 2).DisplayText
                Deductor.DeductorAdd1 = .Cells(5, 2).DisplayText
                Deductor.DeductorAdd2 = .Cells(6, 2).DisplayText
                Deductor.DeductorAdd3 = .Cells(7, 2).DisplayText
                Deductor.DeductorAdd4 = .Cells(8, 2).DisplayText
                Deductor.DeductorAdd5 = .Cells(9, 2).DisplayText
                Deductor.DeductorState = .Cells(10, 2).DisplayText
                Deductor.DeductorPinCode = .Cells(11, 2).DisplayText
                Deductor.DeductorSTD = .Cells(12, 2).DisplayText
                Deductor.DeductorTelePhone = .Cells(13, 2).DisplayText
                Deductor.DeductorEmailID = .Cells(14, 2).DisplayText
                Deductor.DeductorChAddress = .Cells(15, 2).DisplayText
                ' Only this layout trims and upper-cases the deductor type; the default layout
                ' copies it unchanged.
                Deductor.DeductorType = Trim(UCase(.Cells(16, 2).DisplayText))
                Deductor.RespName = .Cells(17, 2).DisplayText
                Deductor.RespDesig = .Cells(18, 2).DisplayText
                Deductor.RespAdd1 = .Cells(19, 2).DisplayText
                Deductor.RespAdd2 = .Cells(20, 2).DisplayText
                Deductor.RespAdd3 = .Cells(21, 2).DisplayText
                Deductor.RespAdd4 = .Cells(22, 2).DisplayText
                Deductor.RespAdd5 = .Cells(23, 2).DisplayText
                Deductor.RespState = .Cells(24, 2).DisplayText
                Deductor.RespPIN = .Cells(25, 2).DisplayText
                Deductor.RespSTD = .Cells(26, 2).DisplayText
                Deductor.RespTelephone = .Cells(27, 2).DisplayText
                Deductor.RespEmail = .Cells(28, 2).DisplayText
                ' Keeps the first four and last two characters, so "2024-25" becomes "202425".
                Deductor.Assessmentyear = Strings.Left(.Cells(29, 2).DisplayText, 4) & Strings.Right(.Cells(29, 2).DisplayText, 2)
                ' PreviousYear, ReturnForPeriodEnding and FinancialYear all come from row 31 in
                ' this layout; row 30 is not read.
                Deductor.PreviousYear = Strings.Left(.Cells(31, 2).DisplayText, 4) & Strings.Right(.Cells(31, 2).DisplayText, 2)
                Deductor.ReturnForPeriodEnding = .Cells(31, 2).DisplayText
                Deductor.Period = .Cells(32, 2).DisplayText
                Deductor.TotalAmountPaid = .Cells(33, 2).DisplayText
                Deductor.TotalAmountTaxDeducted = .Cells(34, 2).DisplayText
                Deductor.TotalAmountTaxDeposited = .Cells(35, 2).DisplayText
                Deductor.TotalChallanRecords = .Cells(36, 2).DisplayText
                Deductor.TotalDeducteeRecords = .Cells(37, 2).DisplayText
                Deductor.ReturnType = .Cells(38, 2).DisplayText
                Deductor.ReceiptNoofOriginalReturn = .Cells(39, 2).DisplayText
                Deductor.AcknowledgementNoofTAN = .Cells(40, 2).DisplayText
                ' Val turns blank or non-numeric text into 0, so an empty cell gives zero
                ' annexures.
                Deductor.TotalAnnexuresenclosed = Val(.Cells(41, 2).DisplayText)
                Deductor.LastTANNO = .Cells(44, 2).DisplayText
                Deductor.PreviousReceiptNo = .Cells(45, 2).DisplayText
                Deductor.FinancialYear = Strings.Left(.Cells(31, 2).DisplayText, 4) & Strings.Right(.Cells(31, 2).DisplayText, 2)
                Deductor.PAOCode = .Cells(47, 2).DisplayText
                Deductor.DDOCode = .Cells(48, 2).DisplayText
                Deductor.Ministry = .Cells(49, 2).DisplayText
                Deductor.OtherMinistry = .Cells(50, 2).DisplayText
                Deductor.PAORegNo = .Cells(51, 2).DisplayText
                Deductor.DDORegNo = .Cells(52, 2).DisplayText
                Deductor.AIN_number = .Cells(53, 2).DisplayText
                ' From here the values come from columns 3 and 5 beside the main column, again
                ' through Val where a number is needed.
                Deductor.ExptChallanNo = Val(.Cells(10, 5).DisplayText)
                Deductor.ChngAddResp = .Cells(15, 3).DisplayText
                Deductor.PANNo_RespPerson = .Cells(18, 3).DisplayText
                Deductor.GSTN_Deductor = .Cells(20, 3).DisplayText
                Deductor.LastSalaryDetailsRecordNo = .Cells(12, 5).DisplayText
                ' Any positive number in the cell becomes the next salary record number; blank or
                ' non-numeric text gives Val 0 and falls back to 1.
                If Val(Trim(.Cells(12, 5).DisplayText)) > 0 Then
                    NewEmpSalaryRecordNo = Val(.Cells(12, 5).DisplayText)
                Else
                    NewEmpSalaryRecordNo = 1
                End If
                ' The stored hash must be 20 characters. Exactly 20 is taken as is. Shorter values
                ' get one zero per missing character, followed by the trimmed text. A 17-character
                ' value gets 3 zeros. Longer than 20 leaves the field unchanged.
                If Trim(.Cells(22, 5).DisplayText) <> "" Then
                    If Len(Trim(.Cells(22, 5).DisplayText)) = 20 Then
                        Me.GetHashValueConsolidated = .Cells(22, 5).DisplayText

                    ElseIf Len(Trim(.Cells(22, 5).DisplayText)) < 20 Then
                        Me.GetHashValueConsolidated = ""
                        ' Adds one zero per pass; for a 5-character value the loop runs 15 times,
                        ' giving 15 zeros followed by the 5 characters.
                        For m = 1 To 20 - Len(Trim(.Cells(22, 5).DisplayText))
                            Me.GetHashValueConsolidated = "0" & Me.GetHashValueConsolidated
                        Next
                        Me.GetHashValueConsolidated = Me.GetHashValueConsolidated & Trim(.Cells(22, 5).DisplayText)
                    End If
                Else
                    Me.GetHashValueConsolidated = ""
                End If
                ' SaveConsilidat is assigned only when the cell has text, so a blank cell leaves
                ' any earlier value in place.
                If Trim(.Cells(24, 5).DisplayText) <> "" Then
                    SaveConsilidat = .Cells(24, 5).DisplayText
                End If
            Else
                ' Default layout: the marker cell becomes Deductor.Modify, and the main values
                ' start at row 0 of column 1.
                Deductor.Modify = .Cells(1, 2).DisplayText
                Deductor.TANNo = .Cells(0, 1).DisplayText
                If Trim(.Cells(1, 1).DisplayText) = "" Then
                    Deductor.PANNo = "PANNOTREQD"
                Else
                    Deductor.PANNo = .Cells(1, 1).DisplayText
                End If
                Deductor.NameOFDeductor = .Cells(2, 1).DisplayText
                Deductor.DeductorBranch = .Cells(3, 1).DisplayText
                Deductor.DeductorAdd1 = .Cells(4, 1).DisplayText
                Deductor.DeductorAdd2 = .Cells(5, 1).DisplayText
                Deductor.DeductorAdd3 = .Cells(6, 1).DisplayText
                Deductor.DeductorAdd4 = .Cells(7, 1).DisplayText
                Deductor.DeductorAdd5 = .Cells(8, 1).DisplayText
                Deductor.DeductorState = .Cells(9, 1).DisplayText
                Deductor.DeductorPinCode = .Cells(10, 1).DisplayText
                Deductor.DeductorSTD = .Cells(11, 1).DisplayText
                Deductor.DeductorTelePhone = .Cells(12, 1).DisplayText
                Deductor.DeductorEmailID = .Cells(13, 1).DisplayText
                Deductor.DeductorChAddress = .Cells(14, 1).DisplayText
                ' Copied without trimming or case change, unlike the TAN layout.
                Deductor.DeductorType = .Cells(15, 1).DisplayText
                Deductor.RespName = .Cells(16, 1).DisplayText
                Deductor.RespDesig = .Cells(17, 1).DisplayText
                Deductor.RespAdd1 = .Cells(18, 1).DisplayText
                Deductor.RespAdd2 = .Cells(19, 1).DisplayText
                Deductor.RespAdd3 = .Cells(20, 1).DisplayText
                Deductor.RespAdd4 = .Cells(21, 1).DisplayText
                Deductor.RespAdd5 = .Cells(22, 1).DisplayText
                Deductor.RespState = .Cells(23, 1).DisplayText
                Deductor.RespPIN = .Cells(24, 1).DisplayText
                Deductor.RespSTD = .Cells(25, 1).DisplayText
                Deductor.RespTelephone = .Cells(26, 1).DisplayText
                Deductor.RespEmail = .Cells(27, 1).DisplayText
                Deductor.Assessmentyear = Strings.Left(.Cells(28, 1).DisplayText, 4) & Strings.Right(.Cells(28, 1).DisplayText, 2)
                ' PreviousYear keeps row 29's full text, while FinancialYear below condenses the
                ' same cell to six characters; ReturnForPeriodEnding is not set in this layout and
                ' row 30 is skipped.
                Deductor.PreviousYear = .Cells(29, 1).DisplayText
                Deductor.Period = .Cells(31, 1).DisplayText
                Deductor.TotalAmountPaid = .Cells(32, 1).DisplayText
                Deductor.TotalAmountTaxDeducted = .Cells(33, 1).DisplayText
                Deductor.TotalAmountTaxDeposited = .Cells(34, 1).DisplayText
                Deductor.TotalChallanRecords = .Cells(35, 1).DisplayText
                Deductor.TotalDeducteeRecords = .Cells(36, 1).DisplayText
                Deductor.ReturnType = .Cells(37, 1).DisplayText
                Deductor.ReceiptNoofOriginalReturn = .Cells(38, 1).DisplayText
                Deductor.AcknowledgementNoofTAN = .Cells(39, 1).DisplayText
                Deductor.TotalAnnexuresenclosed = Val(.Cells(40, 1).DisplayText)
                Deductor.LastTANNO = .Cells(43, 1).DisplayText
                Deductor.PreviousReceiptNo = .Cells(44, 1).DisplayText
                Deductor.FinancialYear = Strings.Left(.Cells(29, 1).DisplayText, 4) & Strings.Right(.Cells(29, 1).DisplayText, 2)
                Deductor.PAOCode = .Cells(46, 1).DisplayText
                Deductor.DDOCode = .Cells(47, 1).DisplayText
                Deductor.Ministry = .Cells(48, 1).DisplayText
                Deductor.OtherMinistry = .Cells(49, 1).DisplayText
                Deductor.PAORegNo = .Cells(50, 1).DisplayText
                Deductor.DDORegNo = .Cells(51, 1).DisplayText
                Deductor.AIN_number = .Cells(52, 1).DisplayText
                ' Val of blank or non-numeric text gives 0.
                Deductor.ExptChallanNo = Val(.Cells(9, 4).DisplayText)
                Deductor.ChngAddResp = .Cells(14, 2).DisplayText
                Deductor.PANNo_RespPerson = .Cells(17, 2).DisplayText
                Deductor.GSTN_Deductor = .Cells(19, 2).DisplayText
                Deductor.LastSalaryDetailsRecordNo = .Cells(11, 4).DisplayText
                ' Hyphens are removed before Val, so "-7" gives 7 and "1-2" gives 12; a blank cell
                ' gives 0 here, not the 1 used in the TAN layout.
                If Len(Trim(.Cells(11, 4).DisplayText)) > 0 Then
                    NewEmpSalaryRecordNo = Val(Trim(Replace(.Cells(11, 4).DisplayText, "-", "")))
                Else
                    NewEmpSalaryRecordNo = 0
                End If
                ' Same 20-character padding as the TAN layout, but the hash is read from (14,5)
                ' instead of (22,5); a longer value again leaves the field unchanged.
                If Trim(.Cells(14, 5).DisplayText) <> "" Then
                    If Len(Trim(.Cells(14, 5).DisplayText)) = 20 Then
                        Me.GetHashValueConsolidated = .Cells(14, 5).DisplayText

                    ElseIf Len(Trim(.Cells(14, 5).DisplayText)) < 20 Then
                        Me.GetHashValueConsolidated = ""
                        For m = 1 To 20 - Len(Trim(.Cells(14, 5).DisplayText))
                            Me.GetHashValueConsolidated = "0" & Me.GetHashValueConsolidated
                        Next
                        Me.GetHashValueConsolidated = Me.GetHashValueConsolidated & Trim(.Cells(14, 5).DisplayText)
                    End If
                Else
                    Me.GetHashValueConsolidated = ""
                End If
                ' As in the TAN layout, a blank cell leaves SaveConsilidat unchanged.
                If Trim(.Cells(15, 5).DisplayText) <> "" Then
                    SaveConsilidat = .Cells(15, 5).DisplayText
                End If
            End If
        End With
    End Sub
End Class
