''' <summary>
''' Holds one incoming field's name, type, single value and value list. ConvertDataType maps the
''' codes "s", "n", "d" and "x" to enum members, falling back to String, but does not set DataType
''' itself.
''' </summary>
Public Class DirtyFieldData
    Public Property FieldName As String
    Public Property DataType As ConvertedDataType
    Public Property SingleValue As String
    Public Property Values As New List(Of String)

    Public Function ConvertDataType(ByVal dataType As String) As ConvertedDataType
        Select Case dataType
            Case "s"
                Return ConvertedDataType.String
            Case "n"
                Return ConvertedDataType.Numeric
            Case "d"
                Return ConvertedDataType.Date
            Case "x"
                Return ConvertedDataType.Null
            Case Else
                Return ConvertedDataType.String
        End Select
    End Function


End Class
