' Holds the main form's control fields together with helpers that write to the log file, enable or
' disable the main inputs, and save and load connection and folder settings. The text boxes are
' the single source for both the settings round trip and the instrument lookup. LoadInstruments
' builds a Windows-authenticated SQL Server connection from the destination server and database
' boxes, so those boxes must be filled first. Settings are loaded into the same boxes, so calling
' LoadSettings before LoadInstruments lets the lookup use the stored destination.
Imports ConversionReview
Imports System.IO
Imports System.Data.SqlClient
Imports ConversionStorage

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' WithEvents lets handler methods attach to these controls' events through Handles clauses,
    ''' and Friend keeps them reachable from elsewhere in the assembly.
    ''' </summary>
    Friend WithEvents CheckSharedConnectionToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents TabPage2 As TabPage
    Friend WithEvents Label2 As Label
    Friend WithEvents btnLog As Button
    Friend WithEvents txtLogFolder As TextBox
    Friend WithEvents txtProjectCounty As TextBox
    Friend WithEvents Label13 As Label
    Friend WithEvents ToolStripSeparator2 As ToolStripSeparator
    Friend WithEvents miDocsWithoutImages As ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Friend WithEvents UnitTestToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents ParseAddressToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents CheckBoxCancel As CheckBox
    Friend WithEvents gbDataMode As GroupBox
    Friend WithEvents radUpdateDocs As RadioButton
    Friend WithEvents radAddDocs As RadioButton
    Friend WithEvents gbProvider As GroupBox
    Friend WithEvents radTxt As RadioButton
    Friend WithEvents radDb As RadioButton
    Friend WithEvents cboInstruments As ComboBox
    Friend WithEvents Label14 As Label
    Friend WithEvents btnCheckAllBoxes As Button
    Friend WithEvents TabPage3 As TabPage
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents chkRecDocs As CheckBox
    Friend WithEvents chkLienNames As CheckBox
    Friend WithEvents chkRecNames As CheckBox
    Friend WithEvents chkLienDocs As CheckBox
    Friend WithEvents chkFBNDocs As CheckBox
    Friend WithEvents chkBVFile As CheckBox
    Friend WithEvents chkBurialDocs As CheckBox
    Friend WithEvents grpAreas As GroupBox
    Friend WithEvents chkCust As CheckBox
    Friend WithEvents chkSubdiv As CheckBox
    Friend WithEvents chkInst As CheckBox
    Friend WithEvents chkBookVault As CheckBox
    Friend WithEvents chkImages As CheckBox
    Friend WithEvents chkHistoricalIndex As CheckBox
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents GroupBox4 As GroupBox
    Friend WithEvents txtImageSource As TextBox
    Friend WithEvents txtSrcImageServer As TextBox
    Friend WithEvents Label16 As Label
    Friend WithEvents Label15 As Label
    Friend WithEvents chkFBNNames As CheckBox
    Friend WithEvents cboDeptImageList As ComboBox
    Friend WithEvents chkRecLegals As CheckBox
    Friend WithEvents chkDataTable As CheckBox
    Friend WithEvents btnDestImage As Button
    Friend WithEvents txtDestImages As TextBox
    Friend WithEvents Label17 As Label
    Friend WithEvents chkSplitImages As CheckBox
    Friend WithEvents Label18 As Label
    Friend WithEvents GroupBox5 As GroupBox
    Friend WithEvents chkBrandImages As CheckBox
    Friend WithEvents chkRecRelated As CheckBox
    Friend WithEvents chkConvMemos As CheckBox
    Friend WithEvents chkDD214Docs As CheckBox
    Friend WithEvents chkPlatDocs As CheckBox

    ''' <summary>
    ''' Writes one line only when the log file stream reports it can write; otherwise the message
    ''' goes to debug output and is not kept in the log. The stream and writer must already be
    ''' assigned, or the member access raises a NullReferenceException.
    ''' </summary>
    Public Sub WriteLogEntry(msg As String)
        If mLogFileFileStream.CanWrite Then
            'Write text to log file
            mLogFileStreamWriter.WriteLine(msg)
            ' Flushing after every line pushes each entry to the file right away instead of
            ' leaving it in the writer's buffer.
            mLogFileStreamWriter.Flush()
        Else
            Debug.WriteLine("Can't write to log")
        End If

    End Sub

    ''' <summary>
    ''' One switch for the areas group, image options, convert button and menu: False blocks input
    ''' to all four and True restores them, while other controls keep their state.
    ''' </summary>
    Public Sub SetFormState(Enabled As Boolean)
        grpAreas.Enabled = Enabled
        gbImageOptions.Enabled = Enabled
        btnConvert.Enabled = Enabled
        MenuStrip1.Enabled = Enabled
    End Sub


    ''' <summary>
    ''' Copies eleven text boxes into My.Settings exactly as typed, empty strings included, with no
    ''' checking.
    ''' </summary>
    Public Sub SaveSettings()
        '_______________________________
        'Save setting properties
        My.Settings.SourceServer = txtSrcServer.Text
        My.Settings.SourceData = txtSrcData.Text
        My.Settings.DestServer = txtDestSql.Text
        My.Settings.DestDatabase = txtDestDatabase.Text
        My.Settings.LogFolder = txtLogFolder.Text
        My.Settings.ImageLocation = txtSrcImages.Text
        My.Settings.ImageDestLocation = txtDestImages.Text
        My.Settings.SourceText = txtSrcFiles.Text
        My.Settings.SharedServer = txtSharedServer.Text
        My.Settings.SourceDataFile = txtDataFile.Text
        My.Settings.ProjectCounty = txtProjectCounty.Text

        ' Writes the changed values to the user settings store now; the confirmation below is
        ' shown only if this call returns without an exception.
        My.Settings.Save()

        MessageBox.Show("Server settings were successfully saved", "Settings Saved",
            MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' Mirrors SaveSettings key for key, so a setting added to one must be added to the other to
    ''' round-trip.
    ''' </summary>
    Public Sub LoadSettings()
        txtSrcServer.Text = My.Settings.SourceServer
        txtSrcData.Text = My.Settings.SourceData
        txtDestSql.Text = My.Settings.DestServer
        txtDestDatabase.Text = My.Settings.DestDatabase
        txtLogFolder.Text = My.Settings.LogFolder
        txtSrcImages.Text = My.Settings.ImageLocation
        txtDestImages.Text = My.Settings.ImageDestLocation
        txtSrcFiles.Text = My.Settings.SourceText
        txtSharedServer.Text = My.Settings.SharedServer
        txtDataFile.Text = My.Settings.SourceDataFile
        txtProjectCounty.Text = My.Settings.ProjectCounty
    End Sub


    Public Sub LoadInstruments()
        'PURPOSE: Populate Instruments Combobox
        'ASSUMES: destination database is open

        'define the connection and the commnad
        Dim cn As New System.Data.SqlClient.SqlConnection
        Dim serverName, databaseName As String
        Dim dr As SqlClient.SqlDataReader
        Dim cm As New SqlClient.SqlCommand

        '__________________________________
        'define the connection string
        serverName = txtDestSql.Text
        databaseName = txtDestDatabase.Text

        ' Placeholders are swapped for the box values. For example, server "SQL01" and database
        ' "Deeds" give "Data Source=SQL01;Initial Catalog=Deeds;Integrated Security=SSPI;", which
        ' signs in with the current Windows account.
        cn.ConnectionString =
            Replace(Replace("Data Source=[server];Initial Catalog=[database];" _
                            & "Integrated Security=SSPI;", "[database]", databaseName), "[server]", serverName)

        ' There is no Catch, so open or query failures reach the caller, while Finally still
        ' closes the connection.
        Try
            cn.Open()
            cm.Connection = cn

            cm.CommandText = "SELECT Name FROM Instruments ORDER BY Name"

            'Populate grid with data
            dr = cm.ExecuteReader

            ' Clearing first stops repeated calls from piling up duplicates. The blank item sits
            ' at index 0, so the names from the ORDER BY start at index 1.
            cboInstruments.Items.Clear()
            cboInstruments.Items.Add("") 'Store blank first

            While dr.Read
                ' Concatenating with "" turns a DBNull Name into an empty string instead of an
                ' error, so null names show as blank items.
                cboInstruments.Items.Add(dr.Item("Name") & "")
            End While
            dr.Close()
        Finally
            cn.Close()
        End Try

    End Sub

End Class
