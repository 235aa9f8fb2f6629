''' <summary>
''' Asks the date range of the challan status enquiry (CSI) to download for the return being
''' generated (TANNoForCSI, Global_FVUYear). OK fetches TDSCSI.csi of the TAN for those dates into
''' the folder TDSCSIFile and sets IsCSINeeded, which lets the generation go on; closing it any
''' other way, or a failed fetch, stops the generation.
''' </summary>
Public Class frmcsidate
    Inherits Form

    Friend WithEvents dtpFromDate As New DateTimePicker With {.Format = DateTimePickerFormat.Custom, .CustomFormat = "dd/MM/yyyy", .Location = New Point(110, 45), .Width = 120}
    Friend WithEvents dtpToDate As New DateTimePicker With {.Format = DateTimePickerFormat.Custom, .CustomFormat = "dd/MM/yyyy", .Location = New Point(110, 75), .Width = 120}
    Friend WithEvents btnOK As New Button With {.Text = "&OK", .Location = New Point(60, 115)}
    Friend WithEvents btnCancel As New Button With {.Text = "&Cancel", .Location = New Point(150, 115), .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Text = "Challan Status Enquiry - " & TANNoForCSI
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MaximizeBox = False : MinimizeBox = False
        ClientSize = New Size(290, 155)
        Controls.Add(New Label With {.Text = "Date range of the challans to download", .Location = New Point(20, 15), .AutoSize = True})
        Controls.Add(New Label With {.Text = "From Date", .Location = New Point(20, 48), .AutoSize = True})
        Controls.Add(New Label With {.Text = "To Date", .Location = New Point(20, 78), .AutoSize = True})
        Controls.AddRange({dtpFromDate, dtpToDate, btnOK, btnCancel})
        AcceptButton = btnOK : CancelButton = btnCancel
        ' The financial year of the return: 1 April to 31 March.
        If Val(Global_FVUYear) > 0 Then
            dtpFromDate.Value = New Date(Val(Global_FVUYear), 4, 1)
            dtpToDate.Value = New Date(Val(Global_FVUYear) + 1, 3, 31)
        End If
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        If dtpFromDate.Value.Date > dtpToDate.Value.Date Then
            MsgBox("From Date should not be after To Date")
            Exit Sub
        End If
        ' Fetched through tdscpcutility.exe of the install, as Generatefile fetches it when
        ' csiconfig.txt is present, with the chosen dates after the folder.
        Try
            Process.Start(Replace(SearchOSDrivePath(), "Settings", "") & "tdscpcutility.exe", 0 & " " & 2017 & " " & 0 & " " & 10 & " " & 0 & " " & "A " & TANNoForCSI & " " & ControlChars.Quote & TDSCSIFile & ControlChars.Quote &
                " " & Format(dtpFromDate.Value, "ddMMyyyy") & " " & Format(dtpToDate.Value, "ddMMyyyy")).WaitForExit()
            IsCSINeeded = True
            DialogResult = DialogResult.OK
        Catch ex As Exception
            CreateLog(ex, "frmcsidate", "btnOK_Click")
            DialogResult = DialogResult.Cancel
        End Try
    End Sub

End Class
