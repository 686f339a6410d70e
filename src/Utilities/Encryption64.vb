Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Namespace Utilities
    ''' <summary>
    ''' Symmetric encryption of stored secrets (passwords, keys): DES with the first eight bytes of
    ''' the key string, the result Base64 text. Decrypt with the same key reads back what Encrypt
    ''' stored.
    ''' </summary>
    Public Class Encryption64
        ''' <summary>
        ''' The same fixed eight-byte IV serves every call, so a given text and key always encrypt
        ''' to the same Base64, and Decrypt works only with this IV.
        ''' </summary>
        Private Shared ReadOnly IV() As Byte = {&H12, &H34, &H56, &H78, &H90, &HAB, &HCD, &HEF}

        Private Shared Function KeyBytes(ByVal strKey As String) As Byte()
            ' The key is padded with spaces and cut to eight characters: "abc" becomes "abc     ",
            ' and two keys that share their first eight characters decrypt each other's text.
            Return Encoding.UTF8.GetBytes((strKey & "        ").Substring(0, 8))
        End Function

        Public Shared Function Encrypt(ByVal stringToEncrypt As String, ByVal SEncryptionKey As String) As String
            Dim inputByteArray() As Byte = Encoding.UTF8.GetBytes(If(stringToEncrypt, ""))
            Using des As New DESCryptoServiceProvider, ms As New MemoryStream
                Using cs As New CryptoStream(ms, des.CreateEncryptor(KeyBytes(SEncryptionKey), IV), CryptoStreamMode.Write)
                    cs.Write(inputByteArray, 0, inputByteArray.Length)
                    ' FlushFinalBlock writes the last padded block into ms before ToArray reads
                    ' it; without it the final block would be missing.
                    cs.FlushFinalBlock()
                    Return Convert.ToBase64String(ms.ToArray())
                End Using
            End Using
        End Function

        Public Shared Function Decrypt(ByVal stringToDecrypt As String, ByVal sEncryptionKey As String) As String
            ' Spaces become '+' again before Base64 decoding, so text whose '+' signs were turned
            ' into spaces still decodes.
            Dim inputByteArray() As Byte = Convert.FromBase64String(If(stringToDecrypt, "").Replace(" ", "+"))
            Using des As New DESCryptoServiceProvider, ms As New MemoryStream
                Using cs As New CryptoStream(ms, des.CreateDecryptor(KeyBytes(sEncryptionKey), IV), CryptoStreamMode.Write)
                    cs.Write(inputByteArray, 0, inputByteArray.Length)
                    cs.FlushFinalBlock()
                    Return Encoding.UTF8.GetString(ms.ToArray())
                End Using
            End Using
        End Function
    End Class
End Namespace
