' Adds to the form a lookup that turns a numeric code string into its "394(1) [Table ...]" label,
' returning an empty string for codes it does not know.
Imports WebControlCS.PreferentailMatchingMethods
Imports WebControlCS
Imports Microsoft.Office.Interop
Imports WatiN.Core
Imports WatiN.Core.DialogHandlers
Imports Microsoft.Office.Interop.Excel
Imports ClosedXML.Excel
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Web
Imports Newtonsoft.Json
Imports System.Web.Script.Serialization
Imports MySql.Data.MySqlClient
Imports Newtonsoft.Json.Linq
Imports System.Security.Cryptography
Imports CefSharp
Imports CefSharp.WinForms
Imports MshtmlDialogHandling
Imports BrasatiaDownload.Ext
Imports WatiN.Core.Native.Windows
Imports WatiN.Core.Native.InternetExplorer
Imports System.Xml.Serialization
Imports ExcelTestVB.Frm_ExcelUtility
Imports ExcelTestVB.Frm_LoadDataExcel
Imports DevExpress.Spreadsheet
Imports ExcelTestVB.BrasatiaEnum
Imports ExcelTestVB.GoogleSearch
Imports DevExpress.Data.Mask
Imports AxWMPLib

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form


    Private Function NewSection2025_Form27EQ(Section As String) As String
        ' Trimming lets " 1070 " match "1070"; a Nothing argument throws here, before the Try, so
        ' the caller sees the exception.
        Section = Section.Trim

        Try
            Select Case Section
                Case "1068"
                    Return "394(1) [Table: Sl. No. 1]"
                Case "1069"
                    Return "394(1) [Table: Sl. No. 2]"
                ' Several codes share one label, e.g. "1071" returns "394(1) [Table: Sl. No. 3]".
                Case "1070", "1071", "1072"
                    Return "394(1) [Table: Sl. No. 3]"
                Case "1073"
                    Return "394[Table: Sl. No. 2 No(1)"
                Case "1074"
                    Return "394(1) [Table Sl.No. 5]"
                Case "1075"
                    Return "394(1) [Table Sl.No. 6.D(a)]"
                ' All ten codes from 1076 through 1085 map to the same 6.D(b) label.
                Case "1076", "1077", "1078", "1079", "1080", "1081", "1082", "1083", "1084", "1085"
                    Return "394(1) [Table Sl.No. 6.D(b)]"
                Case "1086"
                    Return "394(1) [Table Sl.No. 7.D(a)]"
                Case "1087"
                    Return "394(1) [Table Sl.No. 7.D(b)]"
                Case "1088"
                    Return "394(1) [Table Sl.No. 8.D(a)]"
                ' "1089" is not listed, so it falls to Case Else.
                Case "1090", "1091", "1092"
                    Return "394(1) [Table Sl.No. 9]"
                ' Unmatched codes return "" rather than Nothing, so callers can test for an empty
                ' string.
                Case Else
                    Return ""
            End Select
        Catch ex As Exception
            ' Any exception raised inside the Try also yields "", the same as an unmatched code.
            Return ""
        End Try

    End Function


End Class
