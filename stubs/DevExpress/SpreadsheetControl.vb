' Stand-in for the spreadsheet control the Excel utility shows its workbook in: the active sheet as a grid with sheet tabs, selection and in-place editing.
Imports System.ComponentModel
Imports System.Globalization
Imports ClosedXML.Excel
Imports DevExpress.Spreadsheet

Namespace DevExpress.Spreadsheet
    Public Class ActiveSheetChangedEventArgs
        Inherits EventArgs
    End Class

    Public Class CopiedRangePastingEventArgs
        Inherits EventArgs
    End Class
End Namespace

Namespace DevExpress.XtraSpreadsheet

    ''' <summary>
    ''' Only Default is declared. DevExpress's enumeration also has values that enter the typed text
    ''' into all selected cells or as an array formula.
    ''' </summary>
    Public Enum CellEditorEnterValueMode
        [Default]
    End Enum

    ''' <summary>
    ''' Only Visible is declared, while DevExpress's enumeration also offers Auto and Hidden.
    ''' </summary>
    Public Enum SpreadsheetScrollbarVisibility
        Visible
    End Enum

    ''' <summary>
    ''' Only the cell, its value and its row index are carried. DevExpress's arguments also give the
    ''' column index, which here must be read from Cell.ColumnIndex.
    ''' </summary>
    Public Class SpreadsheetCellEventArgs
        Inherits EventArgs

        Public ReadOnly Property Cell As Cell
        Public ReadOnly Property Value As CellValue
        Public ReadOnly Property RowIndex As Integer

        Friend Sub New(cell As Cell)
            Me.Cell = cell
            Value = cell.Value
            RowIndex = cell.RowIndex
        End Sub
    End Class

    Public Class SpreadsheetCellCancelEventArgs
        Inherits CancelEventArgs

        Public ReadOnly Property RowIndex As Integer

        Friend Sub New(rowIndex As Integer)
            Me.RowIndex = rowIndex
        End Sub
    End Class

    ''' <summary>The settings the form's designer makes; they are kept, the grid always shows both scroll bars.</summary>
    Public Class SpreadsheetControlOptions
        Public Property Culture As CultureInfo = CultureInfo.GetCultureInfo("en-US")
        Public ReadOnly Property HorizontalScrollbar As New ScrollbarOptions
        Public ReadOnly Property VerticalScrollbar As New ScrollbarOptions
        Public ReadOnly Property Import As New ImportOptions
    End Class

    Public Class ScrollbarOptions
        Public Property Visibility As SpreadsheetScrollbarVisibility
    End Class

    Public Class ImportOptions
        ''' <summary>
        ''' The CSV and text encodings are only stored, and nothing in this control reads them.
        ''' DevExpress applies them when it imports such files.
        ''' </summary>
        Public ReadOnly Property Csv As New EncodingOptions
        Public ReadOnly Property Txt As New EncodingOptions
    End Class

    Public Class EncodingOptions
        Public Property Encoding As Text.Encoding
    End Class

    ''' <summary>Shows the active sheet of its document as a grid with sheet tabs; the user selects cells, types into them
    ''' (not into locked cells of a protected sheet), picks from list validations, copies and pastes.</summary>
    Public Class SpreadsheetControl
        Inherits Control

        Private Const HeaderHeight As Integer = 20, HeaderWidth As Integer = 46, TabHeight As Integer = 22
        Private ReadOnly book As New Workbook()
        Private ReadOnly vbar As New VScrollBar()
        Private ReadOnly hbar As New HScrollBar()
        Private ReadOnly editor As New TextBox With {.Visible = False, .BorderStyle = BorderStyle.None}
        Private ReadOnly picker As New ComboBox With {.Visible = False, .DropDownStyle = ComboBoxStyle.DropDownList}
        Private ReadOnly timer As New Timer With {.Interval = 200}
        Private ReadOnly tabs As New List(Of KeyValuePair(Of Rectangle, Worksheet))
        Private editing As Cell
        Private anchorRow, anchorColumn As Integer
        Private copied As Range
        Private copiedText As String
        Private painted As Integer = -1

        Public ReadOnly Property Options As New SpreadsheetControlOptions

        Public Event DocumentLoaded As EventHandler
        Public Event CellValueChanged As EventHandler(Of SpreadsheetCellEventArgs)
        Public Event CellBeginEdit As EventHandler(Of SpreadsheetCellCancelEventArgs)
        Public Event SelectionChanged As EventHandler
        Public Event ActiveSheetChanged As EventHandler(Of ActiveSheetChangedEventArgs)
        Public Event CopiedRangePasting As EventHandler(Of CopiedRangePastingEventArgs)
        Public Event ClipboardDataPasting As EventHandler

        Public Sub New()
            DoubleBuffered = True
            SetStyle(ControlStyles.Selectable, True)
            BackColor = Color.White
            Controls.AddRange(New Control() {vbar, hbar, editor, picker})
            AddHandler book.Loaded, Sub() RaiseEvent DocumentLoaded(Me, EventArgs.Empty)
            AddHandler timer.Tick, Sub() If book.Version <> painted Then Invalidate()
            AddHandler vbar.Scroll, Sub() ScrollTo(vbar.Value, ActiveWorksheet.LeftColumn)
            AddHandler hbar.Scroll, Sub() ScrollTo(ActiveWorksheet.TopRow, hbar.Value)
            AddHandler editor.KeyDown, AddressOf EditorKeyDown
            AddHandler picker.KeyDown, AddressOf EditorKeyDown
            AddHandler picker.SelectionChangeCommitted, Sub() CloseCellEditor(CellEditorEnterValueMode.Default)
            AddHandler editor.Leave, Sub() CloseCellEditor(CellEditorEnterValueMode.Default)
            timer.Start()
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then timer.Dispose()
            MyBase.Dispose(disposing)
        End Sub

        Public ReadOnly Property Document As IWorkbook
            Get
                Return book
            End Get
        End Property

        Public ReadOnly Property ActiveWorksheet As Worksheet
            Get
                Return book.Worksheets.ActiveWorksheet
            End Get
        End Property

        Public ReadOnly Property ActiveCell As Cell
            Get
                ' This is always the top-left cell of the selection, even after Shift extended the
                ' selection up or left from the anchor. DevExpress keeps the active cell where the
                ' selection began.
                Dim s = ActiveWorksheet.Selection
                Return New Cell(ActiveWorksheet, s.R1, s.C1)
            End Get
        End Property

        Public WriteOnly Property SelectedCell As Range
            Set(value As Range)
                ActiveWorksheet.SelectedCell = value
            End Set
        End Property

        ''' <summary>
        ''' This is always a list of exactly one range, the current selection, because only one
        ''' block can be selected here. DevExpress returns every range of a multiple selection.
        ''' </summary>
        Public Function GetSelectedRanges() As IList(Of Range)
            Return New List(Of Range) From {ActiveWorksheet.SelectedCell}
        End Function

        ''' <summary>The cells on screen, from the top-left one (row 1 while rows are frozen) to the bottom-right one.</summary>
        Public ReadOnly Property VisibleRange As CellRange
            Get
                Dim ws = ActiveWorksheet
                Dim rows = Lanes(True), cols = Lanes(False)
                Return Range.Make(ws, rows.First()(0), cols.First()(0), Math.Max(rows.First()(0), rows.Last()(0)), Math.Max(cols.First()(0), cols.Last()(0)))
            End Get
        End Property

        Public Sub BeginUpdate()
            book.BeginUpdate()
        End Sub

        Public Sub EndUpdate()
            book.EndUpdate()
        End Sub

        Public Sub CreateNewDocument()
            CloseCellEditor(CellEditorEnterValueMode.Default)
            book.CreateNew()
        End Sub

        ''' <summary>Enters what is typed in the cell editor, if it is open.</summary>
        Public Sub CloseCellEditor(mode As CellEditorEnterValueMode)
            ' The mode is never read, so the text always goes into the one edited cell only, as
            ' with DevExpress's Default mode.
            If editing Is Nothing Then Return
            Dim c = editing
            editing = Nothing
            Dim text = If(picker.Visible, CStr(picker.SelectedItem), editor.Text)
            ' Typed into a list cell: only an item of the list (in any case) is entered.
            Dim items = If(picker.Visible, Nothing, c.Sheet.DataValidations.ListItems(c.R1, c.C1))
            If items IsNot Nothing Then text = items.FirstOrDefault(Function(i) String.Equals(i, text, StringComparison.OrdinalIgnoreCase))
            Dim before = If(c.Formula.StartsWith("="), c.Formula, c.DisplayText)
            editor.Visible = False
            picker.Visible = False
            If Visible Then Focus()
            If text Is Nothing OrElse text = before Then Return
            If text.StartsWith("=") Then c.Formula = text Else c.SetValue(ParseInput(text, c.NumberFormat))
            RaiseEvent CellValueChanged(Me, New SpreadsheetCellEventArgs(c))
        End Sub

        ''' <summary>Typed text becomes a number, a date (in a cell with a date format) or text.</summary>
        Private Function ParseInput(text As String, format As String) As Object
            ' Only numbers are recognised, plus dates in a cell whose format contains "yy"; other
            ' input such as TRUE or 50% stays text. DevExpress turns such input into a boolean and
            ' a number.
            Dim d As Double, t As Date
            If text.Trim() = "" Then Return Nothing
            If format = "@" Then Return text
            If Double.TryParse(text, NumberStyles.Float Or NumberStyles.AllowThousands, Options.Culture, d) Then Return d
            If format.ToLower().Contains("yy") AndAlso Date.TryParseExact(text.Trim(), format.Replace("m", "M"), Options.Culture, DateTimeStyles.None, t) Then Return t
            Return text
        End Function

        Private Sub BeginEdit(initial As String)
            Dim ws = ActiveWorksheet, c = ActiveCell
            If ws.IsProtected AndAlso c.Protection.Locked Then Return
            Dim args As New SpreadsheetCellCancelEventArgs(c.RowIndex)
            RaiseEvent CellBeginEdit(Me, args)
            If args.Cancel Then Return
            EnsureVisible(c.R1, c.C1)
            Dim bounds = CellBounds(c.R1, c.C1)
            editing = c
            Dim items = ws.DataValidations.ListItems(c.R1, c.C1)
            If items IsNot Nothing AndAlso initial Is Nothing Then
                picker.Items.Clear()
                picker.Items.AddRange(items.ToArray())
                picker.SelectedItem = c.DisplayText
                picker.Bounds = New Rectangle(bounds.X, bounds.Y, Math.Max(bounds.Width, 120), bounds.Height)
                picker.Visible = True
                picker.Focus()
                picker.DroppedDown = True
            Else
                editor.Text = If(initial, If(c.Formula.StartsWith("="), c.Formula, c.DisplayText))
                editor.Bounds = New Rectangle(bounds.X + 1, bounds.Y + 1, Math.Max(bounds.Width, 80) - 2, bounds.Height - 2)
                editor.Visible = True
                editor.Focus()
                editor.SelectionStart = editor.Text.Length
            End If
        End Sub

        Private Sub EditorKeyDown(sender As Object, e As KeyEventArgs)
            If e.KeyCode = Keys.Escape Then
                editing = Nothing
                editor.Visible = False
                picker.Visible = False
                Focus()
            ElseIf e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.Tab Then
                CloseCellEditor(CellEditorEnterValueMode.Default)
                MoveSelection(If(e.KeyCode = Keys.Enter, 1, 0), If(e.KeyCode = Keys.Tab, 1, 0), False)
            Else
                Return
            End If
            e.SuppressKeyPress = True
        End Sub

        Private Sub ScrollTo(row As Integer, column As Integer)
            Dim ws = ActiveWorksheet
            ws.TopRow = Math.Max(row, ws.X.SheetView.SplitRow)
            ws.LeftColumn = Math.Max(column, ws.X.SheetView.SplitColumn)
            Invalidate()
        End Sub

        Private Sub EnsureVisible(row As Integer, column As Integer)
            Dim ws = ActiveWorksheet
            If row >= ws.X.SheetView.SplitRow AndAlso row < ws.TopRow Then ws.TopRow = row
            If column >= ws.X.SheetView.SplitColumn AndAlso column < ws.LeftColumn Then ws.LeftColumn = column
            Do While ws.TopRow < row AndAlso Not Lanes(True).Any(Function(p) p(0) = row AndAlso p(1) + p(2) <= CellArea.Bottom)
                ws.TopRow += 1
            Loop
            Do While ws.LeftColumn < column AndAlso Not Lanes(False).Any(Function(p) p(0) = column AndAlso p(1) + p(2) <= CellArea.Right)
                ws.LeftColumn += 1
            Loop
            Invalidate()
        End Sub

        Private Sub MoveSelection(rows As Integer, columns As Integer, extend As Boolean)
            Dim s = ActiveWorksheet.Selection
            Dim r = Math.Max(0, If(extend, If(s.R1 < anchorRow, s.R1, s.R2), s.R1) + rows)
            Dim c = Math.Max(0, If(extend, If(s.C1 < anchorColumn, s.C1, s.C2), s.C1) + columns)
            SelectCells(r, c, extend)
            EnsureVisible(r, c)
        End Sub

        Private Sub SelectCells(row As Integer, column As Integer, extend As Boolean)
            If Not extend Then anchorRow = row : anchorColumn = column
            ActiveWorksheet.Selection = Range.Make(ActiveWorksheet, Math.Min(row, anchorRow), Math.Min(column, anchorColumn), Math.Max(row, anchorRow), Math.Max(column, anchorColumn))
            Invalidate()
            RaiseEvent SelectionChanged(Me, EventArgs.Empty)
        End Sub

        Private ReadOnly Property CellArea As Rectangle
            Get
                Return New Rectangle(HeaderWidth, HeaderHeight, Math.Max(0, ClientSize.Width - vbar.Width - HeaderWidth), Math.Max(0, ClientSize.Height - TabHeight - HeaderHeight))
            End Get
        End Property

        ''' <summary>The rows (or columns) on screen as {index, position, size}: the frozen ones, then from the scroll position.</summary>
        Private Function Lanes(rows As Boolean) As List(Of Integer())
            Dim ws = ActiveWorksheet
            Dim frozen = If(rows, ws.X.SheetView.SplitRow, ws.X.SheetView.SplitColumn)
            Dim first = If(rows, ws.TopRow, ws.LeftColumn)
            Dim pos = If(rows, CellArea.Top, CellArea.Left)
            Dim limit = If(rows, CellArea.Bottom, CellArea.Right)
            Dim result As New List(Of Integer())
            Dim i = 0
            Do While pos < limit AndAlso i < If(rows, 1048576, 16384)
                If i = frozen AndAlso first > i Then i = first
                Dim size = If(rows, If(ws.X.Row(i + 1).IsHidden, 0, CInt(ws.X.Row(i + 1).Height * 96 / 72)), If(ws.X.Column(i + 1).IsHidden, 0, CInt(ws.X.Column(i + 1).Width * 7 + 5)))
                If size > 0 Then result.Add({i, pos, size})
                pos += size
                i += 1
            Loop
            If result.Count = 0 Then result.Add({first, If(rows, CellArea.Top, CellArea.Left), 0})
            Return result
        End Function

        Private Function CellBounds(row As Integer, column As Integer) As Rectangle
            Dim r = Lanes(True).FirstOrDefault(Function(p) p(0) = row)
            Dim c = Lanes(False).FirstOrDefault(Function(p) p(0) = column)
            If r Is Nothing OrElse c Is Nothing Then Return Rectangle.Empty
            Return New Rectangle(c(1), r(1), c(2), r(2))
        End Function

        Protected Overrides Sub OnLayout(e As LayoutEventArgs)
            MyBase.OnLayout(e)
            vbar.Bounds = New Rectangle(ClientSize.Width - vbar.Width, 0, vbar.Width, Math.Max(0, ClientSize.Height - TabHeight))
            hbar.Bounds = New Rectangle(ClientSize.Width \ 2, ClientSize.Height - TabHeight, ClientSize.Width \ 2 - vbar.Width, TabHeight)
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            ' A part repainted (under a closed dialog) does not show the whole change; the timer then repaints all.
            If e.ClipRectangle.Contains(ClientRectangle) Then painted = book.Version
            Dim g = e.Graphics, ws = ActiveWorksheet
            Dim rows = Lanes(True), cols = Lanes(False), area = CellArea
            Dim last = ws.GetDataRange()
            vbar.Maximum = Math.Max(last.R2, ws.TopRow) + 50 : vbar.Value = Math.Min(ws.TopRow, vbar.Maximum)
            hbar.Maximum = Math.Max(last.C2, ws.LeftColumn) + 10 : hbar.Value = Math.Min(ws.LeftColumn, hbar.Maximum)
            Dim sel = ws.Selection
            Using grid As New Pen(Color.Gainsboro), header As New SolidBrush(Color.FromArgb(240, 240, 240)), bold As New Font(Font, FontStyle.Bold)
                For Each r In rows
                    For Each c In cols
                        Dim cell = ws.X.Cell(r(0) + 1, c(0) + 1)
                        Dim box As New Rectangle(c(1), r(1), c(2), r(2))
                        Dim style = cell.Style
                        If style.Fill.PatternType <> XLFillPatternValues.None Then
                            Using b As New SolidBrush(Range.ToColor(style.Fill.BackgroundColor, ws.X.Workbook))
                                g.FillRectangle(b, box)
                            End Using
                        End If
                        If r(0) >= sel.R1 AndAlso r(0) <= sel.R2 AndAlso c(0) >= sel.C1 AndAlso c(0) <= sel.C2 Then
                            Using b As New SolidBrush(Color.FromArgb(60, Color.SteelBlue))
                                g.FillRectangle(b, box)
                            End Using
                        End If
                        g.DrawRectangle(grid, box)
                        Dim text = Range.CellText(cell)
                        If text = "" Then Continue For
                        Dim align = style.Alignment.Horizontal
                        Dim right = align = XLAlignmentHorizontalValues.Right OrElse (align = XLAlignmentHorizontalValues.General AndAlso (cell.Value.IsUnifiedNumber))
                        Dim fore = Range.ToColor(style.Font.FontColor, ws.X.Workbook)
                        Using f As New StringFormat(StringFormatFlags.NoWrap) With {.Alignment = If(right, StringAlignment.Far, If(align = XLAlignmentHorizontalValues.Center, StringAlignment.Center, StringAlignment.Near)), .LineAlignment = StringAlignment.Center}
                            Using b As New SolidBrush(If(fore.IsEmpty, Color.Black, fore))
                                g.SetClip(box)
                                g.DrawString(text, If(style.Font.Bold, bold, Font), b, New RectangleF(box.X + 2, box.Y, box.Width - 4, box.Height), f)
                                g.ResetClip()
                            End Using
                        End Using
                    Next
                Next
                Dim active = CellBounds(sel.R1, sel.C1)
                If Not active.IsEmpty Then
                    Using p As New Pen(Color.SteelBlue, 2)
                        g.DrawRectangle(p, active)
                    End Using
                End If
                ' Column letters, row numbers, and the sheet tabs below.
                g.FillRectangle(header, 0, 0, ClientSize.Width, HeaderHeight)
                g.FillRectangle(header, 0, 0, HeaderWidth, area.Bottom)
                Using centered As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}
                    For Each c In cols
                        g.DrawRectangle(grid, c(1), 0, c(2), HeaderHeight)
                        g.DrawString(Range.ColumnName(c(0)), Font, Brushes.Black, New RectangleF(c(1), 0, c(2), HeaderHeight), centered)
                    Next
                    For Each r In rows
                        g.DrawRectangle(grid, 0, r(1), HeaderWidth, r(2))
                        g.DrawString((r(0) + 1).ToString(), Font, Brushes.Black, New RectangleF(0, r(1), HeaderWidth, r(2)), centered)
                    Next
                    g.FillRectangle(header, 0, area.Bottom, ClientSize.Width, TabHeight)
                    tabs.Clear()
                    Dim x = 4
                    For Each s In book.List
                        If Not s.Visible Then Continue For
                        Dim isActive = s Is ws
                        Dim w = CInt(g.MeasureString(s.Name, bold).Width) + 16
                        Dim tab As New Rectangle(x, area.Bottom, w, TabHeight - 2)
                        g.FillRectangle(If(isActive, Brushes.White, header), tab)
                        g.DrawRectangle(Pens.Gray, tab)
                        g.DrawString(s.Name, If(isActive, bold, Font), Brushes.Black, tab, centered)
                        tabs.Add(New KeyValuePair(Of Rectangle, Worksheet)(tab, s))
                        x += w + 2
                    Next
                End Using
            End Using
        End Sub

        Private Function HitCell(p As Point, ByRef row As Integer, ByRef column As Integer) As Boolean
            Dim r = Lanes(True).FirstOrDefault(Function(q) p.Y >= q(1) AndAlso p.Y < q(1) + q(2))
            Dim c = Lanes(False).FirstOrDefault(Function(q) p.X >= q(1) AndAlso p.X < q(1) + q(2))
            If r Is Nothing OrElse c Is Nothing OrElse Not CellArea.Contains(p) Then Return False
            row = r(0) : column = c(0)
            Return True
        End Function

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            CloseCellEditor(CellEditorEnterValueMode.Default)
            Focus()
            Dim row, column As Integer
            Dim tab = tabs.FirstOrDefault(Function(t) t.Key.Contains(e.Location))
            If tab.Value IsNot Nothing Then
                If tab.Value IsNot ActiveWorksheet Then
                    book.Worksheets.ActiveWorksheet = tab.Value
                    Invalidate()
                    RaiseEvent ActiveSheetChanged(Me, New ActiveSheetChangedEventArgs())
                End If
            ElseIf e.Button = MouseButtons.Left AndAlso HitCell(e.Location, row, column) Then
                SelectCells(row, column, ModifierKeys.HasFlag(Keys.Shift))
            End If
        End Sub

        ' As on Windows, leaving is reported only after the pointer really moved over the control
        ' (X11 also reports a move when a window appears under a still pointer).
        Private pointerInside As Boolean
        Private lastPointer As Point = New Point(-1, -1)

        Protected Overrides Sub OnMouseLeave(e As EventArgs)
            If pointerInside Then MyBase.OnMouseLeave(e)
            pointerInside = False
            lastPointer = New Point(-1, -1)
        End Sub

        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            If lastPointer.X >= 0 AndAlso lastPointer <> MousePosition Then pointerInside = True
            lastPointer = MousePosition
            Dim row, column As Integer
            Dim s = ActiveWorksheet.Selection
            If e.Button = MouseButtons.Left AndAlso HitCell(e.Location, row, column) AndAlso Not (s.R1 = Math.Min(row, anchorRow) AndAlso s.R2 = Math.Max(row, anchorRow) AndAlso s.C1 = Math.Min(column, anchorColumn) AndAlso s.C2 = Math.Max(column, anchorColumn)) Then
                SelectCells(row, column, True)
            End If
        End Sub

        Protected Overrides Sub OnMouseDoubleClick(e As MouseEventArgs)
            MyBase.OnMouseDoubleClick(e)
            Dim row, column As Integer
            If HitCell(e.Location, row, column) Then BeginEdit(Nothing)
        End Sub

        Protected Overrides Sub OnMouseWheel(e As MouseEventArgs)
            MyBase.OnMouseWheel(e)
            ScrollTo(Math.Max(0, ActiveWorksheet.TopRow - Math.Sign(e.Delta) * 3), ActiveWorksheet.LeftColumn)
        End Sub

        Protected Overrides Function IsInputKey(keyData As Keys) As Boolean
            Select Case keyData And Keys.KeyCode
                Case Keys.Up, Keys.Down, Keys.Left, Keys.Right, Keys.Tab, Keys.Enter
                    Return True
            End Select
            Return MyBase.IsInputKey(keyData)
        End Function

        ''' <summary>A typed character is cell input; the form's mnemonics fire from this control only with Alt.</summary>
        Protected Overrides Function IsInputChar(charCode As Char) As Boolean
            Return Not Char.IsControl(charCode) OrElse MyBase.IsInputChar(charCode)
        End Function

        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            If e.Handled Then Return
            Select Case e.KeyCode
                Case Keys.Up : MoveSelection(-1, 0, e.Shift)
                Case Keys.Down, Keys.Enter : MoveSelection(1, 0, e.Shift AndAlso e.KeyCode = Keys.Down)
                Case Keys.Left : MoveSelection(0, -1, e.Shift)
                Case Keys.Right, Keys.Tab : MoveSelection(0, 1, e.Shift AndAlso e.KeyCode = Keys.Right)
                Case Keys.PageDown : MoveSelection(20, 0, e.Shift)
                Case Keys.PageUp : MoveSelection(-20, 0, e.Shift)
                Case Keys.F2 : BeginEdit(Nothing)
                ' Only the active cell is cleared, and this goes through the editor. So
                ' CellBeginEdit fires, a locked cell or a cancelled event leaves the cell
                ' unchanged, and the rest of a selected block keeps its values. DevExpress clears
                ' the contents of every selected cell.
                Case Keys.Delete
                    BeginEdit("")
                    CloseCellEditor(CellEditorEnterValueMode.Default)
                ' Only Ctrl+C and Ctrl+V are handled. Cut with Ctrl+X and undo with Ctrl+Z, which
                ' DevExpress supports, do nothing here.
                Case Keys.C, Keys.V
                    If Not e.Control Then Return
                    If e.KeyCode = Keys.C Then Copy() Else Paste()
                Case Else
                    Return
            End Select
            e.Handled = True
        End Sub

        Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
            MyBase.OnKeyPress(e)
            If Not e.Handled AndAlso Not Char.IsControl(e.KeyChar) Then BeginEdit(e.KeyChar.ToString())
        End Sub

        Private Sub Copy()
            Dim s = ActiveWorksheet.Selection
            copied = s
            copiedText = String.Join(vbCrLf, Enumerable.Range(s.R1, s.R2 - s.R1 + 1).Select(Function(r) String.Join(vbTab, Enumerable.Range(s.C1, s.C2 - s.C1 + 1).Select(Function(c) Range.CellText(s.Sheet.X.Cell(r + 1, c + 1))))))
            Clipboard.SetText(copiedText)
        End Sub

        ''' <summary>Pastes the copied cells (their values and formulas), or text from the clipboard, into cells the user may change.</summary>
        Private Sub Paste()
            Dim ws = ActiveWorksheet, s = ws.Selection
            Dim text = If(Clipboard.ContainsText(), Clipboard.GetText(), Nothing)
            If copied IsNot Nothing AndAlso text = copiedText Then
                Dim target = Range.Make(ws, s.R1, s.C1, s.R1 + copied.R2 - copied.R1, s.C1 + copied.C2 - copied.C1)
                If Locked(target) Then Return
                RaiseEvent CopiedRangePasting(Me, New CopiedRangePastingEventArgs())
                target.CopyFrom(copied, PasteSpecial.Formulas)
            ElseIf text IsNot Nothing Then
                Dim lines = text.TrimEnd(ControlChars.Cr, ControlChars.Lf).Split(New String() {vbCrLf, vbLf}, StringSplitOptions.None).Select(Function(l) l.Split(ControlChars.Tab)).ToList()
                Dim target = Range.Make(ws, s.R1, s.C1, s.R1 + lines.Count - 1, s.C1 + lines.Max(Function(l) l.Length) - 1)
                If Locked(target) Then Return
                RaiseEvent ClipboardDataPasting(Me, EventArgs.Empty)
                For i As Integer = 0 To lines.Count - 1
                    For j As Integer = 0 To lines(i).Length - 1
                        Dim c = New Cell(ws, s.R1 + i, s.C1 + j)
                        c.SetValue(ParseInput(lines(i)(j), c.NumberFormat))
                    Next
                Next
            End If
        End Sub

        Private Function Locked(target As Range) As Boolean
            Return target.Sheet.IsProtected AndAlso target.X().Cells().Any(Function(c) c.Style.Protection.Locked)
        End Function
    End Class
End Namespace
