' Copies legal descriptions from three tables of an ODBC source into the destination SQL Server
' database: lis penden documents, plat documents and plat mineral survey subdivisions, with one
' Convert and Process pair for each table. Each Convert routine counts the source rows to size a
' Status progress tracker. It then streams the table with a data reader and passes each row to its
' Process routine until the rows run out or the cancel box on frmMain is checked. A Process
' routine reads the row's document number, finds the matching destination document key, and then
' builds and stores the legal or writes a not-found log line. The Convert routine creates one
' ConversionLog list that every Process call fills, saves and then empties, so saved entries are
' not stored again for later rows.
Option Explicit On

Imports EvteNia.GlobalMethods
Imports ConversionStorage.Domain
Imports ConversionStorage.DataController
Imports System.Data.SqlClient
Imports System.Data.Odbc
Imports System.Net.IPAddress

Partial Module modMain

    '******************************************************************************************************************
    ' Global Variables
    '******************************************************************************************************************
    '******************************************************************************************************************
    ' Access Table Name Strings
    '******************************************************************************************************************
    '******************************************************************************************************************
    ' Miscellaneous Strings
    '******************************************************************************************************************

#Region "Legals Conversion"
    '******************************************************************************************************************
    'Convert Lis Penden Legals
    '******************************************************************************************************************
    Public Sub ConvertLisPendenLegals(ByVal conSrc As Object, ByVal sqlDestConnection As SqlConnection)
        Dim dataTable As New DataTable
        Dim sqlCmd As New SqlClient.SqlCommand
        Dim accessCmd As Object
        Dim accessCountCmd As Object
        Dim accessDa As Object
        Dim sql As String = String.Empty
        Dim conversionLogs As New List(Of ConversionLog)
        Dim recordCount As Integer = 0
        Dim documentsTable As String = String.Empty

        ' The ODBC objects are held in Object variables, so their members, such as executeReader,
        ' are late bound.
        accessCmd = New OdbcCommand()
        accessCountCmd = New OdbcCommand()
        accessDa = New OdbcDataAdapter()

        documentsTable = lisPendenDocumentsTable

        accessCmd.Connection = conSrc
        accessCountCmd.Connection = conSrc

        sqlCmd.Connection = sqlDestConnection

        sql = "SELECT * FROM " & documentsTable

        accessCmd.CommandText = sql

        ' Chooses how to get the row total: a network-deployed install or an unchecked data-table
        ' box runs a COUNT(*) query. Otherwise the whole table is filled into a DataTable only to
        ' count its rows, and the reader below reads it again.
        If Deployment.Application.ApplicationDeployment.IsNetworkDeployed = True Or frmMain.chkDataTable.Checked = False Then
            accessCountCmd.CommandText = "SELECT COUNT(*) FROM " & documentsTable
            ' Appending an empty string turns the scalar into text for Val, and Val yields 0 for
            ' text that doesn't start with a number, so a bad count shows as 0 instead of failing.
            recordCount = Val(accessCountCmd.ExecuteScalar & "")
        Else
            'Creates a DataAdapter object to be filled with data based on the Access SQL string
            accessDa.SelectCommand = accessCmd
            ' A timeout of 0 lets the fill run as long as the table needs.
            accessDa.SelectCommand.CommandTimeout = 0
            accessDa.Fill(dataTable)
            recordCount = dataTable.Rows.Count
        End If

        ' The total sets the progress range, and incrementCount advances it once per row before
        ' that row is processed.
        Dim myStatus As New Status(recordCount)

        ' Rows are streamed one at a time, so only the current row is read while Process works on
        ' it.
        Dim accessDataReader As OdbcDataReader = accessCmd.executeReader()

        ' Because And doesn't short-circuit, Read is called on every pass before the cancel box is
        ' tested. A checked box stops the loop before the row just read is processed.
        Do While accessDataReader.Read() And Not frmMain.CheckBoxCancel.Checked
            myStatus.incrementCount()
            ProcessLisPendenLegalRecords(accessDataReader, sqlDestConnection, myStatus, conversionLogs)
        Loop

        ' Only the reader and the commands are disposed here, and both connections stay open for
        ' the caller.
        accessDataReader.Close()

        accessCmd.Dispose()
        sqlCmd.Dispose()
    End Sub

    ''' <summary>
    ''' Handles one source row: it resolves the document key and passes the LegalDesc1 text to
    ''' ProcessLegalDescription. Any exception is logged, not thrown, so one bad row doesn't stop
    ''' the Convert loop.
    ''' </summary>
    Public Sub ProcessLisPendenLegalRecords(ByVal dataReader As Object, ByVal sqlDestConnection As SqlConnection, ByVal status As Status, ByVal logsList As List(Of ConversionLog))
        Dim myLegalsValidator As New LegalsValidator
        Dim foundKey As Integer = 0
        Dim sDocNumber As String = String.Empty
        Dim docNumber As String
        Dim myConversionLog As New ConversionLog With {.ConversionSection = ConversionSections.Legals.ToString}
        Dim logWriter As New ConversionLogWriter(ConversionSections.Legals)

        Try
            ' foundKey and sDocNumber are declared outside the Try, so the exception log holds
            ' whatever was set before the failure. A failing read here leaves an empty doc number
            ' and key 0.
            docNumber = GetDataField(dataReader, sDocNumberField)

            myConversionLog.DocNumber = docNumber
            sDocNumber = docNumber

            status.UpdateStatus("Converting Lis Penden Legals doc# " & docNumber, False)
            ' A lis penden attachment is tried first, and a deed attachment is tried only when
            ' that lookup returns 0.
            foundKey = GetKeyIdWithAttachment(sqlDestConnection, sDocNumber, LIS_PENDEN_KEY)

            If foundKey = 0 Then
                foundKey = GetKeyIdWithAttachment(sqlDestConnection, sDocNumber, DEED_KEY)
            End If

            ' Any positive key counts as a match, and 0 means neither lookup found the document.
            If foundKey > 0 Then

                ProcessLegalDescription(foundKey, GetDataField(dataReader, "LegalDesc1"), sqlDestConnection, status, logsList)
            Else
                ' The legal text is added to the not-found message so the unconverted description
                ' can still be recovered from the log.
                frmMain.WriteLogEntry("Lis Penden Legal Not Converted, doc# not found: " & docNumber & " Legal: " & GetDataField(dataReader, "LegalDesc1"))
            End If

        Catch ex As Exception
            ' Both the key and the doc number are logged, so a failure after the lookup can be
            ' traced to its destination document.
            logWriter.LogException(foundKey, sDocNumber, ConversionSections.Legals, "Exception occurred while writing legal record", ex, EventType.Exception)
        End Try

        ' This runs after the Try whether or not an exception occurred. Clearing the shared list
        ' after storing it keeps the next row from saving the same entries again.
        If logsList.Any() Then

            ConversionLogProvider.StoreConversionLogs(logsList)
            logsList.Clear()
        End If

    End Sub
#End Region

#Region "Plat Doc Legals"

    ''' <summary>
    ''' Follows the same counting, streaming and cancel pattern as the lis penden conversion, but
    ''' reads the plat documents table and hands rows to ProcessPlatDocLegalRecords.
    ''' </summary>
    Public Sub ConvertPlatDocumentLegals(ByVal conSrc As Object, ByVal sqlDestConnection As SqlConnection)
        Dim dataTable As New DataTable
        Dim sqlCmd As New SqlClient.SqlCommand
        Dim accessCmd As Object
        Dim accessCountCmd As Object
        Dim accessDa As Object
        Dim sql As String = String.Empty
        Dim conversionLogs As New List(Of ConversionLog)
        Dim recordCount As Integer = 0
        Dim documentsTable As String = String.Empty

        accessCmd = New OdbcCommand()
        accessCountCmd = New OdbcCommand()
        accessDa = New OdbcDataAdapter()

        documentsTable = platDocumentsTable

        accessCmd.Connection = conSrc
        accessCountCmd.Connection = conSrc

        sqlCmd.Connection = sqlDestConnection
        sql = "SELECT * FROM " & documentsTable

        accessCmd.CommandText = sql

        If Deployment.Application.ApplicationDeployment.IsNetworkDeployed = True Or frmMain.chkDataTable.Checked = False Then
            accessCountCmd.CommandText = "SELECT COUNT(*) FROM " & documentsTable
            recordCount = Val(accessCountCmd.ExecuteScalar & "")
        Else
            'Creates a DataAdapter object to be filled with data based on the Access SQL string
            accessDa.SelectCommand = accessCmd
            accessDa.SelectCommand.CommandTimeout = 0
            accessDa.Fill(dataTable)
            recordCount = dataTable.Rows.Count
        End If

        Dim myStatus As New Status(recordCount)

        Dim accessDataReader As OdbcDataReader = accessCmd.executeReader()

        Do While accessDataReader.Read() And Not frmMain.CheckBoxCancel.Checked
            myStatus.incrementCount()
            ProcessPlatDocLegalRecords(accessDataReader, sqlDestConnection, myStatus, conversionLogs)
        Loop

        accessDataReader.Close()

        accessCmd.Dispose()
        sqlCmd.Dispose()
    End Sub

    ''' <summary>
    ''' Builds one legal for the plat document whose number is in the current row, matched only
    ''' against plat attachments, and stores it as that document's next legal.
    ''' </summary>
    Public Sub ProcessPlatDocLegalRecords(ByVal dataReader As Object, ByVal sqlDestConnection As SqlConnection, ByVal status As Status, ByVal logsList As List(Of ConversionLog))
        Dim myLegalsValidator As New LegalsValidator
        Dim foundKey As Integer = 0
        Dim sDocNumber As String = String.Empty
        Dim docNumber As String
        Dim legalSort As Integer
        Dim myLegal As Legal
        Dim myConversionLog As New ConversionLog With {.ConversionSection = ConversionSections.Legals.ToString}
        Dim logWriter As New ConversionLogWriter(ConversionSections.Legals)

        Try
            docNumber = GetDataField(dataReader, sDocNumberField)

            myConversionLog.DocNumber = docNumber
            sDocNumber = docNumber

            status.UpdateStatus("Converting Plat Doc Legals doc# " & docNumber, False)
            foundKey = GetKeyIdWithAttachment(sqlDestConnection, sDocNumber, PLAT_KEY)

            If foundKey > 0 Then

                ' The validator collects the field values for the Legal, starting with the
                ' destination key it belongs to.
                myLegalsValidator.setDocID(foundKey)

                myLegalsValidator.setNotes(GetDataField(dataReader, legalNotesField))

                ' The log list and this row's ConversionLog are passed in so the validator can add
                ' entries, which are saved at the end of this call.
                myLegalsValidator.setCustom2(GetDataField(dataReader, "HESNum"), logsList, myConversionLog)
                myLegalsValidator.setCustom3(GetDataField(dataReader, "Road"), logsList, myConversionLog)
                ' The Cemetery field is passed through setNotes as well, after the notes field.
                myLegalsValidator.setNotes(GetDataField(dataReader, "Cemetery"))

                ' The new legal gets the next sort position after the value returned for this
                ' document. For example, a return of 2 stores the legal with sort 3.
                legalSort = getLegalSort(sqlDestConnection, foundKey)

                myLegalsValidator.setLegalSort(legalSort + 1)

                ' Validate turns the collected values into a Legal, and StoreLegal writes it to
                ' the destination.
                myLegal = myLegalsValidator.Validate

                legals.StoreLegal(myLegal)

            Else
                ' Only the doc number is logged here, because no legal text field is read for plat
                ' documents.
                frmMain.WriteLogEntry("Plat Doc Legal Not Converted, doc# not found: " & docNumber)
            End If

        Catch ex As Exception
            logWriter.LogException(foundKey, sDocNumber, ConversionSections.Legals, "Exception occurred while writing legal record", ex, EventType.Exception)
        End Try

        If logsList.Any() Then

            ConversionLogProvider.StoreConversionLogs(logsList)
            logsList.Clear()
        End If

    End Sub
#End Region

#Region "Plat Mineral Legals"
    '******************************************************************************************************************
    'Convert Plat Mineral Legals
    '******************************************************************************************************************
    Public Sub ConvertPlatMineralLegals(ByVal conSrc As Object, ByVal sqlDestConnection As SqlConnection)
        Dim dataTable As New DataTable
        Dim sqlCmd As New SqlClient.SqlCommand
        Dim accessCmd As Object
        Dim accessCountCmd As Object
        Dim accessDa As Object
        Dim sql As String = String.Empty
        Dim conversionLogs As New List(Of ConversionLog)
        Dim recordCount As Integer = 0
        Dim documentsTable As String = String.Empty

        accessCmd = New OdbcCommand()
        accessCountCmd = New OdbcCommand()
        accessDa = New OdbcDataAdapter()

        documentsTable = platMineralSurveySubdivisionsTable

        ' Runs once before any row is read. Per-row processing later checks SubDivTranslationMap
        ' for subdivision names.
        LoadSubDivTranFile(conSrc)

        accessCmd.Connection = conSrc
        accessCountCmd.Connection = conSrc

        sqlCmd.Connection = sqlDestConnection

        sql = "SELECT * FROM " & documentsTable

        accessCmd.CommandText = sql

        If Deployment.Application.ApplicationDeployment.IsNetworkDeployed = True Or frmMain.chkDataTable.Checked = False Then
            accessCountCmd.CommandText = "SELECT COUNT(*) FROM " & documentsTable
            recordCount = Val(accessCountCmd.ExecuteScalar & "")
        Else
            'Creates a DataAdapter object to be filled with data based on the Access SQL string
            accessDa.SelectCommand = accessCmd
            accessDa.SelectCommand.CommandTimeout = 0
            accessDa.Fill(dataTable)
            recordCount = dataTable.Rows.Count
        End If

        Dim myStatus As New Status(recordCount)

        Dim accessDataReader As OdbcDataReader = accessCmd.executeReader()

        Do While accessDataReader.Read() And Not frmMain.CheckBoxCancel.Checked
            myStatus.incrementCount()
            ProcessPlatMineralLegalRecords(accessDataReader, sqlDestConnection, myStatus, conversionLogs)
        Loop

        accessDataReader.Close()

        accessCmd.Dispose()
        sqlCmd.Dispose()
    End Sub

    ''' <summary>
    ''' Builds one legal for a plat mineral survey row. It resolves the city and subdivision names
    ''' to destination IDs, stores the survey number, and saves the legal as the document's next
    ''' one.
    ''' </summary>
    Public Sub ProcessPlatMineralLegalRecords(ByVal dataReader As Object, ByVal sqlDestConnection As SqlConnection, ByVal status As Status, ByVal logsList As List(Of ConversionLog))
        Dim myLegalsValidator As New LegalsValidator
        Dim foundKey As Integer = 0
        Dim sDocNumber As String = String.Empty
        Dim docNumber As String
        Dim legalSort As Integer
        Dim myLegal As Legal
        Dim myConversionLog As New ConversionLog With {.ConversionSection = ConversionSections.Legals.ToString}
        Dim logWriter As New ConversionLogWriter(ConversionSections.Legals)

        Try
            docNumber = GetDataField(dataReader, sDocNumberField)

            myConversionLog.DocNumber = docNumber
            sDocNumber = docNumber

            status.UpdateStatus("Converting Plat Min Legals doc# " & docNumber, False)
            foundKey = GetKeyIdWithAttachment(sqlDestConnection, sDocNumber, PLAT_KEY)

            If foundKey > 0 Then

                myLegalsValidator.setDocID(foundKey)

                Dim cityName As String = GetDataField(dataReader, legalCityField)
                Dim cityID As Integer = 0

                ' A blank city name leaves cityID at 0 and sets no city on the validator, which
                ' the subdivision step below relies on.
                If Not String.IsNullOrEmpty(cityName) Then

                    ' Two source spellings are rewritten before lookup: DEADWOOOD becomes
                    ' DEADWOOD, and CENTRAL becomes CENTRAL CITY. Any other name is looked up as
                    ' read.
                    If cityName = "DEADWOOOD" Then
                        cityName = "DEADWOOD"
                    ElseIf cityName = "CENTRAL" Then
                        cityName = "CENTRAL CITY"
                    End If

                    cityID = GetCityIDByName(sqlDestConnection, cityName)

                    myLegalsValidator.setCityID(cityID)

                End If

                Dim subdivName As String = GetDataField(dataReader, subdivNameField)
                Dim subId As Integer

                If Not String.IsNullOrEmpty(subdivName) Then

                    ' A name found as a key in the translation map is replaced by its mapped value
                    ' before the lookup, and names not in the map are used unchanged.
                    If SubDivTranslationMap.ContainsKey(subdivName) Then
                        subdivName = SubDivTranslationMap(subdivName)
                    End If

                    subId = GetSubIDByName(sqlDestConnection, subdivName)
                    ' The subdivision is set only when the lookup returns a positive ID. Otherwise
                    ' neither the subdivision nor a fallback city is set.
                    If subId > 0 Then
                        myLegalsValidator.setSubdivisionID(subId)
                        ' A legal with a subdivision but no city gets the "No City" entry. For
                        ' example, a row with a blank city and a found subdivision ends up with
                        ' that city's ID.
                        If cityID = 0 Then
                            cityID = GetCityIDByName(sqlDestConnection, "No City")
                            myLegalsValidator.setCityID(cityID)
                        End If
                    End If

                End If

                ' The survey number goes to the first custom field, and any validation entries are
                ' added to the shared log list.
                myLegalsValidator.setCustom1(GetDataField(dataReader, "MineralSurveyNum"), logsList, myConversionLog)
                legalSort = getLegalSort(sqlDestConnection, foundKey)

                myLegalsValidator.setLegalSort(legalSort + 1)

                myLegal = myLegalsValidator.Validate

                legals.StoreLegal(myLegal)

            Else
                frmMain.WriteLogEntry("Plat Mineral Legal Not Converted, doc# not found: " & docNumber)
            End If

        Catch ex As Exception
            logWriter.LogException(foundKey, sDocNumber, ConversionSections.Legals, "Exception occurred while writing legal record", ex, EventType.Exception)
        End Try

        If logsList.Any() Then

            ConversionLogProvider.StoreConversionLogs(logsList)
            logsList.Clear()
        End If

    End Sub
#End Region

End Module
