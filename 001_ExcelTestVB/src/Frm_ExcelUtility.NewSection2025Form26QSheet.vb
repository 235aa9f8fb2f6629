Imports System.IO
Imports System.IO.Path
Imports PdfSharp
Imports PdfSharp.Pdf
Imports PdfSharp.Drawing
Imports PdfSharp.Fonts
Imports System.Data.SqlClient
Imports Excel = Microsoft.Office.Interop.Excel
Imports DevExpress.XtraRichEdit
Imports System.Web.HttpServerUtility
Imports System.Data.Odbc
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraRichEdit.API.Native
Imports DevExpress.XtraRichEdit.API.Word
Imports System.Math
Imports MySql.Data.MySqlClient
Imports MySql.Data.Common

Imports System.Drawing.Color
Imports Newtonsoft.Json
Imports ClosedXML.Excel
Imports System.Net.Http
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography
Imports System.Web.mail
Imports OpenPop.Pop3
Imports System.Web
Imports System.Drawing.Text.PrivateFontCollection
Imports System.Runtime.InteropServices
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraPrinting.Native
Imports WatiN.Core
Imports WebControlCS
Imports ExtExpress
Partial Public Class Frm_ExcelUtility
    Inherits Form

    'Source file from partial class Frm_ExcelUtility  
    Private Function GetNewSection2025_Form26Q_Sheet(ByRef sheet As Worksheet, R As Double, Section As String) As Boolean
        ' Everything below runs inside the Try, so an exception while reading or writing a cell
        ' skips the remaining writes and turns into a False result. Writes already made to the row
        ' before the failure stay in place. R is a Double passed to a cell indexer that takes
        ' integers, so VB converts it implicitly and rounds half to even: 4.5 becomes row 4 and
        ' 5.5 becomes row 6.
        Try
            ' Section is matched as passed, with no trimming in this method, so " 194C" or "194 C"
            ' falls to Case Else and leaves the row untouched. Each hyphenated spelling has its
            ' own label. Most of them lead to the same text and code as the plain form, but
            ' "194-A" and "194-N" lead to different entries than "194A" and "194N".
            Select Case Section
                Case "192A" : GoTo L192A
                Case "193" : GoTo L193
                Case "194" : GoTo L194
                Case "194A" : GoTo L194A
                ' "194-A" is not an alias of "194A". It jumps to its own block, which writes the
                ' D(b) text with code 1021.
                Case "194-A" : GoTo L194_Hyphen_A
                Case "194B" : GoTo L194B
                Case "194BA" : GoTo L194BA
                Case "194BB" : GoTo L194BB
                Case "194C" : GoTo L194C
                Case "194D" : GoTo L194D
                Case "194DA" : GoTo L194DA
                Case "194EE" : GoTo L194EE
                Case "194G" : GoTo L194G
                Case "194H" : GoTo L194H
                Case "194IA" : GoTo L194IA
                Case "194-IA" : GoTo L194_Hyphen_IA
                Case "194IB" : GoTo L194IB
                Case "194-IB" : GoTo L194_Hyphen_IB
                Case "194IC" : GoTo L194IC
                Case "194JA" : GoTo L194JA
                Case "194-JA" : GoTo L194_Hyphen_JA
                Case "194JB" : GoTo L194JB
                Case "194-JB" : GoTo L194_Hyphen_JB
                Case "194JC" : GoTo L194JC
                Case "194-JC" : GoTo L194_Hyphen_JC
                Case "194K" : GoTo L194K
                Case "194LA" : GoTo L194LA
                Case "194LBA(A)" : GoTo L94LBAA
                Case "194LBA(B)" : GoTo L94LBAB
                Case "194LBB" : GoTo L94LBB
                Case "194LBC" : GoTo L94LBC
                Case "194N" : GoTo L194N
                Case "194-N" : GoTo L194_Hyphen_N
                Case "194O" : GoTo L194O
                Case "194-O" : GoTo L194_Hyphen_O
                Case "194Q" : GoTo L194Q
                Case "194R" : GoTo L194R
                Case "194S" : GoTo L194S
                Case "194T" : GoTo L194T
                ' Unknown codes jump straight to the shared exit, so nothing is written and the
                ' method still returns True. A True result means only that no error occurred, not
                ' that the row was changed.
                Case Else : GoTo ExitLine
            End Select
' Every label block follows one pattern. Cells column 1 holds the provision text and column 2 its
' numeric code; with DevExpress's zero-based indexer these are the sheet's second and third
' columns. Both cells are compared on DisplayText after Trim and ToUpper, so stray spaces or
' letter case alone do not cause a rewrite. If either cell differs, both are written, so the pair
' always ends up consistent.
L192A:
            ' Example: a row showing "392(7)" and "1004" passes both checks and is left alone. A
            ' row showing "392(7)" and "1005" fails only the inner check and gets both cells
            ' rewritten. A row still showing "192A" in column 1 fails the outer check and gets
            ' both cells rewritten whatever column 2 holds.
            If Not sheet.Cells.Item(R, 1).DisplayText.Trim().ToUpper() = "392(7)" Then
                sheet.Cells.Item(R, 1).SetValue("392(7)")
                ' The code cell is written together with the text even when it was already
                ' correct, so the pair is never left half updated.
                sheet.Cells.Item(R, 2).SetValue("1004")
            Else
                ' Reached only when the text already matches. This catches a row whose provision
                ' text is right but whose code is stale or blank. DisplayText is the formatted
                ' text, so a code cell formatted to show "1004.00" reads as different and is
                ' rewritten as "1004".
                If Not sheet.Cells.Item(R, 2).DisplayText.Trim().ToUpper() = "1004" Then
                    sheet.Cells.Item(R, 1).SetValue("392(7)")
                    sheet.Cells.Item(R, 2).SetValue("1004")
                End If
            End If
            ' Each block ends by jumping to the shared exit. Without this jump, control would fall
            ' into the next label and overwrite the row with that section's values, so any added
            ' block must end the same way.
            GoTo ExitLine
L193:
            ' The literal is uppercased because the cell text is uppercased before the comparison,
            ' so a sheet showing "393(1) [table sl. no. 5 (i)]" counts as a match.
            If Not sheet.Cells.Item(R, 1).DisplayText.Trim().ToUpper() = "393(1) [Table Sl. No. 5 (i)]".ToUpper() Then
                sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 5 (i)]")
                sheet.Cells.Item(R, 2).SetValue("1019")
            Else
                If Not sheet.Cells.Item(R, 2).DisplayText.Trim().ToUpper() = "1019" Then
                    sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 5 (i)]")
                    sheet.Cells.Item(R, 2).SetValue("1019")
                End If
            End If
            GoTo ExitLine


L194:
            ' Section "194" on its own maps to Table Sl. No. 7 under 393(1) with code 1029,
            ' distinct from every lettered 194 variant.
            If Not sheet.Cells.Item(R, 1).DisplayText.Trim().ToUpper() = "393(1) [Table Sl. No. 7]".ToUpper() Then
                sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 7]")
                sheet.Cells.Item(R, 2).SetValue("1029")
            Else
                If Not sheet.Cells.Item(R, 2).DisplayText.Trim().ToUpper() = "1029" Then
                    sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 7]")
                    sheet.Cells.Item(R, 2).SetValue("1029")
                End If
            End If
            GoTo ExitLine


L194A:
            ' The plain "194A" gets the D(a) text with code 1020, while the hyphenated block below
            ' writes D(b) with 1021.
            If Not sheet.Cells.Item(R, 1).DisplayText.Trim().ToUpper() = "393(1) [Table Sl. No. 5 (ii).D(a)]".ToUpper() Then
                sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 5 (ii).D(a)]")
                sheet.Cells.Item(R, 2).SetValue("1020")
            Else
                If Not sheet.Cells.Item(R, 2).DisplayText.Trim().ToUpper() = "1020" Then
                    sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 5 (ii).D(a)]")
                    sheet.Cells.Item(R, 2).SetValue("1020")
                End If
            End If
            GoTo ExitLine

L194_Hyphen_A:
            ' A row under "194-A" whose text already reads D(a) fails this check, because the
            ' comparison is against D(b), and is rewritten to D(b) with 1021.
            If Not sheet.Cells.Item(R, 1).DisplayText.Trim().ToUpper() = "393(1) [Table Sl. No. 5 (ii).D(b)]".ToUpper() Then
                sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 5 (ii).D(b)]")
                sheet.Cells.Item(R, 2).SetValue("1021")
            Else
                If Not sheet.Cells.Item(R, 2).DisplayText.Trim().ToUpper() = "1021" Then
                    sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 5 (ii).D(b)]")
                    sheet.Cells.Item(R, 2).SetValue("1021")
                End If
            End If
            GoTo ExitLine

L194B:
            ' The 393(3) entries (194B, 194BA, 194BB, 194G, 194N, 194-N, 194EE, 194T) use codes
            ' 1058 to 1067. The 393(1) entries use 1005 to 1037, and only 192A maps to 392(7) with
            ' 1004.
            If Not sheet.Cells.Item(R, 1).DisplayText.Trim().ToUpper() = "393(3) [Table Sl. No. 1]".ToUpper() Then
                sheet.Cells.Item(R, 1).SetValue("393(3) [Table Sl. No. 1]")
                sheet.Cells.Item(R, 2).SetValue("1058")
            Else
                If Not sheet.Cells.Item(R, 2).DisplayText.Trim().ToUpper() = "1058" Then
                    sheet.Cells.Item(R, 1).SetValue("393(3) [Table Sl. No. 1]")
                    sheet.Cells.Item(R, 2).SetValue("1058")
                End If
            End If
            GoTo ExitLine

L194BA:

            ' 194BA maps to Sl. No. 2 under 393(3) with code 1060. The blank line after the label
            ' does not change control flow.
            If Not sheet.Cells.Item(R, 1).DisplayText.Trim().ToUpper() = "393(3) [Table Sl. No. 2]".ToUpper() Then
                sheet.Cells.Item(R, 1).SetValue("393(3) [Table Sl. No. 2]")
                sheet.Cells.Item(R, 2).SetValue("1060")
            Else
                If Not sheet.Cells.Item(R, 2).DisplayText.Trim().ToUpper() = "1060" Then
                    sheet.Cells.Item(R, 1).SetValue("393(3) [Table Sl. No. 2]")
                    sheet.Cells.Item(R, 2).SetValue("1060")
                End If
            End If
            GoTo ExitLine

L194BB:

            ' 194BB maps to Sl. No. 3 under 393(3) with code 1062.
            If Not sheet.Cells.Item(R, 1).DisplayText.Trim().ToUpper() = "393(3) [Table Sl. No. 3]".ToUpper() Then
                sheet.Cells.Item(R, 1).SetValue("393(3) [Table Sl. No. 3]")
                sheet.Cells.Item(R, 2).SetValue("1062")
            Else
                If Not sheet.Cells.Item(R, 2).DisplayText.Trim().ToUpper() = "1062" Then
                    sheet.Cells.Item(R, 1).SetValue("393(3) [Table Sl. No. 3]")
                    sheet.Cells.Item(R, 2).SetValue("1062")
                End If
            End If
            GoTo ExitLine

L194C:
            ' 194C is the only case that reads a third cell. The fourth character of column 4's
            ' display text, trimmed and uppercased, chooses the entry: "P" gives the D(a) text
            ' with 1023, and anything else gives D(b) with 1024. Mid returns an empty string when
            ' the text has fewer than four characters, so a blank or short cell counts as not "P".
            ' Example: "abcpx1234y" gives "p", uppercased to "P", so the D(a) pair applies.
            If UCase(Trim(Mid(sheet.Cells(R, 4).DisplayText, 4, 1))) = "P" And _
                Not sheet.Cells.Item(R, 1).DisplayText.Trim().ToUpper() = "393(1) [Table Sl. No. 6 (i).D(a)]".ToUpper() Then
                sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 6 (i).D(a)]")
                sheet.Cells.Item(R, 2).SetValue("1023")
            Else
                ' Reached when the character is not "P" or the D(a) text already matches. For a
                ' "P" row with the right text, this checks the code and rewrites both cells unless
                ' it is 1023.
                If UCase(Trim(Mid(sheet.Cells(R, 4).DisplayText, 4, 1))) = "P" And _
                 Not sheet.Cells.Item(R, 2).DisplayText.Trim().ToUpper() = "1023" Then
                    sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 6 (i).D(a)]")
                    sheet.Cells.Item(R, 2).SetValue("1023")
                Else
                    ' For a row whose fourth character is not "P", this check and the next steer
                    ' the pair toward the D(b) text and code 1024. A "P" row whose text and code
                    ' both match passes through every branch unchanged.
                    If Not UCase(Trim(Mid(sheet.Cells(R, 4).DisplayText, 4, 1))) = "P" And _
                        Not sheet.Cells.Item(R, 1).DisplayText.Trim().ToUpper() = "393(1) [Table Sl. No. 6 (i).D(b)]" Then
                        sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 6 (i).D(b)]")
                        sheet.Cells.Item(R, 2).SetValue("1024")
                    Else
                        ' Reached for a non-"P" row only after the text test above did not fire,
                        ' so the code cell alone decides whether the D(b) pair is rewritten.
                        If Not UCase(Trim(Mid(sheet.Cells(R, 4).DisplayText, 4, 1))) = "P" And _
                            Not sheet.Cells.Item(R, 2).DisplayText.Trim().ToUpper() = "1024" Then
                            sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 6 (i).D(b)]")
                            sheet.Cells.Item(R, 2).SetValue("1024")
                        End If
                    End If

                End If
            End If
            GoTo ExitLine

L194D:
            ' 194D maps to Sl. No. 1 (i) under 393(1) with code 1005, and 194H below maps to 1
            ' (ii) with 1006.
            If Not sheet.Cells.Item(R, 1).DisplayText.Trim().ToUpper() = "393(1) [Table Sl. No. 1 (i)]".ToUpper() Then
                sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 1 (i)]")
                sheet.Cells.Item(R, 2).SetValue("1005")
            Else
                If Not sheet.Cells.Item(R, 2).DisplayText.Trim().ToUpper() = "1005" Then
                    sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 1 (i)]")
                    sheet.Cells.Item(R, 2).SetValue("1005")
                End If
            End If
            GoTo ExitLine
L194DA:
            ' 194DA maps to Sl. No. 8 (i) with code 1030. The other Sl. No. 8 entries are 194Q,
            ' 194R, 194O and 194S.
            If Not sheet.Cells.Item(R, 1).DisplayText.Trim().ToUpper() = "393(1) [Table Sl. No. 8 (i)]".ToUpper() Then
                sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 8 (i)]")
                sheet.Cells.Item(R, 2).SetValue("1030")
            Else
                If Not sheet.Cells.Item(R, 2).DisplayText.Trim().ToUpper() = "1030" Then
                    sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 8 (i)]")
                    sheet.Cells.Item(R, 2).SetValue("1030")
                End If
            End If
            GoTo ExitLine

L194EE:
            ' 194EE maps to Sl. No. 6 under 393(3) with code 1066.
            If Not sheet.Cells.Item(R, 1).DisplayText.Trim().ToUpper() = "393(3) [Table Sl. No. 6]".ToUpper() Then
                sheet.Cells.Item(R, 1).SetValue("393(3) [Table Sl. No. 6]")
                sheet.Cells.Item(R, 2).SetValue("1066")
            Else
                If Not sheet.Cells.Item(R, 2).DisplayText.Trim().ToUpper() = "1066" Then
                    sheet.Cells.Item(R, 1).SetValue("393(3) [Table Sl. No. 6]")
                    sheet.Cells.Item(R, 2).SetValue("1066")
                End If
            End If
            GoTo ExitLine
L194G:
            ' 194G maps to Sl. No. 4 under 393(3) with code 1063.
            If Not sheet.Cells.Item(R, 1).DisplayText.Trim().ToUpper() = "393(3) [Table Sl. No. 4]".ToUpper() Then
                sheet.Cells.Item(R, 1).SetValue("393(3) [Table Sl. No. 4]")
                sheet.Cells.Item(R, 2).SetValue("1063")
            Else
                If Not sheet.Cells.Item(R, 2).DisplayText.Trim().ToUpper() = "1063" Then
                    sheet.Cells.Item(R, 1).SetValue("393(3) [Table Sl. No. 4]")
                    sheet.Cells.Item(R, 2).SetValue("1063")
                End If
            End If
            GoTo ExitLine
L194H:
            If Not sheet.Cells.Item(R, 1).DisplayText.Trim().ToUpper() = "393(1) [Table Sl. No. 1 (ii)]".ToUpper() Then
                sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 1 (ii)]")
                sheet.Cells.Item(R, 2).SetValue("1006")
            Else
                If Not sheet.Cells.Item(R, 2).DisplayText.Trim().ToUpper() = "1006" Then
                    sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 1 (ii)]")
                    sheet.Cells.Item(R, 2).SetValue("1006")
                End If
            End If
            GoTo ExitLine

L194IA:
            ' The "194IA" and "194-IA" blocks are identical and write the D(a) text with 1008. A
            ' change to one mapping has to be repeated in the other.
            If Not sheet.Cells.Item(R, 1).DisplayText.Trim().ToUpper() = "393(1) [Table Sl. No. 2 (ii).D(a)]".ToUpper() Then
                sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 2 (ii).D(a)]")
                sheet.Cells.Item(R, 2).SetValue("1008")
            Else
                If Not sheet.Cells.Item(R, 2).DisplayText.Trim().ToUpper() = "1008" Then
                    sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 2 (ii).D(a)]")
                    sheet.Cells.Item(R, 2).SetValue("1008")
                End If
            End If

            GoTo ExitLine
L194_Hyphen_IA:
            If Not sheet.Cells.Item(R, 1).DisplayText.Trim().ToUpper() = "393(1) [Table Sl. No. 2 (ii).D(a)]".ToUpper() Then
                sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 2 (ii).D(a)]")
                sheet.Cells.Item(R, 2).SetValue("1008")
            Else
                If Not sheet.Cells.Item(R, 2).DisplayText.Trim().ToUpper() = "1008" Then
                    sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 2 (ii).D(a)]")
                    sheet.Cells.Item(R, 2).SetValue("1008")
                End If
            End If
            GoTo ExitLine

L194IB:
            ' The "194IB" and "194-IB" blocks are likewise identical and write D(b) with code
            ' 1009.
            If Not sheet.Cells.Item(R, 1).DisplayText.Trim().ToUpper() = "393(1) [Table Sl. No. 2 (ii).D(b)]".ToUpper() Then
                sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 2 (ii).D(b)]")
                sheet.Cells.Item(R, 2).SetValue("1009")
            Else
                If Not sheet.Cells.Item(R, 2).DisplayText.Trim().ToUpper() = "1009" Then
                    sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 2 (ii).D(b)]")
                    sheet.Cells.Item(R, 2).SetValue("1009")
                End If
            End If
            GoTo ExitLine
L194_Hyphen_IB:
            If Not sheet.Cells.Item(R, 1).DisplayText.Trim().ToUpper() = "393(1) [Table Sl. No. 2 (ii).D(b)]".ToUpper() Then
                sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 2 (ii).D(b)]")
                sheet.Cells.Item(R, 2).SetValue("1009")
            Else
                If Not sheet.Cells.Item(R, 2).DisplayText.Trim().ToUpper() = "1009" Then
                    sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 2 (ii).D(b)]")
                    sheet.Cells.Item(R, 2).SetValue("1009")
                End If
            End If
            GoTo ExitLine
L194IC:
            ' This entry's text has the form "[Table: Sl. No. 3(ii)]", with a colon and no space
            ' before "(ii)". The comparison uses the exact characters after trim and case folding,
            ' so a sheet showing "[Table Sl. No. 3 (ii)]" counts as different and is rewritten.
            If Not sheet.Cells.Item(R, 1).DisplayText.Trim().ToUpper() = "393(1) [Table: Sl. No. 3(ii)]".ToUpper() Then
                sheet.Cells.Item(R, 1).SetValue("393(1) [Table: Sl. No. 3(ii)]")
                sheet.Cells.Item(R, 2).SetValue("1011")
            Else
                If Not sheet.Cells.Item(R, 2).DisplayText.Trim().ToUpper() = "1011" Then
                    sheet.Cells.Item(R, 1).SetValue("393(1) [Table: Sl. No. 3(ii)]")
                    sheet.Cells.Item(R, 2).SetValue("1011")
                End If
            End If
            GoTo ExitLine
L194JA:
            ' The "194JA" and "194-JA" blocks are identical and write the 6 (iii).D(a) text with
            ' code 1026.
            If Not sheet.Cells.Item(R, 1).DisplayText.Trim().ToUpper() = "393(1) [Table Sl. No. 6 (iii).D(a)]".ToUpper() Then
                sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 6 (iii).D(a)]")
                sheet.Cells.Item(R, 2).SetValue("1026")
            Else
                If Not sheet.Cells.Item(R, 2).DisplayText.Trim().ToUpper() = "1026" Then
                    sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 6 (iii).D(a)]")
                    sheet.Cells.Item(R, 2).SetValue("1026")
                End If
            End If
            GoTo ExitLine

L194_Hyphen_JA:
            If Not sheet.Cells.Item(R, 1).DisplayText.Trim().ToUpper() = "393(1) [Table Sl. No. 6 (iii).D(a)]".ToUpper() Then
                sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 6 (iii).D(a)]")
                sheet.Cells.Item(R, 2).SetValue("1026")
            Else
                If Not sheet.Cells.Item(R, 2).DisplayText.Trim().ToUpper() = "1026" Then
                    sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 6 (iii).D(a)]")
                    sheet.Cells.Item(R, 2).SetValue("1026")
                End If
            End If
            GoTo ExitLine

L194JB:
            ' The "194JB" and "194-JB" blocks write the 6 (iii).D(b) text with code 1027.
            If Not sheet.Cells.Item(R, 1).DisplayText.Trim().ToUpper() = "393(1) [Table Sl. No. 6 (iii).D(b)]".ToUpper() Then
                sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 6 (iii).D(b)]")
                sheet.Cells.Item(R, 2).SetValue("1027")
            Else
                If Not sheet.Cells.Item(R, 2).DisplayText.Trim().ToUpper() = "1027" Then
                    sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 6 (iii).D(b)]")
                    sheet.Cells.Item(R, 2).SetValue("1027")
                End If
            End If
            GoTo ExitLine
L194_Hyphen_JB:
            If Not sheet.Cells.Item(R, 1).DisplayText.Trim().ToUpper() = "393(1) [Table Sl. No. 6 (iii).D(b)]".ToUpper() Then
                sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 6 (iii).D(b)]")
                sheet.Cells.Item(R, 2).SetValue("1027")
            Else
                If Not sheet.Cells.Item(R, 2).DisplayText.Trim().ToUpper() = "1027" Then
                    sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 6 (iii).D(b)]")
                    sheet.Cells.Item(R, 2).SetValue("1027")
                End If
            End If
            GoTo ExitLine

L194JC:

            ' "194JC" and "194-JC" write the same text as 194JB but with code 1028, so the code
            ' cell is what separates them. Example: a row showing the D(b) text and 1027 under
            ' section 194JC passes the text check, fails the code check and ends with 1028.
            If Not sheet.Cells.Item(R, 1).DisplayText.Trim().ToUpper() = "393(1) [Table Sl. No. 6 (iii).D(b)]".ToUpper() Then
                sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 6 (iii).D(b)]")
                sheet.Cells.Item(R, 2).SetValue("1028")
            Else
                If Not sheet.Cells.Item(R, 2).DisplayText.Trim().ToUpper() = "1028" Then
                    sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 6 (iii).D(b)]")
                    sheet.Cells.Item(R, 2).SetValue("1028")
                End If
            End If
            GoTo ExitLine
L194_Hyphen_JC:

            If Not sheet.Cells.Item(R, 1).DisplayText.Trim().ToUpper() = "393(1) [Table Sl. No. 6 (iii).D(b)]".ToUpper() Then
                sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 6 (iii).D(b)]")
                sheet.Cells.Item(R, 2).SetValue("1028")
            Else
                If Not sheet.Cells.Item(R, 2).DisplayText.Trim().ToUpper() = "1028" Then
                    sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 6 (iii).D(b)]")
                    sheet.Cells.Item(R, 2).SetValue("1028")
                End If
            End If
            GoTo ExitLine

L194K:
            ' 194K maps to Sl. No. 4 (i) with code 1013. The 194LB variants below continue the
            ' same Sl. No. 4 group.
            If Not sheet.Cells.Item(R, 1).DisplayText.Trim().ToUpper() = "393(1) [Table Sl. No. 4 (i)]".ToUpper() Then
                sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 4 (i)]")
                sheet.Cells.Item(R, 2).SetValue("1013")
            Else
                If Not sheet.Cells.Item(R, 2).DisplayText.Trim().ToUpper() = "1013" Then
                    sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 4 (i)]")
                    sheet.Cells.Item(R, 2).SetValue("1013")
                End If
            End If
            GoTo ExitLine

L194LA:
            ' 194LA maps to Sl. No. 3 (iii) with code 1012, next to 194IC's 3(ii) entry.
            If Not sheet.Cells.Item(R, 1).DisplayText.Trim().ToUpper() = "393(1) [Table Sl. No. 3 (iii)]".ToUpper() Then
                sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 3 (iii)]")
                sheet.Cells.Item(R, 2).SetValue("1012")
            Else
                If Not sheet.Cells.Item(R, 2).DisplayText.Trim().ToUpper() = "1012" Then
                    sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 3 (iii)]")
                    sheet.Cells.Item(R, 2).SetValue("1012")
                End If
            End If

            GoTo ExitLine
L94LBAA:
            ' "194LBA(A)" and "194LBA(B)" share the 4 (ii) text and differ only in code, 1014
            ' against 1015.
            If Not sheet.Cells.Item(R, 1).DisplayText.Trim().ToUpper() = "393(1) [Table Sl. No. 4 (ii)]".ToUpper() Then
                sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 4 (ii)]")
                sheet.Cells.Item(R, 2).SetValue("1014")
            Else
                If Not sheet.Cells.Item(R, 2).DisplayText.Trim().ToUpper() = "1014" Then
                    sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 4 (ii)]")
                    sheet.Cells.Item(R, 2).SetValue("1014")
                End If
            End If
            GoTo ExitLine
L94LBAB:
            ' For a row already showing the 4 (ii) text, this test passes and only the inner check
            ' runs. A row carrying 1014 under 194LBA(B) is therefore rewritten to 1015.
            If Not sheet.Cells.Item(R, 1).DisplayText.Trim().ToUpper() = "393(1) [Table Sl. No. 4 (ii)]".ToUpper() Then
                sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 4 (ii)]")
                sheet.Cells.Item(R, 2).SetValue("1015")
            Else
                If Not sheet.Cells.Item(R, 2).DisplayText.Trim().ToUpper() = "1015" Then
                    sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 4 (ii)]")
                    sheet.Cells.Item(R, 2).SetValue("1015")
                End If
            End If
            GoTo ExitLine

L94LBB:
            ' 194LBB maps to Sl. No. 4 (iii) with code 1017. Code 1016 is not written anywhere in
            ' this method.
            If Not sheet.Cells.Item(R, 1).DisplayText.Trim().ToUpper() = "393(1) [Table Sl. No. 4 (iii)]".ToUpper() Then
                sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 4 (iii)]")
                sheet.Cells.Item(R, 2).SetValue("1017")
            Else
                If Not sheet.Cells.Item(R, 2).DisplayText.Trim().ToUpper() = "1017" Then
                    sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 4 (iii)]")
                    sheet.Cells.Item(R, 2).SetValue("1017")
                End If
            End If
            GoTo ExitLine


L94LBC:
            ' 194LBC maps to Sl. No. 4 (iv) with code 1018.
            If Not sheet.Cells.Item(R, 1).DisplayText.Trim().ToUpper() = "393(1) [Table Sl. No. 4 (iv)]".ToUpper() Then
                sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 4 (iv)]")
                sheet.Cells.Item(R, 2).SetValue("1018")
            Else
                If Not sheet.Cells.Item(R, 2).DisplayText.Trim().ToUpper() = "1018" Then
                    sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 4 (iv)]")
                    sheet.Cells.Item(R, 2).SetValue("1018")
                End If
            End If
            GoTo ExitLine


L194N:
            ' "194N" gets 5.D(a) with 1064, and "194-N" below gets 5.D(b) with 1065.
            If Not sheet.Cells.Item(R, 1).DisplayText.Trim().ToUpper() = "393(3) [Table Sl. No. 5.D(a)]".ToUpper() Then
                sheet.Cells.Item(R, 1).SetValue("393(3) [Table Sl. No. 5.D(a)]")
                sheet.Cells.Item(R, 2).SetValue("1064")
            Else
                If Not sheet.Cells.Item(R, 2).DisplayText.Trim().ToUpper() = "1064" Then
                    sheet.Cells.Item(R, 1).SetValue("393(3) [Table Sl. No. 5.D(a)]")
                    sheet.Cells.Item(R, 2).SetValue("1064")
                End If
            End If
            GoTo ExitLine
L194_Hyphen_N:
            If Not sheet.Cells.Item(R, 1).DisplayText.Trim().ToUpper() = "393(3) [Table Sl. No. 5.D(b)]".ToUpper() Then
                sheet.Cells.Item(R, 1).SetValue("393(3) [Table Sl. No. 5.D(b)]")
                sheet.Cells.Item(R, 2).SetValue("1065")
            Else
                If Not sheet.Cells.Item(R, 2).DisplayText.Trim().ToUpper() = "1065" Then
                    sheet.Cells.Item(R, 1).SetValue("393(3) [Table Sl. No. 5.D(b)]")
                    sheet.Cells.Item(R, 2).SetValue("1065")
                End If
            End If
            GoTo ExitLine

L194O:

            ' The "194O" and "194-O" blocks are identical and write Sl. No. 8 (v) with code 1035.
            If Not sheet.Cells.Item(R, 1).DisplayText.Trim().ToUpper() = "393(1) [Table Sl. No. 8 (v)]".ToUpper() Then
                sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 8 (v)]")
                sheet.Cells.Item(R, 2).SetValue("1035")
            Else
                If Not sheet.Cells.Item(R, 2).DisplayText.Trim().ToUpper() = "1035" Then
                    sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 8 (v)]")
                    sheet.Cells.Item(R, 2).SetValue("1035")
                End If
            End If

            GoTo ExitLine
L194_Hyphen_O:
            If Not sheet.Cells.Item(R, 1).DisplayText.Trim().ToUpper() = "393(1) [Table Sl. No. 8 (v)]".ToUpper() Then
                sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 8 (v)]")
                sheet.Cells.Item(R, 2).SetValue("1035")
            Else
                If Not sheet.Cells.Item(R, 2).DisplayText.Trim().ToUpper() = "1035" Then
                    sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 8 (v)]")
                    sheet.Cells.Item(R, 2).SetValue("1035")
                End If
            End If
            GoTo ExitLine

L194Q:

            ' 194Q maps to Sl. No. 8 (ii) with code 1031.
            If Not sheet.Cells.Item(R, 1).DisplayText.Trim().ToUpper() = "393(1) [Table Sl. No. 8 (ii)]".ToUpper() Then
                sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 8 (ii)]")
                sheet.Cells.Item(R, 2).SetValue("1031")
            Else
                If Not sheet.Cells.Item(R, 2).DisplayText.Trim().ToUpper() = "1031" Then
                    sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 8 (ii)]")
                    sheet.Cells.Item(R, 2).SetValue("1031")
                End If
            End If

            GoTo ExitLine
L194R:

            ' 194R maps to Sl. No. 8 (iv) with code 1033.
            If Not sheet.Cells.Item(R, 1).DisplayText.Trim().ToUpper() = "393(1) [Table Sl. No. 8 (iv)]".ToUpper() Then
                sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 8 (iv)]")
                sheet.Cells.Item(R, 2).SetValue("1033")
            Else
                If Not sheet.Cells.Item(R, 2).DisplayText.Trim().ToUpper() = "1033" Then
                    sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 8 (iv)]")
                    sheet.Cells.Item(R, 2).SetValue("1033")
                End If
            End If

            GoTo ExitLine
L194S:

            ' 194S maps to Sl. No. 8 (vi) with code 1037.
            If Not sheet.Cells.Item(R, 1).DisplayText.Trim().ToUpper() = "393(1) [Table Sl. No. 8 (vi)]".ToUpper() Then
                sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 8 (vi)]")
                sheet.Cells.Item(R, 2).SetValue("1037")
            Else
                If Not sheet.Cells.Item(R, 2).DisplayText.Trim().ToUpper() = "1037" Then
                    sheet.Cells.Item(R, 1).SetValue("393(1) [Table Sl. No. 8 (vi)]")
                    sheet.Cells.Item(R, 2).SetValue("1037")
                End If
            End If

            GoTo ExitLine
L194T:
            ' 194T uses ElseIf instead of a nested If, with the same effect: the code cell is
            ' checked only when the text already matches. As the last block, it reaches ExitLine
            ' without an explicit jump.
            If Not sheet.Cells.Item(R, 1).DisplayText.Trim().ToUpper() = "393(3) [Table Sl. No. 7]".ToUpper() Then
                sheet.Cells.Item(R, 1).SetValue("393(3) [Table Sl. No. 7]")
                sheet.Cells.Item(R, 2).SetValue("1067")
            ElseIf Not sheet.Cells.Item(R, 2).DisplayText.Trim().ToUpper() = "1067" Then
                sheet.Cells.Item(R, 1).SetValue("393(3) [Table Sl. No. 7]")
                sheet.Cells.Item(R, 2).SetValue("1067")
            End If

' Every mapped block and the unknown-code path end here, so the function returns True whenever no
' exception occurred, whether or not any cell was written.
ExitLine:
            Return True
        Catch ex As Exception
            ' The exception is discarded, so callers see only False and cannot tell which cell or
            ' section failed.
            Return False
        End Try
    End Function
End Class
