Imports System.Text.RegularExpressions
Imports ConversionStorage.Domain

''' <summary>
''' Tidies text read from the source files before it is stored: doc numbers, codes, customer
''' fields, image folders and memo text.
''' </summary>
Public Module Cleaner

    ''' <summary>
    ''' Removes control characters (line breaks are kept, since memo text holds them; a tab becomes
    ''' a space), folds runs of spaces into one and trims the ends. Inner single spaces stay, so
    ''' callers can still reject a doc number that has one. Nothing gives "". When the text changes,
    ''' an entry with the old and new value is added to logs, under log's doc number and section.
    ''' </summary>
    Public Function cleanText(ByVal text As String, ByVal logs As List(Of ConversionLog), ByVal log As ConversionLog) As String
        If text Is Nothing Then Return String.Empty

        Dim cleaned As String = text.Replace(vbTab, " ")
        cleaned = Regex.Replace(cleaned, "[\x00-\x08\x0B\x0C\x0E-\x1F\x7F]", String.Empty)
        cleaned = Regex.Replace(cleaned, " {2,}", " ")
        cleaned = cleaned.Trim()

        If cleaned <> text And logs IsNot Nothing And log IsNot Nothing Then
            logs.Add(New ConversionLog With {.DocNumber = log.DocNumber,
                                             .ConversionSection = log.ConversionSection,
                                             .Type = GlobalEnums.LogType.Comment.ToString(),
                                             .Comment = "Cleaned text",
                                             .Exception = String.Empty,
                                             .InnerException = String.Empty,
                                             .OriginalValue = text,
                                             .NewValue = cleaned})
        End If
        Return cleaned
    End Function

End Module
