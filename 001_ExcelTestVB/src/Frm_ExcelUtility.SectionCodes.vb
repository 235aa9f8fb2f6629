' Two functions map a section label (typed, or read from a sheet) to a three-character code by
' comparing its upper-cased text against a fixed chain of literals. getSectionCode27 covers one
' set of labels. getSection covers a larger set, and for two labels it picks the code by a year
' read from the sheetDeductor worksheet, so that sheet must be loaded before it is called. When no
' branch matches, neither function assigns its result, so it returns Nothing.
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.Utils.Commands
Imports DevExpress.Office.History
Imports System.Net.Http
Imports Newtonsoft.Json
Imports MySql.Data.MySqlClient


Partial Public Class Frm_ExcelUtility
    Inherits Form


    Public Function getSectionCode27(ByVal section As String) As String
        ' With On Error Resume Next, a runtime error inside this function is skipped rather than
        ' raised to the caller, and the result may then stay unassigned.
        On Error Resume Next
        ' Most branches here trim and upper-case the input, so " 194t " matches this chain and
        ' yields "94T".
        If UCase(Trim(section)) = "195" Then
            getSectionCode27 = "195"
        ElseIf UCase(Trim(section)) = "LC1" Then
            getSectionCode27 = "LC1"
        ElseIf UCase(Trim(section)) = "LC2" Then
            getSectionCode27 = "LC2"
        ElseIf UCase(Trim(section)) = "LC3" Then
            getSectionCode27 = "LC3"
        ElseIf UCase(Trim(section)) = "194T" Then
            getSectionCode27 = "94T"
        ElseIf UCase(Trim(section)) = "194O" Then
            getSectionCode27 = "94O"
        ElseIf UCase(Trim(section)) = "194NF" Or UCase(Trim(section)) = "194N-F" Then
            getSectionCode27 = "4NF"
        ElseIf UCase(Trim(section)) = "194LBA(A)" Or UCase(Trim(section)) = "194LBA-A" Then
            getSectionCode27 = "BA1"
        ElseIf UCase(Trim(section)) = "194LBA(B)" Or UCase(Trim(section)) = "194LBA-B" Then
            getSectionCode27 = "BA2"
        ElseIf UCase(Trim(section)) = "194LBA(C)" Or UCase(Trim(section)) = "194LBA-C" Then
            getSectionCode27 = "BA3"
        ElseIf UCase(Trim(section)) = "196A" Then
            getSectionCode27 = "96A"
        ElseIf UCase(Trim(section)) = "196B" Then
            getSectionCode27 = "96B"
        ElseIf UCase(Trim(section)) = "196C" Then
            getSectionCode27 = "96C"
        ElseIf UCase(Trim(section)) = "196D" Then
            getSectionCode27 = "96D"
        ElseIf UCase(Trim(section)) = "196D(1A)" Then
            getSectionCode27 = "6DA"
        ElseIf UCase(Trim(section)) = "196D" Then
            getSectionCode27 = "96D"
        ElseIf UCase(Trim(section)) = "194E" Then
            getSectionCode27 = "94E"
        ElseIf UCase(Trim(section)) = "194N" Then
            getSectionCode27 = "94N"
        ElseIf UCase(Trim(section)) = "194LD" Then
            getSectionCode27 = "4LD"
        ElseIf UCase(Trim(section)) = "194LC" Then
            getSectionCode27 = "4LC"
        ElseIf UCase(Trim(section)) = "194LB" Then
            getSectionCode27 = "4LB"
        ElseIf UCase(Trim(section)) = "194LBB" Then
            getSectionCode27 = "LBB"
        ElseIf UCase(section) = "194LBA" Then
            getSectionCode27 = "4BA"
        ElseIf UCase(section) = "194LBC" Then
            getSectionCode27 = "LBC"
        ElseIf UCase(section) = "194T" Then
            getSectionCode27 = "94T"

        ElseIf UCase(Trim(section)) = "192A" Then
            ' "192A" gives "2AA", the same code getSection returns for it.
            getSectionCode27 = "2AA"

        End If
    End Function
    Private Function getSection(ByVal section As String) As String

        ' The year is read on every call, before any comparison, from the cell at row index 29,
        ' column index 1, as the first four characters of its displayed text. Text shorter than
        ' four characters makes Substring throw, and this function has no error trap, so the
        ' exception reaches the caller.
        Dim year = sheetDeductor.Cells(29, 1).DisplayText.ToString.Substring(0, 4)
        If UCase(section) = "193" Then
            getSection = "193"
        ElseIf UCase(section) = "192A" Then
            getSection = "2AA"
        ElseIf UCase(section) = "194" Then
            getSection = "194"
        ElseIf UCase(section) = "194T" Then
            getSection = "94T"
        ElseIf UCase(Trim(section)) = "194O" Then
            getSection = "94O"
        ElseIf UCase(Trim(section)) = "194BA" Then
            getSection = "9BA"
        ElseIf UCase(Trim(section)) = "194Q" Then
            getSection = "94Q"
        ElseIf UCase(Trim(section)) = "194S" Then
            getSection = "94S"
        ElseIf UCase(Trim(section)) = "194R" Then
            getSection = "94R"
        ElseIf UCase(Trim(section)) = "194NF" Or UCase(Trim(section)) = "194N-F" Then
            getSection = "4NF"
        ElseIf UCase(Trim(section)) = "194LBA(A)" Or UCase(Trim(section)) = "194LBA-A" Then
            getSection = "BA1"
        ElseIf UCase(Trim(section)) = "194LBA(B)" Or UCase(Trim(section)) = "194LBA-B" Then
            getSection = "BA2"
        ElseIf UCase(Trim(section)) = "194LBA(C)" Or UCase(Trim(section)) = "194LBA-C" Then
            getSection = "BA3"
        ElseIf UCase(section) = "194A" Then
            getSection = "94A"
        ElseIf UCase(section) = "194B" Then
            getSection = "94B"
        ElseIf UCase(section) = "194JA" Then
            getSection = "4JA"
        ElseIf UCase(section) = "194JB" Then
            getSection = "4JB"
        ElseIf UCase(section) = "194BB" Then
            getSection = "4BB"
        ElseIf UCase(section) = "194C" Then
            getSection = "94C"
        ElseIf UCase(section) = "194N" Then
            getSection = "94N"
        ElseIf UCase(section) = "194D" Then
            getSection = "94D"
        ElseIf UCase(section) = "194EE" Then
            getSection = "4EE"
        ElseIf UCase(section) = "194F" Then
            getSection = "94F"
        ElseIf UCase(section) = "194G" Then
            getSection = "94G"
        ElseIf UCase(section) = "194H" Then
            getSection = "94H"
        ElseIf UCase(section) = "194I" Then
            getSection = "94I"
        ElseIf UCase(section) = "194K" Then
            getSection = "94K"
        ElseIf UCase(section) = "194IA" Then
            ' Val reads leading digits, so a display text of "2013-14" gives year "2013", which is
            ' above 2012, and the result is "4IA". For "2012-13", or text with no leading digits
            ' (Val gives 0), the result is "94I".
            If Val(year) > 2012 Then
                getSection = "4IA"
            Else
                getSection = "94I"
            End If
        ElseIf UCase(section) = "194IB" Then
            ' This uses the same year rule as 194IA: above 2012 gives "4IB", otherwise "94I".
            If Val(year) > 2012 Then
                getSection = "4IB"
            Else
                getSection = "94I"
            End If
        ElseIf UCase(section) = "194J" Then
            getSection = "94J"

        ElseIf UCase(section) = "194LA" Then
            getSection = "94L"

        ElseIf UCase(section) = "194LBA" Then
            getSection = "4BA"

        ElseIf UCase(section) = "194LBB" Then
            getSection = "LBB"

        ElseIf UCase(section) = "194LBC" Then
            getSection = "LBC"
        ElseIf UCase(section) = "194DA" Then
            getSection = "4DA"
        ElseIf UCase(section) = "194IC" Then
            getSection = "4IC"
        ElseIf UCase(section) = "194-IA" Then
            ' The hyphenated "194-IA" is a separate label from "194IA". It gives "9IA" and does
            ' not depend on the year.
            getSection = "9IA"
        End If

    End Function
End Class
