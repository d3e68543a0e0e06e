' Converts fictitious business name owners, memo notes and deed legal descriptions from an ODBC
' source into destination records. ConvertMemoData and ConvertDeedLegals size a Status progress
' tracker from a row count, then read the whole source table and hand each row to ProcessMemoData
' or ProcessDeedLegalRecords until the reader ends or the cancel box is ticked. Each per-row
' routine looks up the destination document id by document number, builds a domain object through
' a validator, stores it, and writes a form log entry when no document matches. Conversion logs
' gather in a shared logsList that each routine flushes to ConversionLogProvider and clears before
' returning, so the list is empty between rows.
Imports System.Data.SqlClient
Imports System.Data.Odbc
Imports EvteNia.GlobalMethods
Imports System.IO.Path
Imports ConversionStorage.DataController
Imports ConversionStorage.Domain

Partial Module modMain

    ''' <summary>
    ''' Adds at most one grantee party, built from a row's last, first and middle name fields, to
    ''' the FBN document matching the row's document number; the number is upper-cased before lookup
    ''' and logging.
    ''' </summary>
    Public Sub ProcessFBNOwners(ByVal dataReader As Object, ByVal sqlDestConnection As SqlConnection, ByVal status As Status, logsList As List(Of ConversionLog))
        Dim partiesValidator As New PartiesValidator
        Dim iDocID As Integer
        Dim newLog As New ConversionLog With {.ConversionSection = ConversionSections.Parties.ToString()}
        Dim partyType As PartiesValidator.PartyType

        Try
            Dim sDocNumber As String = GlobalMethods.GetDataField(dataReader, sDocNumberField)
            sDocNumber = sDocNumber.ToUpper
            newLog.DocNumber = sDocNumber
            Dim sCRNNumber As String = sDocNumber

            ' A result of 0 means no FBN document matched, which triggers the retry below.
            iDocID = GetKeyIdWithAttachment(sqlDestConnection, sCRNNumber, FBN_KEY)

            Dim sLastName As String
            Dim sFirstName As String
            Dim sMiddleName As String

            sLastName = GlobalMethods.GetDataField(dataReader, sLastNameField)
            sFirstName = GlobalMethods.GetDataField(dataReader, sFirstNameField)
            sMiddleName = GlobalMethods.GetDataField(dataReader, sMiddleNameField)

            ' Shortens every "-00" to "-0", so "2001-00123" is retried as "2001-0123"; the log and
            ' status still show the number as read.
            If iDocID = 0 Then 'try change of doc number extension from -00 to -0
                sCRNNumber = sCRNNumber.Replace("-00", "-0")
                iDocID = GetKeyIdWithAttachment(sqlDestConnection, sCRNNumber, FBN_KEY)
            End If

            If iDocID > 0 Then

                status.UpdateStatus("Converting FBN Owners for doc# " & sDocNumber, False)
                partyType = PartiesValidator.PartyType.Grantee

                ' A last name longer than 39 characters is joined to the other parts with no
                ' spaces; otherwise non-empty first and middle names follow with single spaces, so
                ' "SMITH", "JOHN", "" gives "SMITH JOHN".
                Dim sOwnerName As String = sLastName
                If Len(sLastName) > 39 Then
                    sOwnerName = sLastName & sFirstName & sMiddleName
                Else
                    If Not String.IsNullOrEmpty(sFirstName) And
                    Not String.IsNullOrEmpty(sMiddleName) Then
                        sOwnerName = sLastName & " " & sFirstName & " " & sMiddleName
                    ElseIf Not String.IsNullOrEmpty(sFirstName) Then
                        sOwnerName = sLastName & " " & sFirstName
                    ElseIf Not String.IsNullOrEmpty(sMiddleName) Then
                        sOwnerName = sLastName & " " & sMiddleName
                    End If
                End If
                ' Trimming turns an all-blank name into an empty string, so no party is stored for
                ' it.
                sOwnerName = Trim(sOwnerName)
                If Not String.IsNullOrEmpty(sOwnerName) Then


                    partiesValidator.setPartyName(sOwnerName, logsList, newLog)
                    ' The new party sorts one past the value GetPartySort returns for this
                    ' document and grantee type, so 3 becomes 4.
                    Dim currentSort As Integer = GetPartySort(sqlDestConnection, iDocID, partyType)
                    partiesValidator.setSortOrder(currentSort + 1, logsList, newLog)
                    partiesValidator.setPartyType(partyType)
                    partiesValidator.setDocID(iDocID)
                    Dim newParty As New Party
                    newParty = partiesValidator.Validate()
                    ' Validate can return Nothing, and only a returned party is stored.
                    If newParty IsNot Nothing Then

                        Parties.StoreParty(newParty)
                    End If
                End If
            Else
                ' Reached when neither number form matched; the row goes only to the form log and
                ' nothing is stored.
                frmMain.WriteLogEntry("Ficticious Name Bus Owner Not Converted " & sDocNumber & " Last: " & sLastName & " First: " & sFirstName & " Middle: " & sMiddleName)
            End If

        Catch ex As Exception
            'log Exception in ConversionLog table
            Dim newConversionLog As New ConversionLog With {.DocID = iDocID, .DocNumber = newLog.DocNumber, .OriginalValue = String.Empty, .NewValue = String.Empty, .Exception = ex.Message, .InnerException = String.Empty, .Comment = "Exception occurred writing Deed party record", .ConversionSection = ConversionSections.Parties.ToString, .Type = EventType.Exception.ToString}

            ' iDocID is still 0 here if the exception came before the lookup finished.
            logsList.Add(newConversionLog)
        End Try

        ' Flushing per row keeps the list from growing across the caller's loop.
        If logsList.Any Then

            ConversionLogProvider.StoreConversionLogs(logsList)
            logsList.Clear()
        End If
    End Sub
    ''' <summary>
    ''' Reads every row of the memo table and passes each one to ProcessMemoData, sharing one status
    ''' tracker and one log list.
    ''' </summary>
    Public Sub ConvertMemoData(ByVal conSrc As Object, ByVal sqlDestConnection As SqlConnection)
        'this code reads the source table and moves it to a SqlServer table 
        Dim lDataTable As New DataTable
        Dim sqlDestCommand As New SqlCommand
        Dim sSqlSrc As String = String.Empty
        Dim logsList As New List(Of ConversionLog)
        Dim lRecCnt As Integer = 0
        Dim strTable As String = String.Empty
        Dim srcCmd As Object = New OdbcCommand
        Dim srcCnt As Object = New OdbcCommand
        Dim da As Object = New OdbcDataAdapter
        Dim odrSrc As OdbcDataReader

        Dim status As Status

        strTable = memoTable

        srcCmd.Connection = conSrc
        srcCnt.Connection = conSrc
        sqlDestCommand.Connection = sqlDestConnection

        sSqlSrc = "SELECT * FROM " & strTable
        srcCmd.CommandText = sSqlSrc

        ' When network deployed or the data table option is unchecked, a COUNT(*) query sizes the
        ' progress; otherwise the whole table is filled into a DataTable, with no command timeout,
        ' just to count its rows.
        If System.Deployment.Application.ApplicationDeployment.IsNetworkDeployed Or frmMain.chkDataTable.Checked = False Then
            srcCnt.CommandText = "SELECT COUNT(*) FROM " & strTable

            ' Appending "" before Val turns a null scalar into 0 rather than an error.
            lRecCnt = Val(srcCnt.ExecuteScalar & "")
        Else
            da.SelectCommand = srcCmd
            da.SelectCommand.CommandTimeout = 0
            da.Fill(lDataTable)

            lRecCnt = lDataTable.Rows.Count()
        End If

        status = New Status(lRecCnt)

        odrSrc = srcCmd.executeReader()

        With odrSrc


            ' Cancel is checked once per row, so the row already read still finishes before the
            ' loop ends.
            Do While .Read And frmMain.CheckBoxCancel.Checked = False

                'Update progress bar and increase count
                status.incrementCount()
                'do move
                ProcessMemoData(odrSrc, sqlDestConnection, status, logsList)

            Loop
            ' The reader is closed before its command is disposed.
            .Close()
        End With
        srcCmd.Dispose()
        sqlDestCommand.Dispose()
        Exit Sub


    End Sub

    ''' <summary>
    ''' Adds a row's memo text to the notes of its existing document; pipe-separated segments
    ''' containing "#" may instead become related-document links, and combined notes are held to
    ''' 4096 characters.
    ''' </summary>
    Public Sub ProcessMemoData(ByVal dataReader As Object, ByVal sqlDestConnection As SqlConnection, ByVal status As Status, logsList As List(Of ConversionLog))
        Dim docValidator As New DocumentsValidator
        Dim iDocID As Integer
        Dim newLog As New ConversionLog With {.ConversionSection = ConversionSections.Parties.ToString()}
        Dim relDocNum As String = ""
        Try
            Dim sDocNumber As String = GlobalMethods.GetDataField(dataReader, sDocNumberField)

            sDocNumber = sDocNumber.ToUpper
            newLog.DocNumber = sDocNumber

            Dim sCRNNumber As String = sDocNumber

            Dim memo1 As String = GlobalMethods.GetDataField(dataReader, docNotesField)

            ' An empty memo does nothing and writes no log entry.
            If Not String.IsNullOrEmpty(memo1) Then
                iDocID = GetKeyId(sqlDestConnection, sCRNNumber)
                If iDocID > 0 Then
                    Dim iLoop As Integer = 1
                    status.UpdateStatus("Converting Memo Notes for doc# " & sDocNumber, False)
                    'get notes
                    Dim ExistingDoc As Document = Documents.GetDocument(sDocNumber, iLoop)
                    Dim sNotes As String = ExistingDoc.Notes
                    Dim intCurrentNoteLength As Integer = Len(sNotes)
                    Dim bExceedsLength As Boolean = False
                    Dim intMemoDataLength As Integer = Len(memo1)
                    ' Example: 4000 characters of existing notes plus a 200-character memo gives
                    ' 4200, so only selected segments are added one by one below.
                    bExceedsLength = (intCurrentNoteLength + intMemoDataLength) > 4096
                    If bExceedsLength Then
                        frmMain.WriteLogEntry(sDocNumber & " Memo Data plus existing notes are larger than max 4096 characters")
                    End If

                    Dim arrMemo As String() = memo1.Split("|"c)
                    For Each Memos As String In arrMemo
                        If Not String.IsNullOrWhiteSpace(Memos) Then

                            If Memos.Contains("#") Then
                                ' The reference runs from after the first "#" to the next space,
                                ' so "SEE DOC #98-1234 REC" yields "98-1234".
                                relDocNum = Memos.Substring(Memos.IndexOf("#") + 1).Trim()
                                If relDocNum.Contains(" ") Then
                                    relDocNum = relDocNum.Substring(0, relDocNum.IndexOf(" "))
                                End If
                                ' A segment stored as a link adds nothing to the notes here;
                                ' otherwise, over the limit, it is appended if it alone fits
                                ' beside the length the notes had before this loop.
                                Dim bAdded As Boolean = AddToRelatedData(iDocID, sDocNumber, relDocNum, sqlDestConnection)
                                If Not bAdded Then
                                    If bExceedsLength Then
                                        If Not (intCurrentNoteLength + Len(Memos)) > 4096 Then
                                            If String.IsNullOrWhiteSpace(sNotes) Then
                                                sNotes = Cleaner.cleanText(Memos, logsList, newLog)
                                            Else
                                                sNotes = sNotes & System.Environment.NewLine & Cleaner.cleanText(Memos, logsList, newLog)
                                            End If
                                        End If
                                    End If
                                End If
                            Else
                                ' Segments without "#" are kept over the limit only when they
                                ' contain "BOOK", "BK" or "DOC" in that case; under the limit the
                                ' whole memo is appended after the loop anyway.
                                If bExceedsLength Then
                                    If Memos.Contains("BOOK") Or
                                Memos.Contains("BK") Or
                                Memos.Contains("DOC") Then
                                        If bExceedsLength And
                                        intCurrentNoteLength + Len(Memos) <= 4096 Then

                                            If String.IsNullOrWhiteSpace(sNotes) Then
                                                sNotes = Cleaner.cleanText(Memos, logsList, newLog)
                                            Else

                                                sNotes = sNotes & System.Environment.NewLine & Cleaner.cleanText(Memos, logsList, newLog)
                                            End If

                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next
                    ' Under the limit the whole memo is appended: pipes become line breaks, and
                    ' segments already stored as links still appear in the text. Over it, the notes
                    ' keep the segments added above.
                    If Not bExceedsLength Then
                        memo1 = memo1.Replace("|", System.Environment.NewLine)
                        If String.IsNullOrWhiteSpace(sNotes) Then
                            sNotes = Cleaner.cleanText(memo1, logsList, newLog)
                        Else
                            sNotes = sNotes & System.Environment.NewLine & Cleaner.cleanText(memo1, logsList, newLog)
                        End If
                    End If
                    ' The document is updated even when its notes did not change.
                    ExistingDoc.Notes = sNotes

                    Documents.UpdateDocument(ExistingDoc)
                Else
                    ' A memo whose document number matches nothing is logged only to the form.
                    frmMain.WriteLogEntry("Memo Data Not Converted, doc# not found: " & sDocNumber)
                End If
            End If
        Catch ex As Exception
            'log Exception in ConversionLog table
            Dim newConversionLog As New ConversionLog With {.DocID = iDocID, .DocNumber = newLog.DocNumber, .OriginalValue = String.Empty, .NewValue = String.Empty, .Exception = ex.Message, .InnerException = String.Empty, .Comment = "Exception occurred writing Deed party record", .ConversionSection = ConversionSections.Notes.ToString, .Type = EventType.Exception.ToString}

            logsList.Add(newConversionLog)
        End Try
        'write to the log entity if there are any events stored in the collection
        If logsList.Any Then

            ConversionLogProvider.StoreConversionLogs(logsList)
            logsList.Clear()
        End If
    End Sub
    ''' <summary>
    ''' Normalizes a referenced document number, looks it up and stores a related-document link from
    ''' iDocID to it; returns True only when a link is stored, and False on a missing match or any
    ''' exception.
    ''' </summary>
    Public Function AddToRelatedData(ByVal iDocID As Integer, ByVal sDocNum As String, ByVal relDocNum As String, sqlDestConnection As SqlConnection) As Boolean
        AddToRelatedData = False
        Dim logsList As New List(Of ConversionLog)
        Dim iRelDocID As Integer = 0
        Try
            ' A reference without "-", or a zero source id, returns False with no lookup.
            If iDocID > 0 And relDocNum.Contains("-") Then
                Dim bChanged As Boolean = False
                Dim sYear As String = relDocNum.Substring(0, relDocNum.IndexOf("-"))
                Dim sseq As String = relDocNum.Substring(relDocNum.IndexOf("-") + 1)
                If Len(sYear) = 2 Then
                    ' This is a string comparison, so years "30" to "99" sort after "3" and get
                    ' "19" ("98" becomes "1998"), while "00" to "29" get "20" ("05" becomes
                    ' "2005").
                    If sYear > "3" Then
                        sYear = "19" & sYear
                    Else
                        sYear = "20" & sYear
                    End If
                    bChanged = True
                End If
                ' The sequence is padded to five digits. Example: "98-1234" becomes "1998-01234",
                ' and "98-123" becomes "1998-00123".
                If Len(sseq) < 5 Then
                    sseq = sseq.PadLeft(5, "0"c)
                    bChanged = True
                End If
                ' A number already in four-digit-year, five-digit-sequence form, such as
                ' "1998-01234", is looked up unchanged.
                If bChanged Then
                    relDocNum = sYear & "-" & sseq
                End If

                iRelDocID = GetKeyId(sqlDestConnection, relDocNum)
                If iRelDocID > 0 Then
                    Dim relDocsValidator As New RelatedDocsValidator
                    relDocsValidator.setDocID(iDocID)

                    Dim nextrelDocs As New RelatedDocument
                    ' The validator gets only the source doc id; the related id is set afterwards
                    ' and the related number is left empty.
                    nextrelDocs = relDocsValidator.Validate()
                    nextrelDocs.RelatedDocID = iRelDocID
                    nextrelDocs.RelatedDocNumber = String.Empty
                    relatedDocs.StoreRelatedDoc(nextrelDocs)
                    AddToRelatedData = True
                End If
            End If

        Catch ex As Exception
            'log Exception in ConversionLog table
            Dim newConversionLog As New ConversionLog With {.DocID = iDocID, .DocNumber = sDocNum, .OriginalValue = relDocNum, .NewValue = String.Empty, .Exception = ex.Message, .InnerException = String.Empty, .Comment = "Exception occurred writing Deed Related record", .ConversionSection = ConversionSections.Related.ToString, .Type = EventType.Exception.ToString}

            ' Exceptions here go to a local list that is flushed at once, so the caller's list is
            ' not touched.
            logsList.Add(newConversionLog)
        End Try
        'write to the log entity if there are any events stored in the collection
        If logsList.Any Then

            ConversionLogProvider.StoreConversionLogs(logsList)
            logsList.Clear()
        End If
    End Function
    ''' <summary>
    ''' Stores the given remarks as the notes of one new legal record for the document, sorted after
    ''' the existing legals; empty remarks store nothing.
    ''' </summary>
    Public Sub ProcessLegalDescription(ByVal iDocID As Integer, ByVal legalRemarks As String, ByVal sqlDestConnection As SqlConnection, ByVal status As Status,
                                       logsList As List(Of ConversionLog))
        Dim newLog As New ConversionLog With {.ConversionSection = ConversionSections.Parties.ToString()}
        Try
            If Not String.IsNullOrEmpty(legalRemarks) Then


                Dim legalsValidator As New LegalsValidator

                legalsValidator.setDocID(iDocID)
                legalsValidator.setNotes(legalRemarks)
                ' The new legal's sort is getLegalSort's result plus one, so 2 becomes 3.
                Dim currentSort As Integer = getLegalSort(sqlDestConnection, iDocID)
                legalsValidator.setLegalSort(currentSort + 1)
                Dim newLegal As Legal = legalsValidator.Validate()
                legals.StoreLegal(newLegal)

            End If
        Catch ex As Exception
            'log Exception in ConversionLog table
            Dim newConversionLog As New ConversionLog With {.DocID = iDocID, .DocNumber = newLog.DocNumber, .OriginalValue = String.Empty, .NewValue = String.Empty, .Exception = ex.Message, .InnerException = String.Empty, .Comment = "Exception occurred writing party record", .ConversionSection = ConversionSections.Parties.ToString, .Type = EventType.Exception.ToString}

            logsList.Add(newConversionLog)
        End Try
        'write to the log entity if there are any events stored in the collection
        If logsList.Any Then

            ConversionLogProvider.StoreConversionLogs(logsList)
            logsList.Clear()

        End If


    End Sub
    ''' <summary>
    ''' Reads every row of the deed documents table and passes each one to ProcessDeedLegalRecords,
    ''' with the same counting and cancel rules as ConvertMemoData.
    ''' </summary>
    Public Sub ConvertDeedLegals(ByVal conSrc As Object, ByVal sqlDestConnection As SqlConnection)
        'this code reads the source table and moves it to a SqlServer table 
        Dim lDataTable As New DataTable
        Dim sqlDestCommand As New SqlCommand
        Dim sSqlSrc As String = String.Empty
        Dim logsList As New List(Of ConversionLog)
        Dim lRecCnt As Integer = 0
        Dim strTable As String = String.Empty
        Dim srcCmd As Object = New OdbcCommand
        Dim srcCnt As Object = New OdbcCommand
        Dim da As Object = New OdbcDataAdapter
        Dim odrSrc As OdbcDataReader

        Dim status As Status

        strTable = deedDocumentsTable

        srcCmd.Connection = conSrc
        srcCnt.Connection = conSrc
        sqlDestCommand.Connection = sqlDestConnection

        sSqlSrc = "SELECT * FROM " & strTable
        srcCmd.CommandText = sSqlSrc

        If System.Deployment.Application.ApplicationDeployment.IsNetworkDeployed Or frmMain.chkDataTable.Checked = False Then
            srcCnt.CommandText = "SELECT COUNT(*) FROM " & strTable

            lRecCnt = Val(srcCnt.ExecuteScalar & "")
        Else
            da.SelectCommand = srcCmd
            da.SelectCommand.CommandTimeout = 0
            da.Fill(lDataTable)

            lRecCnt = lDataTable.Rows.Count()
        End If

        status = New Status(lRecCnt)

        odrSrc = srcCmd.executeReader()

        With odrSrc


            Do While .Read And frmMain.CheckBoxCancel.Checked = False

                'Update progress bar and increase count
                status.incrementCount()
                'do move
                ProcessDeedLegalRecords(odrSrc, sqlDestConnection, status, logsList)

            Loop
            .Close()
        End With
        srcCmd.Dispose()
        sqlDestCommand.Dispose()
        Exit Sub
    End Sub
    ''' <summary>
    ''' Finds the document for a deed table row and stores its three legal description columns as
    ''' one legal record; unlike the other routines, the document number is not upper-cased.
    ''' </summary>
    Public Sub ProcessDeedLegalRecords(ByVal dataReader As Object, ByVal sqlDestConnection As SqlConnection, ByVal status As Status, logsList As List(Of ConversionLog))
        Dim legalsValidator As New LegalsValidator
        Dim iDocID As Integer = 0
        Dim sCRNNumber As String = String.Empty
        Dim newLog As New ConversionLog With {.ConversionSection = ConversionSections.Legals.ToString()}
        Dim lrw As New ConversionLogWriter(ConversionSections.Legals)

        Try

            Dim sDocNumber As String = GlobalMethods.GetDataField(dataReader, sDocNumberField)
            newLog.DocNumber = sDocNumber
            sCRNNumber = sDocNumber
            status.UpdateStatus("Converting Deed Legals doc# " & sDocNumber, False)
            ' Document types are tried in a fixed order (deed, plat, lis pendens, POA, DD-214),
            ' and the first non-zero id wins.
            iDocID = GetKeyIdWithAttachment(sqlDestConnection, sCRNNumber, DEED_KEY)
            If iDocID = 0 Then
                iDocID = GetKeyIdWithAttachment(sqlDestConnection, sCRNNumber, PLAT_KEY)
                If iDocID = 0 Then
                    iDocID = GetKeyIdWithAttachment(sqlDestConnection, sCRNNumber, LIS_PENDEN_KEY)
                    If iDocID = 0 Then
                        iDocID = GetKeyIdWithAttachment(sqlDestConnection, sCRNNumber, POA_KEY)
                        If iDocID = 0 Then
                            iDocID = GetKeyIdWithAttachment(sqlDestConnection, sCRNNumber, DD_214_KEY)

                        End If

                    End If

                End If

            End If

            If iDocID > 0 Then

                Dim legalDesc1 As String = GlobalMethods.GetDataField(dataReader, "LegalDesc1")
                Dim legalDesc2 As String = GlobalMethods.GetDataField(dataReader, "LegalDesc2")
                Dim legalDesc3 As String = GlobalMethods.GetDataField(dataReader, "LegalDesc3")

                ' The three columns are joined with single spaces and trimmed, so "LOT 1", "",
                ' "BLK 2" gives "LOT 1  BLK 2", and three empty columns give an empty string that
                ' stores nothing.
                Dim allLegalDesc As String = String.Concat(legalDesc1, " ", legalDesc2, " ", legalDesc3)
                allLegalDesc = allLegalDesc.Trim


                ProcessLegalDescription(iDocID, allLegalDesc, sqlDestConnection, status, logsList)

            Else
                frmMain.WriteLogEntry("Deed Legal Not Converted, doc# not found: " & sDocNumber)
            End If
        Catch ex As Exception
            'log Exception in ConversionLog table

            ConversionLogWriter.LogException(iDocID, sCRNNumber, ConversionSections.Legals, "Exception occurred while writing legal record", ex, EventType.Exception)
        End Try
        'write to the log entity if there are any events stored in the collection
        If logsList.Any Then

            ConversionLogProvider.StoreConversionLogs(logsList)
            logsList.Clear()
        End If
    End Sub

End Module
