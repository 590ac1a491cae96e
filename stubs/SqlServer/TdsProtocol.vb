' Stand-in for Microsoft SQL Server's network protocol (TDS 7.4, "Tabular Data Stream") as the
' program's System.Data.SqlClient speaks it: packets, the pre-login and login records, and the
' tokens of a server response (column metadata, rows, done, error, environment change, return
' values). The data itself is kept by PostgreSQL; see Session.vb and Translator.vb.
Option Strict Off
Option Infer On

Imports System.IO
Imports System.Net.Sockets
Imports System.Text

Public Module TdsConst
    Public Const PKT_SQLBATCH As Byte = 1
    Public Const PKT_RPC As Byte = 3
    Public Const PKT_REPLY As Byte = 4
    Public Const PKT_ATTENTION As Byte = 6
    Public Const PKT_BULKLOAD As Byte = 7
    Public Const PKT_TRANSMGR As Byte = 14
    Public Const PKT_LOGIN7 As Byte = 16
    Public Const PKT_PRELOGIN As Byte = 18

    Public Const ST_EOM As Byte = 1
    Public Const ST_RESETCONNECTION As Byte = 8
    Public Const ST_RESETSKIPTRAN As Byte = 16

    Public Const TOK_COLMETADATA As Byte = &H81
    Public Const TOK_TABNAME As Byte = &HA4
    Public Const TOK_COLINFO As Byte = &HA5
    Public Const TOK_ORDER As Byte = &HA9
    Public Const TOK_ERROR As Byte = &HAA
    Public Const TOK_INFO As Byte = &HAB
    Public Const TOK_RETURNVALUE As Byte = &HAC
    Public Const TOK_LOGINACK As Byte = &HAD
    Public Const TOK_ROW As Byte = &HD1
    Public Const TOK_ENVCHANGE As Byte = &HE3
    Public Const TOK_RETURNSTATUS As Byte = &H79
    Public Const TOK_DONE As Byte = &HFD
    Public Const TOK_DONEPROC As Byte = &HFE
    Public Const TOK_DONEINPROC As Byte = &HFF

    Public Const DONE_FINAL As UShort = 0
    Public Const DONE_MORE As UShort = 1
    Public Const DONE_ERROR As UShort = 2
    Public Const DONE_COUNT As UShort = &H10
    Public Const DONE_ATTN As UShort = &H20

    ' Data types
    Public Const T_NULL As Byte = &H1F
    Public Const T_INT1 As Byte = &H30
    Public Const T_BIT As Byte = &H32
    Public Const T_INT2 As Byte = &H34
    Public Const T_INT4 As Byte = &H38
    Public Const T_DATETIM4 As Byte = &H3A
    Public Const T_FLT4 As Byte = &H3B
    Public Const T_MONEY As Byte = &H3C
    Public Const T_DATETIME As Byte = &H3D
    Public Const T_FLT8 As Byte = &H3E
    Public Const T_MONEY4 As Byte = &H7A
    Public Const T_INT8 As Byte = &H7F
    Public Const T_GUID As Byte = &H24
    Public Const T_INTN As Byte = &H26
    Public Const T_DECIMAL As Byte = &H37
    Public Const T_NUMERIC As Byte = &H3F
    Public Const T_BITN As Byte = &H68
    Public Const T_DECIMALN As Byte = &H6A
    Public Const T_NUMERICN As Byte = &H6C
    Public Const T_FLTN As Byte = &H6D
    Public Const T_MONEYN As Byte = &H6E
    Public Const T_DATETIMN As Byte = &H6F
    Public Const T_DATEN As Byte = &H28
    Public Const T_TIMEN As Byte = &H29
    Public Const T_DATETIME2N As Byte = &H2A
    Public Const T_DATETIMEOFFSETN As Byte = &H2B
    Public Const T_CHAR As Byte = &H2F
    Public Const T_VARCHAR As Byte = &H27
    Public Const T_BINARY As Byte = &H2D
    Public Const T_VARBINARY As Byte = &H25
    Public Const T_BIGVARBIN As Byte = &HA5
    Public Const T_BIGVARCHR As Byte = &HA7
    Public Const T_BIGBINARY As Byte = &HAD
    Public Const T_BIGCHAR As Byte = &HAF
    Public Const T_NVARCHAR As Byte = &HE7
    Public Const T_NCHAR As Byte = &HEF
    Public Const T_XML As Byte = &HF1
    Public Const T_TEXT As Byte = &H23
    Public Const T_IMAGE As Byte = &H22
    Public Const T_NTEXT As Byte = &H63
    Public Const T_SSVARIANT As Byte = &H62

    ''' <summary>SQL_Latin1_General_CP1_CI_AS</summary>
    Public ReadOnly COLLATION As Byte() = {&H9, &H4, &HD0, &H0, &H34}
End Module

''' <summary>One request or reply: the packets of one message joined.</summary>
Public Class TdsMessage
    Public Type As Byte
    Public Status As Byte
    Public Data As Byte()
End Class

''' <summary>Reads whole messages from the client, packet by packet.</summary>
Public Class TdsPacketReader
    Private ReadOnly m_Stream As Stream

    Public Sub New(stream As Stream)
        m_Stream = stream
    End Sub

    Private Function ReadExactly(buf As Byte(), count As Integer) As Boolean
        Dim got = 0
        While got < count
            Dim n = m_Stream.Read(buf, got, count - got)
            If n <= 0 Then Return False
            got += n
        End While
        Return True
    End Function

    ''' <summary>Returns Nothing when the client has gone.</summary>
    Public Function ReadMessage() As TdsMessage
        Dim header(7) As Byte
        Dim body As New MemoryStream()
        Dim msg As TdsMessage = Nothing
        Do
            If Not ReadExactly(header, 8) Then Return Nothing
            Dim length = (CInt(header(2)) << 8) Or header(3)
            Dim payload(length - 9) As Byte
            If length > 8 AndAlso Not ReadExactly(payload, length - 8) Then Return Nothing
            If msg Is Nothing Then msg = New TdsMessage With {.Type = header(0), .Status = header(1)}
            body.Write(payload, 0, length - 8)
            If (header(1) And ST_EOM) <> 0 Then Exit Do
        Loop
        msg.Data = body.ToArray()
        Return msg
    End Function
End Class

''' <summary>Builds a reply in memory and sends it in packets of the negotiated size.</summary>
Public Class TdsWriter
    Public ReadOnly Buffer As New MemoryStream()
    Public PacketSize As Integer = 4096
    ''' <summary>
    ''' Spid defaults to 51 here, whereas SQL Server writes the session's own process id into the
    ''' header of each reply packet.
    ''' </summary>
    Public Spid As Integer = 51

    Public Sub WriteByte(b As Byte)
        Buffer.WriteByte(b)
    End Sub
    Public Sub WriteBytes(b As Byte())
        Buffer.Write(b, 0, b.Length)
    End Sub
    Public Sub WriteUShort(v As Integer)
        Buffer.WriteByte(CByte(v And &HFF)) : Buffer.WriteByte(CByte((v >> 8) And &HFF))
    End Sub
    Public Sub WriteInt(v As Integer)
        WriteBytes(BitConverter.GetBytes(v))
    End Sub
    Public Sub WriteUInt(v As UInteger)
        WriteBytes(BitConverter.GetBytes(v))
    End Sub
    Public Sub WriteLong(v As Long)
        WriteBytes(BitConverter.GetBytes(v))
    End Sub
    Public Sub WriteULong(v As ULong)
        WriteBytes(BitConverter.GetBytes(v))
    End Sub
    ''' <summary>B_VARCHAR: length in characters (1 byte), UTF-16.</summary>
    Public Sub WriteBVarchar(s As String)
        If s Is Nothing Then s = ""
        If s.Length > 255 Then s = s.Substring(0, 255)
        WriteByte(CByte(s.Length)) : WriteBytes(Encoding.Unicode.GetBytes(s))
    End Sub
    ''' <summary>US_VARCHAR: length in characters (2 bytes), UTF-16.</summary>
    Public Sub WriteUsVarchar(s As String)
        If s Is Nothing Then s = ""
        If s.Length > 65535 Then s = s.Substring(0, 65535)
        WriteUShort(s.Length) : WriteBytes(Encoding.Unicode.GetBytes(s))
    End Sub

    Public Sub Done(token As Byte, status As Integer, curCmd As Integer, rowCount As Long)
        WriteByte(token) : WriteUShort(status) : WriteUShort(curCmd) : WriteLong(rowCount)
    End Sub

    Public Sub EnvChange(kind As Byte, newValue As String, oldValue As String)
        Dim nv = Encoding.Unicode.GetBytes(newValue), ov = Encoding.Unicode.GetBytes(oldValue)
        WriteByte(TOK_ENVCHANGE) : WriteUShort(1 + 1 + nv.Length + 1 + ov.Length)
        WriteByte(kind) : WriteByte(CByte(newValue.Length)) : WriteBytes(nv) : WriteByte(CByte(oldValue.Length)) : WriteBytes(ov)
    End Sub

    Public Sub EnvChangeBytes(kind As Byte, newValue As Byte(), oldValue As Byte())
        WriteByte(TOK_ENVCHANGE) : WriteUShort(1 + 1 + newValue.Length + 1 + oldValue.Length)
        WriteByte(kind) : WriteByte(CByte(newValue.Length)) : WriteBytes(newValue) : WriteByte(CByte(oldValue.Length)) : WriteBytes(oldValue)
    End Sub

    Public Sub Message(token As Byte, number As Integer, state As Byte, severity As Byte, text As String, Optional procName As String = "", Optional line As Integer = 1)
        ' Every ERROR or INFO token from this stub names the server as LOCALHOST, whereas SQL
        ' Server sends its own server name in that field.
        Dim server = "LOCALHOST"
        If text.Length > 4000 Then text = text.Substring(0, 4000)
        Dim len = 4 + 1 + 1 + 2 + text.Length * 2 + 1 + server.Length * 2 + 1 + procName.Length * 2 + 4
        WriteByte(token) : WriteUShort(len)
        WriteInt(number) : WriteByte(state) : WriteByte(severity)
        WriteUsVarchar(text) : WriteBVarchar(server) : WriteBVarchar(procName) : WriteInt(line)
    End Sub

    Private m_PacketId As Integer = 1

    ''' <summary>Sends the whole packets of a long reply early; the rest stays for Flush.</summary>
    Public Sub FlushPartial(stream As Stream)
        Dim maxPayload = Math.Max(512, PacketSize) - 8
        Dim data = Buffer.ToArray()
        Dim whole = (data.Length \ maxPayload) * maxPayload
        If whole = data.Length Then whole -= maxPayload
        If whole <= 0 Then Return
        Buffer.SetLength(0)
        Buffer.Write(data, whole, data.Length - whole)
        SendPackets(stream, data, whole, False)
    End Sub

    ''' <summary>Sends what has been written as (the end of) one reply message and empties the buffer.</summary>
    Public Sub Flush(stream As Stream)
        Dim data = Buffer.ToArray()
        Buffer.SetLength(0)
        SendPackets(stream, data, data.Length, True)
        m_PacketId = 1
    End Sub

    Private Sub SendPackets(stream As Stream, data As Byte(), length As Integer, endOfMessage As Boolean)
        Dim maxPayload = Math.Max(512, PacketSize) - 8
        Dim offset = 0
        Dim packetId = m_PacketId
        Do
            Dim n = Math.Min(maxPayload, length - offset)
            Dim last = (offset + n >= length)
            Dim pkt(n + 7) As Byte
            pkt(0) = PKT_REPLY : pkt(1) = If(last AndAlso endOfMessage, ST_EOM, CByte(0))
            pkt(2) = CByte(((n + 8) >> 8) And &HFF) : pkt(3) = CByte((n + 8) And &HFF)
            pkt(4) = CByte((Spid >> 8) And &HFF) : pkt(5) = CByte(Spid And &HFF)
            pkt(6) = CByte(packetId And &HFF) : pkt(7) = 0
            Array.Copy(data, offset, pkt, 8, n)
            stream.Write(pkt, 0, pkt.Length)
            offset += n : packetId += 1
            If last Then Exit Do
        Loop
        m_PacketId = packetId
        stream.Flush()
    End Sub
End Class

''' <summary>Reads the fields of a request body.</summary>
Public Class TdsReader
    Public ReadOnly Data As Byte()
    Public Pos As Integer

    Public Sub New(data As Byte(), Optional pos As Integer = 0)
        Me.Data = data : Me.Pos = pos
    End Sub
    Public ReadOnly Property Remaining As Integer
        Get
            Return Data.Length - Pos
        End Get
    End Property
    Public Function ReadByte() As Byte
        Dim b = Data(Pos) : Pos += 1 : Return b
    End Function
    Public Function ReadUShort() As Integer
        Dim v = CInt(Data(Pos)) Or (CInt(Data(Pos + 1)) << 8) : Pos += 2 : Return v
    End Function
    Public Function ReadInt() As Integer
        Dim v = BitConverter.ToInt32(Data, Pos) : Pos += 4 : Return v
    End Function
    Public Function ReadUInt() As UInteger
        Dim v = BitConverter.ToUInt32(Data, Pos) : Pos += 4 : Return v
    End Function
    Public Function ReadLong() As Long
        Dim v = BitConverter.ToInt64(Data, Pos) : Pos += 8 : Return v
    End Function
    Public Function ReadBytes(n As Integer) As Byte()
        Dim b(n - 1) As Byte
        Array.Copy(Data, Pos, b, 0, n) : Pos += n : Return b
    End Function
    Public Function ReadUnicode(chars As Integer) As String
        Dim s = Encoding.Unicode.GetString(Data, Pos, chars * 2) : Pos += chars * 2 : Return s
    End Function
    Public Function ReadBVarchar() As String
        Return ReadUnicode(ReadByte())
    End Function
    Public Function ReadUsVarchar() As String
        Return ReadUnicode(ReadUShort())
    End Function

    ''' <summary>Skips ALL_HEADERS; returns the transaction descriptor found there (0 if none).</summary>
    Public Function ReadAllHeaders() As Long
        Dim descriptor As Long = 0
        If Remaining < 4 Then Return 0
        Dim total = BitConverter.ToInt32(Data, Pos)
        If total < 4 OrElse total > Remaining Then Return 0
        Dim endPos = Pos + total
        Pos += 4
        While Pos + 6 <= endPos
            Dim hlen = ReadInt()
            Dim htype = ReadUShort()
            If htype = 2 AndAlso hlen >= 18 Then descriptor = BitConverter.ToInt64(Data, Pos)
            Pos += hlen - 6
        End While
        Pos = endPos
        Return descriptor
    End Function

    ''' <summary>Reads a PLP (partially length-prefixed) value; Nothing for NULL.</summary>
    Public Function ReadPlp() As Byte()
        Dim total = ReadLong()
        If total = -1 Then Return Nothing
        Dim ms As New MemoryStream()
        Do
            Dim chunk = ReadInt()
            If chunk = 0 Then Exit Do
            ms.Write(Data, Pos, chunk) : Pos += chunk
        Loop
        Return ms.ToArray()
    End Function
End Class

''' <summary>The TYPE_INFO of a parameter as the client sent it.</summary>
Public Class TdsTypeInfo
    Public Type As Byte
    Public MaxLength As Integer
    Public Precision As Byte
    Public Scale As Byte
    Public IsPlp As Boolean

    Public Shared Function Read(r As TdsReader) As TdsTypeInfo
        Dim t As New TdsTypeInfo With {.Type = r.ReadByte()}
        Select Case t.Type
            Case T_NULL, T_INT1, T_BIT, T_INT2, T_INT4, T_INT8, T_FLT4, T_FLT8, T_MONEY, T_MONEY4, T_DATETIME, T_DATETIM4
                ' fixed length
            Case T_GUID, T_INTN, T_BITN, T_FLTN, T_MONEYN, T_DATETIMN, T_CHAR, T_VARCHAR, T_BINARY, T_VARBINARY
                t.MaxLength = r.ReadByte()
            Case T_DECIMAL, T_NUMERIC, T_DECIMALN, T_NUMERICN
                t.MaxLength = r.ReadByte() : t.Precision = r.ReadByte() : t.Scale = r.ReadByte()
            Case T_DATEN
            Case T_TIMEN, T_DATETIME2N, T_DATETIMEOFFSETN
                t.Scale = r.ReadByte()
            Case T_BIGVARCHR, T_BIGCHAR, T_NVARCHAR, T_NCHAR
                ' The five collation bytes after the length are read and thrown away, so
                ' single-byte text is later decoded as Latin-1 whatever collation the client sent.
                ' SQL Server uses the code page of that collation.
                t.MaxLength = r.ReadUShort() : r.ReadBytes(5)
                t.IsPlp = (t.MaxLength = &HFFFF)
            Case T_BIGVARBIN, T_BIGBINARY
                t.MaxLength = r.ReadUShort()
                t.IsPlp = (t.MaxLength = &HFFFF)
            Case T_TEXT, T_NTEXT
                t.MaxLength = r.ReadInt() : r.ReadBytes(5)
            Case T_IMAGE
                t.MaxLength = r.ReadInt()
            Case T_XML
                Dim schemaPresent = r.ReadByte()
                If schemaPresent <> 0 Then
                    r.ReadBVarchar() : r.ReadBVarchar() : r.ReadUsVarchar()
                End If
                t.IsPlp = True
            Case T_SSVARIANT
                t.MaxLength = r.ReadInt()
            Case Else
                ' Parameter types not listed above end the read with this exception. SQL Server
                ' accepts some of them, such as table-valued and CLR user-defined parameters.
                Throw New NotSupportedException("Parameter data type 0x" & t.Type.ToString("X2") & " is not supported by the stand-in.")
        End Select
        Return t
    End Function

    ''' <summary>Reads a value of this type; DBNull.Value for NULL.</summary>
    Public Function ReadValue(r As TdsReader) As Object
        Select Case Type
            Case T_NULL : Return DBNull.Value
            Case T_INT1 : Return CShort(r.ReadByte())
            Case T_BIT : Return r.ReadByte() <> 0
            Case T_INT2 : Return CShort(r.ReadUShort())
            Case T_INT4 : Return r.ReadInt()
            Case T_INT8 : Return r.ReadLong()
            Case T_FLT4 : Return CDbl(BitConverter.ToSingle(r.ReadBytes(4), 0))
            Case T_FLT8 : Return BitConverter.ToDouble(r.ReadBytes(8), 0)
            Case T_MONEY : Return ReadMoney(r, 8)
            Case T_MONEY4 : Return ReadMoney(r, 4)
            Case T_DATETIME : Return ReadDateTime(r, 8)
            Case T_DATETIM4 : Return ReadDateTime(r, 4)
        End Select
        If IsPlp Then
            Dim b = r.ReadPlp()
            If b Is Nothing Then Return DBNull.Value
            Return Convert(b)
        End If
        Select Case Type
            Case T_BIGVARCHR, T_BIGCHAR, T_NVARCHAR, T_NCHAR, T_BIGVARBIN, T_BIGBINARY
                Dim n = r.ReadUShort()
                If n = &HFFFF Then Return DBNull.Value
                Return Convert(r.ReadBytes(n))
            Case T_TEXT, T_NTEXT, T_IMAGE
                Dim n = r.ReadInt()
                If n = -1 Then Return DBNull.Value
                Return Convert(r.ReadBytes(n))
            Case T_SSVARIANT
                Dim n = r.ReadInt()
                If n = 0 Then Return DBNull.Value
                ' A sql_variant parameter's bytes are skipped and the value always comes back as
                ' DBNull. SQL Server keeps the value.
                r.Pos += n
                Return DBNull.Value
        End Select
        Dim len = r.ReadByte()
        If len = 0 AndAlso Type <> T_DATEN Then Return DBNull.Value
        If len = 0 Then Return DBNull.Value
        Select Case Type
            Case T_INTN
                Select Case len
                    Case 1 : Return CShort(r.ReadByte())
                    Case 2 : Return CShort(r.ReadUShort())
                    Case 4 : Return r.ReadInt()
                    Case Else : Return r.ReadLong()
                End Select
            Case T_BITN : Return r.ReadByte() <> 0
            Case T_FLTN
                If len = 4 Then Return CDbl(BitConverter.ToSingle(r.ReadBytes(4), 0))
                Return BitConverter.ToDouble(r.ReadBytes(8), 0)
            Case T_MONEYN : Return ReadMoney(r, len)
            Case T_DATETIMN : Return ReadDateTime(r, len)
            Case T_GUID : Return New Guid(r.ReadBytes(16))
            Case T_DECIMAL, T_NUMERIC, T_DECIMALN, T_NUMERICN
                Dim sign = r.ReadByte()
                Dim mag = r.ReadBytes(len - 1)
                Dim bi As New System.Numerics.BigInteger(mag.Concat(New Byte() {0}).ToArray())
                ' A numeric magnitude beyond the range of .NET Decimal makes CDec throw
                ' OverflowException here. SQL Server accepts decimal and numeric values up to
                ' precision 38.
                Dim d = CDec(bi) / CDec(Math.Pow(10, Scale))
                Return If(sign = 0, -d, d)
            Case T_DATEN
                Return New DateTime(1, 1, 1).AddDays(ReadUInt24(r))
            Case T_TIMEN
                Return New TimeSpan(ReadScaledTicks(r, len))
            Case T_DATETIME2N
                Dim ticks = ReadScaledTicks(r, len - 3)
                Return New DateTime(1, 1, 1).AddDays(ReadUInt24(r)).AddTicks(ticks)
            Case T_DATETIMEOFFSETN
                Dim ticks = ReadScaledTicks(r, len - 5)
                Dim dt = New DateTime(1, 1, 1).AddDays(ReadUInt24(r)).AddTicks(ticks)
                Dim offsetMin = CShort(r.ReadUShort())
                Return New DateTimeOffset(dt.AddMinutes(offsetMin), TimeSpan.FromMinutes(offsetMin))
            Case T_CHAR, T_VARCHAR, T_BINARY, T_VARBINARY
                Return Convert(r.ReadBytes(len))
        End Select
        Throw New NotSupportedException("Parameter data type 0x" & Type.ToString("X2"))
    End Function

    Private Function Convert(b As Byte()) As Object
        Select Case Type
            Case T_NVARCHAR, T_NCHAR, T_NTEXT, T_XML : Return Encoding.Unicode.GetString(b)
            ' Single-byte text types are always decoded as Latin-1 in this stub. SQL Server
            ' decodes them with the code page of the collation sent with the type.
            Case T_BIGVARCHR, T_BIGCHAR, T_TEXT, T_CHAR, T_VARCHAR : Return Encoding.Latin1.GetString(b)
            Case Else : Return b
        End Select
    End Function

    Private Shared Function ReadUInt24(r As TdsReader) As Integer
        Dim b = r.ReadBytes(3)
        Return b(0) Or (CInt(b(1)) << 8) Or (CInt(b(2)) << 16)
    End Function

    Private Function ReadScaledTicks(r As TdsReader, n As Integer) As Long
        Dim b = r.ReadBytes(n)
        Dim v As Long = 0
        For i = n - 1 To 0 Step -1
            v = (v << 8) Or b(i)
        Next
        For i = Scale To 6
            v *= 10
        Next
        Return v
    End Function

    Private Shared Function ReadMoney(r As TdsReader, len As Integer) As Decimal
        If len = 4 Then Return CDec(r.ReadInt()) / 10000D
        Dim hi = r.ReadInt(), lo = r.ReadUInt()
        Return CDec((CLng(hi) << 32) Or lo) / 10000D
    End Function

    Private Shared Function ReadDateTime(r As TdsReader, len As Integer) As DateTime
        If len = 4 Then
            Dim days = r.ReadUShort(), mins = r.ReadUShort()
            Return New DateTime(1900, 1, 1).AddDays(days).AddMinutes(mins)
        End If
        Dim d = r.ReadInt(), t = r.ReadUInt()
        Return New DateTime(1900, 1, 1).AddDays(d).AddTicks(CLng(Math.Round(t * (10000000.0 / 300.0))))
    End Function
End Class
