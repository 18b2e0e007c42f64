Imports System.Windows.Forms

''' <summary>
''' The window's own handlers, run on the form's default instance as a click runs them.
''' </summary>
Public Class WindowTests

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this runs before every test and each one
    ''' starts from what Db.Reset leaves in both databases.
    ''' </summary>
    Public Sub New()
        Db.Reset()
    End Sub

    <Fact>
    Public Sub ConvertButtonRunsDisabledAndLogsTheRun()
        Dim form = MainForm()
        Dim logFolder = FillForm(form.chkPartyAddress)
        Dim enabledDuringRun As New List(Of Boolean)
        ' Each change of the status label records whether the button is enabled, so the run's
        ' midpoint is observed from outside; only the first record is checked.
        Dim recordState As EventHandler = Sub() enabledDuringRun.Add(form.btnConvert.Enabled)
        AddHandler form.lblStatus.TextChanged, recordState

        ' Click invokes the private handler through reflection with the form as sender and Nothing
        ' as the event arguments.
        Click("btnConvert_Click")

        RemoveHandler form.lblStatus.TextChanged, recordState
        Assert.False(enabledDuringRun(0))
        Assert.Equal("Conversion complete!", form.lblStatus.Text)
        Assert.True(form.btnConvert.Enabled AndAlso form.grpSource.Enabled)
        Dim log = ReadLog(logFolder)
        ' With only the party-address box ticked, the log must hold exactly the begin line, one
        ' section line and the end line, with \n line ends and three newlines at the end.
        Assert.Matches("^Begin conversion \[.+\]\nConverting second owner and seller...\nEnd conversion \[.+\]\n\n\n$", log)

        ' A log folder that does not exist makes the handler throw, and reflection wraps that in
        ' TargetInvocationException; the asserts that follow check that the form's controls and
        ' cursor are restored even after a failed run.
        form.txtLog.Text = Path.Combine(logFolder, "missing")
        Assert.Throws(Of Reflection.TargetInvocationException)(Sub() Click("btnConvert_Click"))
        Assert.True(form.btnConvert.Enabled AndAlso form.grpSource.Enabled)
        Assert.Equal(Cursors.Default, form.Cursor)
    End Sub

    <Fact>
    Public Sub SavedServerSettingsAreShownAtTheNextStart()
        Dim form = MainForm()
        FillForm()
        form.txtSrcImages.Text = "/tmp/maps"

        Click("linkSaveSettings_LinkClicked")

        ' Reload discards the in-memory values and rereads the saved ones, so the new form shows
        ' what the save handler stored rather than values still held in memory.
        TelnoVel.My.MySettings.Default.Reload()
        ' A fresh form, not the default instance, stands for the next start; Show runs its load
        ' code, which fills the boxes.
        Using nextStart As New frmMain
            nextStart.Show()
            Assert.Equal({"localhost", Db.SourceName, form.txtLog.Text, "/tmp/maps", "localhost", Db.DestName},
                         {nextStart.txtSrcServer.Text, nextStart.txtSrcData.Text, nextStart.txtLog.Text, nextStart.txtSrcImages.Text,
                          nextStart.txtDestSql.Text, nextStart.txtDestDatabase.Text})
        End Using
    End Sub

    <Fact>
    Public Sub VersionLabelShowsTheProgramsVersion()
        Using start As New frmMain
            start.Show()
            Assert.Equal("Version " & GetType(frmMain).Assembly.GetName().Version.ToString(), start.lblVersion.Text)
        End Using
    End Sub

    <Fact>
    Public Sub FolderButtonsPutThePickedFolderIntoTheirBoxes()
        Dim form = MainForm()
        FillForm()
        ' The path is preset so that when AnswerDialog presses OK, each handler copies this path
        ' into its box.
        form.dlgFolder.SelectedPath = Path.GetTempPath()

        AnswerDialog(Sub() Click("btnLog_Click"))
        AnswerDialog(Sub() Click("btnImageBrowse_Click"))

        Assert.Equal(Path.GetTempPath(), form.txtLog.Text)
        Assert.Equal(Path.GetTempPath(), form.txtSrcImages.Text)
    End Sub

    <Fact>
    Public Sub DepartmentListHoldsTheDestinationsDepartmentsBeforeItFirstOpens()
        Dim form = MainForm()
        FillForm()

        ' Moving focus from the database box to the list, as a user would, must fill the list,
        ' sorted, without it ever dropping down.
        form.txtDestDatabase.Select()
        form.cboDepartments.Select()

        Assert.Equal({"MARRIAGE", "RECORDING", "TITLES"}, form.cboDepartments.Items.Cast(Of String)())
    End Sub

    <Fact>
    Public Sub ConnectionChecksSayWhetherTheConnectionOpened()
        Dim form = MainForm()
        FillForm()

        Assert.Equal("The source connection succeeded.", AnswerDialog(Sub() Click("SourceToolStripMenuItem_Click")))
        Assert.Equal("The destination connection succeeded.", AnswerDialog(Sub() Click("DestinationToolStripMenuItem_Click")))

        form.txtDestDatabase.Text = "NoSuchDatabase"
        ' Contains rather than Equal, since the server's error text says more than the quoted
        ' part; the check after it shows a good name succeeds again.
        Assert.Contains("Cannot open database ""NoSuchDatabase""", AnswerDialog(Sub() Click("DestinationToolStripMenuItem_Click")))
        form.txtDestDatabase.Text = Db.DestName
        Assert.Equal("The destination connection succeeded.", AnswerDialog(Sub() Click("DestinationToolStripMenuItem_Click")))
    End Sub

    <Fact>
    Public Sub ConversionStatsAreWrittenToTheLogFolder()
        ' Two RECORDING documents, no TITLES documents and one title give the counts 2, 0 and 1
        ' asserted below.
        Db.Dest("INSERT INTO Documents (DocNumber, DepartmentID) SELECT 'D-1', DeptID FROM Departments WHERE DeptName = 'RECORDING'")
        Db.Dest("INSERT INTO Documents (DocNumber, DepartmentID) SELECT 'D-2', DeptID FROM Departments WHERE DeptName = 'RECORDING'")
        Db.Dest("INSERT INTO Titles (Number) VALUES ('AB-0000001')")
        Dim logFolder = FillForm()
        Dim report = Path.Combine(logFolder, "ConversionStats.txt")

        Dim message = AnswerDialog(Sub() Click("ConversionStatsToolStripMenuItem_Click"))

        ' Both sides use forward slashes so the folder path matches whichever separator the
        ' message uses.
        Assert.Contains(report.Replace("/ConversionStats.txt", ""), message.Replace("\", "/"))
        Dim stats = File.ReadAllText(report)
        Assert.Contains("Documents (RECORDING): 2" & Environment.NewLine, stats)
        Assert.Contains("Documents (TITLES): 0" & Environment.NewLine, stats)
        Assert.Contains("Titles: 1" & Environment.NewLine, stats)
        Assert.Contains("ConversionKey: 0" & Environment.NewLine, stats)
    End Sub

End Class
