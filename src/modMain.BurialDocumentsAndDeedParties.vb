' Converts records from a source database into the destination document store. There are two
' paths. The first builds one burial document from a source row: it fills a DocumentsValidator
' from the row's fields, inserts the document and its instrument, adds the burial parties, and
' then saves the conversion logs tagged with the new document id. The second reads the whole
' deed-names table over ODBC and, for each row, finds an already converted document by number and
' attaches a grantor or grantee party to it. Both paths collect problems in a shared list of
' ConversionLog entries, which is saved and cleared after each record.
Option Strict Off
Option Explicit On

Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports ConversionStorage.DataController
Imports ConversionStorage.Domain
Imports EvteNia.GlobalMethods

Partial Module modMain
    'document fields


    'party fields


    Public Sub ProcessBurialDocumentRecords(dataReader As Object, sqlDestConnection As SqlConnection, cmdDest As SqlCommand, status As Status, logsList As List(Of ConversionLog), instMap As Dictionary(Of String, String), newDocNum As String)
        ' The validator gathers every field for the new document, and Validate later turns it into
        ' a Document; docId stays 0 unless the insert succeeds.
        Dim validator As New DocumentsValidator
        Dim docId As Integer
        Dim log As New ConversionLog With {.DocNumber = "Unknown", .ConversionSection = ConversionSections.Documents.ToString}

        Dim prefix As String = String.Empty
        Dim instCode As String = String.Empty
        Dim instID As Integer = 0
        Dim docNumber As String

        Try

            docNumber = newDocNum
            log.DocNumber = docNumber

            ' The number is cleaned and handed to the validator before spaces are stripped, so the
            ' validator holds the cleaned form with any spaces still in it, while the status text,
            ' the party lookup and later steps use the space-free form.
            docNumber = cleanText(docNumber, logsList, log)
            validator.setDocNumber(docNumber)

            status.UpdateStatus("Processing burial doc " + docNumber)
            If docNumber.Contains(" ") Then
                docNumber = docNumber.Replace(" ", "")
            End If

            validator.setInstrumentCode(sqlDestConnection, "BUR", logsList, log)

            instID = GetInstIDByCode(sqlDestConnection, instCode)

            Dim dep As Integer = 3 'Old Records
            validator.setDepartmentID(dep)

            ' An empty recorded date and an unparseable one both fall back to DateTime.MinValue
            ' with DEFAULT_DATE passed along. Only the parse failure also adds an Invalid_Date log
            ' entry.
            Dim filedDateString As String = GetDataField(dataReader, filedDateField)
            Dim dfiledDate As DateTime = System.DateTime.MinValue

            Try
                If Not String.IsNullOrEmpty(filedDateString) Then
                    dfiledDate = ParseDateTime(filedDateString, "RecDate", logsList, log).Value
                    validator.setRecordingDateTime(dfiledDate, DEFAULT_DATE, logsList, log)
                Else
                    validator.setRecordingDateTime(System.DateTime.MinValue, DEFAULT_DATE, logsList, log)
                End If
            Catch ex As Exception
                validator.setRecordingDateTime(System.DateTime.MinValue, DEFAULT_DATE, logsList, log)
                logsList.Add(ConversionLogWriter.CreateLogEntry(log, "Invalid Rec Date", Nothing, "01/01/1800", filedDateString, EventType.Invalid_Date))
            End Try

            validator.setDocumentDate(GetDataFieldAsDate(dataReader, "DeathDate", logsList, log), logsList, log)
            validator.setCreateDateTime(GetDataFieldAsDateTime(dataReader, createDateTimeField, logsList, log), logsList, log)
            validator.setLastModDateTime(GetDataFieldAsDateTime(dataReader, modifiedDateTimeField, logsList, log), logsList, log)


            ' Each optional source column that has a value becomes its own labelled note, such as
            ' "Age: 42", passed to setNotes in this fixed order.
            Dim sAge As String = GetDataField(dataReader, "Age")
            If Not String.IsNullOrEmpty(sAge) Then
                validator.setNotes("Age: " + sAge, logsList, log)
            End If

            Dim sDeathLocation As String = GetDataField(dataReader, "DeathLocation")
            If Not String.IsNullOrEmpty(sDeathLocation) Then
                validator.setNotes("Death Location: " + sDeathLocation, logsList, log)
            End If

            Dim sCremationDate As String = GetDataField(dataReader, "CremationDate")
            ' A cremation date equal to the literal 12/31/1899 is treated as absent and produces
            ' no note, the same as an empty value.
            If Not String.IsNullOrEmpty(sCremationDate) And Not sCremationDate.Equals("12/31/1899") Then
                validator.setNotes("Cremation Date: " + sCremationDate, logsList, log)
            End If

            Dim sCrematoryName As String = GetDataField(dataReader, "CrematoryName")
            If Not String.IsNullOrEmpty(sCrematoryName) Then
                validator.setNotes("Crematory Name: " + sCrematoryName, logsList, log)
            End If

            Dim sCremationLocation As String = GetDataField(dataReader, "CremationLocation")
            If Not String.IsNullOrEmpty(sCremationLocation) Then
                validator.setNotes("Cremation Location: " + sCremationLocation, logsList, log)
            End If


            Dim sBurialDate As String = GetDataField(dataReader, "BurialDate")
            ' The burial date uses the same 12/31/1899 exclusion as the cremation date.
            If Not String.IsNullOrEmpty(sBurialDate) And Not sBurialDate.Equals("12/31/1899") Then
                validator.setNotes("Burial Date: " + sBurialDate, logsList, log)
            End If

            Dim sCemeteryName As String = GetDataField(dataReader, "CemeteryName")
            If Not String.IsNullOrEmpty(sCemeteryName) Then
                validator.setNotes("Cemetery Name: " + sCemeteryName, logsList, log)
            End If

            Dim sCemeteryLocation As String = GetDataField(dataReader, "CemeteryLocation")
            If Not String.IsNullOrEmpty(sCemeteryLocation) Then
                validator.setNotes("Cemetery Location: " + sCemeteryLocation, logsList, log)
            End If

            Dim sGraveLocation As String = GetDataField(dataReader, "GraveLocation")
            If Not String.IsNullOrEmpty(sGraveLocation) Then
                validator.setNotes("Grave Location: " + sGraveLocation, logsList, log)
            End If


            Dim newDoc As Document = validator.Validate(logsList)
            status.UpdateStatus("Inserting new doc " + docNumber)

            Dim docQueueId As Integer = 0

            ' The instrument, parties and migration event all need the new document id, so they
            ' run only when InsertDocRecord reports a positive id. The id is then read again from
            ' the Documents table.
            If InsertDocRecord(sqlDestConnection, newDoc) > 0 Then
                docId = GetNewRecordID(sqlDestConnection, "Documents")
                Dim DocumentInstrument As DocumentInstrument = validator.ValidateDocInstrument(docId)
                DocumentInstruments.StoreDocumentInstrument(DocumentInstrument)
                ' The burial parties get a fresh log list, so their entries are not tagged with
                ' docId or saved by the loop below.
                ProcessBurialParties(docId, docNumber, dataReader, sqlDestConnection, status, New List(Of ConversionLog))
                InsertEventLogs(sqlDestConnection, docId, log.DocNumber, EventType.Migrated, 0)
            End If
            ' Every collected entry is stamped with the document id, or 0 if the insert did not
            ' happen, before storing. The list is cleared so the caller's next record starts
            ' empty.
            If logsList.Any Then
                For Each l As ConversionLog In logsList
                    l.DocID = docId
                Next
                ConversionLogProvider.StoreConversionLogs(logsList)
                logsList.Clear()
            End If
        Catch ex As Exception
            ' On an unexpected failure, pending logs are saved under document id 0 and a separate
            ' exception entry is written with the message and any inner exception text.
            StoreLogs(logsList, 0)
            WriteConversionLog(0, log.DocNumber, prefix, instCode, ex.Message, If(ex.InnerException IsNot Nothing, ex.InnerException.ToString(), String.Empty), "Exception occurred creating document record", ConversionSections.Documents.ToString(), EventType.Exception.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Returns the id that GetNewRecordID reports for Documents after the store, or 0 if storing
    ''' throws. The caller treats anything above 0 as success.
    ''' </summary>
    Public Function InsertDocRecord(con As SqlConnection, document As Document) As Integer
        Try
            Documents.StoreDocument(document)
            Return GetNewRecordID(con, "Documents")
        Catch ex As Exception
            WriteConversionLog(0, document.DocNumber, String.Empty, String.Empty, ex.Message, If(ex.InnerException IsNot Nothing, ex.InnerException.ToString(), String.Empty), "Exception occurred writing document record", ConversionSections.Documents.ToString(), EventType.Exception.ToString())
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' With Option Strict Off, the ODBC objects are declared as Object and their members are bound
    ''' at run time.
    ''' </summary>
    Public Sub ConvertDeedParties(conSrc As Object, sqlDestConnection As SqlConnection)
        Dim myTable As DataTable = New DataTable
        Dim daPartiesCmd As SqlCommand = New SqlCommand()
        Dim rsParties, sqlCmdRecCount, daParties As Object
        Dim strSQL As String = String.Empty
        Dim logslist As New List(Of ConversionLog)
        Dim recCount As Integer = 0
        Dim NameTable As String = String.Empty
        rsParties = New OdbcCommand
        sqlCmdRecCount = New OdbcCommand
        daParties = New OdbcDataAdapter

        NameTable = deedNamesTable

        rsParties.Connection = conSrc
        sqlCmdRecCount.Connection = conSrc
        daPartiesCmd.Connection = sqlDestConnection

        strSQL = "SELECT * FROM " & NameTable
        rsParties.CommandText = strSQL

        ' The row count only sizes the progress Status. A network-deployed build, or an unchecked
        ' data-table box, asks the source for COUNT(*). Otherwise the whole table is loaded into a
        ' DataTable with no command timeout and its rows are counted.
        If System.Deployment.Application.ApplicationDeployment.IsNetworkDeployed Or Not frmMain.chkDataTable.Checked Then
            sqlCmdRecCount.CommandText = "SELECT COUNT(*) FROM " & NameTable
            recCount = Val(sqlCmdRecCount.ExecuteScalar & "")
        Else
            daParties.SelectCommand = rsParties
            daParties.SelectCommand.CommandTimeout = 0
            daParties.Fill(myTable)
            recCount = myTable.Rows.Count()
        End If

        Dim deedStatus As New Status(recCount)
        Dim dataReaderParties As OdbcDataReader = rsParties.executeReader()

        Try
            ' Rows are processed one at a time until the reader runs out or the cancel box is
            ' checked. Each row's logs are saved inside ProcessDeedParties.
            While dataReaderParties.Read() And Not frmMain.CheckBoxCancel.Checked
                deedStatus.incrementCount()
                ProcessDeedParties(dataReaderParties, sqlDestConnection, deedStatus, logslist)
            End While
        Finally
            dataReaderParties.Close()
            rsParties.Dispose()
            daPartiesCmd.Dispose()
            sqlCmdRecCount.Dispose()
            daParties.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Finds the converted document for one deed-name row and stores a party for it. Lookups try
    ''' the exact source number under the deed, plat, lis pendens and DD 214 keys in that order, and
    ''' stop at the first nonzero id.
    ''' </summary>
    Public Sub ProcessDeedParties(dataReader As Object, sqlDestConnection As SqlConnection, status As Status, logsList As List(Of ConversionLog))
        Dim validator As New PartiesValidator
        Dim documentId As Integer
        Dim log As New ConversionLog With {.ConversionSection = ConversionSections.Parties.ToString}
        Dim partyKind As PartiesValidator.PartyType
        Try
            Dim srcDocNumber As String = GetDataField(dataReader, sDocNumberField)
            Dim sLastName As String
            Dim sFirstName As String
            Dim sMiddleName As String

            Dim fixedDocNumber As String

            log.DocNumber = srcDocNumber

            fixedDocNumber = srcDocNumber
            documentId = GetKeyIdWithAttachment(sqlDestConnection, fixedDocNumber, DEED_KEY)
            'If DeedName not converted as Deed, try Plats
            If documentId = 0 Then
                documentId = GetKeyIdWithAttachment(sqlDestConnection, fixedDocNumber, PLAT_KEY)
                'If DeedName not converted as Plat, try Lis Pendens and DD 214
                If documentId = 0 Then
                    documentId = GetKeyIdWithAttachment(sqlDestConnection, fixedDocNumber, LIS_PENDEN_KEY)
                    If documentId = 0 Then
                        documentId = GetKeyIdWithAttachment(sqlDestConnection, fixedDocNumber, DD_214_KEY)
                    End If
                End If
            End If

            ' If nothing matched and the number is longer than 10 characters, every "-00" is
            ' replaced with "-0" and the deed and plat keys are tried again. For example,
            ' "2001-000123" becomes "2001-00123". A match in this form writes a mismatch line to
            ' the main form's log.
            If documentId = 0 And Len(srcDocNumber) > 10 Then
                If (srcDocNumber.Contains("-00")) Then
                    fixedDocNumber = srcDocNumber.Replace("-00", "-0")
                    documentId = GetKeyIdWithAttachment(sqlDestConnection, fixedDocNumber, DEED_KEY)
                    If documentId > 0 And srcDocNumber <> srcDocNumber.Replace("-00", "-0") Then
                        frmMain.WriteLogEntry("    Mismatch between Doc# formats Deed Name Doc#: " + srcDocNumber + " Deed Doc#: " + srcDocNumber.Replace("-00", "-0"))
                    End If
                End If
                If documentId = 0 Then
                    If (srcDocNumber.Contains("-00")) Then
                        fixedDocNumber = srcDocNumber.Replace("-00", "-0")
                        documentId = GetKeyIdWithAttachment(sqlDestConnection, fixedDocNumber, PLAT_KEY)
                        If documentId > 0 And srcDocNumber <> srcDocNumber.Replace("-00", "-0") Then
                            frmMain.WriteLogEntry("    Mismatch between Doc# formats Deed Name Doc#: " + srcDocNumber + " Deed Doc#: " + srcDocNumber.Replace("-00", "-0"))
                        End If
                    End If
                End If
            End If

            status.UpdateStatus("Converting Deed Parties for doc# " + srcDocNumber)

            sLastName = GetDataField(dataReader, sLastNameField)
            sFirstName = GetDataField(dataReader, sFirstNameField)
            sMiddleName = GetDataField(dataReader, sMiddleNameField)

            If documentId > 0 Then

                Dim nameType As String = GetDataField(dataReader, sNameTypeField)

                ' The comparison is exact and case-sensitive. Any value other than "GRANTOR",
                ' including an empty one or "Grantor", gives a grantee.
                If nameType.Equals("GRANTOR") Then
                    partyKind = PartiesValidator.PartyType.Grantor
                Else
                    partyKind = PartiesValidator.PartyType.Grantee
                End If

                Dim PartyName As String = sLastName

                ' A last name longer than 39 characters is joined to the first and middle names
                ' with no spaces. Otherwise the present parts are joined with single spaces; for
                ' example, "SMITH", "JOHN" and an empty middle name give "SMITH JOHN".
                If Len(sLastName) > 39 Then
                    PartyName = sLastName + sFirstName + sMiddleName
                Else
                    If Not String.IsNullOrEmpty(sFirstName) And Not String.IsNullOrEmpty(sMiddleName) Then
                        PartyName = sLastName + " " + sFirstName + " " + sMiddleName
                    ElseIf Not String.IsNullOrEmpty(sFirstName) Then
                        PartyName = sLastName + " " + sFirstName
                    ElseIf Not String.IsNullOrEmpty(sMiddleName) Then
                        PartyName = sLastName + " " + sMiddleName
                    End If
                End If

                PartyName = Trim(PartyName)

                ' A row whose trimmed name is empty stores no party and logs nothing here.
                If Not String.IsNullOrEmpty(PartyName) Then
                    validator.setPartyName(PartyName, logsList, log)
                    ' The sort order is one more than what GetPartySort returns for this document
                    ' and party kind. The new party therefore numbers on from that value within
                    ' its own grantor or grantee group.
                    Dim partySort As Integer = GetPartySort(sqlDestConnection, documentId, partyKind)
                    validator.setSortOrder(partySort + 1, logsList, log)
                    validator.setPartyType(partyKind)
                    validator.setDocID(documentId)

                    Dim newParty As New Party
                    newParty = validator.Validate()
                    ' Validate can return Nothing, and in that case nothing is stored.
                    If newParty IsNot Nothing Then
                        Parties.StoreParty(newParty)
                    End If
                End If
            Else
                ' These further lookups use fixedDocNumber, which may be the "-0" form. A match
                ' only suppresses the "Not Converted" line; no party is stored for that row in
                ' this call.
                documentId = GetKeyIdWithAttachment(sqlDestConnection, fixedDocNumber, DD_214_KEY)
                If documentId = 0 Then
                    documentId = GetKeyIdWithAttachment(sqlDestConnection, fixedDocNumber, POA_KEY)
                    If documentId = 0 Then
                        documentId = GetKeyIdWithAttachment(sqlDestConnection, fixedDocNumber, LIS_PENDEN_KEY)
                    End If
                End If
                If documentId = 0 Then
                    frmMain.WriteLogEntry("Deed Name Not Converted " + srcDocNumber + " Last: " + sLastName + " First: " + sFirstName + " Middle: " + sMiddleName)
                End If
            End If
        Catch ex As Exception
            ' The failure is logged against whatever document id was found before the exception,
            ' which may be 0. The inner exception is left empty here, unlike the document path.
            Dim l As New ConversionLog With {.DocID = documentId, .DocNumber = log.DocNumber, .OriginalValue = String.Empty, .NewValue = String.Empty, .Exception = ex.Message, .InnerException = String.Empty, .Comment = "Exception occurred writing Deed party record", .ConversionSection = ConversionSections.Parties.ToString(), .Type = EventType.Exception.ToString()}
            logsList.Add(l)
        End Try
        ' Logs are saved and cleared after every row, so each deed-name row's entries are stored
        ' on their own.
        If logsList.Any Then
            ConversionLogProvider.StoreConversionLogs(logsList)
            logsList.Clear()
        End If
    End Sub

End Module
