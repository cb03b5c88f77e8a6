' Lists machines that the network browse service advertises for a domain or workgroup by calling
' NetServerEnum, and puts the results into WinForms controls. Each public routine follows the same
' path. It asks for level-101 records with a server-type mask. On a nonzero result it leaves a red
' message on the status label and returns. Otherwise it walks the unmanaged result buffer one
' Computer_info_101 record at a time, then releases the buffer with NetApiBufferFree using the
' saved start address. Application.DoEvents after each status change lets the label repaint while
' the calling thread is busy.
Imports System.Runtime.InteropServices
Imports System.Management
Module modBrowseServers

    ''' <summary>
    ''' Managed copy of one level-101 record. The field order and the LPWStr string fields must
    ''' match the native layout, so that PtrToStructure reads each entry correctly and the record
    ''' size gives the step from one entry to the next.
    ''' </summary>
    Public Structure Computer_info_101
        Dim Platform_ID As Int32
        <MarshalAs(UnmanagedType.LPWStr)> Dim Name As String
        Dim Version_Major As Int32
        Dim Version_Minor As Int32
        Dim Type As Int32
        <MarshalAs(UnmanagedType.LPWStr)> Dim Comment As String
    End Structure

    ''' <summary>
    ''' The API allocates the result block itself and writes its address into buffer, which is held
    ''' here as an Int32 and later wrapped in an IntPtr; callers pass 0 as Servername so that the
    ''' local computer is queried.
    ''' </summary>
    <DllImport("Netapi32.dll", EntryPoint:="NetServerEnum", ExactSpelling:=True, CharSet:=CharSet.Unicode, SetLastError:=True)> _
    Public Function NetServerEnum(ByVal Servername As Int32, ByVal level As Int32, ByRef buffer As Int32, ByVal PrefMaxLen As Int32, ByRef EntriesRead As Int32, ByRef TotalEntries As Int32, ByVal ServerType As Int32, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef DomainName As String, ByRef ResumeHandle As Int32) As Int32
    End Function
    ''' <summary>
    ''' Takes the address that NetServerEnum returned, not an address advanced by the walk loops.
    ''' </summary>
    <DllImport("Netapi32.dll", EntryPoint:="NetApiBufferFree", ExactSpelling:=True, CharSet:=CharSet.Ansi, SetLastError:=True)> _
    Public Function NetApiBufferFree(ByVal lpBuffer As Int32) As Int32
    End Function

    ''' <summary>
    ''' Masks passed as ServerType to choose which advertised machines come back: ListServers uses
    ''' the all-types mask, ListWindows9x the Windows mask and ListSQLServers the SQL mask.
    ''' </summary>
    Const SV_TYPE_ALL As Long = &HFFFFFFFF
    Const SV_TYPE_DOMAIN_ENUM As Long = &H80000000
    Const SV_TYPE_SQLSERVER As Long = &H4
    Const ERROR_NO_BROWSER_SERVERS_FOUND As Integer = 6118
    Const SV_TYPE_WINDOWS As Long = &H400000

    ''' <summary>
    ''' Fills Listbox with every advertised host name. An exception during the walk is caught and
    ''' dropped, so the buffer is still freed and the label still shows Ready afterwards.
    ''' </summary>
    Public Sub ListServers(ByVal Domain As String, ByVal Listbox As ListBox, ByVal Status As ToolStripStatusLabel)
        Dim Buffer As Int32
        Dim BufferStart As Int32
        Dim Server As Computer_info_101
        Dim EntriesRead As Int32, res As Int32
        Dim i As Int32, TotalEntries As Int32
        Dim [Resume] As Int32, level As Int32, PrefMaxLen As Int32
        Dim ptr As IntPtr

        Try
            ' A preferred length of -1 lets the API allocate as much as it needs, so every entry
            ' comes back from one call and the resume handle is never used again.
            PrefMaxLen = -1
            level = 101
            Status.Text = "Browsing for hosts"
            Status.ForeColor = Color.Black
            Application.DoEvents()
            res = NetServerEnum(0, level, Buffer, PrefMaxLen, EntriesRead, TotalEntries, SV_TYPE_ALL, Domain, [Resume])
            ' Buffer is moved forward inside the loop, so the original address is kept here for
            ' the final NetApiBufferFree.
            BufferStart = Buffer
            If res <> 0 Then
                Status.ForeColor = Color.Red
                Select Case res
                    Case ERROR_NO_BROWSER_SERVERS_FOUND
                        Status.ForeColor = Color.Red
                        Status.Text = "No browers found"
                        Application.DoEvents()
                    Case Else
                        Status.ForeColor = Color.Red
                        Status.Text = "Error : " & res
                        Application.DoEvents()
                End Select
                ' Returns before NetApiBufferFree and before the Ready reset, so the red error
                ' text stays visible.
                Exit Sub
            Else
                Listbox.BeginUpdate()
                For i = 0 To EntriesRead - 1
                    ptr = New IntPtr(Buffer)
                    Server = CType(Marshal.PtrToStructure(ptr, GetType(Computer_info_101)), Computer_info_101)
                    ' Steps by the marshalled record size. For example, in a 32-bit process six
                    ' 4-byte fields make 24 bytes, so entry i starts at BufferStart + 24 * i.
                    Buffer = Buffer + Marshal.SizeOf(Server)
                    Listbox.Items.Add(Server.Name)
                Next i
                Listbox.EndUpdate()
            End If
        Catch ex As Exception

        End Try
        NetApiBufferFree(BufferStart)
        Status.Text = "Ready"
        Status.ForeColor = Color.Green
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Rebuilds ListView with one row per Windows host, holding the domain, host name and the
    ''' result of GetIPAddress. Under On Error Resume Next a failing statement is skipped and the
    ''' rest still run.
    ''' </summary>
    Public Sub ListWindows9x(ByVal Domain As String, ByVal ListView As ListView, ByVal Label As ToolStripStatusLabel)
        On Error Resume Next

        ListView.Items.Clear()

        Application.DoEvents()
        Dim Buffer As Int32
        Dim BufferStart As Int32
        Dim Server As Computer_info_101
        Dim EntriesRead As Int32, res As Int32
        Dim i As Int32, TotalEntries As Int32
        Dim [Resume] As Int32, level As Int32, PrefMaxLen As Int32
        Dim ptr As IntPtr
        Dim itm As ListViewItem

        PrefMaxLen = -1
        level = 101
        Label.ForeColor = Color.Black
        Label.Text = "Enumerating windows 9x computers in domain " & Domain
        Application.DoEvents()
        res = NetServerEnum(0, level, Buffer, PrefMaxLen, EntriesRead, TotalEntries, SV_TYPE_WINDOWS, Domain, [Resume])
        BufferStart = Buffer
        If res <> 0 Then
            Select Case res
                Case ERROR_NO_BROWSER_SERVERS_FOUND
                    Label.ForeColor = Color.Red
                    Label.Text = "No browers found"
                    Application.DoEvents()
                    ' Leaves without freeing or resizing columns, and the red message remains.
                    Exit Sub
                Case Else
                    Label.ForeColor = Color.Red
                    Label.Text = "Error : " & res
                    Application.DoEvents()
                    Exit Sub
            End Select
        Else
            For i = 0 To EntriesRead - 1
                ptr = New IntPtr(Buffer)
                Server = CType(Marshal.PtrToStructure(ptr, GetType(Computer_info_101)), Computer_info_101)
                Buffer = Buffer + Len(Server)
                ' Each row gets its own BeginUpdate/EndUpdate pair, with DoEvents between them, so
                ' the list repaints as each row arrives while GetIPAddress runs host by host.
                ListView.BeginUpdate()
                itm = ListView.Items.Add(Domain)
                ' Two empty subitems create columns 1 and 2, so they can be set by index just
                ' below.
                itm.SubItems.Add("")
                itm.SubItems.Add("")
                itm.SubItems(1).Text = Server.Name
                itm.SubItems(2).Text = GetIPAddress(Server.Name)
                Application.DoEvents()
                ListView.EndUpdate()
            Next i
        End If
        NetApiBufferFree(BufferStart)

        ' Runs after every row is added, so each column fits its widest entry.
        ListView.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)

        ' Leaves any red message in place and otherwise shows a green Ready.
        If Label.ForeColor <> Color.Red Then
            Label.Text = "Ready"
            Label.ForeColor = Color.Green
        End If

    End Sub
    ''' <summary>
    ''' Adds one ComboBox entry per SQL instance found on each advertised SQL host. A failure shows
    ''' a message asking the user to type the server by hand.
    ''' </summary>
    Public Sub ListSQLServers(ByVal Comby As ComboBox, ByVal Label As ToolStripStatusLabel, ByVal Domain As String)

        Dim Buffer As Int32
        Dim BufferStart As Int32
        Dim Server As Computer_info_101
        Dim EntriesRead As Int32, res As Int32
        Dim i As Int32, TotalEntries As Int32
        Dim [Resume] As Int32, level As Int32, PrefMaxLen As Int32
        Dim ptr As IntPtr


        PrefMaxLen = -1
        level = 101
        Label.Text = "Enumerating SQL servers on domain/workgroup " & Domain
        Label.ForeColor = Color.Black
        Application.DoEvents()
        ' Repaints frmCreateAssetDB so the new status text appears before the blocking enumeration
        ' call.
        frmCreateAssetDB.Refresh()
        res = NetServerEnum(0, level, Buffer, PrefMaxLen, EntriesRead, TotalEntries, SV_TYPE_SQLSERVER, Domain, [Resume])
        BufferStart = Buffer
        Dim Instances() As String
        If res <> 0 Then
            Select Case res
                Case ERROR_NO_BROWSER_SERVERS_FOUND
                    Label.ForeColor = Color.Red
                    Label.Text = "Browsing is not active " & Domain & " : Please enter the server manually (SERVER / SERVER\SQLInstanceName)"
                    Application.DoEvents()
                    Exit Sub
                Case Else
                    Label.ForeColor = Color.Red
                    Label.Text = "Error listing SQL servers from " & Domain & " browse list : Please enter the server manually (SERVER / SERVER\SQLInstanceName)"
                    Application.DoEvents()
                    Exit Sub
            End Select
        Else
            'Don't redraw or Update..we're executing a Thread...
            For i = 0 To EntriesRead - 1

                ptr = New IntPtr(Buffer)
                Server = CType(Marshal.PtrToStructure(ptr, GetType(Computer_info_101)), Computer_info_101)
                Buffer = Buffer + Len(Server)
                ' If the registry lookup for a host throws, the exception is caught, that host is
                ' skipped, and the loop goes on to the next server.
                Try
                    'Find Instances
                    'HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Microsoft SQL Server
                    Instances = GetString(Server.Name, _
                    Microsoft.Win32.RegistryHive.LocalMachine, _
                    "SOFTWARE\Microsoft\Microsoft SQL Server", _
                    "InstalledInstances", False)
                    Dim j As Integer
                    ' The default instance MSSQLSERVER is listed as the bare host name and named
                    ' instances as host\instance. For example, host DB1 reporting MSSQLSERVER and
                    ' SALES adds "DB1" and "DB1\SALES".
                    For j = LBound(Instances) To UBound(Instances)
                        If Instances(j) = "MSSQLSERVER" Then
                            Comby.Items.Add(Server.Name)
                        Else
                            Comby.Items.Add(Server.Name & "\" & Instances(j))
                        End If
                    Next

                Catch ex As Exception

                End Try
            Next i
        End If
        NetApiBufferFree(BufferStart)

        If Label.ForeColor <> Color.Red Then
            Label.Text = "Ready"
            Label.ForeColor = Color.Green
        End If
    End Sub

End Module
