Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports ConversionStorage.Domain
Imports EvteNia.GlobalMethods

''' <summary>
''' The rules the sections rest on: source field reads, dates, cleaning, the conversion key and
''' log, and the validators.
''' </summary>
Public Class RuleTests

    ''' <summary>
    ''' Reads the one data row of a CSV through the ODBC text driver, checking the text reads first
    ''' and the date reads with their logging after.
    ''' </summary>
    <Fact>
    Public Sub FieldReadsGiveTrimmedTextOrNothingAndLogInvalidDates()
        ' The row holds " 12 " with spaces around it, an empty Blank field, a date with a time,
        ' and "13/45/1998", which has no month 13 under month/day order.
        Dim source = SourceFolder("fieldreads.csv", "DocNum,Blank,RecDate,BadDate" & vbLf & " 12 ,,01/02/2020 10:15:00,13/45/1998" & vbLf)
        Using con As New OdbcConnection(TextSource(source))
            con.Open()
            Using reader = New OdbcCommand("SELECT * FROM fieldreads.csv", con).ExecuteReader()
                Assert.True(reader.Read())
                ' Names match ignoring case; no name, a missing column and an empty field give "".
                Assert.Equal({"12", "", "", ""}, {GetDataField(reader, "docnum"), GetDataField(reader, ""), GetDataField(reader, "Missing"), GetDataField(reader, "Blank")})

                ' The log passed in is a template: the entry added on a bad date carries its
                ' DocID, DocNumber and ConversionSection, as the checks below show.
                Dim logs As New List(Of ConversionLog)
                Dim log As New ConversionLog With {.DocID = 7, .DocNumber = "12", .ConversionSection = "Documents"}
                ' "01/02/2020 10:15:00" is read month first and the time is dropped, giving
                ' midnight on January 2, 2020.
                Assert.Equal(New Date(2020, 1, 2), GetDataFieldAsDate(reader, "RecDate", logs, log).Value)
                ' An empty field gives Nothing without treating the field as an invalid date.
                Assert.Null(GetDataFieldAsDateTime(reader, "Blank", logs, log))
                Assert.Empty(logs)
                ' Unparseable text also gives Nothing, but adds exactly one entry of Type
                ' "Invalid_Date" holding the raw field text as OriginalValue.
                Assert.Null(GetDataFieldAsDateTime(reader, "BadDate", logs, log))
                Dim entry = Assert.Single(logs)
                Assert.Equal({"12", "Documents", "Invalid_Date", "13/45/1998"}, {entry.DocNumber, entry.ConversionSection, entry.Type, entry.OriginalValue})
                Assert.Equal(7, entry.DocID)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub ParseDateTimeReadsTheTimeFormatAndPlainDatesAndThrowsOnOthers()
        Dim logs As New List(Of ConversionLog)
        Dim log As New ConversionLog With {.DocNumber = "12", .ConversionSection = "Documents"}
        ' With DATE_FORMAT_TIME1 the trailing "P" marks an afternoon time, so 02:30:45 becomes
        ' 14:30:45.
        Assert.Equal(New Date(1998, 3, 15, 14, 30, 45), ParseDateTime("03/15/1998 02:30:45P", "RecDate", logs, log, EvteNia.modMain.DATE_FORMAT_TIME1).Value)
        ' Without a format a single-digit month is accepted, giving March 15, 1998.
        Assert.Equal(New Date(1998, 3, 15), ParseDateTime("3/15/1998", "RecDate", logs, log).Value)
        ' The callers log the failure themselves, so nothing is logged here.
        Assert.Throws(Of FormatException)(Function() ParseDateTime("13/45/1998", "RecDate", logs, log))
        ' The time format is applied strictly: a date with no time part throws rather than falling
        ' back to a plain date.
        Assert.Throws(Of FormatException)(Function() ParseDateTime("03/15/1998", "RecDate", logs, log, EvteNia.modMain.DATE_FORMAT_TIME1))
        Assert.Empty(logs)
    End Sub

    <Fact>
    Public Sub CleanTextTidiesAndLogsOnlyChanges()
        Dim logs As New List(Of ConversionLog)
        Dim log As New ConversionLog With {.DocNumber = "D1", .ConversionSection = "Parties"}
        ' Leading spaces, a tab followed by a space, the control character Chr(7) and a trailing
        ' space are all in raw; the expected result collapses the tab and space into one space,
        ' drops Chr(7) and trims both ends.
        Dim raw = "  SMITH" & vbTab & " JOHN" & Chr(7) & " "
        Assert.Equal("SMITH JOHN", EvteNia.Cleaner.cleanText(raw, logs, log))
        ' Memo line breaks stay; unchanged text and Nothing add no entry.
        Assert.Equal("line 1" & vbCrLf & "line 2", EvteNia.Cleaner.cleanText("line 1" & vbCrLf & "line 2", logs, log))
        Assert.Equal("", EvteNia.Cleaner.cleanText(Nothing, logs, log))
        ' Only the first call changed its text, so exactly one entry exists, with the raw text as
        ' OriginalValue and the cleaned text as NewValue.
        Dim entry = Assert.Single(logs)
        Assert.Equal({"D1", "Parties", raw, "SMITH JOHN"}, {entry.DocNumber, entry.ConversionSection, entry.OriginalValue, entry.NewValue})
    End Sub

    <Fact>
    Public Sub KeyLookupFindsTheDocIdOfANumberUnderItsAttachment()
        Dim db = NewDatabase()
        RunConvert(db, NewFolder()) ' no section ticked: Convert only creates its tables
        ' The row ties document number L-100 to DocID 41 under attachment "Lien".
        Rows(db, "INSERT INTO ConversionKey (DocID, DocumentID, Department, AttachmentID) VALUES (@p0, @p1, @p2, @p3)", 41, "L-100", "2", "Lien")
        Using con As New SqlConnection(Destination(db))
            con.Open()
            ' The lookup needs both the number and the attachment to match; a known number under
            ' another attachment and an unknown number both give 0 instead of throwing.
            Assert.Equal({41, 0, 0}, {GetKeyIdWithAttachment(con, "L-100", "Lien"), GetKeyIdWithAttachment(con, "L-100", "FBN"), GetKeyIdWithAttachment(con, "L-999", "Lien")})
        End Using
    End Sub

    <Fact>
    Public Sub LogExceptionStoresTheEntryAtOnce()
        Dim db = NewDatabase()
        ' LogException is given no connection, so the destination it writes to comes from the form
        ' this run pointed at db.
        RunConvert(db, NewFolder())
        EvteNia.ConversionLogWriter.LogException(5, "D-5", ConversionSections.Legals, "Exception occurred while writing legal record", New Exception("outer", New Exception("inner")), EventType.Exception)
        Dim row = Rows(db, "SELECT DocID, ConversionSection, Type, Comment, Exception, InnerException FROM ConversionLog WHERE DocNumber = @p0", "D-5").Rows.Cast(Of DataRow)().Single()
        Assert.Equal(5, CInt(row("DocID")))
        ' The section value is stored by its name, "Legals", and the outer exception's message
        ' goes to the Exception column.
        Assert.Equal({"Legals", "Exception", "Exception occurred while writing legal record", "outer"}, {row("ConversionSection"), row("Type"), row("Comment"), row("Exception")})
        ' Contains rather than Equal, since only the inner message is required to appear in that
        ' column.
        Assert.Contains("inner", CStr(row("InnerException")))
    End Sub

    <Fact>
    Public Sub ValidatorsTruncateWithALogAndThrowWithoutOne()
        Dim logs As New List(Of ConversionLog)
        Dim log As New ConversionLog With {.DocNumber = "P-1", .ConversionSection = "Subdivisions"}
        ' 120 characters against a 100-character limit: with a list and logMessage True, the
        ' setter keeps the first 100 and logs the original and truncated values.
        Dim longName = New String("S"c, 120)
        Dim subdivisions As New EvteNia.SubdivisionsValidator
        subdivisions.setSubdivisionName(longName, True, logs, log)
        Assert.Equal(New String("S"c, 100), subdivisions.Validate().SubdivisionName)
        Dim entry = Assert.Single(logs)
        Assert.Equal({"P-1", "Subdivisions", longName, New String("S"c, 100)}, {entry.DocNumber, entry.ConversionSection, entry.OriginalValue, entry.NewValue})

        ' Without a list (or without logMessage) an over-long value throws; so do the one-argument setters.
        Assert.Throws(Of ArgumentException)(Sub() subdivisions.setSubdivisionName(longName, True, Nothing, log))
        Assert.Throws(Of ArgumentException)(Sub() subdivisions.setSubdivisionName(longName, False, logs, log))
        ' Assert.Throws checks the exact type, so a 51-character document number must raise
        ' ArgumentOutOfRangeException itself, not just some ArgumentException.
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() Call New EvteNia.DocumentsValidator().setDocNumber(New String("1"c, 51)))
        ' The three throwing calls added nothing, so the one truncation entry is still the only
        ' one.
        Assert.Single(logs)
    End Sub

    <Fact>
    Public Sub ValidateGivesNothingForAnIncompleteRecord()
        Dim party As New EvteNia.PartiesValidator
        ' Nothing is passed for both list and log, which is allowed here since the name is within
        ' its limit.
        party.setPartyName("SMITH", Nothing, Nothing)
        Assert.Null(party.Validate())
        ' DocID is the field the party lacked; once it is set, Validate returns the record.
        party.setDocID(3)
        Assert.Equal("SMITH", party.Validate().PartyName)

        Dim image As New EvteNia.ImagesValidator
        image.setDocID(3)
        ' For an image, DocID alone is not enough for a record.
        Assert.Null(image.Validate())

        Dim address As New EvteNia.PartyAddressValidator
        address.setPartyID(9)
        ' Even with doc id and number given as arguments, an address with only PartyID set is
        ' still incomplete.
        Assert.Null(address.Validate(3, "D-3"))
    End Sub
End Class
