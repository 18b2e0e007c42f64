Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.grpSource = New System.Windows.Forms.GroupBox()
        Me.chkSql2000 = New System.Windows.Forms.CheckBox()
        Me.txtSrcServer = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.btnImageBrowse = New System.Windows.Forms.Button()
        Me.txtSrcImages = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtLog = New System.Windows.Forms.TextBox()
        Me.txtSrcData = New System.Windows.Forms.TextBox()
        Me.btnLog = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnSrcBrowse = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.grpDest = New System.Windows.Forms.GroupBox()
        Me.txtStartDoc = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtDestDatabase = New System.Windows.Forms.TextBox()
        Me.cboDepartments = New System.Windows.Forms.ComboBox()
        Me.txtDestSql = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.linkSaveSettings = New System.Windows.Forms.LinkLabel()
        Me.grpAreas = New System.Windows.Forms.GroupBox()
        Me.chkImages = New System.Windows.Forms.CheckBox()
        Me.chkTitles = New System.Windows.Forms.CheckBox()
        Me.chkMarriageLicenses = New System.Windows.Forms.CheckBox()
        Me.chkParcel = New System.Windows.Forms.CheckBox()
        Me.chkRelated = New System.Windows.Forms.CheckBox()
        Me.chkNames = New System.Windows.Forms.CheckBox()
        Me.chkDocs = New System.Windows.Forms.CheckBox()
        Me.chkPartyAddress = New System.Windows.Forms.CheckBox()
        Me.chkInst = New System.Windows.Forms.CheckBox()
        Me.chkLegal = New System.Windows.Forms.CheckBox()
        Me.chkCust = New System.Windows.Forms.CheckBox()
        Me.chkSubdiv = New System.Windows.Forms.CheckBox()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.btnConvert = New System.Windows.Forms.Button()
        Me.dlgFolder = New System.Windows.Forms.FolderBrowserDialog()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.chkSearch = New System.Windows.Forms.CheckBox()
        Me.gbImageOptions = New System.Windows.Forms.GroupBox()
        Me.radMove = New System.Windows.Forms.RadioButton()
        Me.radCopySkip = New System.Windows.Forms.RadioButton()
        Me.radCopy = New System.Windows.Forms.RadioButton()
        Me.gbConnections = New System.Windows.Forms.GroupBox()
        Me.btnReport = New System.Windows.Forms.Button()
        Me.btnTest = New System.Windows.Forms.Button()
        Me.radDest = New System.Windows.Forms.RadioButton()
        Me.radSrc = New System.Windows.Forms.RadioButton()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.ConnectionCheckToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SourceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DestinationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReportsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ConversionStatsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.chkAddMissingMaps = New System.Windows.Forms.CheckBox()
        Me.grpSource.SuspendLayout()
        Me.grpDest.SuspendLayout()
        Me.grpAreas.SuspendLayout()
        Me.gbImageOptions.SuspendLayout()
        Me.gbConnections.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpSource
        '
        Me.grpSource.Controls.Add(Me.chkSql2000)
        Me.grpSource.Controls.Add(Me.txtSrcServer)
        Me.grpSource.Controls.Add(Me.Label8)
        Me.grpSource.Controls.Add(Me.btnImageBrowse)
        Me.grpSource.Controls.Add(Me.txtSrcImages)
        Me.grpSource.Controls.Add(Me.Label6)
        Me.grpSource.Controls.Add(Me.txtLog)
        Me.grpSource.Controls.Add(Me.txtSrcData)
        Me.grpSource.Controls.Add(Me.btnLog)
        Me.grpSource.Controls.Add(Me.Label2)
        Me.grpSource.Controls.Add(Me.btnSrcBrowse)
        Me.grpSource.Controls.Add(Me.Label1)
        Me.grpSource.Location = New System.Drawing.Point(12, 34)
        Me.grpSource.Name = "grpSource"
        Me.grpSource.Size = New System.Drawing.Size(519, 197)
        Me.grpSource.TabIndex = 0
        Me.grpSource.TabStop = False
        Me.grpSource.Text = "Source"
        '
        'chkSql2000
        '
        Me.chkSql2000.AutoSize = True
        Me.chkSql2000.Location = New System.Drawing.Point(396, 32)
        Me.chkSql2000.Name = "chkSql2000"
        Me.chkSql2000.Size = New System.Drawing.Size(74, 17)
        Me.chkSql2000.TabIndex = 11
        Me.chkSql2000.Text = "SQL 2000"
        Me.chkSql2000.UseVisualStyleBackColor = True
        '
        'txtSrcServer
        '
        Me.txtSrcServer.Location = New System.Drawing.Point(9, 32)
        Me.txtSrcServer.Name = "txtSrcServer"
        Me.txtSrcServer.Size = New System.Drawing.Size(381, 20)
        Me.txtSrcServer.TabIndex = 10
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(6, 55)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(53, 13)
        Me.Label8.TabIndex = 9
        Me.Label8.Text = "Database"
        '
        'btnImageBrowse
        '
        Me.btnImageBrowse.Location = New System.Drawing.Point(476, 161)
        Me.btnImageBrowse.Name = "btnImageBrowse"
        Me.btnImageBrowse.Size = New System.Drawing.Size(32, 20)
        Me.btnImageBrowse.TabIndex = 8
        Me.btnImageBrowse.Text = "..."
        Me.btnImageBrowse.UseVisualStyleBackColor = True
        '
        'txtSrcImages
        '
        Me.txtSrcImages.Location = New System.Drawing.Point(9, 161)
        Me.txtSrcImages.Name = "txtSrcImages"
        Me.txtSrcImages.Size = New System.Drawing.Size(461, 20)
        Me.txtSrcImages.TabIndex = 7
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(6, 145)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(83, 13)
        Me.Label6.TabIndex = 6
        Me.Label6.Text = "Image Location:"
        '
        'txtLog
        '
        Me.txtLog.Location = New System.Drawing.Point(9, 121)
        Me.txtLog.Name = "txtLog"
        Me.txtLog.Size = New System.Drawing.Size(461, 20)
        Me.txtLog.TabIndex = 4
        '
        'txtSrcData
        '
        Me.txtSrcData.Location = New System.Drawing.Point(9, 71)
        Me.txtSrcData.Name = "txtSrcData"
        Me.txtSrcData.Size = New System.Drawing.Size(461, 20)
        Me.txtSrcData.TabIndex = 1
        '
        'btnLog
        '
        Me.btnLog.Location = New System.Drawing.Point(476, 121)
        Me.btnLog.Name = "btnLog"
        Me.btnLog.Size = New System.Drawing.Size(32, 20)
        Me.btnLog.TabIndex = 5
        Me.btnLog.Text = "..."
        Me.btnLog.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 103)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(44, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Log File"
        '
        'btnSrcBrowse
        '
        Me.btnSrcBrowse.Location = New System.Drawing.Point(476, 71)
        Me.btnSrcBrowse.Name = "btnSrcBrowse"
        Me.btnSrcBrowse.Size = New System.Drawing.Size(32, 20)
        Me.btnSrcBrowse.TabIndex = 2
        Me.btnSrcBrowse.Text = "..."
        Me.btnSrcBrowse.UseVisualStyleBackColor = True
        Me.btnSrcBrowse.Visible = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(38, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Server"
        '
        'grpDest
        '
        Me.grpDest.Controls.Add(Me.txtStartDoc)
        Me.grpDest.Controls.Add(Me.Label7)
        Me.grpDest.Controls.Add(Me.txtDestDatabase)
        Me.grpDest.Controls.Add(Me.cboDepartments)
        Me.grpDest.Controls.Add(Me.txtDestSql)
        Me.grpDest.Controls.Add(Me.Label5)
        Me.grpDest.Controls.Add(Me.Label4)
        Me.grpDest.Controls.Add(Me.Label3)
        Me.grpDest.Location = New System.Drawing.Point(15, 237)
        Me.grpDest.Name = "grpDest"
        Me.grpDest.Size = New System.Drawing.Size(510, 112)
        Me.grpDest.TabIndex = 1
        Me.grpDest.TabStop = False
        Me.grpDest.Text = "Destination"
        '
        'txtStartDoc
        '
        Me.txtStartDoc.Location = New System.Drawing.Point(314, 76)
        Me.txtStartDoc.Name = "txtStartDoc"
        Me.txtStartDoc.Size = New System.Drawing.Size(190, 20)
        Me.txtStartDoc.TabIndex = 7
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(311, 60)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(87, 13)
        Me.Label7.TabIndex = 6
        Me.Label7.Text = "Start with Doc #:"
        '
        'txtDestDatabase
        '
        Me.txtDestDatabase.Location = New System.Drawing.Point(9, 76)
        Me.txtDestDatabase.Name = "txtDestDatabase"
        Me.txtDestDatabase.Size = New System.Drawing.Size(257, 20)
        Me.txtDestDatabase.TabIndex = 3
        '
        'cboDepartments
        '
        Me.cboDepartments.FormattingEnabled = True
        Me.cboDepartments.Location = New System.Drawing.Point(314, 36)
        Me.cboDepartments.Name = "cboDepartments"
        Me.cboDepartments.Size = New System.Drawing.Size(190, 21)
        Me.cboDepartments.TabIndex = 5
        '
        'txtDestSql
        '
        Me.txtDestSql.Location = New System.Drawing.Point(9, 37)
        Me.txtDestSql.Name = "txtDestSql"
        Me.txtDestSql.Size = New System.Drawing.Size(257, 20)
        Me.txtDestSql.TabIndex = 1
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(311, 20)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(65, 13)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "Department:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 60)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(53, 13)
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "Database"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 20)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(38, 13)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Server"
        '
        'linkSaveSettings
        '
        Me.linkSaveSettings.AutoSize = True
        Me.linkSaveSettings.Location = New System.Drawing.Point(206, 352)
        Me.linkSaveSettings.Name = "linkSaveSettings"
        Me.linkSaveSettings.Size = New System.Drawing.Size(107, 13)
        Me.linkSaveSettings.TabIndex = 2
        Me.linkSaveSettings.TabStop = True
        Me.linkSaveSettings.Text = "Save Server Settings"
        '
        'grpAreas
        '
        Me.grpAreas.Controls.Add(Me.chkAddMissingMaps)
        Me.grpAreas.Controls.Add(Me.chkImages)
        Me.grpAreas.Controls.Add(Me.chkTitles)
        Me.grpAreas.Controls.Add(Me.chkMarriageLicenses)
        Me.grpAreas.Controls.Add(Me.chkParcel)
        Me.grpAreas.Controls.Add(Me.chkRelated)
        Me.grpAreas.Controls.Add(Me.chkNames)
        Me.grpAreas.Controls.Add(Me.chkDocs)
        Me.grpAreas.Controls.Add(Me.chkPartyAddress)
        Me.grpAreas.Controls.Add(Me.chkInst)
        Me.grpAreas.Location = New System.Drawing.Point(12, 368)
        Me.grpAreas.Name = "grpAreas"
        Me.grpAreas.Size = New System.Drawing.Size(513, 104)
        Me.grpAreas.TabIndex = 3
        Me.grpAreas.TabStop = False
        Me.grpAreas.Text = "Conversion Sections"
        '
        'chkImages
        '
        Me.chkImages.AutoSize = True
        Me.chkImages.Location = New System.Drawing.Point(99, 52)
        Me.chkImages.Name = "chkImages"
        Me.chkImages.Size = New System.Drawing.Size(128, 17)
        Me.chkImages.TabIndex = 11
        Me.chkImages.Text = "Missing Maps Update"
        Me.chkImages.UseVisualStyleBackColor = True
        '
        'chkTitles
        '
        Me.chkTitles.AutoSize = True
        Me.chkTitles.Location = New System.Drawing.Point(354, 29)
        Me.chkTitles.Name = "chkTitles"
        Me.chkTitles.Size = New System.Drawing.Size(51, 17)
        Me.chkTitles.TabIndex = 10
        Me.chkTitles.Text = "Titles"
        Me.chkTitles.UseVisualStyleBackColor = True
        '
        'chkMarriageLicenses
        '
        Me.chkMarriageLicenses.AutoSize = True
        Me.chkMarriageLicenses.Location = New System.Drawing.Point(99, 29)
        Me.chkMarriageLicenses.Name = "chkMarriageLicenses"
        Me.chkMarriageLicenses.Size = New System.Drawing.Size(112, 17)
        Me.chkMarriageLicenses.TabIndex = 9
        Me.chkMarriageLicenses.Text = "Marriage Licenses"
        Me.chkMarriageLicenses.UseVisualStyleBackColor = True
        '
        'chkParcel
        '
        Me.chkParcel.AutoSize = True
        Me.chkParcel.Location = New System.Drawing.Point(241, 29)
        Me.chkParcel.Name = "chkParcel"
        Me.chkParcel.Size = New System.Drawing.Size(103, 17)
        Me.chkParcel.TabIndex = 8
        Me.chkParcel.Text = "Title Documents"
        Me.chkParcel.UseVisualStyleBackColor = True
        '
        'chkRelated
        '
        Me.chkRelated.AutoSize = True
        Me.chkRelated.Location = New System.Drawing.Point(354, 52)
        Me.chkRelated.Name = "chkRelated"
        Me.chkRelated.Size = New System.Drawing.Size(152, 17)
        Me.chkRelated.TabIndex = 7
        Me.chkRelated.Text = "Titles Corrections - Vessels"
        Me.chkRelated.UseVisualStyleBackColor = True
        '
        'chkNames
        '
        Me.chkNames.AutoSize = True
        Me.chkNames.Location = New System.Drawing.Point(9, 75)
        Me.chkNames.Name = "chkNames"
        Me.chkNames.Size = New System.Drawing.Size(58, 17)
        Me.chkNames.TabIndex = 5
        Me.chkNames.Text = "Parties"
        Me.chkNames.UseVisualStyleBackColor = True
        '
        'chkDocs
        '
        Me.chkDocs.AutoSize = True
        Me.chkDocs.Location = New System.Drawing.Point(9, 52)
        Me.chkDocs.Name = "chkDocs"
        Me.chkDocs.Size = New System.Drawing.Size(80, 17)
        Me.chkDocs.TabIndex = 3
        Me.chkDocs.Text = "Documents"
        Me.chkDocs.UseVisualStyleBackColor = True
        '
        'chkPartyAddress
        '
        Me.chkPartyAddress.AutoSize = True
        Me.chkPartyAddress.Location = New System.Drawing.Point(354, 75)
        Me.chkPartyAddress.Name = "chkPartyAddress"
        Me.chkPartyAddress.Size = New System.Drawing.Size(147, 17)
        Me.chkPartyAddress.TabIndex = 6
        Me.chkPartyAddress.Text = "Title 2nd owner and seller"
        Me.chkPartyAddress.UseVisualStyleBackColor = True
        '
        'chkInst
        '
        Me.chkInst.AutoSize = True
        Me.chkInst.Location = New System.Drawing.Point(9, 29)
        Me.chkInst.Name = "chkInst"
        Me.chkInst.Size = New System.Drawing.Size(80, 17)
        Me.chkInst.TabIndex = 0
        Me.chkInst.Text = "Instruments"
        Me.chkInst.UseVisualStyleBackColor = True
        '
        'chkLegal
        '
        Me.chkLegal.AutoSize = True
        Me.chkLegal.Enabled = False
        Me.chkLegal.Location = New System.Drawing.Point(198, 91)
        Me.chkLegal.Name = "chkLegal"
        Me.chkLegal.Size = New System.Drawing.Size(57, 17)
        Me.chkLegal.TabIndex = 4
        Me.chkLegal.Text = "Legals"
        Me.chkLegal.UseVisualStyleBackColor = True
        Me.chkLegal.Visible = False
        '
        'chkCust
        '
        Me.chkCust.AutoSize = True
        Me.chkCust.Enabled = False
        Me.chkCust.Location = New System.Drawing.Point(193, 35)
        Me.chkCust.Name = "chkCust"
        Me.chkCust.Size = New System.Drawing.Size(143, 17)
        Me.chkCust.TabIndex = 2
        Me.chkCust.Text = "Customers/Party Lookup"
        Me.chkCust.UseVisualStyleBackColor = True
        Me.chkCust.Visible = False
        '
        'chkSubdiv
        '
        Me.chkSubdiv.AutoSize = True
        Me.chkSubdiv.Enabled = False
        Me.chkSubdiv.Location = New System.Drawing.Point(194, 20)
        Me.chkSubdiv.Name = "chkSubdiv"
        Me.chkSubdiv.Size = New System.Drawing.Size(107, 17)
        Me.chkSubdiv.TabIndex = 1
        Me.chkSubdiv.Text = "City/Subdivisions"
        Me.chkSubdiv.UseVisualStyleBackColor = True
        Me.chkSubdiv.Visible = False
        '
        'lblStatus
        '
        Me.lblStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblStatus.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblStatus.Location = New System.Drawing.Point(12, 634)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(508, 27)
        Me.lblStatus.TabIndex = 4
        Me.lblStatus.Text = "Status..."
        '
        'btnConvert
        '
        Me.btnConvert.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnConvert.Location = New System.Drawing.Point(366, 572)
        Me.btnConvert.Name = "btnConvert"
        Me.btnConvert.Size = New System.Drawing.Size(153, 23)
        Me.btnConvert.TabIndex = 5
        Me.btnConvert.Text = "Convert"
        Me.btnConvert.UseVisualStyleBackColor = True
        '
        'lblVersion
        '
        Me.lblVersion.AutoSize = True
        Me.lblVersion.Location = New System.Drawing.Point(349, 602)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(42, 13)
        Me.lblVersion.TabIndex = 6
        Me.lblVersion.Text = "Version"
        '
        'chkSearch
        '
        Me.chkSearch.AutoSize = True
        Me.chkSearch.Enabled = False
        Me.chkSearch.Location = New System.Drawing.Point(147, 63)
        Me.chkSearch.Name = "chkSearch"
        Me.chkSearch.Size = New System.Drawing.Size(189, 17)
        Me.chkSearch.TabIndex = 7
        Me.chkSearch.Text = "Search all folders in image location"
        Me.chkSearch.UseVisualStyleBackColor = True
        '
        'gbImageOptions
        '
        Me.gbImageOptions.Controls.Add(Me.radMove)
        Me.gbImageOptions.Controls.Add(Me.chkSearch)
        Me.gbImageOptions.Controls.Add(Me.radCopySkip)
        Me.gbImageOptions.Controls.Add(Me.radCopy)
        Me.gbImageOptions.Controls.Add(Me.chkSubdiv)
        Me.gbImageOptions.Controls.Add(Me.chkLegal)
        Me.gbImageOptions.Controls.Add(Me.chkCust)
        Me.gbImageOptions.Location = New System.Drawing.Point(12, 485)
        Me.gbImageOptions.Name = "gbImageOptions"
        Me.gbImageOptions.Size = New System.Drawing.Size(342, 114)
        Me.gbImageOptions.TabIndex = 8
        Me.gbImageOptions.TabStop = False
        Me.gbImageOptions.Text = "Image Options"
        '
        'radMove
        '
        Me.radMove.AutoSize = True
        Me.radMove.Enabled = False
        Me.radMove.Location = New System.Drawing.Point(20, 63)
        Me.radMove.Name = "radMove"
        Me.radMove.Size = New System.Drawing.Size(88, 17)
        Me.radMove.TabIndex = 10
        Me.radMove.Text = "Move images"
        Me.radMove.UseVisualStyleBackColor = True
        '
        'radCopySkip
        '
        Me.radCopySkip.AutoSize = True
        Me.radCopySkip.Checked = True
        Me.radCopySkip.Location = New System.Drawing.Point(20, 41)
        Me.radCopySkip.Name = "radCopySkip"
        Me.radCopySkip.Size = New System.Drawing.Size(148, 17)
        Me.radCopySkip.TabIndex = 9
        Me.radCopySkip.TabStop = True
        Me.radCopySkip.Text = "Copy, skip existing images"
        Me.radCopySkip.UseVisualStyleBackColor = True
        '
        'radCopy
        '
        Me.radCopy.AutoSize = True
        Me.radCopy.Enabled = False
        Me.radCopy.Location = New System.Drawing.Point(20, 19)
        Me.radCopy.Name = "radCopy"
        Me.radCopy.Size = New System.Drawing.Size(172, 17)
        Me.radCopy.TabIndex = 0
        Me.radCopy.Text = "Copy, overwrite existing images"
        Me.radCopy.UseVisualStyleBackColor = True
        '
        'gbConnections
        '
        Me.gbConnections.Controls.Add(Me.btnReport)
        Me.gbConnections.Controls.Add(Me.btnTest)
        Me.gbConnections.Controls.Add(Me.radDest)
        Me.gbConnections.Controls.Add(Me.radSrc)
        Me.gbConnections.Location = New System.Drawing.Point(360, 485)
        Me.gbConnections.Name = "gbConnections"
        Me.gbConnections.Size = New System.Drawing.Size(165, 74)
        Me.gbConnections.TabIndex = 9
        Me.gbConnections.TabStop = False
        Me.gbConnections.Text = "Connection Check"
        Me.gbConnections.Visible = False
        '
        'btnReport
        '
        Me.btnReport.Location = New System.Drawing.Point(66, 16)
        Me.btnReport.Name = "btnReport"
        Me.btnReport.Size = New System.Drawing.Size(75, 23)
        Me.btnReport.TabIndex = 10
        Me.btnReport.Text = "Write Stats"
        Me.btnReport.UseVisualStyleBackColor = True
        Me.btnReport.Visible = False
        '
        'btnTest
        '
        Me.btnTest.Location = New System.Drawing.Point(116, 35)
        Me.btnTest.Name = "btnTest"
        Me.btnTest.Size = New System.Drawing.Size(43, 23)
        Me.btnTest.TabIndex = 2
        Me.btnTest.Text = "Test"
        Me.btnTest.UseVisualStyleBackColor = True
        '
        'radDest
        '
        Me.radDest.AutoSize = True
        Me.radDest.Location = New System.Drawing.Point(14, 42)
        Me.radDest.Name = "radDest"
        Me.radDest.Size = New System.Drawing.Size(78, 17)
        Me.radDest.TabIndex = 1
        Me.radDest.Text = "Destination"
        Me.radDest.UseVisualStyleBackColor = True
        '
        'radSrc
        '
        Me.radSrc.AutoSize = True
        Me.radSrc.Checked = True
        Me.radSrc.Location = New System.Drawing.Point(14, 19)
        Me.radSrc.Name = "radSrc"
        Me.radSrc.Size = New System.Drawing.Size(59, 17)
        Me.radSrc.TabIndex = 0
        Me.radSrc.TabStop = True
        Me.radSrc.Text = "Source"
        Me.radSrc.UseVisualStyleBackColor = True
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ConnectionCheckToolStripMenuItem, Me.ReportsToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(543, 24)
        Me.MenuStrip1.TabIndex = 11
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'ConnectionCheckToolStripMenuItem
        '
        Me.ConnectionCheckToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SourceToolStripMenuItem, Me.DestinationToolStripMenuItem})
        Me.ConnectionCheckToolStripMenuItem.Name = "ConnectionCheckToolStripMenuItem"
        Me.ConnectionCheckToolStripMenuItem.Size = New System.Drawing.Size(117, 20)
        Me.ConnectionCheckToolStripMenuItem.Text = "Connection Check"
        '
        'SourceToolStripMenuItem
        '
        Me.SourceToolStripMenuItem.Name = "SourceToolStripMenuItem"
        Me.SourceToolStripMenuItem.Size = New System.Drawing.Size(134, 22)
        Me.SourceToolStripMenuItem.Text = "Source"
        '
        'DestinationToolStripMenuItem
        '
        Me.DestinationToolStripMenuItem.Name = "DestinationToolStripMenuItem"
        Me.DestinationToolStripMenuItem.Size = New System.Drawing.Size(134, 22)
        Me.DestinationToolStripMenuItem.Text = "Destination"
        '
        'ReportsToolStripMenuItem
        '
        Me.ReportsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ConversionStatsToolStripMenuItem})
        Me.ReportsToolStripMenuItem.Name = "ReportsToolStripMenuItem"
        Me.ReportsToolStripMenuItem.Size = New System.Drawing.Size(59, 20)
        Me.ReportsToolStripMenuItem.Text = "Reports"
        '
        'ConversionStatsToolStripMenuItem
        '
        Me.ConversionStatsToolStripMenuItem.Name = "ConversionStatsToolStripMenuItem"
        Me.ConversionStatsToolStripMenuItem.Size = New System.Drawing.Size(162, 22)
        Me.ConversionStatsToolStripMenuItem.Text = "Conversion Stats"
        '
        'chkAddMissingMaps
        '
        Me.chkAddMissingMaps.AutoSize = True
        Me.chkAddMissingMaps.Location = New System.Drawing.Point(99, 75)
        Me.chkAddMissingMaps.Name = "chkAddMissingMaps"
        Me.chkAddMissingMaps.Size = New System.Drawing.Size(112, 17)
        Me.chkAddMissingMaps.TabIndex = 12
        Me.chkAddMissingMaps.Text = "Add Missing Maps"
        Me.chkAddMissingMaps.UseVisualStyleBackColor = True
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(543, 674)
        Me.Controls.Add(Me.gbConnections)
        Me.Controls.Add(Me.gbImageOptions)
        Me.Controls.Add(Me.lblVersion)
        Me.Controls.Add(Me.btnConvert)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.grpAreas)
        Me.Controls.Add(Me.linkSaveSettings)
        Me.Controls.Add(Me.grpDest)
        Me.Controls.Add(Me.grpSource)
        Me.Controls.Add(Me.MenuStrip1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Zalberix County WY Data and Image Conversion"
        Me.grpSource.ResumeLayout(False)
        Me.grpSource.PerformLayout()
        Me.grpDest.ResumeLayout(False)
        Me.grpDest.PerformLayout()
        Me.grpAreas.ResumeLayout(False)
        Me.grpAreas.PerformLayout()
        Me.gbImageOptions.ResumeLayout(False)
        Me.gbImageOptions.PerformLayout()
        Me.gbConnections.ResumeLayout(False)
        Me.gbConnections.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
