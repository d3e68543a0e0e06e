<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ' Controls used by the code but not declared in the other parts of frmMain.
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents lblStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents gbImageOptions As System.Windows.Forms.GroupBox
    Friend WithEvents radMove As System.Windows.Forms.RadioButton
    Friend WithEvents radCopySkip As System.Windows.Forms.RadioButton
    Friend WithEvents radCopyOverwrite As System.Windows.Forms.RadioButton
    Friend WithEvents btnConvert As System.Windows.Forms.Button
    Friend WithEvents txtSharedServer As System.Windows.Forms.TextBox

    ' Controls and menu items named by the handlers in the other parts of frmMain.
    Friend WithEvents linkSaveSettings As System.Windows.Forms.LinkLabel
    Friend WithEvents btnSrcBrowse As System.Windows.Forms.Button
    Friend WithEvents btnImageBrowse As System.Windows.Forms.Button
    Friend WithEvents btnFile As System.Windows.Forms.Button
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveServerSettingsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CheckSourceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CheckDestinationToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ViewConversionLogToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ReportsMenuToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ReportsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BalancingReportToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DocCountReportToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MarriageLicenseReportToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TitlesReportToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SettingsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveServerSettingsToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CheckSourceToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CheckDestinationToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ViewConversionLogToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExitToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem

    ' Labels for the text boxes and combo boxes that have no declared label.
    Friend WithEvents lblSrcData As System.Windows.Forms.Label
    Friend WithEvents lblSrcFiles As System.Windows.Forms.Label
    Friend WithEvents lblDataFile As System.Windows.Forms.Label
    Friend WithEvents lblDestSql As System.Windows.Forms.Label
    Friend WithEvents lblDestDatabase As System.Windows.Forms.Label
    Friend WithEvents lblSharedServer As System.Windows.Forms.Label
    Friend WithEvents lblLogFolder As System.Windows.Forms.Label
    Friend WithEvents lblImageSource As System.Windows.Forms.Label
    Friend WithEvents lblDepartments As System.Windows.Forms.Label
    Friend WithEvents lblDate As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveServerSettingsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CheckSourceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CheckDestinationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ViewConversionLogToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReportsMenuToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReportsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BalancingReportToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DocCountReportToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MarriageLicenseReportToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TitlesReportToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.miDocsWithoutImages = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.UnitTestToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.CheckSharedConnectionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ParseAddressToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SettingsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveServerSettingsToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.CheckSourceToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.CheckDestinationToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ViewConversionLogToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExitToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtSrcServer = New System.Windows.Forms.TextBox()
        Me.lblSrcData = New System.Windows.Forms.Label()
        Me.txtSrcData = New System.Windows.Forms.TextBox()
        Me.lblSrcFiles = New System.Windows.Forms.Label()
        Me.txtSrcFiles = New System.Windows.Forms.TextBox()
        Me.btnSrcBrowse = New System.Windows.Forms.Button()
        Me.lblDataFile = New System.Windows.Forms.Label()
        Me.txtDataFile = New System.Windows.Forms.TextBox()
        Me.btnFile = New System.Windows.Forms.Button()
        Me.gbProvider = New System.Windows.Forms.GroupBox()
        Me.radTxt = New System.Windows.Forms.RadioButton()
        Me.radDb = New System.Windows.Forms.RadioButton()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.lblDestSql = New System.Windows.Forms.Label()
        Me.txtDestSql = New System.Windows.Forms.TextBox()
        Me.lblDestDatabase = New System.Windows.Forms.Label()
        Me.txtDestDatabase = New System.Windows.Forms.TextBox()
        Me.lblSharedServer = New System.Windows.Forms.Label()
        Me.txtSharedServer = New System.Windows.Forms.TextBox()
        Me.lblLogFolder = New System.Windows.Forms.Label()
        Me.txtLogFolder = New System.Windows.Forms.TextBox()
        Me.btnLog = New System.Windows.Forms.Button()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.txtProjectCounty = New System.Windows.Forms.TextBox()
        Me.linkSaveSettings = New System.Windows.Forms.LinkLabel()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.txtSrcImages = New System.Windows.Forms.TextBox()
        Me.btnImageBrowse = New System.Windows.Forms.Button()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.txtDestImages = New System.Windows.Forms.TextBox()
        Me.btnDestImage = New System.Windows.Forms.Button()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.txtSrcImageServer = New System.Windows.Forms.TextBox()
        Me.lblImageSource = New System.Windows.Forms.Label()
        Me.txtImageSource = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.cboDeptImageList = New System.Windows.Forms.ComboBox()
        Me.gbImageOptions = New System.Windows.Forms.GroupBox()
        Me.radCopyOverwrite = New System.Windows.Forms.RadioButton()
        Me.radCopySkip = New System.Windows.Forms.RadioButton()
        Me.radMove = New System.Windows.Forms.RadioButton()
        Me.grpAreas = New System.Windows.Forms.GroupBox()
        Me.chkInst = New System.Windows.Forms.CheckBox()
        Me.chkSubdiv = New System.Windows.Forms.CheckBox()
        Me.chkCust = New System.Windows.Forms.CheckBox()
        Me.chkDD214Docs = New System.Windows.Forms.CheckBox()
        Me.chkRecDocs = New System.Windows.Forms.CheckBox()
        Me.chkPlatDocs = New System.Windows.Forms.CheckBox()
        Me.chkRecNames = New System.Windows.Forms.CheckBox()
        Me.chkRecLegals = New System.Windows.Forms.CheckBox()
        Me.chkRecRelated = New System.Windows.Forms.CheckBox()
        Me.chkBurialDocs = New System.Windows.Forms.CheckBox()
        Me.chkFBNDocs = New System.Windows.Forms.CheckBox()
        Me.chkFBNNames = New System.Windows.Forms.CheckBox()
        Me.chkLienDocs = New System.Windows.Forms.CheckBox()
        Me.chkLienNames = New System.Windows.Forms.CheckBox()
        Me.chkConvMemos = New System.Windows.Forms.CheckBox()
        Me.chkSplitImages = New System.Windows.Forms.CheckBox()
        Me.chkImages = New System.Windows.Forms.CheckBox()
        Me.chkBVFile = New System.Windows.Forms.CheckBox()
        Me.chkBookVault = New System.Windows.Forms.CheckBox()
        Me.chkHistoricalIndex = New System.Windows.Forms.CheckBox()
        Me.chkBrandImages = New System.Windows.Forms.CheckBox()
        Me.btnCheckAllBoxes = New System.Windows.Forms.Button()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.lblDepartments = New System.Windows.Forms.Label()
        Me.cboDepartments = New System.Windows.Forms.ComboBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.cboInstruments = New System.Windows.Forms.ComboBox()
        Me.lblDate = New System.Windows.Forms.Label()
        Me.txtDate = New System.Windows.Forms.TextBox()
        Me.gbDataMode = New System.Windows.Forms.GroupBox()
        Me.radAddDocs = New System.Windows.Forms.RadioButton()
        Me.radUpdateDocs = New System.Windows.Forms.RadioButton()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.chkDataTable = New System.Windows.Forms.CheckBox()
        Me.btnConvert = New System.Windows.Forms.Button()
        Me.CheckBoxCancel = New System.Windows.Forms.CheckBox()
        Me.lblVersion = New System.Windows.Forms.Label()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.lblStatus = New System.Windows.Forms.ToolStripStatusLabel()
        Me.dlgFolder = New System.Windows.Forms.FolderBrowserDialog()
        Me.dlgFile = New System.Windows.Forms.OpenFileDialog()
        Me.MenuStrip1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.gbProvider.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.gbImageOptions.SuspendLayout()
        Me.grpAreas.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.gbDataMode.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.ReportsMenuToolStripMenuItem, Me.ToolsToolStripMenuItem, Me.SettingsToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(900, 24)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SaveServerSettingsToolStripMenuItem, Me.CheckSourceToolStripMenuItem, Me.CheckDestinationToolStripMenuItem, Me.ViewConversionLogToolStripMenuItem, Me.ToolStripSeparator1, Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Text = "&File"
        '
        'SaveServerSettingsToolStripMenuItem
        '
        Me.SaveServerSettingsToolStripMenuItem.Name = "SaveServerSettingsToolStripMenuItem"
        Me.SaveServerSettingsToolStripMenuItem.Text = "Save Server Settings"
        '
        'CheckSourceToolStripMenuItem
        '
        Me.CheckSourceToolStripMenuItem.Name = "CheckSourceToolStripMenuItem"
        Me.CheckSourceToolStripMenuItem.Text = "Check Source"
        '
        'CheckDestinationToolStripMenuItem
        '
        Me.CheckDestinationToolStripMenuItem.Name = "CheckDestinationToolStripMenuItem"
        Me.CheckDestinationToolStripMenuItem.Text = "Check Destination"
        '
        'ViewConversionLogToolStripMenuItem
        '
        Me.ViewConversionLogToolStripMenuItem.Name = "ViewConversionLogToolStripMenuItem"
        Me.ViewConversionLogToolStripMenuItem.Text = "View Conversion Log"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Text = "E&xit"
        '
        'ReportsMenuToolStripMenuItem
        '
        Me.ReportsMenuToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ReportsToolStripMenuItem, Me.BalancingReportToolStripMenuItem, Me.DocCountReportToolStripMenuItem, Me.MarriageLicenseReportToolStripMenuItem, Me.TitlesReportToolStripMenuItem, Me.ToolStripSeparator2, Me.miDocsWithoutImages})
        Me.ReportsMenuToolStripMenuItem.Name = "ReportsMenuToolStripMenuItem"
        Me.ReportsMenuToolStripMenuItem.Text = "&Reports"
        '
        'ReportsToolStripMenuItem
        '
        Me.ReportsToolStripMenuItem.Name = "ReportsToolStripMenuItem"
        Me.ReportsToolStripMenuItem.Text = "Conversion Report"
        '
        'BalancingReportToolStripMenuItem
        '
        Me.BalancingReportToolStripMenuItem.Name = "BalancingReportToolStripMenuItem"
        Me.BalancingReportToolStripMenuItem.Text = "Balancing Report"
        '
        'DocCountReportToolStripMenuItem
        '
        Me.DocCountReportToolStripMenuItem.Name = "DocCountReportToolStripMenuItem"
        Me.DocCountReportToolStripMenuItem.Text = "Doc Count Report"
        '
        'MarriageLicenseReportToolStripMenuItem
        '
        Me.MarriageLicenseReportToolStripMenuItem.Name = "MarriageLicenseReportToolStripMenuItem"
        Me.MarriageLicenseReportToolStripMenuItem.Text = "Marriage License Report"
        '
        'TitlesReportToolStripMenuItem
        '
        Me.TitlesReportToolStripMenuItem.Name = "TitlesReportToolStripMenuItem"
        Me.TitlesReportToolStripMenuItem.Text = "Titles Report"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        '
        'miDocsWithoutImages
        '
        Me.miDocsWithoutImages.Name = "miDocsWithoutImages"
        Me.miDocsWithoutImages.Text = "Docs Without Images"
        '
        'ToolsToolStripMenuItem
        '
        Me.ToolsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.UnitTestToolStripMenuItem, Me.ToolStripSeparator3, Me.CheckSharedConnectionToolStripMenuItem, Me.ParseAddressToolStripMenuItem})
        Me.ToolsToolStripMenuItem.Name = "ToolsToolStripMenuItem"
        Me.ToolsToolStripMenuItem.Text = "&Tools"
        '
        'UnitTestToolStripMenuItem
        '
        Me.UnitTestToolStripMenuItem.Name = "UnitTestToolStripMenuItem"
        Me.UnitTestToolStripMenuItem.Text = "Unit Test (set test field names)"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        '
        'CheckSharedConnectionToolStripMenuItem
        '
        Me.CheckSharedConnectionToolStripMenuItem.Name = "CheckSharedConnectionToolStripMenuItem"
        Me.CheckSharedConnectionToolStripMenuItem.Text = "Check Shared Connection"
        '
        'ParseAddressToolStripMenuItem
        '
        Me.ParseAddressToolStripMenuItem.Name = "ParseAddressToolStripMenuItem"
        Me.ParseAddressToolStripMenuItem.Text = "Parse Address"
        '
        'SettingsToolStripMenuItem
        '
        Me.SettingsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SaveServerSettingsToolStripMenuItem1, Me.CheckSourceToolStripMenuItem1, Me.CheckDestinationToolStripMenuItem1, Me.ViewConversionLogToolStripMenuItem1, Me.ToolStripSeparator4, Me.ExitToolStripMenuItem1})
        Me.SettingsToolStripMenuItem.Name = "SettingsToolStripMenuItem"
        Me.SettingsToolStripMenuItem.Text = "&Settings"
        '
        'SaveServerSettingsToolStripMenuItem1
        '
        Me.SaveServerSettingsToolStripMenuItem1.Name = "SaveServerSettingsToolStripMenuItem1"
        Me.SaveServerSettingsToolStripMenuItem1.Text = "Save Server Settings"
        '
        'CheckSourceToolStripMenuItem1
        '
        Me.CheckSourceToolStripMenuItem1.Name = "CheckSourceToolStripMenuItem1"
        Me.CheckSourceToolStripMenuItem1.Text = "Check Source"
        '
        'CheckDestinationToolStripMenuItem1
        '
        Me.CheckDestinationToolStripMenuItem1.Name = "CheckDestinationToolStripMenuItem1"
        Me.CheckDestinationToolStripMenuItem1.Text = "Check Destination"
        '
        'ViewConversionLogToolStripMenuItem1
        '
        Me.ViewConversionLogToolStripMenuItem1.Name = "ViewConversionLogToolStripMenuItem1"
        Me.ViewConversionLogToolStripMenuItem1.Text = "View Conversion Log (shared connection)"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        '
        'ExitToolStripMenuItem1
        '
        Me.ExitToolStripMenuItem1.Name = "ExitToolStripMenuItem1"
        Me.ExitToolStripMenuItem1.Text = "Exit"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Location = New System.Drawing.Point(12, 32)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(876, 222)
        Me.TabControl1.TabIndex = 1
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.GroupBox1)
        Me.TabPage1.Controls.Add(Me.gbProvider)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(868, 196)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Source"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.txtSrcServer)
        Me.GroupBox1.Controls.Add(Me.lblSrcData)
        Me.GroupBox1.Controls.Add(Me.txtSrcData)
        Me.GroupBox1.Controls.Add(Me.lblSrcFiles)
        Me.GroupBox1.Controls.Add(Me.txtSrcFiles)
        Me.GroupBox1.Controls.Add(Me.btnSrcBrowse)
        Me.GroupBox1.Controls.Add(Me.lblDataFile)
        Me.GroupBox1.Controls.Add(Me.txtDataFile)
        Me.GroupBox1.Controls.Add(Me.btnFile)
        Me.GroupBox1.Location = New System.Drawing.Point(6, 6)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(606, 180)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Source"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(10, 25)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(200, 20)
        Me.Label2.Text = "Source SQL server (OLE DB):"
        '
        'txtSrcServer
        '
        Me.txtSrcServer.Location = New System.Drawing.Point(215, 22)
        Me.txtSrcServer.Name = "txtSrcServer"
        Me.txtSrcServer.Size = New System.Drawing.Size(300, 20)
        Me.txtSrcServer.TabIndex = 0
        '
        'lblSrcData
        '
        Me.lblSrcData.Location = New System.Drawing.Point(10, 53)
        Me.lblSrcData.Name = "lblSrcData"
        Me.lblSrcData.Size = New System.Drawing.Size(200, 20)
        Me.lblSrcData.Text = "Source database (OLE DB):"
        '
        'txtSrcData
        '
        Me.txtSrcData.Location = New System.Drawing.Point(215, 50)
        Me.txtSrcData.Name = "txtSrcData"
        Me.txtSrcData.Size = New System.Drawing.Size(300, 20)
        Me.txtSrcData.TabIndex = 1
        '
        'lblSrcFiles
        '
        Me.lblSrcFiles.Location = New System.Drawing.Point(10, 81)
        Me.lblSrcFiles.Name = "lblSrcFiles"
        Me.lblSrcFiles.Size = New System.Drawing.Size(200, 20)
        Me.lblSrcFiles.Text = "Source files folder (CSV/TXT):"
        '
        'txtSrcFiles
        '
        Me.txtSrcFiles.Location = New System.Drawing.Point(215, 78)
        Me.txtSrcFiles.Name = "txtSrcFiles"
        Me.txtSrcFiles.Size = New System.Drawing.Size(300, 20)
        Me.txtSrcFiles.TabIndex = 2
        '
        'btnSrcBrowse
        '
        Me.btnSrcBrowse.Location = New System.Drawing.Point(521, 77)
        Me.btnSrcBrowse.Name = "btnSrcBrowse"
        Me.btnSrcBrowse.Size = New System.Drawing.Size(75, 23)
        Me.btnSrcBrowse.TabIndex = 3
        Me.btnSrcBrowse.Text = "Browse..."
        Me.btnSrcBrowse.UseVisualStyleBackColor = True
        '
        'lblDataFile
        '
        Me.lblDataFile.Location = New System.Drawing.Point(10, 109)
        Me.lblDataFile.Name = "lblDataFile"
        Me.lblDataFile.Size = New System.Drawing.Size(200, 20)
        Me.lblDataFile.Text = "Source data file:"
        '
        'txtDataFile
        '
        Me.txtDataFile.Location = New System.Drawing.Point(215, 106)
        Me.txtDataFile.Name = "txtDataFile"
        Me.txtDataFile.Size = New System.Drawing.Size(300, 20)
        Me.txtDataFile.TabIndex = 4
        '
        'btnFile
        '
        Me.btnFile.Location = New System.Drawing.Point(521, 105)
        Me.btnFile.Name = "btnFile"
        Me.btnFile.Size = New System.Drawing.Size(75, 23)
        Me.btnFile.TabIndex = 5
        Me.btnFile.Text = "Browse..."
        Me.btnFile.UseVisualStyleBackColor = True
        '
        'gbProvider
        '
        Me.gbProvider.Controls.Add(Me.radTxt)
        Me.gbProvider.Controls.Add(Me.radDb)
        Me.gbProvider.Location = New System.Drawing.Point(620, 6)
        Me.gbProvider.Name = "gbProvider"
        Me.gbProvider.Size = New System.Drawing.Size(240, 80)
        Me.gbProvider.TabIndex = 1
        Me.gbProvider.TabStop = False
        Me.gbProvider.Text = "Source provider"
        '
        'radTxt
        '
        Me.radTxt.Checked = True
        Me.radTxt.Location = New System.Drawing.Point(10, 22)
        Me.radTxt.Name = "radTxt"
        Me.radTxt.Size = New System.Drawing.Size(220, 22)
        Me.radTxt.TabIndex = 0
        Me.radTxt.TabStop = True
        Me.radTxt.Text = "Text files (ODBC text driver)"
        Me.radTxt.UseVisualStyleBackColor = True
        '
        'radDb
        '
        Me.radDb.Location = New System.Drawing.Point(10, 48)
        Me.radDb.Name = "radDb"
        Me.radDb.Size = New System.Drawing.Size(220, 22)
        Me.radDb.TabIndex = 1
        Me.radDb.Text = "SQL database (OLE DB)"
        Me.radDb.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.GroupBox2)
        Me.TabPage2.Controls.Add(Me.linkSaveSettings)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(868, 196)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Destination"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.lblDestSql)
        Me.GroupBox2.Controls.Add(Me.txtDestSql)
        Me.GroupBox2.Controls.Add(Me.lblDestDatabase)
        Me.GroupBox2.Controls.Add(Me.txtDestDatabase)
        Me.GroupBox2.Controls.Add(Me.lblSharedServer)
        Me.GroupBox2.Controls.Add(Me.txtSharedServer)
        Me.GroupBox2.Controls.Add(Me.lblLogFolder)
        Me.GroupBox2.Controls.Add(Me.txtLogFolder)
        Me.GroupBox2.Controls.Add(Me.btnLog)
        Me.GroupBox2.Controls.Add(Me.Label13)
        Me.GroupBox2.Controls.Add(Me.txtProjectCounty)
        Me.GroupBox2.Location = New System.Drawing.Point(6, 6)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(606, 180)
        Me.GroupBox2.TabIndex = 0
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Destination and log"
        '
        'lblDestSql
        '
        Me.lblDestSql.Location = New System.Drawing.Point(10, 25)
        Me.lblDestSql.Name = "lblDestSql"
        Me.lblDestSql.Size = New System.Drawing.Size(200, 20)
        Me.lblDestSql.Text = "Destination SQL server:"
        '
        'txtDestSql
        '
        Me.txtDestSql.Location = New System.Drawing.Point(215, 22)
        Me.txtDestSql.Name = "txtDestSql"
        Me.txtDestSql.Size = New System.Drawing.Size(300, 20)
        Me.txtDestSql.TabIndex = 0
        '
        'lblDestDatabase
        '
        Me.lblDestDatabase.Location = New System.Drawing.Point(10, 53)
        Me.lblDestDatabase.Name = "lblDestDatabase"
        Me.lblDestDatabase.Size = New System.Drawing.Size(200, 20)
        Me.lblDestDatabase.Text = "Destination database:"
        '
        'txtDestDatabase
        '
        Me.txtDestDatabase.Location = New System.Drawing.Point(215, 50)
        Me.txtDestDatabase.Name = "txtDestDatabase"
        Me.txtDestDatabase.Size = New System.Drawing.Size(300, 20)
        Me.txtDestDatabase.TabIndex = 1
        '
        'lblSharedServer
        '
        Me.lblSharedServer.Location = New System.Drawing.Point(10, 81)
        Me.lblSharedServer.Name = "lblSharedServer"
        Me.lblSharedServer.Size = New System.Drawing.Size(200, 20)
        Me.lblSharedServer.Text = "Shared server:"
        '
        'txtSharedServer
        '
        Me.txtSharedServer.Location = New System.Drawing.Point(215, 78)
        Me.txtSharedServer.Name = "txtSharedServer"
        Me.txtSharedServer.Size = New System.Drawing.Size(300, 20)
        Me.txtSharedServer.TabIndex = 2
        '
        'lblLogFolder
        '
        Me.lblLogFolder.Location = New System.Drawing.Point(10, 109)
        Me.lblLogFolder.Name = "lblLogFolder"
        Me.lblLogFolder.Size = New System.Drawing.Size(200, 20)
        Me.lblLogFolder.Text = "Log and report folder:"
        '
        'txtLogFolder
        '
        Me.txtLogFolder.Location = New System.Drawing.Point(215, 106)
        Me.txtLogFolder.Name = "txtLogFolder"
        Me.txtLogFolder.Size = New System.Drawing.Size(300, 20)
        Me.txtLogFolder.TabIndex = 3
        '
        'btnLog
        '
        Me.btnLog.Location = New System.Drawing.Point(521, 105)
        Me.btnLog.Name = "btnLog"
        Me.btnLog.Size = New System.Drawing.Size(75, 23)
        Me.btnLog.TabIndex = 4
        Me.btnLog.Text = "Browse..."
        Me.btnLog.UseVisualStyleBackColor = True
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(10, 137)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(200, 20)
        Me.Label13.Text = "Project county:"
        '
        'txtProjectCounty
        '
        Me.txtProjectCounty.Location = New System.Drawing.Point(215, 134)
        Me.txtProjectCounty.Name = "txtProjectCounty"
        Me.txtProjectCounty.Size = New System.Drawing.Size(300, 20)
        Me.txtProjectCounty.TabIndex = 5
        '
        'linkSaveSettings
        '
        Me.linkSaveSettings.Location = New System.Drawing.Point(626, 16)
        Me.linkSaveSettings.Name = "linkSaveSettings"
        Me.linkSaveSettings.Size = New System.Drawing.Size(220, 20)
        Me.linkSaveSettings.TabIndex = 1
        Me.linkSaveSettings.TabStop = True
        Me.linkSaveSettings.Text = "Save server settings"
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.GroupBox3)
        Me.TabPage3.Controls.Add(Me.gbImageOptions)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(868, 196)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Images"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Label15)
        Me.GroupBox3.Controls.Add(Me.txtSrcImages)
        Me.GroupBox3.Controls.Add(Me.btnImageBrowse)
        Me.GroupBox3.Controls.Add(Me.Label17)
        Me.GroupBox3.Controls.Add(Me.txtDestImages)
        Me.GroupBox3.Controls.Add(Me.btnDestImage)
        Me.GroupBox3.Controls.Add(Me.Label16)
        Me.GroupBox3.Controls.Add(Me.txtSrcImageServer)
        Me.GroupBox3.Controls.Add(Me.lblImageSource)
        Me.GroupBox3.Controls.Add(Me.txtImageSource)
        Me.GroupBox3.Controls.Add(Me.Label18)
        Me.GroupBox3.Controls.Add(Me.cboDeptImageList)
        Me.GroupBox3.Location = New System.Drawing.Point(6, 6)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(606, 180)
        Me.GroupBox3.TabIndex = 0
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Images"
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(10, 25)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(200, 20)
        Me.Label15.Text = "Source images folder:"
        '
        'txtSrcImages
        '
        Me.txtSrcImages.Location = New System.Drawing.Point(215, 22)
        Me.txtSrcImages.Name = "txtSrcImages"
        Me.txtSrcImages.Size = New System.Drawing.Size(300, 20)
        Me.txtSrcImages.TabIndex = 0
        '
        'btnImageBrowse
        '
        Me.btnImageBrowse.Location = New System.Drawing.Point(521, 21)
        Me.btnImageBrowse.Name = "btnImageBrowse"
        Me.btnImageBrowse.Size = New System.Drawing.Size(75, 23)
        Me.btnImageBrowse.TabIndex = 1
        Me.btnImageBrowse.Text = "Browse..."
        Me.btnImageBrowse.UseVisualStyleBackColor = True
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(10, 53)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(200, 20)
        Me.Label17.Text = "Destination images folder:"
        '
        'txtDestImages
        '
        Me.txtDestImages.Location = New System.Drawing.Point(215, 50)
        Me.txtDestImages.Name = "txtDestImages"
        Me.txtDestImages.Size = New System.Drawing.Size(300, 20)
        Me.txtDestImages.TabIndex = 2
        '
        'btnDestImage
        '
        Me.btnDestImage.Location = New System.Drawing.Point(521, 49)
        Me.btnDestImage.Name = "btnDestImage"
        Me.btnDestImage.Size = New System.Drawing.Size(75, 23)
        Me.btnDestImage.TabIndex = 3
        Me.btnDestImage.Text = "Browse..."
        Me.btnDestImage.UseVisualStyleBackColor = True
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(10, 81)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(200, 20)
        Me.Label16.Text = "Source image server:"
        '
        'txtSrcImageServer
        '
        Me.txtSrcImageServer.Location = New System.Drawing.Point(215, 78)
        Me.txtSrcImageServer.Name = "txtSrcImageServer"
        Me.txtSrcImageServer.Size = New System.Drawing.Size(300, 20)
        Me.txtSrcImageServer.TabIndex = 4
        '
        'lblImageSource
        '
        Me.lblImageSource.Location = New System.Drawing.Point(10, 109)
        Me.lblImageSource.Name = "lblImageSource"
        Me.lblImageSource.Size = New System.Drawing.Size(200, 20)
        Me.lblImageSource.Text = "Image source:"
        '
        'txtImageSource
        '
        Me.txtImageSource.Location = New System.Drawing.Point(215, 106)
        Me.txtImageSource.Name = "txtImageSource"
        Me.txtImageSource.Size = New System.Drawing.Size(300, 20)
        Me.txtImageSource.TabIndex = 5
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(10, 137)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(200, 20)
        Me.Label18.Text = "Image department:"
        '
        'cboDeptImageList
        '
        Me.cboDeptImageList.FormattingEnabled = True
        Me.cboDeptImageList.Location = New System.Drawing.Point(215, 134)
        Me.cboDeptImageList.Name = "cboDeptImageList"
        Me.cboDeptImageList.Size = New System.Drawing.Size(300, 21)
        Me.cboDeptImageList.TabIndex = 6
        '
        'gbImageOptions
        '
        Me.gbImageOptions.Controls.Add(Me.radCopyOverwrite)
        Me.gbImageOptions.Controls.Add(Me.radCopySkip)
        Me.gbImageOptions.Controls.Add(Me.radMove)
        Me.gbImageOptions.Location = New System.Drawing.Point(620, 6)
        Me.gbImageOptions.Name = "gbImageOptions"
        Me.gbImageOptions.Size = New System.Drawing.Size(240, 106)
        Me.gbImageOptions.TabIndex = 1
        Me.gbImageOptions.TabStop = False
        Me.gbImageOptions.Text = "Image files"
        '
        'radCopyOverwrite
        '
        Me.radCopyOverwrite.Location = New System.Drawing.Point(10, 22)
        Me.radCopyOverwrite.Name = "radCopyOverwrite"
        Me.radCopyOverwrite.Size = New System.Drawing.Size(220, 22)
        Me.radCopyOverwrite.TabIndex = 0
        Me.radCopyOverwrite.Text = "Copy, overwrite existing files"
        Me.radCopyOverwrite.UseVisualStyleBackColor = True
        '
        'radCopySkip
        '
        Me.radCopySkip.Checked = True
        Me.radCopySkip.Location = New System.Drawing.Point(10, 48)
        Me.radCopySkip.Name = "radCopySkip"
        Me.radCopySkip.Size = New System.Drawing.Size(220, 22)
        Me.radCopySkip.TabIndex = 1
        Me.radCopySkip.TabStop = True
        Me.radCopySkip.Text = "Copy, skip existing files"
        Me.radCopySkip.UseVisualStyleBackColor = True
        '
        'radMove
        '
        Me.radMove.Location = New System.Drawing.Point(10, 74)
        Me.radMove.Name = "radMove"
        Me.radMove.Size = New System.Drawing.Size(220, 22)
        Me.radMove.TabIndex = 2
        Me.radMove.Text = "Move files"
        Me.radMove.UseVisualStyleBackColor = True
        '
        'grpAreas
        '
        Me.grpAreas.Controls.Add(Me.chkInst)
        Me.grpAreas.Controls.Add(Me.chkSubdiv)
        Me.grpAreas.Controls.Add(Me.chkCust)
        Me.grpAreas.Controls.Add(Me.chkDD214Docs)
        Me.grpAreas.Controls.Add(Me.chkRecDocs)
        Me.grpAreas.Controls.Add(Me.chkPlatDocs)
        Me.grpAreas.Controls.Add(Me.chkRecNames)
        Me.grpAreas.Controls.Add(Me.chkRecLegals)
        Me.grpAreas.Controls.Add(Me.chkRecRelated)
        Me.grpAreas.Controls.Add(Me.chkBurialDocs)
        Me.grpAreas.Controls.Add(Me.chkFBNDocs)
        Me.grpAreas.Controls.Add(Me.chkFBNNames)
        Me.grpAreas.Controls.Add(Me.chkLienDocs)
        Me.grpAreas.Controls.Add(Me.chkLienNames)
        Me.grpAreas.Controls.Add(Me.chkConvMemos)
        Me.grpAreas.Controls.Add(Me.chkSplitImages)
        Me.grpAreas.Controls.Add(Me.chkImages)
        Me.grpAreas.Controls.Add(Me.chkBVFile)
        Me.grpAreas.Controls.Add(Me.chkBookVault)
        Me.grpAreas.Controls.Add(Me.chkHistoricalIndex)
        Me.grpAreas.Controls.Add(Me.chkBrandImages)
        Me.grpAreas.Controls.Add(Me.btnCheckAllBoxes)
        Me.grpAreas.Location = New System.Drawing.Point(12, 262)
        Me.grpAreas.Name = "grpAreas"
        Me.grpAreas.Size = New System.Drawing.Size(540, 242)
        Me.grpAreas.TabIndex = 2
        Me.grpAreas.TabStop = False
        Me.grpAreas.Text = "Areas to convert"
        '
        'chkInst
        '
        Me.chkInst.Location = New System.Drawing.Point(10, 20)
        Me.chkInst.Name = "chkInst"
        Me.chkInst.Size = New System.Drawing.Size(170, 22)
        Me.chkInst.TabIndex = 0
        Me.chkInst.Text = "Instruments"
        Me.chkInst.UseVisualStyleBackColor = True
        '
        'chkSubdiv
        '
        Me.chkSubdiv.Location = New System.Drawing.Point(10, 44)
        Me.chkSubdiv.Name = "chkSubdiv"
        Me.chkSubdiv.Size = New System.Drawing.Size(170, 22)
        Me.chkSubdiv.TabIndex = 1
        Me.chkSubdiv.Text = "Subdivisions"
        Me.chkSubdiv.UseVisualStyleBackColor = True
        '
        'chkCust
        '
        Me.chkCust.Location = New System.Drawing.Point(10, 68)
        Me.chkCust.Name = "chkCust"
        Me.chkCust.Size = New System.Drawing.Size(170, 22)
        Me.chkCust.TabIndex = 2
        Me.chkCust.Text = "Customers"
        Me.chkCust.UseVisualStyleBackColor = True
        '
        'chkDD214Docs
        '
        Me.chkDD214Docs.Location = New System.Drawing.Point(10, 92)
        Me.chkDD214Docs.Name = "chkDD214Docs"
        Me.chkDD214Docs.Size = New System.Drawing.Size(170, 22)
        Me.chkDD214Docs.TabIndex = 3
        Me.chkDD214Docs.Text = "DD-214 documents"
        Me.chkDD214Docs.UseVisualStyleBackColor = True
        '
        'chkRecDocs
        '
        Me.chkRecDocs.Location = New System.Drawing.Point(10, 116)
        Me.chkRecDocs.Name = "chkRecDocs"
        Me.chkRecDocs.Size = New System.Drawing.Size(170, 22)
        Me.chkRecDocs.TabIndex = 4
        Me.chkRecDocs.Text = "Recorded documents"
        Me.chkRecDocs.UseVisualStyleBackColor = True
        '
        'chkPlatDocs
        '
        Me.chkPlatDocs.Location = New System.Drawing.Point(10, 140)
        Me.chkPlatDocs.Name = "chkPlatDocs"
        Me.chkPlatDocs.Size = New System.Drawing.Size(170, 22)
        Me.chkPlatDocs.TabIndex = 5
        Me.chkPlatDocs.Text = "Plat documents"
        Me.chkPlatDocs.UseVisualStyleBackColor = True
        '
        'chkRecNames
        '
        Me.chkRecNames.Location = New System.Drawing.Point(10, 164)
        Me.chkRecNames.Name = "chkRecNames"
        Me.chkRecNames.Size = New System.Drawing.Size(170, 22)
        Me.chkRecNames.TabIndex = 6
        Me.chkRecNames.Text = "Recorded parties"
        Me.chkRecNames.UseVisualStyleBackColor = True
        '
        'chkRecLegals
        '
        Me.chkRecLegals.Location = New System.Drawing.Point(185, 20)
        Me.chkRecLegals.Name = "chkRecLegals"
        Me.chkRecLegals.Size = New System.Drawing.Size(170, 22)
        Me.chkRecLegals.TabIndex = 7
        Me.chkRecLegals.Text = "Recorded legals"
        Me.chkRecLegals.UseVisualStyleBackColor = True
        '
        'chkRecRelated
        '
        Me.chkRecRelated.Location = New System.Drawing.Point(185, 44)
        Me.chkRecRelated.Name = "chkRecRelated"
        Me.chkRecRelated.Size = New System.Drawing.Size(170, 22)
        Me.chkRecRelated.TabIndex = 8
        Me.chkRecRelated.Text = "Recorded related docs"
        Me.chkRecRelated.UseVisualStyleBackColor = True
        '
        'chkBurialDocs
        '
        Me.chkBurialDocs.Location = New System.Drawing.Point(185, 68)
        Me.chkBurialDocs.Name = "chkBurialDocs"
        Me.chkBurialDocs.Size = New System.Drawing.Size(170, 22)
        Me.chkBurialDocs.TabIndex = 9
        Me.chkBurialDocs.Text = "Burial documents"
        Me.chkBurialDocs.UseVisualStyleBackColor = True
        '
        'chkFBNDocs
        '
        Me.chkFBNDocs.Location = New System.Drawing.Point(185, 92)
        Me.chkFBNDocs.Name = "chkFBNDocs"
        Me.chkFBNDocs.Size = New System.Drawing.Size(170, 22)
        Me.chkFBNDocs.TabIndex = 10
        Me.chkFBNDocs.Text = "FBN documents"
        Me.chkFBNDocs.UseVisualStyleBackColor = True
        '
        'chkFBNNames
        '
        Me.chkFBNNames.Location = New System.Drawing.Point(185, 116)
        Me.chkFBNNames.Name = "chkFBNNames"
        Me.chkFBNNames.Size = New System.Drawing.Size(170, 22)
        Me.chkFBNNames.TabIndex = 11
        Me.chkFBNNames.Text = "FBN names"
        Me.chkFBNNames.UseVisualStyleBackColor = True
        '
        'chkLienDocs
        '
        Me.chkLienDocs.Location = New System.Drawing.Point(185, 140)
        Me.chkLienDocs.Name = "chkLienDocs"
        Me.chkLienDocs.Size = New System.Drawing.Size(170, 22)
        Me.chkLienDocs.TabIndex = 12
        Me.chkLienDocs.Text = "Lien documents"
        Me.chkLienDocs.UseVisualStyleBackColor = True
        '
        'chkLienNames
        '
        Me.chkLienNames.Location = New System.Drawing.Point(185, 164)
        Me.chkLienNames.Name = "chkLienNames"
        Me.chkLienNames.Size = New System.Drawing.Size(170, 22)
        Me.chkLienNames.TabIndex = 13
        Me.chkLienNames.Text = "Lien parties"
        Me.chkLienNames.UseVisualStyleBackColor = True
        '
        'chkConvMemos
        '
        Me.chkConvMemos.Location = New System.Drawing.Point(360, 20)
        Me.chkConvMemos.Name = "chkConvMemos"
        Me.chkConvMemos.Size = New System.Drawing.Size(170, 22)
        Me.chkConvMemos.TabIndex = 14
        Me.chkConvMemos.Text = "Memo data"
        Me.chkConvMemos.UseVisualStyleBackColor = True
        '
        'chkSplitImages
        '
        Me.chkSplitImages.Location = New System.Drawing.Point(360, 44)
        Me.chkSplitImages.Name = "chkSplitImages"
        Me.chkSplitImages.Size = New System.Drawing.Size(170, 22)
        Me.chkSplitImages.TabIndex = 15
        Me.chkSplitImages.Text = "Split multi-page images"
        Me.chkSplitImages.UseVisualStyleBackColor = True
        '
        'chkImages
        '
        Me.chkImages.Location = New System.Drawing.Point(360, 68)
        Me.chkImages.Name = "chkImages"
        Me.chkImages.Size = New System.Drawing.Size(170, 22)
        Me.chkImages.TabIndex = 16
        Me.chkImages.Text = "Images"
        Me.chkImages.UseVisualStyleBackColor = True
        '
        'chkBVFile
        '
        Me.chkBVFile.Location = New System.Drawing.Point(360, 92)
        Me.chkBVFile.Name = "chkBVFile"
        Me.chkBVFile.Size = New System.Drawing.Size(170, 22)
        Me.chkBVFile.TabIndex = 17
        Me.chkBVFile.Text = "Book Vault file"
        Me.chkBVFile.UseVisualStyleBackColor = True
        '
        'chkBookVault
        '
        Me.chkBookVault.Location = New System.Drawing.Point(360, 116)
        Me.chkBookVault.Name = "chkBookVault"
        Me.chkBookVault.Size = New System.Drawing.Size(170, 22)
        Me.chkBookVault.TabIndex = 18
        Me.chkBookVault.Text = "Book Vault"
        Me.chkBookVault.UseVisualStyleBackColor = True
        '
        'chkHistoricalIndex
        '
        Me.chkHistoricalIndex.Location = New System.Drawing.Point(360, 140)
        Me.chkHistoricalIndex.Name = "chkHistoricalIndex"
        Me.chkHistoricalIndex.Size = New System.Drawing.Size(170, 22)
        Me.chkHistoricalIndex.TabIndex = 19
        Me.chkHistoricalIndex.Text = "Historical index"
        Me.chkHistoricalIndex.UseVisualStyleBackColor = True
        '
        'chkBrandImages
        '
        Me.chkBrandImages.Location = New System.Drawing.Point(360, 164)
        Me.chkBrandImages.Name = "chkBrandImages"
        Me.chkBrandImages.Size = New System.Drawing.Size(170, 22)
        Me.chkBrandImages.TabIndex = 20
        Me.chkBrandImages.Text = "Brand images"
        Me.chkBrandImages.UseVisualStyleBackColor = True
        '
        'btnCheckAllBoxes
        '
        Me.btnCheckAllBoxes.Location = New System.Drawing.Point(10, 200)
        Me.btnCheckAllBoxes.Name = "btnCheckAllBoxes"
        Me.btnCheckAllBoxes.Size = New System.Drawing.Size(170, 28)
        Me.btnCheckAllBoxes.TabIndex = 21
        Me.btnCheckAllBoxes.Text = "Check all document areas"
        Me.btnCheckAllBoxes.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.lblDepartments)
        Me.GroupBox4.Controls.Add(Me.cboDepartments)
        Me.GroupBox4.Controls.Add(Me.Label14)
        Me.GroupBox4.Controls.Add(Me.cboInstruments)
        Me.GroupBox4.Controls.Add(Me.lblDate)
        Me.GroupBox4.Controls.Add(Me.txtDate)
        Me.GroupBox4.Location = New System.Drawing.Point(562, 262)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(326, 110)
        Me.GroupBox4.TabIndex = 3
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Lists"
        '
        'lblDepartments
        '
        Me.lblDepartments.Location = New System.Drawing.Point(10, 25)
        Me.lblDepartments.Name = "lblDepartments"
        Me.lblDepartments.Size = New System.Drawing.Size(90, 20)
        Me.lblDepartments.Text = "Department:"
        '
        'cboDepartments
        '
        Me.cboDepartments.FormattingEnabled = True
        Me.cboDepartments.Location = New System.Drawing.Point(105, 22)
        Me.cboDepartments.Name = "cboDepartments"
        Me.cboDepartments.Size = New System.Drawing.Size(210, 21)
        Me.cboDepartments.TabIndex = 0
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(10, 53)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(90, 20)
        Me.Label14.Text = "Instrument:"
        '
        'cboInstruments
        '
        Me.cboInstruments.FormattingEnabled = True
        Me.cboInstruments.Location = New System.Drawing.Point(105, 50)
        Me.cboInstruments.Name = "cboInstruments"
        Me.cboInstruments.Size = New System.Drawing.Size(210, 21)
        Me.cboInstruments.TabIndex = 1
        '
        'lblDate
        '
        Me.lblDate.Location = New System.Drawing.Point(10, 81)
        Me.lblDate.Name = "lblDate"
        Me.lblDate.Size = New System.Drawing.Size(90, 20)
        Me.lblDate.Text = "Date:"
        '
        'txtDate
        '
        Me.txtDate.Location = New System.Drawing.Point(105, 78)
        Me.txtDate.Name = "txtDate"
        Me.txtDate.Size = New System.Drawing.Size(210, 20)
        Me.txtDate.TabIndex = 2
        '
        'gbDataMode
        '
        Me.gbDataMode.Controls.Add(Me.radAddDocs)
        Me.gbDataMode.Controls.Add(Me.radUpdateDocs)
        Me.gbDataMode.Location = New System.Drawing.Point(562, 378)
        Me.gbDataMode.Name = "gbDataMode"
        Me.gbDataMode.Size = New System.Drawing.Size(160, 74)
        Me.gbDataMode.TabIndex = 4
        Me.gbDataMode.TabStop = False
        Me.gbDataMode.Text = "Data mode"
        '
        'radAddDocs
        '
        Me.radAddDocs.Checked = True
        Me.radAddDocs.Location = New System.Drawing.Point(10, 20)
        Me.radAddDocs.Name = "radAddDocs"
        Me.radAddDocs.Size = New System.Drawing.Size(145, 22)
        Me.radAddDocs.TabIndex = 0
        Me.radAddDocs.TabStop = True
        Me.radAddDocs.Text = "Add documents"
        Me.radAddDocs.UseVisualStyleBackColor = True
        '
        'radUpdateDocs
        '
        Me.radUpdateDocs.Location = New System.Drawing.Point(10, 44)
        Me.radUpdateDocs.Name = "radUpdateDocs"
        Me.radUpdateDocs.Size = New System.Drawing.Size(145, 22)
        Me.radUpdateDocs.TabIndex = 1
        Me.radUpdateDocs.Text = "Update documents"
        Me.radUpdateDocs.UseVisualStyleBackColor = True
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.chkDataTable)
        Me.GroupBox5.Location = New System.Drawing.Point(728, 378)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(160, 74)
        Me.GroupBox5.TabIndex = 5
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Row count"
        '
        'chkDataTable
        '
        Me.chkDataTable.Location = New System.Drawing.Point(10, 20)
        Me.chkDataTable.Name = "chkDataTable"
        Me.chkDataTable.Size = New System.Drawing.Size(145, 46)
        Me.chkDataTable.TabIndex = 0
        Me.chkDataTable.Text = "Count rows by loading the whole table"
        Me.chkDataTable.UseVisualStyleBackColor = True
        '
        'btnConvert
        '
        Me.btnConvert.Location = New System.Drawing.Point(562, 462)
        Me.btnConvert.Name = "btnConvert"
        Me.btnConvert.Size = New System.Drawing.Size(150, 32)
        Me.btnConvert.TabIndex = 6
        Me.btnConvert.Text = "Convert"
        Me.btnConvert.UseVisualStyleBackColor = True
        '
        'CheckBoxCancel
        '
        Me.CheckBoxCancel.Enabled = False
        Me.CheckBoxCancel.Location = New System.Drawing.Point(728, 466)
        Me.CheckBoxCancel.Name = "CheckBoxCancel"
        Me.CheckBoxCancel.Size = New System.Drawing.Size(160, 24)
        Me.CheckBoxCancel.TabIndex = 7
        Me.CheckBoxCancel.Text = "Cancel the run"
        Me.CheckBoxCancel.UseVisualStyleBackColor = True
        '
        'lblVersion
        '
        Me.lblVersion.Location = New System.Drawing.Point(562, 500)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(326, 20)
        Me.lblVersion.Text = "Version"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblStatus})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 528)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(900, 22)
        Me.StatusStrip1.TabIndex = 8
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'lblStatus
        '
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Spring = True
        Me.lblStatus.Text = "Ready"
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'dlgFile
        '
        Me.dlgFile.Filter = "Data files (*.csv;*.txt)|*.csv;*.txt|All files (*.*)|*.*"
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(900, 550)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.grpAreas)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.gbDataMode)
        Me.Controls.Add(Me.GroupBox5)
        Me.Controls.Add(Me.btnConvert)
        Me.Controls.Add(Me.CheckBoxCancel)
        Me.Controls.Add(Me.lblVersion)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "frmMain"
        Me.Text = "Data and Image Conversion"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.gbProvider.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.gbImageOptions.ResumeLayout(False)
        Me.grpAreas.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.gbDataMode.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        '
        'Handlers in the other parts of frmMain that have no Handles clause
        '
        AddHandler Me.Load, AddressOf Me.frmMain_Load
        AddHandler Me.btnConvert.Click, AddressOf Me.btnConvert_Click
        AddHandler Me.linkSaveSettings.LinkClicked, AddressOf Me.linkSaveSettings_LinkClicked
        AddHandler Me.btnSrcBrowse.Click, AddressOf Me.btnSrcBrowse_Click
        AddHandler Me.btnImageBrowse.Click, AddressOf Me.btnImageBrowse_Click
        AddHandler Me.btnFile.Click, AddressOf Me.btnFile_Click
        AddHandler Me.txtDate.Leave, AddressOf Me.txtDate_Leave
        AddHandler Me.SaveServerSettingsToolStripMenuItem.Click, AddressOf Me.SaveServerSettingsToolStripMenuItem_Click
        AddHandler Me.CheckSourceToolStripMenuItem.Click, AddressOf Me.CheckSourceToolStripMenuItem_Click
        AddHandler Me.CheckDestinationToolStripMenuItem.Click, AddressOf Me.CheckDestinationToolStripMenuItem_Click
        AddHandler Me.ViewConversionLogToolStripMenuItem.Click, AddressOf Me.ViewConversionLogToolStripMenuItem_Click
        AddHandler Me.ExitToolStripMenuItem.Click, AddressOf Me.ExitToolStripMenuItem_Click
        AddHandler Me.ReportsToolStripMenuItem.Click, AddressOf Me.ReportsToolStripMenuItem_Click
        AddHandler Me.BalancingReportToolStripMenuItem.Click, AddressOf Me.BalancingReportToolStripMenuItem_Click
        AddHandler Me.DocCountReportToolStripMenuItem.Click, AddressOf Me.DocCountReportToolStripMenuItem_Click
        AddHandler Me.MarriageLicenseReportToolStripMenuItem.Click, AddressOf Me.MarriageLicenseReportToolStripMenuItem_Click
        AddHandler Me.TitlesReportToolStripMenuItem.Click, AddressOf Me.TitlesReportToolStripMenuItem_Click
        AddHandler Me.SaveServerSettingsToolStripMenuItem1.Click, AddressOf Me.SaveServerSettingsToolStripMenuItem1_Click
        AddHandler Me.CheckSourceToolStripMenuItem1.Click, AddressOf Me.CheckSourceToolStripMenuItem1_Click
        AddHandler Me.CheckDestinationToolStripMenuItem1.Click, AddressOf Me.CheckDestinationToolStripMenuItem1_Click
        AddHandler Me.ViewConversionLogToolStripMenuItem1.Click, AddressOf Me.ViewConversionLogToolStripMenuItem1_Click
        AddHandler Me.ExitToolStripMenuItem1.Click, AddressOf Me.ExitToolStripMenuItem1_Click
        ' The unit test item loads the test field names for the provider radDb/radTxt selects.
        AddHandler Me.UnitTestToolStripMenuItem.Click, Sub(sender As Object, e As EventArgs) SetTestVaribleValues()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
