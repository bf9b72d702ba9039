''' <summary>
''' Members have no explicit values, so they count up from zero in order; inserting or reordering
''' one renumbers all later members.
''' </summary>
Public Enum TableList
    ''' <summary>
    ''' NONE is 0, the default value of any unset TableList variable.
    ''' </summary>
    NONE
    Computer
    Config
    Connected
    Dashboard
    OperatingSystem
    Report
    Security
    Software
    SoftwarePc
    Exclusion
    SAM
    SAM_TARGET
    Note
    Reference
    Login
    Tab_Var
    Syslog
    SyslogConfig
    Smnp
    Share
    ''' <summary>
    ''' Last member, so its value is 21.
    ''' </summary>
    SoftwarePcT
End Enum
