Imports ConversionStorage

''' <summary>
''' The report menus (Reports, Balancing, Doc Count, Marriage License, Titles, Docs Without Images,
''' View Conversion Log) over a small converted destination, and the gap rule of the conversion
''' review.
''' </summary>
Public Class ReportTests

    ' A fresh destination holding the deeds with these numbers (instrument WD, filed 01/02/2020),
    ' converted by the program's own Instruments and Recorded Documents sections.
    Private Function ConvertDeeds(ParamArray docNumbers() As String) As String
        Dim db = NewDatabase()
        Dim source = SourceFolder("InstrumentTypes.txt", "DocCode,DocDesc" & vbLf & "WD,WARRANTY DEED" & vbLf,
                                  "deeds.csv", "DocNum,Module,DocType,FileDate" & vbLf & String.Concat(docNumbers.Select(Function(n) n & ",REC,WD,01/02/2020" & vbLf)))
        RunConvert(db, source, "chkInst", "chkRecDocs")
        Assert.Equal(docNumbers.Length, CInt(Scalar(db, "SELECT COUNT(*) FROM Documents")))
        Return db
    End Function

    ' Clicks the menu item with the form pointed at db; returns the report folder (the log folder).
    Private Function ClickReport(db As String, item As Func(Of EvteNia.frmMain, ToolStripMenuItem)) As String
        Dim folder As String = Nothing
        OnForm(Sub(f)
                   Point(f, db)
                   folder = f.txtLogFolder.Text
                   item(f).PerformClick()
               End Sub)
        Return folder
    End Function

    Private Function ReportLines(folder As String, name As String) As String()
        Return File.ReadAllLines(Path.Combine(folder, name))
    End Function

    <Fact>
    Public Sub ConversionReportCountsDocumentsAndStoresTheGap()
        Dim db = ConvertDeeds("2020-0001", "2020-0002", "2020-0005")
        Dim lines = ReportLines(ClickReport(db, Function(f) f.ReportsToolStripMenuItem), "ConversionReport.txt")
        Assert.Contains("RECORDER" & vbTab & "3", lines)
        Assert.Contains("RECORDER" & vbTab & "2020-0002" & vbTab & "2020-0003" & vbTab & "2020-0005", lines)
        Assert.Contains("Total gaps" & vbTab & "1", lines)

        ' The balancing item runs the same review again: it replaces the stored gap, not adds to it.
        ClickReport(db, Function(f) f.BalancingReportToolStripMenuItem)
        Dim gap = Rows(db, "SELECT DocNumber, ExpectedNextDocNumber, NextDocNumber, DocID, DepartmentID FROM ConvReviewMissingDocsDB")
        Assert.Equal(1, gap.Rows.Count)
        Assert.Equal({"2020-0002", "2020-0003", "2020-0005"}, {gap.Rows(0)(0), gap.Rows(0)(1), gap.Rows(0)(2)})
        Assert.Equal(Scalar(db, "SELECT DocID FROM Documents WHERE DocNumber = @p0", "2020-0002"), gap.Rows(0)(3))
        Assert.Equal(1, CInt(gap.Rows(0)(4)))
    End Sub

    Private Function Gaps(ParamArray numbers() As String) As String()
        Return EvteNia.ConversionReview.FindDocNumberGaps(numbers).Select(Function(g) String.Join(" ", g)).ToArray()
    End Function

    <Fact>
    Public Sub GapRuleFindsOnlyMissingNumbersOfTheSamePrefix()
        Assert.Empty(Gaps("2020-0001", "2020-0002", "2020-0003"))
        Assert.Equal({"2020-0001 2020-0002 2020-0004"}, Gaps("2020-0004", "2020-0001", "2020-0005"))
        ' Numbers compare by value, not as text; padding follows the number before the gap.
        Assert.Empty(Gaps("9", "10", "11"))
        Assert.Equal({"2020-0099 2020-0100 2020-0101"}, Gaps("2020-0099", "2020-0101"))
        ' Another prefix, a repeated number or one without trailing digits is no gap.
        Assert.Empty(Gaps("2019-0001", "2020-0005", "2020-0005", "ABC", "2020-0006"))
    End Sub

    <Fact>
    Public Sub DocCountReportCountsPerDepartmentAndInstrument()
        Dim db = ConvertDeeds("2020-0001", "2020-0002")
        Dim lines = ReportLines(ClickReport(db, Function(f) f.DocCountReportToolStripMenuItem), "DocCountReport.txt")
        Assert.Contains("RECORDER" & vbTab & "WARRANTY DEED" & vbTab & "2", lines)
        Assert.Contains("Total documents" & vbTab & "2", lines)
    End Sub

    <Fact>
    Public Sub MarriageLicenseReportCountsTheTwoMarriageDepartments()
        Dim db = NewDatabase()
        DataController.CreateConnectionString(Server, db)
        For Each dept In {4, 4, 5, 1}
            DataController.Documents.StoreDocument(New Domain.Document With {.DocNumber = "M" & dept, .DepartmentID = dept})
        Next
        Dim lines = ReportLines(ClickReport(db, Function(f) f.MarriageLicenseReportToolStripMenuItem), "MarriageLicenseReport.txt")
        Assert.Contains("MARRIAGE" & vbTab & "2", lines)
        Assert.Contains("MARRIAGE APPLICATIONS" & vbTab & "1", lines)
        Assert.Contains("Total" & vbTab & "3", lines)
    End Sub

    <Fact>
    Public Sub TitlesReportCountsDocumentsWithATitleNumber()
        Dim db = ConvertDeeds("2020-0001", "2020-0002", "2020-0003")
        ' No section maps a title number (docTitleNumberField is empty), so the test sets them.
        Rows(db, "UPDATE Documents SET TitleNumber = @p0 WHERE DocNumber <> @p1", "T-1", "2020-0003")
        Rows(db, "UPDATE Documents SET TitleNumber = @p0 WHERE DocNumber = @p1", "", "2020-0003")
        Dim lines = ReportLines(ClickReport(db, Function(f) f.TitlesReportToolStripMenuItem), "TitlesReport.txt")
        Assert.Contains("RECORDER" & vbTab & "2", lines)
        Assert.Contains("Total" & vbTab & "2", lines)
    End Sub

    <Fact>
    Public Sub DocsWithoutImagesAreLogged()
        Dim db = ConvertDeeds("2020-0001", "2020-0002", "2020-0003")
        Dim withImage = CInt(Scalar(db, "SELECT DocID FROM Documents WHERE DocNumber = @p0", "2020-0002"))
        DataController.Images.StoreImage(New Domain.Image With {.DocID = withImage, .PageNumber = 1, .FileName = "2020-0002-0001.tif", .RelativePath = "RECORDER"})
        ClickReport(db, Function(f) f.miDocsWithoutImages)
        Dim logged = Rows(db, "SELECT DocNumber, ConversionSection, [Type] FROM ConversionLog WHERE Comment = @p0 ORDER BY DocID", "Document has no image")
        Assert.Equal({"2020-0001", "2020-0003"}, logged.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r(0))).ToArray())
        Assert.Equal({"Images", "Comment"}, {logged.Rows(0)(1), logged.Rows(0)(2)})
    End Sub

    <Fact>
    Public Sub ConversionLogWindowShowsEveryLogRow()
        Dim db = ConvertDeeds("2020-0001")
        Dim count = CInt(Scalar(db, "SELECT COUNT(*) FROM ConversionLog"))
        Assert.True(count >= 6)
        ' The menu's modal window (closed at once by OnForm) counts the rows in its title.
        Dim shown = OnForm(Sub(f)
                               Point(f, db)
                               f.ViewConversionLogToolStripMenuItem.PerformClick()
                           End Sub)
        Assert.Equal({"Conversion Log (" & count & " entries)"}, shown)
        Dim gridRows = -1
        OnForm(Sub(f)
                   Using lf As New EvteNia.Conversions.frmLog With {.ServerName = Server, .DatabaseName = db}
                       lf.Show()
                       gridRows = lf.dgvLog.Rows.Count
                       lf.Close()
                   End Using
               End Sub)
        Assert.Equal(count, gridRows)
    End Sub
End Class
