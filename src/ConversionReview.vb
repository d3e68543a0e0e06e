Imports System.Data.SqlClient
Imports System.IO
Imports ConversionStorage

''' <summary>
''' Review and balancing reports over the converted destination database, run from the form's
''' report menus. Each report is a plain text file written into the report folder (the form's log
''' folder): ConversionReport.txt, DocCountReport.txt, MarriageLicenseReport.txt and
''' TitlesReport.txt. Lines are tab separated so they can be read back or opened as a sheet.
''' </summary>
Module ConversionReview

    ''' <summary>
    ''' Reviews the converted documents of every department in document-number order. Each gap in
    ''' the numbering is stored in ConvReviewMissingDocsDB (the table Convert creates): DocNumber is
    ''' the number before the gap, ExpectedNextDocNumber the number that should follow it and
    ''' NextDocNumber the number found next; DocID, DepartmentID and RecordingDate are those of the
    ''' document before the gap. Book, Page and VolCert stay empty (Documents does not hold them).
    ''' The table is emptied first, so a rerun replaces the previous review rather than adding to
    ''' it. Then ConversionReport.txt lists the document count per department and the gaps.
    ''' </summary>
    Public Sub DoConversionReport(ByVal con As SqlConnection, ByVal reportFolder As String, ByVal status As Status)
        Dim cmd As New SqlCommand
        cmd.Connection = con

        status.UpdateMessage("Conversion report: clearing the previous review", True)
        cmd.CommandText = "DELETE FROM ConvReviewMissingDocsDB"
        cmd.ExecuteNonQuery()

        Dim departments As List(Of KeyValuePair(Of Integer, String)) = GetDepartments(con)
        Dim docCounts As New List(Of String)
        Dim gapLines As New List(Of String)
        Dim totalDocs As Integer = 0

        For Each dept As KeyValuePair(Of Integer, String) In departments
            ' The documents of the department, read whole before the gap rows are inserted (the
            ' connection holds one open reader at a time).
            Dim docNumbers As New List(Of String)
            Dim docIDs As New Dictionary(Of String, Integer)
            Dim recordingDates As New Dictionary(Of String, Object)

            cmd.Parameters.Clear()
            cmd.CommandText = "SELECT DocID, DocNumber, RecordingDate FROM Documents WHERE DepartmentID = @deptID ORDER BY DocNumber"
            cmd.Parameters.Add("@deptID", SqlDbType.Int).Value = dept.Key
            Using reader As SqlDataReader = cmd.ExecuteReader()
                While reader.Read()
                    Dim docNumber As String = If(IsDBNull(reader("DocNumber")), String.Empty, CStr(reader("DocNumber")))
                    docNumbers.Add(docNumber)
                    ' A number held twice keeps its first document.
                    If Not docIDs.ContainsKey(docNumber) Then
                        docIDs.Add(docNumber, CInt(reader("DocID")))
                        recordingDates.Add(docNumber, reader("RecordingDate"))
                    End If
                    status.incrementCount()
                    status.UpdateStatus("Conversion report: reviewing " & dept.Value)
                End While
            End Using

            docCounts.Add(dept.Value & vbTab & docNumbers.Count.ToString)
            totalDocs += docNumbers.Count

            For Each gap As String() In FindDocNumberGaps(docNumbers)
                cmd.Parameters.Clear()
                cmd.CommandText = "INSERT INTO ConvReviewMissingDocsDB (DocNumber, ExpectedNextDocNumber, NextDocNumber, DocID, DepartmentID, RecordingDate) VALUES (@docNumber, @expectedNextDocNumber, @nextDocNumber, @docID, @departmentID, @recordingDate)"
                cmd.Parameters.Add("@docNumber", SqlDbType.VarChar, 20).Value = gap(0)
                cmd.Parameters.Add("@expectedNextDocNumber", SqlDbType.VarChar, 20).Value = gap(1)
                cmd.Parameters.Add("@nextDocNumber", SqlDbType.VarChar, 20).Value = gap(2)
                cmd.Parameters.Add("@docID", SqlDbType.Int).Value = docIDs(gap(0))
                cmd.Parameters.Add("@departmentID", SqlDbType.Int).Value = dept.Key
                cmd.Parameters.Add("@recordingDate", SqlDbType.DateTime).Value = recordingDates(gap(0))
                cmd.ExecuteNonQuery()

                gapLines.Add(dept.Value & vbTab & gap(0) & vbTab & gap(1) & vbTab & gap(2))
            Next
        Next
        cmd.Dispose()

        Dim lines As New List(Of String) From {"Documents per department", "Department" & vbTab & "Documents"}
        lines.AddRange(docCounts)
        lines.AddRange({"Total" & vbTab & totalDocs.ToString, "", "Missing document numbers", "Department" & vbTab & "DocNumber" & vbTab & "ExpectedNextDocNumber" & vbTab & "NextDocNumber"})
        lines.AddRange(gapLines)
        lines.Add("Total gaps" & vbTab & gapLines.Count.ToString)
        Dim reportFile As String = WriteReport(reportFolder, "ConversionReport.txt", "Conversion Report", con, lines)

        status.UpdateMessage("Conversion report: " & totalDocs.ToString & " documents, " & gapLines.Count.ToString & " gaps, written to " & reportFile, True)
    End Sub

    ''' <summary>
    ''' Converted documents counted per department and instrument, written to DocCountReport.txt.
    ''' A document with several instruments is counted under each of them; documents without a
    ''' department or instrument are counted under "(none)". The total is the number of documents.
    ''' </summary>
    Public Sub DoDocCountsReport(ByVal con As SqlConnection, ByVal reportFolder As String)
        Dim lines As New List(Of String) From {"Department" & vbTab & "Instrument" & vbTab & "Documents"}
        Dim cmd As New SqlCommand
        cmd.Connection = con
        cmd.CommandText = "SELECT dp.DeptName, ins.Name, COUNT(*) AS DocCount FROM Documents doc LEFT JOIN Departments dp ON dp.DeptID = doc.DepartmentID LEFT JOIN DocumentInstruments di ON di.DocID = doc.DocID LEFT JOIN Instruments ins ON ins.InstrumentID = di.InstrumentID GROUP BY dp.DeptName, ins.Name ORDER BY dp.DeptName, ins.Name"
        Using reader As SqlDataReader = cmd.ExecuteReader()
            While reader.Read()
                lines.Add(GetNameOrNone(reader(0)) & vbTab & GetNameOrNone(reader(1)) & vbTab & CInt(reader(2)).ToString)
            End While
        End Using

        cmd.CommandText = "SELECT COUNT(*) FROM Documents"
        lines.Add("Total documents" & vbTab & CInt(cmd.ExecuteScalar()).ToString)
        cmd.Dispose()
        WriteReport(reportFolder, "DocCountReport.txt", "Document Count Report", con, lines)
    End Sub

    ''' <summary>
    ''' Document counts of the two marriage departments (MARRIAGE_DEPT_NAME and
    ''' MARRIAGE_APP_DEPT_NAME), written to MarriageLicenseReport.txt.
    ''' </summary>
    Public Sub DoMarriageLicenseBalanceReport(ByVal con As SqlConnection, ByVal reportFolder As String)
        Dim lines As New List(Of String) From {"Department" & vbTab & "Documents"}
        Dim total As Integer = 0
        Dim cmd As New SqlCommand
        cmd.Connection = con
        cmd.CommandText = "SELECT COUNT(*) FROM Documents doc INNER JOIN Departments dp ON dp.DeptID = doc.DepartmentID WHERE dp.DeptName = @deptName"
        cmd.Parameters.Add("@deptName", SqlDbType.VarChar, 50)
        For Each deptName As String In New String() {MARRIAGE_DEPT_NAME, MARRIAGE_APP_DEPT_NAME}
            cmd.Parameters("@deptName").Value = deptName
            Dim count As Integer = CInt(cmd.ExecuteScalar())
            lines.Add(deptName & vbTab & count.ToString)
            total += count
        Next
        cmd.Dispose()
        lines.Add("Total" & vbTab & total.ToString)
        WriteReport(reportFolder, "MarriageLicenseReport.txt", "Marriage License Balance Report", con, lines)
    End Sub

    ''' <summary>
    ''' Counts of the documents that carry a title number (Documents.TitleNumber not empty), per
    ''' department, written to TitlesReport.txt.
    ''' </summary>
    Public Sub DoTitlesBalancingReport(ByVal con As SqlConnection, ByVal reportFolder As String)
        Dim lines As New List(Of String) From {"Department" & vbTab & "Documents with a title number"}
        Dim total As Integer = 0
        Dim cmd As New SqlCommand
        cmd.Connection = con
        cmd.CommandText = "SELECT dp.DeptName, COUNT(*) AS DocCount FROM Documents doc LEFT JOIN Departments dp ON dp.DeptID = doc.DepartmentID WHERE doc.TitleNumber IS NOT NULL AND doc.TitleNumber <> '' GROUP BY dp.DeptName ORDER BY dp.DeptName"
        Using reader As SqlDataReader = cmd.ExecuteReader()
            While reader.Read()
                Dim count As Integer = CInt(reader(1))
                lines.Add(GetNameOrNone(reader(0)) & vbTab & count.ToString)
                total += count
            End While
        End Using
        cmd.Dispose()
        lines.Add("Total" & vbTab & total.ToString)
        WriteReport(reportFolder, "TitlesReport.txt", "Titles Balancing Report", con, lines)
    End Sub

    ''' <summary>
    ''' Logs every converted document that has no Images row into ConversionLog (section Images,
    ''' type Comment, comment "Document has no image"). The logs go through
    ''' DataController.ConversionLogProvider, so DataController.CreateConnectionString must have
    ''' been called for the same database first.
    ''' </summary>
    Public Sub FindDocumentsWithoutImages(ByVal con As SqlConnection, ByVal status As Status)
        Dim logs As New List(Of Domain.ConversionLog)
        Dim cmd As New SqlCommand
        cmd.Connection = con
        cmd.CommandText = "SELECT doc.DocID, doc.DocNumber FROM Documents doc LEFT JOIN Images img ON img.DocID = doc.DocID WHERE img.DocID IS NULL ORDER BY doc.DocID"
        ' Read whole first: the logs are stored on DataController's own connection.
        Using reader As SqlDataReader = cmd.ExecuteReader()
            While reader.Read()
                logs.Add(New Domain.ConversionLog With {
                    .DocID = CInt(reader("DocID")),
                    .DocNumber = If(IsDBNull(reader("DocNumber")), String.Empty, CStr(reader("DocNumber"))),
                    .OriginalValue = String.Empty,
                    .NewValue = String.Empty,
                    .Exception = String.Empty,
                    .InnerException = String.Empty,
                    .Comment = "Document has no image",
                    .ConversionSection = GlobalMethods.ConversionSections.Images.ToString,
                    .Type = GlobalEnums.LogType.Comment.ToString
                })
                status.incrementCount()
                status.UpdateStatus("Finding documents without images")
            End While
        End Using
        cmd.Dispose()

        If logs.Any Then
            DataController.ConversionLogProvider.StoreConversionLogs(logs)
        End If
        status.UpdateMessage("Documents without images: " & logs.Count.ToString & " (logged in ConversionLog)", True)
    End Sub

    ''' <summary>
    ''' The gaps in a list of document numbers, in order. Each number is split into the text before
    ''' its trailing digits (the prefix) and their value; numbers without trailing digits are
    ''' skipped. Two neighbours with the same prefix whose values are more than one apart make a
    ''' gap {DocNumber, ExpectedNextDocNumber, NextDocNumber}; the expected number is the first
    ''' value plus one, padded with zeros to its digit count ("2020-0099" gives "2020-0100").
    ''' Example: "2020-0001", "2020-0004", "2020-0005" gives one gap {"2020-0001", "2020-0002", "2020-0004"}.
    ''' </summary>
    Public Function FindDocNumberGaps(ByVal docNumbers As IEnumerable(Of String)) As List(Of String())
        Dim gaps As New List(Of String())
        Dim numbered As New List(Of Tuple(Of String, Long, String))
        For Each docNumber As String In docNumbers
            Dim prefix As String = String.Empty
            Dim number As Long = 0
            If SplitDocNumber(docNumber, prefix, number) Then
                numbered.Add(Tuple.Create(prefix, number, docNumber))
            End If
        Next
        Dim sorted As List(Of Tuple(Of String, Long, String)) = numbered.OrderBy(Function(t) t.Item1, StringComparer.Ordinal).ThenBy(Function(t) t.Item2).ThenBy(Function(t) t.Item3, StringComparer.Ordinal).ToList()
        For i As Integer = 1 To sorted.Count - 1
            Dim previous As Tuple(Of String, Long, String) = sorted(i - 1), current As Tuple(Of String, Long, String) = sorted(i)
            If current.Item1 = previous.Item1 AndAlso current.Item2 > previous.Item2 + 1 Then
                Dim digitCount As Integer = previous.Item3.Trim.Length - previous.Item1.Length
                gaps.Add(New String() {previous.Item3, previous.Item1 & (previous.Item2 + 1).ToString.PadLeft(digitCount, "0"c), current.Item3})
            End If
        Next
        Return gaps
    End Function

    ''' <summary>
    ''' Splits a document number (trimmed) into the text before its trailing digits and the value
    ''' of those digits: "2020-0001" gives prefix "2020-" and number 1. Returns False when the
    ''' number does not end in a digit (or its digits do not fit a Long).
    ''' </summary>
    Private Function SplitDocNumber(ByVal docNumber As String, ByRef prefix As String, ByRef number As Long) As Boolean
        prefix = String.Empty
        number = 0
        Dim text As String = docNumber.Trim
        Dim digitStart As Integer = text.Length
        While digitStart > 0 AndAlso text(digitStart - 1) >= "0"c AndAlso text(digitStart - 1) <= "9"c
            digitStart -= 1
        End While
        If digitStart = text.Length Then
            Return False
        End If
        prefix = text.Substring(0, digitStart)
        Return Long.TryParse(text.Substring(digitStart), number)
    End Function

    ' DeptID and DeptName of every department, by name.
    Private Function GetDepartments(ByVal con As SqlConnection) As List(Of KeyValuePair(Of Integer, String))
        Dim departments As New List(Of KeyValuePair(Of Integer, String))
        Using cmd As New SqlCommand("SELECT DeptID, DeptName FROM Departments ORDER BY DeptName", con)
            Using reader As SqlDataReader = cmd.ExecuteReader()
                While reader.Read()
                    departments.Add(New KeyValuePair(Of Integer, String)(CInt(reader("DeptID")), GetNameOrNone(reader("DeptName"))))
                End While
            End Using
        End Using
        Return departments
    End Function

    ' Same trailing backslash rule as Convert's log folder: "C:\Logs" gives "C:\Logs\<fileName>".
    ' The report file: title, database, time, a blank line, then the lines. Returns its path.
    Private Function WriteReport(ByVal reportFolder As String, ByVal fileName As String, ByVal title As String, ByVal con As SqlConnection, ByVal lines As List(Of String)) As String
        If reportFolder.EndsWith("\") = False Then
            reportFolder = reportFolder & "\"
        End If
        Using sw As New StreamWriter(reportFolder & fileName, False)
            sw.WriteLine(title)
            sw.WriteLine("Database" & vbTab & con.Database)
            sw.WriteLine("Created" & vbTab & Now.ToShortDateString & " " & Now.ToLongTimeString)
            sw.WriteLine()
            lines.ForEach(AddressOf sw.WriteLine)
        End Using
        Return reportFolder & fileName
    End Function

    Private Function GetNameOrNone(ByVal value As Object) As String
        If IsDBNull(value) OrElse String.IsNullOrEmpty(CStr(value)) Then
            Return "(none)"
        End If
        Return CStr(value)
    End Function

End Module
