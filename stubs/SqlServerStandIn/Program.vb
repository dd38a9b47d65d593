' Stand-in for Microsoft SQL Server, which can't be had here: a small TDS server on 127.0.0.1 that
' speaks the part of the protocol that System.Data.SqlClient under Mono uses for ResetDefaultAccount
' (PRELOGIN, LOGIN7, SQL batches and RPC calls of sp_executesql) and hands the SQL to SQLite.
' Any login is accepted, and the session is never encrypted.
' Usage: dotnet SqlServerStandIn.dll <port> <database file> <schema file>
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports Microsoft.Data.Sqlite

Module Program
    Private ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Private Const ServerName As String = "SqlServerStandIn"
    Private ConnectionString As String

    Sub Main(args As String())
        Dim isNew As Boolean = Not File.Exists(args(1))
        ConnectionString = New SqliteConnectionStringBuilder With {.DataSource = args(1)}.ToString()
        If isNew Then
            Using db As New SqliteConnection(ConnectionString), cmd As SqliteCommand = db.CreateCommand()
                db.Open()
                cmd.CommandText = File.ReadAllText(args(2))
                cmd.ExecuteNonQuery()
            End Using
        End If

        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Console.WriteLine("Listening on 127.0.0.1," & args(0))
        Do
            Dim client As TcpClient = listener.AcceptTcpClient()
            Dim session As New Thread(Sub() Serve(client)) With {.IsBackground = True}
            session.Start()
        Loop
    End Sub

    ''' <summary>Answers one client's messages until it disconnects.</summary>
    Private Sub Serve(client As TcpClient)
        Using stream As NetworkStream = client.GetStream(), db As New SqliteConnection(ConnectionString)
            db.Open()
            Try
                Do
                    Dim type As Byte
                    Dim message As Byte() = ReadMessage(stream, type)
                    Dim reply As New BinaryWriter(New MemoryStream())
                    Select Case type
                        Case &H12 ' PRELOGIN: version 11.0, encryption not supported
                            reply.Write(New Byte() {0, 0, 11, 0, 6, 1, 0, 17, 0, 1, &HFF, 11, 0, 0, 0, 0, 0, 2})
                        Case &H10 ' LOGIN7
                            WriteLoginAck(reply, message)
                        Case &H1 ' SQL batch, after its ALL_HEADERS
                            Dim start As Integer = BitConverter.ToInt32(message, 0)
                            Execute(db, Encoding.Unicode.GetString(message, start, message.Length - start), New Dictionary(Of String, Object), reply, &HFD)
                        Case &H3 ' RPC
                            RunRpc(db, message, reply)
                        Case &H6 ' attention
                            WriteDone(reply, &HFD, &H20, 0, 0)
                    End Select
                    SendMessage(stream, CType(reply.BaseStream, MemoryStream).ToArray())
                Loop
            Catch ex As Exception
                ' The client disconnected, or sent what this stand-in does not speak.
            End Try
        End Using
    End Sub

    ''' <summary>Reads the packets of one message and returns their joined data.</summary>
    Private Function ReadMessage(stream As Stream, ByRef type As Byte) As Byte()
        Dim message As New MemoryStream()
        Dim header(7) As Byte
        Do
            stream.ReadExactly(header)
            type = header(0)
            Dim data((header(2) * 256 + header(3)) - 9) As Byte
            stream.ReadExactly(data)
            message.Write(data, 0, data.Length)
        Loop Until (header(1) And 1) = 1
        Return message.ToArray()
    End Function

    ''' <summary>Sends a tabular result in packets of at most 4096 bytes.</summary>
    Private Sub SendMessage(stream As Stream, data As Byte())
        Dim offset As Integer = 0
        Dim packetId As Byte = 1
        Do
            Dim size As Integer = Math.Min(4088, data.Length - offset)
            Dim last As Boolean = offset + size = data.Length
            Dim length As Integer = size + 8
            stream.Write(New Byte() {4, If(last, CByte(1), CByte(0)), CByte(length >> 8), CByte(length And &HFF), 0, 0, packetId, 0}, 0, 8)
            stream.Write(data, offset, size)
            offset += size
            packetId = CByte((packetId + 1) And &HFF)
        Loop Until offset = data.Length
    End Sub

    Private Sub WriteLoginAck(reply As BinaryWriter, login As Byte())
        Dim database As String = Encoding.Unicode.GetString(login, BitConverter.ToUInt16(login, 68), BitConverter.ToUInt16(login, 70) * 2)

        ' ENVCHANGE: database (1), then the SQL collation (7) that SqlClient needs for string parameters.
        reply.Write(CByte(&HE3))
        reply.Write(CUShort(3 + database.Length * 2))
        reply.Write(CByte(1))
        WriteBVarchar(reply, database)
        reply.Write(CByte(0))
        reply.Write(CByte(&HE3))
        reply.Write(CUShort(8))
        reply.Write(New Byte() {7, 5})
        reply.Write(Collation)
        reply.Write(CByte(0))

        ' LOGINACK: SQL interface, TDS 7.4, program name and version.
        reply.Write(CByte(&HAD))
        reply.Write(CUShort(10 + ServerName.Length * 2))
        reply.Write(New Byte() {1, &H74, 0, 0, 4})
        WriteBVarchar(reply, ServerName)
        reply.Write(New Byte() {11, 0, 0, 0})
        WriteDone(reply, &HFD, 0, 0, 0)
    End Sub

    ''' <summary>
    ''' Runs an RPC call of sp_executesql: the statement, the declarations (not needed by SQLite),
    ''' then the parameters by name.
    ''' </summary>
    Private Sub RunRpc(db As SqliteConnection, message As Byte(), reply As BinaryWriter)
        Dim pos As Integer = BitConverter.ToInt32(message, 0)
        Dim nameLength As Integer = BitConverter.ToUInt16(message, pos)
        pos += If(nameLength = &HFFFF, 4, 2 + nameLength * 2) + 2
        Dim values As New List(Of Object)
        Dim parameters As New Dictionary(Of String, Object)
        While pos < message.Length
            Dim name As String = Encoding.Unicode.GetString(message, pos + 1, message(pos) * 2)
            pos += 2 + message(pos) * 2
            Dim value As Object = ReadValue(message, pos)
            If name = "" Then values.Add(value) Else parameters(name) = value
        End While

        Execute(db, CStr(values(0)), parameters, reply, &HFF)
        reply.Write(CByte(&H79))
        reply.Write(0)
        WriteDone(reply, &HFE, 0, 0, 0)
    End Sub

    ''' <summary>Reads one parameter's TYPE_INFO and value: NVARCHAR or NCHAR, INTN or BITN.</summary>
    Private Function ReadValue(message As Byte(), ByRef pos As Integer) As Object
        Dim type As Byte = message(pos)
        Select Case type
            Case &H26, &H68
                Dim length As Integer = message(pos + 2)
                pos += 3 + length
                If length = 0 Then Return Nothing
                If type = &H68 Then Return message(pos - 1) <> 0
                Return If(length = 8, BitConverter.ToInt64(message, pos - 8), CLng(BitConverter.ToInt32(message, pos - 4)))
            Case &HE7, &HEF
                Dim maxLength As Integer = BitConverter.ToUInt16(message, pos + 1)
                pos += 8
                If maxLength <> &HFFFF Then
                    Dim length As Integer = BitConverter.ToUInt16(message, pos)
                    pos += 2
                    If length = &HFFFF Then Return Nothing
                    pos += length
                    Return Encoding.Unicode.GetString(message, pos - length, length)
                End If
                ' PLP: the total length, then chunks that end with an empty one.
                Dim total As ULong = BitConverter.ToUInt64(message, pos)
                pos += 8
                If total = ULong.MaxValue Then Return Nothing
                Dim text As New StringBuilder
                Do
                    Dim chunk As Integer = BitConverter.ToInt32(message, pos)
                    text.Append(Encoding.Unicode.GetString(message, pos + 4, chunk))
                    pos += 4 + chunk
                    If chunk = 0 Then Return text.ToString()
                Loop
            Case Else
                Throw New NotSupportedException("TDS type 0x" & type.ToString("X2"))
        End Select
    End Function

    ''' <summary>
    ''' Runs SQL on SQLite and writes its rows as NVARCHAR columns, or its rows-affected count, or the
    ''' SQLite error as an ERROR token, ending with a DONE of the given token.
    ''' </summary>
    Private Sub Execute(db As SqliteConnection, sql As String, parameters As Dictionary(Of String, Object), reply As BinaryWriter, doneToken As Byte)
        Try
            Using cmd As SqliteCommand = db.CreateCommand()
                cmd.CommandText = sql
                For Each p In parameters
                    cmd.Parameters.AddWithValue(p.Key, If(p.Value, DBNull.Value))
                Next
                Using reader As SqliteDataReader = cmd.ExecuteReader()
                    If reader.FieldCount = 0 Then
                        WriteDone(reply, doneToken, &H10, &HC3, reader.RecordsAffected)
                        Return
                    End If

                    reply.Write(CByte(&H81))
                    reply.Write(CUShort(reader.FieldCount))
                    For i As Integer = 0 To reader.FieldCount - 1
                        reply.Write(0)
                        reply.Write(CUShort(1))
                        reply.Write(CByte(&HE7))
                        reply.Write(CUShort(8000))
                        reply.Write(Collation)
                        WriteBVarchar(reply, reader.GetName(i))
                    Next
                    Dim rows As Integer = 0
                    While reader.Read()
                        reply.Write(CByte(&HD1))
                        For i As Integer = 0 To reader.FieldCount - 1
                            If reader.IsDBNull(i) Then
                                reply.Write(UShort.MaxValue)
                            Else
                                Dim data As Byte() = Encoding.Unicode.GetBytes(Convert.ToString(reader.GetValue(i), CultureInfo.InvariantCulture))
                                reply.Write(CUShort(data.Length))
                                reply.Write(data)
                            End If
                        Next
                        rows += 1
                    End While
                    WriteDone(reply, doneToken, &H10, &HC1, rows)
                End Using
            End Using
        Catch ex As SqliteException
            reply.Write(CByte(&HAA))
            reply.Write(CUShort(14 + ex.Message.Length * 2 + ServerName.Length * 2))
            reply.Write(50000)
            reply.Write(New Byte() {1, 16})
            reply.Write(CUShort(ex.Message.Length))
            reply.Write(Encoding.Unicode.GetBytes(ex.Message))
            WriteBVarchar(reply, ServerName)
            reply.Write(CByte(0))
            reply.Write(1)
            WriteDone(reply, doneToken, &H2, 0, 0)
        End Try
    End Sub

    Private Sub WriteDone(reply As BinaryWriter, token As Byte, status As Integer, command As Integer, rows As Long)
        reply.Write(token)
        reply.Write(CUShort(status))
        reply.Write(CUShort(command))
        reply.Write(rows)
    End Sub

    Private Sub WriteBVarchar(reply As BinaryWriter, text As String)
        reply.Write(CByte(text.Length))
        reply.Write(Encoding.Unicode.GetBytes(text))
    End Sub
End Module
