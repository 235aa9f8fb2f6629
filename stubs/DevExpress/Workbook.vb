' Stand-in for the spreadsheet library's workbook, written from the Excel utility's calls; ClosedXML reads and writes the .xlsm file.
Imports ClosedXML.Excel
Imports DocumentFormat.OpenXml.Packaging

Namespace DevExpress.Utils
    Public Interface IBatchUpdateable
        Sub BeginUpdate()
        Sub EndUpdate()
    End Interface
End Namespace

Namespace DevExpress.Spreadsheet

    Public Enum DocumentFormat
        Xlsm
    End Enum

    Public Interface IWorkbook
        Inherits DevExpress.Utils.IBatchUpdateable
        ReadOnly Property Worksheets As WorksheetCollection
        ReadOnly Property Sheets As SheetCollection
        ReadOnly Property IsProtected As Boolean
        Sub Protect(password As String, lockStructure As Boolean, lockWindows As Boolean)
        Sub LoadDocument(fileName As String, format As DocumentFormat)
        Sub SaveDocument(fileName As String, format As DocumentFormat)
    End Interface

    Friend Class Workbook
        Implements IWorkbook

        Friend X As XLWorkbook
        Friend ReadOnly List As New List(Of Worksheet)
        Friend ActiveIndex As Integer
        ''' <summary>Goes up on every change; the control repaints when it has moved.</summary>
        Friend Version As Integer
        Private depth As Integer
        Friend Event Loaded As EventHandler

        Friend Sub New()
            CreateNew()
        End Sub

        Friend Sub Touch()
            Version += 1
        End Sub

        Friend Sub CreateNew()
            Dim book As New XLWorkbook()
            book.Worksheets.Add("Sheet1")
            Attach(book)
        End Sub

        Private Sub Attach(book As XLWorkbook)
            X = book
            List.Clear()
            For Each ws In book.Worksheets
                List.Add(New Worksheet(Me, ws))
            Next
            ActiveIndex = Math.Max(0, List.FindIndex(Function(s) s.X.TabActive))
            Touch()
        End Sub

        Public ReadOnly Property Worksheets As WorksheetCollection Implements IWorkbook.Worksheets
            Get
                Return New WorksheetCollection(Me)
            End Get
        End Property

        Public ReadOnly Property Sheets As SheetCollection Implements IWorkbook.Sheets
            Get
                Return New SheetCollection(Me)
            End Get
        End Property

        ''' <summary>
        ''' In this stub BeginUpdate only counts depth. Every change inside a batch still calls
        ''' Touch at once, and each EndUpdate touches again even when nested. DevExpress instead
        ''' holds redrawing until the outermost EndUpdate.
        ''' </summary>
        Public Sub BeginUpdate() Implements IWorkbook.BeginUpdate
            depth += 1
        End Sub

        ''' <summary>An EndUpdate without its BeginUpdate is ignored.</summary>
        Public Sub EndUpdate() Implements IWorkbook.EndUpdate
            depth = Math.Max(0, depth - 1)
            Touch()
        End Sub

        Public ReadOnly Property IsProtected As Boolean Implements IWorkbook.IsProtected
            Get
                Return X.IsProtected
            End Get
        End Property

        Public Sub Protect(password As String, lockStructure As Boolean, lockWindows As Boolean) Implements IWorkbook.Protect
            If X.IsProtected Then Return
            Dim allowed = XLWorkbookProtectionElements.Everything
            If lockStructure Then allowed = allowed And Not XLWorkbookProtectionElements.Structure
            If lockWindows Then allowed = allowed And Not XLWorkbookProtectionElements.Windows
            X.Protect(password, XLProtectionAlgorithm.Algorithm.SimpleHash, allowed)
        End Sub

        ''' <summary>
        ''' The format argument is ignored in this stub, and ClosedXML reads the package as it finds
        ''' it. DevExpress instead loads the file in the DocumentFormat it is given.
        ''' </summary>
        Public Sub LoadDocument(fileName As String, format As DocumentFormat) Implements IWorkbook.LoadDocument
            Attach(New XLWorkbook(fileName))
            ' The package keeps each sheet's code name (used by its macros); ClosedXML does not show it.
            Using doc = SpreadsheetDocument.Open(fileName, False)
                For Each s In doc.WorkbookPart.Workbook.Sheets.Elements(Of Global.DocumentFormat.OpenXml.Spreadsheet.Sheet)()
                    Dim props = CType(doc.WorkbookPart.GetPartById(s.Id.Value), WorksheetPart).Worksheet.SheetProperties
                    Dim sheet = Worksheets(s.Name.Value)
                    If sheet IsNot Nothing AndAlso props IsNot Nothing AndAlso props.CodeName IsNot Nothing Then sheet.CodeNameValue = props.CodeName.Value
                Next
            End Using
            RaiseEvent Loaded(Me, EventArgs.Empty)
        End Sub

        ''' <summary>Saves through ClosedXML, which keeps the parts it does not know (the macros) of the loaded file.</summary>
        Public Sub SaveDocument(fileName As String, format As DocumentFormat) Implements IWorkbook.SaveDocument
            ' The format argument is ignored here as well, and only X.SaveAs decides how the file
            ' is written.
            For i As Integer = 0 To List.Count - 1
                List(i).X.TabActive = (i = ActiveIndex)
                List(i).X.TabSelected = (i = ActiveIndex)
            Next
            X.SaveAs(fileName)
        End Sub
    End Class

    Public Class WorksheetCollection
        Private ReadOnly book As Workbook

        Friend Sub New(book As Workbook)
            Me.book = book
        End Sub

        ''' <summary>The sheet of that name (any case), or Nothing.</summary>
        Default Public ReadOnly Property Item(name As String) As Worksheet
            Get
                Return book.List.Find(Function(s) String.Equals(s.Name, name, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As Worksheet
            Get
                Return book.List(index)
            End Get
        End Property

        Public Property ActiveWorksheet As Worksheet
            Get
                Return book.List(book.ActiveIndex)
            End Get
            Set(value As Worksheet)
                If book.List.Contains(value) Then book.ActiveIndex = book.List.IndexOf(value)
                book.Touch()
            End Set
        End Property
    End Class

    Public Class SheetCollection
        Private ReadOnly book As Workbook

        Friend Sub New(book As Workbook)
            Me.book = book
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return book.List.Count
            End Get
        End Property
    End Class
End Namespace
