' Turns rows of the form's sheet into delimited "DD" text lines and returns them as one string
' with each line ended by a newline. One pass starts at row 2. A row whose column 8 amount is zero
' or less is written as a nil line, and its fields are also kept in aNilChallan. A row with a
' positive amount is written only when its column 18 value equals the requested sequence number.
' Both kinds share the line counter and the serial counter, so numbering runs without gaps. The
' pass also updates state outside the method (isChallanWithNil, iNilChallan, dlDeducteeCount) and
' reports through bAbondon.
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

#Region "Functions"
    ''' <summary>
    ''' intDeducteeNo is the first serial placed in field 5, and iLineCount is the first line number
    ''' placed in field 1. iLineCount is passed ByVal, so the caller never sees it advance. BH3 and
    ''' CD4 are copied into fields 3 and 4. CD4 goes in without a delimiter appended, unlike BH3.
    ''' bAbondon is ByRef and is only ever set to True here. After an exception the function returns
    ''' Nothing.
    ''' </summary>
    Private Function setDeducteeInfoNew(intDeducteeNo As Double, iChallanSeqNo As Double, Optional BH3 As String = "", Optional CD4 As String = "", Optional ByVal iLineCount As Double = 0.0, Optional ByRef bAbondon As Boolean = False, Optional isNilChallan As Boolean = False) As String
        Dim strData As String, iChallanNo As Integer

        Try
            ' Used only in the progress text. Every "^" is removed before Val reads the number, so
            ' "12^" gives 12. Text that starts with a letter gives 0.
            iChallanNo = Val(Replace(CD4, "^", ""))
            Dim i As Object, s As Object, ss As Object
            Dim strBuffer As New Text.StringBuilder

            Dim CurChallan As Double, line As Double, count As Double, bNilChallan As Boolean, bGroup As Boolean
            Dim DD24Date As Date

            CurChallan = 1
            ' The nil index restarts on every call. The first nil row therefore reuses slot 0, and
            ' ReDim Preserve shrinks the array to match.
            iNilChallan = 0
            ' Serials start at intDeducteeNo and rise by one for every line written, nil or
            ' matching. Starting at 7 gives 7, 8, 9 and so on.
            CurChallan = intDeducteeNo

            Dim fs As New Scripting.FileSystemObject

            Dim strddconcat As String

            '' delim
            Dim strchallan As String, count_z As Integer

            Dim tmpval As Double
            ' Rows before index 2 are never read. The loop normally stops earlier, at the first
            ' end-of-data row.
            For r = 2 To sheet.GetDataRange().BottomRowIndex
                ''Nil Challan Case 1
                If Val(sheet.Cells(r, 8).DisplayText & "") <= 0 And (isNilChallan = False Or bNilChallan = True) Then
                    '' Nil Challan processing 
                    If sheet.Cells(r, 0).DisplayText.Trim = "" And sheet.Cells(r, 4).DisplayText.Trim = "" Then Exit For
                    ' Reached only when column 8 reads as zero or less. Val gives 0 for blank or
                    ' non-numeric text, so such rows count as nil. isNilChallan must also be
                    ' False: bNilChallan is set only inside this block, so a call with
                    ' isNilChallan True writes no nil line at all.
                    isChallanWithNil = True
                    bNilChallan = True
                    ' Grows the array by one slot per nil row and keeps the slots already filled
                    ' in this call.
                    ReDim Preserve aNilChallan(iNilChallan)
                    StartWaiting("Challan NO:" & iChallanNo & " , Line No :" & iLineCount)

                    aNilChallan(iNilChallan).DD1 = iLineCount & UtilityFunction.AddDelimiter()
                    aNilChallan(iNilChallan).DD2 = "DD" & UtilityFunction.AddDelimiter()
                    aNilChallan(iNilChallan).DD3 = BH3 & UtilityFunction.AddDelimiter()
                    aNilChallan(iNilChallan).DD4 = CD4
                    aNilChallan(iNilChallan).DD5 = CurChallan & UtilityFunction.AddDelimiter()
                    aNilChallan(iNilChallan).DD6 = "O" & UtilityFunction.AddDelimiter()
                    aNilChallan(iNilChallan).DD7 = UtilityFunction.AddDelimiter & ""
                    aNilChallan(iNilChallan).DD8 = Trim(sheet.Cells(r, 1).DisplayText) & UtilityFunction.AddDelimiter()
                    aNilChallan(iNilChallan).DD9 = UtilityFunction.AddDelimiter & ""
                    aNilChallan(iNilChallan).DD10 = Trim(sheet.Cells(r, 2).DisplayText) & UtilityFunction.AddDelimiter()
                    aNilChallan(iNilChallan).DD11 = UtilityFunction.AddDelimiter & ""
                    ' Column 3 passes through PreAddZero with 10. Matching rows use AddZero
                    ' instead.
                    aNilChallan(iNilChallan).DD12 = Me.PreAddZero(Trim(sheet.Cells(r, 3).DisplayText), 10) & UtilityFunction.AddDelimiter()

                    ''added on 16/09/2015
                    aNilChallan(iNilChallan).DD13 = Replace(Replace(Replace(Trim(sheet.Cells(r, 4).DisplayText), Chr(9), "", ), Chr(10), "", ), Chr(13), "", ) & UtilityFunction.AddDelimiter()
                    ' Amounts get two decimals, as on matching rows; a blank cell gives "0.00".
                    aNilChallan(iNilChallan).DD14 = FormatNilAmount(sheet.Cells(r, 10).DisplayText) & UtilityFunction.AddDelimiter()
                    ' All amount fields on nil rows go through FormatNilAmount. Matching rows call
                    ' FormatNumber directly.
                    aNilChallan(iNilChallan).DD15 = FormatNilAmount(sheet.Cells(r, 11).DisplayText) & UtilityFunction.AddDelimiter()
                    aNilChallan(iNilChallan).DD16 = FormatNilAmount(sheet.Cells(r, 12).DisplayText) & UtilityFunction.AddDelimiter()
                    aNilChallan(iNilChallan).DD17 = FormatNilAmount(sheet.Cells(r, 13).DisplayText) & UtilityFunction.AddDelimiter()
                    aNilChallan(iNilChallan).DD18 = UtilityFunction.AddDelimiter & ""
                    aNilChallan(iNilChallan).DD19 = FormatNilAmount(sheet.Cells(r, 15).DisplayText) & UtilityFunction.AddDelimiter()
                    ''added on 16/09/2015
                    aNilChallan(iNilChallan).DD20 = UtilityFunction.AddDelimiter & ""
                    aNilChallan(iNilChallan).DD21 = UtilityFunction.AddDelimiter & ""
                    aNilChallan(iNilChallan).DD22 = FormatNilAmount(sheet.Cells(r, 5).DisplayText) & UtilityFunction.AddDelimiter()

                    ' The display text is converted to Date implicitly. Text that is not a date
                    ' throws, and the whole call then ends in the Catch with every line built so
                    ' far lost. The format has no separators, so 5 March 2014 becomes "05032014".
                    DD24Date = (sheet.Cells(r, 6).DisplayText)
                    Dim tmpDate1 As String = DD24Date.ToString("ddMMyyyy")
                    aNilChallan(iNilChallan).DD23 = xplace(xplace(xplace(tmpDate1, "/", ""), "\", ""), "-", "") & UtilityFunction.AddDelimiter

                    ' On nil rows column 14 is optional, and a blank cell leaves field 24 empty.
                    If sheet.Cells(r, 14).DisplayText.ToString <> "" Then
                        DD24Date = (sheet.Cells(r, 14).DisplayText)
                        Dim tmpDate11 As String = DD24Date.ToString("ddMMyyyy")
                        aNilChallan(iNilChallan).DD24 = Replace(Replace(Replace(tmpDate11, "/", ""), "\", ""), "-", "") & UtilityFunction.AddDelimiter
                    Else
                        aNilChallan(iNilChallan).DD24 = UtilityFunction.AddDelimiter & ""
                    End If

                    aNilChallan(iNilChallan).DD25 = UtilityFunction.AddDelimiter & ""

                    ' The Val result is printed with four decimals and no grouping. A blank cell
                    ' gives "0.0000", and "-3" gives "-3.0000" with a minus sign rather than
                    ' parentheses.
                    aNilChallan(iNilChallan).DD26 = FormatNumber(Val(sheet.Cells(r, 8).DisplayText), 4, TriState.True, TriState.False, TriState.False) & UtilityFunction.AddDelimiter()
                    aNilChallan(iNilChallan).DD27 = UtilityFunction.AddDelimiter & ""
                    ' From year 2013 onward field 28 is left empty. Earlier years copy column 7.
                    If AccYear > 2012 Then
                        aNilChallan(iNilChallan).DD28 = UtilityFunction.AddDelimiter & ""
                    Else
                        aNilChallan(iNilChallan).DD28 = Trim(sheet.Cells(r, 7).DisplayText) & UtilityFunction.AddDelimiter()
                    End If

                    aNilChallan(iNilChallan).DD29 = UtilityFunction.AddDelimiter & ""
                    aNilChallan(iNilChallan).DD30 = Trim(sheet.Cells(r, 19).DisplayText) & UtilityFunction.AddDelimiter()
                    aNilChallan(iNilChallan).DD31 = UtilityFunction.AddDelimiter & ""
                    aNilChallan(iNilChallan).DD32 = UtilityFunction.AddDelimiter & ""

                    DD33 = ""
                    ' Column 0 is kept on the record as DD44 but is not part of the written line.
                    aNilChallan(iNilChallan).DD44 = Trim(sheet.Cells(r, 0).DisplayText) & ""
                    ' For whole years this test is the complement of the one for field 28. From
                    ' 2013, field 33 comes from getSectionCodeFY2013 applied to column 0 and field
                    ' 34 from column 20. Fields 35 to 42 stay empty in both branches.
                    If AccYear < 2013 Then
                        aNilChallan(iNilChallan).DD33 = UtilityFunction.AddDelimiter & ""
                        aNilChallan(iNilChallan).DD34 = UtilityFunction.AddDelimiter & ""
                        aNilChallan(iNilChallan).DD35 = UtilityFunction.AddDelimiter & ""
                        aNilChallan(iNilChallan).DD36 = UtilityFunction.AddDelimiter & ""
                        aNilChallan(iNilChallan).DD37 = UtilityFunction.AddDelimiter & ""
                        aNilChallan(iNilChallan).DD38 = UtilityFunction.AddDelimiter & ""
                        aNilChallan(iNilChallan).DD39 = UtilityFunction.AddDelimiter & ""
                        aNilChallan(iNilChallan).DD40 = UtilityFunction.AddDelimiter & ""
                        aNilChallan(iNilChallan).DD41 = UtilityFunction.AddDelimiter & ""
                        aNilChallan(iNilChallan).DD42 = UtilityFunction.AddDelimiter & ""

                    Else
                        aNilChallan(iNilChallan).DD33 = Trim(getSectionCodeFY2013(sheet.Cells(r, 0).DisplayText)) & UtilityFunction.AddDelimiter()
                        aNilChallan(iNilChallan).DD34 = Trim(sheet.Cells(r, 20).DisplayText) & UtilityFunction.AddDelimiter()

                        aNilChallan(iNilChallan).DD35 = UtilityFunction.AddDelimiter & ""
                        aNilChallan(iNilChallan).DD36 = UtilityFunction.AddDelimiter & ""
                        aNilChallan(iNilChallan).DD37 = UtilityFunction.AddDelimiter & ""
                        aNilChallan(iNilChallan).DD38 = UtilityFunction.AddDelimiter & ""
                        aNilChallan(iNilChallan).DD39 = UtilityFunction.AddDelimiter & ""
                        aNilChallan(iNilChallan).DD40 = UtilityFunction.AddDelimiter & ""
                        aNilChallan(iNilChallan).DD41 = UtilityFunction.AddDelimiter & ""
                        aNilChallan(iNilChallan).DD42 = UtilityFunction.AddDelimiter & ""
                    End If

                    ' The line joins fields 1 to 42 in order. Unlike matching lines, it gets no
                    ' final tab, CR or LF strip; only field 13 was cleaned.
                    strData = aNilChallan(iNilChallan).DD1 & aNilChallan(iNilChallan).DD2 & aNilChallan(iNilChallan).DD3 & aNilChallan(iNilChallan).DD4 & aNilChallan(iNilChallan).DD5 & aNilChallan(iNilChallan).DD6 & aNilChallan(iNilChallan).DD7 & aNilChallan(iNilChallan).DD8 & aNilChallan(iNilChallan).DD9 & aNilChallan(iNilChallan).DD10 & aNilChallan(iNilChallan).DD11 & aNilChallan(iNilChallan).DD12 & aNilChallan(iNilChallan).DD13 & aNilChallan(iNilChallan).DD14 & aNilChallan(iNilChallan).DD15
                    strData = strData & aNilChallan(iNilChallan).DD16 & aNilChallan(iNilChallan).DD17 & aNilChallan(iNilChallan).DD18 & aNilChallan(iNilChallan).DD19 & aNilChallan(iNilChallan).DD20 & aNilChallan(iNilChallan).DD21 & aNilChallan(iNilChallan).DD22 & aNilChallan(iNilChallan).DD23 & aNilChallan(iNilChallan).DD24 & aNilChallan(iNilChallan).DD25 & aNilChallan(iNilChallan).DD26 & aNilChallan(iNilChallan).DD27 & aNilChallan(iNilChallan).DD28 & aNilChallan(iNilChallan).DD29 & aNilChallan(iNilChallan).DD30
                    strData = strData & aNilChallan(iNilChallan).DD31 & aNilChallan(iNilChallan).DD32 & aNilChallan(iNilChallan).DD33 & aNilChallan(iNilChallan).DD34 & aNilChallan(iNilChallan).DD35 & aNilChallan(iNilChallan).DD36 & aNilChallan(iNilChallan).DD37 & aNilChallan(iNilChallan).DD38 & aNilChallan(iNilChallan).DD39 & aNilChallan(iNilChallan).DD40 & aNilChallan(iNilChallan).DD41 & aNilChallan(iNilChallan).DD42 & Environment.NewLine

                    strBuffer.Append(strData)

                    ' Every written nil line advances the line number, the serial and the array
                    ' index together.
                    iLineCount = iLineCount + 1
                    CurChallan = CurChallan + 1
                    iNilChallan = iNilChallan + 1

                End If
                ''Nil Challan Case 1
                ''Challan With Nil Challan Case 2
                If Val(sheet.Cells(r, 18).DisplayText & "") = 0 And Val(sheet.Cells(r, 8).DisplayText & "") > 0 Then
                    ' Flags any positive-amount row whose column 18 is zero or blank. The check
                    ' runs for every row read, before the end-of-data test.
                    bAbondon = True
                End If
                '' Challan With Nil Challan Case 2

                If sheet.Cells(r, 0).DisplayText.Trim = "" And sheet.Cells(r, 4).DisplayText.Trim = "" Then
                    ' A row with both column 0 and column 4 blank is taken as the end of the data.
                    ' Rows below it are not read even if they hold values.
                    Exit For
                End If
                If Val(sheet.Cells(r, 8).DisplayText & "") > 0 Then

                    ' A positive-amount row with a blank column 0 also ends the scan.
                    If Trim(sheet.Cells(r, 0).DisplayText) = "" Then Exit For

                    ' Val makes a cell reading "2" match a sequence number of 2. Rows carrying
                    ' other numbers are skipped, but the scan goes on. The DD fields filled below
                    ' live outside the method and are overwritten for each matching row.
                    If Val(sheet.Cells(r, 18).DisplayText & "") = iChallanSeqNo Then

                        '* challan start
                        DD1 = iLineCount & UtilityFunction.AddDelimiter()
                        DD2 = "DD" & UtilityFunction.AddDelimiter()
                        DD3 = BH3 & UtilityFunction.AddDelimiter()
                        DD4 = CD4
                        DD5 = CurChallan & UtilityFunction.AddDelimiter()
                        DD6 = "O" & UtilityFunction.AddDelimiter()
                        DD7 = UtilityFunction.AddDelimiter() & ""
                        DD8 = Trim(sheet.Cells(r, 1).DisplayText) & UtilityFunction.AddDelimiter()
                        DD9 = UtilityFunction.AddDelimiter() & ""
                        DD10 = Trim(sheet.Cells(r, 2).DisplayText) & UtilityFunction.AddDelimiter()
                        DD11 = UtilityFunction.AddDelimiter() & ""
                        DD12 = AddZero(Trim(sheet.Cells(r, 3).DisplayText), 10) & UtilityFunction.AddDelimiter()

                        Dim x() As Object
                        Dim s_1 As String

                        ' Splitting on single spaces keeps the empty pieces, so rejoining restores
                        ' the spacing. "a  b" splits into "a", "" and "b" and comes back as "a
                        ' b".
                        x = Split(xplace(xplace(xplace(Trim(sheet.Cells(r, 4).DisplayText), Chr(9), ""), Chr(10), ""), Chr(13), ""), " ", -1, CompareMethod.Text)
                        s_1 = ""

                        For count_z = 0 To UBound(x)
                            s_1 = s_1 & Space(1) & x(count_z)
                        Next

                        s_1 = Trim(s_1)

                        DD13 = xplace(xplace(xplace(Trim(s_1), Chr(9), ""), Chr(10), ""), Chr(13), "") & UtilityFunction.AddDelimiter()

                        ' Two decimals with no grouping and no parentheses, so "1500" becomes
                        ' "1500.00". Blank or non-numeric text cannot convert and ends in the
                        ' Catch. Nil rows avoid this by using FormatNilAmount.
                        DD14 = FormatNumber(Trim(sheet.Cells(r, 10).DisplayText), 2, vbTrue, vbFalse, vbFalse) & UtilityFunction.AddDelimiter()
                        DD15 = FormatNumber(Trim(sheet.Cells(r, 11).DisplayText), 2, vbTrue, vbFalse, vbFalse) & UtilityFunction.AddDelimiter()
                        DD16 = FormatNumber(Trim(sheet.Cells(r, 12).DisplayText), 2, vbTrue, vbFalse, vbFalse) & UtilityFunction.AddDelimiter()
                        DD17 = FormatNumber(Trim(sheet.Cells(r, 13).DisplayText), 2, vbTrue, vbFalse, vbFalse) & UtilityFunction.AddDelimiter()
                        DD18 = UtilityFunction.AddDelimiter & ""
                        DD19 = FormatNumber(Trim(sheet.Cells(r, 15).DisplayText), 2, vbTrue, vbFalse, vbFalse) & UtilityFunction.AddDelimiter()
                        DD20 = UtilityFunction.AddDelimiter & ""
                        DD21 = UtilityFunction.AddDelimiter & ""
                        DD22 = FormatNumber(Trim(sheet.Cells(r, 5).DisplayText), 2, vbTrue, vbFalse, vbFalse) & UtilityFunction.AddDelimiter()

                        DD24Date = (sheet.Cells(r, 6).DisplayText)
                        Dim tmpDate1 As String = DD24Date.ToString("ddMMyyyy")
                        DD23 = xplace(xplace(xplace(tmpDate1, "/", ""), "\", ""), "-", "") & UtilityFunction.AddDelimiter

                        ' Unlike nil rows, column 14 is converted unconditionally here. A blank
                        ' cell therefore throws and ends the call in the Catch.
                        DD24Date = (sheet.Cells(r, 14).DisplayText)
                        Dim tmpDate2 As String = DD24Date.ToString("ddMMyyyy")
                        DD24 = xplace(xplace(xplace(tmpDate2, "/", ""), "\", ""), "-", "") & UtilityFunction.AddDelimiter
                        DD25 = UtilityFunction.AddDelimiter & ""

                        ' Column 8 is written with four decimals, so "2.5" gives "2.5000".
                        DD26 = FormatNumber(Trim(sheet.Cells(r, 8).DisplayText), 4, vbTrue, vbFalse, vbFalse) & UtilityFunction.AddDelimiter()
                        DD27 = UtilityFunction.AddDelimiter & ""

                        If AccYear > 2012 Then
                            DD28 = UtilityFunction.AddDelimiter & ""
                        Else
                            DD28 = Trim(sheet.Cells(r, 7).DisplayText) & UtilityFunction.AddDelimiter()
                        End If

                        DD29 = UtilityFunction.AddDelimiter & ""

                        DD30 = Trim(sheet.Cells(r, 19).DisplayText) & UtilityFunction.AddDelimiter()
                        DD31 = UtilityFunction.AddDelimiter & ""
                        DD32 = UtilityFunction.AddDelimiter & ""

                        DD33 = ""

                        ' Same year split as on nil rows: field 33 holds the section code from
                        ' 2013 onward, otherwise it is empty.
                        If AccYear < 2013 Then
                            DD33 = UtilityFunction.AddDelimiter & ""
                            DD34 = UtilityFunction.AddDelimiter & ""
                            DD35 = UtilityFunction.AddDelimiter & ""
                            DD36 = UtilityFunction.AddDelimiter & ""
                            DD37 = UtilityFunction.AddDelimiter & ""
                            DD38 = UtilityFunction.AddDelimiter & ""
                        Else
                            DD33 = Trim(getSectionCodeFY2013(sheet.Cells(r, 0).DisplayText)) & UtilityFunction.AddDelimiter()
                            DD34 = Trim(sheet.Cells(r, 20).DisplayText) & UtilityFunction.AddDelimiter()

                            DD35 = UtilityFunction.AddDelimiter & ""
                            DD36 = UtilityFunction.AddDelimiter & ""
                            DD37 = UtilityFunction.AddDelimiter & ""
                            DD38 = UtilityFunction.AddDelimiter & ""

                        End If
                        DD39 = UtilityFunction.AddDelimiter & ""
                        DD40 = UtilityFunction.AddDelimiter & ""
                        DD41 = UtilityFunction.AddDelimiter & ""
                        DD42 = UtilityFunction.AddDelimiter & ""

                        ' Tabs, LFs and CRs are stripped from the whole joined line, so each sheet
                        ' row yields exactly one output line.
                        strBuffer.Append(xplace(xplace(xplace(DD1 & DD2 & DD3 & DD4 & DD5 & DD6 & DD7 & DD8 & DD9 & DD10 & DD11 & DD12 & DD13 & DD14 & DD15 &
                            DD16 & DD17 & DD18 & DD19 & DD20 & DD21 & DD22 & DD23 & DD24 & DD25 & DD26 & DD27 & DD28 & DD29 & DD30 &
                            DD31 & DD32 & DD33 & DD34 & DD35 & DD36 & DD37 & DD38 & DD39 & DD40 & DD41 & DD42, Chr(9), ""), Chr(10), ""), Chr(13), "") & Environment.NewLine)

                        iLineCount = iLineCount + 1
                        CurChallan = CurChallan + 1
                        ' Holds the next serial after the last matching line. Starting at 7 and
                        ' writing two matching lines leaves 9. Nil lines advance the serial but do
                        ' not update this value.
                        dlDeducteeCount = CurChallan
                        '* challan end

                    End If


                End If

            Next

            ' Not reached after an exception, so the caller then receives Nothing.
            setDeducteeInfoNew = strBuffer.ToString


        Catch ex As Exception
            ' Only the message is shown. bAbondon, aNilChallan and the other state outside the
            ' method keep whatever was set before the failure.
            MsgBox(ex.Message.ToString)
        End Try

    End Function
#End Region

End Class
