' Attaches the image files named on one source row to a destination document as numbered page
' images. ProcessImages reads the row's document number, type code and semicolon-separated file
' list. It finds the destination DocID by trying document keys in an order set by the type code,
' and creates a ScanFile document when none matches. It then reads the stored number, department
' and record date back from Documents to build a dept\yyyy\MM\dd path. Each existing file is split
' per page if it is a multi-page TIFF, then validated and handed to SetAndMoveImages. The early
' exits return before StoreLogs runs.
Imports System.Data.SqlClient
Imports ConversionStorage.Domain
Imports System.IO
Imports EvteNia.GlobalMethods
Imports EvteNia.ZENRATORImaging

Partial Module modMain

#Region "Conversion Logic"
    ''' <summary>
    ''' dataReader is read only through GetDataField, and cmdDest has its CommandText overwritten
    ''' for each lookup. copyMoveType governs single-page files and whether a split original is
    ''' deleted; split pages are always moved.
    ''' </summary>
    Public Sub ProcessImages(ByVal dataReader As Object, ByVal sqlDestConnection As SqlConnection, ByVal cmdDest As SqlCommand, ByVal srcPath As String, ByVal destPath As String, ByVal copyMoveType As CopyOrMoveImage, ByVal logsList As List(Of ConversionLog))
        Dim sql As String = String.Empty
        ' Until DocID and DocNumber are set after the lookups, an exception is logged with
        ' whatever a new ConversionLog holds.
        Dim imageLog As New ConversionLog
        Dim invalidImages As List(Of Image) = New List(Of Image)
        Try
            ' The field names come from module-level settings, so which columns hold the number
            ' and type code is configured outside this method.
            Dim docNumber As String = GetDataField(dataReader, sImageDocumentNumField), docTypeCode As String = GetDataField(dataReader, docInstCodeField)
            Dim filedDocType As String = String.Empty
            Dim docImageFile As String = String.Empty

            ' An empty setting means no image column is configured, so docImageFile stays empty
            ' and the row is skipped by the check below.
            If Not String.IsNullOrEmpty(sImageFileField) Then
                docImageFile = GetDataField(dataReader, sImageFileField)
            End If
            'An empty sImageFileField field indicates no image.
            If String.IsNullOrEmpty(docImageFile) Then
                frmMain.WriteLogEntry("Doc#: " + docNumber + " DocType: " + docTypeCode + " No Image files to Convert " & GetDataField(dataReader, sImagelocationField) & "\" & docImageFile)
                Exit Sub
            End If
            ' Holds the DocID that was found; 0 means no match, and each branch below tries
            ' further keys or creates a record only while it is still 0.
            Dim result As Integer = 0

            'Check for invalid docNumbers
            If String.IsNullOrEmpty(docNumber) Then
                'Can't help ourselves; must skip this one but write out log entry
                frmMain.WriteLogEntry(docTypeCode + " No doc number no Images Not Converted " & GetDataField(dataReader, sImagelocationField) & "\" & docImageFile)
                Exit Sub
            End If
            ' Burial rows are matched on the Grantor value, not the document number. If none is
            ' found, a record is created and looked up again under the number with "BUR-" changed
            ' to "BURSF-", so "BUR-77" becomes "BURSF-77".
            If docTypeCode.Equals("BUR") Then
                docNumber = GetDataField(dataReader, "Grantor")
                result = GetKeyIdWithAttachment(sqlDestConnection, docNumber, BURIAL_KEY)
                If result = 0 Then
                    docNumber = GetDataField(dataReader, sImageDocumentNumField).replace("BUR-", "BURSF-")
                    CreateScanFileBurialDocumentRecords(dataReader, sqlDestConnection, cmdDest, logsList)
                    result = GetKeyIdWithAttachment(sqlDestConnection, docNumber, BURIAL_KEY)
                    frmMain.WriteLogEntry(docNumber + " " + docTypeCode + " No InHouse data document created from ScanFile Data")
                End If
            ElseIf docTypeCode.Equals("DD-214") Then
                result = GetKeyIdWithAttachment(sqlDestConnection, docNumber, DD_214_KEY)
                If result = 0 Then
                    CreateScanFileDD214DocumentRecords(dataReader, sqlDestConnection, cmdDest, logsList)
                    result = GetKeyIdWithAttachment(sqlDestConnection, docNumber, DD_214_KEY)
                    frmMain.WriteLogEntry(docNumber + " " + docTypeCode + " No InHouse data document created from ScanFile Data")
                End If
            ElseIf docTypeCode.Equals("FILEDDOC") Then
                ' A filed document is tried as a lien first and then as an FBN, under the number
                ' as given.
                result = GetKeyIdWithAttachment(sqlDestConnection, docNumber, LIEN_KEY)
                If result = 0 Then
                    result = GetKeyIdWithAttachment(sqlDestConnection, docNumber, FBN_KEY)
                End If
                If result = 0 Then
                    ' Strips trailing letters one at a time, and each strip inserts a zero after
                    ' every dash. For example, "TX-12AB" becomes "TX-012A" and then "TX-0012". A
                    ' number with no digits keeps its first character.
                    Dim lastLetter As String = docNumber.Substring(Len(docNumber) - 1)
                    While Not IsNumeric(lastLetter) And Len(docNumber) > 1
                        docNumber = docNumber.Substring(0, Len(docNumber) - 1)
                        If docNumber.Contains("-") Then
                            docNumber = docNumber.Replace("-", "-0")
                        End If
                        lastLetter = docNumber.Substring(Len(docNumber) - 1)
                    End While
                    ' Covers numbers with no dash: "TX012A" loses "A" and becomes "TX012", then
                    ' this gives "TX-12". A number already in the "TX-0012" form is left alone.
                    docNumber = docNumber.Replace("TX0", "TX-")
                    result = GetKeyIdWithAttachment(sqlDestConnection, docNumber, LIEN_KEY)
                    If result = 0 Then
                        result = GetKeyIdWithAttachment(sqlDestConnection, docNumber, FBN_KEY)
                    End If
                End If
                If result = 0 Then
                    ' The number here is the stripped form. "12345" becomes "FD-12345" before the
                    ' ScanFile filed-document lookup.
                    If Not docNumber.Contains("-") Then
                        docNumber = "FD-" + docNumber
                    End If
                    result = GetKeyIdWithAttachment(sqlDestConnection, docNumber, SCANFILE_FILED_DOC_KEY)
                    ' A match is kept as the result; the log entry only records that the number
                    ' already existed in ScanFile data.
                    If result > 0 Then
                        frmMain.WriteLogEntry(docNumber + " " + docTypeCode + " " & GetDataField(dataReader, "Grantor") & " Duplicate Doc# in ScanFile Filed Doc Data")
                    End If
                End If
                If result = 0 Then
                    ' Lookup after creation uses the FD-prefixed or stripped number built above.
                    CreateScanFileFiledDocument(dataReader, sqlDestConnection, cmdDest, logsList)
                    result = GetKeyIdWithAttachment(sqlDestConnection, docNumber, SCANFILE_FILED_DOC_KEY)
                    frmMain.WriteLogEntry(docNumber + " " + docTypeCode + " " & GetDataField(dataReader, "Grantor") & " No InHouse data document created from ScanFile Data")
                End If
            Else
                ' Keys are tried in the order deed, plat, POA, lis pendens, DD-214, ScanFile plat,
                ' ScanFile recorded document, and the first non-zero DocID wins.
                result = GetKeyIdWithAttachment(sqlDestConnection, docNumber, DEED_KEY)
                If result = 0 Then
                    result = GetKeyIdWithAttachment(sqlDestConnection, docNumber, PLAT_KEY)
                    If result = 0 Then
                        result = GetKeyIdWithAttachment(sqlDestConnection, docNumber, POA_KEY)
                        If result = 0 Then
                            result = GetKeyIdWithAttachment(sqlDestConnection, docNumber, LIS_PENDEN_KEY)
                            If result = 0 Then
                                result = GetKeyIdWithAttachment(sqlDestConnection, docNumber, DD_214_KEY)
                                If result = 0 Then
                                    result = GetKeyIdWithAttachment(sqlDestConnection, docNumber, SCANFILE_PLAT_KEY)
                                    If result = 0 Then
                                        result = GetKeyIdWithAttachment(sqlDestConnection, docNumber, SCANFILE_REC_DOC_KEY)
                                        If result = 0 Then
                                            If docTypeCode = "PLAT" Then
                                                ' The create call returns the number it used, and
                                                ' that number is looked up under the same key so the
                                                ' new DocID is found.
                                                docNumber = CreateScanFileRecordedDocument(SCANFILE_PLAT_KEY, dataReader, sqlDestConnection, cmdDest, logsList)
                                            Else
                                                docNumber = CreateScanFileRecordedDocument(SCANFILE_REC_DOC_KEY, dataReader, sqlDestConnection, cmdDest, logsList)
                                            End If
                                            If docTypeCode = "PLAT" Then
                                                result = GetKeyIdWithAttachment(sqlDestConnection, docNumber, SCANFILE_PLAT_KEY)
                                            Else
                                                result = GetKeyIdWithAttachment(sqlDestConnection, docNumber, SCANFILE_REC_DOC_KEY)
                                            End If
                                            frmMain.WriteLogEntry(docNumber + " " + docTypeCode + " " & GetDataField(dataReader, "DocDesc") & " No InHouse data document created from ScanFile Data")
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            imageLog.DocID = result
            imageLog.DocNumber = docNumber
            imageLog.ConversionSection = ConversionSections.Images.ToString()

            ' A blank number suppresses the log entry, but the row is still skipped.
            If result = 0 Then
                If Not String.IsNullOrEmpty(docNumber) Then
                    frmMain.WriteLogEntry(docTypeCode + " Images Not Converted because so source document found, key: " + docNumber)
                End If
                Exit Sub
            End If
            ' Page file names use the number stored for this DocID rather than the source-side
            ' variant, such as a grantor or stripped number.
            sql = "SELECT DocNumber FROM Documents WHERE DocID = " & result
            cmdDest.CommandText = sql
            docNumber = cmdDest.ExecuteScalar()

            Dim imageRoot As String = String.Empty
            If Not String.IsNullOrEmpty(sImagelocationField) Then
                imageRoot = GetDataField(dataReader, sImagelocationField)
                ' Cleaning gets logsList and imageLog, so any entries it adds are tied to this
                ' document.
                imageRoot = Cleaner.cleanText(imageRoot, logsList, imageLog)
            End If
            'These are used during copy and move images
            GetDataField(dataReader, sImagelocationField)
            ' srcPath is concatenated directly, so it must carry its own trailing separator; an
            ' empty location gives srcPath followed by a backslash.
            Dim realSrcPath As String = srcPath + imageRoot + "\"

            sql = "SELECT DepartmentID FROM Documents WHERE DocID = " & result
            cmdDest.CommandText = sql
            ' Appending "" turns a Nothing result into "", which Val reads as 0.
            Dim deptID As Integer = Val(cmdDest.ExecuteScalar & "")
            Dim deptName As String = GetDeptName(sqlDestConnection, deptID)
            Dim CreateDate As Date = GetRecordDate(sqlDestConnection, result).Value
            ' In the format string a backslash escapes the next character, so each doubled
            ' backslash emits one literal backslash, giving dept\year\month\day.
            Dim relativePath As String = deptName + "\" + Format(CreateDate, "yyyy\\MM\\dd")

            'This is a multi-valued field.
            Dim filenames() As String = docImageFile.Split(";")
            Dim filename As String = String.Empty
            For i As Integer = 1 To filenames.Length
                filename = filenames(i - 1)
                'Verify file exists
                If IO.File.Exists(realSrcPath + filename) Then
                    'Check if file is Multi-page tif
                    Dim bmp As Bitmap = CType(System.Drawing.Image.FromStream(New MemoryStream(File.ReadAllBytes(realSrcPath + filename))), Bitmap)
                    Dim iNumFrames As Integer = bmp.GetFrameCount(System.Drawing.Imaging.FrameDimension.Page)
                    'Split the file if it is a multi-page tiff
                    If iNumFrames > 1 Then
                        Dim tifU As TIFFUtility = New TIFFUtility
                        ' New pages are numbered after those already on the document: 3 existing
                        ' pages and a 4-frame TIFF give pages 4 to 7.
                        Dim pg As Integer = GetDocPages(sqlDestConnection, result) + 1
                        ' The bitmap was read from a copy in memory, so the file is not held
                        ' open; it is disposed here, before the split reads the file and the
                        ' original is deleted.
                        bmp.Dispose()
                        ' The split writes its page files into the same source folder, where the
                        ' loop below picks each one up.
                        tifU.SplitMultiPageTiff(realSrcPath + filename, docNumber, pg, realSrcPath)
                        For j = pg To pg + (iNumFrames - 1)
                            ' The name each page is stored under (the split's own files are
                            ' named docNumber_NNNN.tif). Page 12 gives "-0012.tif", and pages above
                            ' 9999 get five digits.
                            Dim imageFileName = docNumber + "-" + j.ToString.PadLeft(4, "0") + ".tif"
                            Dim validator As New ImagesValidator()
                            validator.setDocID(result)
                            validator.setFileName(imageFileName)
                            validator.setPageNumber(j)
                            validator.setRelativePath(relativePath)
                            Dim invalid As Image = New Image()
                            invalid = validator.Validate()
                            ' Only a non-Nothing result from Validate is moved here, whereas the
                            ' single-page branch passes the result on as it is.
                            If Not (IsNothing(invalid)) Then
                                ' The split numbered its files from pg, so page j is docNumber_j.
                                SetAndMoveImages(invalid, realSrcPath + docNumber + "_" + j.ToString.PadLeft(4, "0") + ".tif", destPath + relativePath, sqlDestConnection, CopyOrMoveImage.Move)
                            End If
                        Next
                        ' In copy mode the multi-page original stays in place, while its split
                        ' pages are always moved.
                        If copyMoveType = CopyOrMoveImage.Move Then
                            File.Delete(realSrcPath + filename)
                        End If
                    Else
                        bmp.Dispose()
                        ' The page count is read again for each file, so consecutive single-page
                        ' files get consecutive page numbers.
                        Dim NewPage As Integer = GetDocPages(sqlDestConnection, result) + 1
                        Dim imageFileName = docNumber + "-" + NewPage.ToString.PadLeft(4, "0") + ".tif"
                        Dim validator As New ImagesValidator()
                        validator.setFileName(imageFileName)
                        validator.setDocID(result)
                        validator.setPageNumber(NewPage)
                        validator.setRelativePath(relativePath)
                        Dim invalidImage As Image = New Image()
                        invalidImage = validator.Validate()
                        SetAndMoveImages(invalidImage, realSrcPath + filename, destPath + relativePath, sqlDestConnection, copyMoveType)

                    End If
                End If
            Next
        Catch ex As Exception
            ' Any failure ends the whole row, so files later in the list are not processed; the
            ' logs are still stored below.
            ConversionLogWriter.LogException(imageLog.DocID, imageLog.DocNumber, ConversionSections.Images, "Exception occurred converting images", ex, EventType.Exception)
        End Try
        ' The entries the image location's cleaning added belong to this document.
        StoreLogs(logsList, imageLog.DocID)
    End Sub

#End Region

End Module
