' Replacement for the members of Lextm.SharpSnmpLib (namespace Lextm.SharpSnmpLib) that 003_SMNP/src/Module1.vb calls:
' SnmpType.GetRequestPdu, OctetString(String), ObjectIdentifier(String), Variable(ObjectIdentifier) + .Data,
' ISnmpData.ToString(), ISnmpPdu.ErrorStatus (Integer32.ToInt32()) and .Variables, ISnmpMessage.Pdu.
Imports System.Text
Imports SnmpWire

Namespace Lextm.SharpSnmpLib

    Public Enum SnmpType
        GetRequestPdu = &HA0
    End Enum

    Public Enum VersionCode
        V1 = 0
        V2 = 1
        V3 = 3
    End Enum

    ' Value carried by a variable binding; ToString() gives the text the callers store.
    Public Interface ISnmpData
    End Interface

    Public NotInheritable Class OctetString
        Implements ISnmpData
        Friend ReadOnly Raw As Byte()

        Public Sub New(content As String)
            ' Null content becomes an empty string here, whereas the library's constructor throws
            ' ArgumentNullException.
            Raw = Encoding.UTF8.GetBytes(If(content, ""))
        End Sub

        Friend Sub New(raw As Byte())
            Me.Raw = raw
        End Sub

        Public Overrides Function ToString() As String
            Return Ber.OctetText(Raw)
        End Function
    End Class

    Public NotInheritable Class ObjectIdentifier
        Implements ISnmpData
        Private ReadOnly _text As String

        Public Sub New(text As String)
            _text = String.Join(".", Ber.ParseOid(text))
        End Sub

        Public Overrides Function ToString() As String
            Return _text
        End Function
    End Class

    Public NotInheritable Class Integer32
        Implements ISnmpData
        Private ReadOnly _value As Integer

        ''' <summary>
        ''' This constructor is Friend, so callers cannot create an Integer32 themselves; the
        ''' library's Integer32(Int32) constructor is public.
        ''' </summary>
        Friend Sub New(value As Integer)
            _value = value
        End Sub

        Public Function ToInt32() As Integer
            Return _value
        End Function

        Public Overrides Function ToString() As String
            Return _value.ToString(Globalization.CultureInfo.InvariantCulture)
        End Function
    End Class

    ' Any other decoded value (counters, gauges, time ticks, addresses, null and the v2 exceptions).
    Friend NotInheritable Class SnmpValue
        Implements ISnmpData
        Private ReadOnly _text As String

        Friend Sub New(text As String)
            _text = text
        End Sub

        Public Overrides Function ToString() As String
            Return _text
        End Function

        ''' <summary>
        ''' Counters, gauges, time ticks, addresses, Null and the exception values all come back as
        ''' plain SnmpValue text, whereas the library decodes each into its own type, such as
        ''' Counter32, Gauge32, TimeTicks or IP.
        ''' </summary>
        Friend Shared Function FromBer(n As BerNode) As ISnmpData
            Select Case n.Tag
                Case &H2
                    Return New Integer32(CInt(Ber.ToLong(n.Value)))
                Case &H4
                    Return New OctetString(n.Value)
                Case &H6
                    Return New ObjectIdentifier(Ber.OidText(n.Value))
                Case &H5
                    Return New SnmpValue("Null")
                Case &H40
                    Return New SnmpValue(String.Join(".", n.Value))
                Case &H41, &H42, &H46, &H47
                    Return New SnmpValue(Ber.ToULong(n.Value).ToString())
                Case &H43
                    Return New SnmpValue(TimeSpan.FromMilliseconds(Ber.ToULong(n.Value) * 10.0).ToString())
                Case &H80
                    Return New SnmpValue("NoSuchObject")
                Case &H81
                    Return New SnmpValue("NoSuchInstance")
                Case &H82
                    Return New SnmpValue("EndOfMibView")
                Case Else
                    Return New SnmpValue(BitConverter.ToString(n.Value).Replace("-", " "))
            End Select
        End Function
    End Class

    Public NotInheritable Class Variable
        Public Sub New(id As ObjectIdentifier)
            Me.Id = id
            Data = New SnmpValue("Null")
        End Sub

        Friend Sub New(id As ObjectIdentifier, data As ISnmpData)
            Me.Id = id
            Me.Data = data
        End Sub

        Public ReadOnly Property Id As ObjectIdentifier
        Public ReadOnly Property Data As ISnmpData
    End Class

    Public Interface ISnmpPdu
        ReadOnly Property ErrorStatus As Integer32
        ReadOnly Property Variables As IList(Of Variable)
    End Interface

    Public Interface ISnmpMessage
        ReadOnly Property Pdu As ISnmpPdu
    End Interface

    ' A received PDU.
    Friend NotInheritable Class ReceivedPdu
        Implements ISnmpPdu
        Friend ReadOnly Data As PduData
        Private ReadOnly _variables As New List(Of Variable)

        Friend Sub New(data As PduData)
            Me.Data = data
            For i = 0 To data.Oids.Count - 1
                _variables.Add(New Variable(New ObjectIdentifier(data.Oids(i)), SnmpValue.FromBer(data.Values(i))))
            Next
        End Sub

        Public ReadOnly Property ErrorStatus As Integer32 Implements ISnmpPdu.ErrorStatus
            Get
                Return New Integer32(Data.ErrorStatus)
            End Get
        End Property

        Public ReadOnly Property Variables As IList(Of Variable) Implements ISnmpPdu.Variables
            Get
                Return _variables
            End Get
        End Property
    End Class
End Namespace
