Imports System.Data.SqlClient

Namespace Global.ConversionStorage

    ''' <summary>
    ''' Writes the Domain objects to the destination database. Every call opens its own connection
    ''' on the string set by CreateConnectionString, not the connection the caller holds.
    ''' </summary>
    Public Class DataController
        ''' <summary>
        ''' Every nested provider reads this one Shared string, so CreateConnectionString must run
        ''' before any store or read call. A later call sends every following write to the new
        ''' server and database.
        ''' </summary>
        Private Shared sConnectionString As String = String.Empty

        ''' <summary>
        ''' Only builds and keeps the string. Nothing is opened or checked here, so a wrong server
        ''' or database name first shows up as an error on the next provider call.
        ''' </summary>
        Public Shared Sub CreateConnectionString(ByVal server As String, ByVal database As String)
            ' Same Windows-authentication template as the form uses.
            sConnectionString = "Data Source=" & server & ";Initial Catalog=" & database & ";Integrated Security=SSPI;"
        End Sub

        ''' <summary>
        ''' Runs one INSERT/UPDATE. parameters holds name/value pairs, e.g. "@DocID", 5.
        ''' </summary>
        Private Shared Sub ExecuteNonQuery(ByVal sql As String, ByVal ParamArray parameters() As Object)
            ' A new connection is opened and closed for each statement. SqlClient pooling reuses
            ' the physical connection for an identical string, but separate calls share no
            ' transaction, so a failure leaves the rows of earlier calls stored.
            Using con As New SqlConnection(sConnectionString)
                con.Open()
                Using cmd As New SqlCommand(sql, con)
                    AddParameters(cmd, parameters)
                    ' An error from the statement is not caught here. The Using blocks dispose the
                    ' command and connection, and the exception then passes to the caller.
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        End Sub

        ''' <summary>
        ''' Shared by ExecuteNonQuery, StoreConversionLogs and GetDocument, so every statement maps
        ''' Nothing to NULL the same way.
        ''' </summary>
        Private Shared Sub AddParameters(ByVal cmd As SqlCommand, ByVal parameters() As Object)
            ' Walks the array in name/value pairs: 6 items give i = 0, 2, 4. The bound Length - 2
            ' drops an odd last item, so 5 items give i = 0, 2 and the fifth is ignored. An empty
            ' array runs no pass. AddWithValue takes the SQL type from the value's .NET type.
            For i As Integer = 0 To parameters.Length - 2 Step 2
                ' Nothing (also an empty Date? or Decimal?) is written as NULL.
                cmd.Parameters.AddWithValue(CStr(parameters(i)), If(parameters(i + 1) Is Nothing, DBNull.Value, parameters(i + 1)))
            Next
        End Sub

        ''' <summary>
        ''' Turns a database NULL into Nothing, so the nullable properties of Domain.Document
        ''' receive Nothing rather than DBNull. The Object result is converted late when it is
        ''' assigned to each typed property.
        ''' </summary>
        Private Shared Function GetValue(ByVal reader As SqlDataReader, ByVal column As String) As Object
            Dim value As Object = reader(column)
            If value Is DBNull.Value Then Return Nothing
            Return value
        End Function

        ''' <summary>
        ''' Unlike the other providers, it writes a whole list over one connection it opens itself.
        ''' </summary>
        Public Class ConversionLogProvider
            Public Shared Sub StoreConversionLogs(ByVal logs As List(Of Domain.ConversionLog))
                ' One connection for the whole list, with one INSERT per entry in list order and
                ' no transaction. A failing entry stops the rest, and the entries before it stay
                ' stored. An empty list still opens a connection but inserts nothing.
                Using con As New SqlConnection(sConnectionString)
                    con.Open()
                    For Each log As Domain.ConversionLog In logs
                        ' A new command per entry is needed because AddParameters adds to the
                        ' command's collection. Reusing one command would add every parameter name
                        ' a second time.
                        Using cmd As New SqlCommand("INSERT INTO ConversionLog ([DocNumber], [ConversionSection], [Type], [EventTime], [Comment], [OriginalValue], [NewValue], [Exception], [InnerException], [DocID]) VALUES (@DocNumber, @ConversionSection, @Type, @EventTime, @Comment, @OriginalValue, @NewValue, @Exception, @InnerException, @DocID)", con)
                            ' EventTime is the moment each row is inserted, not when the entry was
                            ' created. A long list therefore shows times spread across the store.
                            AddParameters(cmd, New Object() {"@DocNumber", log.DocNumber, "@ConversionSection", log.ConversionSection, "@Type", log.Type, "@EventTime", Now,
                                                             "@Comment", log.Comment, "@OriginalValue", log.OriginalValue, "@NewValue", log.NewValue,
                                                             "@Exception", log.Exception, "@InnerException", log.InnerException, "@DocID", log.DocID})
                            cmd.ExecuteNonQuery()
                        End Using
                    Next
                End Using
            End Sub
        End Class

        ''' <summary>
        ''' Writes one ConversionKey row with the four values as given. Nothing checks for an
        ''' existing row, so storing the same key twice gives two rows.
        ''' </summary>
        Public Class ConversionKeyProvider
            Public Shared Sub StoreConversionKey(ByVal key As Domain.ConversionKey)
                ExecuteNonQuery("INSERT INTO ConversionKey ([DocID], [DocumentID], [Department], [AttachmentID]) VALUES (@DocID, @DocumentID, @Department, @AttachmentID)",
                                "@DocID", key.DocID, "@DocumentID", key.DocumentID, "@Department", key.Department, "@AttachmentID", key.AttachmentID)
            End Sub
        End Class

        ''' <summary>
        ''' One row per document and instrument pair. DoDocCountsReport counts a document once under
        ''' each of its rows here.
        ''' </summary>
        Public Class DocumentInstruments
            Public Shared Sub StoreDocumentInstrument(ByVal di As Domain.DocumentInstrument)
                ExecuteNonQuery("INSERT INTO DocumentInstruments ([DocID], [InstrumentID]) VALUES (@DocID, @InstrumentID)",
                                "@DocID", di.DocID, "@InstrumentID", di.InstrumentID)
            End Sub
        End Class

        ''' <summary>
        ''' DocID is not in the column list and the statement returns nothing, so the caller gets no
        ''' new ID. GetDocument finds the stored row again by its number.
        ''' </summary>
        Public Class Documents
            Public Shared Sub StoreDocument(ByVal doc As Domain.Document)
                ExecuteNonQuery("INSERT INTO Documents ([DocNumber], [DepartmentID], [RecordingDate], [DocumentDate], [CreateDateTime], [LastModDateTime], [ExpirationDate], [Consideration], [ReturnTo], [ReturnAdd1], [ReturnAdd2], [Notes]) VALUES (@DocNumber, @DepartmentID, @RecordingDate, @DocumentDate, @CreateDateTime, @LastModDateTime, @ExpirationDate, @Consideration, @ReturnTo, @ReturnAdd1, @ReturnAdd2, @Notes)",
                                "@DocNumber", doc.DocNumber, "@DepartmentID", doc.DepartmentID, "@RecordingDate", doc.RecordingDate, "@DocumentDate", doc.DocumentDate,
                                "@CreateDateTime", doc.CreateDateTime, "@LastModDateTime", doc.LastModDateTime, "@ExpirationDate", doc.ExpirationDate,
                                "@Consideration", doc.Consideration, "@ReturnTo", doc.ReturnTo, "@ReturnAdd1", doc.ReturnAdd1, "@ReturnAdd2", doc.ReturnAdd2, "@Notes", doc.Notes)
            End Sub

            ''' <summary>
            ''' The index-th (1-based, in DocID order) document with this number, or Nothing when
            ''' there are fewer.
            ''' </summary>
            Public Shared Function GetDocument(ByVal docNumber As String, ByVal index As Integer) As Domain.Document
                ' Rows with the same number are counted in DocID order, starting from 1. Example:
                ' three rows numbered "2020-0001" with DocIDs 7, 9 and 12; index 2 returns DocID
                ' 9, and index 4 or 0 returns Nothing.
                Using con As New SqlConnection(sConnectionString)
                    con.Open()
                    ' The ORDER BY is what makes index stable. Without it the same index could
                    ' return a different row from one call to the next.
                    Using cmd As New SqlCommand("SELECT [DocID], [DocNumber], [DepartmentID], [RecordingDate], [DocumentDate], [CreateDateTime], [LastModDateTime], [ExpirationDate], [Consideration], [ReturnTo], [ReturnAdd1], [ReturnAdd2], [Notes] FROM Documents WHERE [DocNumber] = @DocNumber ORDER BY [DocID]", con)
                        AddParameters(cmd, New Object() {"@DocNumber", docNumber})
                        Using reader As SqlDataReader = cmd.ExecuteReader()
                            Dim row As Integer = 0
                            While reader.Read()
                                row += 1
                                ' Returns from inside the loop as soon as the index-th row is
                                ' reached. The Using blocks still dispose the reader, command and
                                ' connection on the way out.
                                If row = index Then
                                    ' A NULL DepartmentID becomes 0. Every other NULL column
                                    ' becomes Nothing through GetValue.
                                    Return New Domain.Document With {
                                        .DocID = GetValue(reader, "DocID"),
                                        .DocNumber = GetValue(reader, "DocNumber"),
                                        .DepartmentID = If(GetValue(reader, "DepartmentID"), 0),
                                        .RecordingDate = GetValue(reader, "RecordingDate"),
                                        .DocumentDate = GetValue(reader, "DocumentDate"),
                                        .CreateDateTime = GetValue(reader, "CreateDateTime"),
                                        .LastModDateTime = GetValue(reader, "LastModDateTime"),
                                        .ExpirationDate = GetValue(reader, "ExpirationDate"),
                                        .Consideration = GetValue(reader, "Consideration"),
                                        .ReturnTo = GetValue(reader, "ReturnTo"),
                                        .ReturnAdd1 = GetValue(reader, "ReturnAdd1"),
                                        .ReturnAdd2 = GetValue(reader, "ReturnAdd2"),
                                        .Notes = GetValue(reader, "Notes")}
                                End If
                            End While
                        End Using
                    End Using
                End Using
                ' Reached when fewer rows match than index asks for, and also for any index below
                ' 1, since row starts counting at 1.
                Return Nothing
            End Function

            ''' <summary>
            ''' Saves the document's Notes (the only field the conversion changes after the insert).
            ''' </summary>
            Public Shared Sub UpdateDocument(ByVal doc As Domain.Document)
                ' The row is found by doc.DocID, so doc must carry the database ID, for example
                ' from GetDocument. A DocID that matches no row updates nothing and raises no
                ' error.
                ExecuteNonQuery("UPDATE Documents SET [Notes] = @Notes WHERE [DocID] = @DocID",
                                "@Notes", doc.Notes, "@DocID", doc.DocID)
            End Sub
        End Class

        ''' <summary>
        ''' PartyID is not written, and the caller supplies SortOrder. Two parties given the same
        ''' SortOrder are both stored.
        ''' </summary>
        Public Class Parties
            Public Shared Sub StoreParty(ByVal party As Domain.Party)
                ExecuteNonQuery("INSERT INTO Parties ([DocID], [PartyType], [PartyName], [SortOrder]) VALUES (@DocID, @PartyType, @PartyName, @SortOrder)",
                                "@DocID", party.DocID, "@PartyType", party.PartyType, "@PartyName", party.PartyName, "@SortOrder", party.SortOrder)
            End Sub
        End Class

        ''' <summary>
        ''' Takes the PartyID of an already stored party as well as the document's DocID and
        ''' DocNumber. All three are written exactly as given.
        ''' </summary>
        Public Class PartyAddresses
            Public Shared Sub StorePartyAddress(ByVal address As Domain.PartyAddress)
                ExecuteNonQuery("INSERT INTO PartyAddresses ([PartyID], [DocID], [DocNumber], [Address1], [Address2]) VALUES (@PartyID, @DocID, @DocNumber, @Address1, @Address2)",
                                "@PartyID", address.PartyID, "@DocID", address.DocID, "@DocNumber", address.DocNumber, "@Address1", address.Address1, "@Address2", address.Address2)
            End Sub
        End Class

        ''' <summary>
        ''' Sixteen columns in one INSERT. Any property left Nothing, such as an unused Custom
        ''' field, is stored as NULL.
        ''' </summary>
        Public Class Legals
            Public Shared Sub StoreLegal(ByVal legal As Domain.Legal)
                ExecuteNonQuery("INSERT INTO Legals ([DocID], [LegalSort], [CityID], [SubdivisionID], [Section], [Twp], [Rng], [Block], [Lot], [SurveyName], [AbstractNumber], [Page], [Custom1], [Custom2], [Custom3], [Notes]) VALUES (@DocID, @LegalSort, @CityID, @SubdivisionID, @Section, @Twp, @Rng, @Block, @Lot, @SurveyName, @AbstractNumber, @Page, @Custom1, @Custom2, @Custom3, @Notes)",
                                "@DocID", legal.DocID, "@LegalSort", legal.LegalSort, "@CityID", legal.CityID, "@SubdivisionID", legal.SubdivisionID,
                                "@Section", legal.Section, "@Twp", legal.Twp, "@Rng", legal.Rng, "@Block", legal.Block, "@Lot", legal.Lot,
                                "@SurveyName", legal.SurveyName, "@AbstractNumber", legal.AbstractNumber, "@Page", legal.Page,
                                "@Custom1", legal.Custom1, "@Custom2", legal.Custom2, "@Custom3", legal.Custom3, "@Notes", legal.Notes)
            End Sub
        End Class

        ''' <summary>
        ''' RelatedDocID and RelatedDocNumber are both written as given. Either one left Nothing is
        ''' stored as NULL.
        ''' </summary>
        Public Class RelatedDocs
            Public Shared Sub StoreRelatedDoc(ByVal doc As Domain.RelatedDocument)
                ExecuteNonQuery("INSERT INTO RelatedDocs ([DocID], [RelatedDocID], [RelatedDocNumber]) VALUES (@DocID, @RelatedDocID, @RelatedDocNumber)",
                                "@DocID", doc.DocID, "@RelatedDocID", doc.RelatedDocID, "@RelatedDocNumber", doc.RelatedDocNumber)
            End Sub
        End Class

        ''' <summary>
        ''' One row per stored page. FindDocumentsWithoutImages reports any document with no row in
        ''' this table.
        ''' </summary>
        Public Class Images
            Public Shared Sub StoreImage(ByVal image As Domain.Image)
                ExecuteNonQuery("INSERT INTO Images ([DocID], [PageNumber], [FileName], [RelativePath]) VALUES (@DocID, @PageNumber, @FileName, @RelativePath)",
                                "@DocID", image.DocID, "@PageNumber", image.PageNumber, "@FileName", image.FileName, "@RelativePath", image.RelativePath)
            End Sub
        End Class

        ''' <summary>
        ''' Inserts without looking for an existing Name or Code, and returns no ID, so a repeated
        ''' call adds a duplicate row.
        ''' </summary>
        Public Class Instruments
            Public Shared Sub StoreInstrument(ByVal instrument As Domain.Instrument)
                ExecuteNonQuery("INSERT INTO Instruments ([Name], [Code]) VALUES (@Name, @Code)",
                                "@Name", instrument.Name, "@Code", instrument.Code)
            End Sub
        End Class

        ''' <summary>
        ''' Same pattern as Instruments: no duplicate check and no ID returned. CityID is written as
        ''' given, and Nothing becomes NULL.
        ''' </summary>
        Public Class Subdivisions
            Public Shared Sub StoreSubdivision(ByVal subdivision As Domain.Subdivision)
                ExecuteNonQuery("INSERT INTO Subdivisions ([SubdivisionName], [CityID]) VALUES (@SubdivisionName, @CityID)",
                                "@SubdivisionName", subdivision.SubdivisionName, "@CityID", subdivision.CityID)
            End Sub
        End Class

        ''' <summary>
        ''' Stores only the name. The city's ID is not returned, so a Subdivision cannot get its
        ''' CityID from this call.
        ''' </summary>
        Public Class Cities
            Public Shared Sub StoreCity(ByVal city As Domain.City)
                ExecuteNonQuery("INSERT INTO Cities ([CityName]) VALUES (@CityName)",
                                "@CityName", city.CityName)
            End Sub
        End Class

        ''' <summary>
        ''' Fifteen customer columns in one INSERT. The parameter names match the column names one
        ''' to one.
        ''' </summary>
        Public Class Customers
            Public Shared Sub StoreCustomer(ByVal customer As Domain.Customer)
                ExecuteNonQuery("INSERT INTO Customers ([CustName], [CustAddress1], [CustAddress2], [CustCity], [CustState], [CustZip], [CustPhone], [CustFax], [CustEmail], [CustCredit], [CustDebit], [CustPrintReturnLabels], [ExternalID], [Contact], [Notes]) VALUES (@CustName, @CustAddress1, @CustAddress2, @CustCity, @CustState, @CustZip, @CustPhone, @CustFax, @CustEmail, @CustCredit, @CustDebit, @CustPrintReturnLabels, @ExternalID, @Contact, @Notes)",
                                "@CustName", customer.CustName, "@CustAddress1", customer.CustAddress1, "@CustAddress2", customer.CustAddress2,
                                "@CustCity", customer.CustCity, "@CustState", customer.CustState, "@CustZip", customer.CustZip,
                                "@CustPhone", customer.CustPhone, "@CustFax", customer.CustFax, "@CustEmail", customer.CustEmail,
                                "@CustCredit", customer.CustCredit, "@CustDebit", customer.CustDebit, "@CustPrintReturnLabels", customer.CustPrintReturnLabels,
                                "@ExternalID", customer.ExternalID, "@Contact", customer.Contact, "@Notes", customer.Notes)
            End Sub
        End Class

        Public Class AssessorNumber
            Public Shared Sub StoreAssessorNumber(ByVal a As Domain.AssessorNumber)
                ' The class is named AssessorNumber, but the statement writes to the
                ' AssessorNumbers table, one row per DocID and number pair.
                ExecuteNonQuery("INSERT INTO AssessorNumbers ([DocID], [AssessorNumber]) VALUES (@DocID, @AssessorNumber)",
                                "@DocID", a.DocID, "@AssessorNumber", a.AssessorNumber)
            End Sub
        End Class

    End Class

End Namespace
