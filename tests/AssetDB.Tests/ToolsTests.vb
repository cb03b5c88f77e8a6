Imports System.IO
Imports System.Threading.Tasks
Imports Xunit

' The software report, the deployment step editor, SNMP decoding and the trace, against the SQL Server stand-in
' (127.0.0.1, sa) with the settings the database wizard records.
<Collection("AssetDB database")>
Public Class ToolsTests

    Public Sub New()
        UseTestDatabase()
    End Sub

    ' Three computers with one program, two licences; a program hidden from reports is left out; the filter keeps
    ' only the programs named in it, on the computers the main window's filter names. A list without its last "^"
    ' still gives the operating system its own row on the computer's page.
    <Fact>
    Public Sub SoftwareReportCountsInstallsAgainstLicences()
        Dim Temp As String = Environ("TEMP")
        Environment.SetEnvironmentVariable("Temp", Temp)
        SingleCommand("Delete from Asset where Computer like 'SWRPT-%'")
        SingleCommand("Delete from Software where SoftComputer like 'SWRPT-%'")
        SingleCommand("Delete from SoftwareList where SoftwareName like 'SwRpt %'")
        For i As Integer = 1 To 3
            SingleCommand("Insert into Asset (Computer, OS) values ('SWRPT-PC" & i & "', 'Windows 10')")
            SingleCommand("Insert into Software (SoftComputer, Software) values ('SWRPT-PC" & i & "', 'SwRpt Editor§1.0§C:\Editor§§§^SwRpt Hidden§§§§§" & If(i < 3, "^", "") & "')")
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
        Assert.Contains("<tr><td align=""left"">Windows 10 </td>", File.ReadAllText(Path.Combine(Temp, "CSAssetDB", "SWRPT-PC3.html")))

        ' The main window's computer filter holds for each of several software names.
        Formx.txtFilter.Text = "SWRPT-PC2"
        ReportSoftware("SwRpt Hidden;SwRpt Editor")
        Dim Computers As String = File.ReadAllText(Path.Combine(Temp, "CSAssetDB", "ComputerList.html"))
        Assert.Contains("SWRPT-PC2", Computers)
        Assert.DoesNotContain("SWRPT-PC1", Computers)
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

    ' Up arrow moves the selected step of a package up; in Add Host (Ping Monitor) a new name clears the address.
    <Fact>
    Public Sub StepKeysAndHostNameHandlersAreJoined()
        Dim Package As String = "Arrow key package"
        SingleCommand("Delete from SoftwareDeployment where PackageName = '" & Package & "'")
        SingleCommand("Insert into SoftwareDeployment (PackageName, StepOrder, StepType) Values ('" & Package & "', 1, 'Copy File')")
        SingleCommand("Insert into SoftwareDeployment (PackageName, StepOrder, StepType) Values ('" & Package & "', 2, 'Run Program (Local)')")
        Dim Deployment As New frmSoftwareDeployment
        Deployment.Show()
        Deployment.lvwPackages.FindItemWithText(Package).Selected = True
        Deployment.lvwSteps.Items(1).Selected = True

        GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Deployment.lvwSteps, {New KeyEventArgs(Keys.Up)})

        Assert.Equal("Run Program (Local)", GetSQLField("Select StepType from SoftwareDeployment where PackageName = '" & Package & "' and StepOrder = 1"))
        Assert.Equal("Run Program (Local)", Deployment.lvwSteps.Items(0).SubItems(1).Text)
        Deployment.Close()

        Dim AddHost As New frmAddHost
        AddHost.txtIPAddress.Text = "127.0.0.1"
        AddHost.txtHostName.Text = "pc02"
        Assert.Equal("", AddHost.txtIPAddress.Text)
        AddHost.Dispose()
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

    ' The same reply whose declared length ends inside its OID is decoded as far as it goes, and the decoding ends.
    <Fact>
    Public Sub SnmpReplyCutShortInItsOidEnds()
        Dim Packet As Byte() = {&H30, &H1E, 2, 1, 0, 4, 6, 112, 117, 98, 108, 105, 99, &HA2, &H20, 2, 2, &H6C, &H5E, 2, 1, 0, 2, 1, 0,
                                &H30, &H14, &H30, &H12, 6, 8, &H2B, 6, 1, 2, 1, 1, 5, 0, 4, 6, 109, 121, 104, 111, 115, 116}
        Array.Resize(Packet, 4097)

        Dim Parse As Task(Of SNMPWalkResult) = Task.Run(Function() ParseSNMPPacket(Packet))

        Assert.True(Parse.Wait(5000))
        Assert.StartsWith("1.3.6", Parse.Result.ReturnOID)
    End Sub

    ' A computer with no IP address recorded, asked first, gets an empty answer instead of a query that never ends.
    <Fact>
    Public Sub SnmpQueryWithoutAnAddressEnds()
        GetType(SNMPWalkResult).Assembly.GetType("AssetDB.modGetSNMPResponse").GetField("LocalIP", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, Nothing)

        Dim Ask As Task(Of String) = Task.Run(Function() GetSNMPContact("", "public"))

        Assert.True(Ask.Wait(10000))
        Assert.True(String.IsNullOrEmpty(Ask.Result))
    End Sub

    ' Debian's snmpd on 127.0.0.5 answers a request whose community is 8 characters long.
    <Fact>
    Public Sub SnmpAgentAnswersACommunityOfEightCharacters()
        Dim Conf As String = Path.Combine(Environ("TEMP"), "snmpd-v3secret.conf")
        File.WriteAllText(Conf, "rocommunity v3secret default" & vbLf & "sysContact admin@example.test" & vbLf & "sysLocation Lab 1" & vbLf)
        Using Agent As Process = Process.Start("/usr/sbin/snmpd", "-f -Lf /dev/null -C -c " & Conf & " udp:127.0.0.5:161")
            Try
                Dim Contact As String = ""
                Dim Until As Date = Now.AddSeconds(10)
                Do While Contact = "" And Now < Until
                    ' A request the agent drops is waited on for five seconds, so each try runs on a thread of its own.
                    Dim Ask As Task(Of String) = Task.Run(Function() GetSNMPContact("127.0.0.5", "v3secret"))
                    If Not Ask.Wait(3000) Then Exit Do
                    Contact = Ask.Result
                Loop

                Assert.Equal("admin@example.test", Contact)
                Assert.Equal("Lab 1", GetSNMPLocation("127.0.0.5", "v3secret"))
                ' A sub-identifier over 16383 takes three bytes; the agent answers a Get Next past it with ifNumber.
                Dim Beyond As Task(Of SNMPWalkResult) = Task.Run(Function() GetSNMPResponse("127.0.0.5", "v3secret", ".1.3.6.1.2.1.1.16384.0", True))
                Assert.True(Beyond.Wait(15000))
                Assert.Equal("1.3.6.1.2.1.2.1.0", Beyond.Result.ReturnOID)
                ' The agent drops a request with a community it doesn't know, and the query gives up with no answer.
                Dim Dropped As Task(Of String) = Task.Run(Function() GetSNMPContact("127.0.0.5", "unknown"))
                Assert.True(Dropped.Wait(15000))
                Assert.True(String.IsNullOrEmpty(Dropped.Result))
            Finally
                Agent.Kill()
            End Try
        End Using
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
