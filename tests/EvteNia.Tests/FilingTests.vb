''' <summary>
''' The filing sections: burial documents, fictitious business names (documents and owners) and
''' liens (documents and names), each run through Convert with its check box.
''' </summary>
Public Class FilingTests

    ''' <summary>Adds instruments (code, code, …) to the destination, each named after its code.</summary>
    Private Sub AddInstruments(db As String, ParamArray codes() As String)
        ' Name and Code both take the one parameter @p0, so every instrument row carries its code
        ' as its name, which is what InstrumentOf later reads back.
        For Each code In codes
            Rows(db, "INSERT INTO Instruments (Name, Code) VALUES (@p0, @p0)", code)
        Next
    End Sub

    ''' <summary>The rows of a query as plain values: whole numbers as Integer, NULL as Nothing.</summary>
    Private Function Table(db As String, sql As String, ParamArray values() As Object) As Object()()
        ' Long, Short and Byte become Integer and DBNull becomes Nothing, so a row compares equal
        ' to an array of Integer literals and Nothing; other types such as Date, Decimal and
        ' String pass through unchanged. A Long outside the Integer range would make CInt throw
        ' OverflowException.
        Return Rows(db, sql, values).Rows.Cast(Of DataRow)().Select(
            Function(r) r.ItemArray.Select(Function(v) If(IsDBNull(v), Nothing, If(TypeOf v Is Long Or TypeOf v Is Short Or TypeOf v Is Byte, CInt(v), v))).ToArray()).ToArray()
    End Function

    ''' <summary>DocID of the document with this number.</summary>
    Private Function DocID(db As String, docNumber As String) As Integer
        ' The number goes in as @p0, so numbers containing spaces or dashes, such as "L  1", need
        ' no quoting.
        Return CInt(Scalar(db, "SELECT DocID FROM Documents WHERE DocNumber = @p0", docNumber))
    End Function

    ''' <summary>Code of the document's instrument.</summary>
    Private Function InstrumentOf(db As String, id As Integer) As Object
        ' Returned as Object so the assertions compare it directly with a code string such as
        ' "BUR".
        Return Scalar(db, "SELECT i.Code FROM DocumentInstruments d JOIN Instruments i ON i.InstrumentID = d.InstrumentID WHERE d.DocID = @p0", id)
    End Function

    Private Function NoteLines(notes As Object) As String()
        ' vbCrLf is listed before vbLf so a CRLF break is taken whole and leaves no stray carriage
        ' return; "Age: 80" & vbCrLf & "Death Location: Denver" gives two clean lines.
        Return CStr(notes).Split({vbCrLf, vbLf}, StringSplitOptions.None)
    End Function

    ''' <summary>
    ''' The burial file has no DocNum column, and the test expects the document to be numbered BUR-1
    ''' and keyed by the person's name.
    ''' </summary>
    <Fact>
    Public Sub BurialDocumentsWithTheirPartyAndKey()
        Dim db = NewDatabase()
        AddInstruments(db, "BUR")
        Dim src = SourceFolder("burial.csv",
            "FileDate,DeathDate,Age,DeathLocation,CremationDate,BurialDate,CemeteryName,GraveLocation,LastName,FirstName,MiddleName" & vbCrLf &
            "03/15/1990,03/10/1990,80,Denver,12/31/1899,03/20/1990,Evergreen,Row 4,Smith,John,A" & vbCrLf)
        RunConvert(db, src, "chkBurialDocs")

        ' Single makes the test fail unless exactly one document was created from the one burial
        ' row.
        Dim doc = Table(db, "SELECT DocID, DocNumber, DepartmentID, RecordingDate, DocumentDate, Notes FROM Documents").Single()
        Dim id = CInt(doc(0))
        ' DepartmentID is 3, RecordingDate comes from FileDate 03/15/1990, and DocumentDate comes
        ' from DeathDate 03/10/1990.
        Assert.Equal({id, "BUR-1", 3, New Date(1990, 3, 15), New Date(1990, 3, 10)}, doc.Take(5))
        ' The cremation date 12/31/1899 is expected to be absent from these note lines, while
        ' every other filled detail appears as "Label: value".
        Assert.Equal({"Age: 80", "Death Location: Denver", "Burial Date: 03/20/1990", "Cemetery Name: Evergreen", "Grave Location: Row 4"}, NoteLines(doc(5)))
        Assert.Equal("BUR", InstrumentOf(db, id))
        Assert.Equal({New Object() {id, 0, "Smith John A", 1}}, Table(db, "SELECT DocID, PartyType, PartyName, SortOrder FROM Parties"))
        ' The key's DocumentID is "Last, First Middle" rather than a document number, and
        ' Department is compared as the text "3".
        Assert.Equal({New Object() {id, "Smith, John A", "3", "Burial"}}, Table(db, "SELECT DocID, DocumentID, Department, AttachmentID FROM ConversionKey"))
        Assert.Equal({New Object() {id, "BUR-1", 1}}, Table(db, "SELECT DocID, DocNumber, EventType FROM EventLogs"))
    End Sub

    ''' <summary>
    ''' The FBN row's ReturnAddress2 is quoted, so its comma must not split it into two fields.
    ''' </summary>
    <Fact>
    Public Sub FbnDocumentsWithTheirBusinessNameAndAddress()
        Dim db = NewDatabase()
        AddInstruments(db, "FICNM")
        Dim src = SourceFolder("ficname.csv",
            "DocNum,FileDate,RenewalDate,BusName,ReturnAddress1,ReturnAddress2,CreateDate,Notes,TerminatedFlag,ExpirationDate,BusAddress1,BusAddress2" & vbCrLf &
            "FBN-12,04/01/2001,04/01/2006,Acme Bakery,PO Box 1,""Lake City, CO"",04/02/2001,Filed late,Y,04/01/2007,1 Main St," & vbCrLf)
        RunConvert(db, src, "chkFBNDocs")

        Dim doc = Table(db, "SELECT DocID, DocNumber, DepartmentID, RecordingDate, DocumentDate, CreateDateTime, ExpirationDate, ReturnTo, ReturnAdd1, ReturnAdd2, Notes FROM Documents").Single()
        Dim id = CInt(doc(0))
        ' DocumentDate takes RenewalDate 04/01/2006, CreateDateTime takes CreateDate, and ReturnTo
        ' holds the business name.
        Assert.Equal({id, "FBN-12", 2, New Date(2001, 4, 1), New Date(2006, 4, 1), New Date(2001, 4, 2), New Date(2007, 4, 1), "Acme Bakery", "PO Box 1", "Lake City, CO"}, doc.Take(10))
        ' The source Notes come first, and the terminated flag is appended as its own line.
        Assert.Equal({"Filed late", "Terminated Flag: Y"}, NoteLines(doc(10)))
        Assert.Equal("FICNM", InstrumentOf(db, id))
        Assert.Equal({New Object() {id, "FBN-12", "2", "FBN"}}, Table(db, "SELECT DocID, DocumentID, Department, AttachmentID FROM ConversionKey"))
        Dim party = Table(db, "SELECT PartyID, DocID, PartyType, PartyName, SortOrder FROM Parties").Single()
        Assert.Equal({id, 0, "Acme Bakery", 1}, party.Skip(1))
        ' The business address is tied to the business-name party through PartyID, so the party
        ' row must be written before its address.
        Assert.Equal({New Object() {party(0), id, "FBN-12", "1 Main St"}}, Table(db, "SELECT PartyID, DocID, DocNumber, Address1 FROM PartyAddresses"))
        Assert.Equal({New Object() {id, "FBN-12", 1}}, Table(db, "SELECT DocID, DocNumber, EventType FROM EventLogs"))
    End Sub

    <Fact>
    Public Sub FbnNamesBecomeOwnersOfTheirFiling()
        Dim db = NewDatabase()
        AddInstruments(db, "FICNM")
        ' The FBN file carries only DocNum and BusName, which is enough for the owners to find
        ' their filing.
        Dim src = SourceFolder("ficname.csv", "DocNum,BusName" & vbCrLf & "FBN-12,Acme Bakery" & vbCrLf,
                               "names2.csv", "DocNum,LastName,FirstName,MiddleName" & vbCrLf & "FBN-12,Doe,Jane," & vbCrLf & "FBN-12,Roe,Richard,Q" & vbCrLf)
        RunConvert(db, src, "chkFBNDocs", "chkFBNNames")

        Dim id = DocID(db, "FBN-12")
        ' Owners are PartyType 1, numbered 1 and 2 in file order. An empty middle name leaves no
        ' trailing space, as in "Doe Jane".
        Assert.Equal({New Object() {id, "Doe Jane", 1}, New Object() {id, "Roe Richard Q", 2}},
                     Table(db, "SELECT DocID, PartyName, SortOrder FROM Parties WHERE PartyType = 1 ORDER BY SortOrder"))
    End Sub

    <Fact>
    Public Sub LienDocumentsWithTheirTypeKeyAndLegal()
        Dim db = NewDatabase()
        AddInstruments(db, "MILN", "MECLN")
        ' Entry supplies the type MECLN, and master supplies everything else. The quoted
        ' "$1,234.50" must stay one field.
        Dim src = SourceFolder("entry.csv", "DocNum,DocType,FileDate" & vbCrLf & "L-1,MECLN,05/02/2005" & vbCrLf,
                               "master.csv", "DocNum,FileDate,LienDate,SatisfactionDate,ConsiderationAmount,LegalDesc1" & vbCrLf &
                               "L-1,05/02/2005,04/30/2005,05/01/2010,""$1,234.50"",Lot 4 Block 2" & vbCrLf)
        RunConvert(db, src, "chkLienDocs")

        Dim doc = Table(db, "SELECT DocID, DocNumber, DepartmentID, RecordingDate, DocumentDate, ExpirationDate, Consideration FROM Documents").Single()
        Dim id = CInt(doc(0))
        ' DocumentDate comes from LienDate and ExpirationDate from SatisfactionDate. Consideration
        ' is read back as the Decimal 1234.5 after the dollar sign and comma are removed.
        Assert.Equal({id, "L-1", 2, New Date(2005, 5, 2), New Date(2005, 4, 30), New Date(2010, 5, 1), 1234.5D}, doc)
        Assert.Equal("MECLN", InstrumentOf(db, id))
        Assert.Equal({New Object() {id, "L-1", "2", "Lien"}}, Table(db, "SELECT DocID, DocumentID, Department, AttachmentID FROM ConversionKey"))
        Assert.Equal({New Object() {id, 1, "Lot 4 Block 2"}}, Table(db, "SELECT DocID, LegalSort, Notes FROM Legals"))
        Assert.Equal({New Object() {id, "L-1", 1}}, Table(db, "SELECT DocID, DocNumber, EventType FROM EventLogs"))
    End Sub

    <Fact>
    Public Sub LienNamesBecomeDebtorsAndCreditors()
        Dim db = NewDatabase()
        AddInstruments(db, "MILN")
        ' Entry holds only its header, so L-1 has no entry row and takes the default type, MILN.
        Dim src = SourceFolder("entry.csv", "DocNum,DocType,FileDate" & vbCrLf,
                               "master.csv", "DocNum,FileDate" & vbCrLf & "L-1,05/02/2005" & vbCrLf,
                               "lnnames.csv", "DocNum,NameType,LastName,FirstName,MiddleName" & vbCrLf &
                               "L-1,DEBTOR,Smith,John," & vbCrLf & "L-1,CREDITOR,First Bank,," & vbCrLf & "L-1,DEBTOR,Smith,Mary,K" & vbCrLf)
        RunConvert(db, src, "chkLienDocs", "chkLienNames")

        Dim id = DocID(db, "L-1")
        ' DEBTOR maps to 0 and CREDITOR to 1. SortOrder counts within each type, so Smith Mary K,
        ' the third row in the file, is debtor 2.
        Assert.Equal({New Object() {id, 0, "Smith John", 1}, New Object() {id, 0, "Smith Mary K", 2}, New Object() {id, 1, "First Bank", 1}},
                     Table(db, "SELECT DocID, PartyType, PartyName, SortOrder FROM Parties ORDER BY PartyType, SortOrder"))
    End Sub

    <Fact>
    Public Sub UnreadableRecordingDateBecomes1800AndIsLogged()
        Dim db = NewDatabase()
        AddInstruments(db, "BUR", "FICNM", "MILN")
        ' Brown's FileDate is empty rather than unreadable. It still gets 01/01/1800 below, but
        ' the log assertion expects no entry for it.
        Dim src = SourceFolder("burial.csv", "FileDate,LastName" & vbCrLf & "13/45/1990,Jones" & vbCrLf & ",Brown" & vbCrLf,
                               "ficname.csv", "DocNum,FileDate" & vbCrLf & "FBN-12,13/45/1990" & vbCrLf,
                               "entry.csv", "DocNum,DocType,FileDate" & vbCrLf,
                               "master.csv", "DocNum,FileDate" & vbCrLf & "L-1,13/45/1990" & vbCrLf)
        RunConvert(db, src, "chkBurialDocs", "chkFBNDocs", "chkLienDocs")

        Dim docs = Table(db, "SELECT DocNumber, RecordingDate FROM Documents ORDER BY DocID")
        ' Burials are numbered BUR-1 and BUR-2 in file order.
        Assert.Equal({"BUR-1", "BUR-2", "FBN-12", "L-1"}, docs.Select(Function(d) d(0)))
        Assert.All(docs, Sub(d) Assert.Equal(New Date(1800, 1, 1), d(1)))
        ' Each log keeps the raw text as OriginalValue and the substituted date as NewValue, under
        ' the document it was created for.
        Assert.Equal({New Object() {DocID(db, "BUR-1"), "BUR-1", "Invalid_Date", "13/45/1990", "01/01/1800"},
                      New Object() {DocID(db, "FBN-12"), "FBN-12", "Invalid_Date", "13/45/1990", "01/01/1800"},
                      New Object() {DocID(db, "L-1"), "L-1", "Invalid_Date", "13/45/1990", "01/01/1800"}},
                     Table(db, "SELECT DocID, DocNumber, Type, OriginalValue, NewValue FROM ConversionLog WHERE Comment = 'Invalid Rec Date' ORDER BY LogId"))
    End Sub

    <Fact>
    Public Sub LienTypeIsTheLatestEntryTranslatedOrTheDefault()
        Dim db = NewDatabase()
        AddInstruments(db, "MILN", "MECLN", "LIEN", "JDG")
        ' L-1 a translated code, L-2 three entries (the latest filed counts), L-3 an unknown code,
        ' L-4 no entry at all.
        Dim src = SourceFolder("entry.csv", "DocNum,DocType,FileDate" & vbCrLf &
                               "L-2,DEFJGT,06/01/2012" & vbCrLf & "L-1,MECCLN,01/05/2005" & vbCrLf & "L-2,NOTLN,01/01/2010" & vbCrLf & "L-2,MECCLN,01/01/2011" & vbCrLf & "L-3,ZZZ,02/02/2002" & vbCrLf,
                               "master.csv", "DocNum,FileDate" & vbCrLf & "L-1," & vbCrLf & "L-2," & vbCrLf & "L-3," & vbCrLf & "L-4," & vbCrLf)
        RunConvert(db, src, "chkLienDocs")

        ' L-1's MECCLN translates to MECLN. For L-2, DEFJGT is listed first but is the latest
        ' filed, on 06/01/2012, so it wins and becomes JDG. L-3's unknown ZZZ and L-4 with no
        ' entry both fall back to MILN.
        Assert.Equal({"MECLN", "JDG", "MILN", "MILN"}, {"L-1", "L-2", "L-3", "L-4"}.Select(Function(n) InstrumentOf(db, DocID(db, n))))
        ' Only L-3 is logged; a lien with no entry at all, like L-4, gets the default silently.
        Assert.Equal({New Object() {"L-3", "ZZZ", "Invalid lien doctype"}},
                     Table(db, "SELECT DocNumber, NewValue, Exception FROM ConversionLog WHERE Comment = 'Invalid lien entries'"))
    End Sub

    <Fact>
    Public Sub LienNamesFindTheirLienByShortenedOrRewrittenNumber()
        Dim db = NewDatabase()
        AddInstruments(db, "MILN")
        ' The first name's number is its lien's plus a suffix, the second's has "-00" for "-0";
        ' the third has no lien. A last name over 39 characters is joined without spaces.
        Dim longName = "Western Mountain Savings And Loan Assoc."
        ' This is the first line of the source setup for the suffix and rewritten-number cases
        ' described above.
        Dim src = SourceFolder("entry.csv", "DocNum,DocType,FileDate" & vbCrLf,
                               "master.csv", "DocNum,FileDate" & vbCrLf & "2005012345," & vbCrLf & "ABC-012345," & vbCrLf,
                               "lnnames.csv", "DocNum,NameType,LastName,FirstName,MiddleName" & vbCrLf &
                               "2005012345-A,DEBTOR,Smith,John," & vbCrLf & "ABC-0012345,SECURED," & longName & ",Trust," & vbCrLf & "XYZ-1,DEBTOR,Nobody,," & vbCrLf)
        RunConvert(db, src, "chkLienDocs", "chkLienNames")

        ' "2005012345-A" finds 2005012345 once its suffix is dropped, and SECURED becomes
        ' PartyType 1. The long name has 40 characters, one over 39, so it is joined as
        ' "…Assoc.Trust". XYZ-1 adds no party.
        Assert.Equal({New Object() {DocID(db, "2005012345"), 0, "Smith John"}, New Object() {DocID(db, "ABC-012345"), 1, longName & "Trust"}},
                     Table(db, "SELECT DocID, PartyType, PartyName FROM Parties ORDER BY PartyID"))
    End Sub

    <Fact>
    Public Sub FbnOwnersFindTheirFilingByRewrittenNumber()
        Dim db = NewDatabase()
        AddInstruments(db, "FICNM")
        Dim src = SourceFolder("ficname.csv", "DocNum,FileDate,BusName" & vbCrLf & "FBN-012,,Acme" & vbCrLf,
                               "names2.csv", "DocNum,LastName,FirstName,MiddleName" & vbCrLf & "fbn-0012,Doe,,J" & vbCrLf & "FBN-99,Nobody,," & vbCrLf)
        RunConvert(db, src, "chkFBNDocs", "chkFBNNames")

        ' "fbn-0012" finds "FBN-012" despite its lower case and the "-00" form. A name with only a
        ' middle initial gives "Doe J", and FBN-99 adds nothing.
        Assert.Equal({New Object() {DocID(db, "FBN-012"), "Doe J", 1}}, Table(db, "SELECT DocID, PartyName, SortOrder FROM Parties WHERE PartyType = 1"))
    End Sub

    <Fact>
    Public Sub DocumentNumberWithASpaceIsRejected()
        Dim db = NewDatabase()
        AddInstruments(db, "FICNM", "MILN")
        Dim src = SourceFolder("ficname.csv", "DocNum,FileDate" & vbCrLf & "FBN 12,04/01/2001" & vbCrLf,
                               "entry.csv", "DocNum,DocType,FileDate" & vbCrLf,
                               "master.csv", "DocNum,FileDate" & vbCrLf & "L  1,05/02/2005" & vbCrLf)
        ' Both sections run in one conversion, so each rejected number is logged by its own
        ' section.
        RunConvert(db, src, "chkFBNDocs", "chkLienDocs")

        ' Neither number, "FBN 12" with one space or "L  1" with two, produces a document.
        Assert.Equal(0, CInt(Scalar(db, "SELECT COUNT(*) FROM Documents")))
        ' Ordering by LogId checks that the FBN section logs before the lien section.
        Assert.Equal({"FBN 12", "L  1"}, Table(db, "SELECT DocNumber FROM ConversionLog WHERE Exception LIKE 'Document Number has spaces%' ORDER BY LogId").Select(Function(r) r(0)))
        ' The lien's cleaning log is stored with it, under no document.
        Assert.Equal({New Object() {0, "Cleaned text"}, New Object() {0, "Exception occurred creating lis penden document record"}},
                     Table(db, "SELECT DocID, Comment FROM ConversionLog WHERE DocNumber = @p0 ORDER BY Comment", "L  1"))
    End Sub

End Class
