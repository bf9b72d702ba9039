''' <summary>
''' Strings of Database.CredentialsAndVersion: credentials, purchase date and warranty, schedules, first scan date,
''' uninstall command and the database version table (tables IAT_Credential, Computer, Schedule,
''' SoftwarePc, Software, DbVersion).
''' </summary>
Public Class dictss_lib

    ' SetCredential: AlreadyExist where-fragment, on the values passed with it (parameters named by the keys below).
    Public Shared ReadOnly Property CredentialKeyWhere As String = "username = @username AND tpy = @tpy AND Enable = @Enable AND Description = @Description"
    ' Keys of the values passed with it (IAT_Credential columns).
    Public Shared ReadOnly Property ColumnUsername As String = "username"
    Public Shared ReadOnly Property ColumnPassword As String = "credential"
    Public Shared ReadOnly Property ColumnType As String = "tpy"
    Public Shared ReadOnly Property ColumnEnable As String = "Enable"
    Public Shared ReadOnly Property ColumnDescription As String = "Description"

    ' SetCredential insert, its values as parameters (Query names them @p0, @p1, ... in the order given).
    Public Shared ReadOnly Property CredentialInsertSql As String = "INSERT INTO IAT_Credential (username, credential, tpy, Enable, Description) VALUES (@p0, @p1, @p2, @p3, @p4)"

    ' SetCredential update, the values username, password, type, enable, description as parameters @p0 to @p4.
    Public Shared ReadOnly Property CredentialUpdateSql As String = "UPDATE IAT_Credential SET username = @p0, credential = @p1, tpy = @p2, Enable = @p3 WHERE username = @p0 AND tpy = @p2 AND Description = @p4"

    ' UpdateCredential (the description names the credential), the values username, password, type, enable,
    ' description as parameters @p0 to @p4.
    Public Shared ReadOnly Property CredentialChangeSql As String = "UPDATE IAT_Credential SET username = @p0, credential = @p1, tpy = @p2, Enable = @p3 WHERE Description = @p4"

    ' DeleteCredential / DeleteCredentialNoAudit, DeleteCredentialByDesc: username, type (and description) as
    ' parameters @p0, @p1 (, @p2).
    Public Shared ReadOnly Property CredentialDeleteSql As String = "DELETE FROM IAT_Credential WHERE username = @p0 AND tpy = @p1"
    Public Shared ReadOnly Property CredentialDeleteByDescSql As String = "DELETE FROM IAT_Credential WHERE username = @p0 AND tpy = @p1 AND Description = @p2"

    Public Shared ReadOnly Property LogCredentialSet As String = "Credential saved."
    Public Shared ReadOnly Property LogCredentialUpdated As String = "Credential updated."
    Public Shared ReadOnly Property LogCredentialDeleted As String = "Credential deleted."

    ' UpdatePurchaseDate / UpdateWarranty: the value and the id as parameters @p0, @p1.
    Public Shared ReadOnly Property PurchaseDateUpdateSql As String = "UPDATE Computer SET PurchaseDate = @p0 WHERE Id = @p1"
    Public Shared ReadOnly Property WarrantyUpdateSql As String = "UPDATE Computer SET Warranty = @p0 WHERE Id = @p1"
    Public Shared ReadOnly Property LogPurchaseDateUpdated As String = "Purchase date updated."
    Public Shared ReadOnly Property LogWarrantyUpdated As String = "Warranty updated."

    ' Getschedule: SELECT * FROM Schedule [WHERE Id = @Id] ORDER BY Id
    Public Shared ReadOnly Property ScheduleSelect As String = "SELECT * FROM Schedule"
    Public Shared ReadOnly Property ScheduleIdCondition As String = " WHERE Id = @Id"
    Public Shared ReadOnly Property ScheduleIdParameter As String = "@Id"
    Public Shared ReadOnly Property ScheduleSqlMarker As String = "ORDER BY"
    Public Shared ReadOnly Property ScheduleSqlSuffix As String = " ORDER BY Id"
    ' SCHEDULE(Id, Destination, Type, Frequency, Day, Hour, Minute, Filter, Qta); an empty Qta becomes 250.
    Public Shared ReadOnly Property ScheduleColumn1 As String = "Id"
    Public Shared ReadOnly Property ScheduleColumn2 As String = "Destination"
    Public Shared ReadOnly Property ScheduleColumn3 As String = "Type"
    Public Shared ReadOnly Property ScheduleColumn4 As String = "Frequency"
    Public Shared ReadOnly Property ScheduleColumn5 As String = "Day"
    Public Shared ReadOnly Property ScheduleColumn6 As String = "Hour"
    Public Shared ReadOnly Property ScheduleColumn7 As String = "Minute"
    Public Shared ReadOnly Property ScheduleColumn8 As String = "Filter"
    Public Shared ReadOnly Property ScheduleColumnScon As String = "Qta"
    Public Shared ReadOnly Property LogScheduleError As String = "Error reading the schedules: "

    ' GetFirstScanDate / GetFirstScanDateT: earliest SoftwarePc date of a software on a computer
    ' (ORDER BY 1 = the selected date column); computer, software id and name are parameters.
    Public Shared ReadOnly Property FirstScanSelect As String = "SELECT Date AS FirstScanDate FROM SoftwarePc WHERE Id_Computer = @Id_Computer"
    Public Shared ReadOnly Property FirstScanMssqlSelect As String = "SELECT TOP 1 Date AS FirstScanDate FROM SoftwarePc WHERE Id_Computer = @Id_Computer"
    Public Shared ReadOnly Property FirstScanSoftwareIdCondition As String = " AND Id_Software = @Id_Software"
    Public Shared ReadOnly Property FirstScanByNameSelect As String = "SELECT sp.Date AS FirstScanDate FROM SoftwarePc sp INNER JOIN Software s ON s.Id = sp.Id_Software WHERE sp.Id_Computer = @Id_Computer"
    Public Shared ReadOnly Property FirstScanByNameMssqlSelect As String = "SELECT TOP 1 sp.Date AS FirstScanDate FROM SoftwarePc sp INNER JOIN Software s ON s.Id = sp.Id_Software WHERE sp.Id_Computer = @Id_Computer"
    Public Shared ReadOnly Property FirstScanSoftwareNameCondition As String = " AND s.Name = @Name"
    Public Shared ReadOnly Property FirstScanEnd As String = " ORDER BY 1 LIMIT 1"
    Public Shared ReadOnly Property FirstScanMssqlEnd As String = " ORDER BY 1"
    Public Shared ReadOnly Property FirstScanComputerParameter As String = "@Id_Computer"
    Public Shared ReadOnly Property FirstScanSoftwareIdParameter As String = "@Id_Software"
    Public Shared ReadOnly Property FirstScanSoftwareNameParameter As String = "@Name"
    Public Shared ReadOnly Property FirstScanDateColumn As String = "FirstScanDate"
    Public Shared ReadOnly Property LogFirstScanError As String = "Error reading the first scan date: "

    ' GetUninstallString: the uninstall command of a software is kept in Software.InstallLocation
    ' (AddSoftware stores Software.RegID, the registry UninstallString, there).
    Public Shared ReadOnly Property UninstallSelect As String = "SELECT s.InstallLocation AS InstallLocation FROM Software s INNER JOIN SoftwarePc sp ON sp.Id_Software = s.Id WHERE sp.Id_Computer = "
    Public Shared ReadOnly Property UninstallMssqlSelect As String = "SELECT TOP 1 s.InstallLocation AS InstallLocation FROM Software s INNER JOIN SoftwarePc sp ON sp.Id_Software = s.Id WHERE sp.Id_Computer = "
    Public Shared ReadOnly Property UninstallSoftwareCondition As String = " AND s.Id = "
    Public Shared ReadOnly Property UninstallSelectEnd As String = " ORDER BY sp.Id DESC LIMIT 1"
    Public Shared ReadOnly Property UninstallMssqlSelectEnd As String = " ORDER BY sp.Id DESC"
    Public Shared ReadOnly Property UninstallColumn As String = "InstallLocation"
    ' "MsiExec.exe /I{GUID}" (compared in lower case; the caller skips 11 characters after the
    ' marker, then 9 for the long switch or 3 for the short one) becomes
    ' "MsiExec.exe /x{GUID} /qn /norestart" unless it is already quiet.
    Public Shared ReadOnly Property UninstallMarker As String = "msiexec.exe"
    Public Shared ReadOnly Property UninstallSwitchLong As String = " /package"
    Public Shared ReadOnly Property UninstallSwitchShort As String = " /i"
    Public Shared ReadOnly Property UninstallSkipMarker1 As String = "/qn"
    Public Shared ReadOnly Property UninstallSkipMarker2 As String = "/quiet"
    Public Shared ReadOnly Property UninstallCommandStart As String = "MsiExec.exe /x"
    Public Shared ReadOnly Property UninstallCommandMiddle As String = " /qn"
    Public Shared ReadOnly Property UninstallCommandEnd As String = " /norestart"

    ' GetDbVersion: table DbVersion (Id, Version); the newest row is the last one read.
    Public Shared ReadOnly Property VersionTableCountSql As String = "SELECT COUNT(*) AS Total FROM sqlite_master WHERE type = 'table' AND name = 'DbVersion'"
    Public Shared ReadOnly Property VersionTableCountColumn As String = "Total"
    Public Shared ReadOnly Property VersionTableCountMssqlSql As String = "SELECT COUNT(*) AS Total FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = 'DbVersion'"
    Public Shared ReadOnly Property VersionTableCountMssqlColumn As String = "Total"
    Public Shared ReadOnly Property VersionTableCreateSql As String = "CREATE TABLE IF NOT EXISTS DbVersion (Id INTEGER PRIMARY KEY AUTOINCREMENT, Version TEXT DEFAULT '')"
    Public Shared ReadOnly Property VersionTableCreateMssqlSql As String = "IF OBJECT_ID(N'dbo.DbVersion', N'U') IS NULL CREATE TABLE dbo.DbVersion (Id INT IDENTITY(1,1) PRIMARY KEY, Version NVARCHAR(50) DEFAULT '')"
    Public Shared ReadOnly Property VersionInsertSql As String = "INSERT INTO DbVersion (Version) VALUES (@Version)"
    Public Shared ReadOnly Property VersionParameterName As String = "@Version"
    Public Shared ReadOnly Property VersionSelectSql As String = "SELECT Version FROM DbVersion ORDER BY Id"
    Public Shared ReadOnly Property VersionColumn As String = "Version"
    Public Shared ReadOnly Property LogVersionReadError As String = " Error reading the database version: "
    Public Shared ReadOnly Property LogVersionCheckError As String = " Error checking the database version table: "

End Class
