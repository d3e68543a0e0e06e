' Stand-in for Microsoft SQL Server (see Program.vb): the TDS wire format as Mono's
' System.Data.SqlClient speaks it (facts in shared/TDS-NOTES.md). TdsReader decodes the client's
' messages, TdsWriter builds the server's replies.
Imports System.IO
Imports System.Net.Sockets
Imports System.Text

''' <summary>Reads whole client messages (reassembling packets) and decodes their fields.</summary>
Public Class TdsReader
    Private ReadOnly _stream As Stream
    Public Data As Byte()
    Public Pos As Integer

    Public Sub New(stream As Stream)
        _stream = stream
    End Sub

    ''' <summary>Reads the packets of one message up to the one marked end-of-message (status bit 1).
    ''' Returns the packet type, or -1 when the client has gone.</summary>
    Public Function ReadMessage() As Integer
        Dim body As New MemoryStream()
        Dim header(7) As Byte
        Dim type As Integer
        Do
            If Not Fill(header) Then Return -1
            type = header(0)
            Dim payload(((CInt(header(2)) << 8) Or header(3)) - 9) As Byte
            If Not Fill(payload) Then Return -1
            body.Write(payload, 0, payload.Length)
        Loop Until (header(1) And 1) = 1
        Data = body.ToArray()
        Pos = 0
        Return type
    End Function

    Private Function Fill(buffer As Byte()) As Boolean
        Dim got = 0
        While got < buffer.Length
            Dim n = _stream.Read(buffer, got, buffer.Length - got)
            If n <= 0 Then Return False
            got += n
        End While
        Return True
    End Function

    Public Function U8() As Integer
        Pos += 1
        Return Data(Pos - 1)
    End Function

    Public Function U16() As Integer
        Pos += 2
        Return BitConverter.ToUInt16(Data, Pos - 2)
    End Function

    Public Function I32() As Integer
        Pos += 4
        Return BitConverter.ToInt32(Data, Pos - 4)
    End Function

    Public Function Take(count As Integer) As Byte()
        Dim result(count - 1) As Byte
        Array.Copy(Data, Pos, result, 0, count)
        Pos += count
        Return result
    End Function

    Public Function Ucs2(chars As Integer) As String
        Pos += chars * 2
        Return Encoding.Unicode.GetString(Data, Pos - chars * 2, chars * 2)
    End Function

    ''' <summary>Skips ALL_HEADERS (its first DWORD is its total length), found before batches and RPCs.</summary>
    Public Sub SkipAllHeaders()
        Pos = BitConverter.ToInt32(Data, 0)
    End Sub

    ''' <summary>The string at (offset u16, length-in-chars u16) stored at <paramref name="at"/> of a LOGIN7 message.</summary>
    Public Function LoginString(at As Integer) As String
        Dim offset = BitConverter.ToUInt16(Data, at), chars = BitConverter.ToUInt16(Data, at + 2)
        Return Encoding.Unicode.GetString(Data, offset, chars * 2)
    End Function

    ''' <summary>Reads one RPC parameter value after its TYPE_INFO; returns DBNull.Value for NULL. Only the
    ''' types EvteNia's parameters are sent as: int, bit, datetime, decimal, varchar and nvarchar.</summary>
    Public Function ReadTypedValue() As Object
        Dim type = U8()
        Select Case type
            Case &H26, &H68, &H6F ' INTN, BITN, DATETIMN: max length, then length + bytes
                U8()
                Dim length = U8()
                If length = 0 Then Return DBNull.Value
                Select Case type
                    Case &H26
                        Dim bytes = Take(length)
                        If length = 1 Then Return bytes(0)
                        If length = 2 Then Return BitConverter.ToInt16(bytes, 0)
                        If length = 4 Then Return BitConverter.ToInt32(bytes, 0)
                        Return BitConverter.ToInt64(bytes, 0)
                    Case &H68
                        Return U8() <> 0
                    Case Else
                        If length = 4 Then Return New DateTime(1900, 1, 1).AddDays(U16()).AddMinutes(U16())
                        Dim days = I32()
                        Return New DateTime(1900, 1, 1).AddDays(days).AddMilliseconds(Math.Round(CUInt(I32()) / 0.3))
                End Select
            Case &H6A, &H6C ' DECIMALN, NUMERICN: length, precision, scale; value = sign + magnitude
                U8() : U8()
                Dim scale = U8(), length = U8()
                If length = 0 Then Return DBNull.Value
                Dim positive = U8() = 1
                Dim magnitude(15) As Byte
                Array.Copy(Take(length - 1), magnitude, length - 1)
                Return New Decimal(BitConverter.ToInt32(magnitude, 0), BitConverter.ToInt32(magnitude, 4),
                                   BitConverter.ToInt32(magnitude, 8), Not positive, CByte(scale))
            Case &HE7, &HA7 ' NVARCHAR, VARCHAR (PLP when longer than 4000/8000)
                Dim maxLength = U16()
                Take(5) ' collation
                Dim bytes As Byte()
                If maxLength = &HFFFF Then
                    Dim total = BitConverter.ToInt64(Data, Pos)
                    Pos += 8
                    If total = -1 Then Return DBNull.Value
                    Dim plp As New MemoryStream()
                    Do
                        Dim chunk = I32()
                        If chunk = 0 Then Exit Do
                        plp.Write(Take(chunk), 0, chunk)
                    Loop
                    bytes = plp.ToArray()
                Else
                    Dim length = U16()
                    If length = &HFFFF Then Return DBNull.Value
                    bytes = Take(length)
                End If
                If type = &HE7 Then Return Encoding.Unicode.GetString(bytes)
                Return Encoding.GetEncoding(1252).GetString(bytes)
            Case Else
                Throw New NotSupportedException("parameter type 0x" & Hex(type) & " is not supported by the stand-in")
        End Select
    End Function
End Class

''' <summary>The kinds of result columns the stand-in sends: nullable N-types only.</summary>
Public Enum ColumnKind
    Int4
    Int8
    Float
    Bit
    DateTime
    DecimalN
    NVarChar
    NVarCharMax
End Enum

''' <summary>Builds one server reply (type 0x04) in memory and sends it in packets.</summary>
Public Class TdsWriter
    Public Const PacketSize As Integer = 4096 ' the client's size until a packet-size ENVCHANGE, which is never sent
    Private Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34} ' SQL_Latin1_General_CP1_CI_AS
    Private ReadOnly _body As New MemoryStream()

    Public ReadOnly Property Length As Long
        Get
            Return _body.Length
        End Get
    End Property

    ''' <summary>Drops what was written after <paramref name="mark"/> (a half-written result).</summary>
    Public Sub Truncate(mark As Long)
        _body.SetLength(mark)
    End Sub

    Public Sub U8(value As Integer)
        _body.WriteByte(CByte(value And &HFF))
    End Sub

    Public Sub U16(value As Integer)
        Bytes(BitConverter.GetBytes(CUShort(value And &HFFFF)))
    End Sub

    Public Sub I32(value As Integer)
        Bytes(BitConverter.GetBytes(value))
    End Sub

    Public Sub I64(value As Long)
        Bytes(BitConverter.GetBytes(value))
    End Sub

    Public Sub Bytes(data As Byte())
        _body.Write(data, 0, data.Length)
    End Sub

    ''' <summary>B_VARCHAR: 1-byte character count, then UCS-2.</summary>
    Public Sub BVarChar(text As String)
        U8(text.Length)
        Bytes(Encoding.Unicode.GetBytes(text))
    End Sub

    ''' <summary>US_VARCHAR: 2-byte character count, then UCS-2.</summary>
    Public Sub USVarChar(text As String)
        U16(text.Length)
        Bytes(Encoding.Unicode.GetBytes(text))
    End Sub

    Public Sub EnvChange(type As Integer, newValue As Byte(), oldValue As Byte())
        U8(&HE3)
        U16(3 + newValue.Length + oldValue.Length)
        U8(type)
        U8(newValue.Length) : Bytes(newValue)
        U8(oldValue.Length) : Bytes(oldValue)
    End Sub

    ''' <summary>ENVCHANGE with B_VARCHAR values (database: type 1).</summary>
    Public Sub EnvChange(type As Integer, newValue As String, oldValue As String)
        U8(&HE3)
        U16(3 + 2 * (newValue.Length + oldValue.Length))
        U8(type)
        BVarChar(newValue)
        BVarChar(oldValue)
    End Sub

    ''' <summary>The login reply: collation and database ENVCHANGEs, LOGINACK for TDS 7.4, DONE.</summary>
    Public Sub LoginAck(database As String)
        EnvChange(7, Collation, New Byte() {})
        EnvChange(1, database, "master")
        Dim program = "Microsoft SQL Server"
        U8(&HAD)
        U16(10 + program.Length * 2)
        U8(1)
        Bytes(New Byte() {&H74, 0, 0, &H4})
        BVarChar(program)
        Bytes(New Byte() {&H10, 0, &HF, &HA0})
        Done(&HFD, 0, 0, 0)
    End Sub

    ''' <summary>DONE (0xFD), DONEPROC (0xFE) or DONEINPROC (0xFF).</summary>
    Public Sub Done(token As Integer, status As Integer, curCmd As Integer, count As Long)
        U8(token)
        U16(status)
        U16(curCmd)
        I64(count)
    End Sub

    ''' <summary>ERROR token (class 16 leaves the connection usable).</summary>
    Public Sub [Error](number As Integer, message As String, Optional severity As Integer = 16)
        Dim server = "SqlServerStandIn"
        U8(&HAA)
        U16(4 + 1 + 1 + 2 + message.Length * 2 + 1 + server.Length * 2 + 1 + 4)
        I32(number)
        U8(1)
        U8(severity)
        USVarChar(message)
        BVarChar(server)
        BVarChar("")
        I32(1)
    End Sub

    Public Sub ColMetadata(names As IList(Of String), kinds As IList(Of ColumnKind), scales As IList(Of Integer))
        U8(&H81)
        U16(names.Count)
        For i = 0 To names.Count - 1
            I32(0)     ' user type
            U16(&H9)   ' nullable, updatable unknown
            Select Case kinds(i)
                Case ColumnKind.Int4 : U8(&H26) : U8(4)
                Case ColumnKind.Int8 : U8(&H26) : U8(8)
                Case ColumnKind.Float : U8(&H6D) : U8(8)
                Case ColumnKind.Bit : U8(&H68) : U8(1)
                Case ColumnKind.DateTime : U8(&H6F) : U8(8)
                Case ColumnKind.DecimalN : U8(&H6A) : U8(17) : U8(38) : U8(scales(i))
                Case ColumnKind.NVarChar : U8(&HE7) : U16(8000) : Bytes(Collation)
                Case ColumnKind.NVarCharMax : U8(&HE7) : U16(&HFFFF) : Bytes(Collation)
            End Select
            BVarChar(names(i))
        Next
    End Sub

    Public Sub Row(values As Object(), kinds As IList(Of ColumnKind), scales As IList(Of Integer))
        U8(&HD1)
        For i = 0 To values.Length - 1
            Dim v = values(i)
            If v Is Nothing OrElse TypeOf v Is DBNull Then
                If kinds(i) = ColumnKind.NVarChar Then
                    U16(&HFFFF)
                ElseIf kinds(i) = ColumnKind.NVarCharMax Then
                    I64(-1)
                Else
                    U8(0)
                End If
                Continue For
            End If
            Select Case kinds(i)
                Case ColumnKind.Int4 : U8(4) : I32(Convert.ToInt32(v))
                Case ColumnKind.Int8 : U8(8) : I64(Convert.ToInt64(v))
                Case ColumnKind.Float : U8(8) : Bytes(BitConverter.GetBytes(Convert.ToDouble(v)))
                Case ColumnKind.Bit : U8(1) : U8(If(Convert.ToBoolean(v), 1, 0))
                Case ColumnKind.DateTime
                    Dim d = CDate(v)
                    Dim days = (d.Date - New DateTime(1900, 1, 1)).Days
                    Dim ticks = CLng(Math.Round(d.TimeOfDay.TotalMilliseconds * 0.3))
                    If ticks >= 25920000 Then days += 1 : ticks = 0
                    U8(8) : I32(days) : I32(CInt(ticks))
                Case ColumnKind.DecimalN
                    Dim d = CDec(v)
                    Dim scaled = Decimal.Truncate(Math.Abs(d) * CDec(10 ^ scales(i)))
                    Dim bits = Decimal.GetBits(scaled)
                    U8(17) : U8(If(d < 0, 0, 1)) : I32(bits(0)) : I32(bits(1)) : I32(bits(2)) : I32(0)
                Case ColumnKind.NVarChar
                    Dim b = Encoding.Unicode.GetBytes(CStr(v))
                    U16(b.Length) : Bytes(b)
                Case ColumnKind.NVarCharMax
                    Dim b = Encoding.Unicode.GetBytes(CStr(v))
                    I64(b.Length)
                    If b.Length > 0 Then I32(b.Length) : Bytes(b)
                    I32(0)
            End Select
        Next
    End Sub

    ''' <summary>Sends everything written so far as one message and clears the buffer.</summary>
    Public Sub Send(stream As NetworkStream)
        Dim body = _body.ToArray()
        _body.SetLength(0)
        Dim offset = 0
        Do
            Dim size = Math.Min(PacketSize - 8, body.Length - offset)
            Dim last = offset + size >= body.Length
            Dim packet(size + 7) As Byte
            packet(0) = 4
            packet(1) = If(last, 1, 0)
            packet(2) = CByte((size + 8) >> 8)
            packet(3) = CByte((size + 8) And &HFF)
            packet(6) = 1
            Array.Copy(body, offset, packet, 8, size)
            stream.Write(packet, 0, packet.Length)
            offset += size
            If last Then Exit Do
        Loop
    End Sub
End Class
