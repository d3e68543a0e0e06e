Imports System.Collections.Concurrent
Imports System.Data.SqlClient
Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests share: one thread that owns the program's default frmMain (the form the modules
''' read), fresh destination databases on the SQL Server stand-in, and source folders mapped
''' through the text-driver stand-in (stubs/).
''' </summary>
Public Module TestSupport
    Public Const Server As String = "127.0.0.1"

    Private ReadOnly work As New BlockingCollection(Of Action)
    Private uiThread As Thread

    ''' <summary>
    ''' Runs the action on the form's thread. Every message box or dialog it opens is closed at
    ''' once; their texts are returned, in order.
    ''' </summary>
    Public Function OnForm(action As Action(Of EvteNia.frmMain)) As List(Of String)
        If uiThread Is Nothing Then
            uiThread = New Thread(Sub()
                                      For Each a In work.GetConsumingEnumerable()
                                          a()
                                      Next
                                  End Sub) With {.IsBackground = True}
            uiThread.SetApartmentState(ApartmentState.STA)
            uiThread.Start()
        End If
        Dim shown As New List(Of String)
        Dim failure As Exception = Nothing
        Using done As New ManualResetEventSlim(False)
            work.Add(Sub()
                         Dim closer As New System.Windows.Forms.Timer With {.Interval = 50}
                         AddHandler closer.Tick, Sub() CloseDialogs(shown)
                         closer.Start()
                         Try
                             Dim main = EvteNia.My.MyProject.Forms.frmMain
                             If Not main.Visible Then main.Show()
                             action(main)
                         Catch ex As Exception
                             failure = ex
                         Finally
                             closer.Dispose()
                             done.Set()
                         End Try
                     End Sub)
            done.Wait()
        End Using
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
        Return shown
    End Function

    Private Sub CloseDialogs(shown As List(Of String))
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If TypeOf f Is EvteNia.frmMain Then Continue For
            Dim textField = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            shown.Add(If(textField IsNot Nothing, CStr(textField.GetValue(f)), f.Text))
            f.Close()
        Next
    End Sub

    Public ReadOnly Property RepoRoot As String
        Get
            Dim dir = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
            While Not Directory.Exists(Path.Combine(dir.FullName, "stubs"))
                dir = dir.Parent
            End While
            Return dir.FullName
        End Get
    End Property

    Public Function NewFolder() As String
        Dim dir = Path.Combine(Path.GetTempPath(), "evtenia-" & Guid.NewGuid().ToString("N").Substring(0, 10))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    ''' <summary>
    ''' A source folder holding the given files (name, text, name, text, …), mapped so that the
    ''' program's ODBC text driver reads them.
    ''' </summary>
    Public Function SourceFolder(ParamArray files() As String) As String
        Dim dir = NewFolder()
        For i = 0 To files.Length - 1 Step 2
            File.WriteAllText(Path.Combine(dir, files(i)), files(i + 1))
        Next
        Using p = Process.Start(New ProcessStartInfo("bash", """" & Path.Combine(RepoRoot, "stubs", "map-text-folder.sh") & """ """ & dir & """") With {.UseShellExecute = False})
            p.WaitForExit()
            Assert.Equal(0, p.ExitCode)
        End Using
        Return dir
    End Function

    ''' <summary>A database name no test has used; the stand-in creates it from the schema.</summary>
    Public Function NewDatabase() As String
        Return "t" & Guid.NewGuid().ToString("N").Substring(0, 12)
    End Function

    ''' <summary>The program's connection string for destination db.</summary>
    Public Function Destination(db As String) As String
        Return "Data Source=" & Server & ";Initial Catalog=" & db & ";Integrated Security=SSPI;"
    End Function

    ''' <summary>The program's connection string for a source folder read through the text driver.</summary>
    Public Function TextSource(source As String) As String
        Return "Driver={Microsoft Text-Treiber (*.txt; *.csv)};dbq=" & source & "\"
    End Function

    ''' <summary>The text log of the last run.</summary>
    Public Function TextLog() As String
        Dim folder As String = Nothing
        OnForm(Sub(f) folder = f.txtLogFolder.Text)
        Return File.ReadAllText(Path.Combine(folder, "TestConversionLog.txt"))
    End Function

    Public Function Rows(db As String, sql As String, ParamArray values() As Object) As DataTable
        Using con As New SqlConnection(Destination(db))
            Dim cmd As New SqlCommand(sql, con)
            For i = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Dim table As New DataTable
            con.Open()
            table.Load(cmd.ExecuteReader())
            Return table
        End Using
    End Function

    Public Function Scalar(db As String, sql As String, ParamArray values() As Object) As Object
        Dim table = Rows(db, sql, values)
        Return If(table.Rows.Count = 0, Nothing, table.Rows(0)(0))
    End Function

    ''' <summary>The stand-in sessions still open on db once the pools have let their idle ones go.</summary>
    Public Function OpenSessions(db As String) As Integer
        SqlConnection.ClearAllPools()
        Dim count As Integer
        For i = 1 To 50
            count = CInt(Scalar("master", "SELECT COUNT(*) FROM information_schema.PROCESSLIST WHERE DB = @p0", db))
            If count = 0 Then Exit For
            Thread.Sleep(100)
        Next
        Return count
    End Function

    ''' <summary>
    ''' Fills the form as a user would for a run of db from the source folder, ticks only the
    ''' named section boxes, and runs the program's own Convert. Returns the dialogs shown.
    ''' </summary>
    Public Function RunConvert(db As String, source As String, ParamArray sections() As String) As List(Of String)
        Return OnForm(Sub(f)
                          Point(f, db, source)
                          For Each box In f.grpAreas.Controls.OfType(Of CheckBox)()
                              box.Checked = sections.Contains(box.Name)
                          Next
                          f.Convert()
                      End Sub)
    End Function

    ''' <summary>Points the form's destination, source and log folder fields.</summary>
    Public Sub Point(f As EvteNia.frmMain, db As String, Optional source As String = "")
        f.txtDestSql.Text = Server
        f.txtDestDatabase.Text = db
        f.txtSrcFiles.Text = source
        f.txtLogFolder.Text = NewFolder()
        f.txtProjectCounty.Text = "Test"
    End Sub
End Module
