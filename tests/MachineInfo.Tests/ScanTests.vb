Imports System.Data.SqlClient
Imports System.Reflection
Imports MachineInfo
Imports Xunit

' The scan behind the licence gate, on ScanDetails set up as ScanComputer sets them, against the SQL Server stand-in
' and the stand-in host tests/hosts/mihost1.host (127.0.0.4 mihost1.mi.test in /etc/hosts).
<Collection("MachineInfo database")>
Public Class ScanTests

    Private Const Host As String = "MIHOST1.MI.TEST"

    Public Sub New()
        modPublic.ConnectString = "Data Source=127.0.0.1;Initial Catalog=CompulsionAsset;User Id=sa;Password=AssetDB1!;"
    End Sub

    Private Shared Function Field(ByVal SQL As String) As String
        Using Conn As New SqlConnection(modPublic.ConnectString)
            Conn.Open()
            Dim Value As Object = New SqlCommand(SQL, Conn).ExecuteScalar()
            Return If(Value Is Nothing OrElse Value Is DBNull.Value, Nothing, CStr(Value))
        End Using
    End Function

    Private Shared Sub Exec(ByVal SQL As String)
        Using Conn As New SqlConnection(modPublic.ConnectString)
            Conn.Open()
            Dim Command As New SqlCommand(SQL, Conn)
            Command.ExecuteNonQuery()
        End Using
    End Sub

    Private Shared Function Scanner(ByVal Name As String, ParamArray Args() As Object) As Object
        Return GetType(ScanDetails).DeclaringType.GetMethod(Name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Static).Invoke(Nothing, Args)
    End Function

    Private Shared Function ScanOf(ByVal Computer As String, ByVal IPAddress As String) As ScanDetails
        Dim Scan As New ScanDetails
        Scan.Computer = Computer
        Scan.IPAddress = IPAddress
        Scan.UserName = ""
        Scan.OperatingSystem = ""
        Scan.RegistryAccess = True
        Scan.WMIAccess = True
        Return Scan
    End Function

    <Fact>
    Public Sub NormalScanWritesTheHostsAssetRowDrivesAndSoftware()
        For Each Table As String In {"Asset where Computer", "DriveHistory where DriveComputer", "ComputerSoftware where Computer", "Software where SoftComputer"}
            Exec("Delete from " & Table & "='" & Host & "'")
        Next
        modPublic.SoftwareComplete = False

        Scanner("NormalScan", ScanOf(Host, "127.0.0.4"), CShort(0))
        Dim Until As Date = Now.AddSeconds(60)
        Do Until modPublic.SoftwareComplete OrElse Now > Until
            Threading.Thread.Sleep(200)
        Loop

        Assert.Equal("Contoso Systems", Field("Select Manufacturer from Asset where Computer='" & Host & "'"))
        Assert.Equal("Contoso Core i5 3.0GHz", Field("Select Processor1 from Asset where Computer='" & Host & "'"))
        Assert.Contains("~Manufacturer changed from nothing To Contoso Systems^", Field("Select History from Asset where Computer='" & Host & "'"))
        Assert.Equal("51200", Field("Select [Free] from DriveHistory where DiskComputer='" & Host & "~C'"))
        Assert.EndsWith(Format(Now, "yyyy/MM/dd") & ",51200", Field("Select History from DriveHistory where DiskComputer='" & Host & "~C'"))
        Assert.Equal("1", Field("Select count(*) from ComputerSoftware C INNER JOIN SoftwareList L ON L.SoftwareInt = C.Software where C.Computer='" & Host & "' and L.SoftwareName='Contoso Editor'"))
        Assert.Equal("1", Field("Select count(*) from ComputerSoftware C INNER JOIN SoftwareList L ON L.SoftwareInt = C.Software where C.Computer='" & Host & "' and L.SoftwareName='Contoso Runtime'"))
    End Sub

    ' With no valid licence key ScanComputer stops at the gate and writes nothing.
    <Fact>
    Public Sub ScanComputerWithoutLicenceWritesNoAsset()
        Exec("Delete from Asset where PreDomainName='MIGATE'")
        modPublic.MainComplete = False

        modMachineInfo.ScanComputer("migate", False)

        Assert.True(modPublic.MainComplete)
        Assert.Equal("0", Field("Select count(*) from Asset where PreDomainName='MIGATE'"))
    End Sub

    ' A new day's free space is appended to the drive's history, after the days already there.
    <Fact>
    Public Sub UpdateDriveHistoryAppendsTodaysFreeSpace()
        Exec("Delete from DriveHistory where DriveComputer='MIDRIVE'")
        Exec("Insert into DriveHistory (DiskComputer, DriveComputer, History) VALUES ('MIDRIVE~C', 'MIDRIVE', '2020/01/01,500')")

        modMachineInfo.UpdateDriveHistory("C", 400, ScanOf("MIDRIVE", "127.0.0.1"))

        Dim History As String = Field("Select History from DriveHistory where DiskComputer='MIDRIVE~C'")
        Assert.StartsWith("2020/01/01,500^", History)
        Assert.EndsWith(Format(Now, "yyyy/MM/dd") & ",400", History)
        Assert.DoesNotContain("^^", History)
    End Sub

    ' Each field is cut to its column's length; a long second processor stays in Processor2.
    <Fact>
    Public Sub CheckLengthsCutsEachFieldToItsColumn()
        Dim Scan As New ScanDetails
        Scan.Processor1 = "Contoso"
        Scan.Processor2 = New String("p"c, 150)
        Scan.Manufacturer = New String("m"c, 60)

        Scan = modUpdateDB.CheckLengths(Scan)

        Assert.Equal("Contoso", Scan.Processor1)
        Assert.Equal(100, Scan.Processor2.Length)
        Assert.Equal(50, Scan.Manufacturer.Length)
    End Sub

    ' A computer that cannot be reached over WMI is logged in ErrorLog and not scanned over WMI.
    <Fact>
    Public Sub UnreachableHostIsLoggedInErrorLog()
        Exec("Delete from ErrorLog where Computer='MIGONE.MI.TEST'")

        Dim Access As Object = Scanner("CheckWMIAccess", "MIGONE.MI.TEST", "127.0.0.5", ScanOf("MIGONE.MI.TEST", "127.0.0.5"))

        Assert.False(CBool(Access))
        Assert.Equal("WMI Access Check Failed", Field("Select [Error] from ErrorLog where Computer='MIGONE.MI.TEST'"))
    End Sub

End Class
