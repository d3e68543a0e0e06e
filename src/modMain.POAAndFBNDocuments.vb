Option Strict Off
Option Explicit On

Imports System.Deployment.Application
Imports ConversionStorage.DataController
Imports ConversionStorage.Domain

Partial Module modMain

    'Fields from Power of Attorney Instrument and Deed tables
    ''' <summary>
    ''' Data harvested from the Deed and Power of Attorney Instrument Tables
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ProcessPOADocumentRecords(dataReader As Object,
                                         sqlDestConnection As SqlClient.SqlConnection,
                                         deedDataReader As Object,
                                         cmdDest As SqlClient.SqlCommand,
                                         status As Status,
                                         logsList As List(Of ConversionLog),
                                         instMap As Dictionary(Of String, String))
        ' Each call handles one POA row. The deed reader supplies the missing instrument code, the
        ' filed date and always the record time. Any exception skips the insert and writes a
        ' single exception log.
        Dim documentsValidator As New DocumentsValidator()
        Dim newDocumentRecordID As Integer
        Dim log As New ConversionLog() With {
            .DocNumber = "Unknown",
            .ConversionSection = ConversionSections.Documents.ToString
        }
        Dim document As Document
        Dim instrumentCode As String = String.Empty
        Dim instTypeCode As String = String.Empty
        Dim instTypeID As Integer = 0
        Dim documentNumber As String = "Unknown"
        Dim filedDate As String
        Dim recordTime As String
        Dim filedDateTime As String
        Dim recordDateTime As Date
        Dim departmentID As Integer

        Try
            'DOCUMENT NUMBER
            documentNumber = "Unknown"
            ' With no document number field configured, the number stays "Unknown" and is used
            ' that way in status, keys and logs.
            If Not String.IsNullOrEmpty(sDocNumberField) Then
                documentNumber = GetDataField(dataReader, sDocNumberField)
                If String.IsNullOrEmpty(documentNumber) Then
                    documentNumber = "Unknown"
                End If
                log.DocNumber = documentNumber
                'do cleaning
                documentNumber = cleanText(documentNumber, logsList, log)
            End If
            'this is probably redundant (but harmless) to setDocNumberID since doc number is assigned solely in this
            'this routine and is guaranteed to be set before attempting to validation
            documentsValidator.setDocNumber(documentNumber)
            status.UpdateStatus("Processing POA doc " & documentNumber)
            ' Cleaned numbers that still hold a space abort this record through the outer Catch,
            ' so nothing is inserted for it.
            If documentNumber.Contains(" ") Then
                Throw New DataFormatException("Document Number has spaces in it so we know we need to fix them")
            End If

            'changed to look up the instrument type as DocInstCode (not descriptor)
            instrumentCode = cleanText(GetDataField(dataReader, docInstCodeField), logsList, log)
            ' A result of 0 means the code was not found. The lookup tries the POA row's code,
            ' then the deed row's code, then POA_DEFAULT_TYPE.
            instTypeID = GetInstIDByCode(sqlDestConnection, instrumentCode)
            If instTypeID = 0 Then
                instrumentCode = GetDataField(deedDataReader, docInstCodeField)
                instrumentCode = cleanText(instrumentCode, logsList, log)
                instTypeID = GetInstIDByCode(sqlDestConnection, instrumentCode)
                If instTypeID = 0 Then
                    'we have a POA but that does not have any POA code, and does not exist in the deed table.
                    'set it to default POA code
                    instrumentCode = POA_DEFAULT_TYPE
                    instTypeID = GetInstIDByCode(sqlDestConnection, instrumentCode)
                End If
            End If

            documentsValidator.setInstrumentCode(sqlDestConnection, instrumentCode, logsList, log)

            'get the Department. For deeds and mortgages, it is always 1 (Real Estate).
            departmentID = 1

            documentsValidator.setDepartmentID(departmentID)

            'FILED DATE AND TIME -- Have to combine filed date and time, then parse and handle invalid dates
            filedDate = GetDataField(dataReader, filedDateField)
            ' An empty filed date on the POA row is taken from the deed row instead.
            If String.IsNullOrEmpty(filedDate) Then
                filedDate = GetDataField(deedDataReader, filedDateField)
            End If
            recordTime = GetDataField(deedDataReader, recordTimeField)
            filedDateTime = getFileDateTime(filedDate, recordTime, documentNumber)
            recordDateTime = Nothing
            Try
                If Not String.IsNullOrEmpty(filedDateTime) Then

                    ' The time format is used only when a record time exists. Otherwise the
                    ' default parse of the date string applies.
                    If Not String.IsNullOrEmpty(recordTime) Then
                        recordDateTime = ParseDateTime(filedDateTime, "RecDate", logsList, log, DATE_FORMAT_TIME1)
                    Else
                        recordDateTime = ParseDateTime(filedDateTime, "RecDate", logsList, log)
                    End If
                    documentsValidator.setRecordingDateTime(recordDateTime, DEFAULT_DATE, logsList, log)
                Else
                    'will log invalid date
                    documentsValidator.setRecordingDateTime(Nothing, DEFAULT_DATE, logsList, log)
                End If

            Catch ex As Exception
                'will log invalid date
                documentsValidator.setRecordingDateTime(Nothing, DEFAULT_DATE, logsList, log)
                ' Records 01/01/1800 as the value logged for a recording date that failed to
                ' parse, next to the raw filed date.
                logsList.Add(ConversionLogWriter.CreateLogEntry(log, "Invalid Rec Date", Nothing, "01/01/1800", filedDate, EventType.Invalid_Date))
            End Try

            'DOCUMENT DATE - will log invalid date and will convert to string in the DB converts back to date.
            documentsValidator.setDocumentDate(
                GetDataFieldAsDate(deedDataReader, documentDateField, logsList, log, ""), logsList, log)

            'CREATE DATE - will log invalid date
            documentsValidator.setCreateDateTime(
                GetDataFieldAsDateTime(dataReader, "CreateDate", logsList, log), logsList, log)

            'MOD DATE - will log invalid date
            documentsValidator.setLastModDateTime(
                GetDataFieldAsDateTime(dataReader, modifiedDateTimeField, logsList, log), logsList, log)

            'validate the document last
            'Create the doc object with all the data in it.
            document = documentsValidator.Validate(logsList)

            ' Insert into Document table.
            If (InsertDocRecord(sqlDestConnection, document) > 0) Then
                'document successfully inserted into db so increment document id
                newDocumentRecordID = GetNewRecordID(sqlDestConnection, "Documents")

                'Create and store conversion keys
                Dim convKey As New ConversionKey() With {
                    .DocID = newDocumentRecordID,
                    .DocumentID = documentNumber,
                    .Department = departmentID.ToString(),
                    .AttachmentID = POA_KEY}
                ' Links the new Documents ID to the cleaned source number, with POA_KEY as
                ' AttachmentID.
                ConversionKeyProvider.StoreConversionKey(convKey)

                ' Stored only after a successful insert, because it needs the new record ID.
                Dim docinstrument As DocumentInstrument = documentsValidator.ValidateDocInstrument(newDocumentRecordID)
                DocumentInstruments.StoreDocumentInstrument(docinstrument)

                'insert event_04 logs (New record)
                InsertEventLogs(sqlDestConnection, newDocumentRecordID, log.DocNumber)
            End If

            ' Runs only when nothing threw. If the insert returned 0 rows, newDocumentRecordID is
            ' still 0 and the logs are stored against 0. The list is cleared so the next record
            ' starts empty.
            If logsList.Any Then
                For Each conlog In logsList
                    conlog.DocID = newDocumentRecordID
                Next
                'write all logs to db
                ConversionLogProvider.StoreConversionLogs(logsList)
                'clear the list for use on next document
                logsList.Clear()

            End If

        Catch ex As Exception
            'this is a bad 'un so report it and write any log records
            StoreLogs(logsList, 0)
            WriteConversionLog(0, log.DocNumber, instTypeCode, instrumentCode, ex.Message,
                               If(ex.InnerException IsNot Nothing, ex.InnerException.ToString(), String.Empty),
                               "Exception occurred creating POA document record",
                               ConversionSections.Documents.ToString(),
                               EventType.Exception.ToString())
            'no need to capture field info. field info is already captured with the log entries cached in logsList

        End Try
    End Sub

    Public Sub ConvertFBNDocuments(ByVal conSrc As Object, ByVal sqlDestConnection As SqlClient.SqlConnection)
        Dim sqlDestCmd As New SqlClient.SqlCommand()
        Dim status As Status
        Dim logsList As New List(Of ConversionLog)
        Dim log As New ConversionLog()

        Dim cmd, cmdCount, dataAdapter
        Dim ds As New DataTable
        Dim strTable As String = String.Empty
        Dim strSelect As String
        Dim fbnDataReader As Odbc.OdbcDataReader
        Dim totalRowCount As Integer = 0

        cmd = New Odbc.OdbcCommand
        cmdCount = New Odbc.OdbcCommand
        dataAdapter = New Odbc.OdbcDataAdapter

        cmd.Connection = conSrc
        cmdCount.Connection = conSrc
        sqlDestCmd.Connection = sqlDestConnection

        ' Passed through as Nothing because source and destination instrument codes match.
        Dim instMap As Dictionary(Of String, String) = Nothing   'not set up since instrument codes are identical

        strTable = fbnDocumentsTable
        ' The table name is concatenated into the query, so fbnDocumentsTable must be set before
        ' this runs.
        strSelect = "SELECT * FROM " & strTable

        cmd.CommandText = strSelect


        ' Network-deployed runs or an unchecked data table box only count rows. Otherwise the
        ' whole table is loaded just to get the count, and the reader then queries it again.
        If ApplicationDeployment.IsNetworkDeployed Or Not frmMain.chkDataTable.Checked Then
            cmdCount.CommandText = "SELECT COUNT(*) FROM " & strTable
            ' Appending "" lets Val turn a null count into 0.
            totalRowCount = Val(cmdCount.ExecuteScalar & "")
        Else
            dataAdapter.SelectCommand = cmd
            ' A timeout of 0 removes the limit for the full table load.
            dataAdapter.SelectCommand.CommandTimeout = 0
            dataAdapter.Fill(ds)
            totalRowCount = ds.Rows.Count
        End If

        status = New Status(totalRowCount)
        fbnDataReader = cmd.executeReader

        ' Cancel is checked only between rows, so a row already being processed always finishes.
        Do While fbnDataReader.Read() And Not frmMain.CheckBoxCancel.Checked
            status.incrementCount()
            ProcessFBNDocumentRecords(fbnDataReader, sqlDestConnection, sqlDestCmd, status, logsList, instMap)
        Loop
        fbnDataReader.Close()

        'clean up
        sqlDestCmd.Dispose()
        cmd.Dispose()
        cmdCount.Dispose()

    End Sub


End Module
