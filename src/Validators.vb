Imports System.Data.SqlClient
Imports ConversionStorage

' The validators the conversion routines use beside AssessorNumbersValidator, CitiesValidator and
' CustomersValidator (modMain.ImageMovesStatusAndValidators.vb), in the same pattern: setters
' store the value, setters that take a log list truncate over-long text to the destination
' column's length and add a ConversionLog, and Validate builds the Domain object.

''' <summary>
''' Shared by the validators: cuts text to its column length.
''' </summary>
Friend NotInheritable Class ValidatorText
    ''' <summary>
    ''' Has only a private constructor, so it can't be created; callers use its shared helpers.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns value, or its first maxLength characters. Truncates only when logMessage is set and
    ''' both the list and the template are given, adding a log entry; otherwise an over-long value
    ''' throws.
    ''' </summary>
    Friend Shared Function Truncate(ByVal value As String, ByVal maxLength As Integer, ByVal label As String, ByVal logMessage As Boolean, ByVal logs As List(Of Domain.ConversionLog), ByVal logTemplate As Domain.ConversionLog) As String
        ' A Nothing value comes back as Nothing, and a value exactly maxLength characters long
        ' passes unchanged. For example, a 100-character party name against a limit of 100 is kept
        ' whole.
        If value Is Nothing OrElse value.Length <= maxLength Then Return value
        ' All three conditions must hold for the value to be cut. The entry copies only DocNumber
        ' and ConversionSection from the template, so DocID stays 0. OriginalValue keeps the full
        ' text, so a 105-character name is logged in full with its first 100 characters as
        ' NewValue.
        If logMessage And logs IsNot Nothing And logTemplate IsNot Nothing Then
            Dim newValue As String = value.Substring(0, maxLength)
            logs.Add(
                New Domain.ConversionLog With {.DocNumber = logTemplate.DocNumber,
                .ConversionSection = logTemplate.ConversionSection,
                .Type = GlobalEnums.LogType.Comment.ToString(),
                .Comment = "Truncating " & label,
                .Exception = label & " value is longer than " & maxLength & " characters, truncating this value",
                .OriginalValue = value,
                .NewValue = newValue})
            ' The cut value is what the setter stores. It is a prefix only: nothing is trimmed and
            ' no marker is added.
            Return newValue
        End If
        ' Reached when the value is too long but logging was not requested or the list or template
        ' is Nothing. The label is also the parameter name of the exception.
        Throw New ArgumentException(label & " value is longer than " & maxLength & " characters", label)
    End Function

    ''' <summary>
    ''' Same rule for the one-argument setters: an over-long value is rejected.
    ''' </summary>
    Friend Shared Function Check(ByVal value As String, ByVal maxLength As Integer, ByVal label As String) As String
        ' Nothing passes. Unlike Truncate, this never shortens a value and never logs, so the
        ' caller must catch the exception or pass values that fit.
        If value IsNot Nothing AndAlso value.Length > maxLength Then Throw New ArgumentOutOfRangeException(label, label & " must be " & maxLength & " characters or fewer")
        Return value
    End Function

    ''' <summary>
    ''' Appends text to notes on a new line (empty text adds nothing).
    ''' </summary>
    Friend Shared Function AppendNote(ByVal notes As String, ByVal text As String) As String
        ' Worked cases: ("", "A") gives "A", ("A", "B") gives "A", a line break, then "B", and
        ' ("A", "") gives "A". Text is not trimmed, and repeated text is not removed.
        If String.IsNullOrEmpty(text) Then Return notes
        If Not String.IsNullOrEmpty(notes) Then
            Return notes + Environment.NewLine + text
        End If
        Return text
    End Function
End Class

''' <summary>
''' Builds one Party row from values set one at a time. The document and the name are the only
''' required values.
''' </summary>
Public Class PartiesValidator
    Private iDocID As Integer = 0
    Private sPartyName As String = String.Empty
    Private iSortOrder As Integer = 0
    ''' <summary>
    ''' A party whose type is never set is stored as a Grantor.
    ''' </summary>
    Private ePartyType As PartyType = PartyType.Grantor

    ''' <summary>
    ''' Grantor is 0 and Grantee is 1. These numbers are what Party.PartyType holds and what
    ''' GetPartySort filters on.
    ''' </summary>
    Public Enum PartyType
        Grantor
        Grantee
    End Enum

    Public Sub New()
    End Sub

    Public Sub setPartyName(ByVal PartyName As String, ByVal logs As List(Of Domain.ConversionLog), ByVal log As Domain.ConversionLog)
        ' Always asks Truncate to log, so a name over 100 characters is cut when logs and log are
        ' both given. If either is Nothing, it throws instead.
        sPartyName = ValidatorText.Truncate(PartyName, 100, "Party Name", True, logs, log)
    End Sub

    Public Sub setSortOrder(ByVal SortOrder As Integer, ByVal logs As List(Of Domain.ConversionLog), ByVal log As Domain.ConversionLog)
        iSortOrder = SortOrder
    End Sub

    Public Sub setPartyType(ByVal Type As PartyType)
        ePartyType = Type
    End Sub

    Public Sub setDocID(ByVal DocID As Integer)
        iDocID = DocID
    End Sub

    Public Function Validate() As Domain.Party
        ' Returns Nothing without a document or a name, so callers must check for it.
        If iDocID > 0 And Not String.IsNullOrEmpty(sPartyName) Then
            ' ePartyType is widened to its number for the Integer property.
            Return New Domain.Party With {.DocID = iDocID, .PartyType = ePartyType, .PartyName = sPartyName, .SortOrder = iSortOrder}
        End If
        Return Nothing
    End Function
End Class

''' <summary>
''' Collects one document's fields, applying the destination's date and amount ranges. Validate
''' builds the Documents row, and ValidateDocInstrument builds its instrument link once the row has
''' a DocID.
''' </summary>
Public Class DocumentsValidator
    ' The earliest date a SQL Server datetime column holds.
    Private Shared ReadOnly MinimumDate As New Date(1753, 1, 1)

    Private sDocNumber As String = String.Empty
    Private sInstrumentCode As String = String.Empty
    Private iInstrumentID As Integer = 0
    Private iDepartmentID As Integer = 0
    Private dRecordingDateTime As Date? = Nothing
    Private dDocumentDate As Date? = Nothing
    Private dCreateDateTime As Date? = Nothing
    Private dLastModDateTime As Date? = Nothing
    Private dExpirationDate As Date? = Nothing
    Private dConsideration As Decimal? = Nothing
    Private sReturnTo As String = String.Empty
    Private sReturnAdd1 As String = String.Empty
    Private sReturnAdd2 As String = String.Empty
    Private sNotes As String = String.Empty

    Public Sub New()
    End Sub

    Public Sub setDocNumber(ByVal DocNumber As String)
        ' Limited to 50 characters. A longer number throws rather than being cut, because Check
        ' never truncates.
        sDocNumber = ValidatorText.Check(DocNumber, 50, "Document Number")
    End Sub

    ''' <summary>
    ''' Looks the code up in the destination's Instruments (through con) for
    ''' ValidateDocInstrument. An unknown code is logged and leaves the instrument at 0.
    ''' </summary>
    Public Sub setInstrumentCode(ByVal con As SqlConnection, ByVal InstrumentCode As String, ByVal logs As List(Of Domain.ConversionLog), ByVal log As Domain.ConversionLog)
        sInstrumentCode = InstrumentCode
        ' GetInstIDByCode reads MIN(InstrumentID), which is NULL for an unknown code and so comes
        ' back as 0. A code that matches several rows takes the lowest ID.
        iInstrumentID = GlobalMethods.GetInstIDByCode(con, InstrumentCode)
        ' The code is still kept in sInstrumentCode. The link built later keeps InstrumentID 0.
        If iInstrumentID = 0 And logs IsNot Nothing And log IsNot Nothing Then
            logs.Add(
                New Domain.ConversionLog With {.DocNumber = log.DocNumber,
                .ConversionSection = log.ConversionSection,
                .Type = GlobalEnums.LogType.Comment.ToString(),
                .Comment = "Unknown Instrument Code",
                .Exception = "Instrument Code " & InstrumentCode & " was not found in Instruments",
                .OriginalValue = InstrumentCode,
                .NewValue = String.Empty})
        End If
    End Sub

    Public Sub setDepartmentID(ByVal DepartmentID As Integer)
        iDepartmentID = DepartmentID
    End Sub

    ''' <summary>
    ''' A missing date (Nothing, i.e. Date.MinValue) takes defaultDate. A date the database cannot
    ''' hold also takes defaultDate and is logged as an invalid date.
    ''' </summary>
    Public Sub setRecordingDateTime(ByVal RecordingDateTime As Date, ByVal defaultDate As Date, ByVal logs As List(Of Domain.ConversionLog), ByVal log As Domain.ConversionLog)
        ' The parameter is not nullable, so a caller passing Nothing arrives here as Date.MinValue
        ' and gets the default without a log entry.
        If RecordingDateTime = Date.MinValue Then
            dRecordingDateTime = defaultDate
        ElseIf RecordingDateTime < MinimumDate Then
            dRecordingDateTime = defaultDate
            AddInvalidDateLog("Rec Date", RecordingDateTime, defaultDate.ToString("MM/dd/yyyy"), logs, log)
        Else
            dRecordingDateTime = RecordingDateTime
        End If
    End Sub

    Public Sub setDocumentDate(ByVal DocumentDate As Date?, ByVal logs As List(Of Domain.ConversionLog), ByVal log As Domain.ConversionLog)
        ' Document, create, modified and expiration dates all share CheckDate, so an early date
        ' becomes Nothing, not a default.
        dDocumentDate = CheckDate(DocumentDate, "Document Date", logs, log)
    End Sub

    Public Sub setCreateDateTime(ByVal CreateDateTime As Date?, ByVal logs As List(Of Domain.ConversionLog), ByVal log As Domain.ConversionLog)
        dCreateDateTime = CheckDate(CreateDateTime, "Create Date", logs, log)
    End Sub

    Public Sub setLastModDateTime(ByVal LastModDateTime As Date?, ByVal logs As List(Of Domain.ConversionLog), ByVal log As Domain.ConversionLog)
        dLastModDateTime = CheckDate(LastModDateTime, "Last Modified Date", logs, log)
    End Sub

    Public Sub setExpirationDate(ByVal ExpirationDate As Date?, ByVal logs As List(Of Domain.ConversionLog), ByVal log As Domain.ConversionLog)
        dExpirationDate = CheckDate(ExpirationDate, "Expiration Date", logs, log)
    End Sub

    Public Sub setConsideration(ByVal Consideration As Decimal?, ByVal logs As List(Of Domain.ConversionLog), ByVal log As Domain.ConversionLog)
        ' The column is decimal(18,2): an amount of 10^16 or more cannot be stored, so it is
        ' logged and left empty.
        If Consideration.HasValue AndAlso Math.Abs(Consideration.Value) >= 10000000000000000D Then
            ' The amount is cleared even when nothing can be logged.
            If logs IsNot Nothing And log IsNot Nothing Then
                logs.Add(
                    New Domain.ConversionLog With {.DocNumber = log.DocNumber,
                    .ConversionSection = log.ConversionSection,
                    .Type = GlobalEnums.LogType.Comment.ToString(),
                    .Comment = "Invalid Consideration",
                    .Exception = "Consideration value is too large to store, leaving it empty",
                    .OriginalValue = Consideration.Value.ToString(),
                    .NewValue = String.Empty})
            End If
            dConsideration = Nothing
        Else
            dConsideration = Consideration
        End If
    End Sub

    Public Sub setReturnTo(ByVal ReturnTo As String, ByVal logs As List(Of Domain.ConversionLog), ByVal log As Domain.ConversionLog)
        ' The Return To name and both address lines are cut at 100 characters through Truncate.
        ' That throws instead when logs or log is Nothing.
        sReturnTo = ValidatorText.Truncate(ReturnTo, 100, "Return To", True, logs, log)
    End Sub

    Public Sub setReturnAdd1(ByVal ReturnAdd1 As String, ByVal logs As List(Of Domain.ConversionLog), ByVal log As Domain.ConversionLog)
        sReturnAdd1 = ValidatorText.Truncate(ReturnAdd1, 100, "Return Address 1", True, logs, log)
    End Sub

    Public Sub setReturnAdd2(ByVal ReturnAdd2 As String, ByVal logs As List(Of Domain.ConversionLog), ByVal log As Domain.ConversionLog)
        sReturnAdd2 = ValidatorText.Truncate(ReturnAdd2, 100, "Return Address 2", True, logs, log)
    End Sub

    Public Sub setNotes(ByVal Notes As String, ByVal logs As List(Of Domain.ConversionLog), ByVal log As Domain.ConversionLog)
        ' Each call is appended on its own line, like CustomersValidator.setNotes.
        sNotes = ValidatorText.AppendNote(sNotes, Notes)
    End Sub

    Public Function Validate(ByVal logs As List(Of Domain.ConversionLog)) As Domain.Document
        ' DocID is not set here and stays 0. The instrument is not part of Document and is built
        ' by ValidateDocInstrument.
        Return New Domain.Document With {.DocNumber = sDocNumber, .DepartmentID = iDepartmentID,
            .RecordingDate = dRecordingDateTime, .DocumentDate = dDocumentDate, .CreateDateTime = dCreateDateTime,
            .LastModDateTime = dLastModDateTime, .ExpirationDate = dExpirationDate, .Consideration = dConsideration,
            .ReturnTo = sReturnTo, .ReturnAdd1 = sReturnAdd1, .ReturnAdd2 = sReturnAdd2, .Notes = sNotes}
    End Function

    Public Function ValidateDocInstrument(ByVal DocID As Integer) As Domain.DocumentInstrument
        ' The caller supplies DocID after storing the document. InstrumentID is 0 when the code
        ' was unknown.
        Return New Domain.DocumentInstrument With {.DocID = DocID, .InstrumentID = iInstrumentID}
    End Function

    Private Function CheckDate(ByVal value As Date?, ByVal label As String, ByVal logs As List(Of Domain.ConversionLog), ByVal log As Domain.ConversionLog) As Date?
        ' Nothing stays empty. A date the database cannot hold is logged and left empty.
        If value.HasValue AndAlso value.Value < MinimumDate Then
            AddInvalidDateLog(label, value.Value, String.Empty, logs, log)
            Return Nothing
        End If
        Return value
    End Function

    Private Sub AddInvalidDateLog(ByVal label As String, ByVal value As Date, ByVal newValue As String, ByVal logs As List(Of Domain.ConversionLog), ByVal log As Domain.ConversionLog)
        ' Without both the list and the template, the value is still replaced but nothing is
        ' recorded.
        If logs Is Nothing Or log Is Nothing Then Return
        ' Type uses the Invalid_Date name, not Comment, so these entries can be told apart from
        ' truncation entries.
        logs.Add(
            New Domain.ConversionLog With {.DocNumber = log.DocNumber,
            .ConversionSection = log.ConversionSection,
            .Type = GlobalMethods.EventType.Invalid_Date.ToString(),
            .Comment = "Invalid " & label,
            .Exception = label & " is earlier than " & MinimumDate.ToString("MM/dd/yyyy") & ", the database cannot store it",
            .OriginalValue = value.ToString("MM/dd/yyyy"),
            .NewValue = newValue})
    End Sub
End Class

''' <summary>
''' Collects one legal description. Validate returns a row even when DocID is 0, so callers must
''' check the document themselves.
''' </summary>
Public Class LegalsValidator
    Private iDocID As Integer = 0
    Private iLegalSort As Integer = 0
    Private iCityID As Integer = 0
    Private iSubdivisionID As Integer = 0
    Private sSection As String = String.Empty
    Private sTwp As String = String.Empty
    Private sRange As String = String.Empty
    Private sBlock As String = String.Empty
    Private sLot As String = String.Empty
    Private sSurveyName As String = String.Empty
    Private iAbstractNumber As Integer = 0
    ''' <summary>
    ''' AbstractNumber and Page are plain integers with no range check.
    ''' </summary>
    Private iPage As Integer = 0
    ' Custom1 = MineralSurveyNum, Custom2 = HESNum, Custom3 = Road (plat legals).
    Private sCustom1 As String = String.Empty
    Private sCustom2 As String = String.Empty
    Private sCustom3 As String = String.Empty
    Private sNotes As String = String.Empty

    Public Sub New()
    End Sub

    Public Sub setDocID(ByVal DocID As Integer)
        ' Set from the stored document, since DocID is the only link between the legal and its
        ' document.
        iDocID = DocID
    End Sub

    Public Sub setNotes(ByVal Notes As String)
        ' Each call is appended on its own line, like CustomersValidator.setNotes.
        sNotes = ValidatorText.AppendNote(sNotes, Notes)
    End Sub

    Public Sub setLegalSort(ByVal LegalSort As Integer)
        ' getLegalSort gives the highest LegalSort already stored for the document. The number
        ' used here is taken as passed.
        iLegalSort = LegalSort
    End Sub

    Public Sub setCityID(ByVal CityID As Integer)
        iCityID = CityID
    End Sub

    Public Sub setSubdivisionID(ByVal SubdivisionID As Integer)
        iSubdivisionID = SubdivisionID
    End Sub

    Public Sub setCustom1(ByVal Custom1 As String, ByVal logs As List(Of Domain.ConversionLog), ByVal log As Domain.ConversionLog)
        ' The three custom fields are each cut at 50 characters when logging is possible.
        sCustom1 = ValidatorText.Truncate(Custom1, 50, "Custom 1", True, logs, log)
    End Sub

    Public Sub setCustom2(ByVal Custom2 As String, ByVal logs As List(Of Domain.ConversionLog), ByVal log As Domain.ConversionLog)
        sCustom2 = ValidatorText.Truncate(Custom2, 50, "Custom 2", True, logs, log)
    End Sub

    Public Sub setCustom3(ByVal Custom3 As String, ByVal logs As List(Of Domain.ConversionLog), ByVal log As Domain.ConversionLog)
        sCustom3 = ValidatorText.Truncate(Custom3, 50, "Custom 3", True, logs, log)
    End Sub

    Public Sub setSection(ByVal Section As String, ByVal logs As List(Of Domain.ConversionLog), ByVal log As Domain.ConversionLog)
        ' Section, Township, Range, Block and Lot share a 20-character limit. Range is stored in
        ' the Rng property of the row.
        sSection = ValidatorText.Truncate(Section, 20, "Section", True, logs, log)
    End Sub

    Public Sub setTwp(ByVal Twp As String, ByVal logs As List(Of Domain.ConversionLog), ByVal log As Domain.ConversionLog)
        sTwp = ValidatorText.Truncate(Twp, 20, "Township", True, logs, log)
    End Sub

    Public Sub setRange(ByVal Range As String, ByVal logs As List(Of Domain.ConversionLog), ByVal log As Domain.ConversionLog)
        sRange = ValidatorText.Truncate(Range, 20, "Range", True, logs, log)
    End Sub

    Public Sub setBlock(ByVal Block As String, ByVal logs As List(Of Domain.ConversionLog), ByVal log As Domain.ConversionLog)
        sBlock = ValidatorText.Truncate(Block, 20, "Block", True, logs, log)
    End Sub

    Public Sub setLot(ByVal Lot As String, ByVal logs As List(Of Domain.ConversionLog), ByVal log As Domain.ConversionLog)
        sLot = ValidatorText.Truncate(Lot, 20, "Lot", True, logs, log)
    End Sub

    Public Sub setSurveyName(ByVal SurveyName As String, ByVal logs As List(Of Domain.ConversionLog), ByVal log As Domain.ConversionLog)
        ' Survey names allow 100 characters.
        sSurveyName = ValidatorText.Truncate(SurveyName, 100, "Survey Name", True, logs, log)
    End Sub

    Public Sub setAbstractNumber(ByVal AbstractNumber As Integer)
        iAbstractNumber = AbstractNumber
    End Sub

    Public Sub setPage(ByVal Page As Integer)
        iPage = Page
    End Sub

    Public Function Validate() As Domain.Legal
        ' No field is required, so an all-default validator still yields a Legal with DocID 0.
        Return New Domain.Legal With {.DocID = iDocID, .LegalSort = iLegalSort, .CityID = iCityID, .SubdivisionID = iSubdivisionID,
            .Section = sSection, .Twp = sTwp, .Rng = sRange, .Block = sBlock, .Lot = sLot, .SurveyName = sSurveyName,
            .AbstractNumber = iAbstractNumber, .Page = iPage, .Custom1 = sCustom1, .Custom2 = sCustom2, .Custom3 = sCustom3, .Notes = sNotes}
    End Function
End Class

''' <summary>
''' Builds a Subdivisions row from a name and a CityID, where 0 means no city.
''' </summary>
Public Class SubdivisionsValidator
    Private sSubdivisionName As String = String.Empty
    Private iCityID As Integer = 0

    Public Sub New()
    End Sub

    Public Sub setSubdivisionName(ByVal SubdivisionName As String, ByVal logMessage As Boolean, ByVal logs As List(Of Domain.ConversionLog), ByVal logTemplate As Domain.ConversionLog)
        ' Truncates to 100 only when logging is requested and both the list and the template are
        ' given. Otherwise an over-long value throws.
        sSubdivisionName = ValidatorText.Truncate(SubdivisionName, 100, "Subdivision Name", logMessage, logs, logTemplate)
    End Sub

    Public Sub setCityID(ByVal CityID As Integer)
        iCityID = CityID
    End Sub

    Public Function Validate() As Domain.Subdivision
        ' The name is not checked for being empty, so an empty Subdivision can be built.
        Return New Domain.Subdivision With {.SubdivisionName = sSubdivisionName, .CityID = iCityID}
    End Function
End Class

''' <summary>
''' Builds the link from a document to another document's number.
''' </summary>
Public Class RelatedDocsValidator
    Private iDocID As Integer = 0
    Private sRelatedDocNumber As String = String.Empty

    Public Sub New()
    End Sub

    Public Sub setDocID(ByVal DocID As Integer)
        iDocID = DocID
    End Sub

    Public Sub setRelatedDocNumber(ByVal RelatedDocNumber As String, ByVal logMessage As Boolean, ByVal logs As List(Of Domain.ConversionLog), ByVal logTemplate As Domain.ConversionLog)
        ' Truncates to 50 only when logging is requested and both the list and the template are
        ' given. Otherwise an over-long value throws.
        sRelatedDocNumber = ValidatorText.Truncate(RelatedDocNumber, 50, "Related Doc Number", logMessage, logs, logTemplate)
    End Sub

    Public Function Validate() As Domain.RelatedDocument
        ' RelatedDocID is left at 0: the caller sets it once the related number is found.
        Return New Domain.RelatedDocument With {.DocID = iDocID, .RelatedDocNumber = sRelatedDocNumber}
    End Function
End Class

''' <summary>
''' Builds an Instruments row from a name and a code.
''' </summary>
Public Class InstrumentsValidator
    Private sName As String = String.Empty
    Private sCode As String = String.Empty

    Public Sub New()
    End Sub

    Public Sub setInstrumentName(ByVal InstrumentName As String, ByVal logs As List(Of Domain.ConversionLog))
        ' A fresh template is built on each call, so truncation logs whenever the logs list is
        ' given. If it is Nothing, an over-long name throws.
        sName = ValidatorText.Truncate(InstrumentName, 50, "Instrument Name", True, logs, InstrumentLog())
    End Sub

    Public Sub setCode(ByVal Code As String, ByVal InstrumentName As String, ByVal logs As List(Of Domain.ConversionLog))
        ' The name goes into the log text so a truncated code can be traced to its instrument.
        sCode = ValidatorText.Truncate(Code, 20, "Instrument Code of " & InstrumentName, True, logs, InstrumentLog())
    End Sub

    Private Shared Function InstrumentLog() As Domain.ConversionLog
        ' DocNumber is empty because instruments belong to no document. The section is fixed to
        ' Instruments.
        Return New Domain.ConversionLog With {.DocNumber = String.Empty, .ConversionSection = GlobalMethods.ConversionSections.Instruments.ToString()}
    End Function

    Public Function Validate() As Domain.Instrument
        ' Neither field is required, so empty strings can reach the row.
        Return New Domain.Instrument With {.Name = sName, .Code = sCode}
    End Function
End Class

''' <summary>
''' Builds one Images row. The file name and path are rejected rather than cut when too long.
''' </summary>
Public Class ImagesValidator
    Private iDocID As Integer = 0
    Private sFileName As String = String.Empty
    Private iPageNumber As Integer = 0
    Private sRelativePath As String = String.Empty

    Public Sub New()
    End Sub

    Public Sub setDocID(ByVal DocID As Integer)
        iDocID = DocID
    End Sub

    Public Sub setFileName(ByVal FileName As String)
        ' A file name over 100 characters throws.
        sFileName = ValidatorText.Check(FileName, 100, "File Name")
    End Sub

    Public Sub setPageNumber(ByVal PageNumber As Integer)
        iPageNumber = PageNumber
    End Sub

    Public Sub setRelativePath(ByVal RelativePath As String)
        ' The path allows 255 characters and is stored as given, with no check for separators.
        sRelativePath = ValidatorText.Check(RelativePath, 255, "Relative Path")
    End Sub

    Public Function Validate() As Domain.Image
        ' Returns Nothing without a document or a file name, so callers must check for it.
        If iDocID > 0 And Not String.IsNullOrEmpty(sFileName) Then
            Return New Domain.Image With {.DocID = iDocID, .FileName = sFileName, .PageNumber = iPageNumber, .RelativePath = sRelativePath}
        End If
        Return Nothing
    End Function
End Class

''' <summary>
''' Builds an address for a stored party. DocID and DocNumber come in only at Validate.
''' </summary>
Public Class PartyAddressValidator
    Private iPartyID As Integer = 0
    Private sAddress1 As String = String.Empty
    Private sAddress2 As String = String.Empty

    Public Sub New()
    End Sub

    Public Sub setPartyID(ByVal PartyID As Integer)
        iPartyID = PartyID
    End Sub

    Public Sub setAddress1(ByVal Address1 As String)
        sAddress1 = ValidatorText.Check(Address1, 100, "Address 1")
    End Sub

    Public Sub setAddress2(ByVal Address2 As String)
        sAddress2 = ValidatorText.Check(Address2, 100, "Address 2")
    End Sub

    Public Function Validate(ByVal DocID As Integer, ByVal DocNumber As String) As Domain.PartyAddress
        ' Returns Nothing without a party or without any address line, so callers must check for
        ' it.
        If iPartyID > 0 And (Not String.IsNullOrEmpty(sAddress1) Or Not String.IsNullOrEmpty(sAddress2)) Then
            ' For example, party 5 with Address1 "" and Address2 "PO Box 9" gives a row, while
            ' party 5 with both lines empty gives Nothing.
            Return New Domain.PartyAddress With {.PartyID = iPartyID, .DocID = DocID, .DocNumber = DocNumber, .Address1 = sAddress1, .Address2 = sAddress2}
        End If
        Return Nothing
    End Function
End Class

Partial Public Class CustomersValidator
    ''' <summary>
    ''' The customer file gives the credit and debit flags as text (ProcessCustomers passes each
    ''' field as read): Y/YES/T/TRUE/1 turn the flag on, anything else leaves it.
    ''' </summary>
    Public Sub setCredit(ByVal Credit As String)
        ' Passes the parsed flag to the Boolean overload of setCredit.
        setCredit(IsYes(Credit))
    End Sub

    Public Sub setDebit(ByVal Debit As String)
        setDebit(IsYes(Debit))
    End Sub

    ''' <summary>
    ''' Matching trims the text and ignores case, so " yes " and "t" count as yes. "-1" is accepted
    ''' as well, while Nothing, "" and "N" give False.
    ''' </summary>
    Private Shared Function IsYes(ByVal flag As String) As Boolean
        Return flag IsNot Nothing AndAlso {"Y", "YES", "T", "TRUE", "1", "-1"}.Contains(flag.Trim().ToUpper())
    End Function
End Class
