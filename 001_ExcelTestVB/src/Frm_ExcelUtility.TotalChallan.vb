' Builds challan-detail records for a delimited text file and writes them to sw_txt, one per blank
' challan. Each pass of setTotalChallan fills the field values CD1 to CD40 according to AccYear
' and FormName, joins them with AddDelimiter into one line and writes it. The deposit date comes
' from row 30 of sheetDeductor and the deductor type from row 15. Deductee counts come from
' DT_DeducteeDetails or from getTotalDeducteeforChallan. The shared iLineCount gives each record
' its number and is also the line reported on error.
Imports System.IO
Imports System.Data.OleDb
Imports System.Text
Imports System.Resources
Imports Scripting
Imports DevExpress.Spreadsheet
Imports DevExpress.XtraEditors
Imports ExcelTestVB.mdlData
Imports System.Data.SqlClient
Imports System.Net.Http

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

#Region "Variable Declaration"
    Dim CD As mdlData.ChallanDetail
#End Region


    ''' <summary>
    ''' Writes one challan-detail line per blank challan to sw_txt. strSection is read from index 0,
    ''' so it needs at least totalChallan entries. A totalChallan of 0 writes nothing. Any exception
    ''' skips the remaining challans and is shown with its line number, and the function then
    ''' returns Nothing.
    ''' </summary>
    Private Function setTotalChallan(totalChallan As Double, ByRef strSection() As String) As String


        Dim fs As New Scripting.FileSystemObject
        ' CD1 to CD35 are locals typed Object, while CD36 to CD40 are the String fields declared
        ' after the function.
        Dim CD1, CD2, CD3, CD4, CD5, CD6, CD7, CD8, CD9, CD10, CD11, CD12, CD13, CD14, CD15, CD16, CD17, CD18, CD19, CD20, CD21, CD22, CD23, CD24, CD25, CD26, CD27, CD28, CD29, CD30, CD31, CD32, CD33, CD34, CD35 As Object
        ' iCount is a Double, so the loop runs while it stays at or below totalChallan: a value of
        ' 2.5 gives passes 1 and 2, and strSection(iCount - 1) converts it to an index implicitly.
        Dim iCount As Double
        Dim sb As New StringBuilder

        Try

            ' The query is deferred, so each Count re-runs it over the current rows. And evaluates
            ' both sides, so a DBNull in either ChallanSerialNo or TDS makes Field(Of Decimal)
            ' throw into the Catch.
            Dim challanRows = From P In DT_DeducteeDetails Where P.Field(Of Decimal)("ChallanSerialNo") = 0 And P.Field(Of Decimal)("TDS") = 0 Select P

            For iCount = 1 To totalChallan
                iLineCount = iLineCount + 1
                Dim dt As Date
                Dim dd As String
                Dim strMM As String
                'Newflowcode Start For Ay 2026 2027
                If AccYear >= 2026 Then
                    ' From AccYear 2026 the deductee count is taken per section, and the amount
                    ' fields are left at 0.00 or empty.
                    CD1 = iLineCount & AddDelimiter
                    CD2 = "CD" & AddDelimiter
                    CD3 = "1" & AddDelimiter
                    CD4 = "1" & AddDelimiter
                    ' The count uses the section at the same position as the challan, so the first
                    ' challan reads strSection(0).
                    CD5 = getTotalDeducteeforChallan(strSection(iCount - 1)) & AddDelimiter
                    CD6 = "Y" & AddDelimiter
                    CD7 = "0" & AddDelimiter
                    CD8 = "" & AddDelimiter
                    CD9 = "" & AddDelimiter
                    CD10 = "" & AddDelimiter
                    CD11 = "" & AddDelimiter
                    CD12 = "" & AddDelimiter
                    CD13 = "" & AddDelimiter
                    CD14 = "" & AddDelimiter
                    CD15 = "" & AddDelimiter
                    CD16 = "" & AddDelimiter
                    CD17 = "" & AddDelimiter

                    If FormName = "24Q" Then
                        CD18 = "" & AddDelimiter
                        'Challan Deposit Date
                        dt = CDate(sheetDeductor.Cells(30, 1).DisplayText)
                        ' CDate parses the cell's displayed text and throws on text it cannot read
                        ' as a date, which ends the loop in the Catch. The date is written as
                        ' two-digit day, two-digit month and four-digit year with no separators.
                        dd = dt.ToString("ddMMyyyy")

                        ' Any /, \ or - is stripped from the formatted text before it becomes the
                        ' field.
                        strMM = xplace(dd, "/", "")
                        strMM = xplace(strMM, "\", "")
                        CD19 = xplace(strMM, "-", "") & AddDelimiter
                        CD20 = "" & AddDelimiter
                        CD21 = "0.00" & AddDelimiter
                    Else
                        CD18 = "" & AddDelimiter
                        'Challan Deposit Date
                        dt = CDate(sheetDeductor.Cells(30, 1).DisplayText)
                        dd = dt.ToString("ddMMyyyy")

                        strMM = xplace(dd, "/", "")
                        strMM = xplace(strMM, "\", "")
                        CD19 = xplace(strMM, "-", "") & AddDelimiter
                        CD20 = "" & AddDelimiter
                        CD21 = "0.00" & AddDelimiter
                    End If

                    '33 Challan Total Amount Paid
                    CD22 = Trim("0.00") & AddDelimiter
                    CD23 = "" & AddDelimiter
                    CD24 = "" & AddDelimiter
                    CD25 = "" & AddDelimiter
                    CD26 = "" & AddDelimiter
                    CD27 = "" & AddDelimiter
                    CD28 = "" & AddDelimiter
                    CD29 = "" & AddDelimiter
                    ' CD30 to CD40 carry no delimiter here, so the record ends right after CD29's
                    ' delimiter.
                    CD30 = ""
                    CD31 = ""
                    CD32 = ""
                    CD33 = ""
                    CD34 = ""
                    CD35 = ""
                    CD36 = ""
                    CD37 = ""
                    CD38 = ""
                    CD39 = ""
                    CD40 = ""
                Else
                    ' Before 2026 the deductee count comes from the table rather than per section,
                    ' and the deposit date sits in CD17 instead of CD19.
                    CD1 = iLineCount & AddDelimiter
                    CD2 = "CD" & AddDelimiter
                    CD3 = "1" & AddDelimiter
                    CD4 = "1" & AddDelimiter
                    ' This is the number of deductee rows whose ChallanSerialNo and TDS are both
                    ' 0, and the same count is written for every challan.
                    CD5 = challanRows.Count.ToString & AddDelimiter
                    CD6 = "Y" & AddDelimiter
                    CD7 = "0" & AddDelimiter
                    CD8 = "" & AddDelimiter
                    CD9 = "" & AddDelimiter
                    CD10 = "" & AddDelimiter
                    CD11 = "" & AddDelimiter
                    CD12 = "" & AddDelimiter
                    CD13 = "" & AddDelimiter
                    CD14 = "" & AddDelimiter
                    CD15 = "" & AddDelimiter
                    CD16 = "" & AddDelimiter

                    'Challan Deposit Date
                    dt = CDate(sheetDeductor.Cells(30, 1).DisplayText)
                    dd = dt.ToString("ddMMyyyy")

                    strMM = xplace(dd, "/", "")
                    strMM = xplace(strMM, "\", "")
                    CD17 = xplace(strMM, "-", "") & AddDelimiter

                    If FormName = "24Q" Then
                        ' For 24Q, CD18 holds the quarter-end text from getQuarterTo(nQuarter)
                        ' with /, \, -, tab and carriage return removed.
                        Dim strMMQuarter As String = Format(Trim(getQuarterTo(nQuarter)), "ddMMyyyy")
                        strMM = xplace(strMMQuarter, "/", "")
                        strMM = xplace(strMM, "\", "")
                        strMM = xplace(strMM, "-", "")

                        strMM = xplace(strMM, vbTab, "")
                        CD18 = xplace(strMM, vbCr, "") & AddDelimiter
                        CD19 = "" & AddDelimiter
                        CD20 = "" & AddDelimiter

                        '34 Section Code
                        If AccYear < 2013 Then 'Section code shearing Notapplicable in 2013
                            ' Before 2013 the deductor type in row 15 picks the section code: a
                            ' type code of K, M, P, T, J, B, Q or F gives 92B, and any other gives
                            ' 92A, so code A yields 92A. IIf evaluates every comparison, so
                            ' GetCompTypeCode is called eight times.
                            CD21 = IIf(Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString))) = "K" Or Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString))) = "M" Or Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString))) = "P" Or Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString))) = "T" Or Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString))) = "J" Or Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString))) = "B" Or Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString))) = "Q" Or Trim(GetCompTypeCode(Trim(sheetDeductor.Cells(15, 1).Value.ToString))) = "F", "92B", "92A") & AddDelimiter
                        Else
                            CD21 = "" & AddDelimiter
                        End If
                    Else
                        'Challan Deposit Date
                        dt = CDate(sheetDeductor.Cells(30, 1).DisplayText)
                        dd = dt.ToString("ddMMyyyy")

                        strMM = xplace(dd, "/", "")
                        strMM = xplace(strMM, "\", "")
                        CD18 = xplace(strMM, "-", "") & AddDelimiter
                        CD19 = "" & AddDelimiter
                        CD20 = "" & AddDelimiter

                        ' For forms other than 24Q, years after 2012 leave CD21 empty, and earlier
                        ' years take the section code from this challan's strSection entry.
                        If AccYear > 2012 Then
                            'Series of tax rate (Not Applicalble after 2013-14)
                            CD21 = "" & AddDelimiter
                        Else
                            CD21 = Trim(getSectionCode(strSection(iCount - 1))) & AddDelimiter
                        End If
                    End If

                    CD22 = "" & AddDelimiter
                    CD23 = "" & AddDelimiter
                    CD24 = "" & AddDelimiter
                    CD25 = "" & AddDelimiter
                    CD26 = "" & AddDelimiter

                    ' The amount fields CD27 to CD35 are fixed at 0.00, so every record carries
                    ' zero amounts.
                    CD27 = "0.00" & AddDelimiter
                    CD28 = Trim("0.00") & AddDelimiter
                    CD29 = "0.00" & AddDelimiter
                    CD30 = "0.00" & AddDelimiter
                    CD31 = "0.00" & AddDelimiter
                    CD32 = "0.00" & AddDelimiter
                    CD33 = "0.00" & AddDelimiter
                    CD34 = "0.00" & AddDelimiter
                    CD35 = "0.00" & AddDelimiter

                    'for section shearing not applicable
                    CD36 = "" & AddDelimiter
                    CD37 = "" & AddDelimiter
                    CD38 = "" & AddDelimiter
                    CD39 = ""
                    ' Above 2011, CD39 becomes 0.00 with a delimiter, and otherwise it is empty.
                    ' CD40 is empty either way.
                    If AccYear > 2011 Then
                        CD39 = Trim("0.00") & AddDelimiter
                        CD40 = "" & AddDelimiter
                    Else
                        CD39 = "" & AddDelimiter
                        CD40 = "" & AddDelimiter
                    End If
                End If

                ' Above 2011 all 40 fields are joined. The next branch is reached only for years
                ' above 2010 that are not above 2011, and it drops CD40. At or below 2010 nothing
                ' is appended, so that pass writes an empty builder.
                If AccYear > 2011 Then
                    sb.Append(CD1 & CD2 & CD3 & CD4 & CD5 & CD6 & CD7 & CD8 & CD9 & CD10 & CD11 & CD12 & CD13 & CD14 & CD15 & CD16 & CD17 & CD18 & CD19 & CD20 & CD21 & CD22 & CD23 & CD24 & CD25 & CD26 & CD27 & CD28 & CD29 & CD30 & CD31 & CD32 & CD33 & CD34 & CD35 & CD36 & CD37 & CD38 & CD39 & CD40 & Environment.NewLine)
                ElseIf AccYear > 2010 And AccYear < 2013 Then
                    sb.Append(CD1 & CD2 & CD3 & CD4 & CD5 & CD6 & CD7 & CD8 & CD9 & CD10 & CD11 & CD12 & CD13 & CD14 & CD15 & CD16 & CD17 & CD18 & CD19 & CD20 & CD21 & CD22 & CD23 & CD24 & CD25 & CD26 & CD27 & CD28 & CD29 & CD30 & CD31 & CD32 & CD33 & CD34 & CD35 & CD36 & CD37 & CD38 & CD39 & Environment.NewLine)
                End If
                ' At this point sb holds only this pass's record, because it is cleared at the end
                ' of every pass.
                sw_txt.Write(sb)

                'challan section create for 24q change in file format
                If FormName = "24Q" Then
                    ' The form type chooses the nil-deductee builder, each called with 1, 1,
                    ' AccYear and 0, and 24Q also passes an empty string. Any other FormName
                    ' appends nothing.
                    sb.Append(CreateNilDeducteeDetail_24Q(1, 1, "", AccYear, 0))
                ElseIf FormName = "26Q" Then
                    sb.Append(CreateNilDeducteeDetail26Q(1, 1, AccYear, 0))
                ElseIf FormName = "27Q" Then
                    sb.Append(CreateNilDeducteeDetail27Q(1, 1, AccYear, 0))
                ElseIf FormName = "27EQ" Then
                    sb.Append(CreateNilDeducteeDetail27EQ(1, 1, AccYear, 0))
                End If
                ' Without this Clear, the next pass's Write would output this record again ahead
                ' of its own.
                sb.Clear()


                ' This second advance makes record numbering step by two per challan.
                iLineCount = iLineCount + 1
            Next
            setTotalChallan = sb.ToString
        Catch ex As Exception
            ' FinishWaiting runs before the message box. The message shows iLineCount, which has
            ' already been advanced for the challan whose fields failed.
            FinishWaiting()
            MsgBox("Error in Challan Details - Line No:" & iLineCount & "  , Error Type : " & ex.Message, MsgBoxStyle.OkOnly)
        End Try

    End Function
    ''' <summary>
    ''' These five fields belong to the form and keep their last values between calls.
    ''' setTotalChallan assigns each of them in both layouts before joining, so earlier values never
    ''' reach a record.
    ''' </summary>
    Private CD36, CD37, CD38, CD39, CD40 As String

End Class
