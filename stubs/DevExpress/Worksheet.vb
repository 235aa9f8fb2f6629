' Stand-in for the spreadsheet library's worksheet, written from the Excel utility's calls; ClosedXML holds the data.
Imports ClosedXML.Excel

Namespace DevExpress.Spreadsheet

    ''' <summary>What users may still do on a protected sheet (selecting cells is always allowed).</summary>
    <Flags>
    Public Enum WorksheetProtectionPermissions
        Objects = 1
        Scenarios = 2
        FormatCells = 4
        Sort = 8
        [Default] = FormatCells Or Sort
        DefaultDesktop = [Default]
    End Enum

    ''' <summary>
    ''' This stub has only Visible and Hidden, unlike DevExpress, whose WorksheetVisibilityType also
    ''' has VeryHidden.
    ''' </summary>
    Public Enum WorksheetVisibilityType
        Visible
        Hidden
    End Enum

    Public Class Worksheet
        Friend ReadOnly Book As Workbook
        Friend ReadOnly X As IXLWorksheet
        Friend CodeNameValue As String = ""
        Friend Selection As CellRange
        Friend TopRow, LeftColumn As Integer
        Private ReadOnly filter As SheetAutoFilter

        Friend Sub New(book As Workbook, x As IXLWorksheet)
            Me.Book = book
            Me.X = x
            Selection = New Cell(Me, 0, 0)
            filter = New SheetAutoFilter(Me)
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return X.Name
            End Get
        End Property

        Public ReadOnly Property CodeName As String
            Get
                Return CodeNameValue
            End Get
        End Property

        Public ReadOnly Property Cells As CellCollection
            Get
                Return New CellCollection(Me)
            End Get
        End Property

        Public ReadOnly Property Range As RangeProvider
            Get
                Return New RangeProvider(Me)
            End Get
        End Property

        Default Public ReadOnly Property Item(reference As String) As CellRange
            Get
                Return Range(reference)
            End Get
        End Property

        Default Public ReadOnly Property Item(row As Integer, column As Integer) As Cell
            Get
                Return New Cell(Me, row, column)
            End Get
        End Property

        Public ReadOnly Property Columns As ColumnCollection
            Get
                Return New ColumnCollection(Me)
            End Get
        End Property

        Public ReadOnly Property Rows As RowCollection
            Get
                Return New RowCollection(Me)
            End Get
        End Property

        Public ReadOnly Property AutoFilter As SheetAutoFilter
            Get
                Return filter
            End Get
        End Property

        Public ReadOnly Property DataValidations As DataValidationCollection
            Get
                Return New DataValidationCollection(Me)
            End Get
        End Property

        ''' <summary>The range from A1 to the last row and column that hold a value or formula.</summary>
        Public Function GetDataRange() As CellRange
            Dim lastRow = X.LastRowUsed(XLCellsUsedOptions.Contents)
            Dim lastCol = X.LastColumnUsed(XLCellsUsedOptions.Contents)
            If lastRow Is Nothing OrElse lastCol Is Nothing Then Return New Cell(Me, 0, 0)
            Return Spreadsheet.Range.Make(Me, 0, 0, lastRow.RowNumber() - 1, lastCol.ColumnNumber() - 1)
        End Function

        Public Sub Clear(range As Range)
            range.Clear()
        End Sub

        Public Property SelectedCell As Range
            Get
                Return Selection
            End Get
            Set(value As Range)
                Selection = Spreadsheet.Range.Make(Me, value.R1, value.C1, value.R2, value.C2)
                Book.Touch()
            End Set
        End Property

        ''' <summary>Makes the range's top-left cell the top-left cell of the scrollable area.</summary>
        Public Sub ScrollTo(range As Range)
            TopRow = Math.Max(range.R1, X.SheetView.SplitRow)
            LeftColumn = Math.Max(range.C1, X.SheetView.SplitColumn)
            Book.Touch()
        End Sub

        ''' <summary>Freezes the rows from the range's top row through rowOffset below it.</summary>
        Public Sub FreezeRows(rowOffset As Integer, Optional range As Range = Nothing)
            FreezePanes(rowOffset, -1, range)
        End Sub

        Public Sub FreezeColumns(columnOffset As Integer, Optional range As Range = Nothing)
            FreezePanes(-1, columnOffset, range)
        End Sub

        Public Sub FreezePanes(rowOffset As Integer, columnOffset As Integer, Optional range As Range = Nothing)
            Dim top = If(range Is Nothing, 0, range.R1)
            Dim left = If(range Is Nothing, 0, range.C1)
            X.SheetView.Freeze(If(rowOffset < 0, 0, top + rowOffset + 1), If(columnOffset < 0, 0, left + columnOffset + 1))
            Book.Touch()
        End Sub

        Public Sub UnfreezePanes()
            X.SheetView.Freeze(0, 0)
            X.SheetView.SetView(XLSheetViewOptions.Normal)
            Book.Touch()
        End Sub

        Public Sub Protect(password As String, permissions As WorksheetProtectionPermissions)
            Dim allowed = XLSheetProtectionElements.SelectEverything
            If permissions.HasFlag(WorksheetProtectionPermissions.Objects) Then allowed = allowed Or XLSheetProtectionElements.EditObjects
            If permissions.HasFlag(WorksheetProtectionPermissions.Scenarios) Then allowed = allowed Or XLSheetProtectionElements.EditScenarios
            If permissions.HasFlag(WorksheetProtectionPermissions.FormatCells) Then allowed = allowed Or XLSheetProtectionElements.FormatCells
            If permissions.HasFlag(WorksheetProtectionPermissions.Sort) Then allowed = allowed Or XLSheetProtectionElements.Sort
            ' A sheet that is already protected keeps its password and permissions.
            If X.IsProtected Then Return
            X.Protect(password, XLProtectionAlgorithm.Algorithm.SimpleHash, allowed)
            Book.Touch()
        End Sub

        ''' <summary>False (and still protected) when the password is wrong.</summary>
        Public Function Unprotect(password As String) As Boolean
            If Not X.IsProtected Then Return True
            Try
                X.Unprotect(password)
            Catch ex As ArgumentException
                Return False
            End Try
            Book.Touch()
            Return True
        End Function

        Public ReadOnly Property IsProtected As Boolean
            Get
                Return X.IsProtected
            End Get
        End Property

        ''' <summary>
        ''' This property is write-only in this stub, unlike DevExpress, where
        ''' Worksheet.VisibilityType can also be read.
        ''' </summary>
        Public WriteOnly Property VisibilityType As WorksheetVisibilityType
            Set(value As WorksheetVisibilityType)
                X.Visibility = If(value = WorksheetVisibilityType.Visible, XLWorksheetVisibility.Visible, XLWorksheetVisibility.Hidden)
                Book.Touch()
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return X.Visibility = XLWorksheetVisibility.Visible
            End Get
            Set(value As Boolean)
                VisibilityType = If(value, WorksheetVisibilityType.Visible, WorksheetVisibilityType.Hidden)
            End Set
        End Property

        ''' <summary>The cells whose shown text (or formula) matches, in row or column order.</summary>
        Public Function Search(text As String, options As SearchOptions) As IEnumerable(Of Cell)
            Dim found As New List(Of Cell)
            For Each c In X.CellsUsed(XLCellsUsedOptions.Contents)
                Dim candidates As New List(Of String) From {Spreadsheet.Range.CellText(c)}
                If options.SearchIn = SearchIn.ValuesAndFormulas AndAlso c.HasFormula Then candidates.Add("=" & c.FormulaA1)
                If candidates.Any(Function(s) If(options.MatchEntireCellContents, String.Equals(s, text, StringComparison.OrdinalIgnoreCase), s.IndexOf(text, StringComparison.OrdinalIgnoreCase) >= 0)) Then
                    found.Add(New Cell(Me, c.Address.RowNumber - 1, c.Address.ColumnNumber - 1))
                End If
            Next
            If options.SearchBy = SearchBy.Columns Then Return found.OrderBy(Function(c) c.C1).ThenBy(Function(c) c.R1).ToList()
            Return found.OrderBy(Function(c) c.R1).ThenBy(Function(c) c.C1).ToList()
        End Function
    End Class

    Public Class CellCollection
        Private ReadOnly sheet As Worksheet

        Friend Sub New(sheet As Worksheet)
            Me.sheet = sheet
        End Sub

        Default Public ReadOnly Property Item(row As Integer, column As Integer) As Cell
            Get
                Return New Cell(sheet, row, column)
            End Get
        End Property

        Default Public ReadOnly Property Item(reference As String) As Cell
            Get
                Dim a = sheet.X.Cell(reference).Address
                Return New Cell(sheet, a.RowNumber - 1, a.ColumnNumber - 1)
            End Get
        End Property
    End Class

    Public Class RangeProvider
        Private ReadOnly sheet As Worksheet

        Friend Sub New(sheet As Worksheet)
            Me.sheet = sheet
        End Sub

        ''' <summary>An A1 reference such as "B5" or "A3:AW100".</summary>
        Default Public ReadOnly Property Item(reference As String) As CellRange
            Get
                Dim a = sheet.X.Range(reference).RangeAddress
                Return Range.Make(sheet, a.FirstAddress.RowNumber - 1, a.FirstAddress.ColumnNumber - 1, a.LastAddress.RowNumber - 1, a.LastAddress.ColumnNumber - 1)
            End Get
        End Property
    End Class

    Public Class ColumnCollection
        Private ReadOnly sheet As Worksheet

        Friend Sub New(sheet As Worksheet)
            Me.sheet = sheet
        End Sub

        Default Public ReadOnly Property Item(index As Integer) As Column
            Get
                Return New Column(sheet, index)
            End Get
        End Property
    End Class

    Public Class Column
        Private ReadOnly sheet As Worksheet
        Private ReadOnly index As Integer

        Friend Sub New(sheet As Worksheet, index As Integer)
            Me.sheet = sheet
            Me.index = index
        End Sub

        ''' <summary>
        ''' This property is write-only in this stub, unlike DevExpress, where Column.Visible can
        ''' also be read.
        ''' </summary>
        Public WriteOnly Property Visible As Boolean
            Set(value As Boolean)
                If value Then sheet.X.Column(index + 1).Unhide() Else sheet.X.Column(index + 1).Hide()
                sheet.Book.Touch()
            End Set
        End Property
    End Class

    Public Class RowCollection
        Private ReadOnly sheet As Worksheet

        Friend Sub New(sheet As Worksheet)
            Me.sheet = sheet
        End Sub

        Default Public ReadOnly Property Item(index As Integer) As Row
            Get
                Return New Row(sheet, index)
            End Get
        End Property
    End Class

    Public Class Row
        Private ReadOnly sheet As Worksheet
        Private ReadOnly index As Integer

        Friend Sub New(sheet As Worksheet, index As Integer)
            Me.sheet = sheet
            Me.index = index
        End Sub

        ''' <summary>
        ''' This property is write-only in this stub, unlike DevExpress, where Row.Visible can also
        ''' be read.
        ''' </summary>
        Public WriteOnly Property Visible As Boolean
            Set(value As Boolean)
                If value Then sheet.X.Row(index + 1).Unhide() Else sheet.X.Row(index + 1).Hide()
                sheet.Book.Touch()
            End Set
        End Property

        ''' <summary>Removes the row; the rows below move up.</summary>
        Public Sub Delete()
            sheet.X.Row(index + 1).Delete()
            sheet.Book.Touch()
        End Sub
    End Class
End Namespace
