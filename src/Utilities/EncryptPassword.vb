' Encodes a password in two steps: the text returned by Encryption64.Encrypt for the password and
' a fixed key string is turned into UTF-8 bytes, and those bytes are then written as Base64 text.
Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.Services
Imports System
Imports System.Text
Imports System.Web.Script.Serialization


Namespace Utilities
Public Class EncryptPassword

    Public Shared Function getEncryptedPassword(ByVal Password As String) As String
        Dim passwordEncode As String = ""
        passwordEncode = Encryption64.Encrypt(Password, "ENCRYPTION_KEY")
        Dim byt As Byte()
        byt = System.Text.Encoding.UTF8.GetBytes(passwordEncode)
        passwordEncode = Convert.ToBase64String(byt)

        Return passwordEncode
    End Function

End Class
End Namespace
