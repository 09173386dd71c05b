' Part of the SQL Server stand-in: the tokens of one server response, sent as TDS packets.
Imports System.IO
Imports System.Text
Imports Microsoft.Data.Sqlite

Public Class Reply
    Private Const PacketSize As Integer = 4096
    Private Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Private ReadOnly data As New MemoryStream()
    Private ReadOnly w As New BinaryWriter(data)

    Private Shared Function Build(write As Action(Of BinaryWriter)) As Byte()
        Dim body As New MemoryStream()
        write(New BinaryWriter(body))
        Return body.ToArray()
    End Function

    Private Shared Sub ByteText(b As BinaryWriter, text As String)
        b.Write(CByte(text.Length))
        b.Write(Encoding.Unicode.GetBytes(text))
    End Sub

    Private Sub Token(type As Byte, body As Byte())
        w.Write(type)
        w.Write(CUShort(body.Length))
        w.Write(body)
    End Sub

    ''' <summary>PRELOGIN answer: version, encryption not supported, instance OK, no MARS.</summary>
    Public Sub PreLogin()
        Dim options = {New Byte() {15, 0, 7, &HD0, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {0}}
        Dim offset = options.Length * 5 + 1
        For i = 0 To options.Length - 1
            w.Write(CByte(If(i = 3, 4, i)))
            w.Write(CByte(offset >> 8)) : w.Write(CByte(offset And &HFF))
            w.Write(CByte(0)) : w.Write(CByte(options(i).Length))
            offset += options(i).Length
        Next
        w.Write(CByte(&HFF))
        For Each o In options
            w.Write(o)
        Next
    End Sub

    ''' <summary>
    ''' This always reports the current database as Example, whatever database LOGIN7 named, whereas
    ''' SQL Server changes to the database the login requested.
    ''' </summary>
    Public Sub LoginAck()
        Token(&HE3, Build(Sub(b)
                              b.Write(CByte(1)) : ByteText(b, "Example") : ByteText(b, "master")
                          End Sub))
        Token(&HE3, Build(Sub(b)
                              b.Write(CByte(7)) : b.Write(CByte(5)) : b.Write(Collation) : b.Write(CByte(0))
                          End Sub))
        Token(&HE3, Build(Sub(b)
                              b.Write(CByte(4)) : ByteText(b, CStr(PacketSize)) : ByteText(b, CStr(PacketSize))
                          End Sub))
        Token(&HAD, Build(Sub(b)
                              b.Write(CByte(1)) : b.Write(New Byte() {&H74, 0, 0, 4}) : ByteText(b, "SQLite stand-in") : b.Write(New Byte() {15, 0, 7, &HD0})
                          End Sub))
        Done(&HFD, 0, 0)
    End Sub

    Public Sub Done(type As Byte, status As UShort, count As Long)
        w.Write(type)
        w.Write(status)
        w.Write(CUShort(If(type = &HFE, &HE0, If(status = &H11, &HC1, &HC5))))
        w.Write(count)
    End Sub

    Public Sub Failure(message As String)
        Token(&HAA, Build(Sub(b)
                              b.Write(50000) : b.Write(CByte(1)) : b.Write(CByte(16))
                              b.Write(CUShort(message.Length)) : b.Write(Encoding.Unicode.GetBytes(message))
                              ByteText(b, "SQLite stand-in") : ByteText(b, "") : b.Write(1)
                          End Sub))
        Done(&HFD, 2, 0)
    End Sub

    ''' <summary>Each result set as COLMETADATA, ROWs and a DONE with its count, then the rows the
    ''' statements changed; an RPC ends with its return status and DONEPROC.</summary>
    Public Sub Results(reader As SqliteDataReader, rpc As Boolean)
        Dim doneType As Byte = If(rpc, &HFF, &HFD)
        Do
            If reader.FieldCount > 0 Then
                Dim rows As New List(Of Object())
                Do While reader.Read()
                    Dim row(reader.FieldCount - 1) As Object
                    reader.GetValues(row)
                    rows.Add(row)
                Loop
                Dim kinds(reader.FieldCount - 1) As Type
                w.Write(CByte(&H81))
                w.Write(CUShort(reader.FieldCount))
                For i = 0 To reader.FieldCount - 1
                    Dim first = rows.Select(Function(row) row(i)).FirstOrDefault(Function(v) Not IsDBNull(v))
                    ' Each column's type comes from its first non-null value. Otherwise the
                    ' declared type name only decides between integer and text. So every column is
                    ' sent as bigint, float, varbinary or nvarchar, unlike SQL Server, which
                    ' reports each column's declared type.
                    kinds(i) = If(first?.GetType(), If(reader.GetDataTypeName(i).ToUpperInvariant().Contains("INT"), GetType(Long), GetType(String)))
                    w.Write(0UI)
                    w.Write(CUShort(1))
                    Select Case kinds(i)
                        Case GetType(Long) : w.Write(New Byte() {&H26, 8})
                        Case GetType(Double) : w.Write(New Byte() {&H6D, 8})
                        Case GetType(Byte()) : w.Write(CByte(&HA5)) : w.Write(CUShort(8000))
                        Case Else : w.Write(CByte(&HE7)) : w.Write(CUShort(8000)) : w.Write(Collation)
                    End Select
                    ByteText(w, reader.GetName(i))
                Next
                For Each row In rows
                    w.Write(CByte(&HD1))
                    For i = 0 To row.Length - 1
                        WriteValue(kinds(i), row(i))
                    Next
                Next
                Done(doneType, &H11, rows.Count)
            End If
        Loop While reader.NextResult()
        Done(doneType, If(reader.RecordsAffected >= 0, &H10US, 0US), Math.Max(reader.RecordsAffected, 0))
        If rpc Then
            w.Write(CByte(&H79)) : w.Write(0)
            Done(&HFE, 0, 0)
        End If
    End Sub

    Private Sub WriteValue(kind As Type, value As Object)
        If IsDBNull(value) Then
            If kind Is GetType(Long) OrElse kind Is GetType(Double) Then w.Write(CByte(0)) Else w.Write(UShort.MaxValue)
        ElseIf kind Is GetType(Long) Then
            w.Write(CByte(8)) : w.Write(Convert.ToInt64(value))
        ElseIf kind Is GetType(Double) Then
            w.Write(CByte(8)) : w.Write(Convert.ToDouble(value))
        Else
            Dim bytes = If(TypeOf value Is Byte(), DirectCast(value, Byte()), Encoding.Unicode.GetBytes(Convert.ToString(value)))
            w.Write(CUShort(bytes.Length)) : w.Write(bytes)
        End If
    End Sub

    ''' <summary>Sends the tokens as tabular-result packets of at most PacketSize bytes.</summary>
    Public Sub Send(stream As Stream)
        Dim bytes = data.ToArray()
        Dim offset = 0
        Dim packet = 1
        Do
            Dim size = Math.Min(PacketSize - 8, bytes.Length - offset)
            Dim last = offset + size = bytes.Length
            stream.Write(New Byte() {4, CByte(If(last, 1, 0)), CByte((size + 8) >> 8), CByte((size + 8) And &HFF), 0, 0, CByte(packet Mod 256), 0})
            stream.Write(bytes, offset, size)
            offset += size
            packet += 1
        Loop Until offset = bytes.Length
    End Sub

End Class
