Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports BrasatiaPostActivity

Imports System.Net.Http
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Decides whether the percentage entered for a payment section meets a minimum, returning True
    ''' to accept the rate and False to reject it. Four lookups cover numbered sections after and
    ''' before the revised-rate date and lettered codes under two tables, and all follow one
    ''' pattern: normalise the code, parse the rate with Val, walk an If/ElseIf chain where the
    ''' first matching branch decides, and otherwise keep True. Two form-level values declared
    ''' elsewhere steer some branches: FormName separates 26Q from 27Q limits, and AccYear, parsed
    ''' with Val, selects year-dependent minimums, so both must be set before any check runs.
    ''' </summary>
    Private Function CheckNewTDSRate26QAfter01October24(section As String, rate As String) As Boolean
        ' Starting at True means any section code the chain does not list, including an empty one,
        ' is accepted without a rate check.
        Dim res As Boolean = True
        ' Trimming and upper-casing let " 194q " match "194Q"; the rate is not normalised, so each
        ' branch calls Val, which reads the leading number ("2%" reads as 2) and yields 0 for text
        ' such as "" or "NA", failing every positive minimum.
        section = section.Trim.ToUpper
        ' Each test rejects only when the rate is strictly below the limit, so a rate equal to the
        ' minimum passes: for 194O, "0.1" is accepted and "0.09" rejected. A code whose rate
        ' clears its limit falls through the remaining tests, none of which match its code, and
        ' res stays True.
        If section = "194O" And Val(rate) < 0.1 Then
            res = False
        ElseIf section = "193" And Val(rate) < 10.0 Then
            res = False
        ElseIf section = "196D" And Val(rate) < 20.0 Then
            res = False
        ElseIf section = "196D(1A)" And Val(rate) < 10.0 Then
            res = False
        ElseIf section = "194" And Val(rate) < 10.0 Then
            res = False
        ElseIf section = "194A" And Val(rate) < 10.0 Then
            res = False
        ElseIf section = "194" And Val(rate) < 10.0 Then
            res = False
        ElseIf section = "194D" And Val(rate) < 5.0 Then
            res = False
        ElseIf section = "194M" And Val(rate) < 5.0 Then
            res = False

        ElseIf section = "194Q" And Val(rate) < 0.1 Then
            res = False
        ElseIf section = "194DA" And Val(rate) < 2.0 Then
            res = False
        ElseIf section = "194EE" And Val(rate) < 10.0 Then
            res = False
        ElseIf section = "194F" And Val(rate) < 20.0 Then
            res = False
        ElseIf section = "194G" And Val(rate) < 2.0 Then
            res = False
        ElseIf section = "194H" And Val(rate) < 2.0 Then
            res = False
        ElseIf section = "194IC" And Val(rate) < 10.0 Then
            res = False
        ElseIf section = "194K" And Val(rate) < 10.0 Then
            res = False
        ElseIf section = "194LA" And Val(rate) < 10.0 Then
            res = False

        ElseIf section = "194LBA" And Val(rate) < 10.0 Then
            res = False
        ElseIf section = "194LBB" And Val(rate) < 10.0 Then
            res = False
        ElseIf section = "194LBA-A" And Val(rate) < 10.0 And FormName = "26Q" Then
            res = False
        ElseIf section = "194LBA-A" And Val(rate) < 5.0 And FormName = "27Q" Then
            res = False
        ElseIf section = "194LBA-B" And Val(rate) < 10.0 Then
            res = False
        ElseIf section = "194LBA-C" And Val(rate) < 30.0 And FormName = "27Q" Then
            res = False
        ElseIf section = "194LBC" Then

            ' The second test can only be true when the first already is, so the effective floor
            ' is 25: "24.9" returns False, while "25" or "30" returns True.
            If Val(rate) >= 25 Or Val(rate) >= 30 Then 'must math criteria
                res = True
            Else
                res = False
            End If


        ElseIf section = "194J" Then

            ' As written this accepts any rate of 2 or more: "2" and "10" both pass and "1.5"
            ' fails.
            If Val(rate) >= 2 Or Val(rate) >= 10 Then 'must math criteria
                res = True
            Else
                res = False
            End If


        ElseIf section = "194A" And Val(rate) < 10.0 Then

            res = False

        ElseIf section = "194IA" Then

            ' Effective floor is 1: "1" passes and "0.75" fails.
            If Val(rate) >= 2 Or Val(rate) >= 1 Then 'must math criteria
                res = True
            Else
                res = False
            End If


        ElseIf section = "194IB" Then

            ' Effective floor is 5: "5" and "10" pass and "4" fails.
            If Val(rate) >= 10 Or Val(rate) >= 5 Then 'must math criteria
                res = True
            Else
                res = False
            End If


        ElseIf section = "194C" Then

            ' Accepts 1 and above, so "1" and "2" pass and "0.5" fails.
            If Val(rate) >= 2 Or Val(rate) >= 1 Then 'must math criteria
                res = True
            Else
                res = False
            End If


        ElseIf section = "194I" Then

            ' Accepts 2 and above: "2" passes and "1" fails.
            If Val(rate) >= 2 Or Val(rate) >= 10 Then 'must math criteria
                res = True
            Else
                res = False
            End If
        ElseIf section = "194NF" Or section = "194N-F" Then


            ' Together the three tests accept exactly 2 or anything from 5 up: "2" and "5" pass,
            ' "3" lands in the gap between 2 and 5 and fails, and "1.9" fails.
            If Val(rate) >= 5 Then 'must math criteria
                res = True
            ElseIf Val(rate) < 5 And Val(rate) > 2 Then
                res = False
            ElseIf Val(rate) >= 2 Then
                res = True
            Else
                res = False
            End If

        End If

        Return res
    End Function

    ''' <summary>
    ''' Same chain pattern with extra codes (196B, 196C, 19T, 194E, the LC codes and the 194N
    ''' spellings) and year-dependent limits for 194O and 194H read from AccYear; some shared codes
    ''' carry higher floors here, for example 194DA and 194G need 5 rather than 2.
    ''' </summary>
    Private Function CheckNewTDSRate26QBefore14May20(section As String, rate As String) As Boolean
        Dim res As Boolean = True
        section = section.Trim.ToUpper

        If section = "193" And Val(rate) < 10.0 Then
            res = False
        ElseIf section = "196D" And Val(rate) < 20.0 Then
            res = False
        ElseIf section = "196B" And Val(rate) < 10.0 Then
            res = False
        ElseIf section = "196C" And Val(rate) < 11.0 Then
            res = False
        ElseIf section = "19T" And Val(rate) < 10.0 Then
            res = False
        ElseIf section = "196D(1A)" And Val(rate) < 10.0 Then
            res = False
        ElseIf section = "194" And Val(rate) < 10.0 Then
            res = False
        ElseIf section = "194A" And Val(rate) < 10.0 Then
            res = False
        ElseIf section = "194" And Val(rate) < 10.0 Then
            res = False
        ElseIf section = "194D" And Val(rate) < 5.0 Then
            res = False
        ElseIf section = "194M" And Val(rate) < 5.0 Then
            res = False
        ElseIf section = "194O" And Val(rate) < 1.0 Then

            ' This branch is entered only for rates below 1; from AccYear 2026 on it rejects just
            ' those under 0.1, so "0.5" passes for 2026 but fails for 2025, while any rate of 1 or
            ' more skips the branch and is accepted.
            If Val(AccYear) >= 2026 And Val(rate) < 0.1 Then
                res = False
            ElseIf Val(AccYear) < 2026 And Val(rate) < 1.0 Then
                res = False
            End If
        ElseIf section = "194Q" And Val(rate) < 0.1 Then
            res = False
        ElseIf section = "194DA" And Val(rate) < 5.0 Then
            res = False
        ElseIf section = "194EE" And Val(rate) < 10.0 Then
            res = False
        ElseIf section = "194F" And Val(rate) < 20.0 Then
            res = False
        ElseIf section = "194G" And Val(rate) < 5.0 Then
            res = False
        ElseIf section = "194LC1" Or section = "LC1" Then
            ' The bare codes "LC1", "LC2" and "LC3" match alongside the 194-prefixed codes, with
            ' floors of 4, 9 and 5 respectively.
            If Val(rate) < 4.0 Then res = False

        ElseIf section = "194LC2" Or section = "LC2" Then
            If Val(rate) < 9.0 Then res = False

        ElseIf section = "194LC3" Or section = "LC3" Then
            If Val(rate) < 5.0 Then res = False

        ElseIf section = "194H" Then
            ' An AccYear from 2024 on needs at least 2 and one before 2024 at least 5.
            If Val(AccYear) >= 2024 And Val(rate) < 2.0 Then
                res = False
            ElseIf Val(AccYear) < 2024 And Val(rate) < 5.0 Then
                res = False
            End If
        ElseIf section = "194IC" And Val(rate) < 10.0 Then
            res = False
        ElseIf section = "194E" And Val(rate) < 20.0 Then
            res = False
        ElseIf section = "194K" And Val(rate) < 10.0 Then
            res = False
        ElseIf section = "194LA" And Val(rate) < 10.0 Then
            res = False
        ElseIf section = "194LBA" And Val(rate) < 10.0 Then
            res = False
        ElseIf section = "194LBB" And Val(rate) < 10.0 Then
            res = False
        ElseIf section = "194LBA-A" And Val(rate) < 10.0 And FormName = "26Q" Then
            res = False
        ElseIf section = "194LBA-A" And Val(rate) < 5.0 And FormName = "27Q" Then
            res = False
        ElseIf section = "194LBA-B" And Val(rate) < 10.0 Then
            res = False
        ElseIf section = "194LBA-C" And Val(rate) < 30.0 And FormName = "27Q" Then
            res = False
        ElseIf section = "194LBC" Then

            If Val(rate) >= 25 Or Val(rate) >= 30 Then 'must math criteria
                res = True
            Else
                res = False
            End If


        ElseIf section = "194J" Then

            If Val(rate) >= 2 Or Val(rate) >= 10 Then 'must math criteria
                res = True
            Else
                res = False
            End If


        ElseIf section = "194A" And Val(rate) < 10.0 Then
            res = False
        ElseIf section = "194IA" Then

            If Val(rate) >= 2 Or Val(rate) >= 1 Then 'must math criteria
                res = True
            Else
                res = False
            End If


        ElseIf section = "194IB" Then

            If Val(rate) >= 10 Or Val(rate) >= 5 Then 'must math criteria
                res = True
            Else
                res = False
            End If


        ElseIf section = "194C" Then

            If Val(rate) >= 2 Or Val(rate) >= 1 Then 'must math criteria
                res = True
            Else
                res = False
            End If


        ElseIf section = "194I" Then

            If Val(rate) >= 2 Or Val(rate) >= 10 Then 'must math criteria
                res = True
            Else
                res = False
            End If
        ElseIf section = "194NF" Or section = "194N-F" Or section = "194N" Or section = "194-N" Then


            ' The 194N spellings share the rule traced for 194NF: exactly 2 or at least 5 passes,
            ' and "3" fails.
            If Val(rate) >= 5 Then 'must math criteria
                res = True
            ElseIf Val(rate) < 5 And Val(rate) > 2 Then
                res = False
            ElseIf Val(rate) >= 2 Then
                res = True
            Else
                res = False
            End If

        End If

        Return res
    End Function

    ''' <summary>
    ''' Lettered codes each have one fixed floor that ignores AccYear and FormName; a code with no
    ''' branch, such as "A", passes whatever its rate.
    ''' </summary>
    Private Function CheckNewTDSRate27EQ(section As String, rate As String) As Boolean
        Dim res As Boolean = True
        section = section.Trim.ToUpper
        ' For example "B" at "1.875" passes and at "1.8" fails, while "R" accepts anything from
        ' 0.075.
        If section = "B" And Val(rate) < 1.875 Then
            res = False
        ElseIf section = "C" And Val(rate) < 1.875 Then
            res = False
        ElseIf section = "D" And Val(rate) < 1.875 Then
            res = False
        ElseIf section = "E" And Val(rate) < 0.75 Then
            res = False
        ElseIf section = "F" And Val(rate) < 1.5 Then
            res = False
        ElseIf section = "G" And Val(rate) < 1.5 Then
            res = False
        ElseIf section = "H" And Val(rate) < 1.5 Then
            res = False
        ElseIf section = "I" And Val(rate) < 3.75 Then
            res = False
        ElseIf section = "J" And Val(rate) < 0.75 Then
            res = False
        ElseIf section = "L" And Val(rate) < 0.75 Then
            res = False
        ElseIf section = "M" And Val(rate) < 0.75 Then
            res = False
        ElseIf section = "P" And Val(rate) < 0.5 Then
            res = False
        ElseIf section = "Q" And Val(rate) < 5.0 Then
            res = False
        ElseIf section = "O" And Val(rate) < 5.0 Then
            res = False
        ElseIf section = "R" And Val(rate) < 0.075 Then
            res = False

        End If

        Return res
    End Function

    ''' <summary>
    ''' AccYear picks between two tables: from 2026 most codes need 1 or 2, "Q" needs 20, and "T"
    ''' and "MA" to "MJ" gain floors; earlier years use the older floors and leave those extra codes
    ''' unchecked.
    ''' </summary>
    Private Function CheckNewTDSRate27EQBefore14May20(section As String, rate As String) As Boolean
        Dim res As Boolean = True
        section = section.Trim.ToUpper

        ' Val of an unset or non-numeric AccYear is 0, so such a form is checked against the
        ' earlier-year table.
        If Val(AccYear) >= 2026 Then 'Effect from October, 2024

            ' Rejection again needs a rate strictly below the floor, so "J" at "1" passes and "A"
            ' at "1.9" fails.
            If section = "A" And Val(rate) < 2 Then
                res = False
            ElseIf section = "B" And Val(rate) < 2 Then
                res = False
            ElseIf section = "B" And Val(rate) < 2 Then
                res = False
            ElseIf section = "C" And Val(rate) < 2 Then
                res = False
            ElseIf section = "D" And Val(rate) < 2 Then
                res = False
            ElseIf section = "E" And Val(rate) < 2 Then
                res = False
            ElseIf section = "F" And Val(rate) < 2 Then
                res = False
            ElseIf section = "G" And Val(rate) < 2 Then
                res = False
            ElseIf section = "H" And Val(rate) < 2 Then
                res = False
            ElseIf section = "I" And Val(rate) < 2 Then
                res = False
            ElseIf section = "J" And Val(rate) < 1 Then
                res = False
            ElseIf section = "L" And Val(rate) < 1 Then
                res = False
            ElseIf section = "M" And Val(rate) < 1 Then
                res = False
            ElseIf section = "P" And Val(rate) < 1 Then
                res = False
            ElseIf section = "Q" And Val(rate) < 20 Then
                res = False
            ElseIf section = "O" And Val(rate) < 2 Then
                res = False
            ElseIf section = "R" And Val(rate) < 1 Then
                res = False
            ElseIf section = "T" And Val(rate) < 2 Then
                res = False
            ElseIf section = "MA" And Val(rate) < 1 Then
                res = False
            ElseIf section = "MB" And Val(rate) < 1 Then
                res = False
            ElseIf section = "MC" And Val(rate) < 1 Then
                res = False
            ElseIf section = "MD" And Val(rate) < 1 Then
                res = False
            ElseIf section = "ME" And Val(rate) < 1 Then
                res = False
            ElseIf section = "MF" And Val(rate) < 1 Then
                res = False
            ElseIf section = "MG" And Val(rate) < 1 Then
                res = False
            ElseIf section = "MH" And Val(rate) < 1 Then
                res = False
            ElseIf section = "MI" And Val(rate) < 1 Then
                res = False
            ElseIf section = "MJ" And Val(rate) < 1 Then
                res = False


            End If

        Else
            ' "A" needs a rate of at least 1: "1" and "2" pass, while "0.5" fails.
            If section = "A" And Val(rate) < 1 Then
                res = False
            ElseIf section = "B" And Val(rate) < 2.5 Then
                res = False
            ElseIf section = "C" And Val(rate) < 2.5 Then
                res = False
            ElseIf section = "D" And Val(rate) < 2.5 Then
                res = False
            ElseIf section = "E" And Val(rate) < 1 Then
                res = False
            ElseIf section = "F" And Val(rate) < 2 Then
                res = False
            ElseIf section = "G" And Val(rate) < 2 Then
                res = False
            ElseIf section = "H" And Val(rate) < 2 Then
                res = False
            ElseIf section = "I" And Val(rate) < 5 Then
                res = False
            ElseIf section = "J" And Val(rate) < 1 Then
                res = False
            ElseIf section = "L" And Val(rate) < 1 Then
                res = False
            ElseIf section = "M" And Val(rate) < 1 Then
                res = False
            ElseIf section = "P" And Val(rate) < 0.5 Then
                res = False
            ElseIf section = "Q" And Val(rate) < 5 Then
                res = False
            ElseIf section = "O" And Val(rate) < 5 Then
                res = False
            ElseIf section = "R" And Val(rate) < 0.1 Then
                res = False
            End If

        End If

        Return res
    End Function

End Class
