' Drives a data and image conversion from a Windows form. On load it restores settings, fills the
' department lists, and shows the title and version. The Convert button runs Convert, which opens
' a Windows-authenticated SQL Server connection and an ODBC text-file connection over the source
' folder, creates the ConversionKey, ConversionLog and ConvReviewMissingDocsDB tables when they
' are absent, and opens a text log file. It then calls each ticked section routine in a fixed
' order, passing both connections. The button handler reads mWarning after Convert returns to pick
' its closing message, and the SetOLE methods assign fixed source table and column names to the
' conversion variables for testing.
Imports ConversionStorage
Imports System.IO
Imports System.Data.SqlClient
Imports System.Data.Odbc
Imports System.Data.OleDb

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Designer controls declared WithEvents so handlers can bind to their events; txtDestSql and
    ''' txtDestDatabase supply the server and database used in the SQL Server connection strings
    ''' below.
    ''' </summary>
    Friend WithEvents txtSrcData As System.Windows.Forms.TextBox
    Friend WithEvents txtDestDatabase As System.Windows.Forms.TextBox
    Friend WithEvents cboDepartments As System.Windows.Forms.ComboBox
    Friend WithEvents txtDestSql As System.Windows.Forms.TextBox
    Friend WithEvents dlgFolder As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents txtSrcServer As System.Windows.Forms.TextBox
    Friend WithEvents txtSrcFiles As System.Windows.Forms.TextBox

    ''' <summary>
    ''' Fills cboDepartments from the destination database's Departments table, sorted by name, with
    ''' a blank first entry so no department need be chosen. There is no Catch: a failed open or
    ''' query propagates to the caller, and the Finally still closes the connection.
    ''' </summary>
    Public Sub LoadDepartments()
        'load the departments combo box for needed reports
        Dim deptConn As New SqlConnection
        Dim server As String
        Dim database As String
        Dim dr As SqlDataReader
        Dim cmd As New SqlCommand

        server = txtDestSql.Text
        database = txtDestDatabase.Text


        ' The database placeholder is replaced first, then the server; with server SQL1 and
        ' database Land the result is Data Source=SQL1;Initial Catalog=Land;Integrated
        ' Security=SSPI;, which signs in with the current Windows account.
        deptConn.ConnectionString = Replace(Replace("Data Source=[server];Initial Catalog=[database];Integrated Security=SSPI;", "[database]", database), "[server]", server)
        Try
            deptConn.Open()
            cmd.Connection = deptConn
            ' The query text is fixed and takes no parameters, so only the server and database
            ' names vary between calls.
            cmd.CommandText = "SELECT DeptName FROM Departments ORDER BY DeptName"

            dr = cmd.ExecuteReader()

            ' Clearing before adding lets the method run again without duplicating entries; the
            ' blank item always sits at index 0.
            Me.cboDepartments.Items.Clear()
            Me.cboDepartments.Items.Add("")

            Do While dr.Read()
                ' Appending an empty string turns the column value into text before it goes into
                ' the list.
                Me.cboDepartments.Items.Add(dr.Item("DeptName" & "") & "")

            Loop

            ' The reader is closed before the connection in the Finally; if Read throws, only the
            ' connection close runs.
            dr.Close()
        Finally
            deptConn.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Appends a blank entry and five fixed department names to cboDeptImageList; each literal is
    ''' non-empty, so every name is added. Nothing is cleared first, so each call appends the six
    ''' entries again.
    ''' </summary>
    Public Sub LoadImageDepartmentList()
        Me.cboDeptImageList.Items.Add("")
        If Not String.IsNullOrEmpty("RECORDER") Then
            Me.cboDeptImageList.Items.Add("RECORDER")
        End If
        If Not String.IsNullOrEmpty("MARRIAGE") Then
            Me.cboDeptImageList.Items.Add("MARRIAGE")
        End If
        If Not String.IsNullOrEmpty("MARRIAGE APPLICATIONS") Then
            Me.cboDeptImageList.Items.Add("MARRIAGE APPLICATIONS")
        End If
        If Not String.IsNullOrEmpty("BIRTH") Then
            Me.cboDeptImageList.Items.Add("BIRTH")
        End If
        If Not String.IsNullOrEmpty("DEATH") Then
            Me.cboDeptImageList.Items.Add("DEATH")
        End If
    End Sub

    Private Sub linkSaveSettings_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)

        ' All saving is done by SaveSettings; the link only triggers it.
        SaveSettings()

    End Sub

    Private Sub btnSrcBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' Only an OK result updates the path; cancelling leaves txtSrcFiles unchanged. The same
        ' dlgFolder serves the log folder button, so the last selected path carries over between
        ' the two.
        If dlgFolder.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtSrcFiles.Text = dlgFolder.SelectedPath
        End If

    End Sub

    Private Sub btnLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If dlgFolder.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtLogFolder.Text = dlgFolder.SelectedPath
        End If
    End Sub

    ''' <summary>
    ''' LoadSettings runs first so the destination database box holds its restored value before the
    ''' three loaders test it; each loader runs only when that box is not empty.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
        LoadSettings()
        If txtDestDatabase.Text <> "" Then
            ' An exception from the department query propagates out of this handler, skipping the
            ' remaining loaders and the title and version text.
            LoadDepartments()
        End If
        If txtDestDatabase.Text <> "" Then
            LoadInstruments()
        End If
        If txtDestDatabase.Text <> "" Then
            LoadImageDepartmentList()
        End If
        ' The title is the ProjectCounty setting followed by the fixed caption.
        Me.Text = My.Settings.ProjectCounty & " Data and Image Conversion"
        ' A network-deployed ClickOnce install reports its deployment version; otherwise the
        ' assembly's product version is shown.
        If System.Deployment.Application.ApplicationDeployment.IsNetworkDeployed Then
            Me.lblVersion.Text = "Version " & System.Deployment.Application.ApplicationDeployment.CurrentDeployment.CurrentVersion.ToString
        Else
            Me.lblVersion.Text = "Version " & Application.ProductVersion
        End If
    End Sub

    ''' <summary>
    ''' Resets the cancel box, runs the whole conversion synchronously, then picks a message: no
    ''' warnings gives Done!, warnings with the cancel box ticked give Process Canceled, and other
    ''' warnings give the warnings message. A cancel that raised no warning still reports Done!. If
    ''' Convert throws, both the message and the final reset of the cancel box are skipped.
    ''' </summary>
    Private Sub btnConvert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CheckBoxCancel.Enabled = True
        CheckBoxCancel.Checked = False
        Convert()
        If mWarning = False Then
            MessageBox.Show("Done!")
        Else
            If CheckBoxCancel.Checked = True Then
                MessageBox.Show("Process Canceled")
            Else
                MessageBox.Show("Done, but there were warnings")
            End If
        End If

        ' The cancel box is enabled only for the span of a run and is left unticked afterwards.
        CheckBoxCancel.Enabled = False
        CheckBoxCancel.Checked = False

    End Sub

    ''' <summary>
    ''' Ticks thirteen section boxes; chkInst, chkSubdiv, chkCust and chkSplitImages are left as
    ''' they were.
    ''' </summary>
    Private Sub btnCheckAllBoxes_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCheckAllBoxes.Click
        chkDD214Docs.Checked = True
        chkRecDocs.Checked = True
        chkRecNames.Checked = True
        chkPlatDocs.Checked = True
        chkRecRelated.Checked = True
        chkLienDocs.Checked = True
        chkLienNames.Checked = True
        chkConvMemos.Checked = True
        chkBurialDocs.Checked = True
        chkRecLegals.Checked = True
        chkFBNDocs.Checked = True
        chkFBNNames.Checked = True
        chkImages.Checked = True
    End Sub

    ''' <summary>
    ''' Runs every ticked section on the calling thread, in the fixed order below, against one
    ''' destination SQL connection and one ODBC text-file connection. Nothing here catches an
    ''' exception: a failing step ends the run, and the Finally still closes the log file and the
    ''' connections and restores the cursor and form.
    ''' </summary>
    Public Sub Convert()

        ' The form's text boxes are read once here, so the run uses the values present when it
        ' started.
        Dim destSrvrName As String
        Dim srcSrvrName As String
        Dim destDBName As String
        Dim sourceDataPath As String
        Dim sourceFilesPath As String
        Dim sLogFolder As String

        srcSrvrName = txtSrcServer.Text
        sourceDataPath = txtSrcData.Text
        destSrvrName = txtDestSql.Text
        destDBName = txtDestDatabase.Text
        sLogFolder = txtLogFolder.Text
        sourceFilesPath = txtSrcFiles.Text

        ' Opened before the Try, so a failed open throws without reaching the Finally and before
        ' this run's log file or ODBC connection is opened.
        Dim destConn As New SqlConnection(Replace(Replace("Data Source=[server];Initial Catalog=[database];Integrated Security=SSPI;", "[database]", destDBName), "[server]", destSrvrName))
        destConn.Open()

        ' Passes the same server and database names to DataController in the ConversionStorage
        ' library.
        ConversionStorage.DataController.CreateConnectionString(destSrvrName, destDBName)

        'need a new src connection
        Dim odbcConn As New Odbc.OdbcConnection
        ' A trailing backslash is added so dbq names a folder whose files the text driver reads as
        ' tables; C:\Src becomes C:\Src\.
        sourceFilesPath = txtSrcFiles.Text
        If sourceFilesPath.EndsWith("\") = False Then
            sourceFilesPath = sourceFilesPath & "\"
        End If
        ' The Driver name must match the name of an installed ODBC text driver exactly, or the
        ' open below fails.
        odbcConn.ConnectionString = "Driver={Microsoft Text-Treiber (*.txt; *.csv)};dbq=" & sourceFilesPath
        Dim srcOLEConn As OleDbConnection = Nothing ' never opened; Mono cannot create an OleDbConnection (its constructor throws)
        Dim srcOLEConnString As String = "Provider=SQLOLEDB.1;Persist Security Info=False;Integrated Security=SSPI;Initial Catalog=[database];Data Source=[server];"
        Dim srcConn As Object
        Dim stat As Status
        ' Everything from table creation on is inside the Try, so the Finally closes both
        ' connections after any failure from here.
        Try

            'Destination Database setup
            '-----------------Key Code- Lookup table added to the key table
            If Not HasConversionTable(destConn, "ConversionKey") Then
                Dim sSql As String = String.Empty

                Dim kCmd As New SqlCommand
                kCmd.Connection = destConn
                sSql = "CREATE TABLE ConversionKey ([DocID] int, [DocumentID] varchar(50), [Department] varchar(50), [AttachmentID] varchar(50))"

                kCmd.CommandText = sSql
                kCmd.ExecuteNonQuery()

                'index on doc id cause it needs to go fast!!
                sSql = "CREATE INDEX idxID ON ConversionKey (DocumentID, DocID)"
                ' DocumentID leads the index, so lookups by DocumentID alone can use it.
                kCmd.CommandText = sSql
                kCmd.ExecuteNonQuery()
            End If
            '-----------------End Key Code

            If Not HasConversionTable(destConn, "ConversionLog") Then
                Dim sSql As String = String.Empty

                Dim cCmd As New SqlCommand()
                cCmd.Connection = destConn
                'CREATE THE LOG TABLE
                sSql = "CREATE TABLE ConversionLog ([DocNumber] varchar(50), [ConversionSection] varchar(50), [Type] varchar(50), [EventTime] DateTime, [ActionTaken] varchar(50), [Corrected] bit, [Comment] varchar(255), [OriginalValue] varchar(MAX), [NewValue] varchar(MAX), [Exception] varchar(MAX), [InnerException] varchar(MAX), [DocID] int,[LogId] int IDENTITY(1,1) NOT NULL,  CONSTRAINT [PK_ConversionLog] PRIMARY KEY CLUSTERED ([LogId] ASC))"
                ' LogId is an IDENTITY primary key, so rows get increasing ids in insert order;
                ' the value and exception columns are varchar(MAX) to hold long text.
                cCmd.CommandText = sSql
                cCmd.ExecuteNonQuery()

                'index on doc id cause it needs to go fast!!
                sSql = "CREATE INDEX idxID ON ConversionLog (DocID, DocNumber)"
                ' Index names need only be unique per table, so idxID is reused on all three
                ' tracking tables.
                cCmd.CommandText = sSql
                cCmd.ExecuteNonQuery()
                ' The option is set only when this run created ConversionLog; a rerun against an
                ' existing log table leaves it as it was.
                SetOption("conversion_data_enabled", "yes", destConn, Nothing)
                cCmd.Dispose()
            End If

            If Not HasConversionTable(destConn, "ConvReviewMissingDocsDB") Then
                Dim cmdString As String = String.Empty

                Dim createCmd As New SqlCommand
                createCmd.Connection = destConn
                ' ID is an identity primary key, and the index created next leads with DocID, then
                ' DocNumber and RecordingDate.
                cmdString = "CREATE TABLE ConvReviewMissingDocsDB ([ID] int IDENTITY(1,1) NOT NULL, [DocNumber] varchar(20), [ExpectedNextDocNumber] varchar(20), [NextDocNumber] varchar(20), [Book] varchar(30), [Page] varchar(10), [VolCert] varchar(10), [DocID] int, [DepartmentID] int, [RecordingDate] datetime CONSTRAINT [PK_ConvReviewMissingDocsDB] PRIMARY KEY CLUSTERED([ID] ASC))"
                createCmd.CommandText = cmdString
                createCmd.ExecuteNonQuery()

                'index on doc id cause it needs to go fast!!
                cmdString = "CREATE INDEX idxID ON ConvReviewMissingDocsDB (DocID, DocNumber, RecordingDate)"
                createCmd.CommandText = cmdString
                createCmd.ExecuteNonQuery()
                createCmd.Dispose()
            End If


            ' The cursor and form state are changed after the tracking tables exist and are reset in
            ' the Finally at the end.
            Me.Cursor = Cursors.WaitCursor
            SetFormState(False)

            ' A trailing backslash lets the file name be appended directly.
            If sLogFolder.EndsWith("\") = False Then
                sLogFolder = sLogFolder & "\"
            End If

            'Set up log file
            mLogFileFileStream = New System.IO.FileStream(sLogFolder & txtProjectCounty.Text & "ConversionLog.txt", System.IO.FileMode.Create)
            ' Stream and writer live in form fields rather than locals, so the Finally and other
            ' methods of the form can reach them.
            mLogFileStreamWriter = New System.IO.StreamWriter(mLogFileFileStream)

            ' Enum names become readable event types by turning underscores into spaces, so
            ' Start_Conversion is logged as Start Conversion; run-level and section-level entries
            ' pass 0 as the first argument.
            WriteConversionLog(0, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, "Begin conversion", GlobalMethods.ConversionSections.Conversion.ToString, GlobalMethods.EventType.Start_Conversion.ToString.Replace("_", " "))

            WriteLogEntry("Begin conversion" & " [" & Now.ToShortDateString & " " & Now.ToLongTimeString & "]")

            'create the src connection
            srcConn = odbcConn
            ' The connection string is assigned again with the same value; opening only after the
            ' log file exists means an open failure reaches the Finally with the writer set.
            odbcConn.ConnectionString = "Driver={Microsoft Text-Treiber (*.txt; *.csv)};dbq=" & sourceFilesPath
            odbcConn.Open()

            ' Sections run one after another on this thread in this fixed order; each is bracketed
            ' by start and end rows from WriteConversionLog and by text lines from WriteLogEntry.
            If chkInst.Checked Then
                WriteConversionLog(0, "", "", "", "", "", "Converting Instruments", GlobalMethods.ConversionSections.Instruments.ToString, GlobalMethods.EventType.Start_Section.ToString.Replace("_", " "))
                WriteLogEntry("Converting Instruments...")
                ConvertInstruments(srcConn, destConn)
                WriteConversionLog(0, "", "", "", "", "", "Finished Instruments", GlobalMethods.ConversionSections.Instruments.ToString, GlobalMethods.EventType.End_Section.ToString.Replace("_", " "))
                WriteLogEntry("Finished Converting instruments...")
            End If

            ' Subdivisions and customers are both logged under the Lookups section.
            If chkSubdiv.Checked Then
                WriteConversionLog(0, "", "", "", "", "", "Converting Subdivisions", GlobalMethods.ConversionSections.Lookups.ToString, GlobalMethods.EventType.Start_Section.ToString.Replace("_", " "))
                WriteLogEntry("Converting Subdivisions...")
                ConvertSubdivisions(srcConn, destConn)
                WriteConversionLog(0, "", "", "", "", "", "Finished Subdivisions", GlobalMethods.ConversionSections.Lookups.ToString, GlobalMethods.EventType.End_Section.ToString.Replace("_", " "))
                WriteLogEntry("Finished Converting subdivisions...")
            End If

            If chkCust.Checked Then
                WriteConversionLog(0, "", "", "", "", "", "Converting Customers", GlobalMethods.ConversionSections.Lookups.ToString, GlobalMethods.EventType.Start_Section.ToString.Replace("_", " "))
                WriteLogEntry("Converting Customers...")
                ConvertCustomers(srcConn, destConn)
                WriteConversionLog(0, "", "", "", "", "", "Finished Customers", GlobalMethods.ConversionSections.Lookups.ToString, GlobalMethods.EventType.End_Section.ToString.Replace("_", " "))
                WriteLogEntry("Finished Converting Customers...")
            End If

            ' The document sections (DD-214, recorded, plat) come before the party, legal and
            ' related sections in this sequence.
            If chkDD214Docs.Checked Then
                WriteConversionLog(0, "", "", "", "", "", "Converting DD-214 Documents", GlobalMethods.ConversionSections.Documents.ToString, GlobalMethods.EventType.Start_Section.ToString.Replace("_", " "))
                WriteLogEntry("Converting DD-214 Documents and Parties...")
                ConvertDD214Documents(srcConn, destConn)
                WriteConversionLog(0, "", "", "", "", "", "Finished DD-214 Documents", GlobalMethods.ConversionSections.Documents.ToString, GlobalMethods.EventType.End_Section.ToString.Replace("_", " "))
            End If

            If chkRecDocs.Checked Then
                WriteConversionLog(0, "", "", "", "", "", "Converting Recorded Documents", GlobalMethods.ConversionSections.Documents.ToString, GlobalMethods.EventType.Start_Section.ToString.Replace("_", " "))
                WriteLogEntry("Converting Deed Documents...")
                ConvertDeedDocuments(srcConn, destConn)

                WriteConversionLog(0, "", "", "", "", "", "Finished Recorded Documents", GlobalMethods.ConversionSections.Documents.ToString, GlobalMethods.EventType.End_Section.ToString.Replace("_", " "))
            End If

            If chkPlatDocs.Checked Then
                WriteConversionLog(0, "", "", "", "", "", "Converting Plat Documents", GlobalMethods.ConversionSections.Documents.ToString, GlobalMethods.EventType.Start_Section.ToString.Replace("_", " "))
                WriteLogEntry("Converting Plat Documents")

                ConvertPlatDocuments(srcConn, destConn)

                WriteConversionLog(0, "", "", "", "", "", "Finished Plat Documents", GlobalMethods.ConversionSections.Documents.ToString, GlobalMethods.EventType.End_Section.ToString.Replace("_", " "))
            End If

            ' One tick runs three party converters in turn, deed, Lis Penden and POA, under a
            ' single pair of section rows.
            If chkRecNames.Checked Then
                WriteConversionLog(0, "", "", "", "", "", "Converting Recorded Parties", GlobalMethods.ConversionSections.Parties.ToString, GlobalMethods.EventType.Start_Section.ToString.Replace("_", " "))
                WriteLogEntry("Converting Deed Parties...")
                ConvertDeedParties(srcConn, destConn)

                WriteLogEntry("Converting Lis Penden Parties...")
                ConvertLisPendenParties(srcConn, destConn)

                WriteLogEntry("Converting POA Parties...")
                ConvertPOAParties(srcConn, destConn)

                WriteConversionLog(0, "", "", "", "", "", "Finished Recorded Parties", GlobalMethods.ConversionSections.Parties.ToString, GlobalMethods.EventType.End_Section.ToString.Replace("_", " "))
            End If

            ' Seven legal converters run under this tick, from deed legals through corner legals,
            ' each announced by its own text line.
            If chkRecLegals.Checked Then
                WriteConversionLog(0, "", "", "", "", "", "Converting Recorded Legals", GlobalMethods.ConversionSections.Legals.ToString, GlobalMethods.EventType.Start_Section.ToString.Replace("_", " "))
                WriteLogEntry("Converting Deed Legals...")
                ConvertDeedLegals(srcConn, destConn)

                WriteLogEntry("Converting Lis Penden Legals...")
                ConvertLisPendenLegals(srcConn, destConn)

                WriteLogEntry("Converting Plat Doc Legals...")
                ConvertPlatDocumentLegals(srcConn, destConn)

                WriteLogEntry("Converting Plat Mineral Legals...")
                ConvertPlatMineralLegals(srcConn, destConn)

                WriteLogEntry("Converting Plat SubDiv Legals...")
                ConvertPlatSubDivLegals(srcConn, destConn)

                WriteLogEntry("Converting Plat Sec/Twn/Rng Legals...")
                ConvertPlatSTRLegals(srcConn, destConn)

                WriteLogEntry("Converting Corner Legals...")
                ConvertCornerLegals(srcConn, destConn)

                WriteConversionLog(0, "", "", "", "", "", "Finished Recorded Legals", GlobalMethods.ConversionSections.Legals.ToString, GlobalMethods.EventType.End_Section.ToString.Replace("_", " "))
            End If

            ' Deed related documents are converted before Lis Penden related documents under one
            ' pair of section rows.
            If chkRecRelated.Checked Then
                WriteConversionLog(0, "", "", "", "", "", "Converting Recorded Related Docs", GlobalMethods.ConversionSections.Related.ToString, GlobalMethods.EventType.Start_Section.ToString.Replace("_", " "))
                WriteLogEntry("Converting Deed Related Docs...")
                ConvertDeedRelatedDocs(srcConn, destConn)

                WriteLogEntry("Converting Lis Penden Related Docs...")
                ConvertLisPendenRelatedDocs(srcConn, destConn)

                WriteConversionLog(0, "", "", "", "", "", "Finished Recorded Related Docs", GlobalMethods.ConversionSections.Related.ToString, GlobalMethods.EventType.End_Section.ToString.Replace("_", " "))
            End If

            ' Burial documents are logged under the Documents section, like the other document
            ' types.
            If chkBurialDocs.Checked Then

                WriteConversionLog(0, "", "", "", "", "", "Converting Burial Docs", GlobalMethods.ConversionSections.Documents.ToString, GlobalMethods.EventType.Start_Section.ToString.Replace("_", " "))

                WriteLogEntry("Converting Burial Docs...")
                ConvertBurialDocuments(srcConn, destConn)

                WriteConversionLog(0, "", "", "", "", "", "Finished Burial Docs", GlobalMethods.ConversionSections.Documents.ToString, GlobalMethods.EventType.End_Section.ToString.Replace("_", " "))
            End If

            If chkFBNDocs.Checked Then

                WriteConversionLog(0, "", "", "", "", "", "Converting FBN Docs", GlobalMethods.ConversionSections.Documents.ToString, GlobalMethods.EventType.Start_Section.ToString.Replace("_", " "))

                WriteLogEntry("Converting FBN Docs...")
                ConvertFBNDocuments(srcConn, destConn)

                WriteConversionLog(0, "", "", "", "", "", "Finished FBN Docs", GlobalMethods.ConversionSections.Documents.ToString, GlobalMethods.EventType.End_Section.ToString.Replace("_", " "))
            End If

            ' FBN names are converted by ConvertFBNOwners and logged under the Parties section.
            If chkFBNNames.Checked Then

                WriteConversionLog(0, "", "", "", "", "", "Converting FBN Names", GlobalMethods.ConversionSections.Parties.ToString, GlobalMethods.EventType.Start_Section.ToString.Replace("_", " "))

                WriteLogEntry("Converting FBN Names...")
                ConvertFBNOwners(srcConn, destConn)

                WriteConversionLog(0, "", "", "", "", "", "Finished FBN Names", GlobalMethods.ConversionSections.Parties.ToString, GlobalMethods.EventType.End_Section.ToString.Replace("_", " "))
            End If

            If chkLienDocs.Checked Then
                WriteConversionLog(0, "", "", "", "", "", "Converting Lien Docs", GlobalMethods.ConversionSections.Documents.ToString, GlobalMethods.EventType.Start_Section.ToString.Replace("_", " "))
                WriteLogEntry("Converting Lien Docs...")
                ConvertLienDocuments(srcConn, destConn)
                WriteConversionLog(0, "", "", "", "", "", "Finished Lien Docs", GlobalMethods.ConversionSections.Documents.ToString, GlobalMethods.EventType.End_Section.ToString.Replace("_", " "))
            End If

            If chkLienNames.Checked Then
                WriteConversionLog(0, "", "", "", "", "", "Converting Lien Parties", GlobalMethods.ConversionSections.Parties.ToString, GlobalMethods.EventType.Start_Section.ToString.Replace("_", " "))
                WriteLogEntry("Converting Lien Parties...")
                ConvertLienParties(srcConn, destConn)
                WriteConversionLog(0, "", "", "", "", "", "Finished Lien Parties", GlobalMethods.ConversionSections.Parties.ToString, GlobalMethods.EventType.End_Section.ToString.Replace("_", " "))
            End If

            ' Memo data is logged under the Notes section.
            If chkConvMemos.Checked = True Then
                WriteConversionLog(0, "", "", "", "", "", "Converting Memo Data", GlobalMethods.ConversionSections.Notes.ToString, GlobalMethods.EventType.Start_Section.ToString.Replace("_", " "))
                WriteLogEntry("Converting Memo Datas...")
                ConvertMemoData(srcConn, destConn)
                WriteConversionLog(0, "", "", "", "", "", "Finished Memo Data", GlobalMethods.ConversionSections.Notes.ToString, GlobalMethods.EventType.End_Section.ToString.Replace("_", " "))
            End If

            ' SplitImages takes no connections and runs before ConvertImages when both are ticked.
            If chkSplitImages.Checked Then
                WriteConversionLog(0, "", "", "", "", "", "Splitting Images", GlobalMethods.ConversionSections.SplitImages.ToString, GlobalMethods.EventType.Start_Section.ToString.Replace("_", " "))
                WriteLogEntry("Splitting Images...")
                SplitImages()
                WriteConversionLog(0, "", "", "", "", "", "Finished Splitting Images", GlobalMethods.ConversionSections.SplitImages.ToString, GlobalMethods.EventType.End_Section.ToString.Replace("_", " "))
            End If

            'convert images
            If chkImages.Checked Then
                WriteConversionLog(0, "", "", "", "", "", "Converting Images", GlobalMethods.ConversionSections.Images.ToString, GlobalMethods.EventType.Start_Section.ToString.Replace("_", " "))
                WriteLogEntry("Converting Images...")
                ConvertImages(srcConn, destConn)
                WriteConversionLog(0, "", "", "", "", "", "Finished Converting Images", GlobalMethods.ConversionSections.Images.ToString, GlobalMethods.EventType.End_Section.ToString.Replace("_", " "))
            End If

            WriteConversionLog(0, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, "End conversion", GlobalMethods.ConversionSections.Conversion.ToString, GlobalMethods.EventType.End_Conversion.ToString.Replace("_", " "))

            WriteLogEntry("End conversion" & " [" & Now.ToShortDateString & " " & Now.ToLongTimeString & "]" & Environment.NewLine & Environment.NewLine)
            mLogFileStreamWriter.Flush()
            mLogFileStreamWriter.Close()

            ' Reached only when every ticked section returned without throwing; a Status created
            ' with 0 shows the completion message.
            stat = New Status(0)
            stat.UpdateMessage("Conversion complete!", True)
        Finally
            ' Also reached when a step throws. The writer is closed above after a complete run
            ' (closing it again does nothing) and may be the previous run's when the failure came first.
            If Not IsNothing(mLogFileStreamWriter) Then mLogFileStreamWriter.Close()
            Me.Cursor = Cursors.Default
            SetFormState(True)

            'Close all the connections...
            If Not IsNothing(srcOLEConn) Then
            End If

            ' The ODBC connection is closed and disposed before the destination connection;
            ' closing a connection that never opened does nothing.
            If Not IsNothing(odbcConn) Then
                odbcConn.Close()
                odbcConn.Dispose()
            End If

            ' Opened before the Try, destConn is known to be open here, so it is closed and
            ' disposed without a Nothing check.
            destConn.Close()
            destConn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' radDb selects the OLE set of test values; any other state uses the ODBC set, and a message
    ''' box says which set was applied.
    ''' </summary>
    Public Sub SetTestVaribleValues()
        'connectivity setup
        If radDb.Checked = True Then
            SetOLEVariables()
            MessageBox.Show("Conversion Variables set with testing values for OLE Connection.")
        Else
            SetODBCVariables()
            MessageBox.Show("Conversion Variables set with testing values for ODBC Connection.")
        End If

    End Sub

    ''' <summary>
    ''' Calls eleven setters in the order listed, each assigning fixed names to one group of
    ''' conversion variables.
    ''' </summary>
    Public Sub SetOLEVariables()
        'Lookup variables
        SetOLELookupVariables()
        'Document Variables
        SetOLEDocumentVariables()
        'Party Variables
        SetOLEPartyVariables()
        'Legal Variables
        SetOLELegalVariables()
        'Related Variables
        SetOLERelatedVariables()
        'img variables
        SetOLEImageVariables()
        'Marriage Variables
        SetOLEMarriageVariables()
        'Birth Variables
        SetOLEBirthVariables()
        'Death Variables
        SetOLEDeathVariables()
        ' Brand Variables
        SetOLEBrandVariables()
        'Other Variables
        SetOLEOtherVariables()

    End Sub

    ''' <summary>
    ''' Square brackets quote Codes-Docs as one name in SQL, since it contains a hyphen; the
    ''' subdivision and customer names stay empty strings.
    ''' </summary>
    Public Sub SetOLELookupVariables()
        'LOOKUPS
        'instruments lookup table
        instrumentsTable = "[Codes-Docs]"
        instrumentCodeField = "Code"
        instrumentNameField = "Description"
        'platSubdivisions lookup table
        platSubdivisionsTable = ""
        subdivNameField = ""
        subdivCodeField = ""
        subdivDescField = ""
        'Customers lookup table
        customersTable = ""

    End Sub

    ''' <summary>
    ''' The same Key column is named as both the original document number and the link key, and the
    ''' party, legal and related setters below also use Key as their document key.
    ''' </summary>
    Public Sub SetOLEDocumentVariables()
        'Document Variables
        'Deed Documents
        deedDocumentsTable = "General"
        docInstNameField = ""
        docInstCodeField = "Type"
        docBookField = "Book"
        docPageField = "Page"
        docVolField = ""
        sDocNumberField = "Doc#"
        sOrigDocNumberField = "Key"
        sDocLinkKeyField = "Key"
        filedDateField = "RecDate"
        recordTimeField = ""
        recordTimeAorP = ""
        documentDateField = "SignDate"
        pagesField = "Pages"
        createByField = ""
        createDateTimeField = ""
        modifiedDateTimeField = "LastModDate"
        feeField = ""
        considerationField = ""
        mortgageAmountField = ""
        docCustomerIdField = ""
        receiveFromField = "" 'this will be a combined field.
        returnToField = ""
        returnAdd1Field = "Address1"
        returnAdd2Field = "Address2"
        returnAdd3Field = "Address3"
        returnCityField = "City"
        returnStateField = "State"
        returnZipField = "Zip"
        returnDateField = "ReturnDate"
        docNotesField = ""
        docNote1Field = ""
        docNote2Field = ""
        docNote3Field = ""
        docInternalNoteField = ""
        uccDescField = ""
        fileNumberField = ""
        docTitleNumberField = ""
        releasedByField = ""
        expirationDateField = ""
        validatedDateField = ""
        voidField = ""
        eRecordedField = ""
    End Sub

    Public Sub SetOLEPartyVariables()
        'Party Variables

        'Deed names
        deedNamesTable = "Parties"
        granteesTable = "Parties"
        partiesTable = "Parties"
        sPartyDocKeyField = "Key"
        sPartyTypeField = "PT"
        sPartyNameField = "Name"
        sPartySortField = ""
        sGrantorType = "1"
        sGrantorNameField = "Name"
        sGrantorAddress1Field = ""
        sGrantorAddress2Field = ""
        sGrantorAddress3Field = ""
        sGrantorCityField = ""
        sGrantorStateField = ""
        sGrantorZipField = ""
        sGranteeType = "2"
        sGranteeNameField = "Name"
        sGranteeAddress1Field = ""
        sGranteeAddress2Field = ""
        sGranteeAddress3Field = ""
        sGranteeCityField = ""
        sGranteeStateField = ""
        sGranteeZipField = ""
    End Sub

    Public Sub SetOLELegalVariables()
        'Legal Variables
        legalsTable = "Properties"
        parcelsTable = ""
        legalDocKeyField = "Key"
        legalCityField = ""
        legalSubdivisionField = "Plat"
        legalBlockField = "Block"
        legalLotField = "GovUnit"
        legalTwpField = "Town"
        legalRgeField = "Range"
        legalSecField = "Section"
        legalNotesField = ""
        legal1Field = ""
        legal2Field = ""
        legal3Field = ""
        legalPageField = ""
        legalAbstractNumberField = "Parcel"
        legalSurveyNameField = ""
        legalSortOrderField = ""
    End Sub

    Public Sub SetOLERelatedVariables()
        'Related Variables
        relatedDocKeyField = "Key" 'related to/from
        ' Related rows reuse the Book and Page column names that are also assigned to docBookField
        ' and docPageField.
        relatedDocNumField = ""
        relatedBook1Field = "Book"
        relatedPage1Field = "Page"
        relatedVolField = ""
    End Sub

    Public Sub SetOLEImageVariables()
        'IMAGE Variables
        imagesTable = ""
        sImageDocumentNumField = ""
        sImageBookField = ""
        sImagePageField = ""
        sImagelocationField = "" 'this is really group - ie Marriages/Births
        sImageFileField = ""
        sImagePageNumberField = "" 'can be null
        realPropertySourceImageFolder = "Real Property" 'in source files
        birthSourceImageFolder = "Births Index"
        brandsSourceImageFolder = "Brands"
        brandsDestFolder = "MB\" 'in the archive folder
        deathSourceImageFolder = "Deaths Index"
        marriagesSourceImageFolder = "Marriages"


    End Sub
End Class
