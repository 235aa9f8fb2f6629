' Appends a new editable challan row to the "Challan Details" sheet of the spreadsheet shown in
' SpreadsheetControl1, numbering it from the last row and flagging it "Add" in a marker column.
' The click handler uses the form-level FormName to choose the row's width, the marker column and
' the deductor-sheet cell that holds the year. Rows are added only when the deductor category is
' "A" or "S" and that year is 2012 or earlier; otherwise a message is shown. The workbook,
' sheetChallan and sheetDeductor fields are shared with the rest of the partial class, and
' sheetDeductor must already be set before this runs.
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet
Imports Newtonsoft.Json
Imports DevExpress.XtraSpreadsheet.Utils
Imports ExtExpress


Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

#Region "Change Dec 2016"

    ''' <summary>
    ''' Each return type repeats the same steps: check the category and year, unprotect if needed,
    ''' write the serial number and the "Add" marker, unlock and tint the new row, then protect the
    ''' sheet again. The sheet therefore ends protected whether or not it was protected before.
    ''' </summary>
    Private Sub AddChallanMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddChallanMenuItem1.Click
        workbook = SpreadsheetControl1.Document
        sheetChallan = workbook.Worksheets("Challan Details")
        ' GetDataRange gives the used block, so the new row goes directly below the last used row.
        Dim rangevirtual As Range = sheetChallan.GetDataRange()
        ' Zero-based index of the new row; for example, a bottom row index of 9 gives 10.
        Dim intRowBottomRange As Integer = rangevirtual.BottomRowIndex + 1
        ' Converted to the one-based A1 row number, so index 10 becomes "11" and the range below
        ' reads "A11:X11" for 24Q.
        Dim strRowBottomRange As String = intRowBottomRange + 1
        ' Val returns 0 for non-numeric text, so a header-only sheet gives serial 1; a last serial
        ' of 7 gives 8.
        Dim SrNo As Double = Val(sheetChallan.Cells(rangevirtual.BottomRowIndex, 0).DisplayText) + 1
        ' Category code on the deductor sheet, compared below with "A" and "S".
        Dim strForm As String = sheetDeductor.Cells(15, 1).DisplayText
        Dim strRowRange As String

        If FormName = "24Q" Then
            strRowRange = "A" + strRowBottomRange + ":" + "X" + strRowBottomRange
            ' For 24Q the year comes from a row one lower than for the other forms. Substring
            ' throws when the text has fewer than four characters, so this cell must not be empty.
            Dim AssYear As String = sheetDeductor.Cells(30, 1).DisplayText.ToString.Substring(0, 4)
            ' Val reads the leading year: "2012-13" gives 2012 and passes, while "2013-14" gives
            ' 2013 and is refused.
            If (strForm = "A" Or strForm = "S") And Val(AssYear) <= 2012 Then
                ' Batches the edits so the control repaints once at EndUpdate.
                workbook.BeginUpdate()
                If sheetChallan.IsProtected Then
                    sheetChallan.Unprotect("456webtel123")

                    ' Marker column index 29 (AD) lies past the unlocked range, so it stays locked
                    ' for the user.
                    sheetChallan.Cells(intRowBottomRange, 29).SetValue("Add")
                    sheetChallan.Cells(intRowBottomRange, 0).SetValue(SrNo)
                    ' Unlocking only A to X of the new row lets the user type there after
                    ' protection is restored.
                    sheetChallan.Range(strRowRange).Protection.Locked = False
                    sheetChallan.Range(strRowRange).FillColor = Color.LightGreen
                    sheetChallan.Protect("456webtel123", DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)
                Else
                    ' In this unprotected path, "Add" is also written to a fixed cell near the top
                    ' of the sheet.
                    sheetChallan.Cells(3, 30).SetValue("Add")
                    sheetChallan.Cells(intRowBottomRange, 0).SetValue(SrNo)
                    sheetChallan.Cells(intRowBottomRange, 29).SetValue("Add")
                    sheetChallan.Range(strRowRange).Protection.Locked = False
                    sheetChallan.Range(strRowRange).FillColor = Color.LightGreen
                    sheetChallan.Protect("456webtel123", DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)
                End If
                workbook.EndUpdate()
            Else
                ' Shown when the category is neither "A" nor "S" or the year is after 2012; the
                ' sheet is left unchanged.
                MsgBox("Addition of challan is only available for Central and State Government upto FY. 2012-13.")
            End If
        ElseIf FormName = "26Q" Then
            ' 26Q, 27Q and 27EQ all take their year from the same deductor row; 26Q unlocks
            ' through column Y.
            strRowRange = "A" + strRowBottomRange + ":" + "Y" + strRowBottomRange
            Dim AssYear As String = sheetDeductor.Cells(29, 1).DisplayText.ToString.Substring(0, 4)
            If (strForm = "A" Or strForm = "S") And Val(AssYear) <= 2012 Then
                workbook.BeginUpdate()
                If sheetChallan.IsProtected Then
                    sheetChallan.Unprotect("456webtel123")
                    sheetChallan.Cells(intRowBottomRange, 0).SetValue(SrNo)
                    sheetChallan.Cells(intRowBottomRange, 29).SetValue("Add")
                    sheetChallan.Range(strRowRange).Protection.Locked = False
                    sheetChallan.Range(strRowRange).FillColor = Color.LightGreen
                    sheetChallan.Protect("456webtel123", DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)
                Else
                    sheetChallan.Cells(intRowBottomRange, 0).SetValue(SrNo)
                    sheetChallan.Cells(intRowBottomRange, 29).SetValue("Add")
                    sheetChallan.Range(strRowRange).Protection.Locked = False
                    sheetChallan.Range(strRowRange).FillColor = Color.LightGreen
                    sheetChallan.Protect("456webtel123", DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)
                End If
                workbook.EndUpdate()
            Else
                MsgBox("Addition of challan is only available for Central and State Government upto FY. 2012-13.")
            End If
        ElseIf FormName = "27Q" Then
            ' 27Q follows the 26Q steps exactly, with the same width and the same marker column.
            strRowRange = "A" + strRowBottomRange + ":" + "Y" + strRowBottomRange
            Dim AssYear As String = sheetDeductor.Cells(29, 1).DisplayText.ToString.Substring(0, 4)
            If (strForm = "A" Or strForm = "S") And Val(AssYear) <= 2012 Then
                workbook.BeginUpdate()
                If sheetChallan.IsProtected Then
                    sheetChallan.Unprotect("456webtel123")
                    sheetChallan.Cells(intRowBottomRange, 0).SetValue(SrNo)
                    sheetChallan.Cells(intRowBottomRange, 29).SetValue("Add")
                    sheetChallan.Range(strRowRange).Protection.Locked = False
                    sheetChallan.Range(strRowRange).FillColor = Color.LightGreen
                    sheetChallan.Protect("456webtel123", DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)
                Else
                    sheetChallan.Cells(intRowBottomRange, 0).SetValue(SrNo)
                    sheetChallan.Cells(intRowBottomRange, 29).SetValue("Add")
                    sheetChallan.Range(strRowRange).Protection.Locked = False
                    sheetChallan.Range(strRowRange).FillColor = Color.LightGreen
                    sheetChallan.Protect("456webtel123", DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)
                End If
                workbook.EndUpdate()
            Else
                MsgBox("Addition of challan is only available for Central and State Government upto FY. 2012-13.")
            End If
        ElseIf FormName = "27EQ" Then
            ' 27EQ unlocks one column wider, through Z.
            strRowRange = "A" + strRowBottomRange + ":" + "Z" + strRowBottomRange
            Dim AssYear As String = sheetDeductor.Cells(29, 1).DisplayText.ToString.Substring(0, 4)
            If (strForm = "A" Or strForm = "S") And Val(AssYear) <= 2012 Then
                workbook.BeginUpdate()
                If sheetChallan.IsProtected Then
                    sheetChallan.Unprotect("456webtel123")
                    sheetChallan.Cells(intRowBottomRange, 0).SetValue(SrNo)
                    ' 27EQ puts the marker in column index 30 (AE) rather than 29.
                    sheetChallan.Cells(intRowBottomRange, 30).SetValue("Add")
                    sheetChallan.Range(strRowRange).Protection.Locked = False
                    sheetChallan.Range(strRowRange).FillColor = Color.LightGreen
                    sheetChallan.Protect("456webtel123", DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)
                Else
                    sheetChallan.Cells(intRowBottomRange, 0).SetValue(SrNo)
                    sheetChallan.Cells(intRowBottomRange, 30).SetValue("Add")
                    sheetChallan.Range(strRowRange).Protection.Locked = False
                    sheetChallan.Range(strRowRange).FillColor = Color.LightGreen
                    sheetChallan.Protect("456webtel123", DevExpress.Spreadsheet.WorksheetProtectionPermissions.Default)
                End If
                workbook.EndUpdate()
            Else
                MsgBox("Addition of challan is only available for Central and State Government upto FY. 2012-13.")
            End If
        End If

    End Sub

#End Region
End Class
