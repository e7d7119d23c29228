' Stand-in for SQL Server. It listens on 127.0.0.1 and speaks to SqlClient the part of TDS
' (MS-TDS) that the site uses: pre-login without encryption, login, SQL batches, the
' sp_executesql RPC and local transactions. Every statement runs on PostgreSQL through Npgsql,
' with the @-named parameters handed over by name; rows, counts and errors all come from PostgreSQL.
' Usage: SqlServer <port> <Npgsql connection string>
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports Npgsql
Imports NpgsqlTypes

Module SqlServer
    Private pgConnStr As String
    Private ReadOnly UCS2 As Encoding = Encoding.Unicode
    ' Collation LCID 0x0409, sort id 52: SQL_Latin1_General_CP1_CI_AS, code page 1252.
    Private ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}

    Sub Main(args As String())
        pgConnStr = args(1)
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & args(0))
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Call New Thread(Sub() Serve(client)) With {.IsBackground = True}.Start()
        Loop
    End Sub

    Private Sub Serve(client As TcpClient)
        Using pg As New NpgsqlConnection(pgConnStr), net As NetworkStream = client.GetStream()
            Do
                Dim type As Byte
                Dim msg As Byte() = ReadMessage(net, type)
                If msg Is Nothing Then Exit Do
                Dim out As New MemoryStream
                Dim w As New BinaryWriter(out)
                Select Case type
                    Case &H12 ' PRELOGIN: VERSION and ENCRYPTION (2, not supported)
                        w.Write(New Byte() {0, 0, 11, 0, 6, 1, 0, 17, 0, 1, &HFF, 15, 0, 7, &HD0, 0, 0, 2})
                    Case &H10 ' LOGIN7: accepted as it is
                        ' Any login is accepted without checking the user name or password, unlike
                        ' SQL Server, which verifies them.
                        If pg.State <> Data.ConnectionState.Open Then pg.Open()
                        Dim env As New BinaryWriter(New MemoryStream)
                        env.Write(CByte(7)) : env.Write(CByte(5)) : env.Write(Collation) : env.Write(CByte(0))
                        Token(w, &HE3, env)
                        Dim ack As New BinaryWriter(New MemoryStream)
                        ack.Write(CByte(1)) : ack.Write(New Byte() {&H74, 0, 0, 4}) : BVarchar(ack, "SqlServer stand-in") : ack.Write(New Byte() {15, 0, 7, &HD0})
                        Token(w, &HAD, ack)
                        Done(w, &HFD, 0, 0)
                    Case 1, 3 ' SQL batch, RPC
                        Execute(pg, msg, type = 3, w)
                    Case &HE ' transaction manager request: 5 begin, 7 commit, 8 rollback
                        Dim request As Integer = BitConverter.ToUInt16(msg, BitConverter.ToInt32(msg, 0))
                        Call New NpgsqlCommand(If(request = 5, "BEGIN", If(request = 7, "COMMIT", "ROLLBACK")), pg).ExecuteNonQuery()
                        ' ENVCHANGE 8 (begun) carries the new descriptor, 9 and 10 (ended) the old one.
                        Dim env As New BinaryWriter(New MemoryStream)
                        env.Write(CByte(If(request = 5, 8, request + 2)))
                        If request <> 5 Then env.Write(CByte(0))
                        ' The transaction descriptor is always 1, whereas SQL Server gives each
                        ' transaction its own.
                        env.Write(CByte(8)) : env.Write(1L)
                        If request = 5 Then env.Write(CByte(0))
                        Token(w, &HE3, env)
                        Done(w, &HFD, 0, 0)
                    Case 6 ' attention
                        ' An attention is only acknowledged; the statement before it has already
                        ' run to its end on this thread, so nothing is cancelled.
                        Done(w, &HFD, &H20, 0)
                End Select
                Send(net, out.ToArray())
            Loop
        End Using
    End Sub

    ''' <summary>Reads packets up to the one marked end of message; Nothing when the client has gone.</summary>
    Private Function ReadMessage(net As Stream, ByRef type As Byte) As Byte()
        Dim msg As New MemoryStream
        Dim header(7) As Byte
        Do
            If Not ReadFull(net, header) Then Return Nothing
            type = header(0)
            Dim body((header(2) * 256 + header(3)) - 9) As Byte
            If Not ReadFull(net, body) Then Return Nothing
            msg.Write(body, 0, body.Length)
        Loop Until (header(1) And 1) = 1
        Return msg.ToArray()
    End Function

    Private Function ReadFull(net As Stream, buffer As Byte()) As Boolean
        Dim got As Integer = 0
        While got < buffer.Length
            Dim n As Integer = net.Read(buffer, got, buffer.Length - got)
            If n = 0 Then Return False
            got += n
        End While
        Return True
    End Function

    ''' <summary>Sends a tabular result in packets of at most 4096 bytes.</summary>
    Private Sub Send(net As Stream, data As Byte())
        Dim offset As Integer = 0, packetId As Byte = 1
        Do
            Dim size As Integer = Math.Min(4088, data.Length - offset)
            Dim last As Boolean = offset + size = data.Length
            net.Write(New Byte() {4, If(last, 1, 0), (size + 8) >> 8, (size + 8) And 255, 0, 0, packetId, 0}, 0, 8)
            net.Write(data, offset, size)
            offset += size : packetId = (packetId + 1) And 255
            If last Then Exit Do
        Loop
    End Sub

    Private Sub Execute(pg As NpgsqlConnection, msg As Byte(), rpc As Boolean, w As BinaryWriter)
        Dim r As New BinaryReader(New MemoryStream(msg))
        r.ReadBytes(r.ReadInt32() - 4) ' ALL_HEADERS
        Dim cmd As New NpgsqlCommand("", pg)
        If Not rpc Then
            cmd.CommandText = UCS2.GetString(r.ReadBytes(msg.Length - CInt(r.BaseStream.Position)))
        Else
            ' The procedure id after 0xFFFF is read but never checked, so every RPC by id runs as
            ' sp_executesql and an RPC by name throws; SQL Server runs whichever procedure the id
            ' names.
            If r.ReadUInt16() = &HFFFF Then r.ReadUInt16() Else Throw New NotSupportedException("only sp_executesql")
            r.ReadUInt16() ' option flags
            Dim index As Integer = 0
            While r.BaseStream.Position < msg.Length
                Dim name As String = UCS2.GetString(r.ReadBytes(r.ReadByte() * 2)).TrimStart("@"c)
                r.ReadByte() ' status flags
                Dim pgType As NpgsqlDbType
                Dim value As Object = ReadValue(r, pgType)
                If index = 0 Then cmd.CommandText = value
                ' The second argument, the parameter declaration, is skipped, so parameter types
                ' come from the TDS types alone, whereas sp_executesql on SQL Server types the
                ' parameters by that declaration.
                If index >= 2 Then cmd.Parameters.Add(New NpgsqlParameter(name, pgType) With {.Value = If(value, DBNull.Value)})
                index += 1
            End While
        End If
        Dim inner As Byte = If(rpc, &HFF, &HFD), final As Byte = If(rpc, &HFE, &HFD)
        Dim start As Long = w.BaseStream.Position
        Try
            Using reader As NpgsqlDataReader = cmd.ExecuteReader()
                Do
                    If reader.FieldCount > 0 Then
                        WriteRows(reader, w)
                    End If
                Loop While reader.NextResult()
                reader.Close()
                Done(w, final, If(reader.RecordsAffected >= 0, &H10, 0), Math.Max(reader.RecordsAffected, 0))
            End Using
        Catch ex As Exception
            w.BaseStream.SetLength(start)
            Dim err As New BinaryWriter(New MemoryStream)
            err.Write(50000) : err.Write(CByte(1)) : err.Write(CByte(16))
            err.Write(CUShort(ex.Message.Length)) : err.Write(UCS2.GetBytes(ex.Message))
            BVarchar(err, "SqlServer") : BVarchar(err, "") : err.Write(1)
            Token(w, &HAA, err)
            Done(w, final, 2, 0)
        End Try
    End Sub

    ''' <summary>A parameter value of the types that SqlClient sends here: int, smallint, nvarchar and varchar.</summary>
    Private Function ReadValue(r As BinaryReader, ByRef pgType As NpgsqlDbType) As Object
        Dim tdsType As Byte = r.ReadByte()
        Select Case tdsType
            Case &H26 ' INTN
                Dim size As Byte = r.ReadByte()
                pgType = If(size = 2, NpgsqlDbType.Smallint, If(size = 8, NpgsqlDbType.Bigint, NpgsqlDbType.Integer))
                Select Case r.ReadByte()
                    Case 0 : Return Nothing
                    Case 1 : Return CShort(r.ReadByte())
                    Case 2 : Return r.ReadInt16()
                    Case 4 : Return r.ReadInt32()
                    Case Else : Return r.ReadInt64()
                End Select
            Case &HE7, &HEF, &HA7, &HAF ' NVARCHAR, NCHAR, VARCHAR, CHAR
                r.ReadUInt16() : r.ReadBytes(5) ' max length, collation
                pgType = NpgsqlDbType.Unknown ' PostgreSQL infers the type, as SQL Server converts
                Dim size As UShort = r.ReadUInt16()
                If size = &HFFFF Then Return Nothing
                Return If(tdsType >= &HE7, UCS2, Encoding.Latin1).GetString(r.ReadBytes(size))
            Case Else
                Throw New NotSupportedException("parameter type")
        End Select
    End Function

    ''' <summary>COLMETADATA and ROW tokens, integers as INTN, other numbers as FLTN, the rest as NVARCHAR.</summary>
    Private Sub WriteRows(reader As NpgsqlDataReader, w As BinaryWriter)
        Dim n As Integer = reader.FieldCount
        Dim kinds(n - 1) As TypeCode
        w.Write(CByte(&H81)) : w.Write(CUShort(n))
        For i As Integer = 0 To n - 1
            kinds(i) = Type.GetTypeCode(reader.GetFieldType(i))
            w.Write(0) : w.Write(CUShort(1)) ' user type, nullable
            Select Case kinds(i)
                Case TypeCode.Int16 : w.Write(New Byte() {&H26, 2})
                Case TypeCode.Int32 : w.Write(New Byte() {&H26, 4})
                Case TypeCode.Int64 : w.Write(New Byte() {&H26, 8})
                ' Non-integer numbers, decimals included, go out as 8-byte floats, so SqlClient
                ' reads them as Double, unlike SQL Server, which keeps decimal columns decimal.
                Case TypeCode.Single, TypeCode.Double, TypeCode.Decimal : w.Write(New Byte() {&H6D, 8})
                ' Dates, booleans and every other type arrive as nvarchar text, not as SQL
                ' Server's own types.
                Case Else : w.Write(CByte(&HE7)) : w.Write(CUShort(8000)) : w.Write(Collation)
            End Select
            BVarchar(w, reader.GetName(i))
        Next
        Dim count As Long = 0
        While reader.Read()
            w.Write(CByte(&HD1))
            For i As Integer = 0 To n - 1
                Dim value As Object = reader.GetValue(i)
                Dim isNull As Boolean = value Is DBNull.Value
                Select Case kinds(i)
                    Case TypeCode.Int16 : w.Write(CByte(If(isNull, 0, 2))) : If Not isNull Then w.Write(CShort(value))
                    Case TypeCode.Int32 : w.Write(CByte(If(isNull, 0, 4))) : If Not isNull Then w.Write(CInt(value))
                    Case TypeCode.Int64 : w.Write(CByte(If(isNull, 0, 8))) : If Not isNull Then w.Write(CLng(value))
                    Case TypeCode.Single, TypeCode.Double, TypeCode.Decimal : w.Write(CByte(If(isNull, 0, 8))) : If Not isNull Then w.Write(CDbl(value))
                    Case Else
                        If isNull Then
                            w.Write(CUShort(&HFFFF))
                        Else
                            Dim bytes As Byte() = UCS2.GetBytes(value.ToString())
                            w.Write(CUShort(bytes.Length)) : w.Write(bytes)
                        End If
                End Select
            Next
            count += 1
        End While
        Done(w, &HFF, &H11, count) ' DONEINPROC: more, count
    End Sub

    Private Sub Done(w As BinaryWriter, token As Byte, status As UShort, count As Long)
        w.Write(token) : w.Write(status) : w.Write(CUShort(&HC1)) : w.Write(count)
    End Sub

    Private Sub Token(w As BinaryWriter, token As Byte, body As BinaryWriter)
        Dim bytes As Byte() = CType(body.BaseStream, MemoryStream).ToArray()
        w.Write(token) : w.Write(CUShort(bytes.Length)) : w.Write(bytes)
    End Sub

    Private Sub BVarchar(w As BinaryWriter, s As String)
        w.Write(CByte(s.Length)) : w.Write(UCS2.GetBytes(s))
    End Sub
End Module
