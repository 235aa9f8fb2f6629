' Stand-in for the spreadsheet library's autofilter, data validation and search options, written from the Excel utility's calls.
Imports ClosedXML.Excel

Namespace DevExpress.Spreadsheet

    ''' <summary>
    ''' Only two operators here. DevExpress's FilterComparisonOperator also has NotEqual,
    ''' GreaterThan, LessThan and their OrEqual forms.
    ''' </summary>
    Public Enum FilterComparisonOperator
        Equal
        Contains
    End Enum

    ''' <summary>
    ''' Only List here. DevExpress's DataValidationType also has AnyValue, WholeNumber, Decimal,
    ''' Date, Time, TextLength and Custom.
    ''' </summary>
    Public Enum DataValidationType
        List
    End Enum

    Public Enum SearchBy
        Rows
        Columns
    End Enum

    Public Enum SearchIn
        Values
        ValuesAndFormulas
    End Enum

    Public Class SearchOptions
        Public Property SearchBy As SearchBy
        Public Property SearchIn As SearchIn
        Public Property MatchEntireCellContents As Boolean
    End Class

    ''' <summary>A filter criterion: a text (with * and ? wildcards), a number, or blank cells.</summary>
    Public Class FilterValue
        Friend ReadOnly Text As String
        Friend ReadOnly Number As Double?

        Private Sub New(text As String, number As Double?)
            Me.Text = text
            Me.Number = number
        End Sub

        Public Shared ReadOnly FilterByBlank As New FilterValue(Nothing, Nothing)

        Public Shared Widening Operator CType(text As String) As FilterValue
            Return New FilterValue(If(text, ""), Nothing)
        End Operator

        Public Shared Widening Operator CType(number As Double) As FilterValue
            Return New FilterValue(number.ToString(Globalization.CultureInfo.InvariantCulture), number)
        End Operator

        Friend Function Matches(c As IXLCell, op As FilterComparisonOperator) As Boolean
            Dim shown = Range.CellText(c).Trim()
            If Text Is Nothing Then Return shown = ""
            If Number.HasValue AndAlso c.Value.IsUnifiedNumber AndAlso c.Value.GetUnifiedNumber() = Number.Value Then Return True
            Dim pattern = Text.ToUpperInvariant().Replace("[", "[[]").Replace("#", "[#]")
            If op = FilterComparisonOperator.Contains AndAlso Not pattern.Contains("*") Then pattern = "*" & pattern & "*"
            Return shown.ToUpperInvariant() Like pattern
        End Function
    End Class

    ''' <summary>Filters the rows under the header row of the range it is applied to, by hiding the rows that do not match.</summary>
    Public Class SheetAutoFilter
        Private ReadOnly sheet As Worksheet
        Friend Area As Range
        Private ReadOnly criteria As New Dictionary(Of Integer, Func(Of IXLCell, Boolean))
        Private ReadOnly hidden As New List(Of Integer)

        Friend Sub New(sheet As Worksheet)
            Me.sheet = sheet
        End Sub

        ''' <summary>A one-row range is the header: the filter takes the rows below it down to the last row with data.</summary>
        Public Sub Apply(range As Range)
            Disable()
            Dim bottom = range.R2
            If range.R1 = range.R2 Then bottom = Math.Max(range.R1, sheet.GetDataRange().R2)
            Area = Spreadsheet.Range.Make(sheet, range.R1, range.C1, bottom, range.C2)
            Area.X().SetAutoFilter()
        End Sub

        Public Sub Disable()
            For Each r In hidden
                sheet.X.Row(r + 1).Unhide()
            Next
            hidden.Clear()
            criteria.Clear()
            If sheet.X.AutoFilter.IsEnabled Then sheet.X.AutoFilter.Range.SetAutoFilter(False)
            Area = Nothing
            sheet.Book.Touch()
        End Sub

        Public ReadOnly Property Columns As AutoFilterColumnCollection
            Get
                Return New AutoFilterColumnCollection(Me)
            End Get
        End Property

        Public ReadOnly Property SortState As SortState
            Get
                Return New SortState(Me)
            End Get
        End Property

        Friend Sub SetCriterion(offset As Integer, test As Func(Of IXLCell, Boolean))
            criteria(offset) = test
            For r As Integer = Area.R1 + 1 To Area.R2
                Dim row = r
                Dim show = criteria.All(Function(k) k.Value(sheet.X.Cell(row + 1, Area.C1 + k.Key + 1)))
                If show AndAlso hidden.Remove(r) Then sheet.X.Row(r + 1).Unhide()
                If Not show AndAlso Not hidden.Contains(r) AndAlso Not sheet.X.Row(r + 1).IsHidden Then
                    sheet.X.Row(r + 1).Hide()
                    hidden.Add(r)
                End If
            Next
            sheet.Book.Touch()
        End Sub
    End Class

    Public Class AutoFilterColumnCollection
        Private ReadOnly filter As SheetAutoFilter

        Friend Sub New(filter As SheetAutoFilter)
            Me.filter = filter
        End Sub

        ''' <summary>The column at this offset from the filter range's first column.</summary>
        Default Public ReadOnly Property Item(offset As Integer) As AutoFilterColumn
            Get
                Return New AutoFilterColumn(filter, offset)
            End Get
        End Property
    End Class

    Public Class AutoFilterColumn
        Private ReadOnly filter As SheetAutoFilter
        Private ReadOnly offset As Integer

        Friend Sub New(filter As SheetAutoFilter, offset As Integer)
            Me.filter = filter
            Me.offset = offset
        End Sub

        ''' <summary>Shows the rows whose cell matches the first criterion or (criterionAnd: and) the second.</summary>
        Public Sub ApplyCustomFilter(criterion1 As FilterValue, operator1 As FilterComparisonOperator, criterion2 As FilterValue, operator2 As FilterComparisonOperator, Optional criterionAnd As Boolean = False)
            filter.SetCriterion(offset, Function(c)
                                            Dim a = criterion1.Matches(c, operator1)
                                            Dim b = criterion2.Matches(c, operator2)
                                            Return If(criterionAnd, a And b, a Or b)
                                        End Function)
        End Sub
    End Class

    Public Class SortState
        Private ReadOnly filter As SheetAutoFilter

        Friend Sub New(filter As SheetAutoFilter)
            Me.filter = filter
        End Sub

        ''' <summary>Sorts the filter's rows under the header by the column at this offset.</summary>
        Public Sub Sort(columnOffset As Integer, descending As Boolean)
            Dim a = filter.Area
            If a Is Nothing OrElse a.R2 <= a.R1 Then Return
            Range.Make(a.Sheet, a.R1 + 1, a.C1, a.R2, a.C2).X().Sort(columnOffset + 1, If(descending, XLSortOrder.Descending, XLSortOrder.Ascending), False, True)
            a.Sheet.Book.Touch()
        End Sub
    End Class

    ''' <summary>The source of a list: its items, or a range holding them.</summary>
    Public Class ValueObject
        Friend ReadOnly Formula As String

        Private Sub New(formula As String)
            Me.Formula = formula
        End Sub

        Public Shared Widening Operator CType(items As String) As ValueObject
            Return New ValueObject("""" & items & """")
        End Operator

        Public Shared Function FromRange(source As Range) As ValueObject
            Return New ValueObject("$" & Range.ColumnName(source.C1) & "$" & (source.R1 + 1) & ":$" & Range.ColumnName(source.C2) & "$" & (source.R2 + 1))
        End Function
    End Class

    Public Class DataValidationCollection
        Private ReadOnly sheet As Worksheet

        Friend Sub New(sheet As Worksheet)
            Me.sheet = sheet
        End Sub

        ''' <summary>
        ''' type is ignored: this stub always makes a list validation, whereas DevExpress adds a
        ''' validation of the type given.
        ''' </summary>
        Public Sub Add(range As Range, type As DataValidationType, criteria As ValueObject)
            range.X().CreateDataValidation().List(criteria.Formula, True)
            sheet.Book.Touch()
        End Sub

        ''' <summary>Removes the validation from these cells (ClosedXML cuts them out of the rules that cover them).</summary>
        Public Sub Clear(range As Range)
            Dim cut = range.X().CreateDataValidation()
            sheet.X.DataValidations.Delete(Function(d) d Is cut)
            sheet.Book.Touch()
        End Sub

        ''' <summary>The items of the list validation on a cell, or Nothing.</summary>
        Friend Function ListItems(row As Integer, column As Integer) As List(Of String)
            Dim c = sheet.X.Cell(row + 1, column + 1)
            If Not c.HasDataValidation Then Return Nothing
            Dim dv = c.GetDataValidation()
            If dv.AllowedValues <> XLAllowedValues.List Then Return Nothing
            If dv.Value.StartsWith("""") Then Return dv.Value.Trim(""""c).Split(","c).ToList()
            Try
                Dim reference = dv.Value.TrimStart("="c)
                Dim source = If(reference.Contains("!"), sheet.X.Workbook.Range(reference), sheet.X.Range(reference.Replace("$", "")))
                Return source.Cells().Select(Function(x) Range.CellText(x)).ToList()
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
    End Class
End Namespace
