Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Management
Imports Microsoft.Win32
Imports System.Threading.Thread
Imports WebControlCS
Imports ExcelTestVB.GlobalUpdate
Imports System.Net.Http.Headers
Imports System.Net.Http
Imports System.Web.Script.Serialization
Imports Newtonsoft
Imports System.Web
Imports ExcelVBFormat

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ' Duplicate field, left out of the build: the built declaration is NewSectionColno in Frm_ExcelUtility.NewAndVariables.vb.
#If False Then
    ''' <summary>
    ''' Rewrites one row of a non-resident payment return sheet so that an old tax section becomes
    ''' its new section text and payment code. The new text goes in column index 1 and the payment
    ''' code in column index 2. For 196B and 196C the choice depends on a rate read from column 8 +
    ''' NewSectionColno. The caller passes the row and the old section, and gets True, or False if
    ''' any exception occurs. NewSectionColno is an offset shared at form level and must be set
    ''' before rows carrying 196B or 196C are processed; at its default of 0 the rate is read from
    ''' column index 8, and at 2 it is read from column index 10.
    ''' </summary>
    Dim NewSectionColno As Integer
#End If

#Region "2025 Form27Q"
    'Incometax Amendments Eff 1stApr,2024 & 1st Apr,2025.Applicable w.e.f. 01-04-2025 in form27Q
    Private Function GetNewSection2025_Form27Q(ByVal R As Double, ByVal Section As String, ByRef sheet As DevExpress.Spreadsheet.Worksheet) As Boolean
        ' Any exception returns False, but cells written before the failure keep their new values,
        ' because SetValue acts on the sheet at once.
        Try
            ' Section is matched against the labels as passed in, with no trimming. A value with
            ' no matching label, including an empty string, writes nothing and still returns True.
            Select Case Section
                Case "192A"
                    ' Both sides are trimmed and uppercased, so a cell holding " 392(7) " or any
                    ' other casing of the target text counts as already converted.
                    If sheet.Cells(R, 1).DisplayText.Trim.ToUpper <> "392(7)".ToUpper Then
                        sheet.Cells(R, 1).SetValue("392(7)")
                        sheet.Cells(R, 2).SetValue("1004")
                    Else
                        ' Text already matches, so the cells are rewritten only when the code cell
                        ' differs. The net rule for every case of this shape is that both cells
                        ' are written whenever either one differs from its target. When both
                        ' already match, nothing is written.
                        If sheet.Cells(R, 2).DisplayText.Trim.ToUpper = "1004" Then

                        Else
                            sheet.Cells(R, 1).SetValue("392(7)")
                            sheet.Cells(R, 2).SetValue("1004")
                        End If
                    End If
                Case "194E"
                    ' Trace: "393(2) [table: sl. no.1]" uppercases to the same string as the
                    ' target, so control reaches the code check. If column index 2 holds "1039",
                    ' the row is left untouched. If it holds anything else, both cells are
                    ' rewritten.
                    If sheet.Cells(R, 1).DisplayText.Trim.ToUpper <> "393(2) [Table: Sl. No.1]".ToUpper Then
                        sheet.Cells(R, 1).SetValue("393(2) [Table: Sl. No.1]")
                        sheet.Cells(R, 2).SetValue("1039")
                    Else
                        If sheet.Cells(R, 2).DisplayText.Trim.ToUpper = "1039" Then

                        Else
                            sheet.Cells(R, 1).SetValue("393(2) [Table: Sl. No.1]")
                            sheet.Cells(R, 2).SetValue("1039")
                        End If
                    End If
                Case "194LB"
                    ' Uppercasing a code made only of digits changes nothing, so the code check is
                    ' a plain trimmed comparison.
                    If sheet.Cells(R, 1).DisplayText.Trim.ToUpper <> "393(2) [Table: Sl. No.5]".ToUpper Then
                        sheet.Cells(R, 1).SetValue("393(2) [Table: Sl. No.5]")
                        sheet.Cells(R, 2).SetValue("1044")
                    Else
                        If sheet.Cells(R, 2).DisplayText.Trim.ToUpper = "1044" Then

                        Else
                            sheet.Cells(R, 1).SetValue("393(2) [Table: Sl. No.5]")
                            sheet.Cells(R, 2).SetValue("1044")
                        End If
                    End If
                ' The parenthesised suffixes A, B and C are distinct case labels. "194LBA(A)" and
                ' "194LBA(B)" map to table entries 6.E(a) and 6.E(b), while "194LBA(C)" maps to
                ' entry 7.
                Case "194LBA(A)"
                    If sheet.Cells(R, 1).DisplayText.Trim.ToUpper <> "393(2) [Table: Sl. No.6.E(a)]".ToUpper Then
                        sheet.Cells(R, 1).SetValue("393(2) [Table: Sl. No.6.E(a)]")
                        sheet.Cells(R, 2).SetValue("1045")
                    Else
                        If sheet.Cells(R, 2).DisplayText.Trim.ToUpper = "1045" Then

                        Else
                            sheet.Cells(R, 1).SetValue("393(2) [Table: Sl. No.6.E(a)]")
                            sheet.Cells(R, 2).SetValue("1045")
                        End If
                    End If
                Case "194LBA(B)"
                    If sheet.Cells(R, 1).DisplayText.Trim.ToUpper <> "393(2) [Table: Sl. No.6.E(b)]".ToUpper Then
                        sheet.Cells(R, 1).SetValue("393(2) [Table: Sl. No.6.E(b)]")
                        sheet.Cells(R, 2).SetValue("1046")
                    Else
                        If sheet.Cells(R, 2).DisplayText.Trim.ToUpper = "1046" Then

                        Else
                            sheet.Cells(R, 1).SetValue("393(2) [Table: Sl. No.6.E(b)]")
                            sheet.Cells(R, 2).SetValue("1046")
                        End If
                    End If
                Case "194LBA(C)"
                    If sheet.Cells(R, 1).DisplayText.Trim.ToUpper <> "393(2) [Table: Sl. No.7]".ToUpper Then
                        sheet.Cells(R, 1).SetValue("393(2) [Table: Sl. No.7]")
                        sheet.Cells(R, 2).SetValue("1047")
                    Else
                        If sheet.Cells(R, 2).DisplayText.Trim.ToUpper = "1047" Then

                        Else
                            sheet.Cells(R, 1).SetValue("393(2) [Table: Sl. No.7]")
                            sheet.Cells(R, 2).SetValue("1047")
                        End If
                    End If
                ' 194LBB and 194LBC follow the same check-then-write shape, each with its own
                ' table entry and code.
                Case "194LBB"
                    If sheet.Cells(R, 1).DisplayText.Trim.ToUpper <> "393(2) [Table: Sl. No.8]".ToUpper Then
                        sheet.Cells(R, 1).SetValue("393(2) [Table: Sl. No.8]")
                        sheet.Cells(R, 2).SetValue("1048")
                    Else
                        If sheet.Cells(R, 2).DisplayText.Trim.ToUpper = "1048" Then

                        Else
                            sheet.Cells(R, 1).SetValue("393(2) [Table: Sl. No.8]")
                            sheet.Cells(R, 2).SetValue("1048")
                        End If
                    End If
                Case "194LBC"
                    If sheet.Cells(R, 1).DisplayText.Trim.ToUpper <> "393(2) [Table: Sl. No.9]".ToUpper Then
                        sheet.Cells(R, 1).SetValue("393(2) [Table: Sl. No.9]")
                        sheet.Cells(R, 2).SetValue("1049")
                    Else
                        If sheet.Cells(R, 2).DisplayText.Trim.ToUpper = "1049" Then

                        Else
                            sheet.Cells(R, 1).SetValue("393(2) [Table: Sl. No.9]")
                            sheet.Cells(R, 2).SetValue("1049")
                        End If
                    End If
                ' The three 194LC variants are told apart only by their trailing digit. Each one
                ' gets a separate table entry and code.
                Case "194LC1"
                    If sheet.Cells(R, 1).DisplayText.Trim.ToUpper <> "393(2) [Table: Sl. No.2]".ToUpper Then
                        sheet.Cells(R, 1).SetValue("393(2) [Table: Sl. No.2]")
                        sheet.Cells(R, 2).SetValue("1040")
                    Else
                        If sheet.Cells(R, 2).DisplayText.Trim.ToUpper = "1040" Then

                        Else
                            sheet.Cells(R, 1).SetValue("393(2) [Table: Sl. No.2]")
                            sheet.Cells(R, 2).SetValue("1040")
                        End If
                    End If
                Case "194LC2"
                    If sheet.Cells(R, 1).DisplayText.Trim.ToUpper <> "393(2) [Table: Sl. No.3]".ToUpper Then
                        sheet.Cells(R, 1).SetValue("393(2) [Table: Sl. No.3]")
                        sheet.Cells(R, 2).SetValue("1041")
                    Else
                        If sheet.Cells(R, 2).DisplayText.Trim.ToUpper = "1041" Then

                        Else
                            sheet.Cells(R, 1).SetValue("393(2) [Table: Sl. No.3]")
                            sheet.Cells(R, 2).SetValue("1041")
                        End If
                    End If
                Case "194LC3"
                    ' 194LC3 maps to table entry 4.E(b) with code 1043.
                    If sheet.Cells(R, 1).DisplayText.Trim.ToUpper <> "393(2) [Table: Sl. No.4.E(b)]".ToUpper Then
                        sheet.Cells(R, 1).SetValue("393(2) [Table: Sl. No.4.E(b)]")
                        sheet.Cells(R, 2).SetValue("1043")
                    Else
                        If sheet.Cells(R, 2).DisplayText.Trim.ToUpper = "1043" Then

                        Else
                            sheet.Cells(R, 1).SetValue("393(2) [Table: Sl. No.4.E(b)]")
                            sheet.Cells(R, 2).SetValue("1043")
                        End If
                    End If
                Case "194N"
                    ' "194N" and "194-N" below produce identical section text but different codes,
                    ' 1064 here and 1065 there. Only the spelling of the incoming Section decides
                    ' which code is written.
                    If sheet.Cells(R, 1).DisplayText.Trim.ToUpper <> "393(3) [Table: Sl. No. 5.D(b)]".ToUpper Then
                        sheet.Cells(R, 1).SetValue("393(3) [Table: Sl. No. 5.D(b)]")
                        sheet.Cells(R, 2).SetValue("1064")
                    Else
                        If sheet.Cells(R, 2).DisplayText.Trim.ToUpper = "1064" Then

                        Else
                            sheet.Cells(R, 1).SetValue("393(3) [Table: Sl. No. 5.D(b)]")
                            sheet.Cells(R, 2).SetValue("1064")
                        End If
                    End If
                Case "194-N"
                    ' If a row already reads 393(3) [Table: Sl. No. 5.D(b)] with code 1064 and
                    ' arrives as "194-N", the code check fails and the row is rewritten with 1065.
                    ' The reverse happens for "194N".
                    If sheet.Cells(R, 1).DisplayText.Trim.ToUpper <> "393(3) [Table: Sl. No. 5.D(b)]".ToUpper Then
                        sheet.Cells(R, 1).SetValue("393(3) [Table: Sl. No. 5.D(b)]")
                        sheet.Cells(R, 2).SetValue("1065")
                    Else
                        If sheet.Cells(R, 2).DisplayText.Trim.ToUpper = "1065" Then

                        Else
                            sheet.Cells(R, 1).SetValue("393(3) [Table: Sl. No. 5.D(b)]")
                            sheet.Cells(R, 2).SetValue("1065")
                        End If
                    End If
                Case "194T"
                    ' Unlike most cases, 194T maps into sub-section 393(3) rather than 393(2).
                    If sheet.Cells(R, 1).DisplayText.Trim.ToUpper <> "393(3) [Table: Sl. No.7]".ToUpper Then
                        sheet.Cells(R, 1).SetValue("393(3) [Table: Sl. No.7]")
                        sheet.Cells(R, 2).SetValue("1067")
                    Else
                        If sheet.Cells(R, 2).DisplayText.Trim.ToUpper = "1067" Then

                        Else
                            sheet.Cells(R, 1).SetValue("393(3) [Table: Sl. No.7]")
                            sheet.Cells(R, 2).SetValue("1067")
                        End If
                    End If
                Case "195"
                    ' 195 skips the comparison and always overwrites both cells, so any existing
                    ' text or code in them is replaced.
                    sheet.Cells(R, 1).SetValue("393(2) [Table: Sl. No.17]")
                    sheet.Cells(R, 2).SetValue("1057")
                Case "196B"
                    ' The rate cell's display text is converted by UtilityFunction.DBNullTodouble
                    ' and compared with 10 inclusively. Example: a rate of 10 selects Sl. No. 11
                    ' with code 1051, and a rate of 20 selects Sl. No.12 with code 1052. The cells
                    ' are written without first checking their current contents.
                    If UtilityFunction.DBNullTodouble(sheet.Cells(R, 8 + NewSectionColno).DisplayText) <= 10 Then
                        sheet.Cells(R, 1).SetValue("393(2) [Table: Sl. No.  11]")
                        sheet.Cells(R, 2).SetValue("1051")
                    Else
                        sheet.Cells(R, 1).SetValue("393(2) [Table: Sl. No.12]")
                        sheet.Cells(R, 2).SetValue("1052")
                    End If
                Case "196C"
                    ' 196C uses the same rate split at 10 as 196B. A rate of 5 gives Sl. No. 13
                    ' with code 1053, and 10.5 gives Sl. No. 14 with code 1054.
                    If UtilityFunction.DBNullTodouble(sheet.Cells(R, 8 + NewSectionColno).DisplayText) <= 10 Then
                        sheet.Cells(R, 1).SetValue("393(2) [Table: Sl. No.  13]")
                        sheet.Cells(R, 2).SetValue("1053")
                    Else
                        sheet.Cells(R, 1).SetValue("393(2) [Table: Sl. No.  14]")
                        sheet.Cells(R, 2).SetValue("1054")
                    End If
                Case "196D"
                    ' 196D and 196D(1A) return to the compare-before-write pattern and take
                    ' consecutive entries 15 and 16 with codes 1055 and 1056.
                    If sheet.Cells(R, 1).DisplayText.Trim.ToUpper <> "393(2) [Table: Sl. No.15]".ToUpper Then
                        sheet.Cells(R, 1).SetValue("393(2) [Table: Sl. No.15]")
                        sheet.Cells(R, 2).SetValue("1055")
                    Else
                        If sheet.Cells(R, 2).DisplayText.Trim.ToUpper = "1055" Then

                        Else
                            sheet.Cells(R, 1).SetValue("393(2) [Table: Sl. No.15]")
                            sheet.Cells(R, 2).SetValue("1055")
                        End If
                    End If
                Case "196D(1A)"
                    If sheet.Cells(R, 1).DisplayText.Trim.ToUpper <> "393(2) [Table: Sl. No.16]".ToUpper Then
                        sheet.Cells(R, 1).SetValue("393(2) [Table: Sl. No.16]")
                        sheet.Cells(R, 2).SetValue("1056")
                    Else
                        If sheet.Cells(R, 2).DisplayText.Trim.ToUpper = "1056" Then

                        Else
                            sheet.Cells(R, 1).SetValue("393(2) [Table: Sl. No.16]")
                            sheet.Cells(R, 2).SetValue("1056")
                        End If
                    End If
            End Select
            ' True means no exception occurred, whether or not any cell was changed. It is also
            ' returned for sections that no case handles.
            Return True
        Catch ex As Exception
            ' The exception is discarded, so the caller learns only that the row failed, not the
            ' cause.
            Return False
        End Try
    End Function


#End Region

End Class
