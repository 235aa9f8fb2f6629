' Stand-in for the file validation utility (the FVU jar): checks a statement text file and leaves beside it the .fvu of a valid file or the .err report naming the bad records.
Module Fvu
    Private ReadOnly TanRule As New Regex("^[A-Z]{4}[0-9]{5}[A-Z]$")
    Private ReadOnly PanRule As New Regex("^([A-Z]{5}[0-9]{4}[A-Z]|PANNOTAVBL|PANAPPLIED|PANINVALID)$")

    ' Arguments: "<statement .txt>" "<challan status .csi or empty>" "<consolidated .tds/.fvu or empty>"
    Function Main(ByVal args() As String) As Integer
        Dim statement As String = args(0)
        Dim errFile As String = Path.ChangeExtension(statement, ".err"), fvuFile As String = Path.ChangeExtension(statement, ".fvu")
        File.Delete(errFile)
        File.Delete(fvuFile)
        Dim errors As List(Of String) = Check(statement, If(args.Length > 1, args(1), ""), If(args.Length > 2, args(2), ""))
        If errors.Count > 0 Then
            File.WriteAllLines(errFile, {"Statement " & statement & ": " & errors.Count & " error(s)"}.Concat(errors))
            Return 1
        End If
        File.Copy(statement, fvuFile)
        Return 0
    End Function

    Private Function Check(ByVal statement As String, ByVal csi As String, ByVal consolidated As String) As List(Of String)
        Dim errors As New List(Of String)
        If Not File.Exists(statement) Then errors.Add("Statement file not found") : Return errors
        If csi <> "" AndAlso Not File.Exists(csi) Then errors.Add("Challan status file not found: " & csi)
        Dim lines() As String = File.ReadAllLines(statement).Where(Function(l) l.Trim <> "").ToArray()
        Dim tan As String = "", batches As Integer = 0, batchLine As Integer = 0, challansDeclared As String = "", challans As Integer = 0
        Dim challanNo As String = "", cdLine As Integer = 0, deducteesDeclared As String = "", deductees As Integer = 0
        ' Counts declared by a batch header or a challan are compared once its records end.
        Dim closeChallan = Sub()
                               If cdLine > 0 AndAlso deducteesDeclared <> "" AndAlso Val(deducteesDeclared) <> deductees Then errors.Add("Line " & cdLine & " (CD, batch " & batches & ", challan " & challanNo & "): " & deducteesDeclared & " deductee records declared, " & deductees & " found")
                               cdLine = 0 : challanNo = "" : deductees = 0
                           End Sub
        Dim closeBatch = Sub()
                             closeChallan()
                             If batchLine > 0 AndAlso challansDeclared <> "" AndAlso Val(challansDeclared) <> challans Then errors.Add("Line " & batchLine & " (BH, batch " & batches & "): " & challansDeclared & " challan records declared, " & challans & " found")
                             challans = 0
                         End Sub
        For i As Integer = 0 To lines.Length - 1
            Dim f() As String = lines(i).Split("^"c)
            Dim n As Integer = i + 1
            Dim kind As String = If(f.Length > 1, f(1), "")
            Dim record As String = "Line " & n & " (" & kind & If(kind = "CD" OrElse kind = "DD", ", batch " & batches & ", challan " & If(kind = "CD", Field(f, 3), challanNo) & If(kind = "DD", ", deductee " & Field(f, 4), ""), "") & "): "
            If f(0) <> CStr(n) Then errors.Add(record & "record number " & f(0) & ", expected " & n)
            If (n = 1) <> (kind = "FH") Then errors.Add(record & If(n = 1, "file header (FH) expected", "file header out of place")) : Continue For
            Select Case kind
                Case "FH"
                    tan = Field(f, 7)
                    If Not TanRule.IsMatch(tan) Then errors.Add(record & "invalid TAN " & tan)
                Case "BH"
                    closeBatch()
                    batches += 1 : batchLine = n : challansDeclared = Field(f, 3)
                    If Field(f, 2) <> CStr(batches) Then errors.Add(record & "batch number " & Field(f, 2) & ", expected " & batches)
                    If Not {"24Q", "26Q", "27Q", "27EQ", "138", "140", "143", "144"}.Contains(Field(f, 4)) Then errors.Add(record & "invalid form " & Field(f, 4))
                    If Field(f, 12) <> "" AndAlso Field(f, 12) <> tan Then errors.Add(record & "TAN " & Field(f, 12) & " differs from the file header's " & tan)
                Case "CD"
                    closeChallan()
                    challans += 1 : cdLine = n : challanNo = Field(f, 3) : deducteesDeclared = Field(f, 4)
                    If Field(f, 2) <> CStr(batches) Then errors.Add(record & "batch number " & Field(f, 2) & ", expected " & batches)
                Case "DD"
                    deductees += 1
                    If Field(f, 2) <> CStr(batches) Then errors.Add(record & "batch number " & Field(f, 2) & ", expected " & batches)
                    If cdLine > 0 AndAlso Field(f, 3) <> challanNo Then errors.Add(record & "challan number " & Field(f, 3) & ", expected " & challanNo)
                    If Not PanRule.IsMatch(Field(f, 9)) Then errors.Add(record & "invalid PAN " & Field(f, 9))
                Case "SD", "C6A", "S16"
                Case Else
                    errors.Add(record & "unknown record type")
            End Select
            If batches = 0 AndAlso kind <> "FH" Then errors.Add(record & "record outside a batch")
        Next
        closeBatch()
        If lines.Length > 0 AndAlso Val(Field(lines(0).Split("^"c), 8)) <> batches Then errors.Add("Line 1 (FH): " & Field(lines(0).Split("^"c), 8) & " batches declared, " & batches & " found")
        ' A correction goes with the consolidated statement of the same TAN.
        If consolidated <> "" Then
            If Not File.Exists(consolidated) Then
                errors.Add("Consolidated file not found: " & consolidated)
            ElseIf Field(("" & File.ReadLines(consolidated).FirstOrDefault()).Split("^"c), 7) <> tan Then
                errors.Add("Line 1 (FH): TAN " & tan & " differs from the consolidated file's")
            End If
        End If
        Return errors
    End Function

    Private Function Field(ByVal f() As String, ByVal i As Integer) As String
        Return If(i < f.Length, f(i).Trim(), "")
    End Function
End Module
