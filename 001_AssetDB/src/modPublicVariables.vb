Option Explicit On
Imports System.Text

''' <summary>
''' Holds the program's shared types and global settings, plus two helpers: a call tracer and a
''' writer for software-deployment steps. xScanDetails gathers what is collected about one scanned
''' computer. typPieChart pairs a count with a label and sorts by the count, and Package groups an
''' array of Method steps. SaveStep turns one deployment step into an INSERT statement for the
''' SoftwareDeployment table and passes it to SingleCommand. Any error text SingleCommand returns
''' becomes an exception for SaveStep's caller.
''' </summary>
Module modPublicVariables

    ''' <summary>
    ''' This per-computer scan record is a value type. Assigning it or passing it ByVal copies every
    ''' field, and changes to a copy do not reach the original.
    ''' </summary>
    Structure xScanDetails
        Dim Computer As String
        Dim UserOnly As Boolean
        Dim IPAddress As String
        Dim ProgressBar As CSScanProgressBar.CSProgress
        Dim CheckSNMP As Boolean
        Dim CheckHTTP As Boolean

        Dim Comments As String
        Dim OperatingSystem As String
        Dim BootDevice As String
        Dim Model As String
        Dim NetMac As String
        Dim Processor1 As String
        Dim Processor2 As String
        Dim Processor3 As String
        Dim Processor4 As String
        Dim Processor1Speed As String
        Dim Processor2Speed As String
        Dim Processor3Speed As String
        Dim Processor4Speed As String
        Dim NetCard As String
        Dim RegistryAccess As Boolean
        Dim WMIAccess As Boolean
        Dim ServicePack As String
        Dim WindowsDirectory As String
        Dim OSVersion As String
        Dim Domain As String
        Dim CountryCode As String
        Dim Manufacturer As String
        Dim PhysicalMemory As String
        Dim BIOSSerialNumber As String
        Dim BIOSVersion As String
        Dim OSSerial As String
        Dim Description As String
        Dim FreePhysicalMemory As Int64
        Dim FreeSpaceInPagingFiles As Int64
        Dim Printers As String
        Dim SoundCard As String
        Dim VideoCard As String
        Dim Monitor As String
        Dim UserName As String
        Dim FreeVirtualMemory As String
        Dim BIOS As String
        Dim Software As String
        Dim SQLSelect As String
        ''' <summary>
        ''' Shared inside a structure means there is one reader for the whole type. Every
        ''' xScanDetails value sees that same reader; it is not stored in each copy.
        ''' </summary>
        Shared DataReader As SqlClient.SqlDataReader
        Dim SQLConn As SqlClient.SqlConnection

    End Structure

    Structure typPieChart
        Implements IComparable

        Dim Value As Integer
        Dim Texty As String

        ''' <summary>
        ''' Orders chart entries by Value alone, so Array.Sort on Piechart yields ascending counts,
        ''' and entries with equal counts keep no defined order. Passing a boxed value of another
        ''' type makes CType throw InvalidCastException.
        ''' </summary>
        Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
            Return Value.CompareTo(CType(obj, typPieChart).Value)
        End Function
    End Structure

    Structure Method
        Dim PackageName As String
        Dim [Type] As String
        Dim DirectoryPath As String
        Dim FileSource As String
        Dim FileDestination As String
        Dim UserName As String
        Dim Password As String
        Dim [Domain] As String
        Dim WorkingDirectory As String
        Dim FileName As String
        Dim Arguments As String
        Dim WaitForProgramCompletion As Boolean
        Dim WindowStyle As ProcessWindowStyle
        Dim StepOrder As Integer
        Dim RegistryHive As String
        Dim RegistryValueTye As String
        Dim RegistrySubKey As String
        Dim RegistryItem As String
        Dim RegistryValue As String
    End Structure

    Structure Package
        Dim PackageName As String
        Dim Methods() As Method
    End Structure

    Public RemoteScanServiceThreadCount As Object
    Public lvwPrintersSorter As ListViewColumnSorter
    Public lvwComputersSorter As ListViewColumnSorter
    Public UninstallString As String
    Public currSplitPosX As Double
    Public DBServer As String
    Public DBExist As Boolean
    Public ConnectString As String
    Public ComputerCountToScan As Integer
    Public StopScan As Boolean
    Public Silent As Boolean
    Public MaxScanCount As Integer
    Public ScanDomains As ArrayList
    Public PassSoftwareDeploymentFilter As String
    Public SoftwareToDeployString As String
    Public DebugAssetDB As Boolean
    Public DeploySoftwareNowString As String
    Public DeploySoftwareNowParameters As String
    Public CancelSetup As Boolean
    Public DeployRemoteScanService() As String
    Public InitialCheck As Boolean
    Public CancelOrNot As String
    Public Piechart() As typPieChart
    Public DebugLogOn As Boolean
    Public InitialSetup As Boolean

    ''' <summary>
    ''' Appends the name of the method that called this one, taken from stack frame 1, to a trace
    ''' file on the C drive. Any I/O error is swallowed so that tracing does not interrupt the
    ''' caller. The Finally block closes the writer whether or not the write succeeded.
    ''' </summary>
    Sub meandmycaller()
        Dim sw As System.IO.StreamWriter = Nothing
        Try
            sw = New IO.StreamWriter("c:\ADBTraceLog.txt", True)
            Dim st As New StackTrace
            Dim str As String = st.GetFrame(1).GetMethod().Name
            sw.WriteLine(str)
        Catch ep As Exception

        Finally
            If Not sw Is Nothing Then
                sw.Close()
                sw.Dispose()
            End If
        End Try
    End Sub

    Sub SaveStep(ByVal PackageName As String, ByVal StepOrder As String, ByVal xType As String, ByVal WorkingDirectory As String, _
                 ByVal FileSource As String, ByVal FileDestination As String, ByVal FileName As String, _
                 ByVal Arguments As String, ByVal Domain As String, ByVal Username As String, ByVal Password As String, _
                 ByVal WaitForProgramCompletion As String, ByVal WindowStyle As String, ByVal RegistryHive As String, _
                 ByVal RegistrySubKey As String, ByVal RegistryItem As String, ByVal RegistryValue As String, ByVal RegistryValueType As String, _
                 ByVal AddRemoveProgramsName As String)
        Try
            Dim sb As New StringBuilder

            ' The nineteen column names listed here must stay in the same order as the nineteen
            ' values appended below. WorkingDirectory fills [Directory], and xType fills
            ' [StepType].
            sb.Append("Insert into SoftwareDeployment ([PackageName],[StepOrder],[StepType],[Directory],[FileSource],[FileDestination],[Filename],[Arguments],[Domain],[Username],[Password]," & _
                      "[WaitForProgramCompletion],[WindowStyle],[RegistryHive],[RegistrySubkey],[RegistryItem],[RegistryValue],[RegistryValueType],[AddRemoveProgramsName]) VALUES (")
            sb.Append("'" & DoubleQuoteIt(PackageName) & "',") 'packagename
            ' Each value is wrapped in single quotes with embedded quotes doubled, so a path such
            ' as C:\Tool's Dir becomes 'C:\Tool''s Dir' in the statement.
            sb.Append("'" & Replace(StepOrder, "'", "''") & "',") 'steporder
            sb.Append("'" & Replace(xType, "'", "''") & "',") 'xtype
            sb.Append("'" & Replace(WorkingDirectory, "'", "''") & "',") ' working directory
            sb.Append("'" & Replace(FileSource, "'", "''") & "',") ' file source
            sb.Append("'" & Replace(FileDestination, "'", "''") & "',") 'file destination
            sb.Append("'" & Replace(FileName, "'", "''") & "',") ' file name
            sb.Append("'" & Replace(Arguments, "'", "''") & "',") 'arguments
            sb.Append("'" & Replace(Domain, "'", "''") & "',") 'domain
            sb.Append("'" & Replace(Username, "'", "''") & "',")  'username
            sb.Append("'" & Replace(Password, "'", "''") & "',")  'password
            sb.Append("'" & Replace(WaitForProgramCompletion, "'", "''") & "',") ' waitforprogramcompletion
            sb.Append("'" & Replace(WindowStyle, "'", "''") & "',") ' window style
            sb.Append("'" & Replace(RegistryHive, "'", "''") & "',") ' registry hive
            sb.Append("'" & Replace(RegistrySubKey, "'", "''") & "',") 'registry subkey
            sb.Append("'" & Replace(RegistryItem, "'", "''") & "',") 'registry item
            sb.Append("'" & Replace(RegistryValue, "'", "''") & "',") 'registry value
            sb.Append("'" & Replace(RegistryValueType, "'", "''") & "',") 'registry value type
            ' The last value has no trailing comma because the closing parenthesis follows
            ' directly.
            sb.Append("'" & Replace(AddRemoveProgramsName, "'", "''") & "'") 'add remove programs name
            sb.Append(")")

            ' SingleCommand reports failure by returning message text. This method treats an empty
            ' result as success and turns anything else into an exception.
            Dim ErrMsg As String = SingleCommand(sb.ToString)
            If ErrMsg.Length > 0 Then Throw New Exception(ErrMsg)

        Catch ex As Exception
            ' Throw with no argument rethrows the same exception with its original stack trace, so
            ' this Catch only passes errors through to the caller.
            Throw
        End Try

    End Sub

End Module
