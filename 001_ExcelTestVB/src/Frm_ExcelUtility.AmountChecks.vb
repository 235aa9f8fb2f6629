Imports System.ComponentModel
Imports DevExpress.Spreadsheet
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    Dim CurrentVal As String

    ''' <summary>
    ''' Any error, such as a cell whose value cannot be read, leaves the cell unchanged. Empty cells
    ''' get the text "0.00", not a number.
    ''' </summary>
    Public Sub ifValueIsZeroSalary(ByVal r As Double, ByVal c As Double)
        On Error Resume Next
        If (Len(MdlMain.SheetSalary.Cells(r, c).Value.ToString) = 0) Then
            MdlMain.SheetSalary.Cells(r, c).Value = "0.00"
        End If
    End Sub

    Public Sub CheckAmountChallan(ByVal r As Double, ByVal c As Double)
        'If the value is empty then set the value to 0.00
        Call ifValueIsZeroChallan(r, c)

        CurrentVal = DBNullToStr(MdlMain.sheetChallan.Cells(r, c).DisplayText)
        If Len(CurrentVal) > 0 Then
            'Convert the Value separator to fnd the numeric value 
            If IsNumeric(CurrentVal) Then CurrentVal = Val(CurrentVal)
            If (IsNumeric(CurrentVal) = False) Then ' If value in cell is not numeric then make rectangle red
                MdlMain.sheetChallan.Cells(r, c).FillColor = Color.Red
            Else ' if value in cell is numeric then check for negative
                If (Val(CurrentVal) < 0) Then
                    MdlMain.sheetChallan.Cells(r, c).FillColor = Color.Red
                End If
            End If
        Else
            MdlMain.sheetChallan.Cells(r, c).FillColor = Color.Red
        End If
    End Sub

    Public Function CheckNumericValue(ByVal r As Double, ByVal c As Double, ByVal Tmpsheet As Worksheet) As Boolean
        Dim issuccess As Boolean
        CurrentVal = Tmpsheet.Cells(r, c).DisplayText.ToString
        Dim s As String = UCase(DBNullToStr(Tmpsheet.Cells(r, 2).DisplayText))
        issuccess = True
        ' Only rows whose column 2 holds one of these three statuses are checked. Every other row
        ' returns True with the cell untouched.
        If s = "PANNOTAVBL" Or s = "PANINVALID" Or s = "PANAPPLIED" Then
            If Len(CurrentVal) > 0 Then
                If (IsNumeric(CurrentVal) = False) Then
                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                    issuccess = False
                Else
                    If (Val(CurrentVal) < 0) Then
                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                        issuccess = False
                    End If
                End If
            Else
                Tmpsheet.Cells(r, c).FillColor = Color.Red
                issuccess = False
            End If
        End If
        Return issuccess
    End Function

    'This function set Fill Color = Red if value is Not Numeric
    Public Sub CheckAmount(ByVal r As Double, ByVal c As Double)
        'If the value is empty then set the value to 0.00
        ifValueIsZero(r, c)

        CurrentVal = sheet.Cells(r, c).DisplayText
        If Len(CurrentVal) > 0 Then
            'Convert the Value separator to fnd the numeric value 
            If IsNumeric(CurrentVal) Then CurrentVal = Val(CurrentVal)
            If (IsNumeric(CurrentVal) = False) Then ' If value in cell is not numeric then make rectangle red
                sheet.Cells(r, c).FillColor = Color.Red
            Else ' if value in cell is numeric then check for negative
                If (Val(CurrentVal) < 0) Then
                    sheet.Cells(r, c).FillColor = Color.Red
                End If
            End If
        Else
            sheet.Cells(r, c).FillColor = Color.Red
        End If
    End Sub

    Public Sub CheckAmountSalary(ByVal r As Double, ByVal c As Double)
        Call ifValueIsZeroSalary(r, c)
        CurrentVal = DBNullToStr(Sheetsalary.Cells(r, c).DisplayText)
        If Len(CurrentVal) > 0 Then
            'Convert the Value separator to fnd the numeric value 
            If IsNumeric(CurrentVal) Then CurrentVal = Val(CurrentVal)
            If (IsNumeric(CurrentVal) = False) Then ' If value in cell is not numeric then make rectangle red
                Sheetsalary.Cells(r, c).FillColor = Color.Red
            Else ' if value in cell is numeric then check for negative
                If (Val(CurrentVal) < 0) Then
                    Sheetsalary.Cells(r, c).FillColor = Color.Red
                End If
            End If
        Else
            Sheetsalary.Cells(r, c).FillColor = Color.Red
        End If
    End Sub

    ''' <summary>
    '''  This function set the red color in rate cell
    ''' </summary>
    ''' <param name="r"></param>
    ''' <param name="c"></param>
    ''' <remarks></remarks>
    Public Sub CheckRateAmount(ByVal r As Double, ByVal c As Double)
        CurrentVal = DBNullToStr(sheet.Cells(r, c).Value)
        ' For section 194-IA rows from AccYear 2013 on, only a rate above 1 is flagged. Val reads
        ' the leading digits, so "2013-14" counts as 2013. Empty or negative rates are not checked
        ' on this path.
        If UCase(DBNullToStr(sheet.Cells(r, 0).Value)) = "194-IA" Then
            If (Val(AccYear) >= 2013) Then
                If (Val(CurrentVal) > 1) Then
                    sheet.Cells(r, c).FillColor = Color.Red
                End If
            End If
        Else
            If Len(CurrentVal) > 0 Then
                'Convert the Value separator to fnd the numeric value 
                If IsNumeric(CurrentVal) Then CurrentVal = Val(CurrentVal)
                If (IsNumeric(CurrentVal) = False) Then ' If value in cell is not numeric then make rectangle red
                    sheet.Cells(r, c).FillColor = Color.Red
                Else ' if value in cell is numeric then check for negative
                    If (Val(CurrentVal) < 0) Then
                        sheet.Cells(r, c).FillColor = Color.Red
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' This Code is Set the fillcolor red
    ''' </summary>
    ''' <param name="r"></param>
    ''' <param name="c"></param>
    ''' <remarks></remarks>
    Private Sub checkDedAmtValidation(ByVal r As Double, ByVal c As Double)
        On Error Resume Next
        ' The amount is flagged when it exceeds the amount paid (column 5 + NewSectionColno). Any
        ' error skips the check and leaves the cell unflagged.
        If (DBNullTodouble(sheet.Cells(r, c).Value) > DBNullTodouble(sheet.Cells(r, 5 + NewSectionColno).Value)) Then
            sheet.Cells(r, c).FillColor = Color.Red
        End If
    End Sub

    Private Sub checkDedAmtPaymentValidation(ByVal r As Double, ByVal c As Double)
        On Error Resume Next
        ' And evaluates both sides, so both cells are always read. The cell is flagged only when
        ' column 12 is positive and this amount is zero.
        If ((DBNullTodouble(sheet.Cells(r, 12).Value) > 0) And DBNullTodouble(sheet.Cells(r, c).Value) = 0) Then
            sheet.Cells(r, c).FillColor = Color.Red
            ' r is zero-based, so r + 1 is the row number shown to the user.
            AddErrorInList("Deductee Detail", r + 1, sheet.Cells(r, c).DisplayText.ToString, "Invalid Gross Amount on which tax deducted", sheet.Cells(r, c).GetReferenceA1.ToString, "0")

        End If
    End Sub

    Private Function IsChallanNoAvailable(ByVal r As Double, ByVal c As Double) As Boolean
        Dim IsChallanAvailable As Boolean = False
        Dim ChallanSrNo As Integer = 0
        ' Val reads only the leading numeric part, and assigning the Double to an Integer rounds
        ' it, so "2.6" looks up serial 3.
        ChallanSrNo = Val(sheet.Cells(r, c).DisplayText)
        ' Serial numbers are matched against the dictionary values, not its keys.
        If ChallanNoList.ContainsValue(ChallanSrNo) Then
            IsChallanAvailable = True
        End If

        ' The string "0" is converted to a number for this comparison, so "0", "0.00" or an empty
        ' cell all count as zero. A row with zero in that column passes whether or not its challan
        ' exists.
        If (FormName = "24Q") Then
            ' For 24Q the column is 10, for 27EQ 16, for other forms 13, each shifted by
            ' NewSectionColno.
            If (Val(sheet.Cells(r, 10 + NewSectionColno).Value.ToString) = "0") Then
                Return True
            Else
                Return IsChallanAvailable
            End If
        ElseIf (FormName = "27EQ") Then
            If (Val(sheet.Cells(r, 16 + NewSectionColno).Value.ToString) = "0") Then
                Return True
            Else
                Return IsChallanAvailable
            End If
        Else
            If (Val(sheet.Cells(r, 13 + NewSectionColno).Value.ToString) = "0") Then
                Return True
            Else
                Return IsChallanAvailable
            End If
        End If

    End Function

    Private Function ImportDeducteeChallanNoAvailable(ByVal ChallaSrNo As Double, ByVal r As Double) As Boolean
        Dim IsChallanAvailable As Boolean = False

        If ChallanNoList.ContainsValue(ChallaSrNo) Then
            IsChallanAvailable = True
        End If

        ' Unlike IsChallanNoAvailable, these column indexes carry no NewSectionColno offset.
        If (FormName = "24Q") Then
            If (Val(sheet.Cells(r, 10).Value.ToString) = "0") Then
                Return True
            Else
                Return IsChallanAvailable
            End If
        ElseIf (FormName = "27EQ") Then
            If (Val(sheet.Cells(r, 16).Value.ToString) = "0") Then
                Return True
            Else
                Return IsChallanAvailable
            End If
        Else
            If (Val(sheet.Cells(r, 13).Value.ToString) = "0") Then
                Return True
            Else
                Return IsChallanAvailable
            End If
        End If

    End Function

    Private Sub FileMergingToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileMergingToolStripMenuItem.Click
        obj_FrmFileMerger = New FrmFileMerger
        obj_FrmFileMerger.ShowDialog()
    End Sub

    Private Function GetChallanSrNo(ByVal BankChallanNo As Double) As String
        Dim ChallanSrNo As String = ""
        Try
            ' Form 24Q keeps the bank challan number in column 12, other forms in column 13. Rows
            ' before index 2 are never searched.
            sheetChallan = workbook.Worksheets("Challan Details")
            Dim lastrow As Integer = sheetChallan.GetDataRange.BottomRowIndex + 1
            If FormName = "24Q" Then
                For r As Integer = 2 To lastrow
                    ' An empty cell reads as 0 through Val, so a lookup for 0 can match a blank
                    ' row.
                    If Val(sheetChallan.Cells(r, 12).Value.ToString) = BankChallanNo Then
                        ChallanSrNo = sheetChallan.Cells(r, 0).Value.ToString
                        Exit For
                    End If
                Next
            Else
                For r As Integer = 2 To lastrow
                    If Val(sheetChallan.Cells(r, 13).Value.ToString) = BankChallanNo Then
                        ChallanSrNo = sheetChallan.Cells(r, 0).Value.ToString
                        Exit For
                    End If
                Next
            End If

            ' Returns "" when no row matches. After an exception the function returns Nothing
            ' instead.
            Return ChallanSrNo
        Catch ex As Exception

        End Try
    End Function


    Private Sub BkgdworkerBlockCd_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BkgdworkerBlockCd.DoWork
        Try
            ' IsCDBlock is only ever set to True here, never reset. A failed service call leaves
            ' it unchanged.
            If BlockPiracyByService(GetCDKey) = True Then
                IsCDBlock = True
            End If

        Catch ex As Exception
        End Try
    End Sub

    'This function is used to get daposite date from challan sheet
    Private Function ChallanDepositdate(ByVal r As Double, ByVal c As Double) As String
        Dim Tmpdate As String = ""
        ' This replaces the shared workbook and sheetChallan fields as a side effect.
        workbook = SpreadsheetControl1.Document
        sheetChallan = workbook.Worksheets("Challan Details")
        ' The search stops at BottomRowIndex, so the last data row is included. The date is read
        ' from column 10 of the row whose column 0 serial matches.
        Dim lastrow As Integer = sheetChallan.GetDataRange.BottomRowIndex
        For I As Integer = 2 To lastrow
            If Val(sheet.Cells(r, c).Value.ToString) = Val(sheetChallan.Cells(I, 0).Value.ToString) Then
                Tmpdate = sheetChallan.Cells(I, 10).Value.ToString
                Exit For
            End If
        Next
        Return Tmpdate
    End Function

    Private Sub AddErrorInList(ByVal Sheetname As String, ByVal RowNo As Integer, ByVal SerialSection As String, ByVal Errorname As String, ByVal CellRange As String, ByVal SubItemIndexOrControl As String)

        ' The first column is a one-based running number taken from the current item count.
        Dim itemcnt As Integer = LVErrorList.Items.Count + 1
        Dim Item As ListViewItem = LVErrorList.Items.Add(itemcnt.ToString)
        Item.SubItems.Add(Sheetname)
        Item.SubItems.Add(RowNo.ToString)
        Item.SubItems.Add(SerialSection)
        Item.SubItems.Add(Errorname)
        Item.SubItems.Add(CellRange)
        Item.SubItems.Add(SubItemIndexOrControl)
    End Sub

End Class
