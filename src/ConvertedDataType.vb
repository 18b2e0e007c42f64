''' <summary>
''' Marks each DirtyFieldData by the kind of value its SingleValue text holds.
''' </summary>
Public Enum ConvertedDataType
    [String]
    Numeric
    [Date]
    Null
End Enum
