Option Explicit On

Imports System.Runtime.InteropServices
Imports Microsoft.Win32


''' <summary>
''' Reads a Windows service's configuration from a local or remote computer through the Service
''' Control Manager API. GetServiceConfig opens the manager with connect rights, then opens the
''' named service with query rights. It calls QueryServiceConfig once with no buffer to learn the
''' size, then again into unmanaged memory. Finally it copies the result into the managed
''' QUERY_SERVICE_CONFIG structure. Any failure returns an empty structure, and failures to open the
''' manager or the service are also reported through ReportProgress; handles and memory are released
''' in the Finally block.
''' </summary>
Module modQueryServiceConfig

#Region " Constant Declarations "

    '--- Service Control Manager Object Specific Access Types
    Private Const SC_MANAGER_CONNECT As Integer = &H1

    '--- Service Object Specific Access Types
    Private Const SERVICE_QUERY_CONFIG As Integer = &H1
    Private Const SERVICE_CHANGE_CONFIG As Integer = &H2

    '--- Service Types 
    Private Const SERVICE_INTERACTIVE_PROCESS As Integer = &H100

    '--- Errors
    Private Const ERROR_INSUFFICIENT_BUFFER As Integer = 122

    '--- Special values for SetServiceConfig
    Private Const SERVICE_NO_CHANGE As Integer = &HFFFFFFFF

#End Region

#Region " Type Declarations "

    '--- The SERVICE_CONFIG structure is defined as follows...
    Public Structure QUERY_SERVICE_CONFIG
        ''' <summary>
        ''' Field order and types must mirror the native QUERY_SERVICE_CONFIGW layout, because
        ''' PtrToStructure reads the buffer by position. The LPWStr fields are copied into managed
        ''' strings, so they stay valid after the buffer is freed.
        ''' </summary>
        Public dwServiceType As Integer
        Public dwStartType As Integer
        Public dwErrorControl As Integer
        <MarshalAsAttribute(UnmanagedType.LPWStr)> Public pBinaryPathName As String
        <MarshalAsAttribute(UnmanagedType.LPWStr)> Public pLoadOrderGroup As String
        Public dwTagId As Integer
        <MarshalAsAttribute(UnmanagedType.LPWStr)> Public pDependencies As String
        <MarshalAsAttribute(UnmanagedType.LPWStr)> Public pServiceStartName As String
        <MarshalAsAttribute(UnmanagedType.LPWStr)> Public pDisplayName As String
    End Structure

#End Region

#Region " API Declarations "

    Private Declare Unicode Function OpenSCManager Lib "advapi32.dll" Alias "OpenSCManagerW" ( _
         ByVal sMachineName As String, _
         ByVal sDatabaseName As String, _
         ByVal dwDesiredAction As Integer) _
         As IntPtr

    Private Declare Unicode Function OpenService Lib "advapi32.dll" Alias "OpenServiceW" ( _
         ByVal hSCM As IntPtr, _
         ByVal sServiceName As String, _
         ByVal dwDesiredAction As Integer) _
         As IntPtr

    Private Declare Function CloseServiceHandle Lib "advapi32.dll" ( _
         ByVal hSCHandle As IntPtr) _
         As Boolean

    Private Declare Unicode Function QueryServiceConfig Lib "advapi32.dll" Alias "QueryServiceConfigW" ( _
         ByVal hService As IntPtr, _
         ByVal pBuffer As IntPtr, _
         ByVal cbBufSize As Integer, _
         ByRef pcbBytesNeeded As Integer) _
         As Boolean

    ''' <summary>
    ''' The pointer arguments are IntPtr so that IntPtr.Zero can be passed to leave a string setting
    ''' unchanged.
    ''' </summary>
    Private Declare Unicode Function ChangeServiceConfig Lib "advapi32.dll" Alias "ChangeServiceConfigW" ( _
         ByVal hService As IntPtr, _
         ByVal dwServiceType As Integer, _
         ByVal dwStartType As Integer, _
         ByVal dwErrorControl As Integer, _
         ByVal pBinaryPathName As IntPtr, _
         ByVal pLoadOrderGroup As IntPtr, _
         ByVal pdwTagId As IntPtr, _
         ByVal pDependencies As IntPtr, _
         ByVal pServiceStartName As IntPtr, _
         ByVal pPassword As IntPtr, _
         ByVal pDisplayName As IntPtr) _
         As Boolean


#End Region

    Function GetServiceConfig(ByVal Computer As String, ByVal ServiceName As String) As QUERY_SERVICE_CONFIG

        Dim m_SCMHandle As IntPtr
        Dim m_ServiceHandle As IntPtr
        Dim m_Success As Boolean

        Dim m_pQueryServiceConfigBuffer As IntPtr
        Dim m_QueryServiceConfig As New QUERY_SERVICE_CONFIG

        Dim m_BufferSize As Integer
        Dim m_BytesNeeded As Integer

        Dim m_dwServiceType As Integer

        ' Assigned first so every Exit Function below returns an all-default structure, with zero
        ' integers and Nothing strings.
        GetServiceConfig = New QUERY_SERVICE_CONFIG

        Try

            m_BufferSize = 0

            m_SCMHandle = OpenSCManager(Computer, Nothing, SC_MANAGER_CONNECT)
            If m_SCMHandle.Equals(IntPtr.Zero) Then
                ReportProgress("OpenSCManager() failed with error " & Marshal.GetLastWin32Error, Color.Red)
                Exit Function
            End If

            m_ServiceHandle = OpenService(m_SCMHandle, ServiceName, SERVICE_QUERY_CONFIG)
            If m_ServiceHandle.Equals(IntPtr.Zero) Then
                ReportProgress("OpenService() failed with error " & Marshal.GetLastWin32Error, Color.Red)
                Exit Function
            End If

            ' This is the sizing call. The buffer pointer and the size are both still zero, so the
            ' call is expected to fail with ERROR_INSUFFICIENT_BUFFER and write the required byte
            ' count into m_BytesNeeded. Any other error ends the function.
            m_Success = QueryServiceConfig(m_ServiceHandle, m_pQueryServiceConfigBuffer, m_BytesNeeded, m_BytesNeeded)
            If (Not m_Success) Then
                If (Not Marshal.GetLastWin32Error = ERROR_INSUFFICIENT_BUFFER) Then
                    Exit Function
                End If
            End If

            ' The same variable is both the buffer size and the out-parameter, so the exact size
            ' reported by the first call is allocated and passed here.
            m_pQueryServiceConfigBuffer = Marshal.AllocHGlobal(m_BytesNeeded)
            m_Success = QueryServiceConfig(m_ServiceHandle, m_pQueryServiceConfigBuffer, _
                                           m_BytesNeeded, m_BytesNeeded)
            If Not m_Success Then Exit Function

            Dim ConfigObject As Object = Marshal.PtrToStructure(m_pQueryServiceConfigBuffer, GetType(QUERY_SERVICE_CONFIG))
            Dim ServiceConfig As QUERY_SERVICE_CONFIG
            If ConfigObject Is Nothing Then
                ServiceConfig = m_QueryServiceConfig
            Else
                ServiceConfig = CType(ConfigObject, QUERY_SERVICE_CONFIG)
            End If
            GetServiceConfig = ServiceConfig

        Finally

            ' Runs on every exit path, including the early returns, so both handles get closed.
            ' The buffer is freed only when it was allocated.
            CloseServiceHandle(m_SCMHandle)
            CloseServiceHandle(m_ServiceHandle)
            If Not m_pQueryServiceConfigBuffer.Equals(IntPtr.Zero) Then Marshal.FreeHGlobal(m_pQueryServiceConfigBuffer)

        End Try

    End Function

End Module
