Imports Microsoft.Win32
Imports System.Text
Imports System.Data.SqlClient
Imports System.Threading
Imports System.Management
''' <summary>
''' Collects the installed-software inventory of a remote Windows machine and stores it in the asset
''' database. ScanSoftwareNewThread picks one of two scanners and runs it on a background thread:
''' Getx64Software reads both registry views through raw Advapi32 calls, and ScanSoftware uses
''' managed remote registry keys. Both scanners add an entry for the operating system from WMI, then
''' add entries from the Uninstall key and from the Installer UserData products. They sort the
''' entries and collapse those with the same Name, then rewrite the xSoftware, ComputerSoftware and
''' Software rows for the computer. Before the Software row is replaced, CheckSoftwareChanges diffs
''' the old and new record strings and appends added/removed lines to the asset History, while
''' AddProgress and the shared SoftwareComplete flag report progress and completion.
''' </summary>
Module modScanSoftware

    ''' <summary>
    ''' Writes the name of the subkey at position dwIndex of the open key hKey into lpName;
    ''' bufferlength is the buffer size in characters, and the return is a Win32 error code, zero on
    ''' success and NoMoreEntries once dwIndex passes the last subkey.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("Advapi32",  _
         EntryPoint:="RegEnumKeyW", SetLastError:=True, _
         CharSet:=System.Runtime.InteropServices.CharSet.Unicode, _
         ExactSpelling:=True, _
         CallingConvention:=System.Runtime.InteropServices.CallingConvention.StdCall)> _
    Public Function RegEnumKeyW(ByVal hKey As Int32, _
                               ByVal dwIndex As Int32, _
                               ByVal lpName As System.Text.StringBuilder, _
                               ByVal bufferlength As Int32) As Int32
    End Function
    ''' <summary>
    ''' Opens lpSubKey under hKey with the samDesired access mask and returns the new handle in
    ''' phkResult; the callers add a KEY_WOW64_* flag here to choose which registry view of a 64-bit
    ''' machine is opened.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("advapi32.dll",  _
         EntryPoint:="RegOpenKeyExW", SetLastError:=True, _
         CharSet:=System.Runtime.InteropServices.CharSet.Unicode, _
         ExactSpelling:=True, _
         CallingConvention:=System.Runtime.InteropServices.CallingConvention.StdCall)> _
    Public Function RegOpenKeyExW(ByVal hKey As Int32, _
                                 <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.VBByRefStr)> _
                                                ByRef lpSubKey As String, _
                                 ByVal ulOptions As Int32, _
                                 ByVal samDesired As Int32, _
                                 ByRef phkResult As Int32) As Int32
    End Function

    ''' <summary>
    ''' Connects to a predefined root key (here HKEY_LOCAL_MACHINE) on the machine named in
    ''' lpMachineName, which the callers pass as an IP address, and returns in phkResult a handle
    ''' that must later be passed to RegCloseKey.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("Advapi32",  _
         EntryPoint:="RegConnectRegistryW", SetLastError:=True, _
         CharSet:=System.Runtime.InteropServices.CharSet.Unicode, _
         ExactSpelling:=True, _
         CallingConvention:=System.Runtime.InteropServices.CallingConvention.StdCall)> _
    Public Function RegConnectRegistryW(<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.VBByRefStr)> _
                                                ByRef lpMachineName As String, _
                                                ByVal hKey As Int32, _
                                                ByRef phkResult As Int32) As Int32

    End Function

    ''' <summary>
    ''' Reads one value of hKey into lpData; lpType receives the value's type code, and lpcbData is
    ''' the buffer size on entry and the size written on return, both in bytes.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("Advapi32",  _
                 EntryPoint:="RegQueryValueExW", SetLastError:=True, _
                 CharSet:=System.Runtime.InteropServices.CharSet.Unicode, _
                 ExactSpelling:=True, _
                 CallingConvention:=System.Runtime.InteropServices.CallingConvention.StdCall)> _
    Public Function RegQueryValueExW(ByVal hKey As Int32,  _
        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.VBByRefStr)> _
                    ByRef lpValueName As String, _
        ByVal lpReserved As Int32, _
        ByRef lpType As Int32, _
        ByVal lpData As System.Text.StringBuilder, _
        ByRef lpcbData As Int32) As Int32
    End Function

    ''' <summary>
    ''' Releases a handle from RegConnectRegistryW or RegOpenKeyExW; the callers call it in Finally
    ''' blocks so the remote connection is freed even after an exception.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("Advapi32",  _
         EntryPoint:="RegCloseKey", SetLastError:=True, _
         CharSet:=System.Runtime.InteropServices.CharSet.Unicode, _
         ExactSpelling:=True, _
         CallingConvention:=System.Runtime.InteropServices.CallingConvention.StdCall)> _
    Public Function RegCloseKey(ByVal hKey As Int32) As Int32
    End Function

    ''' <summary>
    ''' Predefined root key handles; declared without a type, so they are Object and are converted
    ''' to Int32 where they are passed to the Advapi32 declarations.
    ''' </summary>
    Private HKEY_CURRENT_USER = &H80000001
    Private HKEY_LOCAL_MACHINE = &H80000002
    ''' <summary>
    ''' Access masks for RegOpenKeyExW; KEY_WOW64_64KEY or KEY_WOW64_32KEY is added to KEY_READ to
    ''' open the 64-bit or the 32-bit registry view, which differ on 64-bit Windows.
    ''' </summary>
    Private KEY_QUERY_VALUE As Integer = &H1
    Private KEY_READ As Integer = &H20019
    Private KEY_SET_VALUE As Integer = (&H2)
    Private KEY_CREATE_SUB_KEY As Integer = (&H4)
    Private KEY_ENUMERATE_SUB_KEYS As Integer = (&H8)
    Private KEY_WOW64_64KEY As Integer = &H100
    Private KEY_WOW64_32KEY As Integer = &H200

    ''' <summary>
    ''' Win32 error codes returned by the Advapi32 functions; results are compared against Success,
    ''' and any other value ends an enumeration loop or skips a value.
    ''' </summary>
    Private Success As Integer = 0
    Private FileNotFound As Integer = 2
    Private AccessDenied As Integer = 5
    Private InvalidParameter As Integer = 87
    Private MoreData As Integer = 234
    Private NoMoreEntries As Integer = 259
    Private MarkedForDeletion As Integer = 1018
    Private BufferMaxLength As Integer = 256 * 8

    ''' <summary>
    ''' KeyType in the entry readers is declared as this enum but receives the raw type code written
    ''' by RegQueryValueExW, which matches the Integer fields below rather than these 0–4 members.
    ''' </summary>
    Private Enum RegValue
        ValRegString = 0
        ValStringEx = 1
        ValBinary = 2
        ValLong = 3
        ValMultiString = 4
    End Enum

    ''' <summary>
    ''' Registry value type codes as returned in lpType: string, expandable string, binary, 32-bit
    ''' number and multi-string.
    ''' </summary>
    Private ValRegString As Integer = 1
    Private ValStringEx As Integer = 2
    Private ValBinary As Integer = 3
    Private ValLong As Integer = 4
    Private ValMultiString As Integer = 7

    ''' <summary>
    ''' Name and version pair parsed back out of a stored software record string, so
    ''' CheckSoftwareChanges can compare two scans.
    ''' </summary>
    Private Structure SoftwareHistory
        Dim Name As String
        Dim Version As String
    End Structure

    ''' <summary>
    ''' One installed product as collected from the registry; entries are sorted and then collapsed
    ''' by Name, so Name serves as the identity of an entry throughout this module.
    ''' </summary>
    Private Structure SoftwareEntryType
        Implements IComparable

        Dim Name As String
        Dim Version As String
        Dim Location As String
        Dim ProductID As String
        Dim RegisteredCompany As String
        Dim RegisteredOwner As String
        Dim UninstallString As String
        Dim Publisher As String

        ''' <summary>
        ''' Orders entries by Name with String.Compare, which ArrayList.Sort and Array.Sort use
        ''' here; sorting puts entries with equal names next to each other, which both
        ''' duplicate-collapsing steps rely on.
        ''' </summary>
        Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
            Return String.Compare(Name, CType(obj, SoftwareEntryType).Name)
        End Function
    End Structure
    ''' <summary>
    ''' Carries the scan arguments to the worker thread, because the Thread started in
    ''' ScanSoftwareNewThread runs a parameterless method.
    ''' </summary>
    Private Class SoftwareScanParameters
        Public Scan As ScanDetails
        Public ScanNumber As Short
        Public startDelegate As StartSoftwareScanDelegate

        ''' <summary>
        ''' Entry point of the worker thread; On Error Resume Next keeps an exception from the scan
        ''' from escaping the thread, since an unhandled exception on a background thread ends the
        ''' whole process.
        ''' </summary>
        Public Sub StartScanning()
            On Error Resume Next
            startDelegate(Scan, ScanNumber)
        End Sub


    End Class
    ''' <summary>
    ''' Shared signature of Getx64Software and ScanSoftware, so either can be stored in
    ''' SoftwareScanParameters.
    ''' </summary>
    Private Delegate Sub StartSoftwareScanDelegate(ByVal Scan As ScanDetails, ByVal ScanNumber As Short)
    ''' <summary>
    ''' Starts the software scan for one computer and returns at once; completion is signalled later
    ''' through SoftwareComplete and AddProgress, not through this method.
    ''' </summary>
    Public Sub ScanSoftwareNewThread(ByVal Scan As ScanDetails, ByVal ScanNumber As Short)
        On Error Resume Next

        Dim ss As New SoftwareScanParameters


        ss.Scan = Scan
        ss.ScanNumber = ScanNumber

        ' Picks the scanner by the architecture reported for the target's IP: only "x64" gets the
        ' scan that reads both registry views, and every other answer uses ScanSoftware.
        If GetOSBit(Scan.IPAddress) = "x64" Then
            ss.startDelegate = New StartSoftwareScanDelegate(AddressOf Getx64Software)
        Else
            ss.startDelegate = New StartSoftwareScanDelegate(AddressOf ScanSoftware)
        End If


        Dim NewThread As New System.Threading.Thread(AddressOf ss.StartScanning)
        ' A background thread does not keep the application alive if the application is closed
        ' during a scan.
        NewThread.IsBackground = True
        NewThread.Start()

        ' Clearing the locals does not affect the scan, because the running thread keeps the
        ' parameter object alive through its delegate.
        ss = Nothing
        NewThread = Nothing
    End Sub

 
    ''' <summary>
    ''' 64-bit scan: builds an OS entry from WMI, reads the 32-bit and 64-bit Uninstall views
    ''' through Advapi32, adds Installer UserData products, collapses duplicate names and then
    ''' rewrites the database rows for the computer. The WMI phase and each registry phase catch
    ''' their own exceptions, so a failed phase only contributes no entries.
    ''' </summary>
    Public Sub Getx64Software(ByVal Scan As ScanDetails, ByVal ScanNumber As Short)

        Dim MergedList As New ArrayList
        Dim GroupCount As Double
        Dim h As Integer

        Dim Subkey As String
        Dim strTemp As String
        Dim SoftwareKeyBase As ArrayList
        Dim InstalledSoftware As New ArrayList

        Dim tmp As String
        Dim Pos As Int32
        Dim UninstallString As String
        Dim NewSoftware As System.Text.StringBuilder


        Dim X As Integer
        Dim SQLConnection As SqlConnection

        Dim Index As Integer
        Dim QuickSoftwareInstall() As String
        Dim End1 As Int32
        Dim Count As Int32

        Dim strTemp2 As String
        Dim ArrayDir() As String
        Dim SubArr() As String
        Dim subkey2 As String
        Dim cmp As Integer
        Dim Inagain As Integer
        Dim SoftwareInstallForOne As String = ""
        DebugOut(Scan.Computer, "Getx64Software")
        ''if the application does not have access to the registry then just exit this subroutine
        If Not Scan.RegistryAccess Then
            ' Without registry access nothing can be read, so the stage is marked complete and
            ' progress is reported before leaving.
            SoftwareComplete = True
            AddProgress(Scan, "50", False)
            Exit Sub
        End If
        Dim UninstallString64 As String
        Dim Installer As String = ""
        Dim reg As String = ""
        'HKLM\Software\Microsoft\Windows\CurrentVersion
        Dim WinVersion As String = ""
        Dim WinLoc As String = ""
        Dim WinServicePack As String = ""
        Dim QSoft As String = ""
        Dim wmiRegistryKey As ManagementClass = Nothing
        Dim wmiinstance As ManagementObject = Nothing
        Try


            ' WMI's Win32_OperatingSystem class supplies the serial number, caption, service pack,
            ' Windows directory and version for a synthetic entry that represents the OS itself;
            ' without WMI access these stay empty.
            If Scan.WMIAccess Then
                wmiRegistryKey = New ManagementClass("\\" & Scan.Computer + "\root\cimv2:Win32_OperatingSystem")
                For Each wmiinstance In wmiRegistryKey.GetInstances
                    reg = StripSpaces(CStr(wmiinstance.Item("SerialNumber")))
                    Installer = StripSpaces(CStr(wmiinstance.Item("Caption")))
                    WinServicePack = StripSpaces(CStr(wmiinstance.Item("CSDVersion")))
                    WinLoc = StripSpaces(CStr(wmiinstance.Item("WindowsDirectory")))
                    WinVersion = StripSpaces(CStr(wmiinstance.Item("Version")))
                Next
            End If

        Catch ex As Exception
        Finally
            ' Disposes the WMI objects whether or not the query failed; wmiinstance holds the last
            ' instance enumerated.
            If Not wmiinstance Is Nothing Then wmiinstance.Dispose()
            If Not wmiRegistryKey Is Nothing Then wmiRegistryKey.Dispose()


        End Try

        AddProgress(Scan, "1")
        Dim StartPercent As Integer = 51
        Dim EndPercent As Integer = 90
        ' Fixed progress step per enumerated Uninstall subkey in the two raw registry walks; the
        ' UserData walk replaces it with a computed step.
        GroupCount = 0.04

        ' When WMI gave nothing, Name becomes Installer + " " + WinServicePack = " ", a single
        ' space, which the database loop later skips through its Name <> " " test.
        Dim X86Software As SoftwareEntryType
        X86Software.Name = Installer + " " + WinServicePack
        X86Software.Version = WinVersion
        X86Software.Location = WinLoc
        X86Software.ProductID = reg
        X86Software.UninstallString = ""
        X86Software.RegisteredCompany = ""
        X86Software.RegisteredOwner = ""
        InstalledSoftware.Add(X86Software)

        Try
            ' Index receives the remote HKLM handle and Count the handle of the Uninstall key;
            ' both are closed in Finally.
            X = RegConnectRegistryW(Scan.IPAddress, HKEY_LOCAL_MACHINE, Index)
            If X = Success Then
                ' KEY_WOW64_32KEY opens the 32-bit view of the Uninstall key, where 32-bit
                ' programs on a 64-bit machine are registered.
                X = RegOpenKeyExW(Index, "Software\Microsoft\Windows\CurrentVersion\Uninstall", 0, KEY_READ + KEY_WOW64_32KEY, Count)
                Dim sb As New StringBuilder(2000)
                ' Enumerates subkeys by increasing index h until the open or RegEnumKeyW returns
                ' something other than Success, such as NoMoreEntries after the last subkey.
                While X = Success
                    X = RegEnumKeyW(Count, h, sb, sb.Capacity)
                    AddProgress(Scan, GroupCount)
                    h += 1
                    Dim SoftwareEntry As SoftwareEntryType
                    ' GetSoftwareEntryx32 opens its own connection for each subkey and returns
                    ' UninstallString as Nothing when the subkey lacks an UninstallString or a
                    ' non-empty DisplayName, which is how entries are filtered here.
                    SoftwareEntry = GetSoftwareEntryx32(Scan.IPAddress, HKEY_LOCAL_MACHINE, "Software\Microsoft\Windows\CurrentVersion\Uninstall\" + sb.ToString, "UninstallString")

                    If Not SoftwareEntry.UninstallString Is Nothing Then
                        InstalledSoftware.Add(SoftwareEntry)
                    End If
                End While
            End If
        Catch ex As Exception
        Finally
            RegCloseKey(Count)
            RegCloseKey(Index)
        End Try
        ' Resets the enumeration index so the 64-bit walk starts at the first subkey; Index and
        ' Count are reused for the new handles.
        h = 0
        Try
            X = RegConnectRegistryW(Scan.IPAddress, HKEY_LOCAL_MACHINE, Index)
            If X = Success Then
                ' Same walk over the 64-bit view, so a 64-bit machine contributes programs from
                ' both views; a product present in both views is collapsed later by name.
                X = RegOpenKeyExW(Index, "Software\Microsoft\Windows\CurrentVersion\Uninstall", 0, KEY_READ + KEY_WOW64_64KEY, Count)
                Dim sb2 As New StringBuilder(2000)
                While X = Success
                    X = RegEnumKeyW(Count, h, sb2, sb2.Capacity)
                    AddProgress(Scan, GroupCount)
                    h += 1
                    Dim SoftwareEntry As SoftwareEntryType
                    SoftwareEntry = GetSoftwareEntryx64(Scan.IPAddress, HKEY_LOCAL_MACHINE, "Software\Microsoft\Windows\CurrentVersion\Uninstall\" + sb2.ToString, "UninstallString")
                    If Not SoftwareEntry.UninstallString Is Nothing Then
                        InstalledSoftware.Add(SoftwareEntry)
                    End If
                End While
            End If
        Catch ex As Exception
        Finally
            RegCloseKey(Count)
            RegCloseKey(Index)
        End Try


        Try
            ' Walks Installer\UserData, where each product subkey holds the InstallProperties of a
            ' Windows Installer package.
            ArrayDir = RemoteRegistryKey.OpenRemoteBaseKey(RegistryHive.LocalMachine, Scan.IPAddress).OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Installer\UserData").GetSubKeyNames()
            For cnt = LBound(ArrayDir) To UBound(ArrayDir)

                Application.DoEvents()

                ' Only UserData subkeys whose names are shorter than 10 characters are searched
                ' for products; longer names are passed over.
                If CStr(ArrayDir(cnt)).Length < 10 Then

                    SubArr = RemoteRegistryKey.OpenRemoteBaseKey(RegistryHive.LocalMachine, Scan.IPAddress).OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Installer\UserData\" + CStr(ArrayDir(cnt)) + "\Products").GetSubKeyNames()
                    ' Spreads the 51–90 progress range over this subkey's products: with 40
                    ' products UBound is 39, so each product adds 39 / 39 = 1.
                    GroupCount = (EndPercent - StartPercent) / UBound(SubArr)

                    For cnt3 = LBound(SubArr) To UBound(SubArr)
                     
                        Application.DoEvents()
                        AddProgress(Scan, GroupCount)


                        subkey2 = vbNullString
                        subkey2 = "Software\Microsoft\Windows\CurrentVersion\Installer\userdata\" + CStr(ArrayDir(cnt)) + "\Products\" + CStr(SubArr(cnt3)) + "\InstallProperties"
                        UninstallString = ""

                        ' The product is kept only when its DisplayName is non-empty; the
                        ' UninstallString read here does not decide that.
                        UninstallString = GetString(Scan.Computer, RegistryHive.LocalMachine, subkey2, "UninstallString", , Scan.IPAddress, Scan)
                        If subkey2 <> "" Then
                            SoftwareInstallForOne = ""
                            SoftwareInstallForOne = GetString(Scan.Computer, RegistryHive.LocalMachine, subkey2, "DisplayName", , Scan.IPAddress, Scan)
                            If SoftwareInstallForOne <> "" Then
                                Dim SoftwareForOne As SoftwareEntryType
                                ' GetSoftwareEntry returns empty strings for missing values, so
                                ' the Name length test never meets Nothing; an exception it raises
                                ' leaves the whole UserData walk through the Catch below.
                                SoftwareForOne = GetSoftwareEntry(Scan.IPAddress, RegistryHive.LocalMachine, subkey2)
                                If SoftwareForOne.Name.Length > 0 Then
                                    InstalledSoftware.Add(SoftwareForOne)
                                End If
                            End If
                        End If
                    Next
                End If

            Next


        Catch ex As Exception

        End Try


        Try
            ' Sorting by Name puts duplicates from the three sources next to each other.
            InstalledSoftware.Sort()

            h = CInt(0)


            ' InstalledSoftware always holds at least the OS entry, so index 0 exists and is kept.
            ' The loop then walks backwards and keeps each entry whose name differs from the one
            ' before it, so one entry per name survives. For example, names A, A, B give A from
            ' index 0, then B from index 2, and index 1 is skipped as equal to index 0.
            MergedList.Add(InstalledSoftware(h))


            For h = InstalledSoftware.Count - 1 To 1 Step -1

                Dim sn As SoftwareEntryType = CType(InstalledSoftware(h), SoftwareEntryType)
                Debug.Print(sn.Name)
                Debug.Print(InstalledSoftware(h - 1).name)
                If sn.Name = InstalledSoftware(h - 1).name Then
                    Continue For
                Else
                    MergedList.Add(InstalledSoftware(h))

                End If

            Next
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        Try
            ' The backwards walk adds entries in descending order after the first, so the merged
            ' list is sorted again before it is written.
            MergedList.Sort()
        Catch ex As Exception
        End Try

        Dim tempInstalledSoftware As New Text.StringBuilder
        Dim SoftwareInserts As New Text.StringBuilder
        Dim tmpReportText As New Text.StringBuilder

        '  Open Connection to MACHINEINFO database
        SQLConnection = OpenDatabaseConnection()

        'Perform a single SQL Command to the MACHINEINFO database
        AssetCommand("DELETE FROM xSoftware WHERE (SoftComputer = '" & DoubleQuoteIt(Scan.Computer) & "')", Scan)
        AssetCommand("Delete from ComputerSoftware where (Computer = '" & DoubleQuoteIt(Scan.Computer) & "')", Scan)


        ' Rows for xSoftware are gathered into one INSERT … SELECT … UNION ALL statement, with one
        ' SELECT per entry, and sent in a single AssetCommand after the loop; the deletes above
        ' make this a full replacement of the computer's rows.
        SoftwareInserts.Append("INSERT INTO xSoftware ")
        Dim mSoft As SoftwareEntryType

        For Each mSoft In MergedList
            If mSoft.Name.Length > 0 Then
                If mSoft.Name <> " " Then
                    ' Each entry becomes one record of six fields separated by "§" and ending in
                    ' "^"; this string is stored in the Software table and parsed back by
                    ' CheckSoftwareChanges.
                    tempInstalledSoftware.Append(mSoft.Name + "§") 'Name
                    tempInstalledSoftware.Append(mSoft.Version + "§") 'Version
                    tempInstalledSoftware.Append(mSoft.Location + "§") 'Location
                    tempInstalledSoftware.Append(mSoft.ProductID + "§") 'ProductID
                    tempInstalledSoftware.Append(mSoft.RegisteredCompany + "§") 'RegisteredCompany
                    tempInstalledSoftware.Append(mSoft.RegisteredOwner + "^") 'RegisteredOwner (End)

                    'Make sure the software is actually an MSI package
                    If LCase(Left(mSoft.UninstallString, 7)) = "msiexec" Then  ' it is hopefully an MSI File
                        ' InStr is 1-based, so subtracting 1 gives the 0-based index of "{" for
                        ' Substring. For "MsiExec.exe /X{ABC}", InStr returns 15, Pos is 14 and
                        ' QSoft becomes "{ABC}". Without a "{", Pos is -1 and QSoft stays empty.
                        Pos = InStr(mSoft.UninstallString, "{") - 1
                        QSoft = ""
                        If Pos >= 0 Then QSoft = mSoft.UninstallString.Substring(Pos, mSoft.UninstallString.Length - Pos)

                        If Scan.Computer.Length > 0 Then
                            'Perform a single SQL Command to the MACHINEINFO database

                            If mSoft.Name.Length > 0 Then
                                If mSoft.Name IsNot Nothing Then
                                    ' The stored procedure receives every field, including the
                                    ' full uninstall command, while the xSoftware row gets only
                                    ' the braced part held in QSoft.
                                    SingleCommandOpen("sp_insertsoftware '" & DoubleQuoteIt(mSoft.Name) & "', '" & DoubleQuoteIt(mSoft.Version) & "','0','" & DoubleQuoteIt(Scan.Computer) & "','" & DoubleQuoteIt(mSoft.Location) & "','" & DoubleQuoteIt(mSoft.ProductID) & "','" & DoubleQuoteIt(mSoft.RegisteredCompany) & "','" & DoubleQuoteIt(mSoft.RegisteredOwner) & "','" & DoubleQuoteIt(mSoft.UninstallString) & "','" & DoubleQuoteIt(mSoft.Publisher) & "'", SQLConnection, Scan.Computer)

                                    SoftwareInserts.Append("Select '")
                                    SoftwareInserts.Append(DoubleQuoteIt(Scan.Computer) + "','")
                                    SoftwareInserts.Append(DoubleQuoteIt(mSoft.Name) + "','")
                                    SoftwareInserts.Append(DoubleQuoteIt(QSoft) + "' ")
                                    SoftwareInserts.Append("UNION ALL" & vbCrLf)
                                End If
                            End If
                        End If

                    Else

                        ' For entries not uninstalled through msiexec, the uninstall argument is
                        ' passed as an empty string and the xSoftware row gets an empty third
                        ' column.
                        If Scan.Computer.Length > 0 Then
                            If mSoft.Name.Length > 0 Then
                                If mSoft.Name IsNot Nothing Then
                                    ''need to call sp_insertsoftware
                                    SingleCommandOpen("sp_insertsoftware '" & DoubleQuoteIt(mSoft.Name) & "', '" & DoubleQuoteIt(mSoft.Version) & "','0','" & DoubleQuoteIt(Scan.Computer) & "','" & DoubleQuoteIt(mSoft.Location) & "','" & DoubleQuoteIt(mSoft.ProductID) & "','" & DoubleQuoteIt(mSoft.RegisteredCompany) & "','" & DoubleQuoteIt(mSoft.RegisteredOwner) & "','','" & DoubleQuoteIt(mSoft.Publisher) & "'", SQLConnection, Scan.Computer)

                                    SoftwareInserts.Append("Select '")
                                    SoftwareInserts.Append(DoubleQuoteIt(Scan.Computer) + "','")
                                    SoftwareInserts.Append(DoubleQuoteIt(mSoft.Name) + "','' ")
                                    SoftwareInserts.Append("UNION ALL" & vbCrLf)

                                End If
                            End If
                        End If

                    End If
                End If
            End If
        Next
        SoftwareInserts.Remove(SoftwareInserts.Length - 9, 9)
        If SoftwareInserts.Length > 0 Then
            AssetCommand(SoftwareInserts.ToString, Scan)
        End If

        ' The connection from OpenDatabaseConnection is used only by SingleCommandOpen, so it is
        ' closed here once all inserts are sent.
        If SQLConnection IsNot Nothing Then
            If SQLConnection.State <> ConnectionState.Closed Then SQLConnection.Close()
            SQLConnection.Dispose()
        End If

        Dim SoftwareTemp As String
        ' The previous record string must be read before the Software row is deleted below.
        ' CheckSoftwareChanges runs only when a previous row exists, so the first scan of a
        ' computer logs no history.
        SoftwareTemp = GetSQLField(Scan.Computer, "Select Software from Software Where SoftComputer ='" & DoubleQuoteIt(Scan.Computer) & "'")
        If tempInstalledSoftware.Length > 1 Then
            If Not SoftwareTemp Is Nothing Then CheckSoftwareChanges(SoftwareTemp, tempInstalledSoftware.ToString, Scan)
        End If


        'Perform a single SQL Command to the MACHINEINFO database

        AssetCommand("Delete from Software where SoftComputer = '" & DoubleQuoteIt(Scan.Computer) & "'", Scan)

        ' The Software row is replaced by delete-then-insert with the new record string, which
        ' becomes the baseline for the next scan's comparison.
        AssetCommand("Insert into Software (SoftComputer,Software) Values ('" & DoubleQuoteIt(Scan.Computer) & "','" & DoubleQuoteIt(tempInstalledSoftware.ToString) & "')", Scan)

        CheckForSoftwareToInstall(Scan.Computer)

        ' Signals completion through the shared flag, after all database work above has been
        ' issued.
        SoftwareComplete = True
        AddProgress(Scan, "5")



    End Sub

    ''' <summary>
    ''' Scanner used for non-x64 targets: reads the Uninstall key and the Installer UserData
    ''' products through managed remote registry keys into a fixed array, removes duplicate names
    ''' and writes the same tables as Getx64Software. On Error Resume Next makes a failing statement
    ''' continue with the next one instead of ending the scan.
    ''' </summary>
    Public Sub ScanSoftware(ByVal Scan As ScanDetails, ByVal ScanNumber As Short)
        On Error Resume Next

        ''if the application does not have access to the registry then just exit this subroutine
        If Not Scan.RegistryAccess Then
            SoftwareComplete = True
            AddProgress(Scan, "50", False)
            Exit Sub
        End If

        DebugOut(Scan.Computer, "ScanSoftware")

        Dim Subkey As String
        Dim strTemp As String
        Dim SoftwareKeyBase As ArrayList
        Dim InstalledSoftware() As SoftwareEntryType

        Dim tmp As String
        Dim Pos As Int32
        Dim UninstallString As String
        Dim NewSoftware As System.Text.StringBuilder
        Dim SoftwareInserts As System.Text.StringBuilder


        Dim X As Integer
        Dim h As Integer
        Dim SQLConnection As SqlConnection

        Dim Index As Integer
        Dim QuickSoftwareInstall() As String
        Dim End1 As Int32
        Dim Count As Int32

        Dim strTemp2 As String
        Dim ArrayDir() As String
        Dim SubArr() As String
        Dim subkey2 As String
        Dim cmp As Integer
        Dim Inagain As Integer
        Dim SoftwareInstallForOne As String = ""
        Dim Loop1 As Integer


        Dim UninstallString64 As String
        Dim Installer As String = ""
        Dim reg As String = ""
        'HKLM\Software\Microsoft\Windows\CurrentVersion
        Dim WinVersion As String = ""
        Dim WinLoc As String = ""
        Dim WinServicePack As String = ""
        Dim QSoft As String = ""

        If Scan.WMIAccess Then
            ' Same WMI operating-system query as in Getx64Software, here without a Try block;
            ' errors fall to On Error Resume Next.
            Dim wmiRegistryKey As New ManagementClass("\\" & Scan.Computer + "\root\cimv2:Win32_OperatingSystem")
            Dim wmiinstance As ManagementObject = Nothing
            For Each wmiinstance In wmiRegistryKey.GetInstances
                reg = StripSpaces(CStr(wmiinstance.Item("SerialNumber")))
                Installer = StripSpaces(CStr(wmiinstance.Item("Caption")))
                WinServicePack = StripSpaces(CStr(wmiinstance.Item("CSDVersion")))
                WinLoc = StripSpaces(CStr(wmiinstance.Item("WindowsDirectory")))
                WinVersion = StripSpaces(CStr(wmiinstance.Item("Version")))
            Next

            If Not wmiinstance Is Nothing Then wmiinstance.Dispose()
            If Not wmiRegistryKey Is Nothing Then wmiRegistryKey.Dispose()
        End If


        AddProgress(Scan, "1")

        ' ReDim with upper bound 1000 gives 1001 slots; h counts the slots filled so far and is
        ' also the next free slot, while unfilled slots keep Nothing fields.
        ReDim InstalledSoftware(1000)
        h = 0
        Dim StartPercent As Integer = 51
        Dim EndPercent As Integer = 90
        Dim GroupCount As Double


        NewSoftware = New System.Text.StringBuilder
        SoftwareInserts = New System.Text.StringBuilder


        On Error Resume Next

        Dim ReportText As System.Text.StringBuilder
        Dim tmpReportText As System.Text.StringBuilder
        Dim UninstallString32bit As String
        strTemp2 = ""


        If Scan.RegistryAccess Then
            ''start gathering MSI files

            ArrayDir = RemoteRegistryKey.OpenRemoteBaseKey(RegistryHive.LocalMachine, Scan.IPAddress).OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Uninstall").GetSubKeyNames()

            ' Spreads the 51–90 progress range over the Uninstall subkeys: with 201 subkeys UBound
            ' is 200, so each subkey adds 39 / 200 = 0.195.
            GroupCount = (EndPercent - StartPercent) / UBound(ArrayDir)
            For cnt = LBound(ArrayDir) To UBound(ArrayDir)
                If InStr(ArrayDir(cnt), "{2A4FA") > 0 Then
                    Debug.Print(ArrayDir(cnt))
                End If
                Application.DoEvents()


                AddProgress(Scan, GroupCount)
                subkey2 = "Software\Microsoft\Windows\CurrentVersion\Uninstall\" & ArrayDir(cnt)

                ' An entry is taken only when DisplayName exists and UninstallString is non-empty;
                ' the name is then read again and checked against empty and a single space before
                ' the full entry is read into slot h.
                tmp = GetString(Scan.Computer, RegistryHive.LocalMachine, subkey2, "DisplayName", , Scan.IPAddress, Scan)
                If InStr(tmp, "snow") > 0 Then
                    Debug.Print(tmp)
                End If
                If Not tmp Is Nothing Then
                    tmp = Nothing
                    tmp = GetString(Scan.Computer, RegistryHive.LocalMachine, subkey2, "UninstallString", , Scan.IPAddress, Scan)

                    If Not tmp Is Nothing Then
                        If tmp.Length > 0 Then
                            InstalledSoftware(h).Name = GetString(Scan.Computer, RegistryHive.LocalMachine, subkey2, "DisplayName", , Scan.IPAddress, Scan)
                            If InstalledSoftware(h).Name.Length > 0 Then
                                If InstalledSoftware(h).Name <> " " Then
                                    ' GetSoftwareEntry replaces the whole slot, including the Name
                                    ' just stored for the check.
                                    InstalledSoftware(h) = GetSoftwareEntry(Scan.IPAddress, RegistryHive.LocalMachine, subkey2)
                                    h = h + 1
                                End If
                            End If
                        End If
                    End If
                End If
            Next
            ' The OS entry from WMI goes after the Uninstall entries; with no WMI data its name is
            ' a single space and it is skipped when writing.
            InstalledSoftware(h).Name = Installer + " " + WinServicePack
            InstalledSoftware(h).Version = WinVersion
            InstalledSoftware(h).Location = WinLoc
            InstalledSoftware(h).ProductID = reg
            InstalledSoftware(h).UninstallString = ""
            InstalledSoftware(h).RegisteredCompany = ""
            InstalledSoftware(h).RegisteredOwner = ""
            h = h + 1
        End If
            ' The UserData walk reports its progress in the 90–95 range.
            StartPercent = 90
            EndPercent = 95
            'altenative way of getting products installed by the new MSI's 
            ArrayDir = RemoteRegistryKey.OpenRemoteBaseKey(RegistryHive.LocalMachine, Scan.IPAddress).OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Installer\UserData").GetSubKeyNames()


            For cnt = LBound(ArrayDir) To UBound(ArrayDir)

                Application.DoEvents()

                If CStr(ArrayDir(cnt)).Length < 10 Then

                    ' Products under each short-named UserData subkey are read from their
                    ' InstallProperties key; unlike the Uninstall walk, no UninstallString is
                    ' required here.
                    SubArr = RemoteRegistryKey.OpenRemoteBaseKey(RegistryHive.LocalMachine, Scan.IPAddress).OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Installer\UserData\" + CStr(ArrayDir(cnt)) + "\Products").GetSubKeyNames()

                    GroupCount = (EndPercent - StartPercent) / UBound(SubArr)

                    For cnt3 = LBound(SubArr) To UBound(SubArr)
                        Application.DoEvents()
                        AddProgress(Scan, GroupCount)


                        subkey2 = vbNullString
                        subkey2 = "Software\Microsoft\Windows\CurrentVersion\Installer\userdata\" + CStr(ArrayDir(cnt)) + "\Products\" + CStr(SubArr(cnt3)) + "\InstallProperties"
                        UninstallString = ""

                        UninstallString = GetString(Scan.Computer, RegistryHive.LocalMachine, subkey2, "UninstallString", , Scan.IPAddress, Scan)
                        If subkey2 <> "" Then
                            SoftwareInstallForOne = ""
                            SoftwareInstallForOne = GetString(Scan.Computer, RegistryHive.LocalMachine, subkey2, "DisplayName", , Scan.IPAddress, Scan)
                            If SoftwareInstallForOne <> "" Then
                                InstalledSoftware(h) = GetSoftwareEntry(Scan.IPAddress, RegistryHive.LocalMachine, subkey2)
                                h = h + 1
                            End If
                        End If
                    Next
                End If

            Next
        ' RemoveDuplicates sorts the array and keeps one entry per name; the unused slots, whose
        ' Name is Nothing, compare equal to each other and collapse as well.
        InstalledSoftware = CType(RemoveDuplicates(InstalledSoftware), SoftwareEntryType())

        '  Open Connection to MACHINEINFO database
        SQLConnection = OpenDatabaseConnection()


        'Perform a single SQL Command to the MACHINEINFO database

        AssetCommand("DELETE FROM xSoftware WHERE (SoftComputer = '" & DoubleQuoteIt(Scan.Computer) & "')", Scan)
        AssetCommand("Delete from ComputerSoftware where (Computer = '" & DoubleQuoteIt(Scan.Computer) & "')", Scan)


        SoftwareInserts.Append("INSERT INTO xSoftware ")

        ' Same record building and database writes as in Getx64Software, applied to the
        ' de-duplicated array.
        For h = 0 To InstalledSoftware.Length - 1

            If InstalledSoftware(h).Name.Length > 0 Then
                If InstalledSoftware(h).Name <> " " Then
                    NewSoftware.Append(InstalledSoftware(h).Name + "§") 'Name
                    NewSoftware.Append(InstalledSoftware(h).Version + "§") 'Version
                    NewSoftware.Append(InstalledSoftware(h).Location + "§") 'Location
                    NewSoftware.Append(InstalledSoftware(h).ProductID + "§") 'ProductID
                    NewSoftware.Append(InstalledSoftware(h).RegisteredCompany + "§") 'RegisteredCompany
                    NewSoftware.Append(InstalledSoftware(h).RegisteredOwner + "^") 'RegisteredOwner (End)

                    'Make sure the software is actually an MSI package
                    If LCase(Left(InstalledSoftware(h).UninstallString, 7)) = "msiexec" Then  ' it is hopefully an MSI File
                        ' End1 is the 0-based index of the first "{" in the msiexec command, and
                        ' strTemp2 takes the rest of the string from there, for example "{ABC}"
                        ' from "MsiExec.exe /X{ABC}".
                        End1 = InStr(InstalledSoftware(h).UninstallString, "{") - 1
                        strTemp2 = ""
                        strTemp2 = InstalledSoftware(h).UninstallString.Substring(End1, InstalledSoftware(h).UninstallString.Length - End1)

                        If Scan.Computer.Length > 0 Then
                            'Perform a single SQL Command to the MACHINEINFO database
                            If InstalledSoftware(h).Name.Length > 0 Then
                                If InstalledSoftware(h).Name IsNot Nothing Then
                                    ' Here only the braced part in strTemp2 is passed as the
                                    ' uninstall argument of sp_insertsoftware, where
                                    ' Getx64Software passes the full command.
                                    SingleCommandOpen("sp_insertsoftware '" & DoubleQuoteIt(InstalledSoftware(h).Name) & "', '" & DoubleQuoteIt(InstalledSoftware(h).Version) & "','0','" & DoubleQuoteIt(Scan.Computer) & "','" & DoubleQuoteIt(InstalledSoftware(h).Location) & "','" & DoubleQuoteIt(InstalledSoftware(h).ProductID) & "','" & DoubleQuoteIt(InstalledSoftware(h).RegisteredCompany) & "','" & DoubleQuoteIt(InstalledSoftware(h).RegisteredOwner) & "','" & DoubleQuoteIt(strTemp2) & "','" & DoubleQuoteIt(InstalledSoftware(h).Publisher) & "'", SQLConnection, Scan.Computer)

                                    SoftwareInserts.Append("Select '")
                                    SoftwareInserts.Append(DoubleQuoteIt(Scan.Computer) + "','")
                                    SoftwareInserts.Append(DoubleQuoteIt(InstalledSoftware(h).Name) + "','")
                                    SoftwareInserts.Append(DoubleQuoteIt(strTemp2) + "' ")
                                    SoftwareInserts.Append("UNION ALL" & vbCrLf)
                                End If
                            End If
                        End If

                    Else

                        If Scan.Computer.Length > 0 Then
                            If InstalledSoftware(h).Name.Length > 0 Then
                                If InstalledSoftware(h).Name IsNot Nothing Then
                                    ''need to call sp_insertsoftware
                                    SingleCommandOpen("sp_insertsoftware '" & DoubleQuoteIt(InstalledSoftware(h).Name) & "', '" & DoubleQuoteIt(InstalledSoftware(h).Version) & "','0','" & DoubleQuoteIt(Scan.Computer) & "','" & DoubleQuoteIt(InstalledSoftware(h).Location) & "','" & DoubleQuoteIt(InstalledSoftware(h).ProductID) & "','" & DoubleQuoteIt(InstalledSoftware(h).RegisteredCompany) & "','" & DoubleQuoteIt(InstalledSoftware(h).RegisteredOwner) & "','','" & DoubleQuoteIt(InstalledSoftware(h).Publisher) & "'", SQLConnection, Scan.Computer)

                                    SoftwareInserts.Append("Select '")
                                    SoftwareInserts.Append(DoubleQuoteIt(Scan.Computer) + "','")
                                    SoftwareInserts.Append(DoubleQuoteIt(InstalledSoftware(h).Name) + "','' ")
                                    SoftwareInserts.Append("UNION ALL" & vbCrLf)

                                End If
                            End If
                        End If

                    End If
                End If
            End If
        Next
        SoftwareInserts.Remove(SoftwareInserts.Length - 9, 9)

        If SoftwareInserts.Length > 0 Then
            AssetCommand(SoftwareInserts.ToString, Scan)

        End If

        Dim SoftwareTemp As String
        ' Read before the Software row is replaced, so the comparison uses the previous scan's
        ' records.
        SoftwareTemp = GetSQLField(Scan.Computer, "Select Software from Software Where SoftComputer ='" & DoubleQuoteIt(Scan.Computer) & "'")
        If NewSoftware.Length > 1 Then
            If SoftwareTemp IsNot Nothing Then CheckSoftwareChanges(SoftwareTemp, NewSoftware.ToString, Scan)
        End If


        'Perform a single SQL Command to the MACHINEINFO database

        AssetCommand("Delete from Software where SoftComputer = '" & DoubleQuoteIt(Scan.Computer) & "'", Scan)

        AssetCommand("Insert into Software (SoftComputer,Software) Values ('" & DoubleQuoteIt(Scan.Computer) & "','" & DoubleQuoteIt(NewSoftware.ToString) & "')", Scan)

        CheckForSoftwareToInstall(Scan.Computer)

        SoftwareComplete = True
        AddProgress(Scan, "5")

        If Not SQLConnection Is Nothing Then
            If SQLConnection.State <> ConnectionState.Closed Then SQLConnection.Close()
            SQLConnection.Dispose()
        End If

    End Sub

    ''' <summary>
    ''' Compares two record strings (records ending in "^", fields separated by "§") and appends one
    ''' History line to the Asset row for each change. A record counts as removed when no new record
    ''' has the same name and version, and as added when no old record has the same name. So "App
    ''' 1.0" changed to "App 2.0" logs "Software removed : App" and no addition.
    ''' </summary>
    Private Sub CheckSoftwareChanges(ByVal OldSoftware As String, ByVal NewSoftware As String, ByVal Scan As ScanDetails)

        On Error Resume Next
        ' Identical strings mean no change, which skips all parsing and database calls.
        If OldSoftware = NewSoftware Then Exit Sub

        Dim htmp As String
        Dim CurrentSoftware() As String
        Dim CompFirstSplit() As String
        Dim CompSecondSplit() As String
        Dim CompSecondLen As Integer

        Dim OldSoftwareArray() As String
        Dim OldSoftwarehistory() As SoftwareHistory
        ' One history slot per "^"-separated piece; Split also returns the empty piece after the
        ' final "^", so there is one slot more than there are records.
        ReDim OldSoftwarehistory(UBound(Split(OldSoftware, "^")))

        Dim NewSoftwareArray() As String
        Dim NewSoftwarehistory() As SoftwareHistory
        ReDim NewSoftwarehistory(UBound(Split(NewSoftware, "^")))

        Dim x As Integer
        Dim Y As Integer


        'set strings into array of structures for comparing

        For x = LBound(Split(OldSoftware, "^")) To UBound(Split(OldSoftware, "^"))
            ' Only the first two fields, name and version, are kept for the comparison.
            CurrentSoftware = Split(Split(OldSoftware, "^")(x), "§")
            OldSoftwarehistory(x).Name = CurrentSoftware(0)
            OldSoftwarehistory(x).Version = CurrentSoftware(1)
        Next

        For x = LBound(Split(NewSoftware, "^")) To UBound(Split(NewSoftware, "^"))
            CompFirstSplit = Split(Split(NewSoftware, "^")(x), "§")
            NewSoftwarehistory(x).Name = CompFirstSplit(0)
            NewSoftwarehistory(x).Version = CompFirstSplit(1)
        Next

        ' Removal check: the inner loop jumps to NextName1 on the first record matching both name
        ' and version, so falling out of it means the old record is gone.
        For Y = 0 To UBound(OldSoftwarehistory)
            For x = 0 To UBound(NewSoftwarehistory)
                If OldSoftwarehistory(Y).Name = NewSoftwarehistory(x).Name Then
                    If OldSoftwarehistory(Y).Version = NewSoftwarehistory(x).Version Then
                        GoTo NextName1
                    End If
                End If
            Next

            'might also need version info in here
            'Append old history from asset, to save a select
            htmp = GetSQLField(Scan.Computer, "SELECT History FROM Asset WHERE (Computer = '" & DoubleQuoteIt(Scan.Computer) & "')")
            ' History is read fresh for each change, so each update appends to the text the
            ' previous update wrote; each line has the form "yyyy-MM-dd HH:mm:ss~Software removed
            ' : Name^".
            AssetCommand("Update Asset Set History ='" & DoubleQuoteIt(htmp) & Format(Now(), "yyyy-MM-dd HH:mm:ss") & "~" & "Software removed : " & DoubleQuoteIt(OldSoftwarehistory(Y).Name) & "^" & "' where computer = '" & DoubleQuoteIt(Scan.Computer) & "'", Scan)
NextName1:
        Next

        ' Addition check: matches on name only, so a version change alone is not logged as an
        ' addition.
        For Y = LBound(NewSoftwarehistory) To UBound(NewSoftwarehistory)
            For x = LBound(OldSoftwarehistory) To UBound(OldSoftwarehistory)
                If OldSoftwarehistory(x).Name = NewSoftwarehistory(Y).Name Then
                    GoTo NextName2
                End If
            Next

            'might need version info in here

            'Append old history from asset, to save a select
            htmp = GetSQLField(Scan.Computer, "SELECT History FROM Asset WHERE (Computer = '" & DoubleQuoteIt(Scan.Computer) & "')")
            AssetCommand("Update Asset Set History ='" & DoubleQuoteIt(htmp) & Format(Now(), "yyyy-MM-dd HH:mm:ss") & "~" & "Software added : " & DoubleQuoteIt(NewSoftwarehistory(Y).Name) & "^" & "' where computer = '" & DoubleQuoteIt(Scan.Computer) & "'", Scan)

NextName2:
        Next
        htmp = Nothing
        OldSoftwareArray = Nothing
        NewSoftwareArray = Nothing
        OldSoftwarehistory = Nothing
        NewSoftwarehistory = Nothing
        CurrentSoftware = Nothing
        CompFirstSplit = Nothing
        CompSecondSplit = Nothing
    End Sub

    ''' <summary>
    ''' Sorts the array by name and returns one entry per run of equal names, keeping the last entry
    ''' of each run. For example, A, A, B skips x = 0 (A equals A), keeps x = 1 (A differs from B),
    ''' and adds B after the loop, so the result is A, B.
    ''' </summary>
    Private Function RemoveDuplicates(ByVal myArr() As SoftwareEntryType) As Array

        On Error Resume Next
        Dim UsefulCount As Integer = 0
        Dim x As Integer
        Dim returnArr(myArr.Length) As SoftwareEntryType
        Array.Sort(myArr)
        For x = 0 To myArr.Length - 2
            If myArr(x).Name <> myArr(x + 1).Name Then
                returnArr(UsefulCount) = myArr(x)
                UsefulCount += 1
            End If
        Next
        
        ' After the For loop x equals myArr.Length - 1, so this stores the final element, which
        ' has no successor to compare against; UsefulCount is then its index.
        returnArr(UsefulCount) = myArr(x) 'ditch out the last one
        ' Shrinks the result to UsefulCount + 1 entries, dropping the spare slots of the Length +
        ' 1 allocation.
        ReDim Preserve returnArr(UsefulCount)
        Return returnArr
    End Function


    ''' <summary>
    ''' Reads the display values of one product key through the managed remote registry, with
    ''' missing values becoming empty strings; exceptions pass to the caller.
    ''' </summary>
    Private Function GetSoftwareEntry(ByVal Computer As String, ByVal Hive As RegistryHive, ByVal BaseKey As String) As SoftwareEntryType


        Dim tmpState As String = "" 'used for debugging purposes

        Dim RKey As RegistryKey
        Dim Soft As SoftwareEntryType

        ' Opened read-only; a new remote base key is opened on every call.
        RKey = RemoteRegistryKey.OpenRemoteBaseKey(Hive, Computer).OpenSubKey(BaseKey, False)
        Soft.Name = CStr(RKey.GetValue("DisplayName", ""))
        Soft.Version = CStr(RKey.GetValue("DisplayVersion", ""))
        Soft.Location = CStr(RKey.GetValue("InstallLocation", ""))
        Soft.ProductID = CStr(RKey.GetValue("ProductID", ""))
        Soft.UninstallString = CStr(RKey.GetValue("UninstallString", ""))
        Soft.RegisteredCompany = CStr(RKey.GetValue("RegCompany", ""))
        Soft.RegisteredOwner = CStr(RKey.GetValue("RegOwner", ""))
        Soft.Publisher = CStr(RKey.GetValue("Publisher", ""))
        RKey.Close()
        Return Soft

    End Function

    ''' <summary>
    ''' Reads one product from the 32-bit registry view through Advapi32. UninstallString and a
    ''' non-empty DisplayName are required: without UninstallString the entry comes back with all
    ''' fields Nothing, and without a usable DisplayName UninstallString is set back to Nothing,
    ''' which callers treat as "skip this entry". Other values are optional and stay Nothing when
    ''' absent.
    ''' </summary>
    Private Function GetSoftwareEntryx32(ByVal Computer As String, ByVal TopKey As Integer, ByVal Subkey As String, ByVal ValueName As String) As SoftwareEntryType
        Dim Index As Integer
        Dim KeyType As RegValue
        Dim Cnt As Integer
        Dim Soft As New SoftwareEntryType
        ' Capacity 2000 is passed as the buffer size of each query.
        Dim strData As New System.Text.StringBuilder(2000)

        Try

            ' Opens its own connection and key for each product; Exit Try jumps to Finally, so
            ' both handles are closed on the early exits too.
            If RegConnectRegistryW(Computer, TopKey, Index) = Success Then
                If RegOpenKeyExW(Index, Subkey, 0, KEY_READ + KEY_WOW64_32KEY, Cnt) = Success Then

                    If RegQueryValueExW(Cnt, "UninstallString", 0, KeyType, strData, strData.Capacity) = Success Then
                        Soft.UninstallString = strData.ToString()
                    Else
                        Exit Try
                    End If
                    ' A fresh buffer for each value keeps text from the previous value out of the
                    ' next read.
                    strData = New StringBuilder(2000)
                    If RegQueryValueExW(Cnt, "DisplayName", 0, KeyType, strData, strData.Capacity) = Success Then
                        If strData.Length = 0 Then
                            Soft.UninstallString = Nothing
                            Exit Try
                        Else
                            Soft.Name = strData.ToString()
                        End If
                    Else
                        Soft.UninstallString = Nothing
                        Exit Try
                    End If
                    strData = New System.Text.StringBuilder(2000)

                    If RegQueryValueExW(Cnt, "DisplayVersion", 0, KeyType, strData, strData.Capacity) = Success Then
                        Soft.Version = strData.ToString()

                    End If

                    strData = New System.Text.StringBuilder(2000)

                    If RegQueryValueExW(Cnt, "InstallLocation", 0, KeyType, strData, strData.Capacity) = Success Then
                        Soft.Location = strData.ToString()

                    End If

                    strData = New System.Text.StringBuilder(2000)

                    If RegQueryValueExW(Cnt, "ProductID", 0, KeyType, strData, strData.Capacity) = Success Then
                        Soft.ProductID = strData.ToString()
                    End If


                    strData = New System.Text.StringBuilder(2000)

                    If RegQueryValueExW(Cnt, "RegCompany", 0, KeyType, strData, strData.Capacity) = Success Then
                        Soft.RegisteredCompany = strData.ToString()
                    End If

                    strData = New System.Text.StringBuilder(2000)

                    If RegQueryValueExW(Cnt, "RegOwner", 0, KeyType, strData, strData.Capacity) = Success Then
                        Soft.RegisteredOwner = strData.ToString()
                    End If

                    strData = New System.Text.StringBuilder(2000)

                    If RegQueryValueExW(Cnt, "Publisher", 0, KeyType, strData, strData.Capacity) = Success Then
                        Soft.Publisher = strData.ToString()
                    End If

                End If

            End If

        Catch ex As Exception
        Finally
            RegCloseKey(Cnt)
            RegCloseKey(Index)
        End Try

        Return Soft

    End Function
    ''' <summary>
    ''' Same as GetSoftwareEntryx32, but opens the key with KEY_WOW64_64KEY and so reads the 64-bit
    ''' registry view.
    ''' </summary>
    Private Function GetSoftwareEntryx64(ByVal Computer As String, ByVal TopKey As Integer, ByVal Subkey As String, ByVal ValueName As String) As SoftwareEntryType
        Dim Index As Integer
        Dim KeyType As RegValue
        Dim Cnt As Integer
        Dim Soft As New SoftwareEntryType
        Dim strData As New System.Text.StringBuilder(2000)

        Try

            If RegConnectRegistryW(Computer, TopKey, Index) = Success Then
                If RegOpenKeyExW(Index, Subkey, 0, KEY_READ + KEY_WOW64_64KEY, Cnt) = Success Then

                    If RegQueryValueExW(Cnt, "UninstallString", 0, KeyType, strData, strData.Capacity) = Success Then
                        Soft.UninstallString = strData.ToString()
                    Else
                        Exit Try
                    End If
                    strData = New StringBuilder(2000)
                    ' The DisplayName result is kept in NameResult so the same outcome drives both
                    ' the assignment and the required-name check below.
                    Dim NameResult As Integer = RegQueryValueExW(Cnt, "DisplayName", 0, KeyType, strData, strData.Capacity)
                    If NameResult = Success Then
                        Soft.Name = strData.ToString()
                    End If

                    If NameResult = Success Then
                        If strData.Length = 0 Then
                            Soft.UninstallString = Nothing
                            Exit Try
                        Else
                            Soft.Name = strData.ToString()
                        End If
                    Else
                        Soft.UninstallString = Nothing
                        Exit Try
                    End If
                    strData = New System.Text.StringBuilder(2000)

                    If RegQueryValueExW(Cnt, "DisplayVersion", 0, KeyType, strData, strData.Capacity) = Success Then
                        Soft.Version = strData.ToString()

                    End If

                    strData = New System.Text.StringBuilder(2000)

                    If RegQueryValueExW(Cnt, "InstallLocation", 0, KeyType, strData, strData.Capacity) = Success Then
                        Soft.Location = strData.ToString()

                    End If

                    strData = New System.Text.StringBuilder(2000)

                    If RegQueryValueExW(Cnt, "ProductID", 0, KeyType, strData, strData.Capacity) = Success Then
                        Soft.ProductID = strData.ToString()
                    End If

                    strData = New System.Text.StringBuilder(2000)

                    If RegQueryValueExW(Cnt, "RegCompany", 0, KeyType, strData, strData.Capacity) = Success Then
                        Soft.RegisteredCompany = strData.ToString()
                    End If

                    strData = New System.Text.StringBuilder(2000)

                    If RegQueryValueExW(Cnt, "RegOwner", 0, KeyType, strData, strData.Capacity) = Success Then
                        Soft.RegisteredOwner = strData.ToString()
                    End If

                    strData = New System.Text.StringBuilder(2000)

                    If RegQueryValueExW(Cnt, "Publisher", 0, KeyType, strData, strData.Capacity) = Success Then
                        Soft.Publisher = strData.ToString()
                    End If

                End If

            End If

        Catch ex As Exception
        Finally
            RegCloseKey(Cnt)
            RegCloseKey(Index)
        End Try

        Return Soft

    End Function

End Module
