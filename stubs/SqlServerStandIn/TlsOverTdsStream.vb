' Part of the SQL Server stand-in (stubs/, see Program.vb), which hands SqlClient's SQL to PostgreSQL.

''' <summary>
''' SqlClient carries the TLS handshake inside PRELOGIN packets: while Wrapped is set, reads take
''' the payload of those packets and writes are sent as such packets. Afterwards the bytes pass
''' through unchanged.
''' </summary>
Public Class TlsOverTdsStream
    Inherits Stream

    Private ReadOnly mInner As Stream
    Private mPacketLeft As Integer
    Public Wrapped As Boolean = True

    Public Sub New(inner As Stream)
        mInner = inner
    End Sub

    Public Overrides Function Read(buffer() As Byte, offset As Integer, count As Integer) As Integer
        If Not Wrapped Then Return mInner.Read(buffer, offset, count)
        If mPacketLeft = 0 Then
            Dim header() As Byte = TdsSession.ReadExactly(mInner, 8)
            If header Is Nothing Then Return 0
            mPacketLeft = (CInt(header(2)) << 8 Or header(3)) - 8
        End If
        Dim n As Integer = mInner.Read(buffer, offset, Math.Min(count, mPacketLeft))
        mPacketLeft -= n
        Return n
    End Function

    Public Overrides Sub Write(buffer() As Byte, offset As Integer, count As Integer)
        If Wrapped Then
            Dim length As Integer = count + 8
            mInner.Write(New Byte() {&H12, 1, CByte(length >> 8), CByte(length And &HFF), 0, 0, 0, 0}, 0, 8)
        End If
        mInner.Write(buffer, offset, count)
    End Sub

    Public Overrides Sub Flush()
        mInner.Flush()
    End Sub

    Public Overrides ReadOnly Property CanRead As Boolean = True
    Public Overrides ReadOnly Property CanWrite As Boolean = True
    Public Overrides ReadOnly Property CanSeek As Boolean = False

    Public Overrides ReadOnly Property Length As Long
        Get
            Throw New NotSupportedException()
        End Get
    End Property

    Public Overrides Property Position As Long
        Get
            Throw New NotSupportedException()
        End Get
        Set(value As Long)
            Throw New NotSupportedException()
        End Set
    End Property

    Public Overrides Function Seek(offset As Long, origin As SeekOrigin) As Long
        Throw New NotSupportedException()
    End Function

    Public Overrides Sub SetLength(value As Long)
        Throw New NotSupportedException()
    End Sub
End Class
