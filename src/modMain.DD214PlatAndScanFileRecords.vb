Option Strict Off
Option Explicit On

Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports ConversionStorage.DataController
Imports ConversionStorage.Domain
Imports EvteNia.GlobalMethods

Partial Module modMain

    ''' <summary>
    ''' Converts one row of dd214DocumentsTable into a DD-214 document with the veteran as its
    ''' grantor. The instrument is militaryInstrumentTypeCode and the department is that
    ''' instrument's. The conversion key holds the cleaned militaryDocNumField value under
    ''' DD_214_KEY. instMap is not used (the caller passes Nothing).
    ''' </summary>
    Public Sub ProcessDD214DocumentRecords(reader As OdbcDataReader, con As SqlConnection, status As Status, cmdDest As SqlCommand, logs As List(Of ConversionLog), instMap As Dictionary(Of String, String))
        Dim validator As New DocumentsValidator
        Dim log As New ConversionLog With {.DocNumber = "Unknown", .ConversionSection = ConversionSections.Documents.ToString}
        Try
            Dim docNumber As String = GetDataField(reader, militaryDocNumField)
            If String.IsNullOrEmpty(docNumber) Then docNumber = "Unknown"
            log.DocNumber = docNumber
            docNumber = Cleaner.cleanText(docNumber, logs, log)
            validator.setDocNumber(docNumber)
            status.UpdateStatus("Processing DD-214 doc# " & docNumber, False)
            If docNumber.Contains(" ") Then
                Throw New DataFormatException("Document Number has spaces in it so we know we need to fix them")
            End If

            validator.setInstrumentCode(con, militaryInstrumentTypeCode, logs, log)
            Dim dept As Integer = GetDepartmentIDFromInstrument(con, GetInstIDByCode(con, militaryInstrumentTypeCode))
            validator.setDepartmentID(dept)
            SetRecordingDateTime(validator, GetDataField(reader, filedDateField), GetDataField(reader, recordTimeField), logs, log)
            validator.setDocumentDate(GetDataFieldAsDate(reader, militaryDischargeDateField, logs, log), logs, log)
            validator.setCreateDateTime(GetDataFieldAsDateTime(reader, createDateTimeField, logs, log), logs, log)
            validator.setLastModDateTime(GetDataFieldAsDateTime(reader, modifiedDateTimeField, logs, log), logs, log)
            validator.setReturnTo(GetDataField(reader, militaryReturnToField), logs, log)
            validator.setReturnAdd1(GetDataField(reader, militaryReturnAdd1Field), logs, log)
            validator.setReturnAdd2(GetDataField(reader, militaryReturnAdd2Field), logs, log)

            ' The service details have no column of their own, so each non-empty one becomes a
            ' labelled note, in this order, as the burial details do.
            Dim notes As New Dictionary(Of String, String) From {
                {"Military Branch", militaryBranchField}, {"Discharge Type", militaryDischargeTypeField},
                {"Service Number", militaryServiceNumberField}, {"Notes", militaryCommentsField}}
            For Each note In notes
                Dim value As String = GetDataField(reader, note.Value)
                If Not String.IsNullOrEmpty(value) Then validator.setNotes(note.Key & ": " & value, logs, log)
            Next

            ' The veteran's full name, else "Last First Middle" as the deed parties build it (run
            ' together when the last name is over 39 characters).
            Dim veteran As String = GetDataField(reader, militaryVeteranFullNameField)
            If String.IsNullOrEmpty(veteran) Then
                Dim lastName As String = GetDataField(reader, militaryVeteranLastNameField)
                veteran = String.Join(If(Len(lastName) > 39, "", " "), {lastName, GetDataField(reader, militaryVeteranFirstNameField), GetDataField(reader, militaryVeteranMiddleNameField)}.Where(Function(s) Not String.IsNullOrEmpty(s)))
            End If

            StoreDocumentWithKey(validator, docNumber, dept, DD_214_KEY, Trim(veteran), con, logs, log)
        Catch ex As Exception
            StoreLogs(logs, 0)
            WriteConversionLog(0, log.DocNumber, String.Empty, militaryInstrumentTypeCode, ex.Message, If(ex.InnerException IsNot Nothing, ex.InnerException.ToString, String.Empty), "Exception occurred creating DD-214 document record", ConversionSections.Documents.ToString, EventType.Exception.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Converts a row of platDocumentsTable unless its number is already converted as a plat
    ''' (IsPlatDocument, from the deed table) or as a deed; the new document is keyed under
    ''' PLAT_KEY.
    ''' </summary>
    Public Sub ProcessPlatDocumentRecordsNotInDeeds(reader As OdbcDataReader, con As SqlConnection, status As Status, cmdDest As SqlCommand, logs As List(Of ConversionLog), instMap As Dictionary(Of String, String))
        Dim docNumber As String = String.Empty
        Try
            docNumber = GetDataField(reader, sDocNumberField)
            If GetKeyIdWithAttachment(con, docNumber, PLAT_KEY) > 0 OrElse GetKeyIdWithAttachment(con, docNumber, DEED_KEY) > 0 Then
                status.UpdateStatus("Plat doc# " & docNumber & " already converted with the deeds", False)
                Exit Sub
            End If
        Catch ex As Exception
            WriteConversionLog(0, docNumber, String.Empty, String.Empty, ex.Message, If(ex.InnerException IsNot Nothing, ex.InnerException.ToString, String.Empty), "Exception occurred looking up plat document record", ConversionSections.Documents.ToString, EventType.Exception.ToString)
            Exit Sub
        End Try
        ProcessSourceDocumentRecord(reader, Nothing, con, status, logs, PLAT_KEY, "PLAT")
    End Sub

    ''' <summary>
    ''' True when docNumber is in poaDocumentsTable; that row is then converted by
    ''' ProcessPOADocumentRecords, with the deed row filling its gaps.
    ''' </summary>
    Public Function IsPOADocument(conSrc As Object, con As SqlConnection, deedReader As OdbcDataReader, status As Status, docNumber As String) As Boolean
        Return ConvertMatchingSourceRow(conSrc, poaDocumentsTable, docNumber,
            Sub(row) ProcessPOADocumentRecords(row, con, deedReader, New SqlCommand(String.Empty, con), status, New List(Of ConversionLog), Nothing))
    End Function

    ''' <summary>
    ''' True when docNumber is in lisPendenDocumentsTable; that row is then converted, keyed under
    ''' LIS_PENDEN_KEY (instrument falling back to LIS_PENDEN_DEFAULT_TYPE).
    ''' </summary>
    Public Function IsLisPendenDocument(conSrc As Object, con As SqlConnection, deedReader As OdbcDataReader, status As Status, docNumber As String) As Boolean
        Return ConvertMatchingSourceRow(conSrc, lisPendenDocumentsTable, docNumber,
            Sub(row) ProcessSourceDocumentRecord(row, deedReader, con, status, New List(Of ConversionLog), LIS_PENDEN_KEY, LIS_PENDEN_DEFAULT_TYPE))
    End Function

    ''' <summary>
    ''' True when docNumber is in platDocumentsTable; that row is then converted, keyed under
    ''' PLAT_KEY (instrument falling back to "PLAT").
    ''' </summary>
    Public Function IsPlatDocument(conSrc As Object, con As SqlConnection, deedReader As OdbcDataReader, status As Status, docNumber As String) As Boolean
        Return ConvertMatchingSourceRow(conSrc, platDocumentsTable, docNumber,
            Sub(row) ProcessSourceDocumentRecord(row, deedReader, con, status, New List(Of ConversionLog), PLAT_KEY, "PLAT"))
    End Function

    ''' <summary>
    ''' Image-index row (FILEDDOC) with no converted document. The number is rebuilt exactly as
    ''' ProcessImages rebuilds it before looking it up under SCANFILE_FILED_DOC_KEY: trailing
    ''' letters stripped (each strip turns every "-" into "-0"), "TX0" back to "TX-", and "FD-" in
    ''' front when no dash is left. For example "TX-12AB" gives "TX-0012" and "123A" "FD-123"; a
    ''' number with no digits keeps its first character.
    ''' </summary>
    Public Sub CreateScanFileFiledDocument(reader As Object, con As SqlConnection, cmdDest As SqlCommand, logs As List(Of ConversionLog))
        Dim docNumber As String = GetDataField(reader, sImageDocumentNumField)
        Dim log As New ConversionLog With {.DocNumber = docNumber, .ConversionSection = ConversionSections.Documents.ToString}
        While Len(docNumber) > 1 AndAlso Not IsNumeric(docNumber.Substring(Len(docNumber) - 1))
            docNumber = docNumber.Substring(0, Len(docNumber) - 1)
            If docNumber.Contains("-") Then docNumber = docNumber.Replace("-", "-0")
        End While
        docNumber = docNumber.Replace("TX0", "TX-")
        If Not docNumber.Contains("-") Then docNumber = "FD-" + docNumber
        ' Department 2 (liens/FBN) when the row's instrument has none.
        CreateScanFileDocument(docNumber, 2, SCANFILE_FILED_DOC_KEY, reader, con, logs, log)
    End Sub

    ''' <summary>
    ''' Image-index row with no converted document: stores it under attachmentKey
    ''' (SCANFILE_PLAT_KEY or SCANFILE_REC_DOC_KEY) by its cleaned sImageDocumentNumField value and
    ''' returns that number for the caller's lookup.
    ''' </summary>
    Public Function CreateScanFileRecordedDocument(attachmentKey As String, reader As Object, con As SqlConnection, cmdDest As SqlCommand, logs As List(Of ConversionLog)) As String
        Dim log As New ConversionLog With {.DocNumber = GetDataField(reader, sImageDocumentNumField), .ConversionSection = ConversionSections.Documents.ToString}
        Dim docNumber As String = Cleaner.cleanText(log.DocNumber, logs, log)
        ' Department 1 (real estate) when the row's instrument has none.
        CreateScanFileDocument(docNumber, 1, attachmentKey, reader, con, logs, log)
        Return docNumber
    End Function

    ''' <summary>
    ''' Runs the SELECT of tableName for docNumber (column sDocNumberField) on the source and hands
    ''' the first matching row to convert. False when no row matches or the lookup fails.
    ''' </summary>
    Private Function ConvertMatchingSourceRow(conSrc As Object, tableName As String, docNumber As String, convert As Action(Of OdbcDataReader)) As Boolean
        Try
            Using cmd As New OdbcCommand("SELECT * FROM " & tableName & " WHERE " & sDocNumberField & " = ?")
                cmd.Connection = conSrc
                cmd.Parameters.AddWithValue(sDocNumberField, docNumber)
                Using row As OdbcDataReader = cmd.ExecuteReader()
                    If Not row.Read() Then Return False
                    convert(row)
                End Using
            End Using
            Return True
        Catch ex As Exception
            WriteConversionLog(0, docNumber, String.Empty, String.Empty, ex.Message, If(ex.InnerException IsNot Nothing, ex.InnerException.ToString, String.Empty), "Exception occurred looking up " & tableName, ConversionSections.Documents.ToString, EventType.Exception.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' One lis penden or plat row as a real-estate document (department 1), keyed under
    ''' attachmentKey by its cleaned sDocNumberField value. Instrument: the row's code, else the
    ''' deed row's, else defaultInstCode. When the row has no filed date, the filed date and time
    ''' come from the deed row, and so does a document date the row lacks (deedRow may be Nothing).
    ''' </summary>
    Private Sub ProcessSourceDocumentRecord(row As Object, deedRow As Object, con As SqlConnection, status As Status, logs As List(Of ConversionLog), attachmentKey As String, defaultInstCode As String)
        Dim validator As New DocumentsValidator
        Dim log As New ConversionLog With {.DocNumber = "Unknown", .ConversionSection = ConversionSections.Documents.ToString}
        Dim instCode As String = String.Empty
        Try
            Dim docNumber As String = GetDataField(row, sDocNumberField)
            If String.IsNullOrEmpty(docNumber) Then docNumber = "Unknown"
            log.DocNumber = docNumber
            docNumber = Cleaner.cleanText(docNumber, logs, log)
            validator.setDocNumber(docNumber)
            status.UpdateStatus("Processing " & attachmentKey & " doc# " & docNumber, False)
            If docNumber.Contains(" ") Then
                Throw New DataFormatException("Document Number has spaces in it so we know we need to fix them")
            End If

            instCode = Cleaner.cleanText(GetDataField(row, docInstCodeField), logs, log)
            If GetInstIDByCode(con, instCode) = 0 AndAlso deedRow IsNot Nothing Then instCode = Cleaner.cleanText(GetDataField(deedRow, docInstCodeField), logs, log)
            If GetInstIDByCode(con, instCode) = 0 Then instCode = defaultInstCode
            validator.setInstrumentCode(con, instCode, logs, log)
            validator.setDepartmentID(1)

            Dim dateRow As Object = If(String.IsNullOrEmpty(GetDataField(row, filedDateField)) AndAlso deedRow IsNot Nothing, deedRow, row)
            SetRecordingDateTime(validator, GetDataField(dateRow, filedDateField), GetDataField(dateRow, recordTimeField), logs, log)
            validator.setDocumentDate(If(GetDataFieldAsDate(row, documentDateField, logs, log), GetDataFieldAsDate(deedRow, documentDateField, logs, log)), logs, log)
            validator.setCreateDateTime(GetDataFieldAsDateTime(row, createDateTimeField, logs, log), logs, log)
            validator.setLastModDateTime(GetDataFieldAsDateTime(row, modifiedDateTimeField, logs, log), logs, log)

            StoreDocumentWithKey(validator, docNumber, 1, attachmentKey, String.Empty, con, logs, log)
        Catch ex As Exception
            StoreLogs(logs, 0)
            WriteConversionLog(0, log.DocNumber, String.Empty, instCode, ex.Message, If(ex.InnerException IsNot Nothing, ex.InnerException.ToString, String.Empty), "Exception occurred creating " & attachmentKey & " document record", ConversionSections.Documents.ToString, EventType.Exception.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Scan-file document from an image-index row: the row's docInstCodeField instrument (its
    ''' department, else defaultDept), filed date, and its Grantor (commas removed) as grantor.
    ''' </summary>
    Private Sub CreateScanFileDocument(docNumber As String, defaultDept As Integer, attachmentKey As String, reader As Object, con As SqlConnection, logs As List(Of ConversionLog), log As ConversionLog)
        Dim validator As New DocumentsValidator
        Dim instCode As String = String.Empty
        Try
            validator.setDocNumber(docNumber)
            instCode = GetDataField(reader, docInstCodeField)
            validator.setInstrumentCode(con, instCode, logs, log)
            Dim dept As Integer = GetDepartmentIDFromInstrument(con, GetInstIDByCode(con, instCode))
            If dept = 0 Then dept = defaultDept
            validator.setDepartmentID(dept)
            SetRecordingDateTime(validator, GetDataField(reader, filedDateField), String.Empty, logs, log)
            validator.setCreateDateTime(GetDataFieldAsDateTime(reader, createDateTimeField, logs, log), logs, log)
            validator.setLastModDateTime(GetDataFieldAsDateTime(reader, modifiedDateTimeField, logs, log), logs, log)

            StoreDocumentWithKey(validator, docNumber, dept, attachmentKey, GetDataField(reader, "Grantor").Replace(",", ""), con, logs, log)
        Catch ex As Exception
            StoreLogs(logs, 0)
            WriteConversionLog(0, log.DocNumber, String.Empty, instCode, ex.Message, If(ex.InnerException IsNot Nothing, ex.InnerException.ToString, String.Empty), "Exception occurred creating scan file document record", ConversionSections.Documents.ToString, EventType.Exception.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The recording date from the filed date (with the time in DATE_FORMAT_TIME1 when there is
    ''' one); empty or unparsable gives DEFAULT_DATE, unparsable also an Invalid Rec Date log.
    ''' </summary>
    Private Sub SetRecordingDateTime(validator As DocumentsValidator, fileDate As String, fileTime As String, logs As List(Of ConversionLog), log As ConversionLog)
        Try
            If String.IsNullOrEmpty(fileDate) Then
                validator.setRecordingDateTime(Date.MinValue, DEFAULT_DATE, logs, log)
            ElseIf String.IsNullOrEmpty(fileTime) Then
                validator.setRecordingDateTime(ParseDateTime(fileDate, "RecDate", logs, log).Value, DEFAULT_DATE, logs, log)
            Else
                validator.setRecordingDateTime(ParseDateTime(fileDate & " " & fileTime, "RecDate", logs, log, DATE_FORMAT_TIME1).Value, DEFAULT_DATE, logs, log)
            End If
        Catch ex As Exception
            validator.setRecordingDateTime(Date.MinValue, DEFAULT_DATE, logs, log)
            logs.Add(ConversionLogWriter.CreateLogEntry(log, "Invalid Rec Date", Nothing, "01/01/1800", fileDate, EventType.Invalid_Date))
        End Try
    End Sub

    ''' <summary>
    ''' Inserts the validated document; on success stores its conversion key (documentID,
    ''' attachmentKey), instrument, grantor party (when grantorName is not empty) and Migrated
    ''' event. Then stores the record's logs with the new DocID (0 when the insert failed) and
    ''' clears them.
    ''' </summary>
    Private Sub StoreDocumentWithKey(validator As DocumentsValidator, documentID As String, dept As Integer, attachmentKey As String, grantorName As String, con As SqlConnection, logs As List(Of ConversionLog), log As ConversionLog)
        Dim newDocID As Integer = 0
        If InsertDocRecord(con, validator.Validate(logs)) > 0 Then
            newDocID = GetNewRecordID(con, "Documents")
            ConversionKeyProvider.StoreConversionKey(New ConversionKey With {.DocID = newDocID, .DocumentID = documentID, .Department = dept.ToString, .AttachmentID = attachmentKey})
            DocumentInstruments.StoreDocumentInstrument(validator.ValidateDocInstrument(newDocID))
            If Not String.IsNullOrEmpty(grantorName) Then
                Dim partyValidator As New PartiesValidator
                partyValidator.setPartyName(grantorName, logs, log)
                partyValidator.setSortOrder(GetPartySort(con, newDocID, PartiesValidator.PartyType.Grantor) + 1, logs, log)
                partyValidator.setPartyType(PartiesValidator.PartyType.Grantor)
                partyValidator.setDocID(newDocID)
                Dim grantor As Party = partyValidator.Validate()
                If grantor IsNot Nothing Then Parties.StoreParty(grantor)
            End If
            InsertEventLogs(con, newDocID, log.DocNumber, EventType.Migrated, 0)
        End If
        StoreLogs(logs, newDocID)
    End Sub

    ''' <summary>
    ''' Stores the record's pending logs under docID and clears the list, so none is left for the
    ''' next record (the callers share one list across rows).
    ''' </summary>
    Private Sub StoreLogs(logs As List(Of ConversionLog), docID As Integer)
        If logs.Any Then
            For Each l As ConversionLog In logs
                l.DocID = docID
            Next
            ConversionLogProvider.StoreConversionLogs(logs)
            logs.Clear()
        End If
    End Sub

End Module
