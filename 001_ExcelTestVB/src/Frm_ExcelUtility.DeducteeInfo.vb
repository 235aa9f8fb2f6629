' Turns the deductee rows of the active worksheet `sheet` into delimited "DD" text lines for one
' challan, reading values by fixed column index and assembling each line from the form-level
' DD1–DD42 fields. A first pass over the rows decides whether the sheet holds a zero-amount row
' and records that in `isChallanWithNil`. A second pass emits one line per matching row and
' advances the shared counters `iLineCount`, `dlDeducteeCount` and `dlDeducteeNo`. When the
' conditions after that pass hold, the text from setDeducteeInfoNew is appended. `sheet` must
' already point at the deductee worksheet before the call.
Imports DevExpress.Spreadsheet
Imports Newtonsoft.Json.JsonConvert
Imports Newtonsoft.Json
Imports System.Text
Imports DevExpress.XtraSpreadsheet.Commands
Imports DevExpress.XtraSpreadsheet.Services
Imports ExcelTestVB.MdlMain


Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds the DD lines for one challan from rows whose column 18 equals iChallanSeqNo and whose
    ''' amount in column 8 is above zero. BH3, CD4 and isNilChallan are parameters that hide the
    ''' form fields of the same names, so changes to them stay inside this call; bAbondon is handed
    ''' back to the caller. On an
    ''' exception the messages are shown and the function returns Nothing.
    ''' </summary>
    Private Function setDeducteeInfo(ByVal iChallanSeqNo As Integer, ByVal BH3 As String, ByVal LineCount As Integer, Optional ByVal CD4 As String = "", Optional ByRef bAbondon As Boolean = False, Optional ByVal isNilChallan As Boolean = False) As String
        ' Declared outside the Try so the Catch block can still report which row was being read
        ' when the failure happened.
        Dim i As Integer
        Dim bNilChallanFound As Boolean = False
        Try

            ' Removes "^" and takes the leading number, so "3^" gives 3, and an empty CD4 gives 0.
            Dim iChallanNo As Integer = Val(Replace(CD4, "^", ""))
            Dim sbDeductee = New System.Text.StringBuilder()

            ' Per-challan deductee serial that starts at 1 on every call.
            Dim DeducteeCount As Double = 1
            ' `iLineCount` is form state, so the caller can read the next free line number after
            ' this returns.
            iLineCount = LineCount + 1

            Dim fileSys As New Scripting.FileSystemObject
            Dim _EndRowIndex As Integer
            Dim _EndRowIndex1 As Integer
            Dim wbook As IWorkbook
            wbook = SpreadsheetControl1.Document
            _EndRowIndex = sheet.GetDataRange.BottomRowIndex
            sheetChallan = wbook.Worksheets("Challan Details")
            _EndRowIndex1 = sheetChallan.GetDataRange.BottomRowIndex - 2 ' 2 rows are reserved for header and last summary row
            iNilChallan = 0
            ' For a non-nil challan this stops at the first row whose amount text is zero,
            ' negative or blank, because Val("") is 0. When isNilChallan is True,
            ' `bNilChallanFound` starts False, so the test never passes.
            For i = 2 To _EndRowIndex
                If Val(sheet.Cells(i, 8).DisplayText & "") <= 0 And (Not isNilChallan Or bNilChallanFound) Then
                    ' `And` binds tighter than `Or`, so this reads (both columns 0 and 4 blank) Or
                    ' iNilChallan > _EndRowIndex, and a blank row counts as end of data rather
                    ' than a nil row.
                    If sheet.Cells(i, 0).DisplayText.Trim = "" And sheet.Cells(i, 4).DisplayText.Trim = "" Or iNilChallan > _EndRowIndex Then
                        Exit For
                    Else
                        ' Only ever set to True here, never cleared, so the flag persists across
                        ' calls for later challans.
                        isChallanWithNil = True
                        bNilChallanFound = True
                        Exit For
                    End If

                End If

            Next

            For i = 2 To _EndRowIndex
                ' Checked before the end-of-data test, so any positive-amount row with no challan
                ' sequence makes the caller abandon, whichever challan it belongs to.
                If Val(sheet.Cells(i, 18).DisplayText & "") = 0 And Val(sheet.Cells(i, 8).DisplayText & "") > 0 Then bAbondon = True

                ' The first row blank in both columns 0 and 4 ends the scan, so rows after a gap
                ' are never read.
                If sheet.Cells(i, 0).DisplayText.Trim = "" And sheet.Cells(i, 4).DisplayText.Trim = "" Then Exit For

                If Val(UtilityFunction.DBNullToStr(sheet.Cells(i, 8).DisplayText)) > 0 Then
                    ' A row with an amount but a blank column 0 also ends the scan.
                    If Trim(sheet.Cells(i, 0).DisplayText) = "" Then Exit For
                    If Val(sheet.Cells(i, 18).DisplayText & "") = iChallanSeqNo Then

                        StartWaiting("Challan NO:" & iChallanNo & " , Line No :" & iLineCount)

                        ' Every field carries its own trailing delimiter, and an empty field is
                        ' just the delimiter, so positions stay fixed.
                        DD1 = iLineCount & UtilityFunction.AddDelimiter()
                        DD2 = "DD" & UtilityFunction.AddDelimiter()
                        DD3 = BH3 & UtilityFunction.AddDelimiter()
                        ' CD4 goes in unchanged with no delimiter added, so it must already end
                        ' with one.
                        DD4 = CD4
                        DD5 = DeducteeCount & UtilityFunction.AddDelimiter()
                        DD6 = "O" & UtilityFunction.AddDelimiter()
                        DD7 = UtilityFunction.AddDelimiter() & ""
                        DD8 = Trim(sheet.Cells(i, 1).DisplayText) & UtilityFunction.AddDelimiter()
                        DD9 = UtilityFunction.AddDelimiter() & ""
                        DD10 = Trim(sheet.Cells(i, 2).DisplayText) & UtilityFunction.AddDelimiter()
                        DD11 = UtilityFunction.AddDelimiter() & ""

                        DD12 = PreAddZero(Trim(sheet.Cells(i, 3).DisplayText), 10) & UtilityFunction.AddDelimiter()
                        ' Tabs, line feeds and carriage returns are removed so the text cannot
                        ' split the record across lines.
                        DD13 = Replace(Replace(Replace(Trim(sheet.Cells(i, 4).DisplayText), vbTab, ""), vbLf, ""), vbCr, "") & UtilityFunction.AddDelimiter()
                        DD14 = String.Format("{0:00#}", sheet.Cells(i, 10).DisplayText) & UtilityFunction.AddDelimiter()
                        DD15 = String.Format("{0:00#}", sheet.Cells(i, 11).DisplayText) & UtilityFunction.AddDelimiter()
                        DD16 = String.Format("{0:00#}", sheet.Cells(i, 12).DisplayText) & UtilityFunction.AddDelimiter()
                        DD17 = String.Format("{0:00#}", sheet.Cells(i, 13).DisplayText) & UtilityFunction.AddDelimiter()
                        DD18 = UtilityFunction.AddDelimiter() & "" ' past employment
                        DD19 = String.Format("{0:00#}", sheet.Cells(i, 15).DisplayText) & UtilityFunction.AddDelimiter()
                        DD20 = UtilityFunction.AddDelimiter() & ""
                        DD21 = UtilityFunction.AddDelimiter() & ""
                        DD22 = String.Format("{0:00#}", sheet.Cells(i, 5).DisplayText) & UtilityFunction.AddDelimiter()
                        ' CDate parses the displayed text with the current culture, so a cell
                        ' showing 05-Apr-2013 becomes "05042013". Blank or unparseable text
                        ' throws, which sends control to the Catch block.
                        DD23 = Replace(Replace(Replace(CDate(sheet.Cells(i, 6).DisplayText).ToString("ddMMyyyy"), "/", ""), "\", ""), "-", "") & UtilityFunction.AddDelimiter()
                        DD24 = Replace(Replace(Replace(CDate(sheet.Cells(i, 14).DisplayText).ToString("ddMMyyyy"), "/", ""), "\", ""), "-", "") & UtilityFunction.AddDelimiter()
                        DD25 = UtilityFunction.AddDelimiter() & ""
                        DD26 = String.Format("{0:0000#}", sheet.Cells(i, 8).DisplayText) & UtilityFunction.AddDelimiter()
                        DD27 = UtilityFunction.AddDelimiter() & ""
                        ' From year 2013 on, this field is left empty; earlier years take column
                        ' 7.
                        If AccYear > 2012 Then
                            DD28 = UtilityFunction.AddDelimiter() & ""
                        Else
                            DD28 = Trim(sheet.Cells(i, 7).DisplayText) & UtilityFunction.AddDelimiter()
                        End If
                        DD29 = UtilityFunction.AddDelimiter() & ""
                        DD30 = Trim(sheet.Cells(i, 19).DisplayText) & UtilityFunction.AddDelimiter()
                        DD31 = UtilityFunction.AddDelimiter() & ""
                        DD32 = UtilityFunction.AddDelimiter() & ""
                        DD33 = ""
                        ' Integer years split the same way as above: before 2013, all six fields
                        ' are empty; from 2013, DD33 comes from getSectionCodeFY2013 on column 0
                        ' and DD34 from column 20.
                        If AccYear < 2013 Then
                            DD33 = UtilityFunction.AddDelimiter() & ""
                            DD34 = UtilityFunction.AddDelimiter() & ""
                            DD35 = UtilityFunction.AddDelimiter() & ""
                            DD36 = UtilityFunction.AddDelimiter() & ""
                            DD37 = UtilityFunction.AddDelimiter() & ""
                            DD38 = UtilityFunction.AddDelimiter() & ""
                        Else
                            DD33 = Trim(getSectionCodeFY2013(sheet.Cells(i, 0).DisplayText)) & UtilityFunction.AddDelimiter()
                            DD34 = Trim(sheet.Cells(i, 20).DisplayText) & UtilityFunction.AddDelimiter()
                            DD35 = UtilityFunction.AddDelimiter() & ""
                            DD36 = UtilityFunction.AddDelimiter() & ""
                            DD37 = UtilityFunction.AddDelimiter() & ""
                            DD38 = UtilityFunction.AddDelimiter() & ""
                        End If
                        DD39 = UtilityFunction.AddDelimiter() & ""
                        DD40 = UtilityFunction.AddDelimiter() & ""
                        DD41 = UtilityFunction.AddDelimiter() & ""
                        DD42 = UtilityFunction.AddDelimiter() & ""

                        ' The joined fields are passed through xplace with vbTab, vbLf and vbCr,
                        ' and a newline is added, giving one line per deductee.
                        sbDeductee.Append(xplace(xplace(xplace(DD1 & DD2 & DD3 & DD4 & DD5 & DD6 & DD7 & DD8 & DD9 & DD10 & DD11 & DD12 & DD13 & DD14 & DD15 & DD16 & DD17 & DD18 & DD19 & DD20 & DD21 & DD22 & DD23 & DD24 & DD25 & DD26 & DD27 & DD28 & DD29 & DD30 & DD31 & DD32 & DD33 & DD34 & DD35 & DD36 & DD37 & DD38 & DD39 & DD40 & DD41 & DD42, vbTab, ""), vbLf, ""), vbCr, "") & Environment.NewLine)
                        ' `dlDeducteeNo` counts deductees only for the challan whose number equals
                        ' dlTotalNoChallan - 2, and only from year 2013.
                        If AccYear > 2012 And iChallanNo = dlTotalNoChallan - 2 Then
                            dlDeducteeNo = dlDeducteeNo + 1
                        End If
                        ' Both counters advance only for written rows. With LineCount 10 and three
                        ' matching rows, the lines are numbered 11–13, iLineCount ends at 14 and
                        ' dlDeducteeCount at 4.
                        iLineCount = iLineCount + 1
                        DeducteeCount = DeducteeCount + 1
                        dlDeducteeCount = DeducteeCount
                    End If
                End If
            Next
            ' Compare challan number to the last challan because last challan would not be converted
            If isChallanWithNil And AccYear > 2012 And iChallanNo = _EndRowIndex1 Then
                ' If nothing was counted for that challan, the serial passed on restarts at 1.
                If dlDeducteeNo = 0 Then dlDeducteeCount = 1
                CreateLog("Step 2", "btn_export_Click", "setDeducteeInfoNew ")
                ' `iLineCount` here is already the next free line number, so the appended lines
                ' continue the numbering.
                sbDeductee.Append(setDeducteeInfoNew(dlDeducteeCount, 11111, BH3, CD4, iLineCount, bAbondon, isNilChallan))
            End If

            ' Yields an empty string when no row matched the challan.
            setDeducteeInfo = sbDeductee.ToString()
        Catch ex As Exception
            ' Shows the line number that was reached when the error occurred.
            MsgBox(iLineCount)
            FinishWaiting()
            ' `i` is the zero-based row index, so i + 1 is the row number as shown in the sheet.
            CreateLog(ex, "btn_export_Click", "setDeducteeInfo : Row -" & i + 1 & "")
            MsgBox(ex.Message.ToString)
        End Try
    End Function

End Class
