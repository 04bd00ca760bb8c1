' Stand-in for SQL Server (see README): the TDS data types the stand-in reads from RPC parameters
' and writes for result columns and OUTPUT values, with their value encodings.
Imports System.Globalization
Imports System.IO
Imports System.Numerics
Imports System.Text

''' <summary>
''' Describes one TDS column or parameter type by its type token plus size, precision and scale.
''' Read and ReadValue parse an RPC parameter's type info and value, and ForColumn picks a type for
''' a MariaDB result column. WriteInfo and WriteValue then emit the matching metadata and value
''' bytes, mirroring the token cases of the readers.
''' </summary>
Friend Class TdsType

#Region " Type info "

    ' SQL_Latin1_General_CP1_CI_AS, whose code page 1252 encodes varchar values.
    Friend Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, 0, &H34}
    Friend Shared ReadOnly Ansi As Encoding = Encoding.GetEncoding(1252)
    Private Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

    Public Token As Byte
    Public Size As Integer
    Public Precision As Byte
    Public Scale As Byte

    Public Sub New(token As Byte, Optional size As Integer = 0, Optional precision As Byte = 0, Optional scale As Byte = 0)
        Me.Token = token : Me.Size = size : Me.Precision = precision : Me.Scale = scale
    End Sub

    Private ReadOnly Property IsVariable As Boolean
        Get
            Return Token = &HA7 OrElse Token = &HAF OrElse Token = &HE7 OrElse Token = &HEF OrElse Token = &HA5 OrElse Token = &HAD
        End Get
    End Property

    Public Shared Function Read(r As BinaryReader) As TdsType
        Dim t As New TdsType(r.ReadByte())
        Select Case t.Token
            Case &H26, &H68, &H6D, &H6E, &H6F, &H24 : t.Size = r.ReadByte()
            Case &H6A, &H6C : t.Size = r.ReadByte() : t.Precision = r.ReadByte() : t.Scale = r.ReadByte()
            Case &H28
            Case &H29, &H2A : t.Scale = r.ReadByte()
            ' The collation of varchar and nvarchar parameters is skipped, and varchar bytes are
            ' decoded as code page 1252 whatever collation the client sent, where SQL Server uses
            ' that collation's code page.
            Case &HA7, &HAF, &HE7, &HEF : t.Size = r.ReadUInt16() : r.ReadBytes(5)
            Case &HA5, &HAD : t.Size = r.ReadUInt16()
            ' Types SQL Server accepts here, such as xml, sql_variant, UDTs and table-valued
            ' parameters, end in this exception, which Run reports as error 40514.
            Case Else : Throw New NotSupportedException($"TDS type 0x{t.Token:X2} is not supported by this SQL Server stand-in.")
        End Select
        Return t
    End Function

    Public Sub WriteInfo(w As BinaryWriter)
        w.Write(Token)
        Select Case Token
            Case &H26, &H68, &H6D, &H6E, &H6F, &H24 : w.Write(CByte(Size))
            Case &H6A, &H6C : w.Write(CByte(Size)) : w.Write(Precision) : w.Write(Scale)
            Case &H29, &H2A : w.Write(Scale)
            ' Every string column is described with the fixed Latin1 collation, not the column's
            ' own as SQL Server would send.
            Case &HA7, &HAF, &HE7, &HEF : w.Write(CUShort(Size)) : w.Write(Collation)
            Case &HA5, &HAD : w.Write(CUShort(Size))
        End Select
    End Sub

    ''' <summary>The TDS type of a MariaDB result column, from its .NET type and MariaDB type name.</summary>
    Public Shared Function ForColumn(t As Type, typeName As String, precision As Object, scale As Object) As TdsType
        Select Case True
            Case t Is GetType(Boolean) : Return New TdsType(&H68, 1)
            Case t Is GetType(Byte) : Return New TdsType(&H26, 1)
            Case t Is GetType(SByte), t Is GetType(Short) : Return New TdsType(&H26, 2)
            Case t Is GetType(UShort), t Is GetType(Integer) : Return New TdsType(&H26, 4)
            Case t Is GetType(UInteger), t Is GetType(Long) : Return New TdsType(&H26, 8)
            Case t Is GetType(ULong) : Return New TdsType(&H6A, 17, 20, 0)
            Case t Is GetType(Decimal)
                Dim p = CByte(Math.Min(38, Math.Max(1, If(TypeOf precision Is DBNull, 38, CInt(precision)))))
                Return New TdsType(&H6A, 17, p, CByte(Math.Min(p, If(TypeOf scale Is DBNull, 0, CInt(scale)))))
            Case t Is GetType(Single) : Return New TdsType(&H6D, 4)
            Case t Is GetType(Double) : Return New TdsType(&H6D, 8)
            Case t Is GetType(DateTime) : Return If(typeName = "DATE", New TdsType(&H28), New TdsType(&H6F, 8))
            Case t Is GetType(TimeSpan) : Return New TdsType(&H29, 0, 0, 7)
            Case t Is GetType(Byte()) : Return New TdsType(&HA5, &HFFFF)
            Case t Is GetType(Guid) : Return New TdsType(&H24, 16)
            Case Else : Return New TdsType(&HE7, &HFFFF)
        End Select
    End Function

#End Region

#Region " Values "

    Public Function ReadValue(r As BinaryReader) As Object
        Dim bytes As Byte()
        If IsVariable Then
            If Size = &HFFFF Then
                If r.ReadUInt64() = UInt64.MaxValue Then Return DBNull.Value
                Dim ms As New MemoryStream
                Do
                    Dim n = r.ReadInt32()
                    If n = 0 Then Exit Do
                    ms.Write(r.ReadBytes(n), 0, n)
                Loop
                bytes = ms.ToArray()
            Else
                Dim n = r.ReadUInt16()
                If n = &HFFFF Then Return DBNull.Value
                bytes = r.ReadBytes(n)
            End If
            Select Case Token
                Case &HE7, &HEF : Return Encoding.Unicode.GetString(bytes)
                Case &HA7, &HAF : Return Ansi.GetString(bytes)
                Case Else : Return bytes
            End Select
        End If

        Dim len = r.ReadByte()
        If len = 0 Then Return DBNull.Value
        bytes = r.ReadBytes(len)
        Select Case Token
            Case &H26
                Select Case len
                    Case 1 : Return bytes(0)
                    Case 2 : Return BitConverter.ToInt16(bytes, 0)
                    Case 4 : Return BitConverter.ToInt32(bytes, 0)
                    Case Else : Return BitConverter.ToInt64(bytes, 0)
                End Select
            Case &H68 : Return bytes(0) <> 0
            Case &H6D : Return If(len = 4, CDbl(BitConverter.ToSingle(bytes, 0)), BitConverter.ToDouble(bytes, 0))
            Case &H6E
                Dim money = If(len = 4, BitConverter.ToInt32(bytes, 0), (CLng(BitConverter.ToInt32(bytes, 0)) << 32) Or BitConverter.ToUInt32(bytes, 4))
                Return CDec(money) / 10000D
            Case &H6F
                If len = 4 Then Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(bytes, 0)).AddMinutes(BitConverter.ToUInt16(bytes, 2))
                Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(bytes, 0)).AddTicks(CLng(BitConverter.ToUInt32(bytes, 4)) * 100000L \ 3)
            Case &H6A, &H6C
                Dim m(15) As Byte
                Array.Copy(bytes, 1, m, 0, len - 1)
                Return New Decimal(BitConverter.ToInt32(m, 0), BitConverter.ToInt32(m, 4), BitConverter.ToInt32(m, 8), bytes(0) = 0, Scale)
            Case &H28 : Return New DateTime(1, 1, 1).AddDays(Unsigned(bytes, 0, 3))
            Case &H29 : Return TimeSpan.FromTicks(Unsigned(bytes, 0, len) * CLng(10 ^ (7 - Scale)))
            Case &H2A : Return New DateTime(1, 1, 1).AddDays(Unsigned(bytes, len - 3, 3)).AddTicks(Unsigned(bytes, 0, len - 3) * CLng(10 ^ (7 - Scale)))
            Case Else : Return New Guid(bytes).ToString()
        End Select
    End Function

    Public Sub WriteValue(w As BinaryWriter, v As Object)
        Dim isNull = v Is Nothing OrElse TypeOf v Is DBNull
        If IsVariable Then
            Dim bytes As Byte() = Nothing
            If Not isNull Then bytes = If(TypeOf v Is Byte(), DirectCast(v, Byte()), If(Token = &HE7 OrElse Token = &HEF, Encoding.Unicode, Ansi).GetBytes(Text(v)))
            If Size = &HFFFF Then
                If isNull Then w.Write(UInt64.MaxValue) : Return
                w.Write(CULng(bytes.Length))
                If bytes.Length > 0 Then w.Write(bytes.Length) : w.Write(bytes)
                w.Write(0)
            Else
                If isNull Then w.Write(UShort.MaxValue) : Return
                w.Write(CUShort(Math.Min(bytes.Length, Size))) : w.Write(bytes, 0, Math.Min(bytes.Length, Size))
            End If
            Return
        End If

        If isNull Then w.Write(CByte(0)) : Return
        Select Case Token
            Case &H26 : w.Write(CByte(Size)) : w.Write(BitConverter.GetBytes(Convert.ToInt64(v, Inv)), 0, Size)
            Case &H68 : w.Write(CByte(1)) : w.Write(CByte(If(Convert.ToBoolean(v, Inv), 1, 0)))
            Case &H6D
                w.Write(CByte(Size))
                If Size = 4 Then w.Write(Convert.ToSingle(v, Inv)) Else w.Write(Convert.ToDouble(v, Inv))
            Case &H6E
                Dim money = CLng(Decimal.Round(Convert.ToDecimal(v, Inv) * 10000D))
                w.Write(CByte(Size))
                If Size = 4 Then w.Write(CInt(money)) Else w.Write(CInt(money >> 32)) : w.Write(CUInt(money And &HFFFFFFFFL))
            Case &H6F
                Dim d = AsDate(v)
                Dim ticks = CLng(Math.Round(d.TimeOfDay.Ticks * 3 / 100000.0))
                w.Write(CByte(Size))
                If Size = 4 Then
                    w.Write(CUShort((d.Date - New DateTime(1900, 1, 1)).Days)) : w.Write(CUShort(d.TimeOfDay.TotalMinutes))
                Else
                    w.Write((d.Date - New DateTime(1900, 1, 1)).Days + CInt(ticks \ 25920000)) : w.Write(CUInt(ticks Mod 25920000))
                End If
            Case &H6A, &H6C
                Dim value = Convert.ToDecimal(v, Inv)
                Dim magnitude = BigInteger.Parse(Math.Abs(Decimal.Round(value, Scale)).ToString("F" & Scale, Inv).Replace(".", "")).ToByteArray()
                Dim m(15) As Byte
                Array.Copy(magnitude, m, Math.Min(magnitude.Length, 16))
                w.Write(CByte(17)) : w.Write(CByte(If(value < 0, 0, 1))) : w.Write(m)
            Case &H28 : w.Write(CByte(3)) : w.Write(BitConverter.GetBytes((AsDate(v).Date - DateTime.MinValue).Days), 0, 3)
            Case &H29, &H2A
                Dim n = If(Scale <= 2, 3, If(Scale <= 4, 4, 5))
                Dim time = If(Token = &H29, AsTime(v), AsDate(v).TimeOfDay)
                w.Write(CByte(If(Token = &H29, n, n + 3)))
                w.Write(BitConverter.GetBytes(time.Ticks \ CLng(10 ^ (7 - Scale))), 0, n)
                If Token = &H2A Then w.Write(BitConverter.GetBytes((AsDate(v).Date - DateTime.MinValue).Days), 0, 3)
            Case &H24 : w.Write(CByte(16)) : w.Write(Guid.Parse(Text(v)).ToByteArray())
        End Select
    End Sub

    Private Shared Function Unsigned(bytes As Byte(), start As Integer, count As Integer) As Long
        Dim v As Long = 0
        For i = count - 1 To 0 Step -1
            v = (v << 8) Or bytes(start + i)
        Next
        Return v
    End Function

    ' MariaDB user variables give OUT values back as numbers or strings, whatever the parameter's type.
    Private Shared Function Text(v As Object) As String
        If TypeOf v Is Byte() Then Return Encoding.UTF8.GetString(DirectCast(v, Byte()))
        Return Convert.ToString(v, Inv)
    End Function

    Private Shared Function AsDate(v As Object) As DateTime
        Return If(TypeOf v Is DateTime, DirectCast(v, DateTime), DateTime.Parse(Text(v), Inv))
    End Function

    Private Shared Function AsTime(v As Object) As TimeSpan
        If TypeOf v Is TimeSpan Then Return DirectCast(v, TimeSpan)
        If TypeOf v Is DateTime Then Return DirectCast(v, DateTime).TimeOfDay
        Return TimeSpan.Parse(Text(v), Inv)
    End Function

#End Region

End Class
