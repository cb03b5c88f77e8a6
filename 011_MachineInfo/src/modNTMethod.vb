' Gathers disk and operating-system details for one scanned computer without WMI, by reading its
' administrative drive shares and its remote registry. NTMethod probes a fixed list of drive
' letters first; each letter found writes its size and free space into the DriveHistory table and
' then passes to UpdateDriveHistory. It then reads service pack, Windows directory, version,
' build, domain and country code through GetString, passing the same computer, IP address and
' scan. These values are set on a working copy of the scan, which is returned.
Option Strict Off
Option Explicit On

Imports Microsoft.Win32

Module modNTMethod

	Declare Function GetDiskFreeSpaceEx Lib "kernel32" Alias "GetDiskFreeSpaceExA" (ByVal lpDirectoryName As String, ByRef lpFreeBytesAvailableToCaller As System.UInt64, ByRef lpTotalNumberOfBytes As System.UInt64, ByRef lpTotalNumberOfFreeBytes As System.UInt64) As Integer

	Public Function NTMethod(ByVal Scan As modMachineInfo.ScanDetails) As modMachineInfo.ScanDetails
        ' Any failing registry read or string step is skipped, so a field that cannot be read
        ' keeps whatever value the incoming scan already had.
        On Error Resume Next
        ' The registry results go on WorkingScan and it is returned, so callers must use the
        ' return value.
        Dim WorkingScan As modMachineInfo.ScanDetails = Scan

        ' Each letter is tried on its own, in this order with M before H, and a letter that does
        ' not exist simply fails inside UpdateNonWMIDrive without stopping the others.
        UpdateNonWMIDrive(Scan, "C")
        UpdateNonWMIDrive(Scan, "D")
        UpdateNonWMIDrive(Scan, "E")
        UpdateNonWMIDrive(Scan, "F")
        UpdateNonWMIDrive(Scan, "G")
        UpdateNonWMIDrive(Scan, "M")
        UpdateNonWMIDrive(Scan, "H")
        UpdateNonWMIDrive(Scan, "I")
        UpdateNonWMIDrive(Scan, "J")
        UpdateNonWMIDrive(Scan, "K")
        UpdateNonWMIDrive(Scan, "L")
        UpdateNonWMIDrive(Scan, "N")

        WorkingScan.ServicePack = GetString(Scan.Computer, RegistryHive.LocalMachine, "Software\Microsoft\Windows NT\CurrentVersion", "CSDVersion", True, Scan.IPAddress, Scan)
        WorkingScan.WindowsDirectory = GetString(Scan.Computer, RegistryHive.LocalMachine, "Software\Microsoft\Windows NT\CurrentVersion", "SystemRoot", True, Scan.IPAddress, Scan)
        WorkingScan.OperatingSystem = GetString(Scan.Computer, RegistryHive.LocalMachine, "Software\Microsoft\Windows NT\CurrentVersion", "CurrentVersion", True, Scan.IPAddress, Scan)
        ' This is built from the raw version number before the lines below rename OperatingSystem,
        ' so it stays numeric: "5.1" and build "2600" give "5.1.2600".
        WorkingScan.OSVersion = WorkingScan.OperatingSystem + "." + GetString(Scan.Computer, RegistryHive.LocalMachine, "Software\Microsoft\Windows NT\CurrentVersion", "CurrentBuildNumber", True, Scan.IPAddress, Scan)
        ' When both reads come back empty the join leaves only the dot, which is cleared instead
        ' of being stored.
        If WorkingScan.OSVersion = "." Then WorkingScan.OSVersion = ""
        ' The length guard keeps Substring(0, 3) from failing on short values; versions not listed
        ' here keep their numeric text, such as "6.1".
        If WorkingScan.OperatingSystem.Length > 2 Then
            If WorkingScan.OperatingSystem.Substring(0, 3) = "5.1" Then WorkingScan.OperatingSystem = "Windows XP"
            If WorkingScan.OperatingSystem.Substring(0, 3) = "5.0" Then WorkingScan.OperatingSystem = "Windows 2000"
            If WorkingScan.OperatingSystem.Substring(0, 3) = "4.0" Then WorkingScan.OperatingSystem = "Windows NT"
        End If
        WorkingScan.Domain = GetString(Scan.Computer, RegistryHive.LocalMachine, "SYSTEM\CurrentControlSet\Services\TCPIP\Parameters", "Domain", True, Scan.IPAddress, Scan)

        ' The country code comes from the default user profile under HKEY_USERS, not from any
        ' logged-on user.
        WorkingScan.CountryCode = GetString(Scan.Computer, RegistryHive.Users, ".DEFAULT\Control Panel\International", "iCountry", True, Scan.IPAddress, Scan)
        Return WorkingScan

    End Function
    ''' <summary>
    ''' Records one drive of Scan.Computer in DriveHistory, updating the row if exactly one exists
    ''' and inserting otherwise; any exception, such as a missing letter or an unreachable share, is
    ''' caught and swallowed so the letter is skipped.
    ''' </summary>
    Private Sub UpdateNonWMIDrive(ByVal Scan As modMachineInfo.ScanDetails, ByVal DriveLetter As String)
        Dim DriveKey As String = ""
        Dim TotalSize As Integer
        Dim AvailableFreeSpace As Integer
        Dim oFSO As Object
        Dim objDrive As Object
        Dim strPath As String
        TotalSize = 0
        AvailableFreeSpace = 0
        Dim SQL As New System.Text.StringBuilder
        oFSO = Nothing
        objDrive = Nothing
        Try
            ' The drive is reached through its administrative share, for example \\PC01\C$, so the
            ' scanning account needs access to that share.
            strPath = "\\" & Scan.Computer & "\" & DriveLetter & "$"
            oFSO = CreateObject("Scripting.FileSystemObject")
            objDrive = oFSO.GetDrive(strPath)
            With objDrive
                ' Only drives that report DriveType 3 through this share path are recorded; any
                ' other type writes nothing.
                If .drivetype = 3 Then
                    ' Byte counts become whole megabytes by truncation: 5,368,709,120 bytes of
                    ' free space gives 5120.
                    AvailableFreeSpace = Int(.FreeSpace / 1024 / 1024)
                    TotalSize = Int(.totalsize / 1024 / 1024)
                    ' The row key joins the upper-cased computer name and the letter, for example
                    ' "PC01~C".
                    DriveKey = UCase(Scan.Computer) & "~" & DriveLetter
                    ' Only a count of exactly 1 takes the update branch; a count of 0, or of 2 or
                    ' more, falls through to an insert.
                    If GetSQLField(Scan.Computer, "SELECT COUNT(DiskComputer) FROM DriveHistory WHERE DiskComputer = '" & DoubleQuoteIt(DriveKey) & "'") = 1 Then
                        ' Text values pass through DoubleQuoteIt so an apostrophe in a volume
                        ' label cannot end the quoted SQL literal early.
                        SQL.Append("Update DriveHistory Set [Size] ='" & TotalSize & "',")
                        SQL.Append("[Free] ='" & AvailableFreeSpace & "',")
                        SQL.Append("[VolumeName] ='" & DoubleQuoteIt(objDrive.VolumeName) & "',")
                        SQL.Append("[FileSystem] ='" & DoubleQuoteIt(objDrive.filesystem) & "',")
                        SQL.Append("[SerialNumber] ='" & objDrive.serialnumber & "',")
                        SQL.Append("[Description] ='" & "Local Fixed Disk" & "'")
                        SQL.Append(" WHERE DiskComputer ='" & DoubleQuoteIt(DriveKey) & "'")
                        AssetCommand(SQL.ToString, Scan)
                    Else
                        ' The insert fills DiskComputer with the combined key and DriveComputer
                        ' with the plain computer name.
                        SQL.Append("Insert into DriveHistory ([DiskComputer],[DriveComputer],[Size],[Free],[VolumeName],[FileSystem],[SerialNumber],[Description] ) VALUES (")
                        SQL.Append("'" & DoubleQuoteIt(DriveKey) & "',")
                        SQL.Append("'" & DoubleQuoteIt(Scan.Computer) & "',")
                        SQL.Append("'" & TotalSize & "',")
                        SQL.Append("'" & AvailableFreeSpace & "',")
                        SQL.Append("'" & DoubleQuoteIt(objDrive.volumename) & "',")
                        SQL.Append("'" & DoubleQuoteIt(objDrive.filesystem) & "',")
                        SQL.Append("'" & objDrive.serialnumber & "',")
                        SQL.Append("'Local Fixed Disk'" & ")")
                        AssetCommand(SQL.ToString, Scan)
                    End If
                    ' History is updated after either branch, with the same free-space figure in
                    ' megabytes.
                    UpdateDriveHistory(DriveLetter, AvailableFreeSpace, Scan)
                End If
            End With
        Catch ex As System.Exception
        Finally
            ' The finally block drops the builder and the FileSystemObject references whether or
            ' not the drive was read.
            If SQL Is Nothing = False Then
                SQL.Length = 0
                SQL = Nothing
            End If
            If oFSO Is Nothing = False Then
                oFSO = Nothing
            End If
            If objDrive Is Nothing = False Then
                objDrive = Nothing
            End If
        End Try

    End Sub

End Module
