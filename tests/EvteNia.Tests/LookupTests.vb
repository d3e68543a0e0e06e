Imports System.Data.Odbc

''' <summary>The look-up sections: instruments, subdivisions with their cities, and customers.</summary>
Public Class LookupTests

    <Fact>
    Public Sub InstrumentsGetDistinctNamesAndTheirDepartment()
        ' Read in DocCode, DocDesc order: QD takes "DEED" first, so WD's "DEED" gets its code;
        ' WD's second description is dropped; BUR is a filing type and TAX LIEN a lien (department 2).
        Dim source = SourceFolder("InstrumentTypes.txt", "DocCode,DocDesc" & vbLf &
                                  "WD,DEED" & vbLf & "WD,WARRANTY DEED" & vbLf & "QD,DEED" & vbLf &
                                  "BUR,BURIAL" & vbLf & "TL,TAX LIEN" & vbLf & "XX," & vbLf)
        Dim db = NewDatabase()
        RunConvert(db, source, "chkInst")

        Dim stored = Rows(db, "SELECT i.Code, i.Name, d.DeptID FROM Instruments i JOIN DeptInstruments d ON d.InstrumentId = i.InstrumentID ORDER BY i.InstrumentID").
            Rows.Cast(Of DataRow)().Select(Function(r) r(0) & "|" & r(1) & "|" & r(2))
        Assert.Equal({"BUR|BURIAL|2", "QD|DEED|1", "TL|TAX LIEN|2", "WD|DEED-WD|1", "XX|(XX)|1"}, stored)
    End Sub

    <Fact>
    Public Sub SubdivisionsGetTheirCityAndSkipTranslatedNames()
        ' The mineral survey pass stores cities (a row without one goes to "No City"); the plain
        ' pass adds the remaining names under "No City" and skips names the translation file maps.
        Dim source = SourceFolder("platms.csv", "City,SubDivName" & vbLf & "LEADVILLE,MS 100" & vbLf & ",MS 200" & vbLf,
                                  "platsubd.csv", "SubDivName" & vbLf & "MS 100" & vbLf & "OAK PARK" & vbLf & "OLD SUB" & vbLf,
                                  "SubDivTranslation.txt", "OldSubCode,NewSubCode" & vbLf & "OLD SUB,NEW SUB" & vbLf)
        Dim db = NewDatabase()
        RunConvert(db, source, "chkSubdiv")

        Assert.Equal({"MS 100|LEADVILLE", "MS 200|No City", "OAK PARK|No City"}, SubdivisionCities(db))
        Assert.Equal(2L, CLng(Scalar(db, "SELECT COUNT(*) FROM Cities")))

        ' With no mineral survey row lacking a city, the plain pass adds "No City" itself.
        source = SourceFolder("platms.csv", "City,SubDivName" & vbLf & "LEADVILLE,MS 100" & vbLf,
                              "platsubd.csv", "SubDivName" & vbLf & "OAK PARK" & vbLf,
                              "SubDivTranslation.txt", "OldSubCode,NewSubCode" & vbLf)
        db = NewDatabase()
        RunConvert(db, source, "chkSubdiv")
        Assert.Equal({"MS 100|LEADVILLE", "OAK PARK|No City"}, SubdivisionCities(db))
    End Sub

    ''' <summary>Each stored subdivision with its city's name ("name|city"), by name.</summary>
    Private Function SubdivisionCities(db As String) As IEnumerable(Of String)
        Return Rows(db, "SELECT s.SubdivisionName, c.CityName FROM Subdivisions s JOIN Cities c ON c.CityID = s.CityID ORDER BY s.SubdivisionName").
            Rows.Cast(Of DataRow)().Select(Function(r) CStr(r(0)) & "|" & CStr(r(1)))
    End Function

    <Fact>
    Public Sub InstrumentsMappingKeepsACodeWithoutANewCode()
        ' Nothing else reads this table name.
        EvteNia.modMain.instrumentsMappingTable = "instmap.csv"
        Dim source = SourceFolder("instmap.csv", "OldCode,NewCode" & vbLf & "WDEED,WD" & vbLf & "QDEED," & vbLf)
        Using con As New OdbcConnection(TextSource(source))
            con.Open()
            Dim map = EvteNia.modMain.loadInstrumentsMappingFile(New OdbcCommand With {.Connection = con}, New OdbcDataAdapter)
            Assert.Equal({"WDEED|WD", "QDEED|"}, map.Select(Function(p) p.Key & "|" & p.Value))
        End Using
    End Sub

    <Fact>
    Public Sub CustomersAreCleanedAndStored()
        Dim saved = EvteNia.modMain.customersTable
        EvteNia.modMain.customersTable = "customers.csv"
        Try
            Dim source = SourceFolder("customers.csv",
                                      "Name,Address1,Address2,City,State,Zip,Phone,Fax,EMail,Contact,CreditCustomer,DebitCustomer,CustomerCode" & vbLf &
                                      "ACME  TITLE,1 Main St,,Leadville,CO,80461,555-1234,,a@acme.com,Jo,Y,Y,AC1" & vbLf)
            Dim db = NewDatabase()
            RunConvert(db, source, "chkCust")

            Dim row = Rows(db, "SELECT CustName, CustAddress1, CustAddress2, CustCity, CustState, CustZip, CustEmail, Contact, ExternalID, CustCredit, CustDebit FROM Customers").Rows.Cast(Of DataRow)().Single()
            Assert.Equal({"ACME TITLE", "1 Main St", "", "Leadville", "CO", "80461", "a@acme.com", "Jo", "AC1"}, row.ItemArray.Take(9).Select(Function(v) CStr(v)))
            Assert.True(Convert.ToBoolean(row("CustCredit")))
            Assert.True(Convert.ToBoolean(row("CustDebit")))
            ' The folded name is logged, and nothing is logged as an exception.
            Assert.Equal("ACME  TITLE", Scalar(db, "SELECT OriginalValue FROM ConversionLog WHERE ConversionSection = @p0 AND NewValue = @p1", "Customers", "ACME TITLE"))
            Assert.Equal(0L, CLng(Scalar(db, "SELECT COUNT(*) FROM ConversionLog WHERE Type = @p0", "Exception")))
        Finally
            EvteNia.modMain.customersTable = saved
        End Try
    End Sub
End Class
