' Turns one source row at a time into a destination document record for scanned burial files or
' DD-214 files, with both routines following the same sequence. Each routine fills a
' DocumentsValidator with the row's document number, a fixed instrument code, the department tied
' to that instrument, and the filed, created and modified dates. It then inserts the validated
' document. Only after a successful insert does it store a conversion key, the document-instrument
' link, an optional grantor party and a Migrated event for the new ID. Log entries gathered in the
' caller's logsList are stamped with the document ID and stored at the end of each row, or stored
' with ID 0 when an exception ends the row.
Imports System.Data.SqlClient
Imports ConversionStorage
Imports ConversionStorage.Domain
Imports ConversionStorage.DataController
Imports System.IO
Imports System.Drawing.Imaging
Partial Module modMain



    ''' <summary>
    ''' Converts the burial scan row that dataReader currently holds. logsList is shared across
    ''' calls, so it is emptied at the end of the normal path and its entries are handed to
    ''' StoreLogs when an exception ends the row.
    ''' </summary>
    Public Sub CreateScanFileBurialDocumentRecords(ByVal dataReader As Object, ByVal sqlDestConnection As SqlConnection, ByVal cmdDest As SqlCommand, ByVal logsList As List(Of ConversionLog))
        Dim docValidator As DocumentsValidator = New DocumentsValidator()
        Dim sDocNumber As String
        Dim newDocID As Integer
        Dim newDocForeignKey As String

        ' Every log entry for this row is built from newDocumentLog. DocNumber starts as Unknown
        ' so that failures before the number is read are still labelled.
        Dim newDocumentLog As Domain.ConversionLog = New Domain.ConversionLog()
        newDocumentLog.DocNumber = "Unknown"
        newDocumentLog.ConversionSection = GlobalMethods.ConversionSections.Documents.ToString

        Dim sGrantorName As String
        Dim sGranteeName As String
        Dim PartyValid As PartiesValidator

        Dim sAttachmentID As String = String.Empty
        Dim sFileName As String = String.Empty
        Dim sDocType As String = String.Empty
        Dim sFiledDate As String
        Dim iInstID As Integer = 0

        Dim depID As Integer

        Try
            sDocNumber = "Unknown"
            ' The number is read only when sDocNumberField is set; otherwise the document keeps
            ' the number Unknown. The BUR- prefix becomes BURSF-, so a value BUR-1045 is stored as
            ' BURSF-1045.
            If Not String.IsNullOrEmpty(sDocNumberField) Then
                sDocNumber = GlobalMethods.GetDataField(dataReader, sImageDocumentNumField).replace("BUR-", "BURSF-")
                If String.IsNullOrEmpty(sDocNumber) Then sDocNumber = "Unknown"
                ' The log template takes the number before cleaning, so log entries show the value
                ' as read while the document gets the cleaned text.
                newDocumentLog.DocNumber = sDocNumber
                sDocNumber = Cleaner.cleanText(sDocNumber, logsList, newDocumentLog)
            End If

            docValidator.setDocNumber(sDocNumber)

            sDocType = "BUR"
            ' The instrument ID for the fixed code drives the department lookup, while the
            ' validator resolves the same code separately for the document itself.
            iInstID = GlobalMethods.GetInstIDByCode(sqlDestConnection, sDocType)

            docValidator.setInstrumentCode(sqlDestConnection, sDocType, logsList, newDocumentLog)

            depID = GlobalMethods.GetDepartmentIDFromInstrument(sqlDestConnection, iInstID)

            docValidator.setDepartmentID(depID)


            'Filed Date  * pass it to pasrsedatetime to return value recdate
            sFiledDate = GlobalMethods.GetDataField(dataReader, filedDateField)

            Dim recDate As System.DateTime = Nothing
            ' A parse failure is caught here so that a bad filed date does not end the row. The
            ' validator gets Nothing with DEFAULT_DATE as its fallback, and an Invalid_Date entry
            ' records the raw text.
            Try
                If Not String.IsNullOrEmpty(sFiledDate) Then
                    recDate = GlobalMethods.ParseDateTime(sFiledDate, "RecDate", logsList, newDocumentLog)
                    docValidator.setRecordingDateTime(recDate, DEFAULT_DATE, logsList, newDocumentLog)
                Else
                    docValidator.setRecordingDateTime(Nothing, DEFAULT_DATE, logsList, newDocumentLog)
                End If

            Catch ex As Exception
                docValidator.setRecordingDateTime(Nothing, DEFAULT_DATE, logsList, newDocumentLog)
                logsList.Add(ConversionLogWriter.CreateLogEntry(newDocumentLog, "Invalid Rec Date", Nothing, "01/01/1800", sFiledDate, GlobalMethods.EventType.Invalid_Date))
            End Try

            'createDateTimeField
            docValidator.setCreateDateTime(GlobalMethods.GetDataFieldAsDateTime(dataReader, createDateTimeField, logsList, newDocumentLog), logsList, newDocumentLog)

            'modifiedDateTimeField
            docValidator.setLastModDateTime(GlobalMethods.GetDataFieldAsDateTime(dataReader, modifiedDateTimeField, logsList, newDocumentLog), logsList, newDocumentLog)

            ' Validate receives logsList and can add its own entries to it. The document it
            ' returns is what gets inserted.
            Dim docToValidate As Document = docValidator.Validate(logsList)

            ' Everything keyed to the new document depends on a positive row count. If the insert
            ' affects no rows, newDocID stays 0 and only the logs are stored.
            If InsertDocRecord(sqlDestConnection, docToValidate) > 0 Then
                ' The new ID is read back from the Documents table over the same connection, right
                ' after the insert.
                newDocID = GlobalMethods.GetNewRecordID(sqlDestConnection, "Documents")
                ' The conversion key links the source number and department to the new DocID.
                ' BURIAL_KEY in AttachmentID marks it as a burial scan, where the DD-214 routine
                ' uses DD_214_KEY.
                Dim DocConversion As ConversionKey = New ConversionKey() With {
                    .DocID = newDocID,
                    .DocumentID = sDocNumber,
                    .Department = depID.ToString,
                    .AttachmentID = BURIAL_KEY
                }


                ConversionKeyProvider.StoreConversionKey(DocConversion)

                ' The document-instrument link needs newDocID, so it can only be built after the
                ' insert.
                Dim docInst As DocumentInstrument = docValidator.ValidateDocInstrument(newDocID)

                DocumentInstruments.StoreDocumentInstrument(docInst)

                sGrantorName = GlobalMethods.GetDataField(dataReader, "Grantor")

                If Not String.IsNullOrEmpty(sGrantorName) Then

                    ' Commas are removed from the grantor name, so SMITH, JOHN becomes SMITH JOHN.
                    sGrantorName = sGrantorName.Replace(",", "")
                    PartyValid = New PartiesValidator

                    Dim partyType As PartiesValidator.PartyType = PartiesValidator.PartyType.Grantor

                    PartyValid.setPartyName(sGrantorName, logsList, newDocumentLog)

                    ' The sort order continues from the value GetPartySort returns for this
                    ' document and party type: a return of 2 gives this grantor sort order 3.
                    Dim partySort As Integer = GlobalMethods.GetPartySort(sqlDestConnection, newDocID, partyType)

                    PartyValid.setSortOrder(partySort + 1, logsList, newDocumentLog)
                    PartyValid.setPartyType(partyType)
                    PartyValid.setDocID(newDocID)
                    Dim newGrantor As Domain.Party = New Domain.Party()
                    ' When Validate returns Nothing, no party is stored and the document is kept
                    ' without a grantor.
                    newGrantor = PartyValid.Validate()
                    If newGrantor IsNot Nothing Then
                        ConversionStorage.DataController.Parties.StoreParty(newGrantor)

                    End If

                End If


                ' The Migrated event is written only for documents that were inserted, using the
                ' number held in the log template.
                GlobalMethods.InsertEventLogs(sqlDestConnection, newDocID, newDocumentLog.DocNumber, GlobalMethods.EventType.Migrated, 0)
            End If

            ' Each entry is stamped with newDocID, which is 0 when the insert did not succeed.
            ' Clearing the list afterwards keeps these entries out of the next row's batch.
            If logsList.Any Then
                For Each log In logsList
                    log.DocID = newDocID
                Next
                ConversionLogProvider.StoreConversionLogs(logsList)
                logsList.Clear()
            End If

        Catch ex As Exception
            ' The exception entry always uses DocID 0, and sFileName is always empty on this path.
            ' Entries already gathered for this row are stored with it, so none reach the next row.
            StoreLogs(logsList, 0)
            ' The exception entry is written directly rather than through logsList, and includes
            ' the inner exception text when there is one.
            GlobalMethods.WriteConversionLog(0, newDocumentLog.DocNumber, sFileName, sDocType, ex.Message, If(ex.InnerException IsNot Nothing, ex.InnerException.ToString, String.Empty), "Exception occurred creating scan file document record", GlobalMethods.ConversionSections.Documents.ToString, GlobalMethods.EventType.Exception.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' Converts one DD-214 scan row with the same steps and the same shared-logsList handling as
    ''' the burial routine. Only the instrument code DD-214 and the DD_214_KEY attachment key
    ''' differ.
    ''' </summary>
    Public Sub CreateScanFileDD214DocumentRecords(ByVal dataReader As Object, ByVal sqlDestConnection As SqlConnection, ByVal cmdDest As SqlCommand, ByVal logsList As List(Of ConversionLog))
        Dim docValidator As DocumentsValidator = New DocumentsValidator()
        Dim sDocNumber As String
        Dim newDocID As Integer
        Dim newDocForeignKey As String

        Dim newDocumentLog As Domain.ConversionLog = New Domain.ConversionLog()
        newDocumentLog.DocNumber = "Unknown"
        newDocumentLog.ConversionSection = GlobalMethods.ConversionSections.Documents.ToString

        Dim sGrantorName As String
        Dim sGranteeName As String
        Dim PartyValid As PartiesValidator

        Dim sAttachmentID As String = String.Empty
        Dim sFileName As String = String.Empty
        Dim sDocType As String = String.Empty
        Dim sFiledDate As String
        Dim iInstID As Integer = 0

        Dim depID As Integer

        Try
            sDocNumber = "Unknown"
            If Not String.IsNullOrEmpty(sDocNumberField) Then
                ' The same BUR- to BURSF- replacement used for burials is applied to the DD-214
                ' document number.
                sDocNumber = GlobalMethods.GetDataField(dataReader, sImageDocumentNumField).replace("BUR-", "BURSF-")
                If String.IsNullOrEmpty(sDocNumber) Then sDocNumber = "Unknown"
                newDocumentLog.DocNumber = sDocNumber
                sDocNumber = Cleaner.cleanText(sDocNumber, logsList, newDocumentLog)
            End If

            docValidator.setDocNumber(sDocNumber)

            ' The fixed code DD-214 selects the instrument and, through it, the department for
            ' every row converted here.
            sDocType = "DD-214"
            iInstID = GlobalMethods.GetInstIDByCode(sqlDestConnection, sDocType)

            docValidator.setInstrumentCode(sqlDestConnection, sDocType, logsList, newDocumentLog)

            depID = GlobalMethods.GetDepartmentIDFromInstrument(sqlDestConnection, iInstID)

            docValidator.setDepartmentID(depID)


            'Filed Date  * pass it to pasrsedatetime to return value recdate
            sFiledDate = GlobalMethods.GetDataField(dataReader, filedDateField)

            Dim recDate As System.DateTime = Nothing
            Try
                If Not String.IsNullOrEmpty(sFiledDate) Then
                    recDate = GlobalMethods.ParseDateTime(sFiledDate, "RecDate", logsList, newDocumentLog)
                    docValidator.setRecordingDateTime(recDate, DEFAULT_DATE, logsList, newDocumentLog)
                Else
                    docValidator.setRecordingDateTime(Nothing, DEFAULT_DATE, logsList, newDocumentLog)
                End If

            Catch ex As Exception
                ' As in the burial routine, a filed date that fails to parse leaves the recording
                ' date to the validator's DEFAULT_DATE fallback, and the raw text is logged.
                docValidator.setRecordingDateTime(Nothing, DEFAULT_DATE, logsList, newDocumentLog)
                logsList.Add(ConversionLogWriter.CreateLogEntry(newDocumentLog, "Invalid Rec Date", Nothing, "01/01/1800", sFiledDate, GlobalMethods.EventType.Invalid_Date))
            End Try

            'createDateTimeField
            docValidator.setCreateDateTime(GlobalMethods.GetDataFieldAsDateTime(dataReader, createDateTimeField, logsList, newDocumentLog), logsList, newDocumentLog)

            'modifiedDateTimeField
            docValidator.setLastModDateTime(GlobalMethods.GetDataFieldAsDateTime(dataReader, modifiedDateTimeField, logsList, newDocumentLog), logsList, newDocumentLog)

            Dim docToValidate As Document = docValidator.Validate(logsList)

            ' If no row is inserted, newDocID keeps its default of 0, and no key, instrument link,
            ' party or event is written.
            If InsertDocRecord(sqlDestConnection, docToValidate) > 0 Then
                newDocID = GlobalMethods.GetNewRecordID(sqlDestConnection, "Documents")
                ' DD_214_KEY in AttachmentID marks this conversion key as belonging to a DD-214
                ' scan.
                Dim DocConversion As ConversionKey = New ConversionKey() With {
                    .DocID = newDocID,
                    .DocumentID = sDocNumber,
                    .Department = depID.ToString,
                    .AttachmentID = DD_214_KEY
                }


                ConversionKeyProvider.StoreConversionKey(DocConversion)

                Dim docInst As DocumentInstrument = docValidator.ValidateDocInstrument(newDocID)

                DocumentInstruments.StoreDocumentInstrument(docInst)

                sGrantorName = GlobalMethods.GetDataField(dataReader, "Grantor")

                If Not String.IsNullOrEmpty(sGrantorName) Then

                    sGrantorName = sGrantorName.Replace(",", "")
                    PartyValid = New PartiesValidator

                    Dim partyType As PartiesValidator.PartyType = PartiesValidator.PartyType.Grantor

                    PartyValid.setPartyName(sGrantorName, logsList, newDocumentLog)

                    Dim partySort As Integer = GlobalMethods.GetPartySort(sqlDestConnection, newDocID, partyType)

                    ' The grantor is placed one past the sort value GetPartySort returns for this
                    ' document.
                    PartyValid.setSortOrder(partySort + 1, logsList, newDocumentLog)
                    PartyValid.setPartyType(partyType)
                    PartyValid.setDocID(newDocID)
                    Dim newGrantor As Domain.Party = New Domain.Party()
                    newGrantor = PartyValid.Validate()
                    If newGrantor IsNot Nothing Then
                        ConversionStorage.DataController.Parties.StoreParty(newGrantor)

                    End If

                End If


                GlobalMethods.InsertEventLogs(sqlDestConnection, newDocID, newDocumentLog.DocNumber, GlobalMethods.EventType.Migrated, 0)
            End If

            ' Entries are stamped with newDocID (0 after a failed insert), then stored and cleared
            ' before the next row.
            If logsList.Any Then
                For Each log In logsList
                    log.DocID = newDocID
                Next
                ConversionLogProvider.StoreConversionLogs(logsList)
                logsList.Clear()
            End If

        Catch ex As Exception
            ' Entries gathered before the exception are stored under DocID 0, since no reliable
            ' new ID exists on this path.
            StoreLogs(logsList, 0)
            ' sFileName is never assigned in this routine, so the exception entry always carries
            ' an empty file name.
            GlobalMethods.WriteConversionLog(0, newDocumentLog.DocNumber, sFileName, sDocType, ex.Message, If(ex.InnerException IsNot Nothing, ex.InnerException.ToString, String.Empty), "Exception occurred creating scan file document record", GlobalMethods.ConversionSections.Documents.ToString, GlobalMethods.EventType.Exception.ToString)
        End Try
    End Sub

End Module
