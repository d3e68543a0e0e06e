Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "OLE SET FILE VARIABLES"

    ''' <summary>
    ''' This maps the OLE marriage table. Names left as empty strings have no column in this source.
    ''' </summary>
    Sub SetOLEMarriageVariables()

        marriageLicensesTable = "MarriageRecords"
        marriageDocBookField = "Book"
        marriageDocPageField = "Page"
        marriageDocVolField = ""
        marriageLicenseNumberField = "LicenseNumber"
        marriageAppDateField = "ApplicationDate"
        marriageDateField = "CeremonyDate"
        marriageStatusField = ""
        ' Ceremony city and county have columns, but the ceremony state does not.
        marriageCeremonyCityField = "CeremonyCity"
        marriageCeremonyCountyField = "CeremonyCounty"
        marriageCeremonyStateField = ""
        ' The returned-date, returned-by and title names are empty here and are not assigned by
        ' setODBCMarriageVariables, so they have no column in either marriage mapping.
        marriageReturnedDateField = ""
        marriageRetunedByField = ""
        marriageRetunedByTitleField = ""
        ' Neither the residence names nor the issued-by names below are assigned by
        ' setODBCMarriageVariables. If that setter runs after this method, these stay empty.
        marriageResidenceStreetField = ""
        marriageResidenceCityField = ""
        marriageResidenceStateField = ""
        marriageResidenceZipField = ""
        marriageIssuedDateField = ""
        marriageIssuedByField = ""
        marriageIssuedByCountyField = ""
        marriageIssuedByTitleField = ""
        marriageLocationField = ""
        ' The OLE recorded date comes from "DateRecorded". The ODBC setter points the same name at
        ' "RecordDate", and the last setter called decides which one stands.
        marriageRecordedDateField = "DateRecorded"
        marriageRecordedByField = ""
        marriageRecordedByTitleField = ""
        ' If the ODBC setter runs after this method, these four mail-to names take the
        ' ReturnAddr1, ReturnCity, ReturnState and ReturnZip columns. If this method runs after
        ' it, they are cleared again.
        marriageMailtoStreetField = ""
        marriageMailToCityField = ""
        marriageMailToStateField = ""
        marriageMailToZipField = ""
        marriagePerformedByField = "CeremonyPerformedBy"
        ' The ODBC mapping replaces "CeremonyType" with "DocType" for the same marriage type name.
        marriageTypeField = "CeremonyType"
        ' The waiver, counseling and related-applicant names have no column here, and the ODBC
        ' setter does not assign them.
        marriageFiveDayWaiverField = ""
        marriageHadCouncelingField = ""
        marriageAreApplicantsRelatedField = ""
        marriageHowRelatedField = ""
        ' Received-from and notes are empty in both the OLE and ODBC marriage mappings. Doc pages
        ' is empty here and the ODBC setter does not assign it.
        marriageDocReceivedFromField = ""
        marriageDocPagesField = ""
        marriageDocNotesField = ""


        ' Both party table names are empty. The Party names below point at Groom columns and the
        ' Party2 names at Bride columns, all in MarriageRecords.
        marriageBrideTable = ""
        marriageGroomTable = ""
        marriagePartyFirstNameField = ""
        marriagePartyMiddleNameField = ""
        ' Only one groom name column is mapped, into the last-name slot, and the first and middle
        ' names stay empty. The ODBC mapping splits names into Party1First, Party1Middle and
        ' Party1Last instead.
        marriagePartyLastNameField = "GroomName"
        ' The groom has a suffix column, but the bride's suffix name
        ' (marriageParty2SuffixNameField) stays empty. setODBCMarriageVariables does not touch the
        ' suffix, so "GroomSuffix" remains after an OLE-then-ODBC sequence.
        marriagePartySuffixNameField = "GroomSuffix"
        ' Alternate name parts are empty for both parties.
        marriagePartyAltFirstNameField = ""
        marriagePartyAltMiddleNameField = ""
        marriagePartyAltLastNameField = ""
        marriagePartySSNField = "GroomSSN"
        marriagePartyProofTypeIDField = ""
        marriagePartyProofDescriptionField = ""
        ' Race and date of birth follow one pattern for both parties ("GroomRace"/"BrideRace",
        ' "GroomDOB"/"BrideDOB"), so these lines mirror their Party2 counterparts.
        marriagePartyRaceIDField = "GroomRace"
        marriagePartyDOBField = "GroomDOB"
        marriagePartyBirthNameField = ""
        marriagePartyMaidenNameField = ""
        marriagePartyBirthStateCountryField = ""
        marriagePartyBirthplaceField = "GroomBirthplace"
        ' The previous-marriage count, end date and end reason are mapped for the groom. The
        ' bride's end-date column is named "BrideMarriageDateEnded", not "BrideMarriageEndDate",
        ' so a bride column name cannot be formed by swapping the prefix of a groom name.
        marriagePartyMarriageCountField = "GroomMarriageCount"
        marriagePartyPrevMarriageLocationField = ""
        marriagePartyDateEndedField = "GroomMarriageEndDate"
        marriagePartyApproximateEndDateField = ""
        marriagePartyEndReasonIDField = "GroomMarriageEndReason"
        ' Street, city, state and county come from the groom's address columns. Zip has no column
        ' for either party.
        marriagePartyStreetField = "GroomAddress"
        marriagePartyCityField = "GroomCity"
        marriagePartyStateField = "GroomState"
        marriagePartyZipField = ""
        marriagePartyResidenceCountyField = "GroomCounty"
        ' College and education both map to columns counted in years, for both parties.
        marriagePartyCollegeField = "GroomCollegeYears"
        marriagePartyEducationField = "GroomEduYears"
        ' Visual Basic identifiers are case-insensitive, so the capital M here names the same
        ' variable as a lowercase spelling would.
        MarriagePartyHasFelonyConvictionField = ""
        ' From the felony location through marriagePartyIsFirstMarriageField, every groom name is
        ' empty. The matching bride names below are empty as well.
        marriagePartyFelonyLocationField = ""
        marriagePartyCourtTypeField = ""
        marriagePartyPreviousPartnerField = ""
        marriagePartyClassificationField = ""
        marriagePartyGenderField = ""
        marriagePartyProofAgeField = ""
        marriagePartyRelatedToApplicantField = ""
        marriagePartyDelinquentSupportField = ""
        marriagePartyDivorcedLast30Field = ""
        marriagePartyEmailAddressField = ""
        marriagePartyTelephoneField = ""
        marriagePartyBirthCountyField = ""
        marriagePartyBirthCityField = ""
        marriagePartyEitherMarriedField = ""
        marriagePartyVoluntaryContributionField = ""
        marriagePartyOtherMarriedField = ""
        marriagePartyIsFirstMarriageField = ""

        ' Under ODBC these two names become "Party2First" and "Party2Middle". Here they have no
        ' column.
        marriageParty2FirstNameField = ""
        marriageParty2MiddleNameField = ""
        ' As with the groom, the single bride name column goes to the last-name slot.
        ' BrideMaidenName is mapped separately to the maiden-name field.
        marriageParty2LastNameField = "BrideName"
        marriageParty2SuffixNameField = ""
        marriageParty2AltFirstNameField = ""
        marriageParty2AltMiddleNameField = ""
        marriageParty2AltLastNameField = ""
        ' The bride's SSN, race and date of birth use the same column pattern as the groom's.
        marriageParty2SSNField = "BrideSSN"
        marriageParty2ProofTypeIDField = ""
        marriageParty2ProofDescriptionField = ""
        marriageParty2RaceIDField = "BrideRace"
        marriageParty2DOBField = "BrideDOB"
        marriageParty2BirthNameField = ""
        ' Only the bride has a maiden-name column. The groom's maiden name and both birth names
        ' are empty.
        marriageParty2MaidenNameField = "BrideMaidenName"
        ' The bride's birth state/country variable is named without "Birth", unlike the groom's
        ' marriagePartyBirthStateCountryField. Both are empty here.
        marriageParty2StateCountryField = ""
        marriageParty2BirthplaceField = "BrideBirthPlace"
        marriageParty2MarriageCountField = "BrideMarriageCount"
        marriageParty2PrevMarriageLocationField = ""
        ' The end-date column name breaks the groom's pattern ("GroomMarriageEndDate"), so this
        ' spelling must match the source column as written.
        marriageParty2DateEndedField = "BrideMarriageDateEnded"
        marriageParty2ApproximateEndDateField = ""
        marriageParty2EndReasonIDField = "BrideMarriageEndReason"
        marriageParty2StreetField = "BrideAddress"
        marriageParty2CityField = "BrideCity"
        marriageParty2StateField = "BrideState"
        ' Zip is empty for the bride as it is for the groom.
        marriageParty2ZipField = ""
        marriageParty2ResidenceCountyField = "BrideCounty"
        marriageParty2CollegeField = "BrideCollegeYears"
        marriageParty2EducationField = "BrideEduYears"
        ' These three names start with a capital M. They are still the same variables under
        ' case-insensitive Visual Basic.
        MarriageParty2HasFelonyConvictionField = ""
        MarriageParty2FelonyLocationField = ""
        MarriageParty2CourtTypeField = ""
        ' The remaining bride names are empty, matching the groom's block name for name.
        marriageParty2PreviousPartnerField = ""
        marriageParty2ClassificationField = ""
        marriageParty2GenderField = ""
        marriageParty2ProofAgeField = ""
        marriageParty2RelatedToApplicantField = ""
        marriageParty2DelinquentSupportField = ""
        marriageParty2DivorcedLast30Field = ""
        marriageParty2EmailAddressField = ""
        marriageParty2TelephoneField = ""
        marriageParty2BirthCountyField = ""
        marriageParty2BirthCityField = ""
        marriageParty2EitherMarriedField = ""
        marriageParty2VoluntaryContributionField = ""
        marriageParty2OtherMarriedField = ""
        marriageParty2IsFirstMarriageField = ""

        ' Each parent comes from one full-name column plus a birthplace column. The first, middle
        ' and last name parts and the address parts have no column in this source.
        marriagePartyMotherFullNameField = "GroomMotherName"
        marriagePartyMotherFirstNameField = ""
        marriagePartyMotherMiddleNameField = ""
        marriagePartyMotherLastNameField = ""
        ' A mother's maiden-name slot exists but has no column. Only the full name and birthplace
        ' are read.
        marriagePartyMotherMaidenNameField = ""
        marriagePartyMotherPOBField = "GroomMotherBirthplace"
        marriagePartyMotherLocationField = ""
        marriagePartyMotherAddressField = ""
        marriagePartyMotherCityField = ""
        marriagePartyMotherStateField = ""
        marriagePartyMotherZipField = ""

        ' The father block has the same layout as the mother block, including an empty maiden-name
        ' slot.
        marriagePartyFatherFullNameField = "GroomFatherName"
        marriagePartyFatherFirstNameField = ""
        marriagePartyFatherMiddleNameField = ""
        marriagePartyFatherLastNameField = ""
        marriagePartyFatherMaidenNameField = ""
        marriagePartyFatherPOBField = "GroomFatherBirthplace"
        marriagePartyFatherLocationField = ""
        marriagePartyFatherAddressField = ""
        marriagePartyFatherCityField = ""
        marriagePartyFatherStateField = ""
        marriagePartyFatherZipField = ""

        ' The bride's parents use the same full-name-plus-birthplace layout, with "Bride" in place
        ' of "Groom" in each column name.
        marriageParty2MotherFullNameField = "BrideMotherName"
        marriageParty2MotherFirstNameField = ""
        marriageParty2MotherMiddleNameField = ""
        marriageParty2MotherLastNameField = ""
        marriageParty2MotherMaidenNameField = ""
        marriageParty2MotherPOBField = "BrideMotherBirthplace"
        marriageParty2MotherLocationField = ""
        marriageParty2MotherAddressField = ""
        marriageParty2MotherCityField = ""
        marriageParty2MotherStateField = ""
        marriageParty2MotherZipField = ""

        marriageParty2FatherFullNameField = "BrideFatherName"
        marriageParty2FatherFirstNameField = ""
        marriageParty2FatherMiddleNameField = ""
        marriageParty2FatherLastNameField = ""
        marriageParty2FatherMaidenNameField = ""
        marriageParty2FatherPOBField = "BrideFatherBirthPlace"
        marriageParty2FatherLocationField = ""
        marriageParty2FatherAddressField = ""
        marriageParty2FatherCityField = ""
        marriageParty2FatherStateField = ""
        marriageParty2FatherZipField = ""

        ' Each witness has one full-name column plus city and state. The first and last name slots
        ' stay empty.
        marriageWitness1NameField = "Witness1Name"
        marriageWitness1FirstNameField = ""
        marriageWitness1LastNameField = ""
        ' Address, county, zip and phone have no column for the first witness.
        marriageWitness1AddressField = ""
        marriageWitness1CityField = "Witness1City"
        marriageWitness1CountyField = ""
        marriageWitness1StateField = "Witness1State"
        marriageWitness1ZipField = ""
        marriageWitness1PhoneField = ""

        ' The second witness is mapped the same way as the first, with "Witness2" replacing
        ' "Witness1".
        marriageWitness2NameField = "Witness2Name"
        marriageWitness2FirstNameField = ""
        marriageWitness2LastNameField = ""
        marriageWitness2AddressField = ""
        marriageWitness2CityField = "Witness2City"
        marriageWitness2CountyField = ""
        marriageWitness2StateField = "Witness2State"
        marriageWitness2ZipField = ""
        marriageWitness2PhoneField = ""

        ' This reads the same column as marriagePerformedByField, so the officiant name and the
        ' performed-by value come from one source value.
        marriageOfficientNameField = "CeremonyPerformedBy"
        marriageOfficientFirstNameField = ""
        marriageOfficientFirstNameField = ""
        marriageOfficientLastNameField = ""
        ' Title, address, city, state and zip come from PerformedBy* columns, while county,
        ' credentials and phone stay empty. setODBCMarriageVariables assigns none of the officiant
        ' names, so these survive an OLE-then-ODBC sequence.
        marriageOfficientTitleField = "PerformedByTitle"
        marriageOfficientAddressField = "PerformedByAddress"
        marriageOfficientCityField = "PerformedByCity"
        marriageOfficientCountyField = ""
        marriageOfficientStateField = "PerformedByState"
        marriageOfficientZipField = "PerformedByZip"
        marriageOfficientCredentialsField = ""
        marriageOfficientPhoneField = ""


    End Sub

    ''' <summary>
    ''' Maps the OLE birth table "BirthRecords". Book, page and volume have columns, but every
    ''' document-return name and the received-from name is empty.
    ''' </summary>
    Sub SetOLEBirthVariables()
        birthTable = "BirthRecords"
        ' The record key column is named "Key". setODBCBirthVariables clears this name, so under
        ' ODBC no birth key column is named.
        birthKeyField = "Key"
        birthLastNameField = "Surname"
        birthFirstNameField = "FirstName"
        birthMiddleNameField = "MiddleName"
        ' Besides the birth date, the birth record carries a date of death from "DeceasedDate",
        ' and it is mapped to birthDODField.
        birthDOBField = "BirthDate"
        birthFatherNameField = "FatherName"
        birthMotherNameField = "MotherName"
        birthSexField = "Sex"
        birthRaceField = "Race"
        birthAmendmentField = "Amendment"
        ' An image key column is mapped, but the image flag and print count have none.
        birthImageKeyField = "ImageKey"
        birthDODField = "DeceasedDate"
        birthPrintCountField = ""
        birthStolenField = "Stolen"
        birthImageFlagField = ""
        ' Certificate number and record number come from two separate columns, "CertificateNo" and
        ' "RecordNo".
        birthCertNumField = "CertificateNo"
        birthCountyField = "BirthCounty"
        birthCityField = "BirthCity"
        birthAlertField = ""
        birthAlertMsgField = ""
        birthRecNumField = "RecordNo"
        ' The document type is read from a column named "Document", the same name the OLE death
        ' mapping uses.
        birthDocTypeField = "Document"
        ' "DateEntered" is also the OLE death mapping's source for deathRecDateField.
        birthDateEnteredField = "DateEntered"
        birthDocBookField = "Book"
        birthDocPageField = "Page"
        birthDocVolCertField = "Volume"
        birthDocFileNumberField = ""
        birthDocReturnDateField = ""
        birthDocReturnToField = ""
        birthDocReturnAddress1Field = ""
        birthDocReturnAddress2Field = ""
        birthDocReturnCityField = ""
        birthDocReturnStateField = ""
        birthDocReturnZipField = ""
        birthDocReceivedFromField = ""
        birthDocCommentsField = "Comments"
    End Sub

    ''' <summary>
    ''' This maps the OLE death table. Book, Page, Volume and Document use the same column names as
    ''' the birth mapping.
    ''' </summary>
    Sub SetOLEDeathVariables()
        deathTable = "DeathRecords"
        ' The death last name comes from "DeceasedLastName", while first and middle names use the
        ' same column names as the birth mapping. The ODBC death mapping uses "LastName" instead.
        deathLastNameField = "DeceasedLastName"
        deathFirstNameField = "FirstName"
        deathMiddleNameField = "MiddleName"
        ' The recorded date comes from "DateEntered". Under ODBC it comes from "RecordDate".
        deathRecDateField = "DateEntered"
        deathSexField = "Sex"
        deathRaceField = "Race"
        deathFatherNameField = "FatherName"
        deathMotherNameField = "MotherName"
        deathImageKeyField = "ImageKey"
        deathAmendmentField = "Amendment"
        deathDODField = "DateOfDeath"
        deathSSNField = "SocialSecurityNumber"
        deathDOBField = "DateOfBirth"
        deathCertNumField = "CertificateNo"
        ' A full-name column is mapped alongside the separate name parts. The ODBC setter clears
        ' this name.
        deathFullNameField = "FullName"
        ' Only the first image key has a column. The image flags and the second key are empty.
        deathImageFlgField = ""
        deathDisinterDateField = "DisentermentDate"
        deathImageFlg2Field = ""
        deathImageKey2Field = ""
        deathYearsField = "Years"
        deathMonthsField = "Month"
        deathHrsField = "Hours"
        deathMinsField = "Minutes"
        ' City, place and county of death are each mapped. The ODBC setter replaces only the
        ' county, with "DeathCounty".
        deathCityField = "CityOfDeath"
        deathPlaceField = "PlaceOfDeath"
        deathCountyField = "CountyOfDeath"
        ' Cemetery, plot, occupation, address, informant and maiden name are all mapped here and
        ' all cleared by setODBCDeathVariables.
        deathCemeteryField = "Cemetary"
        deathPlotField = "Plot"
        deathOccupationField = "Occupation"
        deathAddressField = "Address"
        deathInformantField = "Informant"
        deathMaidenNameField = "MaidenName"
        ' The death document number has no column in either the OLE or ODBC mapping.
        deathDocNumField = ""
        deathDocBookField = "Book"
        deathDocPageField = "Page"
        deathDocVolCertField = "Volume"
        deathDocTypeField = "Document"
        deathDocFileNumberField = ""
        deathDocReturnDateField = ""
        deathDocReturnToField = ""
        deathDocReturnAddress1Field = ""
        deathDocReturnAddress2Field = ""
        deathDocReturnCityField = ""
        deathDocReturnStateField = ""
        deathDocReturnZipField = ""
        deathDocPagesField = ""
        deathDocReceivedFromField = ""
        ' "Comments" is the comments column in both death mappings, so its value is the same
        ' whichever setter ran last.
        deathCommentsField = "Comments"
    End Sub

    ''' <summary>
    ''' Every brand name set here is empty, including the table, the folder name and each name
    ''' ending in Custom, so the OLE mapping names no brand columns.
    ''' </summary>
    Public Sub SetOLEBrandVariables()

        brandsTable = ""
        brandsDocNumField = ""
        brandsIdField = ""
        brandsInstrumentTypeName = ""
        brandsSourceFolder = ""
        brandsFileDateField = ""
        brandsBookField = ""
        brandsPageField = ""
        brandsVolCertField = ""
        brandsPagesField = ""
        brandsDocumentDateField = ""
        brandsValidationDateField = ""
        brandsOwnerNameField = ""
        brandsReturnToField = ""
        brandsReturnAdd1Field = ""
        brandsReturnAdd2Field = ""
        brandsReturnAdd3Field = ""
        brandsReturnCityField = ""
        brandsReturnStateField = ""
        brandsReturnZipField = ""
        brandsReturnDateField = ""
        brandsFeeField = ""
        brandsPhoneField = ""
        brandsEmailField = ""
        brandsAgentNameField = ""
        brandsCommentsField = ""

        ' The custom-field group name and every brand field/custom-field pair below are empty as
        ' well.
        brandsCustomFieldGroupName = ""
        brandsBrandNameField = ""
        brandsNameCustomFieldName = ""
        brandsLetterFieldName = ""
        brandsLetterCustomFieldName = ""

        brandsNumbersFieldName = ""
        brandsNumberCustomFieldName = ""
        brandsCharacterFieldName = ""
        brandsCharacterCustomFieldName = ""
        brandsRanchFieldName = ""
        brandsRanchCustomFieldName = ""
        brandsTransferredToFieldName = ""
        brandsTransferredToCustomFieldName = ""
        brandsTransferredFromFieldName = ""
        brandsTransferredFromCustomFieldName = ""
        brandsFileDateCustomFieldName = ""

        brandsTransferDateField = ""
        brandsTransferDateCustomField = ""
        brandsAnimalTypeField = ""
        brandsAnimalTypeCustomField = ""
        brandsAnimalSexField = ""
        brandsAnimalSexCustomField = ""
        brandsEarMarkField = ""
        brandsEarMarkCustomField = ""
        brandsSide1Field = ""
        brandsSide1CustomField = ""
        brandsSide2Field = ""
        brandsSide2CustomField = ""
        brandsLocation1FieldName = ""
        brandsLocation1CustomFieldName = ""
        brandsLocation2FieldName = ""
        brandsLocation2CustomFieldName = ""
    End Sub

    ''' <summary>
    ''' The military discharge, titles and historical index tables are all empty in the OLE mapping.
    ''' </summary>
    Sub SetOLEOtherVariables()

        ' Military Discharges Variables
        militaryDischargeTable = ""

        titlesTable = ""

        'Historical Indexes
        historicalIndexTable = ""
        ' Each historical index column name is empty, as is the table above.
        sHIListingNameFromField = ""
        sHIListingNameToField = ""
        sHIImagePathField = ""
        sHIFileNameField = ""
        sHIPageNumberField = ""
        sHIParentField = ""
    End Sub

#End Region

#Region "SET ODBC VARIABLES"

    ''' <summary>
    ''' This runs every ODBC setter in one call. A name that none of these setters assigns keeps its
    ''' previous value instead of being cleared.
    ''' </summary>
    Sub SetODBCVariables()
        ' The shared lookup, document, party, legal, related and image names are set first, and
        ' the record-type setters follow. A name set by two setters would keep the value of the
        ' later call.
        setODBCLookUpVariables()
        setODBCDocumentVariables()
        setODBCPartyVariables()
        setODBCLegalVariables()
        setODBCRelatedVariables()
        setODBCImageVariables()
        setODBCMarriageVariables()
        setODBCBirthVariables()
        setODBCDeathVariables()
        setODBCBrandVariables()
        setODBCOtherVariables()
    End Sub

    ''' <summary>
    ''' Only the instrument code and description columns are named ("Code" and "Description"). The
    ''' instruments, plat subdivisions and customers tables are all empty.
    ''' </summary>
    Sub setODBCLookUpVariables()
        instrumentsTable = ""
        instrumentCodeField = "Code"
        instrumentNameField = "Description"
        platSubdivisionsTable = ""
        subdivNameField = ""
        subdivCodeField = ""
        subdivDescField = ""
        customersTable = ""
    End Sub

    ''' <summary>
    ''' Apart from defaultRecordDate and the fee column, every name this setter assigns is empty.
    ''' </summary>
    Sub setODBCDocumentVariables()
        deedDocumentsTable = ""
        docInstNameField = ""
        docInstCodeField = ""
        docBookField = ""
        docPageField = ""
        docVolField = ""
        ' The date is kept as text. "1/1/1800" reads as 1 January whether a culture parses the
        ' month or the day first, so it converts the same way under either order.
        defaultRecordDate = "1/1/1800"

        sDocNumberField = ""
        sOrigDocNumberField = ""
        filedDateField = ""
        docCustomerIdField = ""
        documentDateField = ""
        createDateTimeField = ""
        modifiedDateTimeField = ""
        recordTimeField = ""
        recordTimeAorP = ""
        receiveFromField = ""
        returnToField = ""
        returnAdd1Field = ""
        returnAdd2Field = ""
        returnAdd3Field = ""
        returnCityField = ""
        returnStateField = ""
        returnZipField = ""
        returnDateField = ""
        uccDescField = ""
        fileNumberField = ""
        docTitleNumberField = ""
        releasedByField = ""
        expirationDateField = ""
        mortgageAmountField = ""
        validatedDateField = ""
        createByField = ""
        considerationField = ""
        docNotesField = ""
        docNote1Field = ""
        docNote2Field = ""
        docNote3Field = ""
        docInternalNoteField = ""
        pagesField = ""
        voidField = ""
        ' Fee1 is the only document column named for ODBC. Every other deed document name,
        ' including the table itself, is empty.
        feeField = "Fee1"
        ' The e-recorded name is empty, like the other document columns.
        eRecordedField = ""

    End Sub

    ''' <summary>
    ''' Every table and column name for deed parties, grantors and grantees is set to empty here.
    ''' </summary>
    Sub setODBCPartyVariables()
        deedNamesTable = ""
        granteesTable = ""
        partiesTable = ""
        sPartyTypeField = ""
        sPartyNameField = ""
        sPartySortField = ""
        sGrantorNameField = ""
        sGrantorAddress1Field = ""
        sGrantorAddress2Field = ""
        sGrantorAddress3Field = ""
        sGrantorCityField = ""
        sGrantorStateField = ""
        sGrantorZipField = ""
        sGranteeNameField = ""
        sGranteeAddress1Field = ""
        sGranteeAddress2Field = ""
        sGranteeAddress3Field = ""
        sGranteeCityField = ""
        sGranteeStateField = ""
        sGranteeZipField = ""

    End Sub

    ''' <summary>
    ''' All legal-description table and column names are empty under ODBC.
    ''' </summary>
    Sub setODBCLegalVariables()
        legalsTable = ""
        parcelsTable = ""
        legalDocKeyField = ""
        legalCityField = ""
        legalSubdivisionField = ""
        legalBlockField = ""
        legalLotField = ""
        legalTwpField = ""
        legalRgeField = ""
        legalSecField = ""
        legalNotesField = ""
        legal1Field = ""
        legal2Field = ""
        legal3Field = ""
        legalPageField = ""
        legalAbstractNumberField = ""
        legalSurveyNameField = ""
        legalSortOrderField = ""

    End Sub

    ''' <summary>
    ''' All related-document names are empty.
    ''' </summary>
    Sub setODBCRelatedVariables()
        relatedDocKeyField = ""
        relatedBook1Field = ""
        relatedDocNumField = ""
        relatedPage1Field = ""
        relatedVolField = ""
    End Sub

    ''' <summary>
    ''' The image table and its columns are empty. Only the folder names below are non-empty.
    ''' </summary>
    Sub setODBCImageVariables()
        imagesTable = ""
        sImageDocumentNumField = ""
        sImageBookField = ""
        sImagePageField = ""
        sImagelocationField = ""
        sImageFileField = ""
        sImagePageNumberField = ""

        ' The source folders are named by record type: real property, births, brands, deaths and
        ' marriages.
        realPropertySourceImageFolder = "Real Property"
        birthSourceImageFolder = "Births"
        brandsSourceImageFolder = "Brands"
        ' Unlike the other folder names here, this one ends in a backslash, so a file name can be
        ' appended directly: "MB\" & "x.tif" gives "MB\x.tif". The other folders need a separator
        ' added.
        brandsDestFolder = "MB\"
        ' This is the same file that setODBCDeathVariables assigns to deathTable. Its ImageName
        ' column is mapped there as deathImageKeyField.
        deathImagesTable = "DeathData.TXT"
        deathSourceImageFolder = "Deaths"
        marriagesSourceImageFolder = "Marriages"


    End Sub

    ''' <summary>
    ''' Only some marriage names are assigned here. Every marriage field not listed keeps the value
    ''' it already held, so if SetOLEMarriageVariables ran earlier in the same run, its column names
    ''' (for example "CeremonyCity", "GroomSSN" or the witness and parent columns) stay in place
    ''' alongside these.
    ''' </summary>
    Sub setODBCMarriageVariables()

        ' With an ODBC text driver, each file in the data folder acts as a table, so the file name
        ' with its .TXT extension serves as the table name.
        marriageLicensesTable = "MarriageData.TXT"
        ' Book, page and volume are cleared. After an OLE run, "Book" and "Page" would otherwise
        ' remain.
        marriageDocBookField = ""
        marriageDocPageField = ""
        marriageDocVolField = ""
        ' The ODBC licenses have a number (DocNumber) but no book, page or volume column.
        marriageLicenseNumberField = "DocNumber"
        ' The application date has no ODBC column. The OLE mapping reads it from
        ' "ApplicationDate".
        marriageAppDateField = ""
        ' The marriage date comes from "MarriageDate", where the OLE mapping uses "CeremonyDate".
        marriageDateField = "MarriageDate"
        marriageStatusField = ""
        ' "RecordDate" is also the ODBC death mapping's column for deathRecDateField.
        marriageRecordedDateField = "RecordDate"
        marriageRecordedByField = ""
        marriageRecordedByTitleField = ""
        ' The mail-to address comes from the return-address columns of the text file. In the OLE
        ' mapping these names are empty.
        marriageMailtoStreetField = "ReturnAddr1"
        marriageMailToCityField = "ReturnCity"
        marriageMailToStateField = "ReturnState"
        marriageMailToZipField = "ReturnZip"
        ' The performed-by name is cleared, but the officiant name is not assigned in this setter.
        ' After SetOLEMarriageVariables then this setter, marriagePerformedByField is "" while
        ' marriageOfficientNameField is still "CeremonyPerformedBy".
        marriagePerformedByField = ""
        ' "DocType" is also the ODBC death mapping's document-type column.
        marriageTypeField = "DocType"
        marriageDocReceivedFromField = ""
        marriageDocNotesField = ""
        ' The groom's name parts are split across three columns. Because the suffix is not
        ' assigned here, marriagePartySuffixNameField keeps "GroomSuffix" if the OLE setter ran
        ' earlier.
        marriagePartyFirstNameField = "Party1First"
        marriagePartyMiddleNameField = "Party1Middle"
        marriagePartyLastNameField = "Party1Last"

        ' The second party's name is split the same way as the first.
        marriageParty2FirstNameField = "Party2First"
        marriageParty2MiddleNameField = "Party2Middle"
        marriageParty2LastNameField = "Party2Last"

    End Sub

    Sub setODBCBirthVariables()
        ' The square brackets delimit a table name that contains a space. Every birth column below
        ' is set to empty, which covers each birth name the OLE mapping assigns, so nothing from
        ' SetOLEBirthVariables carries over.
        birthTable = "[Births Index_DOCS.TXT]"
        ' Only the table name above is non-empty in this setter. Every birth column name,
        ' including the key, is cleared.
        birthKeyField = ""
        birthLastNameField = ""
        birthFirstNameField = ""
        birthMiddleNameField = ""
        birthDOBField = ""
        birthFatherNameField = ""
        birthMotherNameField = ""
        birthSexField = ""
        birthRaceField = ""
        birthDocBookField = ""
        birthDocPageField = ""
        birthDocVolCertField = ""
        birthAmendmentField = ""
        birthDateEnteredField = ""
        birthImageKeyField = ""
        birthDODField = ""
        birthDocCommentsField = ""
        birthPrintCountField = ""
        birthStolenField = ""
        birthDocTypeField = ""
        birthImageFlagField = ""
        birthRecNumField = ""
        birthCertNumField = ""
        birthCountyField = ""
        birthCityField = ""
        birthAlertField = ""
        birthAlertMsgField = ""
        birthRecNumField = ""
        birthDocTypeField = ""
        birthDateEnteredField = ""
        birthDocBookField = ""
        birthDocPageField = ""
        birthDocVolCertField = ""
        birthDocFileNumberField = ""
        birthDocReturnDateField = ""
        birthDocReturnToField = ""
        birthDocReturnAddress1Field = ""
        birthDocReturnAddress2Field = ""
        birthDocReturnCityField = ""
        birthDocReturnStateField = ""
        birthDocReturnZipField = ""
        birthDocReceivedFromField = ""
        birthDocCommentsField = ""
    End Sub

    ''' <summary>
    ''' Fields not assigned here keep their earlier values. After SetOLEDeathVariables, the OLE
    ''' names for deathDisinterDateField, deathYearsField, deathMonthsField, deathHrsField,
    ''' deathMinsField, deathCityField and deathPlaceField carry over unchanged ("DisentermentDate",
    ''' "Years", "Month", "Hours", "Minutes", "CityOfDeath", "PlaceOfDeath").
    ''' </summary>
    Sub setODBCDeathVariables()
        deathTable = "DeathData.TXT"
        ' ODBC uses "LastName", where OLE uses "DeceasedLastName". First and middle names keep the
        ' same column names in both mappings.
        deathLastNameField = "LastName"
        deathFirstNameField = "FirstName"
        deathMiddleNameField = "MiddleName"
        deathRecDateField = "RecordDate"
        deathSexField = ""
        deathRaceField = ""
        deathFatherNameField = ""
        deathMotherNameField = ""
        deathImageKeyField = "ImageName"
        deathAmendmentField = ""
        ' The death and birth dates come from "DeathDate" and "BirthDate". In the OLE mapping they
        ' are "DateOfDeath" and "DateOfBirth".
        deathDODField = "DeathDate"
        deathSSNField = ""
        deathDOBField = "BirthDate"
        ' The certificate column is "CertNum" here, not "CertificateNo".
        deathCertNumField = "CertNum"
        deathFullNameField = ""
        deathCountyField = "DeathCounty"
        deathCemeteryField = ""
        deathPlotField = ""
        deathOccupationField = ""
        deathAddressField = ""
        deathInformantField = ""
        deathMaidenNameField = ""
        deathDocNumField = ""
        ' Book, page and volume use the same column names as the OLE death mapping, so they are
        ' unchanged whichever setter runs last.
        deathDocBookField = "Book"
        deathDocPageField = "Page"
        deathDocVolCertField = "Volume"
        ' The document type is read from "DocType", where the OLE death mapping uses "Document".
        deathDocTypeField = "DocType"
        deathDocFileNumberField = ""
        deathDocReturnDateField = ""
        deathDocReturnToField = ""
        deathDocReturnAddress1Field = ""
        deathDocReturnAddress2Field = ""
        deathDocReturnCityField = ""
        deathDocReturnStateField = ""
        deathDocReturnZipField = ""
        deathDocPagesField = ""
        deathDocReceivedFromField = ""
        deathCommentsField = "Comments"
    End Sub

#End Region


End Class
