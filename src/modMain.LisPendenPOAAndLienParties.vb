' Copies party names for lis penden, power-of-attorney and lien documents from ODBC source tables
' into the destination SQL Server database. Each Convert routine counts the rows of its source
' table to size a progress Status. It then streams the same table through a data reader and passes
' each row, with one log list shared by the whole run, to a per-row routine.
' ProcessLisPendenParties and ProcessPOAParties find the destination document id from the row's
' document number, build one party name from the last, first and middle fields, and classify it as
' grantor or grantee. They pass it through PartiesValidator before storing it, and write and clear
' the logs after every row.
Imports ConversionReview
Imports ConversionStorage
Imports System.Data.Odbc
Imports System.Deployment.Application
Imports ConversionStorage.DataController
Imports ConversionStorage.Domain
Imports ConversionReview.Update2
Imports System.Data.SqlClient

Partial Module modMain

#Region "Lis Penden and POA Sub Functions"

    ''' <summary>
    ''' Takes the source connection as Object, so the command and adapter members called below are
    ''' late-bound and resolved at run time.
    ''' </summary>
    Public Sub ConvertLisPendenParties(ByVal conSrc As Object, ByVal sqlDestConnection As SqlConnection)

        Dim dt As New DataTable 'changed from DTLight
        Dim DestCmd As New SqlCommand
        Dim SourceCmd As Object, sourceCmd2 As Object
        Dim rs As Object
        Dim strSQLStmt As String = String.Empty
        ' Created once and shared by every row; ProcessLisPendenParties empties it after each row,
        ' so it holds at most one row's entries at a time.
        Dim convLogList As New List(Of ConversionLog)

        Dim tableName As String = String.Empty
        Dim counter As Integer = 0
        SourceCmd = New OdbcCommand
        sourceCmd2 = New OdbcCommand
        rs = New Odbc.OdbcDataAdapter
        tableName = lisPendenNamesTable

        SourceCmd.Connection = conSrc
        sourceCmd2.Connection = conSrc
        DestCmd.Connection = sqlDestConnection

        strSQLStmt = "SELECT * FROM " & tableName
        SourceCmd.CommandText = strSQLStmt

        ' Row count is only used for progress. On a network-deployed install, or when the checkbox
        ' is off, a COUNT(*) query is used; otherwise the whole table is loaded into a DataTable
        ' just to count its rows.
        If ApplicationDeployment.IsNetworkDeployed = True Or frmMain.chkDataTable.Checked = False Then
            sourceCmd2.CommandText = "SELECT COUNT(*) FROM " & tableName
            ' Concatenating with an empty string turns a null scalar into text, and Val gives 0
            ' for text that isn't numeric; a result of 125 becomes the string "125" and then the
            ' count 125.
            counter = Val(sourceCmd2.ExecuteScalar & "")
        Else
            rs.SelectCommand = SourceCmd
            ' A timeout of 0 lets the full-table fill wait without limit.
            rs.SelectCommand.CommandTimeout = 0
            rs.fill(dt)
            counter = dt.Rows.Count
        End If

        Dim conversionStatus As New Status(counter)
        ' A second, independent read of the same SELECT; the DataTable filled above is not used
        ' for processing.
        Dim dr As OdbcDataReader = SourceCmd.executeReader

        ' And evaluates both operands, so Read advances the reader before the cancel box is
        ' checked; once cancel is set, the row just read is not processed and the loop ends.
        While dr.Read And Not frmMain.CheckBoxCancel.Checked

            ' The count is incremented before the row is processed, so rows that fail or are
            ' skipped still count toward progress.
            conversionStatus.incrementCount()

            'save the new item in the Destination DB
            ProcessLisPendenParties(dr, sqlDestConnection, conversionStatus, convLogList)
        End While

        dr.Close()
        SourceCmd.Dispose()
        DestCmd.Dispose()

    End Sub

    ''' <summary>
    ''' Converts one source row into at most one stored party, and logs the row's problems to the
    ''' shared list, which it flushes before returning.
    ''' </summary>
    Public Sub ProcessLisPendenParties(ByVal dataReader As Object, ByVal sqlDestConnection As SqlConnection, ByVal status As Status, ByVal logsList As List(Of ConversionLog))


        Dim convLog As ConversionLog = New ConversionLog() With {
            .ConversionSection = ConversionSections.Parties.ToString()
        }
        Dim partyKind As PartiesValidator.PartyType
        Dim doc_ID As Integer

        Try

            ' The document number comes from militaryDocNumField here, while the POA routine reads
            ' sDocNumberField.
            Dim documentNumber As String = GetDataField(dataReader, militaryDocNumField)
            ' A missing number becomes "Unknown" so log entries and status text always carry a
            ' value; the key lookups below then receive "Unknown" too.
            If String.IsNullOrEmpty(documentNumber) Then documentNumber = "Unknown"
            convLog.DocNumber = documentNumber

            Dim docNumIn As String = documentNumber
            doc_ID = GetKeyIdWithAttachment(sqlDestConnection, docNumIn, LIS_PENDEN_KEY)
            ' A lis penden name is attached to a lis penden document if one is found, otherwise to
            ' a deed with the same number; 0 from both lookups means no match.
            If doc_ID = 0 Then doc_ID = GetKeyIdWithAttachment(sqlDestConnection, docNumIn, DEED_KEY)

            'Update Status
            status.updateStatus("Converting Lis Penden Parties for doc# " & documentNumber, False)
            Dim lastName As String = GetDataField(dataReader, sLastNameField)
            Dim firstName As String = GetDataField(dataReader, sFirstNameField)
            Dim middleName As String = GetDataField(dataReader, sMiddleNameField)

            If doc_ID > 0 Then

                Dim partyName As String = lastName

                ' Last names over 39 characters are joined to the other parts with no spaces. With
                ' last "SMITH", first "JOHN" and an empty middle, the shorter branch yields "SMITH
                ' JOHN".
                If Len(lastName) > 39 Then
                    partyName = lastName & firstName & middleName
                Else
                    If Not String.IsNullOrEmpty(firstName) And Not String.IsNullOrEmpty(middleName) Then
                        partyName = lastName & " " & firstName & " " & middleName
                    ElseIf Not String.IsNullOrEmpty(firstName) Then
                        partyName = lastName & " " & firstName
                    ElseIf Not String.IsNullOrEmpty(middleName) Then
                        partyName = lastName & " " & middleName
                    End If
                End If
                ' Trim removes the leading space left when the last name is empty; last "" and
                ' first "JOHN" gives " JOHN", which becomes "JOHN".
                partyName = Trim(partyName)

                ' A row whose name parts are all empty is dropped with no log entry.
                If Not String.IsNullOrEmpty(partyName) Then

                    Dim nameType As String = GetDataField(dataReader, sNameTypeField)
                    Dim validator As New PartiesValidator
                    ' The match is exact and case-sensitive: only "PLAINTIFF" becomes Grantor, and
                    ' any other value, including lower-case "plaintiff", becomes Grantee.
                    If nameType.Equals("PLAINTIFF") Then
                        partyKind = PartiesValidator.PartyType.Grantor
                    Else
                        partyKind = PartiesValidator.PartyType.Grantee
                    End If

                    'set the validation params
                    validator.setPartyName(partyName, logsList, convLog)
                    ' The new party is placed after the value returned for this document and party
                    ' type; a return of 2 gives sort order 3.
                    Dim sortOrder As Integer = GetPartySort(sqlDestConnection, doc_ID, partyKind)
                    validator.setSortOrder((sortOrder + 1), logsList, convLog)
                    validator.setPartyType(partyKind)
                    validator.setDocID(doc_ID)

                    Dim partyTmp As New Party
                    ' Validate returns Nothing when the party should not be stored, and the store
                    ' call is skipped.
                    partyTmp = validator.Validate()
                    If partyTmp IsNot Nothing Then
                        DataController.Parties.StoreParty(partyTmp)
                    End If

                End If

            Else

                ' Unmatched documents are reported through the form's log, not the conversion log
                ' list.
                frmMain.WriteLogEntry("Lis Penden Name Not Converted " & documentNumber &
                                      " Last: " & lastName &
                                      " First: " & firstName &
                                      " Middle: " & middleName)

            End If

        Catch ex As Exception

            ' If the failure happens before the lookup, DocID is still 0; if it happens before the
            ' number is read, DocNumber is Nothing.
            Dim logEntry As New ConversionLog() With
                {.DocID = doc_ID,
                    .DocNumber = convLog.DocNumber,
                    .OriginalValue = String.Empty,
                    .NewValue = String.Empty,
                    .Exception = ex.Message,
                    .InnerException = String.Empty,
                    .Comment = "Exception occurred writing Lis Penden party record",
                    .ConversionSection = ConversionSections.Parties.ToString(),
                    .Type = EventType.Exception.ToString()}

            logsList.Add(logEntry)

        End Try

        ' Stores and clears logs from the validator setters or the catch block, so entries are
        ' written once and never repeated for a later row.
        If logsList.Any() Then
            DataController.ConversionLogProvider.StoreConversionLogs(logsList)
            'clear the list of logs for the next document
            logsList.Clear()
        End If

    End Sub

    ''' <summary>
    ''' Same flow as ConvertLisPendenParties, but reads poaNamesTable and sends rows to
    ''' ProcessPOAParties.
    ''' </summary>
    Public Sub ConvertPOAParties(ByVal conSrc As Object, ByVal sqlDestConnection As SqlConnection)

        Dim dt As New DataTable 'changed from DTLight
        Dim DestCmd As New SqlCommand
        Dim SourceCmd As Object, sourceCmd2 As Object
        Dim rs As Object
        Dim strSQLStmt As String = String.Empty
        Dim convLogList As New List(Of ConversionLog)

        Dim tableName As String = String.Empty
        Dim counter As Integer = 0
        SourceCmd = New OdbcCommand
        sourceCmd2 = New OdbcCommand
        rs = New Odbc.OdbcDataAdapter
        tableName = poaNamesTable

        SourceCmd.Connection = conSrc
        sourceCmd2.Connection = conSrc
        DestCmd.Connection = sqlDestConnection

        strSQLStmt = "SELECT * FROM " & tableName
        SourceCmd.CommandText = strSQLStmt

        ' Chooses between a COUNT(*) query and a full DataTable load, on the same condition as the
        ' lis penden routine; the count only sizes the progress Status.
        If ApplicationDeployment.IsNetworkDeployed = True Or frmMain.chkDataTable.Checked = False Then
            sourceCmd2.CommandText = "SELECT COUNT(*) FROM " & tableName
            counter = Val(sourceCmd2.ExecuteScalar & "")
        Else
            rs.SelectCommand = SourceCmd
            rs.SelectCommand.CommandTimeout = 0
            rs.fill(dt)
            counter = dt.Rows.Count
        End If

        Dim conversionStatus As New Status(counter)
        Dim dr As OdbcDataReader = SourceCmd.executeReader

        ' Read runs before the cancel flag is tested, so on cancel the current row is read but
        ' left unprocessed.
        While dr.Read And Not frmMain.CheckBoxCancel.Checked

            conversionStatus.incrementCount()

            'save the new item in the Destination DB
            ProcessPOAParties(dr, sqlDestConnection, conversionStatus, convLogList)
        End While

        dr.Close()
        SourceCmd.Dispose()
        DestCmd.Dispose()

    End Sub

    ''' <summary>
    ''' Works like ProcessLisPendenParties, with three differences: it reads the document number
    ''' from sDocNumberField, searches only POA_KEY documents, and maps "GRANTOR" instead of
    ''' "PLAINTIFF".
    ''' </summary>
    Public Sub ProcessPOAParties(ByVal dataReader As Object, ByVal sqlDestConnection As SqlConnection, ByVal status As Status, ByVal logsList As List(Of ConversionLog))


        Dim convLog As ConversionLog = New ConversionLog() With {
            .ConversionSection = ConversionSections.Parties.ToString()
        }
        Dim partyKind As PartiesValidator.PartyType
        Dim doc_ID As Integer

        Try

            Dim documentNumber As String = GetDataField(dataReader, sDocNumberField)
            If String.IsNullOrEmpty(documentNumber) Then documentNumber = "Unknown"
            convLog.DocNumber = documentNumber

            Dim docNumIn As String = documentNumber
            ' There is no deed fallback here, so a number with no POA document is logged as not
            ' converted.
            doc_ID = GetKeyIdWithAttachment(sqlDestConnection, docNumIn, POA_KEY)

            'Update Status
            status.updateStatus("Converting POA Parties for doc# " & documentNumber, False)
            Dim lastName As String = GetDataField(dataReader, sLastNameField)
            Dim firstName As String = GetDataField(dataReader, sFirstNameField)
            Dim middleName As String = GetDataField(dataReader, sMiddleNameField)

            If doc_ID > 0 Then

                Dim partyName As String = lastName

                ' Same name-building rule as for lis penden: over 39 characters, the parts are
                ' joined without spaces.
                If Len(lastName) > 39 Then
                    partyName = lastName & firstName & middleName
                Else
                    If Not String.IsNullOrEmpty(firstName) And Not String.IsNullOrEmpty(middleName) Then
                        partyName = lastName & " " & firstName & " " & middleName
                    ElseIf Not String.IsNullOrEmpty(firstName) Then
                        partyName = lastName & " " & firstName
                    ElseIf Not String.IsNullOrEmpty(middleName) Then
                        partyName = lastName & " " & middleName
                    End If
                End If
                partyName = Trim(partyName)

                If Not String.IsNullOrEmpty(partyName) Then

                    Dim nameType As String = GetDataField(dataReader, sNameTypeField)
                    Dim validator As New PartiesValidator
                    ' Only the exact string "GRANTOR" makes a Grantor; every other value,
                    ' including an empty string, makes a Grantee.
                    If nameType.Equals("GRANTOR") Then
                        partyKind = PartiesValidator.PartyType.Grantor
                    Else
                        partyKind = PartiesValidator.PartyType.Grantee
                    End If

                    'set the validation params
                    validator.setPartyName(partyName, logsList, convLog)
                    ' Appends after the value returned for this document and party type, so
                    ' several names on one document get increasing sort orders.
                    Dim sortOrder As Integer = GetPartySort(sqlDestConnection, doc_ID, partyKind)
                    validator.setSortOrder((sortOrder + 1), logsList, convLog)
                    validator.setPartyType(partyKind)
                    validator.setDocID(doc_ID)

                    Dim partyTmp As New Party
                    partyTmp = validator.Validate()
                    If partyTmp IsNot Nothing Then
                        DataController.Parties.StoreParty(partyTmp)
                    End If

                End If

            Else

                ' Written to the form log only; no ConversionLog entry is created for a missing
                ' document.
                frmMain.WriteLogEntry("POA Name Not Converted " & documentNumber &
                                      " Last: " & lastName &
                                      " First: " & firstName &
                                      " Middle: " & middleName)

            End If

        Catch ex As Exception

            Dim logEntry As New ConversionLog() With
                {.DocID = doc_ID,
                    .DocNumber = convLog.DocNumber,
                    .OriginalValue = String.Empty,
                    .NewValue = String.Empty,
                    .Exception = ex.Message,
                    .InnerException = String.Empty,
                    .Comment = "Exception occurred writing POA party record",
                    .ConversionSection = ConversionSections.Parties.ToString(),
                    .Type = EventType.Exception.ToString()}

            logsList.Add(logEntry)

        End Try

        ' Flushes this row's entries and clears the shared list before the next row is read.
        If logsList.Any() Then
            DataController.ConversionLogProvider.StoreConversionLogs(logsList)
            'clear the list of logs for the next document
            logsList.Clear()
        End If

    End Sub

#End Region

#Region "Lien Sub Functions"

    ''' <summary>
    ''' Same counting and streaming flow as the other Convert routines, applied to lienNamesTable,
    ''' with each row passed to ProcessLienParties.
    ''' </summary>
    Public Sub ConvertLienParties(ByVal conSrc As Object, ByVal sqlDestConnection As SqlConnection)

        Dim dt As New DataTable 'changed from DTLight
        Dim DestCmd As New SqlCommand
        Dim SourceCmd As Object, sourceCmd2 As Object
        Dim rs As Object
        Dim strSQLStmt As String = String.Empty
        Dim convLogList As New List(Of ConversionLog)

        Dim tableName As String = String.Empty
        Dim counter As Integer = 0
        SourceCmd = New OdbcCommand
        sourceCmd2 = New OdbcCommand
        rs = New Odbc.OdbcDataAdapter
        tableName = lienNamesTable

        SourceCmd.Connection = conSrc
        sourceCmd2.Connection = conSrc
        DestCmd.Connection = sqlDestConnection

        strSQLStmt = "SELECT * FROM " & tableName
        SourceCmd.CommandText = strSQLStmt

        ' The count comes either from a COUNT(*) query or from loading the whole table, and is
        ' only used to size the progress Status.
        If ApplicationDeployment.IsNetworkDeployed = True Or frmMain.chkDataTable.Checked = False Then
            sourceCmd2.CommandText = "SELECT COUNT(*) FROM " & tableName
            counter = Val(sourceCmd2.ExecuteScalar & "")
        Else
            rs.SelectCommand = SourceCmd
            rs.SelectCommand.CommandTimeout = 0
            rs.fill(dt)
            counter = dt.Rows.Count
        End If

        Dim conversionStatus As New Status(counter)
        Dim dr As OdbcDataReader = SourceCmd.executeReader

        ' Read is evaluated before the cancel flag, so a cancel request drops the row just read
        ' and ends the loop.
        While dr.Read And Not frmMain.CheckBoxCancel.Checked

            conversionStatus.incrementCount()

            'save the new item in the Destination DB
            ProcessLienParties(dr, sqlDestConnection, conversionStatus, convLogList)
        End While

        ' The reader is closed before its command is disposed.
        dr.Close()
        SourceCmd.Dispose()
        DestCmd.Dispose()

    End Sub

#End Region

End Module
