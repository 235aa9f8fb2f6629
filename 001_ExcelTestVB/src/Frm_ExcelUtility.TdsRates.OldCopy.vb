' Checks TDS rates, given as text, against minimum percentages for each section code, and reports
' whether the rate is acceptable. Each function trims the section code and makes it upper case,
' reads the rate with Val, and walks an ElseIf chain where only the first branch whose whole
' condition holds takes effect. A rate below that branch's minimum makes the result False. A
' section code that matches no branch is accepted. Some rules also read the class-level FormName
' or AccYear, so those must hold the right values before a call for those rules to apply.
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.Rebar
Imports BrasatiaPostActivity
Partial Public Class Frm_ExcelUtility
    Inherits Form

    ''' <summary>
    ''' Returns True unless a branch finds the rate short of its minimum. Val reads only the leading
    ''' number, so "10%" gives 10, while an empty or non-numeric rate gives 0 and fails every
    ''' minimum above zero. Example: section "194LBA-A", rate 7 and FormName "27Q". The 26Q branch
    ''' fails on FormName and the 27Q branch fails because 7 is not below 5, so no branch applies
    ''' and the result is True.
    ''' </summary>
    Private Function CheckNewTDSRate26QAfter01October24(section As String, rate As String) As Boolean
        Dim Pr As Boolean
        Pr = True
        ' Normalising first lets " 194a" match "194A". Because Trim is called on the value, a
        ' Nothing section throws here.
        section = section.Trim.ToUpper()
        ' In this function 194O needs only 0.1, while CheckNewTDSRate26QBefore14May20 requires 1
        ' for the same code.
        If section = "194O" And Val(rate) < 0.1 Then
            Pr = False
        ElseIf section = "193" And Val(rate) < 10 Then
            Pr = False
        ElseIf section = "196D" And Val(rate) < 20 Then
            Pr = False
        ElseIf section = "196D(1A)" And Val(rate) < 10 Then
            Pr = False
        ElseIf section = "194" And Val(rate) < 10 Then
            Pr = False
        ElseIf section = "194A" And Val(rate) < 10 Then
            Pr = False
        ElseIf section = "194" And Val(rate) < 10 Then
            Pr = False
        ElseIf section = "194D" And Val(rate) < 5 Then
            Pr = False
        ElseIf section = "194M" And Val(rate) < 5 Then
            Pr = False
        ElseIf section = "194Q" And Val(rate) < 0.1 Then
            Pr = False
        ElseIf section = "194DA" And Val(rate) < 2 Then
            Pr = False
        ElseIf section = "194EE" And Val(rate) < 10 Then
            Pr = False
        ElseIf section = "194F" And Val(rate) < 20 Then
            Pr = False
        ElseIf section = "194G" And Val(rate) < 2 Then
            Pr = False
        ElseIf section = "194H" And Val(rate) < 2 Then
            Pr = False
        ElseIf section = "194IC" And Val(rate) < 10 Then
            Pr = False
        ElseIf section = "194K" And Val(rate) < 10 Then
            Pr = False
        ElseIf section = "194LA" And Val(rate) < 10 Then
            Pr = False
        ElseIf section = "194LBA" And Val(rate) < 10 Then
            Pr = False
        ElseIf section = "194LBB" And Val(rate) < 10 Then
            Pr = False
        ElseIf section = "194LBA-A" And Val(rate) < 10 And FormName = "26Q" Then 'w.e.f 01.10.2024
            ' The 194LBA-A minimum depends on FormName: 10 for "26Q" and 5 for "27Q". With any
            ' other FormName neither branch applies, so the code is accepted at any rate.
            Pr = False
        ElseIf section = "194LBA-A" And Val(rate) < 5 And FormName = "27Q" Then   '    Rate W. e. f. 1-04-2023
            Pr = False
        ElseIf section = "194LBA-B" And Val(rate) < 10 Then
            Pr = False
        ElseIf section = "194LBA-C" And Val(rate) < 30 And FormName = "27Q" Then   '    Rate W. e. f. 1-04-2023
            ' 194LBA-C is checked only when FormName is "27Q". Under any other form it passes.
            Pr = False
        ElseIf section = "194LBC" Then
            ' The effective minimum is 25, because any rate of 30 or more is also at least 25. A
            ' rate of 24.9 returns False.
            If Val(rate) >= 25 Or Val(rate) >= 30 Then
                Pr = True
            Else
                Pr = False
            End If
        ElseIf section = "194J" Then
            ' This passes from 2 upward, so both 2 and 10 return True and 1.5 returns False.
            If Val(rate) >= 2 Or Val(rate) >= 10 Then
                Pr = True
            Else
                Pr = False
            End If
        ElseIf section = "194A" And Val(rate) < 10 Then
            Pr = False
        ElseIf section = "194IA" Then
            ' The effective minimum is 1: a rate of 1 passes and 0.5 fails. 194C below uses the
            ' same test.
            If Val(rate) >= 2 Or Val(rate) >= 1 Then
                Pr = True
            Else
                Pr = False
            End If
        ElseIf section = "194IB" Then
            ' The effective minimum is 5: a rate of 5 passes and 4 fails.
            If Val(rate) >= 10 Or Val(rate) >= 5 Then
                Pr = True
            Else
                Pr = False
            End If
        ElseIf section = "194C" Then
            If Val(rate) >= 2 Or Val(rate) >= 1 Then
                Pr = True
            Else
                Pr = False
            End If
        ElseIf section = "194I" Then
            If Val(rate) >= 2 Or Val(rate) >= 10 Then
                Pr = True
            Else
                Pr = False
            End If
        ElseIf section = "194NF" Or section = "194N-F" Then
            ' Only a rate of exactly 2, or a rate of 5 and above, is accepted. A rate of 3 is
            ' caught by the second test and returns False. A rate of 2 skips that test, because it
            ' is not above 2, and passes the third. A rate of 1.9 falls through to False.
            If Val(rate) >= 5 Then
                Pr = True
            ElseIf Val(rate) < 5 And Val(rate) > 2 Then
                Pr = False
            ElseIf Val(rate) >= 2 Then
                Pr = True
            Else
                Pr = False
            End If
        End If
        ' Assigning to the function name sets the return value. Pr keeps its True default when no
        ' branch cleared it.
        CheckNewTDSRate26QAfter01October24 = Pr
    End Function

    ''' <summary>
    ''' Follows the same first-match pattern as CheckNewTDSRate26QAfter01October24, with its own
    ''' table. Codes 196B, 196C, 19T, 194E and the LC codes are listed here. 194DA and 194G need 5,
    ''' and 194O needs 1. The result for 194H depends on AccYear.
    ''' </summary>
    Private Function CheckNewTDSRate26QBefore14May20(section As String, rate As String) As Boolean
        Dim Pr As Boolean
        Pr = True
        section = section.Trim.ToUpper()
        ''''26Q
        If section = "193" And Val(rate) < 10 Then
            Pr = False
        ElseIf section = "196D" And Val(rate) < 20 Then
            Pr = False
        ElseIf section = "196B" And Val(rate) < 10 Then
            Pr = False
        ElseIf section = "196C" And Val(rate) < 11 Then
            Pr = False
        ElseIf section = "19T" And Val(rate) < 10 Then
            Pr = False
        ElseIf section = "196D(1A)" And Val(rate) < 10 Then
            Pr = False
        ElseIf section = "194" And Val(rate) < 10 Then
            Pr = False
        ElseIf section = "194A" And Val(rate) < 10 Then
            Pr = False
        ElseIf section = "194" And Val(rate) < 10 Then
            Pr = False
        ElseIf section = "194D" And Val(rate) < 5 Then
            Pr = False
        ElseIf section = "194M" And Val(rate) < 5 Then
            Pr = False
        ElseIf section = "194O" And Val(rate) < 1 Then
            Pr = False
        ElseIf section = "194Q" And Val(rate) < 0.1 Then
            Pr = False
        ElseIf section = "194DA" And Val(rate) < 5 Then
            Pr = False
        ElseIf section = "194EE" And Val(rate) < 10 Then
            Pr = False
        ElseIf section = "194F" And Val(rate) < 20 Then
            Pr = False
        ElseIf section = "194G" And Val(rate) < 5 Then
            Pr = False
        ElseIf section = "194LC1" Or section = "LC1" Then
            ' The prefixed and bare codes are treated alike. For LC1 a rate of 3.9 returns False
            ' and 4 passes. The branch is entered on the section alone, so a passing rate still
            ' ends the chain with Pr left True.
            If Val(rate) < 4 Then
                Pr = False
            End If
        ElseIf section = "194LC2" Or section = "LC2" Then
            If Val(rate) < 9 Then
                Pr = False
            End If
        ElseIf section = "194LC3" Or section = "LC3" Then
            If Val(rate) < 5 Then
                Pr = False
            End If
        ElseIf section = "194H" Then
            ' An empty or non-numeric AccYear reads as 0 and gets the 5 minimum.
            If Val(AccYear) >= 2024 And Val(rate) < 2 Then    ' w.e.f 29.06.2024
                Pr = False
            ElseIf Val(AccYear) < 2024 And Val(rate) < 5 Then   '  w.e.f 14.05.2020
                Pr = False
            End If
        ElseIf section = "194IC" And Val(rate) < 10 Then
            Pr = False
        ElseIf section = "194E" And Val(rate) < 20 Then
            Pr = False
        ElseIf section = "194K" And Val(rate) < 10 Then
            Pr = False
        ElseIf section = "194LA" And Val(rate) < 10 Then
            Pr = False
        ElseIf section = "194LBA" And Val(rate) < 10 Then
            Pr = False
        ElseIf section = "194LBB" And Val(rate) < 10 Then
            Pr = False
        ElseIf section = "194LBA-A" And Val(rate) < 10 And FormName = "26Q" Then 'w.e.f 01.10.2024
            Pr = False
        ElseIf section = "194LBA-A" And Val(rate) < 5 And FormName = "27Q" Then   '    Rate W. e. f. 1-04-2023
            Pr = False
        ElseIf section = "194LBA-B" And Val(rate) < 10 Then
            Pr = False
        ElseIf section = "194LBA-C" And Val(rate) < 30 And FormName = "27Q" Then   '    Rate W. e. f. 1-04-2023
            Pr = False
        ElseIf section = "194LBC" Then
            If Val(rate) >= 25 Or Val(rate) >= 30 Then
                Pr = True
            Else
                Pr = False
            End If
        ElseIf section = "194J" Then
            If Val(rate) >= 2 Or Val(rate) >= 10 Then
                Pr = True
            Else
                Pr = False
            End If
        ElseIf section = "194A" And Val(rate) < 10 Then
            Pr = False
        ElseIf section = "194IA" Then
            If Val(rate) >= 2 Or Val(rate) >= 1 Then
                Pr = True
            Else
                Pr = False
            End If
        ElseIf section = "194IB" Then
            If Val(rate) >= 10 Or Val(rate) >= 5 Then
                Pr = True
            Else
                Pr = False
            End If
        ElseIf section = "194C" Then
            If Val(rate) >= 2 Or Val(rate) >= 1 Then
                Pr = True
            Else
                Pr = False
            End If
        ElseIf section = "194I" Then
            If Val(rate) >= 2 Or Val(rate) >= 10 Then
                Pr = True
            Else
                Pr = False
            End If
        ElseIf section = "194NF" Or section = "194N-F" Or section = "194N" Or section = "194-N" Then
            ' Besides 194NF and 194N-F, this function also routes 194N and 194-N to the test that
            ' accepts exactly 2 or at least 5.
            If Val(rate) >= 5 Then
                Pr = True
            ElseIf Val(rate) < 5 And Val(rate) > 2 Then
                Pr = False
            ElseIf Val(rate) >= 2 Then
                Pr = True
            Else
                Pr = False
            End If
        End If
        CheckNewTDSRate26QBefore14May20 = Pr
    End Function

    ''' <summary>
    ''' Checks single-letter codes against minimums, several of them fractional. Codes with no
    ''' branch, such as A or K, pass at any rate.
    ''' </summary>
    Private Function CheckNewTDSRate27EQ(section As String, rate As String) As Boolean
        Dim Pr As Boolean
        Pr = True
        section = section.Trim.ToUpper()
        ' The test is strictly less-than, so 1.875 itself passes for B, C and D, while 1.87 fails.
        If section = "B" And Val(rate) < 1.875 Then
            Pr = False
        ElseIf section = "C" And Val(rate) < 1.875 Then
            Pr = False
        ElseIf section = "D" And Val(rate) < 1.875 Then
            Pr = False
        ElseIf section = "E" And Val(rate) < 0.75 Then
            Pr = False
        ElseIf section = "F" And Val(rate) < 1.5 Then
            Pr = False
        ElseIf section = "G" And Val(rate) < 1.5 Then
            Pr = False
        ElseIf section = "H" And Val(rate) < 1.5 Then
            Pr = False
        ElseIf section = "I" And Val(rate) < 3.75 Then
            Pr = False
        ElseIf section = "J" And Val(rate) < 0.75 Then
            Pr = False
        ElseIf section = "L" And Val(rate) < 0.75 Then
            Pr = False
        ElseIf section = "M" And Val(rate) < 0.75 Then
            Pr = False
        ElseIf section = "P" And Val(rate) < 0.5 Then
            Pr = False
        ElseIf section = "Q" And Val(rate) < 5 Then
            Pr = False
        ElseIf section = "O" And Val(rate) < 5 Then
            Pr = False
        ElseIf section = "R" And Val(rate) < 0.075 Then
            Pr = False
        End If
        CheckNewTDSRate27EQ = Pr
    End Function

    ''' <summary>
    ''' Chooses between two tables by AccYear. A year of 2026 or later uses the first table. Every
    ''' other value, including an empty or non-numeric AccYear that Val reads as 0, uses the second.
    ''' Within each table the first matching branch decides, and unmatched codes pass.
    ''' </summary>
    Private Function CheckNewTDSRate27EQBefore14May20(section As String, rate As String) As Boolean
        Dim Pr As Boolean
        Pr = True
        section = section.Trim.ToUpper()
        ' Example: AccYear "2026" with section Q and rate 5 returns False, because this table
        ' requires 20. With AccYear "2025", Q goes to the second table, where 5 meets the minimum
        ' and passes.
        If Val(AccYear) >= 2026 Then
            ' Most codes in this table need 2, and the J, L, M, P, R and MA to MJ codes need 1.
            If section = "A" And Val(rate) < 2 Then
                Pr = False
            ElseIf section = "B" And Val(rate) < 2 Then
                Pr = False
            ElseIf section = "B" And Val(rate) < 2 Then
                Pr = False
            ElseIf section = "C" And Val(rate) < 2 Then
                Pr = False
            ElseIf section = "D" And Val(rate) < 2 Then
                Pr = False
            ElseIf section = "E" And Val(rate) < 2 Then
                Pr = False
            ElseIf section = "F" And Val(rate) < 2 Then
                Pr = False
            ElseIf section = "G" And Val(rate) < 2 Then
                Pr = False
            ElseIf section = "H" And Val(rate) < 2 Then
                Pr = False
            ElseIf section = "I" And Val(rate) < 2 Then
                Pr = False
            ElseIf section = "J" And Val(rate) < 1 Then
                Pr = False
            ElseIf section = "L" And Val(rate) < 1 Then
                Pr = False
            ElseIf section = "M" And Val(rate) < 1 Then
                Pr = False
            ElseIf section = "P" And Val(rate) < 1 Then
                Pr = False
            ElseIf section = "Q" And Val(rate) < 20 Then
                Pr = False
            ElseIf section = "O" And Val(rate) < 2 Then
                Pr = False
            ElseIf section = "R" And Val(rate) < 1 Then
                Pr = False
            ElseIf section = "T" And Val(rate) < 2 Then
                ' T and the MA to MJ codes appear only in this table. Under the second table they
                ' match no branch and are accepted at any rate.
                Pr = False
            ElseIf section = "MA" And Val(rate) < 1 Then
                Pr = False
            ElseIf section = "MB" And Val(rate) < 1 Then
                Pr = False
            ElseIf section = "MC" And Val(rate) < 1 Then
                Pr = False
            ElseIf section = "MD" And Val(rate) < 1 Then
                Pr = False
            ElseIf section = "ME" And Val(rate) < 1 Then
                Pr = False
            ElseIf section = "MF" And Val(rate) < 1 Then
                Pr = False
            ElseIf section = "MG" And Val(rate) < 1 Then
                Pr = False
            ElseIf section = "MH" And Val(rate) < 1 Then
                Pr = False
            ElseIf section = "MI" And Val(rate) < 1 Then
                Pr = False
            ElseIf section = "MJ" And Val(rate) < 1 Then
                Pr = False
            End If
        Else
            ' For section A this period the minimum is 1, so 0.5 returns False while 1 and 2
            ' pass.
            If section = "A" And Val(rate) < 1 Then 'Before 14.05.2020.
                Pr = False
            ElseIf section = "B" And Val(rate) < 2.5 Then
                Pr = False
            ElseIf section = "C" And Val(rate) < 2.5 Then
                Pr = False
            ElseIf section = "D" And Val(rate) < 2.5 Then
                Pr = False
            ElseIf section = "E" And Val(rate) < 1 Then
                Pr = False
            ElseIf section = "F" And Val(rate) < 2 Then
                Pr = False
            ElseIf section = "G" And Val(rate) < 2 Then
                Pr = False
            ElseIf section = "H" And Val(rate) < 2 Then
                Pr = False
            ElseIf section = "I" And Val(rate) < 5 Then
                Pr = False
            ElseIf section = "J" And Val(rate) < 1 Then
                Pr = False
            ElseIf section = "L" And Val(rate) < 1 Then
                Pr = False
            ElseIf section = "M" And Val(rate) < 1 Then
                Pr = False
            ElseIf section = "P" And Val(rate) < 0.5 Then
                ' The P minimum is 0.5 here, half of the 1 required in the first table, so a rate
                ' of 0.5 passes only for years before 2026.
                Pr = False
            ElseIf section = "Q" And Val(rate) < 5 Then
                Pr = False
            ElseIf section = "O" And Val(rate) < 5 Then
                Pr = False
            ElseIf section = "R" And Val(rate) < 0.1 Then 'Before 14.05.2020.
                Pr = False
            End If
        End If
        ' Pr is only ever set to False, so the result is True whenever the chosen table had no
        ' branch for the section or the rate met its minimum.
        CheckNewTDSRate27EQBefore14May20 = Pr
    End Function
End Class
