Imports System.Management
Module modRunProgram

    ''' <summary>
    ''' Starts CommandLine on Computer through WMI Win32_Process.Create and shows the outcome in Status.
    ''' </summary>
    Public Sub RunProgram(ByVal CommandLine As String, ByVal Computer As String, ByVal Status As ToolStripStatusLabel)
        Dim oClass As ManagementClass = Nothing
        Try
            Status.Text = "Running " & CommandLine & " on " & Computer
            Application.DoEvents()
            oClass = New ManagementClass("\\" & Computer & "\root\cimv2:Win32_Process")
            Dim oInParams As ManagementBaseObject = oClass.GetMethodParameters("Create")
            oInParams("CommandLine") = CommandLine
            Dim oOutParams As ManagementBaseObject = oClass.InvokeMethod("Create", oInParams, Nothing)
            If CInt(oOutParams("ReturnValue")) = 0 Then
                Status.Text = "Started " & CommandLine & " on " & Computer & " (process " & oOutParams("ProcessId") & ")"
            Else
                Status.Text = "Unable to start " & CommandLine & " on " & Computer & " : " & oOutParams("ReturnValue")
            End If
        Catch ex As Exception
            Status.Text = "Unable to start " & CommandLine & " on " & Computer & " : " & ex.Message
        Finally
            If oClass IsNot Nothing Then oClass.Dispose()
        End Try
    End Sub

End Module
