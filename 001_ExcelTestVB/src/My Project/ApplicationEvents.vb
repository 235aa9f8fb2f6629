Namespace My

    Partial Friend Class MyApplication

        ''' <summary>
        ''' The utility is started with the revise workbook, the consolidated file (or "") and the
        ''' form name (24Q, 26Q, 27Q, 27EQ); they are handed to the form before it is shown.
        ''' </summary>
        Private Sub MyApplication_Startup(sender As Object, e As ApplicationServices.StartupEventArgs) Handles Me.Startup
            Dim args = e.CommandLine
            Frm_ExcelUtility.SendOption(If(args.Count > 0, args(0), ""), If(args.Count > 1, args(1), ""), If(args.Count > 2, args(2), ""))
        End Sub

    End Class

End Namespace
