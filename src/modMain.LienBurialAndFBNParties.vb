' Turns source name rows into destination Party records for lien, burial and FBN documents, and
' drives one pass over the FBN names table. Each Process routine gets a destination document id,
' builds a name, gives it the next sort order from GetPartySort, fills a PartiesValidator and
' stores whatever Validate returns through DataController. Lien and FBN routines look the id up by
' doc number; burial receives it from its caller. Every routine catches its own exceptions as
' ConversionLog entries, then flushes and clears the shared logsList before returning, so the
' caller's list is empty again after each row.
Imports ConversionStorage
Imports ConversionStorage.DataController
Imports ConversionStorage.Domain
Imports ConversionReview
Imports Microsoft.VisualBasic.FileIO
Imports System.Data.SqlClient
Imports System
Imports EvteNia.GlobalMethods
Imports EvteNia.GlobalMethods.ConversionSections

Partial Module modMain

#Region "Constants and Public Variables"

#End Region


#Region "Parties conversion Procedures"

    ''' <summary>
    ''' Finds the lien's destination id in up to three tries: the full doc number, then its first 10
    ''' characters, then the full number with "-00" replaced by "-0". For example, "AB-0012345678"
    ''' (13 characters) tries "AB-0012345" and then "AB-012345678". A row whose id is still 0 is
    ''' written to the form log only and stores nothing.
    ''' </summary>
    Public Sub ProcessLienParties(dataReader As Object, sqlDestConnection As SqlConnection, status As Status, logsList As List(Of ConversionLog))
        Dim partyBuilder As New PartiesValidator
        Dim iDocID As Integer
        Dim conversionLog As New ConversionLog With {
            .ConversionSection = ConversionSections.Parties.ToString
        }
        Dim iPartyType As PartiesValidator.PartyType
        Try
            Dim sDocNumber As String = dataReader(sDocNumberField)
            conversionLog.DocNumber = sDocNumber
            Dim sLienDocNum As String = sDocNumber
            iDocID = GetKeyIdWithAttachment(sqlDestConnection, sLienDocNum, LIEN_KEY)
            ' Len of Nothing is 0, so a missing doc number skips both fallbacks.
            If iDocID = 0 And Len(sDocNumber) > 10 Then
                sLienDocNum = sDocNumber.Substring(0, 10)
                iDocID = GetKeyIdWithAttachment(sqlDestConnection, sLienDocNum, LIEN_KEY)
            End If
            ' Works from the original number rather than the truncated one, and runs only when
            ' truncation also found nothing.
            If iDocID = 0 And Len(sDocNumber) > 10 Then
                If (sDocNumber.Contains("-00")) Then
                    sLienDocNum = sDocNumber.Replace("-00", "-0")
                    iDocID = GetKeyIdWithAttachment(sqlDestConnection, sLienDocNum, LIEN_KEY)
                    ' Notes on the form log that the lien was matched only through the "-00" to
                    ' "-0" rewrite.
                    If iDocID > 0 And sDocNumber <> sDocNumber.Replace("-00", "-0") Then
                        frmMain.WriteLogEntry("    Mismatch between Doc# formats Lien Name Doc#: " & sDocNumber & " Lien Doc#: " & sDocNumber.Replace("-00", "-0"))
                    End If
                End If
            End If

            status.UpdateStatus("Converting Lien Parties for doc# " & sDocNumber, False)

            Dim sLastName As String = GetDataField(dataReader, sLastNameField)
            Dim sFirstName As String = GetDataField(dataReader, sFirstNameField)
            Dim sMiddleName As String = GetDataField(dataReader, sMiddleNameField)

            If iDocID > 0 Then
                Dim sNameType As String = GetDataField(dataReader, sNameTypeField)
                ' The compare is exact and case-sensitive: only "DEBTOR" becomes Grantor, while
                ' "Debtor", an empty value or any other type becomes Grantee.
                If sNameType.Equals("DEBTOR") Then
                    iPartyType = PartiesValidator.PartyType.Grantor
                Else
                    iPartyType = PartiesValidator.PartyType.Grantee
                End If

                Dim sName As String = sLastName
                ' A last name over 39 characters is glued to the first and middle names with no
                ' spaces. Shorter names are joined with single spaces, skipping empty parts, so
                ' "SMITH", "JOHN", "" gives "SMITH JOHN".
                If Len(sLastName) > 39 Then
                    sName = sLastName & sFirstName & sMiddleName
                Else
                    If Not String.IsNullOrEmpty(sFirstName) And Not String.IsNullOrEmpty(sMiddleName) Then
                        sName = sLastName & " " & sFirstName & " " & sMiddleName
                    ElseIf Not String.IsNullOrEmpty(sFirstName) Then
                        sName = sLastName & " " & sFirstName
                    ElseIf Not String.IsNullOrEmpty(sMiddleName) Then
                        sName = sLastName & " " & sMiddleName
                    End If
                End If
                ' Trim drops the leading space left when the last name is empty, turning " JOHN"
                ' into "JOHN". A name that is blank after trimming adds no party.
                sName = Trim(sName)

                If Not String.IsNullOrEmpty(sName) Then
                    partyBuilder.setPartyName(sName, logsList, conversionLog)
                    ' Sort order is one more than what GetPartySort returns for this document and
                    ' party type.
                    Dim iSortOrder As Integer = GetPartySort(sqlDestConnection, iDocID, iPartyType) + 1
                    partyBuilder.setSortOrder(iSortOrder, logsList, conversionLog)
                    partyBuilder.setPartyType(iPartyType)
                    partyBuilder.setDocID(iDocID)

                    Dim party As New ConversionStorage.Domain.Party
                    ' Validate can return Nothing, in which case no party is stored; the Party
                    ' created on the line above is simply replaced.
                    party = partyBuilder.Validate()
                    If party IsNot Nothing Then
                        DataController.Parties.StoreParty(party)
                    End If
                End If
            Else
                frmMain.WriteLogEntry("Lien Name Not Converted " & sDocNumber & " Last: " & sLastName & " First: " & sFirstName & " Middle: " & sMiddleName)
            End If
        Catch ex As Exception
            ' DocID is still 0 here if the exception came before the lookup finished.
            Dim conversionProblemLog As New ConversionLog With {
                .DocID = iDocID,
                .DocNumber = conversionLog.DocNumber,
                .OriginalValue = String.Empty,
                .NewValue = String.Empty,
                .Exception = ex.Message,
                .InnerException = String.Empty,
                .Comment = "Exception occurred writing party record",
                .ConversionSection = ConversionSections.Parties.ToString,
                .Type = EventType.Exception.ToString
            }
            logsList.Add(conversionProblemLog)
        End Try
        ' Logs gathered by the validator setters and by the catch block are written once per row,
        ' then cleared so the next row starts empty.
        If logsList.Any Then
            DataController.ConversionLogProvider.StoreConversionLogs(logsList)
            logsList.Clear()
        End If

    End Sub

    ''' <summary>
    ''' Takes the document id from the caller instead of looking it up. Every burial name becomes a
    ''' Grantor, and no long-last-name rule applies. After the party, a ConversionKey row is written
    ''' with department 3 and BURIAL_KEY so the name can be cross-referenced later.
    ''' </summary>
    Public Sub ProcessBurialParties(iDocID As Integer, sDocNum As String, dataReader As Object, sqlDestConnection As SqlConnection, status As Status, logsList As List(Of ConversionLog))
        Dim conversionLog As New ConversionLog With {
       .ConversionSection = ConversionSections.Parties.ToString
        }
        Dim iPartyType As PartiesValidator.PartyType
        Try

            conversionLog.DocNumber = sDocNum

            If iDocID > 0 Then
                Dim sLastName As String = GetDataField(dataReader, sLastNameField)
                Dim sFirstName As String = GetDataField(dataReader, sFirstNameField)
                Dim sMiddleName As String = GetDataField(dataReader, sMiddleNameField)

                Dim sName As String = sLastName
                If Not String.IsNullOrEmpty(sFirstName) And Not String.IsNullOrEmpty(sMiddleName) Then
                    sName = sLastName & " " & sFirstName & " " & sMiddleName
                ElseIf Not String.IsNullOrEmpty(sFirstName) Then
                    sName = sLastName & " " & sFirstName
                ElseIf Not String.IsNullOrEmpty(sMiddleName) Then
                    sName = sLastName & " " & sMiddleName
                End If
                sName = Trim(sName)

                If Not String.IsNullOrEmpty(sName) Then
                    ' A fresh validator for each row, so no values carry over from an earlier row.
                    Dim partyBuilder As New PartiesValidator
                    iPartyType = PartiesValidator.PartyType.Grantor

                    partyBuilder.setPartyName(sName, logsList, conversionLog)
                    Dim iSortOrder As Integer = GetPartySort(sqlDestConnection, iDocID, iPartyType) + 1
                    partyBuilder.setSortOrder(iSortOrder, logsList, conversionLog)
                    partyBuilder.setPartyType(iPartyType)
                    partyBuilder.setDocID(iDocID)

                    Dim party As New ConversionStorage.Domain.Party
                    party = partyBuilder.Validate()
                    If party IsNot Nothing Then
                        DataController.Parties.StoreParty(party)
                    End If

                    ' Built as "Last, First Middle" and then trimmed, so "DOE", "JANE", "" gives
                    ' "DOE, JANE". This key is written even when Validate returned Nothing above.
                    Dim Burial_DocumentID As String = (sLastName & ", " & sFirstName & " " & sMiddleName).Trim

                    ' ***** Add doc and cross ref to ConversionKey table
                    Dim cKeySourceTrack As New ConversionKey With {
                        .DocID = iDocID,
                        .DocumentID = Burial_DocumentID,
                        .Department = 3,
                        .AttachmentID = BURIAL_KEY
                    }
                    DataController.ConversionKeyProvider.StoreConversionKey(cKeySourceTrack)
                End If
            Else
                ' The name fields are read again only to make the skipped row readable on the form
                ' log.
                Dim sLastName As String = GetDataField(dataReader, sLastNameField)
                Dim sFirstName As String = GetDataField(dataReader, sFirstNameField)
                Dim sMiddleName As String = GetDataField(dataReader, sMiddleNameField)
                frmMain.WriteLogEntry("Burial Name Not Converted " & sDocNum & " Last: " & sLastName & " First: " & sFirstName & " Middle: " & sMiddleName)
            End If
        Catch ex As Exception
            Dim conversionProblemLog As New ConversionLog With {
                .DocID = iDocID,
                .DocNumber = conversionLog.DocNumber,
                .OriginalValue = String.Empty,
                .NewValue = String.Empty,
                .Exception = ex.Message,
                .InnerException = String.Empty,
                .Comment = "Exception occurred writing Burial party record",
                .ConversionSection = ConversionSections.Parties.ToString,
                .Type = EventType.Exception.ToString
            }
            logsList.Add(conversionProblemLog)
        End Try
        If logsList.Any Then
            DataController.ConversionLogProvider.StoreConversionLogs(logsList)
            logsList.Clear()
        End If

    End Sub

    ''' <summary>
    ''' Stores the business name as a Grantor party and, when either address line has text, a
    ''' PartyAddress for it. There is one lookup with no fallbacks, and it uses the upper-cased doc
    ''' number.
    ''' </summary>
    Public Sub ProcessFBNBusName(dataReader As Object, sqlDestConnection As SqlConnection, status As Status, logsList As List(Of ConversionLog))

        Dim partyBuilder As New PartiesValidator
        Dim iDocID As Integer
        Dim conversionLog As New ConversionLog With {
            .ConversionSection = ConversionSections.Parties.ToString
        }
        Dim iPartyType As PartiesValidator.PartyType
        Try
            Dim sDocNumber As String = GetDataField(dataReader, sDocNumberField)
            conversionLog.DocNumber = sDocNumber
            ' Upper-casing happens after DocNumber is copied into the log, so error logs keep the
            ' source casing while the lookup and the not-found message use upper case.
            sDocNumber = sDocNumber.ToUpper
            Dim sFBNDocNum As String = sDocNumber
            iDocID = GetKeyIdWithAttachment(sqlDestConnection, sFBNDocNum, FBN_KEY)

            Dim sBusName As String = GetDataField(dataReader, "BusName")

            If iDocID > 0 Then
                iPartyType = PartiesValidator.PartyType.Grantor

                sBusName = Trim(sBusName)
                If Not String.IsNullOrEmpty(sBusName) Then
                    partyBuilder.setPartyName(sBusName, logsList, conversionLog)
                    Dim iSortOrder As Integer = GetPartySort(sqlDestConnection, iDocID, iPartyType) + 1
                    partyBuilder.setSortOrder(iSortOrder, logsList, conversionLog)
                    partyBuilder.setPartyType(iPartyType)
                    partyBuilder.setDocID(iDocID)

                    Dim party As New ConversionStorage.Domain.Party
                    party = partyBuilder.Validate()
                    If party IsNot Nothing Then
                        DataController.Parties.StoreParty(party)
                    End If

                    Dim sAddress1 As String = GetDataField(dataReader, "BusAddress1")
                    Dim sAddress2 As String = GetDataField(dataReader, "BusAddress2")
                    ' One non-empty line is enough to store an address, so Address1 "" with
                    ' Address2 "SUITE 5" still produces a record.
                    If Not String.IsNullOrEmpty(sAddress1) Or Not String.IsNullOrEmpty(sAddress2) Then
                        ' build party address class
                        Dim ipartyID = GetNewRecordID(sqlDestConnection, "Parties")
                        ' The party id comes from GetNewRecordID on the Parties table rather than
                        ' from the party stored above.
                        Dim addBuild As New PartyAddressValidator
                        Dim paddress As New PartyAddress
                        addBuild.setPartyID(ipartyID)
                        addBuild.setAddress1(sAddress1)
                        addBuild.setAddress2(sAddress2)

                        ' Validate gets the document id and number alongside the address; a
                        ' Nothing result means no address row is written.
                        paddress = addBuild.Validate(iDocID, sFBNDocNum)

                        If paddress IsNot Nothing Then
                            ' insert address record
                            DataController.PartyAddresses.StorePartyAddress(paddress)
                        End If
                    End If
                End If
            Else
                ' Rows with no matching FBN document are reported here only and never reach
                ' logsList.
                frmMain.WriteLogEntry("FBN Party Not Converted, doc# not found: " & sDocNumber & " BusName: " & sBusName)
            End If
        Catch ex As Exception
            Dim conversionProblemLog As New ConversionLog With {
                .DocID = iDocID,
                .DocNumber = conversionLog.DocNumber,
                .OriginalValue = String.Empty,
                .NewValue = String.Empty,
                .Exception = ex.Message,
                .InnerException = String.Empty,
                .Comment = "Exception occurred writing Deed party record",
                .ConversionSection = ConversionSections.Parties.ToString,
                .Type = EventType.Exception.ToString
            }
            logsList.Add(conversionProblemLog)
        End Try
        If logsList.Any Then
            DataController.ConversionLogProvider.StoreConversionLogs(logsList)
            logsList.Clear()
        End If
    End Sub

#End Region


    ''' <summary>
    ''' Reads every row of the FBN names table over the caller's ODBC connection and hands each one
    ''' to ProcessFBNOwners, sharing a single conversionProblems list. The row count only sizes the
    ''' Status progress display.
    ''' </summary>
    Public Sub ConvertFBNOwners(conSrc As Object, sqlDestConnection As SqlConnection)
        Dim conData As Object
        Dim cmdCount As Object
        Dim sConDataAccess As String
        Dim da As Object
        Dim sqlUpdCmd As New SqlCommand
        Dim dt As New DataTable

        Dim iRecCount As Integer

        Dim conversionProblems As New List(Of ConversionLog)

        Dim status As Status

        Dim sTableName As String = String.Empty

        iRecCount = 0


        ' The same table name is used for both the count and the data query.
        sTableName = fbnNamesTable
        ' Create connections
        conData = New Odbc.OdbcCommand
        cmdCount = New Odbc.OdbcCommand
        da = New Odbc.OdbcDataAdapter

        conData.Connection = conSrc
        cmdCount.Connection = conSrc

        sqlUpdCmd.Connection = sqlDestConnection
        ' ***** Move clerk related records into new database
        '       **************************************************

        sConDataAccess = "SELECT * FROM " & sTableName
        conData.CommandText = sConDataAccess

        ' ******* GET record count  *******
        If System.Deployment.Application.ApplicationDeployment.IsNetworkDeployed Or frmMain.chkDataTable.Checked = False Then
            cmdCount.CommandText = "SELECT COUNT(*) FROM " & sTableName
            ' Appending "" turns a Nothing result into an empty string, and Val of "" is 0.
            iRecCount = Val(cmdCount.ExecuteScalar() & "")
        Else
            da.SelectCommand = conData
            da.SelectCommand.CommandTimeout = 0 ' no timeout
            da.Fill(dt)
            iRecCount = dt.Rows.Count
        End If

        ' Status is sized before reading starts so each incrementCount can be shown against the
        ' total.
        status = New Status(iRecCount)
        ' Do clerk updates
        Dim odbcReader As Odbc.OdbcDataReader = conData.executeReader
        Try
            ' ***** read first record if it exists
            Do While odbcReader.Read And frmMain.CheckBoxCancel.Checked = False
                status.incrementCount()
                ' Errors from each row are handled inside the called routine, so one bad row does
                ' not end the loop.
                ProcessFBNOwners(odbcReader, sqlDestConnection, status, conversionProblems)
            Loop
        Finally
            ' *****CLEAN UP *********

            odbcReader.Close()
            ' The reader, commands and adapter are released here, but conSrc and sqlDestConnection
            ' stay open for the caller to close.
            conData.Dispose()
            sqlUpdCmd.Dispose()
            cmdCount.Dispose()
            da.Dispose()
        End Try

    End Sub


End Module
