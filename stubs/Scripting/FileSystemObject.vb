' Stand-in for the COM Scripting runtime's FileSystemObject, over System.IO: only the members the two programs call.
Namespace Scripting
    Public Enum IOMode
        ForReading = 1
    End Enum

    Public Class FileSystemObject
        Public Function FileExists(ByVal FileSpec As String) As Boolean
            Return System.IO.File.Exists(FileSpec)
        End Function

        Public Function FolderExists(ByVal FolderSpec As String) As Boolean
            Return Directory.Exists(FolderSpec)
        End Function

        Public Sub CopyFile(ByVal Source As String, ByVal Destination As String, Optional ByVal OverWriteFiles As Boolean = True)
            System.IO.File.Copy(Source, Destination, OverWriteFiles)
        End Sub

        Public Function OpenTextFile(ByVal FileName As String, ByVal IOMode As IOMode) As TextStream
            ' IOMode is ignored and the file is always opened for reading, unlike the Scripting
            ' runtime, which can also open it for writing or appending.
            Return New TextStream(New StreamReader(FileName))
        End Function

        Public Function GetFile(ByVal FilePath As String) As FileItem
            If Not System.IO.File.Exists(FilePath) Then Throw New FileNotFoundException("File not found", FilePath)
            Return New FileItem(Path.GetFullPath(FilePath))
        End Function
    End Class

    Public Class TextStream
        Private ReadOnly reader As StreamReader

        Friend Sub New(ByVal reader As StreamReader)
            Me.reader = reader
        End Sub

        Public Function ReadLine() As String
            Return reader.ReadLine()
        End Function

        Public Sub Close()
            reader.Close()
        End Sub
    End Class

    Public Class FileItem
        ''' <summary>This file system keeps no 8.3 names, so the short path is the full path.</summary>
        Public ReadOnly ShortPath As String

        Friend Sub New(ByVal fullPath As String)
            ShortPath = fullPath
        End Sub
    End Class
End Namespace
