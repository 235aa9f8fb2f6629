' Holds form-level state for nil-challan records, plus helpers that turn a quarter code into that
' quarter's closing date and count the distinct sections among those records. The aNilChallan
' array is the shared input: each element carries DD1 to DD42 as pre-delimited field text and DD44
' as a section key. CountNillSection reads only the DD44 keys. The conditionally compiled
' setTotalChallan shows the intended flow: one CD line per challan section, followed by the
' nil-challan records that belong to it, with running line and challan numbers stamped into each
' record.
Imports DevExpress.Spreadsheet
Imports WatiN.Core
Imports System.Text

Imports DevExpress.XtraSpreadsheet.Commands
Imports System.Security.AccessControl
Imports System.IO
Imports System.ServiceProcess
Imports System.Data.OleDb
Imports System.Web

Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Linq

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' CountNillSection uses this form-level field as its inner loop counter, so each call
    ''' overwrites whatever value it held.
    ''' </summary>
    Dim j As Integer
    ''' <summary>
    ''' Each element carries its record fields DD1 to DD42 already joined to delimiters, plus DD44
    ''' holding the section it belongs to. DD1, DD4 and DD5 are overwritten with line numbers when
    ''' the record is written out.
    ''' </summary>
    Dim aNilChallan() As mdlData.dtNilChallan
    Dim DD1, DD2, DD3, DD4, DD5, DD6, DD7, DD8, DD9, DD10, DD11, DD12, DD13, DD14, DD15, DD16, DD17, DD18, DD19, DD20, DD21, DD22, DD23, DD24, DD25, DD26, DD27, DD28, DD29, DD30, DD31, DD32, DD33, DD34, DD35, DD36, DD37, DD38, DD39, DD40, DD41, DD42 As String
    Dim DD44 As String

    ' Duplicate method, left out of the build: the built copy is setTotalChallan in Frm_ExcelUtility.TotalChallan.vb.
#If False Then
    ''' <summary>
    ''' totalChallan sets how many CD lines are built, and strSection must hold at least that many
    ''' entries, indexed from zero. iLineCount and iChallanLine are the numbers stamped on the first
    ''' CD line, and they advance as lines are emitted.
    ''' </summary>
    Private Function setTotalChallan(ByVal totalChallan As Double, ByRef strSection() As String, Optional ByVal iLineCount As Double = 0, Optional ByVal iChallanLine As Double = 0, Optional ByVal savewhere As String = "", Optional ByVal BH As String = "") As String
        ' Any failing statement is skipped and execution continues, so a bad cell or conversion
        ' leaves that field empty or stale rather than stopping the build.
        On Error Resume Next

        Dim fso As New Scripting.FileSystemObject
        Dim i As Double
        Dim sBuildString As New Text.StringBuilder


        Dim DD1, DD2, DD3, DD4, DD5, DD6, DD7, DD8, DD9, DD10, DD11, DD12, DD13, DD14, DD15, DD16, DD17, DD18, DD19, DD20, DD21, DD22, DD23, DD24, DD25, DD26, DD27, DD28, DD29, DD30, DD31, DD32, DD33, DD34, DD35 As Object
        ' Each pass writes one CD line and then the nil-challan records attached to it, so the
        ' output interleaves challans with their nil records.
        For i = 1 To totalChallan
            DD1 = iLineCount & AddDelimiter()
            DD2 = "CD" & AddDelimiter()  'Record Type
            DD3 = BH & AddDelimiter()  ' Batch No. of the CD Record in the correction file with which original CD Record is being corrected
            DD4 = iChallanLine & AddDelimiter()
            ' The deductee count comes from the section at the same position, shifted by one
            ' because strSection is zero-based.
            DD5 = getTotalDeducteeforChallan(strSection(i - 1)) & AddDelimiter()  ' total number of deductees against the Challan
            DD6 = "Y" & AddDelimiter()
            DD7 = AddDelimiter() & ""    'Remains Blank
            DD8 = AddDelimiter() & ""
            DD9 = AddDelimiter() & ""  'Remains Blank
            DD10 = AddDelimiter() & "" : DD11 = AddDelimiter() & "" : DD12 = AddDelimiter() & "" : DD13 = AddDelimiter() & "" : DD14 = AddDelimiter() & "" : DD15 = AddDelimiter() & "" : DD16 = AddDelimiter() & "" : DD17 = AddDelimiter() & ""  'Remains Blank
            ' For 24Q the date field is derived from the quarter code; for other forms it is read
            ' from deductor cell (30,1).
            If FormName = "24Q" Then
                Dim strDD16, strReplace, StrNew As String
                ' The result is passed through xplace once for each of slash, backslash, dash, tab
                ' and carriage return, each paired with an empty string. For Q1 of 2012 the base
                ' text is 30/06/2012.
                strDD16 = Format(Trim(getQuarterTo(nQuarter)), "ddMMyyyy") : strReplace = "/" : StrNew = ""
                strDD16 = xplace(strDD16, strReplace, StrNew)
                strReplace = "\" : StrNew = ""
                strDD16 = xplace(strDD16, strReplace, StrNew)
                strReplace = "-" : StrNew = ""
                strDD16 = xplace(strDD16, strReplace, StrNew)
                strReplace = vbTab : StrNew = ""
                strDD16 = xplace(strDD16, strReplace, StrNew)
                strReplace = vbCr : StrNew = ""
                DD18 = xplace(strDD16, strReplace, StrNew) & AddDelimiter()

                DD19 = AddDelimiter() & "" : DD20 = AddDelimiter() & ""
                If CDbl(AccYear) < 2013 Then
                    ' Because Or does not short-circuit, GetCompTypeCode runs all eight times.
                    ' Codes K, M, P, T, J, B, Q or F give 92B, and any other code gives 92A.
                    DD21 = IIf(Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString))) = "K" Or _
                               Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString))) = "M" Or _
                               Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString))) = "P" Or _
                               Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString))) = "T" Or _
                               Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString))) = "J" Or _
                               Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString))) = "B" Or _
                               Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString))) = "Q" Or _
                               Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString))) = "F", "92B", "92A") & AddDelimiter()
                Else
                    DD21 = AddDelimiter() & ""
                End If
            Else
                Dim strDD16, strReplace, StrNew As String
                ' DisplayText must parse as a date through CDate; otherwise the error is skipped
                ' under Resume Next.
                strDD16 = CDate(sheetDeductor.Cells(30, 1).DisplayText).ToString("ddMMyyyy") : strReplace = "/" : StrNew = ""
                strDD16 = xplace(strDD16, strReplace, StrNew)
                strReplace = "\" : StrNew = ""
                strDD16 = xplace(strDD16, strReplace, StrNew)
                strReplace = "-" : StrNew = ""
                DD18 = xplace(strDD16, strReplace, StrNew) & AddDelimiter()

                DD19 = AddDelimiter() & "" : DD20 = AddDelimiter() & ""
                ' Up to 2012 the section code of the current challan fills DD21; from 2013 it is
                ' left blank.
                If CDbl(AccYear) > 2012 Then
                    DD21 = AddDelimiter() & ""
                Else
                    DD21 = Trim(getSectionCode(strSection(i - 1))) & AddDelimiter()
                End If
            End If

            ' The amount fields are fixed at 0.00, since these lines carry no tax amounts.
            DD22 = Trim("0.00") & AddDelimiter() : DD23 = Trim("0.00") & AddDelimiter() : DD24 = Trim("0.00") & AddDelimiter() : DD25 = Trim("0.00") & AddDelimiter() : DD26 = Trim("0.00") & AddDelimiter() : DD27 = Trim("0.00") & AddDelimiter()
            DD28 = AddDelimiter() & ""

            DD29 = Trim("0.00") & AddDelimiter() : DD30 = Trim("0.00") & AddDelimiter() : DD31 = Trim("0.00") & AddDelimiter() : DD32 = Trim("0.00") & AddDelimiter() : DD33 = Trim("0.00") & AddDelimiter() : DD34 = Trim("0.00") & AddDelimiter() : DD35 = Trim("0.00") & AddDelimiter()
            CD36 = AddDelimiter() & "" : CD37 = AddDelimiter() & "" : CD38 = AddDelimiter() & ""
            CD39 = ""
            ' From 2012 CD39 carries 0.00, and before that it is blank.
            If CDbl(AccYear) > 2011 Then
                CD39 = Trim("0.00") & AddDelimiter()
                CD40 = AddDelimiter() & ""
            Else
                CD39 = AddDelimiter() & ""
                CD40 = AddDelimiter() & ""
            End If


            '2011-2012
            If CDbl(AccYear) > 2011 Then
                ' Years after 2011 write 40 fields including CD40.
                sBuildString.Append(DD1 & DD2 & DD3 & DD4 & DD5 & DD6 & DD7 & DD8 & DD9 & DD10 & DD11 & DD12 & DD13 & DD14 & DD15 & DD16 & DD17 & DD18 & DD19 & DD20 & _
                                  DD21 & DD22 & DD23 & DD24 & DD25 & DD26 & DD27 & DD28 & DD29 & DD30 & DD31 & DD32 & DD33 & DD34 & DD35 & CD36 & CD37 & CD38 & CD39 & CD40 & Environment.NewLine)
            ElseIf (CDbl(AccYear) > 2010 And CDbl(AccYear) < 2013) Then
                ' Only years above 2010 and up to 2011 reach here, because later years take the
                ' branch above; the line ends at CD39 with no CD40.
                sBuildString.Append(DD1 & DD2 & DD3 & DD4 & DD5 & DD6 & DD7 & DD8 & DD9 & DD10 & DD11 & DD12 & DD13 & DD14 & DD15 & DD16 & DD17 & DD18 & DD19 & DD20 & _
                                  DD21 & DD22 & DD23 & DD24 & DD25 & DD26 & DD27 & DD28 & DD29 & DD30 & DD31 & DD32 & DD33 & DD34 & DD35 & CD36 & CD37 & CD38 & CD39 & Environment.NewLine)
            End If


            'Nill Challan part
            Dim totalNillChallan, iX As Double
            totalNillChallan = 0
            ' For 24Q every nil record follows each challan. Other forms emit only records whose
            ' DD44 matches the current section, compared trimmed and case-insensitively.
            If FormName = "24Q" Then

                For iX = 0 To UBound(aNilChallan)
                    totalNillChallan = totalNillChallan + 1
                    iLineCount = iLineCount + 1
                    aNilChallan(iX).DD1 = iLineCount & AddDelimiter()
                    aNilChallan(iX).DD4 = iChallanLine & AddDelimiter()
                    aNilChallan(iX).DD5 = totalNillChallan & AddDelimiter()
                    Dim sBuildString_Nill As String
                    sBuildString_Nill = aNilChallan(iX).DD1 & aNilChallan(iX).DD2 & aNilChallan(iX).DD3 & aNilChallan(iX).DD4 & aNilChallan(iX).DD5 & aNilChallan(iX).DD6 & aNilChallan(iX).DD7 & aNilChallan(iX).DD8 & aNilChallan(iX).DD9 & aNilChallan(iX).DD10 & aNilChallan(iX).DD11 & aNilChallan(iX).DD12 & aNilChallan(iX).DD13 & aNilChallan(iX).DD14 & aNilChallan(iX).DD15
                    sBuildString_Nill = sBuildString_Nill & aNilChallan(iX).DD16 & aNilChallan(iX).DD17 & aNilChallan(iX).DD18 & aNilChallan(iX).DD19 & aNilChallan(iX).DD20 & aNilChallan(iX).DD21 & aNilChallan(iX).DD22 & aNilChallan(iX).DD23 & aNilChallan(iX).DD24 & aNilChallan(iX).DD25 & aNilChallan(iX).DD26 & aNilChallan(iX).DD27 & aNilChallan(iX).DD28 & aNilChallan(iX).DD29 & aNilChallan(iX).DD30
                    sBuildString_Nill = sBuildString_Nill & aNilChallan(iX).DD31 & aNilChallan(iX).DD32 & aNilChallan(iX).DD33 & aNilChallan(iX).DD34 & aNilChallan(iX).DD35 & aNilChallan(iX).DD36 & aNilChallan(iX).DD37 & aNilChallan(iX).DD38 & aNilChallan(iX).DD39 & aNilChallan(iX).DD40 & aNilChallan(iX).DD41 & aNilChallan(iX).DD42 & System.Environment.NewLine
                    sBuildString.Append(sBuildString_Nill)

                Next iX

            Else

                For iX = 0 To UBound(aNilChallan)
                    If UCase(Trim(strSection(i - 1))) = UCase(Trim(aNilChallan(iX).DD44)) Then
                        totalNillChallan = totalNillChallan + 1
                        iLineCount = iLineCount + 1
                        aNilChallan(iX).DD1 = iLineCount & AddDelimiter()
                        aNilChallan(iX).DD4 = iChallanLine & AddDelimiter()
                        aNilChallan(iX).DD5 = totalNillChallan & AddDelimiter()
                        Dim sBuildString_Nill As String
                        sBuildString_Nill = aNilChallan(iX).DD1 & aNilChallan(iX).DD2 & aNilChallan(iX).DD3 & aNilChallan(iX).DD4 & aNilChallan(iX).DD5 & aNilChallan(iX).DD6 & aNilChallan(iX).DD7 & aNilChallan(iX).DD8 & aNilChallan(iX).DD9 & aNilChallan(iX).DD10 & aNilChallan(iX).DD11 & aNilChallan(iX).DD12 & aNilChallan(iX).DD13 & aNilChallan(iX).DD14 & aNilChallan(iX).DD15
                        sBuildString_Nill = sBuildString_Nill & aNilChallan(iX).DD16 & aNilChallan(iX).DD17 & aNilChallan(iX).DD18 & aNilChallan(iX).DD19 & aNilChallan(iX).DD20 & aNilChallan(iX).DD21 & aNilChallan(iX).DD22 & aNilChallan(iX).DD23 & aNilChallan(iX).DD24 & aNilChallan(iX).DD25 & aNilChallan(iX).DD26 & aNilChallan(iX).DD27 & aNilChallan(iX).DD28 & aNilChallan(iX).DD29 & aNilChallan(iX).DD30
                        sBuildString_Nill = sBuildString_Nill & aNilChallan(iX).DD31 & aNilChallan(iX).DD32 & aNilChallan(iX).DD33 & aNilChallan(iX).DD34 & aNilChallan(iX).DD35 & aNilChallan(iX).DD36 & aNilChallan(iX).DD37 & aNilChallan(iX).DD38 & aNilChallan(iX).DD39 & aNilChallan(iX).DD40 & aNilChallan(iX).DD41 & aNilChallan(iX).DD42 & System.Environment.NewLine
                        sBuildString.Append(sBuildString_Nill)
                    End If
                Next iX
            End If

            ' Continuing the example, the next CD line gets number 8, and the challan number moves
            ' up by one.
            iLineCount = iLineCount + 1
            iChallanLine = iChallanLine + 1

        Next
        Return sBuildString.ToString

    End Function
#End If
    ''' <summary>
    ''' Q1, Q2 and Q3 map to 30 June, 30 September and 31 December of AccYear, compared trimmed and
    ''' case-insensitively. Any other input, including Q4 or an empty string, falls through to 31
    ''' March of the next year.
    ''' </summary>
    Private Function getQuarterTo(ByVal strvalue As String) As String
        ' If an error occurs, the function returns Nothing instead of raising.
        On Error Resume Next
        If UCase(Trim(strvalue)) = "Q1" Then
            getQuarterTo = "30/06/" & AccYear
        ElseIf UCase(Trim(strvalue)) = "Q2" Then
            getQuarterTo = "30/09/" & AccYear
        ElseIf UCase(Trim(strvalue)) = "Q3" Then
            getQuarterTo = "31/12/" & AccYear
        Else
            ' Val(AccYear) + 1 is evaluated before the concatenation, so an AccYear of 2012 gives
            ' 31/03/2013.
            getQuarterTo = "31/03/" & Val(AccYear) + 1
        End If

    End Function
    ''' <summary>
    ''' Counts distinct non-empty DD44 section keys across aNilChallan. Example: keys 192A, 194c and
    ''' "192a " normalise to 192A, 194C and 192A, and the third is blanked as a repeat, giving 2.
    ''' </summary>
    Private Function CountNillSection() As Double

        Dim TempChallan(0), DDCheck As String
        Dim TotalCount As Double
        Try
            ' Keys are copied trimmed and upper-cased, growing the array one slot per record, so
            ' the comparisons below ignore case and padding.
            For i = 0 To UBound(aNilChallan)
                ReDim Preserve TempChallan(i)
                TempChallan(i) = UCase(Trim(aNilChallan(i).DD44))
            Next i
            TotalCount = 0

            For i = 0 To UBound(aNilChallan)
                ' When a later entry repeats an earlier key, the later copy is blanked and only
                ' the first occurrence survives; either branch of the inner test blanks it.
                For j = i + 1 To UBound(aNilChallan)
                    If TempChallan(j) = TempChallan(i) Then
                        If j < UBound(aNilChallan) Then
                            TempChallan(j) = ""
                        Else
                            TempChallan(j) = ""
                        End If

                    End If

                Next j
            Next i

            ' Blank keys, whether blanked as duplicates or empty in the data, are not counted.
            For i = 0 To UBound(aNilChallan)
                If Len(TempChallan(i)) > 0 Then
                    TotalCount = TotalCount + 1
                End If
            Next i
            Return TotalCount
        Catch ex As Exception
            MsgBox(ex.Message.ToString)
        End Try
    End Function

End Class
