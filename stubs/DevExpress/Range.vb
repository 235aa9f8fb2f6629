' Stand-in for the spreadsheet library's ranges and cells, written from the Excel utility's calls; ClosedXML holds the data.
Imports System.Globalization
Imports ClosedXML.Excel

Namespace DevExpress.Spreadsheet

    ''' <summary>
    ''' Only these two members are declared. DevExpress's PasteSpecial also has members for formats,
    ''' borders and other parts of a cell, so CopyFrom here can copy only values or formulas.
    ''' </summary>
    Public Enum PasteSpecial
        Values
        Formulas
    End Enum

    ''' <summary>
    ''' Only Right is declared, while DevExpress's enumeration also has General, Left, Center and
    ''' others. Alignment.Horizontal passes a value to ClosedXML by its name.
    ''' </summary>
    Public Enum SpreadsheetHorizontalAlignment
        Right
    End Enum

    ''' <summary>
    ''' Only Font is declared, whereas DevExpress's Formatting also exposes members such as
    ''' Alignment, Borders, Fill and Protection.
    ''' </summary>
    Public Interface Formatting
        ReadOnly Property Font As SpreadsheetFont
    End Interface

    ''' <summary>A block of cells (zero-based, inclusive). Every range handed out is a CellRange, and a single cell is a Cell.</summary>
    Public MustInherit Class Range
        Implements Formatting

        Friend ReadOnly Sheet As Worksheet
        Friend ReadOnly R1, C1, R2, C2 As Integer

        Friend Sub New(sheet As Worksheet, r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer)
            Me.Sheet = sheet : Me.R1 = r1 : Me.C1 = c1 : Me.R2 = r2 : Me.C2 = c2
        End Sub

        Friend Shared Function Make(sheet As Worksheet, r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer) As CellRange
            If r1 = r2 AndAlso c1 = c2 Then Return New Cell(sheet, r1, c1)
            Return New CellRange(sheet, r1, c1, r2, c2)
        End Function

        Friend Function X() As IXLRange
            Return Sheet.X.Range(R1 + 1, C1 + 1, R2 + 1, C2 + 1)
        End Function

        Friend Function First() As IXLCell
            Return Sheet.X.Cell(R1 + 1, C1 + 1)
        End Function

        Friend Function Changed() As Range
            Sheet.Book.Touch()
            Return Me
        End Function

        Public ReadOnly Property TopRowIndex As Integer
            Get
                Return R1
            End Get
        End Property

        Public ReadOnly Property BottomRowIndex As Integer
            Get
                Return R2
            End Get
        End Property

        Public ReadOnly Property LeftColumnIndex As Integer
            Get
                Return C1
            End Get
        End Property

        Public ReadOnly Property RightColumnIndex As Integer
            Get
                Return C2
            End Get
        End Property

        Public Function IsIntersecting(other As Range) As Boolean
            Return other.Sheet Is Sheet AndAlso other.R1 <= R2 AndAlso R1 <= other.R2 AndAlso other.C1 <= C2 AndAlso C1 <= other.C2
        End Function

        Public Function GetReferenceA1() As String
            Dim a As String = ColumnName(C1) & (R1 + 1)
            If R1 = R2 AndAlso C1 = C2 Then Return a
            Return a & ":" & ColumnName(C2) & (R2 + 1)
        End Function

        Public Function GetRangeWithAbsoluteReference() As CellRange
            Return Make(Sheet, R1, C1, R2, C2)
        End Function

        Friend Shared Function ColumnName(col As Integer) As String
            Return XLHelper.GetColumnLetterFromNumber(col + 1)
        End Function

        ''' <summary>The text shown in the cell, formatted by its number format.</summary>
        Public ReadOnly Property DisplayText As String
            Get
                Return CellText(First())
            End Get
        End Property

        Friend Shared Function CellText(c As IXLCell) As String
            Try
                Return c.GetFormattedString(CultureInfo.GetCultureInfo("en-US"))
            Catch
                Return c.CachedValue.ToString(CultureInfo.GetCultureInfo("en-US"))
            End Try
        End Function

        Public Property Value As CellValue
            Get
                Try
                    Return New CellValue(First().Value)
                Catch
                    Return New CellValue(First().CachedValue)
                End Try
            End Get
            Set(v As CellValue)
                SetValue(v)
            End Set
        End Property

        Public Sub SetValue(value As Object)
            Dim v As XLCellValue = ToXL(value)
            For r As Integer = R1 To R2
                For c As Integer = C1 To C2
                    Sheet.X.Cell(r + 1, c + 1).Value = v
                Next
            Next
            Changed()
        End Sub

        Friend Shared Function ToXL(value As Object) As XLCellValue
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return Blank.Value
            If TypeOf value Is CellValue Then Return DirectCast(value, CellValue).V
            If TypeOf value Is String OrElse TypeOf value Is Char Then
                Dim s As String = value.ToString()
                If s = "" Then Return Blank.Value
                Return s
            End If
            If TypeOf value Is Boolean Then Return CBool(value)
            If TypeOf value Is Date Then Return CDate(value)
            If TypeOf value Is IConvertible AndAlso Not TypeOf value Is [Enum] Then
                Try
                    Return Convert.ToDouble(value, CultureInfo.InvariantCulture)
                Catch
                End Try
            End If
            Return value.ToString()
        End Function

        ''' <summary>Read: "=" and the formula of the first cell, or its value. Write: relative references shift per cell.</summary>
        Public Property Formula As String
            Get
                Dim c = First()
                If c.HasFormula Then Return "=" & c.FormulaA1
                Return Value.ToString()
            End Get
            Set(v As String)
                Dim c = First()
                c.FormulaA1 = v
                If R1 <> R2 OrElse C1 <> C2 Then X().FormulaR1C1 = c.FormulaR1C1
                Changed()
            End Set
        End Property

        Public Sub CopyFrom(source As Range, pasteType As PasteSpecial)
            For r As Integer = 0 To R2 - R1
                For c As Integer = 0 To C2 - C1
                    Dim s = source.Sheet.X.Cell(source.R1 + 1 + r Mod (source.R2 - source.R1 + 1), source.C1 + 1 + c Mod (source.C2 - source.C1 + 1))
                    Dim t = Sheet.X.Cell(R1 + 1 + r, C1 + 1 + c)
                    If pasteType = PasteSpecial.Formulas AndAlso s.HasFormula Then
                        t.FormulaR1C1 = s.FormulaR1C1
                    Else
                        t.Value = s.Value
                    End If
                Next
            Next
            Changed()
        End Sub

        Public Sub Clear()
            X().Clear(XLClearOptions.All)
            Changed()
        End Sub

        Public Property NumberFormat As String
            Get
                Return First().Style.NumberFormat.Format
            End Get
            Set(v As String)
                X().Style.NumberFormat.Format = v
                Changed()
            End Set
        End Property

        ''' <summary>The fill colour; a colour read from a file comes back as the named colour of the same value, if there is one.</summary>
        Public Property FillColor As Color
            Get
                Dim f = First().Style.Fill
                If f.PatternType = XLFillPatternValues.None Then Return Color.Empty
                Return ToColor(f.BackgroundColor, Sheet.X.Workbook)
            End Get
            Set(v As Color)
                With X().Style.Fill
                    If v.IsEmpty Then
                        .PatternType = XLFillPatternValues.None
                    Else
                        .PatternType = XLFillPatternValues.Solid
                        .BackgroundColor = XLColor.FromArgb(v.ToArgb())
                    End If
                End With
                Changed()
            End Set
        End Property

        Private Shared known As Dictionary(Of Integer, KnownColor)

        Friend Shared Function ToColor(c As XLColor, book As XLWorkbook) As Color
            Dim argb As Integer
            Try
                If c.ColorType = XLColorType.Theme Then
                    argb = book.Theme.ResolveThemeColor(c.ThemeColor).Color.ToArgb()
                Else
                    argb = c.Color.ToArgb()
                End If
            Catch
                Return Color.Empty
            End Try
            If known Is Nothing Then
                Dim d As New Dictionary(Of Integer, KnownColor)
                For Each k As KnownColor In [Enum].GetValues(GetType(KnownColor))
                    Dim kc = Color.FromKnownColor(k)
                    If Not kc.IsSystemColor AndAlso k <> KnownColor.Transparent AndAlso Not d.ContainsKey(kc.ToArgb()) Then d(kc.ToArgb()) = k
                Next
                known = d
            End If
            If known.ContainsKey(argb) Then Return Color.FromKnownColor(known(argb))
            Return Color.FromArgb(argb)
        End Function

        Public ReadOnly Property Font As SpreadsheetFont Implements Formatting.Font
            Get
                Return New SpreadsheetFont(Me)
            End Get
        End Property

        Public ReadOnly Property Protection As Protection
            Get
                Return New Protection(Me)
            End Get
        End Property

        Public ReadOnly Property Alignment As Alignment
            Get
                Return New Alignment(Me)
            End Get
        End Property
    End Class

    Public Class CellRange
        Inherits Range

        Friend Sub New(sheet As Worksheet, r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer)
            MyBase.New(sheet, r1, c1, r2, c2)
        End Sub
    End Class

    Public Class Cell
        Inherits CellRange

        Friend Sub New(sheet As Worksheet, row As Integer, col As Integer)
            MyBase.New(sheet, row, col, row, col)
        End Sub

        Public ReadOnly Property RowIndex As Integer
            Get
                Return R1
            End Get
        End Property

        Public ReadOnly Property ColumnIndex As Integer
            Get
                Return C1
            End Get
        End Property
    End Class

    Public Class SpreadsheetFont
        Private ReadOnly owner As Range

        Friend Sub New(owner As Range)
            Me.owner = owner
        End Sub

        ''' <summary>
        ''' This is write-only here and is the font's only property. DevExpress's SpreadsheetFont
        ''' can read the colour back and also has Bold, Name and Size.
        ''' </summary>
        Public WriteOnly Property Color As Color
            Set(v As Color)
                owner.X().Style.Font.FontColor = XLColor.FromArgb(v.ToArgb())
                owner.Changed()
            End Set
        End Property
    End Class

    Public Class Protection
        Private ReadOnly owner As Range

        Friend Sub New(owner As Range)
            Me.owner = owner
        End Sub

        Public Property Locked As Boolean
            Get
                Return owner.First().Style.Protection.Locked
            End Get
            Set(v As Boolean)
                ' Whole columns (e.g. "CP:CR") get a column style, as a cell-by-cell range would be slow.
                If owner.R1 = 0 AndAlso owner.R2 = 1048575 Then
                    owner.Sheet.X.Columns(owner.C1 + 1, owner.C2 + 1).Style.Protection.Locked = v
                Else
                    owner.X().Style.Protection.Locked = v
                End If
                owner.Changed()
            End Set
        End Property
    End Class

    Public Class Alignment
        Private ReadOnly owner As Range

        Friend Sub New(owner As Range)
            Me.owner = owner
        End Sub

        ''' <summary>
        ''' This is write-only, with no vertical alignment or wrapping. DevExpress's Alignment can
        ''' read the value back and also has Vertical and WrapText.
        ''' </summary>
        Public WriteOnly Property Horizontal As SpreadsheetHorizontalAlignment
            Set(v As SpreadsheetHorizontalAlignment)
                owner.X().Style.Alignment.Horizontal = CType([Enum].Parse(GetType(XLAlignmentHorizontalValues), v.ToString()), XLAlignmentHorizontalValues)
                owner.Changed()
            End Set
        End Property
    End Class

    ''' <summary>A cell's value: text, number, date, boolean, error or empty. Compares and converts like its text.</summary>
    Public Class CellValue
        Implements IConvertible

        ''' <summary>
        ''' The value is reachable only through ToString, the comparison operators and IConvertible.
        ''' DevExpress's CellValue also exposes it through members such as IsNumeric, NumericValue
        ''' and TextValue, which do not exist here.
        ''' </summary>
        Friend ReadOnly V As XLCellValue

        Friend Sub New(v As XLCellValue)
            Me.V = v
        End Sub

        Public Overrides Function ToString() As String
            If V.IsBlank Then Return ""
            If V.IsText Then Return V.GetText()
            If V.IsNumber Then Return V.GetNumber().ToString(CultureInfo.CurrentCulture)
            If V.IsBoolean Then Return V.GetBoolean().ToString()
            If V.IsDateTime Then Return V.GetDateTime().ToString(CultureInfo.CurrentCulture)
            Return V.ToString(CultureInfo.CurrentCulture)
        End Function

        Public Shared Widening Operator CType(s As String) As CellValue
            Return New CellValue(Range.ToXL(s))
        End Operator

        Public Shared Widening Operator CType(d As Double) As CellValue
            Return New CellValue(d)
        End Operator

        Public Shared Operator =(a As CellValue, b As CellValue) As Boolean
            If a Is Nothing OrElse b Is Nothing Then Return a Is b
            If a.V.IsUnifiedNumber AndAlso b.V.IsUnifiedNumber Then Return a.V.GetUnifiedNumber() = b.V.GetUnifiedNumber()
            Return a.ToString() = b.ToString()
        End Operator

        Public Shared Operator <>(a As CellValue, b As CellValue) As Boolean
            Return Not a = b
        End Operator

        Public Overrides Function Equals(obj As Object) As Boolean
            Return TypeOf obj Is CellValue AndAlso Me = DirectCast(obj, CellValue)
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return ToString().GetHashCode()
        End Function

        Private Function Num() As Double
            If V.IsUnifiedNumber Then Return V.GetUnifiedNumber()
            If V.IsBoolean Then Return If(V.GetBoolean(), 1, 0)
            If V.IsBlank Then Return 0
            Return Double.Parse(ToString(), CultureInfo.CurrentCulture)
        End Function

        Public Function GetTypeCode() As TypeCode Implements IConvertible.GetTypeCode
            If V.IsNumber Then Return TypeCode.Double
            If V.IsBoolean Then Return TypeCode.Boolean
            If V.IsDateTime Then Return TypeCode.DateTime
            Return TypeCode.String
        End Function

        Private Function ToBoolean(provider As IFormatProvider) As Boolean Implements IConvertible.ToBoolean
            If V.IsBoolean Then Return V.GetBoolean()
            Return Num() <> 0
        End Function

        Private Function ToChar(provider As IFormatProvider) As Char Implements IConvertible.ToChar
            Return Convert.ToChar(ToString())
        End Function

        Private Function ToSByte(provider As IFormatProvider) As SByte Implements IConvertible.ToSByte
            Return Convert.ToSByte(Num())
        End Function

        Private Function ToByte(provider As IFormatProvider) As Byte Implements IConvertible.ToByte
            Return Convert.ToByte(Num())
        End Function

        Private Function ToInt16(provider As IFormatProvider) As Short Implements IConvertible.ToInt16
            Return Convert.ToInt16(Num())
        End Function

        Private Function ToUInt16(provider As IFormatProvider) As UShort Implements IConvertible.ToUInt16
            Return Convert.ToUInt16(Num())
        End Function

        Private Function ToInt32(provider As IFormatProvider) As Integer Implements IConvertible.ToInt32
            Return Convert.ToInt32(Num())
        End Function

        Private Function ToUInt32(provider As IFormatProvider) As UInteger Implements IConvertible.ToUInt32
            Return Convert.ToUInt32(Num())
        End Function

        Private Function ToInt64(provider As IFormatProvider) As Long Implements IConvertible.ToInt64
            Return Convert.ToInt64(Num())
        End Function

        Private Function ToUInt64(provider As IFormatProvider) As ULong Implements IConvertible.ToUInt64
            Return Convert.ToUInt64(Num())
        End Function

        Private Function ToSingle(provider As IFormatProvider) As Single Implements IConvertible.ToSingle
            Return CSng(Num())
        End Function

        Private Function ToDouble(provider As IFormatProvider) As Double Implements IConvertible.ToDouble
            Return Num()
        End Function

        Private Function ToDecimal(provider As IFormatProvider) As Decimal Implements IConvertible.ToDecimal
            Return CDec(Num())
        End Function

        Private Function ToDateTime(provider As IFormatProvider) As Date Implements IConvertible.ToDateTime
            If V.IsDateTime Then Return V.GetDateTime()
            If V.IsNumber Then Return Date.FromOADate(V.GetNumber())
            Return Date.Parse(ToString(), CultureInfo.CurrentCulture)
        End Function

        Private Function ToString1(provider As IFormatProvider) As String Implements IConvertible.ToString
            Return ToString()
        End Function

        Private Function ToType(conversionType As Type, provider As IFormatProvider) As Object Implements IConvertible.ToType
            If conversionType Is GetType(Object) OrElse conversionType Is GetType(CellValue) Then Return Me
            Return Convert.ChangeType(Me, conversionType, provider)
        End Function
    End Class
End Namespace
