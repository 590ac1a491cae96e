' Stand-in for SQL Server's column and parameter types on the wire: how a PostgreSQL value is sent
' as the SQL Server type the program's SqlClient expects (int, bigint, bit, float, decimal,
' nvarchar, datetime, uniqueidentifier, varbinary; fixed types for NOT NULL columns).
Option Strict Off
Option Infer On

Imports System.Text

Public Class ColType
    Public Name As String = ""
    Public Type As Byte
    Public MaxLen As Integer
    Public Precision As Byte
    Public Scale As Byte
    Public Plp As Boolean
    Public Nullable As Boolean = True
    Public IsIdentity As Boolean
    Public IsKey As Boolean
    Public IsExpression As Boolean
    Public Updatable As Boolean
    Public BaseColumn As String

    Public Shared Function FromPostgres(internalName As String, size As Integer?, precision As Integer?, scale As Integer?, allowNull As Boolean?) As ColType
        Dim nullable = Not allowNull.HasValue OrElse allowNull.Value
        Dim c As New ColType With {.Nullable = nullable}
        Select Case internalName
            Case "int4" : c.SetInt(4)
            Case "int8", "oid" : c.SetInt(8)
            Case "int2" : c.SetInt(2)
            Case "bool"
                c.Type = If(nullable, T_BITN, T_BIT) : c.MaxLen = 1
            Case "float8" : c.SetFloat(8)
            Case "float4" : c.SetFloat(4)
            Case "numeric"
                ' A numeric without a declared precision, or with more than 38 digits, goes out as
                ' float and keeps only about 15 significant digits, whereas SQL Server's decimal
                ' never exceeds 38 digits and keeps every one.
                If precision.HasValue AndAlso precision.Value > 0 AndAlso precision.Value <= 38 Then
                    c.Type = T_DECIMALN : c.MaxLen = 17 : c.Precision = CByte(precision.Value) : c.Scale = CByte(If(scale, 0))
                Else
                    c.SetFloat(8) : c.Type = T_FLTN
                End If
            ' Both timestamp kinds go out as the old datetime type, so a timestamptz loses its
            ' offset and every value is cut to 1/300-second ticks; SQL Server's own datetime2 and
            ' datetimeoffset columns keep both.
            Case "timestamp", "timestamptz"
                c.Type = If(nullable, T_DATETIMN, T_DATETIME) : c.MaxLen = 8
            Case "date"
                c.Type = T_DATEN : c.MaxLen = 3
            Case "uuid"
                c.Type = T_GUID : c.MaxLen = 16
            Case "bytea"
                c.Type = T_BIGVARBIN : c.MaxLen = &HFFFF : c.Plp = True
            ' char (bpchar) columns are reported as nvarchar, not nchar, and every PostgreSQL type
            ' not listed here is sent as nvarchar(max) text.
            Case "varchar", "bpchar"
                If size.HasValue AndAlso size.Value > 0 AndAlso size.Value <= 4000 Then
                    c.Type = T_NVARCHAR : c.MaxLen = size.Value * 2
                Else
                    c.SetMaxString()
                End If
            Case Else
                c.SetMaxString()
        End Select
        Return c
    End Function

    Private Sub SetInt(n As Integer)
        MaxLen = n
        If Nullable Then
            Type = T_INTN
        Else
            Type = If(n = 4, T_INT4, If(n = 8, T_INT8, If(n = 2, T_INT2, T_INT1)))
        End If
    End Sub

    Private Sub SetFloat(n As Integer)
        MaxLen = n
        If Nullable Then Type = T_FLTN Else Type = If(n = 8, T_FLT8, T_FLT4)
    End Sub

    Private Sub SetMaxString()
        Type = T_NVARCHAR : MaxLen = &HFFFF : Plp = True
    End Sub

    ''' <summary>The type of an output parameter as the client declared it.</summary>
    Public Shared Function FromTypeInfo(t As TdsTypeInfo) As ColType
        Dim c As New ColType With {.Type = t.Type, .MaxLen = t.MaxLength, .Precision = t.Precision, .Scale = t.Scale, .Plp = t.IsPlp}
        Select Case t.Type
            Case T_INT4 : c.Type = T_INTN : c.MaxLen = 4
            Case T_INT8 : c.Type = T_INTN : c.MaxLen = 8
            Case T_INT2 : c.Type = T_INTN : c.MaxLen = 2
            Case T_BIT : c.Type = T_BITN : c.MaxLen = 1
            Case T_FLT8 : c.Type = T_FLTN : c.MaxLen = 8
            Case T_BIGVARCHR, T_BIGCHAR, T_NCHAR, T_NTEXT, T_TEXT
                c.Type = T_NVARCHAR : c.MaxLen = &HFFFF : c.Plp = True
        End Select
        Return c
    End Function

    Public Sub WriteTypeInfo(w As TdsWriter)
        w.WriteByte(Type)
        Select Case Type
            Case T_INT1, T_INT2, T_INT4, T_INT8, T_BIT, T_FLT4, T_FLT8, T_DATETIME, T_MONEY
            Case T_INTN, T_BITN, T_FLTN, T_DATETIMN, T_GUID, T_MONEYN
                w.WriteByte(CByte(MaxLen))
            Case T_DECIMALN, T_NUMERICN
                w.WriteByte(17) : w.WriteByte(Precision) : w.WriteByte(Scale)
            Case T_DATEN
            Case T_TIMEN, T_DATETIME2N, T_DATETIMEOFFSETN
                w.WriteByte(Scale)
            Case T_NVARCHAR, T_NCHAR, T_BIGVARCHR, T_BIGCHAR
                w.WriteUShort(MaxLen) : w.WriteBytes(COLLATION)
            Case T_BIGVARBIN, T_BIGBINARY
                w.WriteUShort(MaxLen)
        End Select
    End Sub

    Public Sub WriteValue(w As TdsWriter, v As Object)
        Dim isNull = v Is Nothing OrElse IsDBNull(v)
        Dim inv = Globalization.CultureInfo.InvariantCulture
        Select Case Type
            Case T_INT1 : w.WriteByte(CByte(Convert.ToInt32(v)))
            Case T_INT2 : w.WriteUShort(Convert.ToInt16(v))
            Case T_INT4 : w.WriteInt(Convert.ToInt32(v))
            Case T_INT8 : w.WriteLong(Convert.ToInt64(v))
            Case T_BIT : w.WriteByte(If(ToBool(v), CByte(1), CByte(0)))
            Case T_FLT8 : w.WriteBytes(BitConverter.GetBytes(Convert.ToDouble(v, inv)))
            Case T_FLT4 : w.WriteBytes(BitConverter.GetBytes(Convert.ToSingle(v, inv)))
            Case T_DATETIME : WriteDateTime(w, Convert.ToDateTime(v))
            Case T_INTN
                If isNull Then w.WriteByte(0) : Return
                w.WriteByte(CByte(MaxLen))
                Select Case MaxLen
                    Case 1 : w.WriteByte(CByte(Convert.ToInt32(v)))
                    Case 2 : w.WriteUShort(Convert.ToInt16(v))
                    Case 4 : w.WriteInt(Convert.ToInt32(v))
                    Case Else : w.WriteLong(Convert.ToInt64(v))
                End Select
            Case T_BITN
                If isNull Then w.WriteByte(0) : Return
                w.WriteByte(1) : w.WriteByte(If(ToBool(v), CByte(1), CByte(0)))
            Case T_FLTN
                If isNull Then w.WriteByte(0) : Return
                w.WriteByte(CByte(MaxLen))
                If MaxLen = 4 Then w.WriteBytes(BitConverter.GetBytes(Convert.ToSingle(v, inv))) Else w.WriteBytes(BitConverter.GetBytes(Convert.ToDouble(v, inv)))
            Case T_DATETIMN
                If isNull Then w.WriteByte(0) : Return
                w.WriteByte(8) : WriteDateTime(w, Convert.ToDateTime(v))
            Case T_DATEN
                If isNull Then w.WriteByte(0) : Return
                Dim days = CInt((Convert.ToDateTime(v).Date - New DateTime(1, 1, 1)).TotalDays)
                w.WriteByte(3) : w.WriteByte(CByte(days And &HFF)) : w.WriteByte(CByte((days >> 8) And &HFF)) : w.WriteByte(CByte((days >> 16) And &HFF))
            Case T_GUID
                If isNull Then w.WriteByte(0) : Return
                Dim g = If(TypeOf v Is Guid, CType(v, Guid), Guid.Parse(v.ToString()))
                w.WriteByte(16) : w.WriteBytes(g.ToByteArray())
            Case T_DECIMALN, T_NUMERICN
                If isNull Then w.WriteByte(0) : Return
                Dim d = Convert.ToDecimal(v, inv)
                Dim scaled = Decimal.Round(Math.Abs(d) * CDec(Math.Pow(10, Scale)))
                Dim bi = New System.Numerics.BigInteger(scaled)
                Dim mag = bi.ToByteArray()
                Dim bytes(15) As Byte
                Array.Copy(mag, bytes, Math.Min(16, mag.Length))
                w.WriteByte(17) : w.WriteByte(If(d < 0, CByte(0), CByte(1))) : w.WriteBytes(bytes)
            Case T_NVARCHAR, T_NCHAR, T_BIGVARCHR, T_BIGCHAR
                If Plp Then
                    If isNull Then w.WriteULong(&HFFFFFFFFFFFFFFFFUL) : Return
                    Dim b = Encoding.Unicode.GetBytes(ToText(v))
                    w.WriteULong(CULng(b.Length))
                    If b.Length > 0 Then w.WriteInt(b.Length) : w.WriteBytes(b)
                    w.WriteInt(0)
                Else
                    If isNull Then w.WriteUShort(&HFFFF) : Return
                    Dim s = ToText(v)
                    If s.Length * 2 > MaxLen Then s = s.Substring(0, MaxLen \ 2)
                    Dim b = Encoding.Unicode.GetBytes(s)
                    w.WriteUShort(b.Length) : w.WriteBytes(b)
                End If
            Case T_BIGVARBIN, T_BIGBINARY
                Dim b As Byte() = If(isNull, Nothing, If(TypeOf v Is Byte(), CType(v, Byte()), Encoding.UTF8.GetBytes(v.ToString())))
                If Plp Then
                    If isNull Then w.WriteULong(&HFFFFFFFFFFFFFFFFUL) : Return
                    w.WriteULong(CULng(b.Length))
                    If b.Length > 0 Then w.WriteInt(b.Length) : w.WriteBytes(b)
                    w.WriteInt(0)
                Else
                    If isNull Then w.WriteUShort(&HFFFF) : Return
                    w.WriteUShort(b.Length) : w.WriteBytes(b)
                End If
            Case Else
                Throw New NotSupportedException("type 0x" & Type.ToString("X2"))
        End Select
    End Sub

    Private Shared Function ToBool(v As Object) As Boolean
        If TypeOf v Is Boolean Then Return CBool(v)
        Return Convert.ToDecimal(v) <> 0
    End Function

    Private Shared Function ToText(v As Object) As String
        If TypeOf v Is String Then Return CStr(v)
        If TypeOf v Is DateTime Then Return CType(v, DateTime).ToString("yyyy-MM-dd HH:mm:ss.fff", Globalization.CultureInfo.InvariantCulture)
        If TypeOf v Is IFormattable Then Return CType(v, IFormattable).ToString(Nothing, Globalization.CultureInfo.InvariantCulture)
        If TypeOf v Is Array Then Return "{" & String.Join(",", CType(v, Array).Cast(Of Object)().Select(Function(x) Convert.ToString(x, Globalization.CultureInfo.InvariantCulture))) & "}"
        Return v.ToString()
    End Function

    Private Shared Sub WriteDateTime(w As TdsWriter, d As DateTime)
        Dim baseDate = New DateTime(1900, 1, 1)
        Dim days = CInt(Math.Floor((d.Date - baseDate).TotalDays))
        Dim ticks = CLng(Math.Round((d - d.Date).TotalMilliseconds * 0.3))
        If ticks >= 25920000 Then
            days += 1 : ticks = 0
        End If
        w.WriteInt(days) : w.WriteUInt(CUInt(ticks))
    End Sub
End Class
