Option Strict On
Option Explicit On
Imports System.Text
Imports System.IO
Imports System.Security.Cryptography
Imports Microsoft.VisualBasic
Module modEncryptPassword
    Private EncryptionKey As String = "<ENC_KEY_12>"
    Private Vector As String = "<IV_PLACEHOLDER>" 'Algorithem complexity due to Vector also
    Public Function EncryptPassword(ByVal Password As String) As String
        'EncryptPassword function - Used for encryption eq: a Password field.

        Dim byteHash() As Byte 'Will contain message digest
        Dim Byteinput() As Byte 'Will contain input string
        Byteinput = System.Text.Encoding.Unicode.GetBytes(Password)
        Dim btEncryptionKey() As Byte = System.Text.Encoding.Unicode.GetBytes(EncryptionKey)
        Dim VectorKey() As Byte = System.Text.Encoding.Unicode.GetBytes(Vector)

        'Initialize the Steam and Setting the Method for Encrypting the Password
        Dim Encr As MemoryStream = New MemoryStream()
        Dim Cry As TripleDESCryptoServiceProvider = New TripleDESCryptoServiceProvider()
        Dim ct As ICryptoTransform = Cry.CreateEncryptor(btEncryptionKey, VectorKey)
        Dim csStream As CryptoStream = New CryptoStream(Encr, ct, CryptoStreamMode.Write)

        'Write the password to the EncryptionStream
        csStream.Write(Byteinput, 0, Byteinput.Length)

        'Flush the contents of the EncryptionStream
        csStream.FlushFinalBlock()

        'Convert the Stream to a byte array
        byteHash = Encr.ToArray

        'Read the byte array into a string and return to called funciton
        Dim sTmp As String = "" 'Used to contain converted text 
        Dim sbuilder As New System.Text.StringBuilder()
        For Each B As Byte In byteHash
            sTmp = Hex(B)
            If sTmp.Length = 1 Then
                sTmp = "0" & sTmp 'Padleft is not supported in VS.net 2002 or below.
            End If
            sbuilder.Append(sTmp)
        Next 'byte
        EncryptPassword = sbuilder.ToString

    End Function

    Public Function DecryptPassword(ByVal CryptPassword As String) As String

        Try
            Dim byteHash() As Byte 'Will contain message digest
            Dim btEncryptionKey() As Byte = System.Text.Encoding.Unicode.GetBytes(EncryptionKey)
            Dim VectorKey() As Byte = System.Text.Encoding.Unicode.GetBytes(Vector)
            'Push the data to the string into the Byteinput array

            Dim byteinput(0 To CInt((CryptPassword.Length / 2) - 1)) As Byte
            Dim i As Short = 0 ' npointer

            'convert the hexadecimal string to decimal values in byteinput array
            While (CryptPassword.Length > 0)
                byteinput(i) = CByte(CInt("&H" + CStr(CryptPassword.Substring(0, 2))))
                CryptPassword = CryptPassword.Substring(2)
                i = CShort(i + 1)
            End While

            Dim Cry As New TripleDESCryptoServiceProvider()
            'Initialize the Steam
            Dim DrcStream As MemoryStream = New MemoryStream()

            Dim ct As ICryptoTransform = Cry.CreateDecryptor(btEncryptionKey, VectorKey)
            Dim csStreamDrc As CryptoStream = New CryptoStream(DrcStream, ct, CryptoStreamMode.Write)
            csStreamDrc.Write(byteinput, 0, byteinput.Length)
            csStreamDrc.FlushFinalBlock()
            byteHash = DrcStream.ToArray()
            Dim StrOriginaleCode As String = System.Text.Encoding.Unicode.GetString(byteHash)
            DecryptPassword = StrOriginaleCode
        Catch ex As Exception
            DecryptPassword = ""
        End Try

    End Function

End Module
