''' <summary>
''' The recorded-document sections of Convert: deed, plat and DD-214 documents, then the names,
''' legals, related documents and memos that attach to them through ConversionKey.
''' </summary>
Public Class DocumentTests

    ' The header line of every file these sections read (the default mappings of modMain.vb).
    Private Shared ReadOnly Headers As New Dictionary(Of String, String) From {
        {"deeds.csv", "DocNum,Module,DocType,FileDate,FileTime,InstrumentDate,OriginalDocNum,LegalDesc1,LegalDesc2,LegalDesc3"},
        {"poatty.csv", "DocNum,DocType,FileDate,CreateDate"},
        {"lispend.csv", "DocNum,DocType,FileDate,OriginalDocNum,ReleasingDocNum,LegalDesc1"},
        {"platindx.csv", "DocNum,DocType,FileDate,LegalRemarks,HESNum,Road,Cemetery"},
        {"dd214.csv", "DocNum,FileDate,FileTime,DischargeDate,LastName,FirstName,MiddleName,MilitaryBranch,DischargeType,ServiceNumber,Notes"},
        {"names.csv", "DocNum,NameType,LastName,FirstName,MiddleName"},
        {"lpnames.csv", "DocNum,NameType,LastName,FirstName,MiddleName"},
        {"poanames.csv", "DocNum,NameType,LastName,FirstName,MiddleName"},
        {"platms.csv", "DocNum,City,SubDivName,MineralSurveyNum"},
        {"SubDivTranslation.txt", "OldSubCode,NewSubCode"},
        {"platsubd.csv", "DocNum,SubDivName"},
        {"platsect.csv", "DocNum,SecTwnRange"},
        {"corner.csv", "DocNum,Section,Township,Range,MineralSurveyNum,LegalRemarks,Surveyor"},
        {"scmemos.csv", "DocNum,Notes"}}

    ''' <summary>
    ''' A source folder with every file above: the given ones (name, rows, ...) under their header,
    ''' the others empty, so no file mapped by an earlier test is read.
    ''' </summary>
    Private Function Source(ParamArray files() As String) As String
        Dim given As New Dictionary(Of String, String)
        For i = 0 To files.Length - 1 Step 2
            given(files(i)) = files(i + 1)
        Next
        Return SourceFolder(Headers.SelectMany(Function(h) {h.Key, h.Value & vbLf & If(given.ContainsKey(h.Key), given(h.Key), "")}).ToArray())
    End Function

    ''' <summary>A fresh destination holding these instrument codes.</summary>
    Private Function DatabaseWithInstruments() As String
        Dim db = NewDatabase()
        For Each code In {"WD", "POA", "LP", "PLAT", "DD-214"}
            Rows(db, "INSERT INTO Instruments (Name, Code) VALUES (@p0, @p0)", code)
        Next
        Return db
    End Function

    ''' <summary>The query's rows, each as its columns joined with "|".</summary>
    Private Function Lines(db As String, sql As String) As String()
        Return Rows(db, sql).Rows.Cast(Of DataRow)().Select(Function(r) String.Join("|", r.ItemArray.Select(Function(v) Convert.ToString(v)))).ToArray()
    End Function

    ' A deed, a POA, a lis pendens and a plat (the last three MISC rows of the deed table).
    Private Const Deeds As String =
        "2001-00001,DEED,WD,03/15/1998,02:30:45P,03/01/1998,,,," & vbLf &
        "2001-00002,MISC,,04/01/1998,09:00:00A,03/20/1998,,,," & vbLf &
        "2001-00003,MISC,,05/01/1998,,04/20/1998,,,," & vbLf &
        "2001-00004,MISC,,06/01/1998,,,,,," & vbLf
    Private Const Poa As String = "2001-00002,,,04/02/1998" & vbLf
    Private Const LisPendens As String = "2001-00003,LP,05/05/1998,,," & vbLf
    Private Const Plat As String = "2001-00004,,,,,," & vbLf

    <Fact>
    Public Sub RecordedDocumentsRouteMiscRowsToPoaLisPendensAndPlat()
        Dim db = DatabaseWithInstruments()
        Dim src = Source(
            "deeds.csv", Deeds &
                         "2001  00007,DEED,WD,06/04/1998,,,,,," & vbLf &
                         "2001-00005,MISC,WD,06/02/1998,,,,,," & vbLf &
                         "2001-00006,MISC,DD-214,06/03/1998,,,,,," & vbLf &
                         "2001  00008,MISC,,,,,,,," & vbLf,
            "poatty.csv", Poa & "2001  00008,,," & vbLf, "lispend.csv", LisPendens, "platindx.csv", Plat)

        RunConvert(db, src, "chkRecDocs")

        ' Each MISC row is stored once, under the key of the table that holds it; one found in
        ' none of them is a deed, and a DD-214 is left to its own section.
        Assert.Equal({"2001-00001|Deed|1", "2001-00002|POA|1", "2001-00003|Lis Penden|1", "2001-00004|Plat|1", "2001-00005|Deed|1"},
                     Lines(db, "SELECT DocumentID, AttachmentID, Department FROM ConversionKey ORDER BY DocID"))
        ' Department 1, the instrument (the POA and the plat, with none in the row or the deed,
        ' take POA and PLAT), a migrated event, the recording date (the POA takes the deed row's
        ' date and time, the lis pendens its own date, the plat, with none, the deed row's) and
        ' the document date (the deed row's where the row has none).
        Assert.Equal({"2001-00001|1|WD|1|1998-03-15 14:30:45|1998-03-01", "2001-00002|1|POA|1|1998-04-01 09:00:00|1998-03-20",
                      "2001-00003|1|LP|1|1998-05-05 00:00:00|1998-04-20", "2001-00004|1|PLAT|1|1998-06-01 00:00:00|",
                      "2001-00005|1|WD|1|1998-06-02 00:00:00|"},
                     Rows(db, "SELECT d.DocNumber, d.DepartmentID, i.Code, e.EventType, d.RecordingDate, d.DocumentDate FROM Documents d " &
                              "JOIN ConversionKey k ON k.DocID = d.DocID JOIN DocumentInstruments di ON di.DocID = d.DocID " &
                              "JOIN Instruments i ON i.InstrumentID = di.InstrumentID JOIN EventLogs e ON e.DocID = d.DocID ORDER BY d.DocID").
                         Rows.Cast(Of DataRow)().Select(Function(r) String.Join("|", r(0), r(1), r(2), r(3), CDate(r(4)).ToString("yyyy-MM-dd HH:mm:ss"),
                                                                                If(IsDBNull(r(5)), "", CDate(r(5)).ToString("yyyy-MM-dd")))))

        ' A number with a space (after cleaning), deed or POA, is not stored; its logs are, off the
        ' next document.
        Assert.Equal({"2001  00007|0|Comment|Cleaned text", "2001  00007|0|Exception|Exception occurred creating deed document record",
                      "2001  00008|0|Comment|Cleaned text", "2001  00008|0|Exception|Exception occurred creating POA document record"},
                     Lines(db, "SELECT DocNumber, DocID, Type, Comment FROM ConversionLog WHERE DocNumber LIKE '2001  %' ORDER BY DocNumber, Type"))
        Assert.Equal(5, CInt(Scalar(db, "SELECT COUNT(*) FROM Documents")))
    End Sub

    <Fact>
    Public Sub PlatDocumentsStoreOnlyPlatsNotConvertedWithTheDeeds()
        Dim db = DatabaseWithInstruments()
        Dim src = Source("deeds.csv", Deeds, "poatty.csv", Poa, "lispend.csv", LisPendens,
                         "platindx.csv", Plat & "2001-00001,,,,,," & vbLf & "P  7,,,,,," & vbLf & "P-100,WD,07/01/1998,,,," & vbLf)

        RunConvert(db, src, "chkRecDocs", "chkPlatDocs")

        ' The plat the deeds converted and the number converted as a deed are skipped.
        Assert.Equal({"2001-00001|Deed", "2001-00002|POA", "2001-00003|Lis Penden", "2001-00004|Plat", "P-100|Plat"},
                     Lines(db, "SELECT DocumentID, AttachmentID FROM ConversionKey ORDER BY DocID"))
        Assert.Equal({"P-100|1|WD|1998-07-01"},
                     Rows(db, "SELECT d.DocNumber, d.DepartmentID, i.Code, d.RecordingDate FROM Documents d JOIN DocumentInstruments di ON di.DocID = d.DocID " &
                              "JOIN Instruments i ON i.InstrumentID = di.InstrumentID JOIN EventLogs e ON e.DocID = d.DocID WHERE d.DocNumber = 'P-100'").
                         Rows.Cast(Of DataRow)().Select(Function(r) String.Join("|", r(0), r(1), r(2), CDate(r(3)).ToString("yyyy-MM-dd"))))
        Assert.Equal({"0|Comment|Cleaned text", "0|Exception|Exception occurred creating Plat document record"},
                     Lines(db, "SELECT DocID, Type, Comment FROM ConversionLog WHERE DocNumber = 'P  7' ORDER BY Type"))
    End Sub

    <Fact>
    Public Sub DD214DocumentsStoreTheVeteranAsGrantor()
        Dim db = DatabaseWithInstruments()
        Rows(db, "INSERT INTO Departments (DeptName) VALUES ('MILITARY DISCHARGE')")
        Rows(db, "INSERT INTO DeptInstruments (DeptID, InstrumentId) SELECT d.DeptID, i.InstrumentID FROM Departments d, Instruments i " &
                 "WHERE d.DeptName = 'MILITARY DISCHARGE' AND i.Code = 'DD-214'")
        Dim dept = CInt(Scalar(db, "SELECT DeptID FROM Departments WHERE DeptName = 'MILITARY DISCHARGE'"))
        Dim src = Source("dd214.csv", "D  2,,,,ROE,,,,,," & vbLf & "D-1,07/04/1999,03:05:09P,06/30/1999,DOE,JOHN,Q,ARMY,HONORABLE,12345," & vbLf)

        RunConvert(db, src, "chkDD214Docs")

        Assert.Equal({"D-1|DD-214|" & dept}, Lines(db, "SELECT DocumentID, AttachmentID, Department FROM ConversionKey"))
        Dim doc = Rows(db, "SELECT d.*, i.Code, e.EventType FROM Documents d JOIN DocumentInstruments di ON di.DocID = d.DocID " &
                           "JOIN Instruments i ON i.InstrumentID = di.InstrumentID JOIN EventLogs e ON e.DocID = d.DocID").Rows.Cast(Of DataRow)().Single()
        Assert.Equal("D-1", doc("DocNumber"))
        Assert.Equal(dept, CInt(doc("DepartmentID")))
        Assert.Equal("DD-214", doc("Code"))
        Assert.Equal(1, CInt(doc("EventType")))
        Assert.Equal(New Date(1999, 7, 4, 15, 5, 9), CDate(doc("RecordingDate")))
        Assert.Equal(New Date(1999, 6, 30), CDate(doc("DocumentDate")))
        Assert.Equal(String.Join(Environment.NewLine, "Military Branch: ARMY", "Discharge Type: HONORABLE", "Service Number: 12345"), doc("Notes"))
        Assert.Equal({"0|DOE JOHN Q|1"}, Lines(db, "SELECT PartyType, PartyName, SortOrder FROM Parties WHERE DocID = " & CInt(doc("DocID"))))
        ' A number with a space is not stored; its logs stay off the next document.
        Assert.Equal({"0|Comment|Cleaned text", "0|Exception|Exception occurred creating DD-214 document record"},
                     Lines(db, "SELECT DocID, Type, Comment FROM ConversionLog WHERE DocNumber = 'D  2' ORDER BY Type"))
    End Sub

    <Fact>
    Public Sub RecordedNamesAddGrantorsAndGranteesInSortOrder()
        Dim db = DatabaseWithInstruments()
        Dim src = Source("deeds.csv", Deeds, "poatty.csv", Poa, "lispend.csv", LisPendens, "platindx.csv", Plat,
                         "names.csv", "2001-00001,GRANTOR,SMITH,JOHN,A" & vbLf &
                                      "2001-00001,GRANTEE,JONES,BOB," & vbLf &
                                      "2001-00001,GRANTOR,SMITH,,MARY" & vbLf &
                                      "2001-00004,GRANTOR,PLATTER,," & vbLf &
                                      "2001-09999,GRANTOR,NOBODY,," & vbLf,
                         "lpnames.csv", "2001-00003,DEFENDANT,DOE,JANE," & vbLf & "2001-00003,PLAINTIFF,FIRST BANK,," & vbLf,
                         "poanames.csv", "2001-00002,GRANTOR,GIVER,ANN," & vbLf & "2001-00002,AGENT,HOLDER,TOM," & vbLf)

        RunConvert(db, src, "chkRecDocs", "chkRecNames")

        ' PartyType 0 is a grantor, 1 a grantee; each type is numbered from 1 per document.
        Assert.Equal({"2001-00001|0|SMITH JOHN A|1", "2001-00001|1|JONES BOB|1", "2001-00001|0|SMITH MARY|2",
                      "2001-00004|0|PLATTER|1",
                      "2001-00003|1|DOE JANE|1", "2001-00003|0|FIRST BANK|1",
                      "2001-00002|0|GIVER ANN|1", "2001-00002|1|HOLDER TOM|1"},
                     Lines(db, "SELECT d.DocNumber, p.PartyType, p.PartyName, p.SortOrder FROM Parties p JOIN Documents d ON d.DocID = p.DocID ORDER BY p.PartyID"))
        Assert.Contains("Deed Name Not Converted 2001-09999 Last: NOBODY", TextLog())
    End Sub

    <Fact>
    Public Sub RecordedLegalsAttachEachSourceToItsDocument()
        Dim db = DatabaseWithInstruments()
        Rows(db, "INSERT INTO Cities (CityName) VALUES ('DEADWOOD')")
        Rows(db, "INSERT INTO Cities (CityName) VALUES ('No City')")
        Rows(db, "INSERT INTO Subdivisions (SubdivisionName, CityID) VALUES ('HILLS', 1)")
        Rows(db, "INSERT INTO Subdivisions (SubdivisionName, CityID) VALUES ('FLATS', 0)")
        Dim src = Source(
            "deeds.csv", "2001-00001,DEED,WD,03/15/1998,,,,LOT 1,,BLK 2" & vbLf & "2001-00003,MISC,,05/01/1998,,,,,," & vbLf & "2001-00008,DEED,WD,,,,,LOT 9,," & vbLf,
            "lispend.csv", "2001-00003,LP,05/05/1998,,,PARCEL A" & vbLf,
            "platindx.csv", "P-1,PLAT,07/01/1998,REMARK,H1,RD 5," & vbLf,
            "platms.csv", "P-1,DEADWOOOD,OLD HILLS,MS 100" & vbLf,
            "SubDivTranslation.txt", "OLD HILLS,HILLS" & vbLf,
            "platsubd.csv", "P-1,FLATS" & vbLf & "P-9,HILLS" & vbLf,
            "platsect.csv", "P-1,12-3N-5W" & vbLf & "P-1,12-3N" & vbLf,
            "corner.csv", "2001-00001,7,2S,4E,MS 7,CORNER,ACME" & vbLf)

        RunConvert(db, src, "chkRecDocs", "chkPlatDocs", "chkRecLegals")

        ' Deed legal text joined (an empty middle part leaves two spaces); the lis pendens legal;
        ' the plat's remarks, HES number and road; the mineral survey with the corrected city and
        ' translated subdivision; the subdivision with the "No City" fallback; section, township
        ' and range; the corner, after the deed's own legal.
        Assert.Equal({"2001-00001|1|0|0|||||||LOT 1  BLK 2",
                      "2001-00008|1|0|0|||||||LOT 9",
                      "2001-00003|1|0|0|||||||PARCEL A",
                      "P-1|1|0|0|||||H1|RD 5|REMARK",
                      "P-1|2|1|1||||MS 100|||",
                      "P-1|3|2|2|||||||",
                      "P-1|4|0|0|12|3N|5W||||",
                      "2001-00001|2|0|0|7|2S|4E|MS 7|||CORNER" & Environment.NewLine & "Surveyor: ACME"},
                     Lines(db, "SELECT d.DocNumber, l.LegalSort, l.CityID, l.SubdivisionID, l.Section, l.Twp, l.Rng, l.Custom1, l.Custom2, l.Custom3, l.Notes " &
                               "FROM Legals l JOIN Documents d ON d.DocID = l.DocID ORDER BY l.LegalID"))
        Assert.Equal({"P-1|12-3N|Invalid Sec/Twn/Rng format"}, Lines(db, "SELECT DocNumber, OriginalValue, Comment FROM ConversionLog WHERE ConversionSection = 'Legals' AND Type = 'Exception'"))
        Assert.Contains("Plat Subdiv Legal Not Converted, doc# not found: P-9", TextLog())
    End Sub

    <Fact>
    Public Sub RecordedRelatedLinksOriginalAndReleasingDocuments()
        Dim db = DatabaseWithInstruments()
        Dim src = Source(
            "deeds.csv", "2001-00001,DEED,WD,,,,,,," & vbLf &
                         "2001-00005,DEED,WD,,,,2001-00001,,," & vbLf &
                         "2001-00006,DEED,WD,,,,2001-000001,,," & vbLf &
                         "2001-00007,DEED,WD,,,,1990-00077,,," & vbLf &
                         "2001-00003,MISC,,,,,,,," & vbLf,
            "lispend.csv", "2001-00003,LP,,2001-00001,2001-00005," & vbLf)

        RunConvert(db, src, "chkRecDocs", "chkRecRelated")

        ' Found numbers (also the "-000" form) are linked by ID; one not converted keeps its number.
        Assert.Equal({"2001-00005|2001-00001|", "2001-00006|2001-00001|", "2001-00007||1990-00077",
                      "2001-00003|2001-00001|", "2001-00003|2001-00005|"},
                     Lines(db, "SELECT d.DocNumber, rd.DocNumber, r.RelatedDocNumber FROM RelatedDocs r JOIN Documents d ON d.DocID = r.DocID " &
                               "LEFT JOIN Documents rd ON rd.DocID = r.RelatedDocID ORDER BY r.RelatedID"))
    End Sub

    <Fact>
    Public Sub MemosAppendToTheNotesAndLinkTheDocumentsTheyName()
        Dim db = DatabaseWithInstruments()
        Dim src = Source(
            "deeds.csv", "2001-00001,DEED,WD,,,,,,," & vbLf & "2001-00005,DEED,WD,,,,,,," & vbLf & "2001-00007,DEED,WD,,,,,,," & vbLf,
            "scmemos.csv", "2001-00001,FIRST LINE|SEE DOC # 01-0005 REC" & vbLf & "2001-00001,MORE" & vbLf & "2001-09999,LOST" & vbLf &
                           "2001-00007," & New String("A"c, 4000) & vbLf & "2001-00007,BK 12 PG 3|" & New String("B"c, 100) & vbLf)

        RunConvert(db, src, "chkRecDocs", "chkConvMemos")

        Assert.Equal(String.Join(Environment.NewLine, "FIRST LINE", "SEE DOC # 01-0005 REC", "MORE"),
                     Scalar(db, "SELECT Notes FROM Documents WHERE DocNumber = '2001-00001'"))
        ' "01-0005" is read as 2001-00005.
        Assert.Equal({"2001-00001|2001-00005|"},
                     Lines(db, "SELECT d.DocNumber, rd.DocNumber, r.RelatedDocNumber FROM RelatedDocs r JOIN Documents d ON d.DocID = r.DocID " &
                               "JOIN Documents rd ON rd.DocID = r.RelatedDocID"))
        Assert.Contains("Memo Data Not Converted, doc# not found: 2001-09999", TextLog())
        ' Over 4096 characters in all, only the book/doc segment that fits is added.
        Assert.Equal(New String("A"c, 4000) & Environment.NewLine & "BK 12 PG 3",
                     Scalar(db, "SELECT Notes FROM Documents WHERE DocNumber = '2001-00007'"))
    End Sub

    <Fact>
    Public Sub DeedLegalRowsRetryTheShortenedNumberAsADeed()
        Dim db = DatabaseWithInstruments()
        RunConvert(db, Source("deeds.csv", "2015-01234,DEED,WD,,,,,,," & vbLf), "chkRecDocs")
        ' A deed legal row under the long form of the number, handed to ProcessLegalRecords.
        Dim legal As New DataTable
        legal.Columns.Add("DocNum")
        legal.Columns.Add("LegalRemarks")
        legal.Rows.Add("2015-001234", "LOT 4")
        OnForm(Sub(f)
                   Using con As New SqlClient.SqlConnection(Destination(db)), row = legal.CreateDataReader()
                       con.Open()
                       row.Read()
                       EvteNia.modMain.ProcessLegalRecords(row, con, New EvteNia.Status(1), New List(Of ConversionStorage.Domain.ConversionLog))
                   End Using
               End Sub)

        Assert.Equal({"2015-01234|LOT 4"}, Lines(db, "SELECT d.DocNumber, l.Notes FROM Legals l JOIN Documents d ON d.DocID = l.DocID"))
    End Sub

End Class
