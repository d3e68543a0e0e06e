' Copies lis pendens related-document references from an ODBC source into the destination store,
' and renames or splits source TIFF images into per-page files under a destination folder tree.
' The two ODBC-driven routines first count their rows to size a Status progress object. The count
' comes from a COUNT(*) query or from filling a DataTable, depending on deployment and a form
' checkbox. They then stream the same query through a data reader and hand each row to a per-row
' routine until the rows end or the cancel checkbox is ticked. SplitImages walks the source tree
' twice: getFileCount totals files into the module-level totalFileCount, then ForEachFileAndFolder
' mirrors the folders and passes each file to copySplitImages. Folder paths, the copy/move choice
' and the cancel flag are read straight from frmMain, so these routines depend on that form's
' current state.
Imports System.Deployment.Application
Imports System.IO
Imports ConversionStorage
Imports ConversionStorage.DataController
Imports ConversionStorage.Domain
Imports System.Linq
Imports Microsoft.VisualBasic.FileIO
Imports System.Data.SqlClient
Imports System.Data.Odbc

Partial Module modMain

    ''' <summary>
    ''' conSrc is late-bound and must be an open ODBC connection. Only rows with an original or a
    ''' releasing doc number greater than the empty string are read, so rows where both are empty or
    ''' NULL are skipped.
    ''' </summary>
    Public Sub ConvertLisPendenRelatedDocs(conSrc As Object, sqlDestConnection As SqlClient.SqlConnection)
        Dim odTotalCount As Object = New OdbcCommand
        Dim dt As New DataTable
        Dim sqlCmd As New SqlClient.SqlCommand

        Dim currentSelect As String = String.Empty
        Dim rowCount As Integer = 0
        Dim odQuery As Object = New OdbcCommand
        Dim odAdapter As Object = New OdbcDataAdapter
        Dim dbLisPendens As OdbcDataReader
        Dim sSQL As String

        currentSelect = lisPendenDocumentsTable
        odQuery.Connection = conSrc
        odTotalCount.Connection = conSrc
        sqlCmd.Connection = sqlDestConnection
        ' get count and a few bookkeeping things out of the way

        sSQL = "SELECT * FROM " & lisPendenDocumentsTable & " WHERE OriginalDocNum > '' or ReleasingDocNum > '' "

        odQuery.CommandText = sSQL
        'count rows
        If ApplicationDeployment.IsNetworkDeployed Or Not frmMain.chkDataTable.Checked Then
            odTotalCount.CommandText = "SELECT COUNT(*) FROM " + lisPendenDocumentsTable & " WHERE OriginalDocNum > ''  or ReleasingDocNum > '' "
            ' Appending "" before Val turns a Nothing result into an empty string, which Val reads
            ' as 0.
            rowCount = Val(odTotalCount.ExecuteScalar & "")
        Else
            odAdapter.SelectCommand = odQuery
            ' A CommandTimeout of 0 lets the fill run without a time limit. The filled table is
            ' used only for its row count and is not read again.
            odAdapter.SelectCommand.CommandTimeout = 0
            odAdapter.Fill(dt)
            rowCount = dt.Rows.Count
        End If

        Dim stat As New Status(rowCount)

        dbLisPendens = CType(odQuery.executeReader, OdbcDataReader)
        ' The reader runs the query again. Because And does not short-circuit, Read is still
        ' called after cancel is ticked, but that row is not processed.
        Do While dbLisPendens.Read And Not frmMain.CheckBoxCancel.Checked
            stat.incrementCount()
            'then call our function to process the row.
            ProcessLisPendenRelatedDocs(dbLisPendens, sqlDestConnection, stat)

        Loop
        dbLisPendens.Close()
        sqlCmd.Dispose()
        odQuery.Dispose()
    End Sub
    ''' <summary>
    ''' Resolves one source row's lis pendens document in the destination, then stores a
    ''' related-document record for each non-empty original and releasing doc number. A failure
    ''' anywhere becomes one exception log entry, and the log list is stored at the end.
    ''' </summary>
    Public Sub ProcessLisPendenRelatedDocs(dataReader As Object, sqlDestconnection As SqlClient.SqlConnection, status As Status)
        Dim log As New List(Of ConversionStorage.Domain.ConversionLog)
        Dim documentID As Integer = 0
        Dim sDocNumber As String = ""
        Dim relatedDocNumber As String = ""
        Dim relatedDocID As Integer = 0
        Dim bIsRecorded As Boolean = False


        Try

            sDocNumber = GlobalMethods.GetDataField(dataReader, sDocNumberField)

            status.UpdateStatus("Converting Lis Penedn Related for doc# " & sDocNumber, False)

            ' A result of 0 or less means the lis pendens document was not converted, so no
            ' related records are written and the row's numbers go to the text log.
            documentID = GlobalMethods.GetKeyIdWithAttachment(sqlDestconnection, sDocNumber, LIS_PENDEN_KEY)
            If documentID > 0 Then
                relatedDocNumber = GlobalMethods.GetDataField(dataReader, sOrigDocNumberField)
                If Not String.IsNullOrEmpty(relatedDocNumber) Then
                    Dim validator As New RelatedDocsValidator
                    validator.setDocID(documentID)

                    relatedDocNumber = GlobalMethods.GetDataField(dataReader, sOrigDocNumberField)

                    ' The validator builds the RelatedDocument for documentID, and its possibly
                    ' normalised number is the first one looked up in the destination.
                    validator.setRelatedDocNumber(relatedDocNumber, True, log, Nothing)
                    Dim relatedDocument As New ConversionStorage.Domain.RelatedDocument
                    relatedDocument = validator.Validate()
                    relatedDocID = GlobalMethods.GetKeyId(sqlDestconnection, relatedDocument.RelatedDocNumber)
                    ' When no match is found, a raw number longer than 10 characters is retried
                    ' with every "-00" shortened to "-0". For example, "2001-0012345" is retried
                    ' as "2001-012345".
                    If relatedDocID = 0 And (Len(relatedDocNumber) > 10) Then
                        If relatedDocNumber.Contains("-00") Then
                            relatedDocID = GlobalMethods.GetKeyId(sqlDestconnection, relatedDocNumber.Replace("-00", "-0"))
                        End If
                    End If
                    ' On a match the record points to the destination document by key and its
                    ' number text is cleared. Otherwise the validated number is stored as text.
                    If relatedDocID > 0 Then
                        relatedDocument.RelatedDocID = relatedDocID
                        relatedDocument.RelatedDocNumber = String.Empty
                    End If
                    ConversionStorage.DataController.relatedDocs.StoreRelatedDoc(relatedDocument)
                End If

                ' Same steps as the original-number block. relatedDocID still holds that block's
                ' value here, but it is overwritten at the lookup before it is tested.
                relatedDocNumber = GlobalMethods.GetDataField(dataReader, sReleasingDocNumberField)
                If Not String.IsNullOrEmpty(relatedDocNumber) Then
                    Dim validator As New RelatedDocsValidator
                    validator.setDocID(documentID)
                    relatedDocNumber = GlobalMethods.GetDataField(dataReader, sReleasingDocNumberField)

                    validator.setRelatedDocNumber(relatedDocNumber, True, log, Nothing)
                    Dim relatedDocument As New ConversionStorage.Domain.RelatedDocument
                    relatedDocument = validator.Validate()
                    relatedDocID = GlobalMethods.GetKeyId(sqlDestconnection, relatedDocument.RelatedDocNumber)
                    If relatedDocID = 0 And (Len(relatedDocNumber) > 10) Then
                        If relatedDocNumber.Contains("-00") Then
                            relatedDocID = GlobalMethods.GetKeyId(sqlDestconnection, relatedDocNumber.Replace("-00", "-0"))
                        End If
                    End If
                    If relatedDocID > 0 Then
                        relatedDocument.RelatedDocID = relatedDocID
                        relatedDocument.RelatedDocNumber = String.Empty
                    End If
                    ConversionStorage.DataController.relatedDocs.StoreRelatedDoc(relatedDocument)
                End If
            Else
                frmMain.WriteLogEntry("Lis Penden Legal Not Converted, doc# not found: " & sDocNumber & " Orig Doc#: " &
          GlobalMethods.GetDataField(dataReader, sOrigDocNumberField) & " Releasing Doc#: " &
           GlobalMethods.GetDataField(dataReader, sReleasingDocNumberField))

            End If

        Catch ex As Exception
            ' relatedDocNumber holds whichever number was read last, so the entry shows the
            ' original or the releasing number depending on where the failure happened.
            log.Add(New ConversionStorage.Domain.ConversionLog With {.DocID = documentID, .DocNumber = sDocNumber, .OriginalValue = relatedDocNumber, .NewValue = String.Empty, .[Exception] = ex.Message, .InnerException = String.Empty, .Comment = "Exception occurred writing Deed Related record", .ConversionSection = GlobalMethods.ConversionSections.Related.ToString(), .Type = GlobalMethods.EventType.Exception.ToString()})
        End Try
        ' Entries the validator may add to the list passed to setRelatedDocNumber are stored
        ' together with any exception entry, once per row.
        If log.Any() Then
            ConversionStorage.DataController.ConversionLogProvider.StoreConversionLogs(log)
            log.Clear()
        End If

    End Sub

    '    Convert Source *.tif Names
    'to Target *_0001.tif Fomat

    Public Sub SplitImages()
        ' Both folder paths get a trailing backslash so that cutting the source prefix off a
        ' subfolder path leaves a relative path with no leading separator. An empty text box stays
        ' empty.
        Dim strDestFolder As String
        Dim strSourceFolder As String = frmMain.txtSrcImages.Text & String.Empty
        If Not String.IsNullOrEmpty(strSourceFolder) Then
            If Not strSourceFolder.EndsWith("\") Then
                strSourceFolder = strSourceFolder & "\"
            End If
        End If

        strDestFolder = frmMain.txtDestImages.Text & String.Empty
        If Not String.IsNullOrEmpty(strDestFolder) Then
            If Not strDestFolder.EndsWith("\") Then
                strDestFolder = strDestFolder & "\"
            End If
        End If

        ' These counters are module-level, so they are reset before each run. Otherwise a second
        ' run would add to the first run's total.
        filesProcessed = 0
        totalFileCount = 0
        'get count of folders/files for status bar
        getFileCount(strSourceFolder)
        Dim stat As New Status(totalFileCount)
        ForEachFileAndFolder(strSourceFolder, strDestFolder, strSourceFolder, stat)

    End Sub

#Region "RecurseDirectory"

    ''' <summary>
    ''' Counts files depth-first with the same traversal as ForEachFileAndFolder, so the progress
    ''' total matches the files that will be listed.
    ''' </summary>
    Public Sub getFileCount(ByVal folderBeingProcessed As String)
        If IO.Directory.Exists(folderBeingProcessed) And Not frmMain.CheckBoxCancel.Checked Then
            Dim subDirs() As String
            Try
                subDirs = IO.Directory.GetDirectories(folderBeingProcessed)
                For i = 0 To subDirs.Length - 1
                    Dim subDirectory As String = subDirs(i)
                    getFileCount(subDirectory)
                Next
            Catch ex As UnauthorizedAccessException
                ' An access failure while listing subfolders, or one raised from a deeper folder's
                ' file listing, ends this folder's subfolder loop. The folder's own files are
                ' still counted.
                Trace.TraceWarning(ex.Message)
            End Try
            For Each fileName As String In IO.Directory.GetFiles(folderBeingProcessed)
                If System.IO.File.Exists(fileName) Then
                    totalFileCount += 1
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Subfolders are handled before the current folder's files, so the deepest folders are
    ''' finished first.
    ''' </summary>
    Public Sub ForEachFileAndFolder(ByVal sSourceFolder As String, ByVal sDestFolder As String, ByVal folderBeingProcessed As String, ByRef status As Status)
        If IO.Directory.Exists(folderBeingProcessed) And Not frmMain.CheckBoxCancel.Checked Then
            Dim subDirs() As String
            Try
                subDirs = IO.Directory.GetDirectories(folderBeingProcessed)
                For i = 0 To subDirs.Length - 1
                    Dim subDirectory As String = subDirs(i)
                    ForEachFileAndFolder(sSourceFolder, sDestFolder, subDirectory, status)
                Next
            Catch ex As UnauthorizedAccessException
                Trace.TraceWarning(ex.Message)
            End Try
            Dim sDestFile As String
            Dim sFolderPortion As String = ""
            ' With source "C:\src\" and folder "C:\src\a\b", the portion is "a\b" and the
            ' destination becomes destFolder & "a\b". The top folder maps to the destination
            ' folder itself.
            If sSourceFolder <> folderBeingProcessed Then sFolderPortion = folderBeingProcessed.Substring(Len(sSourceFolder))
            Dim sDestFolderPath As String = sDestFolder & sFolderPortion
            If Not System.IO.Directory.Exists(sDestFolderPath) Then
                Call System.IO.Directory.CreateDirectory(sDestFolderPath)
            End If
            Dim copyType As GlobalMethods.CopyOrMoveImage
            If frmMain.radMove.Checked Then
                copyType = GlobalMethods.CopyOrMoveImage.Move
            ElseIf frmMain.radCopySkip.Checked Then
                copyType = GlobalMethods.CopyOrMoveImage.CopySkip
            Else
                copyType = GlobalMethods.CopyOrMoveImage.CopyOverwrite
            End If

            For Each fileName As String In IO.Directory.GetFiles(folderBeingProcessed)
                status.incrementCount()
                If System.IO.File.Exists(fileName) Then
                    ' The prefix is cut by the raw text box length, not the normalised path. For
                    ' text "C:\src" and folder "C:\src\a", this shows "\a".
                    status.UpdateStatus("Splitting Images " & folderBeingProcessed.Substring(Len(frmMain.txtSrcImages.Text)) & " ", True)

                    'Check if tif has only 1 page, if not, Split & renumber tif pages, copy each tif image to destination folder and delete original file
                    frmMain.WriteLogEntry("processing file ... " & fileName.Substring(Len(frmMain.txtSrcImages.Text)))
                    ' Flushing writes the file name to the log before the image is opened, so the
                    ' log shows which file was being handled if the split fails.
                    GlobalMethods.mLogFileStreamWriter.Flush()

                    ' The image is opened only to count its pages and is disposed at once. It is
                    ' read from a copy in memory (Image.FromFile would keep the file locked), so the
                    ' split and the move below find it unlocked. A file that is no image is logged
                    ' and left where it is.
                    Dim pgcount As Integer
                    Try
                        Dim img As System.Drawing.Bitmap = CType(System.Drawing.Image.FromStream(New MemoryStream(File.ReadAllBytes(fileName))), System.Drawing.Bitmap)
                        pgcount = img.GetFrameCount(Drawing.Imaging.FrameDimension.Page)
                        img.Dispose()
                    Catch ex As Exception
                        frmMain.WriteLogEntry("could not open file " & fileName & ". Unable to split image.")
                        Continue For
                    End Try
                    'Get filename without _0001 suffix
                    Dim tifRoot As String = Path.GetFileName(fileName)
                    ' For example, "C:\src\a\123.tif" gives "123", and "C:\src\a\123" gives "123".
                    tifRoot = Path.GetFileNameWithoutExtension(tifRoot)
                    ' The split writes page files into the source folder, and the loop then moves
                    ' each one to the destination whatever copy type was chosen. The original
                    ' multi-page file is left where it is.
                    If pgcount > 1 Then
                        Dim tifUtil As New ZENRATORImaging.TIFFUtility
                        tifUtil.SplitMultiPageTiff(fileName, tifRoot, 1, folderBeingProcessed)

                        For j As Integer = 1 To pgcount
                            ' Page numbers are zero-padded to four digits, so page 3 of "123"
                            ' becomes "123_0003.tif". Page numbers above 9999 would get five
                            ' digits.
                            Dim newTifName As String = tifRoot & "_" & j.ToString.PadLeft(4, "0"c) & ".tif"

                            copySplitImages(folderBeingProcessed & "\" & newTifName, sDestFolderPath & "\" & newTifName, GlobalMethods.CopyOrMoveImage.Move)
                        Next
                    Else
                        ' A single-page image keeps the chosen copy type and only gains the
                        ' suffix, so "123.tif" becomes "123_0001.tif".
                        Dim newTifName As String = tifRoot & "_" & "0001.tif"
                        'Move multi page 1 page tif to dest folder
                        copySplitImages(fileName, sDestFolderPath & "\" & newTifName, copyType)
                    End If

                End If
            Next

        End If
    End Sub

    ''' <summary>
    ''' A missing source file is ignored without logging. That covers a split page name that was
    ''' never written.
    ''' </summary>
    Public Sub copySplitImages(sourceFile As String, destFile As String, copyMoveType As GlobalMethods.CopyOrMoveImage)
        If File.Exists(sourceFile) Then
            If copyMoveType = GlobalMethods.CopyOrMoveImage.Move Then
                Try
                    ' File.Move throws if the destination already exists. In that case the error
                    ' is logged and the source stays in place.
                    File.Move(sourceFile, destFile)
                Catch ex As Exception 'Throws excpetion if dest File already exists or the move fails
                    frmMain.WriteLogEntry(destFile & " image file not moved: " & ex.Message)
                End Try

            ElseIf copyMoveType = GlobalMethods.CopyOrMoveImage.CopySkip Then
                Try
                    ' With overwrite set to False, an existing destination is kept and the skip is
                    ' logged as a failed copy.
                    File.Copy(sourceFile, destFile, False)
                Catch ex As Exception 'Throws excpetion if dest File already exists or the copy fails
                    frmMain.WriteLogEntry(destFile & " image file not copied: " & ex.Message)
                End Try
            Else
                ' Both branches copy with overwrite, so the destination is replaced whether or not
                ' it exists.
                Try
                    If File.Exists(destFile) Then
                        File.Copy(sourceFile, destFile, True)
                    Else
                        File.Copy(sourceFile, destFile, True)
                    End If
                Catch ex As Exception 'Throws excpetion if the copy fails
                    frmMain.WriteLogEntry(destFile & " image file not copied: " & ex.Message)
                End Try
            End If

        End If
    End Sub


#End Region

#Region "Process Images"
    ''' <summary>
    ''' Streams every image row from the source and passes each kept row to ProcessImages with the
    ''' shared SQL command, the normalised source folder, the destination image path and the chosen
    ''' copy/move type.
    ''' </summary>
    Public Sub ConvertImages(conSrc As Object, sqlDestConnection As SqlClient.SqlConnection)
        Dim odTotalCount As Object = New OdbcCommand
        Dim dt As New DataTable
        Dim sqlCmd As New SqlClient.SqlCommand
        Dim currentSelect As String = String.Empty
        Dim imageDeptList As String = frmMain.cboDeptImageList.Text

        Dim rowCount As Integer = 0
        Dim log As New List(Of ConversionStorage.Domain.ConversionLog)
        Dim odQuery As Object = New OdbcCommand
        Dim odAdapter As Object = New OdbcDataAdapter
        Dim sResourcePath As String
        Dim sSQL As String
        odQuery.Connection = conSrc
        odTotalCount.Connection = conSrc

        sqlCmd.Connection = sqlDestConnection
        ' Clears the module-wide warning flag so that warnings from an earlier run do not carry
        ' over.
        GlobalMethods.mWarning = False

        Dim strSourceFolder As String = frmMain.txtSrcImages.Text & String.Empty
        If Not String.IsNullOrEmpty(strSourceFolder) Then
            If Not strSourceFolder.EndsWith("\") Then
                strSourceFolder = strSourceFolder & "\"
            End If
        End If

        Dim copyMoveType As GlobalMethods.CopyOrMoveImage
        If frmMain.radMove.Checked Then
            copyMoveType = GlobalMethods.CopyOrMoveImage.Move
        ElseIf frmMain.radCopySkip.Checked Then
            copyMoveType = GlobalMethods.CopyOrMoveImage.CopySkip
        Else
            copyMoveType = GlobalMethods.CopyOrMoveImage.CopyOverwrite
        End If

        sSQL = "SELECT OptionValue FROM Options WHERE OptionKey = 'resource_path'"
        sqlCmd.CommandText = sSQL
        ' The destination image root is read from the Options table's resource_path value. If that
        ' value is missing, the concatenation leaves only "\Images\".
        sResourcePath = sqlCmd.ExecuteScalar & "\Images\"
        currentSelect = imagesTable

        sSQL = "SELECT * FROM " & imagesTable
        odQuery.CommandText = sSQL
        'count rows
        If ApplicationDeployment.IsNetworkDeployed Or Not frmMain.chkDataTable.Checked Then
            odTotalCount.CommandText = "SELECT COUNT(*) FROM " + imagesTable
            rowCount = Val(odTotalCount.ExecuteScalar & "")
        Else
            odAdapter.SelectCommand = odQuery
            odAdapter.SelectCommand.CommandTimeout = 0
            odAdapter.Fill(dt)
            rowCount = dt.Rows.Count
        End If


        Dim stat As New Status(rowCount)

        Dim documentNumber As String = ""
        Dim prevDocumentNumber As String = ""
        Dim instrumentCode As String = ""
        Dim prevInstrumentCode As String = ""

        Dim dbIndex As OdbcDataReader

        dbIndex = CType(odQuery.executeReader, OdbcDataReader)
        While dbIndex.Read And Not frmMain.CheckBoxCancel.Checked
            stat.incrementCount()
            stat.UpdateStatus("Converting Images for Doc " & GlobalMethods.GetDataField(dbIndex, sImageDocumentNumField), False)
            documentNumber = GlobalMethods.GetDataField(dbIndex, sImageDocumentNumField)
            instrumentCode = GlobalMethods.GetDataField(dbIndex, docInstCodeField)
            Dim instrumentDesc = GlobalMethods.GetDataField(dbIndex, docInstDescField)
            ' A row is skipped only when its code is RECDOC and its description is DD-214 or PLAT.
            ' RECDOC/PLAT is skipped, while any other code with PLAT is processed.
            If (instrumentDesc <> "DD-214" And instrumentDesc <> "PLAT") Or instrumentCode <> "RECDOC" Then
                ' Only consecutive rows are compared, and the query has no ORDER BY, so
                ' non-adjacent repeats are not logged. A duplicate is still processed.
                If documentNumber = prevDocumentNumber Then
                    frmMain.WriteLogEntry("Duplicate Doc# in Image data Doc#: " & documentNumber & " DocType: " & instrumentCode &
                                          " PrevDoc#: " & prevDocumentNumber & " PrevDocType: " & prevInstrumentCode)
                End If
                ProcessImages(dbIndex, sqlDestConnection, sqlCmd, strSourceFolder, sResourcePath, copyMoveType, log) '18 create new tiff names & rename & move Images
            End If
            ' The previous values are updated for skipped rows too, so a skipped row can be the
            ' one a later duplicate is compared against.
            prevDocumentNumber = documentNumber
            prevInstrumentCode = instrumentCode
        End While
        dbIndex.Close()
        odQuery.Dispose()
        sqlCmd.Dispose()
        odTotalCount.Dispose()
    End Sub

#End Region

End Module
