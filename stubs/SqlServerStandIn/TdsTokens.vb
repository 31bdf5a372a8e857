' Part of the SQL Server stand-in (stubs/, see Program.vb), which hands SqlClient's SQL to PostgreSQL.

Imports System.Numerics

''' <summary>
''' Builds a TDS 7.4 token stream: the tokens of one server response, little-endian.
''' </summary>
Public Class TdsTokens

    Public ReadOnly Data As New MemoryStream
    Private ReadOnly mOut As New BinaryWriter(Data, Encoding.Unicode)

    Public Const DONE_MORE As Integer = &H1
    Public Const DONE_ERROR As Integer = &H2
    Public Const DONE_COUNT As Integer = &H10
    Public Const DONE_ATTN As Integer = &H20
    Public Const CMD_SELECT As Integer = &HC1
    Public Const CMD_OTHER As Integer = &HC3

    ' Latin1_General_CI_AS: LCID 0x0409 with the case-insensitive flags, sort id 52.
    Private Shared ReadOnly Collation() As Byte = {&H9, &H4, &HD0, &H0, &H34}

    ''' <summary>
    ''' How a column travels: the TDS type that SqlClient reads as the column's .NET type.
    ''' </summary>
    Public Enum Kind
        Int16
        Int32
        Int64
        Bit
        Float32
        Float64
        Numeric
        [Date]
        Time
        DateTime2
        Binary
        Text
    End Enum

    Public Shared Function KindOf(fieldType As Type) As Kind
        Select Case fieldType
            Case GetType(Short) : Return Kind.Int16
            Case GetType(Integer) : Return Kind.Int32
            Case GetType(Long) : Return Kind.Int64
            Case GetType(Boolean) : Return Kind.Bit
            Case GetType(Single) : Return Kind.Float32
            Case GetType(Double) : Return Kind.Float64
            Case GetType(Decimal) : Return Kind.Numeric
            Case GetType(DateOnly) : Return Kind.Date
            Case GetType(TimeOnly) : Return Kind.Time
            Case GetType(DateTime) : Return Kind.DateTime2
            Case GetType(Byte()) : Return Kind.Binary
        End Select
        ' Any other field type, such as Guid, goes out as text through Convert.ToString, so
        ' SqlClient reads a string rather than its own type.
        Return Kind.Text
    End Function

    Private Sub BVarChar(text As String)
        mOut.Write(CByte(text.Length))
        mOut.Write(Encoding.Unicode.GetBytes(text))
    End Sub

    Private Sub UsVarChar(text As String)
        mOut.Write(CUShort(text.Length))
        mOut.Write(Encoding.Unicode.GetBytes(text))
    End Sub

    ''' <summary>
    ''' Writes a token whose body starts with its USHORT length.
    ''' </summary>
    Private Sub Sized(token As Byte, body As Action)
        mOut.Write(token)
        Dim lengthAt As Long = Data.Position
        mOut.Write(CUShort(0))
        body()
        Dim endAt As Long = Data.Position
        Data.Position = lengthAt
        mOut.Write(CUShort(endAt - lengthAt - 2))
        Data.Position = endAt
    End Sub

    Public Sub EnvChange(type As Byte, newValue As String, oldValue As String)
        Sized(&HE3, Sub()
                        mOut.Write(type)
                        BVarChar(newValue)
                        BVarChar(oldValue)
                    End Sub)
    End Sub

    Public Sub CollationChange()
        Sized(&HE3, Sub()
                        mOut.Write(CByte(7))
                        mOut.Write(CByte(Collation.Length))
                        mOut.Write(Collation)
                        mOut.Write(CByte(0))
                    End Sub)
    End Sub

    Public Sub LoginAck()
        Sized(&HAD, Sub()
                        mOut.Write(CByte(1))
                        ' The same fixed version is acknowledged whatever the client's LOGIN7
                        ' asked for.
                        mOut.Write(New Byte() {&H74, 0, 0, 4})
                        BVarChar("Microsoft SQL Server")
                        mOut.Write(New Byte() {15, 0, 7, &HD0})
                    End Sub)
    End Sub

    ''' <summary>
    ''' An ERROR token (class 11 and up) or, with class 10 or less, an INFO token.
    ''' </summary>
    Public Sub Message(number As Integer, severity As Byte, text As String)
        Sized(If(severity > 10, CByte(&HAA), CByte(&HAB)),
              Sub()
                  mOut.Write(number)
                  mOut.Write(CByte(1))
                  mOut.Write(severity)
                  UsVarChar(text)
                  BVarChar(Environment.MachineName)
                  BVarChar("")
                  ' State is always 1 and the line number is always 1, where SQL Server reports
                  ' the error's real state and its line in the batch.
                  mOut.Write(1)
              End Sub)
    End Sub

    Public Sub Done(status As Integer, command As Integer, count As Long)
        mOut.Write(CByte(&HFD))
        mOut.Write(CUShort(status))
        mOut.Write(CUShort(command))
        mOut.Write(count)
    End Sub

    Public Sub ColumnMetadata(names As IList(Of String), kinds As IList(Of Kind), scales As IList(Of Integer))
        mOut.Write(CByte(&H81))
        mOut.Write(CUShort(names.Count))
        For i As Integer = 0 To names.Count - 1
            mOut.Write(0)              ' user type
            ' Every column is reported nullable, whatever PostgreSQL knows of it.
            mOut.Write(CUShort(1))     ' nullable
            Select Case kinds(i)
                Case Kind.Int16, Kind.Int32, Kind.Int64
                    mOut.Write(New Byte() {&H26, CByte(FixedSize(kinds(i)))})
                Case Kind.Bit
                    mOut.Write(New Byte() {&H68, 1})
                Case Kind.Float32, Kind.Float64
                    mOut.Write(New Byte() {&H6D, CByte(FixedSize(kinds(i)))})
                Case Kind.Numeric
                    ' Only the scale comes from the values; size and precision are fixed, unlike
                    ' SQL Server, which reports the column's declared ones.
                    mOut.Write(New Byte() {&H6C, 17, 38, CByte(scales(i))})
                Case Kind.Date
                    mOut.Write(CByte(&H28))
                Case Kind.Time
                    mOut.Write(New Byte() {&H29, 7})
                Case Kind.DateTime2
                    mOut.Write(New Byte() {&H2A, 7})
                Case Kind.Binary
                    mOut.Write(New Byte() {&HA5, &HFF, &HFF})
                Case Else
                    ' Every text column carries the one fixed collation, whatever PostgreSQL's
                    ' collation is.
                    mOut.Write(New Byte() {&HE7, &HFF, &HFF})
                    mOut.Write(Collation)
            End Select
            BVarChar(names(i))
        Next
    End Sub

    Private Shared Function FixedSize(k As Kind) As Integer
        Select Case k
            Case Kind.Int16 : Return 2
            Case Kind.Int32, Kind.Float32 : Return 4
            Case Else : Return 8
        End Select
    End Function

    Public Sub Row(values() As Object, kinds As IList(Of Kind), scales As IList(Of Integer))
        mOut.Write(CByte(&HD1))
        For i As Integer = 0 To values.Length - 1
            Dim value As Object = values(i)
            Dim isNull As Boolean = value Is Nothing OrElse TypeOf value Is DBNull
            Select Case kinds(i)
                Case Kind.Binary, Kind.Text
                    If isNull Then
                        mOut.Write(ULong.MaxValue)
                    Else
                        Dim bytes() As Byte = If(kinds(i) = Kind.Binary, CType(value, Byte()),
                            Encoding.Unicode.GetBytes(Convert.ToString(value, Globalization.CultureInfo.InvariantCulture)))
                        mOut.Write(CULng(bytes.Length))
                        If bytes.Length > 0 Then
                            mOut.Write(bytes.Length)
                            mOut.Write(bytes)
                        End If
                        mOut.Write(0)
                    End If
                Case Else
                    If isNull Then
                        mOut.Write(CByte(0))
                    Else
                        Dim bytes() As Byte = FixedValue(value, kinds(i), scales(i))
                        mOut.Write(CByte(bytes.Length))
                        mOut.Write(bytes)
                    End If
            End Select
        Next
    End Sub

    Private Shared Function FixedValue(value As Object, k As Kind, scale As Integer) As Byte()
        Select Case k
            Case Kind.Int16 : Return BitConverter.GetBytes(CShort(value))
            Case Kind.Int32 : Return BitConverter.GetBytes(CInt(value))
            Case Kind.Int64 : Return BitConverter.GetBytes(CLng(value))
            Case Kind.Bit : Return {If(CBool(value), CByte(1), CByte(0))}
            Case Kind.Float32 : Return BitConverter.GetBytes(CSng(value))
            Case Kind.Float64 : Return BitConverter.GetBytes(CDbl(value))
            Case Kind.Numeric
                ' The 96-bit mantissa of the decimal, rescaled from its own scale to the column's.
                Dim bits() As Integer = Decimal.GetBits(CDec(value))
                Dim mantissa() As Byte = bits.Take(3).SelectMany(Function(part) BitConverter.GetBytes(part)).ToArray()
                Dim unscaled As BigInteger = New BigInteger(mantissa, isUnsigned:=True) * BigInteger.Pow(10, scale - ((bits(3) >> 16) And &HFF))
                Dim result(16) As Byte
                result(0) = If(bits(3) < 0, CByte(0), CByte(1))
                Dim magnitude() As Byte = unscaled.ToByteArray(isUnsigned:=True)
                Array.Copy(magnitude, 0, result, 1, magnitude.Length)
                Return result
            Case Kind.Date : Return DateBytes(CType(value, DateOnly).ToDateTime(TimeOnly.MinValue))
            Case Kind.Time : Return TimeBytes(CType(value, TimeOnly).Ticks)
            Case Else
                Dim t As DateTime = CDate(value)
                Return TimeBytes(t.TimeOfDay.Ticks).Concat(DateBytes(t)).ToArray()
        End Select
    End Function

    Private Shared Function DateBytes(t As DateTime) As Byte()
        Return BitConverter.GetBytes(CInt((t.Date - DateTime.MinValue).TotalDays)).Take(3).ToArray()
    End Function

    Private Shared Function TimeBytes(ticks As Long) As Byte()
        Return BitConverter.GetBytes(ticks).Take(5).ToArray()
    End Function

End Class
