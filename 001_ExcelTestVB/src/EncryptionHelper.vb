''' <summary>
''' Decryption of the lines of webapp.ini. They are encrypted with the vendor's key, which is not
''' part of this program, so nothing can be decrypted: the result is empty and the web
''' registration that uses it refuses.
''' </summary>
Public Class EncryptionHelper

    Public Shared Function Decrypt(ByVal cipherText As String) As String
        Return ""
    End Function

End Class
