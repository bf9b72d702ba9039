''' <summary>
''' Strings of Database.StoreCreation: creation of the store (SQLite file or SQL Server catalog), SQL Server
''' connection string parts, the first configuration and its defaults, the login list queries,
''' and messages. The SQLite connection string itself comes from Database.GetConnectionString.
''' Table and column names follow the store's schema (Create_Table).
''' </summary>
Public Class AppStrings

    Public Shared ReadOnly Property Blank As String = ""

    ' ---- Login lists (GetLoginAuthSNMP*, GetLoginTPY): caption = encrypted user/community,
    ' value = encrypted credential type, searched for the tags after decryption.
    Public Shared ReadOnly Property LoginQuery As String = "SELECT username, tpy FROM IAT_Credential ORDER BY ID"
    Public Shared ReadOnly Property CaptionField As String = "username"
    Public Shared ReadOnly Property ValueField As String = "tpy"
    Public Shared ReadOnly Property SnmpTag As String = "SNMP"
    Public Shared ReadOnly Property SnmpV12Tag As String = "SNMP v1/v2c"
    Public Shared ReadOnly Property SnmpV3Tag As String = "SNMP v3"
    Public Shared ReadOnly Property SnmpLoginError As String = "Error while reading the SNMP credentials."
    Public Shared ReadOnly Property TpyLoginError As String = "Error while reading the credential types."

    ' ---- Folder under the program folder (also used by Database.UsersAndLogins: "/data/testindb.txt").
    Public Shared ReadOnly Property DataFolder As String = "/data"

    ' ---- SQL Server connection string parts.
    Public Shared ReadOnly Property ServerPart As String = "Server="
    Public Shared ReadOnly Property AltServerPart As String = "Data Source="
    Public Shared ReadOnly Property InstanceServerPart As String = "Data Source="
    Public Shared ReadOnly Property PortPart As String = ","
    Public Shared ReadOnly Property AltPortPart As String = ","
    Public Shared ReadOnly Property UserPart As String = ";User Id="
    Public Shared ReadOnly Property AltUserPart As String = ";User ID="
    Public Shared ReadOnly Property InstanceUserPart As String = ";User ID="
    Public Shared ReadOnly Property SetupUserPart As String = ";User ID="
    Public Shared ReadOnly Property PasswordPart As String = ";Password="
    Public Shared ReadOnly Property OptionsPart As String = ";TrustServerCertificate=True;"
    Public Shared ReadOnly Property CatalogPart As String = "Initial Catalog="
    Public Shared ReadOnly Property InstanceCatalogPart As String = ";TrustServerCertificate=True;Initial Catalog="
    Public Shared ReadOnly Property CreateCatalogPart As String = ";TrustServerCertificate=True;Initial Catalog="
    Public Shared ReadOnly Property SetupOptionsPart As String = ";TrustServerCertificate=True;Initial Catalog=AssetInventory"
    Public Shared ReadOnly Property TrustedOptionsPart As String = ";Integrated Security=True;TrustServerCertificate=True"
    ' Catalogs: the administrator connects to master; the tool's own catalog is AssetInventory.
    Public Shared ReadOnly Property TestAdminUser As String = "sa"
    Public Shared ReadOnly Property TestAdminCatalog As String = "master"
    Public Shared ReadOnly Property AdminCatalog As String = "Initial Catalog=master"
    Public Shared ReadOnly Property ToolCatalog As String = "Initial Catalog=AssetInventory"
    Public Shared ReadOnly Property DefaultSqlUser As String = "sa"
    Public Shared ReadOnly Property DefaultUserCatalog As String = "master"

    ' ---- SQL Server statements (T-SQL).
    Public Shared ReadOnly Property TestQuery As String = "SELECT @@VERSION"
    ' Nothing when the catalog is missing, its id (> 0) when present.
    Public Shared ReadOnly Property DbExistsQuery As String = "SELECT database_id FROM sys.databases WHERE name = N'AssetInventory'"
    Public Shared ReadOnly Property DbCreateQuery As String = "IF DB_ID(N'AssetInventory') IS NULL CREATE DATABASE [AssetInventory]"
    Public Shared ReadOnly Property CreateDbQuery As String = "CREATE DATABASE [AssetInventory]"
    ' CreateDbTest, administrator: create the catalog, set it up, give it to sa.
    Public Shared ReadOnly Property AdminSetupQuery As String = "IF DB_ID(N'AssetInventory') IS NULL CREATE DATABASE [AssetInventory]"
    Public Shared ReadOnly Property AdminCreateQuery As String = "ALTER DATABASE [AssetInventory] SET RECOVERY SIMPLE"
    Public Shared ReadOnly Property AdminGrantQuery As String = "ALTER AUTHORIZATION ON DATABASE::[AssetInventory] TO [sa]"
    ' CreateDbTest, other users: prove the rights on the catalog by creating and dropping a table.
    Public Shared ReadOnly Property ToolSetupQuery As String = "IF OBJECT_ID(N'dbo.ConnectionTest', N'U') IS NOT NULL DROP TABLE dbo.ConnectionTest"
    Public Shared ReadOnly Property ToolCreateQuery As String = "CREATE TABLE dbo.ConnectionTest (Id INT NOT NULL)"
    Public Shared ReadOnly Property ToolGrantQuery As String = "DROP TABLE dbo.ConnectionTest"
    ' After Create_Table on a new catalog: the version table, at the newest version (the last step
    ' of UpdateDB is 1350, after which the version is 1351).
    Public Shared ReadOnly Property FirstSetupQuery As String = "IF OBJECT_ID(N'dbo.DbVersion', N'U') IS NULL CREATE TABLE dbo.DbVersion (Id INT IDENTITY(1,1) PRIMARY KEY, Version NVARCHAR(50) DEFAULT '')"
    Public Shared ReadOnly Property SecondSetupQuery As String = "INSERT INTO dbo.DbVersion (Version) VALUES ('1351')"

    ' ---- TabVar rows written at creation: AddTabVar(Code, Field, Value).
    Public Shared ReadOnly Property VersionVarName As String = "DB_VERSION"
    Public Shared ReadOnly Property VersionVarValue As String = "1351"
    Public Shared ReadOnly Property SqlUserVarName As String = "SQL_USER"

    ' ---- First configuration (SetConfig): flags are Boolean text, periods in days/minutes.
    Public Shared ReadOnly Property DefaultFlag As String = "False"
    ' CaptureException of the SQL Server configuration.
    Public Shared ReadOnly Property DefaultAccessKey As String = "False"
    Public Shared ReadOnly Property DefaultServerPort As String = "8080"
    Public Shared ReadOnly Property DefaultDaysToKeep As String = "90"
    Public Shared ReadOnly Property DefaultErrorLevel As String = "LOG_INFO"
    Public Shared ReadOnly Property DefaultPooling As String = "60"
    Public Shared ReadOnly Property DefaultSqlPort As String = "1433"

    ' ---- Log lines: String.Format(LogFormat, NewLine, Now, message).
    Public Shared ReadOnly Property LogFormat As String = "{1} {2}"
    Public Shared ReadOnly Property DbCreatedLog As String = "New local database created."

    ' ---- Messages.
    Public Shared ReadOnly Property ConnectionError As String = "Unable to connect to SQL Server: "
    Public Shared ReadOnly Property ConsoleConnectionError As String = "Connection to SQL Server failed: "
    Public Shared ReadOnly Property TestErrorTitle As String = "SQL Server connection test"
    Public Shared ReadOnly Property DbCheckTitle As String = "Database check"
    Public Shared ReadOnly Property DbCreateError As String = "Unable to create the database: "
    Public Shared ReadOnly Property CreateDbError As String = "Unable to create the database: "
    Public Shared ReadOnly Property CreateTablesError As String = "Unable to create the tables: "
    Public Shared ReadOnly Property SetupError As String = "Database setup failed: "
    Public Shared ReadOnly Property DbError As String = "Database error: "
    Public Shared ReadOnly Property ErrorTitle As String = "Error"
    Public Shared ReadOnly Property RestartMessage As String = "The database has been created. The application will now restart."
    Public Shared ReadOnly Property RestartTitle As String = "Restart"

End Class
