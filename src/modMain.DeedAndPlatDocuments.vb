' Migrates deed and plat records from an ODBC source table into the SQL Server destination, one
' reader row at a time. ConvertDeedDocuments and ConvertPlatDocuments share the same setup: they
' size a Status progress tracker from either a COUNT(*) query or a fully loaded DataTable, then
' stream the table with a data reader until it ends or the cancel box is checked. Deed rows go to
' ProcessDeedDocumentRecords unless they are MISC rows claimed by the POA, lis pendens or plat
' checks, while plat rows all go to ProcessPlatDocumentRecordsNotInDeeds. One logs list is shared
' across all rows, and ProcessDeedDocumentRecords stores and clears it after each row so entries
' carry that row's document ID.
Imports ConversionReview.DataControllers
Imports ConversionStorage
Imports ConversionStorage.DataController
Imports ConversionStorage.DataController.ConversionLogProvider
Imports ConversionStorage.Domain
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Deployment.Application
Imports EvteNia.GlobalMethods


Partial Module modMain

    ''' <summary>
    ''' Walks every row of deedDocumentsTable and decides, per row, which routine converts it; the
    ''' source connection must already be open, since both ODBC commands execute on it directly.
    ''' </summary>
    Public Sub ConvertDeedDocuments(ByVal conSrc As Object,
                                    ByVal sqlDestConnection As SqlConnection)
        Dim dt As New DataTable
        Dim documentCreateCmd As New SqlCommand
        Dim cmd As Object
        Dim cmdCount As Object
        Dim ad As Object
        Dim logs As New List(Of ConversionLog)
        Dim log As New ConversionLog
        Dim tableName As String = String.Empty
        Dim sqlSource As String
        Dim recordCount As Integer = 0
        cmd = New OdbcCommand
        cmdCount = New OdbcCommand
        ad = New OdbcDataAdapter

        cmd.Connection = conSrc
        cmdCount.Connection = conSrc
        documentCreateCmd.Connection = sqlDestConnection

        Dim instMap As Dictionary(Of String, String) = Nothing

        tableName = deedDocumentsTable

        '1. create and process documents
        sqlSource = "SELECT * FROM " & tableName
        cmd.CommandText = sqlSource
        ' The record count only feeds the progress tracker. Network-deployed builds, or runs with
        ' the data-table box unchecked, use a COUNT(*) query; otherwise the whole table is loaded
        ' into dt just to count its rows, with CommandTimeout 0 so the load never times out.
        ' Appending an empty string before Val turns a null count into 0.
        If ApplicationDeployment.IsNetworkDeployed = True Or Not frmMain.chkDataTable.Checked Then
            cmdCount.CommandText = "SELECT COUNT(*) FROM " & tableName
            recordCount = Val(cmdCount.ExecuteScalar & "")
        Else
            ad.SelectCommand = cmd
            ad.SelectCommand.CommandTimeout = 0
            ad.Fill(dt)
            recordCount = dt.Rows.Count
        End If

        Dim status As New Status(recordCount)

        ' The reader reuses cmd, so the SELECT * runs again here even when the DataTable branch
        ' already read the whole table once.
        Dim drc As OdbcDataReader = cmd.executeReader()

        ' Cancel is checked before each row is handled, so a run stops between rows rather than
        ' partway through one.
        While drc.Read() And Not frmMain.CheckBoxCancel.Checked
            status.incrementCount()

            Dim iDocNumber As String = GetDataField(drc, sDocNumberField)
            Dim deedModule As String = GetDataField(drc, deedModuleField)
            Dim instrumentCode As String = GetDataField(drc, docInstCodeField)

            ' Any row whose module is not MISC is converted directly as a deed.
            If Not deedModule.Equals("MISC") Then
                ProcessDeedDocumentRecords(drc, sqlDestConnection, documentCreateCmd, status, logs, instMap)
            Else
                ' An empty instrument code is only reported on the console; the row still goes
                ' through the checks below.
                If String.IsNullOrEmpty(instrumentCode) Then
                    Console.WriteLine(iDocNumber + " Null Doc Type")
                End If

                ' Inside this branch deedModule is always MISC, so each Or test is true whatever
                ' the instrument code holds. As a result, the POA, lis pendens and plat checks run
                ' in that order on every MISC row, and the first one that returns True ends work
                ' on the row. MISC rows whose code starts with DD-2 hit the empty branch and are
                ' passed over here.
                If (deedModule.Equals("MISC") And instrumentCode.StartsWith("DD-2")) Then

                ElseIf (deedModule.Equals("MISC") Or instrumentCode.Contains("POA")) And IsPOADocument(conSrc, sqlDestConnection, drc, status, iDocNumber) Then
                    Continue While
                ElseIf (deedModule.Equals("MISC") Or instrumentCode.Contains("LP")) And IsLisPendenDocument(conSrc, sqlDestConnection, drc, status, iDocNumber) Then
                    Continue While
                ElseIf (deedModule.Equals("MISC") And IsPlatDocument(conSrc, sqlDestConnection, drc, status, iDocNumber)) Then
                    Continue While
                Else
                    ' A MISC row that none of the checks claims falls back to normal deed
                    ' conversion.
                    ProcessDeedDocumentRecords(drc, sqlDestConnection, documentCreateCmd, status, logs, instMap)
                End If
            End If
        End While

        drc.Close()
        documentCreateCmd.Dispose()
        cmd.Dispose()
        cmdCount.Dispose()
    End Sub

    ''' <summary>
    ''' Builds and validates one Document from the current reader row, inserts it, then stores its
    ''' conversion key, instrument link, migration event and any logged entries. Any exception,
    ''' including the space check below, skips the rest of the row and is logged against document ID
    ''' 0; the caller's loop continues either way.
    ''' </summary>
    Public Sub ProcessDeedDocumentRecords(ByVal dataReader As Object,
                                          ByVal sqlDestConnection As SqlConnection,
                                          ByVal cmdDest As SqlCommand,
                                          ByVal status As Status,
                                          ByVal logsList As List(Of ConversionStorage.Domain.ConversionLog),
                                          ByVal instMap As Dictionary(Of String, String))

        Dim docValidator As New DocumentsValidator
        Dim newDocID As Integer

        Dim log As New ConversionLog With {.DocNumber = "Unknown", .ConversionSection = GlobalMethods.ConversionSections.Documents.ToString()}
        Dim sDocType As String = String.Empty

        Dim instCode As String = String.Empty
        Dim instID As Integer = 0

        Try

            Dim iDocNumber As String = "Unknown"

            ' log.DocNumber keeps the number before cleaning, so log entries show the source
            ' value; a missing or empty number becomes Unknown.
            If Not String.IsNullOrEmpty(sDocNumberField) Then
                iDocNumber = GlobalMethods.GetDataField(dataReader, sDocNumberField)
                If String.IsNullOrEmpty(iDocNumber) Then
                    iDocNumber = "Unknown"
                End If
                log.DocNumber = iDocNumber
                iDocNumber = cleaner.cleanText(iDocNumber, logsList, log)
            End If


            docValidator.setDocNumber(iDocNumber)

            status.UpdateStatus("Processing Deed doc# " & iDocNumber, False)
            ' Throwing here sends the row to the Catch block, so a number that still contains a
            ' space after cleaning is never inserted.
            If iDocNumber.Contains(" ") Then
                Throw New GlobalMethods.DataFormatException("Document Number has spaces in it so we know we need to fix them")
            End If

            instCode = cleaner.cleanText(GlobalMethods.GetDataField(dataReader, docInstCodeField), logsList, log)

            docValidator.setInstrumentCode(sqlDestConnection, instCode, logsList, log)
            instID = getInstIDByCode(sqlDestConnection, instCode)
            ' Every deed goes to department 1, and the same value is written into the conversion
            ' key below.
            Dim dept As Integer = 1
            docValidator.setDepartmentID(dept)
            Dim fileDate As String = GlobalMethods.GetDataField(dataReader, filedDateField)
            Dim fileTime As String = GlobalMethods.GetDataField(dataReader, recordTimeField)
            Dim strDate As String = getFileDateTime(fileDate, fileTime, iDocNumber)
            Dim recDateTime As Date = Date.MinValue
            ' When a time is present, getFileDateTime's string is replaced by the date and time
            ' joined with a space, so 03/14/2001 and 10:22 give 03/14/2001 10:22, parsed with
            ' DATE_FORMAT_TIME1. Without a time, getFileDateTime's result is parsed with no
            ' format. An empty string or any parse failure stores Date.MinValue, and only a
            ' failure adds an Invalid Rec Date entry.
            Try
                If Not String.IsNullOrEmpty(strDate) Then
                    If Not String.IsNullOrEmpty(fileTime) Then
                        strDate = fileDate + " " + fileTime
                        recDateTime = ParseDateTime(strDate, "RecDate", logsList, log, DATE_FORMAT_TIME1)
                    Else
                        recDateTime = ParseDateTime(strDate, "RecDate", logsList, log, "")
                    End If
                    docValidator.setRecordingDateTime(recDateTime, DEFAULT_DATE, logsList, log)
                Else
                    docValidator.setRecordingDateTime(Date.MinValue, DEFAULT_DATE, logsList, log)
                End If
            Catch dferecorddate As Exception
                docValidator.setRecordingDateTime(Date.MinValue, DEFAULT_DATE, logsList, log)
                logsList.Add(ConversionLogWriter.CreateLogEntry(log, "Invalid Rec Date", Nothing, "01/01/1800", strDate, GlobalMethods.EventType.Invalid_Date))
            End Try

            docValidator.setDocumentDate(GlobalMethods.GetDataFieldAsDate(dataReader, documentDateField, logsList, log, ""), logsList, log)
            docValidator.setCreateDateTime(GetdataFieldAsDateTime(dataReader, createDateTimeField, logsList, log), logsList, log)
            docValidator.setLastModDateTime(GetdataFieldAsDateTime(dataReader, modifiedDateTimeField, logsList, log), logsList, log)

            Dim doc As Document = docValidator.Validate(logsList)
            Dim docInstrument As DocumentInstrument

            status.UpdateStatus("Inserting new deed doc " & iDocNumber, False)
            ' The key, instrument and event records are written only when InsertDocRecord reports
            ' inserted rows; the new ID is then read back for the Documents table.
            If InsertDocRecord(sqlDestConnection, doc) > 0 Then
                newDocID = GlobalMethods.GetNewRecordID(sqlDestConnection, "Documents")

                Dim docLinkKey As String = GlobalMethods.GetDataField(dataReader, sDocLinkKeyField)
                Dim attachmentID As String = DEED_KEY
                ' The attachment type follows the cleaned instrument code: a code containing POA
                ' is keyed as POA, and every other code as deed.
                If instCode.Contains("POA") Then attachmentID = POA_KEY
                Dim key As New ConversionKey With {.DocID = newDocID,
                                                   .DocumentID = docLinkKey,
                                                   .Department = dept.ToString(),
                                                   .AttachmentID = attachmentID}
                ConversionKeyProvider.StoreConversionKey(key)
                docInstrument = docValidator.ValidateDocInstrument(newDocID)
                DocumentInstruments.StoreDocumentInstrument(docInstrument)
                GlobalMethods.InsertEventLogs(sqlDestConnection, newDocID, log.DocNumber, GlobalMethods.EventType.Migrated, 0)
            End If

            ' Entries are stamped with newDocID, which stays 0 when nothing was inserted. They are
            ' then stored and cleared, so the shared list is empty for the next row.
            If logsList.Any Then
                For Each conversionLog As ConversionLog In logsList
                    conversionLog.DocID = newDocID
                Next
                ConversionLogProvider.StoreConversionLogs(logsList)
                logsList.Clear()
            End If

        Catch ex As Exception
            ' sDocType is never assigned in this routine, so the exception entry always carries an
            ' empty document type.
            WriteConversionLog(0, log.DocNumber, sDocType, instCode, ex.Message, If(ex.InnerException IsNot Nothing, ex.InnerException.ToString, String.Empty), "Exception occurred creating deed document record", GlobalMethods.ConversionSections.Documents.ToString(), GlobalMethods.EventType.Exception.ToString())
            ' The record's entries are stored here too, or they would go out with the next record's ID.
            ConversionLogProvider.StoreConversionLogs(logsList)
            logsList.Clear()
        End Try

    End Sub

    ''' <summary>
    ''' Uses the same setup as ConvertDeedDocuments, but over platDocumentsTable and with no
    ''' routing: every row, until the end or a cancel, is handed to
    ''' ProcessPlatDocumentRecordsNotInDeeds with the shared logs list and a Nothing instMap.
    ''' </summary>
    Public Sub ConvertPlatDocuments(ByVal conSrc As Object,
                                     ByVal sqlDestConnection As SqlConnection)
        Dim dt As New DataTable
        Dim documentCreateCmd As New SqlCommand
        Dim cmd As Object
        Dim cmdCount As Object
        Dim ad As Object
        Dim logs As New List(Of ConversionStorage.Domain.ConversionLog)
        Dim log As New ConversionStorage.Domain.ConversionLog
        Dim tableName As String = String.Empty
        Dim sqlSource As String
        Dim recordCount As Integer = 0
        cmd = New OdbcCommand
        cmdCount = New OdbcCommand
        ad = New OdbcDataAdapter

        cmd.Connection = conSrc
        cmdCount.Connection = conSrc
        documentCreateCmd.Connection = sqlDestConnection

        Dim instMap As Dictionary(Of String, String) = Nothing

        tableName = platDocumentsTable

        '1. create and process documents
        sqlSource = "SELECT * FROM " & tableName
        cmd.CommandText = sqlSource
        ' As in the deed conversion, this count only sizes the progress tracker, and the DataTable
        ' branch reads the full table just to count it.
        If ApplicationDeployment.IsNetworkDeployed = True Or Not frmMain.chkDataTable.Checked Then
            cmdCount.CommandText = "SELECT COUNT(*) FROM " & tableName
            recordCount = Val(cmdCount.ExecuteScalar & "")
        Else
            ad.SelectCommand = cmd
            ad.SelectCommand.CommandTimeout = 0
            ad.Fill(dt)
            recordCount = dt.Rows.Count
        End If

        Dim status As New Status(recordCount)

        Dim drc As OdbcDataReader = cmd.executeReader()

        While drc.Read() And Not frmMain.CheckBoxCancel.Checked
            status.incrementCount()
            ProcessPlatDocumentRecordsNotInDeeds(drc, sqlDestConnection, status, documentCreateCmd, logs, instMap)
        End While

        drc.Close()
        documentCreateCmd.Dispose()
        cmd.Dispose()
        cmdCount.Dispose()
    End Sub

End Module
