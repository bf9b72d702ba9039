' Replacement for the members of Lextm.SharpSnmpLib.Messaging that 003_SMNP/src/Module1.vb calls:
' Messenger.GetNextDiscovery / NextMessageId / NextRequestId / MaxMessageSize, Discovery.GetResponse -> ReportMessage,
' GetRequestMessage (SNMPv3 USM, 8 arguments) and GetNextRequestMessage (v1/v2c) with GetResponse(timeout, endpoint),
' ErrorException.Create. Messages go over UDP to the given endpoint (port 161 becomes SNMP_AGENT_PORT when set:
' see Wire.vb).
Imports System.Net
Imports Lextm.SharpSnmpLib.Security
Imports SnmpWire

Namespace Lextm.SharpSnmpLib.Messaging

    Public NotInheritable Class Messenger
        Private Shared _messageId As Integer = New Random().Next(1, 1000000)
        Private Shared _requestId As Integer = New Random().Next(1, 1000000)

        Public Shared ReadOnly Property NextMessageId As Integer
            Get
                Return Threading.Interlocked.Increment(_messageId)
            End Get
        End Property

        Public Shared ReadOnly Property NextRequestId As Integer
            Get
                Return Threading.Interlocked.Increment(_requestId)
            End Get
        End Property

        Public Shared ReadOnly Property MaxMessageSize As Integer
            Get
                Return 65507
            End Get
        End Property

        Public Shared Function GetNextDiscovery(type As SnmpType) As Discovery
            Return New Discovery(NextMessageId, NextRequestId, type)
        End Function
    End Class

    ' SNMPv3 message layout (RFC 3412/3414) shared by discovery and GET.
    Friend NotInheritable Class V3
        Friend Const NotInTimeWindows As String = "1.3.6.1.6.3.15.1.1.2.0"

        Friend Shared Function Build(messageId As Integer, maxSize As Integer, pdu As Byte(), engineId As Byte(), boots As Integer,
                                     time As Integer, user As Byte(), auth As AuthCore, priv As PrivCore) As Byte()
            Dim flags As Byte = 4
            If auth IsNot Nothing Then flags = flags Or CByte(1)
            If priv IsNot Nothing Then flags = flags Or CByte(2)
            Dim scoped = Ber.Tlv(&H30, Ber.Join(Ber.Octets(engineId), Ber.Octets(New Byte() {}), pdu))
            Dim privParams As Byte() = New Byte() {}
            If priv IsNot Nothing Then scoped = Ber.Octets(priv.Encrypt(scoped, engineId, boots, time, privParams))
            Dim header = Ber.Join(Ber.Int(3), Ber.Tlv(&H30, Ber.Join(Ber.Int(messageId), Ber.Int(maxSize), Ber.Octets(New Byte() {flags}), Ber.Int(3))))
            Dim secPrefix = Ber.Join(Ber.Octets(engineId), Ber.Int(boots), Ber.Int(time), Ber.Octets(user))
            Dim macLength = If(auth Is Nothing, 0, auth.MacLength)
            Dim secInner = Ber.Join(secPrefix, Ber.Octets(New Byte(macLength - 1) {}), Ber.Octets(privParams))
            Dim secSeq = Ber.Tlv(&H30, secInner)
            Dim secOct = Ber.Octets(secSeq)
            Dim body = Ber.Join(header, secOct, scoped)
            Dim msg = Ber.Tlv(&H30, body)
            If auth IsNot Nothing Then
                Dim offset = (msg.Length - body.Length) + header.Length + (secOct.Length - secSeq.Length) + (secSeq.Length - secInner.Length) + secPrefix.Length + 2
                Dim mac = auth.Mac(auth.AuthKey(engineId), msg)
                Array.Copy(mac, 0, msg, offset, mac.Length)
            End If
            Return msg
        End Function

        ' Decodes a v3 message: message id, engine id/boots/time of the sender, and the PDU (decrypted when needed).
        Friend Shared Function Read(data As Byte(), priv As PrivCore, ByRef messageId As Integer, ByRef engineId As Byte(),
                                    ByRef boots As Integer, ByRef time As Integer) As PduData
            Dim msg = Ber.Parse(data)
            If Ber.ToLong(msg.Children(0).Value) <> 3 Then Throw New FormatException("Not an SNMPv3 message.")
            messageId = CInt(Ber.ToLong(msg.Children(1).Children(0).Value))
            Dim sec = Ber.Parse(msg.Children(2).Value)
            engineId = sec.Children(0).Value
            boots = CInt(Ber.ToLong(sec.Children(1).Value))
            time = CInt(Ber.ToLong(sec.Children(2).Value))
            Dim scoped = msg.Children(3)
            If scoped.Tag = 4 Then
                If priv Is Nothing Then Throw New FormatException("Encrypted reply without a privacy provider.")
                scoped = Ber.Parse(priv.Decrypt(scoped.Value, engineId, boots, time, sec.Children(5).Value))
            End If
            Return Ber.ReadPdu(scoped.Children(2))
        End Function
    End Class

    Friend NotInheritable Class ReceivedMessage
        Implements ISnmpMessage
        Private ReadOnly _pdu As ISnmpPdu

        Friend Sub New(pdu As PduData)
            _pdu = New ReceivedPdu(pdu)
        End Sub

        Public ReadOnly Property Pdu As ISnmpPdu Implements ISnmpMessage.Pdu
            Get
                Return _pdu
            End Get
        End Property
    End Class

    ' The agent's report to a discovery request: carries its engine id, boots and time.
    Public NotInheritable Class ReportMessage
        Implements ISnmpMessage
        Private ReadOnly _pdu As ISnmpPdu
        Friend ReadOnly EngineId As Byte()
        Friend ReadOnly Boots As Integer
        Private ReadOnly _time As Integer
        Private ReadOnly _received As Stopwatch = Stopwatch.StartNew()

        Friend Sub New(pdu As PduData, engineId As Byte(), boots As Integer, time As Integer)
            _pdu = New ReceivedPdu(pdu)
            Me.EngineId = engineId
            Me.Boots = boots
            _time = time
        End Sub

        ' Agent time now, counted from the report.
        Friend ReadOnly Property Time As Integer
            Get
                Return _time + CInt(_received.ElapsedMilliseconds \ 1000)
            End Get
        End Property

        Public ReadOnly Property Pdu As ISnmpPdu Implements ISnmpMessage.Pdu
            Get
                Return _pdu
            End Get
        End Property
    End Class

    Public NotInheritable Class Discovery
        Private ReadOnly _messageId As Integer
        Private ReadOnly _requestId As Integer
        Private ReadOnly _type As SnmpType

        Friend Sub New(messageId As Integer, requestId As Integer, type As SnmpType)
            _messageId = messageId
            _requestId = requestId
            _type = type
        End Sub

        Public Function GetResponse(timeout As Integer, receiver As IPEndPoint) As ReportMessage
            Dim request = V3.Build(_messageId, Messenger.MaxMessageSize, Ber.Pdu(CByte(_type), _requestId, New String() {}),
                                   New Byte() {}, 0, 0, New Byte() {}, Nothing, Nothing)
            Dim result As ReportMessage = Nothing
            Ber.Exchange(request, receiver, timeout, 0,
                Function(reply)
                    Dim mid As Integer, engine As Byte() = Nothing, boots As Integer, time As Integer
                    Dim pdu = V3.Read(reply, Nothing, mid, engine, boots, time)
                    If mid <> _messageId Then Return False
                    result = New ReportMessage(pdu, engine, boots, time)
                    Return True
                End Function)
            Return result
        End Function
    End Class

    Public NotInheritable Class GetRequestMessage
        Private ReadOnly _messageId As Integer
        Private ReadOnly _requestId As Integer
        Private ReadOnly _user As OctetString
        Private ReadOnly _variables As IList(Of Variable)
        Private ReadOnly _priv As PrivCore
        Private ReadOnly _maxSize As Integer
        Private ReadOnly _report As ReportMessage

        Public Sub New(version As VersionCode, messageId As Integer, requestId As Integer, userName As OctetString,
                       variables As IList(Of Variable), privacy As IPrivacyProvider, maxMessageSize As Integer, report As ISnmpMessage)
            If version <> VersionCode.V3 Then Throw New ArgumentException("Only SNMP v3 is supported.", NameOf(version))
            If privacy Is Nothing Then Throw New ArgumentNullException(NameOf(privacy))
            If report Is Nothing Then Throw New ArgumentNullException(NameOf(report))
            _messageId = messageId
            _requestId = requestId
            _user = userName
            _variables = variables
            ' Both casts narrow the library's contract: only a privacy provider built on this
            ' stub's PrivacyProviderBase and only a ReportMessage from Discovery.GetResponse pass
            ' here, where the library takes any IPrivacyProvider and any ISnmpMessage as the
            ' report.
            _priv = DirectCast(privacy, IPrivCore).Core
            _maxSize = maxMessageSize
            _report = DirectCast(report, ReportMessage)
        End Sub

        Public Function GetResponse(timeout As Integer, receiver As IPEndPoint) As ISnmpMessage
            Dim boots = _report.Boots
            Dim time = _report.Time
            Dim engineId = _report.EngineId
            For attempt = 1 To 2
                Dim request = V3.Build(_messageId, _maxSize, Ber.Pdu(CByte(SnmpType.GetRequestPdu), _requestId, _variables.Select(Function(v) v.Id.ToString())),
                                       engineId, boots, time, _user.Raw, _priv.Auth, _priv)
                Dim pdu As PduData = Nothing
                Dim rBoots As Integer, rTime As Integer, rEngine As Byte() = Nothing
                Ber.Exchange(request, receiver, timeout, 0,
                    Function(reply)
                        Dim mid As Integer
                        pdu = V3.Read(reply, _priv, mid, rEngine, rBoots, rTime)
                        Return mid = _messageId
                    End Function)
                ' the agent's clock differs from the report: take its time and send once more
                If attempt = 1 AndAlso pdu.Tag = &HA8 AndAlso pdu.Oids.Count > 0 AndAlso pdu.Oids(0) = V3.NotInTimeWindows Then
                    boots = rBoots
                    time = rTime
                    engineId = rEngine
                    Continue For
                End If
                ' any other report means the request was refused (unknown user, wrong digest, decryption error...)
                If pdu.Tag = &HA8 Then
                    Throw New InvalidOperationException(String.Format("The agent sent a report: {0} = {1}.",
                        If(pdu.Oids.Count > 0, pdu.Oids(0), ""), If(pdu.Values.Count > 0, SnmpValue.FromBer(pdu.Values(0)).ToString(), "")))
                End If
                Return New ReceivedMessage(pdu)
            Next
            Return Nothing
        End Function
    End Class

    Public NotInheritable Class GetNextRequestMessage
        Private ReadOnly _requestId As Integer
        Private ReadOnly _version As VersionCode
        Private ReadOnly _community As OctetString
        Private ReadOnly _variables As IList(Of Variable)

        Public Sub New(requestId As Integer, version As VersionCode, community As OctetString, variables As IList(Of Variable))
            If version = VersionCode.V3 Then Throw New ArgumentException("SNMP v3 needs a security model.", NameOf(version))
            _requestId = requestId
            _version = version
            _community = community
            _variables = variables
        End Sub

        Public Function GetResponse(timeout As Integer, receiver As IPEndPoint) As ISnmpMessage
            Dim request = Ber.CommunityMessage(_version, _community.Raw, Ber.Pdu(&HA1, _requestId, _variables.Select(Function(v) v.Id.ToString())))
            Dim pdu As PduData = Nothing
            Ber.Exchange(request, receiver, timeout, 0,
                Function(reply)
                    Dim msg = Ber.Parse(reply)
                    pdu = Ber.ReadPdu(msg.Children(2))
                    Return pdu.RequestId = _requestId
                End Function)
            Return New ReceivedMessage(pdu)
        End Function
    End Class

    Public Class ErrorException
        Inherits Exception

        Private Sub New(message As String)
            MyBase.New(message)
        End Sub

        ''' <summary>
        ''' The library's ErrorException keeps the agent and the reply as properties; this stub has
        ''' neither and only writes the agent and the reply's error status into the message text.
        ''' </summary>
        Public Shared Function Create(message As String, agent As IPAddress, body As ISnmpMessage) As ErrorException
            Return New ErrorException(String.Format("{0} (agent {1}, error status {2})", message, agent, body.Pdu.ErrorStatus.ToInt32()))
        End Function
    End Class
End Namespace
