' Asks the AssetDB Service on a remote computer to scan now, on a background thread so the caller
' does not wait. SetScanNowNewThread packs the computer name and ScanNow into a ScanNowParameters
' object whose StartCounting runs on the new thread. ScanNow pings the host for up to 2000 ms and,
' if it answers, writes ScanNow = "1" under the service's Parameters key in the remote HKLM and
' starts the service unless it is already running. Every exception is swallowed, so failures leave
' no message.
Imports System.ServiceProcess
Imports System.Net.NetworkInformation
Imports Microsoft.Win32
Imports System.Threading
Module modSetScanNow

    Public Sub SetScanNowNewThread(ByVal Computer As String)
        On Error Resume Next
        Dim newParameters As ScanNowParameters = New ScanNowParameters()
        newParameters.Computer = Computer
        newParameters.startDelegate = AddressOf ScanNow

        ' A thread start takes no arguments, so the computer name travels in the parameters
        ' object; clearing the locals below does not affect the running thread.
        Dim newThread As Thread = New Thread(AddressOf newParameters.StartCounting)
        newThread.IsBackground = True
        newThread.Start()

        newParameters = Nothing
        newThread = Nothing
    End Sub

    Public Class ScanNowParameters
        Public Computer As String
        Public startDelegate As StartCounterDelegate
        Public Sub StartCounting()
            startDelegate(Computer)
        End Sub
    End Class

    Delegate Function StartCounterDelegate(ByVal Computer As String) As Boolean

    Public Function ScanNow(ByVal Computer As String) As Boolean
        Dim mPingSender As New Ping()
        Dim mPingReply As PingReply = Nothing
        Dim mServiceController As RemoteServiceController = Nothing

        Try
            mPingReply = mPingSender.Send(Computer, 2000)
            If mPingReply.Status = IPStatus.Success Then
                Call SaveString(Computer, RegistryHive.LocalMachine, "system\currentcontrolset\services\assetdb service\parameters", "ScanNow", "1")
                mServiceController = New RemoteServiceController("AssetDB Service", Computer)
                If mServiceController.Status <> ServiceControllerStatus.Running Then
                    mServiceController.Start()
                End If
            End If

        Catch ex As Exception
        Finally
            mPingSender.Dispose()
            mPingReply = Nothing
            If Not mServiceController Is Nothing Then
                mServiceController.Close()
                mServiceController.Dispose()
            End If
        End Try
    End Function

End Module
