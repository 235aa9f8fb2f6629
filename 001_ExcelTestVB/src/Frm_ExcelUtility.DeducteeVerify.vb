Imports DevExpress.Spreadsheet
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraSpreadsheet
Imports DevExpress.XtraSpreadsheet.Commands
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports System.Data.OleDb
Imports System.Runtime.InteropServices

Partial Public Class Frm_ExcelUtility
    Inherits Form

    ''' <summary>
    ''' Checks every data row of the sheet chosen by FormName ("26Q", "27Q" or "27EQ"). Each failing
    ''' cell is coloured red and CheckStatus is cleared. The result is True only when no check
    ''' cleared it, and any other FormName checks nothing and returns True. Several checks also
    ''' rewrite cells in place (flags, dates, totals, PAN case), so the sheet changes even when it
    ''' passes.
    ''' </summary>
    Private Function DeducteeVerify(fPath As String) As Boolean
        ' One Try covers all three branches and the save. An exception in any cell abandons the
        ' remaining cells and rows. Fills and SetValue rewrites already made to earlier cells stay
        ' in SpreadsheetControl2's document in memory; only the saves at the end are skipped.
        Try
            ' NewDate and NewYear are shared by all rows of whichever branch runs. The 26Q and 27Q
            ' branches clear NewDate at each row's column 7. The 27EQ branch only rebuilds it when
            ' column 15 holds text, which is also the only case in which it reads it.
            Dim NewDate As String = ""
            Dim NewYear As Double = 0
            ' CheckStatus only ever moves from True to False inside the loops, and nothing in the
            ' rows sets it back. One failing cell anywhere on the sheet therefore decides the
            ' result and triggers the save at the end.
            Dim CheckStatus As Boolean = True
            ' DetailsText is used only by the 27Q branch. It gets no starting value here, but
            ' column 21 assigns it afresh on every row before columns 22 to 26 append to it. Text
            ' from one row therefore never reaches the next row's column 31 test.
            Dim DetailsText As String

            ' A FormName matching none of the three branches still reaches FinishWaiting. It
            ' returns the initial True without touching either document.
            If FormName = "26Q" Then
                ' tmpworkbook and Tmpsheet are not declared in this function. They are set at the
                ' start of each branch, and the outer Catch relies on tmpworkbook to release the
                ' update lock taken here.
                tmpworkbook = SpreadsheetControl2.Document
                Tmpsheet = tmpworkbook.Worksheets("Deductee Details")
                ' BeginUpdate holds back redrawing while many fills and values change, and the
                ' matching EndUpdate follows the row loop. If an exception escapes first, the
                ' outer Catch makes the release call instead.
                tmpworkbook.BeginUpdate()
                Tmpsheet.GetDataRange()
                ' BottomRowIndex is zero-based, like the Cells indexes used in the loop. A sheet
                ' whose data reaches the twelfth row gives 11, so indexes 2 to 11 are visited,
                ' subject to the blank-row stop.
                Dim ilasttmp = Tmpsheet.GetDataRange.BottomRowIndex
                ' Index 2 is the third sheet row; the first two rows are headers. The loop ends at
                ' the first row whose columns 0, 2 and 4 are all blank, so rows after such a gap
                ' are never checked.
                For r = 2 To ilasttmp
                    If Trim(Tmpsheet.Cells(r, 0).DisplayText.ToString()) = "" And Trim(Tmpsheet.Cells(r, 4).DisplayText.ToString()) = "" And Trim(Tmpsheet.Cells(r, 2).DisplayText.ToString()) = "" Then
                        Exit For
                    End If
                    ' iDeducteeInfo only counts up here and is never reset in this function. The
                    ' progress text therefore continues from whatever value it held before the
                    ' call.
                    StartWaiting("Total Deductee Row Is:" & ilasttmp & " Current Row Is:" & iDeducteeInfo)
                    ' Only columns 0 to 24 are visited. Columns without a Case (9, 16, 17, 24) get
                    ' no check for 26Q.
                    For c = 0 To 24
                        ' Columns are visited in ascending order, so a later Case sees what an
                        ' earlier one wrote in the same row. Column 15 reads the column 13 value,
                        ' column 18 reads the column 15 value just written, and Case 19 sees
                        ' column 14 after Case 14 has emptied a zero date. Column 7, by contrast,
                        ' reads column 14 before that clean-up.
                        Select Case c
                            Case 0
                                ' The blank test is on the untrimmed text. A cell holding only
                                ' spaces is not red here and goes on to VerifytmpSectionDeductee.
                                If Tmpsheet.Cells(r, c).DisplayText = "" Then
                                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                                    CheckStatus = False
                                Else
                                    ' VerifytmpSectionDeductee receives only the row and column,
                                    ' not the sheet. When it returns False, this code clears
                                    ' CheckStatus but paints no fill itself.
                                    If Not VerifytmpSectionDeductee(r, c) Then
                                        CheckStatus = False
                                    End If
                                End If
                            Case 1
                                ' Val of a blank cell is 0, so a blank fails. CInt rounds half to
                                ' even, so "1.6" passes as 2 while "2.5" becomes 2 and also
                                ' passes; anything outside 1 or 2 after rounding is red.
                                Select Case CInt(Val(UtilityFunction.DBNullToStr(Tmpsheet.Cells(r, c).DisplayText)))
                                    Case 1, 2
                                    Case Else
                                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                                        CheckStatus = False
                                End Select
                            Case 2
                                ' UCase is applied only to the value passed to IsValidPAN, so the
                                ' cell keeps whatever case was typed. The 27EQ branch instead
                                ' writes the cleaned PAN back into the cell.
                                If Not IsValidPAN(UCase(Tmpsheet.Cells(r, c).DisplayText)) Then
                                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                                    CheckStatus = False
                                End If
                            Case 3
                                ' Any result of ImportCheckPanRef is not used here; only
                                ' CheckNumericValue decides whether this column clears
                                ' CheckStatus. Both receive the sheet along with the row and
                                ' column.
                                ImportCheckPanRef(r, c, Tmpsheet)
                                If Not CheckNumericValue(r, c, Tmpsheet) Then
                                    CheckStatus = False
                                End If
                                ' This CurrentVal is not the local declared under Case 8, which is
                                ' scoped to that Case block. It is a variable from outside the
                                ' function, the same one Case 19 sets and Case 20 later reads.
                                CurrentVal = Tmpsheet.Cells(r, c).DisplayText.ToString()
                                ' Only a numeric value shorter than 10 characters is rewritten,
                                ' with the result of PreAddZero for width 10. A value of 10 or
                                ' more characters, or one containing letters, is left as typed.
                                ' Because Len is taken after Trim, surrounding spaces do not count
                                ' toward the 10.
                                If Len(UCase(Trim(CurrentVal))) < 10 Then
                                    If IsNumeric(CurrentVal) Then
                                        Tmpsheet.Cells(r, c).SetValue(PreAddZero(Trim(sheet.Cells(r, 3).DisplayText), 10))
                                    End If
                                End If

                            Case 4
                                ' The text is not trimmed, so a name of spaces only passes if it
                                ' has 1 to 75 characters.
                                If Not (Tmpsheet.Cells(r, c).DisplayText.Length > 0 And Tmpsheet.Cells(r, c).DisplayText.Length <= 75) Then
                                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                                    CheckStatus = False
                                End If
                            Case 5
                                ' Column 5 is only required to be present here. Its numeric value
                                ' is used later by Case 21 and by the rate-table checks under Case
                                ' 19, which apply only when Val of it is above zero.
                                If DBNullToStr(Tmpsheet.Cells(r, c).DisplayText) = "" Then
                                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                                    CheckStatus = False
                                End If
                            Case 6
                                If DBNullToStr(Tmpsheet.Cells(r, c).DisplayText) = "" Then
                                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                                    CheckStatus = False
                                End If
                                ' A blank date fails both checks. The cell ends red either way,
                                ' and the second check also catches text that is not a valid date.
                                If IsValidDate(Tmpsheet.Cells(r, c).DisplayText.Trim()) = False Then
                                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                                    CheckStatus = False
                                End If
                            Case 7

                                ' NewDate is the last day of the financial year that starts in
                                ' AccYear. AccYear 2009 gives NewYear 2010 and "31/03/2010". It is
                                ' built only when column 14 holds a date.
                                NewDate = ""
                                If DBNullToStr(Tmpsheet.Cells(r, 14).DisplayText) <> "" Then
                                    ' Val turns AccYear into a Double, and concatenation formats
                                    ' 2010 as "2010". The built text for a whole-number year is
                                    ' therefore "31/03/2010", with no decimal part.
                                    NewYear = Val(AccYear) + 1
                                    NewDate = "31/03/" & NewYear
                                End If

                                ' Column 7 is always overwritten. It becomes "Y" only when it was
                                ' blank, the column 14 date equals NewDate and AccYear is before
                                ' 2010. Every other case, including any value already typed,
                                ' becomes "N". Example: AccYear 2009 and column 14 "31/03/2010"
                                ' gives "Y".
                                If DBNullToStr(Tmpsheet.Cells(r, c).DisplayText) = "" And NewDate <> "" Then
                                    ' A column 14 text that CDate cannot read throws here and ends
                                    ' the whole check through the outer Catch.
                                    If CDate(DBNullToStr(Tmpsheet.Cells(r, 14).DisplayText)) = CDate(NewDate) Then
                                        If AccYear < 2010 Then
                                            Tmpsheet.Cells(r, c).SetValue("Y")
                                        Else
                                            Tmpsheet.Cells(r, c).SetValue("N")

                                        End If
                                    Else
                                        Tmpsheet.Cells(r, c).SetValue("N")
                                    End If
                                Else
                                    Tmpsheet.Cells(r, c).SetValue("N")
                                End If
                            Case 8
                                ' These three locals exist only inside Case 8. Its CurrentVal
                                ' hides the outer CurrentVal, so the rate text read here never
                                ' reaches Case 19 or Case 20.
                                Dim AmtDep, allpancondition, CurrentVal As String

                                ' AmtDep holds the upper-cased column 19 code of the same row.
                                ' Case 8 runs before Case 19, so the code compared with "U" below
                                ' is the value as typed, before any rewrite Case 19 might make.
                                AmtDep = UCase(Tmpsheet.Cells(r, 19).DisplayText)
                                ' allpancondition holds the column 0 section, upper-cased but not
                                ' trimmed. It is trimmed only for the 194O and 194Q tests. The
                                ' exclusion list and the 194N test compare the raw text, so "
                                ' 194N" with a leading space does not match them.
                                allpancondition = DBNullToStr(Tmpsheet.Cells(r, 0).DisplayText.ToUpper)
                                ' CurrentVal is the raw column 8 rate text. DBNullTodouble and Val
                                ' turn it into a number in the tests below, and a blank rate reads
                                ' as 0 under Val.
                                CurrentVal = DBNullToStr(Tmpsheet.Cells(r, c).DisplayText)
                                ' Rate rules for column 8 apply only from AccYear 2010. The
                                ' placeholder PAN values PANNOTAVBL, PANINVALID and PANAPPLIED
                                ' need the higher minimum rate: 194O needs a payment date from 1
                                ' April 2021 and at least 1, 194Q at least 5, and any other
                                ' section at least 20.
                                If AccYear > 2009 Then
                                    ' Here the column 2 PAN is upper-cased before comparison. A
                                    ' typed "pannotavbl" therefore counts as a placeholder for
                                    ' these rate rules, even though Case 19 compares it as typed.
                                    If UCase(DBNullToStr(Tmpsheet.Cells(r, 2).DisplayText)) = "PANNOTAVBL" Or UCase(DBNullToStr(Tmpsheet.Cells(r, 2).DisplayText)) = "PANINVALID" Or UCase(DBNullToStr(Tmpsheet.Cells(r, 2).DisplayText)) = "PANAPPLIED" Then

                                        ' For 194O the date check comes first and the rate check
                                        ' sits in an ElseIf. A payment date before the cut-off is
                                        ' red whatever the rate, and the rate is only tested for
                                        ' dates on or after it.
                                        If (allpancondition.Trim.ToUpper = "194O") Then
                                            ' CDate reads literals such as "01/04/2021" with the
                                            ' current culture. These cut-offs mean 1 April 2021
                                            ' and so on only under a day-first date setting; under
                                            ' month-first "14/05/2020" cannot be read at all.
                                            If CDate(Trim(Tmpsheet.Cells(r, 6).DisplayText.ToString())) < CDate("01/04/2021") Then
                                                Tmpsheet.Cells(r, c).FillColor = Color.Red
                                                CheckStatus = False
                                            ElseIf DBNullTodouble(Tmpsheet.Cells(r, c).DisplayText) < 1 Then
                                                Tmpsheet.Cells(r, c).FillColor = Color.Red
                                                CheckStatus = False
                                            End If
                                        ElseIf allpancondition.Trim.ToUpper = "194Q" Then
                                            ' Example: 194Q with a placeholder PAN and rate 4.99
                                            ' is red; 5 passes.
                                            If DBNullTodouble(Tmpsheet.Cells(r, c).DisplayText) < 5 Then
                                                Tmpsheet.Cells(r, c).FillColor = Color.Red
                                                CheckStatus = False
                                            End If
                                        Else
                                            ' Example: 194C with a placeholder PAN and rate 10 is
                                            ' red; 20 passes.
                                            If DBNullTodouble(Tmpsheet.Cells(r, c).DisplayText) < 20 Then
                                                Tmpsheet.Cells(r, c).FillColor = Color.Red
                                                CheckStatus = False
                                            End If
                                        End If

                                    Else
                                        ' With a valid PAN, the only rate rule before AccYear 2021
                                        ' is for 194J from AccYear 2016. Val of a blank rate is 0,
                                        ' so a blank is red too. Example: AccYear 2018, 194J, rate
                                        ' 10 is red; 20 passes.
                                        If AccYear < 2021 Then
                                            If Val(AccYear) > 2015 And allpancondition = "194J" And Val(CurrentVal) < 20 Then

                                                Tmpsheet.Cells(r, c).FillColor = Color.Red
                                                CheckStatus = False
                                            End If
                                        End If

                                    End If
                                    ' This sits outside the placeholder-PAN test, so from AccYear
                                    ' 2021 it applies to valid PANs too. Sections in the list are
                                    ' exempt.
                                    If AccYear >= 2021 Then
                                        If allpancondition <> "192A" And allpancondition <> "194B" And allpancondition <> "194BB" And allpancondition <> "194N" And allpancondition <> "194LBC" And allpancondition <> "194B" And allpancondition <> "194BB" And allpancondition <> "194NF" Then
                                            ' The rate from GetHigherTDSRate26Q is raised to at
                                            ' least 5. A returned 2 becomes 5, so with code "U" a
                                            ' rate of 4 is red.
                                            Dim HigherRate = GetHigherTDSRate26Q(Tmpsheet.Cells(r, 0).DisplayText.Trim(), Val(Tmpsheet.Cells(r, c).DisplayText.Trim()))
                                            If HigherRate < 5 Then
                                                HigherRate = 5
                                            End If
                                            ' And in VB does not short-circuit, so CDate on column
                                            ' 6 runs for every row reaching here, even when column
                                            ' 19 is not "U". A blank or unreadable payment date
                                            ' throws and ends the whole check through the outer
                                            ' Catch.
                                            If CDate(DBNullToStr(Tmpsheet.Cells(r, 6).DisplayText)) >= CDate("01/07/2021") And AmtDep.ToUpper = "U" Then
                                                If Val(Tmpsheet.Cells(r, c).DisplayText.Trim()) < HigherRate Then
                                                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                                                    CheckStatus = False
                                                End If
                                            End If
                                        End If

                                    End If
                                End If
                                ' This runs for every AccYear. A 194N row with a non-zero rate and
                                ' a payment date on or after 1 September 2019 must carry exactly
                                ' 2.
                                If (DBNullTodouble(CurrentVal) > 0 And allpancondition = "194N") Then
                                    ' Again both sides of And are evaluated, so column 6 is parsed
                                    ' even when the rate is exactly 2. Example: 194N, rate 1, date
                                    ' 15/09/2019 is red; rate 2 passes; rate 1 with date
                                    ' 15/08/2019 passes.
                                    If Val(CurrentVal) <> 2 And CDate(DBNullToStr(Tmpsheet.Cells(r, 6).DisplayText)) >= CDate("01/09/2019") Then
                                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                                        CheckStatus = False
                                    End If

                                End If
                            Case 10
                                If InStr(Tmpsheet.Cells(r, c).DisplayText.ToString(), ".") > 0 Then
                                    ' InStr gives the 1-based position of the point, so Len - 2 >
                                    ' position means more than two digits follow it. "12.345": Len
                                    ' 6, point at 3, 6 - 2 = 4 > 3, red. "12.34": 5 - 2 = 3, not >
                                    ' 3, accepted. A value with no point is always accepted.
                                    If (Len(Tmpsheet.Cells(r, c).DisplayText.ToString()) - 2) > (InStr(Tmpsheet.Cells(r, c).DisplayText.ToString(), ".")) Then
                                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                                        CheckStatus = False
                                    End If


                                End If
                            ' Columns 11 and 12 follow the same two-decimal rule as column 10. The
                            ' test reads DisplayText, the text as shown, so a number format
                            ' showing two decimals hides extra stored digits and passes.
                            ' "1,234.567" has length 9 and the point at 6; 9 - 2 = 7 > 6, so it is
                            ' red.
                            Case 11
                                If InStr(Tmpsheet.Cells(r, c).DisplayText.ToString(), ".") > 0 Then
                                    If (Len(Tmpsheet.Cells(r, c).DisplayText.ToString()) - 2) > (InStr(Tmpsheet.Cells(r, c).DisplayText.ToString(), ".")) Then
                                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                                        CheckStatus = False
                                    End If


                                End If
                            ' Column 12 uses the same text test. A value ending in a point, "5.",
                            ' has length 2, and 2 - 2 = 0 is not above 2, so it passes.
                            Case 12
                                If InStr(Tmpsheet.Cells(r, c).DisplayText.ToString(), ".") > 0 Then
                                    If (Len(Tmpsheet.Cells(r, c).DisplayText.ToString()) - 2) > (InStr(Tmpsheet.Cells(r, c).DisplayText.ToString(), ".")) Then
                                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                                        CheckStatus = False
                                    End If


                                End If
                            Case 13
                                ' Only column 13 (and column 20 below) clears an earlier red mark
                                ' in 26Q. Other 26Q columns keep a red fill from an earlier run
                                ' even after the value is corrected.
                                If Tmpsheet.Cells(r, c).FillColor.ToKnownColor().ToString.ToUpper = "RED" Then
                                    Tmpsheet.Cells(r, c).FillColor = Color.White
                                End If
                                ' The white reset above runs before this test. A value that now
                                ' has at most two decimals ends white even if the cell was red
                                ' from an earlier run.
                                If InStr(Tmpsheet.Cells(r, c).DisplayText.ToString(), ".") > 0 Then
                                    If (Len(Tmpsheet.Cells(r, c).DisplayText.ToString()) - 2) > (InStr(Tmpsheet.Cells(r, c).DisplayText.ToString(), ".")) Then
                                        CheckStatus = False
                                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                                    End If

                                End If
                            Case 14
                                ' The column 14 date is required once column 10 holds an amount. A
                                ' zero or blank date is cleared to an empty cell so it does not
                                ' pass through as 0.
                                If Val(Tmpsheet.Cells(r, 10).DisplayText.ToString()) > 0 And (Val(Tmpsheet.Cells(r, c).DisplayText.ToString()) = 0) Then
                                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                                    CheckStatus = False
                                ElseIf (Val(Tmpsheet.Cells(r, c).DisplayText.ToString()) = 0) Then
                                    ' This cell is emptied before Case 19 runs for the same row.
                                    ' Case 19's "column 14 blank" conditions then treat a zero
                                    ' date as no date, and the date-band rate checks skip the row
                                    ' instead of parsing "0".
                                    Tmpsheet.Cells(r, c).SetValue("")
                                End If
                            Case 15

                                ' Column 15 is always replaced with the column 13 value, so
                                ' anything typed in column 15 is lost. Column 13 "1250.5" gives
                                ' 1250.5, which is then held to two decimals.
                                Tmpsheet.Cells(r, c).SetValue(DBNullTodecimal(Val(Tmpsheet.Cells(r, 13).DisplayText)))
                                If InStr(Tmpsheet.Cells(r, c).DisplayText.ToString(), ".") > 0 Then
                                    If (Len(Tmpsheet.Cells(r, c).DisplayText.ToString()) - 2) > (InStr(Tmpsheet.Cells(r, c).DisplayText.ToString(), ".")) Then
                                        CheckStatus = False
                                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                                    End If

                                End If

                            Case 18
                                ' Column 18 must be filled once column 15 holds an amount above
                                ' zero.
                                If (Val(Tmpsheet.Cells(r, 15).DisplayText.ToString()) > 0 And Tmpsheet.Cells(r, c).DisplayText.ToString() = "") Then
                                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                                    CheckStatus = False
                                End If
                            Case 19
                                Dim HighLowStatus As String
                                Dim Reason As String
                                Dim cdate_r As String
                                ' HighLowStatus holds the column 8 rate text, Reason the column 0
                                ' section and cdate_r the column 2 PAN. The PAN is compared with
                                ' the placeholder values as it stands, without upper-casing.
                                HighLowStatus = DBNullToStr(Tmpsheet.Cells(r, 8).DisplayText)
                                Reason = DBNullToStr(Tmpsheet.Cells(r, 0).DisplayText)
                                cdate_r = DBNullToStr(Tmpsheet.Cells(r, 2).DisplayText)
                                ' Upper-casing means a typed "c" is treated as "C" throughout this
                                ' Case. The cell itself is left as typed unless the blank-to-"C"
                                ' rewrite applies.
                                CurrentVal = UCase(DBNullToStr(Tmpsheet.Cells(r, c).DisplayText))
                                ' The split is on AccYear alone. The large branch below covers
                                ' AccYear 2010 and later, and the short Else at the end covers
                                ' earlier years with a plain four-code list.
                                If Val(AccYear) > 2009 Then

                                    ' With a placeholder PAN, column 19 may only be blank or "C".
                                    ' A blank is turned into "C" when the rate exceeds 19.
                                    If cdate_r = "PANNOTAVBL" Or cdate_r = "PANINVALID" Or cdate_r = "PANAPPLIED" Then
                                        ' CurrentVal was read before this write, so it still holds
                                        ' the blank value. The checks that follow therefore see ""
                                        ' and do not flag the "C" just written.
                                        If DBNullTodouble(Tmpsheet.Cells(r, 8).DisplayText) > 19 Then
                                            If CurrentVal = "" Then
                                                Tmpsheet.Cells(r, c).Value = "C"
                                            End If
                                        End If
                                        If CurrentVal <> "" Then
                                            If CurrentVal <> "C" Then
                                                Tmpsheet.Cells(r, c).FillColor = Color.Red
                                                CheckStatus = False
                                            End If
                                        End If
                                        If CurrentVal <> "" Then
                                            ' The section list here is compared with the column 0
                                            ' text as typed, without trimming or upper-casing.
                                            If CurrentVal = "U" And (Reason = "192A" Or Reason = "194B" Or Reason = "194BB" Or Reason = "194N" Or Reason = "194LBC" Or Reason = "194B" Or Reason = "194BB") Then
                                                Tmpsheet.Cells(r, c).FillColor = Color.Red
                                                CheckStatus = False

                                            ElseIf CurrentVal <> "C" Then
                                                Tmpsheet.Cells(r, c).FillColor = Color.Red
                                                CheckStatus = False
                                            End If
                                        End If
                                    Else
                                        ' The next three blocks apply only to rows with a zero
                                        ' rate, nothing in column 18 and no column 14 date. For
                                        ' 194C such a row must carry a reason other than "C" or
                                        ' blank.
                                        If DBNullTodouble(Tmpsheet.Cells(r, 8).DisplayText) = 0 And Val(DBNullTodouble(Tmpsheet.Cells(r, 18).DisplayText)) = 0 And Trim(Tmpsheet.Cells(r, 14).DisplayText.ToString()) = "" Then
                                            ' A 194C row meeting the zero-rate condition passes
                                            ' only with a code such as "A" or "B"; a blank is red
                                            ' along with "C".
                                            If Reason = "194C" Then
                                                If CurrentVal = "C" Or CurrentVal = "" Then
                                                    CheckStatus = False
                                                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                                                End If
                                            End If
                                        End If

                                        If DBNullTodouble(Tmpsheet.Cells(r, 8).DisplayText) = 0 And Val(DBNullTodouble(Tmpsheet.Cells(r, 18).DisplayText)) = 0 And Trim(Tmpsheet.Cells(r, 14).DisplayText.ToString()) = "" Then
                                            ' For 194N the reason "N" is only valid from 1
                                            ' September 2019, and from that date a blank is not
                                            ' accepted.
                                            If Reason = "194N" Then
                                                If CurrentVal = "N" And CDate(DBNullToStr(Tmpsheet.Cells(r, 6).DisplayText)) < CDate("01/09/2019") Then
                                                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                                                    CheckStatus = False
                                                ElseIf CurrentVal = "" And CDate(DBNullToStr(Tmpsheet.Cells(r, 6).DisplayText)) >= CDate("01/09/2019") Then
                                                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                                                    CheckStatus = False
                                                End If
                                            End If
                                        End If


                                        If DBNullTodouble(Tmpsheet.Cells(r, 8).DisplayText) = 0 And Val(DBNullTodouble(Tmpsheet.Cells(r, 18).DisplayText)) = 0 And Trim(Tmpsheet.Cells(r, 14).DisplayText.ToString()) = "" Then
                                            ' For 194NF the reason "M" is only valid from 1 July
                                            ' 2020, and from that date nothing but "M" is
                                            ' accepted.
                                            If Reason = "194NF" Then
                                                If CurrentVal = "M" And CDate(DBNullToStr(Tmpsheet.Cells(r, 6).DisplayText)) < CDate("01/07/2020") Then
                                                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                                                    CheckStatus = False
                                                ElseIf (CurrentVal = "" Or CurrentVal <> "M") And CDate(DBNullToStr(Tmpsheet.Cells(r, 6).DisplayText)) >= CDate("01/07/2020") Then
                                                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                                                    CheckStatus = False
                                                End If
                                            End If
                                        End If


                                        ' The full set of reason codes accepted for a valid PAN
                                        ' from AccYear 2010. Any other non-blank value is red; a
                                        ' blank passes this test.
                                        If CurrentVal <> "" Then
                                            ' That is 15 codes. A typed "u" was upper-cased into
                                            ' CurrentVal and passes; "X" is red.
                                            If CurrentVal <> "A" And CurrentVal <> "B" And CurrentVal <> "C" And CurrentVal <> "D" And CurrentVal <> "Y" And CurrentVal <> "T" And CurrentVal <> "S" And CurrentVal <> "Z" And CurrentVal <> "R" And CurrentVal <> "N" And CurrentVal <> "M" And CurrentVal <> "O" And CurrentVal <> "E" And CurrentVal <> "U" And CurrentVal <> "P" Then
                                                Tmpsheet.Cells(r, c).FillColor = Color.Red
                                                CheckStatus = False
                                            End If
                                        End If
                                        ' From AccYear 2020 the allowed codes depend on section
                                        ' and rate band. The ElseIf chain takes only the first
                                        ' matching band. A 194JA or 194JB row with rate 0 and a
                                        ' column 14 date matches none of these bands and is not
                                        ' checked here.
                                        If Val(AccYear) >= 2020 Then
                                            ' From AccYear 2020, "U" is refused for these sections
                                            ' even with a valid PAN. This list adds 194NF to the
                                            ' one used for placeholder PANs.
                                            If CurrentVal = "U" And (Reason = "192A" Or Reason = "194B" Or Reason = "194BB" Or Reason = "194N" Or Reason = "194LBC" Or Reason = "194B" Or Reason = "194BB" Or Reason = "194NF") Then
                                                Tmpsheet.Cells(r, c).FillColor = Color.Red
                                                CheckStatus = False
                                            ElseIf Reason = "194NF" And Val(HighLowStatus) > 0 Then
                                                If CurrentVal <> "" And CurrentVal <> "U" Then
                                                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                                                    CheckStatus = False
                                                End If
                                            End If
                                            ' 194JA rate bands: 0 with no date allows B, E, S or
                                            ' U; above 0 and under 1.5 allows U, B or A; 1.5 or
                                            ' more allows only blank or U.
                                            If Reason = "194JA" And Val(HighLowStatus) = 0 And Tmpsheet.Cells(r, 14).DisplayText.ToString() = "" Then
                                                If CurrentVal <> "B" And CurrentVal <> "E" And CurrentVal <> "S" And CurrentVal <> "U" Then
                                                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                                                    CheckStatus = False
                                                End If
                                            ElseIf (Reason = "194LBA-A" Or Reason = "194LBA-B") And Val(HighLowStatus) < 7.5 Then

                                                If CurrentVal <> "O" And CurrentVal <> "A" And CurrentVal <> "E" And CurrentVal <> "U" Then
                                                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                                                    CheckStatus = False
                                                End If
                                            ElseIf Reason = "194JA" And Val(HighLowStatus) < 1.5 And Val(HighLowStatus) > 0 Then

                                                If CurrentVal <> "U" And CurrentVal <> "B" And CurrentVal <> "A" Then
                                                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                                                    CheckStatus = False
                                                End If
                                            ElseIf Reason = "194JA" And Val(HighLowStatus) >= 1.5 Then
                                                If CurrentVal <> "" And CurrentVal <> "U" Then
                                                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                                                    CheckStatus = False
                                                End If
                                            ElseIf Reason = "194JB" And Val(HighLowStatus) = 0 And Tmpsheet.Cells(r, 14).DisplayText.ToString() = "" Then
                                                If CurrentVal <> "B" And CurrentVal <> "E" And CurrentVal <> "S" And CurrentVal <> "U" Then
                                                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                                                    CheckStatus = False
                                                End If

                                            ElseIf (Reason = "194JB" And Val(HighLowStatus) < 7.5 And Val(HighLowStatus) > 0) Then

                                                If CurrentVal = "" Then
                                                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                                                End If
                                            ElseIf Reason = "194JB" And Val(HighLowStatus) >= 7.5 Then

                                                If CurrentVal <> "" And CurrentVal <> "U" Then
                                                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                                                    CheckStatus = False
                                                End If
                                            End If

                                        ElseIf Val(AccYear) <= 2011 Then
                                            If Reason = "194J" Then
                                                If CurrentVal = "S" Then
                                                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                                                    CheckStatus = False
                                                End If


                                            End If

                                        End If

                                        ' 194A from AccYear 2018: a placeholder PAN needs at least
                                        ' 20. Otherwise a zero rate with no code and no date is
                                        ' red, and a rate above 0 up to 10 may not carry "R".
                                        If Val(AccYear) >= 2018 Then
                                            If Reason = "194A" Then

                                                If cdate_r = "PANNOTAVBL" Or cdate_r = "PANINVALID" Or cdate_r = "PANAPPLIED" Then


                                                    ' Any placeholder-PAN 194A row with a rate under 20
                                                    ' is red, whatever its code: rate 19 is red, 20
                                                    ' passes.
                                                    If DBNullTodouble(Tmpsheet.Cells(r, 8).DisplayText) < 20 Then
                                                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                                                        CheckStatus = False

                                                    End If
                                                ElseIf DBNullTodouble(Tmpsheet.Cells(r, 8).DisplayText) = 0 And CurrentVal = "" And Tmpsheet.Cells(r, 14).DisplayText.ToString() = "" Then
                                                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                                                    CheckStatus = False
                                                ElseIf DBNullTodouble(Tmpsheet.Cells(r, 8).DisplayText) > 0 And DBNullTodouble(Tmpsheet.Cells(r, 8).DisplayText) <= 10 And CurrentVal = "R" Then

                                                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                                                    CheckStatus = False
                                                End If
                                            End If

                                        Else
                                            ' Before AccYear 2018 a 194A row may not carry "R" at
                                            ' any rate from 0 to 10.
                                            If Val(AccYear) < 2018 Then
                                                If Reason = "194A" Then
                                                    ' A rate of exactly 0 with "R" is red here. From
                                                    ' AccYear 2018, a zero rate with "R" is not refused
                                                    ' by the 194A rules above.
                                                    If DBNullTodouble(Tmpsheet.Cells(r, 8).DisplayText) = 0 And CurrentVal = "R" Then
                                                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                                                        CheckStatus = False

                                                    ElseIf DBNullTodouble(Tmpsheet.Cells(r, 8).DisplayText) > 0 And DBNullTodouble(Tmpsheet.Cells(r, 8).DisplayText) <= 10 And CurrentVal = "R" Then

                                                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                                                        CheckStatus = False
                                                    End If

                                                End If

                                            End If

                                        End If

                                        ' 194J, 194JA and 194JB from AccYear 2017: a placeholder
                                        ' PAN needs at least 20. With a valid PAN before 2020, a
                                        ' rate of exactly 2, or above 2 and under 10, must carry a
                                        ' reason code.
                                        If Val(AccYear) >= 2017 And (Reason = "194J" Or Reason = "194JA" Or Reason = "194JB") Then

                                            If cdate_r = "PANNOTAVBL" Or cdate_r = "PANINVALID" Or cdate_r = "PANAPPLIED" Then
                                                If DBNullTodouble(Tmpsheet.Cells(r, 8).DisplayText) < 20 Then
                                                    CheckStatus = False
                                                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                                                End If

                                            Else
                                                If Val(AccYear) < 2020 Then
                                                    ' Example: AccYear 2018, 194J, valid PAN, rate 2
                                                    ' with a blank code is red. Rate 5 with a blank code
                                                    ' is red by the next test. Rate 10 with a blank code
                                                    ' passes, since the band stops below 10. Rates above
                                                    ' 0 and below 2 are not tested.
                                                    If DBNullTodouble(Tmpsheet.Cells(r, 8).DisplayText) = 2 And CurrentVal = "" Then
                                                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                                                        CheckStatus = False
                                                    ElseIf DBNullTodouble(Tmpsheet.Cells(r, 8).DisplayText) > 2 And DBNullTodouble(Tmpsheet.Cells(r, 8).DisplayText) < 10 And CurrentVal = "" And AccYear < 2020 Then

                                                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                                                        CheckStatus = False
                                                    End If
                                                End If

                                            End If

                                        End If

                                        ' This is reached for any AccYear from 2010 with a valid
                                        ' PAN; the code "Y" on a 194F row is red.
                                        If CurrentVal = "Y" And Reason = "194F" Then
                                            Tmpsheet.Cells(r, c).FillColor = Color.Red
                                            CheckStatus = False

                                        End If

                                        ' Up to AccYear 2012 "Z" is rejected for every row that
                                        ' has a section.
                                        If AccYear <= 2012 Then
                                            If Reason <> "" Then
                                                If CurrentVal = "Z" Then
                                                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                                                    CheckStatus = False
                                                End If

                                            End If


                                        End If
                                    End If

                                    ' This is outside the valid-PAN branch, so from AccYear 2013
                                    ' the code "A" is allowed only for the listed sections
                                    ' whatever the PAN.
                                    If AccYear > 2012 Then
                                        If CurrentVal = "A" Then
                                            ' 13 sections are listed. Example: AccYear 2014,
                                            ' section 194Q with code "A" is red; 194C with "A"
                                            ' passes here.
                                            If Reason <> "193" And Reason <> "194" And Reason <> "194JA" And Reason <> "194JB" And Reason <> "194A" And Reason <> "194C" And Reason <> "194D" And Reason <> "194G" And Reason <> "194H" And Reason <> "194IA" And Reason <> "194IB" And Reason <> "194J" And Reason <> "194LA" Then
                                                CheckStatus = False
                                                Tmpsheet.Cells(r, c).FillColor = Color.Red
                                            End If
                                        End If
                                    End If

                                    ' Rows with a column 14 date and an amount in column 5 have
                                    ' their rate checked against the table for the date band. 14
                                    ' May 2020 to 31 March 2021 uses CheckNewTDSRate26Q, and any
                                    ' other date uses the Before14May20 table. An off-table rate
                                    ' is red only when no reason code explains it, and the red
                                    ' goes on the rate cell, column 8.
                                    If Tmpsheet.Cells(r, 14).DisplayText.ToString() <> "" Then
                                        If Reason <> "194JA" And Reason <> "194JB" And Reason <> "194NF" Then
                                            ' Case 14 has already cleared zero dates. A column 14
                                            ' text whose Val is above zero but which CDate cannot
                                            ' read, such as "12abc", still reaches this CDate and
                                            ' throws, ending the check.
                                            If (CDate(UtilityFunction.DBNullToStr(Tmpsheet.Cells(r, 14).DisplayText)) >= (CDate("14/05/2020"))) And (CDate(UtilityFunction.DBNullToStr(Tmpsheet.Cells(r, 14).DisplayText)) < (CDate("01/04/2021"))) Then
                                                ' Only rows with an amount above zero in column 5
                                                ' are checked against the table.
                                                If Val(Tmpsheet.Cells(r, 5).DisplayText) > 0 Then
                                                    ' The helper receives the section and the rate as
                                                    ' text. When it returns False, the red goes on the
                                                    ' rate cell, not on column 19, and only when column
                                                    ' 19 is blank, because any code is taken as
                                                    ' explaining the rate.
                                                    If Not CheckNewTDSRate26Q(Tmpsheet.Cells(r, 0).DisplayText.ToString(), Tmpsheet.Cells(r, 8).DisplayText.ToString()) Then
                                                        If CurrentVal = "" Then
                                                            Tmpsheet.Cells(r, 8).FillColor = Color.Red
                                                            CheckStatus = False
                                                        End If

                                                    End If
                                                End If
                                            ElseIf CDate(UtilityFunction.DBNullToStr(Tmpsheet.Cells(r, 14).DisplayText)) >= (CDate("01/04/2021")) Then
                                                If Val(Tmpsheet.Cells(r, 5).DisplayText) > 0 Then
                                                    If Not CheckNewTDSRate26QBefore14May20(Tmpsheet.Cells(r, 0).DisplayText.ToString(), Tmpsheet.Cells(r, 8).DisplayText.ToString()) Then
                                                        If CurrentVal = "" Then
                                                            Tmpsheet.Cells(r, 8).FillColor = Color.Red
                                                            CheckStatus = False
                                                        End If

                                                    End If
                                                End If

                                            Else
                                                If Val(Tmpsheet.Cells(r, 5).DisplayText) > 0 Then
                                                    If Not CheckNewTDSRate26QBefore14May20(Tmpsheet.Cells(r, 0).DisplayText.ToString(), Tmpsheet.Cells(r, 8).DisplayText.ToString()) Then
                                                        If CurrentVal = "" Then
                                                            Tmpsheet.Cells(r, 8).FillColor = Color.Red
                                                            CheckStatus = False
                                                        End If

                                                    End If
                                                End If

                                            End If

                                        End If
                                    End If
                                Else
                                    ' Before AccYear 2010 only A, B, C and T are accepted, and no
                                    ' placeholder-PAN rule or rate band is applied.
                                    If CurrentVal <> "" Then
                                        If CurrentVal <> "A" And CurrentVal <> "B" And CurrentVal <> "C" And CurrentVal <> "T" Then
                                            Tmpsheet.Cells(r, c).FillColor = Color.Red
                                            CheckStatus = False
                                        End If

                                    End If
                                    If Reason = "194J" Then
                                        If CurrentVal = "S" Then
                                            Tmpsheet.Cells(r, c).FillColor = Color.Red
                                            CheckStatus = False
                                        End If

                                    End If
                                    If Reason <> "" Then
                                        If CurrentVal = "Z" Then
                                            Tmpsheet.Cells(r, c).FillColor = Color.Red
                                            CheckStatus = False
                                        End If

                                    End If

                                End If

                            ' Columns 20 to 23 share one Case. The Reason and HighLowStatus
                            ' declared here are new locals for this Case block, separate from
                            ' those in Case 19, so they are read again from columns 0 and 8.
                            Case 20, 21, 22, 23
                                Dim Reason As String
                                Dim HighLowStatus As String
                                Reason = DBNullToStr(Tmpsheet.Cells(r, 0).DisplayText)
                                HighLowStatus = DBNullToStr(Tmpsheet.Cells(r, 8).DisplayText)
                                ' CurrentVal is not re-read for column 20. It still holds the
                                ' upper-cased column 19 value set in Case 19, so these branches
                                ' test column 19 for blank and mark column 20.
                                If c = 20 Then
                                    ' Only column 20 gets this reset among the four. Columns 21 to
                                    ' 23 keep any red left from an earlier run unless their own
                                    ' test recolours them white.
                                    If Tmpsheet.Cells(r, c).FillColor.ToKnownColor().ToString.ToUpper = "RED" Then
                                        Tmpsheet.Cells(r, c).FillColor = Color.White
                                    End If
                                    ' These two bands repeat Case 19's 194JA and 194JB rules for a
                                    ' blank code. Here the failure also clears CheckStatus and
                                    ' marks column 20.
                                    If AccYear >= 2020 Then
                                        If Reason = "194JA" And Val(HighLowStatus) < 1.5 And Val(HighLowStatus) > 0 Then

                                            If CurrentVal = "" Then
                                                Tmpsheet.Cells(r, c).FillColor = Color.Red
                                                CheckStatus = False
                                            End If
                                        ElseIf Reason = "194JB" And Val(HighLowStatus) < 7.5 And Val(HighLowStatus) > 0 Then
                                            If CurrentVal = "" Then
                                                Tmpsheet.Cells(r, c).FillColor = Color.Red
                                                CheckStatus = False
                                            End If

                                        End If

                                    End If
                                    ' Outside 194JA and 194JB, reason "A" from AccYear 2013 needs
                                    ' a column 20 entry. Reason "B" with a column 14 date from 1
                                    ' October 2015 needs a 10-character entry starting with G or
                                    ' H.
                                    If Reason <> "194JA" And Reason <> "194JB" Then
                                        ' Column 19 is read directly here rather than through
                                        ' CurrentVal, and upper-cased, so "a" also demands a
                                        ' column 20 entry.
                                        If UCase(DBNullToStr(Tmpsheet.Cells(r, 19).DisplayText)) = "A" And AccYear > 2012 Then
                                            If DBNullToStr(Tmpsheet.Cells(r, c).DisplayText) = "" Then
                                                Tmpsheet.Cells(r, c).FillColor = Color.Red
                                                CheckStatus = False
                                            End If
                                        ElseIf UCase(DBNullToStr(Tmpsheet.Cells(r, 19).DisplayText)) = "B" Then
                                            ' A blank column 20 passes with "B", and so does any
                                            ' entry when column 14 is empty. Only a filled column
                                            ' 20 on a row with a column 14 date is format-checked.
                                            If DBNullToStr(Tmpsheet.Cells(r, c).DisplayText) <> "" And Tmpsheet.Cells(r, 14).DisplayText <> "" Then
                                                If CDate(DBNullToStr(Tmpsheet.Cells(r, 14).DisplayText)) >= CDate("01/10/2015") Then
                                                    ' Only the first letter and the length are tested.
                                                    ' "G000000001" passes, "g000000001" passes after
                                                    ' UCase, and "GABCDEFGHI" also passes; "G00001" is
                                                    ' red for its length.
                                                    If Not ((Strings.Left(UCase(DBNullToStr(Tmpsheet.Cells(r, c).DisplayText)), 1) = "G" Or Strings.Left(UCase(DBNullToStr(Tmpsheet.Cells(r, c).DisplayText)), 1) = "H") And Len(DBNullToStr(Tmpsheet.Cells(r, c).DisplayText)) = 10) Then
                                                        CheckStatus = False
                                                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                                                        ' MsgBox is modal, so the run stops at every such
                                                        ' row until the message is dismissed.
                                                        MsgBox("Certificate No. of Form 15G/15H (Format -Alphabet G or H & 9 digits. e.g. for " & vbCrLf & "15G : G000000001 & for 15H : H000000001)" & vbCrLf & "(Leave blank till allotted by Income Tax Dept)")

                                                    End If

                                                End If

                                            End If

                                        End If
                                    End If
                                ElseIf c = 21 Then
                                    ' Column 21 may only be filled for 194N, and then it must
                                    ' equal the column 5 amount.
                                    If DBNullToStr(Tmpsheet.Cells(r, c).DisplayText) <> "" And DBNullToStr(Tmpsheet.Cells(r, 0).DisplayText) <> "194N" Then
                                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                                        CheckStatus = False
                                    End If
                                    ' The text compare and the numeric compare both apply. "1000"
                                    ' against "1000.00" is red from the text compare even though
                                    ' the numbers match.
                                    If DBNullToStr(Tmpsheet.Cells(r, c).DisplayText) <> "" And DBNullToStr(Tmpsheet.Cells(r, 0).DisplayText) = "194N" And DBNullToStr(Tmpsheet.Cells(r, c).DisplayText) <> DBNullToStr(Tmpsheet.Cells(r, 5).DisplayText) Then
                                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                                        CheckStatus = False
                                    End If
                                    If DBNullToStr(Tmpsheet.Cells(r, c).DisplayText) <> "" And DBNullToStr(Tmpsheet.Cells(r, 0).DisplayText) = "194N" Then
                                        ' This numeric compare stands alongside the text compare
                                        ' above. For example, "1000" against "999" is red under
                                        ' both tests.
                                        If DBNullTodouble(Tmpsheet.Cells(r, c).DisplayText) <> DBNullTodouble(Tmpsheet.Cells(r, 5).DisplayText) Then
                                            Tmpsheet.Cells(r, c).FillColor = Color.Red
                                            CheckStatus = False
                                        End If
                                    End If
                                ElseIf c = 22 Then
                                    ' For columns 22 and 23, CurrentVal is reloaded from column 19
                                    ' and upper-cased, so the "M" exception below tests the row's
                                    ' own column 19 code.
                                    CurrentVal = UCase(DBNullToStr(Tmpsheet.Cells(r, 19).DisplayText))
                                    ' Column 22 may only be filled for 194NF. Columns 30 and 31
                                    ' are read for the decision even though the column loop never
                                    ' visits them.
                                    If DBNullToStr(Tmpsheet.Cells(r, c).DisplayText) <> "" And DBNullToStr(Tmpsheet.Cells(r, 0).DisplayText) <> "194NF" Then
                                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                                        CheckStatus = False
                                    End If
                                    ' For 194NF exactly one of columns 30 and 31 may be filled.
                                    ' Both filled is red; one filled clears the fill; neither
                                    ' filled requires column 22 itself.
                                    If DBNullToStr(Tmpsheet.Cells(r, 30).DisplayText) <> "" And DBNullToStr(Tmpsheet.Cells(r, 31).DisplayText) <> "" And DBNullToStr(Tmpsheet.Cells(r, 0).DisplayText) = "194NF" Then
                                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                                        CheckStatus = False
                                    Else
                                        If DBNullToStr(Tmpsheet.Cells(r, 30).DisplayText) = "" And DBNullToStr(Tmpsheet.Cells(r, 31).DisplayText) <> "" And DBNullToStr(Tmpsheet.Cells(r, 0).DisplayText) = "194NF" Then
                                            Tmpsheet.Cells(r, c).FillColor = Color.White
                                        Else
                                            If DBNullToStr(Tmpsheet.Cells(r, 30).DisplayText) <> "" And DBNullToStr(Tmpsheet.Cells(r, 31).DisplayText) = "" And DBNullToStr(Tmpsheet.Cells(r, 0).DisplayText) = "194NF" Then
                                                Tmpsheet.Cells(r, c).FillColor = Color.White
                                            Else
                                                ' This is reached only when neither column 30 nor
                                                ' column 31 is the single filled one. For 194NF with
                                                ' both blank, a blank column 22 is red.
                                                If DBNullToStr(Tmpsheet.Cells(r, c).DisplayText) = "" And DBNullToStr(Tmpsheet.Cells(r, 0).DisplayText) = "194NF" Then
                                                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                                                    CheckStatus = False
                                                End If

                                            End If
                                        End If
                                    End If

                                    ' With column 30 filled, a 194NF rate under 1.5 is red unless
                                    ' column 19 is "M".
                                    If DBNullToStr(Tmpsheet.Cells(r, 30).DisplayText) <> "" And Val(DBNullTodouble(Tmpsheet.Cells(r, 8).DisplayText)) < 1.5 And DBNullToStr(Tmpsheet.Cells(r, 0).DisplayText) = "194NF" And CurrentVal <> "M" Then
                                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                                        CheckStatus = False
                                    End If

                                    ' With column 30 filled and 31 blank, column 22 must equal the
                                    ' column 5 amount as a number.
                                    If DBNullToStr(Tmpsheet.Cells(r, 30).DisplayText) <> "" And DBNullToStr(Tmpsheet.Cells(r, 31).DisplayText) = "" And DBNullToStr(Tmpsheet.Cells(r, 0).DisplayText) = "194NF" Then
                                        If DBNullTodouble(Tmpsheet.Cells(r, c).DisplayText) <> DBNullTodouble(Tmpsheet.Cells(r, 5).DisplayText) Then
                                            Tmpsheet.Cells(r, c).FillColor = Color.Red
                                            CheckStatus = False
                                        End If

                                    End If

                                ElseIf c = 23 Then
                                    CurrentVal = UCase(DBNullToStr(Tmpsheet.Cells(r, 19).DisplayText))
                                    ' Column 23 follows the same 194NF rules as column 22, with
                                    ' 3.75 as the rate limit for column 31.
                                    If DBNullToStr(Tmpsheet.Cells(r, c).DisplayText) <> "" And DBNullToStr(Tmpsheet.Cells(r, 0).DisplayText) <> "194NF" Then
                                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                                        CheckStatus = False
                                    End If
                                    If DBNullToStr(Tmpsheet.Cells(r, 30).DisplayText) <> "" And DBNullToStr(Tmpsheet.Cells(r, 31).DisplayText) <> "" And DBNullToStr(Tmpsheet.Cells(r, 0).DisplayText) = "194NF" Then
                                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                                        CheckStatus = False
                                    Else
                                        If DBNullToStr(Tmpsheet.Cells(r, 30).DisplayText) = "" And DBNullToStr(Tmpsheet.Cells(r, 31).DisplayText) <> "" And DBNullToStr(Tmpsheet.Cells(r, 0).DisplayText) = "194NF" Then
                                            Tmpsheet.Cells(r, c).FillColor = Color.White
                                        Else
                                            If DBNullToStr(Tmpsheet.Cells(r, 30).DisplayText) <> "" And DBNullToStr(Tmpsheet.Cells(r, 31).DisplayText) = "" And DBNullToStr(Tmpsheet.Cells(r, 0).DisplayText) = "194NF" Then
                                                Tmpsheet.Cells(r, c).FillColor = Color.White
                                            Else
                                                If DBNullToStr(Tmpsheet.Cells(r, c).DisplayText) = "" And DBNullToStr(Tmpsheet.Cells(r, 0).DisplayText) = "194NF" Then
                                                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                                                    CheckStatus = False
                                                End If

                                            End If
                                        End If
                                    End If

                                    ' Example: 194NF, column 31 filled, rate 3 and a blank code is
                                    ' red. Rate 3.75 passes, and rate 3 with "M" passes.
                                    If DBNullToStr(Tmpsheet.Cells(r, 31).DisplayText) <> "" And Val(DBNullTodouble(Tmpsheet.Cells(r, 8).DisplayText)) < 3.75 And DBNullToStr(Tmpsheet.Cells(r, 0).DisplayText) = "194NF" And CurrentVal <> "M" Then
                                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                                        CheckStatus = False
                                    End If
                                    ' With column 23 filled and column 30 blank, column 23 must
                                    ' equal the column 5 amount.
                                    If DBNullToStr(Tmpsheet.Cells(r, c).DisplayText) <> "" And DBNullToStr(Tmpsheet.Cells(r, 30).DisplayText) = "" And DBNullToStr(Tmpsheet.Cells(r, 0).DisplayText) = "194NF" Then

                                        If DBNullTodouble(Tmpsheet.Cells(r, c).DisplayText) <> DBNullTodouble(Tmpsheet.Cells(r, 5).DisplayText) Then
                                            Tmpsheet.Cells(r, c).FillColor = Color.Red
                                            CheckStatus = False
                                        End If

                                    End If

                                End If

                        End Select
                    Next
                    ' The counter advances only after all of a row's columns have been checked, so
                    ' a row that ends the loop through Exit For is not counted.
                    iDeducteeInfo = iDeducteeInfo + 1
                Next
                ' This releases the lock taken by BeginUpdate at the start of this branch.
                tmpworkbook.EndUpdate()
            ElseIf FormName = "27Q" Then
                tmpworkbook = SpreadsheetControl2.Document
                ' The 27Q rows are read from their own worksheet, and the column loop reaches
                ' column 37 instead of 24.
                Tmpsheet = tmpworkbook.Worksheets("Deductee Details 27Q")
                tmpworkbook.BeginUpdate()
                Tmpsheet.GetDataRange()
                ' The filter is switched off before the data range is taken, so rows hidden by an
                ' AutoFilter are counted and checked too.
                Tmpsheet.AutoFilter.Disable()
                Dim iLastrowDeducteebeforesort As Integer = Tmpsheet.GetDataRange.BottomRowIndex
                ' The lock is taken a second time here, and the branch ends with two EndUpdate
                ' calls to match both.
                tmpworkbook.BeginUpdate()
                For r = 2 To iLastrowDeducteebeforesort
                    If Trim(Tmpsheet.Cells(r, 0).DisplayText.ToString()) = "" And Trim(Tmpsheet.Cells(r, 4).DisplayText.ToString()) = "" And Trim(Tmpsheet.Cells(r, 2).DisplayText.ToString()) = "" Then
                        Exit For
                    End If
                    StartWaiting("Total Deductee Row Is:" & iLastrowDeducteebeforesort & " Current Row Is:" & iDeducteeInfo)
                    ' Columns 10, 16, 17, 27 and 30 have no Case in this branch and are only reset
                    ' to white. Within the shared Case for columns 20 and above, only columns 21
                    ' to 26, 31 and 33 do anything beyond that reset.
                    For c = 0 To 37
                        ' In 27Q every visited cell is reset to white before its check. A cell
                        ' corrected since the last run therefore loses its old red mark, and only
                        ' failures from this pass remain.
                        Tmpsheet.Cells(r, c).FillColor = Color.White
                        Select Case c
                            Case 0
                                If DBNullToStr(Tmpsheet.Cells(r, c).DisplayText) = "" Then
                                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                                    CheckStatus = False
                                Else
                                    If Not VerifytmpSectionDeductee(r, c) Then
                                        CheckStatus = False
                                    End If
                                End If

                            Case 1
                                ' CInt throws when Val gives a number beyond the Integer range,
                                ' for example "99999999999", which ends the whole check through
                                ' the outer Catch.
                                Select Case CInt(Val(UtilityFunction.DBNullToStr(Tmpsheet.Cells(r, c).DisplayText)))
                                    Case 1, 2
                                    Case Else
                                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                                        CheckStatus = False
                                End Select
                            Case 2
                                If Not IsValidPAN(UCase(Tmpsheet.Cells(r, c).DisplayText)) Then
                                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                                    CheckStatus = False
                                End If
                            Case 3
                                ' Unlike 26Q, column 3 is not padded afterwards, so a short
                                ' numeric reference stays as typed.
                                ImportCheckPanRef(r, c, Tmpsheet)
                                If Not CheckNumericValue(r, c, Tmpsheet) Then
                                    CheckStatus = False
                                End If
                            Case 4
                                If Not (Tmpsheet.Cells(r, c).DisplayText.Length > 0 And Tmpsheet.Cells(r, c).DisplayText.Length <= 75) Then
                                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                                    CheckStatus = False
                                End If

                            Case 5
                                If DBNullToStr(Tmpsheet.Cells(r, c).DisplayText) = "" Then
                                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                                    CheckStatus = False
                                End If

                            Case 6
                                If DBNullToStr(Tmpsheet.Cells(r, c).DisplayText) = "" Then
                                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                                    CheckStatus = False
                                End If
                                ' The untrimmed text is passed here, whereas the 26Q branch trims
                                ' before calling IsValidDate.
                                If IsValidDate(Tmpsheet.Cells(r, c).DisplayText) = False Then
                                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                                    CheckStatus = False
                                End If

                            ' Column 7 follows the same rule as in 26Q. It is always overwritten,
                            ' and becomes "Y" only for a blank cell whose column 14 date is 31
                            ' March of AccYear + 1 with AccYear before 2010. A column 14 text that
                            ' CDate cannot read throws here.
                            Case 7

                                NewDate = ""
                                If DBNullToStr(Tmpsheet.Cells(r, 14).DisplayText) <> "" Then
                                    NewYear = Val(AccYear) + 1
                                    NewDate = "31/03/" & NewYear
                                End If

                                If DBNullToStr(Tmpsheet.Cells(r, c).DisplayText) = "" And NewDate <> "" Then
                                    If CDate(DBNullToStr(Tmpsheet.Cells(r, 14).DisplayText)) = CDate(NewDate) Then
                                        If AccYear < 2010 Then
                                            Tmpsheet.Cells(r, c).SetValue("Y")
                                        Else
                                            Tmpsheet.Cells(r, c).SetValue("N")

                                        End If
                                    Else
                                        Tmpsheet.Cells(r, c).SetValue("N")
                                    End If
                                Else
                                    Tmpsheet.Cells(r, c).SetValue("N")
                                End If
                            Case 8
                                Dim allpancondition, CurrentVal As String

                                allpancondition = DBNullToStr(sheet.Cells(r, 0).DisplayText)
                                CurrentVal = DBNullToStr(sheet.Cells(r, 8).DisplayText)
                                ' This 194N rule is the only column 8 check in 27Q. Example: 194N,
                                ' rate 1 and a payment date of 15/09/2019 is red; rate 2 passes.
                                If (DBNullTodouble(CurrentVal) > 0 And allpancondition = "194N") Then
                                    If Val(CurrentVal) <> 2 And CDate(DBNullToStr(Tmpsheet.Cells(r, 6).DisplayText)) >= CDate("01/09/2019") Then
                                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                                        CheckStatus = False
                                    End If

                                End If
                            Case 9

                                CurrentVal = ""
                                CurrentVal = DBNullToStr(Tmpsheet.Cells(r, c).DisplayText)
                                ' Only upper-case "Y" or "N" pass, after trimming.
                                If Not (Trim(CurrentVal) = "Y" Or Trim(CurrentVal) = "N") Then
                                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                                    CheckStatus = False
                                End If

                            Case 11
                                ' Columns 11, 12 and 13 are held to two decimals as in 26Q; column
                                ' 10 has no check in this branch.
                                If InStr(Tmpsheet.Cells(r, c).DisplayText.ToString(), ".") > 0 Then
                                    If (Len(Tmpsheet.Cells(r, c).DisplayText.ToString()) - 2) > (InStr(Tmpsheet.Cells(r, c).DisplayText.ToString(), ".")) Then
                                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                                        CheckStatus = False

                                    End If


                                End If
                            Case 12
                                If InStr(Tmpsheet.Cells(r, c).DisplayText.ToString(), ".") > 0 Then
                                    If (Len(Tmpsheet.Cells(r, c).DisplayText.ToString()) - 2) > (InStr(Tmpsheet.Cells(r, c).DisplayText.ToString(), ".")) Then
                                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                                        CheckStatus = False

                                    End If


                                End If

                            Case 13
                                If InStr(Tmpsheet.Cells(r, c).DisplayText.ToString(), ".") > 0 Then
                                    If (Len(Tmpsheet.Cells(r, c).DisplayText.ToString()) - 2) > (InStr(Tmpsheet.Cells(r, c).DisplayText.ToString(), ".")) Then
                                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                                        CheckStatus = False

                                    End If


                                End If

                            Case 14
                                ' As for 26Q, column 14 is required once column 10 holds an
                                ' amount, and a zero date is cleared.
                                If Val(Tmpsheet.Cells(r, 10).DisplayText.ToString()) > 0 And (Val(Tmpsheet.Cells(r, c).DisplayText.ToString()) = 0) Then
                                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                                    CheckStatus = False
                                ElseIf (Val(Tmpsheet.Cells(r, c).DisplayText.ToString()) = 0) Then
                                    Tmpsheet.Cells(r, c).SetValue("")
                                End If

                            Case 15

                                ' Unlike 26Q, column 15 is not copied from column 13 here; it is
                                ' only held to two decimals.
                                If InStr(Tmpsheet.Cells(r, c).DisplayText.ToString(), ".") > 0 Then
                                    If (Len(Tmpsheet.Cells(r, c).DisplayText.ToString()) - 2) > (InStr(Tmpsheet.Cells(r, c).DisplayText.ToString(), ".")) Then
                                        CheckStatus = False
                                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                                    End If

                                End If


                            Case 18
                                ' Here column 15 holds the typed value, since 27Q does not copy
                                ' column 13 into it. Example: column 15 "250" with column 18 empty
                                ' is red.
                                If (Val(Tmpsheet.Cells(r, 15).DisplayText.ToString()) > 0 And Tmpsheet.Cells(r, c).DisplayText.ToString() = "") Then
                                    CheckStatus = False
                                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                                End If
                            Case 19
                                Dim Reason, HighLowStatus As String
                                ' Reason is the column 0 section and CurrentVal the upper-cased
                                ' column 19 code; both are used by every test in this Case.
                                Reason = DBNullToStr(Tmpsheet.Cells(r, 0).DisplayText)
                                CurrentVal = UCase(DBNullToStr(Tmpsheet.Cells(r, c).DisplayText))
                                HighLowStatus = DBNullToStr(sheet.Cells(r, 8).DisplayText)


                                ' The 194N date rule for reason "N" matches the 26Q rule, but the
                                ' row condition here does not test column 14.
                                If DBNullTodouble(Tmpsheet.Cells(r, 8).DisplayText) = 0 And Val(DBNullTodouble(Tmpsheet.Cells(r, 18).DisplayText)) = 0 And DBNullToStr(Tmpsheet.Cells(r, 0).DisplayText).ToString() = "194N" Then
                                    If DBNullToStr(CurrentVal) = "N" And CDate(DBNullToStr(Tmpsheet.Cells(r, 6).DisplayText)) < CDate("01/09/2019") Then
                                        CheckStatus = False
                                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                                    ElseIf DBNullToStr(CurrentVal) = "" And CDate(DBNullToStr(Tmpsheet.Cells(r, 6).DisplayText)) >= CDate("01/09/2019") Then
                                        CheckStatus = False
                                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                                    End If
                                End If
                                ' From AccYear 2020 each 27Q section has its own rate limit below
                                ' which only the listed reason codes are accepted. 194LBA-A under
                                ' 3.75, 194LBA-B under 7.5 and 194LBA-C under 22.5 need O, A or G;
                                ' 196D(1A) under 10 needs H or A.
                                If AccYear >= 2020 Then
                                    ' Val of a blank rate is 0, so a row with no rate falls into
                                    ' its section's band. Example: 194LBA-C with rate 20 and a
                                    ' blank code is red, and with "G" it passes; 196D(1A) with
                                    ' rate 5 and "H" passes.
                                    If Reason = "194LBA-A" And Val(HighLowStatus) < 3.75 Then
                                        If CurrentVal <> "O" And CurrentVal <> "A" And CurrentVal <> "G" Then
                                            CheckStatus = False
                                            Tmpsheet.Cells(r, c).FillColor = Color.Red
                                        End If
                                    ElseIf Reason = "194LBA-B" And Val(HighLowStatus) < 7.5 Then
                                        If CurrentVal <> "O" And CurrentVal <> "A" And CurrentVal <> "G" Then
                                            CheckStatus = False
                                            Tmpsheet.Cells(r, c).FillColor = Color.Red
                                        End If
                                    ElseIf Reason = "194LBA-C" And Val(HighLowStatus) < 22.5 Then
                                        If CurrentVal <> "O" And CurrentVal <> "A" And CurrentVal <> "G" Then
                                            CheckStatus = False
                                            Tmpsheet.Cells(r, c).FillColor = Color.Red
                                        End If
                                    ElseIf Reason = "196D(1A)" And Val(HighLowStatus) < 10 Then
                                        If CurrentVal <> "H" And CurrentVal <> "A" Then
                                            CheckStatus = False
                                            Tmpsheet.Cells(r, c).FillColor = Color.Red
                                        End If
                                    End If
                                End If
                                ' 196D from AccYear 2021 with a date from 1 April 2021: a rate of
                                ' 0 must carry B or I, and a rate above 0 and under 20 must carry
                                ' A.
                                If AccYear >= 2021 Then
                                    ' Higher_Rate is just the column 8 rate read with Val; no
                                    ' helper is called. The tests below sit inside the 196D check,
                                    ' so rows of other sections never have column 6 parsed here.
                                    Dim Higher_Rate = Val(Tmpsheet.Cells(r, 8).DisplayText.Trim())
                                    If Reason = "196D" Then
                                        ' Example: 196D, date 10/04/2021, rate 0 with a blank code
                                        ' is red, and with "B" it passes. Rate 10 with "B" is red,
                                        ' and with "A" it passes. A rate of 20 or more is not
                                        ' tested.
                                        If CDate(DBNullToStr(Tmpsheet.Cells(r, 6).DisplayText)) >= CDate("01/04/2021") And CurrentVal.ToUpper() <> "B" And CurrentVal.ToUpper() <> "I" And Higher_Rate = 0 Then
                                            CheckStatus = False
                                            Tmpsheet.Cells(r, c).FillColor = Color.Red
                                        ElseIf CDate(DBNullToStr(Tmpsheet.Cells(r, 6).DisplayText)) >= CDate("01/04/2021") And CurrentVal.ToUpper() <> "A" And Higher_Rate > 0 And Higher_Rate < 20 Then
                                            CheckStatus = False
                                            Tmpsheet.Cells(r, c).FillColor = Color.Red

                                        End If
                                    End If
                                End If
                                ' This is the same 194NF rule as in 26Q, including the condition
                                ' that column 14 is blank. From 1 July 2020, nothing but "M"
                                ' passes on such a row.
                                If DBNullTodouble(Tmpsheet.Cells(r, 8).DisplayText) = 0 And Val(DBNullTodouble(Tmpsheet.Cells(r, 18).DisplayText)) = 0 And Trim(Tmpsheet.Cells(r, 14).DisplayText.ToString()) = "" Then
                                    If Reason = "194NF" Then
                                        If CurrentVal = "M" And CDate(DBNullToStr(Tmpsheet.Cells(r, 6).DisplayText)) < CDate("01/07/2020") Then
                                            CheckStatus = False
                                            Tmpsheet.Cells(r, c).FillColor = Color.Red
                                        ElseIf (CurrentVal = "" Or CurrentVal <> "M") And CDate(DBNullToStr(Tmpsheet.Cells(r, 6).DisplayText)) >= CDate("01/07/2020") Then
                                            CheckStatus = False
                                            Tmpsheet.Cells(r, c).FillColor = Color.Red
                                        End If
                                    End If

                                End If


                                ' Here 194NF is exempt only in the 14 May 2020 to 31 March 2021
                                ' band. In the other band every section is checked against the
                                ' Before14May20 table, and the red goes on column 19.
                                If Tmpsheet.Cells(r, 14).DisplayText.ToString() <> "" Then
                                    ' Case 14 has emptied a zero date earlier in this row. This
                                    ' CDate therefore sees either a real date text or text whose
                                    ' Val is above zero; the latter throws if CDate cannot read
                                    ' it.
                                    If (CDate(UtilityFunction.DBNullToStr(Tmpsheet.Cells(r, 14).DisplayText)) >= (CDate("14/05/2020"))) And (CDate(UtilityFunction.DBNullToStr(Tmpsheet.Cells(r, 14).DisplayText)) < (CDate("01/04/2021"))) Then
                                        If Reason <> "194NF" Then
                                            If Val(Tmpsheet.Cells(r, 5).DisplayText) > 0 Then
                                                ' This band uses the same CheckNewTDSRate26Q helper
                                                ' as the 26Q branch, fed with the 27Q section and
                                                ' rate. A failure marks column 19 only when no code
                                                ' is present.
                                                If Not CheckNewTDSRate26Q(Tmpsheet.Cells(r, 0).DisplayText.ToString(), Tmpsheet.Cells(r, 8).DisplayText.ToString()) Then
                                                    If CurrentVal = "" Then
                                                        CheckStatus = False
                                                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Else
                                        If Val(Tmpsheet.Cells(r, 5).DisplayText) > 0 Then
                                            If Not CheckNewTDSRate26QBefore14May20(Tmpsheet.Cells(r, 0).DisplayText.ToString(), Tmpsheet.Cells(r, 8).DisplayText.ToString()) Then
                                                If CurrentVal = "" Then
                                                    CheckStatus = False
                                                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                                                End If
                                            End If
                                        End If

                                    End If

                                End If

                                If AccYear > 2009 Then

                                    ' Here the PAN is trimmed and upper-cased before the
                                    ' placeholder test, unlike 26Q's Case 19, so " panapplied "
                                    ' counts as a placeholder.
                                    If UCase(Trim(Tmpsheet.Cells(r, 2).DisplayText.ToString())) = "PANNOTAVBL" Or UCase(Trim(Tmpsheet.Cells(r, 2).DisplayText.ToString())) = "PANINVALID" Or UCase(Trim(Tmpsheet.Cells(r, 2).DisplayText.ToString())) = "PANAPPLIED" Then
                                        If Trim(Tmpsheet.Cells(r, c).DisplayText.ToString()) <> "" Then
                                            If UCase(Trim(Tmpsheet.Cells(r, c).DisplayText.ToString())) <> "C" Then
                                                CheckStatus = False
                                                Tmpsheet.Cells(r, c).FillColor = Color.Red
                                            End If
                                        End If
                                    Else
                                        If Trim(Tmpsheet.Cells(r, c).DisplayText.ToString()) <> "" Then
                                            If Not (UCase(Trim(CurrentVal)) = "A" Or UCase(Trim(CurrentVal)) = "B" Or UCase(Trim(CurrentVal)) = "I" Or UCase(Trim(CurrentVal)) = "H") Then
                                                CheckStatus = False
                                                Tmpsheet.Cells(r, c).FillColor = Color.Red
                                            End If
                                        End If

                                    End If

                                End If


                            Case 20, 21, 22, 23, 24, 25, 26, 28, 29, 31, 32, 33, 34, 35, 36, 37, 38, 39, 40, 43, 44, 46, 47, 48
                                ' In this shared Case, allpancondition holds the column 2 PAN
                                ' text, not a section, and it is read fresh on each column visit.
                                Dim allpancondition As String = DBNullToStr(Tmpsheet.Cells(r, 2).DisplayText)
                                ' Columns 21 to 26 are joined with single spaces into DetailsText,
                                ' in column order, before column 31 is reached and tests it.
                                If c = 21 Then
                                    ' Example: if columns 21 to 26 are all blank, the joins leave
                                    ' five spaces, which Trim turns into "" for the test under
                                    ' column 31. "Flat 2" in column 21 alone is enough to pass
                                    ' that test.
                                    DetailsText = Trim(Tmpsheet.Cells(r, c).DisplayText.ToString())
                                ElseIf c = 22 Then
                                    DetailsText = DetailsText & " " & Trim(Tmpsheet.Cells(r, c).DisplayText.ToString())
                                ElseIf c = 23 Then
                                    DetailsText = DetailsText & " " & Trim(Tmpsheet.Cells(r, c).DisplayText.ToString())
                                ElseIf c = 24 Then
                                    DetailsText = DetailsText & " " & Trim(Tmpsheet.Cells(r, c).DisplayText.ToString())
                                ElseIf c = 25 Then
                                    DetailsText = DetailsText & " " & Trim(Tmpsheet.Cells(r, c).DisplayText.ToString())
                                ElseIf c = 26 Then
                                    DetailsText = DetailsText & " " & Trim(Tmpsheet.Cells(r, c).DisplayText.ToString())
                                ElseIf c = 31 Then
                                    Dim CT_Of_Goods As String
                                    ' CT_Of_Goods is trimmed but not upper-cased, and the
                                    ' comparisons below use it as it stands.
                                    CT_Of_Goods = Trim(Tmpsheet.Cells(r, 31).DisplayText.ToString())
                                    ' Section 194LC is exempt from every column 31 rule.
                                    If Trim(Tmpsheet.Cells(r, 0).DisplayText.ToString()) <> "194LC" Then
                                        If AccYear >= 2021 Then
                                            If DBNullToStr(Tmpsheet.Cells(r, 0).DisplayText) = "196D" Then
                                                ' CT_Of_Goods is not upper-cased, so the cell must
                                                ' match these capitals exactly; "Dividend" is red.
                                                If Not (Trim(CT_Of_Goods) = UCase("INTEREST PAYMENT") Or Trim(CT_Of_Goods) = "DIVIDEND") Then
                                                    CheckStatus = False
                                                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                                                End If
                                            End If
                                        End If
                                        If AccYear >= 2013 And Val(Trim(sheet.Cells(r, 8).DisplayText.ToString())) < 20 Then
                                            If Trim(CT_Of_Goods) <> "" Then
                                                ' UCase of these literals returns them unchanged, so
                                                ' the five accepted texts are exactly as written. A
                                                ' placeholder-PAN row with one of them and nothing
                                                ' in columns 21 to 26 fails.
                                                If Trim(CT_Of_Goods) = UCase("FEES FOR TECHNICAL SERVICES/ FEES FOR INCLUDED SERVICES") Or Trim(CT_Of_Goods) = UCase("LONG TERM CAPITAL GAINS") Or Trim(CT_Of_Goods) = UCase("SHORT TERM CAPITAL GAINS") Or Trim(CT_Of_Goods) = UCase("INTEREST PAYMENT") Or Trim(CT_Of_Goods) = "ROYALTY" Then

                                                    If UCase(Trim(allpancondition)) = "PANNOTAVBL" Or UCase(Trim(allpancondition)) = "PANINVALID" Or UCase(Trim(allpancondition)) = "PANAPPLIED" Then
                                                        If Trim(DetailsText) = "" Then
                                                            ' Columns 21 to 25 are coloured red, but column 26
                                                            ' is not, although it is part of DetailsText.
                                                            Tmpsheet.Cells(r, 21).FillColor = Color.Red
                                                            Tmpsheet.Cells(r, 22).FillColor = Color.Red
                                                            Tmpsheet.Cells(r, 23).FillColor = Color.Red
                                                            Tmpsheet.Cells(r, 24).FillColor = Color.Red
                                                            Tmpsheet.Cells(r, 25).FillColor = Color.Red
                                                            CheckStatus = False
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If

                                    End If

                                ElseIf c = 33 Then
                                    ' Column 33 must not be blank.
                                    If Trim(Tmpsheet.Cells(r, 33).DisplayText.ToString()) = "" Then
                                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                                        CheckStatus = False
                                    End If

                                End If

                        End Select
                    Next
                    iDeducteeInfo = iDeducteeInfo + 1
                Next
                ' The two EndUpdate calls match the two BeginUpdate calls taken at the start of
                ' this branch.
                tmpworkbook.EndUpdate()
                tmpworkbook.EndUpdate()

            ElseIf FormName = "27EQ" Then
                tmpworkbook = SpreadsheetControl2.Document
                ' 27EQ rows come from the "Collectee Details" sheet, and the column loop stops at
                ' column 26.
                Tmpsheet = tmpworkbook.Worksheets("Collectee Details")
                tmpworkbook.BeginUpdate()
                Tmpsheet.GetDataRange()
                Dim ilasttmp As Integer = Tmpsheet.GetDataRange.BottomRowIndex
                ' CheckStatus starts as True here as in the other branches, so only this sheet's
                ' checks decide the result.
                CheckStatus = True
                For r = 2 To ilasttmp
                    If Trim(Tmpsheet.Cells(r, 0).DisplayText.ToString()) = "" And Trim(Tmpsheet.Cells(r, 4).DisplayText.ToString()) = "" And Trim(Tmpsheet.Cells(r, 2).DisplayText.ToString()) = "" Then
                        Exit For
                    End If
                    StartWaiting("Total Collectee Row Is:" & ilasttmp & " Current Row Is:" & iDeducteeInfo)
                    ' Columns 3, 5, 18 and 26 have no Case here. Unlike 27Q, only columns 0, 14,
                    ' 16, 17, 19, 20, 24 and 25 are reset to white before their checks. Red fills
                    ' on the other columns stay from an earlier run even once corrected.
                    For c = 0 To 26
                        Select Case c
                            Case 0
                                Tmpsheet.Cells(r, c).FillColor = Color.White
                                If DBNullToStr(Tmpsheet.Cells(r, c).DisplayText) = "" Then
                                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                                    CheckStatus = False
                                Else
                                    If Not VerifytmpSectionDeductee(r, c) Then
                                        CheckStatus = False
                                    End If
                                End If
                            Case 1
                                ' Column 1 is evaluated but no value makes it fail for 27EQ.
                                Select Case CInt(Val(UtilityFunction.DBNullToStr(Tmpsheet.Cells(r, c).DisplayText)))
                                    ' The CInt conversion still runs, so a value beyond the
                                    ' Integer range throws and ends the whole check through the
                                    ' outer Catch.
                                    Case 1, 2
                                End Select
                            Case 2
                                ' The PAN is trimmed and upper-cased back into the cell before
                                ' validation, so the saved sheet keeps the cleaned value.
                                Tmpsheet.Cells(r, c).SetValue(Trim(Tmpsheet.Cells(r, c).DisplayText.ToString()).ToUpper())
                                ' DisplayText is read again after the SetValue, so IsValidPAN sees
                                ' the trimmed, upper-cased value.
                                If Not IsValidPAN(UCase(DBNullToStr(Tmpsheet.Cells(r, c).DisplayText))) Then
                                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                                    CheckStatus = False
                                End If

                            ' Column 4 is only required here; the 1-to-75 length limit used in 26Q
                            ' and 27Q is not applied.
                            Case 4
                                If DBNullToStr(Tmpsheet.Cells(r, c).DisplayText) = "" Then
                                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                                    CheckStatus = False
                                End If
                            Case 6
                                If DBNullToStr(Tmpsheet.Cells(r, c).DisplayText) = "" Then
                                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                                    CheckStatus = False
                                End If
                            ' Because of the Else, a blank date is marked red once and IsValidDate
                            ' is not called for it.
                            Case 7
                                If DBNullToStr(Tmpsheet.Cells(r, c).DisplayText) = "" Then
                                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                                    CheckStatus = False
                                Else
                                    If IsValidDate(DBNullToStr(Tmpsheet.Cells(r, c).DisplayText)) = False Then
                                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                                        CheckStatus = False
                                    End If

                                End If
                            Case 8

                                ' Column 8 is filled only when blank. With a column 15 date it
                                ' becomes "Y" if the date is 31 March of AccYear + 1 and AccYear
                                ' is before 2010, else "N". With no date but a column 11 amount it
                                ' is red.
                                If DBNullToStr(Tmpsheet.Cells(r, 15).DisplayText) <> "" Then
                                    NewYear = Val(AccYear) + 1
                                    NewDate = "31/03/" & NewYear
                                End If
                                ' CInt rounds and throws beyond the Integer range. "2,000" gives
                                ' Val 2 and so 2, and "0.4" gives 0, which counts as no amount.
                                Dim tmpwriteenyesoption As Integer = CInt(Val(Tmpsheet.Cells(r, 11).DisplayText))
                                ' Unlike 26Q and 27Q, a value already typed in column 8 is kept
                                ' and not checked.
                                If DBNullToStr(Tmpsheet.Cells(r, c).DisplayText) = "" Then
                                    If Tmpsheet.Cells(r, 15).DisplayText <> "" Then
                                        If CDate(DBNullToStr(Tmpsheet.Cells(r, 15).DisplayText)) = CDate(NewDate) Then
                                            If AccYear < 2010 Then
                                                Tmpsheet.Cells(r, c).SetValue("Y")
                                            Else
                                                Tmpsheet.Cells(r, c).SetValue("N")

                                            End If
                                        Else
                                            Tmpsheet.Cells(r, c).SetValue("N")
                                        End If
                                    ElseIf Tmpsheet.Cells(r, 15).DisplayText = "" And tmpwriteenyesoption > 0 Then
                                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                                        CheckStatus = False
                                    End If
                                End If
                            Case 9
                                ' In this Case, AmtDep holds the column 20 reason code,
                                ' allpancondition the column 0 collection code, and CurrentVal the
                                ' upper-cased column 2 PAN.
                                Dim AmtDep, allpancondition, CurrentVal As String
                                allpancondition = DBNullToStr(Tmpsheet.Cells(r, 0).DisplayText)
                                AmtDep = UCase(DBNullToStr(Tmpsheet.Cells(r, 20).DisplayText))
                                CurrentVal = UCase(DBNullToStr(Tmpsheet.Cells(r, 2).DisplayText))
                                ' From AccYear 2017 a placeholder PAN needs a rate of at least 5
                                ' unless the collection code is "R".
                                If AccYear > 2016 Then
                                    If CurrentVal = "PANNOTAVBL" Or CurrentVal = "PANINVALID" Or CurrentVal = "PANAPPLIED" Then

                                        ' Example: placeholder PAN, collection code "P", rate 1 is
                                        ' red; with code "R", the same rate is not refused by this
                                        ' test.
                                        If allpancondition.Trim().ToUpper <> "R" Then
                                            If DBNullTodouble(Tmpsheet.Cells(r, 9).DisplayText) < 5 Then
                                                Tmpsheet.Cells(r, 9).FillColor = Color.Red
                                                CheckStatus = False
                                            End If
                                        End If
                                        If AccYear >= 2021 Then
                                            ' Unlike the 26Q helper, GetHigherTCSRate27EQ receives
                                            ' only the collection code, not the current rate.
                                            Dim HigherRate = GetHigherTCSRate27EQ(Tmpsheet.Cells(r, 0).DisplayText.Trim())
                                            If HigherRate < 5 Then
                                                HigherRate = 5
                                            End If
                                            ' Both sides of And run, so column 7 is parsed even
                                            ' when column 20 is not "I". A blank or unreadable
                                            ' date there throws, even though Case 7 only marked it
                                            ' red and went on.
                                            If CDate(DBNullToStr(Tmpsheet.Cells(r, 7).DisplayText)) >= CDate("01/07/2021") And AmtDep.ToUpper = "I" Then
                                                If Val(Tmpsheet.Cells(r, c).DisplayText.Trim()) < HigherRate Then
                                                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                                                    CheckStatus = False
                                                End If
                                            End If
                                        End If
                                    End If
                                    ' From AccYear 2021 every collectee with reason "I" and a
                                    ' column 7 date from 1 July 2021 needs at least the higher
                                    ' rate, raised to 5 if lower. A returned 2 becomes 5, so 4 is
                                    ' red.
                                    If AccYear >= 2021 Then
                                        Dim HigherRate = GetHigherTCSRate27EQ(Tmpsheet.Cells(r, 0).DisplayText.Trim())
                                        If HigherRate < 5 Then
                                            HigherRate = 5
                                        End If
                                        If CDate(DBNullToStr(Tmpsheet.Cells(r, 7).DisplayText)) >= CDate("01/07/2021") And AmtDep.ToUpper = "I" Then
                                            If Val(Tmpsheet.Cells(r, c).DisplayText.Trim()) < HigherRate Then
                                                Tmpsheet.Cells(r, c).FillColor = Color.Red
                                                CheckStatus = False
                                            End If
                                        End If

                                    End If

                                End If


                            ' No later Case of this branch reads column 10, so the cleared cell
                            ' affects nothing else in the check.
                            Case 10
                                ' Column 10 is emptied on every run.
                                Tmpsheet.Cells(r, c).SetValue("")
                            Case 11
                                If InStr(Tmpsheet.Cells(r, c).DisplayText.ToString(), ".") > 0 Then
                                    If (Len(Tmpsheet.Cells(r, c).DisplayText.ToString()) - 2) > (InStr(Tmpsheet.Cells(r, c).DisplayText.ToString(), ".")) Then
                                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                                        CheckStatus = False
                                    End If


                                End If
                            Case 12
                                If InStr(Tmpsheet.Cells(r, c).DisplayText.ToString(), ".") > 0 Then
                                    If (Len(Tmpsheet.Cells(r, c).DisplayText.ToString()) - 2) > (InStr(Tmpsheet.Cells(r, c).DisplayText.ToString(), ".")) Then
                                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                                        CheckStatus = False
                                    End If


                                End If
                            ' Column 13 is one of the three amounts summed into column 14 by the
                            ' next Case, and it must itself carry at most two decimals.
                            Case 13
                                If InStr(Tmpsheet.Cells(r, c).DisplayText.ToString(), ".") > 0 Then
                                    If (Len(Tmpsheet.Cells(r, c).DisplayText.ToString()) - 2) > (InStr(Tmpsheet.Cells(r, c).DisplayText.ToString(), ".")) Then
                                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                                        CheckStatus = False
                                    End If


                                End If
                            Case 14
                                Tmpsheet.Cells(r, c).FillColor = Color.White
                                ' Column 14 is overwritten with the sum of columns 11 to 13. 100 +
                                ' 10.5 + 0 gives 110.5, which must still have at most two
                                ' decimals.
                                Tmpsheet.Cells(r, c).SetValue(DBNullTodecimal(Tmpsheet.Cells(r, 11).DisplayText) + DBNullTodecimal(Tmpsheet.Cells(r, 12).DisplayText) + DBNullTodecimal(Tmpsheet.Cells(r, 13).DisplayText))
                                If InStr(Tmpsheet.Cells(r, c).DisplayText.ToString(), ".") > 0 Then
                                    If (Len(Tmpsheet.Cells(r, c).DisplayText.ToString()) - 2) > (InStr(Tmpsheet.Cells(r, c).DisplayText.ToString(), ".")) Then
                                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                                        CheckStatus = False
                                    End If

                                End If
                            Case 15
                                ' The column 15 date is required once column 11 holds an amount. A
                                ' zero date is cleared, and so is any date on a row whose column 9
                                ' rate is 0.
                                If Val(Tmpsheet.Cells(r, 11).DisplayText.ToString()) > 0 And (Val(Tmpsheet.Cells(r, c).DisplayText.ToString()) = 0) Then
                                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                                    CheckStatus = False
                                ElseIf (Val(Tmpsheet.Cells(r, c).DisplayText.ToString()) = 0) Then
                                    Tmpsheet.Cells(r, c).SetValue("")
                                ElseIf (Val(Tmpsheet.Cells(r, 9).DisplayText.ToString()) = 0) Then
                                    Tmpsheet.Cells(r, c).SetValue("")
                                End If
                            Case 16
                                ' The reset happens before CheckAmount and
                                ' checkDepositAmtValidation run, so it cannot undo any fill they
                                ' make. Their results are not read; only the decimal test below
                                ' clears CheckStatus.
                                Tmpsheet.Cells(r, c).FillColor = Color.White
                                CheckAmount(r, c)
                                checkDepositAmtValidation(r, c)
                                If InStr(Tmpsheet.Cells(r, c).DisplayText.ToString(), ".") > 0 Then
                                    If (Len(Tmpsheet.Cells(r, c).DisplayText.ToString()) - 2) > (InStr(Tmpsheet.Cells(r, c).DisplayText.ToString(), ".")) Then
                                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                                        CheckStatus = False
                                    End If


                                End If
                            Case 17
                                ' Column 17 is only reset to white; no rule applies to it.
                                Tmpsheet.Cells(r, c).FillColor = Color.White


                            Case 19
                                Tmpsheet.Cells(r, c).FillColor = Color.White
                                ' Column 19 must be filled once the column 16 deposit is above
                                ' zero.
                                If Val(Tmpsheet.Cells(r, 16).DisplayText.ToString()) > 0 And (Tmpsheet.Cells(r, c).DisplayText.ToString() = "") Then
                                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                                    CheckStatus = False
                                End If
                            Case 20
                                Dim Reason As String
                                Dim HighLowStatus As String
                                ' The white reset comes first, so every fill this Case or
                                ' checkForNonDeduction leaves on column 20 comes from this pass.
                                Tmpsheet.Cells(r, c).FillColor = Color.White
                                Reason = DBNullToStr(Tmpsheet.Cells(r, 0).DisplayText)
                                ' In this branch HighLowStatus holds the column 2 PAN, not a rate.
                                HighLowStatus = DBNullToStr(Tmpsheet.Cells(r, 2).DisplayText)
                                ' checkForNonDeduction runs after the white reset, and its result
                                ' is not read here. The reason tests below may still repaint
                                ' column 20.
                                checkForNonDeduction(r, c)
                                ' NDR is an Integer, so the column 11 amount is rounded on
                                ' assignment. 0.4 becomes 0 and counts as no amount in the NDR > 0
                                ' tests below.
                                Dim NDR As Integer = Val(Tmpsheet.Cells(r, 11).DisplayText)
                                ' Column 44 lies beyond the loop's last column but is read here;
                                ' its upper-cased text is compared with "NO" below.
                                Dim ConcessionReason As String = UCase(DBNullToStr(Tmpsheet.Cells(r, 44).DisplayText))
                                Dim iValue As Integer = 0
                                ' Assigning a Double to an Integer rounds half to even, so
                                ' "2500.5" becomes 2500. A value beyond the Integer range throws
                                ' and ends the check. The "R" test below reads column 6 with Val
                                ' again instead of using iValue.
                                iValue = Val(Tmpsheet.Cells(r, 6).DisplayText.ToString())
                                CurrentVal = UCase(DBNullToStr(Tmpsheet.Cells(r, c).DisplayText))
                                ' A "C" with a valid PAN takes this branch but meets no test here,
                                ' so it passes without reaching the code lists below.
                                If CurrentVal = "C" Then
                                    If HighLowStatus = "PANNOTAVBL" Or HighLowStatus = "PANINVALID" Or HighLowStatus = "PANAPPLIED" Then
                                        If AccYear > 2016 Then
                                            If CurrentVal = "C" Then
                                                Tmpsheet.Cells(r, c).FillColor = Color.White
                                            Else
                                                If CurrentVal = "" Then
                                                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                                                    CheckStatus = False
                                                Else
                                                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                                                    CheckStatus = False
                                                End If
                                            End If
                                        End If

                                        ' Minimum rates under a placeholder PAN: "P" at least 5,
                                        ' "Q" or "O" at least 10, any other code except "R" at
                                        ' least 5. "R" has a ceiling instead: at most 1 before 1
                                        ' April 2021, at most 0.1 from then.
                                        If Reason.Trim.ToUpper = "P" Then

                                            ' Example: placeholder PAN, code "P", rate 4 is red; 5
                                            ' passes.
                                            If DBNullTodouble(Tmpsheet.Cells(r, 9).DisplayText) < 5 Then
                                                Tmpsheet.Cells(r, 9).FillColor = Color.Red
                                                CheckStatus = False
                                            End If

                                        ElseIf Reason.Trim.ToUpper = "Q" Or Reason.Trim.ToUpper = "O" Then
                                            ' Example: placeholder PAN, code "Q", rate 7.5 is red;
                                            ' 10 passes.
                                            If DBNullTodouble(Tmpsheet.Cells(r, 9).DisplayText) < 10 Then
                                                Tmpsheet.Cells(r, 9).FillColor = Color.Red
                                                CheckStatus = False
                                            End If
                                        End If
                                        If Reason.Trim.ToUpper = "R" Then
                                            ' Example: placeholder PAN, code "R", date 15/05/2021
                                            ' and rate 0.5 is red. The same rate with date
                                            ' 15/03/2021 passes, as only rates above 1 are refused
                                            ' before the cut-off.
                                            If CDate(Trim(Tmpsheet.Cells(r, 7).DisplayText.ToString())) < CDate("01/04/2021") Then
                                                If DBNullTodouble(Tmpsheet.Cells(r, 9).DisplayText) > 1 Then
                                                    Tmpsheet.Cells(r, 9).FillColor = Color.Red
                                                    CheckStatus = False
                                                End If
                                            Else
                                                If DBNullTodouble(Tmpsheet.Cells(r, 9).DisplayText) > 0.1 Then
                                                    Tmpsheet.Cells(r, 9).FillColor = Color.Red
                                                    CheckStatus = False
                                                End If
                                            End If
                                        End If
                                        ' AndAlso short-circuits, so the rate is not read for the
                                        ' four listed codes. Example: code "S" with rate 1 is red.
                                        If Not (Reason.Trim.ToUpper = "P" Or Reason.Trim.ToUpper = "Q" Or Reason.Trim.ToUpper = "O" Or Reason.Trim.ToUpper = "R") AndAlso DBNullTodouble(Tmpsheet.Cells(r, 9).DisplayText) < 5 Then
                                            Tmpsheet.Cells(r, 9).FillColor = Color.Red
                                            CheckStatus = False
                                        End If
                                    End If
                                ElseIf CurrentVal <> "" Then
                                    ' These two branches colour the cell and add an entry through
                                    ' AddErrorInList, but leave CheckStatus alone. On their own
                                    ' they do not make the function return False or trigger the
                                    ' save.
                                    If ConcessionReason.ToUpper = "NO" And CurrentVal = "I" Then
                                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                                        AddErrorInList("Collectee Details", r + 1, Tmpsheet.Cells(r, c).DisplayText.ToString(), "Invalid Reason for Lower / Higher Deduction", Tmpsheet.Cells(r, c).GetReferenceA1().ToString(), "0")

                                    ElseIf CurrentVal <> "A" And CurrentVal <> "I" And Reason.Trim.ToUpper <> "R" And NDR > 0 Then
                                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                                        AddErrorInList("Collectee Details", r + 1, Tmpsheet.Cells(r, c).DisplayText.ToString(), "Invalid Reason for Lower / Higher Deduction", Tmpsheet.Cells(r, c).GetReferenceA1().ToString(), "0")
                                    End If
                                    ' Allowed reason codes per collection code: "O", "P" and "Q"
                                    ' accept C, D, E, F or I; other codes except "R" accept A, B,
                                    ' F, G, H or I.
                                    If Reason.Trim.ToUpper = "O" Then
                                        If Not (CurrentVal = "D" Or CurrentVal = "E" Or CurrentVal = "F" Or CurrentVal = "C" Or CurrentVal = "I") Then
                                            Tmpsheet.Cells(r, c).FillColor = Color.Red
                                            CheckStatus = False
                                        End If
                                    ElseIf Reason.Trim.ToUpper = "P" Or Reason.Trim.ToUpper = "Q" Then
                                        If Not (CurrentVal = "C" Or CurrentVal = "D" Or CurrentVal = "E" Or CurrentVal = "F" Or CurrentVal = "I") Then
                                            Tmpsheet.Cells(r, c).FillColor = Color.Red
                                            CheckStatus = False
                                        End If
                                    ElseIf Reason.Trim.ToUpper = "R" Then
                                        ' For "R" the reason is checked only when the column 6
                                        ' amount exceeds 5000000 and there is no column 11 amount;
                                        ' it must then be G or H.
                                        If (Val(Tmpsheet.Cells(r, 6).DisplayText) > 5000000) And NDR = 0 Then
                                            If Not (CurrentVal = "G" Or CurrentVal = "H") Then
                                                Tmpsheet.Cells(r, c).FillColor = Color.Red
                                                CheckStatus = False

                                            End If
                                        End If
                                    Else
                                        If Not (CurrentVal = "A" Or CurrentVal = "B" Or CurrentVal = "F" Or CurrentVal = "G" Or CurrentVal = "H" Or CurrentVal = "I") Then
                                            Tmpsheet.Cells(r, c).FillColor = Color.Red
                                            CheckStatus = False
                                        End If
                                    End If
                                ElseIf CurrentVal = "" And iValue > 0 And NDR > 0 Then
                                    If HighLowStatus = "PANNOTAVBL" Or HighLowStatus = "PANINVALID" Or HighLowStatus = "PANAPPLIED" Then
                                        ' Like the branches above, this records the error in the
                                        ' list without clearing CheckStatus.
                                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                                        AddErrorInList("Collectee Details", r + 1, Tmpsheet.Cells(r, c).DisplayText.ToString(), "Invalid Reason for Lower / Higher Deduction", Tmpsheet.Cells(r, c).GetReferenceA1().ToString(), "0")
                                    End If
                                End If
                                ' As for 26Q, the rate table depends on the column 15 date band.
                                ' The 14 May 2020 to 31 March 2021 band uses CheckNewTDSRate27EQ
                                ' and every other date the Before14May20 table. Red applies only
                                ' when column 20 is blank.
                                If Tmpsheet.Cells(r, 15).DisplayText.ToString() <> "" Then
                                    ' Case 15 cleared column 15 when it held zero or when the rate
                                    ' was zero, so this CDate only sees other text. Text that
                                    ' CDate cannot read throws here.
                                    If (CDate(UtilityFunction.DBNullToStr(Tmpsheet.Cells(r, 15).DisplayText)) >= (CDate("14/05/2020"))) And (CDate(UtilityFunction.DBNullToStr(Tmpsheet.Cells(r, 15).DisplayText)) < (CDate("01/04/2021"))) Then
                                        If Val(Tmpsheet.Cells(r, 6).DisplayText) > 0 Then
                                            ' The helper receives the collection code and the rate
                                            ' text. A False result marks column 20 red only when
                                            ' no reason is given.
                                            If Not CheckNewTDSRate27EQ(Tmpsheet.Cells(r, 0).DisplayText.ToString(), Tmpsheet.Cells(r, 9).DisplayText.ToString()) Then
                                                If CurrentVal = "" Then
                                                    Tmpsheet.Cells(r, c).FillColor = Color.Red
                                                    CheckStatus = False
                                                End If
                                            End If
                                        End If
                                    ElseIf Val(Tmpsheet.Cells(r, 6).DisplayText) > 0 Then
                                        If Not CheckNewTDSRate27EQBefore14May20(Tmpsheet.Cells(r, 0).DisplayText.ToString(), Tmpsheet.Cells(r, 9).DisplayText.ToString()) Then
                                            If CurrentVal = "" Then
                                                Tmpsheet.Cells(r, c).FillColor = Color.Red
                                                CheckStatus = False
                                            End If
                                        End If
                                    End If
                                End If

                            Case 21

                                ' From a column 7 date of 1 October 2020, reason F or G needs
                                ' column 21 to read YES or NO, in any case.
                                If CDate(DBNullToStr(Tmpsheet.Cells(r, 7).DisplayText)) >= CDate("01/10/2020") Then

                                    ' HigherRatePerc holds the column 20 reason code, upper-cased.
                                    Dim HigherRatePerc = UCase(DBNullToStr(Tmpsheet.Cells(r, 20).DisplayText))
                                    If HigherRatePerc = "F" Or HigherRatePerc = "G" Then
                                        ' The text is trimmed and upper-cased first, so " yes "
                                        ' passes; "Y" is red.
                                        If Tmpsheet.Cells(r, c).DisplayText.Trim().ToUpper <> "YES" And Tmpsheet.Cells(r, c).DisplayText.Trim().ToUpper <> "NO" Then
                                            Tmpsheet.Cells(r, c).FillColor = Color.Red
                                            CheckStatus = False
                                        End If

                                    End If
                                End If

                            Case 22
                                ' With column 35 filled, column 21 must be numeric, and the red
                                ' mark lands on column 22 rather than column 21.
                                If Tmpsheet.Cells(r, 35).DisplayText <> "" Then
                                    If Not IsNumeric(Tmpsheet.Cells(r, 21).DisplayText) Then
                                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                                        CheckStatus = False
                                    End If
                                End If

                                If CDate(DBNullToStr(Tmpsheet.Cells(r, 7).DisplayText)) >= CDate("01/10/2020") Then
                                    ' Column 34 decides column 22: YES needs a value of at most 5
                                    ' characters, NO needs it empty.
                                    If Tmpsheet.Cells(r, 34).DisplayText.Trim().ToUpper = "YES" And (Tmpsheet.Cells(r, c).DisplayText) = "" Then

                                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                                        CheckStatus = False
                                    ElseIf Tmpsheet.Cells(r, 34).DisplayText.Trim().ToUpper = "YES" And Tmpsheet.Cells(r, c).DisplayText.Trim().Length > 5 Then
                                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                                        CheckStatus = False
                                    End If
                                    ' Any text left after trimming is red when column 34 says NO.
                                    If Tmpsheet.Cells(r, 34).DisplayText.Trim().ToUpper = "NO" And Tmpsheet.Cells(r, c).DisplayText.Trim().Length > 0 Then
                                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                                        CheckStatus = False
                                    End If


                                End If


                            Case 23

                                ' From 1 October 2020, column 21 YES needs column 23 filled and NO
                                ' needs it empty.
                                If CDate(DBNullToStr(Tmpsheet.Cells(r, 7).DisplayText)) >= CDate("01/10/2020") Then
                                    ' The emptiness tests here compare the untrimmed text, so a
                                    ' cell holding only a space counts as filled in both
                                    ' directions.
                                    If Tmpsheet.Cells(r, 21).DisplayText.Trim().ToUpper = "YES" And (Tmpsheet.Cells(r, c).DisplayText) = "" Then
                                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                                        CheckStatus = False
                                    End If
                                    If Tmpsheet.Cells(r, 21).DisplayText.Trim().ToUpper = "NO" And (Tmpsheet.Cells(r, c).DisplayText) <> "" Then
                                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                                        CheckStatus = False
                                    End If
                                End If

                            Case 24
                                Tmpsheet.Cells(r, c).FillColor = Color.White
                                ' From AccYear 2013, reason "A" needs column 24 and reason "B"
                                ' clears it.
                                If AccYear > 2012 Then
                                    If UCase(DBNullToStr(Tmpsheet.Cells(r, 20).DisplayText)) = "A" Then
                                        If DBNullToStr(Tmpsheet.Cells(r, c).DisplayText) = "" Then
                                            Tmpsheet.Cells(r, c).FillColor = Color.Red
                                            CheckStatus = False
                                        End If
                                    ElseIf UCase(DBNullToStr(Tmpsheet.Cells(r, 20).DisplayText)) = "B" Then

                                        ' Reason "B" empties column 24 instead of marking it, so a
                                        ' value there is lost on every run.
                                        Tmpsheet.Cells(r, c).SetValue("")
                                    End If
                                End If
                            Case 25
                                Tmpsheet.Cells(r, c).FillColor = Color.White

                                Dim Reason As String
                                Reason = DBNullToStr(Tmpsheet.Cells(r, 2).DisplayText)
                                CurrentVal = UCase(DBNullToStr(Tmpsheet.Cells(r, c).DisplayText))
                                ' From AccYear 2017 a placeholder PAN in column 2 needs column 25
                                ' filled.
                                If (AccYear >= 2017) And (UCase(Reason) = "PANNOTAVBL" Or UCase(Reason) = "PANINVALID" Or UCase(Reason) = "PANAPPLIED") Then
                                    ' Only a blank fails. Because of the white reset above, any
                                    ' non-blank value, not just YES or NO, ends white and passes.
                                    If CurrentVal = "" Then
                                        Tmpsheet.Cells(r, c).FillColor = Color.Red
                                        CheckStatus = False
                                    ElseIf UCase(CurrentVal) = "YES" Or UCase(CurrentVal) = "NO" Then
                                        Tmpsheet.Cells(r, c).FillColor = Color.White
                                    End If
                                End If
                        End Select
                    Next
                    iDeducteeInfo = iDeducteeInfo + 1
                Next
                ' This single EndUpdate matches the single BeginUpdate taken at the start of this
                ' branch.
                tmpworkbook.EndUpdate()
            End If
            ' FinishWaiting is called on every path that reaches here, including an unmatched
            ' FormName, and before any save.
            FinishWaiting()
            If CheckStatus = False Then
                Try
                    ' Any exception from this extra EndUpdate is swallowed by the empty Catch, so
                    ' both saves still run.
                    tmpworkbook.EndUpdate()
                Catch ex As Exception

                End Try
                ' Saving only on failure writes the red marks to disk so the user sees them on
                ' reopening. The first control's document goes to FileName and the checked one to
                ' fPath, both as macro-enabled .xlsm. On success the in-place rewrites are not
                ' saved here.
                SpreadsheetControl1.Document.SaveDocument(FileName, DevExpress.Spreadsheet.DocumentFormat.Xlsm)
                ' If either save throws, the outer Catch returns False, so the caller gets the
                ' same value as for a failed check.
                SpreadsheetControl2.Document.SaveDocument(fPath, DevExpress.Spreadsheet.DocumentFormat.Xlsm)
            End If
            ' True means no check cleared the flag. Any rewrites made during a passing run stay
            ' only in the in-memory documents.
            Return CheckStatus
        Catch ex As Exception
            ' Any exception ends the whole check here, for example CDate on a date cell holding
            ' text that is not a date. The update lock (opened twice in the 27Q branch) is
            ' released, the caller receives False and shows its own message; nothing is saved.
            FinishWaiting()
            Try
                tmpworkbook.EndUpdate()
                tmpworkbook.EndUpdate()
            Catch
            End Try
            ' False is returned both for a failed check and for an exception, so the caller cannot
            ' tell them apart from the value alone.
            Return False
        End Try
    End Function

End Class
