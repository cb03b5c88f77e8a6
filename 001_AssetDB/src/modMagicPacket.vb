' Wakes a remote machine by sending a Wake-on-LAN packet to the broadcast address of its subnet.
' MagicPacket strips separators from the MAC and has CreatePacket build the bytes.
' GetBroadCastAddress computes the target from the IP and mask, and MagicPacket sends the bytes to
' it over UDP port 6300. GetBroadCastAddress relies on InvertedBinary and BinaryToDecimal to turn
' each mask octet into its host-bit complement. Every routine uses On Error Resume Next, so
' failures are skipped silently rather than reported.
Option Explicit On
Imports System
Imports Microsoft.Win32
Imports System.Net
Imports System.DirectoryServices
Imports System.Management
Imports System.Data.SqlClient
Imports System.Net.NetworkInformation
Imports System.Net.Sockets


Module modMagicPacket

    Public Sub MagicPacket(ByRef MacAddress As String, ByRef IPAddress As String, ByRef SubnetMask As String)

        On Error Resume Next

        Dim Client As UdpClient
        Dim Target As String
        Dim Port As Integer
        Dim SendBytes() As Byte

        'Removes the separators from the Mac
        MacAddress = Replace(MacAddress, ":", "")
        ' MacAddress is ByRef, so the caller's variable also loses its separators;
        ' "00-1A-2B-3C-4D-5E" becomes "001A2B3C4D5E".
        MacAddress = Replace(MacAddress, "-", "")

        'Creates a new instance of the UDPClient class
        Client = New UdpClient
        SendBytes = CreatePacket(MacAddress)

        Target = GetBroadCastAddress(IPAddress, SubnetMask)

        Port = 6300
        Client.Send(SendBytes, SendBytes.Length, Target, Port)
        Client.Close()

    End Sub

    Private Function GetBroadCastAddress(ByRef IPAddress As String, ByRef SubnetMask As String) As Object

        On Error Resume Next

        Dim lngIPAddr, lngSubnetAddr As Object
        Dim strAns As Object
        GetBroadCastAddress = ""
        strAns = ""
        Dim lngResult As Object
        Dim i As Object

        lngSubnetAddr = Split(SubnetMask, ".")
        lngIPAddr = Split(IPAddress, ".")

        For i = 0 To 3
            If lngSubnetAddr(i) <> 255 Then
                lngResult = lngSubnetAddr(i) And lngIPAddr(i)
                lngResult = lngResult Or BinaryToDecimal(InvertedBinary(CInt(lngSubnetAddr(i))))
                strAns = strAns & lngResult & "."
            Else
                strAns = strAns & lngIPAddr(i) & "."
            End If
        Next

        ' Drops the trailing dot left by the loop.
        strAns = strAns.ToString.Substring(0, strAns.ToString.Length - 1)
        GetBroadCastAddress = strAns

    End Function

    ''' <summary>
    ''' Returns the low 8 bits of lValue inverted as an 8-character string, with position 8 as the
    ''' least significant bit. It starts from all "1" and writes "0" wherever lValue has a 1 bit,
    ''' stopping once no set bits remain; 240 (11110000) gives "00001111".
    ''' </summary>
    Private Function InvertedBinary(ByVal lValue As Integer) As String

        On Error Resume Next

        Dim sBin As String      ' Function's return value
        Dim fSign As Boolean     ' Sign flag: True = Neg, False = Pos
        Dim iBit As Short        ' Bit loop counter

        fSign = lValue < 0

        ' Clear the most significant (sign) bit (ie, get ABS value)
        lValue = lValue And &H7FFFFFFF

        ' Make 8 "1" characters
        sBin = New String("1"c, 8)

        ' For each bit from most to least significant...
        For iBit = 8 To 1 Step -1
            ' If the least significant bit is set...
            If lValue And &H1 Then
                ' ...set the corresponding character
                Mid(sBin, iBit, 1) = "0"
            End If

            ' Divide by two to push the next
            ' bit into the LSB position
            lValue = lValue \ 2

            ' If there are no more set bits...
            If lValue <= 0 Then
                ' ...get out
                Exit For
            End If
        Next

        If fSign Then
            ' Set the most significant character to "0"
            Mid(sBin, 1, 1) = "0"
        End If

        ' Return the string value
        Return sBin

    End Function

    ''' <summary>
    ''' Adds the weights 128 down to 1 for each "1" in positions 1 to 8, so "00001111" gives 15; any
    ''' other character counts as 0.
    ''' </summary>
    Private Function BinaryToDecimal(ByRef Binary_Renamed As String) As Short
        On Error Resume Next
        If Mid(Binary_Renamed, 1, 1) = "1" Then
            BinaryToDecimal = BinaryToDecimal + 128
        End If
        If Mid(Binary_Renamed, 2, 1) = "1" Then
            BinaryToDecimal = BinaryToDecimal + 64
        End If
        If Mid(Binary_Renamed, 3, 1) = "1" Then
            BinaryToDecimal = BinaryToDecimal + 32
        End If
        If Mid(Binary_Renamed, 4, 1) = "1" Then
            BinaryToDecimal = BinaryToDecimal + 16
        End If
        If Mid(Binary_Renamed, 5, 1) = "1" Then
            BinaryToDecimal = BinaryToDecimal + 8
        End If
        If Mid(Binary_Renamed, 6, 1) = "1" Then
            BinaryToDecimal = BinaryToDecimal + 4
        End If
        If Mid(Binary_Renamed, 7, 1) = "1" Then
            BinaryToDecimal = BinaryToDecimal + 2
        End If
        If Mid(Binary_Renamed, 8, 1) = "1" Then
            BinaryToDecimal = BinaryToDecimal + 1
        End If
    End Function

    Private Function CreatePacket(ByRef MacAddress As String) As Byte()

        On Error Resume Next

        Dim ByteCount As Integer
        Dim D8 As Object, D9 As Byte, D10 As Byte, D11 As Byte
        Dim D12 As Byte, D13 As Byte, D14 As Byte

        ' Indexes 0 to 102 hold 103 bytes: six 0xFF bytes, then the six MAC bytes repeated 16
        ' times fill indexes 6 to 101, and the last byte stays 0 and is sent too.
        Dim Bytes(0 To 102) As Byte

        Dim i As Short
        For i = 0 To 5
            Bytes(i) = &HFF
        Next i

        ByteCount = 6
        ' Each pair of hex digits becomes one byte; a pair that cannot be parsed leaves that byte
        ' 0 because the error is skipped.
        D9 = CByte("&H" & Mid(MacAddress, 1, 2))
        D10 = CByte("&H" & Mid(MacAddress, 3, 2))
        D11 = CByte("&H" & Mid(MacAddress, 5, 2))
        D12 = CByte("&H" & Mid(MacAddress, 7, 2))
        D13 = CByte("&H" & Mid(MacAddress, 9, 2))
        D14 = CByte("&H" & Mid(MacAddress, 11, 2))

        For D8 = 1 To 16
            Bytes(ByteCount) = D9
            Bytes(ByteCount + 1) = D10
            Bytes(ByteCount + 2) = D11
            Bytes(ByteCount + 3) = D12
            Bytes(ByteCount + 4) = D13
            Bytes(ByteCount + 5) = D14
            ByteCount = ByteCount + 6
        Next D8

        CreatePacket = Bytes

    End Function

End Module
