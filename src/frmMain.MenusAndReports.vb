' Part of the main form that sets fixed field mappings for a brands text import, opens SQL Server
' connections for the report and missing-image actions, and handles menu, button and text-box
' events. Each report builder reads the server, database and log folder from the form's text
' boxes. It builds an integrated-security connection string, opens it, and shows a wait cursor
' while the report routine runs. It then restores the cursor and closes the connection in Finally.
' The connection-check handlers follow the same pattern, but only open and close a connection and
' report the outcome in a message box.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports ConversionStorage

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Receives the folder picked in btnImageBrowse_Click.
    ''' </summary>
    Friend WithEvents txtSrcImages As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Rewritten through AutoFormatDate whenever focus leaves it.
    ''' </summary>
    Friend WithEvents txtDate As System.Windows.Forms.TextBox
    ''' <summary>
    ''' File picker whose chosen name, without its folder, is copied into txtDataFile.
    ''' </summary>
    Friend WithEvents dlgFile As System.Windows.Forms.OpenFileDialog
    Friend WithEvents txtDataFile As System.Windows.Forms.TextBox

    ''' <summary>
    ''' Maps the brands import onto the columns of BrandData.TXT. Each variable names the source
    ''' column for one destination field, and an empty string marks a field that has no source
    ''' column. Both the document number and the ID read the DocNumber column.
    ''' </summary>
    Public Sub setODBCBrandVariables()
        brandsTable = "BrandData.TXT"
        brandsDocNumField = "DocNumber"
        brandsIdField = "DocNumber"
        brandsInstrumentTypeName = "DocType"
        brandsSourceFolder = "Brands"
        brandsFileDateField = "RecordDate"
        ' This source has no book, page or volume/certificate column, so these three stay empty.
        brandsBookField = ""
        brandsPageField = ""
        brandsVolCertField = ""
        brandsPagesField = "NumPages"
        brandsDocumentDateField = ""
        brandsValidationDateField = ""
        ' Owner and the return-address columns carry the mailing details; the third address line
        ' has no source.
        brandsOwnerNameField = "Owner"
        brandsReturnToField = "ReturnName"
        brandsReturnAdd1Field = "ReturnAddr1"
        brandsReturnAdd2Field = "ReturnAddr2"
        brandsReturnAdd3Field = ""
        brandsReturnCityField = "ReturnCity"
        brandsReturnStateField = "ReturnState"
        brandsReturnZipField = "ReturnZip"
        brandsReturnDateField = ""
        brandsFeeField = ""
        brandsPhoneField = ""
        brandsEmailField = ""
        brandsAgentNameField = ""
        ' Remarks is the only source for comments. Every custom-field, brand attribute, transfer,
        ' animal and location mapping below is an empty string.
        brandsCommentsField = "Remarks"
        brandsCustomFieldGroupName = ""
        brandsBrandNameField = ""
        brandsNameCustomFieldName = ""
        brandsLetterFieldName = ""
        brandsLetterCustomFieldName = ""
        brandsNumbersFieldName = ""
        brandsNumberCustomFieldName = ""
        brandsCharacterFieldName = ""
        brandsCharacterCustomFieldName = ""
        brandsRanchFieldName = ""
        brandsRanchCustomFieldName = ""
        brandsTransferredToFieldName = ""
        brandsTransferredToCustomFieldName = ""
        brandsTransferredFromFieldName = ""
        brandsTransferredFromCustomFieldName = ""
        brandsFileDateCustomFieldName = ""
        brandsTransferDateField = ""
        brandsTransferDateCustomField = ""
        brandsAnimalTypeField = ""
        brandsAnimalTypeCustomField = ""
        brandsAnimalSexField = ""
        brandsAnimalSexCustomField = ""
        brandsEarMarkField = ""
        brandsEarMarkCustomField = ""
        brandsSide1Field = ""
        brandsSide1CustomField = ""
        brandsSide2Field = ""
        brandsSide2CustomField = ""
        brandsLocation1FieldName = ""
        brandsLocation1CustomFieldName = ""
        brandsLocation2FieldName = ""
        brandsLocation2CustomFieldName = ""
    End Sub

    ''' <summary>
    ''' Gives the military discharge, titles and historical index sources empty table and column
    ''' names, so none of them has a mapping.
    ''' </summary>
    Public Sub setODBCOtherVariables()

        militaryDischargeTable = ""

        titlesTable = ""

        historicalIndexTable = ""
        sHIListingNameFromField = ""
        sHIListingNameToField = ""
        sHIImagePathField = ""
        sHIFileNameField = ""
        sHIPageNumberField = ""
        sHIParentField = ""

    End Sub

    Private Sub txtDestDatabase_Leave(sender As System.Object, e As System.EventArgs)
        Try

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Updates txtSrcImages only when the dialog returns OK; cancelling keeps the current text.
    ''' </summary>
    Private Sub btnImageBrowse_Click(sender As System.Object, e As System.EventArgs)
        If dlgFolder.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtSrcImages.Text = dlgFolder.SelectedPath
        End If
    End Sub


    Private Sub RadioButton1_CheckedChanged(sender As Object, e As EventArgs)

    End Sub

    ''' <summary>
    ''' Opens the destination database named in txtDestSql and txtDestDatabase and writes the
    ''' document count report into the log folder. Open sits before the Try, so a failed connection
    ''' throws to the caller before the wait cursor is set.
    ''' </summary>
    Sub CreateDocCountReport()
        Dim connSql As New SqlConnection
        Dim strServer As String = txtDestSql.Text
        Dim strDatabase As String = txtDestDatabase.Text
        Dim cmd As New SqlCommand
        Dim reportFilePath As String = txtLogFolder.Text
        ' The inner Replace fills the database and the outer one fills the server. For example,
        ' server SQL01 and database Records give "Data Source=SQL01;Initial
        ' Catalog=Records;Integrated Security=SSPI;".
        connSql.ConnectionString = Replace(Replace("Data Source=[server];Initial Catalog=[database];Integrated Security=SSPI;", "[database]", strDatabase), "[server]", strServer)
        connSql.Open()
        Try
            Me.Cursor = Cursors.WaitCursor
            DoDocCountsReport(connSql, reportFilePath)
        Finally
            Me.Cursor = Cursors.Default
            connSql.Close()
            connSql.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Same open, wait-cursor and cleanup sequence as CreateDocCountReport, here for the marriage
    ''' license balance report.
    ''' </summary>
    Sub CreateMarriageLicenseReport()
        Dim connSql As New SqlConnection
        Dim strServer As String = txtDestSql.Text
        Dim strDatabase As String = txtDestDatabase.Text
        Dim cmd As New SqlCommand
        Dim reportFilePath As String = txtLogFolder.Text
        connSql.ConnectionString = Replace(Replace("Data Source=[server];Initial Catalog=[database];Integrated Security=SSPI;", "[database]", strDatabase), "[server]", strServer)
        connSql.Open()
        Try
            Me.Cursor = Cursors.WaitCursor
            DoMarriageLicenseBalanceReport(connSql, reportFilePath)
        Finally
            Me.Cursor = Cursors.Default
            connSql.Close()
            connSql.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Same sequence as CreateDocCountReport, here for the titles balancing report.
    ''' </summary>
    Sub CreateTitlesReport()
        Dim connSql As New SqlConnection
        Dim strServer As String = txtDestSql.Text
        Dim strDatabase As String = txtDestDatabase.Text
        Dim cmd As New SqlCommand
        Dim reportFilePath As String = txtLogFolder.Text
        connSql.ConnectionString = Replace(Replace("Data Source=[server];Initial Catalog=[database];Integrated Security=SSPI;", "[database]", strDatabase), "[server]", strServer)
        connSql.Open()
        Try
            Me.Cursor = Cursors.WaitCursor
            DoTitlesBalancingReport(connSql, reportFilePath)
        Finally
            Me.Cursor = Cursors.Default
            connSql.Close()
            connSql.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Same sequence, here for the conversion report, which receives a new Status(0).
    ''' ReportsToolStripMenuItem and BalancingReportToolStripMenuItem both end up here.
    ''' </summary>
    Sub CreateConversionReport()
        Dim connSql As New SqlConnection
        Dim strServer As String = txtDestSql.Text
        Dim strDatabase As String = txtDestDatabase.Text
        Dim cmd As New SqlCommand
        Dim reportFilePath As String = txtLogFolder.Text
        connSql.ConnectionString = Replace(Replace("Data Source=[server];Initial Catalog=[database];Integrated Security=SSPI;", "[database]", strDatabase), "[server]", strServer)
        connSql.Open()
        Try
            Me.Cursor = Cursors.WaitCursor
            DoConversionReport(connSql, reportFilePath, New Status(0))
        Finally
            Me.Cursor = Cursors.Default
            connSql.Close()
            connSql.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Opens its own connection and also has DataController build a connection string before
    ''' searching for documents that have no images.
    ''' </summary>
    Sub FindDocsWithoutImages()
        Dim connSql As New SqlConnection
        Dim strServer As String = txtDestSql.Text
        Dim strDatabase As String = txtDestDatabase.Text
        Dim cmd As New SqlCommand
        connSql.ConnectionString = Replace(Replace("Data Source=[server];Initial Catalog=[database];Integrated Security=SSPI;", "[database]", strDatabase), "[server]", strServer)
        connSql.Open()


        ' Built from the same two text-box values as connSql, so both target one server and
        ' database.
        DataController.CreateConnectionString(strServer, strDatabase)

        Try
            Me.Cursor = Cursors.WaitCursor
            FindDocumentsWithoutImages(connSql, New Status(0))
        Finally
            Me.Cursor = Cursors.Default
            connSql.Close()
            connSql.Dispose()
        End Try
    End Sub

    Private Sub btnTest_Click(sender As System.Object, e As System.EventArgs)
    End Sub

    Private Sub ExitToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs)
        Me.Close()
    End Sub

    Private Sub SaveServerSettingsToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs)
        SaveSettings()
    End Sub

    ''' <summary>
    ''' Tests the source database through OLE DB with the SQLOLEDB provider and integrated security.
    ''' Any exception from Open or Close counts as failure, and the message shows only the outcome,
    ''' not the cause.
    ''' </summary>
    Private Sub CheckSourceToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs)
        Dim strServer As String = txtSrcServer.Text
        Dim strDatabase As String = txtSrcData.Text
        Dim cn As String
        cn = "Provider=SQLOLEDB.1;Persist Security Info=False;Integrated Security=SSPI;Initial Catalog=[database];Data Source=[server];"
        cn = Replace(Replace(cn, "[database]", strDatabase), "[server]", strServer)
        Dim error1 As Boolean
        Dim sourceDB As New OleDbConnection
        sourceDB.ConnectionString = cn
        Try
            sourceDB.Open()
            sourceDB.Close()
        Catch exOleDB As Exception
            error1 = True
        End Try
        ' error1 starts False, so the success box appears exactly when Open and Close both
        ' returned.
        If error1 = True Then
            MessageBox.Show("Could not connect to database", "Database or server not found", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            MessageBox.Show("Successfully connected to database", "Connection successful", _
                MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' Tests the destination database through SqlClient, using the same connection string format as
    ''' the report builders.
    ''' </summary>
    Private Sub CheckDestinationToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs)
        Dim strServer As String = txtDestSql.Text
        Dim strDatabase As String = txtDestDatabase.Text
        Dim cn As String
        cn = "Data Source=[server];Initial Catalog=[database];Integrated Security=SSPI;"
        cn = Replace(Replace(cn, "[database]", strDatabase), "[server]", strServer)
        Dim error1 As Boolean
        Dim destConn As New SqlConnection
        destConn.ConnectionString = cn
        Try
            destConn.Open()
            destConn.Close()
        Catch exSql As Exception
            error1 = True
        End Try
        If error1 = True Then
            MessageBox.Show("Could not connect to database", "Database or server not found", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            MessageBox.Show("Successfully connected to database", "Connection successful", _
MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub

    Private Sub ReportsToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs)
        ' The menu action runs the conversion report, just as BalancingReportToolStripMenuItem
        ' does.
        CreateConversionReport()
    End Sub

    Private Sub radSrc_CheckedChanged(sender As System.Object, e As System.EventArgs)

    End Sub

    Private Sub ViewConversionLogToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs)
        ' Using disposes the log form once its modal dialog closes. Only the server and database
        ' names are passed in.
        Using lf As New Conversions.frmLog With {.ServerName = txtDestSql.Text, .DatabaseName = txtDestDatabase.Text}
            lf.ShowDialog()
        End Using
    End Sub


    Private Sub txtDate_Leave(sender As System.Object, e As System.EventArgs)
        ' The box keeps whatever AutoFormatDate returns for the typed text.
        txtDate.Text = AutoFormatDate(txtDate.Text)
    End Sub

    Private Sub txtDate_TextChanged(sender As System.Object, e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Like ViewConversionLogToolStripMenuItem_Click, but it also hands the form SharedConnection
    ''' and disposes the form with an explicit call.
    ''' </summary>
    Private Sub ViewConversionLogToolStripMenuItem1_Click(sender As System.Object, e As System.EventArgs)
        Dim lf As New Conversions.frmLog
        lf.ServerName = txtDestSql.Text
        lf.DatabaseName = txtDestDatabase.Text
        lf.con = SharedConnection
        lf.ShowDialog()
        lf.Dispose()
    End Sub

    ''' <summary>
    ''' The same OLE DB source test as CheckSourceToolStripMenuItem_Click, reached from a second
    ''' menu item.
    ''' </summary>
    Private Sub CheckSourceToolStripMenuItem1_Click(sender As System.Object, e As System.EventArgs)
        Dim strServer As String = txtSrcServer.Text
        Dim strDatabase As String = txtSrcData.Text
        Dim cn As String
        cn = "Provider=SQLOLEDB.1;Persist Security Info=False;Integrated Security=SSPI;Initial Catalog=[database];Data Source=[server];"
        cn = Replace(Replace(cn, "[database]", strDatabase), "[server]", strServer)
        Dim error1 As Boolean
        Dim sourceDB As New OleDbConnection
        sourceDB.ConnectionString = cn
        Try
            sourceDB.Open()
            sourceDB.Close()
        Catch exOleDB As Exception
            error1 = True
        End Try
        If error1 = True Then
            MessageBox.Show("Could not connect to database", "Database or server not found", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            MessageBox.Show("Successfully connected to database", "Connection successful", _
                MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    ''' <summary>
    ''' The same SqlClient destination test as CheckDestinationToolStripMenuItem_Click, reached from
    ''' a second menu item.
    ''' </summary>
    Private Sub CheckDestinationToolStripMenuItem1_Click(sender As System.Object, e As System.EventArgs)
        Dim strServer As String = txtDestSql.Text
        Dim strDatabase As String = txtDestDatabase.Text
        Dim cn As String
        cn = "Data Source=[server];Initial Catalog=[database];Integrated Security=SSPI;"
        cn = Replace(Replace(cn, "[database]", strDatabase), "[server]", strServer)
        Dim error1 As Boolean
        Dim destConn As New SqlConnection
        destConn.ConnectionString = cn
        Try
            destConn.Open()
            destConn.Close()
        Catch exSql As Exception
            error1 = True
        End Try
        If error1 = True Then
            MessageBox.Show("Could not connect to database", "Database or server not found", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            MessageBox.Show("Successfully connected to database", "Connection successful", _
MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
    End Sub

    Private Sub SaveServerSettingsToolStripMenuItem1_Click(sender As System.Object, e As System.EventArgs)
        SaveSettings()
    End Sub

    Private Sub BalancingReportToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs)
        CreateConversionReport()
    End Sub

    Private Sub ExitToolStripMenuItem1_Click(sender As System.Object, e As System.EventArgs)
        Me.Close()
    End Sub

    Private Sub btnFile_Click(sender As System.Object, e As System.EventArgs)
        If dlgFile.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' SafeFileName holds only the file name, so txtDataFile never holds the folder the
            ' user browsed in.
            txtDataFile.Text = dlgFile.SafeFileName
        End If
    End Sub

    ''' <summary>
    ''' Sets txtLogFolder, which every report builder above reads as its output path.
    ''' </summary>
    Private Sub btnLog_Click_1(sender As System.Object, e As System.EventArgs) Handles btnLog.Click
        If dlgFolder.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtLogFolder.Text = dlgFolder.SelectedPath
        End If
    End Sub

    ''' <summary>
    ''' Shares dlgFolder with the image and log buttons, and updates txtDestImages only when the
    ''' dialog returns OK.
    ''' </summary>
    Private Sub btnDestImage_Click(sender As System.Object, e As System.EventArgs) Handles btnDestImage.Click
        If dlgFolder.ShowDialog = Windows.Forms.DialogResult.OK Then
            txtDestImages.Text = dlgFolder.SelectedPath
        End If
    End Sub

    Private Sub DocCountReportToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs)
        CreateDocCountReport()
    End Sub

    Private Sub MarriageLicenseReportToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs)
        CreateMarriageLicenseReport()
    End Sub

    Private Sub TitlesReportToolStripMenuItem_Click(sender As Object, e As EventArgs)
        CreateTitlesReport()
    End Sub

    Private Sub miDocsWithoutImages_Click(sender As Object, e As EventArgs) Handles miDocsWithoutImages.Click
        ' Runs FindDocsWithoutImages, which blocks the form with a wait cursor until the search
        ' returns.
        FindDocsWithoutImages()
    End Sub

    Private Sub grpDest_Enter(sender As Object, e As EventArgs)

    End Sub

    Private Sub TabPage2_Click(sender As Object, e As EventArgs) Handles TabPage2.Click

    End Sub

    Private Sub Label8_Click(sender As Object, e As EventArgs)

    End Sub

    Private Sub chkSearch_CheckedChanged(sender As Object, e As EventArgs)

    End Sub

    Private Sub radTxt_CheckedChanged(sender As Object, e As EventArgs) Handles radTxt.CheckedChanged

    End Sub

    Private Sub chkLisPendenUpdates_CheckedChanged(sender As Object, e As EventArgs)

    End Sub

    Private Sub chkLisPendenNames_CheckedChanged(sender As Object, e As EventArgs)

    End Sub

    Private Sub chkLisPendenDocs_CheckedChanged(sender As Object, e As EventArgs)

    End Sub
End Class
