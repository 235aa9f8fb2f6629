' Fills a worksheet column with the allowed income descriptions for a tax section code, and checks
' whether a remittance nature fits that section. GetSectionRemittnceDesc writes through the shared
' workbook and sheet fields, choosing the worksheet by AccYear, and returns the index of the last
' row it filled. CheckSectionRemittnce resolves the nature text to a code through
' getRemittanceCode and tests that code against a list kept for each section. Both functions cover
' the same seventeen section codes in the same groups. For each group, the number of descriptions
' written equals the number of codes accepted, such as eight for the 1048 group.
Imports System.Data.OleDb
Imports System.Net.Mail

Imports DevExpress.Spreadsheet
Imports DevExpress.Export
Imports DevExpress.Office.Utils
Imports DevExpress.Utils
Imports DevExpress.XtraEditors

Imports WatiN.Core

Imports ExcelTestVB.clsUTIITy
Imports BrasatiaDownload



Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Returns the last zero-based row index it filled, or an empty string for a section code that
    ''' matches no case. Any exception is swallowed, and the function then returns Nothing.
    ''' </summary>
    Private Function GetSectionRemittnceDesc(Sectioncode As Integer) As String

        Dim strRemitDesc As String = ""
        ' Despite the name, this value is passed as the column argument of Cells, so every
        ' description goes into column index 93, rows 2 to 15.
        Dim formRow As Integer = 93

        Try

            ' Val reads the leading number of AccYear, so 2026 or later selects the new sheet
            ' layout. A value with no leading digits gives 0 and selects the older sheet. The
            ' choice replaces the shared sheet field, which other code in the class then sees.
            If Val(AccYear) >= 2026 Then
                sheet = workbook.Worksheets.Item("New Deductee Details")
            Else
                sheet = workbook.Worksheets.Item("Deductee Details")
            End If
            ' BeginUpdate batches the cell writes below, and EndUpdate closes the batch on the
            ' normal path.
            workbook.BeginUpdate()
            strRemitDesc = ""
            ' The sheet is unprotected so the cells can be written, and it is not protected again
            ' here.
            If sheet.IsProtected Then
                sheet.Unprotect("<sheet-password>")
            End If
            ' Every slot is cleared first so that descriptions left by an earlier, longer section
            ' do not remain. For example, 1057 fills rows 2 to 15, and a later call for 1052 must
            ' leave only row 2 filled.
            CType(sheet.Cells(2, formRow), Range).SetValue("")
            CType(sheet.Cells(3, formRow), Range).SetValue("")
            CType(sheet.Cells(4, formRow), Range).SetValue("")
            CType(sheet.Cells(5, formRow), Range).SetValue("")
            CType(sheet.Cells(6, formRow), Range).SetValue("")
            CType(sheet.Cells(7, formRow), Range).SetValue("")
            CType(sheet.Cells(8, formRow), Range).SetValue("")
            CType(sheet.Cells(9, formRow), Range).SetValue("")
            CType(sheet.Cells(10, formRow), Range).SetValue("")
            CType(sheet.Cells(11, formRow), Range).SetValue("")
            CType(sheet.Cells(12, formRow), Range).SetValue("")
            CType(sheet.Cells(13, formRow), Range).SetValue("")
            CType(sheet.Cells(14, formRow), Range).SetValue("")
            CType(sheet.Cells(15, formRow), Range).SetValue("")

            ' Each case writes its descriptions from row 2 downward and returns the last row used
            ' as text. For the 1048 group, eight descriptions land in rows 2 to 9, giving "9".
            Select Case Sectioncode
                ' Only one description goes into row 2, so the result is "2".
                Case 1040, 1041, 1042, 1043, 1044, 1045
                    CType(sheet.Cells(2, formRow), Range).SetValue("Interest income")
                    strRemitDesc = "2"
                ' Two descriptions fill rows 2 and 3, so the result is "3".
                Case 1046
                    CType(sheet.Cells(2, formRow), Range).SetValue("Dividend income referred to in the section 207(1) [Table: Sl. No.2]")
                    CType(sheet.Cells(3, formRow), Range).SetValue("Dividend income referred to in the in the section 207(1) [Table: Sl. No.1]")
                    strRemitDesc = "3"
                Case 1048, 1049, 1050, 1055, 1056
                    CType(sheet.Cells(2, formRow), Range).SetValue("Interest income")
                    CType(sheet.Cells(3, formRow), Range).SetValue("Dividend income referred to in the section 207(1) [Table: Sl. No.2]")
                    CType(sheet.Cells(4, formRow), Range).SetValue("Dividend income referred to in the in the section 207(1) [Table: Sl. No.1]")
                    CType(sheet.Cells(5, formRow), Range).SetValue("Long term capital gains referred to in section 214 [Table: Sl. No. 2]")
                    CType(sheet.Cells(6, formRow), Range).SetValue("Long term capital gains referred to in section 197(1)")
                    CType(sheet.Cells(7, formRow), Range).SetValue("LTCG  other than those specifically listed under Schedule II, Sl. No. 14 and Sl. No. 17 [related to section 10(36) of IT ACT-1961]")
                    CType(sheet.Cells(8, formRow), Range).SetValue("Long term capital gains referred to in section 198 exceeding one lakh twenty-five thousand rupees,")
                    CType(sheet.Cells(9, formRow), Range).SetValue("Short term capital gains referred to in section 196")
                    strRemitDesc = "9"
                Case 1051, 1053
                    ' These resets repeat the clearing done above, and the next lines overwrite
                    ' them.
                    CType(sheet.Cells(2, formRow), Range).SetValue("")
                    CType(sheet.Cells(3, formRow), Range).SetValue("")
                    CType(sheet.Cells(4, formRow), Range).SetValue("")
                    CType(sheet.Cells(2, formRow), Range).SetValue("Interest income")
                    CType(sheet.Cells(3, formRow), Range).SetValue("Dividend income referred to in the section 207(1) [Table: Sl. No.2]")
                    CType(sheet.Cells(4, formRow), Range).SetValue("Dividend income referred to in the in the section 207(1) [Table: Sl. No.1]")
                    strRemitDesc = "4"

                ' Only row 2 is filled, so "2" is returned, the same as for 1054.
                Case 1052
                    strRemitDesc = "2"
                    CType(sheet.Cells(2, formRow), Range).SetValue("")
                    CType(sheet.Cells(2, formRow), Range).SetValue("Long Term Capital Gains arising from transfer Transfer of Units reffered to in Section 208")
                Case 1054
                    CType(sheet.Cells(2, formRow), Range).SetValue("")
                    CType(sheet.Cells(2, formRow), Range).SetValue("Long-term capital gains arising from the transfer of bonds or Global Depository Receipts referred to in section 209")
                    strRemitDesc = "2"

                ' This is the widest case and fills every cleared row from 2 to 15, so it returns
                ' "15". Its two dividend entries appear in the opposite order from the 1048 group.
                Case 1057

                    CType(sheet.Cells(2, formRow), Range).SetValue("Interest income")

                    CType(sheet.Cells(3, formRow), Range).SetValue("Dividend income referred to in the in the section 207(1) [Table: Sl. No.1]")

                    CType(sheet.Cells(4, formRow), Range).SetValue("Dividend income referred to in the section 207(1) [Table: Sl. No.2]")

                    CType(sheet.Cells(5, formRow), Range).SetValue("Investment income")
                    CType(sheet.Cells(6, formRow), Range).SetValue("Long term capital gains referred to in section 214 [Table: Sl. No. 2]")
                    CType(sheet.Cells(7, formRow), Range).SetValue("Long term capital gains referred to in section 197(1)")
                    CType(sheet.Cells(8, formRow), Range).SetValue("LTCG  other than those specifically listed under Schedule II, Sl. No. 14 and Sl. No. 17 [related to section 10(36) of IT ACT-1961]")
                    CType(sheet.Cells(9, formRow), Range).SetValue("Long term capital gains referred to in section 198 exceeding one lakh twenty-five thousand rupees,")
                    CType(sheet.Cells(10, formRow), Range).SetValue("Short term capital gains referred to in section 196")
                    CType(sheet.Cells(11, formRow), Range).SetValue("Fees for Technical Services/ Fees for included services where the agreement is made after the 31st March, 1976")
                    CType(sheet.Cells(12, formRow), Range).SetValue("Fees for Technical Services/ Fees for included services where the agreement is made after the 29th February, 1964 but before the 1st April, 1976")
                    CType(sheet.Cells(13, formRow), Range).SetValue("Royalty where the agreement is made after the 31st March, 1976")
                    CType(sheet.Cells(14, formRow), Range).SetValue("Royalty where the agreement is made after the 31st March, 1961 but before the 1st April, 1976")
                    CType(sheet.Cells(15, formRow), Range).SetValue("Other income")

                    strRemitDesc = "15"

            End Select
            ' EndUpdate is reached only when no exception occurred above.
            workbook.EndUpdate()
            Return strRemitDesc
        Catch ex As Exception

        End Try

    End Function


    ''' <summary>
    ''' Returns "True" when the remittance code is allowed for the section, and "False" when the
    ''' code is blank or not allowed. Returns "NOTAPPLICABLE" when the section is outside the listed
    ''' codes. Exceptions are swallowed, and the result is then Nothing.
    ''' </summary>
    Private Function CheckSectionRemittnce(Sectioncode As Integer, NatureRemittance As String) As String
        ' The code comes from getRemittanceCode and is compared in trimmed form throughout.
        Dim remitcode As String = getRemittanceCode(NatureRemittance)
        Dim StatusSR As String = "NoSection"
        Try
            ' The string literals are converted to Integer on assignment, so Contains compares
            ' them with Sectioncode as numbers.
            Dim NatureRemittanceArry() As Integer = {"1040", "1041", "1042", "1043", "1044", "1045", "1046", "1048", "1049", "1050", "1051", "1052", "1053", "1054", "1055", "1056", "1057"}
            ' This check runs before the section lookup, so a blank code yields "False" even for a
            ' section that would otherwise give "NOTAPPLICABLE".
            If remitcode.Trim = "" Then
                StatusSR = "False"
                Return StatusSR
            End If
            If NatureRemittanceArry.Contains(Sectioncode) Then
                StatusSR = "False"
                ' Each case starts from "False" and switches to "True" only on a match. For
                ' example, section 1046 with code "73" gives "True", while 1052 with "27" stays
                ' "False".
                Select Case Sectioncode
                    Case 1040, 1041, 1042, 1043, 1044, 1045
                        If remitcode.Trim = "27" Then
                            StatusSR = "True"
                        End If
                    Case 1046
                        Dim Array() As String = {"16", "73"}
                        If Array.Contains(remitcode.Trim) Then
                            StatusSR = "True"
                        End If
                    ' These eight accepted codes match the eight descriptions written for this
                    ' group in GetSectionRemittnceDesc.
                    Case 1048, 1049, 1050, 1055, 1056
                        Dim Array() As String = {"27", "16", "73", "66", "67", "68", "69", "70"}
                        If Array.Contains(remitcode.Trim) Then
                            StatusSR = "True"
                        End If
                    Case 1051, 1053
                        Dim Array() As String = {"27", "16", "73"}
                        If Array.Contains(remitcode.Trim) Then
                            StatusSR = "True"
                        End If
                    Case 1052
                        If remitcode.Trim = "71" Then
                            StatusSR = "True"
                        End If
                    Case 1054
                        If remitcode.Trim = "72" Then
                            StatusSR = "True"
                        End If
                    ' This case accepts fourteen codes, the same number of descriptions that
                    ' GetSectionRemittnceDesc writes for 1057.
                    Case 1057
                        Dim Array() As String = {"27", "73", "16", "28", "66", "67", "68", "69", "70", "21", "74", "49", "75", "99"}
                        If Array.Contains(remitcode.Trim) Then
                            StatusSR = "True"
                        End If
                End Select
            Else
                ' For example, section 2000 with any non-blank code ends here.
                StatusSR = "NOTAPPLICABLE"
                Return StatusSR
            End If
            Return StatusSR
        Catch ex As Exception

        End Try
    End Function

End Class
