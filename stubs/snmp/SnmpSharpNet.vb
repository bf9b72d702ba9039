' Replacement for the members of SnmpSharpNet that 003_SMNP/src/Module1.vb calls:
' SnmpVersion (Ver1/Ver2/Ver3), Oid(String) (dictionary key), AsnType.Type + ToString(), SnmpConstants.GetTypeName(Byte),
' SimpleSnmp(host, community) with Valid and GetNext(version, oids) (v1/v2c GETNEXT over UDP port 161,
' or the port in SNMP_AGENT_PORT: see Wire.vb).
Imports System.Net
Imports System.Text
Imports SnmpWire

Namespace SnmpSharpNet

    Public Enum SnmpVersion
        Ver1 = 0
        Ver2 = 1
        Ver3 = 3
    End Enum

    Public NotInheritable Class Oid
        Private ReadOnly _text As String

        Public Sub New(value As String)
            _text = String.Join(".", Ber.ParseOid(value))
        End Sub

        Public Overrides Function ToString() As String
            Return _text
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean
            Dim o = TryCast(obj, Oid)
            Return o IsNot Nothing AndAlso o._text = _text
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return _text.GetHashCode()
        End Function
    End Class

    ' A received value: its BER type byte and its text.
    Public Class AsnType
        ''' <summary>
        ''' Every received value is this one concrete class, so it cannot be cast to types such as
        ''' Integer32 or OctetString, as it can in the library, where AsnType is their abstract
        ''' base.
        ''' </summary>
        Private ReadOnly _type As Byte
        Private ReadOnly _value As Byte()

        Friend Sub New(node As BerNode)
            _type = node.Tag
            _value = node.Value
        End Sub

        Public ReadOnly Property Type As Byte
            Get
                Return _type
            End Get
        End Property

        Public Overrides Function ToString() As String
            Select Case _type
                Case &H2
                    Return Ber.ToLong(_value).ToString()
                Case &H4
                    Return Ber.OctetText(_value)
                Case &H5
                    Return "Null"
                Case &H6
                    Return Ber.OidText(_value)
                Case &H40
                    Return String.Join(".", _value)
                Case &H41, &H42, &H46, &H47
                    Return Ber.ToULong(_value).ToString()
                Case &H43
                    Dim t = Ber.ToULong(_value)
                    Dim s As New StringBuilder()
                    If t >= 8640000UL Then s.AppendFormat("{0}d ", t \ 8640000UL)
                    s.AppendFormat("{0}h {1}m {2}s {3}ms", (t \ 360000UL) Mod 24UL, (t \ 6000UL) Mod 60UL, (t \ 100UL) Mod 60UL, (t Mod 100UL) * 10UL)
                    Return s.ToString()
                Case &H80
                    Return "SNMP No-Such-Object"
                Case &H81
                    Return "SNMP No-Such-Instance"
                Case &H82
                    Return "SNMP End-of-MIB-View"
                Case Else
                    Return BitConverter.ToString(_value).Replace("-", " ")
            End Select
        End Function
    End Class

    Public NotInheritable Class SnmpConstants
        Public Shared Function GetTypeName(type As Byte) As String
            Select Case type
                Case &H2 : Return "Integer32"
                Case &H4 : Return "OctetString"
                Case &H5 : Return "Null"
                Case &H6 : Return "ObjectId"
                Case &H40 : Return "IPAddress"
                Case &H41 : Return "Counter32"
                Case &H42 : Return "Gauge32"
                Case &H43 : Return "TimeTicks"
                Case &H44 : Return "Opaque"
                Case &H46 : Return "Counter64"
                Case &H47 : Return "Unsigned32"
                Case &H80 : Return "NoSuchObject"
                Case &H81 : Return "NoSuchInstance"
                Case &H82 : Return "EndOfMibView"
                Case Else : Return "Unknown"
            End Select
        End Function
    End Class

    Public Class SimpleSnmp
        Private ReadOnly _peer As IPAddress
        Private ReadOnly _community As String
        ''' <summary>
        ''' Port, timeout and retry count are fixed constants here, while the library's SimpleSnmp
        ''' exposes them as the settable PeerPort, Timeout and Retry properties.
        ''' </summary>
        Private Const Port As Integer = 161
        Private Const Timeout As Integer = 2000
        Private Const Retry As Integer = 2
        Private Shared _requestId As Integer = New Random().Next(1, 1000000)

        Public Sub New(peerName As String, community As String)
            _community = community
            Try
                Dim ip As IPAddress = Nothing
                If IPAddress.TryParse(peerName, ip) Then
                    _peer = ip
                Else
                    _peer = Dns.GetHostEntry(peerName).AddressList.FirstOrDefault(Function(a) a.AddressFamily = Sockets.AddressFamily.InterNetwork)
                End If
            Catch ex As Exception
                _peer = Nothing
            End Try
        End Sub

        Public ReadOnly Property Valid As Boolean
            Get
                Return _peer IsNot Nothing AndAlso Not String.IsNullOrEmpty(_community)
            End Get
        End Property

        ' GETNEXT of every OID in one request; Nothing when the agent does not answer or reports an error.
        Public Function GetNext(version As SnmpVersion, oidList As String()) As Dictionary(Of Oid, AsnType)
            If Not Valid OrElse oidList Is Nothing OrElse oidList.Length = 0 Then Return Nothing
            If version <> SnmpVersion.Ver1 AndAlso version <> SnmpVersion.Ver2 Then Return Nothing
            Try
                Dim id = Threading.Interlocked.Increment(_requestId)
                Dim request = Ber.CommunityMessage(version, Encoding.UTF8.GetBytes(_community), Ber.Pdu(&HA1, id, oidList))
                Dim pdu As PduData = Nothing
                Ber.Exchange(request, New IPEndPoint(_peer, Port), Timeout, Retry,
                    Function(reply)
                        pdu = Ber.ReadPdu(Ber.Parse(reply).Children(2))
                        Return pdu.RequestId = id
                    End Function)
                If pdu.ErrorStatus <> 0 Then Return Nothing
                Dim result As New Dictionary(Of Oid, AsnType)
                For i = 0 To pdu.Oids.Count - 1
                    Dim key As New Oid(pdu.Oids(i))
                    If Not result.ContainsKey(key) Then result.Add(key, New AsnType(pdu.Values(i)))
                Next
                Return result
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
    End Class
End Namespace
