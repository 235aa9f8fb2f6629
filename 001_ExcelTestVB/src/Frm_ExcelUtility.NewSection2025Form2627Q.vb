' Translates a section code given as text, such as "1004", into a provision reference string of
' the form "392(x)" or "393(x) [Table ...]". The lookup is one Select Case inside a private
' function of the form. It reads and writes no fields and needs no call order. Only the codes
' listed produce text, and any other input yields an empty string.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports BrasatiaDownload.Ext
Imports WatiN.Core
Imports WebControlCS
Imports DevExpress.Data.Filtering
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraSpreadsheet.Commands
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports Newtonsoft.Json
Imports BrasatiaDownload


Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The result comes from an exact string match on Section, so " 1020" or "1020 " would not
    ''' match and would fall through to the empty result. For example, "1020" returns "393(1) [Table
    ''' Sl. No. 5 (ii).D(a)]" and "9999" returns "".
    ''' </summary>
    Private Function NewSection2025_2627Q(ByVal Section As String) As String
        ' Starts empty so that an unmatched code, or an exception, makes the function return ""
        ' rather than Nothing.
        Dim str As String = ""
        Try
            ' The Select Case works on this copy, so Section itself is never altered.
            Dim calculatedSection As String = Section

            ' Update values based on conditions
            Select Case calculatedSection
                ' The 1004 code is the only one that maps to a 392 reference. Every other case
                ' maps to a 393(1), 393(2) or 393(3) reference.
                Case "1004"
                    str = "392(7)"
                Case "1019"
                    str = "393(1) [Table Sl. No. 5 (i)]"
                Case "1029"
                    str = "393(1) [Table Sl. No. 7]"
                Case "1020"
                    str = "393(1) [Table Sl. No. 5 (ii).D(a)]"
                Case "1021"
                    str = "393(1) [Table Sl. No. 5 (ii).D(b)]"
                Case "1022"
                    str = "393(1) [Table Sl. No. 5 (iii)]"
                Case "1058"
                    str = "393(3) [Table Sl. No. 1]"
                Case "1060"
                    str = "393(3) [Table Sl. No. 2]"
                Case "1062"
                    str = "393(3) [Table Sl. No. 3]"
                Case "1023"
                    str = "393(1) [Table Sl. No. 6 (i).D(a)]"
                Case "1024"
                    str = "393(1) [Table Sl. No. 6 (i).D(b)]"
                Case "1005"
                    str = "393(1) [Table Sl. No. 1 (i)]"
                Case "1030"
                    str = "393(1) [Table Sl. No. 8 (i)]"
                Case "1066"
                    str = "393(3) [Table Sl. No. 6]"
                Case "1063"
                    str = "393(3) [Table Sl. No. 4]"
                Case "1006"
                    str = "393(1) [Table Sl. No. 1 (ii)]"
                Case "1008"
                    str = "393(1) [Table Sl. No. 2 (ii).D(a)]"
                Case "1009"
                    str = "393(1) [Table Sl. No. 2 (ii).D(b)]"
                Case "1011"
                    str = "393(1) [Table: Sl. No. 3(ii)]"
                Case "1026"
                    str = "393(1) [Table Sl. No. 6 (iii).D(a)]"
                Case "1027"
                    str = "393(1) [Table Sl. No. 6 (iii).D(b)]"
                ' 1027 and 1028 both return the same text, as do the pairs 1014/1015, 1033/1034
                ' and 1037/1038. Callers therefore cannot recover the code from the returned
                ' string.
                Case "1028"
                    str = "393(1) [Table Sl. No. 6 (iii).D(b)]"
                Case "1013"
                    str = "393(1) [Table Sl. No. 4 (i)]"
                Case "1012"
                    str = "393(1) [Table Sl. No. 3 (iii)]"
                Case "1014"
                    str = "393(1) [Table Sl. No. 4 (ii)]"
                Case "1015"
                    str = "393(1) [Table Sl. No. 4 (ii)]"
                Case "1017"
                    str = "393(1) [Table Sl. No. 4 (iii)]"
                Case "1018"
                    str = "393(1) [Table Sl. No. 4 (iv)]"
                Case "1064"
                    str = "393(3) [Table Sl. No. 5.D(a)]"
                Case "1065"
                    str = "393(3) [Table Sl. No. 5.D(b)]"
                Case "1035"
                    str = "393(1) [Table Sl. No. 8 (v)]"
                Case "1031"
                    str = "393(1) [Table Sl. No. 8 (ii)]"
                Case "1033"
                    str = "393(1) [Table Sl. No. 8 (iv)]"
                Case "1034"
                    str = "393(1) [Table Sl. No. 8 (iv)]"
                Case "1037"
                    str = "393(1) [Table Sl. No. 8 (vi)]"
                Case "1038"
                    str = "393(1) [Table Sl. No. 8 (vi)]"
                Case "1067"
                    str = "393(3) [Table Sl. No. 7]"
                ' The 393(2) results and the 1011 result are written as "Table:" with a colon,
                ' with no space after "No.". Code that parses or compares these strings must allow
                ' for both spellings.
                Case "1039"
                    str = "393(2) [Table: Sl. No.1]"
                Case "1044"
                    str = "393(2) [Table: Sl. No.5]"
                Case "1045"
                    str = "393(2) [Table: Sl. No.6.E(a)]"
                Case "1046"
                    str = "393(2) [Table: Sl. No.6.E(b)]"
                Case "1047"
                    str = "393(2) [Table: Sl. No.7]"
                Case "1048"
                    str = "393(2) [Table: Sl. No.8]"
                Case "1049"
                    str = "393(2) [Table: Sl. No.9]"
                Case "1040"
                    str = "393(2) [Table: Sl. No.2]"
                Case "1041"
                    str = "393(2) [Table: Sl. No.3]"
                Case "1043"
                    str = "393(2) [Table: Sl. No.4.E(b)]"
                Case "1057"
                    str = "393(2) [Table: Sl. No.17]"
                Case "1052"
                    str = "393(2) [Table: Sl. No.12]"
                Case "1053"
                    str = "393(2) [Table: Sl. No.13]"
                Case "1055"
                    str = "393(2) [Table: Sl. No.15]"
                Case "1056"
                    str = "393(2) [Table: Sl. No.16]"
            End Select
            ' Returns the mapped text, or "" when no Case matched, because Select Case has no Case
            ' Else here.
            Return str
        Catch ex As Exception
            ' Any exception is swallowed. The caller gets whatever str held at that moment, which
            ' is "" unless a Case had already assigned it.
            Return str
        End Try
    End Function

End Class
