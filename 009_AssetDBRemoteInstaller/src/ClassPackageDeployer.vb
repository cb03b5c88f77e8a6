Imports System.Management
Imports System.Net.NetworkInformation
Imports System.ServiceProcess
Imports Microsoft.Win32

Public Class ClassPackageDeployer

    Structure Method
        Dim PackageName As String
        Dim [Type] As String
        Dim DirectoryPath As String
        Dim WorkingDirectory As String
        Dim FileSource As String
        Dim FileDestination As String
        Dim FileName As String
        Dim Arguments As String
        Dim [Domain] As String
        Dim UserName As String
        Dim Password As String
        Dim RegistryHive As String
        Dim RegistrySubKey As String
        Dim RegistryItem As String
        Dim RegistryValue As String
        Dim RegistryValueTye As String
        Dim StepOrder As Integer
        Dim WaitForProgramCompletion As Boolean
        Dim WindowStyle As ProcessWindowStyle
    End Structure

    Structure Package
        Dim PackageName As String
        Dim Methods() As Method
    End Structure

    'Raised for each step. LightBlue while running; the last event is LightGreen (all steps done),
    'LightSalmon (a step failed) or LightPink (stopped because a user is logged on)
    Public Event Progress(ByVal Computer As String, ByVal Text As String, ByVal BackColour As System.Drawing.Color)

    Public Computer As String
    Public xPackage As Package

    Private WithEvents Directories As New ClassDirectory
    Private WithEvents FileCopier As New ClassCopyFile

    ''' <summary>
    ''' Runs the steps of xPackage on Computer in StepOrder and stops at the first step that fails.
    ''' FullComplete is set at the end in every case. State is not used.
    ''' </summary>
    Public Sub RunPackage(ByVal State As Object)
        Try
            RaiseEvent Progress(Computer, "Pinging Computer", Color.LightBlue)
            Dim IPAddress As String = Net.Dns.GetHostAddresses(Computer)(0).ToString
            Dim Reply As PingReply = New Ping().Send(IPAddress, 2000)
            If Reply.Status <> IPStatus.Success Then Throw New Exception("Computer did not respond to ping : " & Reply.Status.ToString)
            CheckComputerName(Computer, IPAddress)
            If xPackage.Methods Is Nothing Then Throw New Exception("Package has no steps")

            ' The package's reader lists the steps by StepOrder.
            For Each ThisStep As Method In xPackage.Methods
                If RunMethod(ThisStep) = False Then Exit Sub
            Next
            RaiseEvent Progress(Computer, "Package installed successfully", Color.LightGreen)
        Catch ex As Exception
            RaiseEvent Progress(Computer, ex.Message, Color.LightSalmon)
        Finally
            FullComplete = True
        End Try
    End Sub

    ''' <summary>
    ''' Runs one step. Returns False when the package must stop without an error; an error is thrown.
    ''' Paths on the computer are relative to \\Computer\ (for example "C$\Program Files\App").
    ''' </summary>
    Private Function RunMethod(ByVal M As Method) As Boolean
        Dim Remote As String = "\\" & Computer & "\"
        Select Case M.Type
            Case "Stop if a user is logged on"
                RaiseEvent Progress(Computer, "Checking for a logged on user", Color.LightBlue)
                For Each obj As ManagementObject In New ManagementClass(Remote & "root\cimv2:Win32_ComputerSystem").GetInstances
                    If CStr(obj("UserName")) <> "" Then
                        RaiseEvent Progress(Computer, "User logged on : " & obj("UserName"), Color.LightPink)
                        Return False
                    End If
                Next

            Case "Rescan using AssetDB Service"
                RaiseEvent Progress(Computer, "Rescan using AssetDB Service", Color.LightBlue)
                RemoteRegistryKey.OpenRemoteBaseKey(RegistryHive.LocalMachine, Computer).CreateSubKey("SYSTEM\CurrentControlSet\Services\AssetDB Service\Parameters").SetValue("ScanNow", "1")
                StartService("AssetDB Service")

            Case "Set Registry Key"
                RaiseEvent Progress(Computer, "Setting Registry Key : " & M.RegistryHive & "\" & M.RegistrySubKey & "\" & M.RegistryItem & " = " & M.RegistryValue, Color.LightBlue)
                'The type is a RegistryValueKind name; a multi string is split at ";" and binary is hex
                Dim Kind As RegistryValueKind = RegistryValueKind.String
                If M.RegistryValueTye <> "" Then Kind = [Enum].Parse(GetType(RegistryValueKind), M.RegistryValueTye, True)
                Dim Value As Object = M.RegistryValue
                If Kind = RegistryValueKind.DWord Then Value = CInt(M.RegistryValue)
                If Kind = RegistryValueKind.QWord Then Value = CLng(M.RegistryValue)
                If Kind = RegistryValueKind.MultiString Then Value = Split(M.RegistryValue, ";")
                If Kind = RegistryValueKind.Binary Then
                    Dim Bytes(Len(M.RegistryValue) \ 2 - 1) As Byte
                    For i As Integer = 0 To UBound(Bytes)
                        Bytes(i) = Convert.ToByte(M.RegistryValue.Substring(i * 2, 2), 16)
                    Next
                    Value = Bytes
                End If
                Dim Key As RegistryKey = RemoteRegistryKey.OpenRemoteBaseKey(GetHive(M.RegistryHive), Computer).CreateSubKey(M.RegistrySubKey)
                Key.SetValue(M.RegistryItem, Value, Kind)
                Key.Close()

            Case "Delete Registry Subkey Tree"
                RaiseEvent Progress(Computer, "Deleting Registry Subkey Tree : " & M.RegistryHive & "\" & M.RegistrySubKey, Color.LightBlue)
                RemoteRegistryKey.OpenRemoteBaseKey(GetHive(M.RegistryHive), Computer).DeleteSubKeyTree(M.RegistrySubKey, False)

            Case "Stop Remote Running Program", "Stop Remote Running Process(es)"
                RaiseEvent Progress(Computer, "Stopping Process(es) : " & M.FileName, Color.LightBlue)
                For Each obj As ManagementObject In New ManagementClass(Remote & "root\cimv2:Win32_Process").GetInstances
                    If LCase(obj("Name")) = LCase(M.FileName) Then obj.InvokeMethod("Terminate", New Object() {0})
                Next

            Case "Stop Remote Service"
                RaiseEvent Progress(Computer, "Stopping Service : " & M.Arguments, Color.LightBlue)
                Dim Service As New RemoteServiceController(M.Arguments, Computer)
                If Service.Status <> ServiceControllerStatus.Stopped Then Service.Stop()
                WaitForStatus(Service, ServiceControllerStatus.Stopped, 60)

            Case "Delete Remote Service"
                RaiseEvent Progress(Computer, "Deleting Service : " & M.Arguments, Color.LightBlue)
                DeleteService(M.Arguments)

            Case "Start Remote Service"
                RaiseEvent Progress(Computer, "Starting Service : " & M.Arguments, Color.LightBlue)
                StartService(M.Arguments)

            Case "Create Directory"
                RaiseEvent Progress(Computer, "Creating Directory : " & Remote & M.DirectoryPath, Color.LightBlue)
                CreateDirectory(Remote & M.DirectoryPath)

            Case "Delete Directory"
                Directories.DeleteDirectory(Computer, Remote & M.DirectoryPath)

            Case "Copy Directory"
                'The step keeps its sub folders flag in WaitForProgramCompletion
                Directories.CopyDirectory(Computer, M.FileSource, M.FileDestination, M.WaitForProgramCompletion)

            Case "Copy File"
                RaiseEvent Progress(Computer, "Copying File : " & M.FileSource & " : " & Remote & M.FileDestination, Color.LightBlue)
                FileCopier.Computer = Computer
                FileCopier.FileSource = M.FileSource
                FileCopier.FileDestination = Remote & M.FileDestination
                FileCopier.CopyFile()

            Case "Delete File"
                RaiseEvent Progress(Computer, "Deleting File : " & Remote & M.FileDestination, Color.LightBlue)
                DeleteFile(Remote & M.FileDestination)

            Case "Run Program (Local)"
                Dim Info As New ProcessStartInfo(M.FileName, M.Arguments)
                Info.WorkingDirectory = Environment.ExpandEnvironmentVariables(M.WorkingDirectory)
                If Info.WorkingDirectory.Length > 0 Then Info.FileName = Info.WorkingDirectory & "\" & M.FileName
                Info.WindowStyle = M.WindowStyle
                Info.UseShellExecute = False
                RaiseEvent Progress(Computer, "Starting Program : " & Info.FileName & " " & M.Arguments, Color.LightBlue)
                Dim Prc As Process = Process.Start(Info)
                RaiseEvent Progress(Computer, "This program was started with a process ID of : " & Prc.Id, Color.LightBlue)
                If M.WaitForProgramCompletion Then
                    Prc.WaitForExit()
                    RaiseEvent Progress(Computer, "Program has completed with return code : " & Prc.ExitCode, Color.LightBlue)
                End If

            Case "Run Program (Service)"
                'A temporary service on the computer runs the program under the step's account
                Dim Name As String = "AssetDB Remote Install " & M.StepOrder
                RaiseEvent Progress(Computer, "Creating Service : " & Name & " : " & M.WorkingDirectory & "\" & M.FileName & " " & M.Arguments, Color.LightBlue)
                Dim Services As New ManagementClass(Remote & "root\cimv2:Win32_Service")
                Dim InParams As ManagementBaseObject = Services.GetMethodParameters("Create")
                InParams("Name") = Name
                InParams("DisplayName") = Name
                InParams("PathName") = M.WorkingDirectory & "\" & M.FileName & " " & M.Arguments
                InParams("ServiceType") = 16
                InParams("ErrorControl") = 0
                InParams("StartMode") = "Manual"
                InParams("DesktopInteract") = False
                If M.UserName <> "" Then
                    InParams("StartName") = M.Domain & "\" & M.UserName
                    InParams("StartPassword") = M.Password
                End If
                Dim Result As ManagementBaseObject = Services.InvokeMethod("Create", InParams, Nothing)
                If CInt(Result("ReturnValue")) <> 0 Then Throw New Exception("Error creating service : " & Result("ReturnValue"))
                StartService(Name)
                If M.WaitForProgramCompletion Then
                    Dim Service As New RemoteServiceController(Name, Computer)
                    WaitForStatus(Service, ServiceControllerStatus.Stopped, Integer.MaxValue)
                    RaiseEvent Progress(Computer, "Program has completed", Color.LightBlue)
                End If
                DeleteService(Name)

            Case "Run Program (WMI)"
                RaiseEvent Progress(Computer, "Connecting to WMI", Color.LightBlue)
                Dim Processes As New ManagementClass(Remote & "root\cimv2:Win32_Process")
                Dim InParams As ManagementBaseObject = Processes.GetMethodParameters("Create")
                InParams("CommandLine") = Trim(M.FileName & " " & M.Arguments)
                If M.WorkingDirectory <> "" Then InParams("CurrentDirectory") = M.WorkingDirectory
                RaiseEvent Progress(Computer, "Starting Program : " & InParams("CommandLine"), Color.LightBlue)
                Dim Result As ManagementBaseObject = Processes.InvokeMethod("Create", InParams, Nothing)
                If CInt(Result("ReturnValue")) <> 0 Then Throw New Exception("Error starting program : " & Result("ReturnValue"))
                RaiseEvent Progress(Computer, "This program was started with a process ID of : " & Result("ProcessId"), Color.LightBlue)
                If M.WaitForProgramCompletion Then
                    Dim Running As Boolean = True
                    Do While Running
                        Running = False
                        For Each P As ManagementObject In Processes.GetInstances
                            If CStr(P("ProcessId")) = CStr(Result("ProcessId")) Then Running = True
                        Next
                        If Running Then Threading.Thread.Sleep(1000)
                    Loop
                    RaiseEvent Progress(Computer, "Program has completed", Color.LightBlue)
                End If

            Case Else
                Throw New Exception("Unknown step type : " & M.Type)
        End Select
        Return True
    End Function

    ''' <summary>
    ''' "HKEY_LOCAL_MACHINE" or "LocalMachine" give RegistryHive.LocalMachine, and so on.
    ''' </summary>
    Private Function GetHive(ByVal Hive As String) As RegistryHive
        Return [Enum].Parse(GetType(RegistryHive), Replace(Replace(Hive, "HKEY_", ""), "_", ""), True)
    End Function

    Private Sub StartService(ByVal Name As String)
        Dim Service As New RemoteServiceController(Name, Computer)
        If Service.Status <> ServiceControllerStatus.Running Then Service.Start()
        WaitForStatus(Service, ServiceControllerStatus.Running, 60)
    End Sub

    Private Sub WaitForStatus(ByVal Service As RemoteServiceController, ByVal Status As ServiceControllerStatus, ByVal Seconds As Integer)
        For Second As Integer = 1 To Seconds
            If Service.Status = Status Then Exit Sub
            Threading.Thread.Sleep(1000)
        Next
        Throw New Exception("Service " & Service.ServiceName & " is not " & Status.ToString & " after " & Seconds & " seconds")
    End Sub

    Private Sub DeleteService(ByVal Name As String)
        For Each obj As ManagementObject In New ManagementClass("\\" & Computer & "\root\cimv2:Win32_Service").GetInstances
            If LCase(obj("Name")) = LCase(Name) Then
                Dim ReturnValue As Integer = obj.InvokeMethod("Delete", Nothing)
                If ReturnValue <> 0 Then Throw New Exception("Error deleting service " & Name & " : " & ReturnValue)
            End If
        Next
    End Sub

    Private Sub Directories_DirectoryProgress(ByVal Computer As String, ByVal Text As String, ByVal BackColour As System.Drawing.Color) Handles Directories.DirectoryProgress
        RaiseEvent Progress(Computer, Text, BackColour)
    End Sub

    Private Sub FileCopier_PercentChanged(ByVal Computer As String, ByVal EventText As String, ByVal Percent As Double) Handles FileCopier.PercentChanged
        If EventText = "Copying file" Then
            RaiseEvent Progress(Computer, "Copying file : " & Format(Percent, "00") & "%", Color.LightBlue)
        Else
            RaiseEvent Progress(Computer, EventText, Color.LightBlue)
        End If
    End Sub

End Class
