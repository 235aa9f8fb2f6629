Imports System.Windows.Forms

''' <summary>
''' Run as "mono Liveupdate.Tests.exe RECORD [ANSWERS] [cancel]" from a copy in a prepared install folder: starts
''' TDSLiveUpdate.exe there as a user does (its own Main), writes each message box's text and the button pressed to
''' RECORD, pressing the buttons named in ANSWERS (comma separated, in order; otherwise the first button). With
''' "cancel" it presses Stop Download once a download has begun.
''' </summary>
Module Driver
    Private record As String
    Private answers As New Queue(Of String)
    Private cancel As Boolean

    Function Main(ByVal args As String()) As Integer
        record = args(0)
        If args.Length > 1 AndAlso args(1) <> "" Then answers = New Queue(Of String)(args(1).Split(","c))
        cancel = args.Length > 2 AndAlso args(2) = "cancel"
        Dim watcher As New Thread(AddressOf Watch)
        watcher.IsBackground = True
        watcher.Start()
        Return AppDomain.CurrentDomain.ExecuteAssembly(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TDSLiveUpdate.exe"))
    End Function

    Private Sub Watch()
        Dim seen As New List(Of Form)
        Do
            Thread.Sleep(100)
            Try
                For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                    If f.GetType().Name = "MessageBoxForm" AndAlso Not seen.Contains(f) Then
                        seen.Add(f)
                        Dim text As String = CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f))
                        Dim buttons As Button() = f.Controls.OfType(Of Button)().ToArray()
                        Dim wanted As String = If(answers.Count > 0, answers.Dequeue(), buttons(0).Text)
                        Dim button As Button = buttons.First(Function(b) b.Text.Replace("&", "") = wanted)
                        File.AppendAllText(record, text.Replace(vbCr, "").Replace(vbLf, " ") & " -> " & wanted & vbLf)
                        f.BeginInvoke(New MethodInvoker(AddressOf button.PerformClick))
                    ElseIf cancel AndAlso f.Name = "liveupdate" AndAlso f.Controls("lblInfo").Text.StartsWith("Downloading") Then
                        cancel = False
                        Dim button As Button = CType(f.Controls("btn_cancel"), Button)
                        f.BeginInvoke(New MethodInvoker(AddressOf button.PerformClick))
                    End If
                Next
            Catch ex As InvalidOperationException
                ' The open forms changed while being read: look again.
            End Try
        Loop
    End Sub
End Module
