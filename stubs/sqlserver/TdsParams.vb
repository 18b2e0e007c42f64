' Stand-in for SQL Server, for running TelnoVel where SQL Server cannot be had.
' Reads the parameters of an RPC request (MS-TDS 2.2.6.6): each is a B_VARCHAR name, a status
' byte, a TYPE_INFO and a value, in the types that SqlClient sends for the program's values.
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
            Case &H6F ' DATETIMN
                r.ReadByte()
                If r.ReadByte() = 0 Then Return DBNull.Value
                Return ReadDateTime(r)
            Case &H6C ' NUMERICN
                r.ReadByte() : r.ReadByte()
                Dim scale = r.ReadByte()
                Dim n = r.ReadByte()
                If n = 0 Then Return DBNull.Value
                Dim positive = r.ReadByte() = 1
                Dim mag(15) As Byte
                Array.Copy(r.ReadBytes(n - 1), mag, n - 1)
                Return New Decimal(BitConverter.ToInt32(mag, 0), BitConverter.ToInt32(mag, 4), BitConverter.ToInt32(mag, 8), Not positive, scale)
            Case &HE7 ' NVARCHAR
                Dim max = r.ReadUInt16()
                r.ReadBytes(5) ' collation
                Dim data = If(max = &HFFFF, ReadPlp(r), ReadUShortLen(r))
                If data Is Nothing Then Return DBNull.Value
                Return Encoding.Unicode.GetString(data)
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
End Module
