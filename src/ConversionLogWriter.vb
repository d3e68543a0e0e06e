Imports ConversionStorage.Domain

''' <summary>
''' Builds and stores ConversionLog entries. Its members are Shared; callers that create an
''' instance for a section still pass the section to each call.
''' </summary>
Public Class ConversionLogWriter
    Public Sub New(ByVal section As ConversionSections)
    End Sub

    ''' <summary>
    ''' A new entry with the doc number, doc ID and section of template, for the caller to add to
    ''' its list.
    ''' </summary>
    Public Shared Function CreateLogEntry(ByVal template As ConversionLog, ByVal comment As String, ByVal ex As Exception, ByVal newValue As String, ByVal originalValue As String, ByVal type As EventType) As ConversionLog
        Return New ConversionLog With {.DocID = template.DocID,
                                       .DocNumber = template.DocNumber,
                                       .ConversionSection = template.ConversionSection,
                                       .Type = type.ToString(),
                                       .Comment = comment,
                                       .Exception = If(ex IsNot Nothing, ex.Message, String.Empty),
                                       .InnerException = If(ex IsNot Nothing AndAlso ex.InnerException IsNot Nothing, ex.InnerException.ToString(), String.Empty),
                                       .NewValue = newValue,
                                       .OriginalValue = originalValue}
    End Function

    ''' <summary>Stores one exception entry at once (no list is passed).</summary>
    Public Shared Sub LogException(ByVal docID As Integer, ByVal docNumber As String, ByVal section As ConversionSections, ByVal comment As String, ByVal ex As Exception, ByVal type As EventType)
        WriteConversionLog(docID, docNumber, String.Empty, String.Empty,
                           If(ex IsNot Nothing, ex.Message, String.Empty),
                           If(ex IsNot Nothing AndAlso ex.InnerException IsNot Nothing, ex.InnerException.ToString(), String.Empty),
                           comment, section.ToString(), type.ToString())
    End Sub
End Class

''' <summary>Log types outside EventType.</summary>
Public Class GlobalEnums
    Public Enum LogType
        Comment
    End Enum
End Class
