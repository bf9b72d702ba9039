' Shared internals of the SNMP replacement library (stubs/snmp): BER encoding/decoding and the UDP exchange
' used by the replacements of Lextm.SharpSnmpLib and SnmpSharpNet. Nothing here is visible to callers.
' Port override: when the environment variable SNMP_AGENT_PORT holds a port number, every request that the callers
' address to UDP port 161 (the endpoints Module1 builds, and SimpleSnmp's default) goes to that port instead, e.g.
' SNMP_AGENT_PORT=16161 for the test agent of stubs/snmp/start.sh, which needs no privileges.
Imports System.Net
Imports System.Net.Sockets

Namespace SnmpWire

    ' One decoded BER element (constructed elements carry their children).
    Friend Class BerNode
        Public Tag As Byte
        Public Value As Byte()
        Public Children As New List(Of BerNode)
    End Class

    ' A decoded PDU: type tag, request id, error status/index and the variable bindings.
    Friend Class PduData
        Public Tag As Byte
        Public RequestId As Integer
        Public ErrorStatus As Integer
        Public ErrorIndex As Integer
        Public Oids As New List(Of String)
        Public Values As New List(Of BerNode)
    End Class

    Friend NotInheritable Class Ber

        Public Shared Function Tlv(tag As Byte, content As Byte()) As Byte()
            Dim len = content.Length
            Dim head As New List(Of Byte) From {tag}
            If len < 128 Then
                head.Add(CByte(len))
            Else
                Dim lb As New List(Of Byte)
                Dim l = len
                While l > 0
                    lb.Insert(0, CByte(l And &HFF))
                    l >>= 8
                End While
                head.Add(CByte(&H80 Or lb.Count))
                head.AddRange(lb)
            End If
            head.AddRange(content)
            Return head.ToArray()
        End Function

        Public Shared Function Join(ParamArray parts As Byte()()) As Byte()
            Dim r As New List(Of Byte)
            For Each p In parts
                r.AddRange(p)
            Next
            Return r.ToArray()
        End Function

        Public Shared Function Int(v As Long) As Byte()
            Dim b As New List(Of Byte)
            Do
                b.Insert(0, CByte(v And &HFF))
                v >>= 8
            Loop Until (v = 0 AndAlso (b(0) And &H80) = 0) OrElse (v = -1 AndAlso (b(0) And &H80) <> 0)
            Return Tlv(2, b.ToArray())
        End Function

        Public Shared Function Octets(b As Byte()) As Byte()
            Return Tlv(4, b)
        End Function

        Public Shared Function NullValue() As Byte()
            Return New Byte() {5, 0}
        End Function

        Public Shared Function ParseOid(text As String) As Long()
            Return text.Trim().TrimStart("."c).Split("."c).Select(Function(s) Long.Parse(s)).ToArray()
        End Function

        Public Shared Function Oid(text As String) As Byte()
            Dim arcs = ParseOid(text)
            Dim b As New List(Of Byte)
            Dim first As New List(Of Long)
            If arcs.Length >= 2 Then
                first.Add(arcs(0) * 40 + arcs(1))
                first.AddRange(arcs.Skip(2))
            Else
                first.AddRange(arcs)
            End If
            For Each a In first
                Dim chunk As New List(Of Byte) From {CByte(a And &H7F)}
                a >>= 7
                While a > 0
                    chunk.Insert(0, CByte((a And &H7F) Or &H80))
                    a >>= 7
                End While
                b.AddRange(chunk)
            Next
            Return Tlv(6, b.ToArray())
        End Function

        Public Shared Function OidText(v As Byte()) As String
            Dim arcs As New List(Of Long)
            Dim cur As Long = 0
            For Each x In v
                cur = (cur << 7) Or (x And &H7F)
                If (x And &H80) = 0 Then
                    If arcs.Count = 0 Then
                        Dim a0 = Math.Min(2L, cur \ 40)
                        arcs.Add(a0)
                        arcs.Add(cur - a0 * 40)
                    Else
                        arcs.Add(cur)
                    End If
                    cur = 0
                End If
            Next
            Return String.Join(".", arcs)
        End Function

        ' An octet string's text as both replaced libraries give it: the text when every byte is printable ASCII (tab,
        ' CR and LF too, and a closing NUL left out), else the bytes in hex, e.g. a MAC address "AE 61 5F D1 92 90".
        Public Shared Function OctetText(v As Byte()) As String
            Dim n = v.Length
            If n > 0 AndAlso v(n - 1) = 0 Then n -= 1
            For i = 0 To n - 1
                Dim c = v(i)
                If c > &H7E OrElse (c < &H20 AndAlso c <> 9 AndAlso c <> 10 AndAlso c <> 13) Then Return BitConverter.ToString(v).Replace("-", " ")
            Next
            Return Text.Encoding.ASCII.GetString(v, 0, n)
        End Function

        Public Shared Function ToLong(v As Byte()) As Long
            Dim r As Long = If(v.Length > 0 AndAlso (v(0) And &H80) <> 0, -1L, 0L)
            For Each x In v
                r = (r << 8) Or x
            Next
            Return r
        End Function

        Public Shared Function ToULong(v As Byte()) As ULong
            Dim r As ULong = 0
            For Each x In v
                r = (r << 8) Or x
            Next
            Return r
        End Function

        Public Shared Function Parse(data As Byte()) As BerNode
            Dim pos = 0
            Return Parse(data, pos)
        End Function

        Public Shared Function Parse(data As Byte(), ByRef pos As Integer) As BerNode
            Dim n As New BerNode With {.Tag = data(pos)}
            pos += 1
            Dim len As Integer = data(pos)
            pos += 1
            If (len And &H80) <> 0 Then
                Dim cnt = len And &H7F
                len = 0
                For i = 1 To cnt
                    len = (len << 8) Or data(pos)
                    pos += 1
                Next
            End If
            If pos + len > data.Length Then Throw New FormatException("Truncated BER data.")
            n.Value = New Byte(len - 1) {}
            Array.Copy(data, pos, n.Value, 0, len)
            pos += len
            If (n.Tag And &H20) <> 0 Then
                Dim p = 0
                While p < n.Value.Length
                    n.Children.Add(Parse(n.Value, p))
                End While
            End If
            Return n
        End Function

        ' PDU: tag { request-id, error-status, error-index, SEQUENCE OF { SEQUENCE { name, value } } }
        Public Shared Function Pdu(tag As Byte, requestId As Integer, oids As IEnumerable(Of String)) As Byte()
            Dim vbl As New List(Of Byte)
            For Each o In oids
                vbl.AddRange(Tlv(&H30, Join(Oid(o), NullValue())))
            Next
            Return Tlv(tag, Join(Int(requestId), Int(0), Int(0), Tlv(&H30, vbl.ToArray())))
        End Function

        Public Shared Function ReadPdu(n As BerNode) As PduData
            Dim p As New PduData With {
                .Tag = n.Tag,
                .RequestId = CInt(ToLong(n.Children(0).Value)),
                .ErrorStatus = CInt(ToLong(n.Children(1).Value)),
                .ErrorIndex = CInt(ToLong(n.Children(2).Value))}
            For Each vb In n.Children(3).Children
                p.Oids.Add(OidText(vb.Children(0).Value))
                p.Values.Add(vb.Children(1))
            Next
            Return p
        End Function

        ' v1/v2c message: SEQUENCE { version, community, PDU }
        Public Shared Function CommunityMessage(version As Integer, community As Byte(), pduBytes As Byte()) As Byte()
            Return Tlv(&H30, Join(Int(version), Octets(community), pduBytes))
        End Function

        ' Sends one datagram and waits for a reply accepted by `accept` (tries 1 + retries times).
        Public Shared Function Exchange(request As Byte(), receiver As IPEndPoint, timeout As Integer, retries As Integer,
                                        accept As Func(Of Byte(), Boolean)) As Byte()
            Dim port As Integer
            If receiver.Port = 161 AndAlso Integer.TryParse(Environment.GetEnvironmentVariable("SNMP_AGENT_PORT"), port) Then
                receiver = New IPEndPoint(receiver.Address, port)
            End If
            Using udp As New UdpClient(receiver.AddressFamily)
                For attempt = 0 To retries
                    udp.Send(request, request.Length, receiver)
                    Dim deadline = DateTime.UtcNow.AddMilliseconds(timeout)
                    Do
                        Dim left = CInt((deadline - DateTime.UtcNow).TotalMilliseconds)
                        If left <= 0 Then Exit Do
                        udp.Client.ReceiveTimeout = left
                        Dim from As New IPEndPoint(IPAddress.Any, 0)
                        Dim reply As Byte()
                        Try
                            reply = udp.Receive(from)
                        Catch ex As SocketException When ex.SocketErrorCode = SocketError.TimedOut OrElse ex.SocketErrorCode = SocketError.WouldBlock
                            Exit Do
                        End Try
                        Try
                            If accept(reply) Then Return reply
                        Catch ex As Exception
                            ' not a message for this request
                        End Try
                    Loop
                Next
            End Using
            Throw New TimeoutException(String.Format("Request timed out after {0}-ms.", timeout))
        End Function
    End Class
End Namespace
