Imports MachineInfo.modScanSoftware
Imports MachineInfo.modNTMethod
Imports MachineInfo.modUpdateDB
Imports System.ServiceProcess
Imports System.Management
Imports System.Threading
Imports System.Text
Imports Microsoft.Win32
Imports System.Reflection
Imports System.Net
Imports System.Net.Sockets
Imports System.Data.SqlClient
Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' Scans one networked Windows computer and writes its inventory into SQL tables through
''' AssetCommand, SingleCommand and GetSQLField. ScanComputer runs either directly or on a
''' background thread through ScanComputerNewThread and xScanParameters. It resolves the name to an
''' address, pings it and probes registry and WMI access, then rewrites the stored name to the DNS
''' name and carries that rename across the related tables. NormalScan then either asks a service on
''' the target to scan itself, or gathers user, hardware, operating system, drive, adapter and
''' service details by WMI (or NTMethod when WMI is unavailable), while devices with neither kind of
''' access fall back to SNMP or to an HTTP page title. ScanDetails is a structure passed by value,
''' so each step that changes it returns a copy the caller must assign back, and many failures are
''' recorded in the ErrorLog table through ReportScanError.
''' </summary>
Module modMachineInfo

    ' Declare all required APIs for reading service info

    Private Const SEE_MASK_INVOKEIDLIST As Short = &HC
    Private Const SEE_MASK_NOCLOSEPROCESS As Short = &H40
    Private Const SEE_MASK_FLAG_NO_UI As Short = &H400
    ''' <summary>
    ''' Access rights used by GetServiceConfig: connect-only on the service control manager, and
    ''' query plus change-config on the service itself.
    ''' </summary>
    Private Const SC_MANAGER_CONNECT As Short = &H1
    Private Const SERVICE_QUERY_CONFIG As Short = &H1
    Private Const SERVICE_CHANGE_CONFIG As Short = &H2
    Private Const SERVICE_INTERACTIVE_PROCESS As Short = &H100
    ''' <summary>
    ''' Error code that marks the first, sizing call to QueryServiceConfig as expected rather than
    ''' as a real failure in GetServiceConfig.
    ''' </summary>
    Private Const ERROR_INSUFFICIENT_BUFFER As Short = 122
    Private Const SERVICE_NO_CHANGE As Short = &HFFFFS

    ''' <summary>
    ''' Reply of the most recent ping in ScanComputer; it is held at module level and overwritten by
    ''' each scan before its Status is read.
    ''' </summary>
    Private PingResponse As Net.NetworkInformation.PingReply
    '
    Private TextLines As Integer

    ''' <summary>
    ''' Fills a caller buffer with this machine's ARP table. Because the first parameter is ByRef
    ''' Byte, passing an array element passes the address of the array from that element on.
    ''' MatchMacAddress calls it once to learn the size and once to fill the buffer.
    ''' </summary>
    Private Declare Function GetIpNetTable Lib "Iphlpapi" _
                                       (ByRef pIpNetTable As Byte, _
                                        ByRef pdwSize As Integer, _
                                        ByVal bOrder As Integer) As Integer
    ''' <summary>
    ''' Opens the service control manager of the named machine; the Unicode alias matches the
    ''' Declare Unicode marshalling of the string arguments.
    ''' </summary>
    Private Declare Unicode Function OpenSCManager Lib "advapi32.dll" _
    Alias "OpenSCManagerW" _
    (ByVal sMachineName As String, _
     ByVal sDatabaseName As String, _
     ByVal dwDesiredAction As Integer) As IntPtr

    ''' <summary>
    ''' Opens one service by its key name on a manager handle; GetServiceConfig closes both handles
    ''' in its Finally block.
    ''' </summary>
    Private Declare Unicode Function OpenService Lib "advapi32.dll" _
    Alias "OpenServiceW" _
    (ByVal hSCM As IntPtr, _
     ByVal sServiceName As String, _
     ByVal dwDesiredAction As Integer) As IntPtr

    ''' <summary>
    ''' Releases a handle returned by OpenSCManager or OpenService.
    ''' </summary>
    Private Declare Function CloseServiceHandle Lib "advapi32.dll" _
    (ByVal hSCHandle As IntPtr) As Boolean
    '
    Private Declare Unicode Function QueryServiceConfig Lib "advapi32.dll" _
    Alias "QueryServiceConfigW" _
    (ByVal hService As IntPtr, _
     ByVal pBuffer As IntPtr, _
     ByVal cbBufSize As Integer, _
     ByRef pcbBytesNeeded As Integer) As Boolean
    '
    Private Structure QUERY_SERVICE_CONFIG
        ''' <summary>
        ''' Managed copy of the native service configuration block. The fields keep the native order
        ''' because Marshal.PtrToStructure maps them by position.
        ''' </summary>
        Dim dwServiceType As Int32
        Dim dwStartType As Int32
        Dim dwErrorControl As Int32
        ''' <summary>
        ''' The string fields are pointers into the same buffer that QueryServiceConfig filled.
        ''' PtrToStructure copies them into managed strings, which is why GetServiceConfig can free
        ''' the buffer right after the copy.
        ''' </summary>
        <MarshalAs(UnmanagedType.LPWStr)> _
            Dim pBinaryPathName As String
        <MarshalAs(UnmanagedType.LPWStr)> _
            Dim pLoadOrderGroup As String
        Dim dwTagId As Int32
        <MarshalAs(UnmanagedType.LPWStr)> _
            Dim pDependencies As String
        <MarshalAs(UnmanagedType.LPWStr)> _
            Dim pServiceStartName As String
        <MarshalAs(UnmanagedType.LPWStr)> _
            Dim pDisplayName As String
    End Structure
    '
    Public Structure SQLRecord
        Public FieldName As String
        Public FieldResult As String
    End Structure
    '
    Private Structure BitLockerStatus
        ''' <summary>
        ''' One encryptable volume as read by GetBitlockerStatus. DriveLetter is kept without its
        ''' colon so it matches the letter after the ~ in DiskComputer keys.
        ''' </summary>
        Public DriveLetter As String
        Public ProtectionStatus As String
        Public ConversionStatus As String
        Public ConversionPercent As String
    End Structure
    '
    Public SQLRecordArray As New ArrayList
    '
    Private Function GetServiceConfig(ByVal Computer As String, _
                                      ByVal ServiceName As String, _
                                      ByVal IPAddress As String, _
                                      ByVal Scan As ScanDetails) _
    As QUERY_SERVICE_CONFIG
        '
        Dim cbBytesNeeded As Integer
        ' GetServiceConfig uses a two-call pattern: a sizing call with no buffer, an allocation of
        ' exactly the reported size, then the real call. Any failure leaves the function result at
        ' its default, so dwStartType is 0, which MachineInfoServices treats as a service to skip.
        Dim hScm As IntPtr
        Dim hService As IntPtr
        Dim buf As IntPtr
        Dim cbBufSize As Integer
        Dim success As Boolean

        Try
            cbBufSize = 0
            ' Connect access is enough to open individual services below.
            hScm = OpenSCManager(Computer, Nothing, SC_MANAGER_CONNECT)
            If hScm.Equals(0) Then
                ReportScanError(Computer, IPAddress, "OpenSCManager() failed", _
                                Marshal.GetLastWin32Error(), ServiceName, Scan)
                Exit Function
            End If

            ' The service is opened with both query and change-config rights; only the query is
            ' performed here.
            hService = OpenService(hScm, ServiceName, _
                                   SERVICE_QUERY_CONFIG Or _
                                   SERVICE_CHANGE_CONFIG)
            If hService.Equals(0) Then
                ReportScanError(Computer, IPAddress, "OpenService() failed ", _
                                Marshal.GetLastWin32Error(), ServiceName, Scan)
                Exit Function
            End If

            ' Sizing call: buf is still a zero pointer and cbBytesNeeded is 0, so the call fails
            ' and writes the required byte count into cbBytesNeeded. That same variable is then
            ' the size argument of the second call.
            success = QueryServiceConfig(hService, _
                                         buf, _
                                         cbBytesNeeded, _
                                         cbBytesNeeded)
            ' Only the buffer-too-small error is expected here; any other error ends the call with
            ' the default structure.
            If Not success AndAlso _
                Marshal.GetLastWin32Error() <> ERROR_INSUFFICIENT_BUFFER Then
                Exit Function
            End If
            ' Unmanaged memory must be released explicitly; the Finally block below frees it on
            ' every exit, including the Exit Function lines.
            buf = Marshal.AllocHGlobal(cbBytesNeeded)
            success = QueryServiceConfig(hService, _
                                         buf, _
                                         cbBytesNeeded, _
                                         cbBytesNeeded)
            If Not success Then Exit Function

            ' The structure is copied out before the Finally block frees buf, so the returned
            ' strings do not depend on the freed memory.
            GetServiceConfig = _
            CType(Marshal.PtrToStructure(buf, GetType(QUERY_SERVICE_CONFIG)), QUERY_SERVICE_CONFIG)

        Finally
            ' Runs after each Exit Function above as well as after success, so the handles are
            ' released whichever step ended the call.
            CloseServiceHandle(hScm)
            CloseServiceHandle(hService)
            If Not buf.Equals(0) Then Marshal.FreeHGlobal(buf)
            buf = Nothing
            cbBytesNeeded = 0
            hScm = Nothing
            hService = Nothing
            cbBufSize = 0
            success = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Writes one row to the ErrorLog table and swallows any exception of its own, so callers can
    ''' report errors from inside their Catch blocks without further handling.
    ''' </summary>
    Public Sub ReportScanError(ByVal Computer As String, _
                               ByVal IPAddress As String, _
                               ByVal Description As String, _
                                ByVal ErrorString As String, _
                                ByVal Parameters As String, _
                                ByVal Scan As ScanDetails)
        ' Three kinds of error text are dropped without logging: transport-level connection drops,
        ' 'Non-negative number required', and text starting with 'Cannot open database'. The first
        ' two are searched for anywhere in the text with a case-sensitive binary comparison.
        Try


            'put the error report into the SQL database

            If InStr(ErrorString, "transport-level", CompareMethod.Binary) > 0 Then Exit Sub
            If InStr(ErrorString, "Non-negative number required", _
                     CompareMethod.Binary) > 0 Then Exit Sub
            '
            ErrorString = RemoveLineFeed(ErrorString)
            ' RemoveLineFeed can yield Nothing, because its On Error Resume Next swallows
            ' failures, and the Length checks below need a string.
            If ErrorString Is Nothing Then ErrorString = ""
            '
            If Computer.Length > 300 Then Computer = Computer.Substring(0, 299)
            If IPAddress.Length > 50 Then IPAddress = IPAddress.Substring(0, 49)
            If Description.Length > 2000 Then Description = Description.Substring(0, 1999)
            If ErrorString.Length > 2000 Then ErrorString = ErrorString.Substring(0, 1999)
            If Parameters.Length > 2000 Then Parameters = Parameters.Substring(0, 1999)

            ' This check runs after truncation. The prefix is exactly 20 characters, so Left must
            ' match it in full, including case.
            If Left(ErrorString, 20) = "Cannot open database" Then Exit Sub
            '
            AssetCommand("Insert into ErrorLog ([Time],[Computer],[IPAddress],[Error],[Description],[Parameters]) VALUES ('" & Format(Now(), "yyyyMMdd HH:mm:ss") & "','" & _
            DoubleQuoteIt(Computer) & "','" & _
                                                            DoubleQuoteIt(IPAddress) & "','" & _
                                                            DoubleQuoteIt(Description) & "','" & _
                                                            DoubleQuoteIt(ErrorString) & "','" & _
                                                            DoubleQuoteIt(Parameters) & "')", Scan)
        Catch ex As Exception

        End Try

    End Sub
    '
    Private Function RemoveLineFeed(ByVal Inny As String) As String
        ' Only CR+LF pairs are removed; a lone LF or CR stays in the text.
        On Error Resume Next
        RemoveLineFeed = _
            Replace(Inny, _
                    vbNewLine, _
                    "")
    End Function
    '
    Private Function GetIPAddress(ByVal Computer As String) As String
        ' A name that is already a dotted IPv4 address is returned unchanged, so no DNS lookup is
        ' made for it.
        If AlreadyIsIPAddress(Computer) Then
            GetIPAddress = Computer
            Exit Function
        End If
        '
        Dim address As String = ""
        Dim IP As Net.IPAddress = Nothing

        Try
            ' The loop overwrites address for each IPv4 entry, so the last IPv4 address in the DNS
            ' answer wins and IPv6 entries are ignored. A lookup exception leaves address empty.
            For Each IP In Net.Dns.GetHostEntry(Computer).AddressList
                If IP.AddressFamily = _
                                Net.Sockets.AddressFamily.InterNetwork Then
                    If IP.ToString <> "::1" Then
                        address = IP.ToString
                    End If
                End If
            Next
        Catch e As Exception
        End Try

        If address.Length = 0 Then
            ' When the full name did not resolve, a dotted name is retried by its first label
            ' alone; for example, 'PC1.EXAMPLE' is looked up as 'PC1'.
            If InStr(Computer, ".", CompareMethod.Binary) > 0 Then
                Try
                    For Each IP In Net.Dns.GetHostEntry(PreDomainName(Computer)).AddressList
                        If IP.AddressFamily = _
                              Net.Sockets.AddressFamily.InterNetwork Then
                            address = IP.ToString
                        End If
                    Next
                Catch e As Exception
                End Try
            End If
        End If


        If Not IP Is Nothing Then IP = Nothing

        ' An empty result means neither lookup produced an IPv4 address; ScanComputer then stops
        ' scanning the device.
        GetIPAddress = address
    End Function
    '
    Private Function AlreadyIsIPAddress(ByVal Computer As String) As Boolean
        ' True only for exactly four dot-separated parts, each accepted by CheckIfInteger. Four
        ' numbers from 0 to 255 pass, while three parts or a part of 300 fail. The failure paths
        ' leave the default False.
        On Error Resume Next
        Dim sFields() As String
        sFields = _
             Split(Computer, ".", -1, CompareMethod.Binary)
        ' UBound 3 means exactly four parts.
        If UBound(sFields) = 3 Then
            For c As Integer = 0 To 3
                If CheckIfInteger(sFields(c)) = False Then _
                     Exit Function
            Next
            AlreadyIsIPAddress = True
            Exit Function
        Else
            AlreadyIsIPAddress = False
            Exit Function
        End If
        sFields = Nothing
    End Function
    '
    Private Function CheckIfInteger(ByVal Inny As String) As Boolean
        ' Accepts numeric text from 0 to 255 as one IPv4 octet. Non-numeric text exits early with
        ' the default False, and 256 fails the range check below.
        On Error Resume Next
        Dim Outy As Integer
        If IsNumeric(Inny) Then
            Outy = Convert.ToInt32(Inny)
        Else
            Exit Function
        End If

        If Outy >= 0 And Outy <= 255 Then
            CheckIfInteger = True
        Else
            CheckIfInteger = False
        End If
    End Function
    '
    Private Function GetWMIComputerName(ByVal Computer As String, _
                                        ByVal IPAddress As String, _
                                        ByVal WMIAccess As Boolean) As String

        ' Reads Win32_ComputerSystem.Name over WMI at the given address. It returns an empty
        ' string when WMI access was not confirmed or the query throws; the Computer argument is
        ' not used in the query.
        Dim sComputerName As String = ""

        If WMIAccess = True Then
            Dim objWMIService As New _
                 Management.ManagementClass _
                 ("\\" & IPAddress & "\root\cimv2" & ":" & "Win32_ComputerSystem")
            Dim objItem As Management.ManagementObject = Nothing
            Try
                ' Enumerating opens the remote connection; if several instances were returned, the
                ' last one's Name would be kept.
                For Each objItem In objWMIService.GetInstances
                    sComputerName = objItem("Name")
                Next
            Catch Ex As Exception
            Finally
                If Not objItem Is Nothing Then objItem.Dispose()
                If Not objWMIService Is Nothing Then objWMIService.Dispose()

                objItem = Nothing
                objWMIService = Nothing
            End Try
        End If
        Return sComputerName
    End Function

    ''' <summary>
    ''' Probes WMI by enumerating Win32_ComputerSystem at the address. The loop body is empty
    ''' because reaching Return True without an exception is the whole test.
    ''' </summary>
    Private Function CheckWMIAccess(ByVal Computer As String, ByVal IPAddress As String, ByVal Scan As ScanDetails) As Boolean
        'returns whether or not a WMI object can be accessed on Computer

        Dim objWMIService As New Management.ManagementClass("\\" & IPAddress & "\root\cimv2" & ":" & "Win32_ComputerSystem")
        Dim objItem As Management.ManagementObject = Nothing
        Try
            For Each objItem In objWMIService.GetInstances
            Next
            Return True

        Catch ex As Exception
            'if namespace is invalid then assume we have access (as we cant be sure witch namespace to use)
            If Err.Description = "Invalid namespace" Or Err.Description = "Invalid namespace " Then
                ' An invalid-namespace error, with or without a trailing space, is treated as
                ' access granted and logged as ignored. Any other error means no WMI access and is
                ' logged as a failure.
                CheckWMIAccess = True
                ReportScanError(Computer, IPAddress, "WMI Access Check Failed (Ignoring)", Err.Description, "", Scan)
            Else
                CheckWMIAccess = False
                ReportScanError(Computer, IPAddress, "WMI Access Check Failed", Err.Description, "", Scan)
            End If
        Finally
            If Not objItem Is Nothing Then objItem.Dispose()
            If Not objWMIService Is Nothing Then objWMIService.Dispose()

            objItem = Nothing
            objWMIService = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Looks up the MAC address that this machine's ARP table holds for an IPv4 address. It returns
    ''' an empty string when the table cannot be read or no row matches.
    ''' </summary>
    Private Function MatchMacAddress(ByVal IPAddress As String) As String
        On Error Resume Next

        MatchMacAddress = ""

        Dim pIpNetTable() As Byte
        Dim dwSize As Integer = 0


        Dim Outy As Integer
        Dim k As Integer
        Dim lenxmac As Integer
        Dim xMac As String
        ' Byte offset of the first row's physical address: a 4-byte entry count, then the row's
        ' 4-byte index and 4-byte address length.
        Dim pos As Integer = 12

        Dim retVal As Integer
        Dim Returner() As Object


        Dim MyMac As String = ""
        Dim MyIP As String = ""
        Dim xNull As Byte = 0
        '
        '       Return number of entries
        '
        retVal = GetIpNetTable(xNull, dwSize, 0)
        ' The sizing call wrote the required byte count into dwSize; the array is sized to exactly
        ' that many bytes.
        ReDim pIpNetTable(dwSize - 1)

        '
        '      Get the MAC / IP Table
        '
        retVal = GetIpNetTable(pIpNetTable(0), dwSize, 0)

        ' A nonzero return code is a failure and ends the call with the empty result.
        If retVal Then
            Exit Function
        Else
            ' The entry count is taken from the first byte of the 4-byte count field.
            lenxmac = pIpNetTable(0)
        End If
        '
        '      Get the first MAC address
        '

        ReDim Returner(lenxmac - 1)

        ' From pos, each row has 6 MAC bytes, 2 remaining address bytes, 4 IPv4 bytes, then 12
        ' bytes up to the next row's MAC, for 24 bytes per row. Starting at 12, the second row's
        ' MAC begins at 36.
        For Outy = 0 To lenxmac - 1
            xMac = ""
            MyIP = ""

            For k = 1 To 6
                ' Each byte becomes two hex digits and a colon; for example, byte 10 gives '0A:'.
                xMac = xMac & DecToHexString(pIpNetTable(pos)) & ":"
                pos = pos + 1
            Next k
            ' Skips the last 2 of the 8 physical-address bytes to reach the IPv4 address.
            pos = pos + 2
            '
            For k = 1 To 4
                ' The four address bytes are read in stored order and written as decimal octets,
                ' each followed by a dot.
                MyIP = MyIP & pIpNetTable(pos) & "."
                pos = pos + 1
            Next k
            '
            xMac = xMac.Substring(0, xMac.Length - 1)
            ' Drops the trailing dot left by the loop, just as the MAC text had its trailing colon
            ' removed.
            MyIP = MyIP.Substring(0, MyIP.Length - 1)
            '
            pos = pos + 12
            '
            If MyIP = IPAddress Then
                ' The first matching row wins; later rows are not read.
                MatchMacAddress = xMac
                Exit Function
            End If
        Next Outy
        dwSize = 0
        retVal = 0
        lenxmac = 0
        Outy = 0
        pos = 0
        k = 0
        xMac = Nothing
        MyIP = Nothing
        Erase pIpNetTable
        Erase Returner
        Exit Function

    End Function
    '
    Private Function DecToHexString(ByVal xDecimal As String) As String
        ' Converts a number to upper-case hex padded to two digits; for example, 7 gives '07' and
        ' 200 gives 'C8'.
        On Error Resume Next
        DecToHexString = Hex(xDecimal)
        If Len(DecToHexString) = 1 Then DecToHexString = "0" & DecToHexString
    End Function
    '
    Private Function GetUser(ByVal Computer As String) As String
        ' Finds the logged-on user in three steps. If the remote process list has no explorer
        ' process, it returns an empty string at once. Otherwise it tries the UserName of
        ' Win32_ComputerSystem, and finally the Winlogon default domain and user in the remote
        ' registry. If the process-list call throws, the later steps still run.
        Try
            Dim p As Process() = Process.GetProcessesByName("explorer", Computer)
            If p.Length = 0 Then
                Return ""
            End If
        Catch ex As Exception
        End Try

        GetUser = ""

        Dim objItem As Management.ManagementObject = Nothing
        Dim objWMIService As _
            New Management.ManagementClass _
            ("\\" & Computer & "\root\cimv2" & ":" & "Win32_ComputerSystem")
        Try
            For Each objItem In objWMIService.GetInstances
                GetUser = objItem("UserName")
            Next
        Catch
            'do nothing if WMI not available
        Finally
            If Not objWMIService Is Nothing Then objWMIService.Dispose()
            If Not objItem Is Nothing Then objItem.Dispose()
            objWMIService = Nothing
            objItem = Nothing
        End Try

        ' A non-empty WMI answer ends the search before the registry is read.
        If GetUser <> "" Then Return GetUser

        Dim xRegistry As RegistryKey

        Try
            ' Reads the default domain and user under Winlogon and joins them as 'DOMAIN\USER'. A
            ' missing subkey makes xRegistry Nothing, so GetValue throws and the Catch returns an
            ' empty string.
            xRegistry = _
                Microsoft.Win32.RemoteRegistryKey.OpenRemoteBaseKey _
                 (Microsoft.Win32.RegistryHive.LocalMachine, Computer).OpenSubKey _
                             ("Software\Microsoft\Windows NT\CurrentVersion\Winlogon")

            GetUser = xRegistry.GetValue("DefaultDomainName", "")
            GetUser = GetUser & "\" & xRegistry.GetValue("DefaultUserName", "")

        Catch ex As Exception
            GetUser = ""
        End Try

        ' When both values are missing, only the separator is left, and it is turned back into an
        ' empty string.
        If GetUser = "\" Then
            GetUser = ""
        End If

        xRegistry = Nothing
    End Function
    ''' <summary>
    ''' Finds the logged-on user in order: the owner of explorer.exe over WMI, then the per-user
    ''' registry hives, then the UserName of Win32_ComputerSystem. With no explorer process on the
    ''' target, it returns an empty string at once. An empty owner, or an exception from the process
    ''' lookup, moves on to the registry path.
    ''' </summary>
    Private Function GetUserName(ByVal Scan As ScanDetails) As String
        'found on the codeproject 
        'This method doesnt work for Windows 8 upwards (as well as RDP), so strangely I needed to make a service
        Try

            Dim p As Process() = Process.GetProcessesByName("explorer", Scan.Computer)
            ' No explorer process means the registry and WMI fallbacks below are never tried.
            If p.Length = 0 Then
                GetUserName = ""
                Exit Function
            Else
                GetUserName = GetProcessUserName(Scan.Computer, "explorer.exe")

                If GetUserName.Length > 0 Then
                    Return GetUserName
                End If
            End If
        Catch ex As Exception
        End Try

        'if we don't discover via explorer.exe then move to some registry methods
        GetUserName = ""

        ' Walks the hives loaded under HKEY_USERS on the target and stops at the first one that
        ' has a Volatile Environment subkey. A result is returned from inside the loop, so later
        ' hives are not consulted once one qualifies.
        Try
            Dim regkeys As String()
            regkeys = Microsoft.Win32.RemoteRegistryKey.OpenRemoteBaseKey _
                            (Microsoft.Win32.RegistryHive.Users, Scan.IPAddress).OpenSubKey("").GetSubKeyNames

            For xHive As Integer = 0 To regkeys.Length - 1
                Dim Token As String = regkeys(xHive).ToString
                ' The default profile and the three well-known system account SIDs listed here are
                ' skipped.
                If Token = ".DEFAULT" Then Continue For
                If Token = "S-1-5-18" Then Continue For
                If Token = "S-1-5-19" Then Continue For
                If Token = "S-1-5-20" Then Continue For
                ' Skips the per-user class hives, whose names end in 'Classes'.
                If regkeys(xHive).Substring(regkeys(xHive).Length - 7) = "Classes" Then Continue For
                Dim subkeyName As String()
                Try
                    ' This call acts as an existence test. When the hive has no Volatile
                    ' Environment subkey, OpenSubKey yields Nothing, GetSubKeyNames throws, and
                    ' the Catch below moves on to the next hive.
                    subkeyName = _
                        Microsoft.Win32.RemoteRegistryKey.OpenRemoteBaseKey _
                             (Microsoft.Win32.RegistryHive.Users, Scan.IPAddress).OpenSubKey(regkeys(xHive) & "\Volatile Environment").GetSubKeyNames
                    Dim xDomain As String
                    Dim xUser As String
                    Try
                        ' Once a live hive is found, the machine-wide Winlogon default user is
                        ' tried first; both the domain and the user must be non-empty to be used.
                        xDomain = _
                            GetString(Scan.IPAddress, _
                                      Microsoft.Win32.RegistryHive.LocalMachine, _
                                       "SOFTWARE\Microsoft\Windows NT\CurrentVersion\Winlogon", _
                                        "DefaultDomainName", False, Scan.IPAddress, Scan)


                        If xDomain.Length > 0 Then
                            xUser = GetString(Scan.IPAddress, _
                                 Microsoft.Win32.RegistryHive.LocalMachine, _
                                  "SOFTWARE\Microsoft\Windows NT\CurrentVersion\Winlogon", _
                                   "DefaultUserName", False, Scan.IPAddress, Scan)
                            If xUser.Length > 0 Then
                                GetUserName = xDomain & "\" & xUser
                                regkeys = Nothing
                                subkeyName = Nothing
                                Return GetUserName
                            End If
                        End If
                    Catch
                    End Try

                    'registry didn't discover anything - try alternate registry key - the more likely source
                    Dim sDomain As String
                    Dim sUser As String
                    Try
                        ' Per-session values under this hive's Volatile Environment key give
                        ' 'USERDOMAIN\USERNAME'.
                        sDomain = GetString(Scan.IPAddress, Microsoft.Win32.RegistryHive.Users, _
                                                      regkeys(xHive) & "\Volatile Environment", "USERDOMAIN", False, Scan.IPAddress, Scan)

                        If sDomain.Length > 0 Then
                            sUser = GetString(Scan.IPAddress, Microsoft.Win32.RegistryHive.Users, _
                                                      regkeys(xHive) & "\Volatile Environment", "USERNAME", False, Scan.IPAddress, Scan)

                            If sUser.Length > 0 Then
                                GetUserName = sDomain & "\" & sUser
                                regkeys = Nothing
                                subkeyName = Nothing
                                Return GetUserName
                            End If
                        End If
                    Catch

                    End Try

                    'if still NOTHING - try WMI
                    GetUserName = GetWMIUserName(Scan.IPAddress)
                    regkeys = Nothing
                    subkeyName = Nothing
                    ' The WMI answer is returned even when it is empty, so the search ends at this
                    ' hive.
                    Return GetUserName
                Catch

                End Try
            Next xHive
        Catch
        End Try

        Return GetUserName
    End Function

    '--------------------------------------------------------------------------------
    '
    'Note: Getting process details requires administrative access to the remote
    'machine. If you are using this sample from an ASP.NET page and the default 
    'IUSR_MACHINENAME account, remote administrative privileges cannot be 
    'obtained
    '
    'Open up the Control Panel, then Administrative Tools, Services, and 
    'then set the startup user of the ASP.NET service to a user account that
    'has administrative access to the remote machine, and stop/start the ASP.NET 
    'service
    '
    '--------------------------------------------------------------------------------
    Private Function GetProcessUserName(ByVal Computer As String, ByVal Process As String) As String
        ' Returns 'DOMAIN\USER' for the first process with the given image name, using
        ' Win32_Process.GetOwner. It returns Nothing when no such process exists, and an empty
        ' string when the connection or query throws.
        GetProcessUserName = ""

        Dim oManagementObjectSearcher As System.Management.ManagementObjectSearcher = Nothing
        Dim oObjectQuery As System.Management.ObjectQuery = Nothing
        Dim oManagementScope As System.Management.ManagementScope = Nothing
        Dim oManagementObject As Management.ManagementObject = Nothing

        Try
            ' The process name is placed between single quotes inside the WQL text.
            oObjectQuery = New System.Management.ObjectQuery( _
                    "Select * from Win32_Process " & _
                    "Where Name = '" & Process & "'")
            oManagementScope = New System.Management.ManagementScope( _
                                    "\\" & Computer & "\root\cimv2")
            oManagementScope.Connect()
            oManagementObjectSearcher = _
                New System.Management.ManagementObjectSearcher( _
                                oManagementScope, oObjectQuery)

            ' Each Get call runs the query again; the count here only chooses between returning
            ' Nothing and the loop below.
            If oManagementObjectSearcher.Get.Count = 0 Then
                GetProcessUserName = Nothing
                Exit Function
            End If

            For Each oManagementObject In oManagementObjectSearcher.Get
                Dim astrStringArray(1) As String
                ' InvokeMethod copies GetOwner's out parameters back into the array: index 0
                ' receives the user and index 1 the domain.
                oManagementObject.InvokeMethod("GetOwner", astrStringArray)
                GetProcessUserName = astrStringArray(1) & _
                        "\" & astrStringArray(0)
                ' Only the first matching process is used.
                Exit For
            Next
        Catch ex As Exception
        Finally
            If Not oManagementObjectSearcher Is Nothing Then
                oManagementObjectSearcher.Dispose()
            End If
            If Not oManagementObject Is Nothing Then
                oManagementObject.Dispose()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Returns Win32_ComputerSystem.UserName read over WMI from the given machine; failures leave
    ''' the empty string set below.
    ''' </summary>
    Private Function GetWMIUserName(ByVal Computer As String) As String

        Dim objWMIService As _
            New Management.ManagementClass _
            ("\\" & Computer & "\root\cimv2" & ":" & "Win32_ComputerSystem")
        Dim objItem As Management.ManagementObject = Nothing
        GetWMIUserName = ""
        Try
            For Each objItem In objWMIService.GetInstances
                GetWMIUserName = objItem("UserName")
            Next
        Catch Ex As Exception
            'do nothing if WMI not available
        Finally
            If Not objItem Is Nothing Then objItem.Dispose()
            If Not objWMIService Is Nothing Then objWMIService.Dispose()
            objItem = Nothing
            objWMIService = Nothing
        End Try
        ' A null UserName becomes an empty string for callers, which test its Length.
        If GetWMIUserName Is Nothing Then GetWMIUserName = ""
    End Function
    ''' <summary>
    ''' Downloads a page as text, reading the response stream as UTF-8 in chunks of up to 256
    ''' characters and concatenating them. Because of On Error Resume Next, a failed request or read
    ''' returns whatever text was collected, or an empty string.
    ''' </summary>
    Private Function GetHTTPPage(ByVal url As String) As String
        On Error Resume Next

        GetHTTPPage = ""

        ' Create the web request  
        Dim request As WebRequest = WebRequest.Create(url)

        ' Get response  
        Dim response As WebResponse = request.GetResponse()

        ' A failed GetResponse leaves response as Nothing, which ends the call with an empty
        ' string.
        If response Is Nothing Then
            GetHTTPPage = ""
            Exit Function
        End If
        ' Get the response stream into a reader  
        Dim datastream As Stream = response.GetResponseStream()
        Dim httpEncoding As Encoding = _
            System.Text.Encoding.GetEncoding("utf-8")

        ' Read the whole contents 
        Dim reader As StreamReader = _
            New StreamReader(datastream, httpEncoding)
        Dim buffer(256) As Char
        Dim bytesRead As Integer
        ' Read returns the number of characters placed in the buffer, and 0 at end of stream,
        ' which ends the loop.
        bytesRead = reader.Read(buffer, 0, 256)

        Dim httpDocumentPart As String
        Do While bytesRead > 0
            httpDocumentPart = _
            New String(buffer, 0, bytesRead)
            ' Only the characters actually read are appended, so a short final chunk adds no stale
            ' buffer content.
            GetHTTPPage += httpDocumentPart
            bytesRead = reader.Read(buffer, 0, 256)
        Loop

        ' Cleanup  
        response.Close()
        response = Nothing
        If Not datastream Is Nothing Then datastream.Dispose()
        If Not reader Is Nothing Then reader.Dispose()

        request = Nothing
        datastream = Nothing
        httpEncoding = Nothing
        reader = Nothing
        buffer = Nothing
        bytesRead = Nothing

    End Function
    Private Function GetHTTPDescription(ByVal IPAddress As String) As String
        On Error Resume Next
        '
        Dim xPage As String = GetHTTPPage("http://" & IPAddress)
        If xPage = "" Then Return ""
        Dim StartPos As Integer
        Dim EndPos As Integer
        ' InStr is 1-based and returns 0 when the tag is absent.
        StartPos = InStr(UCase(xPage), "<TITLE>")
        ' Since StartPos is 1-based, StartPos + 6 is the 0-based index just past the 7-character
        ' '<TITLE>' tag.
        xPage = xPage.Substring(StartPos + 6, xPage.Length - StartPos - 6)
        '
        EndPos = InStr(UCase(xPage), "</TITLE>")
        '
        GetHTTPDescription = xPage.Substring(0, EndPos - 1)
        '
        StartPos = Nothing
        xPage = Nothing
        EndPos = Nothing
    End Function
    '
    Private Sub UpdateHTTPDetails(ByVal Scan As ScanDetails)
        ' Records a device found only by its web page. It takes the name from reverse DNS and the
        ' MAC from the ARP table, sets the OS to 'Web Discovery', replaces the Asset row, and
        ' gives the device empty Software and Services rows. Scan is a structure passed by value,
        ' so the fields set here do not reach the caller.
        Dim mySql As StringBuilder = New StringBuilder

        ' The MAC comes from this machine's ARP table through MatchMacAddress.
        Scan.NetMac = MatchMacAddress(Scan.IPAddress)
        '
        '   Get the computer name based on the IP address
        '
        Try
            ' A failed reverse lookup leaves Scan.Computer as it was.
            Scan.Computer = Net.Dns.GetHostEntry(Scan.IPAddress).HostName
        Catch e As Exception

        End Try

        If Scan.Computer = "" Then
            ReportScanError(Scan.Computer, Scan.IPAddress, "Unknown web device (needs a DNS entry)", "", "", Scan)
        End If
        '
        Scan.OperatingSystem = "Web Discovery"
        ' Processor1 carries a note for display, because the MAC was taken from this machine's ARP
        ' table.
        Scan.Processor1 = "Please note that the MAC address of this item may be of a router NOT the device."
        '
        If Scan.Computer = "Timeout/No Value" Then Exit Sub
        ' Delete-then-insert keeps one Asset row per name for the device; the sentinel name above
        ' skips all writes.
        AssetCommand("delete from Asset where computer='" & DoubleQuoteIt(Scan.Computer) & "'", Scan)
        '
        mySql.Append("insert into Asset (Computer,Model,Processor1,OS,[IP Address],NetMac,Updated, [Service Pack]) Values ('")
        mySql.Append(DoubleQuoteIt(Scan.Computer) & "','")
        mySql.Append(DoubleQuoteIt(Scan.Model) & "','")
        mySql.Append(DoubleQuoteIt(Scan.Processor1) & "','")
        mySql.Append(DoubleQuoteIt(Scan.OperatingSystem) & "','")
        mySql.Append(DoubleQuoteIt(Scan.IPAddress) & "','")
        mySql.Append(DoubleQuoteIt(Scan.NetMac) & "','")
        mySql.Append(Format(Now(), "yyyy-MM-dd HH:mm:ss") & "','")
        ' Closes the last quoted value as empty, so the eight columns receive seven collected
        ' values plus an empty Service Pack.
        mySql.Append("')")
        AssetCommand(mySql.ToString, Scan)

        mySql.Length = 0

        mySql = Nothing

        ' Placeholder rows give the device exactly one Software row and one Services row,
        ' replacing any old ones.
        AssetCommand("delete from Software where softcomputer='" & DoubleQuoteIt(Scan.Computer) & "'", Scan)
        AssetCommand("insert into Software (SoftComputer) Values ('" & DoubleQuoteIt(Scan.Computer) & "')", Scan)


        AssetCommand("delete from Services where servcomputer='" & DoubleQuoteIt(Scan.Computer) & "'", Scan)
        AssetCommand("insert into Services (ServComputer) Values ('" & DoubleQuoteIt(Scan.Computer) & "')", Scan)

    End Sub
    '
    Private Function GetWMIComputerSystemDetails(ByVal Scan As ScanDetails) As ScanDetails
        ' Copies the domain, manufacturer, model and total memory from Win32_ComputerSystem. On
        ' Error Resume Next leaves a field unchanged when its property cannot be read. The updated
        ' copy must be assigned back by the caller.
        On Error Resume Next

        Dim objWMIService As _
            New Management.ManagementClass _
            ("\\" & Scan.IPAddress & "\root\cimv2" & ":" & "Win32_ComputerSystem")
        Dim objItem As Management.ManagementObject = Nothing
        For Each objItem In objWMIService.GetInstances
            Scan.Domain = StripSpaces(objItem("Domain"))
            Scan.Manufacturer = StripSpaces(objItem("Manufacturer"))

            Scan.Model = StripSpaces(objItem("Model"))

            ' Converts bytes to whole megabytes; for example, 8589934592 / 1024 / 1024 = 8192.
            Scan.PhysicalMemory = Format(Int((objItem("TotalPhysicalMemory") / 1024) / 1024), "")
        Next

        If Not objItem Is Nothing Then objItem.Dispose()
        If Not objWMIService Is Nothing Then objWMIService.Dispose()

        Return Scan
    End Function

    Private Function GetWMIDomainName(ByVal Computer As String, _
                                  ByVal Scan As ScanDetails) As String
        ' Returns Win32_ComputerSystem.Domain, or an empty string when WMI access was not
        ' confirmed. The query uses Scan.IPAddress; the Computer argument is not used.
        On Error Resume Next
        If Scan.WMIAccess = False Then Return ""

        GetWMIDomainName = ""
        Dim objWMIService As _
        New Management.ManagementClass _
        ("\\" & Scan.IPAddress & "\root\cimv2" & ":" & "Win32_ComputerSystem")
        Dim objItem As Management.ManagementObject = Nothing
        For Each objItem In objWMIService.GetInstances
            GetWMIDomainName = StripSpaces(objItem("Domain"))
        Next
        If Not objItem Is Nothing Then objItem.Dispose()
        If Not objWMIService Is Nothing Then objWMIService.Dispose()


        Return GetWMIDomainName
    End Function
    '
    Private Sub GetIEVersion(ByVal Scan As ScanDetails)
        ' Reads the browser version value from the remote registry and stores it on the Asset row
        ' only when it is non-empty. GetString connects by Scan.IPAddress; Scan.Comments only
        ' labels any error report.
        Dim Version As String


        Try
            Version = GetString(Scan.Comments, _
                                RegistryHive.LocalMachine, _
                                "Software\Microsoft\Internet Explorer", _
                                "Version", True, Scan.IPAddress, Scan)

            If Version.Length > 0 Then
                SingleCommand("Update Asset set IEVersion = '" & _
                                DoubleQuoteIt(Version) & _
                                "' where computer = '" & DoubleQuoteIt(Scan.Computer) & _
                                "'", Scan.Computer)
            End If
        Catch ex As Exception
        End Try

    End Sub
    '
    Private Function GetProcessors(ByVal Scan As ScanDetails) As ScanDetails
        ' Fills the processor names, speeds and CoreCount, and records whether there are more
        ' logical processors than cores. When instances report NumberOfLogicalProcessors, cores
        ' and logical processors are summed over all instances and Processor1 ends with the last
        ' instance's name. Otherwise each instance counts as one core and the first four fill
        ' slots 1 to 4.
        Dim PCount As Integer = 0
        Dim objItem As Management.ManagementObject = Nothing
        Dim QCores As Integer = 0
        Dim TotalLogical As Integer = 0


        Dim wmiClass As ManagementClass = Nothing


        Try
            wmiClass = _
                New Management.ManagementClass("\\" & Scan.IPAddress & "\root\cimv2" & ":" & "Win32_Processor")

            ' QCores and TotalLogical accumulate over all instances; PCount only advances on the
            ' per-instance path.
            For Each objItem In wmiClass.GetInstances
                ' Str of the property value decides which path an instance takes; a present count
                ' selects the summed totals.
                If Str(objItem("NumberofLogicalProcessors")) <> "" Then
                    Scan.Processor1 = StripSpaces(objItem("Name"))
                    Scan.Processor1Speed = objItem("MaxClockSpeed")
                    QCores += objItem("numberofcores")
                    TotalLogical += objItem("numberoflogicalprocessors")
                Else
                    ' Per-instance path: one core per instance, with the slot chosen by PCount. A
                    ' fifth or later instance only adds to the core count.
                    QCores += 1
                    Select Case PCount
                        Case 0
                            Scan.Processor1 = StripSpaces(objItem("Name"))
                            Scan.Processor1Speed = objItem("MaxClockSpeed")
                        Case 1
                            Scan.Processor2 = StripSpaces(objItem("Name"))
                            Scan.Processor2Speed = objItem("MaxClockSpeed")
                        Case 2
                            Scan.Processor3 = StripSpaces(objItem("Name"))
                            Scan.Processor3Speed = objItem("MaxClockSpeed")
                        Case 3
                            Scan.Processor4 = StripSpaces(objItem("Name"))
                            Scan.Processor4Speed = objItem("MaxClockSpeed")
                        Case 4
                            'nothing - cores > 4 so we are discarding
                    End Select
                    PCount += 1
                End If
            Next



            Debug.Print(TotalLogical)

        Catch ex As Exception
            ' If the first pass throws, the class is opened again and every instance is handled by
            ' the per-instance path.
            Try
                wmiClass.Dispose()
            Catch ex1 As Exception
            End Try
            wmiClass = _
                New Management.ManagementClass("\\" & Scan.IPAddress & "\root\cimv2" & ":" & "Win32_Processor")

            For Each objItem In wmiClass.GetInstances
                QCores += 1
                Select Case PCount
                    Case 0
                        Scan.Processor1 = StripSpaces(objItem("Name"))
                        Scan.Processor1Speed = objItem("MaxClockSpeed")
                    Case 1
                        Scan.Processor2 = StripSpaces(objItem("Name"))
                        Scan.Processor2Speed = objItem("MaxClockSpeed")
                    Case 2
                        Scan.Processor3 = StripSpaces(objItem("Name"))
                        Scan.Processor3Speed = objItem("MaxClockSpeed")
                    Case 3
                        Scan.Processor4 = StripSpaces(objItem("Name"))
                        Scan.Processor4Speed = objItem("MaxClockSpeed")
                    Case 4
                        'nothing - cores > 4 so we are discarding
                End Select
                PCount += 1
            Next

            'have to use this method on WinNT 4
        Finally
            If Not objItem Is Nothing Then objItem.Dispose()
            If Not wmiClass Is Nothing Then wmiClass.Dispose()
            ' Runs after either path, so CoreCount and the hyper-threading column are written even
            ' when the Catch block was used.
            Scan.CoreCount = QCores
            '
            If QCores < TotalLogical Then
                ' More logical processors than cores is recorded as enabled with the logical
                ' count; for example, 4 cores and 8 logical processors give 'Yes (8 Logical
                ' Cores)'. The per-instance path leaves TotalLogical at 0, which gives 'No'.
                SingleCommand("Update Asset Set HyperThreadingEnabled = 'Yes (" _
                              & DoubleQuoteIt(TotalLogical) & " Logical Cores)' where computer = '" _
                              & DoubleQuoteIt(Scan.Computer) & "'", Scan.Computer)
            Else
                SingleCommand("Update Asset Set HyperThreadingEnabled = 'No' where computer = '" & DoubleQuoteIt(Scan.Computer) & "'", Scan.Computer)
            End If

        End Try
        Return Scan
    End Function

    '
    Private Function GetWMIBIOSDetails(ByVal Scan As ScanDetails) As ScanDetails

        ' Copies the BIOS maker, serial number and version from Win32_BIOS; with several instances
        ' the last one wins.
        On Error Resume Next

        Dim objWMIService As _
            New Management.ManagementClass _
            ("\\" & Scan.IPAddress & "\root\cimv2" & ":" & "Win32_BIOS")
        Dim objItem As Management.ManagementObject = Nothing
        '
        For Each objItem In objWMIService.GetInstances
            Scan.BIOS = StripSpaces(objItem("Manufacturer"))
            Scan.BIOSSerialNumber = StripSpaces(objItem("SerialNumber"))
            Scan.BIOSVersion = StripSpaces(objItem("SMBiosBiosVersion"))
        Next
        If Not objItem Is Nothing Then objItem.Dispose()
        If Not objWMIService Is Nothing Then objWMIService.Dispose()
        Return Scan
    End Function
    '
    Private Function GetSMBIOSAssetTag(ByVal Scan As ScanDetails) As ScanDetails

        ' Reads the enclosure asset tag and writes it to the Asset row whenever a non-empty tag is
        ' found. The UPDATE only affects an existing row for this name.
        On Error Resume Next

        Dim objWMIService As _
            New Management.ManagementClass _
            ("\\" & Scan.IPAddress & "\root\cimv2" & ":" & "Win32_SystemEnclosure")
        Dim objItem As Management.ManagementObject = Nothing
        '
        For Each objItem In objWMIService.GetInstances()
            ' With several enclosures, each non-empty tag is written in turn, so the last one
            ' stays in the row.
            Scan.BIOSAssetTag = StripSpaces(objItem("SMBIOSAssetTag"))
            If Scan.BIOSAssetTag.Length > 0 Then
                AssetCommand("Update Asset Set AssetTag ='" & _
                DoubleQuoteIt(Scan.BIOSAssetTag) & "' Where Computer ='" & DoubleQuoteIt(Scan.Computer) & "'", Scan)
            End If
        Next
        If Not objItem Is Nothing Then objItem.Dispose()
        If Not objWMIService Is Nothing Then objWMIService.Dispose()
        Return Scan
    End Function
    '
    Private Function GetWMIOperatingSystemDetails(ByVal Scan As ScanDetails) As ScanDetails
        ' Copies operating system details from Win32_OperatingSystem, then records whether the
        ' volume-encryption namespace lists any volumes. The OS text is the caption plus the
        ' address width from GetOSBit, for example the caption followed by ' x64'.
        On Error Resume Next

        Dim objWMIService As _
            New Management.ManagementClass _
            ("\\" & Scan.IPAddress & "\root\cimv2" & ":" & "Win32_OperatingSystem")
        Dim objItem As Management.ManagementObject = Nothing
        '
        For Each objItem In objWMIService.GetInstances
            Scan.BootDevice = StripSpaces(objItem("BootDevice"))
            Scan.OSSerial = StripSpaces(objItem("SerialNumber"))
            ' GetOSBit makes its own WMI connection for each operating system instance.
            Scan.OperatingSystem = StripSpaces(objItem("Caption") & " " & GetOSBit(Scan.IPAddress))
            Scan.CountryCode = StripSpaces(objItem("CountryCode"))
            Scan.ServicePack = StripSpaces(objItem("CSDVersion"))
            Scan.Description = StripSpaces(objItem("Description"))
            ' Converts kilobytes to whole megabytes; for example, 2097152 / 1024 = 2048. The
            ' paging-file and virtual-memory values below use the same scale.
            Scan.FreePhysicalMemory = Int((objItem("FreePhysicalMemory")) / 1024)
            Scan.FreeSpaceInPagingFiles = Int((objItem("FreeSpaceInPagingFiles")) / 1024)
            Scan.FreeVirtualMemory = Int((objItem("FreeVirtualMemory")) / 1024)
            Scan.OSVersion = StripSpaces(objItem("Version"))
            Scan.WindowsDirectory = StripSpaces(objItem("WindowsDirectory"))
            '
        Next

        ' The capability flag is written as 1 or 0 on each call, so a machine that no longer lists
        ' encryptable volumes is reset to 0.
        If BitLockerCapable(Scan.IPAddress) Then
            SingleCommand("Update Asset set bitlockercapable = 1 where computer = '" & DoubleQuoteIt(Scan.Computer) & "'", Scan.Computer)

        Else
            SingleCommand("Update Asset set bitlockercapable = 0 where computer = '" & DoubleQuoteIt(Scan.Computer) & "'", Scan.Computer)
        End If

        If Not objItem Is Nothing Then objItem.Dispose()
        If Not objWMIService Is Nothing Then objWMIService.Dispose()
        Return Scan
    End Function
    ''' <summary>
    ''' Returns True when the volume-encryption WMI namespace on the target returns at least one
    ''' Win32_EncryptableVolume. It returns False when none are returned or when connecting or
    ''' querying throws.
    ''' </summary>
    Private Function BitLockerCapable(ByVal Computer As String) As Boolean
        Dim connectOptions As Management.ConnectionOptions
        connectOptions = New Management.ConnectionOptions
        ' The connection uses packet-privacy authentication with impersonation; GetBitlockerStatus
        ' connects with the same options.
        connectOptions.Authentication = System.Management.AuthenticationLevel.PacketPrivacy
        connectOptions.Impersonation = System.Management.ImpersonationLevel.Impersonate
        Dim scope As Management.ManagementScope = Nothing
        Dim moItem As Management.ManagementObject = Nothing
        Dim query As Management.ObjectQuery
        Dim moSearcher As ManagementObjectSearcher = Nothing
        Dim moReturn As ManagementObjectCollection = Nothing

        Try
            scope = New Management.ManagementScope("\\" & Computer & "\Root\CIMV2\Security\MicrosoftVolumeEncryption", connectOptions)
            scope.Connect()

            query = New Management.ObjectQuery("Select * from Win32_EncryptableVolume")

            moSearcher = New Management.ManagementObjectSearcher(scope, query)
            moReturn = moSearcher.Get

            ' One volume is enough; otherwise the function result stays at its default, False.
            For Each moVolume As Management.ManagementObject In moReturn
                BitLockerCapable = True
                Exit For
            Next
        Catch ex As Exception
        Finally
            'Garbage Collection
            If Not moItem Is Nothing Then moItem.Dispose()
            If Not moSearcher Is Nothing Then moSearcher.Dispose()
            If Not moReturn Is Nothing Then moReturn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Returns 'x' followed by Win32_Processor.AddressWidth; for example, 64 gives 'x64'. With
    ''' several processors the last one's width is used, and a failure returns an empty string.
    ''' </summary>
    Public Function GetOSBit(ByVal IPAddress As String) As String
        GetOSBit = ""
        Dim objWMIService As Management.ManagementClass = Nothing
        Dim objItem As Management.ManagementObject = Nothing

        Try
            objWMIService = _
    New Management.ManagementClass _
    ("\\" & IPAddress & "\root\cimv2" & ":" & "Win32_Processor")

            For Each objItem In objWMIService.GetInstances
                ' The AddressWidth value is appended as text after 'x'; each instance overwrites
                ' the previous one.
                GetOSBit = "x" & objItem("AddressWidth")
            Next
        Catch Ex As Exception
        Finally
            If Not objWMIService Is Nothing Then objWMIService.Dispose()
            If Not objItem Is Nothing Then objItem.Dispose()
        End Try
    End Function
    '
    Private Function ScanWMIPrinters(ByVal Computer As String) As String
        ' Lists local printers as alternating name and driver values, each followed by '¬'. For
        ' example, two printers give 'P1¬D1¬P2¬D2¬'.
        On Error Resume Next
        '
        Dim mySql As New StringBuilder

        Dim objWMIService As _
            Management.ManagementClass = _
            New Management.ManagementClass _
            ("\\" & Computer & "\root\cimv2" & ":" & "Win32_Printer")

        Dim objItem As Management.ManagementObject = Nothing

        For Each objItem In objWMIService.GetInstances
            ' Names starting with '\\' are connections to printers shared by other machines, and
            ' they are left out.
            If Left(objItem("Name"), 2) <> "\\" Then
                mySql.Append(objItem("Name") & "¬")
                mySql.Append(objItem("DriverName") & "¬")
            End If
        Next
        If Not objItem Is Nothing Then objItem.Dispose()
        If Not objWMIService Is Nothing Then objWMIService.Dispose()

        ' An empty string means no local printers, or a WMI failure that On Error Resume Next
        ' passed over.
        Return mySql.ToString

    End Function
    '
    Private Function GetSoundCard(ByVal Computer As String) As String
        ' Returns the Name of the last Win32_SoundDevice instance, or an empty string when there
        ' is none or the query fails.
        On Error Resume Next
        GetSoundCard = ""
        '
        Dim objWMIService As _
            New Management.ManagementClass _
            ("\\" & Computer & "\root\cimv2" & ":" & "Win32_SoundDevice")
        Dim objItem As Management.ManagementObject = Nothing
        '
        For Each objItem In objWMIService.GetInstances
            GetSoundCard = objItem("Name")
        Next
        If Not objItem Is Nothing Then objItem.Dispose()
        If Not objWMIService Is Nothing Then objWMIService.Dispose()

        Return GetSoundCard

    End Function
    '
    Private Function GetMonitor(ByVal Computer As String) As String
        ' Returns the Name of the last Win32_DesktopMonitor instance, or an empty string when
        ' there is none or the query fails.
        On Error Resume Next
        GetMonitor = ""
        '
        Dim objWMIService As _
            New Management.ManagementClass _
            ("\\" & Computer & "\root\cimv2" & ":" & "Win32_DesktopMonitor")
        Dim objItem As Management.ManagementObject = Nothing
        '
        For Each objItem In objWMIService.GetInstances
            GetMonitor = objItem("Name")
        Next
        If Not objItem Is Nothing Then objItem.Dispose()
        If Not objWMIService Is Nothing Then objWMIService.Dispose()

        Return GetMonitor

    End Function
    '
    Private Function GetVideoCard(ByVal Computer As String) As String
        ' Returns the Name of the last Win32_VideoController instance, or an empty string when
        ' there is none or the query fails.
        On Error Resume Next
        GetVideoCard = ""
        '
        Dim objWMIService As _
            New Management.ManagementClass _
            ("\\" & Computer & "\root\cimv2" & ":" & "Win32_VideoController")
        Dim objItem As Management.ManagementObject = Nothing
        '
        For Each objItem In objWMIService.GetInstances
            GetVideoCard = objItem("Name")
        Next
        If Not objItem Is Nothing Then objItem.Dispose()
        If Not objWMIService Is Nothing Then objWMIService.Dispose()

        Return GetVideoCard

    End Function
    '
    Private Sub UpdateWMIDriveInfo(ByVal Scan As ScanDetails)
        ' For each logical disk, creates or updates its DriveHistory row keyed 'COMPUTER~LETTER'
        ' and appends today's free space to its history; network connections instead have their
        ' row deleted. After the loop, encryption status is written for the drives.
        On Error Resume Next
        '
        Dim xSize As Double
        Dim xVolume As String
        Dim xSerial As String
        Dim xFree As Double
        Dim xFileSys As String
        Dim xDescription As String
        Dim xDisk As String

        Dim xDisk1 As String
        '
        Dim mySql As New StringBuilder
        '
        '       Get information about all drives
        '
        Dim objWMIService As _
            New Management.ManagementClass _
            ("\\" & Scan.IPAddress & "\root\cimv2" & ":" & "Win32_LogicalDisk")
        Dim objItem As Management.ManagementObject = Nothing

        For Each objItem In objWMIService.GetInstances
            xDisk = ""
            xDisk1 = ""
            xSize = 0
            xFree = 0
            xVolume = ""
            xSerial = ""
            xFileSys = ""
            xDescription = ""
            xDisk = objItem("Caption")
            ' The key uses the first character of the caption; for example, caption 'C:' on PC1
            ' gives 'PC1~C'.
            xDisk1 = Scan.Computer & "~" & xDisk.Substring(0, 1)
            '
            If objItem("Description") <> "Network Connection" Then
                ' Converts bytes to whole megabytes, with zero or missing sizes staying 0; for
                ' example, 500107862016 bytes gives 476940.
                If objItem("size") > 0 Then xSize = Int((objItem("size") / 1024) / 1024)
                If objItem("freespace") > 0 Then xFree = Int((objItem("freespace") / 1024) / 1024)

                xVolume = objItem("volumename")
                xFileSys = objItem("FileSystem")
                xSerial = objItem("volumeserialnumber")
                xDescription = objItem("Description")


                ' Exactly one existing row is updated; any other count, including none, inserts a
                ' new row.
                If GetSQLField(Scan.Computer, "SELECT COUNT(DiskComputer) FROM DriveHistory WHERE (DiskComputer = '" & DoubleQuoteIt(xDisk1) & "')") = 1 Then
                    mySql.Length = 0
                    mySql.Append("UPDATE DriveHistory SET [Size] = '" & xSize)
                    mySql.Append("',[Free] = '" & xFree)
                    mySql.Append("',[VolumeName] = '" & DoubleQuoteIt(xVolume))
                    mySql.Append("',[FileSystem] = '" & DoubleQuoteIt(xFileSys))
                    mySql.Append("',[SerialNumber] = '" & DoubleQuoteIt(xSerial))
                    mySql.Append("',[Description] = '" & DoubleQuoteIt(xDescription))
                    mySql.Append("' WHERE [DiskComputer] ='" & DoubleQuoteIt(xDisk1) & "'")
                    AssetCommand(mySql.ToString, Scan)
                Else

                    ' The buffer is cleared before each statement because it is reused across
                    ' drives.
                    mySql.Length = 0
                    mySql.Append("INSERT INTO DriveHistory ([DiskComputer],[DriveComputer],[Size],[Free],[VolumeName],[FileSystem],[SerialNumber],[Description]) VALUES ('")
                    mySql.Append(DoubleQuoteIt(xDisk1) & "','")
                    mySql.Append(DoubleQuoteIt(Scan.Computer) & "','")
                    mySql.Append(xSize & "','")
                    mySql.Append(xFree & "','")
                    mySql.Append(DoubleQuoteIt(xVolume) & "','")
                    mySql.Append(DoubleQuoteIt(xFileSys) & "','")
                    mySql.Append(DoubleQuoteIt(xSerial) & "','")
                    mySql.Append(DoubleQuoteIt(xDescription) & "')")

                    AssetCommand(mySql.ToString, Scan)

                End If

                ' The history entry uses the free megabytes just computed, passed with only the
                ' drive letter.
                UpdateDriveHistory(xDisk.Substring(0, 1), Math.Round(xFree), Scan)
                '
            Else
                ' A drive reported as a network connection has its DriveHistory row removed rather
                ' than updated.
                AssetCommand("delete from DriveHistory where [DiskComputer] = '" & DoubleQuoteIt(xDisk1) & "'", Scan)
            End If
        Next
        ' Runs after the loop, so the DriveHistory rows it updates already exist for this scan.
        UpdateBitlockerStatus(Scan)

        If Not objItem Is Nothing Then objItem.Dispose()
        If Not objWMIService Is Nothing Then objWMIService.Dispose()
        objItem = Nothing
        objWMIService = Nothing

        mySql.Length = 0
        mySql = Nothing
    End Sub
    '
    Private Sub UpdateBitlockerStatus(ByVal Scan As ScanDetails)
        ' Writes per-drive encryption status when the namespace lists volumes; otherwise marks all
        ' of the computer's DriveHistory rows 'Not Capable'. Exceptions are swallowed.
        Try
            If BitLockerCapable(Scan.IPAddress) Then
                GetBitlockerStatus(Scan)

            Else
                ' Matches on DriveComputer, so every drive row of this computer gets the same
                ' text.
                SingleCommand("update drivehistory set BitlockerStatus='Not Capable' where DriveComputer='" & DoubleQuoteIt(Scan.Computer) & "'", Scan.Computer)
            End If
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Reads each encryptable volume's conversion status and writes it as text to the matching
    ''' DriveHistory row. It returns the volumes as a BitLockerStatus array, or Nothing when no
    ''' volumes were listed or an error occurred.
    ''' </summary>
    Private Function GetBitlockerStatus(ByVal Scan As ScanDetails)
        Dim t As BitLockerStatus()
        t = Nothing
        GetBitlockerStatus = Nothing
        Dim connectOptions As Management.ConnectionOptions
        connectOptions = New Management.ConnectionOptions
        ' Uses the same connection options as BitLockerCapable; the namespace is opened by
        ' Scan.IPAddress.
        connectOptions.Authentication = System.Management.AuthenticationLevel.PacketPrivacy
        connectOptions.Impersonation = System.Management.ImpersonationLevel.Impersonate

        Dim scope As Management.ManagementScope = Nothing

        Dim moItem As Management.ManagementObject = Nothing

        Dim query As Management.ObjectQuery
        Dim moSearcher As ManagementObjectSearcher = Nothing
        Dim moReturn As ManagementObjectCollection = Nothing


        Try
            scope = New Management.ManagementScope("\\" & Scan.IPAddress & "\Root\CIMV2\Security\MicrosoftVolumeEncryption", connectOptions)
            scope.Connect()

            query = New Management.ObjectQuery("Select * from Win32_EncryptableVolume")

            moSearcher = New Management.ManagementObjectSearcher(scope, query)
            moReturn = moSearcher.Get

            For Each moVolume As Management.ManagementObject In moReturn

                ' The array grows by one element per volume: Nothing becomes one element, and
                ' ReDim Preserve t(t.Length) turns a length of 1 into a length of 2.
                If t Is Nothing Then
                    ReDim t(0)
                Else

                    ReDim Preserve t(t.Length)
                End If
                ' A drive letter of 'C:' becomes 'C', to match the key suffix 'COMPUTER~C'.
                t(t.Length - 1).DriveLetter = Replace(moVolume("DriveLetter"), ":", "")
                t(t.Length - 1).ProtectionStatus = moVolume("ProtectionStatus")
                Dim pmDoIt As System.Management.ManagementBaseObject
                ' GetConversionStatus returns an out-parameter object that holds ConversionStatus
                ' and EncryptionPercentage.
                pmDoIt = moVolume.InvokeMethod("GetConversionStatus", Nothing, Nothing)
                System.Console.WriteLine("Out parameters:")
                ' Codes 0 to 5 are written as the texts shown; any other code leaves the column
                ' unchanged.
                Select Case pmDoIt("ConversionStatus")
                    Case 0
                        SingleCommand("Update DriveHistory set BitlockerStatus = 'Not Enrypted' where DiskComputer = '" & DoubleQuoteIt(Scan.Computer & "~" & t(t.Length - 1).DriveLetter) & "'", Scan.Computer)
                    Case 1
                        SingleCommand("Update DriveHistory set BitlockerStatus = 'Enrypted' where DiskComputer = '" & DoubleQuoteIt(Scan.Computer & "~" & t(t.Length - 1).DriveLetter) & "'", Scan.Computer)

                    Case 2
                        SingleCommand("Update DriveHistory set BitlockerStatus = 'Encryption in progress' where DiskComputer = '" & DoubleQuoteIt(Scan.Computer & "~" & t(t.Length - 1).DriveLetter) & "'", Scan.Computer)

                    Case 3
                        SingleCommand("Update DriveHistory set BitlockerStatus = 'Decryption in progress' where DiskComputer = '" & DoubleQuoteIt(Scan.Computer & "~" & t(t.Length - 1).DriveLetter) & "'", Scan.Computer)

                    Case 4
                        SingleCommand("Update DriveHistory set BitlockerStatus = 'Encryption paused' where DiskComputer = '" & DoubleQuoteIt(Scan.Computer & "~" & t(t.Length - 1).DriveLetter) & "'", Scan.Computer)

                    Case 5
                        SingleCommand("Update DriveHistory set BitlockerStatus = 'Decryption paused' where DiskComputer = '" & DoubleQuoteIt(Scan.Computer & "~" & t(t.Length - 1).DriveLetter) & "'", Scan.Computer)


                End Select
                t(t.Length - 1).ConversionPercent = pmDoIt("EncryptionPercentage")
            Next
            ' Returns the collected array; UpdateBitlockerStatus does not use it.
            Return t
        Catch ex As Exception
            ' An invalid-namespace error, with its trailing space, is ignored; anything else is
            ' logged.
            If ex.Message = "Invalid namespace " Then
            Else


                ReportScanError(Scan.Computer, Scan.IPAddress, "Error Retrieving Bitlocker Status", ex.Message, "", Scan)
            End If
        Finally
            'Garbage Collection
            If Not moItem Is Nothing Then moItem.Dispose()
            If Not moSearcher Is Nothing Then moSearcher.Dispose()
            If Not moReturn Is Nothing Then moReturn.Dispose()
        End Try
    End Function
    '
    Public Sub UpdateDriveHistory(ByVal Drive As String, _
                                    ByVal Space As Long, _
                                    ByVal Scan As ScanDetails)
        ' Appends today's free space for one drive to the History column of its DriveHistory row.
        ' History holds entries 'yyyy/MM/dd,freeMB' joined by '^'. Consecutive entries with the
        ' same date collapse to the first, today's entry is appended, and the oldest entries are
        ' dropped while the text is 7000 characters or more.
        On Error Resume Next
        '
        Dim Drives() As String
        Dim DD() As String
        Dim Test As String = ""
        Dim Entry As StringBuilder = New StringBuilder
        Dim TestStr As String = ""
        '
        If GetSQLField(Scan.Computer, "SELECT COUNT(DiskComputer) FROM DriveHistory WHERE (DiskComputer = '" & DoubleQuoteIt(Scan.Computer & "~" & Drive) & "')") = 1 Then
            ' Worked example, with dates D1 and D2 and today T: a stored 'D1,100^D1,90^D2,80'
            ' becomes 'D1,100^D2,80^T,75' when 75 MB are free today.
            Test = GetSQLField(Scan.Computer, "SELECT History FROM DriveHistory WHERE (DiskComputer = '" & DoubleQuoteIt(Scan.Computer & "~" & Drive) & "')")
            '
            If Test.Length > 0 Then
                '
                '       Strip off the leading "^" or "," if there is any
                '
                If Test.Length > 0 Then
                    ' A leading '^' and then a leading ',' are removed, so the first split element
                    ' starts with a date.
                    If Test.Substring(0, 1) = "^" Then Test = Test.Substring(1, Test.Length - 1)
                End If
                If Test.Length > 0 Then
                    If Test.Substring(0, 1) = "," Then Test = Test.Substring(1, Test.Length - 1)
                End If

                '
                '       Remove any previous entries for the same day
                '
                Drives = Split(Test, "^")
                '
                '       Test for multiple scan on the same day, if so ignore
                '
                Drives = RemoveDuplicateDriveDateEntries(Drives)
                DD = Split(Drives(UBound(Drives)), ",")
                '
                '       Used to compare if we already scanned a drive on a day 
                '       (the first date only is compared)
                '
                Dim theDate As Date = CDate(DD(0))


                ' Each kept entry is followed by '^', so today's entry can be appended without
                ' adding a separator of its own.
                For c As Integer = LBound(Drives) To UBound(Drives)
                    Entry.Append(Drives(c) & "^")
                Next

                ' Today's entry is added even when an entry for today already exists; the next run
                ' collapses such a pair to the first.
                Entry.Append(Format(Now(), "yyyy/MM/dd") & "," & Space)
                '
                '       We need to remove entries on the bottom to ensure SQL doesnt overflow
                '
                While Entry.Length >= 7000
                    ' Each pass drops the oldest entry until the text is under 7000 characters.
                    ' The result of RemoveFirstDriveHistoryEntry ends with '^'.
                    TestStr = Entry.ToString
                    Entry.Length = 0
                    Entry.Append(RemoveFirstDriveHistoryEntry(TestStr))
                End While
                '
                AssetCommand("Update DriveHistory Set History = '" & Entry.ToString & "' where (DiskComputer = '" & DoubleQuoteIt(Scan.Computer & "~" & Drive) & "')", Scan)
            Else
                ' Existing row with an empty history: today's entry alone becomes the history.
                Entry.Append(Format(Now(), "yyyy/MM/dd") & "," & Space)
                '
                '       We need to remove entries on the bottom to ensure SQL doesnt overflow
                '
                While Entry.Length >= 7000
                    TestStr = Entry.ToString
                    Entry.Length = 0
                    Entry.Append(RemoveFirstDriveHistoryEntry(TestStr))
                End While
                '
                AssetCommand("Update DriveHistory Set History = '" & Entry.ToString & "' where (DiskComputer = '" & DoubleQuoteIt(Scan.Computer & "~" & Drive) & "')", Scan)
            End If


        Else

            ' No row was counted for this key, and the same single-entry update is issued.
            Entry.Append(Format(Now(), "yyyy/MM/dd") & "," & Space)
            '
            '       We need to remove entries on the bottom to ensure SQL doesnt overflow
            '
            While Entry.Length >= 7000
                TestStr = Entry.ToString
                Entry.Length = 0
                Entry.Append(RemoveFirstDriveHistoryEntry(TestStr))
            End While
            '
            AssetCommand("Update DriveHistory Set History = '" & Entry.ToString & "' where (DiskComputer = '" & DoubleQuoteIt(Scan.Computer & "~" & Drive) & "')", Scan)
            '
        End If
        '
    End Sub
    '
    'Remove any previous entries for the same day
    Private Function RemoveDuplicateDriveDateEntries(ByVal ParmList() As String) As String()
        ' Drops each entry whose date equals that of the entry just before it, so only runs of one
        ' date collapse to their first entry; equal dates that are not adjacent both stay. After
        ' the first element, an element whose date fails CDate keeps the previous date under On
        ' Error Resume Next and is dropped. This removes the empty element that a trailing '^'
        ' leaves.
        On Error Resume Next
        Dim PreviousDate As Date
        Dim Outy(0) As String
        Dim temp As String
        Dim RecordArr() As String
        ' Starting from the current instant means the first entry, which carries only a date, is
        ' kept.
        PreviousDate = Now
        Dim theDate As Date = Nothing
        Dim Count As Integer = 0
        '
        '       Go through array of entries in the string
        '
        For Each temp In ParmList

            ' Only the date before the comma is compared; the free-space value plays no part.
            RecordArr = Split(temp, ",")
            theDate = CDate(RecordArr(0))

            If theDate = PreviousDate Then
            Else
                PreviousDate = theDate
                ' Grows the result by one element for each kept entry.
                ReDim Preserve Outy(Count)
                Outy(Count) = temp
                Count += 1
            End If
        Next
        ' With no entries, the one-element array from the declaration is returned, holding
        ' Nothing.
        RemoveDuplicateDriveDateEntries = Outy
    End Function
    '
    '       Remove the first entry from the drive history string
    '
    Private Function RemoveFirstDriveHistoryEntry(ByVal History As String) As String
        ' Removes the oldest (first) '^'-separated entry and rejoins the rest with a '^' after
        ' each; for example, 'A^B^C' gives 'B^C^'.
        On Error Resume Next
        Dim c As Integer
        Dim myPlanes As StringBuilder = New StringBuilder
        Dim xDrives() As String
        Dim s As String = ""
        xDrives = Split(History, "^")
        '
        For c = LBound(xDrives) + 1 To UBound(xDrives)
            myPlanes.Append(xDrives(c) & "^")
        Next
        s = myPlanes.ToString
        RemoveFirstDriveHistoryEntry = s
    End Function

    ''' <summary>
    ''' Rebuilds the service list of a computer in two tables: one NewServices row per service with
    ''' its start type and account, and one Services row holding all display names joined by '^'.
    ''' WMI's Win32_Service is tried first. When there is no WMI access, or the WMI pass throws, the
    ''' outer Catch reads the services through the service control manager instead.
    ''' </summary>
    Private Sub MachineInfoServices(ByVal Scan As ScanDetails)
        Dim sDisplayName As String = ""
        Dim qsc As QUERY_SERVICE_CONFIG
        Dim xServices() As RemoteServiceController
        Dim sStartType As String = ""
        Dim sAccount As String = ""

        Dim NewService As StringBuilder = New StringBuilder
        Dim ServiceList As StringBuilder = New StringBuilder

        Try
            ServiceList.Length = 0
            Dim sName As String = ""
            'scan existing service entries and remove them as we do the rescan
            AssetCommand("Delete from NewServices where Computer = '" & DoubleQuoteIt(Scan.Computer) & "'", Scan)
            ' Without WMI access, the exception below is thrown on purpose so that the Catch runs
            ' the service-control-manager path.
            If Scan.WMIAccess = True Then
                Dim WMIServices As New Management.ManagementClass("\\" & Scan.IPAddress & "\root\cimv2" & ":" & "Win32_Service")
                Dim objItem As Management.ManagementObject = Nothing

                Try
                    ' Each caption is added to the '^' list before the duplicate check, so the
                    ' list can repeat a name that NewServices stores once.
                    For Each objItem In WMIServices.GetInstances
                        ServiceList.Append(DoubleQuoteIt(objItem("Caption")) & "^")
                        ' A service whose caption is already stored for this computer is not
                        ' inserted twice.
                        If GetSQLField(Scan.Computer, "Select count (Computer) from NewServices where Computer='" & DoubleQuoteIt(Scan.Computer) & "' AND Service='" & DoubleQuoteIt(objItem("Caption")) & "'") = 0 Then
                            AssetCommand("Insert into NewServices (Computer,Service,StartType,Account) Values ('" & DoubleQuoteIt(Scan.Computer) & "','" & DoubleQuoteIt(objItem("Caption")) & "','" & DoubleQuoteIt(objItem("StartMode")) & "','" & DoubleQuoteIt(objItem("StartName")) & "')", Scan)
                        End If
                    Next
                    ' Delete-then-insert keeps one Services row per computer.
                    AssetCommand("delete from Services where servcomputer='" & DoubleQuoteIt(Scan.Computer) & "'", Scan)
                    AssetCommand("Insert into Services (ServComputer,Services) Values ('" & DoubleQuoteIt(Scan.Computer) & "','" & ServiceList.ToString & "')", Scan)
                    ' Exit Sub inside Try still runs both Finally blocks.
                    Exit Sub
                Catch
                    ReportScanError(Scan.Computer, Scan.IPAddress, "Error Retrieving WMI Service Details", Err.LastDllError, "", Scan)
                    ' Rethrowing after logging hands control to the outer Catch, so a failed WMI
                    ' pass still ends in the fallback.
                    Throw
                Finally
                    If Not objItem Is Nothing Then objItem.Dispose()
                    If Not WMIServices Is Nothing Then WMIServices.Dispose()
                End Try
            Else
                ' This exception is thrown deliberately to reach the fallback below.
                Throw New Exception("No WMI access")
            End If

        Catch ex As Exception
            '
            '       WMI failed - read the services using the service control manager
            '
            ServiceList.Length = 0
            ' Fallback: the service list is read by computer name rather than by address.
            xServices = RemoteServiceController.GetServices(Scan.Computer)
            For iService As Integer = 0 To UBound(xServices)
                sDisplayName = ""
                sStartType = ""
                sAccount = ""
                sDisplayName = xServices(iService).DisplayName
                ' The start type and account come from the native configuration query, one call
                ' per service.
                qsc = GetServiceConfig(Scan.Computer, xServices(iService).ServiceName, Scan.IPAddress, Scan)
                ' Start type 0, which is also what a failed GetServiceConfig leaves, skips the
                ' service. Types 2, 3 and 4 map to Automatic, Manual and Disabled, and anything
                ' else to Unknown.
                If qsc.dwStartType <> 0 Then
                    Select Case qsc.dwStartType
                        Case 2
                            sStartType = "Automatic"
                        Case 3
                            sStartType = "Manual"
                        Case 4
                            sStartType = "Disabled"
                        Case Else
                            sStartType = "Unknown"
                    End Select
                    If Not qsc.pServiceStartName Is Nothing Then sAccount = qsc.pServiceStartName
                    ' Inserts are collected into one batch separated by semicolons and sent in a
                    ' single AssetCommand below.
                    NewService.Append("Insert into NewServices (Computer,Service,StartType,Account) Values ('" & DoubleQuoteIt(Scan.Computer) & "','" & DoubleQuoteIt(sDisplayName) & "','" & sStartType & "','" & DoubleQuoteIt(sAccount) & "');")
                    ServiceList.Append(DoubleQuoteIt(sDisplayName) & "^")
                End If
            Next
            ' The whole batch goes in one call; if it fails, none of these NewServices rows are
            ' written by this path.
            AssetCommand(NewService.ToString, Scan)
            AssetCommand("delete from Services where servcomputer='" & DoubleQuoteIt(Scan.Computer) & "'", Scan)
            AssetCommand("Insert into Services (ServComputer,Services) Values ('" & DoubleQuoteIt(Scan.Computer) & "','" & ServiceList.ToString & "')", Scan)

        Finally
            xServices = Nothing
            NewService.Length = 0
            NewService = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Starts ScanComputer on a background thread and returns at once. xScanParameters carries the
    ''' arguments because a thread start method takes none. A background thread does not keep the
    ''' process alive once the foreground threads end.
    ''' </summary>
    Public Sub ScanComputerNewThread(ByVal Computer As String, ByVal UserOnly As Boolean)
        On Error Resume Next
        Dim TestThread As xScanParameters = New xScanParameters
        TestThread.Computer = Computer
        TestThread.UserOnly = UserOnly

        ' The delegate binds ScanComputer so that StartCounting can call it with the stored
        ' arguments.
        TestThread.startDelegate = New StartScanDelegate(AddressOf ScanComputer)
        Dim myThread As Thread = New Thread(AddressOf TestThread.StartCounting)

        ' Marked as a background thread so that pending scans do not block process exit.
        myThread.IsBackground = True
        myThread.Start()

        TestThread = Nothing
        myThread = Nothing
    End Sub
    ''' <summary>
    ''' Full scan of one computer name: licence check, address resolution, ping, registry and WMI
    ''' probes, canonical naming, then NormalScan, SNMP or HTTP depending on access and settings. On
    ''' Error Resume Next means a failing step is passed over rather than ending the scan.
    ''' </summary>
    Public Sub ScanComputer(ByVal Computer As String, ByVal UserOnly As Boolean)
        On Error Resume Next

        If DebugMI = True Then DebugOut(Computer, "Starting Scan")
        Dim bHTTP As Boolean
        Dim bSNMP As Boolean

        Dim Scan As New ScanDetails

        ' Names are upper-cased so that database lookups and comparisons use one case.
        Scan.Computer = UCase(Computer)
        Scan.UserOnly = UserOnly
        Scan.UserName = ""
        Scan.OperatingSystem = ""
        Dim PingSender As New Net.NetworkInformation.Ping()
        '
        bHTTP = GetString("", RegistryHive.CurrentUser, "software\Compulsion\AssetDB", "HTTPHosts", True, "", Scan)
        If DebugMI = True Then DebugOut(Computer, "Check HTTP = " & CStr(bHTTP))
        ' The HTTP and SNMP fallbacks are switched on by per-user settings that are stored as text
        ' and converted to Boolean.
        bSNMP = GetString("", RegistryHive.CurrentUser, "software\Compulsion\AssetDB", "SNMPHosts", True, "", Scan)
        If DebugMI = True Then DebugOut(Computer, "Check snmp = " & CStr(bSNMP))

        ' The licence check is made through the external scanner object for this computer name.
        Dim Scanner As New AssetDBDLL.AssetDBDLL

        ' The licence check runs once to log its result and again below to decide whether to scan.
        If Scanner.BelowComputerCount(Scan.Computer) = True Then
            EventLog.WriteEntry("AssetDB - MachineInfo", "Computer count is within licence limit. Computer : " & Scan.Computer)
        Else
            EventLog.WriteEntry("AssetDB - MachineInfo", "Computer count is NOT within licence limit. Computer : " & Scan.Computer)
        End If


        If Scanner.BelowComputerCount(Scan.Computer) = True Then
            '
            If DebugMI = True Then DebugOut(Computer, "Below Computer Count = True")
            AddProgress(Scan, 1, False, 1)
            ' Resolution tries DNS and the short name; an address passed in as the name is used
            ' directly.
            Scan.IPAddress = GetIPAddress(Scan.Computer)
            '
            If Scan.IPAddress <> "0.0.0.0" Then
                If DebugMI = True Then DebugOut(Computer, "IP Address for " & Scan.Computer & " = " & Scan.IPAddress)

                ' An empty address means the name did not resolve, and the device is only marked
                ' complete.
                If Scan.IPAddress.Length > 0 Then
                    AddProgress(Scan, 2, False, 1)
                    '
                    PingResponse = PingSender.Send(Scan.IPAddress, 3000)
                    If DebugMI = True Then DebugOut(Computer, "Ping response status for " & Scan.IPAddress & " = " & PingResponse.Status.ToString)

                    ' A ping with a 3-second timeout must succeed before any remote probe; a
                    ' silent device only gets the completion flags set.
                    If PingResponse.Status = Net.NetworkInformation.IPStatus.Success Then
                        AddProgress(Scan, 2, False, 1)
                        ' Registry access is probed first, then WMI; the two results choose
                        ' between NormalScan, SNMP and HTTP below.
                        Scan.RegistryAccess = CheckRegistryAccess(Scan.Computer, Scan.IPAddress, Scan)
                        If DebugMI = True Then DebugOut(Computer, "Registry Access for " & Scan.IPAddress & " = " & CStr(Scan.RegistryAccess))

                        AddProgress(Scan, 1, False, 1)
                        Scan.WMIAccess = CheckWMIAccess(Scan.Computer, Scan.IPAddress, Scan)
                        If DebugMI = True Then DebugOut(Computer, "WMI Access for " & Scan.Computer & " = " & CStr(Scan.WMIAccess))
                        '
                        AddProgress(Scan, 2, False, 1)
                        ' With registry access, the name is replaced by the active computer name
                        ' that the target reports, upper-cased. If that is empty, WMI is tried,
                        ' and if the name is still empty the scan is logged and abandoned.
                        If Scan.RegistryAccess = True Then
                            '
                            '       Get the computer name
                            '
                            Scan.Computer = UCase(GetString _
                                                         (Scan.Computer, RegistryHive.LocalMachine _
                                                              , "System\CurrentControlSet\Control\ComputerName\ActiveComputerName", _
                                                                    "ComputerName", True, Scan.IPAddress, Scan))
                            If DebugMI = True Then DebugOut(Computer, "Computer Name =  " & Scan.Computer)

                            AddProgress(Scan, 1, False, 1)

                            If Scan.Computer = "" Then
                                If Scan.WMIAccess = True Then

                                    ' Passes the now-empty name; only the address is used by the
                                    ' WMI query.
                                    Scan.Computer = UCase(GetWMIComputerName(Scan.Computer, Scan.IPAddress, Scan.WMIAccess))
                                End If

                                If Scan.Computer = "" Then
                                    ReportScanError("Unknown", Scan.IPAddress, "Computer name not found using either Registry or WMI", "", "", Scan)
                                    ' The completion flags are set before leaving, so that
                                    ' whatever tracks progress sees the scan end.
                                    MainComplete = True
                                    SoftwareComplete = True
                                    AddProgress(Scan, 0, True, 1)
                                    Exit Sub
                                End If


                            End If
                        End If
                        '
                        If DebugMI = True Then DebugOut(Scan.Computer, "Checking DNS name of computer")

                        Dim xHostName As String = ""
                        ' A forward DNS lookup gives the canonical host name; a failed lookup is
                        ' passed over and leaves xHostName empty.
                        xHostName = UCase(Net.Dns.GetHostEntry(Scan.Computer).HostName)

                        ' No DNS name: the domain is read from the target and appended to the
                        ' short name instead.
                        If xHostName = "" Then
                            'DNS lookup can happen after first scan (which gets the domain name), otherwise the computer name will never be updated with the DNS name, because the below code wont know the domain name, nor will the DNS look up work, as there is no DNS name to connect to !!!
                            'There is maybe a case for doing this at the beginning of the scan - the other benefit is that "accidentally" bare netbios name entries will be updated to the DNS name
                            If DebugMI = True Then DebugOut(Scan.Computer, "No DNS name found - looking up domain name from registry")
                            ' Registry fallback: the TCP/IP Domain value is appended to the short
                            ' name; for example, 'PC1' and 'example' give 'PC1.EXAMPLE'.
                            xHostName = GetString(Scan.Computer, RegistryHive.LocalMachine, "SYSTEM\CurrentControlSet\Services\Tcpip\Parameters", "Domain", True, Scan.IPAddress, Scan)
                            If xHostName.Length > 0 Then xHostName = UCase(Scan.Computer) & "." & UCase(xHostName)
                            '
                            If InStr(xHostName, ".") = 0 Then
                                'if we still have nothing - then try with WMI :)
                                xHostName = UCase(GetWMIDomainName(Scan.Computer, Scan))
                                '
                                If xHostName.Length > 0 Then xHostName = UCase(Scan.Computer) & "." & UCase(xHostName)
                            End If
                        End If
                        '
                        '       Change the Asset names to fully qualified names if they arent already
                        '
                        If xHostName.Length > 0 And xHostName.Length < 100 Then
                            ' Only a host name under 100 characters renames stored rows.
                            If DebugMI = True Then DebugOut(Scan.Computer, "Updating any 'bare' database entries to the DNS name")

                            Dim xCname As String
                            ' xCname is the stored Computer of the Asset row whose short name
                            ' matches the new host name; its related rows are renamed to the full
                            ' DNS name below.
                            xCname = GetSQLField(Scan.Computer, "Select Computer from Asset Where PreDomainName = '" & DoubleQuoteIt(PreDomainName(xHostName)) & "'")
                            'Case where this could fail if previous domain name is the same as the new domain name


                            AssetCommand("Update Asset Set Computer='" & DoubleQuoteIt(xHostName) & "' where predomainname='" & DoubleQuoteIt(PreDomainName(Scan.Computer)) & "'", Scan)
                            '
                            '             ===============================================================================================

                            Dim xReader As SqlDataReader = GetSQLDataReader("Select * from DriveHistory where DriveComputer ='" & DoubleQuoteIt(xCname) & "'")

                            Dim tester As String
                            Dim DH() As String

                            ' Renames each drive row of the old name. DiskComputer has the form
                            ' 'NAME~LETTER', and DH(1) is the drive letter, so 'PC1~C' becomes
                            ' 'PC1.EXAMPLE~C'.
                            If SafeDataReader(xReader) Then
                                While xReader.Read

                                    tester = SafeDataItem(xReader, "DiskComputer")

                                    DH = Split(tester, "~")
                                    tester = DH(1)
                                    ' Rows are rewritten only when the new name differs from the
                                    ' stored one.
                                    If xHostName <> DoubleQuoteIt(xCname) Then
                                        AssetCommand("Update DriveHistory set DiskComputer ='" & DoubleQuoteIt(xHostName & "~" & tester) & "' WHERE DiskComputer ='" & DoubleQuoteIt(xCname) & "~" & DoubleQuoteIt(tester) & "'", Scan)
                                    End If
                                End While
                                If Not xReader Is Nothing Then xReader.Close()
                            End If
                            '             ===============================================================================================
                            If xHostName <> xCname Then
                                ' The remaining tables are renamed only when the stored name
                                ' differs from the host name.
                                AssetCommand("Update DriveHistory set DriveComputer ='" & DoubleQuoteIt(xHostName) & "' where drivecomputer='" & DoubleQuoteIt(xCname) & "'", Scan)
                                ' ===============================================================================================================
                                AssetCommand("Update NetworkAdapters Set Computer ='" & DoubleQuoteIt(xHostName) & "' WHERE Computer ='" & DoubleQuoteIt(xCname) & "'", Scan)

                                ' ===============================================================================================================
                                AssetCommand("Update NewServices Set Computer ='" & DoubleQuoteIt(xHostName) & "' WHERE Computer ='" & DoubleQuoteIt(xCname) & "'", Scan)
                                AssetCommand("Update Services Set ServComputer ='" & DoubleQuoteIt(xHostName) & "' WHERE ServComputer='" & DoubleQuoteIt(xCname) & "'", Scan)
                                AssetCommand("Update Software set SoftComputer='" & DoubleQuoteIt(xHostName) & "' WHERE SoftComputer='" & DoubleQuoteIt(xCname) & "'", Scan)
                                AssetCommand("Update xSoftware set SoftComputer='" & DoubleQuoteIt(xHostName) & "' WHERE SoftComputer='" & DoubleQuoteIt(xCname) & "'", Scan)

                            End If
                            ' From here on the scan writes under the fully qualified name.
                            Scan.Computer = xHostName
                        End If

                        '
                        '               Normal Scan (WMI / Registry Access) and updating the database
                        '
                        '
                        If Scan.RegistryAccess = True Or Scan.WMIAccess = True Then
                            ' Either kind of access is enough for NormalScan, which then chooses
                            ' between WMI and NTMethod itself.
                            NormalScan(Scan, ComputerNumber)
                            '
                            '       No WMI or Registry access - try just using SNMP
                            '
                        ElseIf bSNMP = True Then
                            ' No remote access: SNMP is tried first when enabled, and the HTTP
                            ' title only when SNMP found no operating system.
                            AddProgress(Scan, 50, False, 1)
                            Scan = CheckForSNMP(Scan)
                            '
                            If Scan.OperatingSystem = "" Then

                                ' A non-empty page title becomes the model, and the device is
                                ' recorded as a web device.
                                If bHTTP = True Then
                                    Scan.Model = GetHTTPDescription(Scan.IPAddress)
                                    If Scan.Model.Length > 0 Then
                                        UpdateHTTPDetails(Scan)
                                        MainComplete = True
                                        SoftwareComplete = True
                                        AddProgress(Scan, 5, True, 1)
                                    End If
                                End If
                            End If
                            ' The completion flags are set whatever SNMP or HTTP found.
                            MainComplete = True
                            SoftwareComplete = True
                            AddProgress(Scan, 5, True, 1)

                        Else
                            ' HTTP-only fallback when SNMP is disabled; a page with no title
                            ' leaves the device unrecorded.
                            If bHTTP = True Then
                                AddProgress(Scan, 50, False, 1)
                                Scan.Model = GetHTTPDescription(Scan.IPAddress)
                                If Scan.Model.Length > 0 Then
                                    UpdateHTTPDetails(Scan)
                                    MainComplete = True
                                    SoftwareComplete = True
                                    AddProgress(Scan, 10, True, 1)
                                End If
                            Else
                                MainComplete = True
                                SoftwareComplete = True
                                AddProgress(Scan, 5, True, 1)
                            End If
                        End If
                    Else
                        '
                        '               Device wont Ping
                        '
                        MainComplete = True
                        SoftwareComplete = True
                        AddProgress(Scan, 5, True, 1)
                    End If
                Else
                    '
                    '           IP Address is NULL String
                    '
                    MainComplete = True
                    SoftwareComplete = True
                    AddProgress(Scan, 5, True, 1)
                End If
                '
            Else
                '
                '       Error resolving computer to an IP address
                '
                MainComplete = True
                SoftwareComplete = True
                AddProgress(Scan, 5, True, 1)

            End If
            '
        Else
            '
            '       Licence not available
            '
            If DebugMI = True Then DebugOut(Computer, "Below Computer Count = False")
            MainComplete = True
            SoftwareComplete = True
            AddProgress(Scan, 5, True, 1)
        End If

        '
        '
        MainComplete = True
    End Sub
    ''' <summary>
    ''' Returns the first dot-separated label, or the whole name when it has no dot, cut to 49
    ''' characters when longer than 50; for example, 'PC1.EXAMPLE' gives 'PC1'. This short form is
    ''' the PreDomainName column used to match bare and qualified names.
    ''' </summary>
    Private Function PreDomainName(ByVal Name As String) As String
        On Error Resume Next
        If InStr(Name, ".") > 0 Then
            Dim xData() As String
            xData = Split(Name, ".")
            ' A label of 60 characters is cut to its first 49 characters; one of exactly 50
            ' characters is kept whole.
            If xData(0).Length > 50 Then xData(0) = xData(0).Substring(0, 49)
            PreDomainName = xData(0)
            Exit Function
        Else
            ' The same limit applies to a name without dots.
            If Name.Length > 50 Then Name = Name.Substring(0, 49)
            PreDomainName = Name
        End If
    End Function

    ''' <summary>
    ''' Adds the computer to Asset if needed, then either asks a service installed on the target to
    ''' run the scan itself or collects the data from here. Collection writes the logged-on user,
    ''' and stops there when UserOnly is set. Otherwise it starts the software scan on its own
    ''' thread, gathers hardware and OS data by WMI or NTMethod, and finishes with the service list.
    ''' </summary>
    Private Sub NormalScan(ByVal Scan As ScanDetails, ByVal ScanNumber As Short)
        '


        If DebugMI = True Then DebugOut(Scan.Computer, "Starting Normal Scan")
        Dim mySql As StringBuilder = New StringBuilder
        '
        '
        '       Add the current device to the SQL database if its not already in there
        '
        'Only add if the computer name is not actually an IP address
        'this would only happen in a situation where Windows networking changes the active computer name (so in theory a computer could sit there with an IPv6 address had the "official" computer name in the database, but be using IPv6 as the primary mode of networking)


        If AlreadyIsIPAddress(Scan.Computer) = False Then
            ' A new Asset row is created only when no row shares the short name; dotted names also
            ' get SoftwareInstallExemption '0'. Names that are IP addresses get no row here.
            If InStr(Scan.Computer, ".", CompareMethod.Binary) > 0 Then

                If GetSQLField(Scan.Computer, "SELECT COUNT(PreDomainName) AS Expr1 FROM Asset WHERE (PreDomainName = N'" & DoubleQuoteIt(PreDomainName(Scan.Computer)) & "')") = "1" Then
                Else

                    AssetCommand("Insert into Asset (Computer, [IP Address], [Updated],[SoftwareInstallExemption]) VALUES ('" & DoubleQuoteIt(Scan.Computer) & "','" & DoubleQuoteIt(Scan.IPAddress) & "','" & Format(Now(), "yyyy-MM-dd HH:mm:ss") & "','0')", Scan)
                    AssetCommand("Update Asset Set PreDomainName ='" & DoubleQuoteIt(PreDomainName(Scan.Computer)) & "' Where Computer ='" & DoubleQuoteIt(Scan.Computer) & "'", Scan)
                End If
            Else
                If GetSQLField(Scan.Computer, "SELECT COUNT(PreDomainName) AS Expr1 FROM Asset WHERE (PreDomainName = N'" & DoubleQuoteIt(PreDomainName(Scan.Computer)) & "')") = "1" Then
                Else
                    AssetCommand("Insert into Asset (Computer, [IP Address], [Updated]) VALUES ('" & DoubleQuoteIt(Scan.Computer) & "','" & DoubleQuoteIt(Scan.IPAddress) & "','" & Format(Now(), "yyyy-MM-dd HH:mm:ss") & "')", Scan)
                    AssetCommand("Update Asset Set PreDomainName ='" & DoubleQuoteIt(PreDomainName(Scan.Computer)) & "' Where Computer ='" & DoubleQuoteIt(Scan.Computer) & "'", Scan)
                End If
            End If
        End If
        Dim s As RemoteServiceController = Nothing
        Dim bRemote As Boolean = False

        Try
            ' Remote scanning stays off unless the Parameters value converts to True; a failed
            ' read or conversion leaves it off.
            bRemote = CBool(GetSQLField(Scan.Computer, "Select [Value] from Parameters where xsetting ='EnableRemoteScanning'"))
        Catch Ex As Exception
        End Try

        ' The connection string is copied from the local service parameters into the target's
        ' registry; SaveString writes nothing when the value is empty.
        Dim ConnectStr As String = GetString("", RegistryHive.LocalMachine, "system\currentcontrolset\Services\AssetDB Service\Parameters", "ConnectString", True, "", Scan)
        Debug.Print(ConnectStr)
        SaveString(Scan.Computer, RegistryHive.LocalMachine, "SYSTEM\CurrentControlSet\Services\AssetDB Service\Parameters", "ConnectString", ConnectStr, Scan)

        If bRemote = True Then
            If DebugMI = True Then DebugOut(Scan.Computer, "Remote Scanning Enabled")
            ' The remote path is taken only when scanning another machine; CheckHostName is True
            ' when the name belongs to this machine.
            If CheckHostName(Scan.Computer) = False Then
                Dim ServiceName As String = "AssetDB Service"
                ' ConnectString is written to the target before the service controller is opened,
                ' so the service can read it when started.
                SaveString(Scan.Computer, RegistryHive.LocalMachine, "SYSTEM\CurrentControlSet\Services\AssetDB Service\Parameters", "ConnectString", ConnectString, Scan)

                Try
                    ' A failure here goes to the Catch, which may deploy the service; the scan
                    ' then continues from this machine.
                    s = New RemoteServiceController(ServiceName, Scan.Computer)
                    Debug.Print(s.ServiceHandle.IsInvalid)
                    If DebugMI = True Then DebugOut(Scan.Computer, "Remote scanning service is installed")
                    'if the service is already installed then we start it (if its stopped)
                    Try
                        ' When the local service executable is newer than the copy on the target's
                        ' admin$ share, the service is stopped, the file is copied and the service
                        ' is restarted, with 5-second pauses between the steps.
                        If FileIsNewer((Application.StartupPath & "\AssetDB.Service.exe"), "\\" & Scan.Computer & "\admin$\AssetDB.Service.exe") = True Then
                            If s.Status <> ServiceProcess.ServiceControllerStatus.Stopped Then
                                s.Stop()
                                System.Threading.Thread.Sleep(5000)
                            End If
                            If DebugMI = True Then DebugOut(Scan.Computer, "Updating AssetDB.Service.exe")
                            ' The pause after copying gives the file time to settle before the
                            ' service status is checked again.
                            FileCopy((Application.StartupPath & "\AssetDB.Service.exe"), "\\" & Scan.Computer & "\admin$\AssetDB.Service.exe")
                            System.Threading.Thread.Sleep(5000)
                            If s.Status <> ServiceProcess.ServiceControllerStatus.Running Then
                                s.Start()
                                System.Threading.Thread.Sleep(5000)
                            End If
                        End If
                    Catch ex As Exception
                    End Try
                    Try
                        ' The installer executable is copied only when newer; nothing is restarted
                        ' for it.
                        If FileIsNewer((Application.StartupPath & "\AssetDB.Remote.Installer.exe"), "\\" & Scan.Computer & "\admin$\AssetDB.Remote.Installer.exe") = True Then
                            If DebugMI = True Then DebugOut(Scan.Computer, "Updating AssetDB.Remote.Installer.exe")
                            FileCopy((Application.StartupPath & "\AssetDB.Remote.Installer.exe"), "\\" & Scan.Computer & "\admin$\AssetDB.Remote.Installer.exe")

                        End If
                    Catch ex As Exception
                    End Try

                    Try

                        ' Before a newer copy of this program is copied, running instances on the
                        ' target are stopped so the file can be replaced.
                        If FileIsNewer((Application.StartupPath & "\machineinfo.exe"), "\\" & Scan.Computer & "\admin$\MachineInfo.exe") = True Then
                            If DebugMI = True Then DebugOut(Scan.Computer, "Stopping any instances of MachineInfo.exe")
                            ForceMIStop(Scan.Computer)
                            System.Threading.Thread.Sleep(500)
                            If DebugMI = True Then DebugOut(Scan.Computer, "Updating machineinfo.exe")
                            FileCopy((Application.StartupPath & "\machineinfo.exe"), "\\" & Scan.Computer & "\admin$\MachineInfo.exe")
                        End If

                    Catch ex As Exception
                        'shouldnt happen - but just in case we have a problem with updating the service remotely - report the error and carry on
                        If Left(ex.Message, 50) = "Service AssetDB Service was not found on computer " Then
                        Else

                            ReportScanError(Scan.Computer, "n/a", "Error updating MachineInfo.exe", ex.Message, "", Scan)
                        End If
                        ' Any failure in this update skips the remote request, and the scan
                        ' continues from this machine. Errors whose message begins with the
                        ' service-not-found text are not logged.
                        GoTo RemoteServiceDone
                    End Try

                    ' The service must be running to act on the ScanNow request set below.
                    If s.Status <> ServiceProcess.ServiceControllerStatus.Running Then
                        If DebugMI = True Then DebugOut(Scan.Computer, "Remote Scan Service is not running - Starting")
                        s.Start()
                    End If
                    SQLConnectString = ConnectString
                    ' Setting ScanNow to '1' in the target's service parameters requests the
                    ' remote scan; this scan then ends with both flags set.
                    SaveString(Scan.Computer, RegistryHive.LocalMachine, "SYSTEM\CurrentControlSet\Services\AssetDB Service\Parameters", "ScanNow", "1", Scan)
                    '
                    If DebugMI = True Then DebugOut(Scan.Computer, "Requested remote scan")
                    SoftwareComplete = True
                    MainComplete = True
                    AddProgress(Scan, 1, True, -1)
                    ' The local collection below is skipped because the target scans itself.
                    Exit Sub
                    '
                Catch ex As Exception
                    '
                    'nothing - if service not installed then we do a normal scan
                    If DebugMI = True Then DebugOut(Scan.Computer, ex.Message & " : " & ex.InnerException.Message)
                    ' Reaching here means the service controller could not be used, so the normal
                    ' scan follows.
                    Debug.Print(ex.Message)
                    '

                    If GetSQLField(Scan.Computer, "Select Value from Parameters where xSetting = 'AutoInstallRemoteScanningService'") = True Then
                        ' If AutoInstallRemoteScanningService is set, the service is deployed;
                        ' this scan still continues locally.
                        DeployRemoteScanService(Scan.Computer, Scan.IPAddress)
                    End If

                Finally

                End Try
' Reached from the failed update above and after the Catch; the controller is disposed before the
' normal scan continues.
RemoteServiceDone:
                If Not s Is Nothing Then s.Dispose()
            Else

                ' Running on the target itself: refreshes the service executable from the server
                ' copy if needed, then records in Asset the versions of this program and of the
                ' helper executables.
                CheckForFileUpdates("AssetDB.Service.exe", Scan.Computer)

                If DebugMI = True Then DebugOut(Scan.Computer, "Checking for updates to AssetDB.Service.exe")
                ' ProductVersion is this running program's version, recorded against the scanned
                ' computer.
                AssetCommand("Update Asset Set MachineInfoVersion ='" & Application.ProductVersion & "' Where Computer ='" & DoubleQuoteIt(Scan.Computer) & "'", Scan)


                Try

                    ' Each version read is wrapped separately, so a missing file only skips its
                    ' own column.
                    AssetCommand("Update Asset Set RemoteInstallerVersion ='" & FileVersionInfo.GetVersionInfo(Environ("SystemRoot") & "\AssetDB.Remote.Installer.exe").FileVersion.ToString & "' Where Computer ='" & DoubleQuoteIt(Scan.Computer) & "'", Scan)
                Catch ex As Exception
                End Try


                Try

                    AssetCommand("Update Asset Set AssetDBServiceVersion ='" & FileVersionInfo.GetVersionInfo(Environ("SystemRoot") & "\AssetDB.Service.exe").FileVersion.ToString & "' Where Computer ='" & DoubleQuoteIt(Scan.Computer) & "'", Scan)
                Catch ex As Exception
                End Try


                Try


                    AssetCommand("Update Asset Set RemoteInstallerServiceVersion ='" & FileVersionInfo.GetVersionInfo(Environ("SystemRoot") & "\Remote.Installer.Service.exe").FileVersion.ToString & "' Where Computer ='" & DoubleQuoteIt(Scan.Computer) & "'", Scan)
                Catch ex As Exception
                    If DebugMI = True Then DebugOut(Scan.Computer, "Checking for updates to AssetDB.Service.exe")
                End Try

                Try

                    ' More than one process with this program's name is read as another instance
                    ' running; only SoftwareComplete is set and the scan ends.
                    Dim xProcess As Process() = Process.GetProcessesByName("machineinfo")
                    If xProcess.Length > 1 Then
                        If DebugMI = True Then DebugOut(Scan.Computer, "MachineInfo.exe is already running")
                        SoftwareComplete = True
                        Exit Sub
                    End If
                Catch ex As Exception
                    If DebugMI = True Then DebugOut(Scan.Computer, "Error in PList Section : " & ex.Message)
                End Try
                '
            End If
        End If

        If DebugMI = True Then DebugOut(Scan.Computer, "Getting Username")
        ' The user is found before the UserOnly check, so both kinds of scan record it.
        Scan.UserName = GetUserName(Scan)
        '
        '
        AddProgress(Scan, 2, False, 1)

        ' UserOnly scans write just LoggedOn and Updated, then stop here.
        If Scan.UserOnly = True AndAlso Scan.Computer.Length > 0 Then
            mySql.Append("Update Asset Set LoggedOn = '" & DoubleQuoteIt(Scan.UserName) & "',")
            mySql.Append("Updated = '" & Format(Now(), "yyyy-MM-dd HH:mm:ss") & "'")
            mySql.Append(" Where Computer ='" & DoubleQuoteIt(Scan.Computer) & "'")
            '
            AssetCommand(mySql.ToString, Scan)
            mySql.Length = 0
            mySql = Nothing
            Exit Sub
        End If


        mySql.Length = 0
        mySql = Nothing

        If Scan.WMIAccess = True Then
            If DebugMI = True Then DebugOut(Scan.Computer, "WMIAccess = TRUE")

            ' The software scan runs on its own thread while the hardware steps below continue.
            ScanSoftwareNewThread(Scan, ScanNumber)

            ' Each step that returns ScanDetails is assigned back, because the structure is passed
            ' by value.
            Scan = MachineInfoNetAdapters(Scan)
            AddProgress(Scan, 3, False, 1)

            Scan = GetWMIComputerSystemDetails(Scan)
            '
            AddProgress(Scan, 3, False, 1)
            Scan = GetWMIBIOSDetails(Scan)
            GetIEVersion(Scan)
            Scan = GetSMBIOSAssetTag(Scan)

            AddProgress(Scan, 3, False, 1)
            '
            Scan = GetWMIOperatingSystemDetails(Scan)
            '
            AddProgress(Scan, 3, False, 1)
            ' The printer scan is skipped only when DisablePrinterScan reads exactly 'True'.
            Dim xPrintConfig As String = GetString("", RegistryHive.LocalMachine, "software\Compulsion\AssetDB", "DisablePrinterScan", True, "", Scan)
            If xPrintConfig = "True" Then
            Else
                Scan.Printers = ScanWMIPrinters(Scan.IPAddress)
            End If

            AddProgress(Scan, 3, False, 1)
            Scan.SoundCard = GetSoundCard(Scan.IPAddress)
            AddProgress(Scan, 3, False, 1)

            Scan.VideoCard = GetVideoCard(Scan.IPAddress)
            AddProgress(Scan, 3, False, 1)
            '
            Scan.Monitor = GetMonitor(Scan.IPAddress)
            AddProgress(Scan, 3, False, 1)
            '
            Scan = GetProcessors(Scan)
            AddProgress(Scan, 3, False, 1)
            '
            '
            '   Disk Method 1
            '
            UpdateWMIDriveInfo(Scan)
            AddProgress(Scan, 3, False, 1)

            ' UpdateDB writes the fields collected above; the steps before it have already written
            ' their own tables.
            UpdateDB(Scan)
            AddProgress(Scan, 2, False, 1)

            ' The configured file and directory checks run only on the WMI path.
            CheckForAdditionalFiles(Scan.Computer)
            CheckForAdditionalDirectories(Scan.Computer)


            AddProgress(Scan, 1, False, 1)

        Else
            If DebugMI = True Then DebugOut(Scan.Computer, "WMIAccess = FALSE")
            ' Without WMI the software scan still starts first, and then NTMethod fills in the
            ' details.
            ScanSoftwareNewThread(Scan, ScanNumber)
            '
            Scan = NTMethod(Scan)
            UpdateDB(Scan)

        End If
        '
        MachineInfoServices(Scan)
        ' Services are collected for both paths before this last progress step.
        AddProgress(Scan, 5, False, 1)
        '
    End Sub
    ''' <summary>
    ''' Compares the version of a local file with the FileVersion stored for it in ClientFiles. When
    ''' they differ, or the file is missing, the service is stopped, the server copy is saved over
    ''' the local file by SaveSQLFile, and the service is started again. Each outcome is written to
    ''' the application event log.
    ''' </summary>
    Private Sub CheckForFileUpdates(ByVal Filename As String, ByVal Computer As String)
        Try

            Dim filetocheck As String = Application.StartupPath & "\" & Filename
            If File.Exists(filetocheck) Then
                Dim sversion As String
                ' The local version comes from the file's version resource.
                sversion = FileVersionInfo.GetVersionInfo(filetocheck).FileVersion.ToString
                Dim cversion As String
                ' The version stored in the database is what the log messages call the remote
                ' version.
                cversion = GetSQLField(Computer, "select fileversion from ClientFiles where FileName = '" & Filename & "'")
                EventLog.WriteEntry("AssetDB - MachineInfo", "Checking " & filetocheck & " file version." & vbCrLf & "Local Version=" & sversion & vbCrLf & "Remote Version=" & cversion)
                ' Any difference, newer or older, replaces the local file with the database copy.
                If cversion = sversion Then
                    EventLog.WriteEntry("AssetDB - MachineInfo", filetocheck & " is up to date : v" & sversion)
                    Exit Sub
                Else
                    EventLog.WriteEntry("AssetDB - MachineInfo", filetocheck & " is different to the server version." & vbCrLf & "Local Version=" & sversion & vbCrLf & "Remote Version=" & cversion)
                    Try
                        ' Each step is wrapped on its own, so a failed stop still lets the copy
                        ' and the restart run.
                        StopService(Computer, "AssetDB Service", False)
                    Catch ex As Exception
                    End Try
                    ' An 8-second wait gives the service time to stop before the file is
                    ' overwritten.
                    Thread.Sleep(8000)
                    Try
                        SaveSQLFile(filetocheck, Filename)
                    Catch ex As Exception
                    End Try
                    Try
                        StartService(Computer, "AssetDB Service", Nothing)
                    Catch ex As Exception
                    End Try
                    EventLog.WriteEntry("AssetDB - MachineInfo", filetocheck & " downloaded from server.")

                End If
            Else
                ' A missing file is fetched with the same stop, save and start order, but without
                ' per-step guards.
                EventLog.WriteEntry("AssetDB - MachineInfo", filetocheck & " does not exist, downloading from server")

                StopService("", "AssetDB Service", False)
                SaveSQLFile(filetocheck, Filename)
                StartService("", "AssetDB Service", Nothing)
                EventLog.WriteEntry("AssetDB - MachineInfo", filetocheck & " downloaded from server.")
            End If
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' True when the short form of the name equals this machine's COMPUTERNAME, compared
    ''' case-insensitively; for example, 'pc1.example' matches COMPUTERNAME 'PC1'.
    ''' </summary>
    Public Function CheckHostName(ByVal ComputerName As String) As Boolean
        'checks to see if the ComputerName is same as System Hostname
        'if yes then implies we are running on that computer
        On Error Resume Next
        ' Only the part before the first dot is compared, so bare and qualified names match alike.
        If UCase(PreDomainName(ComputerName)) = UCase(Environ("COMPUTERNAME")) Then
            If DebugMI = True Then DebugOut(ComputerName, "MachineInfo.exe is running locally")
            Return True
        Else
            If DebugMI = True Then DebugOut(ComputerName, "MachineInfo.exe is running remotely")

            Return False
        End If


    End Function
    ''' <summary>
    ''' For each path listed in the CheckForAdditionalFiles table, expands {systemdrive} and records
    ''' whether the file exists on the computer.
    ''' </summary>
    Private Sub CheckForAdditionalFiles(ByVal Computer As String)
        Dim sdr As SqlDataReader = Nothing
        Try


            sdr = GetSQLDataReader("Select * from CheckForAdditionalFiles")
            If SafeDataReader(sdr) Then
                While sdr.Read
                    ' The drive token is expanded from the computer's stored Windows directory
                    ' before the check.
                    Dim path As String = UpdateForSystemDriveIfRequired(SafeDataItem(sdr, "PathAndFileName"), Computer)
                    FileExists(Computer, path)
                End While
            End If
        Catch ex As Exception
        Finally
            If Not sdr Is Nothing Then sdr.Close()
        End Try
    End Sub
    ''' <summary>
    ''' For each path listed in the CheckForAdditionalDirectories table, expands {systemdrive} and
    ''' records whether the directory exists on the computer.
    ''' </summary>
    Private Sub CheckForAdditionalDirectories(ByVal Computer As String)
        Dim sdr As SqlDataReader = Nothing
        Try

            sdr = GetSQLDataReader("Select * from CheckForAdditionalDirectories")
            If SafeDataReader(sdr) Then
                While sdr.Read
                    Dim path As String = UpdateForSystemDriveIfRequired(SafeDataItem(sdr, "Path"), Computer)
                    DirectoryExists(Computer, path)
                End While
            End If
        Catch ex As Exception
        Finally
            If Not sdr Is Nothing Then sdr.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Replaces '{systemdrive}' with the first letter of the computer's stored Windows Directory,
    ''' defaulting to C. When the token is present, the whole path is lower-cased first; for
    ''' example, '{SystemDrive}$\Temp\App.log' becomes 'C$\temp\app.log'. Other paths come back
    ''' unchanged.
    ''' </summary>
    Private Function UpdateForSystemDriveIfRequired(ByVal FilePath As String, ByVal Computer As String) As String
        Dim sdr As SqlDataReader = Nothing
        Dim retstr As String = FilePath
        Dim OSDrive As String = "C"
        Try
            ' The token is matched case-insensitively by lower-casing the path before the search.
            If InStr(LCase(FilePath), "{systemdrive}") > 0 Then
                sdr = GetSQLDataReader("Select [Windows Directory] from Asset where computer = '" & DoubleQuoteIt(Computer) & "'")
                If SafeDataReader(sdr) Then
                    While sdr.Read
                        ' With several rows, the last one's drive letter is used.
                        OSDrive = SafeDataItem(sdr, "Windows Directory").Substring(0, 1)
                    End While
                    retstr = Replace(LCase(FilePath), "{systemdrive}", OSDrive)
                Else
                    ' With no reader, the default drive C is used.
                    retstr = Replace(LCase(FilePath), "{systemdrive}", "C")
                End If
            End If
        Catch ex As Exception
        Finally
            Try
                If Not sdr Is Nothing Then sdr.Close()
            Catch ex As Exception
            End Try
        End Try
        Return retstr
    End Function
    ''' <summary>
    ''' Replaces the stored result for one directory: the old row is deleted, then a row with Exists
    ''' set to 1 or 0 is inserted. Locally, '$' becomes ':', so 'C$\Temp' is checked as 'C:\Temp';
    ''' remotely, the path is appended to '\\COMPUTER\', reaching the administrative share.
    ''' </summary>
    Private Sub DirectoryExists(ByVal Computer As String, ByVal Path As String)


        Try
            ' The old result is deleted first, so each computer and path pair keeps a single row.
            SingleCommand("Delete from CheckForAdditionalDirectoriesResults where (computer='" & DoubleQuoteIt(Computer) & "' AND Path='" & DoubleQuoteIt(Path) & "')", Computer)
            If IsRunningOnLocal(Computer) = True Then
                If Directory.Exists(Replace(Path, "$", ":")) Then
                    SingleCommand("Insert into CheckForAdditionalDirectoriesResults (Computer, Path, [Exists]) VALUES ('" & _
                                  DoubleQuoteIt(Computer) & "','" & _
                                  DoubleQuoteIt(Path) & "'," & _
                                  1 & ")", Computer)
                Else
                    SingleCommand("Insert into CheckForAdditionalDirectoriesResults (Computer, Path, [Exists]) VALUES ('" & _
                                  DoubleQuoteIt(Computer) & "','" & _
                                  DoubleQuoteIt(Path) & "'," & _
                                  0 & ")", Computer)
                End If
            Else
                If Directory.Exists("\\" & Computer & "\" & Path) Then
                    SingleCommand("Insert into CheckForAdditionalDirectoriesResults (Computer, Path, [Exists]) VALUES ('" & _
                                  DoubleQuoteIt(Computer) & "','" & _
                                  DoubleQuoteIt(Path) & "'," & _
                                  1 & ")", Computer)
                Else
                    SingleCommand("Insert into CheckForAdditionalDirectoriesResults (Computer, Path, [Exists]) VALUES ('" & _
                                  DoubleQuoteIt(Computer) & "','" & _
                                  DoubleQuoteIt(Path) & "'," & _
                                  0 & ")", Computer)
                End If

            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Follows the same pattern as DirectoryExists for a file, and also stores the version, size,
    ''' creation time and modification time when the file exists.
    ''' </summary>
    Private Sub FileExists(ByVal Computer As String, ByVal PathAndFilename As String)

        Try
            SingleCommand("Delete from CheckForAdditionalFileResults where (computer='" & DoubleQuoteIt(Computer) & "' AND PathAndFileName='" & DoubleQuoteIt(PathAndFilename) & "')", Computer)
            If IsRunningOnLocal(Computer) = True Then
                ' The '$' of an administrative share path becomes ':' for a local check.
                If File.Exists(Replace(PathAndFilename, "$", ":")) Then
                    Dim mypath As String = Replace(PathAndFilename, "$", ":")
                    Dim myinfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(mypath)
                    Dim fInfo As New IO.FileInfo(mypath)
                    Try

                        SingleCommand("Insert into CheckForAdditionalFileResults (Computer, PathAndFileName, [Exists], FileVersion, Size, CreationTime, ModifyTime) VALUES ('" & _
                                      DoubleQuoteIt(Computer) & "','" & _
                                      DoubleQuoteIt(PathAndFilename) & "'," & _
                                      1 & ",'" & myinfo.FileVersion.ToString & "'," & _
                                      fInfo.Length & ",'" & _
                                      Format(fInfo.CreationTime, "yyyy-MM-dd HH:mm:ss") & "','" & _
                                      Format(fInfo.LastWriteTime, "yyyy-MM-dd HH:mm:ss") & "')", Computer)
                    Catch ex As Exception
                        ' If the local insert with the version throws, for example when the file
                        ' has no version resource, it is retried with version '0'.
                        SingleCommand("Insert into CheckForAdditionalFileResults (Computer, PathAndFileName, [Exists], FileVersion, Size, CreationTime, ModifyTime) VALUES ('" & _
                                      DoubleQuoteIt(Computer) & "','" & _
                                      DoubleQuoteIt(PathAndFilename) & "'," & _
                                      1 & ",'" & "0" & "'," & _
                                      fInfo.Length & ",'" & _
                                      Format(fInfo.CreationTime, "yyyy-MM-dd HH:mm:ss") & "','" & _
                                      Format(fInfo.LastWriteTime, "yyyy-MM-dd HH:mm:ss") & "')", Computer)

                    End Try
                Else
                    SingleCommand("Insert into CheckForAdditionalFileResults (Computer, PathAndFilename, [Exists]) VALUES ('" & _
                                  DoubleQuoteIt(Computer) & "','" & _
                                  DoubleQuoteIt(PathAndFilename) & "'," & _
                                  0 & ")", Computer)
                End If
            Else
                ' Remote check through the administrative share path '\\COMPUTER\' plus the stored
                ' path.
                If File.Exists("\\" & Computer & "\" & PathAndFilename) Then
                    Dim mypath As String = "\\" & Computer & "\" & PathAndFilename
                    Dim myinfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(mypath)
                    Dim fInfo As New IO.FileInfo(mypath)

                    SingleCommand("Insert into CheckForAdditionalFileResults (Computer, PathAndFileName, [Exists], FileVersion, Size, CreationTime, ModifyTime) VALUES ('" & _
                                  DoubleQuoteIt(Computer) & "','" & _
                                  DoubleQuoteIt(PathAndFilename) & "'," & _
                                  1 & ",'" & myinfo.FileVersion.ToString & "'," & _
                                  fInfo.Length & ",'" & _
                                  Format(fInfo.CreationTime, "yyyy-MM-dd HH:mm:ss") & "','" & _
                                  Format(fInfo.LastWriteTime, "yyyy-MM-dd HH:mm:ss") & "')", Computer)
                Else
                    SingleCommand("Insert into CheckForAdditionalFileResults (Computer, PathAndFilename, [Exists]) VALUES ('" & _
                                  DoubleQuoteIt(Computer) & "','" & _
                                  DoubleQuoteIt(PathAndFilename) & "'," & _
                                  0 & ")", Computer)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Takes the MAC address and name of adapters from Win32_NetworkAdapter and passes their device
    ''' IDs to GetAdapterDetails. Adapters with NetConnectionStatus '2' are used and their IDs
    ''' collected. When the status cannot be read, the adapter's MAC and name are still taken but
    ''' its ID is not. The last adapter taken sets Scan.NetMac and Scan.NetCard.
    ''' </summary>
    Private Function MachineInfoNetAdapters(ByVal Scan As ScanDetails) As ScanDetails


        '
        Dim myIndex As String = ""
        If DebugMI = True Then DebugOut(Scan.Computer, "MachineInfoNetAdapters : IPAddress for WMI is : " & Scan.IPAddress)
        Dim objWMIService As New _
                 Management.ManagementClass _
                 ("\\" & Scan.IPAddress & "\root\cimv2" & ":" & "Win32_NetworkAdapter")
        Dim objItem As Management.ManagementObject = Nothing
        Try

            For Each objItem In objWMIService.GetInstances

                ' The sentinel stays in place when reading NetConnectionStatus throws.
                Dim myStatus As String = "Windows 2000"
                Try
                    myStatus = objItem("NetConnectionStatus")
                Catch ex As Exception
                End Try

                If myStatus = "2" Then
                    Scan.NetMac = objItem("MACAddress")
                    ' Device IDs are later used as the Index filter for adapter configurations.
                    myIndex = myIndex & objItem("deviceid") & ","
                    Scan.NetCard = objItem("Name")
                ElseIf myStatus = "Windows 2000" Then
                    Scan.NetMac = objItem("MACAddress")
                    Scan.NetCard = objItem("Name")
                End If
            Next
            '
            If myIndex.Length > 0 Then myIndex = myIndex.Substring(0, myIndex.Length - 1)
            ' The IDs are joined with commas, for example '1,7'; an empty list makes
            ' GetAdapterDetails query every adapter configuration.
            GetAdapterDetails(Scan, myIndex)
            '
        Catch ex As Exception
            If DebugMI = True Then DebugOut(Scan.Computer, "Error in MachineInfoNetAdapters : " & ex.Message)
        Finally
            '
            If Not objItem Is Nothing Then objItem.Dispose()
            If Not objWMIService Is Nothing Then objWMIService.Dispose()
        End Try
        Return Scan
    End Function
    '
    Private Sub GetAdapterDetails(ByVal Scan As ScanDetails, ByVal Index As String)
        ' Upserts one NetworkAdapters row per adapter configuration that has an IP address, keyed
        ' by computer and MAC. All rows for the computer are first set to xtest 0, and each
        ' adapter found now sets its row back to 1, so rows left at 0 belong to adapters not seen
        ' in this scan. Any error jumps to L0 and is logged.
        On Error GoTo L0

        'from the MS sample listed here
        'http://www.microsoft.com/technet/scriptcenter/guide/sas_net_bweh.mspx?mfr=true

        '
        '
        Dim objWMIService As Management.ManagementObjectSearcher = Nothing
        Dim objItems As Management.ManagementObjectCollection = Nothing
        Dim objItem As Management.ManagementObject = Nothing

        Dim i As Integer
        Dim xIP() As String
        Dim xGate() As String
        Dim xDNS() As String
        Dim xMask() As String
        Dim xSuffix() As String
        '
        Dim mySql As New StringBuilder
        Dim NetAdapter As xNewNetAdapter
        '
        NetAdapter.Description = ""
        NetAdapter.DHCPEnabled = ""
        NetAdapter.DNSSearch = ""
        NetAdapter.DNSServers = ""
        NetAdapter.DNSSuffix = ""
        NetAdapter.Gateway = ""
        NetAdapter.IPAddress = ""
        NetAdapter.MACAddress = ""
        NetAdapter.PrimaryWINSServer = ""
        NetAdapter.SecondardWINSServer = ""
        NetAdapter.SubnetMask = ""
        NetAdapter.Speed = ""
        ' Resetting the marker before the loop is what lets the per-adapter updates below set it
        ' back to 1.
        AssetCommand("Update NetworkAdapters Set xtest=0 where Computer ='" & DoubleQuoteIt(Scan.Computer) & "'", Scan)
        '
        Dim sIndex() As String
        ' One query per index; an empty index selects all configurations.
        sIndex = Split(Index, ",")
        '
        For c As Integer = 0 To UBound(sIndex)
            ' These queries go to Scan.Computer, while the adapter list was read by address.
            If sIndex(c) = "" Then
                objWMIService = New Management.ManagementObjectSearcher _
                ("\\" & Scan.Computer & "\Root\Cimv2", "Select * from Win32_NetworkAdapterConfiguration")
            Else
                objWMIService = New Management.ManagementObjectSearcher _
                ("\\" & Scan.Computer & "\Root\Cimv2", "Select * from Win32_NetworkAdapterConfiguration Where index =" & sIndex(c) & "")
            End If
            objItems = objWMIService.Get()
            '
            For Each objItem In objItems
                ' The fields are reset for each adapter, so values from the previous adapter do
                ' not carry over.
                NetAdapter.Description = ""
                NetAdapter.DHCPEnabled = ""
                NetAdapter.DNSSearch = ""
                NetAdapter.DNSServers = ""
                NetAdapter.DNSSuffix = ""
                NetAdapter.Gateway = ""
                NetAdapter.IPAddress = ""
                NetAdapter.MACAddress = ""
                NetAdapter.PrimaryWINSServer = ""
                NetAdapter.SecondardWINSServer = ""
                NetAdapter.SubnetMask = ""
                NetAdapter.Speed = ""
                '
                NetAdapter.MACAddress = objItem("MACAddress")
                '
                xIP = objItem("IPAddress")
                ' Array values are joined with ';': each item is prefixed with ';' and the first
                ' character is then dropped, so two addresses a and b give 'a;b'.
                If Not xIP Is Nothing Then
                    For i = LBound(xIP) To UBound(xIP)
                        NetAdapter.IPAddress = NetAdapter.IPAddress & ";" & xIP(i)
                    Next
                    NetAdapter.IPAddress = NetAdapter.IPAddress.Substring(1, NetAdapter.IPAddress.Length - 1)
                End If
                '
                xMask = objItem("IPSubnet")
                If Not xMask Is Nothing Then
                    For i = LBound(xMask) To UBound(xMask)
                        NetAdapter.SubnetMask = NetAdapter.SubnetMask & ";" & xMask(i)
                    Next
                    NetAdapter.SubnetMask = NetAdapter.SubnetMask.Substring(1, NetAdapter.SubnetMask.Length - 1)
                End If
                '
                xGate = objItem("DefaultIPGateway")
                If Not xGate Is Nothing Then
                    For i = LBound(xGate) To UBound(xGate)
                        NetAdapter.Gateway = NetAdapter.Gateway & ";" & xGate(i)
                    Next
                    NetAdapter.Gateway = NetAdapter.Gateway.Substring(1, NetAdapter.Gateway.Length - 1)
                End If
                '
                xDNS = objItem("DNSServerSearchOrder")
                If Not xDNS Is Nothing Then
                    For i = LBound(xDNS) To UBound(xDNS)
                        NetAdapter.DNSServers = NetAdapter.DNSServers & ";" & xDNS(i)
                    Next
                    NetAdapter.DNSServers = NetAdapter.DNSServers.Substring(1, NetAdapter.DNSServers.Length - 1)
                End If
                '
                NetAdapter.PrimaryWINSServer = objItem("WINSPrimaryServer")
                NetAdapter.SecondardWINSServer = objItem("WINSSecondaryServer")
                '
                NetAdapter.DNSSuffix = objItem("DNSDomain")
                xSuffix = objItem("DNSDomainSuffixSearchOrder")
                If Not xSuffix Is Nothing Then
                    For i = LBound(xSuffix) To UBound(xSuffix)
                        NetAdapter.DNSSearch = NetAdapter.DNSSearch & ";" & xSuffix(i)
                    Next
                    NetAdapter.DNSSearch = NetAdapter.DNSSearch.Substring(1, NetAdapter.DNSSearch.Length - 1)
                End If
                '
                NetAdapter.Description = objItem("Description")
                NetAdapter.DHCPEnabled = objItem("DHCPEnabled")
                ' The link speed is looked up by matching the adapter Description against the NDIS
                ' instance name.
                NetAdapter.Speed = NetworkLinkSpeed((Scan.IPAddress), (NetAdapter.Description))
                '
                If NetAdapter.IPAddress <> "" Then
                    ' Exactly one existing row for this computer and MAC is updated column by
                    ' column; otherwise a new row is inserted.
                    If GetSQLField(Scan.Computer, "SELECT COUNT(Computer) FROM NetworkAdapters WHERE (Computer = N'" & DoubleQuoteIt(Scan.Computer) & "') AND (MacAddress = N'" & DoubleQuoteIt(NetAdapter.MACAddress) & "')") = 1 Then
                        SingleCommand("Update NetworkAdapters set Description ='" & DoubleQuoteIt(NetAdapter.Description) & "' WHERE (Computer = N'" & DoubleQuoteIt(Scan.Computer) & "') AND (MacAddress = N'" & DoubleQuoteIt(NetAdapter.MACAddress) & "')", Scan.Computer)
                        SingleCommand("Update NetworkAdapters set IPAddress ='" & DoubleQuoteIt(NetAdapter.IPAddress) & "' WHERE (Computer = N'" & DoubleQuoteIt(Scan.Computer) & "') AND (MacAddress = N'" & DoubleQuoteIt(NetAdapter.MACAddress) & "')", Scan.Computer)
                        SingleCommand("Update NetworkAdapters set SubnetMask ='" & DoubleQuoteIt(NetAdapter.SubnetMask) & "' WHERE (Computer = N'" & DoubleQuoteIt(Scan.Computer) & "') AND (MacAddress = N'" & DoubleQuoteIt(NetAdapter.MACAddress) & "')", Scan.Computer)
                        SingleCommand("Update NetworkAdapters set Gateway ='" & DoubleQuoteIt(NetAdapter.Gateway) & "' WHERE (Computer = N'" & DoubleQuoteIt(Scan.Computer) & "') AND (MacAddress = N'" & DoubleQuoteIt(NetAdapter.MACAddress) & "')", Scan.Computer)
                        SingleCommand("Update NetworkAdapters set DNSServers ='" & DoubleQuoteIt(NetAdapter.DNSServers) & "' WHERE (Computer = N'" & DoubleQuoteIt(Scan.Computer) & "') AND (MacAddress = N'" & DoubleQuoteIt(NetAdapter.MACAddress) & "')", Scan.Computer)
                        SingleCommand("Update NetworkAdapters set PrimaryWINSServer ='" & DoubleQuoteIt(NetAdapter.PrimaryWINSServer) & "' WHERE (Computer = N'" & DoubleQuoteIt(Scan.Computer) & "') AND (MacAddress = N'" & DoubleQuoteIt(NetAdapter.MACAddress) & "')", Scan.Computer)
                        SingleCommand("Update NetworkAdapters set SecondaryWINSServer ='" & DoubleQuoteIt(NetAdapter.SecondardWINSServer) & "' WHERE (Computer = N'" & DoubleQuoteIt(Scan.Computer) & "') AND (MacAddress = N'" & DoubleQuoteIt(NetAdapter.MACAddress) & "')", Scan.Computer)
                        SingleCommand("Update NetworkAdapters set DNSSuffix ='" & DoubleQuoteIt(NetAdapter.DNSSuffix) & "' WHERE (Computer = N'" & DoubleQuoteIt(Scan.Computer) & "') AND (MacAddress = N'" & DoubleQuoteIt(NetAdapter.MACAddress) & "')", Scan.Computer)
                        SingleCommand("Update NetworkAdapters set DNSSearchList ='" & DoubleQuoteIt(NetAdapter.DNSSearch) & "' WHERE (Computer = N'" & DoubleQuoteIt(Scan.Computer) & "') AND (MacAddress = N'" & DoubleQuoteIt(NetAdapter.MACAddress) & "')", Scan.Computer)
                        SingleCommand("Update NetworkAdapters set DHCPEnabled ='" & DoubleQuoteIt(NetAdapter.DHCPEnabled) & "' WHERE (Computer = N'" & DoubleQuoteIt(Scan.Computer) & "') AND (MacAddress = N'" & DoubleQuoteIt(NetAdapter.MACAddress) & "')", Scan.Computer)
                        SingleCommand("Update NetworkAdapters set Speed ='" & DoubleQuoteIt(NetAdapter.Speed) & "' WHERE (Computer = N'" & DoubleQuoteIt(Scan.Computer) & "') AND (MacAddress = N'" & DoubleQuoteIt(NetAdapter.MACAddress) & "')", Scan.Computer)
                        ' Marks the row as seen in this scan.
                        SingleCommand("Update NetworkAdapters set xTest ='1' WHERE (Computer = N'" & DoubleQuoteIt(Scan.Computer) & "') AND (MacAddress = N'" & DoubleQuoteIt(NetAdapter.MACAddress) & "')", Scan.Computer)
                    Else
                        mySql.Length = 0
                        mySql.Append("INSERT INTO NetworkAdapters (Computer,Description,MacAddress,IPAddress,SubnetMask,Gateway,DNSServers,PrimaryWINSServer,SecondaryWINSServer,DNSSuffix,DNSSearchList,DHCPEnabled,Speed,xTest) VALUES (")
                        mySql.Append("'" & DoubleQuoteIt(Scan.Computer) & "',")
                        mySql.Append("'" & DoubleQuoteIt(NetAdapter.Description) & "',")
                        mySql.Append("'" & DoubleQuoteIt(NetAdapter.MACAddress) & "',")
                        mySql.Append("'" & DoubleQuoteIt(NetAdapter.IPAddress) & "',")
                        mySql.Append("'" & DoubleQuoteIt(NetAdapter.SubnetMask) & "',")
                        mySql.Append("'" & DoubleQuoteIt(NetAdapter.Gateway) & "',")
                        mySql.Append("'" & DoubleQuoteIt(NetAdapter.DNSServers) & "',")
                        mySql.Append("'" & DoubleQuoteIt(NetAdapter.PrimaryWINSServer) & "',")
                        mySql.Append("'" & DoubleQuoteIt(NetAdapter.SecondardWINSServer) & "',")
                        mySql.Append("'" & DoubleQuoteIt(NetAdapter.DNSSuffix) & "',")
                        mySql.Append("'" & DoubleQuoteIt(NetAdapter.DNSSearch) & "',")
                        mySql.Append("'" & DoubleQuoteIt(NetAdapter.DHCPEnabled) & "',")
                        mySql.Append("'" & DoubleQuoteIt(NetAdapter.Speed) & "',")

                        ' New rows are inserted already marked as seen.
                        mySql.Append("'1')")
                        AssetCommand(mySql.ToString, Scan)
                    End If
                End If
            Next
        Next
        ' Only the last searcher and object are disposed here.
        If Not objWMIService Is Nothing Then objWMIService.Dispose()
        If Not objItem Is Nothing Then objItem.Dispose()
        If Not objItems Is Nothing Then objItems.Dispose()
        mySql.Length = 0
        mySql = Nothing
        '
        objWMIService = Nothing
        objItem = Nothing
        objItems = Nothing
        Exit Sub
' Error handler for the whole method; the remaining adapters are not processed.
L0:
        ReportScanError(Scan.Computer, Scan.IPAddress, "Unexpected error in GetAdapterDetails", Err.Description, "", Scan)
    End Sub

    ''' <summary>
    ''' Returns the NdisLinkSpeed of the MSNdis_LinkSpeed instance named after the adapter, as text.
    ''' It returns an empty string when none matches or the query fails, and with several matches
    ''' the last one wins.
    ''' </summary>
    Private Function NetworkLinkSpeed(ByVal IPAddress As String, ByVal xName As String) As String
        On Error Resume Next
        '
        Dim objWMIService As _
            Management.ManagementObjectSearcher
        Dim objItem As Management.ManagementObject = Nothing
        Dim objItems As Management.ManagementObjectCollection
        '
        NetworkLinkSpeed = ""
        ' The adapter name is placed between single quotes in the WQL filter.
        objWMIService = New Management.ManagementObjectSearcher _
                        ("\\" & IPAddress & "\Root\WMI", "Select * From MSNdis_LinkSpeed where InstanceName = '" & xName & "'")
        objItems = objWMIService.Get()
        For Each objItem In objItems
            NetworkLinkSpeed = objItem("NdisLinkSpeed")
        Next
        '
        If Not objWMIService Is Nothing Then objWMIService.Dispose()
        If Not objItem Is Nothing Then objItem.Dispose()
        If Not objItems Is Nothing Then objItems.Dispose()
        '
        objWMIService = Nothing
        objItem = Nothing
        objItems = Nothing
        xName = Nothing
        IPAddress = Nothing
    End Function

    ''' <summary>
    ''' Writes a string value to a registry key on Computer, creating the key if needed. An empty
    ''' Value writes nothing and returns False. Failures return False and are logged with the hive,
    ''' key and value name.
    ''' </summary>
    Public Function SaveString(ByVal Computer As String, _
                ByVal Hive As RegistryHive, _
                ByVal Subkey As String, _
                ByVal KeyName As String, _
                ByVal Value As String, ByVal Scan As ScanDetails) As Boolean
        Dim thekey As RegistryKey
        If Value.Length <> 0 Then
            SaveString = True
        Else
            Exit Function
        End If
        Try
            ' CreateSubKey opens the key if it exists and creates it otherwise, with read-write
            ' access to the subtree.
            thekey = Microsoft.Win32.RemoteRegistryKey.OpenRemoteBaseKey _
                (Hive, Computer).CreateSubKey(Subkey, RegistryKeyPermissionCheck.ReadWriteSubTree)
            thekey.SetValue(KeyName, Value)
        Catch
            ' The error report labels the value as hive\subkey:name.
            SaveString = False
            ReportScanError(Computer, Scan.IPAddress, "Error saving registry key", Err.Description, Hive.ToString & "\" & Subkey & ":" & KeyName, Scan)
        End Try
    End Function


    ''' <summary>
    ''' Reads a string value from the registry of the machine at IPAddress; Computer is only used to
    ''' label error reports. A missing key or value gives an empty string. Errors also give an empty
    ''' string, and when Scanning is True they are logged unless they are null-reference errors.
    ''' </summary>
    Public Function GetString(ByVal Computer As String, _
                              ByVal Hive As RegistryHive, _
                              ByVal SubKey As String, _
                              ByVal Value As String, _
                              Optional ByVal Scanning As Boolean = False, Optional ByVal IPAddress As String = "", Optional ByVal Scan As ScanDetails = Nothing) As String
        Dim RegKey As RegistryKey
        '
        Dim sKey As String = ""
        Dim sOut As String
        '
        '               Open registry
        '
        Try

            RegKey = Microsoft.Win32.RemoteRegistryKey.OpenRemoteBaseKey _
                                 (Hive, IPAddress).OpenSubKey _
                                        (SubKey, False)
            '
            '               If requested subkey exists, get the command value
            '
            If RegKey Is Nothing = False Then
                ' GetValue's default supplies an empty string when the value is missing.
                sKey = RegKey.GetValue(Value, "")
                RegKey.Close()
                sOut = sKey
                GetString = sOut
                Exit Function
                '
            Else
                sOut = ""
                GetString = sOut
                Exit Function
            End If
        Catch ex As Exception
            Debug.Print(Err.Description)
            ' Without Scanning, errors are returned silently as an empty string.
            If Scanning = False Then
                GetString = ""
                Exit Function
            Else
                If Err.Description <> "Object reference not set to an instance of an object." Then
                    ReportScanError(Computer, IPAddress, "Registry Error", Err.Description, Hive.ToString & ":" & SubKey & ":" & Value, Scan)
                End If
                GetString = ""
                Exit Function
            End If
        End Try
    End Function
    '
    Private Function PortIsOpen(ByVal IPAddress As String, ByVal Port As Integer) As Boolean


        ' True when classTimeOutSocket.TCPConnect connects to the port; a refusal or an exception
        ' leaves the default False.
        Try


            Dim socket As New classTimeOutSocket
            If socket.TCPConnect(IPAddress, 3, Port) = True Then
                PortIsOpen = True
            Else
                PortIsOpen = False
                Exit Function
            End If
        Catch ex As Exception

        End Try

    End Function
    ''' <summary>
    ''' Registry access requires one of ports 139, 137 or 445 to accept a connection, tried in that
    ''' order, and then a writable open of the Windows NT CurrentVersion key under HKLM on the
    ''' target. If none of the ports is open, it returns False without touching the registry; an
    ''' exception during the port probe goes on to the registry attempt.
    ''' </summary>
    Private Function CheckRegistryAccess(ByVal Computer As String, ByVal IPAddress As String, ByVal Scan As ScanDetails) As Boolean
        Try


            ' The first open port is enough; the empty branches just continue to the registry
            ' test.
            If PortIsOpen(IPAddress, 139) = True Then
                '
                '       NetBios Session Port found
                '
            ElseIf PortIsOpen(IPAddress, 137) = True Then
                '
                '       NetBios Port 1 found
                '
            ElseIf PortIsOpen(IPAddress, 445) = True Then
                '
                '       NetBios Port 2 found
                '
            Else
                '
                '       No ports open to indicate access
                '
                CheckRegistryAccess = False
                Exit Function
            End If
        Catch ex As Exception
        End Try
        '
        '       Determine if we can open a registry key
        '
        Dim xReg As String
        xReg = "Software\Microsoft\Windows NT\CurrentVersion"
        Dim objRemoteReg As RegistryKey = Nothing
        Try
            ' The key is opened writable, so read-only access counts as no access.
            objRemoteReg = _
                Microsoft.Win32.RemoteRegistryKey.OpenRemoteBaseKey _
                    (Microsoft.Win32.RegistryHive.LocalMachine, _
                        IPAddress).OpenSubKey(xReg, True)
            ' A Nothing key means the key could not be opened; an exception means the connection
            ' or the rights failed, and it is logged.
            If objRemoteReg Is Nothing Then
                CheckRegistryAccess = False
                Exit Function
            Else
                CheckRegistryAccess = True
            End If
            '
        Catch ex As Exception
            CheckRegistryAccess = False
            '
            ReportScanError(Computer, IPAddress, "Registry Access Check Failed", Err.Description, "", Scan)
        End Try
        '
    End Function
    '
    Private Function GetInterfaceTypeString(ByRef xType As Short) As String
        ' Maps an interface type code to its name for codes 1 to 56; any other code, including 0,
        ' gives 'Unknown'.
        On Error Resume Next
        '
        Dim Outy As String
        '
        Select Case xType
            Case 1
                Outy = "Other"
            Case 2
                Outy = "Regular1822"
            Case 3
                Outy = "hdh1822"
            Case 4
                Outy = "ddn-x25"
            Case 5
                Outy = "x25"
            Case 6
                Outy = "ethernet-csmacd"
            Case 7
                Outy = "IEEE802.3"
            Case 8
                Outy = "IEEE802.4"
            Case 9
                Outy = "IEEE802.5"
            Case 10
                Outy = "iso88026-man"
            Case 11
                Outy = "starLan"
            Case 12
                Outy = "proteon-10Mbit"
            Case 13
                Outy = "proteon-80Mbit"
            Case 14
                Outy = "hyperchannel"
            Case 15
                Outy = "FDDI"
            Case 16
                Outy = "lapb"
            Case 17
                Outy = "sdlc"
            Case 18
                Outy = "dsl"
            Case 19
                Outy = "el"
            Case 20
                Outy = "basicISDN"
            Case 21
                Outy = "primaryISDN"
            Case 22
                Outy = "propPointToPointSerial"
            Case 23
                Outy = "PPP"
            Case 24
                Outy = "softwareLoopback"
            Case 25
                Outy = "eon"
            Case 26
                Outy = "ethernet-3Mbit"
            Case 27
                Outy = "nsip"
            Case 28
                Outy = "slip"
            Case 29
                Outy = "ultra"
            Case 30
                Outy = "ds3"
            Case 31
                Outy = "sip"
            Case 32
                Outy = "frame-relay"
            Case 33
                Outy = "RS-232"
            Case 34
                Outy = "Parallel"
            Case 35
                Outy = "arcnet"
            Case 36
                Outy = "arcnet-plus"
            Case 37
                Outy = "atm"
            Case 38
                Outy = "MIOX25"
            Case 39
                Outy = "SONET"
            Case 40
                Outy = "x25ple"
            Case 41
                Outy = "iso88022llc"
            Case 42
                Outy = "localTalk"
            Case 43
                Outy = "smds-dxi"
            Case 44
                Outy = "frameRelayService"
            Case 45
                Outy = "v35"
            Case 46
                Outy = "hssi"
            Case 47
                Outy = "hippi"
            Case 48
                Outy = "modem"
            Case 49
                Outy = "aal5"
            Case 50
                Outy = "sonetPath"
            Case 51
                Outy = "sonetVT"
            Case 52
                Outy = "smds-icip"
            Case 53
                Outy = "propVirtual"
            Case 54
                Outy = "propMultiLink"
            Case 55
                Outy = "IEEE802.12"
            Case 56
                Outy = "fibre-channel"
            Case Else
                Outy = "Unknown"
        End Select
        '
        GetInterfaceTypeString = Outy
        Outy = Nothing
    End Function
    '
    Private Function GetSNMPDescription(ByRef IPAddress As String, ByRef Community As String) As String
        ' Returns the system description reply unchanged, including the 'Error' and 'Timeout'
        ' markers that CheckForSNMP tests for.
        On Error Resume Next
        Dim r As SNMPWalkResult
        r = GetSNMPResponse(IPAddress, Community, ".1.3.6.1.2.1.1.1.0", False)
        '
        Return r.ReturnValue
        '
    End Function
    '
    Private Function GetSNMPContact(ByRef IPAddress As String, ByRef Community As String) As String
        ' The contact, name and location readers turn an 'Error' reply into an empty string; other
        ' replies, such as 'Timeout', are returned as they are.
        On Error Resume Next
        '
        Dim rVal As String
        Dim r As SNMPWalkResult
        r = GetSNMPResponse(IPAddress, Community, ".1.3.6.1.2.1.1.4.0", False)
        '
        rVal = r.ReturnValue
        If rVal = "Error" Then rVal = ""
        GetSNMPContact = rVal
    End Function
    '
    Private Function GetSNMPName(ByRef IPAddress As String, ByRef Community As String) As String
        On Error Resume Next
        '
        Dim rVal As String
        Dim r As SNMPWalkResult
        r = GetSNMPResponse(IPAddress, Community, ".1.3.6.1.2.1.1.5.0", False)
        '
        rVal = r.ReturnValue
        If rVal = "Error" Then rVal = ""
        GetSNMPName = rVal
    End Function
    '
    Private Function GetSNMPLocation(ByRef IPAddress As String, ByRef Community As String) As String
        On Error Resume Next
        '
        Dim rVal As String
        Dim r As SNMPWalkResult
        r = GetSNMPResponse(IPAddress, Community, ".1.3.6.1.2.1.1.6.0", False)
        rVal = r.ReturnValue
        If rVal = "Error" Then rVal = ""
        GetSNMPLocation = rVal
    End Function
    '
    Private Function GetSNMPMACAddress(ByRef IPAddress As String, ByRef Community As String) As String
        ' Finds the first interface whose physical-address reply is exactly 6 characters, and
        ' formats each character's code as two hex digits joined by colons. The first reply gives
        ' the number of interfaces to try, numbered from 1.
        On Error Resume Next
        '
        Dim PhyAddr As String = ""
        Dim NodeCount As String
        Dim i As Short
        Dim myresult As String = ""
        Dim myaddress As String = ""
        '
        Dim xInterface As Short

        Dim r As SNMPWalkResult
        r = GetSNMPResponse(IPAddress, Community, ".1.3.6.1.2.1.2.1.0", False)
        '
        NodeCount = r.ReturnValue
        '
        On Error Resume Next
        '
        If Int(NodeCount) > 0 Then
            ' Int of a non-numeric reply fails, and under On Error Resume Next the loop is passed
            ' over.
            For xInterface = 1 To CInt(Int(NodeCount))
                r = GetSNMPResponse(IPAddress, Community, ".1.3.6.1.2.1.2.2.1.6." & xInterface, False)
                PhyAddr = r.ReturnValue
                ' Each character holds one address byte; a code of 10 gives 'A', which is padded
                ' to '0A:'.
                If Len(PhyAddr) = 6 Then
                    For i = 1 To 6
                        myresult = Format(Hex(Asc(Mid(PhyAddr, i, 1))), "00") & ":"
                        If Len(myresult) = 2 Then myresult = "0" & myresult
                        myaddress = myaddress & myresult
                    Next
                    '
                    PhyAddr = Left(myaddress, Len(myaddress) - 1)
                    ' The first 6-character reply ends the search.
                    GetSNMPMACAddress = PhyAddr
                    Exit Function
                End If
            Next
            ' With no 6-character reply, the last reply is returned, with 'Error' turned into an
            ' empty string.
            If PhyAddr = "Error" Then
                PhyAddr = ""
            End If
        End If
        GetSNMPMACAddress = PhyAddr
    End Function
    '
    Private Function CheckForSNMP(ByVal Scan As ScanDetails) As ScanDetails
        ' Tries each SNMP community from the 'SNMPCommunities' setting, split on ';'. A community
        ' that answers the first probe hands the device to GetLinuxDetails. Otherwise, a system
        ' description reply makes it an 'SNMP Discovery' device named by its system name, and its
        ' Asset, Software and Services rows are replaced. The first community that produces a
        ' recorded device ends the search; otherwise Scan is returned with whatever was set along
        ' the way.
        On Error Resume Next
        Dim NetInterface As Integer
        Dim testresponse As String
        '
        '           Since CSnmp wont work from behind the firewall - SNMP WALK
        '
        Dim mySql As StringBuilder = New StringBuilder
        Dim Community As String
        Community = GetString("", RegistryHive.CurrentUser _
                                                      , "Software\Compulsion\AssetDB", _
                                                                                       "SNMPCommunities", False, "", Scan)
        Dim xCom() As String
        ' Communities are tried in the order they are stored.
        xCom = Split(Community, ";")
        '
        If UBound(xCom) >= 0 Then
            For NetInterface = 0 To UBound(xCom)
                '                ' see if there is a Linux device
                Dim r As SNMPWalkResult
                ' Any reply other than 'Error' or 'Timeout' to this probe sends the device to
                ' GetLinuxDetails, which returns the scan result.
                r = GetSNMPResponse(Scan.IPAddress, xCom(NetInterface), "1.3.6.1.2.1.25.1.4.0", False)
                testresponse = r.ReturnValue

                If testresponse = "Error" Or testresponse = "Timeout" Then
                Else
                    Return GetLinuxDetails(Scan, xCom(NetInterface))
                End If
                '
                '   Check for printers 
                'something like 1.3.6.1.2.1.43.5.1.1.24.1 = Color Laserjet CP5225
                'or 1.3.6.1.2.1.43.11.1.1.6.1.1 = Toner Cartridge - Color Laserjet CP5225
                '
                '
                '---------------------------------------------------------------------
                ' 1.3.6.1.2.1.1.1.0   = System Description
                ' 1.3.6.1.2.1.1.2.0   = System OID
                ' 1.3.6.1.2.1.1.4.0   = System Contact
                ' 1.3.6.1.2.1.1.5.0   = System Name
                ' 1.3.6.1.2.1.1.6.0   = System Location
                '
                Scan.Comments = GetSNMPDescription(Scan.IPAddress, xCom(NetInterface))

                ' No usable description means this community did not answer, and the next one is
                ' tried.
                If Scan.Comments = "Error" Or Scan.Comments = "Timeout" Then
                Else

                    ' BootDevice is reused to store the community that answered.
                    Scan.OperatingSystem = "SNMP Discovery"
                    '
                    Scan.BootDevice = xCom(NetInterface)
                    '
                    Scan.Computer = GetSNMPName(Scan.IPAddress, xCom(NetInterface))

                    Dim xName() As String
                    ' Only the first label of the system name is kept; for example,
                    ' 'switch1.example' gives 'switch1'.
                    xName = Split(Scan.Computer, ".")
                    Scan.Computer = xName(0)
                    '
                    If Scan.Computer.Length > 0 Then
                        '
                        Dim Scanner As New AssetDBDLL.AssetDBDLL
                        If Scanner.BelowComputerCount(Scan.Computer) = True Then
                            EventLog.WriteEntry("AssetDB - MachineInfo", "Computer count is within licence limit")
                        Else
                            EventLog.WriteEntry("AssetDB - MachineInfo", "Computer count is NOT within licence limit")
                        End If

                        ' The licence check runs once for the log and again as the gate, as in
                        ' ScanComputer.
                        If Scanner.BelowComputerCount(Scan.Computer) = True Then
                            If Scan.Computer <> "TimeOut" Then
                                ' Delete-then-insert replaces any row for this name; the Service
                                ' Pack value is left empty.
                                AssetCommand("delete from Asset where computer='" & DoubleQuoteIt(Scan.Computer) & "'", Scan)
                                '
                                mySql.Length = 0
                                mySql.Append("insert into Asset (Computer,OS,[IP Address],[Boot Device],Updated, [Service Pack]) Values ('")
                                mySql.Append(DoubleQuoteIt(Scan.Computer) & "','")
                                mySql.Append(DoubleQuoteIt(Scan.OperatingSystem) & "','")
                                mySql.Append(DoubleQuoteIt(Scan.IPAddress) & "','")
                                mySql.Append(DoubleQuoteIt(Scan.BootDevice) & "','")
                                mySql.Append(Format(Now(), "yyyy-MM-dd HH:mm:ss") & "','")
                                mySql.Append("')")
                                '
                                AssetCommand(mySql.ToString, Scan)
                                ' Placeholder rows give the device one Software row and one
                                ' Services row, replacing any old ones.
                                AssetCommand("delete from Software where softcomputer='" & DoubleQuoteIt(Scan.Computer) & "'", Scan)
                                AssetCommand("insert into Software (SoftComputer) Values ('" & DoubleQuoteIt(Scan.Computer) & "')", Scan)
                                AssetCommand("delete from Services where servcomputer='" & DoubleQuoteIt(Scan.Computer) & "'", Scan)
                                AssetCommand("insert into Services (ServComputer) Values ('" & DoubleQuoteIt(Scan.Computer) & "')", Scan)
                                '
                                mySql.Length = 0
                                mySql = Nothing
                                '
                                Return Scan
                            End If
                        End If
                    End If
                    '
                End If
            Next

        End If
        mySql.Length = 0
        mySql = Nothing
        Return Scan
    End Function
    '
    '
    Public Structure ScanDetails
        '
        '
        Public Computer As String
        ''' <summary>
        ''' Address used for the WMI, registry and SNMP queries; many collectors target it rather
        ''' than Computer.
        ''' </summary>
        Public IPAddress As String
        Public SQLConnectString As String
        Public ListBox As Integer
        ''' <summary>
        ''' When True, NormalScan records only the logged-on user.
        ''' </summary>
        Public UserOnly As Boolean
        Public Progress As Double
        Public RegistryAccess As Boolean
        ''' <summary>
        ''' Set by CheckWMIAccess; it chooses between the WMI path and NTMethod in NormalScan.
        ''' </summary>
        Public WMIAccess As Boolean
        Public OperatingSystem As String
        Public Model As String
        Public NetMac As String
        Public Processor1 As String
        ''' <summary>
        ''' Holds the SNMP system description for SNMP devices.
        ''' </summary>
        Public Comments As String
        ''' <summary>
        ''' For SNMP devices, this holds the community string that answered.
        ''' </summary>
        Public BootDevice As String
        Public UserName As String
        Public OSSerial As String
        Public OSVersion As String
        Public ServicePack As String
        Public WindowsDirectory As String
        Public Domain As String
        Public Manufacturer As String
        ''' <summary>
        ''' Total memory in megabytes.
        ''' </summary>
        Public PhysicalMemory As Integer
        ''' <summary>
        ''' Slots 2 to 4 are filled only by the per-instance path of GetProcessors.
        ''' </summary>
        Public Processor2 As String
        Public Processor3 As String
        Public Processor4 As String
        ''' <summary>
        ''' Clock speed from MaxClockSpeed for the processor in that slot.
        ''' </summary>
        Public Processor1Speed As Integer
        Public Processor2Speed As Integer
        Public Processor3Speed As Integer
        Public Processor4Speed As Integer
        Public BIOS As String
        Public BIOSSerialNumber As String
        Public BIOSVersion As String
        Public BIOSAssetTag As String
        Public CountryCode As String
        Public Description As String

        ''' <summary>
        ''' Free memory values are stored in megabytes.
        ''' </summary>
        Public FreePhysicalMemory As Integer
        Public FreeSpaceInPagingFiles As Integer
        Public FreeVirtualMemory As Integer
        Public SoundCard As String
        Public Monitor As String
        Public VideoCard As String
        ''' <summary>
        ''' Local printers as '¬'-separated name and driver pairs.
        ''' </summary>
        Public Printers As String
        Public SoftwareComplete As Boolean
        Public NetCard As String
        ''' <summary>
        ''' Number of cores counted by GetProcessors.
        ''' </summary>
        Public CoreCount As Integer

    End Structure
    '
    '
    Private Structure xNewNetAdapter
        ''' <summary>
        ''' One network adapter configuration being written by GetAdapterDetails; multi-valued
        ''' settings are joined with ';'.
        ''' </summary>
        Public Description As String
        Public MACAddress As String
        Public IPAddress As String
        Public SubnetMask As String
        Public Gateway As String
        Public DNSServers As String
        Public PrimaryWINSServer As String
        ''' <summary>
        ''' Written to the SecondaryWINSServer column.
        ''' </summary>
        Public SecondardWINSServer As String
        Public DNSSuffix As String
        Public DNSSearch As String
        Public DHCPEnabled As String
        Public Speed As String
    End Structure

    ''' <summary>
    ''' Matches ScanComputer's signature, so it can be run through xScanParameters.
    ''' </summary>
    Public Delegate Sub StartScanDelegate(ByVal Computer As String, ByVal UserOnly As Boolean)

    ''' <summary>
    ''' Carries a computer name and UserOnly flag to a new thread, since a thread start method takes
    ''' no arguments.
    ''' </summary>
    Public Class xScanParameters

        Public Computer As String
        Public UserOnly As Boolean

        ''' <summary>
        ''' Set by ScanComputerNewThread to ScanComputer before the thread starts.
        ''' </summary>
        Public startDelegate As StartScanDelegate

        ''' <summary>
        ''' Thread entry point: calls the stored delegate with the stored arguments on the new
        ''' thread.
        ''' </summary>
        Public Sub StartCounting()
            startDelegate.Invoke(Computer, UserOnly)
        End Sub

    End Class
End Module
