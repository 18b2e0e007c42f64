Imports System.Reflection

' One test at a time: they share the stand-in databases and the form's default instance.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests share: the program's main form, its default instance as the cleaners reach it,
''' and its log.
''' </summary>
Friend Module TestForm

    Function MainForm() As frmMain
        Return TelnoVel.My.MyProject.Forms.frmMain
    End Function

    ''' <summary>
    ''' Points the main form's log at memory, as Convert points it at log.txt, and returns what
    ''' reads the log back.
    ''' </summary>
    Function CaptureLog() As Func(Of String)
        Dim stream As New MemoryStream
        Dim writer As New StreamWriter(stream)
        GetType(frmMain).GetField("mLogWriter", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(MainForm(), writer)
        Return Function()
                   writer.Flush()
                   Return Text.Encoding.UTF8.GetString(stream.ToArray())
               End Function
    End Function

    Function Fields(ByVal ParamArray nameTypeValue() As Object) As List(Of DirtyFieldData)
        Dim list As New List(Of DirtyFieldData)
        For i As Integer = 0 To nameTypeValue.Length - 1 Step 3
            list.Add(New DirtyFieldData With {.FieldName = nameTypeValue(i), .DataType = nameTypeValue(i + 1), .SingleValue = nameTypeValue(i + 2)})
        Next
        Return list
    End Function

End Module
