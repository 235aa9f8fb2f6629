Imports System.IO

Partial Public Class Frm_ExcelUtility
    Inherits System.Windows.Forms.Form

    ''' <summary>Timer2 is started once the validation utility is up; nothing more is asked of it, so one tick stops it.</summary>
    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick
        Timer2.Enabled = False
    End Sub

    Private Sub HindiDemoMenuItem_Click(sender As Object, e As EventArgs) Handles HindiDemoMenuItem.Click
        ShowDemo("HindiDemo")
    End Sub

    Private Sub EnglishDemoMenuItem_Click(sender As Object, e As EventArgs) Handles EnglishDemoMenuItem.Click
        ShowDemo("EnglishDemo")
    End Sub

    ''' <summary>
    ''' Opens the demo named by the first line of Settings\HindiDemo.txt or Settings\EnglishDemo.txt
    ''' beside the program (an address or a video file), as the shell opens it.
    ''' </summary>
    Private Sub ShowDemo(ByVal Demo As String)
        Dim filepath As String = Application.StartupPath & "\Settings\" & Demo & ".txt"
        If File.Exists(filepath) = False Then
            MsgBox("File not found")
            Exit Sub
        End If
        Try
            Process.Start(Trim(File.ReadAllLines(filepath)(0)))
        Catch ex As Exception
            CreateLog(ex, Me.Name, "ShowDemo")
            MsgBox(ex.Message.ToString)
        End Try
    End Sub

End Class
