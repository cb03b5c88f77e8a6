Option Strict Off
Option Explicit On
Imports System.Text
Imports System.Security.Cryptography
Imports Microsoft.Win32
Module modEncryption
    ''' <summary>
    ''' Protect and Unprotect both pass this entropy, so stored data can only be unprotected with
    ''' the same bytes.
    ''' </summary>
    Private s_aditionalEntropy As Byte() = New Byte() {1, 2, 3, 4, 5}

    Public Sub SaveEncryptedData(ByVal SubKey As String, ByVal Key As String, ByVal Inny As String)

        ' Sized to one byte per character, so an empty string gives an empty array; CByte throws
        ' OverflowException for any character whose code is above 255.
        Dim PlainBytes(Inny.Length - 1) As Byte
        Dim ProtectedBytes() As Byte
        Dim RegKey As RegistryKey

        ' Convert the text to bytes
        For Index As Integer = 0 To Inny.Length - 1
            PlainBytes(Index) = CByte(AscW(Inny.Substring(Index, 1)))
        Next

        ProtectedBytes = Protect(PlainBytes)

        ' Store the protected data in the current user's registry
        RegKey = RemoteRegistryKey.OpenRemoteBaseKey(RegistryHive.CurrentUser, "").CreateSubKey(SubKey, RegistryKeyPermissionCheck.ReadWriteSubTree)
        ' A byte array is stored as a binary registry value, which GetEncryptedData reads back.
        RegKey.SetValue(Key, ProtectedBytes)

    End Sub

    ''' <summary>
    ''' Returns an empty StringBuilder when the subkey or value is missing, the value is not binary,
    ''' or unprotecting fails.
    ''' </summary>
    Public Function GetEncryptedData(ByVal SubKey As String, ByVal Key As String) As StringBuilder

        Dim ProtectedBytes() As Byte
        Dim Result As New StringBuilder()
        ProtectedBytes = Nothing
        Dim PlainBytes() As Byte

        ' Read the protected data from the current user's registry
        Dim RegKey As RegistryKey = RemoteRegistryKey.OpenRemoteBaseKey(RegistryHive.CurrentUser, "").OpenSubKey(SubKey, False)
        If RegKey IsNot Nothing Then
            ' TryCast gives Nothing for a value of any other type.
            ProtectedBytes = TryCast(RegKey.GetValue(Key), Byte())
        End If
        If ProtectedBytes Is Nothing Then Return Result

        PlainBytes = Unprotect(ProtectedBytes)
        If PlainBytes Is Nothing Then Return Result

        For Each B As Byte In PlainBytes
            ' Turns each byte back into one character, the reverse of the loop in
            ' SaveEncryptedData.
            Result.Append(Chr(B))
        Next

        Return Result

    End Function

    Public Function Protect(ByVal data() As Byte) As Byte()

        Try
            ' CurrentUser scope means only the same Windows user can unprotect the result.
            Return ProtectedData.Protect(data, s_aditionalEntropy, DataProtectionScope.CurrentUser)
        Catch ex As CryptographicException
            Return Nothing
        End Try

    End Function

    Public Function Unprotect(ByVal data() As Byte) As Byte()

        Try
            Return ProtectedData.Unprotect(data, s_aditionalEntropy, DataProtectionScope.CurrentUser)
        Catch ex As CryptographicException
            Return Nothing
        End Try

    End Function

End Module
