' Switches the editable layout of the "Deductor Details" sheet, or the "Collector Details" sheet
' for form 27EQ, in the DevExpress spreadsheet control, based on the text in one header cell.
' ModifywithoutTANFreeLock picks a branch from MdlMain.FormName and runs only while the matching
' sheet is active. It then reads row index 1, column index 2 to choose between two cell layouts.
' Each layout follows the same order: unprotect the sheet, set the Locked flag and fill colour on
' fixed ranges, then protect it again. It shares state with the rest of the program through
' MdlMain.workbook and MdlMain.sheetDeductor, which it reassigns.
Imports DevExpress.Spreadsheet
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

#Region "Function"

    ''' <summary>
    ''' Lock-and-colour pass for the details sheet. When the header cell reads "Modify without TAN",
    ''' most of B2:B44 becomes editable and yellow, with B29:B32, B39 and B45 kept locked and grey.
    ''' Any other header text leaves only B16, C15 and B47:B52 editable and yellow, with the other
    ''' listed cells locked and white. The method returns nothing and does nothing when the form
    ''' name or the active sheet does not match.
    ''' </summary>
    Private Sub ModifywithoutTANFreeLock()
        ' Every exception raised in any branch is caught and dropped below, so the caller gets no
        ' signal when a step fails.
        Try
            '*** Deductor Details Sheet ***
            If MdlMain.FormName = "24Q" Then
                ' The active-sheet test reads MdlMain.workbook before the next line rebinds it, so
                ' the test applies to whatever workbook the shared field held on entry.
                If MdlMain.workbook.Worksheets.ActiveWorksheet.Name = "Deductor Details" Then
                    ' Rebinds the shared workbook field to the control's live document, so later
                    ' code using MdlMain.workbook works on what the user sees.
                    MdlMain.workbook = SpreadsheetControl1.Document
                    ' The sheet is looked up by name. A workbook without a "Deductor Details"
                    ' sheet lands in the empty Catch.
                    MdlMain.sheetDeductor = MdlMain.workbook.Worksheets("Deductor Details")
                    ' DisplayText is the formatted text shown in the cell, not its raw value. With
                    ' the library's zero-based indexing, (1, 2) is cell C2. Only an exact,
                    ' case-sensitive match picks this branch; blank or any other text falls to
                    ' Else.
                    If MdlMain.sheetDeductor.Cells(1, 2).DisplayText = "Modify without TAN" Then
                        ' BeginUpdate groups all the following edits so the control refreshes
                        ' once, at the matching EndUpdate, instead of after each change.
                        MdlMain.workbook.BeginUpdate()
                        ' Unprotect is called only when the sheet is protected. Either way, the
                        ' sheet ends this block protected again with the same password.
                        If MdlMain.sheetDeductor.IsProtected = True Then
                            MdlMain.sheetDeductor.Unprotect("SHEET_PASSWORD_PLACEHOLDER")
                        End If
                        ' B1 stays locked in both branches; only its fill colour (grey here, white
                        ' in Else) shows which mode is active.
                        MdlMain.sheetDeductor.Range("B1:B1").Protection.Locked = True
                        MdlMain.sheetDeductor.Range("B1:B1").FillColor = Color.Gray
                        ' Later edits override earlier ones. B16 is set unlocked and grey here,
                        ' but B2:B44 below covers it and turns it yellow, so B16 ends unlocked and
                        ' yellow.
                        MdlMain.sheetDeductor.Range("B16:B16").Protection.Locked = False
                        MdlMain.sheetDeductor.Range("B16:B16").FillColor = Color.Gray

                        ' C15 is unlocked and yellow in every branch, so it stays editable
                        ' whichever mode the header selects.
                        MdlMain.sheetDeductor.Range("C15:C15").Protection.Locked = False
                        MdlMain.sheetDeductor.Range("C15:C15").FillColor = Color.Yellow

                        ' Sets the whole block editable first; the lines after it carve out
                        ' exceptions. Moving this line below them would unlock B39, B29:B32 and
                        ' B45 again.
                        MdlMain.sheetDeductor.Range("B2:B44").Protection.Locked = False
                        MdlMain.sheetDeductor.Range("B2:B44").FillColor = Color.Yellow
                        ' B39 falls inside B2:B44, so this must come after the block edit to leave
                        ' B39 locked and grey.
                        MdlMain.sheetDeductor.Range("B39:B39").Protection.Locked = True
                        MdlMain.sheetDeductor.Range("B39:B39").FillColor = Color.Gray

                        ' B47:B52 lies outside B2:B44, so it is opened separately; it ends
                        ' unlocked and yellow in both modes.
                        MdlMain.sheetDeductor.Range("B47:B52").Protection.Locked = False
                        MdlMain.sheetDeductor.Range("B47:B52").FillColor = Color.Yellow


                        ' B29:B32 are inside the B2:B44 block opened above and are re-locked here.
                        ' B45 lies just past that block and is locked and greyed along with them.
                        MdlMain.sheetDeductor.Range("B29:B32").Protection.Locked = True
                        MdlMain.sheetDeductor.Range("B29:B32").FillColor = Color.Gray
                        MdlMain.sheetDeductor.Range("B45:B45").Protection.Locked = True
                        MdlMain.sheetDeductor.Range("B45:B45").FillColor = Color.Gray

                        ' Locked flags take effect only on a protected sheet, so re-protecting
                        ' here is what makes the new layout apply. Unlocked (yellow) cells remain
                        ' editable afterwards.
                        MdlMain.sheetDeductor.Protect("SHEET_PASSWORD_PLACEHOLDER", WorksheetProtectionPermissions.Objects Or WorksheetProtectionPermissions.Scenarios)
                        ' Must pair with BeginUpdate above for the batched edits to be shown.
                        MdlMain.workbook.EndUpdate()
                    Else
                        ' Reached for any header text other than "Modify without TAN", including
                        ' an empty cell. This layout resets the grey cells of the other mode back
                        ' to white.
                        MdlMain.workbook.BeginUpdate()
                        If MdlMain.sheetDeductor.IsProtected = True Then
                            MdlMain.sheetDeductor.Unprotect("SHEET_PASSWORD_PLACEHOLDER")
                        End If
                        ' B1 and B16 are first locked and whitened; B16 is reopened after the
                        ' B2:B44 block below.
                        MdlMain.sheetDeductor.Range("B1:B1").Protection.Locked = True
                        MdlMain.sheetDeductor.Range("B1:B1").FillColor = Color.White
                        MdlMain.sheetDeductor.Range("B16:B16").Protection.Locked = True
                        MdlMain.sheetDeductor.Range("B16:B16").FillColor = Color.White

                        MdlMain.sheetDeductor.Range("C15:C15").Protection.Locked = False
                        MdlMain.sheetDeductor.Range("C15:C15").FillColor = Color.Yellow

                        ' Locks the whole block white first. The next pair then reopens B16 as the
                        ' only editable, yellow cell in B2:B44.
                        MdlMain.sheetDeductor.Range("B2:B44").Protection.Locked = True
                        MdlMain.sheetDeductor.Range("B2:B44").FillColor = Color.White
                        ' Must follow the B2:B44 edit; placed before it, B16 would be re-locked
                        ' and whitened.
                        MdlMain.sheetDeductor.Range("B16:B16").Protection.Locked = False
                        MdlMain.sheetDeductor.Range("B16:B16").FillColor = Color.Yellow
                        MdlMain.sheetDeductor.Range("B39:B39").Protection.Locked = True
                        MdlMain.sheetDeductor.Range("B39:B39").FillColor = Color.White

                        ' B47:B52 is locked white here and then unlocked yellow a few lines later.
                        ' The later pair wins, so the range ends editable in this mode too.
                        MdlMain.sheetDeductor.Range("B47:B52").Protection.Locked = True
                        MdlMain.sheetDeductor.Range("B47:B52").FillColor = Color.White
                        MdlMain.sheetDeductor.Range("B29:B32").Protection.Locked = True
                        MdlMain.sheetDeductor.Range("B29:B32").FillColor = Color.White
                        MdlMain.sheetDeductor.Range("B45:B45").Protection.Locked = True
                        MdlMain.sheetDeductor.Range("B45:B45").FillColor = Color.White
                        MdlMain.sheetDeductor.Range("B47:B52").Protection.Locked = False
                        MdlMain.sheetDeductor.Range("B47:B52").FillColor = Color.Yellow

                        ' B54:B57 is set only in this mode; the "Modify without TAN" layout leaves
                        ' its current lock and colour unchanged.
                        MdlMain.sheetDeductor.Range("B54:B57").Protection.Locked = True
                        MdlMain.sheetDeductor.Range("B54:B57").FillColor = Color.White

                        ' Re-protection applies this layout's Locked flags with the same
                        ' permission flags as the other branch.
                        MdlMain.sheetDeductor.Protect("SHEET_PASSWORD_PLACEHOLDER", WorksheetProtectionPermissions.Objects Or WorksheetProtectionPermissions.Scenarios)
                        MdlMain.workbook.EndUpdate()
                    End If
                End If

            ElseIf MdlMain.FormName = "26Q" Then

                ' The 26Q branch repeats the 24Q steps on the same sheet and ranges. An edit to
                ' one form's layout has to be copied here to keep the forms in step.
                If MdlMain.workbook.Worksheets.ActiveWorksheet.Name = "Deductor Details" Then
                    MdlMain.workbook = SpreadsheetControl1.Document
                    MdlMain.sheetDeductor = MdlMain.workbook.Worksheets("Deductor Details")

                    ' Same header test as for 24Q: an exact "Modify without TAN" in C2 opens the
                    ' wide editable layout.
                    If MdlMain.sheetDeductor.Cells(1, 2).DisplayText = "Modify without TAN" Then
                        MdlMain.workbook.BeginUpdate()
                        If MdlMain.sheetDeductor.IsProtected = True Then
                            MdlMain.sheetDeductor.Unprotect("SHEET_PASSWORD_PLACEHOLDER")
                        End If
                        MdlMain.sheetDeductor.Range("B1:B1").Protection.Locked = True
                        MdlMain.sheetDeductor.Range("B1:B1").FillColor = Color.Gray
                        MdlMain.sheetDeductor.Range("B16:B16").Protection.Locked = False
                        MdlMain.sheetDeductor.Range("B16:B16").FillColor = Color.Gray

                        MdlMain.sheetDeductor.Range("C15:C15").Protection.Locked = False
                        MdlMain.sheetDeductor.Range("C15:C15").FillColor = Color.Yellow

                        ' As for 24Q, B2:B44 is opened here and then narrowed by the B39, B29:B32
                        ' and B45 locks that follow.
                        MdlMain.sheetDeductor.Range("B2:B44").Protection.Locked = False
                        MdlMain.sheetDeductor.Range("B2:B44").FillColor = Color.Yellow
                        MdlMain.sheetDeductor.Range("B39:B39").Protection.Locked = True
                        MdlMain.sheetDeductor.Range("B39:B39").FillColor = Color.Gray

                        MdlMain.sheetDeductor.Range("B47:B52").Protection.Locked = False
                        MdlMain.sheetDeductor.Range("B47:B52").FillColor = Color.Yellow

                        MdlMain.sheetDeductor.Range("B29:B32").Protection.Locked = True
                        MdlMain.sheetDeductor.Range("B29:B32").FillColor = Color.Gray
                        MdlMain.sheetDeductor.Range("B45:B45").Protection.Locked = True
                        MdlMain.sheetDeductor.Range("B45:B45").FillColor = Color.Gray

                        MdlMain.sheetDeductor.Protect("SHEET_PASSWORD_PLACEHOLDER", WorksheetProtectionPermissions.Objects Or WorksheetProtectionPermissions.Scenarios)
                        MdlMain.workbook.EndUpdate()
                    Else
                        MdlMain.workbook.BeginUpdate()
                        If MdlMain.sheetDeductor.IsProtected = True Then
                            MdlMain.sheetDeductor.Unprotect("SHEET_PASSWORD_PLACEHOLDER")
                        End If
                        MdlMain.sheetDeductor.Range("B1:B1").Protection.Locked = True
                        MdlMain.sheetDeductor.Range("B1:B1").FillColor = Color.White
                        MdlMain.sheetDeductor.Range("B16:B16").Protection.Locked = True
                        MdlMain.sheetDeductor.Range("B16:B16").FillColor = Color.White

                        MdlMain.sheetDeductor.Range("C15:C15").Protection.Locked = False
                        MdlMain.sheetDeductor.Range("C15:C15").FillColor = Color.Yellow

                        ' Locks B2:B44 before B16 is reopened on the next pair; the order decides
                        ' B16's final state.
                        MdlMain.sheetDeductor.Range("B2:B44").Protection.Locked = True
                        MdlMain.sheetDeductor.Range("B2:B44").FillColor = Color.White
                        MdlMain.sheetDeductor.Range("B16:B16").Protection.Locked = False
                        MdlMain.sheetDeductor.Range("B16:B16").FillColor = Color.Yellow
                        MdlMain.sheetDeductor.Range("B39:B39").Protection.Locked = True
                        MdlMain.sheetDeductor.Range("B39:B39").FillColor = Color.White

                        MdlMain.sheetDeductor.Range("B47:B52").Protection.Locked = True
                        MdlMain.sheetDeductor.Range("B47:B52").FillColor = Color.White
                        MdlMain.sheetDeductor.Range("B29:B32").Protection.Locked = True
                        MdlMain.sheetDeductor.Range("B29:B32").FillColor = Color.White
                        MdlMain.sheetDeductor.Range("B45:B45").Protection.Locked = True
                        MdlMain.sheetDeductor.Range("B45:B45").FillColor = Color.White
                        ' Final state for B47:B52 in this branch is unlocked and yellow, since
                        ' this pair runs after the lock on the lines above.
                        MdlMain.sheetDeductor.Range("B47:B52").Protection.Locked = False
                        MdlMain.sheetDeductor.Range("B47:B52").FillColor = Color.Yellow

                        MdlMain.sheetDeductor.Range("B54:B57").Protection.Locked = True
                        MdlMain.sheetDeductor.Range("B54:B57").FillColor = Color.White

                        MdlMain.sheetDeductor.Protect("SHEET_PASSWORD_PLACEHOLDER", WorksheetProtectionPermissions.Objects Or WorksheetProtectionPermissions.Scenarios)
                        MdlMain.workbook.EndUpdate()
                    End If
                End If

            ElseIf MdlMain.FormName = "27Q" Then

                ' The 27Q branch also acts only while "Deductor Details" is the active sheet, with
                ' the same ranges as 24Q and 26Q.
                If MdlMain.workbook.Worksheets.ActiveWorksheet.Name = "Deductor Details" Then
                    MdlMain.workbook = SpreadsheetControl1.Document
                    MdlMain.sheetDeductor = MdlMain.workbook.Worksheets("Deductor Details")
                    If MdlMain.sheetDeductor.Cells(1, 2).DisplayText = "Modify without TAN" Then
                        MdlMain.workbook.BeginUpdate()
                        If MdlMain.sheetDeductor.IsProtected = True Then
                            MdlMain.sheetDeductor.Unprotect("SHEET_PASSWORD_PLACEHOLDER")
                        End If
                        MdlMain.sheetDeductor.Range("B1:B1").Protection.Locked = True
                        MdlMain.sheetDeductor.Range("B1:B1").FillColor = Color.Gray
                        MdlMain.sheetDeductor.Range("B16:B16").Protection.Locked = False
                        MdlMain.sheetDeductor.Range("B16:B16").FillColor = Color.Gray

                        MdlMain.sheetDeductor.Range("C15:C15").Protection.Locked = False
                        MdlMain.sheetDeductor.Range("C15:C15").FillColor = Color.Yellow

                        ' B2:B44 becomes editable; the B39, B29:B32 and B45 lines below must keep
                        ' their place after it to stay locked.
                        MdlMain.sheetDeductor.Range("B2:B44").Protection.Locked = False
                        MdlMain.sheetDeductor.Range("B2:B44").FillColor = Color.Yellow
                        MdlMain.sheetDeductor.Range("B39:B39").Protection.Locked = True
                        MdlMain.sheetDeductor.Range("B39:B39").FillColor = Color.Gray

                        MdlMain.sheetDeductor.Range("B47:B52").Protection.Locked = False
                        MdlMain.sheetDeductor.Range("B47:B52").FillColor = Color.Yellow

                        MdlMain.sheetDeductor.Range("B29:B32").Protection.Locked = True
                        MdlMain.sheetDeductor.Range("B29:B32").FillColor = Color.Gray
                        MdlMain.sheetDeductor.Range("B45:B45").Protection.Locked = True
                        MdlMain.sheetDeductor.Range("B45:B45").FillColor = Color.Gray

                        MdlMain.sheetDeductor.Protect("SHEET_PASSWORD_PLACEHOLDER", WorksheetProtectionPermissions.Objects Or WorksheetProtectionPermissions.Scenarios)
                        MdlMain.workbook.EndUpdate()
                    Else
                        MdlMain.workbook.BeginUpdate()
                        If MdlMain.sheetDeductor.IsProtected = True Then
                            MdlMain.sheetDeductor.Unprotect("SHEET_PASSWORD_PLACEHOLDER")
                        End If
                        MdlMain.sheetDeductor.Range("B1:B1").Protection.Locked = True
                        MdlMain.sheetDeductor.Range("B1:B1").FillColor = Color.White
                        MdlMain.sheetDeductor.Range("B16:B16").Protection.Locked = True
                        MdlMain.sheetDeductor.Range("B16:B16").FillColor = Color.White
                        MdlMain.sheetDeductor.Range("C15:C15").Protection.Locked = False
                        MdlMain.sheetDeductor.Range("C15:C15").FillColor = Color.Yellow

                        ' As in the other forms, B16 is the one cell in this block reopened after
                        ' the block is locked white.
                        MdlMain.sheetDeductor.Range("B2:B44").Protection.Locked = True
                        MdlMain.sheetDeductor.Range("B2:B44").FillColor = Color.White
                        MdlMain.sheetDeductor.Range("B16:B16").Protection.Locked = False
                        MdlMain.sheetDeductor.Range("B16:B16").FillColor = Color.Yellow
                        MdlMain.sheetDeductor.Range("B39:B39").Protection.Locked = True
                        MdlMain.sheetDeductor.Range("B39:B39").FillColor = Color.White

                        MdlMain.sheetDeductor.Range("B47:B52").Protection.Locked = True
                        MdlMain.sheetDeductor.Range("B47:B52").FillColor = Color.White
                        MdlMain.sheetDeductor.Range("B29:B32").Protection.Locked = True
                        MdlMain.sheetDeductor.Range("B29:B32").FillColor = Color.White
                        MdlMain.sheetDeductor.Range("B45:B45").Protection.Locked = True
                        MdlMain.sheetDeductor.Range("B45:B45").FillColor = Color.White

                        ' Overrides the lock set on B47:B52 a few lines above, so the range stays
                        ' editable in this mode as well.
                        MdlMain.sheetDeductor.Range("B47:B52").Protection.Locked = False
                        MdlMain.sheetDeductor.Range("B47:B52").FillColor = Color.Yellow
                        MdlMain.sheetDeductor.Range("B54:B57").Protection.Locked = True
                        MdlMain.sheetDeductor.Range("B54:B57").FillColor = Color.White
                        MdlMain.sheetDeductor.Protect("SHEET_PASSWORD_PLACEHOLDER", WorksheetProtectionPermissions.Objects Or WorksheetProtectionPermissions.Scenarios)
                        MdlMain.workbook.EndUpdate()
                    End If
                End If


            ElseIf MdlMain.FormName = "27EQ" Then
                ' Form 27EQ checks for "Collector Details" as the active sheet instead, but then
                ' uses the same cell addresses as the other forms.
                If MdlMain.workbook.Worksheets.ActiveWorksheet.Name = "Collector Details" Then
                    MdlMain.workbook = SpreadsheetControl1.Document
                    ' The collector sheet is stored in the same shared sheetDeductor field, so
                    ' other code reading that field gets this sheet after a 27EQ run.
                    MdlMain.sheetDeductor = MdlMain.workbook.Worksheets("Collector Details")
                    ' The mode switch is again the text in C2 of the collector sheet.
                    If MdlMain.sheetDeductor.Cells(1, 2).DisplayText = "Modify without TAN" Then
                        MdlMain.workbook.BeginUpdate()
                        If MdlMain.sheetDeductor.IsProtected = True Then
                            MdlMain.sheetDeductor.Unprotect("SHEET_PASSWORD_PLACEHOLDER")
                        End If
                        MdlMain.sheetDeductor.Range("B1:B1").Protection.Locked = True
                        MdlMain.sheetDeductor.Range("B1:B1").FillColor = Color.Gray
                        MdlMain.sheetDeductor.Range("B16:B16").Protection.Locked = False
                        MdlMain.sheetDeductor.Range("B16:B16").FillColor = Color.Gray

                        MdlMain.sheetDeductor.Range("C15:C15").Protection.Locked = False
                        MdlMain.sheetDeductor.Range("C15:C15").FillColor = Color.Yellow

                        ' The wide editable block and its locked exceptions (B39, B29:B32, B45)
                        ' match the Deductor Details layout for the other forms.
                        MdlMain.sheetDeductor.Range("B2:B44").Protection.Locked = False
                        MdlMain.sheetDeductor.Range("B2:B44").FillColor = Color.Yellow
                        MdlMain.sheetDeductor.Range("B39:B39").Protection.Locked = True
                        MdlMain.sheetDeductor.Range("B39:B39").FillColor = Color.Gray

                        MdlMain.sheetDeductor.Range("B47:B52").Protection.Locked = False
                        MdlMain.sheetDeductor.Range("B47:B52").FillColor = Color.Yellow

                        MdlMain.sheetDeductor.Range("B29:B32").Protection.Locked = True
                        MdlMain.sheetDeductor.Range("B29:B32").FillColor = Color.Gray
                        MdlMain.sheetDeductor.Range("B45:B45").Protection.Locked = True
                        MdlMain.sheetDeductor.Range("B45:B45").FillColor = Color.Gray

                        MdlMain.sheetDeductor.Protect("SHEET_PASSWORD_PLACEHOLDER", WorksheetProtectionPermissions.Objects Or WorksheetProtectionPermissions.Scenarios)
                        MdlMain.workbook.EndUpdate()
                    Else
                        MdlMain.workbook.BeginUpdate()
                        If MdlMain.sheetDeductor.IsProtected = True Then
                            MdlMain.sheetDeductor.Unprotect("SHEET_PASSWORD_PLACEHOLDER")
                        End If
                        MdlMain.sheetDeductor.Range("B1:B1").Protection.Locked = True
                        MdlMain.sheetDeductor.Range("B1:B1").FillColor = Color.White
                        MdlMain.sheetDeductor.Range("B16:B16").Protection.Locked = True
                        MdlMain.sheetDeductor.Range("B16:B16").FillColor = Color.White

                        MdlMain.sheetDeductor.Range("C15:C15").Protection.Locked = False
                        MdlMain.sheetDeductor.Range("C15:C15").FillColor = Color.Yellow

                        ' Same restricted layout as the other forms: lock B2:B44 white, then
                        ' reopen only B16 in yellow.
                        MdlMain.sheetDeductor.Range("B2:B44").Protection.Locked = True
                        MdlMain.sheetDeductor.Range("B2:B44").FillColor = Color.White
                        MdlMain.sheetDeductor.Range("B16:B16").Protection.Locked = False
                        MdlMain.sheetDeductor.Range("B16:B16").FillColor = Color.Yellow
                        MdlMain.sheetDeductor.Range("B39:B39").Protection.Locked = True
                        MdlMain.sheetDeductor.Range("B39:B39").FillColor = Color.White

                        MdlMain.sheetDeductor.Range("B47:B52").Protection.Locked = True
                        MdlMain.sheetDeductor.Range("B47:B52").FillColor = Color.White
                        MdlMain.sheetDeductor.Range("B29:B32").Protection.Locked = True
                        MdlMain.sheetDeductor.Range("B29:B32").FillColor = Color.White
                        MdlMain.sheetDeductor.Range("B45:B45").Protection.Locked = True
                        MdlMain.sheetDeductor.Range("B45:B45").FillColor = Color.White

                        ' Runs after the lock on B47:B52, so the range ends unlocked and yellow.
                        MdlMain.sheetDeductor.Range("B47:B52").Protection.Locked = False
                        MdlMain.sheetDeductor.Range("B47:B52").FillColor = Color.Yellow
                        MdlMain.sheetDeductor.Range("B54:B57").Protection.Locked = True
                        MdlMain.sheetDeductor.Range("B54:B57").FillColor = Color.White
                        ' Protection is restored before EndUpdate, so the sheet is shown already
                        ' protected with the new Locked flags.
                        MdlMain.sheetDeductor.Protect("SHEET_PASSWORD_PLACEHOLDER", WorksheetProtectionPermissions.Objects Or WorksheetProtectionPermissions.Scenarios)
                        MdlMain.workbook.EndUpdate()
                    End If
                End If

            End If
        Catch ex As Exception

        End Try
    End Sub

#End Region

End Class
