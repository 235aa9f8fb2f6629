Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

 ''' <summary>
 ''' Brings one deductee row in line with the new provision text and payment code for its old
 ''' section code, with the provision in column 1 and the code in column 2 of row R. Each listed
 ''' section has a fixed target pair. The row's current cells are compared after trimming and
 ''' upper-casing, and they are rewritten only when either one differs, so a row that is already
 ''' correct is left untouched. Only 194C ignores the current cells and picks its pair from the
 ''' fourth character of the tax ID in column 3. The result is True once the Select finishes and
 ''' False if any cell access throws.
 ''' </summary>
 Private Function GetNewSection2025_Form26Q_TmpSheet(ByRef sheet As DevExpress.Spreadsheet.Worksheet, R As Double, Section As String) As Boolean
        ' Any exception from reading or writing a cell jumps straight to the Catch, and nothing is
        ' rolled back. A write made before the throw stays in the sheet, such as the first
        ' SetValue of a pair.
        Try
            ' Section is not trimmed here, so the caller must pass a value spelled exactly like
            ' one of the Case labels, parentheses included for 194LBA(A) and 194LBA(B). A value
            ' that matches no label skips every branch, leaves the row unchanged and still returns
            ' True.
            Select Case Section
                ' DevExpress cell indices are zero-based, so column 1 is sheet column B (provision
                ' text), column 2 is column C (payment code) and column 3 is column D (tax ID). R
                ' is a Double that is converted to an integer row index on each access using VB
                ' rounding, so 4.5 becomes row index 4.
                Case "192A"
                    ' The first test looks only at the provision cell. Because of trimming and
                    ' upper-casing, " 392(7) " counts as a match. Any other text rewrites both
                    ' cells without reading the code cell.
                    If sheet.Cells(R, 1).DisplayText.Trim.ToUpper <> "392(7)" Then
                        ' Both cells are written together so the code never disagrees with the
                        ' provision that was just set.
                        sheet.Cells(R, 1).SetValue("392(7)")
                        sheet.Cells(R, 2).SetValue("1004")
                    Else
                        ' This is reached only when the provision already matches. The empty Then
                        ' branch is the no-change path, so an existing 1004 (after trimming) is
                        ' kept and nothing is written.
                        If sheet.Cells(R, 2).DisplayText.Trim.ToUpper = "1004" Then
                        Else
                            ' A wrong code also causes the provision to be rewritten. This
                            ' replaces the text that matched loosely with the exact target
                            ' spelling, dropping surrounding spaces and fixing case.
                            sheet.Cells(R, 1).SetValue("392(7)")
                            sheet.Cells(R, 2).SetValue("1004")
                        End If
                    End If
                Case "193"
                    ' The target text is mixed case, so .ToUpper on the literal is needed for a
                    ' match to be possible. Without it, the upper-cased cell text could never
                    ' equal the literal and every 193 row would be rewritten on each run.
                    If sheet.Cells(R, 1).DisplayText.Trim.ToUpper <> "393(1) [Table Sl. No. 5 (i)]".ToUpper Then
                        sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 5 (i)]")
                        sheet.Cells(R, 2).SetValue("1019")
                    Else
                        If sheet.Cells(R, 2).DisplayText.Trim.ToUpper = "1019" Then
                        Else
                            sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 5 (i)]")
                            sheet.Cells(R, 2).SetValue("1019")
                        End If
                    End If
                ' From here every section repeats the same two-level pattern. Each branch holds
                ' six literals: the compared provision, the compared code, and two writes of each.
                ' Changing a mapping means changing all six together.
                Case "194"
                    If sheet.Cells(R, 1).DisplayText.Trim.ToUpper <> "393(1) [Table Sl. No. 7]".ToUpper Then
                        sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 7]")
                        sheet.Cells(R, 2).SetValue("1029")
                    Else
                        If sheet.Cells(R, 2).DisplayText.Trim.ToUpper = "1029" Then
                        Else
                            sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 7]")
                            sheet.Cells(R, 2).SetValue("1029")
                        End If
                    End If
                ' 194A and 194-A are separate labels with different targets. The plain form goes
                ' to D(a) with 1020, and the hyphenated form goes to D(b) with 1021, so the hyphen
                ' in the incoming code decides the outcome.
                Case "194A"
                    If sheet.Cells(R, 1).DisplayText.Trim.ToUpper <> "393(1) [Table Sl. No. 5 (ii).D(a)]".ToUpper Then
                        sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 5 (ii).D(a)]")
                        sheet.Cells(R, 2).SetValue("1020")
                    Else
                        If sheet.Cells(R, 2).DisplayText.Trim.ToUpper = "1020" Then
                        Else
                            sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 5 (ii).D(a)]")
                            sheet.Cells(R, 2).SetValue("1020")
                        End If
                    End If
                ' The two 194A targets differ only in the D suffix. A row holding the D(a) text
                ' therefore fails the comparison here and is rewritten to D(b) with 1021.
                Case "194-A"
                    If sheet.Cells(R, 1).DisplayText.Trim.ToUpper <> "393(1) [Table Sl. No. 5 (ii).D(b)]".ToUpper Then
                        sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 5 (ii).D(b)]")
                        sheet.Cells(R, 2).SetValue("1021")
                    Else
                        If sheet.Cells(R, 2).DisplayText.Trim.ToUpper = "1021" Then
                        Else
                            sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 5 (ii).D(b)]")
                            sheet.Cells(R, 2).SetValue("1021")
                        End If
                    End If
                ' The 393(3) targets use a different subsection from the 393(1) ones: 194B, 194BA,
                ' 194BB, 194G, 194N, 194-N, 194EE and 194T. The comparison includes the
                ' subsection, so a row with the right table number under the wrong subsection is
                ' still rewritten.
                Case "194B"
                    If sheet.Cells(R, 1).DisplayText.Trim.ToUpper <> "393(3) [Table Sl. No. 1]".ToUpper Then
                        sheet.Cells(R, 1).SetValue("393(3) [Table Sl. No. 1]")
                        sheet.Cells(R, 2).SetValue("1058")
                    Else
                        If sheet.Cells(R, 2).DisplayText.Trim.ToUpper = "1058" Then
                        Else
                            sheet.Cells(R, 1).SetValue("393(3) [Table Sl. No. 1]")
                            sheet.Cells(R, 2).SetValue("1058")
                        End If
                    End If
                ' 194B, 194BA and 194BB take 393(3) entries 1, 2 and 3, with codes 1058, 1060 and
                ' 1062.
                Case "194BA"
                    If sheet.Cells(R, 1).DisplayText.Trim.ToUpper <> "393(3) [Table Sl. No. 2]".ToUpper Then
                        sheet.Cells(R, 1).SetValue("393(3) [Table Sl. No. 2]")
                        sheet.Cells(R, 2).SetValue("1060")
                    Else
                        If sheet.Cells(R, 2).DisplayText.Trim.ToUpper = "1060" Then
                        Else
                            sheet.Cells(R, 1).SetValue("393(3) [Table Sl. No. 2]")
                            sheet.Cells(R, 2).SetValue("1060")
                        End If
                    End If
                Case "194BB"
                    If sheet.Cells(R, 1).DisplayText.Trim.ToUpper <> "393(3) [Table Sl. No. 3]".ToUpper Then
                        sheet.Cells(R, 1).SetValue("393(3) [Table Sl. No. 3]")
                        sheet.Cells(R, 2).SetValue("1062")
                    Else
                        If sheet.Cells(R, 2).DisplayText.Trim.ToUpper = "1062" Then
                        Else
                            sheet.Cells(R, 1).SetValue("393(3) [Table Sl. No. 3]")
                            sheet.Cells(R, 2).SetValue("1062")
                        End If
                    End If
                ' 194C is the only branch with no comparison. It writes both cells every time and
                ' chooses the pair from the payee's tax ID in column 3.
                Case "194C"
                    ' Mid(text, 4, 1) takes the fourth character of the tax ID, and UCase makes
                    ' lower case count. A text shorter than four characters gives no character,
                    ' and Trim removes a space, so short, blank or spaced IDs fall to the Else.
                    ' Example: ABCPD1234E gives P and takes D(a) with 1023. ABCFD1234E gives F and
                    ' takes D(b) with 1024.
                    If UCase(Trim(Mid(sheet.Cells(R, 3).DisplayText, 4, 1))) = "P" Or UCase(Trim(Mid(sheet.Cells(R, 3).DisplayText, 4, 1))) = "H" Then
                        ' If the fourth character is P or H, in either case, the row gets D(a)
                        ' with code 1023.
                        sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 6 (i).D(a)]")
                        sheet.Cells(R, 2).SetValue("1023")
                    Else
                        ' Any other fourth character, or a tax ID too short to have one, leads to
                        ' D(b) with code 1024.
                        sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 6 (i).D(b)]")
                        sheet.Cells(R, 2).SetValue("1024")
                    End If
                ' 194D and 194H map to neighbouring entries under Table Sl. No. 1: (i) with 1005
                ' and (ii) with 1006. Their provision texts differ only in the trailing numeral.
                Case "194D"
                    If sheet.Cells(R, 1).DisplayText.Trim.ToUpper <> "393(1) [Table Sl. No. 1 (i)]".ToUpper Then
                        sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 1 (i)]")
                        sheet.Cells(R, 2).SetValue("1005")
                    Else
                        If sheet.Cells(R, 2).DisplayText.Trim.ToUpper = "1005" Then
                        Else
                            sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 1 (i)]")
                            sheet.Cells(R, 2).SetValue("1005")
                        End If
                    End If
                ' 194DA, 194Q, 194R, 194O, 194-O and 194S all sit under Table Sl. No. 8. They are
                ' told apart by the numeral in parentheses and by their codes: 1030, 1031, 1033,
                ' 1035 (shared by 194O and 194-O) and 1037.
                Case "194DA"
                    If sheet.Cells(R, 1).DisplayText.Trim.ToUpper <> "393(1) [Table Sl. No. 8 (i)]".ToUpper Then
                        sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 8 (i)]")
                        sheet.Cells(R, 2).SetValue("1030")
                    Else
                        If sheet.Cells(R, 2).DisplayText.Trim.ToUpper = "1030" Then
                        Else
                            sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 8 (i)]")
                            sheet.Cells(R, 2).SetValue("1030")
                        End If
                    End If
                ' 194EE, 194G and 194T fill 393(3) entries 6, 4 and 7, with codes 1066, 1063 and
                ' 1067.
                Case "194EE"
                    If sheet.Cells(R, 1).DisplayText.Trim.ToUpper <> "393(3) [Table Sl. No. 6]".ToUpper Then
                        sheet.Cells(R, 1).SetValue("393(3) [Table Sl. No. 6]")
                        sheet.Cells(R, 2).SetValue("1066")
                    Else
                        If sheet.Cells(R, 2).DisplayText.Trim.ToUpper = "1066" Then
                        Else
                            sheet.Cells(R, 1).SetValue("393(3) [Table Sl. No. 6]")
                            sheet.Cells(R, 2).SetValue("1066")
                        End If
                    End If
                Case "194G"
                    If sheet.Cells(R, 1).DisplayText.Trim.ToUpper <> "393(3) [Table Sl. No. 4]".ToUpper Then
                        sheet.Cells(R, 1).SetValue("393(3) [Table Sl. No. 4]")
                        sheet.Cells(R, 2).SetValue("1063")
                    Else
                        If sheet.Cells(R, 2).DisplayText.Trim.ToUpper = "1063" Then
                        Else
                            sheet.Cells(R, 1).SetValue("393(3) [Table Sl. No. 4]")
                            sheet.Cells(R, 2).SetValue("1063")
                        End If
                    End If
                Case "194H"
                    If sheet.Cells(R, 1).DisplayText.Trim.ToUpper <> "393(1) [Table Sl. No. 1 (ii)]".ToUpper Then
                        sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 1 (ii)]")
                        sheet.Cells(R, 2).SetValue("1006")
                    Else
                        If sheet.Cells(R, 2).DisplayText.Trim.ToUpper = "1006" Then
                        Else
                            sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 1 (ii)]")
                            sheet.Cells(R, 2).SetValue("1006")
                        End If
                    End If
                ' 194IA and 194-IA have identical branches and both end at D(a) with 1008. Unlike
                ' 194A/194-A and 194N/194-N, the hyphen makes no difference here.
                Case "194IA"
                    If sheet.Cells(R, 1).DisplayText.Trim.ToUpper <> "393(1) [Table Sl. No. 2 (ii).D(a)]".ToUpper Then
                        sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 2 (ii).D(a)]")
                        sheet.Cells(R, 2).SetValue("1008")
                    Else
                        If sheet.Cells(R, 2).DisplayText.Trim.ToUpper = "1008" Then
                        Else
                            sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 2 (ii).D(a)]")
                            sheet.Cells(R, 2).SetValue("1008")
                        End If
                    End If
                Case "194-IA"
                    If sheet.Cells(R, 1).DisplayText.Trim.ToUpper <> "393(1) [Table Sl. No. 2 (ii).D(a)]".ToUpper Then
                        sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 2 (ii).D(a)]")
                        sheet.Cells(R, 2).SetValue("1008")
                    Else
                        If sheet.Cells(R, 2).DisplayText.Trim.ToUpper = "1008" Then
                        Else
                            sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 2 (ii).D(a)]")
                            sheet.Cells(R, 2).SetValue("1008")
                        End If
                    End If
                ' 194IB and 194-IB both target D(b) with 1009. A row whose section changed from
                ' 194IA to 194IB fails the provision test on the D(a)/D(b) suffix, and both of its
                ' cells are rewritten.
                Case "194IB"
                    If sheet.Cells(R, 1).DisplayText.Trim.ToUpper <> "393(1) [Table Sl. No. 2 (ii).D(b)]".ToUpper Then
                        sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 2 (ii).D(b)]")
                        sheet.Cells(R, 2).SetValue("1009")
                    Else
                        If sheet.Cells(R, 2).DisplayText.Trim.ToUpper = "1009" Then
                        Else
                            sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 2 (ii).D(b)]")
                            sheet.Cells(R, 2).SetValue("1009")
                        End If
                    End If
                Case "194-IB"
                    If sheet.Cells(R, 1).DisplayText.Trim.ToUpper <> "393(1) [Table Sl. No. 2 (ii).D(b)]".ToUpper Then
                        sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 2 (ii).D(b)]")
                        sheet.Cells(R, 2).SetValue("1009")
                    Else
                        If sheet.Cells(R, 2).DisplayText.Trim.ToUpper = "1009" Then
                        Else
                            sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 2 (ii).D(b)]")
                            sheet.Cells(R, 2).SetValue("1009")
                        End If
                    End If

                Case "194IC"
                    ' This target has a colon after Table and no space before (ii), unlike the
                    ' other entries. The comparison is literal after trimming and upper-casing, so
                    ' a cell holding Table Sl. No. 3 (ii) does not match and is overwritten with
                    ' this spelling.
                    If sheet.Cells(R, 1).DisplayText.Trim.ToUpper <> "393(1) [Table: Sl. No. 3(ii)]".ToUpper Then
                        sheet.Cells(R, 1).SetValue("393(1) [Table: Sl. No. 3(ii)]")
                        sheet.Cells(R, 2).SetValue("1011")
                    Else
                        If sheet.Cells(R, 2).DisplayText.Trim.ToUpper = "1011" Then
                        Else
                            sheet.Cells(R, 1).SetValue("393(1) [Table: Sl. No. 3(ii)]")
                            sheet.Cells(R, 2).SetValue("1011")
                        End If
                    End If
                ' 194JA and 194-JA have identical branches and both target D(a) with 1026.
                Case "194JA"
                    If sheet.Cells(R, 1).DisplayText.Trim.ToUpper <> "393(1) [Table Sl. No. 6 (iii).D(a)]".ToUpper Then
                        sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 6 (iii).D(a)]")
                        sheet.Cells(R, 2).SetValue("1026")
                    Else
                        If sheet.Cells(R, 2).DisplayText.Trim.ToUpper = "1026" Then
                        Else
                            sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 6 (iii).D(a)]")
                            sheet.Cells(R, 2).SetValue("1026")
                        End If
                    End If
                Case "194-JA"
                    If sheet.Cells(R, 1).DisplayText.Trim.ToUpper <> "393(1) [Table Sl. No. 6 (iii).D(a)]".ToUpper Then
                        sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 6 (iii).D(a)]")
                        sheet.Cells(R, 2).SetValue("1026")
                    Else
                        If sheet.Cells(R, 2).DisplayText.Trim.ToUpper = "1026" Then
                        Else
                            sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 6 (iii).D(a)]")
                            sheet.Cells(R, 2).SetValue("1026")
                        End If
                    End If
                ' 194JB and 194-JB have identical branches and both target D(b) with 1027.
                Case "194JB"
                    If sheet.Cells(R, 1).DisplayText.Trim.ToUpper <> "393(1) [Table Sl. No. 6 (iii).D(b)]".ToUpper Then
                        sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 6 (iii).D(b)]")
                        sheet.Cells(R, 2).SetValue("1027")
                    Else
                        If sheet.Cells(R, 2).DisplayText.Trim.ToUpper = "1027" Then
                        Else
                            sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 6 (iii).D(b)]")
                            sheet.Cells(R, 2).SetValue("1027")
                        End If
                    End If
                Case "194-JB"
                    If sheet.Cells(R, 1).DisplayText.Trim.ToUpper <> "393(1) [Table Sl. No. 6 (iii).D(b)]".ToUpper Then
                        sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 6 (iii).D(b)]")
                        sheet.Cells(R, 2).SetValue("1027")
                    Else
                        If sheet.Cells(R, 2).DisplayText.Trim.ToUpper = "1027" Then
                        Else
                            sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 6 (iii).D(b)]")
                            sheet.Cells(R, 2).SetValue("1027")
                        End If
                    End If
                ' 194JC uses the same provision text as 194JB but a different code, 1028, so only
                ' the second-level code check tells them apart. Example: a 194JC row already
                ' showing the D(b) text with 1027 passes the first test, fails the code test and
                ' is rewritten with 1028.
                Case "194JC"
                    If sheet.Cells(R, 1).DisplayText.Trim.ToUpper <> "393(1) [Table Sl. No. 6 (iii).D(b)]".ToUpper Then
                        sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 6 (iii).D(b)]")
                        sheet.Cells(R, 2).SetValue("1028")
                    Else
                        If sheet.Cells(R, 2).DisplayText.Trim.ToUpper = "1028" Then
                        Else
                            sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 6 (iii).D(b)]")
                            sheet.Cells(R, 2).SetValue("1028")
                        End If
                    End If
                ' 194-JC repeats the 194JC branch exactly.
                Case "194-JC"
                    If sheet.Cells(R, 1).DisplayText.Trim.ToUpper <> "393(1) [Table Sl. No. 6 (iii).D(b)]".ToUpper Then
                        sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 6 (iii).D(b)]")
                        sheet.Cells(R, 2).SetValue("1028")
                    Else
                        If sheet.Cells(R, 2).DisplayText.Trim.ToUpper = "1028" Then
                        Else
                            sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 6 (iii).D(b)]")
                            sheet.Cells(R, 2).SetValue("1028")
                        End If
                    End If
                ' 194K and the 194LB sections fill Table Sl. No. 4: (i) gets 1013, (ii) gets 1014
                ' or 1015, (iii) gets 1017 and (iv) gets 1018.
                Case "194K"
                    If sheet.Cells(R, 1).DisplayText.Trim.ToUpper <> "393(1) [Table Sl. No. 4 (i)]".ToUpper Then
                        sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 4 (i)]")
                        sheet.Cells(R, 2).SetValue("1013")
                    Else
                        If sheet.Cells(R, 2).DisplayText.Trim.ToUpper = "1013" Then
                        Else
                            sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 4 (i)]")
                            sheet.Cells(R, 2).SetValue("1013")
                        End If
                    End If
                ' 194LA goes to Table Sl. No. 3 (iii) with 1012, next to the 3(ii) entry used by
                ' 194IC.
                Case "194LA"
                    If sheet.Cells(R, 1).DisplayText.Trim.ToUpper <> "393(1) [Table Sl. No. 3 (iii)]".ToUpper Then
                        sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 3 (iii)]")
                        sheet.Cells(R, 2).SetValue("1012")
                    Else
                        If sheet.Cells(R, 2).DisplayText.Trim.ToUpper = "1012" Then
                        Else
                            sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 3 (iii)]")
                            sheet.Cells(R, 2).SetValue("1012")
                        End If
                    End If

                ' 194LBA(A) and 194LBA(B) share the provision text Table Sl. No. 4 (ii) and differ
                ' only in code, 1014 versus 1015. As with 194JB/194JC, the code check decides
                ' whether a row that switched between them gets corrected.
                Case "194LBA(A)"
                    If sheet.Cells(R, 1).DisplayText.Trim.ToUpper <> "393(1) [Table Sl. No. 4 (ii)]".ToUpper Then
                        sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 4 (ii)]")
                        sheet.Cells(R, 2).SetValue("1014")
                    Else
                        If sheet.Cells(R, 2).DisplayText.Trim.ToUpper = "1014" Then
                        Else
                            sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 4 (ii)]")
                            sheet.Cells(R, 2).SetValue("1014")
                        End If
                    End If
                Case "194LBA(B)"
                    If sheet.Cells(R, 1).DisplayText.Trim.ToUpper <> "393(1) [Table Sl. No. 4 (ii)]".ToUpper Then
                        sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 4 (ii)]")
                        sheet.Cells(R, 2).SetValue("1015")
                    Else
                        If sheet.Cells(R, 2).DisplayText.Trim.ToUpper = "1015" Then
                        Else
                            sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 4 (ii)]")
                            sheet.Cells(R, 2).SetValue("1015")
                        End If
                    End If
                Case "194LBB"
                    If sheet.Cells(R, 1).DisplayText.Trim.ToUpper <> "393(1) [Table Sl. No. 4 (iii)]".ToUpper Then
                        sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 4 (iii)]")
                        sheet.Cells(R, 2).SetValue("1017")
                    Else
                        If sheet.Cells(R, 2).DisplayText.Trim.ToUpper = "1017" Then
                        Else
                            sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 4 (iii)]")
                            sheet.Cells(R, 2).SetValue("1017")
                        End If
                    End If
                Case "194LBC"
                    If sheet.Cells(R, 1).DisplayText.Trim.ToUpper <> "393(1) [Table Sl. No. 4 (iv)]".ToUpper Then
                        sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 4 (iv)]")
                        sheet.Cells(R, 2).SetValue("1018")
                    Else
                        If sheet.Cells(R, 2).DisplayText.Trim.ToUpper = "1018" Then
                        Else
                            sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 4 (iv)]")
                            sheet.Cells(R, 2).SetValue("1018")
                        End If
                    End If
                ' Like 194A and 194-A, 194N and 194-N have different targets. The plain form goes
                ' to D(a) with 1064 and the hyphenated form goes to D(b) with 1065.
                Case "194N"
                    If sheet.Cells(R, 1).DisplayText.Trim.ToUpper <> "393(3) [Table Sl. No. 5.D(a)]".ToUpper Then
                        sheet.Cells(R, 1).SetValue("393(3) [Table Sl. No. 5.D(a)]")
                        sheet.Cells(R, 2).SetValue("1064")
                    Else
                        If sheet.Cells(R, 2).DisplayText.Trim.ToUpper = "1064" Then
                        Else
                            sheet.Cells(R, 1).SetValue("393(3) [Table Sl. No. 5.D(a)]")
                            sheet.Cells(R, 2).SetValue("1064")
                        End If
                    End If
                Case "194-N"
                    If sheet.Cells(R, 1).DisplayText.Trim.ToUpper <> "393(3) [Table Sl. No. 5.D(b)]".ToUpper Then
                        sheet.Cells(R, 1).SetValue("393(3) [Table Sl. No. 5.D(b)]")
                        sheet.Cells(R, 2).SetValue("1065")
                    Else
                        If sheet.Cells(R, 2).DisplayText.Trim.ToUpper = "1065" Then
                        Else
                            sheet.Cells(R, 1).SetValue("393(3) [Table Sl. No. 5.D(b)]")
                            sheet.Cells(R, 2).SetValue("1065")
                        End If
                    End If
                ' 194O and 194-O have identical branches and both target Table Sl. No. 8 (v) with
                ' 1035.
                Case "194O"
                    If sheet.Cells(R, 1).DisplayText.Trim.ToUpper <> "393(1) [Table Sl. No. 8 (v)]".ToUpper Then
                        sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 8 (v)]")
                        sheet.Cells(R, 2).SetValue("1035")
                    Else
                        If sheet.Cells(R, 2).DisplayText.Trim.ToUpper = "1035" Then
                        Else
                            sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 8 (v)]")
                            sheet.Cells(R, 2).SetValue("1035")
                        End If
                    End If
                Case "194-O"
                    If sheet.Cells(R, 1).DisplayText.Trim.ToUpper <> "393(1) [Table Sl. No. 8 (v)]".ToUpper Then
                        sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 8 (v)]")
                        sheet.Cells(R, 2).SetValue("1035")
                    Else
                        If sheet.Cells(R, 2).DisplayText.Trim.ToUpper = "1035" Then
                        Else
                            sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 8 (v)]")
                            sheet.Cells(R, 2).SetValue("1035")
                        End If
                    End If
                Case "194Q"
                    If sheet.Cells(R, 1).DisplayText.Trim.ToUpper <> "393(1) [Table Sl. No. 8 (ii)]".ToUpper Then
                        sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 8 (ii)]")
                        sheet.Cells(R, 2).SetValue("1031")
                    Else
                        If sheet.Cells(R, 2).DisplayText.Trim.ToUpper = "1031" Then
                        Else
                            sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 8 (ii)]")
                            sheet.Cells(R, 2).SetValue("1031")
                        End If
                    End If
                Case "194R"
                    If sheet.Cells(R, 1).DisplayText.Trim.ToUpper <> "393(1) [Table Sl. No. 8 (iv)]".ToUpper Then
                        sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 8 (iv)]")
                        sheet.Cells(R, 2).SetValue("1033")
                    Else
                        If sheet.Cells(R, 2).DisplayText.Trim.ToUpper = "1033" Then
                        Else
                            sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 8 (iv)]")
                            sheet.Cells(R, 2).SetValue("1033")
                        End If
                    End If
                Case "194S"
                    If sheet.Cells(R, 1).DisplayText.Trim.ToUpper <> "393(1) [Table Sl. No. 8 (vi)]".ToUpper Then
                        sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 8 (vi)]")
                        sheet.Cells(R, 2).SetValue("1037")
                    Else
                        If sheet.Cells(R, 2).DisplayText.Trim.ToUpper = "1037" Then
                        Else
                            sheet.Cells(R, 1).SetValue("393(1) [Table Sl. No. 8 (vi)]")
                            sheet.Cells(R, 2).SetValue("1037")
                        End If
                    End If
                ' 194T and 194 both map to Table Sl. No. 7, but 194T uses 393(3) with 1067 while
                ' 194 uses 393(1) with 1029. The subsection in the compared text is what keeps
                ' them apart.
                Case "194T"
                    If sheet.Cells(R, 1).DisplayText.Trim.ToUpper <> "393(3) [Table Sl. No. 7]".ToUpper Then
                        sheet.Cells(R, 1).SetValue("393(3) [Table Sl. No. 7]")
                        sheet.Cells(R, 2).SetValue("1067")
                    Else
                        If sheet.Cells(R, 2).DisplayText.Trim.ToUpper = "1067" Then
                        Else
                            sheet.Cells(R, 1).SetValue("393(3) [Table Sl. No. 7]")
                            sheet.Cells(R, 2).SetValue("1067")
                        End If
                    End If

            End Select
            ' Assigning to the function name sets the return value. This line runs after any
            ' branch or after none, so True means only that no exception occurred. It does not
            ' mean the row changed or that the section was recognised.
            GetNewSection2025_Form26Q_TmpSheet = True
        Catch ex As Exception
            ' False tells the caller that a cell access threw. The exception itself is discarded,
            ' and cells already written in this call keep their new values.
            GetNewSection2025_Form26Q_TmpSheet = False
        End Try
    End Function
End Class
