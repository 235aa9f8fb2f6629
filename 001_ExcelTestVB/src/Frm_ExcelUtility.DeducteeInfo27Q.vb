' Turns the rows of the shared worksheet into delimited deductee-detail ("DD") lines, one challan
' per call. setDeducteeInfo27Q starts at row index 2. It keeps rows with a positive column 8 whose
' column 18 equals the requested challan sequence number, and builds each line from the
' class-level fields DD1–DD42. AccYear decides which columns are filled and which are left blank.
' The method also updates the class-level counters iLineCount, dlDeducteeNo, dlDeducteeCount and
' isChallanWithNil, which setDeducteeInfo27QNew and later calls read. FormatAmount27Q does all the
' amount formatting.
Option Explicit On
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraSpreadsheet.Model
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.XtraEditors
Imports DevExpress.XtraSpreadsheet
Imports System
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

#Region "Noida Function"

#Region "27Q Function"

    ''' <summary>
    ''' Returns every matching line, each ending in a new line. If any step throws, it shows the
    ''' message and returns Nothing, so none of this challan's lines reach the caller. bAbondon is
    ''' ByRef and tells the caller about rows that have no challan number.
    ''' </summary>
    Private Function setDeducteeInfo27Q(ByVal iChallanSeqNo As Integer, ByVal BH3 As String, ByVal LineCount As Integer, Optional CD4 As String = "", Optional ByRef bAbondon As Boolean = False, Optional ByVal isNilChallan As Boolean = False) As String
        Try
            ' DocNo is used only in the progress message. For example, "7^" becomes 7.
            Dim DocNo As Integer = Val(Replace(CD4, "^", ""))
            Dim Pan As Object
            Dim OL3 As String = ""
            Dim ind, OL4 As String
            Dim WholeString As New System.Text.StringBuilder
            Dim bNilFound As Boolean = False

            Dim dlCount As Double = 1
            iNilChallan = 0

            Dim fs As Scripting.FileSystemObject
            ' Line numbers continue from the caller's count. With LineCount 15, the first line is
            ' numbered 16, and iLineCount ends at the next free number.
            iLineCount = LineCount + 1
            fs = New Scripting.FileSystemObject

            For r = 2 To sheet.GetDataRange.BottomRowIndex
                ' When isNilChallan is True this test is always false, because bNilFound starts
                ' False and is set only inside it. The pass ends at the first row whose column 8
                ' is zero or below; Val gives 0 for empty or non-numeric text.
                If Val(sheet.Cells(r, 8).DisplayText) <= 0 And (Not isNilChallan = True Or bNilFound = True) Then
                    ' A row blank in both columns 0 and 4 is treated as the end of the data. Any
                    ' other such row marks the challan as containing a nil row.
                    If sheet.Cells(r, 0).DisplayText.Trim = "" And sheet.Cells(r, 4).DisplayText.Trim = "" Then
                        Exit For
                    End If
                    ' This method only ever sets the flag to True and never clears it.
                    isChallanWithNil = True
                    bNilFound = True
                    Exit For
                End If
            Next
            For r = 2 To sheet.GetDataRange.BottomRowIndex
                ' This check runs for every row, whatever challan is being built, and before the
                ' end-of-data test. So any row with a positive column 8 and a zero or blank column
                ' 18 raises bAbondon.
                If Val(sheet.Cells(r, 18).DisplayText) = 0 And Val(sheet.Cells(r, 8).DisplayText) > 0 Then
                    bAbondon = True
                End If

                If sheet.Cells(r, 0).DisplayText.Trim = "" And sheet.Cells(r, 4).DisplayText.Trim = "" Then
                    Exit For
                End If

                ' Val reads only leading numeric text, so "1,500" gives 1 and "" gives 0.
                If Val(sheet.Cells(r, 8).DisplayText) > 0 Then
                    If Trim(sheet.Cells(r, 0).DisplayText) = "" Then
                        Exit For
                    End If

                    If Val(sheet.Cells(r, 18).DisplayText) = iChallanSeqNo Then

                        StartWaiting("Challan NO:" & DocNo & " , Line No :" & iLineCount)
                        ' DD1 is the running line number across the file. DD5 (dlCount) is the
                        ' serial number within this challan, starting at 1.
                        DD1 = iLineCount & AddDelimiter()
                        DD2 = "DD" & AddDelimiter()
                        DD3 = BH3 & AddDelimiter()
                        ' CD4 is inserted exactly as passed, with no AddDelimiter after it.
                        DD4 = CD4
                        DD5 = dlCount & AddDelimiter()
                        DD6 = "O" & AddDelimiter()
                        DD7 = "" & AddDelimiter()
                        DD8 = Trim(sheet.Cells(r, 1).DisplayText) & AddDelimiter()
                        DD9 = "" & AddDelimiter()
                        DD10 = Trim(sheet.Cells(r, 2).DisplayText) & AddDelimiter()
                        DD11 = "" & AddDelimiter()
                        DD12 = AddZero(Trim(sheet.Cells(r, 3).DisplayText), 10) & AddDelimiter()

                        OL4 = xplace(xplace(xplace(Trim(sheet.Cells(r, 4).DisplayText), vbTab, ""), vbLf, ""), vbCr, "")
                        ' The name is split on single spaces and rebuilt. The result is trimmed
                        ' and cleaned of tabs and line breaks again for DD13.
                        Dim Str = Split(OL4, " ", -1, CompareMethod.Text)
                        Pan = ""
                        ' Pan repeats column 2 (also DD10) so it can be compared in the 2016 test.
                        Pan = DBNullToStr(sheet.Cells(r, 2).DisplayText)

                        ind = ""
                        Dim i As Double
                        For i = 0 To UBound(Str)
                            ind = ind & Space(1) & Str(i)
                        Next

                        ind = Trim(ind)
                        DD13 = xplace(xplace(xplace(Trim(ind), vbTab, ""), vbLf, ""), vbCr, "") & AddDelimiter()
                        ' Amounts use two decimals without grouping.
                        DD14 = FormatAmount27Q(Trim(sheet.Cells(r, 10).DisplayText), 2) & AddDelimiter()
                        DD15 = FormatAmount27Q(Trim(sheet.Cells(r, 11).DisplayText), 2) & AddDelimiter()
                        DD16 = FormatAmount27Q(Trim(sheet.Cells(r, 12).DisplayText), 2) & AddDelimiter()
                        DD17 = FormatAmount27Q(Trim(sheet.Cells(r, 13).DisplayText), 2) & AddDelimiter()
                        DD18 = "" & AddDelimiter()
                        DD19 = FormatAmount27Q(Trim(sheet.Cells(r, 15).DisplayText), 2) & AddDelimiter()
                        DD20 = "" & AddDelimiter()
                        DD21 = "" & AddDelimiter()
                        DD22 = FormatAmount27Q(Trim(sheet.Cells(r, 5).DisplayText), 2) & AddDelimiter()
                        ' CDate must parse the display text, or the exception ends the whole call.
                        ' A date read as 5 April 2016 becomes "05042016".
                        DD23 = xplace(xplace(xplace(CDate(sheet.Cells(r, 6).DisplayText).ToString("ddMMyyyy"), "/", ""), "\", ""), "-", "") & AddDelimiter()
                        DD24 = xplace(xplace(xplace(CDate(sheet.Cells(r, 14).DisplayText).ToString("ddMMyyyy"), "/", ""), "\", ""), "-", "") & AddDelimiter()
                        DD25 = "" & AddDelimiter()
                        ' Column 8 uses four decimals, so "10" becomes "10.0000".
                        DD26 = FormatAmount27Q(Trim(sheet.Cells(r, 8).DisplayText), 4) & AddDelimiter()
                        DD27 = DBNullToStr(sheet.Cells(r, 9).DisplayText) & AddDelimiter()
                        ' From 2013 on, DD28 is left blank and DD33–DD38 are filled instead.
                        ' Before that, the reverse applies.
                        If AccYear > 2012 Then
                            DD28 = "" & AddDelimiter()
                        Else
                            DD28 = Trim(sheet.Cells(r, 7).DisplayText) & AddDelimiter()
                        End If
                        DD29 = "" & AddDelimiter()
                        DD30 = Trim(sheet.Cells(r, 19).DisplayText) & AddDelimiter()
                        DD31 = "" & AddDelimiter()
                        DD32 = "" & AddDelimiter()
                        DD33 = ""
                        If AccYear < 2013 Then
                            DD33 = "" & AddDelimiter()
                            DD34 = "" & AddDelimiter()
                            DD35 = "" & AddDelimiter()
                            DD36 = "" & AddDelimiter()
                            DD37 = "" & AddDelimiter()
                            DD38 = "" & AddDelimiter()
                        Else
                            ' Column 0 is never blank here, because the loop exits on a blank
                            ' column 0 before reaching this point.
                            DD33 = Trim(getSectionCode27(sheet.Cells(r, 0).DisplayText)) & AddDelimiter()
                            DD34 = Trim(sheet.Cells(r, 20).DisplayText) & AddDelimiter()
                            DD35 = Trim(sheet.Cells(r, 21).DisplayText) & AddDelimiter()
                            DD36 = getRemittanceCode(Trim(sheet.Cells(r, 22).DisplayText)) & AddDelimiter()
                            DD37 = Trim(sheet.Cells(r, 23).DisplayText) & AddDelimiter()
                            DD38 = getCountryCode(Trim(sheet.Cells(r, 24).DisplayText)) & AddDelimiter()
                        End If

                        If AccYear >= 2016 Then
                            Dim str1 As String = ""
                            str1 = ""
                            ' Columns 25–31 are joined in upper case. Trimming after each append
                            ' stops blank parts from adding spaces, so "a", "", "b" gives "A B".
                            str1 = Trim(UCase(DBNullToStr(sheet.Cells(r, 25).DisplayText))) & ""
                            str1 = Trim(str1)
                            str1 = str1 & " " & Trim(UCase(DBNullToStr(sheet.Cells(r, 26).DisplayText)))
                            str1 = Trim(str1)
                            str1 = str1 & " " & Trim(UCase(DBNullToStr(sheet.Cells(r, 27).DisplayText)))
                            str1 = Trim(str1)
                            str1 = str1 & " " & Trim(UCase(DBNullToStr(sheet.Cells(r, 28).DisplayText)))
                            str1 = Trim(str1)
                            str1 = str1 & " " & Trim(UCase(DBNullToStr(sheet.Cells(r, 29).DisplayText)))
                            str1 = Trim(str1)
                            str1 = str1 & " " & Trim(UCase(DBNullToStr(sheet.Cells(r, 30).DisplayText)))
                            str1 = Trim(str1)
                            str1 = str1 & " " & Trim(UCase(DBNullToStr(sheet.Cells(r, 31).DisplayText)))
                            str1 = Trim(str1)

                            ' The extra fields are filled only when column 8 is below 20 and the
                            ' PAN column holds one of these three literal values. Otherwise the
                            ' four fields stay empty.
                            If AccYear >= 2016 And Val(sheet.Cells(r, 8).DisplayText) < 20 And (Trim(Pan) = "PANNOTAVBL" Or Trim(Pan) = "PANINVALID" Or Trim(Pan) = "PANAPPLIED") Then
                                DD39 = Trim(DBNullToStr(sheet.Cells(r, 34).DisplayText)) & AddDelimiter()
                                DD40 = Trim(UCase(DBNullToStr(sheet.Cells(r, 35).DisplayText))) & AddDelimiter()
                                DD41 = str1 & AddDelimiter()
                                DD42 = Trim(UCase(DBNullToStr(sheet.Cells(r, 36).DisplayText))) & AddDelimiter()
                            Else
                                DD39 = "" & AddDelimiter()
                                DD40 = "" & AddDelimiter()
                                DD41 = "" & AddDelimiter()
                                DD42 = "" & AddDelimiter()

                            End If
                        End If

                        ' Tabs and line breaks are stripped once more from the assembled text, so
                        ' each deductee takes exactly one output line.
                        WholeString.Append(xplace(xplace(xplace(DD1 & DD2 & DD3 & DD4 & DD5 & DD6 & DD7 & DD8 & DD9 & DD10 & DD11 & DD12 & DD13 & DD14 & DD15 & DD16 & DD17 & DD18 & DD19 & DD20 & DD21 & DD22 & DD23 & DD24 & DD25 & DD26 & DD27 & DD28 & DD29 & DD30 & DD31 & DD32 & DD33 & DD34 & DD35 & DD36 & DD37 & DD38 & DD39 & DD40 & DD41 & DD42, vbTab, ""), vbLf, ""), vbCr, "") _
                               & System.Environment.NewLine)
                        ' dlDeducteeNo counts lines written only for the challan numbered
                        ' dlTotalNoChallan - 2.
                        If AccYear > 2012 And iChallanSeqNo = dlTotalNoChallan - 2 Then
                            dlDeducteeNo = dlDeducteeNo + 1
                        End If
                        iLineCount = iLineCount + 1
                        dlCount = dlCount + 1

                        ' After the increment this is the next serial number, not the number of
                        ' lines written. Three lines written gives 4.
                        dlDeducteeCount = dlCount
                    End If
                End If
            Next

            ' For a challan with a nil row, the lines from setDeducteeInfo27QNew are added after
            ' the regular ones. It receives the current line number and the next serial number.
            If isChallanWithNil = True And AccYear > 2012 And iChallanSeqNo = dlTotalNoChallan - 2 Then
                ' If no line was written for that challan, dlDeducteeCount may still hold an
                ' earlier challan's value, so it is reset to 1.
                If dlDeducteeNo = 0 Then
                    dlDeducteeCount = 1
                End If
                WholeString.Append(setDeducteeInfo27QNew(dlDeducteeCount, 11111, BH3, CD4, iLineCount, bAbondon, isNilChallan))
            End If

            setDeducteeInfo27Q = WholeString.ToString

        Catch ex As Exception
            ' The function result is never assigned on this path, so it returns Nothing.
            MsgBox(ex.Message.ToString)
        End Try
    End Function

    ''' <summary>
    ''' An empty string is formatted as zero, so "" with 2 digits gives "0.00". Non-numeric text
    ''' throws, and the caller's Catch handles it.
    ''' </summary>
    Private Function FormatAmount27Q(ByVal sText As String, ByVal iDigits As Integer) As String
        If sText = "" Then sText = "0"
        Return FormatNumber(sText, iDigits, GroupDigits:=TriState.False)
    End Function
#End Region

#End Region


End Class
