Imports System.Runtime.InteropServices


Module modNetSend

    ''' <summary>
    ''' NERR codes are offsets from 2100: network error is 2136, use not found is 2250 and name not
    ''' found is 2273.
    ''' </summary>
    Private Const NERR_SUCCESS As Integer = 0
    Private Const NERR_BASE As Integer = 2100
    Private Const NERR_NetworkError As Integer = NERR_BASE + 36
    Private Const NERR_NameNotFound As Integer = NERR_BASE + 173
    Private Const NERR_UseNotFound As Integer = NERR_BASE + 150
    Private Const ERROR_ACCESS_DENIED As Integer = 5
    Private Const ERROR_BAD_NETPATH As Integer = 53
    Private Const ERROR_NOT_SUPPORTED As Integer = 50
    Private Const ERROR_INVALID_PARAMETER As Integer = 87
    Private Const ERROR_INVALID_NAME As Integer = 123

    'Purpose     : The NetMessageBufferSend function sends a message 
    '            : to a registered message alias. The message alias 
    '            : receives the message only if the alias iscurrently 
    '            : registered on the destination computer
    'NERR_SUCCESS: The operation was successful.
    'ERROR_ACCESS_DENIED: Sent To has a messenger name but cannot receive messages.
    'ERROR_BAD_NETPATH: Computer name specified is not found on the network.
    'ERROR_INVALID_PARAMETER: A parameter is incorrect. This error is returned if the servername, msgname, or Buffer parameter is NULL; if BufSize is zero or greater than 64K; or if Buffer is not large enough to contain an MSG_INFO_1 structure plus the message text.
    'ERROR_INVALID_NAME: Invalid characters were used in the name specified in the msgname parameter. The name specified in the msgname parameter does not follow the standard naming conventions.
    'ERROR_NOT_SUPPORTED: The network request is not supported. This error is returned if the network is not present or started.
    'NERR_NameNotFound: The Sent To name was not found on the network.
    'NERR_NetworkError: A general failure occurred in the network hardware. This error is also returned if Windows cannot find the message alias specified by the msgname parameter.
    'NERR_UseNotFound: The network connection could not be found. No messaging has been enabled between the Sent From and Sent To servers.
    Private Declare Unicode Function NetMessageBufferSend Lib "netapi32.dll" (ByVal servername As String, _
    ByVal msgname As String, ByVal fromname As String, _
    ByVal Buffer As String, ByVal BufSize As Integer) As Integer

    ''' <summary>
    ''' Returns the NetMessageBufferSend status, which is 0 on success.
    ''' </summary>
    Private Function NetSendMessage(ByVal sSendTo As String, ByVal sMessage As String) As Integer

        'NERR_SUCCESS: The operation was successful.
        'ERROR_ACCESS_DENIED: Sent To has a messenger name but cannot receive messages.
        'ERROR_BAD_NETPATH: Computer name specified is not found on the network.
        'ERROR_INVALID_PARAMETER: A parameter is incorrect. This error is returned if the servername, msgname, or Buffer parameter is NULL; if BufSize is zero or greater than 64K; or if Buffer is not large enough to contain an MSG_INFO_1 structure plus the message text.
        'ERROR_INVALID_NAME: Invalid characters were used in the name specified in the msgname parameter. The name specified in the msgname parameter does not follow the standard naming conventions.
        'ERROR_NOT_SUPPORTED: The network request is not supported. This error is returned if the network is not present or started.
        'NERR_NameNotFound: The Sent To name was not found on the network.
        'NERR_NetworkError: A general failure occurred in the network hardware. This error is also returned if Windows cannot find the message alias specified by the msgname parameter. 
        'NERR_UseNotFound: The network connection could not be found. No messaging has been enabled between the Sent From and Sent To servers.
        On Error Resume Next

        Dim sFrom As String = Nothing
        ' A Nothing server name makes the local computer send the message.
        Dim SServer As String = Nothing
        ' The declaration is Unicode, so BufSize is in bytes at two per character; for example,
        ' "Hello" gives 10.
        Return NetMessageBufferSend(SServer, sSendTo, sFrom, sMessage, sMessage.Length * 2)

    End Function

    ''' <summary>
    ''' Maps a status code to a short text for ReportProgress. A code of 0 gives "", and any
    ''' unlisted code gives "Unknown error executing command."
    ''' </summary>
    Private Function NetSendErrorMessage(ByRef ErrNum As Integer) As String

        On Error Resume Next

        NetSendErrorMessage = ""

        Select Case ErrNum
            Case NERR_SUCCESS
                Exit Function
            Case NERR_NameNotFound
                NetSendErrorMessage = "Send To not found"
            Case NERR_NetworkError
                NetSendErrorMessage = "General network error occurred"
            Case NERR_UseNotFound
                NetSendErrorMessage = "Network connection not found"
            Case ERROR_ACCESS_DENIED
                NetSendErrorMessage = "Access to computer denied"
            Case ERROR_BAD_NETPATH
                NetSendErrorMessage = "Sent From server name not found."
            Case ERROR_INVALID_PARAMETER
                NetSendErrorMessage = "Invalid parameter(s) specified."
            Case ERROR_NOT_SUPPORTED
                NetSendErrorMessage = "Network request not supported."
            Case ERROR_INVALID_NAME
                NetSendErrorMessage = "Illegal character or malformed name."
            Case Else
                NetSendErrorMessage = "Unknown error executing command."
        End Select

    End Function

    ''' <summary>
    ''' Reports the error text in red on failure, or "Ready" in green on success.
    ''' </summary>
    Public Sub NetSend(ByVal Computer As String, ByVal Message As String)

        On Error Resume Next

        Dim RetVal As Integer = NetSendMessage(Computer, Message)

        If RetVal <> NERR_SUCCESS Then
            ReportProgress(NetSendErrorMessage(RetVal), Color.Red)
        Else
            ReportProgress("Ready", Color.Green)
        End If

    End Sub

End Module
