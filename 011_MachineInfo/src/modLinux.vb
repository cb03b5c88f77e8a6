Module modLinux
    Private Structure LinuxDisk

        Dim Path As String
        Dim TotalSize As String
        Dim FreeSpace As String

    End Structure

    Private Structure LinuxProcessors

        Dim Name As String
        Dim CoreCount As Integer

    End Structure

    Private Sub UpdateLinuxDrive(Scan As modMachineInfo.ScanDetails, DriveLetter As String, TotalSpace As String, FreeSpace As String)

        Dim FullDisk As String
        Dim sb As New System.Text.StringBuilder
        Try

            FullDisk = UCase(Scan.Computer) & "~" & DriveLetter

            If GetSQLField(Scan.Computer, "SELECT COUNT(DiskComputer) FROM DriveHistory WHERE DiskComputer = '" & DoubleQuoteIt(FullDisk) & "'") = 1 Then
                sb.Append("Update DriveHistory Set [Size] ='" & DoubleQuoteIt(TotalSpace) & "',")
                sb.Append("[Free] ='" & DoubleQuoteIt(FreeSpace) & "',")
                sb.Append("[VolumeName] ='" & DoubleQuoteIt(DriveLetter) & "'")
                sb.Append(" WHERE DiskComputer ='" & DoubleQuoteIt(FullDisk) & "'")
                AssetCommand(sb.ToString, Scan)
            Else
                sb.Append("Insert into DriveHistory ([DiskComputer],[DriveComputer],[Size],[Free]) VALUES (")
                sb.Append("'" & DoubleQuoteIt(FullDisk) & "',")
                sb.Append("'" & DoubleQuoteIt(Scan.Computer) & "',")
                sb.Append("'" & DoubleQuoteIt(TotalSpace) & "',")
                sb.Append("'" & DoubleQuoteIt(FreeSpace) & "')")
                AssetCommand(sb.ToString, Scan)
            End If

            UpdateDriveHistory(DriveLetter, FreeSpace, Scan)

        Catch ex As Exception
        Finally
            If sb IsNot Nothing Then
                sb.Length = 0
                sb = Nothing
            End If
        End Try
    End Sub

    Private Sub GetLinuxDisks(IPAddress As String, Community As String, Scan As modMachineInfo.ScanDetails)

        Dim DiskArray() As LinuxDisk = Nothing
        Dim CDisk As LinuxDisk
        Dim SnmpResult As modSNMPWalk.SNMPWalkResult
        Dim SNMPWalkCollection As ArrayList
        Dim DiskCounter As Integer
        Try
            SNMPWalkCollection = modSNMPWalk.SNMPWalkStart("1.3.6.1.4.1.2021.9", Community, IPAddress)

            DiskCounter = 0
            For Each SnmpResult In SNMPWalkCollection
                If SnmpResult.ReturnOID.Substring(0, 23) = "1.3.6.1.4.1.2021.9.1.1." Then
                    If DiskArray Is Nothing Then
                        ReDim DiskArray(0)
                        DiskCounter = 0
                    Else
                        DiskCounter = DiskArray.Length
                        ReDim Preserve DiskArray(DiskArray.Length)
                    End If
                End If

                If SnmpResult.ReturnOID.Substring(0, 23) = "1.3.6.1.4.1.2021.9.1.3." Then
                    DiskArray(CInt(GetLastPartOfOID(SnmpResult.ReturnOID) - 1)).Path = SnmpResult.ReturnValue
                End If

                If SnmpResult.ReturnOID.Substring(0, 23) = "1.3.6.1.4.1.2021.9.1.6." Then
                    DiskArray(CInt(GetLastPartOfOID(SnmpResult.ReturnOID) - 1)).TotalSize = SnmpResult.ReturnValue
                End If

                If SnmpResult.ReturnOID.Substring(0, 23) = "1.3.6.1.4.1.2021.9.1.7." Then
                    DiskArray(CInt(GetLastPartOfOID(SnmpResult.ReturnOID) - 1)).FreeSpace = SnmpResult.ReturnValue
                End If
            Next
            For Each CDisk In DiskArray

                UpdateLinuxDrive(Scan, CDisk.Path, CDisk.TotalSize, CDisk.FreeSpace)
            Next


        Catch ex As Exception
        End Try
    End Sub

    Private Function ConvertToMB(InValue As Long) As String
        ConvertToMB = ""
        Try
            ConvertToMB = InValue / 1024

        Catch ex As Exception
        End Try
    End Function

    Public Function GetLinuxDetails(ByVal Scan As modMachineInfo.ScanDetails, Community As String) As modMachineInfo.ScanDetails
        Dim LinuxProcessor As LinuxProcessors
        GetLinuxDetails = Scan
        Try

            Dim IPAddress As String = Scan.IPAddress
            Scan.Computer = GetSNMPResponse(IPAddress, Community, "1.3.6.1.2.1.1.5.0", False).ReturnValue
            Scan.OperatingSystem = GetSNMPResponse(IPAddress, Community, "1.3.6.1.2.1.1.1.0", False).ReturnValue
            Scan.OSVersion = "Appears to be Linux"
            Scan.Description = GetSNMPResponse(IPAddress, Community, "1.3.6.1.2.1.1.4.0", False).ReturnValue
            Scan.NetMac = GetMacAddress(IPAddress, Community)
            Scan.BootDevice = GetSNMPResponse(IPAddress, Community, "1.3.6.1.2.1.25.1.4.0", False).ReturnValue
            Scan.ServicePack = Community

            Try

                Scan.PhysicalMemory = ConvertToMB(GetSNMPResponse(IPAddress, Community, "1.3.6.1.4.1.2021.4.5.0", False).ReturnValue) 'memTotalReal
                Scan.FreePhysicalMemory = ConvertToMB(GetSNMPResponse(IPAddress, Community, "1.3.6.1.4.1.2021.4.11.0", False).ReturnValue) 'memTotalFree
                Scan.FreeVirtualMemory = ConvertToMB(GetSNMPResponse(IPAddress, Community, "1.3.6.1.4.1.2021.4.3.0", False).ReturnValue) 'memTotalSwap
                Scan.FreeSpaceInPagingFiles = ConvertToMB(GetSNMPResponse(IPAddress, Community, "1.3.6.1.4.1.2021.4.4.0", False).ReturnValue) 'memAvailSwap

            Catch ex As Exception
            End Try

            'hrDeviceType
            LinuxProcessor = GetLinuxProcessors(IPAddress, Community)

            Try

                Scan.Processor1 = LinuxProcessor.Name
                Scan.CoreCount = LinuxProcessor.CoreCount

            Catch ex As Exception
            End Try

            GetLinuxDisks(IPAddress, Community, Scan)


            Dim sb As New System.Text.StringBuilder

            SingleCommand("delete from Asset where computer='" & DoubleQuoteIt(Scan.Computer) & "'", Scan.Computer)

            sb.Append("insert into Asset (Computer,OS,[IP Address],[Boot Device],Updated,[OS Version],NetMAC,[Service Pack],Description" _
                & ",Processor1,CoreCount,[Physical Memory],[Free Physical Mem],[Free Paging Space],[Free Virtual Memory]) Values ('")
            sb.Append(DoubleQuoteIt(Scan.Computer) & "','")
            If Scan.OperatingSystem.Length > 80 Then
                Scan.OperatingSystem = Scan.OperatingSystem.Substring(0, 80)
            End If
            sb.Append(DoubleQuoteIt(Scan.OperatingSystem) & "','")
            sb.Append(DoubleQuoteIt(Scan.IPAddress) & "','")
            If Scan.BootDevice.Length > 50 Then Scan.BootDevice = Scan.BootDevice.Substring(0, 50)
            sb.Append(DoubleQuoteIt(Scan.BootDevice) & "','")
            sb.Append(Format(Now, "yyyy-MM-dd HH:mm:ss") & "','")
            sb.Append(DoubleQuoteIt(Scan.OSVersion) & "','")
            sb.Append(DoubleQuoteIt(Scan.NetMac) & "','")
            sb.Append(DoubleQuoteIt(Scan.ServicePack) & "','")
            sb.Append(DoubleQuoteIt(Scan.Description) & "','")
            sb.Append(DoubleQuoteIt(Scan.Processor1) & "','")
            sb.Append(DoubleQuoteIt(Scan.CoreCount) & "','")
            sb.Append(DoubleQuoteIt(Scan.PhysicalMemory) & "','")
            sb.Append(DoubleQuoteIt(Scan.FreePhysicalMemory) & "','")
            sb.Append(DoubleQuoteIt(Scan.FreeSpaceInPagingFiles) & "','")
            sb.Append(DoubleQuoteIt(Scan.FreeVirtualMemory) & "')")
            SingleCommand(sb.ToString, Scan.Computer)

            AssetCommand("delete from Software where softcomputer='" & DoubleQuoteIt(Scan.Computer) & "'", Scan)
            AssetCommand("delete from Services where servcomputer='" & DoubleQuoteIt(Scan.Computer) & "'", Scan)

            GetLinuxDetails = Scan

        Catch ex As Exception
        End Try
    End Function

    Private Function GetLinuxProcessors(IPAddress As String, Community As String) As LinuxProcessors
        GetLinuxProcessors = New LinuxProcessors

        Dim ProcessorCount As Integer
        Dim ProcessorName As String = ""
        Dim ProcessorIndex As Integer

        Dim SnmpResult As modSNMPWalk.SNMPWalkResult
        Dim SNMPWalkCollection As ArrayList

        ProcessorCount = 0

        Try

            'hrDeviceType
            SNMPWalkCollection = modSNMPWalk.SNMPWalkStart("1.3.6.1.2.1.25.3.2.1.3", Community, IPAddress) 'hrDeviceType
            For Each SnmpResult In SNMPWalkCollection
                If SnmpResult.ReturnValue.Length > 0 Then
                    If ProcessorName.Length = 0 Then
                        ProcessorName = SnmpResult.ReturnValue
                        ProcessorCount = 1
                    Else
                        If ProcessorName = SnmpResult.ReturnValue Then ProcessorCount += 1
                    End If
                End If
            Next
            GetLinuxProcessors.CoreCount = ProcessorCount
            GetLinuxProcessors.Name = ProcessorName

        Catch ex As Exception
        End Try
    End Function
    Private Function GetMacAddress(IPAddress As String, Community As String) As String
        Dim SnmpResult As modSNMPWalk.SNMPWalkResult
        Dim SNMPWalkCollection As ArrayList
        Dim EthernetName As String
        GetMacAddress = ""
        Try

            SNMPWalkCollection = modSNMPWalk.SNMPWalkStart("1.3.6.1.2.1.2.2.1.6", Community, IPAddress)
            For Each SnmpResult In SNMPWalkCollection
                If SnmpResult.ReturnValue.Length > 0 Then
                    'get the ethernet name for interface index
                    'extract the index from the current oid
                    EthernetName = GetSNMPResponse(IPAddress, Community, "1.3.6.1.2.1.2.2.1.2." & GetLastPartOfOID(SnmpResult.ReturnOID), False).ReturnValue
                    GetMacAddress = SnmpResult.ReturnValue
                    Exit For
                End If

            Next

        Catch ex As Exception
        End Try
    End Function

    Private Function ConvertTicksToUptime(Ticks As Int64) As String
        ConvertTicksToUptime = ""
        Dim t As Long
        Dim ld, lh, lm, ls As Int16
        Try
            t = Ticks / 100
            ld = Int(t / 86400)
            If ld > 0 Then t = t - (ld * 86400)
            lh = Int(t / 3600)
            If lh > 0 Then t = t - (lh * 3600)
            lm = Int(t / 60)
            If lm > 0 Then t = t - (lm * 60)
            ls = Int(t)
            ConvertTicksToUptime = ld & " Days, " & lh & " Hours, " & lm & " Minutes, " & ls & " Seconds"

        Catch ex As Exception
        End Try
    End Function

    Private Function GetLastPartOfOID(OID As String) As String
        GetLastPartOfOID = Nothing
        Try
            Dim oidParts() As String = Split(OID, ".")
            GetLastPartOfOID = oidParts(oidParts.Length - 1)
        Catch ex As Exception
        End Try
    End Function

End Module
