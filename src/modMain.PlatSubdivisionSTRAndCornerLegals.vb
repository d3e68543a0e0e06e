Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports System.Deployment.Application
Imports ConversionStorage.DataController
Imports ConversionStorage.Domain

Partial Module modMain

    ''' <summary>
    ''' Copies every row of platSubdivisionsTable into legals, one record at a time, until the rows
    ''' run out or Cancel is checked.
    ''' </summary>
    Public Sub ConvertPlatSubDivLegals(conSrc As Object, sqlDestConnection As SqlConnection)

        Dim tblSource = New DataTable
        Dim sqlDestCommand = New SqlCommand
        Dim sSourceSQL As String = String.Empty
        Dim conversionLogs As New List(Of ConversionLog)()
        Dim numRecords = 0
        Dim sourceTable As String = String.Empty

        ' These are declared as Object, so their members are late bound.
        Dim cmSource As Object = New OdbcCommand
        Dim cmCount As Object = New OdbcCommand
        Dim Adapter As Object = New OdbcDataAdapter

        Dim myReader As OdbcDataReader
        sourceTable = platSubdivisionsTable

        'initialize the Sub-Division Translation Map
        LoadSubDivTranFile(conSrc)

        'Set the connection for the commands
        cmSource.Connection = conSrc
        cmCount.Connection = conSrc
        sqlDestCommand.Connection = sqlDestConnection

        'Select the source text based on the destination text
        sSourceSQL = "SELECT * FROM " + sourceTable

        'Prepare the source command for getting a filtered record list.
        cmSource.CommandText = sSourceSQL

        'if running from click once deployment then use the count query
        'if not then base selection on chkDataTable
        If ApplicationDeployment.IsNetworkDeployed Or frmMain.chkDataTable.Checked = False Then
            cmCount.CommandText = "SELECT COUNT(*) FROM " + sourceTable
            ' Concatenating with an empty string turns a null scalar into text, and Val of that
            ' gives 0. Val reads only the leading digits, so the result is always a number.
            numRecords = Val(cmCount.ExecuteScalar & "")
        Else
            'Get the record count using a quicker method but not selective to the filter.
            Adapter.SelectCommand = cmSource
            ' A timeout of 0 means no limit. It is set on cmSource itself, so it also applies
            ' to the reader opened below, but only on this branch.
            Adapter.SelectCommand.CommandTimeout = 0
            ' This loads every source row into memory just to count them, and the query runs again
            ' for the reader below. The count only feeds the Status progress total.
            Adapter.Fill(tblSource)
            numRecords = tblSource.Rows.Count
        End If

        Dim currentStatus = New Status(numRecords)

        myReader = cmSource.executeReader()

        ' And, unlike AndAlso, evaluates both operands, so Read runs before the cancel box is
        ' checked. A cancel therefore advances the reader past one row that is then never
        ' processed. Cancel is only seen between records.
        While myReader.Read() And frmMain.CheckBoxCancel.Checked = False

            currentStatus.incrementCount()
            ProcessPlatSubDivLegalRecords(myReader, sqlDestConnection, currentStatus, conversionLogs)

        End While

        'The reader and the database connections are closed
        myReader.Close()
        cmSource.Dispose()
        sqlDestCommand.Dispose()

    End Sub

    ''' <summary>
    ''' Builds one subdivision legal for the plat document in the current reader row. A document
    ''' that is not found is only written to the form log.
    ''' </summary>
    Public Sub ProcessPlatSubDivLegalRecords(dataReader As Object, sqlDestConnection As SqlConnection, status As Status, logsList As List(Of ConversionLog))

        'Create a new record
        Dim newLegal = New LegalsValidator

        Dim DocID = 0
        Dim sDocNumber As String = String.Empty
        Dim plogEntry As New ConversionStorage.Domain.ConversionLog
        plogEntry.ConversionSection = ConversionSections.Legals.ToString
        Dim logWriter As New ConversionLogWriter(ConversionSections.Legals)

        Try
            sDocNumber = GetDataField(dataReader, sDocNumberField)
            plogEntry.DocNumber = sDocNumber

            'Add some debug information to the status
            status.UpdateStatus("Converting Plat Subdiv Legals doc# " & sDocNumber, False)

            ' Only a DocID above 0 counts as found. Anything else is reported as not found.
            DocID = GetKeyIdWithAttachment(sqlDestConnection, sDocNumber, PLAT_KEY)

            If DocID > 0 Then
                newLegal.setDocID(DocID)

                Dim CityID As Integer = 0

                Dim subdivName As String = GetDataField(dataReader, subdivNameField)
                If Not String.IsNullOrEmpty(subdivName) Then
                    If Not String.IsNullOrEmpty(subdivName) Then
                        ' Only names found exactly as keys are translated. Any other name is
                        ' looked up unchanged.
                        If SubDivTranslationMap.ContainsKey(subdivName) Then
                            subdivName = SubDivTranslationMap(subdivName)
                        End If
                    End If

                    Dim subId = GetSubIDByName(sqlDestConnection, subdivName)
                    ' If the subdivision is not found, no subdivision or city is set, but the
                    ' legal is still stored.
                    If subId > 0 Then
                        newLegal.setSubdivisionID(subId)
                        CityID = GetCityIDBySubdivId(sqlDestConnection, subId)
                        If CityID = 0 Then
                            ' A subdivision with no city (0) falls back to the "No City" lookup.
                            CityID = GetCityIDByName(sqlDestConnection, "No City")
                        End If
                        newLegal.setCityID(CityID)
                    End If
                End If

                'Get the next sort order number for this document
                Dim sort As Integer = getLegalSort(sqlDestConnection, DocID)
                ' The stored sort is one more than getLegalSort returns, so 2 gives 3. It comes
                ' from the destination, so an earlier legal for the same document must already be
                ' stored before the next record is read.
                newLegal.setLegalSort(sort + 1)


                Dim thisLegal = newLegal.Validate

                Legals.StoreLegal(thisLegal)

            Else
                'Document was not found in the database
                frmMain.WriteLogEntry("Plat Subdiv Legal Not Converted, doc# not found: " & sDocNumber)
            End If


        Catch e As Exception
            ' Catching here keeps one bad record from stopping the loop. DocID is still 0 if the
            ' failure came before the document lookup.
            ConversionLogWriter.LogException(DocID, sDocNumber, ConversionSections.Legals, "Exception occurred while writing legal record", e, EventType.Exception)
        End Try

        'Store the logs while they don't cause another exception in the log table
        If logsList.Any Then
            ConversionLogProvider.StoreConversionLogs(logsList)
            logsList.Clear()
        End If
    End Sub

    Public Sub ConvertPlatSTRLegals(conSrc As Object, sqlDestConnection As SqlConnection)

        Dim tblSource = New DataTable
        Dim sqlDestCommand = New SqlCommand
        Dim sSourceSQL As String = String.Empty
        Dim conversionLogs As New List(Of ConversionLog)()
        Dim numRecords = 0
        Dim sourceTable As String = String.Empty

        Dim cmSource As Object = New OdbcCommand
        Dim cmCount As Object = New OdbcCommand
        Dim Adapter As Object = New OdbcDataAdapter

        Dim myReader As OdbcDataReader
        sourceTable = platsSecTwnRngTable

        'Set the connection for the commands
        cmSource.Connection = conSrc
        cmCount.Connection = conSrc
        sqlDestCommand.Connection = sqlDestConnection

        'Select the source text based on the destination text
        sSourceSQL = "SELECT * FROM " + sourceTable

        'Prepare the source command for getting a filtered record list.
        cmSource.CommandText = sSourceSQL

        'if running from click once deployment then use the count query
        'if not then base selection on chkDataTable
        If ApplicationDeployment.IsNetworkDeployed Or frmMain.chkDataTable.Checked = False Then
            cmCount.CommandText = "SELECT COUNT(*) FROM " + sourceTable
            numRecords = Val(cmCount.ExecuteScalar & "")
        Else
            'Get the record count using a quicker method but not selective to the filter.
            Adapter.SelectCommand = cmSource
            Adapter.SelectCommand.CommandTimeout = 0
            Adapter.Fill(tblSource)
            numRecords = tblSource.Rows.Count
        End If

        Dim currentStatus = New Status(numRecords)

        myReader = cmSource.executeReader()

        While myReader.Read() And frmMain.CheckBoxCancel.Checked = False

            currentStatus.incrementCount()
            ProcessPlatSTRLegalRecords(myReader, sqlDestConnection, currentStatus, conversionLogs)

        End While

        'The reader and the database connections are closed
        myReader.Close()
        cmSource.Dispose()
        sqlDestCommand.Dispose()

    End Sub

    ''' <summary>
    ''' Builds one section/township/range legal from a dash-separated SecTwnRange field on a plat
    ''' document.
    ''' </summary>
    Public Sub ProcessPlatSTRLegalRecords(dataReader As Object, sqlDestConnection As SqlConnection, status As Status, logsList As List(Of ConversionLog))

        'Create a new record
        Dim newLegal = New LegalsValidator

        Dim DocID = 0
        Dim sDocNumber As String = String.Empty
        Dim plogEntry As New ConversionStorage.Domain.ConversionLog
        plogEntry.ConversionSection = ConversionSections.Legals.ToString
        Dim logWriter As New ConversionLogWriter(ConversionSections.Legals)

        Try
            sDocNumber = GetDataField(dataReader, sDocNumberField)
            plogEntry.DocNumber = sDocNumber

            'Add some debug information to the status
            status.UpdateStatus("Converting Plat STR Legals doc# " & sDocNumber, False)

            DocID = GetKeyIdWithAttachment(sqlDestConnection, sDocNumber, PLAT_KEY)

            If DocID > 0 Then
                newLegal.setDocID(DocID)

                Dim sourceValue As String = GetDataField(dataReader, "SecTwnRange")
                ' An empty SecTwnRange stores nothing and logs nothing for this document.
                If Not String.IsNullOrEmpty(sourceValue) Then
                    ' A value like "12-3N-5W" gives three parts. Any other count of dashes is
                    ' logged below and no legal is stored. The parts are not trimmed, so spaces
                    ' around the dashes stay in the values.
                    Dim secTwnRange() As String = sourceValue.Split("-")
                    ' Lookup sec-twn-rge here.
                    If secTwnRange.Length = 3 Then
                        newLegal.setSection(secTwnRange(0), logsList, plogEntry)
                        newLegal.setTwp(secTwnRange(1), logsList, plogEntry)
                        newLegal.setRange(secTwnRange(2), logsList, plogEntry)
                        'Get the next sort order number for this document
                        Dim sort As Integer = getLegalSort(sqlDestConnection, DocID)
                        newLegal.setLegalSort(sort + 1)
                        Dim thisLegal = newLegal.Validate
                        Legals.StoreLegal(thisLegal)

                    Else
                        ' The raw source value is kept in OriginalValue so the record can be
                        ' traced. This log is written at the end of this method.
                        Dim invalidSTRLog = New ConversionLog() With {
                            .DocID = DocID,
                            .DocNumber = plogEntry.DocNumber,
                            .OriginalValue = sourceValue,
                            .NewValue = String.Empty,
                            .Exception = "Invalid Sec/Twn/Rng format",
                            .InnerException = String.Empty,
                            .Comment = "Invalid Sec/Twn/Rng format",
                            .ConversionSection = ConversionSections.Legals.ToString(),
                            .Type = EventType.Exception.ToString}
                        logsList.Add(invalidSTRLog)
                    End If
                End If

            Else
                'Document was not found in the database
                frmMain.WriteLogEntry("Plat STR Legal Not Converted, doc# not found: " & sDocNumber)
            End If


        Catch e As Exception
            ConversionLogWriter.LogException(DocID, sDocNumber, ConversionSections.Legals, "Exception occurred while writing legal record", e, EventType.Exception)
        End Try

        'Store the logs while they don't cause another exception in the log table
        If logsList.Any Then
            ConversionLogProvider.StoreConversionLogs(logsList)
            logsList.Clear()
        End If
    End Sub

    Public Sub ConvertCornerLegals(conSrc As Object, sqlDestConnection As SqlConnection)

        Dim tblSource = New DataTable
        Dim sqlDestCommand = New SqlCommand
        Dim sSourceSQL As String = String.Empty
        Dim conversionLogs As New List(Of ConversionLog)()
        Dim numRecords = 0
        Dim sourceTable As String = String.Empty

        Dim cmSource As Object = New OdbcCommand
        Dim cmCount As Object = New OdbcCommand
        Dim Adapter As Object = New OdbcDataAdapter

        Dim myReader As OdbcDataReader
        sourceTable = cornerLegalTable

        'Set the connection for the commands
        cmSource.Connection = conSrc
        cmCount.Connection = conSrc
        sqlDestCommand.Connection = sqlDestConnection

        'Select the source text based on the destination text
        sSourceSQL = "SELECT * FROM " + sourceTable

        'Prepare the source command for getting a filtered record list.
        cmSource.CommandText = sSourceSQL

        'if running from click once deployment then use the count query
        'if not then base selection on chkDataTable
        If ApplicationDeployment.IsNetworkDeployed Or frmMain.chkDataTable.Checked = False Then
            cmCount.CommandText = "SELECT COUNT(*) FROM " + sourceTable
            numRecords = Val(cmCount.ExecuteScalar & "")
        Else
            'Get the record count using a quicker method but not selective to the filter.
            Adapter.SelectCommand = cmSource
            Adapter.SelectCommand.CommandTimeout = 0
            Adapter.Fill(tblSource)
            numRecords = tblSource.Rows.Count
        End If

        Dim currentStatus = New Status(numRecords)

        myReader = cmSource.executeReader()

        While myReader.Read() And frmMain.CheckBoxCancel.Checked = False

            currentStatus.incrementCount()
            ProcessCornerLegalRecords(myReader, sqlDestConnection, currentStatus, conversionLogs)

        End While

        'The reader and the database connections are closed
        myReader.Close()
        cmSource.Dispose()
        sqlDestCommand.Dispose()

    End Sub

    ''' <summary>
    ''' Builds one corner legal from separate section, township and range fields, attached to a deed
    ''' or, failing that, a plat.
    ''' </summary>
    Public Sub ProcessCornerLegalRecords(dataReader As Object, sqlDestConnection As SqlConnection, status As Status, logsList As List(Of ConversionLog))

        'Create a new record
        Dim newLegal = New LegalsValidator

        Dim DocID = 0
        Dim sDocNumber As String = String.Empty
        Dim plogEntry As New ConversionStorage.Domain.ConversionLog
        plogEntry.ConversionSection = ConversionSections.Legals.ToString
        Dim logWriter As New ConversionLogWriter(ConversionSections.Legals)

        Try
            sDocNumber = GetDataField(dataReader, sDocNumberField)
            plogEntry.DocNumber = sDocNumber

            'Add some debug information to the status
            status.UpdateStatus("Converting Corner Legals doc# " & sDocNumber, False)

            ' The deed key is tried first, so a number that matches both a deed and a plat is
            ' attached to the deed.
            DocID = GetKeyIdWithAttachment(sqlDestConnection, sDocNumber, DEED_KEY)

            If DocID = 0 Then

                DocID = GetKeyIdWithAttachment(sqlDestConnection, sDocNumber, PLAT_KEY)
            End If

            If DocID > 0 Then
                newLegal.setDocID(DocID)

                ' Problems the setters find go into logsList using plogEntry's doc number. They
                ' are stored at the end of this method.
                newLegal.setSection(GetDataField(dataReader, legalSecField), logsList, plogEntry)
                newLegal.setTwp(GetDataField(dataReader, legalTwpField), logsList, plogEntry)
                newLegal.setRange(GetDataField(dataReader, legalRgeField), logsList, plogEntry)
                newLegal.setCustom1(GetDataField(dataReader, "MineralSurveyNum"), logsList, plogEntry)
                newLegal.setNotes(GetDataField(dataReader, legalNotesField))
                ' The Surveyor value goes to setNotes after the legal notes, and only when it is
                ' not empty.
                Dim notes As String = GetDataField(dataReader, "Surveyor")
                If Not String.IsNullOrEmpty(notes) Then
                    newLegal.setNotes("Surveyor: " & notes)
                End If

                'Get the next sort order number for this document
                Dim sort As Integer = getLegalSort(sqlDestConnection, DocID)
                newLegal.setLegalSort(sort + 1)


                Dim thisLegal = newLegal.Validate

                Legals.StoreLegal(thisLegal)

            Else
                'Document was not found in the database
                frmMain.WriteLogEntry("Corner Legal Not Converted, doc# not found: " & sDocNumber)
            End If


        Catch e As Exception
            ConversionLogWriter.LogException(DocID, sDocNumber, ConversionSections.Legals, "Exception occurred while writing legal record", e, EventType.Exception)
        End Try

        'Store the logs while they don't cause another exception in the log table
        If logsList.Any Then
            ConversionLogProvider.StoreConversionLogs(logsList)
            logsList.Clear()
        End If
    End Sub

End Module
