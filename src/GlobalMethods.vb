Imports System.Data.SqlClient
Imports System.Globalization
Imports ConversionStorage.Domain

''' <summary>
''' Enums, shared fields and the helpers every conversion section uses: reading source fields,
''' parsing dates, writing the ConversionLog table and looking values up in the destination.
''' Destination look-ups go through the SqlConnection the caller passes in.
''' </summary>
Public Module GlobalMethods

    ''' <summary>Names stored in ConversionLog.ConversionSection.</summary>
    Public Enum ConversionSections
        Conversion
        Instruments
        Lookups
        Subdivisions
        Cities
        Customers
        Documents
        Parties
        Legals
        Related
        Notes
        SplitImages
        Images
    End Enum

    ''' <summary>
    ''' Names stored in ConversionLog.Type (underscores become spaces for Start_/End_). The value is
    ''' also the EventLogs event type: Migrated (1) marks a migrated document.
    ''' </summary>
    Public Enum EventType
        Exception = 0
        Migrated = 1
        Start_Conversion
        End_Conversion
        Start_Section
        End_Section
        Invalid_Date
    End Enum

    ''' <summary>Chosen from radMove / radCopySkip, otherwise CopyOverwrite.</summary>
    Public Enum CopyOrMoveImage
        Move
        CopySkip
        CopyOverwrite
    End Enum

    ''' <summary>Thrown when a cleaned source value cannot be stored as it is.</summary>
    Public Class DataFormatException
        Inherits Exception

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public mWarning As Boolean = False
    Public mLogFileStreamWriter As System.IO.StreamWriter
    Public mLogFileFileStream As System.IO.FileStream

    ''' <summary>
    ''' Connection to the shared server. Nothing here opens it; frmLog uses its own server and
    ''' database when it is Nothing.
    ''' </summary>
    Public SharedConnection As SqlConnection

#Region "Source fields"
    ' Value of a column of the current row, or Nothing for an empty field name, a column the
    ' reader lacks or DBNull. Names are matched ignoring case.
    Private Function GetFieldValue(ByVal reader As Object, ByVal fieldName As String) As Object
        Dim record As IDataRecord = TryCast(reader, IDataRecord)
        If record Is Nothing OrElse String.IsNullOrEmpty(fieldName) Then Return Nothing
        For i As Integer = 0 To record.FieldCount - 1
            If String.Equals(record.GetName(i), fieldName, StringComparison.OrdinalIgnoreCase) Then
                If record.IsDBNull(i) Then Return Nothing
                Return record.GetValue(i)
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The field as trimmed text; "" (never Nothing) for an empty field name, a missing column
    ''' or DBNull.
    ''' </summary>
    Public Function GetDataField(ByVal reader As Object, ByVal fieldName As String) As String
        Dim value As Object = GetFieldValue(reader, fieldName)
        If value Is Nothing Then Return String.Empty
        Return Convert.ToString(value).Trim()
    End Function

    ''' <summary>
    ''' The field as a date without time; Nothing when empty. An invalid date is logged as
    ''' Invalid_Date into logs and gives Nothing.
    ''' </summary>
    Public Function GetDataFieldAsDate(ByVal reader As Object, ByVal fieldName As String, ByVal logs As List(Of ConversionLog), ByVal log As ConversionLog, Optional ByVal format As String = "") As Date?
        Dim value As Date? = GetDataFieldAsDateTime(reader, fieldName, logs, log, format)
        If value.HasValue Then Return value.Value.Date
        Return Nothing
    End Function

    ''' <summary>
    ''' The field as a date and time; Nothing when empty. An invalid date is logged as
    ''' Invalid_Date into logs and gives Nothing.
    ''' </summary>
    Public Function GetDataFieldAsDateTime(ByVal reader As Object, ByVal fieldName As String, ByVal logs As List(Of ConversionLog), ByVal log As ConversionLog, Optional ByVal format As String = "") As Date?
        Dim value As Object = GetFieldValue(reader, fieldName)
        If TypeOf value Is Date Then Return CDate(value)
        Dim text As String = GetDataField(reader, fieldName)
        If String.IsNullOrEmpty(text) Then Return Nothing
        Try
            Return ParseDateTime(text, fieldName, logs, log, format)
        Catch ex As Exception
            AddLog(logs, log, "Invalid date in " & fieldName, String.Empty, text, EventType.Invalid_Date)
            Return Nothing
        End Try
    End Function

    ''' <summary>The field as a number (US amounts such as "$1,234.50" allowed); Nothing when empty or invalid (logged).</summary>
    Public Function GetDataFieldAsDecimal(ByVal reader As Object, ByVal fieldName As String, ByVal logs As List(Of ConversionLog), ByVal log As ConversionLog) As Decimal?
        Dim text As String = GetDataField(reader, fieldName)
        Dim value As Decimal
        If String.IsNullOrEmpty(text) Then Return Nothing
        If Decimal.TryParse(text, NumberStyles.Currency, CultureInfo.GetCultureInfo("en-US"), value) Then Return value
        AddLog(logs, log, "Invalid number in " & fieldName, String.Empty, text, EventType.Exception)
        Return Nothing
    End Function

    ''' <summary>The field as a whole number; 0 when empty or invalid (logged).</summary>
    Public Function GetDataFieldAsInteger(ByVal reader As Object, ByVal fieldName As String, ByVal logs As List(Of ConversionLog), ByVal log As ConversionLog) As Integer
        Dim text As String = GetDataField(reader, fieldName)
        Dim value As Integer
        If String.IsNullOrEmpty(text) Then Return 0
        If Integer.TryParse(text, NumberStyles.Integer Or NumberStyles.AllowThousands, CultureInfo.InvariantCulture, value) Then Return value
        AddLog(logs, log, "Invalid number in " & fieldName, "0", text, EventType.Exception)
        Return 0
    End Function

    Private Sub AddLog(ByVal logs As List(Of ConversionLog), ByVal log As ConversionLog, ByVal comment As String, ByVal newValue As String, ByVal originalValue As String, ByVal type As EventType)
        If logs IsNot Nothing And log IsNot Nothing Then
            logs.Add(ConversionLogWriter.CreateLogEntry(log, comment, Nothing, newValue, originalValue, type))
        End If
    End Sub

    ''' <summary>
    ''' Parses a source date (US month/day order). With a format, the text must match it exactly,
    ''' e.g. DATE_FORMAT_TIME1 reads "03/15/1998 02:30:45P". Throws when the text is not a date;
    ''' callers catch that and log an Invalid_Date entry themselves, so nothing is logged here.
    ''' </summary>
    Public Function ParseDateTime(ByVal value As String, ByVal fieldName As String, ByVal logs As List(Of ConversionLog), ByVal log As ConversionLog, Optional ByVal format As String = "") As Date?
        Dim result As Date
        Dim parsed As Boolean
        If String.IsNullOrEmpty(format) Then
            parsed = Date.TryParse(value, CultureInfo.InvariantCulture, DateTimeStyles.AllowWhiteSpaces, result)
        Else
            parsed = Date.TryParseExact(value, format, CultureInfo.InvariantCulture, DateTimeStyles.AllowWhiteSpaces, result)
        End If
        If Not parsed Then
            Throw New FormatException("Invalid date in " & fieldName & ": '" & value & "'")
        End If
        Return result
    End Function

    ''' <summary>
    ''' Joins a filed date and a record time as "date time" (the time part only when there is
    ''' one); "" when there is no date.
    ''' </summary>
    Public Function getFileDateTime(ByVal fileDate As String, ByVal fileTime As String, ByVal docNumber As String) As String
        If String.IsNullOrWhiteSpace(fileDate) Then Return String.Empty
        If String.IsNullOrWhiteSpace(fileTime) Then Return fileDate.Trim()
        Return fileDate.Trim() & " " & fileTime.Trim()
    End Function

    ''' <summary>
    ''' Normalises a typed date to MM/dd/yyyy: "01022020", "010220", "1/2/20" and "1-2-2020" all
    ''' give "01/02/2020". Text that is not a date comes back unchanged.
    ''' </summary>
    Public Function AutoFormatDate(ByVal text As String) As String
        Dim formats() As String = {"MMddyyyy", "MMddyy", "M/d/yyyy", "M/d/yy", "M-d-yyyy", "M-d-yy", "M.d.yyyy", "M.d.yy"}
        Dim result As Date
        If text Is Nothing Then Return text
        If Date.TryParseExact(text.Trim(), formats, CultureInfo.InvariantCulture, DateTimeStyles.None, result) Then
            Return result.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture)
        End If
        Return text
    End Function
#End Region

#Region "Conversion log"
    ''' <summary>Stores one ConversionLog row at once (the table only, not the text log).</summary>
    Public Sub WriteConversionLog(ByVal docID As Integer, ByVal docNumber As String, ByVal originalValue As String, ByVal newValue As String, ByVal exception As String, ByVal innerException As String, ByVal comment As String, ByVal section As String, ByVal type As String)
        Dim log As New ConversionLog With {.DocID = docID,
                                           .DocNumber = docNumber,
                                           .OriginalValue = originalValue,
                                           .NewValue = newValue,
                                           .Exception = exception,
                                           .InnerException = innerException,
                                           .Comment = comment,
                                           .ConversionSection = section,
                                           .Type = type}
        ConversionStorage.DataController.ConversionLogProvider.StoreConversionLogs(New List(Of ConversionLog) From {log})
    End Sub
#End Region

#Region "Destination look-ups"
    Private Function ExecuteScalar(ByVal con As SqlConnection, ByVal sql As String, ByVal ParamArray parameters() As SqlParameter) As Object
        Using cmd As New SqlCommand(sql, con)
            For Each p As SqlParameter In parameters
                If p.Value Is Nothing Then p.Value = DBNull.Value
                cmd.Parameters.Add(p)
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Private Sub ExecuteNonQuery(ByVal con As SqlConnection, ByVal tx As SqlTransaction, ByVal sql As String, ByVal ParamArray parameters() As SqlParameter)
        Using cmd As New SqlCommand(sql, con, tx)
            For Each p As SqlParameter In parameters
                If p.Value Is Nothing Then p.Value = DBNull.Value
                cmd.Parameters.Add(p)
            Next
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ' A scalar as Integer; 0 for no row or NULL (the server may answer Int64 or Decimal).
    Private Function ToInteger(ByVal value As Object) As Integer
        If value Is Nothing OrElse IsDBNull(value) Then Return 0
        Return CInt(value)
    End Function

    ''' <summary>ConversionKey.DocID for a source number and attachment; 0 = not found.</summary>
    Public Function GetKeyIdWithAttachment(ByVal con As SqlConnection, ByVal documentID As String, ByVal attachmentID As String) As Integer
        Return ToInteger(ExecuteScalar(con, "SELECT MAX(DocID) FROM ConversionKey WHERE DocumentID = @documentID AND AttachmentID = @attachmentID",
                                       New SqlParameter("@documentID", documentID), New SqlParameter("@attachmentID", attachmentID)))
    End Function

    ''' <summary>ConversionKey.DocID for a source number under any attachment; 0 = not found.</summary>
    Public Function GetKeyId(ByVal con As SqlConnection, ByVal documentID As String) As Integer
        Return ToInteger(ExecuteScalar(con, "SELECT MAX(DocID) FROM ConversionKey WHERE DocumentID = @documentID",
                                       New SqlParameter("@documentID", documentID)))
    End Function

    ''' <summary>
    ''' ID of the row last stored in tableName. The DataController stores through its own
    ''' connection, so this reads the highest ID of the table.
    ''' </summary>
    Public Function GetNewRecordID(ByVal con As SqlConnection, ByVal tableName As String) As Integer
        Dim sql As String
        Select Case tableName
            Case "Documents"
                sql = "SELECT MAX(DocID) FROM Documents"
            Case "Instruments"
                sql = "SELECT MAX(InstrumentID) FROM Instruments"
            Case "Customers"
                sql = "SELECT MAX(CustomerID) FROM Customers"
            Case "Parties"
                sql = "SELECT MAX(PartyID) FROM Parties"
            Case Else
                Throw New ArgumentException("No record ID for table " & tableName, "tableName")
        End Select
        Return ToInteger(ExecuteScalar(con, sql))
    End Function

    ''' <summary>Highest SortOrder of the document's parties of this type; 0 if none.</summary>
    Public Function GetPartySort(ByVal con As SqlConnection, ByVal docID As Integer, ByVal partyType As PartiesValidator.PartyType) As Integer
        Return ToInteger(ExecuteScalar(con, "SELECT MAX(SortOrder) FROM Parties WHERE DocID = @docID AND PartyType = @partyType",
                                       New SqlParameter("@docID", docID), New SqlParameter("@partyType", CInt(partyType))))
    End Function

    ''' <summary>Highest LegalSort of the document's legals; 0 if none.</summary>
    Public Function getLegalSort(ByVal con As SqlConnection, ByVal docID As Integer) As Integer
        Return ToInteger(ExecuteScalar(con, "SELECT MAX(LegalSort) FROM Legals WHERE DocID = @docID",
                                       New SqlParameter("@docID", docID)))
    End Function

    ''' <summary>Instruments ID for a code; 0 = unknown.</summary>
    Public Function GetInstIDByCode(ByVal con As SqlConnection, ByVal code As String) As Integer
        Return ToInteger(ExecuteScalar(con, "SELECT MIN(InstrumentID) FROM Instruments WHERE Code = @code",
                                       New SqlParameter("@code", code)))
    End Function

    ''' <summary>Department linked to an instrument in DeptInstruments; 0 if none.</summary>
    Public Function GetDepartmentIDFromInstrument(ByVal con As SqlConnection, ByVal instrumentID As Integer) As Integer
        Return ToInteger(ExecuteScalar(con, "SELECT MIN(DeptID) FROM DeptInstruments WHERE InstrumentId = @instrumentID",
                                       New SqlParameter("@instrumentID", instrumentID)))
    End Function

    ''' <summary>Adds an EventLogs row for the document (eventType 1 = new/migrated record).</summary>
    Public Sub InsertEventLogs(ByVal con As SqlConnection, ByVal docID As Integer, ByVal docNumber As String, Optional ByVal eventType As Integer = GlobalMethods.EventType.Migrated, Optional ByVal userID As Integer = 0)
        ExecuteNonQuery(con, Nothing, "INSERT INTO EventLogs (DocID, DocNumber, EventType, UserID, EventTime) VALUES (@docID, @docNumber, @eventType, @userID, @eventTime)",
                        New SqlParameter("@docID", docID), New SqlParameter("@docNumber", docNumber), New SqlParameter("@eventType", eventType),
                        New SqlParameter("@userID", userID), New SqlParameter("@eventTime", Now))
    End Sub

    ''' <summary>Highest page number stored in Images for the document; 0 if none.</summary>
    Public Function GetDocPages(ByVal con As SqlConnection, ByVal docID As Integer) As Integer
        Return ToInteger(ExecuteScalar(con, "SELECT MAX(PageNumber) FROM Images WHERE DocID = @docID",
                                       New SqlParameter("@docID", docID)))
    End Function

    Public Sub UpdateDocPages(ByVal con As SqlConnection, ByVal docID As Integer, ByVal pages As Integer)
        ExecuteNonQuery(con, Nothing, "UPDATE Documents SET Pages = @pages WHERE DocID = @docID",
                        New SqlParameter("@pages", pages), New SqlParameter("@docID", docID))
    End Sub

    Public Function ImageExists(ByVal con As SqlConnection, ByVal docID As Integer, ByVal pageNumber As Integer) As Boolean
        Return ToInteger(ExecuteScalar(con, "SELECT COUNT(*) FROM Images WHERE DocID = @docID AND PageNumber = @pageNumber",
                                       New SqlParameter("@docID", docID), New SqlParameter("@pageNumber", pageNumber))) > 0
    End Function

    ''' <summary>Cities ID by name; 0 = missing.</summary>
    Public Function GetCityIDByName(ByVal con As SqlConnection, ByVal cityName As String) As Integer
        Return ToInteger(ExecuteScalar(con, "SELECT MIN(CityID) FROM Cities WHERE CityName = @cityName",
                                       New SqlParameter("@cityName", cityName)))
    End Function

    ''' <summary>Cities ID by code; 0 = missing.</summary>
    Public Function GetCityIDByCode(ByVal con As SqlConnection, ByVal cityCode As String) As Integer
        Return ToInteger(ExecuteScalar(con, "SELECT MIN(CityID) FROM Cities WHERE CityCode = @cityCode",
                                       New SqlParameter("@cityCode", cityCode)))
    End Function

    ''' <summary>City of a subdivision; 0 if it has none.</summary>
    Public Function GetCityIDBySubdivId(ByVal con As SqlConnection, ByVal subdivID As Integer) As Integer
        Return ToInteger(ExecuteScalar(con, "SELECT MIN(CityID) FROM Subdivisions WHERE SubdivisionID = @subdivID",
                                       New SqlParameter("@subdivID", subdivID)))
    End Function

    ''' <summary>Subdivisions ID by name; 0 = missing.</summary>
    Public Function GetSubIDByName(ByVal con As SqlConnection, ByVal subdivName As String) As Integer
        Return ToInteger(ExecuteScalar(con, "SELECT MIN(SubdivisionID) FROM Subdivisions WHERE SubdivisionName = @subdivName",
                                       New SqlParameter("@subdivName", subdivName)))
    End Function

    ''' <summary>Subdivisions ID by code; 0 = missing.</summary>
    Public Function GetSubIDByCode(ByVal con As SqlConnection, ByVal subdivCode As String) As Integer
        Return ToInteger(ExecuteScalar(con, "SELECT MIN(SubdivisionID) FROM Subdivisions WHERE SubdivisionCode = @subdivCode",
                                       New SqlParameter("@subdivCode", subdivCode)))
    End Function

    ''' <summary>Departments name; "" if unknown.</summary>
    Public Function GetDeptName(ByVal con As SqlConnection, ByVal deptID As Integer) As String
        Dim value As Object = ExecuteScalar(con, "SELECT DeptName FROM Departments WHERE DeptID = @deptID",
                                            New SqlParameter("@deptID", deptID))
        If value Is Nothing OrElse IsDBNull(value) Then Return String.Empty
        Return CStr(value)
    End Function

    ''' <summary>Recording date of the document; Nothing if it has none.</summary>
    Public Function GetRecordDate(ByVal con As SqlConnection, ByVal docID As Integer) As Date?
        Dim value As Object = ExecuteScalar(con, "SELECT RecordingDate FROM Documents WHERE DocID = @docID",
                                            New SqlParameter("@docID", docID))
        If value Is Nothing OrElse IsDBNull(value) Then Return Nothing
        Return CDate(value)
    End Function

    ''' <summary>Documents ID for a number in a department; 0 = not found.</summary>
    Public Function GetDocID(ByVal con As SqlConnection, ByVal docNumber As String, ByVal deptID As Integer) As Integer
        Return ToInteger(ExecuteScalar(con, "SELECT MAX(DocID) FROM Documents WHERE DocNumber = @docNumber AND DepartmentID = @deptID",
                                       New SqlParameter("@docNumber", docNumber), New SqlParameter("@deptID", deptID)))
    End Function

    ''' <summary>True if the destination database has the table.</summary>
    Public Function HasConversionTable(ByVal con As SqlConnection, ByVal tableName As String) As Boolean
        Return ToInteger(ExecuteScalar(con, "SELECT COUNT(*) FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = @name",
                                       New SqlParameter("@name", tableName))) > 0
    End Function

    ''' <summary>Sets an Options value, adding the key when it is not there yet.</summary>
    Public Sub SetOption(ByVal key As String, ByVal value As String, ByVal con As SqlConnection, ByVal tx As SqlTransaction)
        Dim count As Integer
        Using cmd As New SqlCommand("SELECT COUNT(*) FROM Options WHERE OptionKey = @key", con, tx)
            cmd.Parameters.AddWithValue("@key", key)
            count = ToInteger(cmd.ExecuteScalar())
        End Using
        If count > 0 Then
            ExecuteNonQuery(con, tx, "UPDATE Options SET OptionValue = @value WHERE OptionKey = @key",
                            New SqlParameter("@value", value), New SqlParameter("@key", key))
        Else
            ExecuteNonQuery(con, tx, "INSERT INTO Options (OptionKey, OptionValue) VALUES (@key, @value)",
                            New SqlParameter("@key", key), New SqlParameter("@value", value))
        End If
    End Sub
#End Region

End Module
