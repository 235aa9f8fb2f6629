Imports DevExpress.Office.Utils

Imports DevExpress.Spreadsheet


Imports DevExpress

Imports System.Data.OleDb

Partial Public Class Frm_ExcelUtility
    Inherits Form

    
	#Region "Verify section fill"
    ''' <summary>
    ''' Checks one section or collection-code cell at row r, column c of Tmpsheet against the return
    ''' type held in FormName. It returns True unless a rule fails, in which case it paints the cell
    ''' red and returns False. Each return type reads the code with its own normalisation, then
    ''' tests it in one of two ways: it compares the transaction date from the same row (column 6
    ''' for 26Q and 27Q, column 7 for 27EQ) with a fixed cutoff, or it compares the numeric AccYear
    ''' with a threshold year. The result starts as True and is only ever set to False, so a row
    ''' passes unless some branch rejects it. A FormName matching none of the three types leaves the
    ''' cell untouched and returns True. Some branches also repaint valid cells white or write a
    ''' default code, so the sheet is changed as well as checked.
    ''' </summary>
    Private Function VerifytmpSectionDeductee(ByVal r As Double, ByVal c As Double) As Boolean
        VerifytmpSectionDeductee = True
        Dim tmpSection As String
        If FormName = "26Q" Then
            ' For 26Q the upper-cased display text is compared untrimmed, so a code with
            ' surrounding spaces matches none of the named branches and falls through to the final
            ' list check.
            tmpSection = UCase(DBNullToStr(Tmpsheet.Cells(r, c).DisplayText))
            If tmpSection = "194NF" Or tmpSection = "194N-F" Then
                ' Date rules parse column 6 with CDate under the current culture. Text that cannot
                ' be read as a date skips the rule; the date column's own check refuses it. A date
                ' earlier than the cutoff rejects the code, and the cutoff day itself passes.
                If IsDate(Trim(Tmpsheet.Cells(r, 6).DisplayText.ToString)) AndAlso CDate(Trim(Tmpsheet.Cells(r, 6).DisplayText.ToString)) < CDate("01/07/2020") Then
                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                    VerifytmpSectionDeductee = False
                End If
            ElseIf tmpSection = "194JC" Or tmpSection = "194_A" Then
                If CDate(Trim(Tmpsheet.Cells(r, 6).DisplayText.ToString)) < CDate("01/04/2026") Then
                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                    VerifytmpSectionDeductee = False
                End If
            ElseIf tmpSection = "194IC" Then
                If CDate(Trim(Tmpsheet.Cells(r, 6).DisplayText.ToString)) < CDate("01/04/2025") Then
                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                    VerifytmpSectionDeductee = False
                End If

                'Section 194T Payment to partners of firm if paid or credited on/after 01/04/2025.
            ElseIf tmpSection = "194T" Then
                If CDate(Trim(Tmpsheet.Cells(r, 6).DisplayText.ToString)) < CDate("01/04/2025") Then
                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                    VerifytmpSectionDeductee = False
                End If
            ElseIf tmpSection = "194LBA(A)" Or tmpSection = "194LBA(B)" Or tmpSection = "194LBA-A" Or tmpSection = "194LBA-B" Then
                ' Year rules use Val, which reads leading digits and gives 0 for non-numeric or
                ' empty text. A blank AccYear is therefore always below the threshold and rejects
                ' the code.
                If Val(AccYear) < 2020 Then
                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                    VerifytmpSectionDeductee = False
                End If
            ElseIf tmpSection = "194-IA" Then
                If Val(AccYear) < 2013 Then
                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                    VerifytmpSectionDeductee = False
                End If
            ElseIf tmpSection = "194Q" Then
                If CDate(Trim(Tmpsheet.Cells(r, 6).DisplayText.ToString)) < CDate("01/07/2021") Then
                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                    VerifytmpSectionDeductee = False
                End If
            ElseIf tmpSection = "194O" Then
                If CDate(Trim(Tmpsheet.Cells(r, 6).DisplayText.ToString)) < CDate("01/10/2020") Then
                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                    VerifytmpSectionDeductee = False
                End If
            ElseIf tmpSection = "194LBA(A)" Or tmpSection = "194LBA(B)" Or tmpSection = "194LBA-A" Or tmpSection = "194LBA-B" Then
                If Val(AccYear) < 2020 Then
                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                    VerifytmpSectionDeductee = False
                End If
            ElseIf tmpSection = "194-IA" Or tmpSection = "194-IB" Or tmpSection = "194IA" Or tmpSection = "194IB" Then
                If Val(AccYear) < 2013 Then
                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                    VerifytmpSectionDeductee = False
                End If
            ElseIf tmpSection = "194IC" Then
                If Val(AccYear) < 2017 Then
                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                    VerifytmpSectionDeductee = False
                End If
            ElseIf tmpSection = "194K" Then
                If Val(AccYear) < 2020 Then
                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                    VerifytmpSectionDeductee = False
                End If
            ElseIf tmpSection = "194LBA" Or tmpSection = "194DA" Then
                If CDate(Trim(Tmpsheet.Cells(r, 6).DisplayText.ToString)) < CDate("01/10/2014") Then
                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                    VerifytmpSectionDeductee = False
                End If
            ElseIf tmpSection = "194LBC" Then
                If CDate(Trim(Tmpsheet.Cells(r, 6).DisplayText.ToString)) < CDate("01/06/2016") Then
                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                    VerifytmpSectionDeductee = False
                End If
            ElseIf tmpSection = "194N" Then
                If CDate(Trim(Tmpsheet.Cells(r, 6).DisplayText.ToString)) < CDate("01/09/2019") Then
                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                    VerifytmpSectionDeductee = False
                End If
            ElseIf tmpSection = "192A" Or tmpSection = "194LBB" Then
                If CDate(Trim(Tmpsheet.Cells(r, 6).DisplayText.ToString)) < CDate("01/06/2015") Then
                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                    VerifytmpSectionDeductee = False
                End If
            Else
                ' Codes not matched above end up here. From AccYear 2020, plain 194J is refused
                ' and 194JA or 194JB are accepted; before 2020, 194JA and 194JB are refused.
                ' Example: AccYear "2021" with "194JA" paints the cell white and jumps to end3,
                ' returning True. AccYear "2019" with the same code paints it red and returns
                ' False.
                If Val(AccYear) >= 2020 Then
                    If tmpSection = "194J" Then
                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                        VerifytmpSectionDeductee = False
                        ' GoTo end3 skips the list check and the 194I rule below, so the decisions
                        ' in this block are final.
                        GoTo end3
                    ElseIf tmpSection = "194JA" Or tmpSection = "194JB" Then
                        Tmpsheet.Cells(r, c).FillColor = Color.White
                        GoTo end3
                    End If
                Else
                    If Val(AccYear) < 2020 Then
                        If tmpSection = "194JA" Or tmpSection = "194JB" Then
                            Tmpsheet.Cells(r, c).FillColor = Color.Red
                            VerifytmpSectionDeductee = False
                            GoTo end3
                        End If
                    End If

                End If

                ' A code missing from this list, including one with stray spaces, is painted red
                ' here, and the return value is left as it stands.
                If Not (tmpSection = "194I" Or tmpSection = "194R" Or tmpSection = "194S" Or tmpSection = "194JA" Or tmpSection = "194JB" Or tmpSection = "193" Or tmpSection = "194" Or tmpSection = "194A" Or tmpSection = "194B" Or tmpSection = "194BB" Or tmpSection = "194C" Or tmpSection = "194D" Or tmpSection = "194EE" Or tmpSection = "194F" Or tmpSection = "194G" Or tmpSection = "194H" Or tmpSection = "194J" Or tmpSection = "194K" Or tmpSection = "194IA" Or tmpSection = "194IB" Or tmpSection = "194LA" Or tmpSection = "194N" Or tmpSection = "194K" And tmpSection <> "") Then
                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                End If

                If tmpSection = "194I" Then
                    ' 194I is refused once AccYear exceeds 2012: "2013" fails and "2012" passes.
                    If Val(AccYear) > 2012 Then
                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                        VerifytmpSectionDeductee = False
                    End If
                End If
            End If
        ElseIf FormName = "27Q" Then
            ' VarSection is the 27Q whitelist used only from AccYear 2026. Contains compares whole
            ' strings exactly, which is why the next line upper-cases and trims the cell text.
            Dim VarSection() As String = {"192A", "194E", "194LB", "194LBA(A)", "194LBA(B)", "194LBA(C)", "194LBB", "194LBC", "194LC1", "194LC2", "194LC3", "LC1", "LC2", "LC3", "194N", "194-N", "194T", "195", "196B", "196C", "196D", "196D(1A)"}
            tmpSection = UCase(DBNullToStr(Tmpsheet.Cells(r, c).DisplayText)).Trim
            ' From AccYear 2026 onward, membership in VarSection is the only test and no
            ' transaction date is read. An empty cell is not in the list and fails.
            If Val(AccYear) >= 2026 Then
                If Not VarSection.Contains(tmpSection) Then
                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                    VerifytmpSectionDeductee = False
                End If
            Else
                ' Before 2026 the cell is read again without Trim, so the comparisons below match
                ' the displayed text exactly as shown.
                tmpSection = UCase(DBNullToStr(Tmpsheet.Cells(r, c).DisplayText))
                If tmpSection = "194LBA" Then
                    ' The 27Q date rules also parse column 6 with CDate. Upper-casing does not
                    ' change digits or separators, so this behaves like the trimmed reads.
                    If CDate(UCase(DBNullToStr(Tmpsheet.Cells(r, 6).DisplayText))) < CDate("01/10/2014") Then
                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                        VerifytmpSectionDeductee = False
                    End If
                ElseIf tmpSection = "196D(1A)" Then
                    If CDate(UCase(DBNullToStr(Tmpsheet.Cells(r, 6).DisplayText))) < CDate("01/11/2020") Then
                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                        VerifytmpSectionDeductee = False
                    End If
                ElseIf tmpSection = "194N" Then
                    If CDate(Trim(Tmpsheet.Cells(r, 6).DisplayText.ToString)) < CDate("01/09/2019") Then
                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                        VerifytmpSectionDeductee = False
                    End If
                ElseIf tmpSection = "194NF" Or tmpSection = "194N-F" Then
                    If CDate(Trim(Tmpsheet.Cells(r, 6).DisplayText.ToString)) < CDate("01/07/2020") Then
                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                        VerifytmpSectionDeductee = False
                    End If

                ElseIf tmpSection = "194LBB" Then
                    If CDate(UCase(DBNullToStr(Tmpsheet.Cells(r, 6).DisplayText))) < CDate("01/06/2015") Then
                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                        VerifytmpSectionDeductee = False
                    End If
                ElseIf tmpSection = "194LBC" Then
                    If CDate(UCase(DBNullToStr(Tmpsheet.Cells(r, 6).DisplayText))) < CDate("01/06/2016") Then
                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                        VerifytmpSectionDeductee = False
                    End If
                ElseIf tmpSection = "192A" Then
                    If CDate(UCase(DBNullToStr(Tmpsheet.Cells(r, 6).DisplayText))) < CDate("01/06/2015") Then
                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                        VerifytmpSectionDeductee = False
                    End If
                ElseIf Not (tmpSection = "194NF" Or tmpSection = "194LC" Or tmpSection = "194LD" Or tmpSection = "194N" Or tmpSection = "194LB" Or tmpSection = "194E" Or tmpSection = "195" Or tmpSection = "196A" Or tmpSection = "196B" Or tmpSection = "196C" Or tmpSection = "196D") Then
                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                    VerifytmpSectionDeductee = False
                End If
            End If

        ElseIf FormName = "27EQ" Then
            ' 27EQ holds a collection code rather than a section. It is trimmed and upper-cased
            ' before the letter tests.
            Dim VarNature As String = UCase(DBNullToStr(Tmpsheet.Cells(r, c).DisplayText)).Trim
            If VarNature = "P" Or VarNature = "Q" Or VarNature = "O" Or VarNature = "R" Then 'FORM 27EQ S.NO 7
                ' For these four codes the transaction date comes from column 7, not column 6. A
                ' date before the cutoff fails, and unreadable text raises an exception from
                ' CDate.
                If CDate(Trim(Tmpsheet.Cells(r, 7).DisplayText.ToString)) < CDate("01/10/2020") Then
                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                    VerifytmpSectionDeductee = False
                End If
            Else
                ' 206C is accepted only up to AccYear 2012. Unlike Val, CDbl raises an exception
                ' when AccYear is not numeric.
                If UCase(DBNullToStr(Tmpsheet.Cells(r, c).DisplayText)) = "206C" Then
                    If CDbl(AccYear) > 2012 Then
                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                        VerifytmpSectionDeductee = False
                    End If
                ElseIf Len(Trim(DBNullToStr(Tmpsheet.Cells(r, c).DisplayText))) = 1 Then 'If length = 1
                    If CDbl(AccYear) > 2012 Then
                        CurrentVal = UCase(DBNullToStr(Tmpsheet.Cells(r, c).DisplayText))
                        If Not (UCase(Trim(CurrentVal)) = "A" Or UCase(Trim(CurrentVal)) = "B" Or UCase(Trim(CurrentVal)) = "C" Or UCase(Trim(CurrentVal)) = "D" Or UCase(Trim(CurrentVal)) = "E" Or UCase(Trim(CurrentVal)) = "F" Or UCase(Trim(CurrentVal)) = "G" Or UCase(Trim(CurrentVal)) = "H" Or UCase(Trim(CurrentVal)) = "I" Or UCase(Trim(CurrentVal)) = "J" Or UCase(Trim(CurrentVal)) = "K" Or UCase(Trim(CurrentVal)) = "N" Or UCase(Trim(CurrentVal)) = "M" Or UCase(Trim(CurrentVal)) = "L" Or UCase(Trim(CurrentVal)) = "P" Or UCase(Trim(CurrentVal)) = "O" Or UCase(Trim(CurrentVal)) = "Q" Or UCase(Trim(CurrentVal)) = "R") Then
                            Tmpsheet.Cells(r, c).FillColor = Color.Red
                            VerifytmpSectionDeductee = False
                        End If
                    Else
                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                        VerifytmpSectionDeductee = False
                    End If
                ElseIf UCase(DBNullToStr(Tmpsheet.Cells(r, c).DisplayText)) = "" Then
                    If CDbl(AccYear) < 2013 Then
                        Tmpsheet.Cells(r, c).SetValue("206C")
                    Else
                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                        VerifytmpSectionDeductee = False
                    End If
                Else
                    ' Any longer code other than 206C passes and is painted white, overriding any
                    ' red fill already on the cell.
                    Tmpsheet.Cells(r, c).FillColor = Color.White
                End If
            End If

        End If
' Every early exit by GoTo lands here, and the function returns whatever value the result last
' held.
end3:
    End Function
#End Region
End Class
