' Validation helpers for the challan sheet of a DevExpress workbook, plus per-section rate
' lookups. The check routines read a cell's display text from the shared sheetChallan worksheet,
' mark bad cells with a red fill, and in CheckBookEntry also log the problem through
' AddErrorInList. Which book-entry flags are accepted depends on the shared AccYear, and CheckDate
' also uses AccYear and stores the text in the shared CurrentVal. The rate routines take a section
' code, trim and uppercase it, and take the first matching If/ElseIf branch. FormName selects
' between branches for sections that differ between 26Q and 27Q.
Imports System.Data.OleDb
Imports DevExpress.Spreadsheet
Imports RegistrationCommonCs
Imports Newtonsoft.Json
Imports DevExpress.Office.NumberConverters
Imports DevExpress.Spreadsheet.Charts

Partial Public Class Frm_ExcelUtility
    Inherits Form
#Region "Private Function"

    ''' <summary>
    ''' Accepts B or C when AccYear is at least "2026", and Y or N for earlier years. A blank cell
    ''' is filled with that era's default (C or N). Any other text is marked red and logged. AccYear
    ''' is compared as text, which orders four-digit years the same way as numbers, so "2025" takes
    ''' the Y/N branch. On Error Resume Next makes any failing statement continue with the next one
    ''' instead of raising.
    ''' </summary>
    Private Sub CheckBookEntry(r As Double, c As Double)
        On Error Resume Next
        If AccYear >= "2026" Then
            If Trim(sheetChallan.Cells(r, c).DisplayText.ToString()) = "B" Or Trim(sheetChallan.Cells(r, c).DisplayText.ToString()) = "C" Then
                Exit Sub
            Else
                If Trim(sheetChallan.Cells(r, c).DisplayText.ToString()) = "" Then
                    sheetChallan.Cells(r, c).Value = "C"
                Else
                    sheetChallan.Cells(r, c).FillColor = Color.Red
                    ' Cell indexes are zero-based, so r + 1 reports the one-based row number the
                    ' user sees in the sheet.
                    AddErrorInList("Challan Details", r + 1, sheetChallan.Cells(r, c).DisplayText.ToString(), "Invalid BookEntry.", sheetChallan.Cells(r, c).GetReferenceA1.ToString(), "0")
                End If
            End If
        Else
            If Trim(sheetChallan.Cells(r, c).DisplayText.ToString()) = "Y" Or Trim(sheetChallan.Cells(r, c).DisplayText.ToString()) = "N" Then
                Exit Sub
            Else
                If Trim(sheetChallan.Cells(r, c).DisplayText.ToString()) = "" Then
                    sheetChallan.Cells(r, c).Value = "N"
                Else
                    sheetChallan.Cells(r, c).FillColor = Color.Red
                    AddErrorInList("Challan Details", r + 1, sheetChallan.Cells(r, c).DisplayText.ToString(), "Invalid BookEntry.", sheetChallan.Cells(r, c).GetReferenceA1.ToString(), "0")
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Copies the trimmed display text into the shared CurrentVal before testing it. Text that
    ''' IsDate rejects is marked red. Valid dates are never recoloured here.
    ''' </summary>
    Public Sub CheckDate(r As Double, c As Double)
        Dim OK As Boolean = False
        CurrentVal = Trim(sheetChallan.Cells(r, c).DisplayText.ToString())
        Try
            If Not IsDate(CurrentVal) Then
                sheetChallan.Cells(r, c).FillColor = Color.Red
                Exit Sub
            Else
                ' The bound is built as the text "31/03/" & AccYear and converted by DateDiff, so
                ' its day/month reading follows the current culture. With AccYear "2024", a value
                ' of 15/05/2025 passes both tests if today is on or after it, while a future date
                ' or one before 31/03/2024 leaves at once.
                If DateDiff("d", Date.Today, CurrentVal) > 0 Or DateDiff("d", "31/03/" & AccYear, CurrentVal) < 0 Then
                    Exit Sub
                Else
                    If OK = True Then
                        If DateDiff("d", "31/03/" & (CDbl(AccYear) + 1), CurrentVal) > 0 Or DateDiff("d", "31/03/" & AccYear, CurrentVal) < 0 Then
                            sheetChallan.Cells(r, c).FillColor = Color.White
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
        End Try

    End Sub

    Private Sub checkChallanDate(r As Double, c As Double)
        Try
            ' Any text that CDate cannot parse raises an error, and the Catch marks the cell
            ' red.
            If Trim(sheetChallan.Cells(r, c).DisplayText.ToString()) = "" Or CDate(sheetChallan.Cells(r, c).DisplayText.ToString()) > Date.Today Then
                sheetChallan.Cells(r, c).FillColor = Color.Red
            End If
        Catch ex As Exception
            sheetChallan.Cells(r, c).FillColor = Color.Red
        End Try
    End Sub
    ''' <summary>
    ''' Returns a fixed rate for the section, or 0 when no branch matches. Because the first
    ''' matching branch wins, later repeats of a section code have no effect. For 194J, 194IA,
    ''' 194IB, 194C and 194I the Rate argument selects between two values. For example, 194J with
    ''' Rate 3 gives 4, Rate 12 gives 20, and Rate 7 matches neither inner test, so it returns 0.
    ''' </summary>
    Private Function GetHigherTDSRate26Q(section As String, Rate As Integer) As Double
        Dim MyVal As Double = 0
        section = section.Trim.ToUpper
        If section = "193" Then
            MyVal = 20
        ElseIf section = "192A" Then
            MyVal = 10
        ElseIf section = "194T" Then
            MyVal = 10
        ElseIf section = "194B" Then
            MyVal = 30
        ElseIf section = "194BB" Then
            MyVal = 30
        ElseIf section = "194" Then
            MyVal = 20
        ElseIf section = "194EE" Then
            MyVal = 20
        ElseIf section = "194F" Then
            MyVal = 40
        ElseIf section = "194G" Then
            MyVal = 10
        ElseIf section = "194A" Then
            MyVal = 20
        ElseIf section = "194" Then
            MyVal = 20
        ElseIf section = "194D" Then
            MyVal = 10
        ElseIf section = "194N" Then
            MyVal = 2
        ElseIf section = "194O" Then
            MyVal = 5
        ElseIf section = "194Q" Then
            MyVal = 0.5
        ElseIf section = "194DA" Then
            MyVal = 10
        ElseIf section = "194EE" Then
            MyVal = 20
        ElseIf section = "194F" Then
            MyVal = 40
        ElseIf section = "194G" Then
            MyVal = 10
        ElseIf section = "194H" Then
            MyVal = 10
        ElseIf section = "194IC" Then
            MyVal = 20
        ElseIf section = "194K" Then
            MyVal = 20
        ElseIf section = "194LA" Then
            MyVal = 20
        ElseIf section = "194LBA" Then
            MyVal = 20
        ElseIf section = "194LBB" Then
            MyVal = 20
        ElseIf section = "194LBA(A)" And FormName = "26Q" Then
            MyVal = 20
        ElseIf section = "194LBA(A)" And FormName = "27Q" Then
            MyVal = 10
        ElseIf section = "194LBA(B)" Then
            MyVal = 20
        ElseIf section = "194LBA(C)" And FormName = "27Q" Then
            MyVal = 60
        ElseIf section = "194LBC" Then
            MyVal = 25
        ElseIf section = "194JA" Or section = "194-JA" Then
            MyVal = 4
        ElseIf section = "194JB" Or section = "194-JB" Then
            MyVal = 20
        ElseIf section = "194J" Then
            If Val(Rate) < 5 Then
                MyVal = 4
            ElseIf Val(Rate) >= 10 Then
                MyVal = 20
            End If
        ElseIf section = "194A" Then
            MyVal = 20
        ElseIf section = "194IA" Or section = "194-IA" Then
            ' Rate is an Integer, so below 2 means 1 or less, which gives 2. Every Rate of 2 or
            ' more gives 4.
            If Val(Rate) < 2 Then
                MyVal = 2
            ElseIf Val(Rate) > 1 Then
                MyVal = 4
            End If
        ElseIf section = "194IB" Or section = "194-IB" Then
            If Val(Rate) < 10 Then
                MyVal = 10
            ElseIf Val(Rate) >= 10 Then
                MyVal = 20
            End If
        ElseIf section = "194C" Then
            ' A Rate below 2 gives 5. A Rate of 2 or more gives 4.
            If Val(Rate) < 2 Then
                MyVal = 5
            ElseIf Val(Rate) > 1 Then
                MyVal = 4
            End If
        ElseIf section = "194I" Then
            If Val(Rate) < 10 Then
                MyVal = 4
            ElseIf Val(Rate) >= 10 Then
                MyVal = 20
            End If

        End If

        Return MyVal
    End Function
    ''' <summary>
    ''' Maps single-letter collection codes to a rate. Letters without a branch, such as K or N, and
    ''' a blank code return 0.
    ''' </summary>
    Private Function GetHigherTCSRate27EQ(section As String) As Double
        Dim MyVal As Double = 0
        section = section.Trim.ToUpper
        If section = "A" Then
            MyVal = 2
        ElseIf section = "B" Then
            MyVal = 5
        ElseIf section = "C" Then
            MyVal = 5
        ElseIf section = "D" Then
            MyVal = 5
        ElseIf section = "E" Then
            MyVal = 2
        ElseIf section = "F" Then
            MyVal = 4
        ElseIf section = "G" Then
            MyVal = 4
        ElseIf section = "H" Then
            MyVal = 4
        ElseIf section = "I" Then
            MyVal = 10
        ElseIf section = "J" Then
            MyVal = 2
        ElseIf section = "L" Then
            MyVal = 2
        ElseIf section = "M" Then
            MyVal = 2
        ElseIf section = "P" Then
            MyVal = 1
        ElseIf section = "Q" Then
            MyVal = 10
        ElseIf section = "O" Then
            MyVal = 10
        ElseIf section = "R" Then
            MyVal = 0.2
        End If
        Return MyVal

    End Function
    ''' <summary>
    ''' Starts from True and returns False only when the rate is below the minimum for a listed
    ''' section. Unknown sections always pass. Val reads the leading number of the text with a
    ''' period as the decimal point, so "7.5%" reads as 7.5 and non-numeric text reads as 0.
    ''' </summary>
    Private Function CheckNewTDSRate26Q(section As String, rate As String) As Boolean
        Dim MyVal As Boolean = True
        section = section.Trim.ToUpper
        If section = "193" And Val(rate) < 7.5 Then
            MyVal = False
        ElseIf section = "194" And Val(rate) < 7.5 Then
            MyVal = False
        ElseIf section = "194A" And Val(rate) < 7.5 Then
            MyVal = False
        ElseIf section = "194" And Val(rate) < 7.5 Then
            MyVal = False
        ElseIf section = "194D" And Val(rate) < 3.75 Then
            MyVal = False
        ElseIf section = "194M" And Val(rate) < 3.75 Then
            MyVal = False
        ElseIf section = "194O" And Val(rate) < 0.75 Then
            MyVal = False
        ElseIf section = "194DA" And Val(rate) < 3.75 Then
            MyVal = False
        ElseIf section = "194EE" And Val(rate) < 7.5 Then
            MyVal = False
        ElseIf section = "194F" And Val(rate) < "15" Then
            MyVal = False
        ElseIf section = "194G" And Val(rate) < 3.75 Then
            MyVal = False
        ElseIf section = "194H" And Val(rate) < 3.75 Then
            MyVal = False
        ElseIf section = "194IC" And Val(rate) < 7.5 Then
            MyVal = False
        ElseIf section = "194K" And Val(rate) < 7.5 Then
            MyVal = False
        ElseIf section = "194LA" And Val(rate) < 7.5 Then
            MyVal = False
        ElseIf section = "194LBA" And Val(rate) < 7.5 Then
            MyVal = False
        ElseIf section = "194LBB" And Val(rate) < 7.5 Then
            MyVal = False
        ElseIf section = "194LBA-A" And Val(rate) < 7.5 And FormName = "26Q" Then
            MyVal = False
        ElseIf section = "194LBA-A" And Val(rate) < 3.75 And FormName = "27Q" Then
            MyVal = False
        ElseIf section = "194LBA-B" And Val(rate) < 7.5 Then
            MyVal = False
        ElseIf section = "194LBA-C" And Val(rate) < 22.5 And FormName = "27Q" Then
            MyVal = False
        ElseIf section = "194LBC" Then
            ' Because of the Or, only the lower threshold matters: 20 passes and 15 fails.
            If Val(rate) >= 18.75 Or Val(rate) >= 22.5 Then
                MyVal = True
            Else
                MyVal = False
            End If
        ElseIf section = "194J" Then
            If Val(rate) >= 1.5 Or Val(rate) >= 7.5 Then
                MyVal = True
            Else
                MyVal = False
            End If
        ElseIf section = "194A" And Val(rate) < 7.5 Then
            MyVal = False
        ElseIf section = "194IA" Then
            ' Here too the lower bound decides, so any rate of 0.75 or more passes.
            If Val(rate) >= 1.5 Or Val(rate) >= 0.75 Then
                MyVal = True
            Else
                MyVal = False
            End If

        ElseIf section = "194IB" Then
            If Val(rate) >= 7.5 Or Val(rate) >= 3.75 Then
                MyVal = True
            Else
                MyVal = False
            End If

        ElseIf section = "194C" Then
            If Val(rate) >= 1.5 Or Val(rate) >= 0.75 Then
                MyVal = True
            Else
                MyVal = False
            End If

        ElseIf section = "194I" Then
            If Val(rate) >= 1.5 Or Val(rate) >= 7.5 Then
                MyVal = True
            Else
                MyVal = False
            End If
        ElseIf section = "194NF" Or section = "194N-F" Then
            ' Applies two bands. A rate of 3.75 or more passes, and a rate above 2 but below 3.75
            ' fails. A rate from 1.5 to 2 passes, and a rate below 1.5 fails. For example, 3
            ' returns False and 1.8 returns True.
            If Val(rate) >= 3.75 Then
                MyVal = True
            ElseIf Val(rate) < 3.75 And Val(rate) > 2 Then
                MyVal = False
            ElseIf Val(rate) >= 1.5 Then
                MyVal = True
            Else
                MyVal = False
            End If
        End If
        Return MyVal
    End Function
#End Region

End Class
