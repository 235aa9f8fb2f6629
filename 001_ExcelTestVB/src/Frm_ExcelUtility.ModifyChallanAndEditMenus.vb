' Puts the active row of the "Challan Details" sheet into modify mode and routes the Edit menu's
' Add, Modify, Delete and Mark commands to the handler for the active sheet. The modify handler
' reads the form type from FormName, the row's status letter from column AV and the year from
' AccYear. It writes a "Modify" marker, unlocks and colours the editable cells yellow, and leaves
' the sheet protected. The router handlers choose a target by the active worksheet's name and then
' set a shared flag. The workbook and sheetChallan fields are shared with the other handlers of
' this form.
Imports DevExpress.Office
Imports DevExpress.Office.Utils
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraSpreadsheet.API.Native

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles only rows whose status cell reads "U" or "M". Any other status, or a FormName other
    ''' than 24Q, 26Q, 27Q or 27EQ, leaves the sheet unchanged and shows no message.
    ''' </summary>
    Private Sub ModifyChallanMenuItem1_Click(sender As Object, e As EventArgs) Handles ModifyChallanMenuItem1.Click
        Try
            Dim currentRowIndex As Integer
            Dim rowIndex As Integer
            Dim RangeString As String
            Dim ChallanStatus As String
            Dim ChallanStatus26Q As String
            Dim ChallanStatus27Q As String
            Dim ChallanStatus27EQ As String
            Dim cellB26Q As String = Nothing
            Dim cellB27Q As String = Nothing
            Dim cellB27EQ As String = Nothing

            ' Both fields are reloaded from the control on each call, so the later edits go to the
            ' document currently shown rather than to one cached earlier.
            workbook = SpreadsheetControl1.Document
            sheetChallan = workbook.Worksheets("Challan Details")

            ' ActiveCell.RowIndex is zero-based, while A1-style range strings need one-based rows.
            ' For example, an active cell on row index 4 gives rowIndex 5 and the range "A5:X5"
            ' for 24Q.
            currentRowIndex = SpreadsheetControl1.ActiveCell.RowIndex
            rowIndex = currentRowIndex + 1

            RangeString = ""
            ' The width of the editable block depends on the form: 24Q uses A:X, 26Q and 27Q use
            ' A:Y, and 27EQ uses A:Z. The "M" branches narrow it further.
            If FormName = "24Q" Then

                RangeString = "A" & rowIndex & ":X" & rowIndex

                ' Column index 47 is zero-based, so this reads column AV. DisplayText compares the
                ' text as it is shown, so a status stored with different formatting or spacing
                ' matches neither "U" nor "M".
                ChallanStatus = sheetChallan.Cells(currentRowIndex, 47).DisplayText
                If ChallanStatus = "U" Then

                    ' BeginUpdate and EndUpdate wrap the marker, lock and fill changes so that the
                    ' control redraws once for the whole batch.
                    workbook.BeginUpdate()
                    ' Both branches end by calling Protect. The sheet is therefore protected
                    ' afterwards whether or not it was protected before, with only the unlocked
                    ' cells still open to editing.
                    If sheetChallan.IsProtected Then
                        sheetChallan.Unprotect("456webtel123")
                        ' The marker goes in AD (index 29), the same column the Add command uses
                        ' for its type-of-change marker.
                        sheetChallan.Cells(currentRowIndex, 29).SetValue("Modify")
                        ' Clearing Locked only matters once protection is switched back on:
                        ' unlocked cells stay editable on a protected sheet, while all other cells
                        ' do not.
                        sheetChallan.Range(RangeString).Protection.Locked = False
                        sheetChallan.Range(RangeString).FillColor = Color.Yellow
                        sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                    Else
                        sheetChallan.Cells(currentRowIndex, 29).SetValue("Modify")
                        sheetChallan.Range(RangeString).Protection.Locked = False
                        sheetChallan.Range(RangeString).FillColor = Color.Yellow
                        sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                    End If
                    workbook.EndUpdate()

                ElseIf ChallanStatus = "M" Then

                    ' Val reads the leading number of AccYear. Text with no leading digits gives 0
                    ' and so takes the earlier-year path.
                    If (Val(AccYear) >= 2026) Then
                        ' From 2026 on, two columns open (for example "U5:V5" for row 5). Before
                        ' 2026 only column U opens ("U5:U5").
                        RangeString = "U" & rowIndex & ":V" & rowIndex
                    Else
                        RangeString = "U" & rowIndex & ":U" & rowIndex
                    End If

                    workbook.BeginUpdate()
                    If sheetChallan.IsProtected Then
                        sheetChallan.Unprotect("456webtel123")
                        sheetChallan.Cells(currentRowIndex, 29).SetValue("Modify")
                        sheetChallan.Range(RangeString).Protection.Locked = False
                        sheetChallan.Range(RangeString).FillColor = Color.Yellow
                        sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                    Else
                        sheetChallan.Cells(currentRowIndex, 29).SetValue("Modify")
                        sheetChallan.Range(RangeString).Protection.Locked = False
                        sheetChallan.Range(RangeString).FillColor = Color.Yellow
                        sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                    End If
                    workbook.EndUpdate()
                    ' The message is shown only after a matched row has been unlocked, to explain
                    ' why just the narrow range turned yellow.
                    MsgBox("For Matched/Provisionally Booked Challan modify is allowed only for Section code,Interest and others (Interest and others Amount auto fill columns).")

                End If

            ElseIf FormName = "26Q" Then
                ' 26Q widens the unmatched-row range to column Y. The status is still read from AV
                ' and the marker still goes to AD.
                RangeString = "A" & rowIndex & ":Y" & rowIndex

                ChallanStatus26Q = sheetChallan.Cells(currentRowIndex, 47).DisplayText
                If ChallanStatus26Q = "U" Then

                    workbook.BeginUpdate()
                    If sheetChallan.IsProtected Then
                        sheetChallan.Unprotect("456webtel123")
                        sheetChallan.Cells(currentRowIndex, 29).SetValue("Modify")
                        sheetChallan.Range(RangeString).Protection.Locked = False
                        sheetChallan.Range(RangeString).FillColor = Color.Yellow
                        sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                    Else
                        sheetChallan.Cells(currentRowIndex, 29).SetValue("Modify")
                        sheetChallan.Range(RangeString).Protection.Locked = False
                        sheetChallan.Range(RangeString).FillColor = Color.Yellow
                        sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                    End If
                    workbook.EndUpdate()

                ElseIf ChallanStatus26Q = "M" Then
                    ' For a matched 26Q row, columns V:W open from 2026 on. Before 2026, column V
                    ' and column B open.
                    If (Val(AccYear) >= 2026) Then
                        RangeString = "V" & rowIndex & ":W" & rowIndex
                    Else
                        RangeString = "V" & rowIndex & ":V" & rowIndex
                        ' cellB26Q is set only on the pre-2026 path and stays Nothing otherwise.
                        ' The later uses sit behind the same Val(AccYear) < 2026 test, so the two
                        ' conditions must be kept in step.
                        cellB26Q = "B" & rowIndex & ":B" & rowIndex
                    End If
                    workbook.BeginUpdate()
                    If sheetChallan.IsProtected Then
                        sheetChallan.Unprotect("456webtel123")
                        sheetChallan.Cells(currentRowIndex, 29).SetValue("Modify")
                        sheetChallan.Range(RangeString).Protection.Locked = False
                        sheetChallan.Range(RangeString).FillColor = Color.Yellow
                        ' This repeats the year test from above, so column B is unlocked only when
                        ' cellB26Q was built.
                        If Val(AccYear) < 2026 Then
                            sheetChallan.Range(cellB26Q).Protection.Locked = False
                            sheetChallan.Range(cellB26Q).FillColor = Color.Yellow
                        End If
                        sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                    Else

                        sheetChallan.Cells(currentRowIndex, 29).SetValue("Modify")
                        If Val(AccYear) < 2026 Then
                            sheetChallan.Range(cellB26Q).Protection.Locked = False
                            sheetChallan.Range(cellB26Q).FillColor = Color.Yellow
                        End If
                        sheetChallan.Range(RangeString).Protection.Locked = False
                        sheetChallan.Range(RangeString).FillColor = Color.Yellow
                        sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                    End If
                    workbook.EndUpdate()
                    MsgBox("For Matched/Provisionally Booked Challan modify is allowed only for Section code,Interest and others (Interest and others Amount auto fill columns).")

                End If

            ElseIf FormName = "27Q" Then

                ' 27Q follows the 26Q layout: A:Y for unmatched rows and V or V:W for matched
                ' ones.
                RangeString = "A" & rowIndex & ":Y" & rowIndex

                ChallanStatus27Q = sheetChallan.Cells(currentRowIndex, 47).DisplayText
                If ChallanStatus27Q = "U" Then

                    workbook.BeginUpdate()
                    If sheetChallan.IsProtected Then
                        sheetChallan.Unprotect("456webtel123")
                        sheetChallan.Cells(currentRowIndex, 29).SetValue("Modify")
                        sheetChallan.Range(RangeString).Protection.Locked = False
                        sheetChallan.Range(RangeString).FillColor = Color.Yellow
                        sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                    Else
                        sheetChallan.Cells(currentRowIndex, 29).SetValue("Modify")
                        sheetChallan.Range(RangeString).Protection.Locked = False
                        sheetChallan.Range(RangeString).FillColor = Color.Yellow
                        sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                    End If
                    workbook.EndUpdate()

                ElseIf ChallanStatus27Q = "M" Then
                    If (Val(AccYear) >= 2026) Then
                        RangeString = "V" & rowIndex & ":W" & rowIndex
                    Else
                        RangeString = "V" & rowIndex & ":V" & rowIndex
                        ' As with 26Q, the B-column range exists only before 2026, and the
                        ' branches below unlock it only on that same year path.
                        cellB27Q = "B" & rowIndex & ":B" & rowIndex
                    End If

                    workbook.BeginUpdate()
                    If sheetChallan.IsProtected Then
                        sheetChallan.Unprotect("456webtel123")
                        sheetChallan.Cells(currentRowIndex, 29).SetValue("Modify")
                        ' From 2026 on only V:W opens. Before 2026, column B and column V open.
                        ' The two inner branches touch different cells but end the same way, with
                        ' the sheet protected.
                        If Val(AccYear) >= 2026 Then
                            sheetChallan.Range(RangeString).Protection.Locked = False
                            sheetChallan.Range(RangeString).FillColor = Color.Yellow
                        Else
                            sheetChallan.Range(cellB27Q).Protection.Locked = False
                            sheetChallan.Range(cellB27Q).FillColor = Color.Yellow
                            sheetChallan.Range(RangeString).Protection.Locked = False
                            sheetChallan.Range(RangeString).FillColor = Color.Yellow
                        End If
                        sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                    Else
                        sheetChallan.Cells(currentRowIndex, 29).SetValue("Modify")
                        If Val(AccYear) >= 2026 Then
                            sheetChallan.Range(RangeString).Protection.Locked = False
                            sheetChallan.Range(RangeString).FillColor = Color.Yellow
                        Else
                            sheetChallan.Range(cellB27Q).Protection.Locked = False
                            sheetChallan.Range(cellB27Q).FillColor = Color.Yellow
                            sheetChallan.Range(RangeString).Protection.Locked = False
                            sheetChallan.Range(RangeString).FillColor = Color.Yellow
                        End If
                        sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                    End If
                    workbook.EndUpdate()

                    MsgBox("For Matched/Provisionally Booked Challan modify is allowed only for Section code,Interest and others (Interest and others Amount auto fill columns).")

                End If

            ElseIf FormName = "27EQ" Then

                ' 27EQ is the widest layout, A:Z, and it keeps its marker one column further right
                ' than the other forms.
                RangeString = "A" & rowIndex & ":Z" & rowIndex

                ChallanStatus27EQ = sheetChallan.Cells(currentRowIndex, 47).DisplayText
                If ChallanStatus27EQ = "U" Then

                    workbook.BeginUpdate()
                    If sheetChallan.IsProtected Then
                        sheetChallan.Unprotect("456webtel123")
                        ' For 27EQ the marker goes in AE (index 30). The delete handler reads the
                        ' same column.
                        sheetChallan.Cells(currentRowIndex, 30).SetValue("Modify")
                        sheetChallan.Range(RangeString).Protection.Locked = False
                        sheetChallan.Range(RangeString).FillColor = Color.Yellow
                        sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                    Else
                        sheetChallan.Cells(currentRowIndex, 30).SetValue("Modify")
                        sheetChallan.Range(RangeString).Protection.Locked = False
                        sheetChallan.Range(RangeString).FillColor = Color.Yellow
                        sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                    End If
                    workbook.EndUpdate()

                ElseIf ChallanStatus27EQ = "M" Then
                    ' Matched 27EQ rows use the same V and V:W rule as 26Q and 27Q, plus column B
                    ' before 2026.
                    If (Val(AccYear) >= 2026) Then
                        RangeString = "V" & rowIndex & ":W" & rowIndex
                    Else
                        RangeString = "V" & rowIndex & ":V" & rowIndex
                        cellB27EQ = "B" & rowIndex & ":B" & rowIndex
                    End If

                    workbook.BeginUpdate()
                    If sheetChallan.IsProtected Then
                        sheetChallan.Unprotect("456webtel123")
                        sheetChallan.Cells(currentRowIndex, 30).SetValue("Modify")
                        ' This is guarded by the same year test that built cellB27EQ, so a Nothing
                        ' range is never passed to Range.
                        If Val(AccYear) < 2026 Then
                            sheetChallan.Range(cellB27EQ).Protection.Locked = False
                            sheetChallan.Range(cellB27EQ).FillColor = Color.Yellow
                        End If
                        sheetChallan.Range(RangeString).Protection.Locked = False
                        sheetChallan.Range(RangeString).FillColor = Color.Yellow
                        sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                    Else
                        sheetChallan.Cells(currentRowIndex, 30).SetValue("Modify")
                        If Val(AccYear) < 2026 Then
                            sheetChallan.Range(cellB27EQ).Protection.Locked = False
                            sheetChallan.Range(cellB27EQ).FillColor = Color.Yellow
                        End If
                        sheetChallan.Range(RangeString).Protection.Locked = False
                        sheetChallan.Range(RangeString).FillColor = Color.Yellow
                        sheetChallan.Protect("456webtel123", WorksheetProtectionPermissions.Default)
                    End If
                    workbook.EndUpdate()

                    MsgBox("For Matched/Provisionally Booked Challan modify is allowed only for Section code,Interest and others (Interest and others Amount auto fill columns).")

                End If

            End If

        Catch ex As Exception
            ' Any exception, such as a failure in Range or Protect, ends here as a message box.
            ' The exception is not rethrown, so routing callers go on to set their flags.
            MsgBox(ex.Message.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Removes the active challan row when it was added here (type of change "Add", written by
    ''' AddChallanMenuItem1_Click); an existing challan is refused with a message.
    ''' </summary>
    Private Sub DeleteAddedChallanMenuItem1_Click(sender As Object, e As EventArgs) Handles DeleteAddedChallanMenuItem1.Click
        ' The document and sheet are reloaded here as well, so a delete reached through the Edit
        ' menu acts on the current document.
        workbook = SpreadsheetControl1.Document
        sheetChallan = workbook.Worksheets("Challan Details")
        ' As in AddChallanMenuItem1_Click, 27EQ keeps the marker in AE (30), the other forms in AD (29).
        Dim TypeColno As Integer = If(FormName = "27EQ", 30, 29)
        DeleteAddedRow(sheetChallan, SpreadsheetControl1.ActiveCell.RowIndex, TypeColno, "You can't delete existing Challan Details")
    End Sub

    ''' <summary>
    ''' The workbook is reloaded before the sheet name is checked. On any sheet not listed, nothing
    ''' is called and AddEditMenu stays unchanged.
    ''' </summary>
    Private Sub AddEditMenuItem_Click(sender As Object, e As EventArgs) Handles AddEditMenuItem.Click
        workbook = SpreadsheetControl1.Document

        If workbook.Worksheets.ActiveWorksheet.Name = "Challan Details" Then
            AddChallanMenuItem1_Click(sender, e)
            ' The flag is set after the add handler returns, whatever that handler did.
            AddEditMenu = True
        ElseIf workbook.Worksheets.ActiveWorksheet.Name = "SalaryDetailsNew" Then
            AddMenuItem1_Click(sender, e)
            ' The flag tells Frm_ExcelUtility_KeyUp that this F2 has already been handled.
            AddEditMenu = True
        ElseIf workbook.Worksheets.ActiveWorksheet.Name = "New Deductee Details" Or workbook.Worksheets.ActiveWorksheet.Name = "Deductee Details" Or workbook.Worksheets.ActiveWorksheet.Name = "Collectee Details" Or workbook.Worksheets.ActiveWorksheet.Name = "New Collectee Details" Then
            AddDeducteeMenu_Click(sender, e)
            AddEditMenu = True
        End If

    End Sub

    ''' <summary>
    ''' Unlike the Add router, this reads the shared workbook field without reloading it from the
    ''' control, so that field must already have been assigned.
    ''' </summary>
    Private Sub ModifyEditMenuItem_Click(sender As Object, e As EventArgs) Handles ModifyEditMenuItem.Click
        If workbook.Worksheets.ActiveWorksheet.Name = "Challan Details" Then
            ' ModifyEditMenu is set even when the handler only showed an error message, because
            ' that handler catches its own exceptions.
            ModifyChallanMenuItem1_Click(sender, e)
            ModifyEditMenu = True
        ElseIf workbook.Worksheets.ActiveWorksheet.Name = "SalaryDetailsNew" Then
            ModifyAddedrecord_Click(sender, e)
            ' The salary sheet is routed to a separate modify handler and still sets the same
            ' flag.
            ModifyEditMenu = True
        ElseIf workbook.Worksheets.ActiveWorksheet.Name = "New Deductee Details" Or workbook.Worksheets.ActiveWorksheet.Name = "Deductee Details" Or workbook.Worksheets.ActiveWorksheet.Name = "Collectee Details" Or workbook.Worksheets.ActiveWorksheet.Name = "New Collectee Details" Then
            ModifyDeducteeMenuItem1_Click(sender, e)
            ModifyEditMenu = True
        End If
    End Sub

    ''' <summary>
    ''' Routes the Delete command by the active sheet, for the same sheets as Add and Modify.
    ''' </summary>
    Private Sub DeleteEditMenuItem_Click(sender As Object, e As EventArgs) Handles DeleteEditMenuItem.Click
        ' DeleteAddedDeductee is the flag for all three sheet groups, including the challan and
        ' salary sheets, not only the deductee sheets.
        If workbook.Worksheets.ActiveWorksheet.Name = "Challan Details" Then
            DeleteAddedChallanMenuItem1_Click(sender, e)
            ' The flag is set whether or not the row was actually deleted.
            DeleteAddedDeductee = True
        ElseIf workbook.Worksheets.ActiveWorksheet.Name = "SalaryDetailsNew" Then
            DeleteMenuItem1_Click(sender, e)
            DeleteAddedDeductee = True
        ElseIf workbook.Worksheets.ActiveWorksheet.Name = "Deductee Details" Or workbook.Worksheets.ActiveWorksheet.Name = "Collectee Details" Or workbook.Worksheets.ActiveWorksheet.Name = "New Deductee Details" Or workbook.Worksheets.ActiveWorksheet.Name = "New Collectee Details" Then
            DeleteAddedDeducteeMenuItem1_Click(sender, e)
            DeleteAddedDeductee = True
        End If
    End Sub

    ''' <summary>
    ''' Routes the mark or delete-add command for the salary and deductee/collectee sheets, then
    ''' sets MarkDeducteeAndDeleteaddSalary.
    ''' </summary>
    Private Sub MarkDeducteeAndDeleteaddSalaryMenuItem_Click(sender As Object, e As EventArgs) Handles MarkDeducteeAndDeleteaddSalaryMenuItem.Click

        ' On the challan sheet nothing is called and the flag is not set, so this command has no
        ' effect there.
        If workbook.Worksheets.ActiveWorksheet.Name = "Challan Details" Then


        ElseIf workbook.Worksheets.ActiveWorksheet.Name = "SalaryDetailsNew" Then

            DeleteAdd_MenuItem1_Click(sender, e)
            MarkDeducteeAndDeleteaddSalary = True

        ElseIf workbook.Worksheets.ActiveWorksheet.Name = "Deductee Details" Or workbook.Worksheets.ActiveWorksheet.Name = "New Deductee Details" Or workbook.Worksheets.ActiveWorksheet.Name = "Collectee Details" Or workbook.Worksheets.ActiveWorksheet.Name = "New Collectee Details" Then

            ' All four deductee and collectee sheet names share one handler.
            MarkDeducteeAmtasZeroMenuItem1_Click(sender, e)
            MarkDeducteeAndDeleteaddSalary = True

        End If

    End Sub


End Class
