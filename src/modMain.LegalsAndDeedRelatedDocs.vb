' Converts legal-description rows and deed-related-document rows from an ODBC source into the
' destination store. ProcessLegalRecords takes the reader's current row, finds the owning
' document's ID over the SQL connection, fills a LegalsValidator field by field and stores the
' resulting Legal, plus an assessor number when the row has a parcel. ConvertDeedRelatedDocs opens
' a reader over the deed documents table, sizes a Status from a row count, and hands each row to
' ProcessDeedRelatedDocs until the rows run out or the cancel box is ticked.
' ProcessDeedRelatedDocs tries several document keys to find the owner, then links the related
' number by ID when it resolves. Each per-row method catches its own exceptions and flushes its
' log entries, so one bad row does not stop the loop.
Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports ConversionStorage
Imports ConversionStorage.DataController
Imports ConversionStorage.Domain
Imports System.Deployment.Application



Module modMain

#Region "modMain"


    Public Sub ProcessLegalRecords(ByVal dataReader As Object, ByVal sqlDestConnection As SqlClient.SqlConnection,
                               ByVal status As Status, ByVal logsList As List(Of ConversionLog))

        Dim lValidator As New LegalsValidator
        Dim DocID As Integer = 0
        Dim strDocID As String = String.Empty
        ' The same log entry is passed to every setter below, so each validation message carries
        ' the Legals section and this row's document number.
        Dim cl As New ConversionLog With {.ConversionSection = GlobalMethods.ConversionSections.Legals.ToString}
        Dim lw As New ConversionLogWriter(GlobalMethods.ConversionSections.Legals)
        Dim DocNumber As String
        Try
            DocNumber = GetDataField(dataReader, sDocNumberField)
            cl.DocNumber = DocNumber
            strDocID = DocNumber
            DocID = GetKeyIdWithAttachment(sqlDestConnection, strDocID, DEED_KEY)
            ' Fallback for long numbers written with a doubled zero. For example, "2001-001234"
            ' (11 characters) finds nothing, so "2001-01234" is tried. Replace changes every "-00"
            ' in the string, not just the first.
            If DocID = 0 And Len(DocNumber) > 10 Then
                If DocNumber.Contains("-00") Then
                    strDocID = DocNumber.Replace("-00", "-0")
                    DocID = GetKeyIdWithAttachment(sqlDestConnection, strDocID, DEED_KEY)
                    ' A match found only through the altered number is reported on the form log,
                    ' with both spellings shown.
                    If DocID > 0 And DocNumber <> DocNumber.Replace("-00", "-0") Then
                        frmMain.WriteLogEntry("    Mismatch between Doc# formats Deed Name Doc#: " & DocNumber & " Deed Doc#: " & DocNumber.Replace("-00", "-0"))
                    End If
                End If
            End If
            If DocID > 0 Then
                ' Foreign Keys
                lValidator.setDocID(DocID)
                ' City and subdivision codes are mapped to destination IDs before they reach the
                ' validator, and these setters take no log list.
                lValidator.setCityID(GetCityIDByCode(sqlDestConnection, GetDataField(dataReader, legalCityField)))
                lValidator.setSubdivisionID(GetSubIDByCode(sqlDestConnection, GetDataField(dataReader, legalSubdivisionField)))

                ' Non Foreign Keys
                lValidator.setBlock(GetDataField(dataReader, legalBlockField), logsList, cl)

                lValidator.setLot(GetDataField(dataReader, legalLotField), logsList, cl)

                lValidator.setTwp(GetDataField(dataReader, legalTwpField), logsList, cl)

                lValidator.setRange(GetDataField(dataReader, legalRgeField), logsList, cl)

                lValidator.setSection(GetDataField(dataReader, legalSecField), logsList, cl)

                ' Numeric fields go through GetDataFieldAsInteger, which gets the log list and
                ' entry so that a bad conversion can be recorded.
                lValidator.setAbstractNumber(GetDataFieldAsInteger(dataReader, legalAbstractNumberField, logsList, cl))

                lValidator.setSurveyName(GetDataField(dataReader, legalSurveyNameField), logsList, cl)

                lValidator.setCustom1(GetDataField(dataReader, legal1Field), logsList, cl)

                lValidator.setCustom2(GetDataField(dataReader, legal2Field), logsList, cl)

                lValidator.setCustom3(GetDataField(dataReader, legal3Field), logsList, cl)

                lValidator.setNotes(GetDataField(dataReader, legalNotesField))

                lValidator.setPage(GetDataFieldAsInteger(dataReader, legalPageField, logsList, cl))
                ' When a sort-order column name is configured, the row supplies the position.
                ' Otherwise the legal goes after the value getLegalSort returns for this DocID: a
                ' result of 2 gives sort 3.
                If Not String.IsNullOrWhiteSpace(legalSortOrderField) Then
                    lValidator.setLegalSort(GetDataFieldAsInteger(dataReader, legalSortOrderField, logsList, cl))
                Else
                    Dim cnt As Integer = getLegalSort(sqlDestConnection, DocID)
                    lValidator.setLegalSort(cnt + 1)
                End If

                ' Validate runs only after every setter, so the Legal it builds reflects all
                ' fields read above.
                Dim cLeg As Legal = lValidator.Validate()
                legals.StoreLegal(cLeg)

                Dim ParcelNum As String = GetDataField(dataReader, legalParcelNumberField)

                ' An assessor number is stored only for a non-empty parcel value, and it is tied
                ' to the same DocID as the legal.
                If Not String.IsNullOrEmpty(ParcelNum) Then
                    Dim assValidator As New AssessorNumbersValidator
                    assValidator.setDocID(DocID)
                    assValidator.setAssessorNumber(ParcelNum, True, logsList, cl)
                    Dim cAss As Domain.AssessorNumber = assValidator.Validate()
                    DataController.assessorNumber.StoreAssessorNumber(cAss)
                End If
            End If
        Catch ex As Exception
            ' DocID is still 0 here if the failure came before the lookup succeeded. strDocID may
            ' hold the altered "-0" spelling.
            ConversionLogWriter.LogException(DocID, strDocID, GlobalMethods.ConversionSections.Legals, "Exception occurred while writing legal record", ex, GlobalMethods.EventType.Exception)
        End Try

        'Save Log Entry
        If logsList.Any Then
            ' Runs after the Try block, so entries are stored even after an exception. Clearing
            ' empties the caller's list for the next record.
            ConversionLogProvider.StoreConversionLogs(logsList)
            logsList.Clear()
        End If
    End Sub


    Public Sub ConvertDeedRelatedDocs(ByVal conSrc As Object, ByVal sqlDestConnection As SqlClient.SqlConnection)

        'Set up OdbcCommand object
        Dim tblDeedRelated As New DataTable
        Dim currentCommand As New SqlCommand
        ' These are declared As Object, so their members are bound late and resolved only at run
        ' time.
        Dim odbcSelectCMD, odbcRecordCountCMD, odbcAdapter As Object
        Dim TableName As String = String.Empty
        Dim strSQL As String
        Dim recCount As Integer = 0
        Dim status As Status

        odbcSelectCMD = New OdbcCommand
        odbcRecordCountCMD = New OdbcCommand
        odbcAdapter = New OdbcDataAdapter
        TableName = deedDocumentsTable
        odbcSelectCMD.Connection = conSrc
        odbcRecordCountCMD.Connection = conSrc
        currentCommand.Connection = sqlDestConnection

        ' A string comparison against '' keeps only rows with a non-empty OriginalDocNum. NULLs
        ' fail the comparison and are left out too.
        strSQL = "SELECT * FROM " & TableName & " WHERE OriginalDocNum > '' "
        odbcSelectCMD.CommandText = strSQL

        ' Only the count feeds Status. When network deployed or the data-table box is clear, a
        ' COUNT(*) query is used, and Val of the result concatenated with "" turns an empty result
        ' into 0. Otherwise the whole table is filled with no timeout just to read Rows.Count.
        If ApplicationDeployment.IsNetworkDeployed Or Not frmMain.chkDataTable.Checked Then
            odbcRecordCountCMD.CommandText = "SELECT COUNT(*) FROM " & TableName & " WHERE OriginalDocNum > '' "
            recCount = CInt(Val(odbcRecordCountCMD.ExecuteScalar & ""))
        Else
            odbcAdapter.SelectCommand = odbcSelectCMD
            odbcAdapter.SelectCommand.CommandTimeout = 0
            odbcAdapter.Fill(tblDeedRelated)
            recCount = tblDeedRelated.Rows.Count
        End If

        status = New Status(recCount)
        ' The reader runs the select on its own, separate from any DataTable fill above.
        Dim dataReader As OdbcDataReader = odbcSelectCMD.executeReader

        Try
            ' The cancel box is checked on every pass, so a cancel stops the loop before the next
            ' row is processed.
            Do While dataReader.Read And Not frmMain.CheckBoxCancel.Checked
                status.incrementCount()
                ProcessDeedRelatedDocs(dataReader, sqlDestConnection, status)
            Loop
        Finally
            ' The reader is closed and the commands disposed even if an exception escapes a row.
            dataReader.Close()
            currentCommand.Dispose()
            odbcSelectCMD.Dispose()
            odbcRecordCountCMD.Dispose()
            odbcAdapter.Dispose()
        End Try
    End Sub


    Public Sub ProcessDeedRelatedDocs(ByVal dataReader As Object, ByVal sqlDestconnection As SqlClient.SqlConnection, ByVal status As Status)

        ' Each call has its own log list, so entries never carry over between rows.
        Dim logsList As New List(Of ConversionLog)

        Dim DocID As Integer = 0
        Dim strDocID As String = String.Empty
        Dim RelatedID As Integer = 0
        Dim rValidator As New RelatedDocsValidator
        Dim DocNumberExists As Boolean = False
        Dim RelatedDocumentNumber As String = ""
        Dim OrigRelatedDocumentNumber As String = ""

        Try

            ' sDocNumberField names the owning document. sOrigDocNumberField, read below, names
            ' the document it refers to.
            RelatedDocumentNumber = GetDataField(dataReader, sDocNumberField)
            strDocID = RelatedDocumentNumber
            status.UpdateStatus("Converting Deed Related for doc# " & RelatedDocumentNumber, False)
            'look for deed
            DocID = GetKeyIdWithAttachment(sqlDestconnection, strDocID, DEED_KEY)
            ' Keys are tried in a fixed order: DEED_KEY, PLAT_KEY, LIS_PENDEN_KEY, POA_KEY, then
            ' DD_214_KEY. The first non-zero ID wins.
            If DocID = 0 Then
                DocID = GetKeyIdWithAttachment(sqlDestconnection, strDocID, PLAT_KEY)
                If DocID = 0 Then
                    DocID = GetKeyIdWithAttachment(sqlDestconnection, strDocID, LIS_PENDEN_KEY)
                    If DocID = 0 Then
                        DocID = GetKeyIdWithAttachment(sqlDestconnection, strDocID, POA_KEY)
                        If DocID = 0 Then
                            DocID = GetKeyIdWithAttachment(sqlDestconnection, strDocID, DD_214_KEY)
                        End If
                    End If
                End If
            End If

            OrigRelatedDocumentNumber = GetDataField(dataReader, sOrigDocNumberField)
            If DocID > 0 Then
                rValidator.setDocID(DocID)
                ' Nothing is passed as the log entry, so validation messages here rely on logsList
                ' alone.
                rValidator.setRelatedDocNumber(OrigRelatedDocumentNumber, True, logsList, Nothing)
                Dim crDoc As New RelatedDocument
                crDoc = rValidator.Validate()
                ' The related number is looked up without a document key, so it can match any
                ' document type.
                RelatedID = GetKeyId(sqlDestconnection, crDoc.RelatedDocNumber)

                ' begin deedline fix
                If RelatedID = 0 And Len(OrigRelatedDocumentNumber) > 10 Then
                    ' Same doubled-zero retry as for legals, applied to the raw original number
                    ' rather than the validated one.
                    If OrigRelatedDocumentNumber.Contains("-00") Then
                        RelatedID = GetKeyId(sqlDestconnection, OrigRelatedDocumentNumber.Replace("-00", "-0"))
                    End If
                End If
                ' end deedline fix
                If RelatedID > 0 Then
                    ' Once resolved, the link is kept by ID and the number text is blanked. When
                    ' unresolved, only the number text is stored.
                    crDoc.RelatedDocID = RelatedID
                    crDoc.RelatedDocNumber = String.Empty
                End If
                'Save it
                relatedDocs.StoreRelatedDoc(crDoc)
            Else
                ' An owner that is not found goes only to the form log, not to the stored
                ' conversion logs.
                frmMain.WriteLogEntry("Deed Related Not Converted, doc# not found: " & RelatedDocumentNumber & " Orig Doc#: " & OrigRelatedDocumentNumber)
            End If
        Catch ex As Exception
            ' The exception is recorded under the Related section with both document numbers, so
            ' the failing row can be traced.
            Dim exceptionLog As New ConversionLog With
                {
                    .DocID = DocID,
                    .DocNumber = RelatedDocumentNumber,
                    .OriginalValue = OrigRelatedDocumentNumber,
                    .NewValue = String.Empty,
                    .Exception = ex.Message,
                    .InnerException = String.Empty,
                    .Comment = "Exception occurred writing Deed Related record",
                    .ConversionSection = GlobalMethods.ConversionSections.Related.ToString,
                    .Type = GlobalMethods.EventType.Exception.ToString
                }
            logsList.Add(exceptionLog)
        End Try

        If logsList.Any Then
            ConversionLogProvider.StoreConversionLogs(logsList)
            logsList.Clear()
        End If

    End Sub

#End Region

End Module
