' Main window that collects the source and destination connection settings, the log and image
' folders and the areas to process, then starts a run through Convert or a report through
' CreateConversionReport. Connection strings are built by replacing the bracketed tokens in the
' templates below with the text of the server and database boxes, so every check uses what is
' typed now, saved or not. The log and report streams, warning flag and start time are form-level
' state shared by the run code. WriteLogEntry and UpdateStatus are public so that code can report
' progress here, and SetFormState locks the inputs while it works.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports ConversionStorage
Imports System.IO
Imports System
Imports System.Deployment.Application

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents grpSource As System.Windows.Forms.GroupBox
    Friend WithEvents txtLog As System.Windows.Forms.TextBox
    Friend WithEvents txtSrcData As System.Windows.Forms.TextBox
    Friend WithEvents btnLog As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnSrcBrowse As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents grpDest As System.Windows.Forms.GroupBox
    Friend WithEvents txtDestDatabase As System.Windows.Forms.TextBox
    Friend WithEvents cboDepartments As System.Windows.Forms.ComboBox
    Friend WithEvents txtDestSql As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents linkSaveSettings As System.Windows.Forms.LinkLabel
    Friend WithEvents grpAreas As System.Windows.Forms.GroupBox
    Friend WithEvents chkParcel As System.Windows.Forms.CheckBox
    Friend WithEvents chkRelated As System.Windows.Forms.CheckBox
    Friend WithEvents chkPartyAddress As System.Windows.Forms.CheckBox
    Friend WithEvents chkNames As System.Windows.Forms.CheckBox
    Friend WithEvents chkLegal As System.Windows.Forms.CheckBox
    Friend WithEvents chkDocs As System.Windows.Forms.CheckBox
    Friend WithEvents chkCust As System.Windows.Forms.CheckBox
    Friend WithEvents chkSubdiv As System.Windows.Forms.CheckBox
    Friend WithEvents chkInst As System.Windows.Forms.CheckBox
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents btnConvert As System.Windows.Forms.Button
    Friend WithEvents dlgFolder As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents txtSrcImages As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents btnImageBrowse As System.Windows.Forms.Button
    Friend WithEvents chkSearch As System.Windows.Forms.CheckBox
    Friend WithEvents gbImageOptions As System.Windows.Forms.GroupBox
    Friend WithEvents radMove As System.Windows.Forms.RadioButton
    Friend WithEvents radCopySkip As System.Windows.Forms.RadioButton
    Friend WithEvents radCopy As System.Windows.Forms.RadioButton
    Friend WithEvents txtStartDoc As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtSrcServer As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents chkMarriageLicenses As System.Windows.Forms.CheckBox
    Friend WithEvents chkTitles As System.Windows.Forms.CheckBox
    Friend WithEvents gbConnections As System.Windows.Forms.GroupBox
    Friend WithEvents btnTest As System.Windows.Forms.Button
    Friend WithEvents radDest As System.Windows.Forms.RadioButton
    Friend WithEvents radSrc As System.Windows.Forms.RadioButton
    Friend WithEvents chkImages As System.Windows.Forms.CheckBox
    Friend WithEvents chkSql2000 As System.Windows.Forms.CheckBox
    Friend WithEvents btnReport As System.Windows.Forms.Button
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents ConnectionCheckToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SourceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DestinationToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ReportsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ConversionStatsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents chkAddMissingMaps As System.Windows.Forms.CheckBox

    ''' <summary>
    ''' Each template is filled by nested Replace calls, e.g. server SQL1 and database Land turn
    ''' SQLCLIENT_CONSTR into "Data Source=SQL1;Initial Catalog=Land;Integrated Security=SSPI;";
    ''' Integrated Security makes the connection log in as the Windows user running the program.
    ''' </summary>
    Const SQL_CONSTR As String = "Provider=SQLOLEDB.1;Persist Security Info=False;Integrated Security=SSPI;Initial Catalog=[database];Data Source=[server];"
    Const SQLCLIENT_CONSTR As String = "Data Source=[server];Initial Catalog=[database];Integrated Security=SSPI;"
    Const JET_CONSTR As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=[FilePath]\[Database];"
    Const TEXT_CONSTR As String = "Driver={Microsoft Text-Treiber (*.txt; *.csv)};dbq="  ' Missing \5tablename.csv, but can be any .dbf name
    Const VFP_CONSTR As String = "Driver={Microsoft dBASE Driver (*.dbf)};DriverID=277;Dbq="
    Const VFP_OLEDB_CONSTR As String = "Provider=vfpoledb;Data Source=C:\MyDataDirectory\;Collating Sequence=general;"
    Const ORCL_CONSTR As String = "Data Source=(DESCRIPTION=(ADDRESS_LIST=(ADDRESS=(PROTOCOL=TCP)(HOST=[server])(PORT=1521)))(CONNECT_DATA=(SERVER=DEDICATED)(SERVICE_NAME=[database])));User Id=[user];Password=[password];"
    Const DSN_CONSTR As String = "DSN=RECO;Uid=[user];Pwd=[password];"
    Const SQL2000_CONSTR As String = "Provider=SQLOLEDB;Data Source=[server];Initial Catalog=[database];Integrated Security=SSPI;"
    ''' <summary>
    ''' WriteLogEntry needs mLogWriter to be open; while it is Nothing the call throws
    ''' NullReferenceException instead of logging.
    ''' </summary>
    Dim mLogFile As FileStream
    Dim mLogWriter As StreamWriter
    Dim mReportFile As FileStream
    Dim mReportWriter As StreamWriter
    Dim mWarning As Boolean
    Dim mStartTime As Date

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The base Dispose sits in Finally so the form's own handles are released even if
        ' disposing the designer components throws.
        Try
            ' Components are disposed only on an explicit Dispose; when called from finalization
            ' (disposing False) managed objects may already be gone and are left alone.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one line to the open conversion log, log.txt in the Log File folder.
    ''' </summary>
    Public Sub WriteLogEntry(ByVal entry As String)
        mLogWriter.WriteLine(entry)
    End Sub

    ''' <summary>
    ''' Shows the text in the status line. With showNow the label is repainted at once; otherwise
    ''' it shows at the conversion loop's next DoEvents.
    ''' </summary>
    Public Sub UpdateStatus(ByVal status As String, ByVal showNow As Boolean)
        lblStatus.Text = status
        If showNow Then lblStatus.Refresh()
    End Sub

    ''' <summary>
    ''' Enables or disables the form's inputs and its Convert button around a run.
    ''' </summary>
    Public Sub SetFormState(ByVal enabled As Boolean)
        grpSource.Enabled = enabled
        grpDest.Enabled = enabled
        grpAreas.Enabled = enabled
        gbImageOptions.Enabled = enabled
        linkSaveSettings.Enabled = enabled
        MenuStrip1.Enabled = enabled
        btnConvert.Enabled = enabled
    End Sub

    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' The version comes from the assembly's version attribute, so it changes only when the
        ' assembly is rebuilt with a new number.
        lblVersion.Text = "Version " & My.Application.Info.Version.ToString
        ' The six boxes are filled from the user's saved settings, the same six that
        ' linkSaveSettings writes back.
        txtSrcServer.Text = My.Settings.SourceServer
        txtSrcData.Text = My.Settings.SourceDatabase
        txtLog.Text = My.Settings.LogFolder
        txtSrcImages.Text = My.Settings.ImageLocation
        txtDestSql.Text = My.Settings.DestServer
        txtDestDatabase.Text = My.Settings.DestDatabase
    End Sub

    Private Sub linkSaveSettings_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles linkSaveSettings.LinkClicked
        ' Settings change only here, so edits made without clicking the link are lost when the
        ' program closes.
        My.Settings.SourceServer = txtSrcServer.Text
        My.Settings.SourceDatabase = txtSrcData.Text
        My.Settings.LogFolder = txtLog.Text
        My.Settings.ImageLocation = txtSrcImages.Text
        My.Settings.DestServer = txtDestSql.Text
        My.Settings.DestDatabase = txtDestDatabase.Text
        ' Save is what writes the values to the user's settings file; assigning them alone keeps
        ' them only for this session.
        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' The button just hands off to Convert, which does the work on the UI thread.
    ''' </summary>
    Private Sub btnConvert_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnConvert.Click
        Convert()
    End Sub

    Private Sub btnLog_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnLog.Click
        ' Both browse buttons share dlgFolder, and a FolderBrowserDialog opens at its current
        ' SelectedPath, so it starts at whichever folder was chosen last.
        If dlgFolder.ShowDialog() = DialogResult.OK Then txtLog.Text = dlgFolder.SelectedPath
    End Sub

    Private Sub btnImageBrowse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnImageBrowse.Click
        If dlgFolder.ShowDialog() = DialogResult.OK Then txtSrcImages.Text = dlgFolder.SelectedPath
    End Sub

    ''' <summary>
    ''' Fills the list with the destination database's departments each time the list is entered,
    ''' so that they are there when it opens.
    ''' </summary>
    Private Sub cboDepartments_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles cboDepartments.Enter
        ' The connection is built from the current destination boxes, not the saved settings, so a
        ' changed server or database is picked up at once.
        Dim conDest As New SqlConnection(Replace(Replace(SQLCLIENT_CONSTR, "[database]", txtDestDatabase.Text), "[server]", txtDestSql.Text))
        Dim cmdDest As New SqlCommand("SELECT DeptName FROM Departments ORDER BY DeptName", conDest)
        Dim rdDest As SqlDataReader

        ' Clearing before connecting means a failed query leaves the list empty rather than
        ' showing departments from an earlier database.
        cboDepartments.Items.Clear()
        Try
            conDest.Open()
            rdDest = cmdDest.ExecuteReader()
            While rdDest.Read()
                ' Concatenating String.Empty makes a NULL DeptName come through as an empty
                ' string, since VB treats DBNull as empty in string concatenation.
                cboDepartments.Items.Add(rdDest("DeptName") & String.Empty)
            End While
            rdDest.Close()
        Catch ex As Exception
            ' Errors are shown to the user and swallowed, so leaving the list still works; the
            ' list just stays empty.
            MessageBox.Show(ex.Message, "Departments")
        Finally
            ' The Finally block releases the command and connection whether or not the query
            ' worked.
            cmdDest.Dispose()
            conDest.Close()
            conDest.Dispose()
        End Try
    End Sub

    Private Sub SourceToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SourceToolStripMenuItem.Click
        ' The source is checked through OleDb with the SQLOLEDB template, the destination through
        ' SqlClient, so each check uses a different provider.
        CheckConnection(New OleDbConnection(Replace(Replace(SQL_CONSTR, "[database]", txtSrcData.Text), "[server]", txtSrcServer.Text)), "source")
    End Sub

    Private Sub DestinationToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles DestinationToolStripMenuItem.Click
        CheckConnection(New SqlConnection(Replace(Replace(SQLCLIENT_CONSTR, "[database]", txtDestDatabase.Text), "[server]", txtDestSql.Text)), "destination")
    End Sub

    ''' <summary>
    ''' Opens the connection, says whether that worked, and closes it again. con is an
    ''' OleDbConnection or a SqlConnection.
    ''' </summary>
    Private Sub CheckConnection(ByVal con As Object, ByVal name As String)
        Try
            ' The success message appears only if Open returns without throwing.
            con.Open()
            MessageBox.Show("The " & name & " connection succeeded.", "Connection Check")
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Connection Check")
        Finally
            ' Close runs even when Open failed; both connection classes allow closing a connection
            ' that never opened.
            con.Close()
            con.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' The stats menu item only calls CreateConversionReport; it makes no connection of its own
    ''' here.
    ''' </summary>
    Private Sub ConversionStatsToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ConversionStatsToolStripMenuItem.Click
        CreateConversionReport()
    End Sub

End Class
