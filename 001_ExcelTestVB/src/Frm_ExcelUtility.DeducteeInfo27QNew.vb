' Turns the rows of the class-level worksheet `sheet` into text lines of delimiter-joined fields,
' each tagged "DD", and returns them as one string. Two kinds of row are written. Rows whose
' column 8 value is zero or less are stored in the shared `aNilChallan` array and emitted. Rows
' with a positive value are emitted only when column 18 equals the requested `iChallanSeqNo`, and
' they are built through class-level `DD1`–`DD42` fields. Which optional fields are filled depends
' on the shared `AccYear`. The method also updates the shared counters `iNilChallan`,
' `dlDeducteeNo` and `dlDeducteeCount`, the flag `isChallanWithNil`, and the caller's `bAbondon`.
Imports BrasatiaDownload
Imports DevExpress.XtraSpreadsheet.Commands
Imports System.Math
Imports DevExpress.Spreadsheet

Imports System.Text
Imports System.Environment
Imports System.Net.Http
Imports Newtonsoft.Json.Linq
Imports System.Web.Script.Serialization
Imports RegistrationCommn


Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

#Region "Form 27Q"

    ''' <summary>
    ''' Builds the lines for one `iChallanSeqNo`, numbering them from `iLineCount`. `iLineCount` is
    ''' ByVal, so the numbers handed out here do not reach the caller; `bAbondon` is the only value
    ''' passed back by reference. Non-positive rows are taken on every call in which `isNilChallan`
    ''' is False, whatever `iChallanSeqNo` is. The `BH3` and `CD4` arguments are copied into every
    ''' line as fields 3 and 4.
    ''' </summary>
    Private Function setDeducteeInfo27QNew(ByVal intDeducteeNo As Double, ByVal iChallanSeqNo As Double, Optional ByVal BH3 As String = "", Optional ByVal CD4 As String = "", Optional ByVal iLineCount As Double = 0, Optional ByRef bAbondon As Boolean = False, Optional ByVal isNilChallan As Boolean = False) As String
        Try
            Dim strSplit As Object
            Dim j As Integer
            Dim c As Double
            Dim bNilChallanFound As Boolean
            Dim iChallanNo As Integer
            Dim ii As Double
            Dim ChallanStr As String



            iChallanNo = Val(Replace(CD4, "^", ""))
            j = 0
            Dim strPANMatch As String = ""
            Dim st As StringBuilder = New StringBuilder()
            ' `c` is the running position of a line within this call and starts at 1. Both kinds
            ' of row advance it, so after k written rows it holds k + 1.
            c = 1
            Dim fso As New Scripting.FileSystemObject
            Dim iRowcount As Integer
            ' `BottomRowIndex` is the zero-based index of the last used row, so the loop's upper
            ' bound includes that row.
            iRowcount = sheet.GetDataRange.BottomRowIndex
            ' `j` only feeds the progress text shown by `StartWaiting`.
            j = iLineCount 'filerow
            Dim vDeductee_Name As String
            ' Rows 0 and 1 are never read; data is taken from row index 2 onward.
            For r = 2 To iRowcount
                ' `Val` gives 0 for blank or non-numeric text, so an empty column 8 counts as zero
                ' and the row enters this branch. When `isNilChallan` is False, the second clause
                ' is always true.
                If Val(sheet.Cells(r, 8).DisplayText & "") <= 0 And (Not isNilChallan Or bNilChallanFound) Then
                    ' The end-of-data test is repeated here so that a blank row is not stored in
                    ' `aNilChallan` before the general check further down exits the loop.
                    If sheet.Cells(r, 0).DisplayText.Trim = "" And sheet.Cells(r, 4).DisplayText.Trim = "" Then
                        Exit For
                    End If
                    ' Sets shared flags that tell other code this sheet held at least one
                    ' non-positive row.
                    isChallanWithNil = True
                    bNilChallanFound = True


                    StartWaiting("Line No :" & j)
                    j += 1
                    ' `ReDim Preserve` grows the shared array so that index `iNilChallan` exists
                    ' and keeps earlier entries. Because `iNilChallan` is only ever increased,
                    ' entries pile up across calls.
                    ReDim Preserve aNilChallan(iNilChallan)
                    aNilChallan(iNilChallan).DD1 = iLineCount & AddDelimiter()
                    aNilChallan(iNilChallan).DD2 = "DD" & AddDelimiter()
                    aNilChallan(iNilChallan).DD3 = BH3 & AddDelimiter()
                    ' `CD4` is stored without `AddDelimiter`, unlike its neighbours, so any
                    ' separator after field 4 must already be part of `CD4`.
                    aNilChallan(iNilChallan).DD4 = CD4
                    aNilChallan(iNilChallan).DD5 = c & AddDelimiter()
                    aNilChallan(iNilChallan).DD6 = "O" & AddDelimiter()
                    aNilChallan(iNilChallan).DD7 = AddDelimiter() & ""
                    aNilChallan(iNilChallan).DD8 = Trim(sheet.Cells(r, 1).DisplayText) & AddDelimiter()
                    aNilChallan(iNilChallan).DD9 = AddDelimiter() & ""
                    aNilChallan(iNilChallan).DD10 = Trim(sheet.Cells(r, 2).DisplayText) & AddDelimiter()
                    aNilChallan(iNilChallan).DD11 = AddDelimiter() & ""
                    aNilChallan(iNilChallan).DD12 = AddZero(Trim(sheet.Cells(r, 3).DisplayText), 10) & AddDelimiter()

                    ' The name in column 4 is passed through `xplace` for tab, LF and CR with an
                    ' empty replacement, then split on single spaces. The loop below rejoins the
                    ' pieces with one space each and trims the result. Because `Split` yields an
                    ' empty element between two adjacent spaces, "A  B" comes back as "A  B".
                    strSplit = Split(xplace(xplace(xplace(Trim(sheet.Cells(r, 4).DisplayText), vbTab, ""), vbLf, ""), vbCr, ""), " ", -1, CompareMethod.Text)
                    strPANMatch = ""
                    ' Column 2 is kept for the address test below, where it is compared with three
                    ' fixed marker texts.
                    strPANMatch = DBNullToStr(sheet.Cells(r, 2).DisplayText)
                    vDeductee_Name = ""
                    For ii = 0 To UBound(strSplit)
                        vDeductee_Name = vDeductee_Name & Space(1) & strSplit(ii)
                    Next ii
                    vDeductee_Name = Trim(vDeductee_Name)
                    aNilChallan(iNilChallan).DD13 = xplace(xplace(xplace(Trim(vDeductee_Name), vbTab, ""), vbLf, ""), vbCr, "") & AddDelimiter()


                    ' `FormatNumber` gives two decimals with a leading zero, no parentheses for
                    ' negatives and no digit grouping. For example, ".5" becomes "0.50" and
                    ' "1234.5" becomes "1234.50". Blank or non-numeric text throws, which ends the
                    ' whole method in the Catch.
                    aNilChallan(iNilChallan).DD14 = FormatNumber(Trim(sheet.Cells(r, 10).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                    aNilChallan(iNilChallan).DD15 = FormatNumber(Trim(sheet.Cells(r, 11).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                    aNilChallan(iNilChallan).DD16 = FormatNumber(Trim(sheet.Cells(r, 12).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                    aNilChallan(iNilChallan).DD17 = FormatNumber(Trim(sheet.Cells(r, 13).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                    aNilChallan(iNilChallan).DD18 = AddDelimiter() & ""
                    aNilChallan(iNilChallan).DD19 = FormatNumber(Trim(sheet.Cells(r, 15).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                    aNilChallan(iNilChallan).DD20 = AddDelimiter() & ""
                    aNilChallan(iNilChallan).DD21 = AddDelimiter() & ""
                    aNilChallan(iNilChallan).DD22 = FormatNumber(Trim(sheet.Cells(r, 5).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                    Dim Remittance_Date As String
                    ' `CDate` parses the displayed text using the current culture. The "ddMMyyyy"
                    ' format then yields eight digits, for example 5 March 2016 becomes
                    ' "05032016".
                    Remittance_Date = CDate(sheet.Cells(r, 6).DisplayText).ToString("ddMMyyyy")
                    aNilChallan(iNilChallan).DD23 = xplace(xplace(xplace(Remittance_Date, "/", ""), "\", ""), "-", "") & AddDelimiter()
                    ' In this branch the column 14 date is optional and an empty cell leaves field
                    ' 24 blank. The positive-row branch below converts column 14 without this
                    ' check.
                    If sheet.Cells(r, 14).DisplayText.ToString <> "" Then
                        Dim Date_of_Deposit As String
                        Date_of_Deposit = CDate(sheet.Cells(r, 14).DisplayText).ToString("ddMMyyyy")
                        aNilChallan(iNilChallan).DD24 = xplace(xplace(xplace(Date_of_Deposit, "/", ""), "\", ""), "-", "") & AddDelimiter()
                    Else
                        aNilChallan(iNilChallan).DD24 = AddDelimiter() & ""
                    End If

                    aNilChallan(iNilChallan).DD25 = AddDelimiter() & ""
                    ' Column 8 is written with four decimals, so a row holding "0" yields
                    ' "0.0000".
                    aNilChallan(iNilChallan).DD26 = FormatNumber(Trim(sheet.Cells(r, 8).DisplayText), 4, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                    aNilChallan(iNilChallan).DD27 = AddDelimiter() & ""
                    ' For `AccYear` 2013 and later, field 28 is left empty. For earlier years it
                    ' carries column 7.
                    If AccYear > 2012 Then
                        aNilChallan(iNilChallan).DD28 = AddDelimiter() & ""
                    Else
                        aNilChallan(iNilChallan).DD28 = Trim(sheet.Cells(r, 7).DisplayText) & AddDelimiter()
                    End If

                    aNilChallan(iNilChallan).DD29 = AddDelimiter() & ""
                    aNilChallan(iNilChallan).DD30 = Trim(sheet.Cells(r, 19).DisplayText) & AddDelimiter()
                    aNilChallan(iNilChallan).DD31 = AddDelimiter() & ""
                    aNilChallan(iNilChallan).DD32 = AddDelimiter() & ""
                    DD33 = ""
                    ' `DD44` keeps the raw column 0 text on the entry, but it is not part of the
                    ' line concatenated below.
                    aNilChallan(iNilChallan).DD44 = Trim(sheet.Cells(r, 0).DisplayText) & ""
                    If AccYear > 2012 Then
                        ' Fields 33 to 38 come from columns 0 and 20–24. Columns 0, 22 and 24 are
                        ' first mapped through `getSectionCode27`, `getRemittanceCode` and
                        ' `getCountryCode`.
                        aNilChallan(iNilChallan).DD33 = Trim(getSectionCode27(sheet.Cells(r, 0).DisplayText)) & AddDelimiter()
                        aNilChallan(iNilChallan).DD34 = Trim(sheet.Cells(r, 20).DisplayText) & AddDelimiter()
                        aNilChallan(iNilChallan).DD35 = Trim(sheet.Cells(r, 21).DisplayText) & AddDelimiter()
                        aNilChallan(iNilChallan).DD36 = getRemittanceCode(Trim(sheet.Cells(r, 22).DisplayText)) & AddDelimiter()
                        aNilChallan(iNilChallan).DD37 = Trim(sheet.Cells(r, 23).DisplayText) & AddDelimiter()
                        aNilChallan(iNilChallan).DD38 = getCountryCode(Trim(sheet.Cells(r, 24).DisplayText)) & AddDelimiter()
                        Dim vAddress As String
                        ' For `AccYear` 2013 to 2015, this block is skipped and fields 39 to 42 of
                        ' the new entry are not assigned here.
                        If AccYear >= 2016 Then
                            vAddress = ""

                            ' The address is built from columns 25 to 31, uppercased. Trimming
                            ' after each append means an empty cell adds no extra space: "12 main
                            ' st", "" and "pune" give "12 MAIN ST PUNE".
                            vAddress = Trim(UCase(DBNullToStr(sheet.Cells(r, 25).DisplayText))) & ""
                            vAddress = Trim(vAddress)
                            vAddress = vAddress & " " & Trim(UCase(DBNullToStr(sheet.Cells(r, 26).DisplayText)))
                            vAddress = Trim(vAddress)
                            vAddress = vAddress & " " & Trim(UCase(DBNullToStr(sheet.Cells(r, 27).DisplayText)))
                            vAddress = Trim(vAddress)
                            vAddress = vAddress & " " & Trim(UCase(DBNullToStr(sheet.Cells(r, 28).DisplayText)))
                            vAddress = Trim(vAddress)
                            vAddress = vAddress & " " & Trim(UCase(DBNullToStr(sheet.Cells(r, 29).DisplayText)))
                            vAddress = Trim(vAddress)
                            vAddress = vAddress & " " & Trim(UCase(DBNullToStr(sheet.Cells(r, 30).DisplayText)))
                            vAddress = Trim(vAddress)
                            vAddress = vAddress & " " & Trim(UCase(DBNullToStr(sheet.Cells(r, 31).DisplayText)))
                            vAddress = Trim(vAddress)
                            ' The extra fields are filled only when column 8 is below 20 and
                            ' column 2 holds exactly one of the three marker texts. For example,
                            ' "PANNOTAVBL" with column 8 at "10" fills them, while the same row
                            ' with "20" leaves all four blank.
                            If AccYear >= 2016 And Val(sheet.Cells(r, 8).DisplayText) < 20 And (Trim(strPANMatch) = "PANNOTAVBL" Or Trim(strPANMatch) = "PANINVALID" Or Trim(strPANMatch) = "PANAPPLIED") Then
                                aNilChallan(iNilChallan).DD39 = Trim(UCase(DBNullToStr(sheet.Cells(r, 34).DisplayText))) & AddDelimiter()

                                aNilChallan(iNilChallan).DD40 = Trim(UCase(DBNullToStr(sheet.Cells(r, 35).DisplayText))) & AddDelimiter()
                                aNilChallan(iNilChallan).DD41 = vAddress & AddDelimiter()
                                aNilChallan(iNilChallan).DD42 = Trim(UCase(DBNullToStr(sheet.Cells(r, 36).DisplayText))) & AddDelimiter()
                            Else
                                aNilChallan(iNilChallan).DD39 = AddDelimiter() & ""
                                aNilChallan(iNilChallan).DD40 = AddDelimiter() & ""
                                aNilChallan(iNilChallan).DD41 = AddDelimiter() & ""
                                aNilChallan(iNilChallan).DD42 = AddDelimiter() & ""
                            End If
                        End If
                    End If

                    ' Before 2013, fields 33 to 42 are all written as empty fields. This
                    ' overwrites anything set above, so each line keeps the same field count.
                    If AccYear < 2013 Then
                        aNilChallan(iNilChallan).DD33 = AddDelimiter() & ""
                        aNilChallan(iNilChallan).DD34 = AddDelimiter() & ""
                        aNilChallan(iNilChallan).DD35 = AddDelimiter() & ""
                        aNilChallan(iNilChallan).DD36 = AddDelimiter() & ""
                        aNilChallan(iNilChallan).DD37 = AddDelimiter() & ""
                        aNilChallan(iNilChallan).DD38 = AddDelimiter() & ""
                        aNilChallan(iNilChallan).DD39 = AddDelimiter() & ""
                        aNilChallan(iNilChallan).DD40 = AddDelimiter() & ""
                        aNilChallan(iNilChallan).DD41 = AddDelimiter() & ""
                        aNilChallan(iNilChallan).DD42 = AddDelimiter() & ""
                    End If


                    ' The line is the plain concatenation of fields 1 to 42. Unlike the
                    ' positive-row line, it is not passed through `xplace` afterwards, so only the
                    ' name field has had its tab and line-break characters handled.
                    ChallanStr = aNilChallan(iNilChallan).DD1 & aNilChallan(iNilChallan).DD2 & aNilChallan(iNilChallan).DD3 & aNilChallan(iNilChallan).DD4 & aNilChallan(iNilChallan).DD5 & aNilChallan(iNilChallan).DD6 & aNilChallan(iNilChallan).DD7 & aNilChallan(iNilChallan).DD8 & aNilChallan(iNilChallan).DD9 & aNilChallan(iNilChallan).DD10 & aNilChallan(iNilChallan).DD11 & aNilChallan(iNilChallan).DD12 & aNilChallan(iNilChallan).DD13 & aNilChallan(iNilChallan).DD14 & aNilChallan(iNilChallan).DD15
                    ChallanStr = ChallanStr & aNilChallan(iNilChallan).DD16 & aNilChallan(iNilChallan).DD17 & aNilChallan(iNilChallan).DD18 & aNilChallan(iNilChallan).DD19 & aNilChallan(iNilChallan).DD20 & aNilChallan(iNilChallan).DD21 & aNilChallan(iNilChallan).DD22 & aNilChallan(iNilChallan).DD23 & aNilChallan(iNilChallan).DD24 & aNilChallan(iNilChallan).DD25 & aNilChallan(iNilChallan).DD26 & aNilChallan(iNilChallan).DD27 & aNilChallan(iNilChallan).DD28 & aNilChallan(iNilChallan).DD29 & aNilChallan(iNilChallan).DD30
                    ChallanStr = ChallanStr & aNilChallan(iNilChallan).DD31 & aNilChallan(iNilChallan).DD32 & aNilChallan(iNilChallan).DD33 & aNilChallan(iNilChallan).DD34 & aNilChallan(iNilChallan).DD35 & aNilChallan(iNilChallan).DD36 & aNilChallan(iNilChallan).DD37 & aNilChallan(iNilChallan).DD38 & aNilChallan(iNilChallan).DD39 & aNilChallan(iNilChallan).DD40 & aNilChallan(iNilChallan).DD41 & aNilChallan(iNilChallan).DD42 & Environment.NewLine
                    ' Non-positive and matching positive rows are appended to the same builder in
                    ' sheet order, so the two kinds can interleave.
                    st.Append(ChallanStr)
                    iLineCount += 1
                    c = c + 1
                    ' Moves the shared index past the entry just filled, so the next stored row,
                    ' in this call or a later one, gets a fresh slot.
                    iNilChallan += 1
                End If

                ' A row with a positive column 8 value but 0 or blank in column 18 can only match
                ' an `iChallanSeqNo` of 0. The flag is only ever set to True here, so it stays set
                ' for the caller once any such row is seen.
                If Val(sheet.Cells(r, 18).DisplayText & "") = 0 And Val(sheet.Cells(r, 8).DisplayText & "") > 0 Then
                    bAbondon = True
                End If

                ' The first row with both column 0 and column 4 blank is taken as the end of the
                ' data, and nothing after it is read.
                If sheet.Cells(r, 0).DisplayText.Trim = "" And sheet.Cells(r, 4).DisplayText.Trim = "" Then
                    Exit For
                End If

                If Val(sheet.Cells(r, 8).DisplayText & "") > 0 Then
                    ' A positive row with an empty column 0 also ends the scan, even if later rows
                    ' hold data.
                    If Trim(sheet.Cells(r, 0).DisplayText) = "" Then
                        Exit For
                    End If
                    ' Only rows tagged with the requested sequence number are written. With
                    ' `iChallanSeqNo` = 3, rows whose column 18 reads "3" are taken and all other
                    ' positive rows are skipped on this call.
                    If Val(sheet.Cells(r, 18).DisplayText & "") = iChallanSeqNo Then
                        ' `DD1` to `DD42` are class-level fields shared with the rest of the form.
                        ' Every matching row overwrites them before the line is assembled.
                        DD1 = iLineCount & AddDelimiter()
                        DD2 = "DD" & AddDelimiter()
                        DD3 = BH3 & AddDelimiter()
                        DD4 = CD4
                        DD5 = c & AddDelimiter()
                        DD6 = "O" & AddDelimiter()
                        DD7 = AddDelimiter() & ""
                        DD8 = Trim(sheet.Cells(r, 1).DisplayText) & AddDelimiter()
                        DD9 = AddDelimiter() & ""
                        DD10 = Trim(sheet.Cells(r, 2).DisplayText) & AddDelimiter()
                        DD11 = AddDelimiter() & ""
                        DD12 = AddZero(Trim(sheet.Cells(r, 3).DisplayText), 10) & AddDelimiter()

                        strSplit = Split(xplace(xplace(xplace(Trim(sheet.Cells(r, 4).DisplayText), vbTab, ""), vbLf, ""), vbCr, ""), " ", -1, CompareMethod.Text)
                        strPANMatch = ""
                        strPANMatch = DBNullToStr(sheet.Cells(r, 2).DisplayText)
                        vDeductee_Name = ""
                        For ii = 0 To UBound(strSplit)
                            vDeductee_Name = vDeductee_Name & Space(1) & strSplit(ii)
                        Next ii
                        vDeductee_Name = Trim(vDeductee_Name)
                        DD13 = xplace(xplace(xplace(Trim(vDeductee_Name), vbTab, ""), vbLf, ""), vbCr, "") & AddDelimiter()


                        DD14 = FormatNumber(Trim(sheet.Cells(r, 10).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                        DD15 = FormatNumber(Trim(sheet.Cells(r, 11).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                        DD16 = FormatNumber(Trim(sheet.Cells(r, 12).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                        DD17 = FormatNumber(Trim(sheet.Cells(r, 13).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                        DD18 = AddDelimiter() & ""
                        DD19 = FormatNumber(Trim(sheet.Cells(r, 15).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                        DD20 = AddDelimiter() & ""
                        DD21 = AddDelimiter() & ""
                        DD22 = FormatNumber(Trim(sheet.Cells(r, 5).DisplayText), 2, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                        Dim Remitance_Date As String
                        Remitance_Date = CDate(sheet.Cells(r, 6).DisplayText).ToString("ddMMyyyy")
                        DD23 = xplace(xplace(xplace(Remitance_Date, "/", ""), "\", ""), "-", "") & AddDelimiter()
                        Dim Date_of_Deposit As String
                        ' Unlike the non-positive branch, an empty column 14 reaches `CDate` here
                        ' and throws, ending the method in the Catch.
                        Date_of_Deposit = CDate(sheet.Cells(r, 14).DisplayText).ToString("ddMMyyyy")
                        DD24 = xplace(xplace(xplace(Date_of_Deposit, "/", ""), "\", ""), "-", "") & AddDelimiter()
                        DD25 = AddDelimiter() & ""
                        DD26 = FormatNumber(Trim(sheet.Cells(r, 8).DisplayText), 4, TriState.True, TriState.False, TriState.False) & AddDelimiter()
                        DD27 = AddDelimiter() & ""
                        If AccYear > 2012 Then
                            DD28 = AddDelimiter() & ""
                        Else
                            DD28 = Trim(sheet.Cells(r, 7).DisplayText) & AddDelimiter()
                        End If

                        DD29 = AddDelimiter() & ""
                        DD30 = Trim(sheet.Cells(r, 19).DisplayText) & AddDelimiter()
                        DD31 = AddDelimiter() & ""
                        DD32 = AddDelimiter() & ""
                        DD33 = ""
                        ' Before 2013, fields 33 to 38 are empty. Otherwise they are filled from
                        ' the same columns and lookups as in the non-positive branch.
                        If AccYear < 2013 Then
                            DD33 = AddDelimiter() & ""
                            DD34 = AddDelimiter() & ""
                            DD35 = AddDelimiter() & ""
                            DD36 = AddDelimiter() & ""
                            DD37 = AddDelimiter() & ""
                            DD38 = AddDelimiter() & ""
                        Else
                            DD33 = Trim(getSectionCode27(sheet.Cells(r, 0).DisplayText)) & AddDelimiter()
                            DD34 = Trim(sheet.Cells(r, 20).DisplayText) & AddDelimiter()
                            DD35 = Trim(sheet.Cells(r, 21).DisplayText) & AddDelimiter()
                            DD36 = getRemittanceCode(Trim(sheet.Cells(r, 22).DisplayText)) & AddDelimiter()
                            DD37 = Trim(sheet.Cells(r, 23).DisplayText) & AddDelimiter()
                            DD38 = getCountryCode(Trim(sheet.Cells(r, 24).DisplayText)) & AddDelimiter()
                        End If

                        ' Fields 39 to 42 are only assigned for 2016 and later. For other years
                        ' the line uses whatever those shared fields already hold.
                        If AccYear >= 2016 Then

                            Dim vAddress As String
                            vAddress = ""
                            vAddress = ""
                            vAddress = Trim(UCase(DBNullToStr(sheet.Cells(r, 25).DisplayText))) & ""
                            vAddress = Trim(vAddress)


                            vAddress = vAddress & " " & Trim(UCase(DBNullToStr(sheet.Cells(r, 26).DisplayText)))
                            vAddress = Trim(vAddress)
                            vAddress = vAddress & " " & Trim(UCase(DBNullToStr(sheet.Cells(r, 27).DisplayText)))
                            vAddress = Trim(vAddress)
                            vAddress = vAddress & " " & Trim(UCase(DBNullToStr(sheet.Cells(r, 28).DisplayText)))
                            vAddress = Trim(vAddress)
                            vAddress = vAddress & " " & Trim(UCase(DBNullToStr(sheet.Cells(r, 29).DisplayText)))
                            vAddress = Trim(vAddress)
                            vAddress = vAddress & " " & Trim(UCase(DBNullToStr(sheet.Cells(r, 30).DisplayText)))
                            vAddress = Trim(vAddress)
                            vAddress = vAddress & " " & Trim(UCase(DBNullToStr(sheet.Cells(r, 31).DisplayText)))
                            vAddress = Trim(vAddress)
                            ' The condition is the same as in the non-positive branch: column 8
                            ' below 20 and column 2 equal to one of the three marker texts.
                            ' Otherwise fields 39 to 42 become empty fields.
                            If AccYear >= 2016 And Val(sheet.Cells(r, 8).DisplayText) < 20 And (Trim(strPANMatch) = "PANNOTAVBL" Or Trim(strPANMatch) = "PANINVALID" Or Trim(strPANMatch) = "PANAPPLIED") Then
                                DD39 = Trim(UCase(DBNullToStr(sheet.Cells(r, 34).DisplayText))) & AddDelimiter()

                                DD40 = Trim(UCase(DBNullToStr(sheet.Cells(r, 35).DisplayText))) & AddDelimiter()
                                DD41 = vAddress & AddDelimiter()
                                DD42 = Trim(UCase(DBNullToStr(sheet.Cells(r, 36).DisplayText))) & AddDelimiter()
                            Else
                                DD39 = AddDelimiter() & ""
                                DD40 = AddDelimiter() & ""
                                DD41 = AddDelimiter() & ""
                                DD42 = AddDelimiter() & ""
                            End If
                        End If
                        ' The finished line has tab, LF and CR passed through `xplace` with an
                        ' empty replacement before it is appended, ending with
                        ' `Environment.NewLine`.
                        st.Append(xplace(xplace(xplace(DD1 & DD2 & DD3 & DD4 & DD5 & DD6 & DD7 & DD8 & DD9 & DD10 & DD11 & DD12 & DD13 & DD14 & DD15 & DD16 & DD17 & DD18 & DD19 & DD20 & DD21 & DD22 & DD23 & DD24 & DD25 & DD26 & DD27 & DD28 & DD29 & DD30 & DD31 & DD32 & DD33 & DD34 & DD35 & DD36 & DD37 & DD38 & DD39 & DD40 & DD41 & DD42, vbTab, ""), vbLf, ""), vbCr, "") & Environment.NewLine)
                        ' `dlDeducteeNo` counts written rows only for one particular challan. With
                        ' `dlTotalNoChallan` = 5, only lines written for sequence number 3 add to
                        ' it, and only when `AccYear` is after 2012.
                        If AccYear > 2012 And iChallanSeqNo = dlTotalNoChallan - 2 Then
                            dlDeducteeNo += 1
                        End If
                        iLineCount += 1
                        c = c + 1
                        ' `dlDeducteeCount` is set after `c` is incremented, so after three rows
                        ' have been written it holds 4. Non-positive rows also advance `c` but do
                        ' not update this field.
                        dlDeducteeCount = c
                    End If
                End If

            Next
            ' The caller receives every line built in this call, each ending with a newline. When
            ' no row qualifies, the result is an empty string.
            setDeducteeInfo27QNew = CType(st.ToString, String)

        Catch ex As Exception
            ' On any exception the message is shown and the function returns Nothing, so every
            ' line built so far in this call is lost. `aNilChallan` entries, `iNilChallan` and the
            ' other shared fields already changed stay changed.
            MsgBox(ex.Message.ToString)
        End Try

    End Function

#End Region

End Class
