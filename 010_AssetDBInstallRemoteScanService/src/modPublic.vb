' Sends one scan's progress for a computer to another window by setting that window's text. The
' computer name, progress text and colour are packed into a single string, and no error ever
' reaches the caller.
Option Strict Off
Option Explicit On

Imports Microsoft.Win32
Imports LVB = AssetDB___Install_Remote_Scan_Service.My.MySettings


Module modPublic

    Private Const WM_SETTEXT As Short = &HC

    Private Declare Function SendMessage Lib "user32.dll" Alias "SendMessageA" _
            (ByVal hwnd As Integer, _
             ByVal Msg As Integer, _
             ByRef wParam As Integer, _
             ByVal lpWindowName As String) As Integer


    Public ListWindows As Integer


    Public Sub ProgRep(ByRef ListWindows As Integer, ByRef Computer As String, ByRef Progress As String, ByVal BackColour As System.Drawing.Color)

        Try

            ' Comparing an Integer with Nothing compares it with 0, so a zero handle means no send
            ' is attempted.
            If Not ListWindows = Nothing Then
                ' The colour goes as its signed ARGB integer, so green arrives as
                ' "PC1Ð50%Ð-16711936", and the receiver must split on the separator.
                Call SendMessage(ListWindows, WM_SETTEXT, 0, Computer & "Ð" & Progress & "Ð" & BackColour.ToArgb)
            End If

        Catch ex As Exception

        End Try

    End Sub

End Module
