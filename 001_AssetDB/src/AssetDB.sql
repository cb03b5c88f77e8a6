-- The AssetDB database: tables, the procedure sp_insertsoftware and the rows the programs only read or update.
-- Run inside an empty database made with: CREATE DATABASE CompulsionAsset
-- Batches are separated by lines holding only GO.

CREATE TABLE ApprovalCodes (
    ApprovalCode smallint NOT NULL,
    Status nvarchar(50) NULL,
    CONSTRAINT PK_ApprovalCodes PRIMARY KEY (ApprovalCode)
);

CREATE TABLE Asset (
    Computer nvarchar(100) NOT NULL,
    PreDomainName nvarchar(50) NULL,
    Manufacturer nvarchar(50) NULL,
    Model nvarchar(50) NULL,
    Domain nvarchar(50) NULL,
    [Boot Device] nvarchar(50) NULL,
    Description nvarchar(50) NULL,
    OS nvarchar(80) NULL,
    [Service Pack] nvarchar(50) NULL,
    [OS Version] nvarchar(50) NULL,
    Processor1 nvarchar(100) NULL,
    [Proc1 Speed] nvarchar(50) NULL,
    CoreCount nvarchar(50) NULL,
    [Physical Memory] nvarchar(50) NULL,
    [Free Physical Mem] nvarchar(50) NULL,
    [Free Paging Space] nvarchar(50) NULL,
    [Free Virtual Memory] nvarchar(50) NULL,
    [Country Code] nvarchar(5) NULL,
    [Windows Directory] nvarchar(30) NULL,
    BIOS nvarchar(50) NULL,
    Version nvarchar(50) NULL,
    SerialNum nvarchar(50) NULL,
    LoggedOn nvarchar(50) NULL,
    [IP Address] nvarchar(50) NULL,
    OSSerial nvarchar(30) NULL,
    NetMac nvarchar(30) NULL,
    SoundCard nvarchar(80) NULL,
    VideoCard nvarchar(80) NULL,
    Monitor nvarchar(50) NULL,
    NetCard nvarchar(80) NULL,
    Printers nvarchar(max) NULL,
    History nvarchar(max) NULL,
    Updated datetime NULL,
    IEVersion nvarchar(50) NULL,
    HyperThreadingEnabled nvarchar(50) NULL,
    AssetTag nvarchar(50) NULL,
    MachineInfoVersion nvarchar(50) NULL,
    RemoteInstallerVersion nvarchar(50) NULL,
    AssetDBServiceVersion nvarchar(50) NULL,
    RemoteInstallerServiceVersion nvarchar(50) NULL,
    bitlockercapable bit NULL,
    SoftwareInstallExemption bit NULL,
    Locked int NULL,
    archived int NOT NULL DEFAULT 0,
    CONSTRAINT PK_Asset PRIMARY KEY (Computer)
);

CREATE TABLE CheckForAdditionalDirectories (
    Path nvarchar(260) NULL
);

CREATE TABLE CheckForAdditionalDirectoriesResults (
    Computer nvarchar(100) NULL,
    Path nvarchar(260) NULL,
    [Exists] bit NULL
);

CREATE TABLE CheckForAdditionalFiles (
    PathAndFileName nvarchar(260) NULL
);

CREATE TABLE CheckForAdditionalFileResults (
    Computer nvarchar(100) NULL,
    PathAndFileName nvarchar(260) NULL,
    [Exists] bit NULL,
    FileVersion nvarchar(50) NULL,
    Size bigint NULL,
    CreationTime datetime NULL,
    ModifyTime datetime NULL
);

CREATE TABLE ClientFiles (
    Filename nvarchar(260) NOT NULL,
    FileData varbinary(max) NULL,
    FileSize int NULL,
    FileDate datetime NULL,
    FileVersion nvarchar(50) NULL,
    CONSTRAINT PK_ClientFiles PRIMARY KEY (Filename)
);

CREATE TABLE ComputerSoftware (
    Computer nvarchar(100) NULL,
    Software int NULL,
    Location nvarchar(260) NULL,
    ProductId nvarchar(50) NULL,
    RegisteredCompany nvarchar(100) NULL,
    RegisteredOwner nvarchar(100) NULL,
    UnininstallString nvarchar(max) NULL
);

CREATE TABLE DriveHistory (
    DiskComputer nvarchar(110) NULL,
    DriveComputer nvarchar(100) NULL,
    [Size] nvarchar(50) NULL,
    [Free] nvarchar(50) NULL,
    VolumeName nvarchar(50) NULL,
    FileSystem nvarchar(20) NULL,
    Description nvarchar(50) NULL,
    SerialNumber nvarchar(50) NULL,
    History nvarchar(max) NULL,
    BitlockerStatus nvarchar(50) NULL
);

CREATE TABLE ErrorLog (
    [Time] datetime NULL,
    [Computer] nvarchar(300) NULL,
    [IPAddress] nvarchar(50) NULL,
    [Error] nvarchar(2000) NULL,
    [Description] nvarchar(2000) NULL,
    [Parameters] nvarchar(2000) NULL
);

CREATE TABLE InstallHistory (
    [DateTime] datetime NULL,
    Computer nvarchar(100) NULL,
    Package nvarchar(255) NULL,
    Response nvarchar(max) NULL,
    Colour int NULL,
    Failure bit NULL
);

CREATE TABLE LicenceCodes (
    LicenceCode smallint NOT NULL,
    Status nvarchar(50) NULL,
    CONSTRAINT PK_LicenceCodes PRIMARY KEY (LicenceCode)
);

CREATE TABLE NetworkAdapters (
    Computer nvarchar(100) NULL,
    Description nvarchar(255) NULL,
    MacAddress nvarchar(50) NULL,
    IPAddress nvarchar(255) NULL,
    SubnetMask nvarchar(255) NULL,
    Gateway nvarchar(255) NULL,
    DNSServers nvarchar(255) NULL,
    PrimaryWINSServer nvarchar(50) NULL,
    SecondaryWINSServer nvarchar(50) NULL,
    DNSSuffix nvarchar(255) NULL,
    DNSSearchList nvarchar(255) NULL,
    DHCPEnabled nvarchar(10) NULL,
    Speed nvarchar(50) NULL,
    xTest bit NULL,
    SwitchIP nvarchar(50) NULL,
    SwitchName nvarchar(100) NULL,
    SwitchPort nvarchar(50) NULL,
    VLAN nvarchar(50) NULL
);

CREATE TABLE NewServices (
    Computer nvarchar(100) NULL,
    Service nvarchar(255) NULL,
    StartType nvarchar(50) NULL,
    Account nvarchar(255) NULL
);

CREATE TABLE Parameters (
    xSetting nvarchar(100) NOT NULL,
    [Value] nvarchar(max) NULL,
    CONSTRAINT PK_Parameters PRIMARY KEY (xSetting)
);

CREATE TABLE RegistrationDetails (
    RegisteredOwner nvarchar(255) NULL,
    RegistrationKey nvarchar(255) NULL
);

CREATE TABLE Services (
    ServComputer nvarchar(100) NULL,
    Services nvarchar(max) NULL
);

CREATE TABLE Software (
    SoftComputer nvarchar(100) NULL,
    Software nvarchar(max) NULL
);

CREATE TABLE SoftwareDeployment (
    PackageName nvarchar(255) NULL,
    StepOrder int NULL,
    StepType nvarchar(50) NULL,
    Directory nvarchar(260) NULL,
    FileSource nvarchar(260) NULL,
    FileDestination nvarchar(260) NULL,
    Filename nvarchar(260) NULL,
    Arguments nvarchar(1000) NULL,
    Domain nvarchar(100) NULL,
    Username nvarchar(100) NULL,
    Password nvarchar(255) NULL,
    WaitForProgramCompletion bit NULL,
    WindowStyle int NULL,
    RegistryHive nvarchar(50) NULL,
    RegistrySubkey nvarchar(500) NULL,
    RegistryItem nvarchar(255) NULL,
    RegistryValue nvarchar(1000) NULL,
    RegistryValueType nvarchar(50) NULL,
    AddRemoveProgramsName nvarchar(255) NULL,
    Active int NULL,
    InstallSQL nvarchar(max) NULL
);

CREATE TABLE SoftwareInstallExemption (
    Computer nvarchar(100) NULL
);

CREATE TABLE SoftwareList (
    SoftwareInt int IDENTITY(1,1) NOT NULL PRIMARY KEY,
    SoftwareName nvarchar(255) NULL,
    SoftwareVersion nvarchar(100) NULL,
    Publisher nvarchar(255) NULL,
    DateAdded datetime NULL,
    Approval int NOT NULL DEFAULT 0,
    Licenced int NOT NULL DEFAULT 0,
    LicenceCount int NOT NULL DEFAULT 0,
    ShowInReport int NOT NULL DEFAULT 1,
    InstallCount int NOT NULL DEFAULT 0,
    Comments nvarchar(max) NULL
);

CREATE TABLE xSoftware (
    SoftComputer nvarchar(100) NULL,
    Software nvarchar(255) NULL,
    MSICode nvarchar(100) NULL
);
GO

-- The licence counts recorded in Reports > Licences, as the software report reads them (column 1 is the count).
CREATE VIEW Licences AS
SELECT SoftwareName, LicenceCount FROM SoftwareList;
GO

-- Called without EXEC as: sp_insertsoftware 'name', 'version', '0', 'computer', 'location', 'product id',
-- 'company', 'owner', 'uninstall string', 'publisher'. The third argument is not used.
CREATE PROCEDURE sp_insertsoftware
    @SoftwareName nvarchar(255),
    @SoftwareVersion nvarchar(100),
    @Flag nvarchar(10),
    @Computer nvarchar(100),
    @Location nvarchar(260),
    @ProductId nvarchar(50),
    @RegisteredCompany nvarchar(100),
    @RegisteredOwner nvarchar(100),
    @UninstallString nvarchar(max),
    @Publisher nvarchar(255)
AS
INSERT INTO SoftwareList (SoftwareName, SoftwareVersion, Publisher, DateAdded, Approval, Licenced, LicenceCount, ShowInReport, InstallCount)
SELECT @SoftwareName, @SoftwareVersion, @Publisher, GETDATE(), 0, 0, 0, 1, 0
WHERE NOT EXISTS (SELECT SoftwareInt FROM SoftwareList WHERE SoftwareName = @SoftwareName AND SoftwareVersion = @SoftwareVersion);
INSERT INTO ComputerSoftware (Computer, Software, Location, ProductId, RegisteredCompany, RegisteredOwner, UnininstallString)
SELECT @Computer, MIN(SoftwareInt), @Location, @ProductId, @RegisteredCompany, @RegisteredOwner, @UninstallString
FROM SoftwareList WHERE SoftwareName = @SoftwareName AND SoftwareVersion = @SoftwareVersion;
GO

INSERT INTO ApprovalCodes (ApprovalCode, Status) VALUES (0, 'Not Reviewed');
INSERT INTO ApprovalCodes (ApprovalCode, Status) VALUES (1, 'Approved');
INSERT INTO ApprovalCodes (ApprovalCode, Status) VALUES (2, 'Not Approved');
INSERT INTO LicenceCodes (LicenceCode, Status) VALUES (0, 'Not Known');
INSERT INTO LicenceCodes (LicenceCode, Status) VALUES (1, 'Licenced');
INSERT INTO LicenceCodes (LicenceCode, Status) VALUES (2, 'Not Licenced');
INSERT INTO LicenceCodes (LicenceCode, Status) VALUES (3, 'Free');
INSERT INTO Parameters (xSetting, [Value]) VALUES ('EnableRemoteScanning', 'False');
INSERT INTO Parameters (xSetting, [Value]) VALUES ('AutoInstallRemoteScanningService', 'False');
GO
