Imports System.Reflection

''' <summary>The start, the settings, the form's buttons and menus, and the destination check.</summary>
Public Class StartTests

    ''' <summary>
    ''' The settings are written before a new frmMain is created, so that form builds its title from
    ''' ProjectCounty and fills its department, instrument and image lists from the destination
    ''' database.
    ''' </summary>
    <Fact>
    Public Sub StartsWithTitleVersionAndListsFromTheDestination()
        Dim db = NewDatabase()
        Dim settings = EvteNia.My.MySettings.Default
        settings.DestServer = Server
        settings.DestDatabase = db
        settings.ProjectCounty = "Mono"
        ' OnForm is used only to run on the form's thread; a separate frmMain is created and
        ' disposed here, and the shared one passed in as main is left alone.
        OnForm(Sub(main)
                   Using f As New EvteNia.frmMain
                       f.Show()
                       Assert.Equal("Mono Data and Image Conversion", f.Text)
                       Assert.StartsWith("Version ", f.lblVersion.Text)
                       Assert.Equal(db, f.txtDestDatabase.Text)
                       Assert.Contains("RECORDER", f.cboDepartments.Items.Cast(Of String)())
                       Assert.Equal("", f.cboInstruments.Items(0))
                       Assert.Contains("MARRIAGE", f.cboDeptImageList.Items.Cast(Of String)())
                   End Using
               End Sub)
        ' The lists' connections are closed.
        Assert.Equal(0, OpenSessions(db))
    End Sub

    ''' <summary>
    ''' The boxes are cleared between SaveSettings and LoadSettings, so the values that come back
    ''' can only come from the saved settings.
    ''' </summary>
    <Fact>
    Public Sub SavedSettingsComeBack()
        Dim shown = OnForm(Sub(f)
                               f.txtSrcFiles.Text = "/data/source"
                               f.txtSharedServer.Text = "shared1"
                               f.txtProjectCounty.Text = "Lake"
                               f.SaveSettings()
                               f.txtSrcFiles.Text = ""
                               f.txtSharedServer.Text = ""
                               f.txtProjectCounty.Text = ""
                               f.LoadSettings()
                               Assert.Equal("/data/source", f.txtSrcFiles.Text)
                               Assert.Equal("shared1", f.txtSharedServer.Text)
                               Assert.Equal("Lake", f.txtProjectCounty.Text)
                           End Sub)
        ' Only the save shows a message; LoadSettings opens no dialog.
        Assert.Equal({"Server settings were successfully saved"}, shown)
    End Sub

    <Fact>
    Public Sub CheckAllTicksTheThirteenSections()
        ' Every box is unticked first, so the count afterwards reflects only what the button set.
        OnForm(Sub(f)
                   For Each box In f.grpAreas.Controls.OfType(Of CheckBox)()
                       box.Checked = False
                   Next
                   f.btnCheckAllBoxes.PerformClick()
                   ' The button ticks thirteen of the group's boxes and leaves chkInst unticked.
                   Assert.Equal(13, f.grpAreas.Controls.OfType(Of CheckBox)().Count(Function(b) b.Checked))
                   Assert.False(f.chkInst.Checked)
               End Sub)
    End Sub

    <Fact>
    Public Sub UnitTestMenuSetsTheOdbcMappings()
        ' The menu overwrites modMain's mapping fields, which other tests read too, so each value
        ' is kept here and put back in Finally.
        Dim saved = MappingFields().ToDictionary(Function(m) m, Function(m) m.GetValue(Nothing))
        Try
            Dim oleRecordDate As String = Nothing
            Dim shown = OnForm(Sub(f)
                                   ' A ticked radDb selects the OLE mappings and an unticked one
                                   ' the ODBC mappings, as the two messages show.
                                   f.radDb.Checked = True
                                   f.UnitTestToolStripMenuItem.PerformClick()
                                   oleRecordDate = EvteNia.modMain.deathRecDateField
                                   f.radDb.Checked = False
                                   f.UnitTestToolStripMenuItem.PerformClick()
                               End Sub)
            Assert.Equal({"Conversion Variables set with testing values for OLE Connection.", "Conversion Variables set with testing values for ODBC Connection."}, shown)
            Assert.Equal("Code", EvteNia.modMain.instrumentCodeField)
            ' The death record date column of each mapping stays set.
            Assert.Equal({"DateEntered", "RecordDate"}, {oleRecordDate, EvteNia.modMain.deathRecDateField})
        Finally
            For Each m In saved
                m.Key.SetValue(Nothing, m.Value)
            Next
        End Try
    End Sub

    Private Function MappingFields() As IEnumerable(Of FieldInfo)
        ' Constants and ReadOnly fields are skipped, since SetValue cannot restore them.
        Return GetType(EvteNia.modMain).GetFields(BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static).Where(Function(m) Not m.IsLiteral And Not m.IsInitOnly)
    End Function

    <Fact>
    Public Sub AFailedConvertReleasesItsConnectionsLogAndForm()
        ' Instruments ticked, but InstrumentTypes.txt lacks the DocCode column.
        Dim db = NewDatabase()
        ' The file has Code and DocDesc but no DocCode column, so the Instruments section fails;
        ' any exception type is accepted.
        Assert.ThrowsAny(Of Exception)(Sub() RunConvert(db, SourceFolder("InstrumentTypes.txt", "Code,DocDesc" & vbLf & "WD,DEED" & vbLf), "chkInst"))
        OnForm(Sub(f)
                   ' After the failure the form's controls are enabled again and the wait cursor
                   ' is gone.
                   Assert.True(f.btnConvert.Enabled And f.grpAreas.Enabled And f.MenuStrip1.Enabled)
                   Assert.Equal(Cursors.Default, f.Cursor)
                   ' The text log is closed, so it can be opened for writing again.
                   Using New FileStream(Path.Combine(f.txtLogFolder.Text, "TestConversionLog.txt"), FileMode.Open, FileAccess.Write, FileShare.None)
                   End Using
               End Sub)
        ' The failed run leaves no session open on db.
        Assert.Equal(0, OpenSessions(db))
    End Sub

    <Fact>
    Public Sub CheckDestinationReportsSuccessAndFailure()
        Dim db = NewDatabase()
        Dim shown = OnForm(Sub(f)
                               Point(f, db)
                               f.CheckDestinationToolStripMenuItem.PerformClick()
                               ' Port 1 after the comma makes the second check fail to connect.
                               f.txtDestSql.Text = "127.0.0.1,1"
                               f.CheckDestinationToolStripMenuItem1.PerformClick()
                           End Sub)
        Assert.Equal({"Successfully connected to database", "Could not connect to database"}, shown)
    End Sub
End Class
