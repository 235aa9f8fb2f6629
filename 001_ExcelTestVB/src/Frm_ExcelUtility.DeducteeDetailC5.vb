' Writes two kinds of delimited text lines to the shared writer sw_txt: "CD" lines for challans
' and "DD" lines for the deductee rows under each challan. For each entry of the ChallanC5 array,
' CreateChallanDetails_C5_old builds and writes one CD line, then calls CreateDeducteeDetailC5.
' That method writes a DD line for every row of DT_DeducteeDetails that belongs to that challan
' and whose PermanentAccountNumber was modified or differs from LastPanOfEmployee. Both methods
' share class state: the running line counter iLineCount, CountBatchNumber, the CD and DD field
' holders, sw_txt, and the class-level AccYear, which picks the DD field layout.
Imports DevExpress.Spreadsheet
Imports System.Text
Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' ChallanNo selects the deductee rows and RecordNumber is copied into each line. Lines are
    ''' written straight to sw_txt; the text is not carried back through the return value.
    ''' </summary>
    Private Function CreateDeducteeDetailC5(ByVal ChallanNo As Double, ByVal RecordNumber As Double) As String
        Dim sbStringData As New StringBuilder
        Dim stbChunk As String

        Dim objFileSystemObject As New Scripting.FileSystemObject
        Dim intRowCount As Double

        ' Any exception ends the loop and is passed on to the caller; the remaining rows are not
        ' written.
        Try

            Dim dv As DataView

            dv = New DataView(DT_DeducteeDetails)
            dv.RowFilter = "(TypeOfChange = 'PANMODIFY' OR PermanentAccountNumber <> LastPanOfEmployee) AND (LastPanOfEmployee <> '') And (ChallanSerialNo = " & ChallanNo & ")"

            ' Select applies the filter and sorts by SerialNo, so DD lines appear in ascending
            ' SerialNo order. A row qualifies only if it has a non-empty LastPanOfEmployee and, in
            ' addition, either TypeOfChange is 'PANMODIFY' or the two PAN columns differ.
            For Each dr As DataRow In DT_DeducteeDetails.Select("(TypeOfChange = 'PANMODIFY' OR PermanentAccountNumber <> LastPanOfEmployee) AND (LastPanOfEmployee <> '') And (ChallanSerialNo = " & ChallanNo & ")", "SerialNo ASC")
                ' Late-bound comparison of the cell with the Double argument, repeating the
                ' ChallanSerialNo test already made in the filter.
                If dr("ChallanSerialNo") = ChallanNo Then
                    stbChunk = ""
                    iLineCount = iLineCount + 1
                    DD.D1 = iLineCount
                    stbChunk = stbChunk & DD.D1 & AddDelimiter()

                    DD.D2 = "DD"
                    stbChunk = stbChunk & DD.D2 & AddDelimiter()

                    ' Field 3 carries the same batch number that the CD lines use.
                    DD.D3 = CountBatchNumber        'product to take challanserial number empty
                    stbChunk = stbChunk & DD.D3 & AddDelimiter()

                    ' The class-level AccYear chooses the layout here, not the AccYear parameter
                    ' of the challan method. From 2026 on, SerialNo and RecordNumber swap places
                    ' in fields 4 and 5. The PermanentAccountNumber moves from field 10 to field
                    ' 8, the deducted amount from 18 to 26, and the deposited amount from 20 to
                    ' 42.
                    If AccYear >= 2026 Then
                        DD.D4 = dr("SerialNo")
                        stbChunk = stbChunk & DD.D4 & AddDelimiter()

                        DD.D5 = RecordNumber
                        stbChunk = stbChunk & DD.D5 & AddDelimiter()

                        DD.D6 = ""
                        stbChunk = stbChunk & DD.D6 & AddDelimiter()

                        DD.D7 = ""
                        stbChunk = stbChunk & DD.D7 & AddDelimiter()

                        ' Concatenating with "" turns a DBNull cell into an empty string before
                        ' UCase, so a missing value gives an empty field instead of an error.
                        DD.D8 = UCase("" & dr("PermanentAccountNumber"))
                        stbChunk = stbChunk & DD.D8 & AddDelimiter()

                        DD.D9 = ""
                        stbChunk = stbChunk & DD.D9 & AddDelimiter()

                        DD.D10 = ""
                        stbChunk = stbChunk & DD.D10 & AddDelimiter()

                        DD.D11 = ""
                        stbChunk = stbChunk & DD.D11 & AddDelimiter()

                        ' Only FormName "27Q" fills field 12. Val keeps just the numeric part, so
                        ' a code stored as "02" is written as 2.
                        If FormName = "27Q" Then
                            DD.D12 = Val(dr("DeducteeCode"))
                            stbChunk = stbChunk & DD.D12 & AddDelimiter()
                        Else
                            DD.D12 = ""
                            stbChunk = stbChunk & DD.D12 & AddDelimiter()
                        End If


                        DD.D13 = ""
                        stbChunk = stbChunk & DD.D13 & AddDelimiter()

                        DD.D14 = ""
                        stbChunk = stbChunk & DD.D14 & AddDelimiter()

                        DD.D15 = ""
                        stbChunk = stbChunk & DD.D15 & AddDelimiter()

                        DD.D16 = ""
                        stbChunk = stbChunk & DD.D16 & AddDelimiter()

                        DD.D17 = ""
                        stbChunk = stbChunk & DD.D17 & AddDelimiter()

                        DD.D18 = ""
                        stbChunk = stbChunk & DD.D18 & AddDelimiter()

                        DD.D19 = ""
                        stbChunk = stbChunk & DD.D19 & AddDelimiter()

                        DD.D20 = ""
                        stbChunk = stbChunk & DD.D20 & AddDelimiter()

                        DD.D21 = ""
                        stbChunk = stbChunk & DD.D21 & AddDelimiter()

                        DD.D22 = ""
                        stbChunk = stbChunk & DD.D22 & AddDelimiter()

                        DD.D23 = ""
                        stbChunk = stbChunk & DD.D23 & AddDelimiter()

                        DD.D24 = ""
                        stbChunk = stbChunk & DD.D24 & AddDelimiter()

                        DD.D25 = ""
                        stbChunk = stbChunk & DD.D25 & AddDelimiter()

                        ' FormatNumber gives two decimals, a leading zero, a minus sign rather
                        ' than parentheses, and no digit grouping. For example, "12345.6" becomes
                        ' "12345.60", and an empty cell becomes "0.00".
                        DD.D26 = FormatNumber(Val("" & dr("LastTotalTaxDeducted")), 2, TriState.True, TriState.False, TriState.False)
                        stbChunk = stbChunk & DD.D26 & AddDelimiter()

                        DD.D27 = ""
                        stbChunk = stbChunk & DD.D27 & AddDelimiter()

                        DD.D28 = ""
                        stbChunk = stbChunk & DD.D28 & AddDelimiter()

                        DD.D29 = ""
                        stbChunk = stbChunk & DD.D29 & AddDelimiter()

                        DD.D30 = ""
                        stbChunk = stbChunk & DD.D30 & AddDelimiter()

                        DD.D31 = ""
                        stbChunk = stbChunk & DD.D31 & AddDelimiter()

                        DD.D32 = ""
                        stbChunk = stbChunk & DD.D32 & AddDelimiter()

                        DD.D33 = AddDelimiter() & ""
                        DD.D34 = AddDelimiter() & ""
                        DD.D35 = AddDelimiter() & ""
                        DD.D36 = AddDelimiter() & ""
                        DD.D37 = AddDelimiter() & ""
                        DD.D38 = AddDelimiter() & ""
                        DD.D39 = AddDelimiter() & ""
                        DD.D40 = AddDelimiter() & ""
                        DD.D41 = AddDelimiter() & ""

                        ' D42 gets no delimiter of its own. D43 to D45 add three more, and D46 to
                        ' D53 are empty strings. This layout therefore ends after 44 delimiter
                        ' calls, against 53 in the older layout.
                        DD.D42 = FormatNumber(Val("" & dr("LasttotalTaxDeposited")), 2, TriState.True, TriState.False, TriState.False)
                        DD.D43 = AddDelimiter() & ""
                        DD.D44 = AddDelimiter() & ""
                        DD.D45 = AddDelimiter() & ""
                        DD.D46 = ""
                        DD.D47 = ""
                        DD.D48 = ""
                        DD.D49 = ""
                        DD.D50 = ""
                        DD.D51 = ""
                        DD.D52 = ""
                        DD.D53 = ""

                    Else

                        ' In the pre-2026 layout, field 4 holds RecordNumber and field 5 holds the
                        ' row's SerialNo.
                        DD.D4 = RecordNumber
                        stbChunk = stbChunk & DD.D4 & AddDelimiter()

                        DD.D5 = dr("SerialNo")
                        stbChunk = stbChunk & DD.D5 & AddDelimiter()

                        DD.D6 = ""
                        stbChunk = stbChunk & DD.D6 & AddDelimiter()

                        DD.D7 = ""
                        stbChunk = stbChunk & DD.D7 & AddDelimiter()

                        DD.D8 = ""
                        stbChunk = stbChunk & DD.D8 & AddDelimiter()

                        DD.D9 = ""
                        stbChunk = stbChunk & DD.D9 & AddDelimiter()

                        ' The upper-cased PermanentAccountNumber goes into field 10 in this
                        ' layout. The "" prefix again guards against DBNull.
                        DD.D10 = UCase("" & dr("PermanentAccountNumber"))
                        stbChunk = stbChunk & DD.D10 & AddDelimiter()

                        DD.D11 = ""
                        stbChunk = stbChunk & DD.D11 & AddDelimiter()

                        DD.D12 = ""
                        stbChunk = stbChunk & DD.D12 & AddDelimiter()

                        DD.D13 = ""
                        stbChunk = stbChunk & DD.D13 & AddDelimiter()

                        DD.D14 = ""
                        stbChunk = stbChunk & DD.D14 & AddDelimiter()

                        DD.D15 = ""
                        stbChunk = stbChunk & DD.D15 & AddDelimiter()

                        DD.D16 = ""
                        stbChunk = stbChunk & DD.D16 & AddDelimiter()

                        DD.D17 = ""
                        stbChunk = stbChunk & DD.D17 & AddDelimiter()

                        DD.D18 = FormatNumber(Val("" & dr("LastTotalTaxDeducted")), 2, TriState.True, TriState.False, TriState.False)
                        stbChunk = stbChunk & DD.D18 & AddDelimiter()

                        DD.D19 = ""
                        stbChunk = stbChunk & DD.D19 & AddDelimiter()

                        DD.D20 = FormatNumber(Val("" & dr("LasttotalTaxDeposited")), 2, TriState.True, TriState.False, TriState.False)
                        stbChunk = stbChunk & DD.D20 & AddDelimiter()

                        DD.D21 = ""
                        stbChunk = stbChunk & DD.D21 & AddDelimiter()

                        DD.D22 = ""
                        stbChunk = stbChunk & DD.D22 & AddDelimiter()

                        DD.D23 = ""
                        stbChunk = stbChunk & DD.D23 & AddDelimiter()

                        DD.D24 = ""
                        stbChunk = stbChunk & DD.D24 & AddDelimiter()

                        DD.D25 = ""
                        stbChunk = stbChunk & DD.D25 & AddDelimiter()

                        DD.D26 = ""
                        stbChunk = stbChunk & DD.D26 & AddDelimiter()

                        DD.D27 = ""
                        stbChunk = stbChunk & DD.D27 & AddDelimiter()

                        DD.D28 = ""
                        stbChunk = stbChunk & DD.D28 & AddDelimiter()

                        DD.D29 = ""
                        stbChunk = stbChunk & DD.D29 & AddDelimiter()

                        DD.D30 = ""
                        stbChunk = stbChunk & DD.D30 & AddDelimiter()

                        DD.D31 = ""
                        stbChunk = stbChunk & DD.D31 & AddDelimiter()

                        DD.D32 = ""
                        stbChunk = stbChunk & DD.D32 & AddDelimiter()

                        ' All 21 trailing holders are bare delimiters in this layout, so fields 33
                        ' to 53 are written empty.
                        DD.D33 = AddDelimiter() & ""
                        DD.D34 = AddDelimiter() & ""
                        DD.D35 = AddDelimiter() & ""
                        DD.D36 = AddDelimiter() & ""
                        DD.D37 = AddDelimiter() & ""
                        DD.D38 = AddDelimiter() & ""
                        DD.D39 = AddDelimiter() & ""
                        DD.D40 = AddDelimiter() & ""
                        DD.D41 = AddDelimiter() & ""
                        DD.D42 = AddDelimiter() & ""
                        DD.D43 = AddDelimiter() & ""
                        DD.D44 = AddDelimiter() & ""
                        DD.D45 = AddDelimiter() & ""
                        DD.D46 = AddDelimiter() & ""
                        DD.D47 = AddDelimiter() & ""
                        DD.D48 = AddDelimiter() & ""
                        DD.D49 = AddDelimiter() & ""
                        DD.D50 = AddDelimiter() & ""
                        DD.D51 = AddDelimiter() & ""
                        DD.D52 = AddDelimiter() & ""
                        DD.D53 = AddDelimiter() & ""

                    End If

                    ' The finished line goes through xplaceHidetxt before the line break is added,
                    ' and is then buffered in sbStringData.
                    stbChunk = xplaceHidetxt(stbChunk & DD.D33 & DD.D34 & DD.D35 & DD.D36 & DD.D37 & DD.D38 & DD.D39 & DD.D40 & DD.D41 & DD.D42 & DD.D43 & DD.D44 & DD.D45 & DD.D46 & DD.D47 & DD.D48 & DD.D49 & DD.D50 & DD.D51 & DD.D52 & DD.D53) & Environment.NewLine
                    sbStringData.Append(stbChunk)
                    ' The counter is checked before it is incremented. The first flush therefore
                    ' happens when the 10001st line has been appended, and each later flush writes
                    ' exactly 10000 lines.
                    If intRowCount = 10000 Then
                        intRowCount = 0
                        sw_txt.Write(sbStringData)
                        sbStringData.Clear()
                    End If
                    ' The counter counts lines added since the last flush. After a reset it
                    ' restarts at 1, so it never goes above 10000.
                    intRowCount = intRowCount + 1
                End If

            Next

            ' When the counter is at most 10000, the lines buffered since the last write are flushed
            ' here.
            If intRowCount <= 10000 Then
                ' Because the counter can never exceed 10000, this branch runs after every
                ' finished loop and writes whatever lines are still buffered, including none.
                intRowCount = 0
                sw_txt.Write(sbStringData)
                sbStringData.Clear()
            End If

            ' The buffer was just cleared, so this returns an empty string. Callers get the DD
            ' lines only through sw_txt.
            CreateDeducteeDetailC5 = sbStringData.ToString

        Catch ex As Exception
            ' A bare Throw passes the original exception and its stack trace on to the challan
            ' method, where it is shown in a message box.
            Throw
        End Try

    End Function

    ''' <summary>
    ''' The AccYear parameter here shadows the class-level AccYear. It affects only field 37;
    ''' CreateDeducteeDetailC5 still reads the class-level value.
    ''' </summary>
    Function CreateChallanDetails_C5_old(ByVal AccYear As Integer) As String
        Try
            Dim sbStringData As New StringBuilder
            Dim stbChunk As String
            Dim intUbound As Double
            Dim intloop As Double

            sheetChallan = SpreadsheetControl1.Document.Worksheets("Challan Details")
            Dim intRowCount As Long = sheetChallan.GetDataRange.BottomRowIndex
            Dim objFileSystemObject As New Scripting.FileSystemObject

            ' UBound of an empty array is -1, so the loop body never runs. Any exception,
            ' including one from a Nothing array, ends in the message box below.
            intUbound = UBound(ChallanC5)
            For intloop = 0 To intUbound

                stbChunk = ""
                ' Each CD line takes the next value of the shared line counter. Its DD lines then
                ' continue from there.
                iLineCount = iLineCount + 1
                CD.C1 = iLineCount
                stbChunk = stbChunk & CD.C1 & AddDelimiter()


                CD.C2 = "CD"
                stbChunk = stbChunk & CD.C2 & AddDelimiter()

                CD.C3 = CountBatchNumber        'product to take challanserial number empty
                stbChunk = stbChunk & CD.C3 & AddDelimiter()

                ' The challan's SerialNo is used in field 4 and is later passed to the deductee
                ' method as both the challan filter and the record number.
                CD.C4 = ChallanC5(intloop).SerialNo
                stbChunk = stbChunk & CD.C4 & AddDelimiter()

                ' Field 5 holds the deductee count that getNumberOfDeducteeC5 returns for this
                ' challan's serial number.
                CD.C5 = getNumberOfDeducteeC5(Val(ChallanC5(intloop).SerialNo))
                stbChunk = stbChunk & CD.C5 & AddDelimiter()


                ' Field 6 is "N" only when the deposited total is positive. A total of zero, a
                ' negative total, or a blank (Val gives 0) yields "Y".
                If Val(ChallanC5(intloop).TotalTAxDepositedInChallan) > 0 Then
                    CD.C6 = "N"
                Else
                    CD.C6 = "Y"
                End If
                stbChunk = stbChunk & CD.C6 & AddDelimiter()

                CD.C7 = ""
                stbChunk = stbChunk & CD.C7 & AddDelimiter()

                CD.C8 = ""
                stbChunk = stbChunk & CD.C8 & AddDelimiter()

                CD.C9 = ""
                stbChunk = stbChunk & CD.C9 & AddDelimiter()

                CD.C10 = ""
                stbChunk = stbChunk & CD.C10 & AddDelimiter()

                ' The bank challan number is written only when the deposited total is non-zero and
                ' both BankChallanNo and LastBSRCode are non-blank after trimming. For example,
                ' challan "00123" with an empty BSR code gives an empty field 11.
                If Val(ChallanC5(intloop).TotalTAxDepositedInChallan) = 0 Then
                    CD.C11 = ""
                ElseIf Len(Trim(ChallanC5(intloop).BankChallanNo)) > 0 And Trim(ChallanC5(intloop).LastBSRCode) = "" Then
                    CD.C11 = ""
                ElseIf Len(Trim(ChallanC5(intloop).BankChallanNo)) > 0 And Len(Trim(ChallanC5(intloop).LastBSRCode)) > 0 Then
                    CD.C11 = Trim(ChallanC5(intloop).BankChallanNo)
                Else
                    CD.C11 = ""
                End If
                stbChunk = stbChunk & CD.C11 & AddDelimiter()

                ' This updates the class members govsec and intCSIflg without reading them again
                ' here. A challan whose book-entry flag is not "Y" sets intCSIflg to 1. Every
                ' later "Y" challan then gets govsec False, unless the flag is reset elsewhere.
                If ChallanC5(intloop).WhetherTdsDepositedbyBookEntry = "Y" Then
                    If intCSIflg = 1 Then
                        govsec = False
                    Else
                        govsec = True
                    End If
                Else
                    intCSIflg = 1
                    govsec = False
                End If

                If (Deductor.DeductorType = "A" Or Deductor.DeductorType = "S") Then
                    CD.C12 = ""
                Else
                    CD.C12 = ""
                End If
                stbChunk = stbChunk & CD.C12 & AddDelimiter()

                ' For challans flagged "N", and for deductor types "A" or "S", field 13 gets
                ' LastChallanOrTransfer only when no bank challan number is present and a BSR code
                ' is. Any other "Y" challan gets LastChallanOrTransfer whenever TransferVoucherNo
                ' is non-empty; that length is checked untrimmed, so a string of spaces counts as
                ' present.
                If ChallanC5(intloop).WhetherTdsDepositedbyBookEntry = "N" Then
                    If Len(Trim(ChallanC5(intloop).BankChallanNo)) > 0 Then
                        CD.C13 = ""
                    ElseIf Len(Trim(ChallanC5(intloop).LastBSRCode)) > 0 Then
                        CD.C13 = Trim(ChallanC5(intloop).LastChallanOrTransfer)
                    ElseIf Trim(ChallanC5(intloop).LastChallanOrTransfer) = "" And Trim(ChallanC5(intloop).LastBSRCode) = "" Then
                        CD.C13 = ""
                    Else
                        CD.C13 = ""
                    End If
                ElseIf Deductor.DeductorType = "A" Or Deductor.DeductorType = "S" Then
                    If Len(Trim(ChallanC5(intloop).BankChallanNo)) > 0 Then
                        CD.C13 = ""
                    ElseIf Len(Trim(ChallanC5(intloop).LastBSRCode)) > 0 Then
                        CD.C13 = Trim(ChallanC5(intloop).LastChallanOrTransfer)
                    ElseIf Trim(ChallanC5(intloop).LastChallanOrTransfer) = "" And Trim(ChallanC5(intloop).LastBSRCode) = "" Then
                        CD.C13 = ""
                    Else
                        CD.C13 = ""
                    End If
                Else
                    CD.C13 = IIf(Len(ChallanC5(intloop).TransferVoucherNo) > 0, ChallanC5(intloop).LastChallanOrTransfer, "")
                End If


                stbChunk = stbChunk & CD.C13 & AddDelimiter()


                If (Deductor.DeductorType = "A" Or Deductor.DeductorType = "S") Then
                    CD.C14 = ""
                Else
                    CD.C14 = ""
                End If
                stbChunk = stbChunk & CD.C14 & AddDelimiter()


                ' For deductor types "A" and "S", the padded BSR code needs both a BSR code and a
                ' bank challan number. Other deductor types need only the BSR code.
                If Deductor.DeductorType = "A" Or Deductor.DeductorType = "S" Then
                    If Len(Trim(ChallanC5(intloop).LastBSRCode)) > 0 And Len(Trim(ChallanC5(intloop).BankChallanNo)) > 0 Then
                        CD.C15 = AddZero(ChallanC5(intloop).LastBSRCode, 7)
                    Else
                        CD.C15 = ""
                    End If
                Else
                    If Len(Trim(ChallanC5(intloop).LastBSRCode)) > 0 Then
                        CD.C15 = AddZero(ChallanC5(intloop).LastBSRCode, 7)
                    Else
                        CD.C15 = ""
                    End If
                End If

                stbChunk = stbChunk & CD.C15 & AddDelimiter()

                CD.C16 = ""
                stbChunk = stbChunk & CD.C16 & AddDelimiter()

                ' Field 17 is the last deposit date converted to text by DateToText.
                CD.C17 = DateToText(ChallanC5(intloop).LastDateOnWhichTaxDeposited)
                stbChunk = stbChunk & CD.C17 & AddDelimiter()

                CD.C18 = ""
                stbChunk = stbChunk & CD.C18 & AddDelimiter()

                CD.C19 = ""
                stbChunk = stbChunk & CD.C19 & AddDelimiter()

                CD.C20 = ""
                stbChunk = stbChunk & CD.C20 & AddDelimiter()

                CD.C21 = ""
                stbChunk = stbChunk & CD.C21 & AddDelimiter()

                CD.C22 = ""
                stbChunk = stbChunk & CD.C22 & AddDelimiter()

                CD.C23 = ""
                stbChunk = stbChunk & CD.C23 & AddDelimiter()

                CD.C24 = ""
                stbChunk = stbChunk & CD.C24 & AddDelimiter()

                CD.C25 = ""
                stbChunk = stbChunk & CD.C25 & AddDelimiter()

                CD.C26 = ""
                stbChunk = stbChunk & CD.C26 & AddDelimiter()

                CD.C27 = ""
                stbChunk = stbChunk & CD.C27 & AddDelimiter()

                ' Formatted like the deductee amounts: for example, "1500" becomes "1500.00" and
                ' 123456 becomes "123456.00", with no thousands separators.
                CD.C28 = FormatNumber(Val(ChallanC5(intloop).LasttotalTaxDeposited), 2, TriState.True, TriState.False, TriState.False)
                stbChunk = stbChunk & CD.C28 & AddDelimiter()

                CD.C29 = ""
                stbChunk = stbChunk & CD.C29 & AddDelimiter()


                CD.C30 = ""
                stbChunk = stbChunk & CD.C30 & AddDelimiter()

                CD.C31 = ""
                stbChunk = stbChunk & CD.C31 & AddDelimiter()

                CD.C32 = ""
                stbChunk = stbChunk & CD.C32 & AddDelimiter()

                CD.C33 = ""
                stbChunk = stbChunk & CD.C33 & AddDelimiter()

                CD.C34 = ""
                stbChunk = stbChunk & CD.C34 & AddDelimiter()

                CD.C35 = ""
                stbChunk = stbChunk & CD.C35 & AddDelimiter()

                CD.C36 = ""
                stbChunk = stbChunk & CD.C36 & AddDelimiter()

                ' The book-entry flag goes into field 37 only for years after 2009. For 2009 and
                ' earlier the field is empty.
                If AccYear > 2009 Then
                    CD.C37 = ChallanC5(intloop).WhetherTdsDepositedbyBookEntry
                Else : CD.C37 = ""
                End If
                stbChunk = stbChunk & CD.C37 & AddDelimiter()

                CD.C38 = ""
                stbChunk = stbChunk & CD.C38 & AddDelimiter()

                ' C39 and C40 each add one more delimiter, leaving fields 39 and 40 empty. The
                ' line passes through xplaceHidetxt twice, once after C39 and once after C40,
                ' before the line break.
                CD.C39 = AddDelimiter() & ""
                stbChunk = xplaceHidetxt(stbChunk & CD.C39)

                CD.C40 = AddDelimiter() & ""
                stbChunk = xplaceHidetxt(stbChunk & CD.C40) & Environment.NewLine

                ' The CD line is written before the deductee call, so each challan's DD lines
                ' follow directly after it in sw_txt.
                sw_txt.Write(stbChunk)

                ' The deductee method writes its lines itself and returns an empty string, so this
                ' append leaves sbStringData unchanged.
                sbStringData.Append(CreateDeducteeDetailC5(ChallanC5(intloop).SerialNo, CD.C4))

            Next
            ' The result is set only when every challan finishes. After an exception the function
            ' returns Nothing, and the lines already written stay in sw_txt.
            CreateChallanDetails_C5_old = sbStringData.ToString

        Catch ex As Exception

            ' Errors from this loop and those rethrown by the deductee method end here. They are
            ' shown to the user and not passed on to the caller.
            MsgBox(ex.Message.ToString)
        End Try
    End Function
End Class
