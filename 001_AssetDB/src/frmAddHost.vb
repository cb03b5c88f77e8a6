Option Explicit On
Imports System.Net
Imports Microsoft.Win32

Public Class frmAddHost
    Private Sub cmdResolve_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdResolve.Click
        ' An empty name leaves both boxes unchanged.
        If txtHostName.Text.Length = 0 Then Exit Sub
        Me.Cursor = Cursors.WaitCursor
        Try
            ' This can also rewrite the host name box with the full host name.
            txtIPAddress.Text = GetIPAddress(txtHostName.Text)
        Catch ex As Exception
        End Try
        Me.Cursor = Cursors.Default
    End Sub
    Private Function GetIPAddress(ByVal Computer As String) As String
        If AlreadyIsIPAddress(Computer) = True Then
            Return Computer
        Else
            'Hmm, it's not already an IP Address; maybe we can resolve it.
            Dim strTemp As String = ""
            Dim objAddress As System.Net.IPAddress
            Try
                Dim objEntry As System.Net.IPHostEntry = Net.Dns.GetHostEntry(Computer)
                ' The last IPv4 address in the list wins. If there is none, or the lookup throws,
                ' an empty string is returned and the error text is shown in the status bar.
                For Each objAddress In objEntry.AddressList
                    'Next we check to see if it's IPV4 or IPV6
                    If objAddress.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then
                        strTemp = objAddress.ToString
                        'Update the Hostname to the FQDN
                        txtHostName.Text = UpdateHostname(Computer)
                    End If
                Next
            Catch ex As Exception
                'We can not resolve the IP Address
                ToolStripStatusLabel1.Text = ex.Message
            End Try

            Return strTemp
        End If

    End Function

    Private Function UpdateHostname(ByVal Computer As String) As String
        Dim strHostname = Computer
        Try
            ' Falls back to the typed name when the lookup fails or returns an empty host name.
            strHostname = System.Net.Dns.GetHostEntry(Computer).HostName
            If strHostname.Length = 0 Then
                strHostname = Computer
            End If
        Catch ex As Exception
        End Try
        Return strHostname
    End Function
    Private Function AlreadyIsIPAddress(ByVal Computer As String) As Boolean
        On Error Resume Next
        Dim tmpReturn As Boolean = False
        If (Computer Like "*.*.*.*") = True Then
            'OK, this is an IP Address but let's check its octects
            Dim arrPart() As String
            arrPart = Split(Computer, ".")
            If UBound(arrPart) = 3 Then
                For I As Integer = 0 To 3
                    If CheckIfInteger(arrPart(I)) = False Then
                        tmpReturn = False
                        Return False
                    End If
                Next
                tmpReturn = True
                Return tmpReturn
            Else
                tmpReturn = False
                Return tmpReturn
            End If
        Else
            tmpReturn = False
            Return tmpReturn
        End If
    End Function

    Private Function CheckIfInteger(ByVal Inny As String) As Boolean
        On Error Resume Next
        Dim tempReturn As Boolean = False
        Dim intTemp As Integer
        If IsNumeric(Inny) = True Then
            intTemp = Convert.ToInt32(Inny)
        Else
            Return False
        End If
        If intTemp >= 0 And intTemp <= 255 Then
            tempReturn = True
            Return tempReturn
        Else
            tempReturn = False
            Return tempReturn
        End If
    End Function

    Private Sub txtHostName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtHostName.TextChanged
        'This clears the IP Address so if you accidently change the
        'hostname you will not make a false entry
        Try
            txtIPAddress.Text = ""
        Catch ex As Exception
        End Try
    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        Try
            'Let's clear the buffer modPingIt.PassHostname & modPingIt.PassIPAddress
            'To ensure we don't get bogus data
            modPingIt.PassHostname = ""
            modPingIt.PassIPAddress = ""
            If txtHostName.Text.Length > 0 Then
                If txtIPAddress.Text.Length > 0 Then
                    'Load the data so the form that callee this form can read it
                    modPingIt.PassHostname = txtHostName.Text
                    modPingIt.PassIPAddress = txtIPAddress.Text
                    'Clear the data on this form after handing the data to a "varible"
                    txtHostName.Text = ""
                    txtIPAddress.Text = ""
                End If
            End If
            ' Closes even when nothing was passed back.
            Me.Close()
        Catch ex As Exception
        End Try
    End Sub
    Private Sub frmAddHost_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Clears values left over from an earlier use of this dialog.
        modPingIt.PassHostname = ""
        modPingIt.PassIPAddress = ""
    End Sub
End Class
