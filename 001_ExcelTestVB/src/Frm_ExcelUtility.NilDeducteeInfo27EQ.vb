' Builds the deductee detail lines of a delimited 27EQ return from the worksheet held in the
' shared sheet field, one text line for each row whose challan sequence matches the caller's. A
' single pass over the rows does two jobs. Rows with no positive amount in column 8 are stored as
' nil-challan records in the shared aNilChallan array. Rows with a positive amount and a matching
' sequence number in column 18 are written into the shared DD1 to DD42 fields and appended to the
' returned text. The method also updates the shared iLineCount, iNilChallan, dlDeducteeCount and
' isNilChallan, so its result depends on what earlier calls left in them.
Imports ExcelTestVB.MdlMain
Imports ExcelTestVB.mdlData
Imports ExcelTestVB.mdlregistrationcheck
Imports System.Text
Imports System.Security.Cryptography
Imports DevExpress.Spreadsheet
Imports Newtonsoft.Json
Imports System.Net.Http

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns the deductee lines for challan iChallanSeqNo, each ended by Environment.NewLine, or
    ''' an empty string if no row matches. BH3 and CD4 are copied into every record, and LineCount
    ''' is the last line number already used. bAbondon is set True when a positive-amount row has a
    ''' column 18 value of zero, blank or non-numeric.
    ''' </summary>
    Private Function setNILDeducteeInfo27EQ(ByVal iChallanSeqNo As Integer, ByVal BH3 As String, ByVal LineCount As Integer, Optional ByVal CD4 As String = "", Optional ByRef bAbondon As Boolean = False, Optional NilChallan As Boolean = False) As String
        ' Local flag that starts False on every call; once the first nil row of this call sets the
        ' shared isNilChallan, this flag lets the later nil rows of the same call pass the check
        ' below.
        Dim bNilChallanExecuting As Boolean
        Try
            ' Deductee serial within this challan, starting at 1; it is a Double, so DD5 gets its
            ' plain string form, such as 1, 2, 3.
            Dim i As Double
            Dim iter As Double
            Dim arr
            Dim SplitAddress As String
            Dim sb As New System.Text.StringBuilder
            i = 1
            ' Next line number to write: with LineCount 10 the first record is numbered 11.
            iLineCount = LineCount + 1

            ' Row indexes are zero based, so the scan starts at the third sheet row; the upper
            ' bound is read once, when the loop starts.
            For r = 2 To sheet.GetDataRange().BottomRowIndex
                ' Nil rows are those whose column 8 value is zero, negative, blank or non-numeric,
                ' since Val gives 0 for the last two. They are collected only while isNilChallan
                ' is False on entry; once any call has set it, a new call starts with its local
                ' flag False and skips every nil row. Nil rows are gathered whatever their challan
                ' sequence.
                If Val(sheet.Cells(r, 8).DisplayText) <= 0 AndAlso (isNilChallan = False Or bNilChallanExecuting) Then
                    ' A row with both column 0 and column 4 blank marks the end of the data, even
                    ' inside the nil branch.
                    If sheet.Cells(r, 0).DisplayText.Trim = "" And sheet.Cells(r, 4).DisplayText.Trim = "" Then Exit For
                    isNilChallan = True
                    bNilChallanExecuting = True
                    ' ReDim Preserve keeps the entries stored by earlier rows and grows the array
                    ' up to index iNilChallan.
                    ReDim Preserve aNilChallan(iNilChallan)

                    ' iLineCount and i are not advanced in this branch, so every nil record takes
                    ' the line number and serial current when it is read, and nil rows add no
                    ' lines to the returned text.
                    aNilChallan(iNilChallan).DD1 = iLineCount & AddDelimiter()
                    aNilChallan(iNilChallan).DD2 = "DD" & AddDelimiter()
                    aNilChallan(iNilChallan).DD3 = BH3 & AddDelimiter()
                    ' CD4 is stored as passed, with no delimiter added here, both in this record
                    ' and in DD4 below.
                    aNilChallan(iNilChallan).DD4 = CD4
                    aNilChallan(iNilChallan).DD5 = i & AddDelimiter()
                    aNilChallan(iNilChallan).DD6 = "O" & AddDelimiter()
                    'Bug Id  8707
                    aNilChallan(iNilChallan).DD7 = AddDelimiter & ""
                    aNilChallan(iNilChallan).DD8 = Trim(sheet.Cells(r, 1).DisplayText) & AddDelimiter()
                    aNilChallan(iNilChallan).DD9 = AddDelimiter & ""
                    aNilChallan(iNilChallan).DD10 = Trim(sheet.Cells(r, 2).DisplayText) & AddDelimiter()
                    aNilChallan(iNilChallan).DD11 = AddDelimiter & ""
                    aNilChallan(iNilChallan).DD12 = AddZero(Trim(sheet.Cells(r, 3).DisplayText), 10) & AddDelimiter()

                    Dim SplitstreetNo As String = Trim(sheet.Cells(r, 4).DisplayText)

                    Dim SplitTab As String = vbTab
                    Dim StringToReplace As String = ""

                    Dim SplitNewLine As String = vbLf

                    Dim SplitFirst As String = xplace(SplitstreetNo, SplitTab, StringToReplace)

                    Dim SplitSecond As String = xplace(SplitFirst, SplitNewLine, "")

                    Dim SplitLine As String = vbCr

                    ' The street text from column 4 goes through xplace with tab, LF and CR, each
                    ' with an empty replacement, and is then split on single spaces and rejoined
                    ' with one space before each piece. Empty pieces from repeated spaces are
                    ' kept, so "12  Main St" comes back unchanged; the rejoin plus Trim only
                    ' removes outer spaces.
                    arr = Split(xplace(SplitSecond, SplitLine, ""), " ", -1, CompareMethod.Text)
                    DBNullToStr(sheet.Cells(r, 2).DisplayText)
                    SplitAddress = ""
                    For iter = 0 To UBound(arr)
                        SplitAddress = SplitAddress & Space(1) & arr(iter)
                    Next
                    SplitAddress = Trim(SplitAddress)
                    aNilChallan(iNilChallan).DD13 = xplace(xplace(xplace(Trim(SplitAddress), vbTab, ""), vbLf, ""), vbCr, "") & AddDelimiter()
                    ' From here on, nil records read amounts one column further right than
                    ' matching records do: this field uses column 11, where DD14 below uses column
                    ' 10. FormatNumber gives two decimals, a leading zero, no brackets for
                    ' negatives and no grouping, so "1234.5" becomes "1234.50".
                    aNilChallan(iNilChallan).DD14 = FormatNumber(Trim(sheet.Cells(r, 11).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                    aNilChallan(iNilChallan).DD15 = FormatNumber(Trim(sheet.Cells(r, 12).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                    aNilChallan(iNilChallan).DD16 = FormatNumber(Trim(sheet.Cells(r, 13).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                    aNilChallan(iNilChallan).DD17 = FormatNumber(Trim(sheet.Cells(r, 14).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                    aNilChallan(iNilChallan).DD18 = AddDelimiter & ""
                    aNilChallan(iNilChallan).DD19 = FormatNumber(Trim(sheet.Cells(r, 16).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                    aNilChallan(iNilChallan).DD20 = AddDelimiter & ""
                    aNilChallan(iNilChallan).DD21 = FormatNumber(Trim(sheet.Cells(r, 5).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                    aNilChallan(iNilChallan).DD22 = FormatNumber(Trim(sheet.Cells(r, 6).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                    ' CDate parses the shown text by the current culture and throws on a blank
                    ' cell; the ddMMyyyy format turns 5 April 2013 into "05042013".
                    Dim sdatedd As String = CDate(sheet.Cells(r, 7).DisplayText).ToString("ddMMyyyy")

                    'Code Added because system not running in marathi language
                    aNilChallan(iNilChallan).DD23 = xplace(xplace(xplace(sdatedd, "/", ""), "\", ""), "-", "") & AddDelimiter()
                    ' The second date is optional here: a blank column 15 leaves an empty field
                    ' instead of reaching CDate.
                    If Not (sheet.Cells(r, 15).DisplayText.ToString = "") Then
                        'BugID: 8626
                        Dim sNDD23 As String = CDate(sheet.Cells(r, 15).DisplayText).ToString("ddMMyyyy")
                        aNilChallan(iNilChallan).DD24 = xplace(xplace(xplace(sNDD23, "/", ""), "\", ""), "-", "") & AddDelimiter
                    Else
                        aNilChallan(iNilChallan).DD24 = AddDelimiter & ""
                    End If

                    aNilChallan(iNilChallan).DD25 = AddDelimiter & ""
                    ' Column 9 is written with four decimals, so "0.5" becomes "0.5000".
                    aNilChallan(iNilChallan).DD26 = FormatNumber(Trim(sheet.Cells(r, 9).DisplayText), 4, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                    aNilChallan(iNilChallan).DD27 = AddDelimiter & ""
                    ' For years after 2012 this field stays empty; earlier years copy the column 8
                    ' text as shown.
                    If AccYear > 2012 Then
                        aNilChallan(iNilChallan).DD28 = AddDelimiter & ""
                    Else
                        aNilChallan(iNilChallan).DD28 = Trim(sheet.Cells(r, 8).DisplayText) & AddDelimiter()
                    End If
                    aNilChallan(iNilChallan).DD29 = AddDelimiter & ""
                    aNilChallan(iNilChallan).DD30 = Trim(sheet.Cells(r, 20).DisplayText) & AddDelimiter()
                    aNilChallan(iNilChallan).DD31 = AddDelimiter & ""
                    aNilChallan(iNilChallan).DD32 = AddDelimiter & ""

                    'Bug Id '9340
                    DD33 = ""

                    ' DD44 is set only on nil records and holds column 0 with no delimiter.
                    aNilChallan(iNilChallan).DD44 = Trim(sheet.Cells(r, 0).DisplayText) & ""
                    ''9339

                    If AccYear > 2012 Then
                        ' From 2013 on, nil records copy column 0 as it stands, while matching
                        ' records pass it through getSectionCodeFY2013 below.
                        aNilChallan(iNilChallan).DD33 = Trim(sheet.Cells(r, 0).DisplayText) & AddDelimiter
                        aNilChallan(iNilChallan).DD34 = Trim(sheet.Cells(r, 21).DisplayText) & AddDelimiter
                        aNilChallan(iNilChallan).DD35 = AddDelimiter & ""
                        aNilChallan(iNilChallan).DD36 = AddDelimiter & ""
                        aNilChallan(iNilChallan).DD37 = AddDelimiter & ""
                        aNilChallan(iNilChallan).DD38 = AddDelimiter & ""
                        aNilChallan(iNilChallan).DD39 = AddDelimiter & ""
                        aNilChallan(iNilChallan).DD40 = AddDelimiter & ""
                        aNilChallan(iNilChallan).DD41 = AddDelimiter & ""
                        aNilChallan(iNilChallan).DD42 = AddDelimiter & ""
                    End If
                    If AccYear < 2013 Then
                        aNilChallan(iNilChallan).DD33 = AddDelimiter & ""
                        aNilChallan(iNilChallan).DD34 = AddDelimiter & ""
                        aNilChallan(iNilChallan).DD35 = AddDelimiter & ""
                        aNilChallan(iNilChallan).DD36 = AddDelimiter & ""
                        aNilChallan(iNilChallan).DD37 = AddDelimiter & ""
                        aNilChallan(iNilChallan).DD38 = AddDelimiter & ""
                        aNilChallan(iNilChallan).DD39 = AddDelimiter & ""
                        aNilChallan(iNilChallan).DD40 = AddDelimiter & ""
                        aNilChallan(iNilChallan).DD41 = AddDelimiter & ""
                        aNilChallan(iNilChallan).DD42 = AddDelimiter & ""
                    End If

                    ' Advancing iNilChallan after the fields are filled makes the next nil row
                    ' grow the array by one slot.
                    iNilChallan += 1
                End If
                ' This test comes before the sequence match, so a positive-amount row of any
                ' challan with a zero or blank column 18 sets bAbondon; this method never sets it
                ' back to False.
                If Val(sheet.Cells(r, 18).DisplayText) = 0 And Val(sheet.Cells(r, 8).DisplayText) > 0 Then
                    bAbondon = True
                End If
                ' A nil row falls through to here but fails the positive-amount test below, so it
                ' never reaches the output text.
                If (sheet.Cells(r, 0).DisplayText.Trim = "") And (sheet.Cells(r, 4).DisplayText.Trim = "") Then Exit For
                If Val(sheet.Cells(r, 8).DisplayText) > 0 Then
                    ' A positive-amount row without a column 0 value ends the whole scan, not just
                    ' this row.
                    If Trim(sheet.Cells(r, 0).DisplayText) = "" Then
                        Exit For
                    End If
                    ' Val of the sequence cell must equal iChallanSeqNo exactly; rows of other
                    ' challans are skipped but do not stop the scan.
                    If Val(sheet.Cells(r, 18).DisplayText) = iChallanSeqNo Then
                        'bug id: 8707
                        DD1 = iLineCount & AddDelimiter()
                        DD2 = "DD" & AddDelimiter()
                        DD3 = BH3 & AddDelimiter()
                        DD4 = CD4
                        DD5 = i & AddDelimiter()
                        DD6 = "O" & AddDelimiter()
                        DD7 = AddDelimiter & ""
                        'Bug Id: 8702
                        DD8 = Trim(sheet.Cells(r, 1).DisplayText) & AddDelimiter()

                        'BUG 8707
                        DD9 = AddDelimiter & ""

                        DD10 = Trim(sheet.Cells(r, 2).DisplayText) & AddDelimiter()
                        DD11 = AddDelimiter & ""
                        DD12 = AddZero(Trim(sheet.Cells(r, 3).DisplayText), 10) & AddDelimiter()
                        Dim SplitstreetNo As String = Trim(sheet.Cells(r, 4).DisplayText)

                        Dim SplitTab As String = vbTab
                        Dim StringToReplace As String = ""

                        Dim SplitNewLine As String = vbLf

                        Dim SplitFirst As String = xplace(SplitstreetNo, SplitTab, StringToReplace)

                        Dim SplitSecond As String = xplace(SplitFirst, SplitNewLine, "")

                        Dim SplitLine As String = vbCr

                        arr = Split(xplace(SplitSecond, SplitLine, ""), " ", -1, CompareMethod.Text)
                        SplitAddress = ""
                        For iter = 0 To UBound(arr)
                            SplitAddress = SplitAddress & Space(1) & arr(iter)
                        Next
                        SplitAddress = Trim(SplitAddress)
                        DD13 = xplace(xplace(xplace(Trim(SplitAddress), vbTab, ""), vbLf, ""), vbCr, "") & AddDelimiter()

                        ' Matching records take their amounts from columns 10 to 13 and 15, and
                        ' DD21 stays empty.
                        DD14 = FormatNumber(Trim(sheet.Cells(r, 10).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                        DD15 = FormatNumber(Trim(sheet.Cells(r, 11).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                        DD16 = FormatNumber(Trim(sheet.Cells(r, 12).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                        DD17 = FormatNumber(Trim(sheet.Cells(r, 13).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                        DD18 = AddDelimiter & ""

                        DD19 = FormatNumber(Trim(sheet.Cells(r, 15).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                        DD20 = AddDelimiter & ""
                        DD21 = AddDelimiter & ""
                        DD22 = FormatNumber(Trim(sheet.Cells(r, 5).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()

                        'Code Added because system not running in marathi language
                        Dim sdatedd As String = CDate(sheet.Cells(r, 6).DisplayText).ToString("ddMMyyyy")
                        DD23 = xplace(xplace(xplace(sdatedd, "/", ""), "\", ""), "-", "") & AddDelimiter()
                        Dim SDD24 As String
                        ' Unlike the nil branch, column 14 is converted without a blank check, so
                        ' a blank or unparsable date throws and reaches the handler below.
                        SDD24 = CDate(sheet.Cells(r, 14).DisplayText).ToString("ddMMyyyy")
                        DD24 = xplace(xplace(xplace(SDD24, "/", ""), "\", ""), "-", "") & AddDelimiter()
                        DD25 = AddDelimiter & ""
                        ' The positive amount in column 8 is written with four decimals, so 2500
                        ' becomes "2500.0000".
                        DD26 = FormatNumber(Trim(sheet.Cells(r, 8).DisplayText), 4, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                        DD27 = AddDelimiter & ""
                        If AccYear > 2012 Then
                            DD28 = AddDelimiter & ""
                        Else
                            DD28 = Trim(sheet.Cells(r, 7).DisplayText) & AddDelimiter()
                        End If

                        DD29 = AddDelimiter & ""
                        DD30 = Trim(sheet.Cells(r, 19).DisplayText) & AddDelimiter()
                        DD31 = AddDelimiter & ""
                        DD32 = AddDelimiter & ""

                        '9340
                        DD33 = ""
                        If AccYear < 2013 Then

                            DD33 = AddDelimiter & ""
                            DD34 = AddDelimiter & ""
                            DD35 = AddDelimiter & ""
                            DD36 = AddDelimiter & ""
                            DD37 = AddDelimiter & ""
                            DD38 = AddDelimiter & ""

                        Else
                            ' From 2013 on, DD33 holds column 0 after getSectionCodeFY2013 and
                            ' DD34 comes from column 20; earlier years leave DD33 to DD38 empty.
                            DD33 = Trim(getSectionCodeFY2013(sheet.Cells(r, 0).DisplayText)) & AddDelimiter()
                            DD34 = Trim(sheet.Cells(r, 20).DisplayText) & AddDelimiter()
                            DD35 = AddDelimiter & ""
                            DD36 = AddDelimiter & ""
                            DD37 = AddDelimiter & ""
                            DD38 = AddDelimiter & ""
                        End If


                        DD39 = AddDelimiter & ""
                        DD40 = AddDelimiter & ""
                        DD41 = AddDelimiter & ""
                        DD42 = AddDelimiter & ""

                        ' All 42 fields are joined in order, and the whole line goes through
                        ' xplace with tab, LF and CR, each with an empty replacement, before one
                        ' Environment.NewLine ends it, so each record stays on one line.
                        sb.Append(xplace(xplace(xplace(DD1 & DD2 & DD3 & DD4 & DD5 & DD6 & DD7 & DD8 & DD9 & DD10 & _
                                  DD11 & DD12 & DD13 & DD14 & DD15 & DD16 & DD17 & _
                                  DD18 & DD19 & DD20 & DD21 & DD22 & DD23 & DD24 & _
                                  DD25 & DD26 & DD27 & DD28 & DD29 & DD30 & DD31 & _
                                  DD32 & DD33 & DD34 & DD35 & DD36 & DD37 & DD38 & _
                                  DD39 & DD40 & DD41 & DD42, vbTab, ""), vbLf, ""), vbCr, "") & Environment.NewLine)
                        iLineCount = iLineCount + 1
                        i += 1
                        dlDeducteeCount = i
                    End If
                End If
            Next
            ' Only matching records are returned; nil records are kept only in aNilChallan.
            setNILDeducteeInfo27EQ = sb.ToString
        Catch ex As Exception
            ' On any error the message is shown and the error is passed on to the caller.
            MsgBox(ex.Message.ToString)
            Throw
        End Try
    End Function

End Class
