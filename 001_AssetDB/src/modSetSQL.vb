' Writes the shared connect string into a remote computer's AssetDB Service registry parameters
' and restarts that service if it is running, all on a background thread. SetSQLRegNewThread
' stores the computer name and SQLNow in a ScanNowParameters object, and the new thread calls that
' object's StartCounting. SQLNow pings first with a 2-second timeout and returns False on any
' exception.
Imports System.Net.NetworkInformation
Imports System.ServiceProcess
Imports System.Threading
Imports Microsoft.Win32
Module modSetSQL
    Public Sub SetSQLRegNewThread(ByVal Computer As String)
        On Error Resume Next
        Dim ScanNowParam As ScanNowParameters = New ScanNowParameters
        ScanNowParam.Computer = Computer
        ScanNowParam.startDelegate = New StartCounterDelegate(AddressOf SQLNow)

        Dim t As Thread = New Thread(AddressOf ScanNowParam.StartCounting)
        ' As a background thread it does not keep the process alive, and SQLNow's Boolean result
        ' is discarded.
        t.IsBackground = True
        t.Start()
        ScanNowParam = Nothing
        t = Nothing
    End Sub

    Public Function SQLNow(ByVal Computer As String) As Boolean
        Dim p As Ping = New Ping()
        Dim r As PingReply = Nothing

        Dim WinServ As RemoteServiceController = Nothing
        Try
            r = p.Send(Computer, 2000)
            ' The registry is written only after a successful reply; otherwise the function
            ' returns its default False.
            If r.Status = IPStatus.Success Then
                modRegistry.SaveString(Computer, RegistryHive.LocalMachine, "system\currentcontrolset\services\assetdb service\parameters", _
                    "ConnectString", modPublicVariables.ConnectString)

                WinServ = New System.ServiceProcess.RemoteServiceController("AssetDB Service", Computer)

                ' Only a running service is restarted; a stopped service stays stopped, yet the
                ' function still returns True.
                If WinServ.Status = ServiceControllerStatus.Running Then
                    WinServ.Stop()
                    ' Stop returns before the service has stopped, so wait until it reports
                    ' stopped before Start.
                    WinServ.WaitForStatus(ServiceControllerStatus.Stopped)
                    WinServ.Start()
                End If
                SQLNow = True
            End If
        Catch ex As Exception
            SQLNow = False
        Finally
            p.Dispose()
            r = Nothing
            If Not WinServ Is Nothing Then
                WinServ.Close()
                WinServ.Dispose()
            End If
        End Try
    End Function

    Public Class ScanNowParameters
        Public Computer As String
        Public startDelegate As StartCounterDelegate

        Public Sub StartCounting()
            startDelegate.Invoke(Computer)
        End Sub
    End Class

    ''' <summary>
    ''' Its signature matches SQLNow, so ScanNowParameters can carry SQLNow to the thread.
    ''' </summary>
    Public Delegate Function StartCounterDelegate(ByVal Computer As String) As Boolean
End Module
