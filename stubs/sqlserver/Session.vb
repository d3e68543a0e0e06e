' Stand-in for Microsoft SQL Server (see Program.vb): one client connection, served on its own
' thread. Each T-SQL statement is rewritten (TSql.vb) and run on this session's MariaDB connection;
' its results go back as TDS tokens (Tds.vb).
Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions
Imports MySqlConnector

Public Class Session
    ' PRELOGIN reply: VERSION 16.0.4000, ENCRYPTION = NOT_SUP (never 0 or 1: the client would start TLS).
    Private Shared ReadOnly PreloginReply As Byte() = {0, 0, &HB, 0, 6, 1, 0, &H11, 0, 1, &HFF, &H10, 0, &HF, &HA0, 0, 0, 2}
    Private Shared ReadOnly Verb As New Regex("^\s*(\w+)")
    Private ReadOnly _client As TcpClient
    Private ReadOnly _stream As NetworkStream
    Private ReadOnly _reader As TdsReader
    Private ReadOnly _writer As New TdsWriter()
    Private _db As MySqlConnection

    Public Sub New(client As TcpClient)
        _client = client
        _stream = client.GetStream()
        _reader = New TdsReader(_stream)
    End Sub

    ''' <summary>Answers the client's messages until it disconnects.</summary>
    Public Sub Run()
        Try
            Do
                Select Case _reader.ReadMessage()
                    Case &H12 : _writer.Bytes(PreloginReply)
                    Case &H10 : Login()
                    Case &H1
                        _reader.SkipAllHeaders()
                        Execute(_reader.Ucs2((_reader.Data.Length - _reader.Pos) \ 2), Nothing)
                    Case &H3 : Rpc()
                    Case &H6 : _writer.Done(&HFD, &H20, 0, 0) ' attention: the reply has already gone, acknowledge
                    Case Else : Exit Do                         ' -1 (client gone) or a message we do not know
                End Select
                _writer.Send(_stream)
            Loop
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is SocketException OrElse TypeOf ex Is ObjectDisposedException
            ' the client dropped the connection
        Catch ex As Exception
            Console.Error.WriteLine("session ended: " & ex.ToString())
        Finally
            If _db IsNot Nothing Then _db.Dispose()
            _client.Close()
        End Try
    End Sub

    ''' <summary>LOGIN7: the sign-in itself is accepted as it is (user, password or SSPI token); the
    ''' database (Initial Catalog) is opened in MariaDB, created with the destination schema if new.</summary>
    Private Sub Login()
        Dim database = _reader.LoginString(68)
        Try
            _db = Program.OpenDatabase(database)
            _writer.LoginAck(If(database = "", "master", database))
        Catch ex As Exception
            Console.Error.WriteLine("login to '" & database & "' failed: " & ex.Message)
            _writer.Error(18456, "Login failed for the stand-in database '" & database & "': " & ex.Message, 14)
            _writer.Done(&HFD, 2, 0, 0)
        End Try
    End Sub

    ''' <summary>RPC: sp_executesql (statement, declarations, then the named parameters).</summary>
    Private Sub Rpc()
        Dim parameters As New List(Of (String, Object))
        Try
            _reader.SkipAllHeaders()
            Dim nameLength = _reader.U16()
            Dim procedure = If(nameLength = &HFFFF, "procedure id " & _reader.U16(), _reader.Ucs2(nameLength))
            _reader.U16() ' option flags
            While _reader.Pos < _reader.Data.Length
                Dim name = _reader.Ucs2(_reader.U8())
                _reader.U8() ' status flags
                parameters.Add((name, _reader.ReadTypedValue()))
            End While
            If procedure <> "procedure id 10" Then Throw New NotSupportedException("the stand-in runs sp_executesql only, not " & procedure)
        Catch ex As Exception
            _writer.Error(2812, ex.Message)
            _writer.Done(&HFF, 3, 0, 0)
            EndProcedure()
            Return
        End Try
        Execute(CStr(parameters(0).Item2), parameters.Skip(2).ToList())
    End Sub

    Private Sub EndProcedure()
        _writer.U8(&H79) : _writer.I32(0)  ' RETURNSTATUS 0
        _writer.Done(&HFE, 0, 0, 0)        ' DONEPROC
    End Sub

    ''' <summary>Runs a batch (parameters Nothing) or an sp_executesql call statement by statement.
    ''' The first failing statement ends it with ERROR (class 16) + DONE, and the connection stays usable.</summary>
    Private Sub Execute(batch As String, parameters As List(Of (String, Object)))
        Dim rpc = parameters IsNot Nothing
        Dim token = If(rpc, &HFF, &HFD) ' DONEINPROC inside a procedure call, DONE in a batch
        Dim statements = TSql.ToMariaDb(batch)
        For i = 0 To statements.Count - 1
            Dim more = If(rpc OrElse i < statements.Count - 1, 1, 0)
            Dim mark = _writer.Length
            Try
                If Program.Trace Then Console.WriteLine("[" & _db.Database & "] " & statements(i))
                RunStatement(statements(i), parameters, token, more)
            Catch ex As Exception
                Console.Error.WriteLine("error: " & ex.Message & Environment.NewLine & "  T-SQL:   " & batch & Environment.NewLine & "  MariaDB: " & statements(i))
                _writer.Truncate(mark)
                _writer.Error(If(TypeOf ex Is MySqlException, 50000 + DirectCast(ex, MySqlException).Number, 50000), ex.Message)
                _writer.Done(token, 2 Or If(rpc, 1, 0), 0, 0)
                Exit For
            End Try
        Next
        If statements.Count = 0 AndAlso Not rpc Then _writer.Done(&HFD, 0, 0, 0)
        If rpc Then EndProcedure()
    End Sub

    Private Sub RunStatement(sql As String, parameters As List(Of (String, Object)), token As Integer, more As Integer)
        Using cmd As New MySqlCommand(sql, _db)
            If parameters IsNot Nothing Then
                For Each p In parameters
                    cmd.Parameters.AddWithValue(p.Item1, p.Item2)
                Next
            End If
            Using r = cmd.ExecuteReader()
                If r.FieldCount = 0 Then
                    ' DML reports its row count (curcmd INSERT C3 / DELETE C4 / UPDATE C5); other statements none.
                    Dim curCmd = Array.IndexOf({"INSERT", "DELETE", "UPDATE"}, Verb.Match(sql).Groups(1).Value.ToUpperInvariant())
                    If curCmd >= 0 Then
                        _writer.Done(token, &H10 Or more, &HC3 + curCmd, r.RecordsAffected)
                    Else
                        _writer.Done(token, more, 0, 0)
                    End If
                    Return
                End If
                ' The rows are read first, so that a failure comes before any COLMETADATA and the
                ' column types can follow the values (int or bigint, string length, decimal scale).
                Dim rows As New List(Of Object())
                While r.Read()
                    Dim values(r.FieldCount - 1) As Object
                    r.GetValues(values)
                    rows.Add(values)
                End While
                Dim names As New List(Of String), kinds As New List(Of ColumnKind), scales As New List(Of Integer)
                For i = 0 To r.FieldCount - 1
                    Dim column = i
                    Dim scale = 0
                    names.Add(r.GetName(i))
                    kinds.Add(Describe(r.GetFieldType(i), rows.Select(Function(v) v(column)).Where(Function(v) Not TypeOf v Is DBNull), scale))
                    scales.Add(scale)
                    If kinds(i) >= ColumnKind.NVarChar Then
                        For Each row In rows
                            If Not TypeOf row(i) Is DBNull Then row(i) = AsText(row(i))
                        Next
                    End If
                Next
                _writer.ColMetadata(names, kinds, scales)
                For Each row In rows
                    _writer.Row(row, kinds, scales)
                Next
                _writer.Done(token, &H10 Or more, &HC1, rows.Count)
            End Using
        End Using
    End Sub

    ''' <summary>The TDS column kind for a MariaDB column, given its .NET type and its non-NULL values.</summary>
    Private Shared Function Describe(type As Type, values As IEnumerable(Of Object), ByRef scale As Integer) As ColumnKind
        Select Case Type.GetTypeCode(type)
            Case TypeCode.Boolean
                Return ColumnKind.Bit
            Case TypeCode.SByte, TypeCode.Byte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32
                Return ColumnKind.Int4
            Case TypeCode.UInt32, TypeCode.Int64, TypeCode.UInt64
                ' MariaDB types COUNT(*) BIGINT where SQL Server says int.
                Dim fits = values.All(Function(v) Convert.ToDecimal(v) >= Integer.MinValue AndAlso Convert.ToDecimal(v) <= Integer.MaxValue)
                Return If(fits, ColumnKind.Int4, ColumnKind.Int8)
            Case TypeCode.Single, TypeCode.Double
                Return ColumnKind.Float
            Case TypeCode.Decimal
                scale = values.Select(Function(v) (Decimal.GetBits(CDec(v))(3) >> 16) And &HFF).DefaultIfEmpty(0).Max()
                Return ColumnKind.DecimalN
            Case TypeCode.DateTime
                Return ColumnKind.DateTime
            Case Else
                Return If(values.All(Function(v) AsText(v).Length <= 4000), ColumnKind.NVarChar, ColumnKind.NVarCharMax)
        End Select
    End Function

    Private Shared Function AsText(value As Object) As String
        If TypeOf value Is Byte() Then Return Encoding.UTF8.GetString(DirectCast(value, Byte()))
        Return Convert.ToString(value, Globalization.CultureInfo.InvariantCulture)
    End Function
End Class
