' Holds seven independent values as get/set properties, each backed by a private field, with no
' validation or logic linking one value to another.
Imports System.Windows.Forms
Imports DevExpress.Data.Filtering
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet

Public Class ClassData

    ''' <summary>
    ''' Each string field is initialised when declared, so a getter called before any set returns
    ''' that value, not Nothing; setters store what they get unchanged, so Nothing can still be
    ''' assigned.
    ''' </summary>
    Private _TextFileData As String = ""
    Public Property TextFileData() As String
        Get
            Return _TextFileData
        End Get
        Set(ByVal value As String)
            _TextFileData = value
        End Set
    End Property

    Private _FormType As String = ""
    Public Property FormType() As String
        Get
            Return _FormType
        End Get
        Set(ByVal value As String)
            _FormType = value
        End Set
    End Property

    Private _FormName As String = ""
    Public Property FormName() As String
        Get
            Return _FormName
        End Get
        Set(ByVal value As String)
            _FormName = value
        End Set
    End Property
    Private _HashValue As String = ""
    Public Property HashValue() As String
        Get
            Return _HashValue
        End Get
        Set(ByVal value As String)
            _HashValue = value
        End Set
    End Property
    ''' <summary>
    ''' Year and period are kept as free text; nothing here checks their format or that they agree.
    ''' </summary>
    Private _strFinYear As String = ""
    Public Property strFinYear() As String
        Get
            Return _strFinYear
        End Get
        Set(ByVal value As String)
            _strFinYear = value
        End Set
    End Property
    Private _QtrPeriod As String = ""
    Public Property QtrPeriod() As String
        Get
            Return _QtrPeriod
        End Get
        Set(ByVal value As String)
            _QtrPeriod = value
        End Set
    End Property

    ''' <summary>
    ''' Starts False, so a new instance reports False until set.
    ''' </summary>
    Private _BookEntry As Boolean = False
    Public Property BookEntry() As Boolean
        Get
            Return _BookEntry
        End Get
        Set(ByVal value As Boolean)
            _BookEntry = value
        End Set
    End Property
End Class
