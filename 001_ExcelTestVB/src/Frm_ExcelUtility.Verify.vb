Imports DevExpress.Spreadsheet

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Verifies the open return: the deductee/collectee rows first (they give the totals), then the
    ''' challans, then the deductor/collector sheet that records those totals, and for a 24Q fourth
    ''' quarter the salary and 194P sheets. Bad cells are coloured red and listed in LVErrorList;
    ''' BtnVerify_Click reads the list and the change flags set here.
    ''' </summary>
    Private Sub VerifyData_Brasatia_ETDS()
        ' The checks only ever set the change flags BtnVerify_Click reads, so each run starts them afresh.
        isChallanModify = False
        isChallanAdd = False
        isModify = False
        isPANModify = False
        isSalaryC4 = False
        Try
            If FormName = "24Q" Then
                ' The 24Q checks list deductee errors under this name; LVErrorList_DoubleClick
                ' finds the sheet through strSheetname.
                strSheetname = "Deductee Details"
                ValidateDeductee24Q()
                Verify_Challan24Q()
                verify_Deductor24Q(AccYear)
                If UCase(Trim(nQuarter)) = "Q4" Then
                    If Val(AccYear) >= 2018 Then
                        verifySalaryNew_2018()
                        verifySection194P_Details()
                    ElseIf Val(AccYear) > 2012 Then
                        verifySalaryNew()
                    End If
                End If
            ElseIf FormName = "26Q" Then
                ValidateDeductee26Q()
                Verify_Challan26Q()
                verify_Deductor(AccYear)
            ElseIf FormName = "27Q" Then
                ValidateDeductee27Q()
                Verify_Challan27Q()
                verify_Deductor(AccYear)
            ElseIf FormName = "27EQ" Then
                ValidateDeductee27EQ()
                Verify_Challan27Q()
                verify_Deductor27EQ(AccYear)
            End If
            CreateLog("Verify Data End, errors: " & LVErrorList.Items.Count, "Excel " & FormName, "VerifyData_Brasatia_ETDS")
        Catch ex As Exception
            FinishWaiting()
            CreateLog(ex, Me.Name, "VerifyData_Brasatia_ETDS")
        End Try
    End Sub

    ''' <summary>
    ''' Compares the challan's "as per deductee details" total in (r, c) of the challan sheet with the
    ''' sum over the deductee rows carrying that challan serial: the last of the two columns is the
    ''' total deposited, the one before it the total deducted (collected for 27EQ).
    ''' </summary>
    Private Sub checkTotalDeductedAmount(ByVal r As Double, ByVal c As Double)
        Dim SerialCol, AmountCol As Integer
        Dim isDeposited As Boolean
        If FormName = "24Q" Then
            isDeposited = (c = 23)
            SerialCol = 11
            AmountCol = If(isDeposited, 12, 10)
        ElseIf FormName = "27EQ" Then
            isDeposited = (c = 24)
            SerialCol = 19 + NewSectionColno
            AmountCol = If(isDeposited, 16, 14) + NewSectionColno
        Else
            isDeposited = (c = 24)
            SerialCol = 18 + NewSectionColno
            AmountCol = If(isDeposited, 15, 13) + NewSectionColno
        End If
        Dim ChallanSrNo As Double = Val(sheetChallan.Cells(r, 0).DisplayText)
        Dim Total As Double = 0
        Dim lastrow As Integer = sheet.GetDataRange().BottomRowIndex
        For i As Integer = 2 To lastrow
            If Trim(sheet.Cells(i, 0).DisplayText) = "" And Trim(sheet.Cells(i, SerialCol).DisplayText) = "" Then Exit For
            If Val(sheet.Cells(i, SerialCol).DisplayText) = ChallanSrNo Then
                Total = Total + Val(sheet.Cells(i, AmountCol).DisplayText)
            End If
        Next
        If Math.Round(Total, 2) <> Math.Round(Val(sheetChallan.Cells(r, c).DisplayText), 2) Then
            sheetChallan.Cells(r, c).FillColor = Color.Red
            AddErrorInList("Challan Details", r + 1, sheetChallan.Cells(r, c).DisplayText, If(isDeposited, "Invalid Total Tax Deposited as per Deductee Details", "Invalid Total Tax Deducted as per Deductee Details"), sheetChallan.Cells(r, c).GetReferenceA1(), "0")
        End If
    End Sub

    ''' <summary>True when a deductee row of the challan with this serial is marked "Add".</summary>
    Private Function Checkadddeductee(ByVal ChallanSerialNo As String) As Boolean
        Dim lastrow As Integer = sheet.GetDataRange().BottomRowIndex
        For i As Integer = 2 To lastrow
            If Val(sheet.Cells(i, 18 + NewSectionColno).DisplayText) = Val(ChallanSerialNo) AndAlso UCase(Trim(sheet.Cells(i, 27 + NewSectionColno).DisplayText)) = "ADD" Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Checks the 26Q section in (r, c) of the deductee sheet. From accounting year 2026 the section
    ''' must be one GetNewSection2025_Form26Q_Sheet maps; before that, a dated section must not be
    ''' used for a payment (column 6 + NewSectionColno) before it applies, and the rest must be known.
    ''' A blank or unreadable payment date is left to the date column's own check.
    ''' </summary>
    Private Sub CheckSectionDeductee(ByVal r As Double, ByVal c As Double)
        Dim D As String = UCase(DBNullToStr(sheet.Cells(r, c).DisplayText)).Trim
        Dim Applicable As String = ""
        Dim isValid As Boolean = True

        If Val(AccYear) >= 2026 Then
            Dim Section As String() = {"192A", "193", "194", "194A", "194-A", "194B", "194BA", "194BB", "194C", "194D", "194DA", "194EE", "194G", "194H", "194IA", "194-IA", "194IB", "194-IB", "194IC", "194JA", "194-JA", "194JB", "194-JB", "194JC", "194-JC", "194K", "194LA", "194LBA(A)", "194LBA(B)", "194LBB", "194LBC", "194N", "194-N", "194O", "194-O", "194Q", "194R", "194S", "194T"}
            isValid = Section.Contains(D)
        Else
            Select Case D
                Case "194NF", "194N-F" : Applicable = "01/07/2020"
                Case "194JC", "194_A" : Applicable = "01/04/2026"
                Case "194IC", "194T" : Applicable = "01/04/2025"
                Case "194Q" : Applicable = "01/07/2021"
                Case "194O" : Applicable = "01/10/2020"
                Case "194LBA", "194DA" : Applicable = "01/10/2014"
                Case "194LBC" : Applicable = "01/06/2016"
                Case "194N" : Applicable = "01/09/2019"
                Case "192A", "194LBB" : Applicable = "01/06/2015"
                Case "194LBA(A)", "194LBA(B)", "194LBA-A", "194LBA-B", "194K" : isValid = Val(AccYear) >= 2020
                Case "194-IA", "194-IB", "194IA", "194IB" : isValid = Val(AccYear) >= 2013
                Case "194I" : isValid = Val(AccYear) <= 2012
                Case "194J" : isValid = Val(AccYear) < 2020
                Case "194JA", "194JB" : isValid = Val(AccYear) >= 2020
                Case Else
                    isValid = {"194R", "194S", "193", "194", "194A", "194B", "194BB", "194C", "194D", "194EE", "194F", "194G", "194H", "194LA"}.Contains(D)
            End Select
            If Applicable <> "" AndAlso IsDate(Trim(sheet.Cells(r, 6 + NewSectionColno).DisplayText)) Then
                isValid = CDate(Trim(sheet.Cells(r, 6 + NewSectionColno).DisplayText)) >= CDate(Applicable)
            End If
        End If

        If isValid = False Then
            sheet.Cells(r, c).FillColor = Color.Red
            AddErrorInList(strSheetname, r + 1, sheet.Cells(r, c).DisplayText.ToString(), If(Applicable = "", "Invalid Section.", "Invalid Section. Applicable w.e.f - " & Applicable & " Onward"), sheet.Cells(r, c).GetReferenceA1.ToString, "0")
        End If
    End Sub

    ''' <summary>
    ''' Writes the Income-tax Act, 2025 section (column 1) and its code (column 2) for the 27EQ
    ''' collection code of row R of the collectee sheet. Codes without a new-Act entry are left as
    ''' they are. False only when the row cannot be written.
    ''' </summary>
    Private Function GetNewSection2025_Form27EQ(ByVal R As Double, ByVal Section As String) As Boolean
        Dim Code As String
        Try
            Select Case Section
                Case "A" : Code = "1068"
                Case "I" : Code = "1069"
                Case "MK" : Code = "1070"
                Case "C" : Code = "1071"
                Case "B" : Code = "1072"
                Case "E" : Code = "1073"
                Case "J" : Code = "1074"
                Case "L" : Code = "1075"
                Case "MA" : Code = "1076"
                Case "MB" : Code = "1077"
                Case "MC" : Code = "1078"
                Case "MD" : Code = "1079"
                Case "ME" : Code = "1080"
                Case "MF" : Code = "1081"
                Case "MG" : Code = "1082"
                Case "MH" : Code = "1083"
                Case "MI" : Code = "1084"
                Case "MJ" : Code = "1085"
                Case "T" : Code = "1086"
                Case "Q" : Code = "1087"
                Case "O" : Code = "1088"
                Case "LTS" : Code = "1089"
                Case "F" : Code = "1090"
                Case "G" : Code = "1091"
                Case "H" : Code = "1092"
                Case Else : Return True
            End Select
            If sheet.Cells(R, 1).DisplayText.Trim.ToUpper <> NewSection2025_Form27EQ(Code).ToUpper Or sheet.Cells(R, 2).DisplayText.Trim <> Code Then
                sheet.Cells(R, 1).SetValue(NewSection2025_Form27EQ(Code))
                sheet.Cells(R, 2).SetValue(Code)
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
