' Holds the record types that carry inventory, configuration and report rows between the store
' readers, the scans and the report builders. Each type takes its values positionally in its
' constructor, so argument order is a contract with every caller. Most members are read-only
' properties, written through their underscore backing fields inside the constructor and fixed
' afterwards. Parameters have no declared type, so they are Object, and members declared As String
' take an implicit conversion when assigned, which needs Option Strict Off. A few types add views
' over shared storage: Computer maps its Cpu_* names onto its BIOS properties and exposes
' ComputerName and Serial under other names, Software exposes Id as Id_Software, and
' ReportSoftware gathers computers in three lists that it hands out directly.
Namespace ITAssetTool.DataType

    ''' <summary>
    ''' Alert record with nine values, each kept as Object exactly as passed, so no type check or
    ''' parsing happens here; the constructor's argument order is the order of the properties.
    ''' </summary>
    Public Class Alert
        Public ReadOnly Property AlertId As Object
        Public ReadOnly Property ServiceName As Object
        Public ReadOnly Property ElementName As Object
        Public ReadOnly Property Severity As Object
        Public ReadOnly Property ModuleAlert As Object
        Public ReadOnly Property Caption As Object
        Public ReadOnly Property Timestamp As Object
        Public ReadOnly Property Message As Object
        Public ReadOnly Property Historique As Object

        Public Sub New(AlertId, ServiceName, ElementName, Severity, ModuleAlert, Caption, Timestamp, Message, Historique)
            _AlertId = AlertId
            _ServiceName = ServiceName
            _ElementName = ElementName
            _Severity = Severity
            _ModuleAlert = ModuleAlert
            _Caption = Caption
            _Timestamp = Timestamp
            _Message = Message
            _Historique = Historique
        End Sub
    End Class

    ''' <summary>
    ''' Antivirus record; it exposes the name, the enabled state and the update state, which are the
    ''' first, third and fourth constructor arguments.
    ''' </summary>
    Public Class Antivirus
        Public ReadOnly Property Name As Object
        Public ReadOnly Property Enabled As Object
        Public ReadOnly Property Updated As Object

        Public Sub New(Name, Signature, Enabled, Updated)
            _Name = Name
            _Enabled = Enabled
            _Updated = Updated
        End Sub
    End Class

    ''' <summary>
    ''' BIOS record; BiosDate stays an Object as passed, so a date arrives here in whatever form the
    ''' reader produced and is never parsed.
    ''' </summary>
    Public Class BIOS
        Public ReadOnly Property Brand As Object
        Public ReadOnly Property Version As Object
        Public ReadOnly Property BiosDate As Object

        Public Sub New(Brand, Version, BiosDate)
            _Brand = Brand
            _Version = Version
            _BiosDate = BiosDate
        End Sub
    End Class

    ''' <summary>
    ''' Computer row used by the scans, the store and the reports; besides its own values it offers
    ''' alias properties so that other code can read or write the same storage under different
    ''' names.
    ''' </summary>
    Public Class Computer
        ' The String members are text in the reports' cells (Report passes them to the late-bound AddFormattedText).
        Public ReadOnly Property ComputerName As String
        Public ReadOnly Property Manufacturer As String
        Public ReadOnly Property Model As String
        ''' <summary>
        ''' The spelling PhisycalMemory is the member name that callers bind to; renaming it breaks
        ''' any late-bound access that uses it.
        ''' </summary>
        Public ReadOnly Property PhisycalMemory As Object
        Public ReadOnly Property Serial As Object
        Public ReadOnly Property Enable As Object
        Public ReadOnly Property WinFirewall As Object
        Public ReadOnly Property Antivirus As String
        Public ReadOnly Property SystemType As String
        Public ReadOnly Property Office As String
        Public ReadOnly Property Resolution As Object
        Public ReadOnly Property PcDate As Object
        Public ReadOnly Property PurchaseDate As Object
        Public ReadOnly Property MonitorSize As Object
        Public ReadOnly Property Notebook As Object
        Public ReadOnly Property Id As Object
        Public ReadOnly Property UpTime As Object

        ''' <summary>
        ''' Twenty-five positional arguments in this fixed order; the String-typed members take VB's
        ''' implicit conversion, so a number becomes its text, Nothing stays Nothing, and a DBNull
        ''' argument throws InvalidCastException before the object exists.
        ''' </summary>
        Public Sub New(ComputerName, Description, Domain, Manufacturer, Model, PhisycalMemory, Serial, Enable, WinFirewall, Antivirus, SystemType, BIOSVersion, Office, Resolution, PcDate, PurchaseDate, MonitorSize, Notebook, Id, IdUser, BIOSDate, BIOSManufacturer, Cpu_Level, Connected, UpTime)
            _ComputerName = ComputerName
            ' Domain is declared further down as a read-only auto property; its backing field can
            ' still be assigned here because the assignment sits in the constructor.
            _Domain = Domain
            _Manufacturer = Manufacturer
            _Model = Model
            _PhisycalMemory = PhisycalMemory
            _Serial = Serial
            _Enable = Enable
            _WinFirewall = WinFirewall
            _Antivirus = Antivirus
            _SystemType = SystemType
            ' BIOSVersion, BIOSDate and BIOSManufacturer are read-write properties, so they are
            ' set through the property itself; a later write through a Cpu_* alias replaces what
            ' the constructor stored.
            Me.BIOSVersion = BIOSVersion
            _Office = Office
            _Resolution = Resolution
            _PcDate = PcDate
            _PurchaseDate = PurchaseDate
            _MonitorSize = MonitorSize
            _Notebook = Notebook
            _Id = Id
            Me.BIOSDate = BIOSDate
            Me.BIOSManufacturer = BIOSManufacturer
            _UpTime = UpTime
        End Sub

        ''' <summary>The SMNP scan (Module1) writes the BIOS brand, date and version through these names.</summary>
        Public Property BIOSManufacturer As Object
        Public Property BIOSDate As Object
        Public Property BIOSVersion As Object
        ''' <summary>
        ''' Cpu_Name has no storage of its own: it reads and writes BIOSManufacturer, so after
        ''' pc.Cpu_Name = "X" both pc.Cpu_Name and pc.BIOSManufacturer return "X".
        ''' </summary>
        Public Property Cpu_Name As Object
            Get
                Return BIOSManufacturer
            End Get
            Set(value As Object)
                BIOSManufacturer = value
            End Set
        End Property
        ''' <summary>
        ''' Shares storage with BIOSDate: a value written here is what BIOSDate returns, and the
        ''' constructor's BIOSDate argument is what this property reads until something overwrites
        ''' it.
        ''' </summary>
        Public Property Cpu_Current_Clock_Speed As Object
            Get
                Return BIOSDate
            End Get
            Set(value As Object)
                BIOSDate = value
            End Set
        End Property
        ''' <summary>
        ''' Shares storage with BIOSVersion in both directions, the same way Cpu_Name shares it with
        ''' BIOSManufacturer.
        ''' </summary>
        Public Property Cpu_Max_Clock_Speed As Object
            Get
                Return BIOSVersion
            End Get
            Set(value As Object)
                BIOSVersion = value
            End Set
        End Property
        ''' <summary>AddConnected stores a connected host under this name and domain.</summary>
        Public ReadOnly Property Name As Object
            Get
                ' Returns ComputerName on each read, so it always matches the value given to the
                ' constructor.
                Return ComputerName
            End Get
        End Property
        ''' <summary>
        ''' Read-only after construction; its only assignment is in the constructor.
        ''' </summary>
        Public ReadOnly Property Domain As Object
        ''' <summary>The SMNP scan looks the computer up by this name after AddComputer stored ComputerName.</summary>
        Public ReadOnly Property Computer_Naming As Object
            Get
                ' Another view of ComputerName with no separate field, so Name, Computer_Naming
                ' and ComputerName can never differ.
                Return ComputerName
            End Get
        End Property
        ''' <summary>Database.Approval hands this to UpdateNotApproved, which finds the computer by its serial number.</summary>
        Public ReadOnly Property Hostname As Object
            Get
                ' Returns Serial, not any name field, so whatever serial the constructor received
                ' is the value passed along as the host name.
                Return Serial
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Dashboard row holding the data, the software id and the type, each as passed.
    ''' </summary>
    Public Class DASHBOARD
        Public ReadOnly Property data As Object
        Public ReadOnly Property Id_Software As Object
        Public ReadOnly Property Type As Object

        Public Sub New(data, Id_Software, Type, DatePC)
            _data = data
            _Id_Software = Id_Software
            _Type = Type
        End Sub
    End Class

    ''' <summary>
    ''' Disk row; Size and Free are kept as Object with no unit conversion, so a caller that
    ''' compares them must convert them itself.
    ''' </summary>
    Public Class Disk
        Public ReadOnly Property Label As Object
        Public ReadOnly Property Size As Object
        Public ReadOnly Property Free As Object

        Public Sub New(Id_Computer, Label, Size, Free, DatePC)
            _Label = Label
            _Size = Size
            _Free = Free
        End Sub
    End Class

    ''' <summary>
    ''' Display row; all seven constructor arguments are kept, including the owning computer id and
    ''' the row date.
    ''' </summary>
    Public Class Display
        Public ReadOnly Property Id_Computer As Object
        Public ReadOnly Property Serial As Object
        Public ReadOnly Property Orientation As Object
        Public ReadOnly Property Name As Object
        Public ReadOnly Property DriverVersion As Object
        Public ReadOnly Property DriverDate As Object
        Public ReadOnly Property DatePC As Object

        Public Sub New(Id_Computer, Serial, Orientation, Name, DriverVersion, DriverDate, DatePC)
            _Id_Computer = Id_Computer
            _Serial = Serial
            _Orientation = Orientation
            _Name = Name
            _DriverVersion = DriverVersion
            _DriverDate = DriverDate
            _DatePC = DatePC
        End Sub
    End Class

    ''' <summary>
    ''' Event row listed by the audit report; the constructor takes twelve arguments, and the seven
    ''' String-typed members go through implicit conversion as in Computer.
    ''' </summary>
    Public Class Evento
        ' The String members are text in the reports' cells (Report passes them to the late-bound AddFormattedText).
        Public ReadOnly Property Id_Computer As String
        Public ReadOnly Property IdEvent As String
        Public ReadOnly Property Source As String
        Public ReadOnly Property Type As String
        Public ReadOnly Property Description As String
        Public ReadOnly Property UserName As String
        Public ReadOnly Property Domain As String
        Public ReadOnly Property AuthProcess As Object
        Public ReadOnly Property Message As Object
        Public ReadOnly Property Datepc As Object
        Public ReadOnly Property DateT As Object

        ''' <summary>
        ''' Positional order runs from computer id through the two date values, with the id last; a
        ''' reader that passes columns in another order silently puts values into the wrong members.
        ''' </summary>
        Public Sub New(Id_Computer, IdEvent, Source, Type, Description, UserName, Domain, AuthProcess, Message, Datepc, DateT, Id)
            _Id_Computer = Id_Computer
            _IdEvent = IdEvent
            _Source = Source
            _Type = Type
            _Description = Description
            _UserName = UserName
            _Domain = Domain
            _AuthProcess = AuthProcess
            _Message = Message
            _Datepc = Datepc
            _DateT = DateT
        End Sub
    End Class

    ''' <summary>
    ''' Exclusion filter row; Enviroment keeps the spelling callers use, and all five values are
    ''' kept as passed.
    ''' </summary>
    Public Class Exclusion
        Public ReadOnly Property Id As Object
        Public ReadOnly Property Filter As Object
        Public ReadOnly Property Status As Object
        Public ReadOnly Property Enviroment As Object
        Public ReadOnly Property Custom As Object

        Public Sub New(Id, Filter, Status, Enviroment, Custom)
            _Id = Id
            _Filter = Filter
            _Status = Status
            _Enviroment = Enviroment
            _Custom = Custom
        End Sub
    End Class

    ''' <summary>
    ''' Configuration record with twenty-two properties, each an Object as passed, so flags and
    ''' periods stay in whatever form the reader supplied (the defaults written at creation are text
    ''' such as "False" or "90").
    ''' </summary>
    Public Class IATConfig
        Public ReadOnly Property ServerPort As Object
        Public ReadOnly Property MaxDayToKeep As Object
        Public ReadOnly Property SmtpServer As Object
        Public ReadOnly Property SmtpPort As Object
        Public ReadOnly Property SmtpUser As Object
        Public ReadOnly Property SmtpPassword As Object
        Public ReadOnly Property ErrorLevel As Object
        Public ReadOnly Property RegistryLog As Object
        Public ReadOnly Property MailFrom As Object
        Public ReadOnly Property SSLTSL As Object
        Public ReadOnly Property MSSqlIstance As Object
        Public ReadOnly Property SQLUser As Object
        Public ReadOnly Property SQLPassword As Object
        Public ReadOnly Property KEY As Object
        Public ReadOnly Property Guid As Object
        Public ReadOnly Property Persistence As Object
        Public ReadOnly Property Domain_AD As Object
        Public ReadOnly Property Admin_AD As Object
        Public ReadOnly Property Password_AD As Object
        Public ReadOnly Property Pooling_minutes As Object
        Public ReadOnly Property Antivirus As Object
        Public ReadOnly Property SQLPort As Object

        ''' <summary>
        ''' Twenty-three positional arguments; the third, CaptureException, is not exposed as a
        ''' property, so every later argument must still keep its position for the values to land in
        ''' the right members.
        ''' </summary>
        Public Sub New(ServerPort, MaxDayToKeep, CaptureException, SmtpServer, SmtpPort, SmtpUser, SmtpPassword, ErrorLevel, RegistryLog, MailFrom, SSLTSL, MSSqlIstance, SQLUser, SQLPassword, KEY, Guid, Persistence, Domain_AD, Admin_AD, Password_AD, Pooling_minutes, Antivirus, SQLPort)
            _ServerPort = ServerPort
            _MaxDayToKeep = MaxDayToKeep
            _SmtpServer = SmtpServer
            _SmtpPort = SmtpPort
            _SmtpUser = SmtpUser
            _SmtpPassword = SmtpPassword
            _ErrorLevel = ErrorLevel
            _RegistryLog = RegistryLog
            _MailFrom = MailFrom
            _SSLTSL = SSLTSL
            _MSSqlIstance = MSSqlIstance
            _SQLUser = SQLUser
            _SQLPassword = SQLPassword
            _KEY = KEY
            _Guid = Guid
            _Persistence = Persistence
            _Domain_AD = Domain_AD
            _Admin_AD = Admin_AD
            _Password_AD = Password_AD
            _Pooling_minutes = Pooling_minutes
            _Antivirus = Antivirus
            _SQLPort = SQLPort
        End Sub
    End Class

    ''' <summary>
    ''' Operating-system row; Id_Computer, VersionOS and BitOS are Strings converted on assignment,
    ''' while the name, key, folder and date stay Objects.
    ''' </summary>
    Public Class IATOperatingSystem
        ' The String members are text in the reports' cells (Report passes them to the late-bound AddFormattedText).
        Public ReadOnly Property Id_Computer As String
        Public ReadOnly Property NameOS As Object
        Public ReadOnly Property VersionOS As String
        Public ReadOnly Property OSKey As Object
        Public ReadOnly Property BitOS As String
        Public ReadOnly Property WindowsDir As Object
        Public ReadOnly Property OPSDate As Object

        Public Sub New(Id_Computer, NameOS, VersionOS, OSKey, BitOS, WindowsDir, OPSDate, Id)
            _Id_Computer = Id_Computer
            _NameOS = NameOS
            _VersionOS = VersionOS
            _OSKey = OSKey
            _BitOS = BitOS
            _WindowsDir = WindowsDir
            _OPSDate = OPSDate
        End Sub
    End Class

    ''' <summary>
    ''' Process row for the process report; MemoryProcess is a String, so a numeric memory value
    ''' arrives already converted to text and sorts or compares as text.
    ''' </summary>
    Public Class IATProcess
        ' The String members are text in the reports' cells (Report passes them to the late-bound AddFormattedText).
        Public ReadOnly Property Id_Computer As String
        Public ReadOnly Property NameProcess As String
        Public ReadOnly Property MemoryProcess As String
        Public ReadOnly Property DateProcess As Object

        Public Sub New(Id_Computer, NameProcess, MemoryProcess, DateProcess)
            _Id_Computer = Id_Computer
            _NameProcess = NameProcess
            _MemoryProcess = MemoryProcess
            _DateProcess = DateProcess
        End Sub
    End Class

    ''' <summary>
    ''' User row with two constructors: the seven-argument one for values gathered by a scan, the
    ''' eight-argument one for rows read back from the store.
    ''' </summary>
    Public Class IATUser
        ' The String members are text in the reports' cells (Report passes them to the late-bound AddFormattedText).
        Public ReadOnly Property Id_Computer As String
        Public ReadOnly Property Username As String
        Public ReadOnly Property Domain As String
        Public ReadOnly Property DomainRole As String
        Public ReadOnly Property IP As String
        Public ReadOnly Property LastPasswdSet As Object
        Public ReadOnly Property Enabled As Object
        Public ReadOnly Property DatePc As Object

        ''' <summary>
        ''' With this constructor DatePc is never assigned and stays Nothing.
        ''' </summary>
        Public Sub New(Id_Computer, Username, Domain, DomainRole, IP, LastPasswdSet, Enabled)
            _Id_Computer = Id_Computer
            _Username = Username
            _Domain = Domain
            _DomainRole = DomainRole
            _IP = IP
            _LastPasswdSet = LastPasswdSet
            _Enabled = Enabled
        End Sub

        ''' <summary>Row read back from the store: the AddUser columns, in AddUser's order (DatePC before pwdlastset and Enabled).</summary>
        Public Sub New(Id_Computer, Username, Domain, DomainRole, IP, DatePc, LastPasswdSet, Enabled)
            ' Chains to the seven-argument constructor with the two last columns moved into place,
            ' then sets DatePc; for arguments (pc, u, d, r, ip, t, p, e) the result has
            ' LastPasswdSet = p, Enabled = e and DatePc = t.
            Me.New(Id_Computer, Username, Domain, DomainRole, IP, LastPasswdSet, Enabled)
            _DatePc = DatePc
        End Sub
    End Class

    ''' <summary>
    ''' MIB row exposing the vendor, the type and the new OID from the seven constructor arguments.
    ''' </summary>
    Public Class MIB
        Public ReadOnly Property Vendor As Object
        Public ReadOnly Property Type As Object
        Public ReadOnly Property NewOID As Object

        Public Sub New(Vendor, Type, OldOID, NewOID, Modificator, Options, DatePC)
            _Vendor = Vendor
            _Type = Type
            _NewOID = NewOID
        End Sub
    End Class

    ''' <summary>
    ''' Network adapter row exposing the name, the addresses, the gateway, DNS and MAC values, each
    ''' as passed.
    ''' </summary>
    Public Class Network
        Public ReadOnly Property Name As Object
        Public ReadOnly Property IPAddress As Object
        Public ReadOnly Property IPSubnet As Object
        Public ReadOnly Property DefaultIPGateway As Object
        Public ReadOnly Property DNS As Object
        Public ReadOnly Property MACAddress As Object

        Public Sub New(Name, Enabled, DHCPEnabled, IPAddress, IPSubnet, DefaultIPGateway, DNS, MACAddress)
            _Name = Name
            _IPAddress = IPAddress
            _IPSubnet = IPSubnet
            _DefaultIPGateway = DefaultIPGateway
            _DNS = DNS
            _MACAddress = MACAddress
        End Sub
    End Class

    ''' <summary>
    ''' Note row; the brackets around Date let a keyword serve as the property name, and callers
    ''' must use the same brackets when declaring it.
    ''' </summary>
    Public Class Note
        Public ReadOnly Property Id_Computer As Object
        Public ReadOnly Property DBTable As Object
        Public ReadOnly Property Type As Object
        Public ReadOnly Property Message As Object
        Public ReadOnly Property Id As Object
        Public ReadOnly Property [Date] As Object
        Public ReadOnly Property DatePC As Object

        ''' <summary>In the order GetNote passes the Note columns.</summary>
        Public Sub New(Id_Computer, DBTable, Type, Message, Id, [Date], DatePC)
            _Id_Computer = Id_Computer
            _DBTable = DBTable
            _Type = Type
            _Message = Message
            _Id = Id
            ' The backing field of the bracketed Date property is _Date.
            _Date = [Date]
            _DatePC = DatePC
        End Sub
    End Class

    ''' <summary>
    ''' OID row; the property OID shares the class name, so inside this class the bare name OID
    ''' means the property, not the type.
    ''' </summary>
    Public Class OID
        Public ReadOnly Property IP As Object
        Public ReadOnly Property OID As Object
        Public ReadOnly Property Value As Object
        Public ReadOnly Property DatePC As Object

        Public Sub New(IP, OID, Value, DatePC)
            _IP = IP
            _OID = OID
            _Value = Value
            _DatePC = DatePC
        End Sub
    End Class

    ''' <summary>
    ''' Physical-disk row; the constructor follows AddPhysicalDisk's order, starting with the
    ''' computer id and the device id, and keeps the name, media type, serial, firmware and size.
    ''' </summary>
    Public Class PhysicalDisk
        Public ReadOnly Property FriendlyName As Object
        Public ReadOnly Property MediaType As Object
        Public ReadOnly Property SerialNumber As Object
        Public ReadOnly Property FirmwareVersion As Object
        Public ReadOnly Property Size As Object

        ''' <summary>In AddPhysicalDisk's order, as the SMNP scan (Module1) and GetPhysicalDisk pass the values.</summary>
        Public Sub New(Id_Computer, DeviceId, FriendlyName, MediaType, SerialNumber, FirmwareVersion, Size, DatePC)
            _FriendlyName = FriendlyName
            _MediaType = MediaType
            _SerialNumber = SerialNumber
            _FirmwareVersion = FirmwareVersion
            _Size = Size
        End Sub
    End Class

    ''' <summary>
    ''' Printer row keeping all eleven values, from the owning computer id to the row date.
    ''' </summary>
    Public Class Printer
        Public ReadOnly Property Id_Computer As Object
        Public ReadOnly Property Name As Object
        Public ReadOnly Property Available As Object
        Public ReadOnly Property Local As Object
        Public ReadOnly Property Status As Object
        Public ReadOnly Property Location As Object
        Public ReadOnly Property WorkMode As Object
        Public ReadOnly Property State As Object
        Public ReadOnly Property Owner As Object
        Public ReadOnly Property Comment As Object
        Public ReadOnly Property DatePC As Object

        Public Sub New(Id_Computer, Name, Available, Local, Status, Location, WorkMode, State, Owner, Comment, DatePC)
            _Id_Computer = Id_Computer
            _Name = Name
            _Available = Available
            _Local = Local
            _Status = Status
            _Location = Location
            _WorkMode = WorkMode
            _State = State
            _Owner = Owner
            _Comment = Comment
            _DatePC = DatePC
        End Sub
    End Class

    ''' <summary>
    ''' Processor row keeping the id, the name, the status values, both clock speeds and the L2
    ''' cache size, each as passed.
    ''' </summary>
    Public Class Processor
        Public ReadOnly Property Id_Processor As Object
        Public ReadOnly Property Name As Object
        Public ReadOnly Property Availability As Object
        Public ReadOnly Property Architecture As Object
        Public ReadOnly Property CpuStatus As Object
        Public ReadOnly Property CurrentClockSpeed As Object
        Public ReadOnly Property MaxClockSpeed As Object
        Public ReadOnly Property L2CacheSize As Object

        Public Sub New(Id_Processor, Name, Availability, Architecture, CpuStatus, CurrentClockSpeed, MaxClockSpeed, L2CacheSize, DatePC)
            _Id_Processor = Id_Processor
            _Name = Name
            _Availability = Availability
            _Architecture = Architecture
            _CpuStatus = CpuStatus
            _CurrentClockSpeed = CurrentClockSpeed
            _MaxClockSpeed = MaxClockSpeed
            _L2CacheSize = L2CacheSize
        End Sub
    End Class

    ''' <summary>
    ''' License reference row; Phurchase, Expry and PurcahaseCost keep the spellings callers bind
    ''' to.
    ''' </summary>
    Public Class Reference
        Public ReadOnly Property Qty As Object
        Public ReadOnly Property Phurchase As Object
        Public ReadOnly Property Expry As Object
        Public ReadOnly Property PurcahaseCost As Object
        Public ReadOnly Property NotCount As Object

        Public Sub New(Id_Reference, Id_SAM, Qty, Phurchase, Expry, ContractNumber, Vendor, PurcahaseCost, Note, NotCount, Alert)
            _Qty = Qty
            _Phurchase = Phurchase
            _Expry = Expry
            _PurcahaseCost = PurcahaseCost
            _NotCount = NotCount
        End Sub

        ''' <summary>Not among the columns GetReference reads; stays 0.</summary>
        Public ReadOnly Property MantenanceCost As Object = 0
    End Class

    Public Class ReportPCProcess

        Public Sub New(NameProcess, ComputerName)
        End Sub
    End Class

    ''' <summary>
    ''' Process summary row for reports; Computers holds whatever the caller passed in fourth
    ''' position, and Approved is kept as passed with no conversion to Boolean.
    ''' </summary>
    Public Class ReportProcess
        Public ReadOnly Property NameProcess As Object
        Public ReadOnly Property Memory As Object
        Public ReadOnly Property DatePC As Object
        Public ReadOnly Property Computers As Object
        Public ReadOnly Property Approved As Object

        ''' <summary>GetNewProcess passes the names of the computers that ran the process fourth.</summary>
        Public Sub New(NameProcess, Memory, DatePC, Computers, Approved)
            _NameProcess = NameProcess
            _Memory = Memory
            _DatePC = DatePC
            _Computers = Computers
            _Approved = Approved
        End Sub
    End Class

    ''' <summary>
    ''' Software change entry that gathers computers into three separate lists: new installs,
    ''' removals and current installs.
    ''' </summary>
    Public Class ReportSoftware
        Public ReadOnly Property NomeSoftware As Object
        Public ReadOnly Property VersioneSoftware As Object
        Public ReadOnly Property Vendor As Object

        Public Sub New(NomeSoftware, VersioneSoftware, Vendor)
            _NomeSoftware = NomeSoftware
            _VersioneSoftware = VersioneSoftware
            _Vendor = Vendor
        End Sub

        ''' <summary>
        ''' Private field with a trailing underscore, assigned only by SetIdSoftware, so Id_Software
        ''' is Nothing until that call.
        ''' </summary>
        Private Id_Software_ As Object
        Public ReadOnly Property Id_Software As Object
            Get
                Return Id_Software_
            End Get
        End Property
        ''' <summary>
        ''' Each instance starts with its own empty list; ReadOnly stops the list from being
        ''' replaced but not from being added to.
        ''' </summary>
        Public ReadOnly Property NewInstall As New List(Of Computer)
        Public ReadOnly Property Removed As New List(Of Computer)
        Public ReadOnly Property CurrentlyInstall As New List(Of Computer)

        ''' <summary>
        ''' The only way to set Id_Software, which lets a caller fill it after construction, once
        ''' the id is known.
        ''' </summary>
        Public Sub SetIdSoftware(Id_Software)
            Id_Software_ = Id_Software
        End Sub
        ''' <summary>
        ''' Appends without a duplicate check, so adding the same computer twice lists it twice.
        ''' </summary>
        Public Sub NewInstallAddPC(pc As Computer)
            NewInstall.Add(pc)
        End Sub
        Public Sub RemovedAddPC(pc As Computer)
            Removed.Add(pc)
        End Sub
        Public Sub CurrentlyInstallAddPC(pc As Computer)
            CurrentlyInstall.Add(pc)
        End Sub
        ''' <summary>
        ''' Returns the list object itself, not a copy, so changes made through the returned list
        ''' show up in NewInstall and in later calls.
        ''' </summary>
        Public Function GetInstallListPC() As List(Of Computer)
            Return NewInstall
        End Function
        ''' <summary>
        ''' Returns the Removed list itself; changes made through the result change this entry.
        ''' </summary>
        Public Function GetRemovedListPC() As List(Of Computer)
            Return Removed
        End Function
        ''' <summary>
        ''' Returns the CurrentlyInstall list itself; changes made through the result change this
        ''' entry.
        ''' </summary>
        Public Function GetCurrentlyInstallListPC() As List(Of Computer)
            Return CurrentlyInstall
        End Function
    End Class

    ''' <summary>
    ''' License-management entry read by the SAM report; of its ten constructor arguments it exposes
    ''' the id, filter, name, type, multiplier, core and mode.
    ''' </summary>
    Public Class SAM
        Public ReadOnly Property Id As Object
        Public ReadOnly Property Filter As Object
        Public ReadOnly Property Name As Object
        Public ReadOnly Property Type As Object
        Public ReadOnly Property Multiplier As Object
        Public ReadOnly Property Core As Object
        Public ReadOnly Property Mode As Object

        Public Sub New(Id, Filter, Status, Name, Os, Description, Type, Multiplier, Core, Mode)
            _Id = Id
            _Filter = Filter
            _Name = Name
            _Type = Type
            _Multiplier = Multiplier
            _Core = Core
            _Mode = Mode
        End Sub
    End Class

    ''' <summary>
    ''' Schedule row; filter is lower-case as a property name and keeps that case, and every column
    ''' is kept as an Object as passed.
    ''' </summary>
    Public Class SCHEDULE
        Public ReadOnly Property Id As Object
        Public ReadOnly Property Destination As Object
        Public ReadOnly Property Type As Object
        Public ReadOnly Property Frequency As Object
        Public ReadOnly Property Day As Object
        Public ReadOnly Property Hour As Object
        Public ReadOnly Property Minute As Object
        Public ReadOnly Property filter As Object
        Public ReadOnly Property Scon As Object

        ''' <summary>In the order Getschedule passes the Schedule columns (those Setschedule writes).</summary>
        Public Sub New(Id, Destination, Type, Frequency, Day, Hour, Minute, filter, Scon)
            _Id = Id
            _Destination = Destination
            _Type = Type
            _Frequency = Frequency
            _Day = Day
            _Hour = Hour
            _Minute = Minute
            _filter = filter
            _Scon = Scon
        End Sub
    End Class

    ''' <summary>
    ''' SNMP device row keeping all twelve values, including the OID, the icon and the IP address.
    ''' </summary>
    Public Class SNMP
        Public ReadOnly Property Id_device As Object
        Public ReadOnly Property Name As Object
        Public ReadOnly Property OID As Object
        Public ReadOnly Property OIDDescription As Object
        Public ReadOnly Property Description As Object
        Public ReadOnly Property UpTime As Object
        Public ReadOnly Property Contact As Object
        Public ReadOnly Property Location As Object
        Public ReadOnly Property Type As Object
        Public ReadOnly Property Ico As Object
        Public ReadOnly Property IP As Object
        Public ReadOnly Property DatePC As Object

        Public Sub New(Id_device, Name, OID, OIDDescription, Description, UpTime, Contact, Location, Type, Ico, IP, DatePC)
            _Id_device = Id_device
            _Name = Name
            _OID = OID
            _OIDDescription = OIDDescription
            _Description = Description
            _UpTime = UpTime
            _Contact = Contact
            _Location = Location
            _Type = Type
            _Ico = Ico
            _IP = IP
            _DatePC = DatePC
        End Sub
    End Class

    ''' <summary>
    ''' Service row; the constructor takes the computer id and the date first and last but exposes
    ''' only the five descriptive values.
    ''' </summary>
    Public Class Service
        Public ReadOnly Property Name As Object
        Public ReadOnly Property Description As Object
        Public ReadOnly Property StartMode As Object
        Public ReadOnly Property Started As Object
        Public ReadOnly Property Caption As Object

        Public Sub New(Id_Computer, Name, Description, StartMode, Started, Caption, DatePC)
            _Name = Name
            _Description = Description
            _StartMode = StartMode
            _Started = Started
            _Caption = Caption
        End Sub
    End Class

    ''' <summary>
    ''' Share row keeping the id, the owning computer, the share name, the folder and the row date.
    ''' </summary>
    Public Class Share
        Public ReadOnly Property Id As Object
        Public ReadOnly Property Id_Computer As Object
        Public ReadOnly Property Name As Object
        Public ReadOnly Property Folder As Object
        Public ReadOnly Property DatePC As Object

        Public Sub New(Id, Id_Computer, Name, Folder, DatePC)
            _Id = Id
            _Id_Computer = Id_Computer
            _Name = Name
            _Folder = Folder
            _DatePC = DatePC
        End Sub
    End Class

    ''' <summary>
    ''' Software row with two constructors: the five-argument one takes the monitor flag from its
    ''' caller, while the six-argument one for stored rows fixes it at True.
    ''' </summary>
    Public Class Software
        Public ReadOnly Property NomeSoftware As Object
        ' The String members are text in the reports' cells (Report passes them to the late-bound AddFormattedText).
        Public ReadOnly Property VersioneSoftware As String
        Public ReadOnly Property Vendor As String
        Public ReadOnly Property RegID As Object
        Public ReadOnly Property Monitor As Object

        ''' <summary>
        ''' With this constructor Id and DatePC stay Nothing, and so does Id_Software.
        ''' </summary>
        Public Sub New(NomeSoftware, VersioneSoftware, Vendor, RegID, Monitor)
            _NomeSoftware = NomeSoftware
            _VersioneSoftware = VersioneSoftware
            _Vendor = Vendor
            _RegID = RegID
            _Monitor = Monitor
        End Sub

        Public ReadOnly Property Id As Object
        Public ReadOnly Property DatePC As Object

        ''' <summary>Row read back from the store: id, name, version, vendor, install location (RegID), date.</summary>
        Public Sub New(Id, NomeSoftware, VersioneSoftware, Vendor, RegID, DatePC)
            Me.New(NomeSoftware, VersioneSoftware, Vendor, RegID, True) ' the readers pass no monitor flag: stored software is watched (the change report skips unwatched software)
            _Id = Id
            _DatePC = DatePC
        End Sub

        ''' <summary>
        ''' Returns Id with no storage of its own, so it is Nothing for software built with the
        ''' five-argument constructor.
        ''' </summary>
        Public ReadOnly Property Id_Software As Object
            Get
                Return Id
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Startup entry row keeping all eight values, from the computer id to the row date.
    ''' </summary>
    Public Class Startup
        Public ReadOnly Property Id_Computer As Object
        Public ReadOnly Property SettingID As Object
        Public ReadOnly Property Description As Object
        Public ReadOnly Property Location As Object
        Public ReadOnly Property Caption As Object
        Public ReadOnly Property Command As Object
        Public ReadOnly Property User As Object
        Public ReadOnly Property DatePC As Object

        Public Sub New(Id_Computer, SettingID, Description, Location, Caption, Command, User, DatePC)
            _Id_Computer = Id_Computer
            _SettingID = SettingID
            _Description = Description
            _Location = Location
            _Caption = Caption
            _Command = Command
            _User = User
            _DatePC = DatePC
        End Sub

        ''' <summary>The entry's name: WMI's description of the command (on Windows the same text as its Name),
        ''' or the value name of a Run key entry.</summary>
        Public ReadOnly Property Name As Object
            Get
                Return Description
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Syslog message row holding host, severity, facility, message, identifier and date, each as
    ''' received.
    ''' </summary>
    Public Class Syslog
        Public ReadOnly Property Host As Object
        Public ReadOnly Property Severity As Object
        Public ReadOnly Property Facility As Object
        Public ReadOnly Property Message As Object
        Public ReadOnly Property Identifier As Object
        Public ReadOnly Property DatePC As Object

        Public Sub New(Host, Severity, Facility, Message, Identifier, DatePC)
            _Host = Host
            _Severity = Severity
            _Facility = Facility
            _Message = Message
            _Identifier = Identifier
            _DatePC = DatePC
        End Sub
    End Class

    ''' <summary>
    ''' Syslog parsing rule row; RegEx is kept as an Object as passed and is not compiled or checked
    ''' here.
    ''' </summary>
    Public Class SyslogConfig
        Public ReadOnly Property Id As Object
        Public ReadOnly Property RegEx As Object
        Public ReadOnly Property DefaultSeverity As Object
        Public ReadOnly Property Status As Object
        Public ReadOnly Property ColumnHeaders As Object
        Public ReadOnly Property Timestamp As Object
        Public ReadOnly Property Infos As Object
        Public ReadOnly Property MatchGroup As Object

        Public Sub New(Id, RegEx, DefaultSeverity, Status, ColumnHeaders, Timestamp, Infos, MatchGroup)
            _Id = Id
            _RegEx = RegEx
            _DefaultSeverity = DefaultSeverity
            _Status = Status
            _ColumnHeaders = ColumnHeaders
            _Timestamp = Timestamp
            _Infos = Infos
            _MatchGroup = MatchGroup
        End Sub
    End Class

    ''' <summary>
    ''' TabVar row; the constructor takes id and code first, as the store's columns run, but exposes
    ''' only Field and Value.
    ''' </summary>
    Public Class TabVar
        Public ReadOnly Property Field As Object
        Public ReadOnly Property Value As Object

        Public Sub New(Id, Code, Field, Value)
            _Field = Field
            _Value = Value
        End Sub
    End Class

    ''' <summary>
    ''' Video adapter row exposing RAM, driver version, name and driver date; the computer id and
    ''' the row date are taken in first and last position.
    ''' </summary>
    Public Class Video
        Public ReadOnly Property Ram As Object
        Public ReadOnly Property DriverVersion As Object
        Public ReadOnly Property Name As Object
        Public ReadOnly Property DriverDate As Object

        Public Sub New(Id_Computer, Ram, DriverVersion, Name, DriverDate, DatePC)
            _Ram = Ram
            _DriverVersion = DriverVersion
            _Name = Name
            _DriverDate = DriverDate
        End Sub
    End Class

End Namespace
