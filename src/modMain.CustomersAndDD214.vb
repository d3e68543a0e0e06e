' Converts source records into destination storage: customers one row at a time, and DD214
' documents by streaming a source table through a per-record handler. For a customer, each column
' is read with GetDataField, passed through Cleaner.cleanText (which can add entries to the shared
' logs list) and handed to a CustomersValidator, whose validated Customer is stored through
' InsertCustomer. The DD214 pass first counts rows to size a Status progress tracker, then reads
' records until the reader ends or the cancel box is checked. loadInstrumentsMappingFile builds an
' old-to-new code dictionary from the instruments mapping table.
Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports System.Deployment.Application

Imports ConversionReview.DataController
Imports ConversionStorage.DataController
Imports ConversionStorage.Domain
Imports EvteNia.GlobalMethods

Partial Module modMain

#Region "GLOBALS"

#End Region

#Region "CORE METHODS"

    ''' <summary>
    ''' Called once per source row; the caller owns dataReader positioning, the open connection and
    ''' the logs list, which this method empties after a successful store.
    ''' </summary>
    Friend Sub ProcessCustomers(dataReader As Object, con As SqlConnection, status As Status, logs As List(Of ConversionLog))
        ' A fresh validator per call, so field values from one record cannot carry into the next.
        Dim _Customers As New CustomersValidator
        ' One shared log template with an empty DocNumber is passed to every cleanText call for
        ' this record, tagging any cleaning entries with the Customers section.
        Dim conversionLog As New ConversionLog With {.DocNumber = "", .ConversionSection = ConversionSections.Customers.ToString}
        Dim _Name As String = String.Empty

        Try
            Dim _CustomerName As String
            Dim _Address1 As String
            Dim _Address2 As String
            Dim _City As String
            Dim _State As String
            Dim _Zip As String
            Dim _Phone As String
            Dim _Fax As String
            Dim _EMail As String
            Dim _Contact As String
            Dim _CreditCustomer As String
            Dim _DebitCustomer As String
            Dim _CustomerCode As String

            Dim _Customer As Customer

            '  Set the Customer values

            _CustomerName = GetDataField(dataReader, "Name")
            ' Keeps the raw name before cleaning, so the Catch message names the record as it
            ' appeared in the source even if cleaning or a later step throws.
            _Name = _CustomerName

            _CustomerName = Cleaner.cleanText(_CustomerName, logs, conversionLog)
            _Customers.setName(_CustomerName)

            status.UpdateStatus("Converting customer " & _CustomerName, False)

            _Address1 = GetDataField(dataReader, "Address1")
            _Address1 = Cleaner.cleanText(_Address1, logs, conversionLog)
            _Customers.setAddress1(_Address1)

            _Address2 = GetDataField(dataReader, "Address2")
            _Address2 = Cleaner.cleanText(_Address2, logs, conversionLog)
            _Customers.setAddress2(_Address2)

            _City = GetDataField(dataReader, "City")
            _City = Cleaner.cleanText(_City, logs, conversionLog)
            _Customers.setCity(_City)

            _State = GetDataField(dataReader, "State")
            _State = Cleaner.cleanText(_State, logs, conversionLog)
            _Customers.setState(_State)

            _Zip = GetDataField(dataReader, "Zip")
            _Zip = Cleaner.cleanText(_Zip, logs, conversionLog)
            _Customers.setZip(_Zip)

            _Phone = GetDataField(dataReader, "Phone")
            _Phone = Cleaner.cleanText(_Phone, logs, conversionLog)
            _Customers.setPhone(_Phone)

            _Fax = GetDataField(dataReader, "Fax")
            _Fax = Cleaner.cleanText(_Fax, logs, conversionLog)
            _Customers.setFax(_Fax)

            _EMail = GetDataField(dataReader, "EMail")
            _EMail = Cleaner.cleanText(_EMail, logs, conversionLog)
            _Customers.setEMail(_EMail)

            _Contact = GetDataField(dataReader, "Contact")
            _Contact = Cleaner.cleanText(_Contact, logs, conversionLog)
            _Customers.setContact(_Contact)

            _CreditCustomer = GetDataField(dataReader, "CreditCustomer")
            _CreditCustomer = Cleaner.cleanText(_CreditCustomer, logs, conversionLog)
            _Customers.setCredit(_CreditCustomer)

            _DebitCustomer = GetDataField(dataReader, "DebitCustomer")
            _DebitCustomer = Cleaner.cleanText(_DebitCustomer, logs, conversionLog)
            _Customers.setDebit(_DebitCustomer)

            _CustomerCode = GetDataField(dataReader, "CustomerCode")
            _CustomerCode = Cleaner.cleanText(_CustomerCode, logs, conversionLog)
            _Customers.setExternalID(_CustomerCode)

            ' Validate turns the collected setter values into the Customer object; an exception
            ' here skips the insert and goes to the Catch.
            _Customer = _Customers.Validate

            ' InsertCustomer catches its own storage errors and returns 0, so a failed store does
            ' not reach this method's Catch, and the returned ID is not used here.
            InsertCustomer(con, _Customer)

            ' Logs are stored and cleared after each record; a record that throws stores its own in
            ' the Catch, so none is left in the shared list for a later record.
            If logs.Any Then
                ConversionLogProvider.StoreConversionLogs(logs)
                logs.Clear()
            End If


        Catch ex As Exception
            StoreLogs(logs, 0)
            WriteConversionLog(0, String.Empty, String.Empty, String.Empty, ex.Message, If(ex.InnerException IsNot Nothing, ex.InnerException.ToString(), String.Empty), "Exception occurred processing customer record for " & _Name, ConversionSections.Customers.ToString(), EventType.Exception.ToString())
        End Try

    End Sub

    ''' <summary>
    ''' Returns the new row's ID from GetNewRecordID for the Customers table, or 0 when storing or
    ''' the ID lookup throws, after writing an exception log entry.
    ''' </summary>
    Function InsertCustomer(sqlConnection As SqlClient.SqlConnection, customer As Customer) As Integer
        Try
            ConversionStorage.DataController.Customers.StoreCustomer(customer)
            Return GetNewRecordID(sqlConnection, "Customers")
        Catch ex As Exception
            WriteConversionLog(0, String.Empty, String.Empty, String.Empty, ex.Message, If(ex.InnerException IsNot Nothing, ex.InnerException.ToString(), String.Empty), "Exception occurred writing customer record", ConversionSections.Customers.ToString(), EventType.Exception.ToString())
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' The query runs twice on the same command: once through the adapter into a DataTable and once
    ''' through a reader, and only the reader's rows fill the dictionary.
    ''' </summary>
    Function loadInstrumentsMappingFile(odbcSrcCommand As OdbcCommand, odbcDataAdapter As OdbcDataAdapter) As Dictionary(Of String, String)
        Dim imDictionary As New Dictionary(Of String, String)

        Dim instrumentsMappingTable_Table As New DataTable
        Dim instrumentsMappingTable_DataReader As OdbcDataReader
        ' open instruments mapping file

        Dim sqlIMFStr = "SELECT OldCode, NewCode " &
               "FROM " & instrumentsMappingTable & " where OldCode IS NOT NULL"

        odbcSrcCommand.CommandText = sqlIMFStr
        odbcDataAdapter.SelectCommand = odbcSrcCommand
        odbcDataAdapter.Fill(instrumentsMappingTable_Table)

        instrumentsMappingTable_DataReader = odbcSrcCommand.ExecuteReader

        Dim instrumentsMappingTable_RecordCount As Integer

        Try
            While instrumentsMappingTable_DataReader.Read()
                instrumentsMappingTable_RecordCount += 1
                Dim oldcode As String = ""
                Dim newcode As String = ""
                oldcode = instrumentsMappingTable_DataReader("OldCode")
                ' Appending "" turns a null NewCode into an empty code.
                newcode = instrumentsMappingTable_DataReader("NewCode") & ""
                ' Dictionary.Add throws on a repeated OldCode; the Finally still closes the reader
                ' and the exception leaves this function.
                imDictionary.Add(oldcode, newcode)
            End While
        Finally
            instrumentsMappingTable_DataReader.Close()
        End Try

        Return imDictionary
    End Function

    ''' <summary>
    ''' conSrc is typed Object and the commands are late-bound, so members such as CommandText and
    ''' executeReader are resolved at run time against OdbcCommand.
    ''' </summary>
    Public Sub ConvertDD214Documents(conSrc As Object, sqlDestConnection As SqlClient.SqlConnection)

        Dim dd214DocumentsDataTable As New DataTable

        Dim sqlDestCmd As New SqlClient.SqlCommand
        Dim srcCmd As Object
        Dim odbcSelectCmd As Object
        Dim records As OdbcDataReader
        Dim odbcdataadapter As Object
        Dim logs As New List(Of ConversionLog)

        Dim dd214Log As New ConversionLog

        Dim sqlSrcStr As String
        Dim tableName As String = String.Empty

        Dim recCount As Integer = 0

        srcCmd = New OdbcCommand
        odbcSelectCmd = New OdbcCommand
        odbcdataadapter = New OdbcDataAdapter
        srcCmd.Connection = conSrc
        odbcSelectCmd.Connection = conSrc
        sqlDestCmd.Connection = sqlDestConnection

        Dim imDictionary As Dictionary(Of String, String) = Nothing

        tableName = dd214DocumentsTable
        sqlSrcStr = "SELECT * " &
            "FROM " & tableName

        srcCmd.CommandText = sqlSrcStr

        'get record count
        Dim status As Status
        ' COUNT(*) is used when network deployed or the data-table box is unchecked; otherwise the
        ' whole table is filled just to count its rows.
        If ApplicationDeployment.IsNetworkDeployed = True Or frmMain.chkDataTable.Checked = False Then
            odbcSelectCmd.CommandText = "SELECT COUNT(*) FROM " & tableName
            ' Appending "" turns a null scalar into an empty string, which Val reads as 0, so a
            ' null count gives a total of 0.
            recCount = Val(odbcSelectCmd.ExecuteScalar & "")
        Else
            odbcdataadapter.SelectCommand = srcCmd
            ' A CommandTimeout of 0 lets the full-table fill run without a time limit.
            odbcdataadapter.SelectCommand.CommandTimeout = 0
            odbcdataadapter.Fill(dd214DocumentsDataTable)

            recCount = dd214DocumentsDataTable.Rows.Count
        End If
        ' The total sizes Status so incrementCount in the loop can report progress against it.
        status = New Status(recCount)

        records = srcCmd.executeReader

        ' And evaluates both sides, so Read runs before the cancel box is checked; when cancel is
        ' set, the record just read is left unprocessed.
        Do While records.Read() And frmMain.CheckBoxCancel.Checked = False
            status.incrementCount()
            ' imDictionary is passed as it stands here, together with the shared destination
            ' command and logs list.
            ProcessDD214DocumentRecords(records, sqlDestConnection, status, sqlDestCmd, logs, imDictionary)
        Loop

        records.Close()

        sqlDestCmd.Dispose()

        srcCmd.Dispose()
        odbcSelectCmd.Dispose()

    End Sub

#End Region

#Region "HELPER METHODS"

#End Region

End Module
