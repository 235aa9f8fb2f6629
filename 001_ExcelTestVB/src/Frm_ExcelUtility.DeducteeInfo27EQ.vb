' Turns worksheet rows into delimited deductee text lines for one challan and returns them as one
' block, one line per matching row. Rows with a positive amount in column 9 whose column 19 equals
' the requested challan sequence number become lines assembled in the form's shared DD1 to DD42
' fields. Rows with a zero or blank amount are stored as records in the shared aNilChallan array
' instead. The function moves shared counters and flags that the caller and setDeducteeInfo27EQNew
' read, and it never resets isChallanWithNil or dlDeducteeNo, so each call depends on what earlier
' calls left there. For the challan numbered TotalNochallan(), it appends the
' setDeducteeInfo27EQNew output after its own lines.
Imports System.Text

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form


#Region "Set DeducteeInfo 27EQ"
    ''' <summary>
    ''' LineCount is the line number the new lines continue from, and bAbondon is passed ByRef, so a
    ''' flag set here reaches the caller. If any step throws, the Catch shows the message and the
    ''' function result is never assigned, so the caller receives Nothing.
    ''' </summary>
    Private Function setDeducteeInfo27EQ(iChallanSeqNo As Integer, BH3 As String, LineCount As Integer, Optional CD4 As String = "", Optional ByRef bAbondon As Boolean = False, Optional isNilChallan As Boolean = False) As String
        ' f1 starts False and is set only inside the nil branch. When isNilChallan is True, that
        ' branch is therefore never entered, and nil rows are not collected on that call.
        Dim f1 As Boolean
        Try
            Dim fs As Scripting.FileSystemObject
            Dim iChallanNo As Integer
            ' Caret characters are removed and Val reads the leading number, so a CD4 of "12^"
            ' gives 12. The value is used only in the progress text.
            iChallanNo = CType(Val(Replace(CD4, "^", "")), Integer)
            Dim aql As Object
            Dim xrow As Integer
            Dim temp1 As String
            Dim sb As New StringBuilder

            Dim tempDld As Double
            Dim tlng As Double
            tempDld = 1
            ' aNilChallan is refilled from index 0 on every call, so each call's nil records
            ' replace the ones from the previous call.
            iNilChallan = 0
            ' Lines are numbered from one past the caller's count. A LineCount of 5 makes the
            ' first line here number 6.
            iLineCount = LineCount + 1
            fs = New Scripting.FileSystemObject

            ' Row 0 is skipped as the header. A row can end the loop in three places: a nil row
            ' with a blank column 0, a row with both column 0 and column 4 blank, or a
            ' positive-amount row with a blank column 0.
            For xrow = 2 To sheet.GetDataRange.BottomRowIndex

                ' Val returns 0 for blank or non-numeric text, so an empty amount cell counts as
                ' nil.
                If Val(sheet.Cells.Item(xrow, 9).DisplayText) <= 0 AndAlso (isNilChallan = False Or f1) Then

                    If sheet.Cells.Item(xrow, 0).DisplayText.Trim = "" Then
                        Exit For
                    Else
                        ' This shared flag stays True after the loop and is one of the conditions
                        ' for the nil call at the end.
                        isChallanWithNil = True
                        f1 = 1

                        ' Each nil row grows the array by exactly one slot. Because the counter
                        ' restarts at 0, the first ReDim on a call cuts the array down to a single
                        ' element.
                        ReDim Preserve aNilChallan(iNilChallan)

                        ' Nil records take the current line number and serial but do not advance
                        ' them. Several nil rows in one call therefore share the same DD1 and DD5
                        ' values.
                        aNilChallan(iNilChallan).DD1 = iLineCount & UtilityFunction.AddDelimiter()
                        aNilChallan(iNilChallan).DD2 = "DD" & UtilityFunction.AddDelimiter()
                        aNilChallan(iNilChallan).DD3 = BH3 & UtilityFunction.AddDelimiter()
                        aNilChallan(iNilChallan).DD4 = CD4
                        aNilChallan(iNilChallan).DD5 = tempDld & UtilityFunction.AddDelimiter()
                        aNilChallan(iNilChallan).DD6 = "O" & UtilityFunction.AddDelimiter()
                        aNilChallan(iNilChallan).DD7 = "" & UtilityFunction.AddDelimiter()
                        aNilChallan(iNilChallan).DD8 = Trim(sheet.Cells.Item(xrow, 1).DisplayText) & UtilityFunction.AddDelimiter()
                        aNilChallan(iNilChallan).DD9 = "" & UtilityFunction.AddDelimiter()
                        aNilChallan(iNilChallan).DD10 = Trim(sheet.Cells.Item(xrow, 2).DisplayText) & UtilityFunction.AddDelimiter()
                        aNilChallan(iNilChallan).DD11 = "" & UtilityFunction.AddDelimiter()
                        aNilChallan(iNilChallan).DD12 = AddZero((Trim(sheet.Cells.Item(xrow, 3).DisplayText)), 10) & UtilityFunction.AddDelimiter()
                        ' The text is split on single spaces and rejoined with one space per
                        ' piece. A run of spaces produces empty pieces, so inner spacing comes
                        ' back unchanged. The net effect is trimming, plus removing tabs, line
                        ' feeds and carriage returns.
                        aql = Split(xplace(xplace(xplace(Trim(sheet.Cells.Item(xrow, 4).DisplayText), vbTab, ""), vbLf, ""), vbCr, ""), " ", -1, CompareMethod.Text)
                        UtilityFunction.DBNullToStr(sheet.Cells.Item(xrow, 2).DisplayText)
                        temp1 = ""
                        For tlng = 0 To UBound(aql)
                            temp1 = temp1 & Space(1) & aql(tlng)
                        Next
                        temp1 = Trim(temp1)
                        aNilChallan(iNilChallan).DD13 = xplace(xplace(xplace(Trim(temp1), vbTab, ""), vbLf, ""), vbCr, "") & UtilityFunction.AddDelimiter()
                        'show 0 in fields which are nil
                        aNilChallan(iNilChallan).DD14 = FormatNumber(Trim(sheet.Cells.Item(xrow, 11).DisplayText), 2, -1, 0, 0) & UtilityFunction.AddDelimiter()
                        aNilChallan(iNilChallan).DD15 = FormatNumber(Trim(sheet.Cells.Item(xrow, 12).DisplayText), 2, -1, 0, 0) & UtilityFunction.AddDelimiter()
                        aNilChallan(iNilChallan).DD16 = FormatNumber(Trim(sheet.Cells.Item(xrow, 13).DisplayText), 2, -1, 0, 0) & UtilityFunction.AddDelimiter()
                        aNilChallan(iNilChallan).DD17 = FormatNumber(Trim(sheet.Cells.Item(xrow, 14).DisplayText), 2, -1, 0, 0) & UtilityFunction.AddDelimiter()
                        aNilChallan(iNilChallan).DD18 = "" & UtilityFunction.AddDelimiter()
                        aNilChallan(iNilChallan).DD19 = FormatNumber(Trim(sheet.Cells.Item(xrow, 16).DisplayText), 2, -1, 0, 0) & UtilityFunction.AddDelimiter()
                        aNilChallan(iNilChallan).DD20 = "" & UtilityFunction.AddDelimiter()
                        aNilChallan(iNilChallan).DD21 = FormatNumber(Trim(sheet.Cells.Item(xrow, 5).DisplayText), 2, -1, 0, 0) & UtilityFunction.AddDelimiter()
                        aNilChallan(iNilChallan).DD22 = FormatNumber(Trim(sheet.Cells.Item(xrow, 6).DisplayText), 2, -1, 0, 0) & UtilityFunction.AddDelimiter()

                        ' CDate throws on text that cannot be read as a date, which aborts the
                        ' call through the Catch. The "ddMMyyyy" pattern contains no separators,
                        ' so the three replacements find nothing to remove.
                        aNilChallan(iNilChallan).DD23 = xplace(xplace(xplace((CDate(sheet.Cells.Item(xrow, 7).DisplayText)).ToString("ddMMyyyy"), "/", ""), "\", ""), "-", "") & UtilityFunction.AddDelimiter()

                        ' Column 15 is optional: a blank cell gives an empty field that still
                        ' carries its delimiter.
                        If sheet.Cells.Item(xrow, 15).DisplayText.ToString <> "" Then
                            aNilChallan(iNilChallan).DD24 = xplace(xplace(xplace((CDate(sheet.Cells.Item(xrow, 15).DisplayText)).ToString("ddMMyyyy"), "/", ""), "\", ""), "-", "") & UtilityFunction.AddDelimiter()
                        Else
                            aNilChallan(iNilChallan).DD24 = "" & UtilityFunction.AddDelimiter()
                        End If
                        aNilChallan(iNilChallan).DD25 = "" & UtilityFunction.AddDelimiter()
                        ' The nil record stores the column 9 amount with four decimals, for
                        ' example "0" becomes "0.0000".
                        aNilChallan(iNilChallan).DD26 = FormatNumber(Trim(sheet.Cells.Item(xrow, 9).DisplayText), 4, -1, 0, 0) & UtilityFunction.AddDelimiter()
                        aNilChallan(iNilChallan).DD27 = "" & UtilityFunction.AddDelimiter()
                        ' From 2013 on, field 28 is left empty and column 8 is not copied into it.
                        If AccYear > 2012 Then
                            aNilChallan(iNilChallan).DD28 = "" & UtilityFunction.AddDelimiter()
                        Else
                            aNilChallan(iNilChallan).DD28 = Trim(sheet.Cells.Item(xrow, 8).DisplayText) & UtilityFunction.AddDelimiter()
                        End If
                        aNilChallan(iNilChallan).DD29 = "" & UtilityFunction.AddDelimiter()
                        'financial year
                        aNilChallan(iNilChallan).DD30 = Trim(sheet.Cells.Item(xrow, 20).DisplayText) & UtilityFunction.AddDelimiter()
                        aNilChallan(iNilChallan).DD31 = "" & UtilityFunction.AddDelimiter()
                        aNilChallan(iNilChallan).DD32 = "" & UtilityFunction.AddDelimiter()
                        DD33 = ""
                        ' DD44 is the only field stored without a trailing delimiter. It keeps the
                        ' raw column 0 value.
                        aNilChallan(iNilChallan).DD44 = Trim(sheet.Cells.Item(xrow, 0).DisplayText) & ""
                        ' These two checks are complementary. From 2013 on, fields 33 and 34 take
                        ' columns 0 and 21; before that, all of fields 33 to 42 are empty.
                        If AccYear > 2012 Then
                            aNilChallan(iNilChallan).DD33 = Trim(sheet.Cells.Item(xrow, 0).DisplayText) & UtilityFunction.AddDelimiter()
                            aNilChallan(iNilChallan).DD34 = Trim(sheet.Cells.Item(xrow, 21).DisplayText) & UtilityFunction.AddDelimiter()
                            aNilChallan(iNilChallan).DD35 = "" & UtilityFunction.AddDelimiter()
                            aNilChallan(iNilChallan).DD36 = "" & UtilityFunction.AddDelimiter()
                            aNilChallan(iNilChallan).DD37 = "" & UtilityFunction.AddDelimiter()
                            aNilChallan(iNilChallan).DD38 = "" & UtilityFunction.AddDelimiter()
                            aNilChallan(iNilChallan).DD39 = "" & UtilityFunction.AddDelimiter()
                            aNilChallan(iNilChallan).DD40 = "" & UtilityFunction.AddDelimiter()
                            aNilChallan(iNilChallan).DD41 = "" & UtilityFunction.AddDelimiter()
                            aNilChallan(iNilChallan).DD42 = "" & UtilityFunction.AddDelimiter()
                        End If
                        If AccYear < 2013 Then
                            aNilChallan(iNilChallan).DD33 = "" & UtilityFunction.AddDelimiter()
                            aNilChallan(iNilChallan).DD34 = "" & UtilityFunction.AddDelimiter()
                            aNilChallan(iNilChallan).DD35 = "" & UtilityFunction.AddDelimiter()
                            aNilChallan(iNilChallan).DD36 = "" & UtilityFunction.AddDelimiter()
                            aNilChallan(iNilChallan).DD37 = "" & UtilityFunction.AddDelimiter()
                            aNilChallan(iNilChallan).DD38 = "" & UtilityFunction.AddDelimiter()
                            aNilChallan(iNilChallan).DD39 = "" & UtilityFunction.AddDelimiter()
                            aNilChallan(iNilChallan).DD40 = "" & UtilityFunction.AddDelimiter()
                            aNilChallan(iNilChallan).DD41 = "" & UtilityFunction.AddDelimiter()
                            aNilChallan(iNilChallan).DD42 = "" & UtilityFunction.AddDelimiter()
                        End If
                        ' The counter advances only after the record is complete, so it always
                        ' equals the number of nil records filled on this call.
                        iNilChallan += 1
                    End If
                End If

                ' bAbondon is handed back to the caller and to the nil call below. Once set, it
                ' stays set for the rest of the loop.
                If Val(sheet.Cells.Item(xrow, 18).DisplayText) = 0 And Val(sheet.Cells.Item(xrow, 8).DisplayText) > 0 Then
                    bAbondon = 1
                End If

                ' This row is treated as the end of the data. It stops the loop even when rows
                ' further down the used range still hold values.
                If sheet.Cells.Item(xrow, 0).DisplayText.Trim = "" And sheet.Cells.Item(xrow, 4).DisplayText.Trim = "" Then
                    Exit For
                End If

                If Val(sheet.Cells.Item(xrow, 9).DisplayText) > 0 Then

                    If Trim(sheet.Cells.Item(xrow, 0).DisplayText) = "" Then
                        Exit For
                    End If
                    ' Only rows whose column 19 equals iChallanSeqNo produce output lines. Other
                    ' rows with a positive amount are skipped without ending the loop.
                    If Val(sheet.Cells.Item(xrow, 19).DisplayText) = iChallanSeqNo Then

                        StartWaiting("Challan NO:" & CType(iChallanNo, String) & " , Line No :" & CType(iLineCount, String))
                        DD1 = iLineCount & UtilityFunction.AddDelimiter()
                        DD2 = "DD" & UtilityFunction.AddDelimiter()
                        DD3 = BH3 & UtilityFunction.AddDelimiter()
                        ' CD4 is inserted exactly as passed, with no delimiter appended here.
                        DD4 = CD4
                        DD5 = tempDld & UtilityFunction.AddDelimiter()
                        DD6 = "O" & UtilityFunction.AddDelimiter()
                        DD7 = "" & UtilityFunction.AddDelimiter()

                        DD8 = Trim(sheet.Cells.Item(xrow, 1).DisplayText) & UtilityFunction.AddDelimiter()

                        DD9 = "" & UtilityFunction.AddDelimiter()

                        DD10 = Trim(sheet.Cells.Item(xrow, 2).DisplayText) & UtilityFunction.AddDelimiter()
                        DD11 = "" & UtilityFunction.AddDelimiter()
                        DD12 = PreAddZero((Trim(sheet.Cells.Item(xrow, 3).DisplayText)), 10) & UtilityFunction.AddDelimiter()

                        UtilityFunction.DBNullToStr(sheet.Cells.Item(xrow, 2).DisplayText)

                        DD13 = Replace(Replace(Replace(Trim(sheet.Cells.Item(xrow, 4).DisplayText), vbTab, ""), vbLf, ""), vbCr, "") & UtilityFunction.AddDelimiter()

                        ' DisplayText is a String, and the numeric pattern has no effect on a
                        ' string argument. The cell text is therefore copied exactly as displayed,
                        ' unlike the FormatNumber calls in the nil branch.
                        DD14 = String.Format("{0:00#}", sheet.Cells.Item(xrow, 11).DisplayText) & UtilityFunction.AddDelimiter()
                        DD15 = String.Format("{0:00#}", sheet.Cells.Item(xrow, 12).DisplayText) & UtilityFunction.AddDelimiter()
                        DD16 = String.Format("{0:00#}", sheet.Cells.Item(xrow, 13).DisplayText) & UtilityFunction.AddDelimiter()
                        DD17 = String.Format("{0:00#}", sheet.Cells.Item(xrow, 14).DisplayText) & UtilityFunction.AddDelimiter()

                        DD18 = "" & UtilityFunction.AddDelimiter()

                        DD19 = String.Format("{0:00#}", sheet.Cells.Item(xrow, 16).DisplayText) & UtilityFunction.AddDelimiter()
                        DD20 = "" & UtilityFunction.AddDelimiter()

                        DD21 = String.Format("{0:00#}", sheet.Cells.Item(xrow, 5).DisplayText) & UtilityFunction.AddDelimiter()
                        DD22 = String.Format("{0:00#}", sheet.Cells.Item(xrow, 6).DisplayText) & UtilityFunction.AddDelimiter()

                        Dim dd23r As String = CDate((sheet.Cells.Item(xrow, 7).DisplayText)).ToString("ddMMyyyy")

                        DD23 = xplace(xplace(xplace(dd23r, "/", ""), "\", ""), "-", "") & UtilityFunction.AddDelimiter()

                        If sheet.Cells.Item(xrow, 15).DisplayText.ToString <> "" Then
                            Dim dd24r As String = CDate(sheet.Cells.Item(xrow, 15).DisplayText).ToString("ddMMyyyy")
                            DD24 = Replace(Replace(Replace(dd24r, "/", ""), "\", ""), "-", "") & UtilityFunction.AddDelimiter()
                        Else
                            DD24 = "" & UtilityFunction.AddDelimiter()
                        End If
                        DD25 = "" & UtilityFunction.AddDelimiter()

                        ' This field is copied as displayed, without the four-decimal formatting
                        ' used for nil records.
                        DD26 = String.Format("{0:0000#}", sheet.Cells.Item(xrow, 9).DisplayText) & UtilityFunction.AddDelimiter()
                        DD27 = UtilityFunction.DBNullToStr(sheet.Cells.Item(xrow, 10).DisplayText) & UtilityFunction.AddDelimiter()
                        If AccYear > 2012 Then
                            DD28 = "" & UtilityFunction.AddDelimiter()
                        Else
                            DD28 = Trim(sheet.Cells.Item(xrow, 8).DisplayText) & UtilityFunction.AddDelimiter()
                        End If
                        DD29 = "" & UtilityFunction.AddDelimiter()
                        'financial year is column position 20
                        DD30 = Trim(sheet.Cells.Item(xrow, 20).DisplayText) & UtilityFunction.AddDelimiter()
                        DD31 = "" & UtilityFunction.AddDelimiter()
                        DD32 = "" & UtilityFunction.AddDelimiter()

                        ' This clears DD33 before one of the two branches below sets it to its
                        ' final value.
                        DD33 = ""

                        If AccYear < 2013 Then
                            DD33 = "" & UtilityFunction.AddDelimiter()
                            DD34 = "" & UtilityFunction.AddDelimiter()
                            DD35 = "" & UtilityFunction.AddDelimiter()
                            DD36 = "" & UtilityFunction.AddDelimiter()
                            DD37 = "" & UtilityFunction.AddDelimiter()
                            DD38 = "" & UtilityFunction.AddDelimiter()
                            DD39 = "" & UtilityFunction.AddDelimiter()
                            DD40 = "" & UtilityFunction.AddDelimiter()
                            DD41 = "" & UtilityFunction.AddDelimiter()
                            DD42 = "" & UtilityFunction.AddDelimiter()
                        Else
                            DD33 = Trim(sheet.Cells.Item(xrow, 0).DisplayText) & UtilityFunction.AddDelimiter()
                            DD34 = Trim(sheet.Cells.Item(xrow, 21).DisplayText) & UtilityFunction.AddDelimiter()
                            DD35 = "" & UtilityFunction.AddDelimiter()
                            DD36 = "" & UtilityFunction.AddDelimiter()
                            DD37 = "" & UtilityFunction.AddDelimiter()
                            DD38 = "" & UtilityFunction.AddDelimiter()
                            DD39 = "" & UtilityFunction.AddDelimiter()
                            DD40 = "" & UtilityFunction.AddDelimiter()
                            DD41 = "" & UtilityFunction.AddDelimiter()
                            DD42 = "" & UtilityFunction.AddDelimiter()
                        End If

                        ' Every field except DD4 already ends in a delimiter. Stripping tabs, line
                        ' feeds and carriage returns from the joined text keeps each row on
                        ' exactly one line before the newline is added.
                        sb.Append(xplace(xplace(xplace(DD1 & DD2 & DD3 & DD4 & DD5 & DD6 & DD7 & DD8 & DD9 & DD10 & DD11 & DD12 & DD13 & DD14 & DD15 & DD16 & DD17 & DD18 & DD19 & DD20 & DD21 & DD22 & DD23 & DD24 & DD25 & DD26 & DD27 & DD28 & DD29 & DD30 & DD31 & DD32 &
                                  DD33 & DD34 & DD35 & DD36 & DD37 & DD38 & DD39 & DD40 & DD41 & DD42, vbTab, ""), vbLf, ""), vbCr, "") & Environment.NewLine)

                        ' Only for challan sequence dlTotalNoChallan minus 2, from 2013 on, does
                        ' each written line add one to dlDeducteeNo. That counter later decides
                        ' which count is passed to the nil call.
                        If AccYear > 2012 And iChallanSeqNo = dlTotalNoChallan - 2 Then
                            dlDeducteeNo = dlDeducteeNo + 1
                        End If
                        ' Both counters advance once per written line. After three lines from a
                        ' tempDld of 1, tempDld is 4, so dlDeducteeCount holds the next serial
                        ' rather than the count of lines written.
                        iLineCount = iLineCount + 1
                        tempDld = tempDld + 1
                        dlDeducteeCount = tempDld
                    End If
                End If
            Next xrow

            'nil challan with other deductees
            If isChallanWithNil = True And AccYear > 2012 And iChallanSeqNo = Val(TotalNochallan()) Then
                ' When dlDeducteeNo is still 0, the serial is forced to 1 instead of carrying over
                ' the value left by the loop.
                If dlDeducteeNo = 0 Then
                    dlDeducteeCount = 1
                End If
                ' The text returned by setDeducteeInfo27EQNew follows this challan's own lines. It
                ' receives the current iLineCount and the possibly updated bAbondon flag.
                sb.Append(setDeducteeInfo27EQNew(dlDeducteeCount, 11111, BH3, CD4, iLineCount, bAbondon, isNilChallan))
            End If

            setDeducteeInfo27EQ = CType(sb.ToString, String)
        Catch ex As Exception
            MsgBox(ex.Message.ToString, MsgBoxStyle.OkOnly)
        End Try
    End Function


#End Region

End Class
