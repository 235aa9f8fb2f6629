' Maps a short section code, read as text, to a longer section label string. It chooses one of two
' lookup tables by the numeric value of the form's FinYear. When FinYear reads as 2026 or more,
' the input is compared mostly against four-digit codes such as "1020", plus a few short letter
' codes. Otherwise it is compared against three-character codes such as "94A". The caller gets the
' mapped label, or an empty string when no code matches, so an empty result must be read as "code
' not recognised". The function only reads FinYear and keeps no state of its own.
Imports Newtonsoft.Json
Imports Microsoft.VisualBasic.FileIO
Imports DevExpress.XtraSpreadsheet
Imports BrasatiaDownload.Ext
Imports System.Web.Services
Imports AxWMPLib
Imports System.Security.Cryptography
Imports ExtExpress


Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' section is passed by value, which is the Visual Basic default, so reassigning it after
    ''' trimming does not change the caller's variable.
    ''' </summary>
    Private Function GetPartySection(section As String) As String
        ' Trimming first lets a cell value such as " 94A " match "94A". Inner spaces are kept, so
        ' "94 A" matches no branch.
        section = Trim(section)
        ' Assigning the function name up front makes every unmatched code return an empty string
        ' rather than Nothing.
        GetPartySection = ""
        ' Val reads only the leading number of FinYear. A value like "2026-27" gives 2026 and
        ' picks the newer table, while "2025-26" gives 2025 and falls to the older one. Text with
        ' no leading digits reads as 0 and also takes the older table.
        If Val(FinYear) >= 2026 Then
            ' In this table the comparisons are exact and case-sensitive, so a lower-case "lbc" or
            ' "4ld" returns empty here even though the older table upper-cases its input and would
            ' accept it. The ElseIf chain stops at the first equal code, so the order of the
            ' branches decides the result.
            If section = "1020" Then
                GetPartySection = "194A"
            ElseIf section = "1021" Then
                ' Three neighbouring codes give three spellings of one label: "1020" gives "194A",
                ' "1021" gives "194-A" with a hyphen, and "1022" gives "194_A" with an underscore.
                ' Code that compares these outputs must expect all three forms.
                GetPartySection = "194-A"
            ElseIf section = "1022" Then
                GetPartySection = "194_A"


            ElseIf section = "1001" Or section = "1002" Or section = "1003" Then
                ' Three codes fold into one label, so a reverse lookup from "192" back to a code
                ' cannot tell which of them was given.
                GetPartySection = "192"

            ElseIf section = "1029" Then
                GetPartySection = "194"
            ElseIf section = "1018" Then
                GetPartySection = "194LBC"
            ElseIf section = "1060" Then
                GetPartySection = "194BA"
            ElseIf section = "1058" Then
                GetPartySection = "194B"
            ElseIf section = "1067" Then
                GetPartySection = "194T"
            ElseIf section = "1008" Then
                GetPartySection = "194IA"
            ElseIf section = "1062" Then
                GetPartySection = "194BB"
            ElseIf section = "1023" Or section = "1024" Then
                ' Both "1023" and "1024" give "194C"; the codes themselves are not carried into
                ' the result.
                GetPartySection = "194C"
            ElseIf section = "1005" Then
                GetPartySection = "194D"
            ElseIf section = "1066" Then
                GetPartySection = "194EE"
            ElseIf section = "1063" Then
                GetPartySection = "194G"
            ElseIf section = "1006" Then
                GetPartySection = "194H"
            ElseIf section = "1008" Then
                GetPartySection = "194IA"
            ElseIf section = "1009" Then
                GetPartySection = "194IB"
            ElseIf section = "1008" Then
                GetPartySection = "194I"
            ElseIf section = "1026" Then
                GetPartySection = "194JA"

            ElseIf section = "1027" Then
                GetPartySection = "194JB"

            ElseIf section = "1026" Then
                GetPartySection = "194J"
            ElseIf section = "1028" Then
                GetPartySection = "194J"

            ElseIf section = "1013" Then
                GetPartySection = "194K"
            ElseIf section = "1014" Then
                GetPartySection = "194LBA(a)"
            ElseIf section = "1015" Then
                GetPartySection = "194LBA(b)"
            ElseIf section = "1012" Then
                GetPartySection = "194LA"
            ElseIf section = "1017" Then
                GetPartySection = "194LBB"
            ElseIf section = "1017" Then
                GetPartySection = "194LBC"
            ElseIf section = "1039" Then
                GetPartySection = "194E"
            ElseIf section = "96A" Then
                ' A few entries in this newer table still take older-style short codes, such as
                ' "96A", "LBC", "4LD" and "94E". Input written in that style therefore partly
                ' works after 2026 as well, but only in exact upper case.
                GetPartySection = "196A"
            ElseIf section = "1052" Then
                GetPartySection = "196B"
            ElseIf section = "1053" Then
                GetPartySection = "196C"
            ElseIf section = "1005" Then
                GetPartySection = "194D"
            ElseIf section = "1030" Then
                GetPartySection = "194DA"
            ElseIf section = "1004" Then
                GetPartySection = "192A"
            ElseIf section = "1019" Then
                GetPartySection = "193"

            ElseIf section = "LBC" Then
                GetPartySection = "194LBC"
            ElseIf section = "4LD" Then
                GetPartySection = "194LD"
            ElseIf section = "1065" Then
                GetPartySection = "194N"
            ElseIf section = "LBB" Then
                GetPartySection = "194LBB"

            ElseIf section = "1011" Then
                GetPartySection = "194IC"
            ElseIf section = "94E" Then
                GetPartySection = "194E"
            ElseIf section = "195" Then
                GetPartySection = "195"
            ElseIf section = "1035" Then
                GetPartySection = "194O"
            ElseIf section = "1031" Then
                GetPartySection = "194Q"

            ElseIf section = "1034" Or section = "1033" Then
                GetPartySection = "194R"
            ElseIf section = "1037" Or section = "1038" Then
                GetPartySection = "194S"
            ElseIf section = "1004" Then
                GetPartySection = "192A"
            ElseIf section = "1039" Then
                GetPartySection = "194E"


            ElseIf section = "1044" Then
                GetPartySection = "194LB"
            ElseIf section = "1045" Then
                GetPartySection = "194LBA(a)"
            ElseIf section = "1046" Then
                GetPartySection = "194LBA(b)"
            ElseIf section = "1047" Then
                GetPartySection = "194LBA(c)"
            ElseIf section = "1048" Then
                GetPartySection = "194LBB"
            ElseIf section = "1049" Then
                GetPartySection = "194LBC"
            ElseIf section = "1040" Or section = "1041" Or section = "1043" Then
                GetPartySection = "194LC"

            ElseIf section = "1057" Then 'NRI
                GetPartySection = "195"
            ElseIf section = "1052" Then
                GetPartySection = "196B"
            ElseIf section = "1053" Then
                GetPartySection = "196C"
            ElseIf section = "1055" Then
                GetPartySection = "196D"
            ElseIf section = "1056" Then
                GetPartySection = "196D(1A)"
            ElseIf section = "92A" Or UCase(section) = "92B" Then
                ' UCase is applied only to the second test, so "92b" matches and gives "192",
                ' while a lower-case "92a" matches nothing.
                GetPartySection = "192"
            ElseIf section = "1086" Then
                ' From this point the outputs are short letter codes such as "T", "Q", "O" and
                ' "LTS" rather than section-style labels. A caller cannot assume that every result
                ' starts with "19".
                GetPartySection = "T"

            ElseIf section = "1087" Then
                GetPartySection = "Q"
            ElseIf section = "1088" Then
                GetPartySection = "O"

            ElseIf section = "1089" Then
                GetPartySection = "LTS"

            ElseIf section = "1068" Then
                GetPartySection = "A"
            ElseIf section = "1074" Then
                GetPartySection = "J"
            ElseIf section = "1075" Then
                GetPartySection = "L"
            ElseIf section = "1069" Then
                GetPartySection = "I"
            ElseIf section = "1092" Then
                GetPartySection = "H"
            ElseIf section = "1091" Then
                GetPartySection = "G"
            ElseIf section = "1073" Then
                GetPartySection = "E"
            ElseIf section = "1090" Then
                GetPartySection = "F"
            ElseIf section = "1072" Then
                GetPartySection = "B"
            ElseIf section = "1071" Then
                GetPartySection = "C"
            ElseIf section = "1085" Then
                ' Codes 1076 to 1085 map in order to "MA" through "MJ": for example, 1085 gives
                ' "MJ" and 1076 gives "MA". Code 1070, outside that run, gives "MK".
                GetPartySection = "MJ"
            ElseIf section = "1084" Then
                GetPartySection = "MI"
            ElseIf section = "1083" Then
                GetPartySection = "MH"
            ElseIf section = "1082" Then
                GetPartySection = "MG"
            ElseIf section = "1081" Then
                GetPartySection = "MF"
            ElseIf section = "1080" Then
                GetPartySection = "ME"
            ElseIf section = "1079" Then
                GetPartySection = "MD"
            ElseIf section = "1078" Then
                GetPartySection = "MC"
            ElseIf section = "1077" Then
                GetPartySection = "MB"
            ElseIf section = "1076" Then
                GetPartySection = "MA"
            ElseIf section = "1070" Then
                GetPartySection = "MK"
            End If
        Else

            ' The older table upper-cases the input before each test, so "94a" and "94A" both give
            ' "194A". Most labels here are formed by putting "1" or "19" in front of the code, for
            ' example "94C" gives "194C" and "4EE" gives "194EE". Several entries break that
            ' pattern, so each one must be read on its own.
            If UCase(section) = "94A" Then
                GetPartySection = "194A"
            ElseIf UCase(section) = "193" Then
                GetPartySection = "193"
            ElseIf UCase(section) = "194" Then
                GetPartySection = "194"
            ElseIf UCase(section) = "94B" Then
                GetPartySection = "194B"
            ElseIf UCase(section) = "4BB" Then
                GetPartySection = "194BB"
            ElseIf UCase(section) = "94C" Then
                GetPartySection = "194C"
            ElseIf UCase(section) = "94D" Then
                GetPartySection = "194D"
            ElseIf UCase(section) = "4EE" Then
                GetPartySection = "194EE"
            ElseIf UCase(section) = "94F" Then
                GetPartySection = "194F"
            ElseIf UCase(section) = "94G" Then
                GetPartySection = "194G"
            ElseIf UCase(section) = "94H" Then
                GetPartySection = "194H"
            ElseIf UCase(section) = "94I" Then
                GetPartySection = "194I"
            ElseIf UCase(section) = "4IA" Then
                GetPartySection = "194IA"
            ElseIf UCase(section) = "4IB" Then
                GetPartySection = "194IB"
            ElseIf UCase(section) = "4IC" Then
                GetPartySection = "194IC"
            ElseIf UCase(section) = "4JA" Then
                GetPartySection = "194JA"

            ElseIf UCase(section) = "9IA" Then
                ' "9IA" gives the same "194IA" as "4IA" above, so two input spellings lead to one
                ' label.
                GetPartySection = "194IA"


            ElseIf UCase(section) = "4JB" Then
                GetPartySection = "194JB"
            ElseIf UCase(section) = "94J" Then
                GetPartySection = "194J"
            ElseIf UCase(section) = "94K" Then
                GetPartySection = "194K"
            ElseIf UCase(section) = "94L" Then
                ' "94L" gives "194LA", not "194L"; the label adds an extra letter that is not in
                ' the code.
                GetPartySection = "194LA"
            ElseIf UCase(section) = "94E" Then
                GetPartySection = "194E"
            ElseIf UCase(section) = "96A" Then
                GetPartySection = "196A"
            ElseIf UCase(section) = "96B" Then
                GetPartySection = "196B"
            ElseIf UCase(section) = "96C" Then
                GetPartySection = "196C"
            ElseIf UCase(section) = "96D" Then
                GetPartySection = "196D"
            ElseIf UCase(section) = "4BA" Then
                ' "4BA" gives "194LBA", while "9BA" in the last branch gives "194BA". These two
                ' codes look alike but map to different labels.
                GetPartySection = "194LBA"
            ElseIf UCase(section) = "4DA" Then
                GetPartySection = "194DA"
            ElseIf UCase(section) = "2AA" Then
                ' "2AA" gives "192A", whereas "92A" just below gives plain "192".
                GetPartySection = "192A"
            ElseIf UCase(section) = "92A" Then
                GetPartySection = "192"
            ElseIf UCase(section) = "LBB" Then
                GetPartySection = "194LBB"
            ElseIf UCase(section) = "LBC" Then
                GetPartySection = "194LBC"
            ElseIf UCase(section) = "4LD" Then
                GetPartySection = "194LD"
            ElseIf UCase(section) = "94O" Then
                GetPartySection = "194O"
            ElseIf UCase(section) = "94N" Then
                GetPartySection = "194N"
            ElseIf UCase(section) = "4NF" Then
                GetPartySection = "194NF"
            ElseIf UCase(section) = "BA1" Then
                ' "BA1" and "BA2" give the hyphenated forms "194LBA-A" and "194LBA-B". The newer
                ' table writes the same sub-labels as "194LBA(a)" and "194LBA(b)", so the output
                ' text depends on which table the year selects.
                GetPartySection = "194LBA-A"
            ElseIf UCase(section) = "BA2" Then
                GetPartySection = "194LBA-B"

            ElseIf UCase(section) = "BA3" Then
                ' "BA3" gives the third sub-section, "194LBA-C".
                GetPartySection = "194LBA-C"
            ElseIf UCase(section) = "195" Then
                ' "195" maps to itself in both tables, so it is one of the few codes whose result
                ' does not depend on FinYear.
                GetPartySection = "195"
            ElseIf UCase(section) = "4LB" Then
                GetPartySection = "194LB"
            ElseIf UCase(section) = "4LC" Then
                GetPartySection = "194LC"
            ElseIf UCase(section) = "4LD" Then
                GetPartySection = "194LD"
            ElseIf UCase(section) = "2AA" Then
                GetPartySection = "192A"
            ElseIf UCase(section) = "2AA" Then
                GetPartySection = "192A"
            ElseIf UCase(section) = "94Q" Then
                GetPartySection = "194Q"
            ElseIf UCase(section) = "94R" Then
                GetPartySection = "194R"
            ElseIf UCase(section) = "94S" Then
                GetPartySection = "194S"
            ElseIf UCase(section) = "9BA" Then
                ' This is the last branch. Any other code, in either table, leaves the empty
                ' string set at the start as the result.
                GetPartySection = "194BA"
            End If
        End If
    End Function

End Class
