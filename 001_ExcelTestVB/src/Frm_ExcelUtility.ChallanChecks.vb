' Checks and fills cells on the challan worksheet, with each routine taking a row and a column of
' sheetChallan. Bad cells are coloured red and reported through AddErrorInList with "Challan
' Details", row r + 1, the cell's text, a message and its A1 reference. The shared FormName value
' picks the rules: 24Q changes which columns make up the tax deposit total, and 26Q and 27Q each
' have their own list of allowed sections. Some routines also write back to the sheet, storing a
' computed total or a default section.
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Flags the cell only when its trimmed displayed text is longer than 7 characters, so blank or
    ''' shorter values pass without an error.
    ''' </summary>
    Private Sub checkBSRCode(ByVal r As Double, ByVal c As Double)
        If Len(Trim(sheetChallan.Cells(r, c).DisplayText.ToString)) > 7 Then
            sheetChallan.Cells(r, c).FillColor = Color.Red
            AddErrorInList("Challan Details", r + 1, sheetChallan.Cells(r, c).DisplayText.ToString, "Invalid BSRCode", sheetChallan.Cells(r, c).GetReferenceA1.ToString, "0")
        End If

    End Sub

    ''' <summary>
    ''' Writes the row's total into column c. Val turns non-numeric text into 0 and keeps only
    ''' leading digits, so "12abc" adds 12.
    ''' </summary>
    Private Sub checkTaxDeposit(ByVal r As Double, ByVal c As Double)
        If FormName = "24Q" Then
            ' For 24Q, columns 1 to 6 are added and stored as a number, e.g. 100, 0, 10, 5, 0 and
            ' 0 give 115.
            sheetChallan.Cells(r, c).SetValue(Val(sheetChallan.Cells(r, 1).DisplayText.ToString) + Val(sheetChallan.Cells(r, 2).DisplayText.ToString) + Val(sheetChallan.Cells(r, 3).DisplayText.ToString) + Val(sheetChallan.Cells(r, 4).DisplayText.ToString) + Val(sheetChallan.Cells(r, 5).DisplayText.ToString) + Val(sheetChallan.Cells(r, 6).DisplayText.ToString))
        Else
            ' For other forms, columns 2 to 7 are added instead, and the total is stored as text.
            sheetChallan.Cells(r, c).SetValue(CStr(Val(sheetChallan.Cells(r, 2).DisplayText.ToString) + Val(sheetChallan.Cells(r, 3).DisplayText.ToString) + Val(sheetChallan.Cells(r, 4).DisplayText.ToString) + Val(sheetChallan.Cells(r, 5).DisplayText.ToString) + Val(sheetChallan.Cells(r, 6).DisplayText.ToString) + Val(sheetChallan.Cells(r, 7).DisplayText.ToString)))
        End If
    End Sub

    Public Sub CheckAmountroundoff(ByVal r As Double, ByVal c As Double)
        ' A failing step is skipped, so the checks after it still run.
        On Error Resume Next
        ifValueIsZeroChallan(r, c)

        CurrentVal = Trim(sheetChallan.Cells(r, c).DisplayText.ToString)

        If Len(CurrentVal) > 0 Then
            If Not IsNumeric(CurrentVal) Then
                sheetChallan.Cells(r, c).FillColor = Color.Red
                AddErrorInList("Challan Details", r + 1, sheetChallan.Cells(r, c).DisplayText.ToString, "Invalid Amount of payment.", sheetChallan.Cells(r, c).GetReferenceA1.ToString, "0")

            End If

            ' An amount flagged above as non-numeric is still converted here, so CurrentVal keeps
            ' only its leading number, e.g. "1500.50 Rs" becomes 1500.5.
            CurrentVal = Val(CurrentVal)
            If Len(CurrentVal) = 0 Then
                CurrentVal = 0
            End If

        Else
            ' An empty amount is reported as invalid rather than treated as zero.
            sheetChallan.Cells(r, c).FillColor = Color.Red
            AddErrorInList("Challan Details", r + 1, sheetChallan.Cells(r, c).DisplayText.ToString, "Invalid Amount of payment.", sheetChallan.Cells(r, c).GetReferenceA1.ToString, "0")

        End If


    End Sub
    Private Sub CheckSection(ByVal r As Double, ByVal c As Double)
        Try
            ' UCase makes the comparisons case-insensitive. Any exception ends the check quietly,
            ' with no colour and no error entry.
            Dim Temp As String = UCase(Trim(sheetChallan.Cells(r, c).Value.ToString))


            If FormName = "26Q" Then
                ' For 26Q only the listed codes pass, and a blank section matches none of them, so
                ' it is flagged.
                If Not (Temp = "194I" Or Temp = "193" Or Temp = "194" Or Temp = "194A" Or Temp = "194B" Or Temp = "194BB" Or Temp = "194C" Or Temp = "194D" Or Temp = "194EE" Or Temp = "194F" Or Temp = "194G" Or Temp = "194H" Or Temp = "194J" Or Temp = "194K" Or Temp = "194IA" Or Temp = "194IB" Or Temp = "194LA" And Not Temp = "") Then
                    sheetChallan.Cells(r, c).FillColor = Color.Red
                    AddErrorInList("Challan Details", r + 1, sheetChallan.Cells(r, c).Value.ToString, "Invalid Section.", sheetChallan.Cells(r, c).GetReferenceA1.ToString, "0")
                End If
            ElseIf FormName = "27Q" Then
                If Not (Temp = "194LD" Or Temp = "195" Or Temp = "196A" Or Temp = "196B" Or Temp = "196C" Or Temp = "196D") Then
                    sheetChallan.Cells(r, c).FillColor = Color.Red
                    AddErrorInList("Challan Details", r + 1, sheetChallan.Cells(r, c).Value.ToString, "Invalid Section.", sheetChallan.Cells(r, c).GetReferenceA1.ToString, "0")
                End If
            Else
                ' For any other form only 206C is accepted, and a blank cell is filled with 206C
                ' instead of being reported.
                If Temp <> "206C" Then
                    If Temp = "" Then
                        sheetChallan.Cells(r, c).SetValue("206C")
                    Else
                        sheetChallan.Cells(r, c).FillColor = Color.Red
                        AddErrorInList("Challan Details", r + 1, sheetChallan.Cells(r, c).Value.ToString, "Invalid Section.", sheetChallan.Cells(r, c).GetReferenceA1.ToString, "0")
                    End If
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub
End Class
