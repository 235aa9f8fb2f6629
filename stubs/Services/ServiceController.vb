' Stand-in for the Windows service manager: the state of service X is the text of Services/X beside this library (no file: not installed); the Net.exe stand-in changes it.
Namespace System.ServiceProcess
    Public Enum ServiceControllerStatus
        Stopped = 1
        Running = 4
        Paused = 7
    End Enum

    Public Class ServiceController
        Private ReadOnly name As String

        Public Sub New(ByVal name As String)
            Me.name = name
        End Sub

        Public ReadOnly Property Status As ServiceControllerStatus
            Get
                Dim f As String = Path.Combine(Path.GetDirectoryName(GetType(ServiceController).Assembly.Location), "Services", name)
                If Not File.Exists(f) Then Throw New InvalidOperationException("Service " & name & " was not found on computer '.'.")
                Return CType([Enum].Parse(GetType(ServiceControllerStatus), File.ReadAllText(f).Trim(), True), ServiceControllerStatus)
            End Get
        End Property
    End Class
End Namespace
