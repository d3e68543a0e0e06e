' Holds the settings that the modMain conversion code shares: department names, source table file
' names, record keys, and the source column names that get spliced into queries, plus private
' counters and last-seen values that persist between calls. ConvertInstruments reads the distinct
' instrument code and description pairs from the instruments table. It uses OLE DB or ODBC
' depending on frmMain.radDb and hands each row to ProcessInstruments, along with the destination
' SQL Server connection and a Status built from the row count. Before reading, it empties the
' private instrument lists and rebuilds filingDocTypeList, so both reflect only the current run.
' Option Strict Off is what lets that method call members on its Object-typed command and adapter
' through late binding.
Option Strict Off
Option Explicit On

Imports System
Imports System.Data.SqlClient
Imports System.Collections.Generic

Partial Module modMain

    ' Set this flag to true if source data is in text files
    ' false if source db is Access
    Public Const USE_SOURCE_TEXT_FILE As Boolean = True
    ''' <summary>
    ''' Both flags are Const, so they are fixed at compile time, and they are set as opposites.
    ''' ConvertInstruments does not consult either of them; it picks its provider from frmMain.radDb
    ''' at run time.
    ''' </summary>
    Public Const USE_SOURCE_DATABASE As Boolean = False

    Public Const DATE_FORMAT As String = ""
    Public Const DATE_TIME_FORMAT As String = ""
    ''' <summary>
    ''' This is a .NET custom format: hh is the 12-hour clock, "/" and ":" are the culture's
    ''' separators, and the trailing t is only the first letter of the AM/PM designator, with no
    ''' space before it. For example, a time of 15:05:09 renders its time part as "03:05:09P".
    ''' </summary>
    Public Const DATE_FORMAT_TIME1 As String = "MM/dd/yyyy hh:mm:sst"
    Public Const LAND_DEPT_NAME As String = "RECORDER"
    Public Const MARRIAGE_DEPT_NAME As String = "MARRIAGE"
    Public Const MARRIAGE_APP_DEPT_NAME As String = "MARRIAGE APPLICATIONS"
    Public Const UCC_DEPT_NAME As String = "UCC"
    Public Const VITALS_DEPT_NAME As String = "VITALS"
    Public Const BIRTH_DEPT_NAME As String = "BIRTH"
    Public Const DEATH_DEPT_NAME As String = "DEATH"
    Public Const MILITART_DISCH_DEPT_NAME As String = "MILITARY DISCHARGE"
    Public Const BRANDS_DEPT_NAME As String = "BRANDS"

    Public Const DOCUMENT_DEFAULT_DEPT_NAME As String = ""

    Public bImageFileSplitFailed As Boolean = False
    ''' <summary>
    ''' DateValue parses with the current culture, but "01/01/1800" reads the same in month-first
    ''' and day-first orders, so the result does not depend on the machine's regional settings.
    ''' </summary>
    Public DEFAULT_DATE As Date = DateValue("01/01/1800")
    ''' <summary>
    ''' DateValue keeps only the date part, so this default-date-time equals DEFAULT_DATE, with its
    ''' time at midnight.
    ''' </summary>
    Public DEFAULT_DATE_TIME As Date = DateValue("01/01/1800")

    ''' <summary>
    ''' ConvertInstruments splices this name directly after FROM with no brackets or quoting. The
    ''' source provider must therefore accept it exactly as written, including the dot and the
    ''' extension.
    ''' </summary>
    Public instrumentsTable As String = "InstrumentTypes.txt"
    Public instrumentsMappingTable As String = ""
    Public customersTable As String = ""
    ''' <summary>
    ''' ConvertInstruments replaces this with a new four-entry list on every call. Anything added
    ''' between calls is lost, and any code still holding the old list reference keeps the old
    ''' contents.
    ''' </summary>
    Public filingDocTypeList As List(Of String) = New List(Of String)
    ''' <summary>
    ''' Starts empty. A Dictionary built with the default comparer matches keys by exact,
    ''' case-sensitive string equality, and adding a key that is already present throws.
    ''' </summary>
    Public SubDivTranslationMap As Dictionary(Of String, String) = New Dictionary(Of String, String)

    ''' <summary>
    ''' Each *_KEY string is followed by the source file name or names that belong to it.
    ''' </summary>
    Public BURIAL_KEY As String = "Burial"
    Public burialTable As String = "burial.csv"

    Public DEED_KEY As String = "Deed"
    Public deedDocumentsTable As String = "deeds.csv"
    Public deedNamesTable As String = "names.csv"

    ''' <summary>
    ''' The same text "DD-214" also appears in filingDocTypeList and in militaryInstrumentTypeCode,
    ''' so changing one without the others leaves them out of step.
    ''' </summary>
    Public DD_214_KEY As String = "DD-214"
    Public dd214DocumentsTable As String = "dd214.csv"

    ' Plat tables
    Public platDocumentsTable As String = "platindx.csv"
    ''' <summary>
    ''' These plat files are listed ahead of PLAT_KEY, whereas the other groups put their key first.
    ''' </summary>
    Public platSubdivisionsTable As String = "platsubd.csv"
    Public platMineralSurveySubdivisionsTable As String = "platms.csv"
    Public platsSecTwnRngTable As String = "platsect.csv"
    Public cornerLegalTable As String = "corner.csv"
    Public PLAT_KEY As String = "Plat"

    ''' <summary>
    ''' These scan-file keys have no table names paired with them in this module.
    ''' </summary>
    Public SCANFILE_REC_DOC_KEY As String = "ScanFileRecDoc"
    Public SCANFILE_FILED_DOC_KEY As String = "ScanFileFiledDoc"
    Public SCANFILE_PLAT_KEY As String = "ScanFilePlat"

    Public LIS_PENDEN_KEY As String = "Lis Penden"
    Public LIS_PENDEN_DEFAULT_TYPE As String = "LP" 'Should match what is in the instrument data
    Public lisPendenDocumentsTable As String = "lispend.csv"
    Public lisPendenNamesTable As String = "lpnames.csv"

    Public POA_KEY As String = "POA"
    Public poaDocumentsTable As String = "poatty.csv"
    Public poaNamesTable As String = "poanames.csv"
    Public POA_DEFAULT_TYPE As String = "POA" 'Should match what is in the instrument data

    Public LIEN_KEY As String = "Lien"
    Public LIEN_DEFAULT_TYPE As String = "MILN" 'Should match what is in the instrument data
    Public lienDocumentsTable As String = "master.csv"
    Public lienNamesTable As String = "lnnames.csv"
    Public lienEntriesTable As String = "entry.csv"

    Public FBN_KEY As String = "FBN"
    Public fbnDocumentsTable As String = "ficname.csv"
    Public fbnNamesTable As String = "names2.csv"

    Public memoTable As String = "scmemos.csv"

    Public subDivTransTable As String = "SubDivTranslation.txt"
    Public granteesTable As String = ""
    Public partiesTable As String = ""
    Public legalsTable As String = ""
    Public parcelsTable As String = ""

    Public imagesTable As String = "ImageData.txt"
    Public marriageImagesTable As String = ""
    Public marriageAppsImagesTable As String = ""
    Public birthImagesTable As String = ""
    Public deathImagesTable As String = ""
    Public marriageLicensesTable As String = ""
    Public marriageBrideTable As String = ""
    Public marriageGroomTable As String = ""
    ''' <summary>
    ''' Unlike the .csv and .txt names around them, these two carry no file extension.
    ''' </summary>
    Public birthTable As String = "BirthRecords"
    Public deathTable As String = "DeathRecords"
    Public brandsTable As String = ""
    Public militaryDischargeTable As String = ""
    Public titlesTable As String = ""
    Public historicalIndexTable As String = ""

    ''' <summary>
    ''' These are declared without As, so under Option Strict Off they are Object fields holding
    ''' strings. They concatenate into ConvertInstruments' SQL through late-bound &amp; just as
    ''' String fields would.
    ''' </summary>
    Public instrumentCodeField = "DocCode"
    Public instrumentNameField = "DocDesc"
    ''' <summary>
    ''' Both lists are private to the module and are cleared at the start of each ConvertInstruments
    ''' call, so entries from an earlier source do not carry over.
    ''' </summary>
    Private instrumentCodeList As List(Of String) = New List(Of String)
    Private instrumentNameList As List(Of String) = New List(Of String)

    Public cityNameField As String = "City"
    Public subdivNameField As String = "SubDivName"
    Public subdivCodeField As String = ""
    Public subdivDescField As String = ""

    ' Default to 1/1/1800
    Public defaultRecordDate As String = "1/1/1800"

    ''' <summary>
    ''' sDocNumberField, sDocLinkKeyField, sPartyDocKeyField, sImageDocumentNumField and
    ''' militaryDocNumField all hold "DocNum", so a renamed document number column in the source
    ''' needs each of them updated.
    ''' </summary>
    Public sDocNumberField As String = "DocNum"
    Public sOrigDocNumberField As String = "OriginalDocNum"
    Public sReleasingDocNumberField As String = "ReleasingDocNum"

    Public sDocLinkKeyField As String = "DocNum"
    Public filedDateField As String = "FileDate"
    Public recordTimeField As String = "FileTime"
    Public recordTimeAorP As String = ""
    Public documentDateField As String = "InstrumentDate"
    ''' <summary>
    ''' docInstNameField, docInstDescField and instrumentNameField all hold "DocDesc".
    ''' </summary>
    Public docInstNameField As String = "DocDesc"
    Public docInstCodeField As String = "DocType"
    Public docInstDescField As String = "DocDesc"
    Public deedModuleField As String = "Module"
    Public docBookPageField As String = "BookPage"
    Public platVBookPageField As String = "VBookPage"
    Public docBookField As String = "Book"
    Public docPageField As String = "Page"
    Public docVolField As String = ""
    Public lienDateField As String = "LienDate"
    Public satisfactionDateField As String = "SatisfactionDate"
    Public releaseDateField As String = "ReleaseDate"
    Public pagesField As String = ""
    Public createByField As String = ""
    Public createDateTimeField As String = ""
    Public modifiedDateTimeField As String = ""
    Public feeField As String = ""
    Public considerationField As String = "ConsiderationAmount"
    Public mortgageAmountField As String = ""
    ''' <summary>
    ''' Declared without As, so this is an Object field holding an empty string.
    ''' </summary>
    Public docCustomerIdField = ""
    Public receiveFromField As String = ""
    Public returnToField As String = ""
    Public returnAdd1Field As String = ""
    Public returnAdd2Field As String = ""
    Public returnAdd3Field As String = ""
    Public returnCityField As String = ""
    Public returnStateField As String = ""
    Public returnZipField As String = ""
    Public returnDateField As String = ""
    Public docNotesField As String = "Notes"
    Public docNote1Field As String = ""
    Public docNote2Field As String = ""
    Public docNote3Field As String = ""
    Public docInternalNoteField As String = ""
    Public uccDescField As String = ""
    Public fileNumberField As String = ""
    Public docTitleNumberField As String = ""
    Public releasedByField As String = ""
    Public expirationDateField As String = "ExpirationDate"
    Public validatedDateField As String = ""
    Public voidField As String = ""
    Public eRecordedField As String = ""
    ''' <summary>
    ''' Of the party name settings, only the name type and the three name-part columns carry values;
    ''' the party, grantor and grantee column names below are blank.
    ''' </summary>
    Public sNameTypeField As String = "NameType"
    Public sLastNameField As String = "LastName"
    Public sFirstNameField As String = "FirstName"
    Public sMiddleNameField As String = "MiddleName"
    Public sPartyDocKeyField As String = "DocNum"
    Public sPartyTypeField As String = ""
    Public sPartyNameField As String = ""
    Public sPartySortField As String = ""
    ' Assume grantors first
    Public sGrantorType As String = ""
    Public sGrantorNameField As String = ""
    Public sGrantorAddress1Field As String = ""
    Public sGrantorAddress2Field As String = ""
    Public sGrantorAddress3Field As String = ""
    Public sGrantorCityField As String = ""
    Public sGrantorStateField As String = ""
    Public sGrantorZipField As String = ""
    ' Assume grantees
    Public sGranteeType As String = ""
    Public sGranteeNameField As String = ""
    Public sGranteeAddress1Field As String = ""
    Public sGranteeAddress2Field As String = ""
    Public sGranteeAddress3Field As String = ""
    Public sGranteeCityField As String = ""
    Public sGranteeStateField As String = ""
    Public sGranteeZipField As String = ""

    ''' <summary>
    ''' These three plat column names are set, while most of the legal and related-document columns
    ''' below are left blank.
    ''' </summary>
    Public platHesNumField As String = "HESNum"
    Public platRoadField As String = "Road"
    Public platCemeteryField As String = "Cemetery"

    Public legalDocKeyField As String = "" 'Or Index for cross-reference
    Public legalCityField As String = "City"
    Public legalSubdivisionField As String = "SubDiv"
    Public legalBlockField As String = ""
    Public legalLotField As String = ""
    ''' <summary>
    ''' Township, range and section are the only legal-description columns besides city, subdivision
    ''' and remarks that carry names here.
    ''' </summary>
    Public legalTwpField As String = "Township"
    Public legalRgeField As String = "Range"
    Public legalSecField As String = "Section"
    Public legalNotesField As String = "LegalRemarks"
    Public legal1Field As String = ""
    Public legal2Field As String = ""
    Public legal3Field As String = ""
    Public legalPageField As String = ""
    Public legalAbstractNumberField As String = ""
    Public legalParcelNumberField As String = ""
    Public legalSurveyNameField As String = ""
    Public legalSortOrderField As String = ""

    Public relatedDocKeyField As String = ""
    Public relatedDocYearField As String = ""
    Public relatedDocNumField As String = ""
    Public relatedBook1Field As String = ""
    Public relatedPage1Field As String = ""
    Public relatedVolField As String = ""

    ''' <summary>
    ''' A module-level Dim is Private, so these counters are visible to every part of the partial
    ''' module but not outside it. Because module fields are shared, they keep their values for the
    ''' life of the application rather than per call.
    ''' </summary>
    Dim filesProcessed As Integer = 0
    Dim totalFileCount As Integer = 0

    Public sImageDocumentNumField As String = "DocNum"
    Public sImageBookField As String = ""
    Public sImagePageField As String = ""
    Public sImagelocationField As String = "ImageSubPath"
    Public sImageFileField As String = "ImageFiles"
    Public sImagePageNumberField As String = ""

    ''' <summary>
    ''' These folder names are relative and contain spaces, so they are meant to be joined to a base
    ''' path rather than used alone.
    ''' </summary>
    Public realPropertySourceImageFolder As String = "Real Property"
    Public birthSourceImageFolder As String = "Births Index"
    Public brandsSourceImageFolder As String = "Brands"
    ''' <summary>
    ''' The trailing backslash means a file name can be appended directly to form a path under this
    ''' folder.
    ''' </summary>
    Public brandsDestFolder As String = "MB\"
    Public deathSourceImageFolder As String = "Deaths Index"
    Public marriagesSourceImageFolder As String = "Marriages"
    Public militarySourceImageFolder As String = "Military"

    ''' <summary>
    ''' Every entry from here through the end of the brands group is blank; only the military group
    ''' further down carries column names.
    ''' </summary>
    Public marriageLicenseNumberField As String = ""
    Public marriageCertificateNumberField As String = ""
    Public marriageAppDateField As String = ""
    Public marriageAppTimeField As String = ""
    Public marriageDocTypeField As String = ""
    Public marriageDocTypeNameField As String = ""


    Public marriageDateField As String = ""
    Public marriageStatusField As String = ""
    Public marriageCeremonyCityField As String = ""
    Public marriageCeremonyCountyField As String = ""
    Public marriageCeremonyStateField As String = ""
    Public marriageReturnedDateField As String = ""
    Public marriageRetunedByField As String = ""
    Public marriageRetunedByTitleField As String = ""
    Public marriageResidenceStreetField As String = ""
    Public marriageResidenceCityField As String = ""
    Public marriageResidenceStateField As String = ""
    Public marriageResidenceZipField As String = ""
    Public marriageIssuedDateField As String = ""
    Public marriageIssuedByField As String = ""
    Public marriageIssuedByCountyField As String = ""
    Public marriageIssuedByTitleField As String = ""
    Public marriageLocationField As String = ""
    Public marriageRecordedDateField As String = ""
    Public marriageRecordedByField As String = ""
    Public marriageRecordedByTitleField As String = ""
    Public marriageMailtoStreetField As String = ""
    Public marriageMailToCityField As String = ""
    Public marriageMailToStateField As String = ""
    Public marriageMailToZipField As String = ""
    Public marriagePerformedByField As String = ""
    Public marriageTypeField As String = ""
    Public marriageFiveDayWaiverField As String = ""
    Public marriageHadCouncelingField As String = ""
    Public marriageAreApplicantsRelatedField As String = ""
    Public marriageHowRelatedField As String = ""

    Public marriageDocRecordDateField As String = ""
    Public marriageDocReturnToField As String = ""
    Public marriageDocReceivedFromField As String = ""
    Public marriageDocBookField As String = ""
    Public marriageDocPageField As String = ""
    Public marriageDocVolField As String = ""
    Public marriageDocPagesField As String = ""
    Public marriageDocNotesField As String = ""

    Public marriagePartyFullNameField As String = ""
    Public marriagePartyFirstNameField As String = ""
    Public marriagePartyMiddleNameField As String = ""
    Public marriagePartyLastNameField As String = ""
    Public marriagePartySuffixNameField As String = ""
    Public marriagePartyAltFirstNameField As String = ""
    Public marriagePartyAltMiddleNameField As String = ""
    Public marriagePartyAltLastNameField As String = ""
    Public marriagePartySSNField As String = ""
    Public marriagePartyProofTypeIDField As String = ""
    Public marriagePartyProofDescriptionField As String = ""
    Public marriagePartyRaceIDField As String = ""
    Public marriagePartyDOBField As String = ""
    Public marriagePartyBirthNameField As String = ""
    Public marriagePartyMaidenNameField As String = ""
    Public marriagePartyBirthStateCountryField As String = ""
    Public marriagePartyBirthplaceField As String = ""
    Public marriagePartyMarriageCountField As String = ""
    Public marriagePartyPrevMarriageLocationField As String = ""
    Public marriagePartyDateEndedField As String = ""
    Public marriagePartyApproximateEndDateField As String = ""
    Public marriagePartyEndReasonIDField As String = ""
    Public marriagePartyStreetField As String = ""
    Public marriagePartyCityField As String = ""
    Public marriagePartyStateField As String = ""
    Public marriagePartyZipField As String = ""
    Public marriagePartyResidenceCountyField As String = ""
    Public marriagePartyCollegeField As String = ""
    Public marriagePartyEducationField As String = ""
    Public marriagePartyHasFelonyConvictionField As String = ""
    Public marriagePartyFelonyLocationField As String = ""
    Public marriagePartyCourtTypeField As String = ""
    Public marriagePartyPreviousPartnerField As String = ""
    Public marriagePartyClassificationField As String = ""
    Public marriagePartyGenderField As String = ""
    Public marriagePartyProofAgeField As String = ""
    Public marriagePartyRelatedToApplicantField As String = ""
    Public marriagePartyDelinquentSupportField As String = ""
    Public marriagePartyDivorcedLast30Field As String = ""
    Public marriagePartyEmailAddressField As String = ""
    Public marriagePartyTelephoneField As String = ""
    Public marriagePartyBirthCountyField As String = ""
    Public marriagePartyBirthCityField As String = ""

    Public marriagePartyEitherMarriedField As String = ""
    Public marriagePartyVoluntaryContributionField As String = ""
    Public marriagePartyOtherMarriedField As String = ""
    Public marriagePartyIsFirstMarriageField As String = ""

    Public marriagePartyMotherFullNameField As String = ""
    Public marriagePartyMotherFirstNameField As String = ""
    Public marriagePartyMotherMiddleNameField As String = ""
    Public marriagePartyMotherLastNameField As String = ""
    Public marriagePartyMotherMaidenNameField As String = ""
    Public marriagePartyMotherPOBField As String = ""
    Public marriagePartyMotherLocationField As String = ""
    Public marriagePartyMotherAddressField As String = ""
    Public marriagePartyMotherCityField As String = ""
    Public marriagePartyMotherStateField As String = ""
    Public marriagePartyMotherZipField As String = ""
    Public marriagePartyFatherFullNameField As String = ""
    Public marriagePartyFatherFirstNameField As String = ""
    Public marriagePartyFatherMiddleNameField As String = ""
    Public marriagePartyFatherLastNameField As String = ""
    Public marriagePartyFatherMaidenNameField As String = ""
    Public marriagePartyFatherPOBField As String = ""
    Public marriagePartyFatherLocationField As String = ""
    Public marriagePartyFatherAddressField As String = ""
    Public marriagePartyFatherCityField As String = ""
    Public marriagePartyFatherStateField As String = ""
    Public marriagePartyFatherZipField As String = ""

    Public marriageParty2FullNameField As String = ""
    Public marriageParty2FirstNameField As String = ""
    Public marriageParty2MiddleNameField As String = ""
    Public marriageParty2LastNameField As String = ""
    Public marriageParty2SuffixNameField As String = ""
    Public marriageParty2AltFirstNameField As String = ""
    Public marriageParty2AltMiddleNameField As String = ""
    Public marriageParty2AltLastNameField As String = ""
    Public marriageParty2SSNField As String = ""
    Public marriageParty2ProofTypeIDField As String = ""
    Public marriageParty2ProofDescriptionField As String = ""
    Public marriageParty2RaceIDField As String = ""
    Public marriageParty2DOBField As String = ""
    Public marriageParty2BirthNameField As String = ""
    Public marriageParty2MaidenNameField As String = ""
    Public marriageParty2StateCountryField As String = ""
    Public marriageParty2BirthplaceField As String = ""
    Public marriageParty2MarriageCountField As String = ""
    Public marriageParty2PrevMarriageLocationField As String = ""
    Public marriageParty2DateEndedField As String = ""
    Public marriageParty2ApproximateEndDateField As String = ""
    Public marriageParty2EndReasonIDField As String = ""
    Public marriageParty2StreetField As String = ""
    Public marriageParty2CityField As String = ""
    Public marriageParty2StateField As String = ""
    Public marriageParty2ZipField As String = ""
    Public marriageParty2ResidenceCountyField As String = ""
    Public marriageParty2CollegeField As String = ""
    Public marriageParty2EducationField As String = ""
    Public MarriageParty2HasFelonyConvictionField As String = ""
    Public MarriageParty2FelonyLocationField As String = ""
    Public MarriageParty2CourtTypeField As String = ""
    Public marriageParty2PreviousPartnerField As String = ""
    Public marriageParty2ClassificationField As String = ""
    Public marriageParty2GenderField As String = ""
    Public marriageParty2ProofAgeField As String = ""
    Public marriageParty2RelatedToApplicantField As String = ""
    Public marriageParty2DelinquentSupportField As String = ""
    Public marriageParty2DivorcedLast30Field As String = ""
    Public marriageParty2EmailAddressField As String = ""
    Public marriageParty2TelephoneField As String = ""
    Public marriageParty2BirthCountyField As String = ""
    Public marriageParty2BirthCityField As String = ""

    Public marriageParty2EitherMarriedField As String = ""
    Public marriageParty2VoluntaryContributionField As String = ""
    Public marriageParty2OtherMarriedField As String = ""
    Public marriageParty2IsFirstMarriageField As String = ""

    Public marriageParty2MotherFullNameField As String = ""
    Public marriageParty2MotherFirstNameField As String = ""
    Public marriageParty2MotherMiddleNameField As String = ""
    Public marriageParty2MotherLastNameField As String = ""
    Public marriageParty2MotherMaidenNameField As String = ""
    Public marriageParty2MotherPOBField As String = ""
    Public marriageParty2MotherLocationField As String = ""
    Public marriageParty2MotherAddressField As String = ""
    Public marriageParty2MotherCityField As String = ""
    Public marriageParty2MotherStateField As String = ""
    Public marriageParty2MotherZipField As String = ""
    Public marriageParty2FatherFullNameField As String = ""
    Public marriageParty2FatherFirstNameField As String = ""
    Public marriageParty2FatherMiddleNameField As String = ""
    Public marriageParty2FatherLastNameField As String = ""
    Public marriageParty2FatherMaidenNameField As String = ""
    Public marriageParty2FatherPOBField As String = ""
    Public marriageParty2FatherLocationField As String = ""
    Public marriageParty2FatherAddressField As String = ""
    Public marriageParty2FatherCityField As String = ""
    Public marriageParty2FatherStateField As String = ""
    Public marriageParty2FatherZipField As String = ""
    Public marriageWitness1NameField As String = ""
    Public marriageWitness1FirstNameField As String = ""
    Public marriageWitness1LastNameField As String = ""
    Public marriageWitness1AddressField As String = ""
    Public marriageWitness1CityField As String = ""
    Public marriageWitness1CountyField As String = ""
    Public marriageWitness1StateField As String = ""
    Public marriageWitness1ZipField As String = ""
    Public marriageWitness1PhoneField As String = ""
    Public marriageWitness2NameField As String = ""
    Public marriageWitness2FirstNameField As String = ""
    Public marriageWitness2LastNameField As String = ""
    Public marriageWitness2AddressField As String = ""
    Public marriageWitness2CityField As String = ""
    Public marriageWitness2CountyField As String = ""
    Public marriageWitness2StateField As String = ""
    Public marriageWitness2ZipField As String = ""
    Public marriageWitness2PhoneField As String = ""
    Public marriageOfficientNameField As String = ""
    Public marriageOfficientFirstNameField As String = ""
    Public marriageOfficientLastNameField As String = ""
    Public marriageOfficientTitleField As String = ""
    Public marriageOfficientAddressField As String = ""
    Public marriageOfficientCityField As String = ""
    Public marriageOfficientCountyField As String = ""
    Public marriageOfficientStateField As String = ""
    Public marriageOfficientZipField As String = ""
    Public marriageOfficientCredentialsField As String = ""
    Public marriageOfficientPhoneField As String = ""

    Public sHIListingNameFromField As String = ""
    Public sHIListingNameToField As String = ""
    Public sHIImagePathField As String = ""
    Public sHIFileNameField As String = ""
    Public sHIPageNumberField As String = ""
    Public sHIParentField As String = ""

    Public birthKeyField As String = ""
    Public birthLastNameField As String = ""
    Public birthFirstNameField As String = ""
    Public birthMiddleNameField As String = ""
    Public birthDOBField As String = ""
    Public birthDODField As String = ""
    Public birthFatherNameField As String = ""
    Public birthMotherNameField As String = ""
    Public birthSexField As String = ""
    Public birthPrintCountField As String = ""
    Public birthStolenField As String = ""
    Public birthImageFlagField As String = ""
    Public birthCertNumField As String = ""
    Public birthCountyField As String = ""
    Public birthCityField As String = ""
    Public birthAlertField As String = ""
    Public birthAlertMsgField As String = ""
    Public birthRaceField As String = ""
    Public birthAmendmentField As String = ""
    Public birthImageKeyField As String = ""
    Public birthRecNumField As String = ""
    Public birthDateEnteredField As String = ""


    Public birthDocTypeField As String = ""
    Public birthDocBookField As String = ""
    Public birthDocPageField As String = ""
    Public birthDocVolCertField As String = ""
    Public birthDocFileNumberField As String = ""
    Public birthDocReturnDateField As String = ""
    Public birthDocReturnToField As String = ""
    Public birthDocReturnAddress1Field As String = ""
    Public birthDocReturnAddress2Field As String = ""
    Public birthDocReturnCityField As String = ""
    Public birthDocReturnStateField As String = ""
    Public birthDocReturnZipField As String = ""
    Public birthDocReceivedFromField As String = ""
    Public birthDocPagesField As String = ""
    Public birthDocCommentsField As String = ""

    Public deathLastNameField As String = ""
    Public deathFirstNameField As String = ""
    Public deathMiddleNameField As String = ""
    Public deathSexField As String = ""
    Public deathRaceField As String = ""
    Public deathFatherNameField As String = ""
    Public deathMotherNameField As String = ""
    Public deathImageKeyField As String = ""
    Public deathAmendmentField As String = ""
    Public deathDODField As String = ""
    Public deathSSNField As String = ""
    Public deathDOBField As String = ""
    Public deathCertNumField As String = ""
    Public deathFullNameField As String = ""
    Public deathImageFlgField As String = ""
    Public deathDisinterDateField As String = ""
    Public deathImageFlg2Field As String = ""
    Public deathImageKey2Field As String = ""
    Public deathYearsField As String = ""
    Public deathMonthsField As String = ""
    Public deathHrsField As String = ""
    Public deathMinsField As String = ""
    Public deathCityField As String = ""
    Public deathPlaceField As String = ""
    Public deathCountyField As String = ""
    Public deathCemeteryField As String = ""
    Public deathPlotField As String = ""
    Public deathOccupationField As String = ""
    Public deathAddressField As String = ""
    Public deathInformantField As String = ""
    Public deathMaidenNameField As String = ""

    Public deathDocNumField As String = ""
    Public deathRecDateField As String = ""
    Public deathDocTypeField As String = ""
    Public deathDocBookField As String = ""
    Public deathDocPageField As String = ""
    Public deathDocVolCertField As String = ""
    Public deathDocFileNumberField As String = ""
    Public deathDocReturnDateField As String = ""
    Public deathDocReturnToField As String = ""
    Public deathDocReturnAddress1Field As String = ""
    Public deathDocReturnAddress2Field As String = ""
    Public deathDocReturnCityField As String = ""
    Public deathDocReturnStateField As String = ""
    Public deathDocReturnZipField As String = ""
    Public deathDocReceivedFromField As String = ""
    Public deathDocPagesField As String = ""
    Public deathCommentsField As String = ""

    Public brandsDocNumField As String = ""
    Public brandsIdField As String = ""
    Public brandsInstrumentTypeName As String = ""
    Public brandsSourceFolder As String = ""
    ''' <summary>
    ''' Declared without As, so this is an Object field, unlike its String neighbors.
    ''' </summary>
    Public brandsFileDateField = ""
    Public brandsBookField As String = ""
    Public brandsPageField As String = ""
    Public brandsVolCertField As String = ""
    Public brandsPagesField As String = ""
    Public brandsDocumentDateField As String = ""
    Public brandsValidationDateField As String = ""
    Public brandsOwnerNameField As String = ""
    Public brandsReturnToField As String = ""
    Public brandsReturnAdd1Field As String = ""
    Public brandsReturnAdd2Field As String = ""
    Public brandsReturnAdd3Field As String = ""
    Public brandsReturnCityField As String = ""
    Public brandsReturnStateField As String = ""
    Public brandsReturnZipField As String = ""
    Public brandsReturnDateField As String = ""
    Public brandsFeeField As String = ""
    Public brandsPhoneField As String = ""
    Public brandsEmailField As String = ""
    Public brandsAgentNameField As String = ""
    Public brandsCommentsField As String = ""

    Public brandsCustomFieldGroupName As String = ""
    Public brandsBrandNameField As String = ""
    Public brandsNameCustomFieldName As String = ""
    Public brandsLetterFieldName As String = ""
    Public brandsLetterCustomFieldName As String = ""
    Public brandsNumbersFieldName As String = ""
    Public brandsNumberCustomFieldName As String = ""
    Public brandsCharacterFieldName As String = ""
    Public brandsCharacterCustomFieldName As String = ""
    Public brandsRanchFieldName As String = ""
    Public brandsRanchCustomFieldName As String = ""
    Public brandsTransferredToFieldName As String = ""
    Public brandsTransferredToCustomFieldName As String = ""
    Public brandsTransferredFromFieldName As String = ""
    Public brandsTransferredFromCustomFieldName As String = ""
    Public brandsFileDateCustomFieldName As String = ""
    Public brandsTransferDateField As String = ""
    Public brandsTransferDateCustomField As String = ""
    Public brandsAnimalTypeField As String = ""
    Public brandsAnimalTypeCustomField As String = ""
    Public brandsAnimalSexField As String = ""
    Public brandsAnimalSexCustomField As String = ""
    Public brandsEarMarkField As String = ""
    Public brandsEarMarkCustomField As String = ""
    Public brandsSide1Field As String = ""
    Public brandsSide1CustomField As String = ""
    Public brandsSide2Field As String = ""
    Public brandsSide2CustomField As String = ""
    Public brandsLocation1FieldName As String = ""
    Public brandsLocation1CustomFieldName As String = ""
    Public brandsLocation2FieldName As String = ""
    Public brandsLocation2CustomFieldName As String = ""

    ''' <summary>
    ''' This is the one record-type group after the real-property settings whose column names are
    ''' populated.
    ''' </summary>
    Public militaryDocNumField As String = "DocNum"
    Public militaryImageKeyField As String = "ImageKey"
    Public militaryInstrumentTypeName As String = ""
    ''' <summary>
    ''' This matches DD_214_KEY and one of the codes that ConvertInstruments puts into
    ''' filingDocTypeList.
    ''' </summary>
    Public militaryInstrumentTypeCode As String = "DD-214"
    Public militarySourceFolder As String = ""
    Public militaryVolCertField As String = ""
    Public militaryPagesField As String = ""
    Public militaryBranchField As String = "MilitaryBranch"
    Public militaryDischargeDateField As String = "DischargeDate"
    Public militaryCommentsField As String = "Notes"
    Public militaryDateOfBirthField As String = "DOB"
    Public militaryValidationDateField As String = ""
    Public militaryVeteranFullNameField As String = ""
    Public militaryVeteranLastNameField As String = "LastName"
    Public militaryVeteranFirstNameField As String = "FirstName"
    Public militaryVeteranMiddleNameField As String = "MiddleName"
    Public militarySSNField As String = "SSN"
    Public militaryServiceNumberField As String = "ServiceNumber"
    Public militaryDischargeTypeField As String = "DischargeType"
    Public militaryReturnToField As String = ""
    Public militaryReturnAdd1Field As String = ""
    Public militaryReturnAdd2Field As String = ""
    Public militaryReturnAdd3Field As String = ""
    Public militaryReturnCityField As String = ""
    Public militaryReturnStateField As String = ""
    Public militaryReturnZipField As String = ""
    Public militaryReturnDateField As String = ""
    Public militaryFeeField As String = ""

    ''' <summary>
    ''' These last-seen values are private and module-level, so they survive from one call to the
    ''' next. The three string ones lack As and are therefore Object fields.
    ''' </summary>
    Dim sLastImageFile = ""

    Dim sLastDocNum = ""
    Dim sLastBusName = ""
    Dim iLastDocID As Integer = 0

    ''' <summary>
    ''' A private running count that, like the others, persists between calls.
    ''' </summary>
    Dim docRecCount As Integer = 0

    ''' <summary>
    ''' The caller must pass an open conSrc whose type matches the provider that frmMain.radDb
    ''' selects: an OleDbConnection when it is checked, an OdbcConnection otherwise. Because the
    ''' Connection assignment is late-bound, a mismatch fails only at run time. sqlDestConnection is
    ''' not queried here; it is passed on unchanged to ProcessInstruments for each row.
    ''' </summary>
    Public Sub ConvertInstruments(ByVal conSrc As Object, ByVal sqlDestConnection As SqlClient.SqlConnection)

        Dim cmd As SqlClient.SqlCommand
        Dim sSQL As String
        Dim rsOleDb As OleDb.OleDbDataReader
        Dim rsODBC As Odbc.OdbcDataReader
        ' The DataTable is filled only so that its row count can size the Status display; the rows
        ' themselves are read again through a data reader.
        Dim dtInstr As New DataTable

        ' Get the actual type based on the database type
        Dim tableName As String = String.Empty
        ' These are typed as Object so one code path can hold either provider's command and
        ' adapter. Every later member call on them is resolved by late binding.
        Dim cmdCopy As Object
        Dim daCopy As Object
        ' This check is made again before reading. Both checks must give the same answer, because
        ' the reader type chosen there has to match the command created here.
        If frmMain.radDb.Checked Then
            cmdCopy = (New OleDb.OleDbCommand)
            daCopy = (New OleDb.OleDbDataAdapter)
        Else
            cmdCopy = (New Odbc.OdbcCommand)
            daCopy = (New Odbc.OdbcDataAdapter)
        End If

        ' With the default settings this resolves to "InstrumentTypes.txt".
        tableName = instrumentsTable

        ' Get the instrument types. We need them since our type list just goes by description
        cmdCopy.Connection = conSrc

        cmd = New SqlClient.SqlCommand
        cmd.Connection = sqlDestConnection
        ' Clearing both lists here ensures that anything filled while processing rows comes only
        ' from this run's source.
        instrumentCodeList.Clear()
        instrumentNameList.Clear()

        ' Re-init each time we do different instrument source types
        filingDocTypeList = New List(Of String)
        ' The fixed filing codes are restored on every call, even though the comment above says
        ' instrument source types change. A List allows duplicates, so nothing stops a later Add
        ' from repeating one of these four codes.
        filingDocTypeList.Add("BUR")
        filingDocTypeList.Add("DD-214")
        filingDocTypeList.Add("DD-215")
        filingDocTypeList.Add("FICNM")

        ' With the defaults this produces "SELECT distinct DocCode,DocDesc FROM
        ' InstrumentTypes.txt ORDER BY DocCode,DocDesc". DISTINCT works on the pair: source rows
        ' (A, Deed), (A, Deed) and (A, Deed Copy) yield two rows, and the ORDER BY returns rows
        ' grouped by code and then by description.
        sSQL = "SELECT distinct " & instrumentCodeField & "," & instrumentNameField & " FROM " & tableName & " ORDER BY " & instrumentCodeField & "," & instrumentNameField
        cmdCopy.CommandText = sSQL
        daCopy.SelectCommand = cmdCopy
        ' Fill runs the query once just for counting. A DataAdapter opens a closed connection and
        ' closes it again afterwards, so Fill succeeds on a closed connection that the
        ' ExecuteReader call below would then reject.
        daCopy.Fill(dtInstr)
        ' The count comes from this first execution. The reader below executes the same SQL a
        ' second time, so the two agree only if the source does not change in between.
        Dim numInstance As Integer = dtInstr.Rows.Count

        ' The Status display is sized from the Fill count before any row is processed.
        Dim statusDisplay As New Status(numInstance)

        If frmMain.radDb.Checked Then

            ' This is the second execution of the same command text, now as a forward-only reader.
            ' ExecuteReader requires the connection to be open.
            rsOleDb = cmdCopy.executeReader
            Try
                ' VB's And evaluates both sides, so Read advances the reader on every pass before
                ' the cancel box is checked. The loop ends when the rows run out or on the first
                ' pass after Cancel is ticked; cancellation is noticed between rows, never partway
                ' through one.
                Do While rsOleDb.Read And Not (frmMain.CheckBoxCancel.Checked)
                    ProcessInstruments(rsOleDb, sqlDestConnection, statusDisplay)

                Loop
            Finally
                ' Closing in Finally releases the reader even if ProcessInstruments throws. An
                ' open reader keeps the connection busy for further commands.
                rsOleDb.Close()
            End Try
        Else
            rsODBC = cmdCopy.executeReader
            Try
                ' This mirrors the OLE DB loop exactly, including And evaluating both sides and
                ' the cancel check made between rows.
                Do While rsODBC.Read And Not (frmMain.CheckBoxCancel.Checked)
                    ProcessInstruments(rsODBC, sqlDestConnection, statusDisplay)

                Loop
            Finally
                ' As in the OLE DB branch, closing in Finally frees the connection whether the
                ' loop ends normally, by cancellation, or by an exception.
                rsODBC.Close()
            End Try
        End If
        cmd.Dispose()
        cmdCopy.Dispose()
    End Sub

End Module
