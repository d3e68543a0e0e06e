Imports ConversionStorage.Domain

''' <summary>
''' Builds and stores ConversionLog entries. Its members are Shared; an instance only remembers
''' the section it was created for.
''' </summary>
Public Class ConversionLogWriter
    Private mSection As ConversionSections

    Public Sub New(ByVal section As ConversionSections)
        mSection = section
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
        Dim log As New ConversionLog With {.DocID = docID,
                                           .DocNumber = docNumber,
                                           .ConversionSection = section.ToString(),
                                           .Type = type.ToString(),
                                           .Comment = comment,
                                           .Exception = If(ex IsNot Nothing, ex.Message, String.Empty),
                                           .InnerException = If(ex IsNot Nothing AndAlso ex.InnerException IsNot Nothing, ex.InnerException.ToString(), String.Empty),
                                           .OriginalValue = String.Empty,
                                           .NewValue = String.Empty}
        ConversionStorage.DataController.ConversionLogProvider.StoreConversionLogs(New List(Of ConversionLog) From {log})
    End Sub
End Class

''' <summary>Log types outside EventType.</summary>
Public Class GlobalEnums
    Public Enum LogType
        Comment
    End Enum
End Class
