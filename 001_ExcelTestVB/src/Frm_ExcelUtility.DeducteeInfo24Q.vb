' Turns worksheet rows into deductee ("DD") records for one challan and returns them as text, one
' record per line. setDeducteeInfo24Q walks the rows of the shared sheet. Rows whose column 11
' equals the challan number get 42 delimited fields, which are joined into the returned text. When
' isNilChallan is False, rows with no positive tax in column 7 are also copied field by field into
' the shared aNilChallan array. The method continues counters the caller owns: iLineCount,
' iNilChallan, dlDeducteeNo and dlDeducteeCount. It also reads shared settings, AccYear, nQuarter
' and sheetDeductor, which must be set before the call.
Imports DevExpress.Spreadsheet
Imports System
Imports System.Text
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.FileIO
Imports MySql.Data.MySqlClient
Imports Microsoft.Win32

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' iChallanSeqNo is matched against column 11 of each row. BH3 becomes field 3 of every record.
    ''' LineCount is the last record number already used. DateofDeposit reaches only the matched
    ''' rows' field 25. bAbondon is only ever set to True here and never reset, so its value covers
    ''' every row scanned in this call and whatever the caller passed in.
    ''' </summary>
    Private Function setDeducteeInfo24Q(ByVal iChallanSeqNo As Integer, ByVal BH3 As String, ByVal LineCount As Integer, Optional ByVal CD4 As String = "", Optional ByRef bAbondon As Boolean = False, Optional ByVal isNilChallan As Boolean = False, Optional ByVal DateofDeposit As String = "") As String
        Try

            Dim ch As Integer
            ' ch feeds only the progress message. Val reads the leading number once carets are
            ' removed, so "3^" gives 3 and non-numeric text gives 0.
            ch = Val(Replace(CD4, "^", ""))
            Dim isNilRowFound As Boolean
            Dim buildRecord As New System.Text.StringBuilder
            Dim dlDeducteeSerial As Double
            ' Serials restart at 1 on every call, so each challan numbers its deductees from 1.
            ' Only matched rows advance the serial.
            dlDeducteeSerial = 1

            ' iLineCount is shared and keeps running across calls. With LineCount 5, the first
            ' record written here is numbered 6.
            iLineCount = LineCount + 1


            Dim odf As New Scripting.FileSystemObject

            ' Row indexes are zero-based, so the scan skips the first two rows. A blank row or a
            ' blank address usually ends it before the last used row.
            For r = 2 To sheet.GetDataRange.BottomRowIndex

                ' Val of a blank cell is 0, so an empty amount counts as nil. With isNilChallan
                ' True this block is never entered, because isNilRowFound starts False and is set
                ' only inside the block.
                If Val(sheet.Cells(r, 7).DisplayText) <= 0 AndAlso (Not isNilChallan Or isNilRowFound) Then
                    ' A row with both column 0 and column 4 blank marks the end of the data and
                    ' stops the whole scan.
                    If sheet.Cells(r, 0).DisplayText.Trim = "" And sheet.Cells(r, 4).DisplayText.Trim = "" Then
                        Exit For
                    End If

                    isChallanWithNil = True
                    isNilRowFound = True
                    ' ReDim Preserve grows the array to upper bound iNilChallan and keeps the
                    ' earlier entries, so entries pile up across calls. iNilChallan must therefore
                    ' hold the next free index.
                    ReDim Preserve aNilChallan(CInt(iNilChallan))
                    ' iLineCount is read here but not advanced. A nil entry therefore carries the
                    ' same record number as the next record written to the returned text.
                    aNilChallan(CInt(iNilChallan)).DD1 = iLineCount & AddDelimiter()                      '/* Record Number */
                    aNilChallan(CInt(iNilChallan)).DD2 = "DD" & AddDelimiter()                          '/*Record Type*/
                    aNilChallan(CInt(iNilChallan)).DD3 = BH3 & AddDelimiter()                           '/* Form Number */
                    aNilChallan(CInt(iNilChallan)).DD4 = CD4        '/* Challan Serial Number 
                    ' The serial is not advanced for nil entries. A nil row gets the serial of the
                    ' next matched row.
                    aNilChallan(CInt(iNilChallan)).DD5 = dlDeducteeSerial & AddDelimiter()               '/*Deductee Serial sequence */
                    aNilChallan(CInt(iNilChallan)).DD6 = "O" & AddDelimiter()                           '/*Deductee Type*/
                    aNilChallan(CInt(iNilChallan)).DD7 = "" & AddDelimiter()       '/*Deductee PAN*/
                    aNilChallan(CInt(iNilChallan)).DD8 = Trim(sheet.Cells(r, 2).DisplayText) & AddDelimiter()                      '/*Deductor Refference Number */
                    aNilChallan(CInt(iNilChallan)).DD9 = "" & AddDelimiter()    '/*Last Name or Surname  )*/
                    aNilChallan(CInt(iNilChallan)).DD10 = Trim(sheet.Cells(r, 3).DisplayText) & AddDelimiter()                           '/*First Name  */
                    aNilChallan(CInt(iNilChallan)).DD11 = "" & AddDelimiter()                  '/*Middle Name */
                    aNilChallan(CInt(iNilChallan)).DD12 = AddZero(Trim(sheet.Cells(r, 2).DisplayText), 10) & AddDelimiter() '/* PAN of Govt. Deducted */

                    Dim arras As Object
                    ' Splitting on single spaces and rejoining each piece with one leading space
                    ' gives back the original spacing. For example, "12  Main St" splits into
                    ' "12", "", "Main", "St" and rejoins as " 12  Main St". Only the Trim below
                    ' changes the result.
                    arras = Strings.Split(xplace(xplace(xplace(Trim(sheet.Cells(r, 4).DisplayText), vbTab, ""), vbLf, ""), vbCr, ""), " ", -1, CompareMethod.Text)
                    Dim qry As String = ""
                    For dRecursive As Double = 0 To UBound(arras) Step 1
                        qry = qry & Strings.Space(1) & arras(dRecursive)
                    Next
                    qry = Trim(qry)
                    aNilChallan(CInt(iNilChallan)).DD13 = xplace(xplace(xplace(Trim(qry), vbTab, ""), vbLf, ""), vbCr, "") & AddDelimiter()                      '/*Address */

                    ' FormatNumber with 2 decimals, a leading zero and no grouping turns "1500"
                    ' into "1500.00" and ".5" into "0.50". A blank cell gives "0.00". A
                    ' text cell cannot convert here and throws, and the Catch at the end then ends the whole call.
                    aNilChallan(CInt(iNilChallan)).DD14 = FormatNilAmount(sheet.Cells(r, 7).DisplayText) & AddDelimiter()              '/* Total amount of Tax Deducted */
                    aNilChallan(CInt(iNilChallan)).DD15 = FormatNilAmount(sheet.Cells(r, 8).DisplayText) & AddDelimiter()              '/*amount of tax deposited from previous statement */
                    aNilChallan(CInt(iNilChallan)).DD16 = FormatNilAmount(sheet.Cells(r, 9).DisplayText) & AddDelimiter()            '/*amount of tax deposited(corre/
                    aNilChallan(CInt(iNilChallan)).DD17 = FormatNilAmount(sheet.Cells(r, 10).DisplayText) & AddDelimiter()         '/*amount of interset deducted under section 234-E */
                    aNilChallan(CInt(iNilChallan)).DD18 = "" & AddDelimiter()               ' /*Amount of fee deducted under section 234 when,*/
                    aNilChallan(CInt(iNilChallan)).DD19 = FormatNilAmount(sheet.Cells(r, 12).DisplayText) & AddDelimiter()       '/*total of late fee deducted */
                    aNilChallan(CInt(iNilChallan)).DD20 = "" & AddDelimiter()
                    aNilChallan(CInt(iNilChallan)).DD21 = "" & AddDelimiter()             '/*Remark*/
                    ' Column 6 goes through the same two-decimal formatting as the other amounts.
                    aNilChallan(CInt(iNilChallan)).DD22 = FormatNilAmount(sheet.Cells(r, 6).DisplayText) & AddDelimiter()
                    Dim sNilDatetobank As String
                    If sheet.Cells(r, 5).DisplayText = "" Then
                        sNilDatetobank = ""
                    Else
                        ' CDate parses the shown text by the current culture, and text it cannot
                        ' read throws to the Catch. A date shown as 15/03/2023 becomes "15032023".
                        sNilDatetobank = CDate(sheet.Cells(r, 5).DisplayText).ToString("ddMMyyyy")
                    End If
                    aNilChallan(CInt(iNilChallan)).DD23 = xplace(xplace(xplace(sNilDatetobank, "/", ""), "\", ""), "-", "") & AddDelimiter()

                    If sheet.Cells(r, 13).DisplayText.ToString <> "" Then
                        Dim sNilDeductionDate As String
                        sNilDeductionDate = CDate(sheet.Cells(r, 13).DisplayText).ToString("ddMMyyyy")
                        aNilChallan(CInt(iNilChallan)).DD24 = xplace(xplace(xplace(sNilDeductionDate, "/", ""), "\", ""), "-", "") & AddDelimiter()
                    Else
                        aNilChallan(CInt(iNilChallan)).DD24 = "" & AddDelimiter()
                    End If

                    ' Field 25 stays blank for nil entries, while matched rows carry DateofDeposit
                    ' here.
                    aNilChallan(CInt(iNilChallan)).DD25 = "" & AddDelimiter()
                    aNilChallan(CInt(iNilChallan)).DD26 = "" & AddDelimiter()  'D.Transfer Voucher Number
                    aNilChallan(CInt(iNilChallan)).DD27 = "" & AddDelimiter()                 '/* State */
                    If AccYear > 2012 Then
                        aNilChallan(CInt(iNilChallan)).DD28 = "" & AddDelimiter()             '/* Pincode */
                    Else
                        aNilChallan(CInt(iNilChallan)).DD28 = "" & AddDelimiter()
                    End If
                    aNilChallan(CInt(iNilChallan)).DD29 = "" & AddDelimiter()                 '/* country */
                    aNilChallan(CInt(iNilChallan)).DD30 = Trim(sheet.Cells(r, 15).DisplayText) & AddDelimiter()            '/* email */

                    aNilChallan(CInt(iNilChallan)).DD31 = "" & AddDelimiter()              '/* Date of birth */
                    aNilChallan(CInt(iNilChallan)).DD32 = "" & AddDelimiter()                 '/* flat */
                    DD33 = ""
                    ' DD44 keeps column 0 with no delimiter. It is stored only on the nil entry
                    ' and is never part of the record text built below.
                    aNilChallan(CInt(iNilChallan)).DD44 = Trim(sheet.Cells(r, 0).DisplayText) & ""
                    If AccYear < 2013 Then
                        aNilChallan(CInt(iNilChallan)).DD33 = "" & AddDelimiter()                 '/* AO type*/
                        aNilChallan(CInt(iNilChallan)).DD34 = "" & AddDelimiter()                       '/* AO reference number*/
                        aNilChallan(CInt(iNilChallan)).DD35 = "" & AddDelimiter()          '/* Intermediaries Type */
                        aNilChallan(CInt(iNilChallan)).DD36 = "" & AddDelimiter()           '/* Intermediaries code */
                        aNilChallan(CInt(iNilChallan)).DD37 = "" & AddDelimiter()                  '/* Intermediaries Name */
                        aNilChallan(CInt(iNilChallan)).DD38 = "" & AddDelimiter()             '/* PAN of Intermediary */
                        aNilChallan(CInt(iNilChallan)).DD39 = "" & AddDelimiter()                             '/* Intermediaries Address */
                        aNilChallan(CInt(iNilChallan)).DD40 = "" & AddDelimiter()                             '/* Remarks */
                        aNilChallan(CInt(iNilChallan)).DD41 = "" & AddDelimiter()                             '/* Statement Correction*/
                        aNilChallan(CInt(iNilChallan)).DD42 = "" & AddDelimiter()
                    Else
                        ' The AO type comes from the code GetCompTypeCode returns for the deductor
                        ' sheet cell (15, 1). "A" gives 92C, any of S, D, E, G, H, L or N gives
                        ' 92A, and anything else gives 92B.
                        If Strings.Trim(GetCompTypeCode(Strings.Trim(sheetDeductor.Cells(15, 1).Value.ToString()))) = "A" Then
                            aNilChallan(CInt(iNilChallan)).DD33 = ("92C") & AddDelimiter()                 '/* AO type*/
                        ElseIf Strings.Trim(GetCompTypeCode(Strings.Trim(sheetDeductor.Cells(15, 1).Value.ToString()))) = "S" Or Strings.Trim(GetCompTypeCode(Strings.Trim(sheetDeductor.Cells(15, 1).Value.ToString()))) = "D" Or Strings.Trim(GetCompTypeCode(Strings.Trim(sheetDeductor.Cells(15, 1).Value.ToString()))) = "E" Or Strings.Trim(GetCompTypeCode(Strings.Trim(sheetDeductor.Cells(15, 1).Value.ToString()))) = "G" Or Strings.Trim(GetCompTypeCode(Strings.Trim(sheetDeductor.Cells(15, 1).Value.ToString()))) = "H" Or Strings.Trim(GetCompTypeCode(Strings.Trim(sheetDeductor.Cells(15, 1).Value.ToString()))) = "L" Or Strings.Trim(GetCompTypeCode(Strings.Trim(sheetDeductor.Cells(15, 1).Value.ToString()))) = "N" Then
                            aNilChallan(CInt(iNilChallan)).DD33 = ("92A") & AddDelimiter()             '/* AO type*/
                        Else
                            aNilChallan(CInt(iNilChallan)).DD33 = ("92B") & AddDelimiter()                  '/* AO type*/

                        End If
                        ' Nil entries take the AO reference from column 16, whereas matched rows
                        ' take it from column 28.
                        aNilChallan(CInt(iNilChallan)).DD34 = Trim(sheet.Cells(r, 16).DisplayText) & AddDelimiter()                       '/* AO reference number*/
                        aNilChallan(CInt(iNilChallan)).DD35 = "" & AddDelimiter()          '/* Intermediaries Type */
                        aNilChallan(CInt(iNilChallan)).DD36 = "" & AddDelimiter()           '/* Intermediaries code */
                        aNilChallan(CInt(iNilChallan)).DD37 = "" & AddDelimiter()                  '/* Intermediaries Name */
                        aNilChallan(CInt(iNilChallan)).DD38 = "" & AddDelimiter()             '/* PAN of Intermediary */
                        aNilChallan(CInt(iNilChallan)).DD39 = "" & AddDelimiter()                             '/* Intermediaries Address */
                        aNilChallan(CInt(iNilChallan)).DD40 = "" & AddDelimiter()                             '/* Remarks */
                        aNilChallan(CInt(iNilChallan)).DD41 = "" & AddDelimiter()                             '/* Statement Correction*/
                        aNilChallan(CInt(iNilChallan)).DD42 = "" & AddDelimiter()
                    End If

                    ' Advancing only after every field is filled keeps iNilChallan pointing at the
                    ' next unused slot for the ReDim above.
                    iNilChallan = iNilChallan + 1
                End If


                ' This check runs for every row before the end-of-data test, including rows of
                ' other challans. A blank column 11 reads as 0, so a positive column 10 with no
                ' challan number sets the flag.
                If Val(sheet.Cells(r, 11).DisplayText) = 0 And Val(sheet.Cells(r, 10).DisplayText) > 0 Then
                    bAbondon = True
                End If


                ' This repeats the end-of-data test for rows that skipped the nil block, which is
                ' every row when isNilChallan is True.
                If sheet.Cells(r, 0).DisplayText.Trim = "" And sheet.Cells(r, 4).DisplayText.Trim = "" Then
                    Exit For
                End If

                ' Nothing skips a row already copied into aNilChallan. If its column 11 matches,
                ' it is also written to the returned text. A negative column 10 keeps a row out.
                If Val(sheet.Cells(r, 10).DisplayText) >= 0 Then
                    ' A blank address ends the whole scan, not just this row.
                    If (Trim(sheet.Cells(r, 4).DisplayText) = "") Then

                        Exit For
                    End If

                    ' Val compares numerically, so a cell showing "2.0" matches challan 2.
                    If (Val(sheet.Cells(r, 11).DisplayText) = iChallanSeqNo) Then
                        StartWaiting("Challan NO:" & ch & " , Line No :" & iLineCount)
                        DD1 = iLineCount & AddDelimiter()                      '/* Record Number */
                        DD2 = "DD" & AddDelimiter()                          '/*Record Type*/
                        DD3 = BH3 & AddDelimiter()                           '/* Form Number */
                        ' CD4 goes in as passed, with no AddDelimiter appended, unlike the fields
                        ' around it.
                        DD4 = CD4        '/* Challan Serial Number 
                        DD5 = dlDeducteeSerial & AddDelimiter()               '/*Deductee Serial sequence */
                        DD6 = "O" & AddDelimiter()        '/*Deductee Type*/
                        ' In Q4, when column 3 is not one of the three PAN status words, PAN goes
                        ' in field 7 and field 12 comes from column 3. Otherwise both fields are
                        ' looked up from the address in column 4, with tabs and line breaks
                        ' removed.
                        If nQuarter = "Q4" Then
                            If UCase(Trim(sheet.Cells(r, 3).DisplayText)) <> "PANNOTAVBL" And UCase(Trim(sheet.Cells(r, 3).DisplayText)) <> "PANAPPLIED" And UCase(Trim(sheet.Cells(r, 3).DisplayText)) <> "PANINVALID" Then
                                DD7 = sheet.Cells(r, 2).DisplayText & AddDelimiter()       '/*Deductee PAN*/
                                DD12 = makeTenDigit(Trim(getPANREFNoPAN(Trim(sheet.Cells(r, 3).DisplayText)))) & AddDelimiter()      '/* PAN of Govt. Deducted */
                            Else
                                DD7 = Replace(Replace(Replace(getSerialNoName(Trim(sheet.Cells(r, 4).DisplayText)), vbTab, ""), vbLf, ""), vbCr, "") & AddDelimiter()        '/*Deductee PAN*/
                                DD12 = Replace(Replace(Replace(getPANREFNoName(Trim(sheet.Cells(r, 4).DisplayText)), vbTab, ""), vbLf, ""), vbCr, "") & AddDelimiter()       '/* PAN of Govt. Deducted */
                            End If

                        Else
                            ' Both branches write trimmed column 2. Only years up to 2009 leave
                            ' field 7 blank.
                            If AccYear > 2009 Then
                                If UCase(Trim(sheet.Cells(r, 3).DisplayText)) = "PANNOTAVBL" Or UCase(Trim(sheet.Cells(r, 3).DisplayText)) = "PANAPPLIED" Or UCase(Trim(sheet.Cells(r, 3).DisplayText)) = "PANINVALID" Then
                                    DD7 = Trim(sheet.Cells(r, 2).DisplayText) & AddDelimiter()       '/*Deductee PAN*/

                                Else
                                    DD7 = Trim(sheet.Cells(r, 2).DisplayText) & AddDelimiter()       '/*Deductee PAN*/

                                End If
                            Else
                                DD7 = "" & AddDelimiter()
                            End If

                            DD12 = "" & AddDelimiter()       '/* PAN of Govt. Deducted */
                        End If

                        ' Matched rows leave field 8 blank, while nil entries put column 2 there.
                        DD8 = "" & AddDelimiter()                      '/*Deductor Refference Number */
                        DD9 = "" & AddDelimiter()    '/*Last Name or Surname  )*/
                        DD10 = Trim(sheet.Cells(r, 3).DisplayText) & AddDelimiter()      '/*First Name  */
                        DD11 = "" & AddDelimiter()    '/*Middle Name */
                        Dim sDeducteeAddress As String
                        sDeducteeAddress = Replace(Replace(Replace(Trim(sheet.Cells(r, 4).DisplayText), vbTab, ""), vbLf, ""), vbCr, "")

                        DD13 = sDeducteeAddress & AddDelimiter()                    '/*Address */
                        ' The argument is cell text, not a number, and a String ignores the "00#"
                        ' format. The text therefore passes through unchanged: "1500.5" stays
                        ' "1500.5" and a blank cell gives "". Nil entries would write "1500.50".
                        DD14 = String.Format("{0:00#}", (sheet.Cells(r, 7).DisplayText)) & AddDelimiter()              '/* Total amount of Tax Deducted */
                        DD15 = String.Format("{0:00#}", (sheet.Cells(r, 8).DisplayText)) & AddDelimiter()   '/*amount of tax deposited from previous statement */
                        DD16 = String.Format("{0:00#}", (sheet.Cells(r, 9).DisplayText)) & AddDelimiter()            '/*amount of tax deposited(corre/
                        DD17 = String.Format("{0:00#}", (sheet.Cells(r, 10).DisplayText)) & AddDelimiter()      '/*amount of interset deducted under section 234-E */
                        DD18 = "" & AddDelimiter()               ' /*Amount of fee deducted under section 234 when,*/
                        DD19 = String.Format("{0:00#}", (sheet.Cells(r, 12).DisplayText)) & AddDelimiter()       '/*total of late fee deducted */
                        DD20 = "" & AddDelimiter()
                        DD21 = "" & AddDelimiter()             '/*Remark*/
                        DD22 = String.Format("{0:00#}", (sheet.Cells(r, 6).DisplayText)) & AddDelimiter()
                        Dim CDatetobank As String
                        If sheet.Cells(r, 5).DisplayText = "" Then
                            CDatetobank = ""
                        Else
                            ' As for nil rows, parsing follows the current culture, an unreadable
                            ' date throws to the Catch, and output is day, month and four-digit
                            ' year.
                            CDatetobank = CDate(sheet.Cells(r, 5).DisplayText).ToString("ddMMyyyy")
                        End If

                        DD23 = xplace(xplace(xplace(CDatetobank, "/", ""), "\", ""), "-", "") & AddDelimiter()
                        Dim DDatetobank As String
                        If sheet.Cells(r, 13).DisplayText.ToString <> "" Then
                            DDatetobank = CDate(sheet.Cells(r, 13).DisplayText).ToString("ddMMyyyy")
                        Else
                            DDatetobank = ""
                        End If
                        DD24 = xplace(xplace(xplace(DDatetobank, "/", ""), "\", ""), "-", "") & AddDelimiter()                '       37.Deduction.Date
                        ' DateofDeposit comes from the caller and goes through xplace like the
                        ' dates above. It is the same for every row of this challan.
                        DD25 = xplace(xplace(xplace(DateofDeposit, "/", ""), "\", ""), "-", "") & AddDelimiter()
                        DD26 = "" & AddDelimiter()  'D.Transfer Voucher Number
                        DD27 = "" & AddDelimiter()                 '/* State */
                        If AccYear > 2012 Then
                            DD28 = "" & AddDelimiter()             '/* Pincode */
                        Else
                            DD28 = "" & AddDelimiter()
                        End If
                        DD29 = "" & AddDelimiter()                 '/* country */
                        DD30 = Trim(sheet.Cells(r, 15).DisplayText) & AddDelimiter()            '/* email */

                        DD31 = "" & AddDelimiter()              '/* Date of birth */
                        DD32 = "" & AddDelimiter()                 '/* flat */
                        DD33 = ""
                        ' For years before 2013, DD33 to DD38 are blank. From 2013, the AO type
                        ' follows the same company-code mapping as the nil entries.
                        If AccYear < 2013 Then
                            DD33 = "" & AddDelimiter()                 '/* AO type*/
                            DD34 = "" & AddDelimiter()                       '/* AO reference number*/
                            DD35 = "" & AddDelimiter()          '/* Intermediaries Type */
                            DD36 = "" & AddDelimiter()           '/* Intermediaries code */
                            DD37 = "" & AddDelimiter()                  '/* Intermediaries Name */
                            DD38 = "" & AddDelimiter()             '/* PAN of Intermediary */
                        Else
                            If Strings.Trim(GetCompTypeCode(Strings.Trim(sheetDeductor.Cells(15, 1).Value.ToString()))) = "A" Then
                                DD33 = ("92C") & AddDelimiter()                 '/* AO type*/
                            ElseIf Strings.Trim(GetCompTypeCode(Strings.Trim(sheetDeductor.Cells(15, 1).Value.ToString()))) = "S" Or Strings.Trim(GetCompTypeCode(Strings.Trim(sheetDeductor.Cells(15, 1).Value.ToString()))) = "D" Or Strings.Trim(GetCompTypeCode(Strings.Trim(sheetDeductor.Cells(15, 1).Value.ToString()))) = "E" Or Strings.Trim(GetCompTypeCode(Strings.Trim(sheetDeductor.Cells(15, 1).Value.ToString()))) = "G" Or Strings.Trim(GetCompTypeCode(Strings.Trim(sheetDeductor.Cells(15, 1).Value.ToString()))) = "H" Or Strings.Trim(GetCompTypeCode(Strings.Trim(sheetDeductor.Cells(15, 1).Value.ToString()))) = "L" Or Strings.Trim(GetCompTypeCode(Strings.Trim(sheetDeductor.Cells(15, 1).Value.ToString()))) = "N" Then
                                DD33 = ("92A") & AddDelimiter()             '/* AO type*/
                            Else
                                DD33 = ("92B") & AddDelimiter()                  '/* AO type*/

                            End If
                            ' Column 28 here is a different column from the one nil entries use
                            ' for this field.
                            DD34 = Trim(sheet.Cells(r, 28).DisplayText) & AddDelimiter()                       '/* AO reference number*/
                            DD35 = "" & AddDelimiter()          '/* Intermediaries Type */
                            DD36 = "" & AddDelimiter()           '/* Intermediaries code */
                            DD37 = "" & AddDelimiter()                  '/* Intermediaries Name */
                            DD38 = "" & AddDelimiter()             '/* PAN of Intermediary */
                        End If

                        DD39 = "" & AddDelimiter()                             '/* Intermediaries Address */
                        DD40 = "" & AddDelimiter()                             '/* Remarks */
                        DD41 = "" & AddDelimiter()                             '/* Statement Correction*/
                        DD42 = "" & AddDelimiter()

                        ' boolCreated acts as a latch. The first matched row with anything in
                        ' column 21 sets it True, and nothing in this method sets it back to False
                        ' once it is True.
                        If boolCreated = False Then
                            If sheet.Cells(r, 21).DisplayText <> "" Then
                                boolCreated = True
                            Else
                                boolCreated = False
                            End If


                        End If
                        ' Fields 1 to 42 are joined in order, and xplace is applied once more to
                        ' the whole line before a newline ends the record. DD44 is not included.
                        buildRecord.Append(xplace(xplace(xplace(DD1 & DD2 & DD3 & DD4 & DD5 & DD6 & DD7 & DD8 & DD9 & DD10 & DD11 & DD12 & DD13 & DD14 & DD15 & DD16 & DD17 & DD18 & DD19 & DD20 & DD21 & DD22 & DD23 & DD24 & DD25 & DD26 & DD27 & DD28 & DD29 & DD30 & DD31 & DD32 & DD33 & DD34 & DD35 & DD36 & DD37 & DD38 & DD39 & DD40 & DD41 & DD42, vbTab, ""), vbLf, ""), vbCr, "") & Environment.NewLine)
                        ' From 2013, dlDeducteeNo counts records written only when this challan's
                        ' number equals dlTotalNoChallan minus 2.
                        If AccYear > 2012 And iChallanSeqNo = dlTotalNoChallan - 2 Then
                            dlDeducteeNo = dlDeducteeNo + 1

                        End If

                        iLineCount = iLineCount + 1
                        dlDeducteeSerial = dlDeducteeSerial + 1
                        ' The count is taken after the increment, so it runs one ahead of the
                        ' records written. After three records, dlDeducteeSerial and
                        ' dlDeducteeCount are both 4.
                        dlDeducteeCount = dlDeducteeSerial
                    End If
                End If

            Next r
            ' If no row matched iChallanSeqNo, the result is an empty string, while shared
            ' counters and aNilChallan may still have changed.
            Return buildRecord.ToString()


        Catch ex As Exception
            ' After the message box the function ends with no Return, so the caller gets Nothing.
            ' Text built so far is dropped, but shared fields keep every update made before the
            ' error.
            MsgBox(ex.Message.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Only nil entries use this. The same amount can therefore appear as "1500.00" in aNilChallan
    ''' and as "1500" in the record text.
    ''' </summary>
    Private Function FormatNilAmount(ByVal sText As String) As String
        ' Trimming first makes a cell of spaces count as blank, so it formats as 0.00 instead of
        ' failing to convert.
        If Trim(sText) = "" Then sText = "0"
        Return FormatNumber(Trim(sText), 2, TriState.True, TriState.False, TriState.False)
    End Function

End Class
