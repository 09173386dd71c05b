' Stand-in for SQL Server: a TDS 7.4 server, as much of it as Mono's SqlClient uses (PRELOGIN without
' encryption, LOGIN7, SQL batches, RPC calls of sp_executesql), that runs each statement on an in-memory
' SQLite database made from a seed script. Arguments: the seed script, then the port (1433 unset).
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports Microsoft.Data.Sqlite

Module Program

    ''' <summary>
    ''' One in-memory database serves every connection and is lost when the process exits, whereas
    ''' SQL Server keeps its data on disk.
    ''' </summary>
    Private ReadOnly database As New SqliteConnection("Data Source=:memory:")

    Sub Main(args As String())
        database.Open()
        Using seed = database.CreateCommand()
            seed.CommandText = File.ReadAllText(args(0))
            seed.ExecuteNonQuery()
        End Using
        Dim listener As New TcpListener(IPAddress.Loopback, If(args.Length > 1, CInt(args(1)), 1433))
        listener.Start()
        Do
            Dim client = listener.AcceptTcpClient()
            Call New Thread(Sub() Serve(client)) With {.IsBackground = True}.Start()
        Loop
    End Sub

    Private Sub Serve(client As TcpClient)
        Using client
            Dim stream = client.GetStream()
            Try
                Do
                    Dim type As Byte
                    Dim message = ReadMessage(stream, type)
                    Dim reply As New Reply()
                    Try
                        Select Case type
                            Case &H12 : reply.PreLogin()
                            ' The LOGIN7 message is never read, so any user name and password are
                            ' accepted, while SQL Server authenticates the login.
                            Case &H10 : reply.LoginAck()
                            ' The batch text runs as SQLite SQL, so syntax that only T-SQL knows
                            ' fails here although SQL Server would accept it.
                            Case &H1 : Execute(reply, Encoding.Unicode.GetString(message, BitConverter.ToInt32(message, 0), message.Length - BitConverter.ToInt32(message, 0)), Array.Empty(Of KeyValuePair(Of String, Object))(), False)
                            Case &H3 : Rpc(reply, message)
                            Case &H6 : reply.Done(&HFD, &H20, 0)
                            Case Else : Throw New NotSupportedException("TDS message type " & type & " is not supported.")
                        End Select
                    Catch ex As Exception When TypeOf ex IsNot IOException
                        reply = New Reply()
                        reply.Failure(ex.Message)
                    End Try
                    reply.Send(stream)
                Loop
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is EndOfStreamException
            End Try
        End Using
    End Sub

    ''' <summary>Reads packets until the one marked end of message; returns their payloads joined.</summary>
    Private Function ReadMessage(stream As Stream, ByRef type As Byte) As Byte()
        Dim body As New MemoryStream()
        Do
            Dim header(7) As Byte
            stream.ReadExactly(header)
            type = header(0)
            Dim payload(header(2) * 256 + header(3) - 9) As Byte
            stream.ReadExactly(payload)
            body.Write(payload)
            If (header(1) And 1) = 1 Then Return body.ToArray()
        Loop
    End Function

    ''' <summary>An RPC request: sp_executesql with the statement, the declarations, then the parameters.</summary>
    Private Sub Rpc(reply As Reply, message As Byte())
        Dim r As New BinaryReader(New MemoryStream(message))
        r.ReadBytes(r.ReadInt32() - 4)
        Dim nameLength = r.ReadUInt16()
        Dim procedure = If(nameLength = &HFFFF, CStr(r.ReadUInt16()), Encoding.Unicode.GetString(r.ReadBytes(nameLength * 2)))
        If procedure <> "10" AndAlso procedure <> "sp_executesql" Then Throw New NotSupportedException("Procedure " & procedure & " is not supported.")
        r.ReadUInt16()
        Dim values As New List(Of KeyValuePair(Of String, Object))
        Do While r.BaseStream.Position < r.BaseStream.Length
            Dim name = Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2))
            r.ReadByte()
            values.Add(New KeyValuePair(Of String, Object)(name, ReadValue(r)))
        Loop
        Execute(reply, CStr(values(0).Value), values.Skip(2), True)
    End Sub

    ''' <summary>Reads one parameter's TYPE_INFO and value.</summary>
    Private Function ReadValue(r As BinaryReader) As Object
        Dim type = r.ReadByte()
        Select Case type
            Case &H26, &H68, &H6D ' INTN, BITN, FLTN
                r.ReadByte()
                Dim size = r.ReadByte()
                Dim bytes = r.ReadBytes(size)
                Select Case If(type = &H26, size, type)
                    Case 0 : Return Nothing
                    Case 1 : Return CLng(bytes(0))
                    Case 2 : Return CLng(BitConverter.ToInt16(bytes, 0))
                    Case 4 : Return CLng(BitConverter.ToInt32(bytes, 0))
                    Case 8 : Return BitConverter.ToInt64(bytes, 0)
                    Case &H68 : Return If(size = 0, Nothing, CObj(CLng(bytes(0))))
                    Case Else : Return If(size = 0, Nothing, If(size = 4, CDbl(BitConverter.ToSingle(bytes, 0)), BitConverter.ToDouble(bytes, 0)))
                End Select
            Case &HE7, &HEF, &HA7, &HAF ' NVARCHAR, NCHAR, VARCHAR, CHAR
                Dim maxLength = r.ReadUInt16()
                r.ReadBytes(5)
                Dim bytes = If(maxLength = &HFFFF, ReadPartLengthPrefixed(r), ReadLengthPrefixed(r, r.ReadUInt16(), &HFFFF))
                Return If(bytes Is Nothing, Nothing, If(type > &HE0, Encoding.Unicode, Encoding.Latin1).GetString(bytes))
            Case &H63 ' NTEXT
                r.ReadInt32()
                r.ReadBytes(5)
                Dim bytes = ReadLengthPrefixed(r, r.ReadInt32(), -1)
                Return If(bytes Is Nothing, Nothing, Encoding.Unicode.GetString(bytes))
            Case Else
                Throw New NotSupportedException("Parameter type " & type & " is not supported.")
        End Select
    End Function

    Private Function ReadLengthPrefixed(r As BinaryReader, length As Integer, nullLength As Integer) As Byte()
        Return If(length = nullLength, Nothing, r.ReadBytes(length))
    End Function

    ''' <summary>A PLP value: total length (all ones for NULL), then chunks up to a zero-length one.</summary>
    Private Function ReadPartLengthPrefixed(r As BinaryReader) As Byte()
        If r.ReadUInt64() = UInt64.MaxValue Then Return Nothing
        Dim bytes As New MemoryStream()
        Dim chunk = r.ReadInt32()
        Do While chunk > 0
            bytes.Write(r.ReadBytes(chunk))
            chunk = r.ReadInt32()
        Loop
        Return bytes.ToArray()
    End Function

    Private Sub Execute(reply As Reply, sql As String, parameters As IEnumerable(Of KeyValuePair(Of String, Object)), rpc As Boolean)
        ' Statements from all connections run one at a time under this lock, while SQL Server runs
        ' sessions concurrently.
        SyncLock database
            Using command = database.CreateCommand()
                command.CommandText = sql
                For Each p In parameters
                    command.Parameters.AddWithValue(If(p.Key.StartsWith("@"), p.Key, "@" & p.Key), If(p.Value, DBNull.Value))
                Next
                Using reader = command.ExecuteReader()
                    reply.Results(reader, rpc)
                End Using
            End Using
        End SyncLock
    End Sub

End Module
