' Stand-in for SQL Server, for running TelnoVel where SQL Server cannot be had.
' Reads the parameters of an RPC request (MS-TDS 2.2.6.6): each is a B_VARCHAR name, a status
' byte, a TYPE_INFO and a value, in the types that SqlClient sends.
Public Class RpcParam
    Public Name As String
    Public Status As Byte
    Public Value As Object
End Class

Public Module TdsParams
    Private ReadOnly Base1900 As New DateTime(1900, 1, 1)

    Public Function ReadParam(r As BinaryReader) As RpcParam
        Dim p As New RpcParam
        p.Name = Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2))
        p.Status = r.ReadByte()
        p.Value = ReadValue(r, r.ReadByte())
        Return p
    End Function

    ' Reads the rest of TYPE_INFO for type t and then the value; DBNull.Value for NULL.
    Private Function ReadValue(r As BinaryReader, t As Byte) As Object
        Select Case t
            Case &H26 ' INTN
                r.ReadByte()
                Select Case r.ReadByte()
                    Case 0 : Return DBNull.Value
                    Case 1 : Return CLng(r.ReadByte())
                    Case 2 : Return CLng(r.ReadInt16())
                    Case 4 : Return CLng(r.ReadInt32())
                    Case Else : Return r.ReadInt64()
                End Select
            Case &H68 ' BITN
                r.ReadByte()
                If r.ReadByte() = 0 Then Return DBNull.Value
                Return r.ReadByte() <> 0
            Case &H6D ' FLTN
                r.ReadByte()
                Select Case r.ReadByte()
                    Case 0 : Return DBNull.Value
                    Case 4 : Return CDbl(r.ReadSingle())
                    Case Else : Return r.ReadDouble()
                End Select
            Case &H6E ' MONEYN
                r.ReadByte()
                Select Case r.ReadByte()
                    Case 0 : Return DBNull.Value
                    Case 4 : Return r.ReadInt32() / 10000D
                    Case Else
                        Dim hi As Long = r.ReadInt32()
                        Return ((hi << 32) Or r.ReadUInt32()) / 10000D
                End Select
            Case &H6F ' DATETIMN
                r.ReadByte()
                Select Case r.ReadByte()
                    Case 0 : Return DBNull.Value
                    Case 4 : Return ReadSmallDateTime(r)
                    Case Else : Return ReadDateTime(r)
                End Select
            Case &H6A, &H6C ' DECIMALN, NUMERICN
                r.ReadByte() : r.ReadByte()
                Dim scale = r.ReadByte()
                Dim n = r.ReadByte()
                If n = 0 Then Return DBNull.Value
                Dim positive = r.ReadByte() = 1
                Dim mag(15) As Byte
                Array.Copy(r.ReadBytes(n - 1), mag, n - 1)
                Return New Decimal(BitConverter.ToInt32(mag, 0), BitConverter.ToInt32(mag, 4), BitConverter.ToInt32(mag, 8), Not positive, scale)
            Case &H28 ' DATEN
                If r.ReadByte() = 0 Then Return DBNull.Value
                Return ReadDate(r)
            Case &H29, &H2A ' TIMEN, DATETIME2N
                Dim scale = r.ReadByte()
                Dim n = r.ReadByte()
                If n = 0 Then Return DBNull.Value
                Dim time = ReadTime(r, scale, If(t = &H29, n, n - 3))
                If t = &H29 Then Return time.ToString("hh\:mm\:ss\.fffffff", CultureInfo.InvariantCulture)
                Return ReadDate(r).Add(time)
            Case &H24 ' GUIDN
                r.ReadByte()
                If r.ReadByte() = 0 Then Return DBNull.Value
                Return New Guid(r.ReadBytes(16)).ToString().ToUpperInvariant()
            Case &HE7, &HEF, &HA7, &HAF ' NVARCHAR, NCHAR, VARCHAR, CHAR
                Dim max = r.ReadUInt16()
                r.ReadBytes(5) ' collation
                Dim data = If(max = &HFFFF, ReadPlp(r), ReadUShortLen(r))
                If data Is Nothing Then Return DBNull.Value
                Return If(t = &HE7 OrElse t = &HEF, Encoding.Unicode, Encoding.GetEncoding(28591)).GetString(data)
            Case &HA5, &HAD ' VARBINARY, BINARY
                Dim max = r.ReadUInt16()
                Dim data = If(max = &HFFFF, ReadPlp(r), ReadUShortLen(r))
                If data Is Nothing Then Return DBNull.Value
                Return data
            Case &H63, &H23, &H22 ' NTEXT, TEXT, IMAGE
                r.ReadInt32()
                If t <> &H22 Then r.ReadBytes(5)
                Dim n = r.ReadInt32()
                If n < 0 Then Return DBNull.Value
                Dim data = r.ReadBytes(n)
                If t = &H22 Then Return data
                Return If(t = &H63, Encoding.Unicode, Encoding.GetEncoding(28591)).GetString(data)
            Case &H1F : Return DBNull.Value ' NULL
            Case &H30 : Return CLng(r.ReadByte()) ' INT1
            Case &H32 : Return r.ReadByte() <> 0 ' BIT
            Case &H34 : Return CLng(r.ReadInt16()) ' INT2
            Case &H38 : Return CLng(r.ReadInt32()) ' INT4
            Case &H7F : Return r.ReadInt64() ' INT8
            Case &H3B : Return CDbl(r.ReadSingle()) ' FLT4
            Case &H3E : Return r.ReadDouble() ' FLT8
            Case &H3D : Return ReadDateTime(r) ' DATETIME
            Case &H3A : Return ReadSmallDateTime(r) ' DATETIM4
            Case Else
                Throw New SqliteError("The stand-in cannot read a parameter of TDS type 0x" & t.ToString("X2") & ".")
        End Select
    End Function

    Private Function ReadUShortLen(r As BinaryReader) As Byte()
        Dim n = r.ReadUInt16()
        Return If(n = &HFFFF, Nothing, r.ReadBytes(n))
    End Function

    ' A PLP value (MS-TDS 2.2.5.2.3): total length, then chunks ending with a zero-length one.
    Private Function ReadPlp(r As BinaryReader) As Byte()
        If r.ReadUInt64() = &HFFFFFFFFFFFFFFFFUL Then Return Nothing
        Dim ms As New MemoryStream()
        Do
            Dim n = r.ReadInt32()
            If n = 0 Then Exit Do
            ms.Write(r.ReadBytes(n), 0, n)
        Loop
        Return ms.ToArray()
    End Function

    Private Function ReadDateTime(r As BinaryReader) As DateTime
        Dim days = r.ReadInt32()
        Dim ticks = r.ReadInt32() ' 1/300 second
        Return Base1900.AddDays(days).AddMilliseconds(Math.Round(ticks * 10 / 3.0))
    End Function

    Private Function ReadSmallDateTime(r As BinaryReader) As DateTime
        Dim days = r.ReadUInt16()
        Return Base1900.AddDays(days).AddMinutes(r.ReadUInt16())
    End Function

    Private Function ReadDate(r As BinaryReader) As DateTime
        Dim b = r.ReadBytes(3)
        Return DateTime.MinValue.AddDays(CInt(b(0)) Or (CInt(b(1)) << 8) Or (CInt(b(2)) << 16))
    End Function

    Private Function ReadTime(r As BinaryReader, scale As Integer, n As Integer) As TimeSpan
        Dim b = r.ReadBytes(n)
        Dim v As Long = 0
        For i = n - 1 To 0 Step -1
            v = (v << 8) Or b(i)
        Next
        For i = scale To 6
            v *= 10
        Next
        Return New TimeSpan(v)
    End Function
End Module
