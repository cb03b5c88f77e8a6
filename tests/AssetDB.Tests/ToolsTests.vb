Imports System.IO
Imports Xunit

' The software report, the deployment step editor, SNMP decoding and the trace, against the SQL Server stand-in
' (127.0.0.1, sa) with the settings the database wizard records.
<Collection("AssetDB database")>
Public Class ToolsTests

    Public Sub New()
        UseTestDatabase()
    End Sub

    ' Three computers with one program, two licences; a program hidden from reports is left out; the filter keeps
    ' only the programs named in it.
    <Fact>
    Public Sub SoftwareReportCountsInstallsAgainstLicences()
        Dim Temp As String = Environ("TEMP")
        Environment.SetEnvironmentVariable("Temp", Temp)
        SingleCommand("Delete from Asset where Computer like 'SWRPT-%'")
        SingleCommand("Delete from Software where SoftComputer like 'SWRPT-%'")
        SingleCommand("Delete from SoftwareList where SoftwareName like 'SwRpt %'")
        For i As Integer = 1 To 3
            SingleCommand("Insert into Asset (Computer, OS) values ('SWRPT-PC" & i & "', 'Windows 10')")
            SingleCommand("Insert into Software (SoftComputer, Software) values ('SWRPT-PC" & i & "', 'SwRpt Editor§1.0§C:\Editor§§§^SwRpt Hidden§§§§§^')")
        Next
        SingleCommand("Insert into SoftwareList (SoftwareName, SoftwareVersion, Approval, Licenced, LicenceCount, ShowInReport, InstallCount) values ('SwRpt Editor', '1.0', 0, 1, 2, 1, 3)")
        SingleCommand("Insert into SoftwareList (SoftwareName, SoftwareVersion, Approval, Licenced, LicenceCount, ShowInReport, InstallCount) values ('SwRpt Hidden', '', 0, 0, 0, 0, 3)")
        Formx = New frmMain
        Formx.txtFilter.Text = ""

        ReportSoftware("SwRpt")

        Dim Report As String = File.ReadAllText(Path.Combine(Temp, "CSAssetDB", "ReportSoftware.html"))
        Assert.Matches("SwRpt Editor \(V:1\.0\)</a></td><td align=""right"">3</td>\s*<td align=""right"">2</td>\s*<td align=""right"" style=""color:Red"">-1</td>", Report)
        Assert.DoesNotContain("SwRpt Hidden", Report)
        Assert.DoesNotContain("Windows 10", Report)
        Assert.Contains("SWRPT-PC2", File.ReadAllText(Path.Combine(Temp, "CSAssetDB", "ComputerList.html")))
    End Sub

    ' A step saved by the step editor is read back by the deployment window's loader.
    <Fact>
    Public Sub StepSavedFromTheEditorIsListedByThePackage()
        Dim Package As String = "AddStep test package"
        SingleCommand("Delete from SoftwareDeployment where PackageName = '" & Package & "'")
        SingleCommand("Insert into SoftwareDeployment (PackageName, StepOrder) Values ('" & Package & "', 0)")
        Dim Editor As FormAddStep = Global.AssetDB.My.MyProject.Forms.FormAddStep
        Editor.PackageName = Package
        Editor.cmbStepType.Text = "Run Program (Local)"
        Editor.txtProgramDirectory.Text = "C:\Setup"
        Editor.txtExecutable.Text = "setup.exe"
        Editor.txtParameters.Text = "/quiet"
        Editor.cmdWaitForProgramCompletion.Text = "True"
        Editor.cmbLocalVisible.Text = "Minimized"
        Editor.Show()
        Editor.cmdSave.PerformClick()

        Dim Deployment As frmSoftwareDeployment = Global.AssetDB.My.MyProject.Forms.frmSoftwareDeployment
        Deployment.Show()
        Deployment.LoadPackageDetails(Package)

        Dim Item As ListViewItem = Deployment.lvwSteps.Items.Cast(Of ListViewItem).Single()
        Assert.Equal({"1", "Run Program (Local)", "C:\Setup\setup.exe /quiet", "Wait For Program Completion;Minimized"}, Item.SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text).ToArray())
        Deployment.Close()
    End Sub

    ' A GetResponse for sysName.0 ("myhost"), as a reply datagram lands in the receive buffer.
    <Fact>
    Public Sub SnmpReplyIsDecoded()
        Dim Packet As Byte() = {&H30, &H2D, 2, 1, 0, 4, 6, 112, 117, 98, 108, 105, 99, &HA2, &H20, 2, 2, &H6C, &H5E, 2, 1, 0, 2, 1, 0,
                                &H30, &H14, &H30, &H12, 6, 8, &H2B, 6, 1, 2, 1, 1, 5, 0, 4, 6, 109, 121, 104, 111, 115, 116}
        Array.Resize(Packet, 4097)

        Dim Result As SNMPWalkResult = ParseSNMPPacket(Packet)

        Assert.Equal("1.3.6.1.2.1.1.5.0", Result.ReturnOID)
        Assert.Equal("Octet String", Result.ReturnType)
        Assert.Equal("myhost", Result.ReturnValue)
    End Sub

    ' This machine's loopback answers the first hop, which ends the trace with one row.
    <Fact>
    Public Sub TraceOfLoopbackReachesItsHop()
        Dim Trace As New frmTrace
        Trace.Show()
        Trace.txtHostName.Text = "127.0.0.1"
        Trace.Button1.PerformClick()
        Dim Until As Date = Now.AddSeconds(10)
        Do Until (TraceComplete And Not Trace.Timer1.Enabled) Or Now > Until
            Application.DoEvents()
        Loop
        Threading.Thread.Sleep(500)
        Application.DoEvents()

        Assert.True(TraceComplete)
        Assert.Equal("1", Trace.lvwTrace.Items.Cast(Of ListViewItem).Single().Text)
        Assert.Equal("127.0.0.1", Trace.lvwTrace.Items(0).SubItems(1).Text)
        Trace.Close()
    End Sub

End Class
