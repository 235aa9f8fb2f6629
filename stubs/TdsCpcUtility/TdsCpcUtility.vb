' Stand-in for the vendor's tdscpcutility.exe: does the three jobs the Excel utility starts it for and logs each in tdscpcutility.log beside itself.
Module TdsCpcUtility
    ' Arguments: 0 <year> 0 <job> 0 ..., by job:
    '   13 validate:      Server A "<statement>" "<TDSCSI.csi or empty>" "<consolidated>" "<FVU jar>" C <Y|N>
    '   10 CSI download:  A <TAN> "<folder>" [<from> <to>, ddMMyyyy]
    '   14 ADP:           A "<MySQL password>" "<statement>" "<ADP folder>"
    Function Main(ByVal args() As String) As Integer
        Select Case args(3)
            Case "13"
                ' Runs the jar it is given on the statement, as the program's own ValidateFVU does, and
                ' waits for it: the jar leaves the .fvu or the .err beside the statement.
                Log("13 validate " & args(7))
                Dim p As Process = Process.Start(New ProcessStartInfo(args(10), """" & args(7) & """ """ & args(8) & """ """ & args(9) & """"))
                p.WaitForExit()
                Return p.ExitCode
            Case "10"
                ' The challan status file of the TAN, written into the folder: nothing can be asked
                ' of the bank here, so it holds the TAN, the dates asked for (if any) and the date
                ' of the request only.
                Log("10 CSI " & String.Join(" ", args.Skip(6)))
                File.WriteAllText(args(7) & "\TDSCSI.csi", String.Join("^", args.Skip(6).Where(Function(a, i) i <> 1)) & "^" & Date.Today.ToString("ddMMyyyy") & Environment.NewLine)
            Case "14"
                ' Hands the statement to Web-TDSADP, which needs a statement without an error report.
                If Not File.Exists(args(7)) Then Log("14 ADP: statement not found " & args(7)) : Return 1
                Log("14 ADP " & args(7) & " " & args(8))
            Case Else
                Log("unknown job " & String.Join(" ", args))
                Return 1
        End Select
        Return 0
    End Function

    Private Sub Log(ByVal text As String)
        ' Started by a path written with backslashes: read those as separators to find its folder.
        Dim dir As String = Path.GetDirectoryName(Reflection.Assembly.GetEntryAssembly().Location.Replace("\"c, Path.DirectorySeparatorChar))
        File.AppendAllText(Path.Combine(dir, "tdscpcutility.log"), Date.Now.ToString() & " : " & text & Environment.NewLine)
    End Sub
End Module
