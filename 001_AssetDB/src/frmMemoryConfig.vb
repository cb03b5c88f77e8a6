' Queries WMI on the computer named in Formx's text box and lists its memory modules and memory
' arrays as readable text in ListBox1. Load makes two passes: Win32_PhysicalMemory module
' capacities are summed in megabytes, then Win32_PhysicalMemoryArray maximum capacities are summed
' in megabytes. Label1 shows a warning when the module total is larger than the array maximum.
' Three lookup functions turn numeric codes into names and return "Unknown" for codes they do not
' list. Each pass catches its own errors and adds the message to the list, so a failed first pass
' still lets the second one run.
Imports System.Management
Public Class frmMemoryConfig
    Private Sub frmMemoryConfig_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.Cursor = Cursors.WaitCursor
        ListBox1.Items.Clear()
        ' Shows the form before the slow WMI queries start, rather than only after Load returns.
        Me.Visible = True


        Dim moc As ManagementClass
        Dim mo As ManagementObject

        ' Both totals are Integer megabytes. Each Double quotient is rounded back to Integer when
        ' it is added.
        Dim PhysicalMem_Capacity_Tot As Integer
        Dim PhysicalMem_MaxCapacity As Integer
        Dim strComputer As String = Formx.txtComputer.Text
        moc = New ManagementClass("\\" & strComputer & "\root\cimv2:Win32_PhysicalMemory")
        mo = Nothing
        Dim moInstances As ManagementObjectCollection = Nothing
        Try
            moInstances = moc.GetInstances
            For Each mo In moInstances
                ListBox1.Items.Add(mo("Tag"))
                ListBox1.Items.Add("Capacity: " & mo("Capacity") / 1024 / 1024 & " MB")
                ' For example, 8589934592 bytes / 1024 / 1024 adds 8192 to the total.
                PhysicalMem_Capacity_Tot = PhysicalMem_Capacity_Tot + mo("Capacity") / 1024 / 1024
                ListBox1.Items.Add("FormFactor: " & GetFormFactorName(mo("FormFactor")))
                ListBox1.Items.Add("TypeDetail: " & GetTypeDetailName(mo("TypeDetail")))
                ListBox1.Items.Add("-----------------------------------------")
                ListBox1.Items.Add("")
                ' Lets the form repaint and respond between modules while the enumeration blocks
                ' the UI thread.
                Application.DoEvents()
                mo.Dispose()
            Next
        Catch ex As Exception
            ' Err.Description holds the message of the exception that was just caught, so a
            ' failure shows up as a list line instead of ending Load.
            ListBox1.Items.Add(Err.Description)
        Finally
            If Not moInstances Is Nothing Then moInstances.Dispose()
            If Not mo Is Nothing Then mo.Dispose()
            If Not moc Is Nothing Then moc.Dispose()
            ' Clearing both variables lets the second pass reuse them and its own Finally checks.
            mo = Nothing
            moc = Nothing
        End Try


        moc = New ManagementClass("\\" & strComputer & "\root\cimv2:Win32_PhysicalMemoryArray")
        Try
            For Each mo In moc.GetInstances
                ' MaxCapacity is reported in kilobytes, so it is divided only once: 16777216 shows
                ' as 16384 MB.
                ListBox1.Items.Add("MaxCapacity: " & mo("MaxCapacity") / 1024 & " MB")
                PhysicalMem_MaxCapacity = PhysicalMem_MaxCapacity + mo("MaxCapacity") / 1024
                ListBox1.Items.Add("MemoryDevices: " & mo("MemoryDevices"))
                ListBox1.Items.Add("MemoryErrorCorrection: " & GetErrorCorrection(mo("MemoryErrorCorrection")))
                Application.DoEvents()
            Next
        Catch ex As Exception
            ListBox1.Items.Add(Err.Description)
        Finally
            If Not mo Is Nothing Then mo.Dispose()
            If Not moc Is Nothing Then moc.Dispose()
            mo = Nothing
            moc = Nothing
        End Try

        ' Both sides are in megabytes. If either pass failed, the totals only cover what was read
        ' before the error.
        If PhysicalMem_MaxCapacity < PhysicalMem_Capacity_Tot Then
            Label1.Text = "Current Capacity exceeds Maximum Capacity! " & vbNewLine & _
            "The maximum capacity information reported is most likely incorrect!"
        End If

        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Maps Win32_PhysicalMemory FormFactor codes 0 to 23 to package names. Any other value gives
    ''' "Unknown".
    ''' </summary>
    Private Function GetFormFactorName(ByVal x As Integer) As String
        Select Case x
            Case 0
                Return "Unknown"
            Case 1
                Return "Other"
            Case 2
                Return "SIP"
            Case 3
                Return "DIP"
            Case 4
                Return "ZIP"
            Case 5
                Return "SOJ"
            Case 6
                Return "Proprietary"
            Case 7
                Return "SIMM"
            Case 8
                Return "DIMM"
            Case 9
                Return "TSOP"
            Case 10
                Return "PGA"
            Case 11
                Return "RIMM"
            Case 12
                Return "SODIMM"
            Case 13
                Return "SRIMM"
            Case 14
                Return "SMD"
            Case 15
                Return "SSMP"
            Case 16
                Return "QFP"
            Case 17
                Return "TQFP"
            Case 18
                Return "SIOC"
            Case 19
                Return "LCC"
            Case 20
                Return "PLCC"
            Case 21
                Return "BGA"
            Case 22
                Return "FPBGA"
            Case 23
                Return "LGA"
            Case Else
                Return "Unknown"
        End Select
    End Function


    ''' <summary>
    ''' Matches only single flag values. A combined value such as 640 (128 + 512) falls to Case Else
    ''' and returns "Unknown" rather than both names.
    ''' </summary>
    Public Function GetTypeDetailName(ByVal x As Integer) As String
        Select Case x
            Case 1
                Return "Reserved"
            Case 2
                Return "Other"
            Case 4
                Return "Unknown"
            Case 8
                Return "Fast-Paged"
            Case 16
                Return "Static Column"
            Case 32
                Return "Psuedo-Static"
            Case 64
                Return "RAMBUS"
            Case 128
                Return "Synchronous"
            Case 256
                Return "CMOS"
            Case 512
                Return "EDO"
            Case 1024
                Return "Window DRAM"
            Case 2048
                Return "Cache DRAM"
            Case 4096
                Return "Non-volatile"
            Case Else
                Return "Unknown"
        End Select
    End Function


    ''' <summary>
    ''' Maps MemoryErrorCorrection codes 0 to 7. Any other value gives "Unknown", the same text as
    ''' code 2.
    ''' </summary>
    Private Function GetErrorCorrection(ByVal x As Integer) As String
        Select Case x
            Case 0
                Return "Reserved"
            Case 1
                Return "Other"
            Case 2
                Return "Unknown"
            Case 3
                Return "None"
            Case 4
                Return "Parity"
            Case 5
                Return "Single-bit ECC"
            Case 6
                Return "Multi-bit ECC"
            Case 7
                Return "CRC"
            Case Else
            Return "Unknown"
        End Select
    End Function

End Class
