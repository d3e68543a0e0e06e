' Converts instruments, subdivisions with their cities, and customers from a source database read
' over OLE DB or ODBC into a SQL Server destination. Source rows are read one at a time and handed
' to per-row Process routines, which build domain objects through validators and store them
' through the ConversionStorage data controller; store failures are written to the conversion log
' rather than thrown, so a bad row does not stop the loop. Module-level state carries across rows:
' instrumentCodeList and instrumentNameList make each instrument code convert once and keep names
' distinct, and SubDivTranslationMap must be loaded before plain subdivisions are processed.
' ConvertSubdivisions runs the mineral-survey pass before the plain pass, and every row loop stops
' early once the form's cancel checkbox is checked.
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports ConversionStorage.DataController
Imports ConversionStorage.Domain

Partial Module modMain

    ''' <summary>
    ''' Handles one source row: rows with an empty code, or a code already converted, are skipped,
    ''' so each instrument code is stored once. Otherwise the name is filled in and made unique, the
    ''' instrument is stored, and the new instrument is linked to a department in DeptInstruments.
    ''' </summary>
    Private Sub ProcessInstruments(dataReader As Object, ByVal sqlDestConnection As SqlClient.SqlConnection, ByVal status As Status)
        Dim conversionLogList As New List(Of ConversionLog)
        Dim instrumentCode As String = GetDataField(dataReader, instrumentCodeField)
        Dim instrumentName As String = GetDataField(dataReader, instrumentNameField)

        If Not String.IsNullOrEmpty(instrumentCode) And Not instrumentCodeList.Contains(instrumentCode) Then
            status.UpdateStatus("Converting Instruments: " & instrumentName, False)

            ' A missing name is built from the code, so code "WD" becomes "(WD)".
            If String.IsNullOrEmpty(instrumentName) Then
                instrumentName = "(" & instrumentCode & ")"
            End If
            ' A name already taken by an earlier code gets this code appended: codes "WD" then
            ' "WD2", both named "DEED", are stored as "DEED" and "DEED-WD2".
            If instrumentNameList.Contains(instrumentName) Then
                instrumentName = instrumentName & "-" & instrumentCode
            End If

            ' Also records the code and name in the module lists, which is what makes later rows
            ' with this code skip the whole block.
            CreateNewInstruments(instrumentName, instrumentCode, status)

            Try
                ' Read after CreateNewInstruments has stored the instrument, so the ID refers to
                ' the Instruments table once this row's instrument is in it.
                Dim instrumentID As Integer = GetNewRecordID(sqlDestConnection, "Instruments")
                Dim sqlcmd As New SqlClient.SqlCommand
                sqlcmd.Connection = sqlDestConnection
                Dim sSQL As String
                Dim deptID As Integer = ReturnDepartment(instrumentCode, instrumentName)
                sSQL = "INSERT INTO DeptInstruments (DeptID, InstrumentId) VALUES (" & deptID & "," & instrumentID & ")"
                sqlcmd.CommandText = sSQL
                sqlcmd.ExecuteNonQuery()
            Catch ex As Exception
                ' Caught and logged so the caller's row loop goes on to the next instrument.
                WriteConversionLog(0, String.Empty, instrumentCode, instrumentName, ex.Message, If(ex.InnerException IsNot Nothing, ex.InnerException.ToString, String.Empty), "Exception occurred writing Docinstrument", ConversionSections.Instruments.ToString, EventType.Exception.ToString)
            End Try
        End If

        'write log
        If conversionLogList.Any Then
            ConversionLogProvider.StoreConversionLogs(conversionLogList)
        End If
    End Sub

    ''' <summary>
    ''' Chooses department 2 when the code is in filingDocTypeList or the description contains
    ''' "LIEN", and 1 otherwise. String.Contains is case-sensitive, so "TAX LIEN" gives 2 while
    ''' "Lien Release" gives 1.
    ''' </summary>
    Private Function ReturnDepartment(ByVal docCode As String, ByVal docDesc As String) As Integer
        Dim result As Integer = 1
        If filingDocTypeList.Contains(docCode) Or docDesc.Contains("LIEN") Then
            result = 2
        End If
        Return result
    End Function

    ''' <summary>
    ''' The validator collects its messages into conversionLogList while building the Instrument.
    ''' The code and name are added to the module lists even when the store fails, because
    ''' InsertInstrument logs the exception instead of rethrowing it.
    ''' </summary>
    Private Sub CreateNewInstruments(instrumentName As String, instrumentCode As String, ByVal status As Status)
        Dim conversionLogList As New List(Of ConversionLog)

        Dim validator As InstrumentsValidator = New InstrumentsValidator
        validator.setInstrumentName(instrumentName, conversionLogList)
        status.UpdateStatus("Converting Instruments: " & instrumentName, False)
        validator.setCode(instrumentCode, instrumentName, conversionLogList)
        Dim instrument = validator.Validate()
        InsertInstrument(instrument)
        instrumentCodeList.Add(instrumentCode)
        instrumentNameList.Add(instrumentName)

        'write log
        If conversionLogList.Any Then
            ConversionLogProvider.StoreConversionLogs(conversionLogList)
        End If
    End Sub

    ''' <summary>
    ''' Failures are logged with no document number or code, so the log entry carries only the
    ''' exception text.
    ''' </summary>
    Public Sub InsertInstrument(ByVal instrument As Instrument)
        Try
            ConversionStorage.DataController.Instruments.StoreInstrument(instrument)
        Catch ex As Exception
            WriteConversionLog(0, String.Empty, String.Empty, String.Empty, ex.Message, If(ex.InnerException IsNot Nothing, ex.InnerException.ToString, String.Empty), "Exception occurred writing instrument", ConversionSections.Instruments.ToString, EventType.Exception.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds SubDivTranslationMap from the table named by subDivTransTable, mapping each
    ''' OldSubCode to its NewSubCode. When an old code repeats, the first mapping is kept and each
    ''' later one is logged as an exception.
    ''' </summary>
    Public Sub LoadSubDivTranFile(ByVal conSrc As Object)
        SubDivTranslationMap = New Dictionary(Of String, String)
        Dim dataTable As New DataTable
        Dim sqlcmd As New SqlClient.SqlCommand
        Dim myDataAdapter As Object
        Dim myCommand As Object
        Dim mySecondCommand As Object
        Dim conSQL As String = String.Empty
        Dim conversionLogList As New List(Of ConversionLog)
        Dim strTable As String = String.Empty
        ' The translation table is read through the provider of the connection passed in, OLE DB
        ' or ODBC, as each caller reads its own tables.
        If TypeOf conSrc Is OleDbConnection Then
            myCommand = New OleDbCommand
            mySecondCommand = New OleDbCommand
            myDataAdapter = New OleDbDataAdapter
        Else
            myCommand = New OdbcCommand
            mySecondCommand = New OdbcCommand
            myDataAdapter = New OdbcDataAdapter
        End If
        strTable = subDivTransTable
        'Set the connection to be used by our Command object
        myCommand.Connection = conSrc
        mySecondCommand.Connection = conSrc
        'Query to get a list of all records from the table
        conSQL = "SELECT * FROM " & strTable
        myCommand.CommandText = conSQL
        Dim conversionLog As New ConversionLog
        conversionLog.DocNumber = "Unknown"
        conversionLog.ConversionSection = ConversionSections.Documents.ToString
        Dim sOldSubCode As String = ""
        Dim sNewSubCode As String = ""
        ' Each row is read straight into the map; stopping on cancel leaves a partial map.
        Dim dataReader As IDataReader = myCommand.executeReader
        While dataReader.Read() And Not frmMain.CheckBoxCancel.Checked
            sOldSubCode = GetDataField(dataReader, "OldSubCode")
            sNewSubCode = GetDataField(dataReader, "NewSubCode")
            ' Add would throw on a repeated key, so the duplicate is checked first and skipped.
            If SubDivTranslationMap.ContainsKey(sOldSubCode) Then
                WriteConversionLog(0, "none", sOldSubCode, sNewSubCode, "Duplicate Old SubCode", sOldSubCode, "Invalid Sub Div Translations", ConversionSections.Subdivisions.ToString, EventType.Exception.ToString)
                Continue While
            Else
                SubDivTranslationMap.Add(sOldSubCode, sNewSubCode)
            End If
        End While
        dataReader.Close()
        myCommand.Dispose()
        sqlcmd.Dispose()
    End Sub

    ''' <summary>
    ''' Converts subdivisions in two ordered passes over the source. The provider is chosen from the
    ''' radDb option, not from the connection's type as LoadSubDivTranFile does, so the option must
    ''' match conSrc. Each pass fills a DataTable only to count rows for the Status display, then
    ''' runs the same command again as a reader to process the rows.
    ''' </summary>
    Public Sub ConvertSubdivisions(ByVal conSrc As Object, ByVal sqlDestConnection As SqlClient.SqlConnection)
        Dim dataTable As New DataTable
        Dim sqlcmd As New SqlClient.SqlCommand
        Dim myDataAdapter As Object
        Dim myCommand As Object
        Dim dataReader As IDataReader
        Dim dataReaderNotMineral As IDataReader
        Dim strTable As String = String.Empty
        Dim conSQL As String = String.Empty
        If frmMain.radDb.Checked Then
            myCommand = New OleDbCommand
            myDataAdapter = New OleDbDataAdapter
        Else
            myCommand = New OdbcCommand
            myDataAdapter = New OdbcDataAdapter
        End If

        'Set the connection to be used by our Command object
        myCommand.Connection = conSrc

        sqlcmd.Connection = sqlDestConnection

        ' Loaded first, because ProcessPlatSubdivisions skips any name found as a key in this map.
        LoadSubDivTranFile(conSrc)
        ' first Insert subdivisions that has a city code. These are the mineral survey subdivisions
        ' But first insert all the cities for mineral survey subdivisions
        conSQL = "SELECT distinct City, SubDivName  FROM " & platMineralSurveySubdivisionsTable & " Order By " & subdivNameField

        ' The query is DISTINCT over the city and name pair, so a subdivision listed under two
        ' cities yields two rows; the second finds the name already stored and adds nothing, so
        ' the first city in the result keeps it.
        myCommand.CommandText = conSQL
        myDataAdapter.SelectCommand = myCommand
        myDataAdapter.Fill(dataTable)

        Dim itemCount As Integer = dataTable.Rows.Count
        Dim status As New Status(itemCount)


        dataReader = myCommand.executeReader
        ' Each row creates its city if needed, then its subdivision if the name is not yet stored.
        While dataReader.Read() And Not frmMain.CheckBoxCancel.Checked
            status.incrementCount()
            ProcessPlatMineralSurveySubdivisions(dataReader, sqlDestConnection, status)

        End While
        dataReader.Close()

        'Now do Subdivisions that do not have city codes. 
        'Be sure to do this after doing the mineral survey subdivisions because we will need to key off the city when validating the mineral survey subdivisions.

        conSQL = "SELECT distinct " & subdivNameField & " FROM " & platSubdivisionsTable & " Order By " & subdivNameField

        ' Second pass over distinct names from platSubdivisionsTable; names stored by the first
        ' pass are found by GetSubIDByName and left with their cities.
        myCommand.CommandText = conSQL
        myDataAdapter.SelectCommand = myCommand
        ' Emptied first, so the total counts only this pass's rows.
        dataTable.Clear()
        myDataAdapter.Fill(dataTable)

        itemCount = dataTable.Rows.Count
        status = New Status(itemCount)


        dataReaderNotMineral = myCommand.executeReader
        While dataReaderNotMineral.Read() And Not frmMain.CheckBoxCancel.Checked
            status.incrementCount()
            ProcessPlatSubdivisions(dataReaderNotMineral, sqlDestConnection, status)

        End While
        dataReaderNotMineral.Close()

        sqlcmd.Dispose()
        myCommand.Dispose()

    End Sub


    ''' <summary>
    ''' Converts one plain subdivision name. Empty names and names that are keys of
    ''' SubDivTranslationMap are skipped; any other name is inserted only when no subdivision with
    ''' that name exists yet, and it is attached to the "No City" city.
    ''' </summary>
    Public Sub ProcessPlatSubdivisions(dr As Object, ByVal sqlDestConnection As SqlClient.SqlConnection, ByVal status As Status)
        Dim conversionLogList As New List(Of ConversionLog)
        Dim conversionLog As New ConversionLog
        conversionLog.DocNumber = ""
        conversionLog.ConversionSection = ConversionSections.Subdivisions.ToString

        Dim validator As SubdivisionsValidator = New SubdivisionsValidator
        Dim subdivisionName As String = GetDataField(dr, subdivNameField)

        If Not String.IsNullOrEmpty(subdivisionName) Then
            ' Currently the subdivision name field is not required (NOT NULL yet)
            'but does it make sense to have a subdivision that is just a code?
            'I dont think so
            'Do not process subdivisions that we are converting to dummy Subs
            If Not SubDivTranslationMap.ContainsKey(subdivisionName) Then
                validator.setSubdivisionName(subdivisionName, True, conversionLogList, conversionLog)
                'Status msg
                status.UpdateStatus("Converting Subdivisions: " & subdivisionName, False)

                ' An ID of 0 means the name is not in the destination yet, so names from the
                ' mineral-survey pass are not inserted again.
                Dim subdivId As Integer = GetSubIDByName(sqlDestConnection, subdivisionName)
                If subdivId = 0 And Not String.IsNullOrEmpty(subdivisionName) Then
                    ' The "No City" row is added here when the mineral-survey pass, with no row
                    ' lacking a city name, has not added it.
                    Dim cityName As String = "No City"  'We need some city name to put into table
                    Dim cityId = GetCityIDByName(sqlDestConnection, cityName)
                    If cityId = 0 Then
                        Dim cityValidator As CitiesValidator = New CitiesValidator
                        cityValidator.setCityName(cityName, True, conversionLogList, conversionLog)
                        InsertCity(cityValidator.Validate())
                        ' The ID is read back by name after the insert, since InsertCity returns
                        ' nothing; if that insert failed and was logged, this stays 0.
                        cityId = GetCityIDByName(sqlDestConnection, cityName)
                    End If
                    validator.setCityID(cityId)
                    Dim subdivision = validator.Validate()
                    InsertSubdivision(subdivision)
                End If
            End If
        End If


        'write log
        If conversionLogList.Any Then
            ConversionLogProvider.StoreConversionLogs(conversionLogList)
        End If
    End Sub

    ''' <summary>
    ''' Converts one mineral-survey row: the city name is resolved to an ID, inserting the city when
    ''' it is not found, and an empty city name falls back to "No City". The subdivision is then
    ''' inserted under that city unless its name already exists. The translation map is not
    ''' consulted in this pass.
    ''' </summary>
    Public Sub ProcessPlatMineralSurveySubdivisions(dr As Object, ByVal sqlDestConnection As SqlClient.SqlConnection, ByVal status As Status)
        Dim conversionLogList As New List(Of ConversionLog)
        Dim conversionLog As New ConversionLog
        conversionLog.DocNumber = ""
        conversionLog.ConversionSection = ConversionSections.Subdivisions.ToString
        Dim subdivisionName As String = GetDataField(dr, subdivNameField)
        status.UpdateStatus("Converting Mineral Survey Subdivisions: " & subdivisionName, False)
        Dim cityName As String = GetDataField(dr, cityNameField)
        Dim cityId As Integer = 0
        If Not String.IsNullOrEmpty(cityName) Then
            cityId = GetCityIDByName(sqlDestConnection, cityName)

            'Add it if it doesnt exist
            If cityId = 0 Then
                Dim validator As CitiesValidator = New CitiesValidator
                validator.setCityName(cityName, True, conversionLogList, conversionLog)
                Dim city = validator.Validate()
                InsertCity(city)

                'Get the Id here after inserting
                cityId = GetCityIDByName(sqlDestConnection, cityName)
            End If
        Else
            'No City Name
            cityName = "No City"  'We need some city name to put into table
            cityId = GetCityIDByName(sqlDestConnection, cityName)

            'Add it if it doesnt exist
            If cityId = 0 Then
                Dim validator As CitiesValidator = New CitiesValidator
                validator.setCityName(cityName, True, conversionLogList, conversionLog)
                Dim city = validator.Validate()
                InsertCity(city)

                'Get the Id here after inserting
                cityId = GetCityIDByName(sqlDestConnection, cityName)
            End If
        End If

        ' An empty subdivision name inserts nothing, although its city has already been created
        ' above.
        Dim subdivId As Integer = GetSubIDByName(sqlDestConnection, subdivisionName)
        If subdivId = 0 And Not String.IsNullOrEmpty(subdivisionName) Then

            Dim validator As SubdivisionsValidator = New SubdivisionsValidator
            validator.setSubdivisionName(subdivisionName, True, conversionLogList, conversionLog)
            validator.setCityID(cityId)
            Dim subdivision = validator.Validate()
            InsertSubdivision(subdivision)
        End If


        'write log
        If conversionLogList.Any Then
            ConversionLogProvider.StoreConversionLogs(conversionLogList)
        End If
    End Sub

    ''' <summary>
    ''' Store failures are logged under the Subdivisions section and not rethrown, so callers
    ''' continue.
    ''' </summary>
    Public Sub InsertSubdivision(ByVal subdivision As Subdivision)
        Try
            ConversionStorage.DataController.Subdivisions.StoreSubdivision(subdivision)
        Catch ex As Exception
            WriteConversionLog(0, String.Empty, String.Empty, String.Empty, ex.Message, If(ex.InnerException IsNot Nothing, ex.InnerException.ToString, String.Empty), "Exception occurred writing subdivision", ConversionSections.Subdivisions.ToString, EventType.Exception.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Callers look the city up by name afterwards to learn its ID, because nothing is returned
    ''' here.
    ''' </summary>
    Public Sub InsertCity(ByVal city As City)
        Try
            ConversionStorage.DataController.Cities.StoreCity(city)
        Catch ex As Exception
            WriteConversionLog(0, String.Empty, String.Empty, String.Empty, ex.Message, If(ex.InnerException IsNot Nothing, ex.InnerException.ToString, String.Empty), "Exception occurred writing city", ConversionSections.Cities.ToString, EventType.Exception.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Reads every row of customersTable and passes each to ProcessCustomers. The adapter fill only
    ''' gives the row count for Status; the rows are then read again through a reader, and both
    ''' branches read the same way whichever provider radDb selected.
    ''' </summary>
    Public Sub ConvertCustomers(ByVal conSrc As Object, ByVal sqlDestConnection As SqlClient.SqlConnection)
        Dim datTable As New DataTable
        Dim sqlcmd As New SqlClient.SqlCommand
        Dim myDataAdapter As Object
        Dim myCommand As Object
        Dim dataReader As Object
        'get the global database configuration values
        Dim strTable As String = String.Empty
        Dim conSQL As String = String.Empty

        If frmMain.radDb.Checked Then
            myCommand = New OleDbCommand
            myDataAdapter = New OleDbDataAdapter
        Else
            myCommand = New OdbcCommand
            myDataAdapter = New OdbcDataAdapter
        End If


        strTable = customersTable
        'Set the connection to be used by our Command object
        myCommand.Connection = conSrc
        sqlcmd.Connection = sqlDestConnection
        'Query to get a list of all records from the table
        conSQL = "SELECT * FROM " & strTable

        myCommand.CommandText = conSQL
        myDataAdapter.SelectCommand = myCommand

        myDataAdapter.Fill(datTable)

        Dim itemCount As Integer = datTable.Rows.Count
        Dim status As New Status(itemCount)
        ' One list is shared by every ProcessCustomers call in this run.
        Dim logs As New List(Of ConversionLog)

        If frmMain.radDb.Checked Then
            dataReader = myCommand.executeReader
            While dataReader.Read() And Not frmMain.CheckBoxCancel.Checked
                status.incrementCount()
                ProcessCustomers(dataReader, sqlDestConnection, status, logs)
            End While
            dataReader.Close()
        Else
            dataReader = myCommand.executeReader
            While dataReader.Read() And Not frmMain.CheckBoxCancel.Checked
                status.incrementCount()
                ProcessCustomers(dataReader, sqlDestConnection, status, logs)
            End While
            dataReader.Close()
        End If

        myCommand.Dispose()
        sqlcmd.Dispose()
    End Sub

End Module
