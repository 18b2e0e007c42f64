Imports System.Linq
Imports System.Reflection
Imports System.Windows.Forms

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


    ''' <summary>
    ''' Runs one of the form's handlers as a click runs it.
    ''' </summary>
    Sub Click(ByVal handler As String)
        GetType(frmMain).GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(MainForm(), {MainForm(), Nothing})
    End Sub

    ''' <summary>
    ''' Runs the action while a timer, ticking inside the modal loop of the dialog that the action
    ''' opens, reads the dialog's message (its caption where it has none) and presses its OK button.
    ''' </summary>
    Function AnswerDialog(ByVal action As Action) As String
        Dim message As String = Nothing
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                Dim dialog As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) Not TypeOf f Is frmMain)
                If dialog Is Nothing Then Return
                timer.Stop()
                Dim text As FieldInfo = dialog.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                message = If(text Is Nothing, dialog.Text, CStr(text.GetValue(dialog)))
                dialog.Controls.OfType(Of Button)().First(Function(b) b.Text = "OK").PerformClick()
            End Sub
        timer.Start()
        action()
        timer.Dispose()
        Return message
    End Function

    ''' <summary>
    ''' Fills the form's fields as a user fills them for a run against the stand-in databases and
    ''' ticks only the given sections; returns the log folder, new and empty.
    ''' </summary>
    Function FillForm(ByVal ParamArray sections() As CheckBox) As String
        Dim form As frmMain = MainForm()
        Dim logFolder As String = Path.Combine(Path.GetTempPath(), "telnovel-test-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(logFolder)
        form.txtSrcServer.Text = "localhost"
        form.txtSrcData.Text = Db.SourceName
        form.txtDestSql.Text = "localhost"
        form.txtDestDatabase.Text = Db.DestName
        form.txtLog.Text = logFolder
        form.txtStartDoc.Text = String.Empty
        form.cboDepartments.Text = "RECORDING"
        For Each section As CheckBox In form.grpAreas.Controls.OfType(Of CheckBox)()
            section.Checked = sections.Contains(section)
        Next
        Return logFolder
    End Function

    Function ReadLog(ByVal logFolder As String) As String
        Return File.ReadAllText(Path.Combine(logFolder, "log.txt"))
    End Function

End Module
