' Plain property classes, each holding one row of a destination table; they carry no logic of
' their own. ConversionLog is the one the shown helpers fill in (Cleaner.cleanText,
' ConversionLogWriter.CreateLogEntry, WriteConversionLog and FindDocumentsWithoutImages) and pass
' in lists to DataController.ConversionLogProvider.StoreConversionLogs. Several property names
' match the columns the look-ups and reports query, such as Documents.DocNumber and
' Images.PageNumber, so renaming one means checking that SQL as well.
Namespace Global.ConversionStorage.Domain

    ''' <summary>
    ''' One row of the ConversionLog table (created by Convert). EventTime is set when the row is
    ''' stored; ActionTaken, Corrected and LogId are left to the database.
    ''' </summary>
    Public Class ConversionLog
        ''' <summary>
        ''' Left at 0 by Cleaner.cleanText, which copies only the doc number and section from its
        ''' template; CreateLogEntry, WriteConversionLog and FindDocumentsWithoutImages set it.
        ''' </summary>
        Public Property DocID As Integer
        Public Property DocNumber As String
        Public Property ConversionSection As String
        ''' <summary>
        ''' Holds an enum name as text: an EventType name such as Invalid_Date, or
        ''' GlobalEnums.LogType.Comment.
        ''' </summary>
        Public Property Type As String
        Public Property Comment As String
        ''' <summary>
        ''' The value before cleaning or parsing, such as the raw text of an invalid date. NewValue
        ''' is what was kept: "0" for an invalid integer, and "" for an invalid date or number.
        ''' </summary>
        Public Property OriginalValue As String
        Public Property NewValue As String
        ''' <summary>
        ''' Holds only the exception message; InnerException holds the inner exception's full
        ''' ToString text. Both are "" rather than Nothing when there is no exception.
        ''' </summary>
        Public Property Exception As String
        Public Property InnerException As String
    End Class

    ''' <summary>
    ''' One row of the ConversionKey table: the new DocID for a source document number, tagged by
    ''' section (AttachmentID).
    ''' </summary>
    Public Class ConversionKey
        ''' <summary>
        ''' GetKeyId and GetKeyIdWithAttachment read this back, taking the highest DocID for a
        ''' DocumentID and returning 0 when there is none.
        ''' </summary>
        Public Property DocID As Integer
        Public Property DocumentID As String
        Public Property Department As String
        Public Property AttachmentID As String
    End Class

    Public Class Document
        Public Property DocID As Integer
        Public Property DocNumber As String
        Public Property DepartmentID As Integer
        ''' <summary>
        ''' Nothing when GetDataFieldAsDate finds the source date empty or invalid.
        ''' DoConversionReport copies this column into each gap row it stores.
        ''' </summary>
        Public Property RecordingDate As Date?
        Public Property DocumentDate As Date?
        Public Property CreateDateTime As Date?
        Public Property LastModDateTime As Date?
        Public Property ExpirationDate As Date?
        Public Property Consideration As Decimal?
        Public Property ReturnTo As String
        Public Property ReturnAdd1 As String
        Public Property ReturnAdd2 As String
        Public Property Notes As String
    End Class

    Public Class DocumentInstrument
        Public Property DocID As Integer
        Public Property InstrumentID As Integer
    End Class

    Public Class Customer
        Public Property CustName As String
        Public Property CustAddress1 As String
        Public Property CustAddress2 As String
        Public Property CustCity As String
        Public Property CustState As String
        Public Property CustZip As String
        Public Property CustPhone As String
        Public Property CustFax As String
        Public Property CustEmail As String
        Public Property CustCredit As Boolean
        Public Property CustDebit As Boolean
        Public Property CustPrintReturnLabels As Boolean
        Public Property ExternalID As String
        Public Property Contact As String
        Public Property Notes As String
    End Class

    Public Class City
        Public Property CityName As String
    End Class

    Public Class AssessorNumber
        Public Property DocID As Integer
        Public Property AssessorNumber As String
    End Class

    Public Class Image
        Public Property DocID As Integer
        ''' <summary>
        ''' GetDocPages takes the highest PageNumber of a document as its page count, and
        ''' ImageExists checks for a DocID and PageNumber pair.
        ''' </summary>
        Public Property PageNumber As Integer
        Public Property FileName As String
        Public Property RelativePath As String
    End Class

    Public Class RelatedDocument
        Public Property DocID As Integer
        Public Property RelatedDocID As Integer
        Public Property RelatedDocNumber As String
    End Class

    Public Class Party
        Public Property DocID As Integer
        ' PartiesValidator.PartyType as its number.
        Public Property PartyType As Integer
        Public Property PartyName As String
        ''' <summary>
        ''' GetPartySort returns the highest SortOrder among a document's parties of one type, or 0
        ''' when there are none.
        ''' </summary>
        Public Property SortOrder As Integer
    End Class

    Public Class PartyAddress
        Public Property PartyID As Integer
        Public Property DocID As Integer
        Public Property DocNumber As String
        Public Property Address1 As String
        Public Property Address2 As String
    End Class

    Public Class Legal
        Public Property DocID As Integer
        ''' <summary>
        ''' getLegalSort returns the highest LegalSort of a document, or 0 when it has no legals.
        ''' </summary>
        Public Property LegalSort As Integer
        Public Property CityID As Integer
        Public Property SubdivisionID As Integer
        Public Property Section As String
        Public Property Twp As String
        Public Property Rng As String
        Public Property Block As String
        Public Property Lot As String
        Public Property SurveyName As String
        Public Property AbstractNumber As Integer
        Public Property Page As Integer
        Public Property Custom1 As String
        Public Property Custom2 As String
        Public Property Custom3 As String
        Public Property Notes As String
    End Class

    Public Class Instrument
        Public Property Name As String
        ''' <summary>
        ''' GetInstIDByCode looks an instrument up by this code and returns the lowest ID when
        ''' several share it.
        ''' </summary>
        Public Property Code As String
    End Class

    Public Class Subdivision
        Public Property SubdivisionName As String
        ''' <summary>
        ''' GetCityIDBySubdivId reads this column and returns 0 when it is NULL or the subdivision
        ''' is missing.
        ''' </summary>
        Public Property CityID As Integer
    End Class

End Namespace
