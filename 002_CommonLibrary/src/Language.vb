' Every member is a read-only shared string, so nothing here holds state between calls and the
' whole class works as a table of SQL text, log text and lookup values. The SQL comes in two
' styles. Parameterized INSERT statements take their values from a dictionary whose keys must
' equal the Name of the matching nested column class. UPDATE, SELECT and DELETE statements are
' instead assembled by concatenating the pieces below around each value and closing the result
' with Apici. The same class name also exists in the ITAssetTool namespace, so callers must
' qualify that one.
Namespace [Shared]

    ''' <summary>
    ''' Strings of Database.ComputerInventory (inventory of computers, connected hosts, video, network, displays, MIB entries),
    ''' used there as Language.X through its Imports CommonLibrary.Shared. Column and table names follow the store's
    ''' schema; the dictionary keys passed to AddParameters are the column names, the SQL names them as @Column.
    ''' SQL that Database.ComputerInventory builds by concatenation is given as the pieces between the values it concatenates.
    ''' </summary>
    Public Class Language

        ' Quotes and separators
        Public Shared ReadOnly Property aT As String = "'"
        ''' <summary>
        ''' Closes the literal opened by the last concatenated piece. For example,
        ''' sql_selectnotapproved &amp; serial &amp; Apici yields a complete statement. aT holds the
        ''' same character.
        ''' </summary>
        Public Shared ReadOnly Property Apici As String = "'"
        Public Shared ReadOnly Property Null As String = ""
        ''' <summary>
        ''' Separator text for log lines; sql_inventorysmpsettings_insert_oidlog_for holds the same
        ''' text.
        ''' </summary>
        Public Shared ReadOnly Property minus As String = " - "

        ' Connected hosts (table Connected)
        ' Process names: PurgeConnected purges only while one instance of the scanner or of the virtualization resource runs
        Public Shared ReadOnly Property sql_inventoryconnected As String = "SMNP"
        Public Shared ReadOnly Property ITAssetToolVirtualizationResource As String = "ITAssetToolVirtualizationResource"
        ''' <summary>
        ''' Has no WHERE clause, so it deletes every row of Connected, not only stale ones.
        ''' </summary>
        Public Shared ReadOnly Property sql_inventoryconnected_purge As String = "DELETE FROM Connected"
        Public Shared ReadOnly Property sql_inventoryconnected_purgelog As String = "Connected hosts purged"
        Public Shared ReadOnly Property sql_inventoryconnected_alreadyexist As String = "ComputerName = @ComputerName"
        Public Shared ReadOnly Property computername_alreadyexist As String = "ComputerName"
        Public Shared ReadOnly Property sql_inventoryconnected_insert As String = "INSERT INTO Connected (ComputerName, Domain, Date_Insert, LastAccess) VALUES (@ComputerName, @Domain, @Date_Insert, @Date_Insert)"
        ''' <summary>
        ''' Built as setlastaccess &amp; time &amp; update_where &amp; name &amp; Apici, giving
        ''' UPDATE Connected SET LastAccess = '&lt;time&gt;' WHERE ComputerName = '&lt;name&gt;'.
        ''' Only LastAccess changes on a host already present; Date_Insert keeps its first value.
        ''' </summary>
        Public Shared ReadOnly Property sql_inventoryconnected_update_setlastaccess As String = "UPDATE Connected SET LastAccess = '"
        Public Shared ReadOnly Property sql_inventoryconnected_update_where As String = "' WHERE ComputerName = '"
        Public Shared ReadOnly Property sql_inventoryconnected_insertupdatecom As String = "Connected host added or updated: "

        ' Credential removal (table IAT_Credential): closes the quoted user name
        Public Shared ReadOnly Property sql_inventorycredentialaudit_removecom As String = "'"

        ' Computers (table Computer)
        Public Shared ReadOnly Property MalwareBytesNamePattern As String = "Malwarebytes"
        ''' <summary>
        ''' Lookup prefix that matches a computer by serial number; the serial and Apici complete
        ''' it. The UPDATE chain below also ends on SerialNumber, so the serial is the key that both
        ''' lookup and update depend on.
        ''' </summary>
        Public Shared ReadOnly Property sql_inventorycomputer_alreadyexist_where As String = "SerialNumber = '"
        ''' <summary>
        ''' Alternative lookup prefix that matches by computer name instead of serial number. It is
        ''' completed the same way, with the value and a closing quote.
        ''' </summary>
        Public Shared ReadOnly Property sql_inventorycomputer_alreadyexist_kaspersky1 As String = "ComputerName = '"
        ' Agent name and version stored with a new computer; the agent name is also the condition of a computer
        ' whose purchase date is within the warranty days
        Public Shared ReadOnly Property ITassetTool As String = "ITAssetTool"
        ''' <summary>
        ''' Written to AgentVersion only by the INSERT, since the UPDATE chain has no AgentVersion
        ''' piece. Changing it therefore affects only computers added afterwards, and existing rows
        ''' keep the version they were inserted with.
        ''' </summary>
        Public Shared ReadOnly Property ProductVersion As String = "1.0.0"
        Public Shared ReadOnly Property sql_inventorycomputer_insert As String = "INSERT INTO Computer (ComputerName, Computer_User, Manufacturer, Model, SystemType, PhysicalMemory, SerialNumber, Firewall, Av, AvEnabled, AvUpdated, BiosManufacturer, BiosVersion, BiosReleaseDate, Office, Resolution, Notebook, MonitorSize, Date_Update, Agent, AgentVersion, Date_Insert, UpTime, DatePc, Domain) VALUES (@ComputerName, @Computer_User, @Manufacturer, @Model, @SystemType, @PhysicalMemory, @SerialNumber, @Firewall, @Av, @AvEnabled, @AvUpdated, @BiosManufacturer, @BiosVersion, @BiosReleaseDate, @Office, @Resolution, @Notebook, @MonitorSize, @Date_Update, @Agent, @AgentVersion, @Date_Insert, @UpTime, @Date_Update, @Domain)"
        Public Shared ReadOnly Property sql_inventorycomputer_insertcom As String = "Computer added: "
        Public Shared ReadOnly Property sql_inventorycomputer_updatecom As String = "Computer updated: "
        ' TabVar code of the warranty years (Field = computer id)
        Public Shared ReadOnly Property PRODUCT_LIFECYCLE_HDD_warranty_expiration_days As String = "PRODUCT_LIFECYCLE"
        ' Conditions: no purchase date / out of warranty (within warranty: ITassetTool)
        Public Shared ReadOnly Property PurchaseDatenotavailable As String = "N/A"
        ''' <summary>
        ''' Like the other condition texts, this reaches the Conditions column only through
        ''' sql_inventorycomputer_update_set_conditions, because the INSERT has no Conditions
        ''' column.
        ''' </summary>
        Public Shared ReadOnly Property sql_inventorycomputer_insertconditions As String = "Warranty expired"
        ''' <summary>
        ''' Starts the UPDATE chain. Every following piece closes the previous value and opens the
        ''' next one, so pieces can be chained in any order as long as this comes first and
        ''' sql_inventorycomputer_update_set_where comes last. Example: set &amp; "PC1" &amp;
        ''' set_user &amp; "user1" &amp; set_where &amp; "SN1" &amp; Apici gives UPDATE Computer SET
        ''' ComputerName = 'PC1', Computer_User = 'user1' WHERE SerialNumber = 'SN1'.
        ''' </summary>
        Public Shared ReadOnly Property sql_inventorycomputer_update_set As String = "UPDATE Computer SET ComputerName = '"
        Public Shared ReadOnly Property sql_inventorycomputer_update_set_user As String = "', Computer_User = '"
        ''' <summary>
        ''' The update refreshes DatePc, but the chain has no Date_Update piece, so Date_Update
        ''' keeps the value written at insert.
        ''' </summary>
        Public Shared ReadOnly Property sql_inventorycomputer_update_set_datepc As String = "', DatePc = '"
        Public Shared ReadOnly Property sql_inventorycomputer_update_set_com As String = "', Manufacturer = '"
        Public Shared ReadOnly Property sql_inventorycomputer_update_set_model As String = "', Model = '"
        Public Shared ReadOnly Property sql_inventorycomputer_update_set_systemtype As String = "', SystemType = '"
        Public Shared ReadOnly Property sql_inventorycomputer_update_set_phisycalmemory As String = "', PhysicalMemory = '"
        Public Shared ReadOnly Property sql_inventorycomputer_update_set_wf As String = "', Firewall = '"
        Public Shared ReadOnly Property sql_inventorycomputer_update_set_av As String = "', Av = '"
        Public Shared ReadOnly Property sql_inventorycomputer_update_set_office As String = "', Office = '"
        Public Shared ReadOnly Property sql_inventorycomputer_update_set_resolution As String = "', Resolution = '"
        ''' <summary>
        ''' The column is Enable, unlike the Enabled column of table Network.
        ''' </summary>
        Public Shared ReadOnly Property sql_inventorycomputer_update_set_enable As String = "', Enable = '"
        Public Shared ReadOnly Property sql_inventorycomputer_update_set_monitorsize As String = "', MonitorSize = '"
        ''' <summary>
        ''' PurchaseDate and the Conditions text that depends on it are set only through these two
        ''' pieces. The warranty check therefore takes effect when a computer is updated, not when
        ''' it is inserted.
        ''' </summary>
        Public Shared ReadOnly Property sql_inventorycomputer_update_set_purcharseDate As String = "', PurchaseDate = '"
        Public Shared ReadOnly Property sql_inventorycomputer_update_set_conditions As String = "', Conditions = '"
        Public Shared ReadOnly Property sql_inventorycomputer_update_set_avenabled As String = "', AvEnabled = '"
        Public Shared ReadOnly Property sql_inventorycomputer_update_set_avupdated As String = "', AvUpdated = '"
        Public Shared ReadOnly Property sql_inventorycomputer_update_set_biosmanufact As String = "', BiosManufacturer = '"
        Public Shared ReadOnly Property sql_inventorycomputer_update_set_biosversion As String = "', BiosVersion = '"
        Public Shared ReadOnly Property sql_inventorycomputer_update_set_biosdate As String = "', BiosReleaseDate = '"
        Public Shared ReadOnly Property sql_inventorycomputer_update_set_upinterval As String = "', UpTime = '"
        ''' <summary>
        ''' Must be the last piece of the chain. The serial number and Apici follow it, and no other
        ''' piece names SerialNumber, so the serial itself is never rewritten by this UPDATE.
        ''' </summary>
        Public Shared ReadOnly Property sql_inventorycomputer_update_set_where As String = "' WHERE SerialNumber = '"

        ' Count of software not approved on a computer
        Public Shared ReadOnly Property NOTAPPROVED As String = "NotApproved"
        Public Shared ReadOnly Property sql_selectnotapproved As String = "SELECT NotApproved FROM Computer WHERE SerialNumber = '"
        ''' <summary>
        ''' The count is concatenated as quoted text, so it is stored as whatever text the caller
        ''' supplies.
        ''' </summary>
        Public Shared ReadOnly Property sql_updatenotapproved As String = "UPDATE Computer SET NotApproved = '"
        Public Shared ReadOnly Property UPDATNOTAPPROVED As String = "Count of software not approved updated: "

        ' Video cards, network adapters, displays (tables Video, Network, Display)
        Public Shared ReadOnly Property Name As String = "Name"
        ''' <summary>
        ''' Id_Computer links each card to its Computer row and must be supplied through
        ''' unique_id_computer. The Name key comes from Language.Name, because no nested Name class
        ''' exists for these tables.
        ''' </summary>
        Public Shared ReadOnly Property sql_inventorycomputer_insert_video As String = "INSERT INTO Video (Id_Computer, Name, Ram, DriverVersion, DriverDate, Date_Insert) VALUES (@Id_Computer, @Name, @Ram, @DriverVersion, @DriverDate, @Date_Insert)"
        Public Shared ReadOnly Property sql_inventorycomputer_insert_videocom As String = "Video card added: computer "
        ''' <summary>
        ''' Its Enabled column is keyed by network_enabled. Name and Id_Computer use the same keys
        ''' as the Video insert.
        ''' </summary>
        Public Shared ReadOnly Property sql_inventorycomputer_insert_network As String = "INSERT INTO Network (Id_Computer, Name, Enabled, DHCPEnabled, IPAddress, IPSubnet, DNS, DefaultIPGateway, MACAddress, Date_Insert) VALUES (@Id_Computer, @Name, @Enabled, @DHCPEnabled, @IPAddress, @IPSubnet, @DNS, @DefaultIPGateway, @MACAddress, @Date_Insert)"
        Public Shared ReadOnly Property sql_inventorycomputer_insert_networkcom As String = "Network adapter added: computer "
        ''' <summary>
        ''' Manufacturer, SerialNumber and Resolution reuse the Computer column classes, and Size
        ''' comes from Display_type, so one class name can feed parameters of different tables.
        ''' </summary>
        Public Shared ReadOnly Property sql_inventorycomputer_insert_display As String = "INSERT INTO Display (Id_Computer, Name, Manufacturer, SerialNumber, Resolution, Size, Date_Insert) VALUES (@Id_Computer, @Name, @Manufacturer, @SerialNumber, @Resolution, @Size, @Date_Insert)"
        Public Shared ReadOnly Property sql_inventorycomputer_insert_displaylog As String = "Display added: computer "

        ' MIB entries (table MIB)
        Public Shared ReadOnly Property sql_inventorysmpsettings_insert_oid As String = "INSERT INTO MIB (Vendor, Type, OldOID, NewOID, Modificator, Options, Date_Insert) VALUES (@Vendor, @Type, @OldOID, @NewOID, @Modificator, @Options, @Date_Insert)"
        ''' <summary>
        ''' Message start for a new MIB row; the OID is appended, then
        ''' sql_inventorysmpsettings_insert_oidlog_for and the rest of the entry.
        ''' </summary>
        Public Shared ReadOnly Property sql_inventorysmpsettings_insert_oidlog As String = "MIB entry added: OID "
        Public Shared ReadOnly Property sql_inventorysmpsettings_insert_oidlog_for As String = " - "

        ' Manufacturer ids read from a display -> manufacturer name stored by AddDisplay (keys must be distinct)
        Public Shared ReadOnly Property AC_ As String = "DLL"
        ''' <summary>
        ''' Each property holds one manufacturer id text. Since the keys must be distinct, adding an
        ''' entry means choosing a value not already present in this block.
        ''' </summary>
        Public Shared ReadOnly Property AD8008 As String = "AOC"
        Public Shared ReadOnly Property ACI_ As String = "ACI"
        Public Shared ReadOnly Property IU601 As String = "APP"
        Public Shared ReadOnly Property AC_2 As String = "ACR"
        Public Shared ReadOnly Property AX_2 As String = "ACT"
        Public Shared ReadOnly Property AS_ As String = "ASR"
        Public Shared ReadOnly Property AP_ As String = "ACP"
        Public Shared ReadOnly Property ACI_2 As String = "TPV"
        Public Shared ReadOnly Property AF_ As String = "ACF"
        Public Shared ReadOnly Property AS_2 As String = "AUS"
        Public Shared ReadOnly Property ATV_ As String = "ATV"
        Public Shared ReadOnly Property AV_ As String = "AVT"
        Public Shared ReadOnly Property AW_ As String = "AWS"
        Public Shared ReadOnly Property AZ_ As String = "ASZ"
        Public Shared ReadOnly Property ACI_3 As String = "ASK"
        Public Shared ReadOnly Property AL1713 As String = "AL1713"
        Public Shared ReadOnly Property AZ_2 As String = "ASB"
        Public Shared ReadOnly Property BD_ As String = "SNY"
        Public Shared ReadOnly Property BE_ As String = "ASE"
        Public Shared ReadOnly Property SD_ As String = "BNE"
        Public Shared ReadOnly Property BN_ As String = "BNX"
        Public Shared ReadOnly Property BN_2 As String = "BNY"
        Public Shared ReadOnly Property BNQ_ As String = "BNQ"
        Public Shared ReadOnly Property BQ_ As String = "BQE"
        Public Shared ReadOnly Property BW_ As String = "GWY"
        Public Shared ReadOnly Property CND_ As String = "CND"
        Public Shared ReadOnly Property CTL_ As String = "CPQ"
        Public Shared ReadOnly Property CMN_ As String = "CMN"
        Public Shared ReadOnly Property CPL_ As String = "CPL"
        Public Shared ReadOnly Property CS_ As String = "CSO"
        Public Shared ReadOnly Property CY_ As String = "CYX"
        Public Shared ReadOnly Property DC_ As String = "SON"
        Public Shared ReadOnly Property DPP_ As String = "DPP"
        Public Shared ReadOnly Property DPR_ As String = "DPR"
        Public Shared ReadOnly Property DEL As String = "DEL"
        Public Shared ReadOnly Property DMS_ As String = "DMS"
        Public Shared ReadOnly Property [DO] As String = "BND"
        Public Shared ReadOnly Property EH_ As String = "RTK"
        Public Shared ReadOnly Property EPI_ As String = "EPH"
        Public Shared ReadOnly Property ENC_ As String = "ENC"
        Public Shared ReadOnly Property ER_ As String = "EPX"
        Public Shared ReadOnly Property FG_ As String = "GST"
        Public Shared ReadOnly Property GSM As String = "GSM"
        Public Shared ReadOnly Property MICROSOFT As String = "MSF"
        Public Shared ReadOnly Property HP As String = "BNH"
        Public Shared ReadOnly Property HP_2 As String = "HPQ"
        Public Shared ReadOnly Property HP_3 As String = "HPN"
        Public Shared ReadOnly Property HWP As String = "HWP"
        Public Shared ReadOnly Property IN_ As String = "ACN"
        Public Shared ReadOnly Property KDSLIF As String = "LIF"
        Public Shared ReadOnly Property KDSJNS As String = "JNS"
        Public Shared ReadOnly Property KDS As String = "KDS"
        Public Shared ReadOnly Property IQT_ As String = "IQT"
        Public Shared ReadOnly Property IX_ As String = "AXN"
        Public Shared ReadOnly Property IVM_ As String = "IVM"
        Public Shared ReadOnly Property LCD1900 As String = "LCD1900"
        Public Shared ReadOnly Property LCD1600 As String = "LCD1600"
        Public Shared ReadOnly Property LEN_ As String = "LEN"
        Public Shared ReadOnly Property LPL_ As String = "LPL"
        Public Shared ReadOnly Property MAX_ As String = "SPT"
        Public Shared ReadOnly Property MAT17 As String = "MAT"
        Public Shared ReadOnly Property MEI_3 As String = "MEI"
        Public Shared ReadOnly Property MEI_2 As String = "MEB"
        Public Shared ReadOnly Property MEI_ As String = "MEC"
        Public Shared ReadOnly Property MEL_ As String = "MEL"
        Public Shared ReadOnly Property MONONLY As String = "HPM"
        ' Manufacturer names
        Public Shared ReadOnly Property DELL As String = "Dell"
        Public Shared ReadOnly Property DELL2 As String = "Dell"
        Public Shared ReadOnly Property DELL3 As String = "Dell"
        Public Shared ReadOnly Property DELL4 As String = "Dell"
        Public Shared ReadOnly Property AOC As String = "AOC"
        Public Shared ReadOnly Property Apple As String = "Apple"
        Public Shared ReadOnly Property Acer As String = "Acer"
        Public Shared ReadOnly Property Acer2 As String = "Acer"
        Public Shared ReadOnly Property Acer3 As String = "Acer"
        Public Shared ReadOnly Property Acer4 As String = "Acer"
        Public Shared ReadOnly Property Acer5 As String = "Acer"
        Public Shared ReadOnly Property Acer6 As String = "Acer"
        Public Shared ReadOnly Property Acer7 As String = "Acer"
        Public Shared ReadOnly Property Asus As String = "ASUS"
        Public Shared ReadOnly Property Asus2 As String = "ASUS"
        Public Shared ReadOnly Property Asus3 As String = "ASUS"
        Public Shared ReadOnly Property Asus4 As String = "ASUS"
        Public Shared ReadOnly Property Asustek As String = "ASUSTeK"
        Public Shared ReadOnly Property Sony As String = "Sony"
        Public Shared ReadOnly Property Sony2 As String = "Sony"
        Public Shared ReadOnly Property Benq As String = "BenQ"
        Public Shared ReadOnly Property BenQ2 As String = "BenQ"
        Public Shared ReadOnly Property BenQ3 As String = "BenQ"
        Public Shared ReadOnly Property BenQ4 As String = "BenQ"
        Public Shared ReadOnly Property BenQ5 As String = "BenQ"
        Public Shared ReadOnly Property Gateway As String = "Gateway"
        Public Shared ReadOnly Property HP2 As String = "HP"
        Public Shared ReadOnly Property HP3 As String = "HP"
        Public Shared ReadOnly Property HP4 As String = "HP"
        Public Shared ReadOnly Property HP5 As String = "HP"
        Public Shared ReadOnly Property Hewlett As String = "Hewlett-Packard"
        Public Shared ReadOnly Property Chimei As String = "Chimei Innolux"
        Public Shared ReadOnly Property Compal As String = "Compal"
        Public Shared ReadOnly Property Canosa As String = "Canosa"
        Public Shared ReadOnly Property Realtek As String = "Realtek"
        Public Shared ReadOnly Property Epiphan As String = "Epiphan"
        Public Shared ReadOnly Property Eonic As String = "Eonic"
        Public Shared ReadOnly Property Goldstar As String = "Goldstar"
        Public Shared ReadOnly Property MICROSOFT2 As String = "Microsoft"
        Public Shared ReadOnly Property Key_Digital_Systems_JNS As String = "Key Digital Systems"
        Public Shared ReadOnly Property Iiyama As String = "Iiyama"
        Public Shared ReadOnly Property Iiyama2 As String = "Iiyama"
        Public Shared ReadOnly Property Axion As String = "Axion"
        Public Shared ReadOnly Property Samsung As String = "Samsung"
        Public Shared ReadOnly Property Lenovo As String = "Lenovo"
        Public Shared ReadOnly Property Sceptre As String = "Sceptre"
        Public Shared ReadOnly Property MAT17_2 As String = "Panasonic"

        ' Column names (parameter names of the INSERT statements above)
        Public Class COMPUTERNAME
            ''' <summary>
            ''' Each nested class exists only to expose its Name. That text is both the dictionary
            ''' key and, with @ prefixed, the placeholder in the INSERT statements, so renaming a
            ''' value requires the SQL placeholder to change with it.
            ''' </summary>
            Public Shared ReadOnly Property Name As String = "ComputerName"
        End Class
        Public Class COMPUTER_USER
            Public Shared ReadOnly Property Name As String = "Computer_User"
        End Class
        Public Class manufacturer
            Public Shared ReadOnly Property Name As String = "Manufacturer"
        End Class
        Public Class model
            Public Shared ReadOnly Property Name As String = "Model"
        End Class
        Public Class systemtypecol
            Public Shared ReadOnly Property Name As String = "SystemType"
        End Class
        Public Class physicalMemory
            Public Shared ReadOnly Property Name As String = "PhysicalMemory"
        End Class
        Public Class SERIALNUMBER
            Public Shared ReadOnly Property Name As String = "SerialNumber"
        End Class
        Public Class Firewall
            Public Shared ReadOnly Property Name As String = "Firewall"
        End Class
        Public Class av
            Public Shared ReadOnly Property Name As String = "Av"
        End Class
        Public Class avenabled
            Public Shared ReadOnly Property Name As String = "AvEnabled"
        End Class
        Public Class avupdated
            Public Shared ReadOnly Property Name As String = "AvUpdated"
        End Class
        Public Class biosmanufacturer
            Public Shared ReadOnly Property Name As String = "BiosManufacturer"
        End Class
        Public Class biosversion
            Public Shared ReadOnly Property Name As String = "BiosVersion"
        End Class
        Public Class biosreleasedate
            Public Shared ReadOnly Property Name As String = "BiosReleaseDate"
        End Class
        Public Class office
            Public Shared ReadOnly Property Name As String = "Office"
        End Class
        Public Class Resolution
            Public Shared ReadOnly Property Name As String = "Resolution"
        End Class
        Public Class Notebook
            Public Shared ReadOnly Property Name As String = "Notebook"
        End Class
        Public Class MonitorSize
            Public Shared ReadOnly Property Name As String = "MonitorSize"
        End Class
        Public Class date_update
            Public Shared ReadOnly Property Name As String = "Date_Update"
        End Class
        ''' <summary>
        ''' Shared by every INSERT in this class (Connected, Computer, Video, Network, Display,
        ''' MIB), so the same key serves all of them.
        ''' </summary>
        Public Class date_insert
            Public Shared ReadOnly Property Name As String = "Date_Insert"
        End Class
        Public Class Agent
            Public Shared ReadOnly Property Name As String = "Agent"
        End Class
        Public Class AgentVersion
            Public Shared ReadOnly Property Name As String = "AgentVersion"
        End Class
        Public Class uptime
            Public Shared ReadOnly Property Name As String = "UpTime"
        End Class
        Public Class Domain
            Public Shared ReadOnly Property Name As String = "Domain"
        End Class
        ''' <summary>
        ''' Key of the foreign key column linking Video, Network and Display rows to a computer.
        ''' </summary>
        Public Class unique_id_computer
            Public Shared ReadOnly Property Name As String = "Id_Computer"
        End Class
        Public Class RAM
            Public Shared ReadOnly Property Name As String = "Ram"
        End Class
        Public Class DriverVersion
            Public Shared ReadOnly Property Name As String = "DriverVersion"
        End Class
        Public Class DriverDate
            Public Shared ReadOnly Property Name As String = "DriverDate"
        End Class
        ''' <summary>
        ''' Maps to Network.Enabled, not to the Enable column of Computer.
        ''' </summary>
        Public Class network_enabled
            Public Shared ReadOnly Property Name As String = "Enabled"
        End Class
        Public Class dhcp_enabled
            Public Shared ReadOnly Property Name As String = "DHCPEnabled"
        End Class
        Public Class ipaddress
            Public Shared ReadOnly Property Name As String = "IPAddress"
        End Class
        Public Class ipsubnet
            Public Shared ReadOnly Property Name As String = "IPSubnet"
        End Class
        Public Class dns
            Public Shared ReadOnly Property Name As String = "DNS"
        End Class
        Public Class defaultipgateway
            Public Shared ReadOnly Property Name As String = "DefaultIPGateway"
        End Class
        Public Class macaddress
            Public Shared ReadOnly Property Name As String = "MACAddress"
        End Class
        ''' <summary>
        ''' The class name differs from the column it feeds, Size of table Display.
        ''' </summary>
        Public Class Display_type
            Public Shared ReadOnly Property Name As String = "Size"
        End Class
        Public Class vendor
            Public Shared ReadOnly Property Name As String = "Vendor"
        End Class
        Public Class uavendor
            Public Shared ReadOnly Property Name As String = "Type"
        End Class
        Public Class oldoid
            Public Shared ReadOnly Property Name As String = "OldOID"
        End Class
        Public Class newoid
            Public Shared ReadOnly Property Name As String = "NewOID"
        End Class
        Public Class uamodificator
            Public Shared ReadOnly Property Name As String = "Modificator"
        End Class
        ''' <summary>
        ''' Feeds the MIB column Options.
        ''' </summary>
        Public Class snmp_option
            Public Shared ReadOnly Property Name As String = "Options"
        End Class

    End Class

End Namespace

Namespace ITAssetTool

    ''' <summary>
    ''' Strings of Database.ComputerInventory written as ITAssetTool.Language.X: the start of the DELETE statements that remove a
    ''' connected host and a stored credential; the caller appends the escaped name and the closing quote.
    ''' </summary>
    Public Class Language
        ''' <summary>
        ''' Completed as this &amp; name &amp; Apici, giving DELETE FROM Connected WHERE
        ''' ComputerName = '&lt;name&gt;', which removes only rows whose name matches exactly.
        ''' </summary>
        Public Shared ReadOnly Property sql_inventoryconnected_remove As String = "DELETE FROM Connected WHERE ComputerName = '"
        ''' <summary>
        ''' Completed with the user name and sql_inventorycredentialaudit_removecom from the Shared
        ''' Language class. Every IAT_Credential row with that username is deleted, whatever its
        ''' type.
        ''' </summary>
        Public Shared ReadOnly Property sql_inventorycredentialaudit_remove As String = "DELETE FROM IAT_Credential WHERE username = '"
    End Class

End Namespace
