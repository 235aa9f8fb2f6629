' Stand-in for Excel's automation interface (Microsoft.Office.Interop.Excel): the workbook file work is done by ClosedXML.
Imports ClosedXML.Excel

Namespace Global.Microsoft.Office.Interop.Excel

    Public Enum XlSheetVisibility
        xlSheetHidden = 0
        xlSheetVeryHidden = 2
        xlSheetVisible = -1
    End Enum

    Public Class Application
        ''' <summary>
        ''' DisplayAlerts is stored but never read in this stub, unlike Excel, which uses it to
        ''' decide whether to prompt on Quit, Close or overwriting a file.
        ''' </summary>
        Public Property DisplayAlerts As Boolean = True
        Public ReadOnly Property Workbooks As Workbooks
        Public Sub New()
            Workbooks = New Workbooks(Me)
        End Sub
        ''' <summary>Closes every workbook this instance opened, unsaved.</summary>
        Public Sub Quit()
            For Each wb As Workbook In Workbooks.Opened
                wb.Book.Dispose()
            Next
            Workbooks.Opened.Clear()
        End Sub
    End Class

    Public Class Workbooks
        Private ReadOnly App As Application
        Friend ReadOnly Opened As New List(Of Workbook)
        Friend Sub New(app As Application)
            Me.App = app
        End Sub
        Public Function Open(ByVal Filename As String) As Workbook
            Dim wb As New Workbook(App, Filename)
            Opened.Add(wb)
            Return wb
        End Function
    End Class

    Public Interface _Workbook
        Sub Close(Optional SaveChanges As Object = Nothing, Optional Filename As Object = Nothing, Optional RouteWorkbook As Object = Nothing)
        Sub Unprotect(Optional Password As Object = Nothing)
    End Interface

    Public Class Workbook
        Implements _Workbook
        Friend ReadOnly Book As XLWorkbook
        Private FilePath As String
        Public ReadOnly Property Application As Application

        Friend Sub New(app As Application, path As String)
            Application = app
            FilePath = path
            If IO.Path.GetExtension(path).Equals(".csv", StringComparison.OrdinalIgnoreCase) Then
                Book = New XLWorkbook()
                Dim ws = Book.AddWorksheet("Sheet1")
                Dim r As Integer = 1
                For Each line As String In IO.File.ReadAllLines(path)
                    Dim c As Integer = 1
                    For Each v As String In line.Split(","c)
                        ' Every CSV field is stored as text, and the line is split at each comma
                        ' even inside quotes, unlike Excel, which honours quoted fields and
                        ' converts numbers and dates.
                        ws.Cell(r, c).Value = v
                        c += 1
                    Next
                    r += 1
                Next
            Else
                Book = New XLWorkbook(path)
            End If
        End Sub

        ''' <summary>A sheet by 1-based index or by name.</summary>
        Public ReadOnly Property Sheets(Optional Index As Object = Nothing) As Object
            Get
                If TypeOf Index Is String Then Return New Worksheet(Me, Book.Worksheet(CStr(Index)))
                Return New Worksheet(Me, Book.Worksheet(CInt(Index)))
            End Get
        End Property

        Public ReadOnly Property Worksheets(Optional Index As Object = Nothing) As Object
            Get
                Return Sheets(Index)
            End Get
        End Property

        Public Sub SaveAs(ByVal Filename As Object)
            FilePath = CStr(Filename)
            Book.SaveAs(FilePath)
        End Sub

        Public Sub Save()
            Book.SaveAs(FilePath)
        End Sub

        Public Sub Close(Optional SaveChanges As Object = Nothing, Optional Filename As Object = Nothing, Optional RouteWorkbook As Object = Nothing) Implements _Workbook.Close
            ' Filename and RouteWorkbook are ignored in this stub, and an omitted SaveChanges just
            ' discards changes, whereas Excel asks the user when alerts are on.
            If SaveChanges IsNot Nothing AndAlso TypeOf SaveChanges Is Boolean AndAlso CBool(SaveChanges) Then Save()
            Book.Dispose()
        End Sub

        Public Sub Unprotect(Optional Password As Object = Nothing) Implements _Workbook.Unprotect
            If Book.IsProtected Then Book.Unprotect(CStr(Password))
        End Sub
    End Class

    Public Interface _Worksheet
        Sub Activate()
        Property Visible As XlSheetVisibility
        Sub Unprotect(Optional Password As Object = Nothing)
        Sub Protect(Optional Password As Object = Nothing, Optional DrawingObjects As Object = Nothing, Optional Contents As Object = Nothing,
                    Optional Scenarios As Object = Nothing, Optional UserInterfaceOnly As Object = Nothing, Optional AllowFormattingCells As Object = Nothing,
                    Optional AllowFormattingColumns As Object = Nothing, Optional AllowFormattingRows As Object = Nothing, Optional AllowInsertingColumns As Object = Nothing,
                    Optional AllowInsertingRows As Object = Nothing, Optional AllowInsertingHyperlinks As Object = Nothing, Optional AllowDeletingColumns As Object = Nothing,
                    Optional AllowDeletingRows As Object = Nothing, Optional AllowSorting As Object = Nothing, Optional AllowFiltering As Object = Nothing,
                    Optional AllowUsingPivotTables As Object = Nothing)
    End Interface

    Public Class Worksheet
        Implements _Worksheet
        Friend ReadOnly Sheet As IXLWorksheet
        Private ReadOnly Parent As Workbook

        Friend Sub New(parent As Workbook, sheet As IXLWorksheet)
            Me.Parent = parent
            Me.Sheet = sheet
        End Sub

        Public Property Name As String
            Get
                Return Sheet.Name
            End Get
            Set(value As String)
                Sheet.Name = value
            End Set
        End Property

        Public Sub Activate() Implements _Worksheet.Activate
            Sheet.SetTabActive()
            Sheet.Select()
        End Sub

        Public Property Visible As XlSheetVisibility Implements _Worksheet.Visible
            Get
                Select Case Sheet.Visibility
                    Case XLWorksheetVisibility.Hidden : Return XlSheetVisibility.xlSheetHidden
                    Case XLWorksheetVisibility.VeryHidden : Return XlSheetVisibility.xlSheetVeryHidden
                End Select
                Return XlSheetVisibility.xlSheetVisible
            End Get
            Set(value As XlSheetVisibility)
                Select Case value
                    Case XlSheetVisibility.xlSheetHidden
                        If Sheet.TabActive Then Sheet.TabActive = False
                        ' Nothing stops the last visible sheet from being hidden here, unlike
                        ' Excel, which raises an error in that case.
                        Sheet.Visibility = XLWorksheetVisibility.Hidden
                    Case XlSheetVisibility.xlSheetVeryHidden : Sheet.Visibility = XLWorksheetVisibility.VeryHidden
                    Case Else : Sheet.Visibility = XLWorksheetVisibility.Visible
                End Select
            End Set
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Sheet, Sheet.Range(1, 1, XLHelper.MaxRowNumber, XLHelper.MaxColumnNumber))
            End Get
        End Property

        Public Function Range(ByVal Cell1 As Object, Optional ByVal Cell2 As Object = Nothing) As Range
            If Cell2 Is Nothing Then Return New Range(Sheet, Sheet.Range(CStr(Cell1)))
            Return New Range(Sheet, Sheet.Range(CStr(Cell1) & ":" & CStr(Cell2)))
        End Function

        Public ReadOnly Property UsedRange As Range
            Get
                Dim used = Sheet.RangeUsed()
                If used Is Nothing Then Return New Range(Sheet, Sheet.Range(1, 1, 1, 1))
                ' The range always starts at A1 in this stub, unlike Excel, whose UsedRange starts
                ' at the first used cell: data only in C3:D5 gives A1:D5 here but C3:D5 in Excel.
                Return New Range(Sheet, Sheet.Range(1, 1, used.LastRow().RowNumber(), used.LastColumn().ColumnNumber()))
            End Get
        End Property

        Public Sub Unprotect(Optional Password As Object = Nothing) Implements _Worksheet.Unprotect
            If Sheet.IsProtected Then Sheet.Unprotect(CStr(Password))
        End Sub

        Public Sub Protect(Optional Password As Object = Nothing, Optional DrawingObjects As Object = Nothing, Optional Contents As Object = Nothing,
                           Optional Scenarios As Object = Nothing, Optional UserInterfaceOnly As Object = Nothing, Optional AllowFormattingCells As Object = Nothing,
                           Optional AllowFormattingColumns As Object = Nothing, Optional AllowFormattingRows As Object = Nothing, Optional AllowInsertingColumns As Object = Nothing,
                           Optional AllowInsertingRows As Object = Nothing, Optional AllowInsertingHyperlinks As Object = Nothing, Optional AllowDeletingColumns As Object = Nothing,
                           Optional AllowDeletingRows As Object = Nothing, Optional AllowSorting As Object = Nothing, Optional AllowFiltering As Object = Nothing,
                           Optional AllowUsingPivotTables As Object = Nothing) Implements _Worksheet.Protect
            ' Every argument except Password is ignored in this stub, including UserInterfaceOnly
            ' and all the Allow options that Excel applies.
            If TypeOf Password Is String Then Sheet.Protect(CStr(Password)) Else Sheet.Protect()
        End Sub
    End Class

    Public Class Range
        Private ReadOnly Sheet As IXLWorksheet
        Friend ReadOnly Cells As IXLRange

        Friend Sub New(sheet As IXLWorksheet, cells As IXLRange)
            Me.Sheet = sheet
            Me.Cells = cells
        End Sub

        ''' <summary>A cell of the range, by 1-based row and column, as a one-cell range.</summary>
        Default Public Property Item(ByVal RowIndex As Object, Optional ByVal ColumnIndex As Object = Nothing) As Object
            Get
                Return New Range(Sheet, Cells.Cell(CInt(RowIndex), CInt(ColumnIndex)).AsRange())
            End Get
            Set(value As Object)
                Dim target = Cells.Cell(CInt(RowIndex), CInt(ColumnIndex))
                If TypeOf value Is Range Then value = DirectCast(value, Range).Value
                SetCell(target, value)
            End Set
        End Property

        ''' <summary>The value of the first cell; setting it fills every cell of the range.</summary>
        Public Property Value As Object
            Get
                Dim c = Cells.FirstCell()
                If c.Value.IsBlank Then Return Nothing
                If c.Value.IsNumber Then Return c.Value.GetNumber()
                If c.Value.IsBoolean Then Return c.Value.GetBoolean()
                If c.Value.IsDateTime Then Return c.Value.GetDateTime()
                Return c.Value.ToString()
            End Get
            Set(value As Object)
                For Each c In Cells.Cells()
                    SetCell(c, value)
                Next
            End Set
        End Property

        Private Shared Sub SetCell(c As IXLCell, value As Object)
            If value Is Nothing Then
                c.Value = Blank.Value
            ElseIf TypeOf value Is Date Then
                c.Value = CDate(value)
            ElseIf TypeOf value Is Boolean Then
                c.Value = CBool(value)
            ElseIf IsNumeric(value) AndAlso Not TypeOf value Is String Then
                c.Value = CDbl(value)
            Else
                ' A string stays text in this stub, whereas Excel parses a string assigned to
                ' Value, so "12" becomes the number 12 there.
                c.Value = CStr(value)
            End If
        End Sub

        Public ReadOnly Property Rows As Range
            Get
                Return Me
            End Get
        End Property

        ''' <summary>Number of rows (the only count the program reads, through Rows.Count).</summary>
        Public ReadOnly Property Count As Integer
            Get
                ' Excel's Range.Count is the number of cells, so for a two-column range of three
                ' rows Excel gives 6 where this stub gives 3.
                Return Cells.RowCount()
            End Get
        End Property

        Public Sub Copy(Optional ByVal Destination As Object = Nothing)
            Dim dest = DirectCast(Destination, Range)
            Dim origin = dest.Cells.FirstCell()
            For r As Integer = 1 To Cells.RowCount()
                For c As Integer = 1 To Cells.ColumnCount()
                    Cells.Cell(r, c).CopyTo(dest.Sheet.Cell(origin.Address.RowNumber + r - 1, origin.Address.ColumnNumber + c - 1))
                Next
            Next
        End Sub

        Public ReadOnly Property Interior As Interior
            Get
                Return New Interior(Cells)
            End Get
        End Property
    End Class

    Public Class Interior
        Private ReadOnly Cells As IXLRange
        Friend Sub New(cells As IXLRange)
            Me.Cells = cells
        End Sub
        ''' <summary>Fill colour as an RGB value (red in the low byte).</summary>
        Public Property Color As Object
            Get
                Dim c = Cells.FirstCell().Style.Fill.BackgroundColor.Color
                Return c.R Or (CInt(c.G) << 8) Or (CInt(c.B) << 16)
            End Get
            Set(value As Object)
                Dim v As Integer = CInt(value)
                Cells.Style.Fill.BackgroundColor = XLColor.FromArgb(v And &HFF, (v >> 8) And &HFF, (v >> 16) And &HFF)
            End Set
        End Property
    End Class

End Namespace
