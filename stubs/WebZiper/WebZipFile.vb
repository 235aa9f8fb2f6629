' Stand-in for the maker's zip checker Web.Ziper, over DotNetZip: only the members the updater calls.
Namespace Web.Ziper.Zip
    Public Class WebZipFile
        Private ReadOnly path As String

        Public Sub New(ByVal path As String)
            Me.path = path
        End Sub

        ''' <summary>True when the archive reads whole; with testData every entry is also inflated and its CRC checked.</summary>
        Public Function TestArchive(ByVal testData As Boolean) As Boolean
            Try
                Using zip As Ionic.Zip.ZipFile = Ionic.Zip.ZipFile.Read(path)
                    If testData Then
                        For Each e As Ionic.Zip.ZipEntry In zip
                            If Not e.IsDirectory Then e.Extract(Stream.Null)
                        Next
                    End If
                End Using
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function
    End Class
End Namespace
