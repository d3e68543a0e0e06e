Imports System.Drawing

''' <summary>
''' The two image sections: Split Images (every TIFF of the source image folder to
''' name_NNNN.tif pages in the destination image folder) and Convert Images (the ImageData.txt
''' index filed under resource_path\Images\dept\yyyy\MM\dd as doc-NNNN.tif, with Images rows).
''' </summary>
Public Class ImageTests

    ''' <summary>
    ''' An uncompressed 8-bit grey TIFF of 8 x 8 pixels, one page per grey value, the pages chained
    ''' through their IFD offsets (libgdiplus writes no multi-page TIFF).
    ''' </summary>
    Public Shared Function Tiff(ParamArray greys() As Byte) As Byte()
        Const size As Integer = 8
        Using ms As New MemoryStream, w As New BinaryWriter(ms)
            w.Write(New Byte() {&H49, &H49, 42, 0})
            w.Write(8)
            For p = 0 To greys.Length - 1
                Dim pixels = CInt(ms.Position) + 2 + 9 * 12 + 4
                w.Write(CShort(9))
                ' Width, height, 8 bits, no compression, black is zero, strip offset, 1 sample,
                ' rows per strip, strip bytes; offsets and byte counts are LONG (4), the rest SHORT (3).
                Dim tags = {256, 257, 258, 259, 262, 273, 277, 278, 279}
                Dim values = {size, size, 8, 1, 1, pixels, 1, size, size * size}
                For i = 0 To tags.Length - 1
                    w.Write(CShort(tags(i)))
                    w.Write(CShort(If(tags(i) = 273 Or tags(i) = 279, 4, 3)))
                    w.Write(1)
                    w.Write(values(i))
                Next
                w.Write(If(p = greys.Length - 1, 0, pixels + size * size))
                w.Write(Enumerable.Repeat(greys(p), size * size).ToArray())
            Next
            Return ms.ToArray()
        End Using
    End Function

    ' Page count and the brightness of the first pixel of a TIFF file.
    Private Function Pages(file As String) As Tuple(Of Integer, Single)
        Using bmp As New Bitmap(New MemoryStream(IO.File.ReadAllBytes(file)))
            Return Tuple.Create(bmp.GetFrameCount(Imaging.FrameDimension.Page), bmp.GetPixel(0, 0).GetBrightness())
        End Using
    End Function

    ' Ticks the copy/move option and fills the image folders, runs the given sections, then puts
    ' the form's defaults back.
    Private Function RunImages(db As String, source As String, images As String, dest As String, optionName As String, ParamArray sections() As String) As List(Of String)
        OnForm(Sub(f)
                   f.txtSrcImages.Text = images
                   f.txtDestImages.Text = dest
                   CType(f.gbImageOptions.Controls(optionName), RadioButton).Checked = True
               End Sub)
        Try
            Return RunConvert(db, source, sections)
        Finally
            OnForm(Sub(f)
                       f.radCopySkip.Checked = True
                       f.txtSrcImages.Text = ""
                       f.txtDestImages.Text = ""
                   End Sub)
        End Try
    End Function

    <Fact>
    Public Sub SplitImagesWritesOnePagePerFile()
        Dim images = NewFolder(), dest = NewFolder()
        File.WriteAllBytes(Path.Combine(images, "one.tif"), Tiff(0))
        File.WriteAllBytes(Path.Combine(images, "three.tif"), Tiff(0, 255, 0))
        RunImages(NewDatabase(), SourceFolder(), images, dest, "radMove", "chkSplitImages")

        Assert.Equal({"one_0001.tif", "three_0001.tif", "three_0002.tif", "three_0003.tif"}, Directory.GetFiles(dest).Select(Function(n) Path.GetFileName(n)).OrderBy(Function(n) n).ToArray())
        ' Each page file holds its own page of the original.
        Assert.Equal({0.0F, 1.0F, 0.0F}, {1, 2, 3}.Select(Function(i) Pages(Path.Combine(dest, "three_000" & i & ".tif")).Item2).ToArray())
        Assert.True({1, 2, 3}.All(Function(i) Pages(Path.Combine(dest, "three_000" & i & ".tif")).Item1 = 1))
        ' Move takes the single-page file away; split pages never stay in the source folder.
        Assert.DoesNotContain(Directory.GetFiles(images), Function(n) n.EndsWith("one.tif") Or n.Contains("_000"))
    End Sub

    <Fact>
    Public Sub SplitImagesCopySkipKeepsSourceAndExistingPages()
        Dim images = NewFolder(), dest = NewFolder()
        Directory.CreateDirectory(Path.Combine(images, "Vol1"))
        File.WriteAllBytes(Path.Combine(images, "Vol1", "one.tif"), Tiff(255))
        File.WriteAllBytes(Path.Combine(images, "two.tif"), Tiff(255))
        Directory.CreateDirectory(Path.Combine(dest, "Vol1"))
        File.WriteAllText(Path.Combine(dest, "Vol1", "one_0001.tif"), "kept")
        RunImages(NewDatabase(), SourceFolder(), images, dest, "radCopySkip", "chkSplitImages")

        ' Subfolders keep their place; an existing page is not overwritten; sources stay.
        Assert.Equal("kept", File.ReadAllText(Path.Combine(dest, "Vol1", "one_0001.tif")))
        Assert.Equal(1, Pages(Path.Combine(dest, "two_0001.tif")).Item1)
        Assert.True(File.Exists(Path.Combine(images, "Vol1", "one.tif")) And File.Exists(Path.Combine(images, "two.tif")))
    End Sub

    <Fact>
    Public Sub ConvertImagesFilesPagesOfConvertedDocuments()
        Dim db = NewDatabase(), images = NewFolder(), resources = NewFolder()
        Rows(db, "UPDATE Options SET OptionValue = @p0 WHERE OptionKey = @p1", resources, "resource_path")
        Directory.CreateDirectory(Path.Combine(images, "Real Property"))
        File.WriteAllBytes(Path.Combine(images, "Real Property", "a.tif"), Tiff(0))
        File.WriteAllBytes(Path.Combine(images, "Real Property", "b.tif"), Tiff(255, 0, 255))
        File.WriteAllText(Path.Combine(images, "Real Property", "bad.tif"), "no image")
        Dim source = SourceFolder("deeds.csv", "DocNum,Module,DocType,FileDate" & vbLf & "2020-0001,REC,WD,03/04/2020" & vbLf & "2020-0002,REC,WD,03/04/2020" & vbLf & "2020-0003,REC,WD,03/04/2020" & vbLf,
                                  "ImageData.txt", "DocNum,DocType,DocDesc,ImageSubPath,ImageFiles" & vbLf & "2020-0001,WD,DEED,Real Property,a.tif;b.tif" & vbLf & "2020-0002,WD,DEED,Real Property," & vbLf &
                                                   "2020-0003,WD,DEED,Real Property,bad.tif" & vbLf)
        RunImages(db, source, images, "", "radCopySkip", "chkRecDocs", "chkImages")

        Dim docID = Scalar(db, "SELECT DocID FROM Documents WHERE DocNumber = @p0", "2020-0001")
        Dim stored = Rows(db, "SELECT PageNumber, FileName, RelativePath FROM Images WHERE DocID = @p0 ORDER BY PageNumber", docID)
        Assert.Equal({"1 2020-0001-0001.tif", "2 2020-0001-0002.tif", "3 2020-0001-0003.tif", "4 2020-0001-0004.tif"}, stored.Rows.Cast(Of DataRow)().Select(Function(r) r(0) & " " & r(1)).ToArray())
        Assert.True(stored.Rows.Cast(Of DataRow)().All(Function(r) CStr(r(2)) = "RECORDER\2020\03\04"))
        Assert.Equal(4, CInt(Scalar(db, "SELECT Pages FROM Documents WHERE DocID = @p0", docID)))
        ' The single page first, then the three pages of b.tif in order, each a file of its own.
        Dim folder = Path.Combine(resources, "Images", "RECORDER", "2020", "03", "04")
        Assert.Equal({0.0F, 1.0F, 0.0F, 1.0F}, {1, 2, 3, 4}.Select(Function(i) Pages(Path.Combine(folder, "2020-0001-000" & i & ".tif")).Item2).ToArray())
        Assert.Equal(4, Directory.GetFiles(folder).Length)
        ' A document whose index row names no file gets no image, nor one whose file is no image
        ' (that is logged against it); a copy leaves the sources.
        Assert.Equal(0, CInt(Scalar(db, "SELECT COUNT(*) FROM Images WHERE DocID <> @p0", docID)))
        Assert.Equal({"2020-0003|Images|Exception occurred converting images"},
                     Rows(db, "SELECT DocNumber, ConversionSection, Comment FROM ConversionLog WHERE Type = 'Exception'").Rows.Cast(Of DataRow)().Select(Function(r) String.Join("|", r.ItemArray)).ToArray())
        Assert.True(File.Exists(Path.Combine(images, "Real Property", "a.tif")) And File.Exists(Path.Combine(images, "Real Property", "b.tif")))
    End Sub

    <Fact>
    Public Sub ConvertImagesMovesSourcesAndSkipsMissingFilesAndRecDocPlats()
        Dim db = NewDatabase(), images = NewFolder(), resources = NewFolder()
        Rows(db, "UPDATE Options SET OptionValue = @p0 WHERE OptionKey = @p1", resources, "resource_path")
        For Each name In {"a.tif", "c.tif"}
            File.WriteAllBytes(Path.Combine(images, name), Tiff(0))
        Next
        File.WriteAllBytes(Path.Combine(images, "b.tif"), Tiff(255, 0))
        Dim source = SourceFolder("deeds.csv", "DocNum,Module,DocType,FileDate" & vbLf & "2020-0001,REC,WD,03/04/2020" & vbLf & "2020-0002,REC,WD,03/04/2020" & vbLf,
                                  "ImageData.txt", "DocNum,DocType,DocDesc,ImageSubPath,ImageFiles" & vbLf & "2020-0001,WD,DEED,,a.tif;gone.tif;b.tif" & vbLf & "2020-0002,RECDOC,PLAT,,c.tif" & vbLf)
        RunImages(db, source, images, "", "radMove", "chkRecDocs", "chkImages")

        ' The missing file takes no page; the RECDOC plat row is skipped; Move leaves only c.tif.
        Assert.Equal({"2020-0001 1", "2020-0001 2", "2020-0001 3"}, Rows(db, "SELECT d.DocNumber, i.PageNumber FROM Images i INNER JOIN Documents d ON d.DocID = i.DocID ORDER BY i.PageNumber").Rows.Cast(Of DataRow)().Select(Function(r) r(0) & " " & r(1)).ToArray())
        Assert.Equal({"c.tif"}, Directory.GetFiles(images).Select(Function(n) Path.GetFileName(n)).ToArray())
        Assert.Equal(3, Directory.GetFiles(Path.Combine(resources, "Images", "RECORDER", "2020", "03", "04")).Length)
    End Sub

    <Fact>
    Public Sub ConvertImagesCreatesScanFileDocumentsForUnconvertedNumbers()
        Dim db = NewDatabase(), images = NewFolder(), resources = NewFolder()
        Rows(db, "UPDATE Options SET OptionValue = @p0 WHERE OptionKey = @p1", resources, "resource_path")
        File.WriteAllBytes(Path.Combine(images, "f.tif"), Tiff(0))
        File.WriteAllBytes(Path.Combine(images, "g.tif"), Tiff(0))
        File.WriteAllBytes(Path.Combine(images, "r.tif"), Tiff(255, 0))
        File.WriteAllBytes(Path.Combine(images, "p.tif"), Tiff(0))
        Dim source = SourceFolder("ImageData.txt", "DocNum,DocType,DocDesc,ImageSubPath,ImageFiles,FileDate,Grantor" & vbLf &
                                  "TX-12AB,FILEDDOC,LIEN,,f.tif,05/06/2021,""SMITH, JOHN""" & vbLf &
                                  "123A,FILEDDOC,FBN,,g.tif,05/06/2021,ACME" & vbLf &
                                  "R-7,RECDOC,DEED,,r.tif,07/08/2019,""DOE, JANE""" & vbLf &
                                  "P-9,PLAT,PLAT,,p.tif,07/08/2019," & vbLf)
        RunImages(db, source, images, "", "radCopySkip", "chkImages")

        ' Filed documents take the number the image lookup rebuilds (letters stripped, each strip
        ' padding the dash; FD- where no dash), the department LIENS; recorded ones their own
        ' number, RECORDER, and the plat key for a PLAT type. Each has the row's Grantor.
        Dim docs = Rows(db, "SELECT d.DocNumber, k.AttachmentID, p.DeptName, d.RecordingDate, d.Pages, COALESCE(g.PartyName, '') FROM Documents d " &
                            "JOIN ConversionKey k ON k.DocID = d.DocID JOIN Departments p ON p.DeptID = d.DepartmentID " &
                            "LEFT JOIN Parties g ON g.DocID = d.DocID AND g.PartyType = @p0 ORDER BY d.DocID", CInt(EvteNia.PartiesValidator.PartyType.Grantor))
        Assert.Equal({"TX-0012|ScanFileFiledDoc|LIENS|2021-05-06|1|SMITH JOHN", "FD-123|ScanFileFiledDoc|LIENS|2021-05-06|1|ACME",
                      "R-7|ScanFileRecDoc|RECORDER|2019-07-08|2|DOE JANE", "P-9|ScanFilePlat|RECORDER|2019-07-08|1|"},
                     docs.Rows.Cast(Of DataRow)().Select(Function(r) String.Join("|", r(0), r(1), r(2), CDate(r(3)).ToString("yyyy-MM-dd"), r(4), r(5))).ToArray())
        ' Their pages are filed under the stored numbers.
        Assert.Equal({"TX-0012 1 TX-0012-0001.tif LIENS\2021\05\06", "FD-123 1 FD-123-0001.tif LIENS\2021\05\06",
                      "R-7 1 R-7-0001.tif RECORDER\2019\07\08", "R-7 2 R-7-0002.tif RECORDER\2019\07\08", "P-9 1 P-9-0001.tif RECORDER\2019\07\08"},
                     Rows(db, "SELECT d.DocNumber, i.PageNumber, i.FileName, i.RelativePath FROM Images i JOIN Documents d ON d.DocID = i.DocID ORDER BY i.DocID, i.PageNumber").
                         Rows.Cast(Of DataRow)().Select(Function(r) String.Join(" ", r.ItemArray)).ToArray())
        Assert.True(File.Exists(Path.Combine(resources, "Images", "LIENS", "2021", "05", "06", "TX-0012-0001.tif")))
        Assert.Equal(1.0F, Pages(Path.Combine(resources, "Images", "RECORDER", "2019", "07", "08", "R-7-0001.tif")).Item2)
    End Sub

    <Fact>
    Public Sub MultipageFilesInAdvanceFollowTheStoredPagesUnderTheDepartment()
        ' Document 2001B12-34 has two stored pages; a folder of its name already stands beside the
        ' department folder that the split needs.
        Dim db = NewDatabase(), images = NewFolder()
        Rows(db, "INSERT INTO Documents (DocNumber, DepartmentID) VALUES (@p0, 1)", "2001B12-34")
        Rows(db, "INSERT INTO Images (DocID, PageNumber) SELECT DocID, 1 FROM Documents UNION ALL SELECT DocID, 2 FROM Documents")
        Directory.CreateDirectory(Path.Combine(images, "Vol1", "2001B12-34"))
        File.WriteAllBytes(Path.Combine(images, "Vol1", "scan1.tif"), Tiff(255, 0))
        Dim source = SourceFolder("advance.csv", "publicid,instrumentnumber,bookreel,pageframe,pages,imagedirectory" & vbLf & "scan1,2001,B12,34,2,\\192.168.1.5\Vol1\0005" & vbLf)
        EvteNia.modMain.bImageFileSplitFailed = False
        OnForm(Sub(f)
                   Using src As New Odbc.OdbcConnection(TextSource(source)), dest As New SqlClient.SqlConnection(Destination(db))
                       src.Open()
                       dest.Open()
                       Dim reader = New Odbc.OdbcCommand("SELECT * FROM advance.csv", src).ExecuteReader()
                       reader.Read()
                       Call New EvteNia.ZENRATORImaging.TIFFUtility().ProcessMultipageFilesInAdvance(reader, dest, images & "/", "RECORDER", 1, New EvteNia.Status(1))
                   End Using
               End Sub)

        Assert.False(EvteNia.modMain.bImageFileSplitFailed)
        Dim folder = Path.Combine(images, "Vol1", "RECORDER", "2001B12-34")
        Assert.Equal({"2001B12-34_0003.tif", "2001B12-34_0004.tif"}, Directory.GetFiles(folder).Select(Function(n) Path.GetFileName(n)).OrderBy(Function(n) n).ToArray())
        Assert.Equal(0.0F, Pages(Path.Combine(folder, "2001B12-34_0004.tif")).Item2)
    End Sub

    <Fact>
    Public Sub SplitImagesLogsFilesThatAreNoImagesAndGoesOn()
        Dim images = NewFolder(), dest = NewFolder()
        File.WriteAllText(Path.Combine(images, "readme.txt"), "no image")
        File.WriteAllBytes(Path.Combine(images, "scan"), Tiff(0))
        File.WriteAllBytes(Path.Combine(images, "one.tif"), Tiff(0))
        RunImages(NewDatabase(), SourceFolder(), images, dest, "radCopySkip", "chkSplitImages")

        ' The text file is logged and left; a file without an extension keeps its whole name.
        Assert.Equal({"one_0001.tif", "scan_0001.tif"}, Directory.GetFiles(dest).Select(Function(n) Path.GetFileName(n)).OrderBy(Function(n) n).ToArray())
        Assert.Contains("readme.txt. Unable to split image.", TextLog())
    End Sub
End Class
