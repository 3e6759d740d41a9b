-- The tables that the upgrade page and its classes read and write, in their plainest form.
CREATE TABLE [Users] (
    [UserID] NVARCHAR(255) NOT NULL PRIMARY KEY,
    [FirstName] NVARCHAR(100),
    [Surname] NVARCHAR(100)
);

CREATE TABLE [SecurityAdminRoles] (
    [UserID] NVARCHAR(255) NOT NULL,
    [RoleName] NVARCHAR(100) NOT NULL
);

CREATE TABLE [SystemSettings] (
    [ProxyServer] NVARCHAR(255),
    [ProxyUserName] NVARCHAR(255),
    [ProxyPassword] NVARCHAR(255),
    [PassiveNode] BIT NOT NULL,
    [CSSStyling] NVARCHAR(4000)
);

CREATE TABLE [BackupSettings] (
    [BackupFilePath] NVARCHAR(255),
    [BackupsToKeep] INT NOT NULL,
    [BackupUserName] NVARCHAR(255),
    [BackupPassword] NVARCHAR(255),
    [ExcludeDBBackup] BIT NOT NULL,
    [PerformBackupBeforeUpgrade] BIT NOT NULL
);

CREATE TABLE [BackupStatus] (
    [BackupStatusID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [BackupDate] DATETIME NOT NULL,
    [DBBackupName] NVARCHAR(255),
    [WebBackupName] NVARCHAR(255),
    [BackupDetail] NVARCHAR(MAX),
    [BackupStatus] BIT NOT NULL
);

CREATE TABLE [ADDomains] (
    [NetBIOSName] NVARCHAR(100) NOT NULL PRIMARY KEY,
    [FQDN] NVARCHAR(255) NOT NULL,
    [LDAP] BIT NOT NULL
);

CREATE TABLE [DebugInfo] (
    [DebugInfoID] INT IDENTITY(1,1) NOT NULL PRIMARY KEY,
    [DebugDate] DATETIME NOT NULL,
    [Title] NVARCHAR(255),
    [Detail] NVARCHAR(MAX),
    [DebugType] NVARCHAR(50)
);
