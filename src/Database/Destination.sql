-- The destination records database, in its plainest form: the tables and columns that EvteNia
-- reads and writes, and the rows it expects to find. Convert creates ConversionKey, ConversionLog
-- and ConvReviewMissingDocsDB itself. Statements are separated by GO lines.
CREATE TABLE Departments ([DeptID] int IDENTITY(1,1) NOT NULL PRIMARY KEY, [DeptName] varchar(50))
GO
CREATE TABLE Instruments ([InstrumentID] int IDENTITY(1,1) NOT NULL PRIMARY KEY, [Name] varchar(50), [Code] varchar(20))
GO
CREATE TABLE DeptInstruments ([DeptID] int, [InstrumentId] int)
GO
CREATE TABLE Options ([OptionKey] varchar(50), [OptionValue] varchar(255))
GO
CREATE TABLE Documents ([DocID] int IDENTITY(1,1) NOT NULL PRIMARY KEY, [DocNumber] varchar(50), [DepartmentID] int, [RecordingDate] datetime, [DocumentDate] datetime, [CreateDateTime] datetime, [LastModDateTime] datetime, [ExpirationDate] datetime, [Consideration] decimal(18,2), [ReturnTo] varchar(100), [ReturnAdd1] varchar(100), [ReturnAdd2] varchar(100), [Notes] varchar(MAX), [Pages] int, [TitleNumber] varchar(50))
GO
CREATE TABLE DocumentInstruments ([DocID] int, [InstrumentID] int)
GO
CREATE TABLE Parties ([PartyID] int IDENTITY(1,1) NOT NULL PRIMARY KEY, [DocID] int, [PartyType] int, [PartyName] varchar(100), [SortOrder] int)
GO
CREATE TABLE PartyAddresses ([PartyAddressID] int IDENTITY(1,1) NOT NULL PRIMARY KEY, [PartyID] int, [DocID] int, [DocNumber] varchar(50), [Address1] varchar(100), [Address2] varchar(100))
GO
CREATE TABLE Cities ([CityID] int IDENTITY(1,1) NOT NULL PRIMARY KEY, [CityName] varchar(50), [CityCode] varchar(20))
GO
CREATE TABLE Subdivisions ([SubdivisionID] int IDENTITY(1,1) NOT NULL PRIMARY KEY, [SubdivisionName] varchar(100), [SubdivisionCode] varchar(20), [CityID] int)
GO
CREATE TABLE Legals ([LegalID] int IDENTITY(1,1) NOT NULL PRIMARY KEY, [DocID] int, [LegalSort] int, [CityID] int, [SubdivisionID] int, [Section] varchar(20), [Twp] varchar(20), [Rng] varchar(20), [Block] varchar(20), [Lot] varchar(20), [SurveyName] varchar(100), [AbstractNumber] int, [Page] int, [Custom1] varchar(50), [Custom2] varchar(50), [Custom3] varchar(50), [Notes] varchar(MAX))
GO
CREATE TABLE RelatedDocs ([RelatedID] int IDENTITY(1,1) NOT NULL PRIMARY KEY, [DocID] int, [RelatedDocID] int, [RelatedDocNumber] varchar(50))
GO
CREATE TABLE Images ([ImageID] int IDENTITY(1,1) NOT NULL PRIMARY KEY, [DocID] int, [PageNumber] int, [FileName] varchar(100), [RelativePath] varchar(255))
GO
CREATE TABLE Customers ([CustomerID] int IDENTITY(1,1) NOT NULL PRIMARY KEY, [CustName] varchar(50), [CustAddress1] varchar(50), [CustAddress2] varchar(50), [CustCity] varchar(50), [CustState] varchar(2), [CustZip] varchar(10), [CustPhone] varchar(50), [CustFax] varchar(50), [CustEmail] varchar(100), [CustCredit] bit, [CustDebit] bit, [CustPrintReturnLabels] bit, [ExternalID] varchar(20), [Contact] varchar(50), [Notes] varchar(MAX))
GO
CREATE TABLE AssessorNumbers ([AssessorNumberID] int IDENTITY(1,1) NOT NULL PRIMARY KEY, [DocID] int, [AssessorNumber] varchar(30))
GO
CREATE TABLE EventLogs ([EventLogID] int IDENTITY(1,1) NOT NULL PRIMARY KEY, [DocID] int, [DocNumber] varchar(50), [EventType] int, [UserID] int, [EventTime] datetime)
GO
INSERT INTO Departments (DeptName) VALUES ('RECORDER')
GO
INSERT INTO Departments (DeptName) VALUES ('LIENS')
GO
INSERT INTO Departments (DeptName) VALUES ('OLD RECORDS')
GO
INSERT INTO Departments (DeptName) VALUES ('MARRIAGE')
GO
INSERT INTO Departments (DeptName) VALUES ('MARRIAGE APPLICATIONS')
GO
INSERT INTO Options (OptionKey, OptionValue) VALUES ('resource_path', '/var/tmp/EvteNia')
GO
