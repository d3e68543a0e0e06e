' Converts lien and burial records from a source database into documents in the destination SQL
' Server database. For a lien row, fields are read from the reader, checked through a
' DocumentsValidator, and inserted as one document. The conversion key, instrument link, legal
' description and migration event are then stored under the new document ID. The burial conversion
' runs one reader over the burial table, sizes a progress Status, and passes each row to the
' burial record routine with a running reference. A single log list is shared across the rows of a
' run and is emptied after each lien record.
Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports System.Deployment.Application

Partial Module modMain

    '************************************************************************************************
    'Table and field names needed for different section conversions
    '************************************************************************************************

    Public Sub ProcessLienDocumentRecords(ByVal dataReader As Object, sqlDestConnection As SqlConnection, cmdDest As SqlCommand, status As Status, logsList As List(Of ConversionStorage.Domain.ConversionLog), instMap As Dictionary(Of String, String))
        Dim documentsValidator As New DocumentsValidator
        Dim newDocID As Integer
        Dim newRef As ConversionStorage.Domain.ConversionLog = New ConversionStorage.Domain.ConversionLog With {
            .DocNumber = "Unknown",
            .ConversionSection = ConversionSections.Documents.ToString
            }

        Dim instCode As String = String.Empty
        Dim dataReference As String = String.Empty
        Dim instID As Integer = 0

        Try
            Dim sDocNumber As String = "Unknown"
            If Not String.IsNullOrEmpty(sDocNumberField) Then
                sDocNumber = GetDataField(dataReader, sDocNumberField)
                If String.IsNullOrEmpty(sDocNumber) Then
                    sDocNumber = "Unknown"
                End If

                newRef.DocNumber = sDocNumber
                sDocNumber = Cleaner.cleanText(sDocNumber, logsList, newRef)
            End If
            ' When the field name is not configured, or the field is empty, the document number
            ' stays "Unknown".
            documentsValidator.setDocNumber(sDocNumber)

            status.UpdateStatus("Processing lien doc " & sDocNumber, False)

            If sDocNumber.Contains(" ") Then
                ' The DataFormatException is caught by the outer handler below, so a number such
                ' as "12 34" logs an exception and inserts no document.
                Throw New DataFormatException("Document Number has spaces in it so we know we need to fix them")
            End If

            If instMap.ContainsKey(sDocNumber) Then
                instCode = instMap(sDocNumber)
            End If

            ' An unmapped number leaves instCode empty. The lookup then returns 0, and the default
            ' lien type is used instead.
            instID = GetInstIDByCode(sqlDestConnection, instCode)

            If instID = 0 Then
                instCode = LIEN_DEFAULT_TYPE
            End If

            documentsValidator.setInstrumentCode(sqlDestConnection, instCode, logsList, newRef)

            ' The lookup runs again because instCode may have changed to the default type above.
            instID = GetInstIDByCode(sqlDestConnection, instCode)

            ' Every lien document goes under department 2, which is also written into the
            ' conversion key as "2".
            Dim deptID As Integer = 2
            documentsValidator.setDepartmentID(deptID)

            Dim sFiledDate As String = GetDataField(dataReader, filedDateField)
            Dim fileDate As DateTime = Nothing

            Try
                If Not String.IsNullOrEmpty(sFiledDate) Then
                    ' A parse failure jumps to the Catch below. The recording date falls back to
                    ' DEFAULT_DATE, and the log entry records "01/01/1800" as the substituted
                    ' value.
                    fileDate = ParseDateTime(sFiledDate, "RecDate", logsList, newRef, "").Value
                    documentsValidator.setRecordingDateTime(fileDate, DEFAULT_DATE, logsList, newRef)
                Else
                    documentsValidator.setRecordingDateTime(Nothing, DEFAULT_DATE, logsList, newRef)
                End If
            Catch ex As Exception
                documentsValidator.setRecordingDateTime(Nothing, DEFAULT_DATE, logsList, newRef)
                logsList.Add(ConversionLogWriter.CreateLogEntry(newRef, "Invalid Rec Date", Nothing, "01/01/1800", sFiledDate, GlobalMethods.EventType.Invalid_Date))
            End Try

            documentsValidator.setDocumentDate(GetDataFieldAsDate(dataReader, lienDateField, logsList, newRef, ""), logsList, newRef)

            documentsValidator.setExpirationDate(GetDataFieldAsDate(dataReader, satisfactionDateField, logsList, newRef, ""), logsList, newRef)

            documentsValidator.setConsideration(GetDataFieldAsDecimal(dataReader, considerationField, logsList, newRef), logsList, newRef)

            documentsValidator.setCreateDateTime(GetDataFieldAsDateTime(dataReader, createDateTimeField, logsList, newRef), logsList, newRef)

            documentsValidator.setLastModDateTime(GetDataFieldAsDateTime(dataReader, modifiedDateTimeField, logsList, newRef), logsList, newRef)

            Dim docRecord As ConversionStorage.Domain.Document = documentsValidator.Validate(logsList)

            status.UpdateStatus("Inserting new lien doc " & sDocNumber, False)


            'if it's not migrated, insert a new document record
            If InsertDocRecord(sqlDestConnection, docRecord) > 0 Then
                ' The new ID is read immediately after the insert. The key, instrument link, legal
                ' description and event log below all hang off it.
                newDocID = GetNewRecordID(sqlDestConnection, "Documents")

                'store a shortcut to original docnumber for converted scripts looking to match their output to the new system
                Dim key As ConversionStorage.Domain.ConversionKey = New ConversionStorage.Domain.ConversionKey()

                key.DocID = newDocID
                ' The cleaned document number is stored here, while the logs keep the raw value
                ' held in newRef.DocNumber.
                key.DocumentID = sDocNumber
                key.Department = deptID.ToString()
                key.AttachmentID = LIEN_KEY
                ConversionStorage.DataController.ConversionKeyProvider.StoreConversionKey(key)

                Dim instDoc As ConversionStorage.Domain.DocumentInstrument = documentsValidator.ValidateDocInstrument(newDocID)
                ' Any logs from the legal description go to a throwaway list, so they are not
                ' stored with this record's logs.
                ProcessLegalDescription(newDocID, GetDataField(dataReader, "LegalDesc1"), sqlDestConnection, status, New List(Of ConversionStorage.Domain.ConversionLog))
                ConversionStorage.DataController.DocumentInstruments.StoreDocumentInstrument(instDoc)
                InsertEventLogs(sqlDestConnection, newDocID, newRef.DocNumber, GlobalMethods.EventType.Migrated, 0)
            End If

            If logsList.Any() Then

                ' If the insert returned 0, newDocID is still 0, and the logs are stored without a
                ' document.
                For Each log In logsList
                    log.DocID = newDocID
                Next

                ConversionStorage.DataController.ConversionLogProvider.StoreConversionLogs(logsList)
                ' Clearing the list keeps one record's entries from being tagged with the next
                ' record's ID.
                logsList.Clear()
            End If

        Catch ex As Exception
            ' Every failure for a record is logged and swallowed here, so one bad row does not
            ' stop the batch loop in the caller. The record's logs are stored under no document,
            ' so none is left for the next record.
            StoreLogs(logsList, 0)
            ' dataReference is never assigned in this method, so it is always passed empty.
            WriteConversionLog(0, newRef.DocNumber, dataReference, instCode,
                                                     ex.Message,
                                                     If(ex.InnerException IsNot Nothing, ex.InnerException.ToString(), String.Empty),
                                                     "Exception occurred creating lis penden document record",
                                                     ConversionSections.Documents.ToString(),
                                                     GlobalMethods.EventType.Exception.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Counts the burial rows first so the progress display has a total, then streams the rows one
    ''' by one.
    ''' </summary>
    Public Sub ConvertBurialDocuments(conSrc As Object, sqlDestConnection As SqlConnection)
        Dim rd As OdbcDataReader
        Dim cmdDest As New SqlCommand
        Dim dt As New DataTable
        Dim daOdbc As Object
        Dim cmdOdbc As Object
        Dim cmdCount As Object
        ' One list is created per run and handed to every record call.
        Dim logsList As List(Of ConversionStorage.Domain.ConversionLog) = New List(Of ConversionStorage.Domain.ConversionLog)
        Dim newRef As ConversionStorage.Domain.ConversionLog = New ConversionStorage.Domain.ConversionLog
        Dim sSQLSource As String = String.Empty
        Dim instMap As Dictionary(Of String, String)
        Dim mainTable As String

        Dim count As Integer = 0

        cmdOdbc = New OdbcCommand
        cmdCount = New OdbcCommand
        daOdbc = New OdbcDataAdapter

        cmdOdbc.Connection = conSrc
        cmdCount.Connection = conSrc
        cmdDest.Connection = sqlDestConnection

        ' No instrument map is built for burials, so Nothing is passed to each record call.
        instMap = Nothing

        mainTable = burialTable
        sSQLSource = "SELECT * FROM " & mainTable

        cmdOdbc.CommandText = sSQLSource

        'set the count with a COUNT query if ClickOnce deployment is being run or the data table option is off,
        'otherwise read the whole table into a data table to get the count.
        'this is important because there are thousands of documents potentially.
        If ApplicationDeployment.IsNetworkDeployed Or Not frmMain.chkDataTable.Checked Then
            ' The COUNT query avoids loading the whole table into memory.
            cmdCount.CommandText = "SELECT COUNT(*) FROM " & mainTable
            ' Appending "" turns a null result into an empty string, which Val reads as 0. A
            ' result of 1250 becomes "1250" and then 1250.
            count = Val(cmdCount.ExecuteScalar & "")
        Else
            daOdbc.SelectCommand = cmdOdbc
            ' A timeout of 0 lets the fill run for as long as the full table takes.
            daOdbc.SelectCommand.CommandTimeout = 0
            daOdbc.Fill(dt)

            ' The filled table is used only for its row count. The rows themselves are read again
            ' by the reader below.
            count = dt.Rows.Count
        End If

        'object that will update the statusStrip
        Dim status As Status = New Status(count)

        Dim rowId As Integer = 0
        rd = cmdOdbc.executeReader
        ' The cancel box is checked before each read. A record already being processed finishes
        ' before the loop stops.
        While rd.Read And Not frmMain.CheckBoxCancel.Checked

            status.incrementCount()

            rowId += 1
            ' rowId starts at 1, so the first row gets "BUR-1" and the tenth gets "BUR-10".
            modMain.ProcessBurialDocumentRecords(rd, sqlDestConnection, cmdDest, status, logsList, instMap, "BUR-" & rowId)

        End While
        ' The reader is closed before the commands on the same connection are disposed.
        rd.Close()

        cmdDest.Dispose()
        cmdOdbc.Dispose()
        cmdCount.Dispose()
    End Sub

End Module
