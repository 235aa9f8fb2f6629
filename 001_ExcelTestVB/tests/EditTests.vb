Imports System.Drawing
Imports System.Reflection
Imports Xunit
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet

''' <summary>
''' The edit jobs on the challan, deductee and salary sheets, started as a user starts them: the sheet
''' tab (ActiveSheetChanged), a selected row, then the Edit menu item its F-key fires followed by the
''' key's KeyUp, or the right-click menu item.
''' </summary>
Public Class EditTests

    ''' <summary>
    ''' This is the sheet protection password. Tests use it to unprotect sheets, and a successful
    ''' Unprotect after a job proves the job locked the sheet again with the same password.
    ''' </summary>
    Private Const Pwd As String = "456webtel123"

    ''' <summary>
    ''' Setting ActiveWorksheet alone does not run the form's handler, so the handler is invoked
    ''' afterwards. The handler is what switches the right-click menu (see
    ''' Right_Click_Menu_Follows_The_Sheet).
    ''' </summary>
    Private Shared Sub ShowSheet(h As FormHarness, name As String)
        h.Book.Worksheets.ActiveWorksheet = h.Sheet(name)
        h.Invoke("SpreadsheetControl1_ActiveSheetChanged", h.Form.SpreadsheetControl1, New ActiveSheetChangedEventArgs())
    End Sub

    Private Shared Sub SelectCell(h As FormHarness, reference As String)
        ' A range such as "E5:E6" can be passed here too; the jobs then see a multi-row selection.
        h.Form.SpreadsheetControl1.SelectedCell = h.Book.Worksheets.ActiveWorksheet.Range(reference)
    End Sub

    ''' <summary>An F-key: the Edit menu item with that shortcut fires, then the form gets the key's KeyUp.</summary>
    Private Shared Sub PressKey(h As FormHarness, item As ToolStripMenuItem, key As Keys)
        ' The menu item runs first and the KeyUp second, as on a real keystroke. Tests that expect
        ' a single message or a single question prove the job does not run twice. Pump(100) lets
        ' queued dialogs and timers finish.
        item.PerformClick()
        h.Invoke("Frm_ExcelUtility_KeyUp", h.Form, New KeyEventArgs(key))
        FormHarness.Pump(100)
    End Sub

    Private Shared Function IsGreen(c As Cell) As Boolean
        ' Fills are compared by ARGB value because Color equality also compares the colour's name.
        ' A colour read back from a cell would not equal Color.LightGreen even when its value is
        ' the same.
        Return c.FillColor.ToArgb() = Color.LightGreen.ToArgb()
    End Function

    Private Shared Function IsYellow(c As Cell) As Boolean
        Return c.FillColor.ToArgb() = Color.Yellow.ToArgb()
    End Function

    ''' <summary>Answers the program's InputBox dialogs with a text and counts them.</summary>
    Private NotInheritable Class InputBoxAnswer
        Implements IDisposable
        ''' <summary>
        ''' Shown holds each dialog that was answered. Its Count is the number of distinct
        ''' InputBoxes the job raised.
        ''' </summary>
        Public ReadOnly Shown As New HashSet(Of Form)
        Private ReadOnly answer As String
        ''' <summary>
        ''' This Windows Forms Timer ticks through the message loop. It therefore also fires while a
        ''' modal InputBox is running its own loop, which is how the box gets answered on the UI
        ''' thread.
        ''' </summary>
        Private WithEvents Ticker As New Timer With {.Interval = 20}

        Public Sub New(answer As String)
            Me.answer = answer
            Ticker.Start()
        End Sub

        Private Sub Ticker_Tick(sender As Object, e As EventArgs) Handles Ticker.Tick
            ' The loop works on a snapshot because closing a dialog during the loop changes
            ' Application.OpenForms.
            For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                ' An InputBox is recognised as a visible form of exactly type Form with an
                ' AcceptButton; the program's own forms are subclasses and are skipped. Shown.Add
                ' returns False for a dialog already seen, so each dialog is answered only once.
                If f.GetType() Is GetType(Form) AndAlso f.Visible AndAlso f.AcceptButton IsNot Nothing AndAlso Shown.Add(f) Then
                    f.Controls.OfType(Of TextBox)().First().Text = answer
                    f.DialogResult = DialogResult.OK
                End If
            Next
        End Sub

        ''' <summary>
        ''' Stopping the timer ends the polling. A Using block disposes the answerer together with
        ''' the harness.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Ticker.Stop()
        End Sub
    End Class

    ' ---- Challan (J10-J12) ----

    <Fact>
    Public Sub F2_Adds_One_Challan_For_A_Government_Deductor()
        Using h As New FormHarness("Sample26Q_Q2_2024-25.xlsm", "26Q")
            ' Cells are zero-based, so (15,1) is B16 and (29,1) is B30. Category "A" with FY
            ' 2012-2013 meets the rule in the refusal message: Central or State Government up to
            ' 2012-13.
            h.Sheet("Deductor Details").Cells(15, 1).SetValue("A")
            h.Sheet("Deductor Details").Cells(29, 1).SetValue("2012-2013")
            ShowSheet(h, "Challan Details")
            PressKey(h, h.Form.AddEditMenuItem, Keys.F2)
            Dim ch = h.Sheet("Challan Details")
            ' The sample has two challans, so the added challan gets serial 3 in row 6. Column AD
            ' (index 29) holds its type of change.
            Assert.Equal("3", ch.Cells(5, 0).DisplayText)
            Assert.Equal("Add", ch.Cells(5, 29).DisplayText)
            Assert.False(ch.Cells(5, 24).Protection.Locked)
            Assert.True(IsGreen(ch.Cells(5, 0)))
            ' Row 7 staying blank shows that exactly one row was added, even though both the menu
            ' item and the KeyUp ran.
            Assert.Equal("", ch.Cells(6, 29).DisplayText)
            Assert.True(ch.IsProtected)
            Assert.True(ch.Unprotect(Pwd))
        End Using
    End Sub

    <Fact>
    Public Sub F2_On_Challans_Of_A_Company_Gives_The_Message_Once()
        Using h As New FormHarness("Sample26Q_Q2_2024-25.xlsm", "26Q")
            ShowSheet(h, "Challan Details")
            PressKey(h, h.Form.AddEditMenuItem, Keys.F2)
            ' With the sample's own deductor category left unchanged, the job is refused exactly
            ' once and row 6 stays empty.
            Assert.Equal({"Addition of challan is only available for Central and State Government upto FY. 2012-13."}, h.Messages)
            Assert.Equal("", h.Sheet("Challan Details").Cells(5, 0).DisplayText)
        End Using
    End Sub

    <Fact>
    Public Sub F3_On_A_Matched_Challan_Opens_Only_Its_Allowed_Columns_Once()
        Using h As New FormHarness("Sample26Q_Q2_2024-25.xlsm", "26Q")
            ShowSheet(h, "Challan Details")
            ' C4 is a challan that is already matched. F3 unlocks V (index 21), colours it yellow
            ' and unlocks B, while C stays locked.
            SelectCell(h, "C4")
            PressKey(h, h.Form.ModifyEditMenuItem, Keys.F3)
            Dim ch = h.Sheet("Challan Details")
            Assert.Equal("Modify", ch.Cells(3, 29).DisplayText)
            Assert.False(ch.Cells(3, 21).Protection.Locked)
            Assert.True(IsYellow(ch.Cells(3, 21)))
            Assert.False(ch.Cells(3, 1).Protection.Locked)
            Assert.True(ch.Cells(3, 2).Protection.Locked)
            Assert.Single(h.Messages)
            Assert.StartsWith("For Matched/Provisionally Booked Challan", h.Messages(0))
        End Using
    End Sub

    <Fact>
    Public Sub Delete_Added_Challan_Removes_It_And_Refuses_An_Existing_One()
        Using h As New FormHarness("Sample26Q_Q2_2024-25.xlsm", "26Q")
            ' State Government for 2011-12 also qualifies. The challan is added through the
            ' right-click item rather than F2, so it lands in row 6 with serial 3.
            h.Sheet("Deductor Details").Cells(15, 1).SetValue("S")
            h.Sheet("Deductor Details").Cells(29, 1).SetValue("2011-2012")
            ShowSheet(h, "Challan Details")
            h.Form.AddChallanMenuItem1.PerformClick()
            SelectCell(h, "A6")
            PressKey(h, h.Form.DeleteEditMenuItem, Keys.F4)
            Dim ch = h.Sheet("Challan Details")
            Assert.Equal("", ch.Cells(5, 0).DisplayText)
            Assert.Equal("2", ch.Cells(4, 0).DisplayText)
            Assert.Empty(h.Messages)
            ' Row 5 is an existing challan, so Delete is refused and its serial 2 stays.
            SelectCell(h, "A5")
            h.Form.DeleteAddedChallanMenuItem1.PerformClick()
            Assert.Equal({"You can't delete existing Challan Details"}, h.Messages)
            Assert.Equal("2", ch.Cells(4, 0).DisplayText)
        End Using
    End Sub

    ''' <summary>A key typed on a challan row passes when that row's type of change (AD) is set, on the last row too, and is swallowed on an unmarked row.</summary>
    <Fact>
    Public Sub Typing_On_A_Challan_Row_Follows_Its_Own_Type_Of_Change()
        Using h As New FormHarness("Sample26Q_Q2_2024-25.xlsm", "26Q")
            ShowSheet(h, "Challan Details")
            ' Only row 5 is marked Modify. F4 is unmarked, so its keystroke comes back as ChrW(0)
            ' and is swallowed; F5 is marked, so its '7' passes.
            h.Sheet("Challan Details").Cells(4, 29).SetValue("Modify")
            For Each row In {4, 5}
                SelectCell(h, "F" & row)
                Dim e As New KeyPressEventArgs("7"c)
                h.Invoke("SpreadsheetControl1_KeyPress", h.Form.SpreadsheetControl1, e)
                Assert.Equal(If(row = 5, "7"c, ChrW(0)), e.KeyChar)
            Next
        End Using
    End Sub

    ' ---- Deductee / collectee (J13-J19) ----

    <Fact>
    Public Sub F2_Adds_One_Deductee_Row_Open_In_Green()
        Using h As New FormHarness("Sample26Q_Q2_2024-25.xlsm", "26Q")
            ShowSheet(h, "Deductee Details")
            ' The sample has three deductee rows, so the row added by F2 is row 7 (index 6). AB
            ' holds "Add", A to U are unlocked, V stays locked and E is green.
            PressKey(h, h.Form.AddEditMenuItem, Keys.F2)
            Dim ws = h.Sheet("Deductee Details")
            Assert.Equal("Add", ws.Cells(6, 27).DisplayText)
            Assert.False(ws.Cells(6, 0).Protection.Locked)
            Assert.False(ws.Cells(6, 20).Protection.Locked)
            Assert.True(ws.Cells(6, 21).Protection.Locked)
            Assert.True(IsGreen(ws.Cells(6, 4)))
            Assert.Equal("", ws.Cells(7, 27).DisplayText)
            Assert.True(ws.IsProtected)
        End Using
    End Sub

    <Fact>
    Public Sub F3_Marks_The_Selected_Collectee_Modify()
        Using h As New FormHarness("Sample27EQ_Q2_2024-25.xlsm", "27EQ")
            ShowSheet(h, "Collectee Details")
            ' The sheet is unprotected first, so the IsProtected check further on proves the job
            ' locks it again itself.
            h.Sheet("Collectee Details").Unprotect(Pwd)
            SelectCell(h, "E4")
            PressKey(h, h.Form.ModifyEditMenuItem, Keys.F3)
            Dim ws = h.Sheet("Collectee Details")
            Assert.Equal("Modify", ws.Cells(3, 28).DisplayText)
            Assert.Equal("", ws.Cells(2, 28).DisplayText)
            Assert.False(ws.Cells(3, 18).Protection.Locked)
            Assert.True(IsYellow(ws.Cells(3, 18)))
            Assert.True(ws.Cells(3, 19).Protection.Locked)
            Assert.True(ws.IsProtected)
            Assert.True(ws.Unprotect(Pwd))
            ' With the name option, only the rows of that collectee are marked.
            h.Form.rdoNameofParty.Checked = True
            h.Form.cboDeductee.Text = ws.Cells(4, 4).DisplayText
            SelectCell(h, "E5:E6")
            PressKey(h, h.Form.ModifyEditMenuItem, Keys.F3)
            Assert.Equal("Modify", ws.Cells(4, 28).DisplayText)
            Assert.Equal("", ws.Cells(5, 28).DisplayText)
        End Using
    End Sub

    <Fact>
    Public Sub Delete_Added_Deductee_Removes_It_And_Refuses_An_Existing_One()
        Using h As New FormHarness("Sample26Q_Q2_2024-25.xlsm", "26Q")
            ShowSheet(h, "Deductee Details")
            h.Form.AddDeducteeMenu.PerformClick()
            ' Two rows are added, in rows 7 and 8. Deleting row 7 moves the other one up, so row 7
            ' still reads "Add" and row 8 becomes blank.
            h.Form.AddDeducteeMenu.PerformClick()
            SelectCell(h, "A7")
            PressKey(h, h.Form.DeleteEditMenuItem, Keys.F4)
            Dim ws = h.Sheet("Deductee Details")
            Assert.Equal("Add", ws.Cells(6, 27).DisplayText)
            Assert.Equal("", ws.Cells(7, 27).DisplayText)
            Assert.Empty(h.Messages)
            SelectCell(h, "A6")
            ' Row 6 is a row from the file, so its removal is refused and its name stays.
            h.Form.DeleteAddedDeducteeMenuItem1.PerformClick()
            Assert.Equal({"You can't delete existing Deductee Details"}, h.Messages)
            Assert.Equal("TECHNOVA CONSULTANTS PRIVATE LIMITED", ws.Cells(5, 4).DisplayText)
        End Using
    End Sub

    <Fact>
    Public Sub F5_Marks_The_Selected_Deductee_Amounts_Zero()
        Using h As New FormHarness("Sample24Q_Q4_2024-25.xlsm", "24Q")
            ShowSheet(h, "Deductee Details")
            SelectCell(h, "B4")
            ' F5 on the 24Q Q4 sheet marks row 4 Modify in V, zeroes G and M, and unlocks G in
            ' yellow. Row 6 is untouched.
            PressKey(h, h.Form.MarkDeducteeAndDeleteaddSalaryMenuItem, Keys.F5)
            Dim ws = h.Sheet("Deductee Details")
            Assert.Equal("Modify", ws.Cells(3, 21).DisplayText)
            Assert.Equal("0.00", ws.Cells(3, 6).DisplayText)
            Assert.Equal("0.00", ws.Cells(3, 12).DisplayText)
            Assert.False(ws.Cells(3, 6).Protection.Locked)
            Assert.True(IsYellow(ws.Cells(3, 6)))
            Assert.Equal("", ws.Cells(5, 21).DisplayText)
            ' With the name option, only the rows of that deductee are zeroed.
            h.Form.rdoNameofParty.Checked = True
            h.Form.cboDeductee.Text = ws.Cells(4, 4).DisplayText
            ' Only row 5 matches the chosen name, so row 6 keeps its blank mark and its 75000.00.
            SelectCell(h, "B5:B6")
            PressKey(h, h.Form.MarkDeducteeAndDeleteaddSalaryMenuItem, Keys.F5)
            Assert.Equal("Modify", ws.Cells(4, 21).DisplayText)
            Assert.Equal({"", "75000.00"}, {ws.Cells(5, 21).DisplayText, ws.Cells(5, 6).DisplayText})
        End Using
    End Sub

    <Fact>
    Public Sub F6_Pan_Modify_Panel_Writes_The_New_PAN_To_Every_Row_Of_The_Deductee()
        Using h As New FormHarness("Sample24Q_Q4_2024-25.xlsm", "24Q")
            ShowSheet(h, "Deductee Details")
            SelectCell(h, "E3")
            ' F6 shows GroupBox5 with the selected row's PAN. A nine-character entry is refused
            ' with a message and leaves the panel open.
            PressKey(h, h.Form.PANModifyDeducteeMenuItem, Keys.F6)
            Assert.True(h.Form.GroupBox5.Visible)
            Assert.Equal("AMRPS7781K", h.Form.txtOLDPan.Text)
            h.Form.txtNewPAN.Text = "AMRPS7781"
            h.Form.BtnOK.PerformClick()
            Assert.Equal({"Please Fill PAN"}, h.Messages)
            h.Form.txtNewPAN.Text = "AMRPK7781L"
            h.Form.BtnOK.PerformClick()
            Dim ws = h.Sheet("Deductee Details")
            ' Rows 3 and 5 hold the same deductee, so both get the new PAN and "Pan Modify". Row 4
            ' has a different PAN and is left alone.
            For Each r In {2, 4}
                Assert.Equal("AMRPK7781L", ws.Cells(r, 3).DisplayText)
                Assert.Equal("Pan Modify", ws.Cells(r, 21).DisplayText)
                Assert.False(ws.Cells(r, 3).Protection.Locked)
                Assert.True(IsYellow(ws.Cells(r, 3)))
            Next
            Assert.Equal("BQNPG5562H", ws.Cells(3, 3).DisplayText)
            Assert.Equal("", ws.Cells(3, 21).DisplayText)
            Assert.False(h.Form.GroupBox5.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub F7_Deletes_Only_The_Added_Rows_Left_Blank()
        Using h As New FormHarness("Sample26Q_Q2_2024-25.xlsm", "26Q")
            ShowSheet(h, "Deductee Details")
            ' Three blank rows are added, in rows 7 to 9, and a name is typed only into row 8. F7
            ' removes rows 7 and 9, and row 8 moves up to row 7.
            For i = 1 To 3
                h.Form.AddDeducteeMenu.PerformClick()
            Next
            Dim ws = h.Sheet("Deductee Details")
            ws.Cells(7, 4).SetValue("NEW PARTY")
            h.Form.DeleteBlankAddedRecordMenuItem.PerformClick()
            Assert.Equal("NEW PARTY", ws.Cells(6, 4).DisplayText)
            Assert.Equal("Add", ws.Cells(6, 27).DisplayText)
            Assert.Equal("", ws.Cells(7, 27).DisplayText)
            Assert.Equal("TECHNOVA CONSULTANTS PRIVATE LIMITED", ws.Cells(5, 4).DisplayText)
        End Using
    End Sub

    <Fact>
    Public Sub F8_Asks_Once_And_Zeroes_The_Deductees_Of_The_Challan()
        Using h As New FormHarness("Sample26Q_Q2_2024-25.xlsm", "26Q"), answer As New InputBoxAnswer("2")
            ShowSheet(h, "Deductee Details")
            ' The answer "2" picks challan 2. Its deductees in rows 5 and 6 get Modify, K zeroed
            ' and yellow fill. A single Shown entry proves the question was asked once.
            PressKey(h, h.Form.DeleteAllWithinchallanMainMenu, Keys.F8)
            Assert.Single(answer.Shown)
            Dim ws = h.Sheet("Deductee Details")
            For Each r In {4, 5}
                Assert.Equal("Modify", ws.Cells(r, 27).DisplayText)
                Assert.Equal("0.00", ws.Cells(r, 10).DisplayText)
                Assert.True(IsYellow(ws.Cells(r, 0)))
            Next
            Assert.Equal("", ws.Cells(2, 27).DisplayText)
            Assert.Equal({"Successfully Modifed"}, h.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub Delete_All_Within_Challan_On_27EQ_Zeroes_Only_That_Challans_Collectees()
        Using h As New FormHarness("Sample27EQ_Q2_2024-25.xlsm", "27EQ"), answer As New InputBoxAnswer("1")
            ShowSheet(h, "Collectee Details")
            ' The menu item is clicked without a key, so the pump gives the timer time to answer
            ' and the job time to finish.
            h.Form.DeleteAllWithinChallanMenu.PerformClick()
            FormHarness.Pump(100)
            Dim ws = h.Sheet("Collectee Details")
            ' Rows 3 and 4 belong to challan 1; rows 5 and 6 (challan 2) hold a 1 in other columns.
            Assert.Equal({"Modify", "Modify", "", ""}, {2, 3, 4, 5}.Select(Function(r) ws.Cells(r, 28).DisplayText).ToArray())
            Assert.Equal({"0.00", "15000.00", "12000.00"}, {ws.Cells(2, 11).DisplayText, ws.Cells(4, 11).DisplayText, ws.Cells(5, 11).DisplayText})
            Assert.Equal({"Successfully Modifed"}, h.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub Right_Click_Menu_Follows_The_Sheet()
        Using h As New FormHarness("Sample24Q_Q4_2024-25.xlsm", "24Q")
            ShowSheet(h, "Challan Details")
            ' Each sheet gets its own right-click menu. The deductor sheet gets none, so any menu
            ' from an earlier sheet is cleared.
            Assert.Same(h.Form.CmsChallanDetails, h.Form.SpreadsheetControl1.ContextMenuStrip)
            ShowSheet(h, "Deductee Details")
            Assert.Same(h.Form.cmsDeductee, h.Form.SpreadsheetControl1.ContextMenuStrip)
            ShowSheet(h, "SalaryDetailsNew")
            Assert.Same(h.Form.cmsSalarynew, h.Form.SpreadsheetControl1.ContextMenuStrip)
            ShowSheet(h, "Deductor Details")
            Assert.Null(h.Form.SpreadsheetControl1.ContextMenuStrip)
        End Using
    End Sub

    ' ---- Inline marking (J23) ----

    ''' <summary>Types text as the message loop hands each character on: first to key pre-processing (where a form's
    ''' mnemonics fire), then, unless taken there, to the focused control (the grid, then its cell editor).</summary>
    Private Shared Sub TypeInCell(h As FormHarness, text As String)
        For Each ch In text
            Dim editor = h.Form.SpreadsheetControl1.Controls.OfType(Of TextBox)().First()
            Dim target As Control = If(editor.Visible, editor, h.Form.SpreadsheetControl1)
            ' Each character is sent as a WM_CHAR (&H102) message. It goes to the cell editor once
            ' that editor is visible, and to the grid before then.
            Dim m = Message.Create(target.Handle, &H102, New IntPtr(AscW(ch)), IntPtr.Zero)
            ' Pre-processing comes first, because that is where a form's access keys fire. WndProc
            ' is reached by reflection because it is protected.
            If target.PreProcessControlMessage(m) <> PreProcessControlState.MessageProcessed Then
                GetType(Control).GetMethod("WndProc", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(target, {m})
            End If
            ' The 20 ms pump lets the first character open the cell editor, so the following
            ' characters go into it.
            FormHarness.Pump(20)
        Next
    End Sub

    ''' <summary>Shows the sheet, selects the cell and picks a value from its list, as a double-click and a pick in its drop-down do.</summary>
    Private Shared Sub PickInCell(h As FormHarness, sheet As String, reference As String, value As String)
        ShowSheet(h, sheet)
        SelectCell(h, reference)
        ' The SelectionChanged handler is invoked by hand because setting SelectedCell alone does
        ' not run it.
        h.Invoke("SpreadsheetControl1_SelectionChanged", h.Form.SpreadsheetControl1, EventArgs.Empty)
        Dim c = h.Form.SpreadsheetControl1
        ' BeginEdit is non-public, so it is called by reflection. The list drop-down is then read
        ' from the non-public field "picker".
        c.GetType().GetMethod("BeginEdit", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(c, {Nothing})
        Dim picker = CType(c.GetType().GetField("picker", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(c), ComboBox)
        picker.SelectedItem = value
        ' Closing the editor in Default mode commits the picked value, as the end of a real pick
        ' would.
        c.CloseCellEditor(CellEditorEnterValueMode.Default)
    End Sub

    <Fact>
    Public Sub Picking_Modify_In_Type_Of_Change_Opens_The_Row_In_Yellow()
        Using h As New FormHarness("Sample26Q_Q2_2024-25.xlsm", "26Q")
            ' Picking Modify in AB4 unlocks row 4 for editing: E opens in yellow, S stays locked
            ' and row 5 stays locked.
            PickInCell(h, "Deductee Details", "AB4", "Modify")
            Dim ws = h.Sheet("Deductee Details")
            Assert.Equal("Modify", ws.Cells(3, 27).DisplayText)
            Assert.False(ws.Cells(3, 4).Protection.Locked)
            Assert.True(IsYellow(ws.Cells(3, 4)))
            Assert.True(ws.Cells(3, 18).Protection.Locked)
            Assert.True(ws.Cells(4, 4).Protection.Locked)
        End Using
    End Sub

    <Fact>
    Public Sub Mark_Amount_Zero_On_An_Unprotected_New_Deductee_Sheet_Clears_The_Amounts_Only()
        Using h As New FormHarness("Sample26Q_Q2_2026-27.xlsm", "26Q")
            ShowSheet(h, "New Deductee Details")
            Dim ws = h.Sheet("New Deductee Details")
            ws.Unprotect(Pwd)
            ' The payment date is captured before the job so it can be checked afterwards as
            ' unchanged.
            Dim paid = ws.Cells(2, 8).DisplayText
            SelectCell(h, "A3")
            h.Form.MarkDeducteeAmtasZeroMenuItem1.PerformClick()
            Assert.Equal("Modify", ws.Cells(2, 29).DisplayText)
            ' Amount paid (H), tax (R) and the amounts up to M are cleared; the payment date (I) stays.
            Assert.Equal({"0.00", "0.00", "0.00", paid}, {ws.Cells(2, 7).DisplayText, ws.Cells(2, 17).DisplayText, ws.Cells(2, 12).DisplayText, ws.Cells(2, 8).DisplayText})
            Assert.True(ws.IsProtected)
        End Using
    End Sub

    <Fact>
    Public Sub Picking_Add_On_The_New_Deductee_Sheet_Opens_A_Blank_Row_In_Green()
        Using h As New FormHarness("Sample26Q_Q2_2026-27.xlsm", "26Q")
            ' Picking Add in AD7 opens the empty row 7 in green. W and AH are unlocked, while X
            ' stays locked.
            PickInCell(h, "New Deductee Details", "AD7", "Add")
            Dim ws = h.Sheet("New Deductee Details")
            Assert.Equal("Add", ws.Cells(6, 29).DisplayText)
            Assert.False(ws.Cells(6, 22).Protection.Locked)
            Assert.True(IsGreen(ws.Cells(6, 0)))
            Assert.False(ws.Cells(6, 33).Protection.Locked)
            Assert.True(ws.Cells(6, 23).Protection.Locked)
        End Using
    End Sub

    <Fact>
    Public Sub Typing_A_Name_With_Button_Letters_Enters_It_And_Presses_Nothing()
        Using h As New FormHarness("Sample26Q_Q2_2024-25.xlsm", "26Q")
            PickInCell(h, "Deductee Details", "AB4", "Modify")
            SelectCell(h, "E4")
            ' The workbook's write time is taken before typing. An unchanged time afterwards
            ' proves no key started a save.
            Dim saved = IO.File.GetLastWriteTimeUtc(h.WorkbookPath)
            ' The check is that typing fires no button: the form stays visible, no message appears
            ' and the file is not written.
            TypeInCell(h, "SCVG Traders")
            h.Form.SpreadsheetControl1.CloseCellEditor(CellEditorEnterValueMode.Default)
            Assert.Equal("SCVG Traders", h.Sheet("Deductee Details").Cells(3, 4).DisplayText)
            Assert.True(h.Form.Visible)
            Assert.Empty(h.Messages)
            Assert.Equal(saved, IO.File.GetLastWriteTimeUtc(h.WorkbookPath))
        End Using
    End Sub

    ' ---- Salary, 24Q Q4 (J29-J32) ----

    <Fact>
    Public Sub F2_Adds_The_Asked_Number_Of_Salary_Rows_Once()
        ' The answer "2" adds two salary rows after the two existing ones, in rows 5 and 6. Each
        ' gets "Add" in CQ (index 94), CO unlocked and D green.
        Using h As New FormHarness("Sample24Q_Q4_2024-25.xlsm", "24Q"), answer As New InputBoxAnswer("2")
            ShowSheet(h, "SalaryDetailsNew")
            PressKey(h, h.Form.AddEditMenuItem, Keys.F2)
            Assert.Single(answer.Shown)
            Dim ws = h.Sheet("SalaryDetailsNew")
            For Each r In {4, 5}
                Assert.Equal("Add", ws.Cells(r, 94).DisplayText)
                Assert.False(ws.Cells(r, 92).Protection.Locked)
                Assert.True(IsGreen(ws.Cells(r, 3)))
            Next
            Assert.Equal("", ws.Cells(6, 94).DisplayText)
        End Using
    End Sub

    <Fact>
    Public Sub F3_Reopens_An_Added_Salary_Row_And_Refuses_An_Existing_One()
        Using h As New FormHarness("Sample24Q_Q4_2024-25.xlsm", "24Q"), answer As New InputBoxAnswer("1")
            ShowSheet(h, "SalaryDetailsNew")
            ' With the answer "1", this adds a single row, row 5. The name is typed into D5 before
            ' F3 reopens that row.
            h.Form.AddMenuItem1.PerformClick()
            Dim ws = h.Sheet("SalaryDetailsNew")
            ws.Cells(4, 3).SetValue("RAVI KUMAR")
            SelectCell(h, "D5")
            PressKey(h, h.Form.ModifyEditMenuItem, Keys.F3)
            Assert.Empty(h.Messages)
            Assert.Equal("Add", ws.Cells(4, 94).DisplayText)
            Assert.Equal("RAVI KUMAR", ws.Cells(4, 3).DisplayText)
            Assert.False(ws.Cells(4, 3).Protection.Locked)
            Assert.True(IsGreen(ws.Cells(4, 3)))
            SelectCell(h, "D3")
            ' Row 3 came from the file, so reopening it is refused.
            h.Form.ModifyAddedrecord.PerformClick()
            Assert.Equal({"You can't modify existing New Salary Details"}, h.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub F4_Flags_An_Existing_Salary_Row_Delete_Once()
        Using h As New FormHarness("Sample24Q_Q4_2024-25.xlsm", "24Q"), answer As New InputBoxAnswer("1")
            ShowSheet(h, "SalaryDetailsNew")
            SelectCell(h, "D4")
            ' F4 marks the existing row 4 "Delete", keeps it locked and colours it yellow. Row 5
            ' is then added; F4 on it is refused and it stays "Add".
            PressKey(h, h.Form.DeleteEditMenuItem, Keys.F4)
            Dim ws = h.Sheet("SalaryDetailsNew")
            Assert.Equal("Delete", ws.Cells(3, 94).DisplayText)
            Assert.True(ws.Cells(3, 3).Protection.Locked)
            Assert.True(IsYellow(ws.Cells(3, 3)))
            h.Form.AddMenuItem1.PerformClick()
            SelectCell(h, "D5")
            PressKey(h, h.Form.DeleteEditMenuItem, Keys.F4)
            Assert.Equal({"You can't delete added New Salary Details"}, h.Messages)
            Assert.Equal("Add", ws.Cells(4, 94).DisplayText)
        End Using
    End Sub

    <Fact>
    Public Sub F5_Delete_And_Add_Flags_The_Row_And_Adds_An_Open_Copy()
        Using h As New FormHarness("Sample24Q_Q4_2024-25.xlsm", "24Q")
            ShowSheet(h, "SalaryDetailsNew")
            SelectCell(h, "D3")
            ' F5 flags row 3 "Delete" and appends one open green copy in row 5 with its PAN (B)
            ' and name (D). Row 6 stays blank.
            PressKey(h, h.Form.MarkDeducteeAndDeleteaddSalaryMenuItem, Keys.F5)
            Dim ws = h.Sheet("SalaryDetailsNew")
            Assert.Equal("Delete", ws.Cells(2, 94).DisplayText)
            Assert.True(ws.Cells(2, 1).Protection.Locked)
            Assert.True(IsYellow(ws.Cells(2, 1)))
            Assert.Equal("Add", ws.Cells(4, 94).DisplayText)
            Assert.Equal("AMRPS7781K", ws.Cells(4, 1).DisplayText)
            Assert.Equal("SUNIL SHARMA", ws.Cells(4, 3).DisplayText)
            Assert.False(ws.Cells(4, 1).Protection.Locked)
            Assert.True(IsGreen(ws.Cells(4, 1)))
            Assert.Equal("", ws.Cells(5, 94).DisplayText)
            SelectCell(h, "D5")
            ' The copy in row 5 is itself an added row, so Delete-and-Add on it is refused.
            h.Form.DeleteAdd_MenuItem1.PerformClick()
            Assert.Equal({"You can't delete added New Salary Details"}, h.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub F6_Removes_An_Added_Salary_Row_And_Refuses_An_Existing_One()
        Using h As New FormHarness("Sample24Q_Q4_2024-25.xlsm", "24Q"), answer As New InputBoxAnswer("1")
            ShowSheet(h, "SalaryDetailsNew")
            h.Form.AddMenuItem1.PerformClick()
            Dim ws = h.Sheet("SalaryDetailsNew")
            SelectCell(h, "D5")
            ' On the salary sheet, F6 removes the added row 5 without a message.
            PressKey(h, h.Form.PANModifyDeducteeMenuItem, Keys.F6)
            Assert.Equal("", ws.Cells(4, 94).DisplayText)
            Assert.Empty(h.Messages)
            SelectCell(h, "D4")
            ' Row 4 came from the file, so it is refused and keeps its name.
            h.Form.DeleteAddedRecord_Salary_MenuItem.PerformClick()
            Assert.Equal({"You can't delete existing New Salary Details"}, h.Messages)
            Assert.Equal("ANITA GUPTA", ws.Cells(3, 3).DisplayText)
        End Using
    End Sub

End Class
