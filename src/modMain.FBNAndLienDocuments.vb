' Converts FBN and lien rows read over ODBC into destination documents. ProcessFBNDocumentRecords
' handles one source row the caller's reader already points at. It passes that row's fields
' through a DocumentsValidator and inserts the resulting document. It then stores the document's
' conversion key, document instrument, event log and that record's conversion logs. For liens,
' ConvertLienDocuments first calls loadLiensMappingFile, which scans the lien entries sorted by
' document number and keeps one instrument code per number, using lienTypeTranslation for codes
' the destination doesn't know. It then hands each lien document row, the map and one shared log
' list to ProcessLienDocumentRecords.
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports System.Data.SqlClient

Partial Module modMain

    ''' <summary>
    ''' Reads only the current row of dataReader and never advances it. The caller must share
    ''' logsList across records, because this method stamps and stores the list's entries and then
    ''' empties it.
    ''' </summary>
    Public Sub ProcessFBNDocumentRecords(dataReader As Object, _
                        ByVal sqlDestConnection As SqlConnection, _
                        ByVal cmdDest As SqlCommand, _
                        ByVal status As Status, ByVal logsList As List(Of ConversionStorage.Domain.ConversionLog), _
                                         ByVal instMap As Dictionary(Of String, String))
        Dim instCodeForConLog As String = String.Empty
        Dim instCodeFieldVal As String = String.Empty
        Dim instID As Integer = 0
        Dim docNumFieldVal As String
        Dim deptID As Integer
        Dim filedDateVal As String
        Dim recDate As DateTime
        Dim terminatedFlag As String
        Dim document As ConversionStorage.Domain.Document
        Dim documentID As Integer
        Dim documentNumber As String
        Dim conKey As ConversionStorage.Domain.ConversionKey
        Dim documentsValidator As New DocumentsValidator
        ' This entry is the template for every log written for this record, so its DocNumber is
        ' set as soon as the source number is known.
        Dim logEntry As New ConversionStorage.Domain.ConversionLog() With {.DocNumber = "Unknown", _
                                                                           .ConversionSection = GlobalMethods.ConversionSections.Documents.ToString}
        Dim documentInstrument As ConversionStorage.Domain.DocumentInstrument
        Try

            docNumFieldVal = "Unknown"

            'get doc number
            If Not String.IsNullOrEmpty(sDocNumberField) Then
                ' The raw number goes into logEntry before cleaning, so logs point at the value as
                ' it appears in the source.
                docNumFieldVal = GlobalMethods.GetDataField(dataReader, sDocNumberField)
                If String.IsNullOrEmpty(docNumFieldVal) Then docNumFieldVal = "Unknown"
                logEntry.DocNumber = docNumFieldVal
                docNumFieldVal = Cleaner.cleanText(docNumFieldVal, logsList, logEntry)
            End If
            ' The number is upper-cased after cleaning, so the validator and the space check below
            ' see the final form.
            docNumFieldVal = docNumFieldVal.ToUpper()
            documentsValidator.setDocNumber(docNumFieldVal)
            status.UpdateStatus("Processing FBN doc " & docNumFieldVal, False)

            'If document number has a space in it then skip
            If docNumFieldVal.Contains(" ") Then
                ' Throwing skips the insert entirely. The outer Catch then writes this message to
                ' the conversion log under document 0.
                Throw New GlobalMethods.DataFormatException("Document Number has spaces in it so we know we need to fix them")
            End If


            'set instr cd
            instCodeFieldVal = "FICNM"
            ' Every FBN row gets the same fixed instrument code, whatever the source holds.
            documentsValidator.setInstrumentCode(sqlDestConnection, instCodeFieldVal, logsList, logEntry)

            instID = GlobalMethods.GetInstIDByCode(sqlDestConnection, instCodeFieldVal)
            ' The department is fixed for FBN records. The same value is written, as text, into
            ' the conversion key below.
            deptID = 2
            documentsValidator.setDepartmentID(deptID)

            'set rec date
            filedDateVal = GlobalMethods.GetDataField(dataReader, filedDateField)
            ' The date is reset for each record, so a value parsed for an earlier record can't
            ' leak into this one.
            recDate = DateTime.MinValue
            Try
                If Not String.IsNullOrEmpty(filedDateVal) Then
                    ' If ParseDateTime returns no value, .Value throws. The inner Catch then sets
                    ' the fallback date and logs the raw text, and the record still converts.
                    recDate = GlobalMethods.ParseDateTime(filedDateVal, "RecDate", logsList, logEntry, "").Value
                    documentsValidator.setRecordingDateTime(recDate, DEFAULT_DATE, logsList, logEntry)
                Else
                    ' An empty source date hands Nothing to the validator together with
                    ' DEFAULT_DATE.
                    documentsValidator.setRecordingDateTime(Nothing, DEFAULT_DATE, logsList, logEntry)
                End If
            Catch ex As Exception
                documentsValidator.setRecordingDateTime(Nothing, DEFAULT_DATE, logsList, logEntry)
                ' The log records the source text as it was read, next to the fixed value shown as
                ' the replacement.
                logsList.Add(ConversionLogWriter.CreateLogEntry(logEntry, "Invalid Rec Date", Nothing, "01/01/1800", filedDateVal, GlobalMethods.EventType.Invalid_Date))
            End Try


            'set document date
            documentsValidator.setDocumentDate(GlobalMethods.GetDataFieldAsDate(dataReader, "RenewalDate", logsList, logEntry, ""), logsList, logEntry)


            'get and set returnTo name and address fields
            documentsValidator.setReturnTo(GlobalMethods.GetDataField(dataReader, "BusName"), logsList, logEntry)
            ' The two address lines are set separately and in order, and either may be empty.
            documentsValidator.setReturnAdd1(GlobalMethods.GetDataField(dataReader, "ReturnAddress1"), logsList, logEntry)
            documentsValidator.setReturnAdd2(GlobalMethods.GetDataField(dataReader, "ReturnAddress2"), logsList, logEntry)

            ' Both timestamps are parsed through helpers that take the log list and entry, so
            ' parse problems are logged against this record.
            documentsValidator.setCreateDateTime(GlobalMethods.GetDataFieldAsDateTime(dataReader, "CreateDate", logsList, logEntry), logsList, logEntry)
            documentsValidator.setLastModDateTime(GlobalMethods.GetDataFieldAsDateTime(dataReader, modifiedDateTimeField, logsList, logEntry), logsList, logEntry)

            'set notes
            documentsValidator.setNotes(GlobalMethods.GetDataField(dataReader, docNotesField), logsList, logEntry)

            ' The flag is kept only as note text, and only when the field is non-empty.
            terminatedFlag = GlobalMethods.GetDataField(dataReader, "TerminatedFlag")
            If Not String.IsNullOrEmpty(terminatedFlag) Then
                documentsValidator.setNotes("Terminated Flag: " & terminatedFlag, logsList, logEntry)
            End If

            'set expiration date
            documentsValidator.setExpirationDate(GlobalMethods.GetDataFieldAsDate(dataReader, expirationDateField, logsList, logEntry), logsList, logEntry)

            ' Validate must run after every setter above, because it builds the document from the
            ' values collected so far.
            document = documentsValidator.Validate(logsList)

            ' A return of zero or less means no row was added. In that case no key, instrument or
            ' event log is written, but the logs below are still stored, with documentID left at
            ' 0.
            If InsertDocRecord(sqlDestConnection, document) > 0 Then
                'get last doc index inserted
                documentID = GlobalMethods.GetNewRecordID(sqlDestConnection, "Documents")

                'get instrument number
                documentNumber = GlobalMethods.GetDataField(dataReader, sDocLinkKeyField)

                'Create/Insert ConversionKeys record with source id and new web finance id
                conKey = New ConversionStorage.Domain.ConversionKey() With {.DocID = documentID, _
                                                                                     .DocumentID = documentNumber, _
                                                                                     .Department = deptID.ToString(), _
                                                                                     .AttachmentID = FBN_KEY}
                ConversionStorage.DataController.ConversionKeyProvider.StoreConversionKey(conKey)

                ' The instrument depends on documentID, so it can only be built once the insert
                ' has succeeded.
                documentInstrument = documentsValidator.ValidateDocInstrument(documentID)
                ConversionStorage.DataController.DocumentInstruments.StoreDocumentInstrument(documentInstrument)

                ' A fresh list is passed, so whatever ProcessFBNBusName logs is not stored with
                ' this record's logs below.
                ProcessFBNBusName(dataReader, sqlDestConnection, status, New List(Of ConversionStorage.Domain.ConversionLog))

                GlobalMethods.InsertEventLogs(sqlDestConnection, documentID, logEntry.DocNumber, GlobalMethods.EventType.Migrated, 0)
            End If
            If logsList.Any Then
                For Each logItem In logsList
                    ' Each log collected for this record is tagged with the new ID, or with 0 when
                    ' the insert added nothing.
                    logItem.DocID = documentID
                Next
                ConversionStorage.DataController.ConversionLogProvider.StoreConversionLogs(logsList)
                ' Clearing the list keeps these entries from being stored again with the next
                ' record.
                logsList.Clear()
            End If
        Catch ex As Exception
            ' The record's logs are stored under no document, so none is left for the next record.
            StoreLogs(logsList, 0)
            ' instCodeFieldVal holds the fixed code only if the failure came after it was set;
            ' before that it is still empty.
            GlobalMethods.WriteConversionLog(0, logEntry.DocNumber, instCodeForConLog, instCodeFieldVal, ex.Message, (If(ex.InnerException IsNot Nothing, ex.InnerException.ToString, String.Empty)), _
                                             "Exception occurred creating document record", GlobalMethods.ConversionSections.Documents.ToString(), GlobalMethods.EventType.Exception.ToString())
        End Try

    End Sub


    'mapping of lien document types; for those not listed here, there is default catch-all used which doesn't get instr cd from here
    Public Function lienTypeTranslation() As Dictionary(Of String, String)
        ' Keys must be unique, because Add throws on a duplicate. Lookups use the default
        ' comparer, so a source code must match a key exactly, including case. Several keys may
        ' share a target; for example, ASUCC1 and ASUCC2 both become ASUCC.
        Dim modMap As New Dictionary(Of String, String)
        Dim modVal As String = ""
        Dim valText As String = ""

        modMap.Add("04/03/", UCC_DEPT_NAME)
        modMap.Add("ADUCC1", "ADUCC")
        modMap.Add("AFFNOT", "AFF")
        modMap.Add("AHSPLN", "HOSPLN")
        modMap.Add("AMECLN", "MECLN")
        modMap.Add("AMVELN", "VENDLN")
        modMap.Add("ASMELN", "SMECLN")
        modMap.Add("ASUCC1", "ASUCC")
        modMap.Add("ASUCC2", "ASUCC")
        modMap.Add("CFXLN", "FXLN")
        modMap.Add("DEFJGT", "JDG")
        modMap.Add("EUCC", UCC_DEPT_NAME)
        modMap.Add("MECCLN", "MECLN")
        modMap.Add("MECLNA", "MECLN")
        modMap.Add("MECLNC", "MECLN")
        modMap.Add("NOTLN", "LIEN")
        modMap.Add("NUCC", UCC_DEPT_NAME)
        modMap.Add("NUCC+1", UCC_DEPT_NAME)
        modMap.Add("NUNCLN", "UCOXLN")
        modMap.Add("O/DIS", "O")
        modMap.Add("OASAL", "O")
        modMap.Add("ORDRLN", "O")
        modMap.Add("OSMCLN", "O")
        modMap.Add("OV", "O")
        modMap.Add("PREPLN", "PRLN")
        modMap.Add("PRMELN", "PRLN")
        modMap.Add("PRUCC", "PRLN")
        modMap.Add("PRXLN", "PRLN")
        modMap.Add("PSMCLN", "PRLN")
        modMap.Add("R&S", "RELEAS")
        modMap.Add("RADUCC", "ADUCC")
        modMap.Add("RAUCC", "ASUCC")
        modMap.Add("REEPLN", "RELN")
        modMap.Add("REFLN", "RELN")
        modMap.Add("REFXLN", "RFLIEN")
        modMap.Add("REJDG", "RELEAS")
        modMap.Add("RESEC", "RELEAS")
        modMap.Add("REUCC", UCC_DEPT_NAME)
        modMap.Add("RRFXLN", "RFXLN")
        modMap.Add("RSLEV", "RELEAS")
        modMap.Add("RTUCC", "TUCC")
        modMap.Add("RTUCC1", "TUCC")
        modMap.Add("RUCCC", "UCCC")
        modMap.Add("RUCCPR", "UCCPR")
        modMap.Add("RUCCT", "TUCC")
        modMap.Add("RXTLN", "RTXLN")
        modMap.Add("S&DLN", "SLN")
        modMap.Add("SEUCC", UCC_DEPT_NAME)
        modMap.Add("SHEL", "SLN")
        modMap.Add("SLNDLP", "SLN")
        modMap.Add("SUCLN", "SUCXLN")
        modMap.Add("TNTLEV", "TERM")

        Return modMap

    End Function

    ''' <summary>
    ''' The function has no declared return type, so the dictionary comes back as Object and callers
    ''' must cast it.
    ''' </summary>
    Public Function loadLiensMappingFile(ByVal conSrc As Object, ByVal sqlDestConnection As SqlClient.SqlConnection)
        Dim workingDict As New Dictionary(Of String, String)
        Dim instTypeMapping As New Dictionary(Of String, String)
        Dim srcTable As New DataTable
        Dim sqlCmd As New SqlCommand
        Dim srcCmd As Object
        Dim countCmd As Object
        Dim dataAdapter As Object
        Dim listQuery As String = String.Empty
        Dim logsList As New List(Of ConversionStorage.Domain.ConversionLog)
        Dim runningCount As Integer = 0
        Dim sourceFileName As String = String.Empty
        Dim progressStatus As Status
        Dim dataReader As OdbcDataReader

        Dim lastDocNumber As String
        Dim currDocNumber As String
        Dim instCode As String
        Dim mappedInstCode As String
        Dim dateFiledVal As String
        Dim dateFiled As DateTime
        Dim lastFileDate As DateTime
        Dim logEntry As ConversionStorage.Domain.ConversionLog
        Dim recCount As Integer
        Dim instCodeID As Integer

        srcCmd = New OdbcCommand
        countCmd = New OdbcCommand
        dataAdapter = New OdbcDataAdapter

        sourceFileName = lienEntriesTable

        srcCmd.Connection = conSrc
        countCmd.Connection = conSrc
        sqlCmd.Connection = sqlDestConnection

        ' ORDER BY DocNum is required. The de-duplication loop only compares each row with the one
        ' before it.
        listQuery = "SELECT * FROM " & sourceFileName & " ORDER BY DocNum"
        srcCmd.CommandText = listQuery

        ' The count only sizes the progress display. Filling a DataTable is just another way to
        ' get that count; the rows are read again through the reader below.
        If System.Deployment.Application.ApplicationDeployment.IsNetworkDeployed = True Or frmMain.chkDataTable.Checked = False Then
            countCmd.CommandText = "SELECT COUNT(*) FROM " & sourceFileName

            ' Val gives 0 for empty or non-numeric text, so a missing count leaves the progress
            ' total at zero instead of failing.
            runningCount = Val(countCmd.ExecuteScalar & "")

        Else
            dataAdapter.SelectCommand = srcCmd
            dataAdapter.SelectCommand.CommandTimeout = 0
            dataAdapter.Fill(srcTable)

            runningCount = srcTable.Rows.Count
        End If


        progressStatus = New Status(runningCount)

        lastDocNumber = ""
        currDocNumber = ""
        instCode = ""
        mappedInstCode = ""
        dateFiledVal = ""
        lastFileDate = DateTime.MinValue
        dateFiled = DateTime.MinValue
        logEntry = New ConversionStorage.Domain.ConversionLog() With {.DocNumber = "Unknown", _
                                                                               .ConversionSection = GlobalMethods.ConversionSections.Documents.ToString}
        recCount = 0
        instCodeID = 0

        instTypeMapping = lienTypeTranslation()

        dataReader = srcCmd.executeReader

        ' If the cancel box is checked, the loop stops early and the map returned holds only the
        ' document numbers read so far.
        While dataReader.Read And Not frmMain.CheckBoxCancel.Checked
            progressStatus.incrementCount()
            'Increment running total count
            currDocNumber = GlobalMethods.GetDataField(dataReader, sDocNumberField)

            instCode = GlobalMethods.GetDataField(dataReader, docInstCodeField)

            ' A zero ID means the code is unknown. The code is then retried through the
            ' translation map, and if it is still unknown it falls back to LIEN_DEFAULT_TYPE. That
            ' fallback is logged, but the row is still kept.
            instCodeID = GlobalMethods.GetInstIDByCode(sqlDestConnection, instCode)
            If instCodeID = 0 Then
                If instTypeMapping.ContainsKey(instCode) Then
                    instCode = instTypeMapping.Item(instCode)
                    instCodeID = GlobalMethods.GetInstIDByCode(sqlDestConnection, instCode)
                End If

                If instCodeID = 0 Then
                    GlobalMethods.WriteConversionLog(0, currDocNumber, currDocNumber, instCode, "Invalid lien doctype", "", _
                                                     "Invalid lien entries", GlobalMethods.ConversionSections.Documents.ToString(), GlobalMethods.EventType.Exception.ToString())
                    ' Only the code text is replaced here. instCodeID stays 0, which is harmless
                    ' because the ID is not used after this point.
                    instCode = LIEN_DEFAULT_TYPE
                End If
            End If

            'set rec date
            ' An empty or unparsable date counts as the earliest, so it never replaces a kept entry.
            dateFiled = DateTime.MinValue
            Try
                dateFiledVal = GlobalMethods.GetDataField(dataReader, filedDateField)
                If Not String.IsNullOrEmpty(dateFiledVal) Then
                    ' Nothing is passed in place of a log list, so parse failures reach the Catch
                    ' below and go to the conversion log instead.
                    dateFiled = GlobalMethods.ParseDateTime(dateFiledVal, "RecDate", Nothing, Nothing, "").Value
                End If
            Catch ex As Exception
                GlobalMethods.WriteConversionLog(0, currDocNumber, currDocNumber, instCode, ex.Message, (If(ex.InnerException IsNot Nothing, ex.InnerException.ToString, String.Empty)), _
                                                 "Exception occurred processing lien entries", GlobalMethods.ConversionSections.Documents.ToString(), GlobalMethods.EventType.Exception.ToString())
            End Try

            ' Rows arrive sorted by DocNum, so repeats of a document are adjacent. The date check
            ' compares against the date of the entry already kept (lastFileDate).
            If currDocNumber = lastDocNumber Then
                ' Only a strictly later date wins. With equal dates, or with this row's date
                ' unparsed, the entry already kept stays. For example, three rows for one number,
                ' with the second filed latest, leave that row's code and a net recCount of one.
                If lastFileDate < dateFiled Then
                    'remove record from dictionary
                    If workingDict.ContainsKey(currDocNumber) Then
                        workingDict.Remove(currDocNumber)
                        recCount -= 1
                    End If
                    ' The entry is removed and added again so the key maps to the newer code.
                    ' recCount falls and then rises, so it still counts each number once.
                    workingDict.Add(currDocNumber, instCode)
                    recCount += 1
                    lastFileDate = dateFiled
                End If
            Else
                ' Add relies on the sort. A number seen before, but not on the previous row, would
                ' already be a key, and Add would throw.
                workingDict.Add(currDocNumber, instCode)
                recCount += 1
                lastFileDate = dateFiled
            End If

            ' This is updated on every row, whether or not the row was kept, so the next row is
            ' compared with the last number read.
            lastDocNumber = currDocNumber

        End While
        dataReader.Close()
        srcCmd.Dispose()
        countCmd.Dispose()
        dataAdapter.Dispose()

        sqlCmd.Dispose()

        ' Maps each lien document number to the instrument code taken from its latest-filed entry.
        Return workingDict

    End Function

    Public Sub ConvertLienDocuments(ByVal conSrc As Object, _
                            ByVal sqlDestConnection As SqlClient.SqlConnection)

        Dim srcTable As New DataTable
        Dim cmdDest As New SqlClient.SqlCommand
        Dim cmdSrc As Object
        Dim cmdCount As Object
        Dim dataAdapter As Object
        Dim logsList As New List(Of ConversionStorage.Domain.ConversionLog)
        Dim singleLog As New ConversionStorage.Domain.ConversionLog
        Dim sourceTableName As String = String.Empty
        Dim listQuery As String
        Dim runningCount As Integer = 0
        Dim progressStatus As Status
        Dim dataReader As OdbcDataReader
        Dim lienTypeMapping As Dictionary(Of String, String)

        cmdSrc = New OdbcCommand
        cmdCount = New OdbcCommand
        dataAdapter = New OdbcDataAdapter

        cmdSrc.Connection = conSrc
        cmdCount.Connection = conSrc


        cmdDest.Connection = sqlDestConnection

        ' The map must be built before any lien document is processed. The cast is needed because
        ' loadLiensMappingFile returns Object.
        lienTypeMapping = CType(loadLiensMappingFile(conSrc, sqlDestConnection), Dictionary(Of String, String))

        sourceTableName = lienDocumentsTable

        ' No ORDER BY is used here. Each row is handled on its own, and its code is looked up in
        ' the map by document number.
        listQuery = "SELECT * FROM " & sourceTableName

        cmdSrc.CommandText = listQuery

        If System.Deployment.Application.ApplicationDeployment.IsNetworkDeployed = True Or frmMain.chkDataTable.Checked = False Then
            cmdCount.CommandText = "SELECT COUNT(*) FROM " & sourceTableName

            ' As in loadLiensMappingFile, the count only feeds the progress display.
            runningCount = Val(cmdCount.ExecuteScalar & "")

        Else

            dataAdapter.SelectCommand = cmdSrc
            dataAdapter.SelectCommand.CommandTimeout = 0
            dataAdapter.Fill(srcTable)

            runningCount = srcTable.Rows.Count
        End If

        progressStatus = New Status(runningCount)


        dataReader = cmdSrc.executeReader

        While dataReader.Read And Not frmMain.CheckBoxCancel.Checked
            progressStatus.incrementCount()
            ' The same log list and mapping go with every row. Each row's logs are handled by
            ' ProcessLienDocumentRecords.
            ProcessLienDocumentRecords(dataReader, sqlDestConnection, cmdDest, progressStatus, logsList, lienTypeMapping)
        End While

        ' The reader is closed before the commands are disposed. The DataTable, when it is filled,
        ' holds only the rows used for the count.
        dataReader.Close()
        cmdDest.Dispose()

        cmdSrc.Dispose()
        cmdCount.Dispose()

    End Sub

End Module
