-- Schema of the SQL Server stand-in's destination database, for running TelnoVel where SQL
-- Server cannot be had. The stand-in keeps the database in SQLite and passes the program's
-- T-SQL on to it, so this is SQLite dialect: sqlite3 destination.db < destination.sql
--
-- It holds every destination table and column that the program's own SQL (src/frmMain*.vb,
-- src/modConversion.vb) and the storage library stand-in read or write, plus the few rows the
-- conversion jobs look up. Identity keys are INTEGER PRIMARY KEY AUTOINCREMENT, so that
-- IDENT_CURRENT('Table') can be answered from sqlite_sequence. Text columns compare without
-- case, as SQL Server's default collation does. Date columns are declared DATETIME so the
-- stand-in returns them as dates.
--
-- ConversionKey is deliberately absent: ConvertTitleDocs, ConvertDocs and ImportMissingMaps
-- create it themselves when HasKeyTable finds it missing.

-- ---------------------------------------------------------------------------------------------
-- Tables the storage library (ConversionStorage) inserts into
-- ---------------------------------------------------------------------------------------------

CREATE TABLE Documents (
    DocID INTEGER PRIMARY KEY AUTOINCREMENT,
    DocNumber TEXT COLLATE NOCASE,
    DocDate DATETIME,
    RecordDateTime DATETIME,
    DepartmentID INTEGER,
    Consideration NUMERIC,
    Notes TEXT COLLATE NOCASE,
    CreatorID INTEGER,
    DateCreated DATETIME,
    DateModified DATETIME,
    DateReturned DATETIME,
    DateValidated DATETIME,
    Pages INTEGER,
    CustomerID INTEGER,
    UCCDesc TEXT COLLATE NOCASE,
    ReturnTo TEXT COLLATE NOCASE,
    ReturnAddress1 TEXT COLLATE NOCASE,
    ReturnAddress2 TEXT COLLATE NOCASE,
    ReturnCity TEXT COLLATE NOCASE,
    ReturnState TEXT COLLATE NOCASE,
    ReturnZip TEXT COLLATE NOCASE,
    FileNumber TEXT COLLATE NOCASE,
    OldDocNumber TEXT COLLATE NOCASE,
    Paid NUMERIC,
    eVendorID INTEGER,
    ReceivedFrom TEXT COLLATE NOCASE,
    TitleNumber TEXT COLLATE NOCASE,
    ReleasedBy TEXT COLLATE NOCASE,
    ReceiptID INTEGER
);

CREATE TABLE Instruments (
    InstrumentID INTEGER PRIMARY KEY AUTOINCREMENT,
    Name TEXT COLLATE NOCASE,
    Code TEXT COLLATE NOCASE,
    BookTypeID INTEGER,
    FeeStructureID INTEGER,
    Party1 TEXT COLLATE NOCASE,
    Party2 TEXT COLLATE NOCASE
);

CREATE TABLE DocInstruments (
    DocInstrumentID INTEGER PRIMARY KEY AUTOINCREMENT,
    DocID INTEGER,
    InstrumentID INTEGER,
    Book TEXT COLLATE NOCASE,
    Page TEXT COLLATE NOCASE
);

CREATE TABLE Receipts (
    ReceiptID INTEGER PRIMARY KEY AUTOINCREMENT,
    ReceiptNumber TEXT COLLATE NOCASE,
    ReceiptDateTime DATETIME,
    Memo TEXT COLLATE NOCASE,
    CustomerID INTEGER,
    CustomerName TEXT COLLATE NOCASE,
    Amount NUMERIC
);

CREATE TABLE ReceiptItems (
    ReceiptItemID INTEGER PRIMARY KEY AUTOINCREMENT,
    ReceiptID INTEGER,
    DocID INTEGER,
    InstrumentID INTEGER,
    ChargeTotal NUMERIC
);

CREATE TABLE Transactions (
    TransactionID INTEGER PRIMARY KEY AUTOINCREMENT,
    ReceiptID INTEGER,
    ReceiptItemID INTEGER,
    DocID INTEGER,
    AccountID INTEGER,
    Amount NUMERIC,
    PaymentType TEXT COLLATE NOCASE
);

CREATE TABLE EventLogs (
    EventLogID INTEGER PRIMARY KEY AUTOINCREMENT,
    Title TEXT COLLATE NOCASE,
    Details TEXT COLLATE NOCASE,
    ItemType INTEGER,
    EventDateTime DATETIME,
    UserID INTEGER,
    ItemID INTEGER,
    WorkStation TEXT COLLATE NOCASE
);

-- Also written directly by ConvertMarriageLicenses (INSERT INTO Parties ...) and read by
-- GetPartyID.
CREATE TABLE Parties (
    PartyID INTEGER PRIMARY KEY AUTOINCREMENT,
    DocID INTEGER,
    PartyName TEXT COLLATE NOCASE,
    PartyType INTEGER,
    SortOrder INTEGER
);

CREATE TABLE Legals (
    LegalID INTEGER PRIMARY KEY AUTOINCREMENT,
    DocID INTEGER,
    CityID INTEGER,
    SubdivisionID INTEGER,
    Lot TEXT COLLATE NOCASE,
    Block TEXT COLLATE NOCASE,
    Twp TEXT COLLATE NOCASE,
    Rge TEXT COLLATE NOCASE,
    Sec TEXT COLLATE NOCASE,
    Legal TEXT COLLATE NOCASE,
    Notes TEXT COLLATE NOCASE,
    Custom1 TEXT COLLATE NOCASE,
    Custom2 TEXT COLLATE NOCASE,
    Custom3 TEXT COLLATE NOCASE,
    LegalSort INTEGER,
    SurveyName TEXT COLLATE NOCASE,
    AbstractNumber INTEGER,
    Page INTEGER,
    LegalCompare INTEGER
);

CREATE TABLE MarriageLicenses (
    LicenseID INTEGER PRIMARY KEY AUTOINCREMENT,
    DocID INTEGER,
    ReceiptID INTEGER,
    LicenseNumber TEXT COLLATE NOCASE,
    IssuedBy INTEGER,
    ApplicationDate DATETIME,
    IssuedByCounty TEXT COLLATE NOCASE,
    CeremonyCounty TEXT COLLATE NOCASE,
    CeremonyType TEXT COLLATE NOCASE,
    RecordedDocID INTEGER,
    AreApplicantsRelated INTEGER,
    HowRelated TEXT COLLATE NOCASE,
    IssuedByTitle TEXT COLLATE NOCASE,
    MarriageLocation TEXT COLLATE NOCASE,
    CeremonyCity TEXT COLLATE NOCASE,
    CeremonyState TEXT COLLATE NOCASE,
    RecordedByTitle TEXT COLLATE NOCASE,
    MarriageDate DATETIME,
    ReturnedDate DATETIME,
    ResidenceStreet TEXT COLLATE NOCASE,
    ResidenceCity TEXT COLLATE NOCASE,
    ResidenceState INTEGER,
    ResidenceZip TEXT COLLATE NOCASE,
    RecordedDate DATETIME
);

CREATE TABLE MarriageParties (
    PartyID INTEGER PRIMARY KEY AUTOINCREMENT,
    LicenseID INTEGER,
    Type INTEGER,
    LastName TEXT COLLATE NOCASE,
    FirstName TEXT COLLATE NOCASE,
    MiddleName TEXT COLLATE NOCASE,
    MarriageCount INTEGER,
    POB INTEGER,
    ResidenceCounty TEXT COLLATE NOCASE,
    BirthPlace TEXT COLLATE NOCASE,
    DOB DATETIME,
    DateEnded DATETIME,
    EndReasonID INTEGER,
    RaceID INTEGER,
    MaidenName TEXT COLLATE NOCASE,
    BirthName TEXT COLLATE NOCASE,
    SSN TEXT COLLATE NOCASE,
    PreviousMarriageLocation TEXT COLLATE NOCASE,
    Street TEXT COLLATE NOCASE,
    City TEXT COLLATE NOCASE,
    State INTEGER,
    Zip TEXT COLLATE NOCASE,
    AltFirstName TEXT COLLATE NOCASE,
    AltMiddleName TEXT COLLATE NOCASE,
    AltLastName TEXT COLLATE NOCASE,
    AltCity TEXT COLLATE NOCASE,
    AltCounty TEXT COLLATE NOCASE,
    HasFelonyConviction INTEGER,
    FelonyLocation TEXT COLLATE NOCASE,
    Education INTEGER,
    College INTEGER,
    CourtType TEXT COLLATE NOCASE,
    FatherName TEXT COLLATE NOCASE,
    FatherPOB INTEGER,
    FatherBirthLocation TEXT COLLATE NOCASE,
    MotherName TEXT COLLATE NOCASE,
    MotherPOB INTEGER,
    MotherBirthLocation TEXT COLLATE NOCASE,
    MaritalStatus TEXT COLLATE NOCASE,
    MaritalStatusID INTEGER,
    ProofDescription TEXT COLLATE NOCASE
);

-- ---------------------------------------------------------------------------------------------
-- Tables the program's own SQL reads or writes
-- ---------------------------------------------------------------------------------------------

-- GetDepartmentID, GetDeptName, cboDepartments_DropDown, ConvertVesselCodes, DoConversionReport
CREATE TABLE Departments (
    DeptID INTEGER PRIMARY KEY AUTOINCREMENT,
    DeptName TEXT COLLATE NOCASE
);

-- GetFeeStructureID
CREATE TABLE FeeStructures (
    FeeStructureID INTEGER PRIMARY KEY AUTOINCREMENT,
    Name TEXT COLLATE NOCASE
);

-- GetStateID, GetStateAbbrev
CREATE TABLE States (
    StateID INTEGER PRIMARY KEY AUTOINCREMENT,
    Name TEXT COLLATE NOCASE,
    Abbreviation TEXT COLLATE NOCASE
);

-- ConvertOracleDocs, GetImageStore
CREATE TABLE Options (
    OptionKey TEXT COLLATE NOCASE,
    OptionValue TEXT COLLATE NOCASE
);

-- GetUserID
CREATE TABLE Users (
    UserID INTEGER PRIMARY KEY AUTOINCREMENT,
    UserName TEXT COLLATE NOCASE
);

-- GetCustomerID
CREATE TABLE Customers (
    CustomerID INTEGER PRIMARY KEY AUTOINCREMENT,
    Name TEXT COLLATE NOCASE
);

-- ConvertCitiesAndSubs, GetCityID, GetCityIDByCode. CityCode is here already; the program's
-- "IF NOT EXISTS (... INFORMATION_SCHEMA.COLUMNS ...) ALTER TABLE Cities ADD CityCode" then has
-- nothing to add.
CREATE TABLE Cities (
    CityID INTEGER PRIMARY KEY AUTOINCREMENT,
    CityName TEXT COLLATE NOCASE,
    CityCode TEXT COLLATE NOCASE
);

-- ConvertCitiesAndSubs, GetSubID, GetSubIDByCode
CREATE TABLE Subdivisions (
    SubdivisionID INTEGER PRIMARY KEY AUTOINCREMENT,
    CityID INTEGER,
    SubCode TEXT COLLATE NOCASE,
    SubdivisionName TEXT COLLATE NOCASE
);

-- ConvertBookTypes, GetBookTypeID
CREATE TABLE BookTypes (
    BookTypeID INTEGER PRIMARY KEY AUTOINCREMENT,
    TypeName TEXT COLLATE NOCASE,
    CurrentBookName TEXT COLLATE NOCASE,
    NextAvailPage INTEGER,
    MaxPagesPerBook INTEGER
);

-- ConvertInstrumentsSqlCl
CREATE TABLE InstrumentGroups (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    Name TEXT COLLATE NOCASE,
    Description TEXT COLLATE NOCASE
);

-- ConvertInstrumentsSqlCl
CREATE TABLE InstrumentGroupInstruments (
    ID INTEGER PRIMARY KEY AUTOINCREMENT,
    InstrumentGroupID INTEGER,
    InstrumentID INTEGER
);

-- ConvertMarriageLicenses (get-or-create), GetEndReasonID
CREATE TABLE MarriageEndReasons (
    ReasonID INTEGER PRIMARY KEY AUTOINCREMENT,
    Reason TEXT COLLATE NOCASE,
    Active INTEGER
);

-- ConvertMarriageLicenses (get-or-create), GetRaceID
CREATE TABLE MarriageRaces (
    RaceID INTEGER PRIMARY KEY AUTOINCREMENT,
    Race TEXT COLLATE NOCASE,
    Active INTEGER
);

-- ConvertMarriageLicenses: fathers set LastName, mothers set MaidenName. PartyID is the
-- MarriageParties id of the bride or groom.
CREATE TABLE MarriagePartyParents (
    ParentID INTEGER PRIMARY KEY AUTOINCREMENT,
    PartyID INTEGER,
    FirstName TEXT COLLATE NOCASE,
    MiddleName TEXT COLLATE NOCASE,
    LastName TEXT COLLATE NOCASE,
    MaidenName TEXT COLLATE NOCASE,
    FullName TEXT COLLATE NOCASE,
    POB INTEGER,
    Type INTEGER
);

-- ConvertMarriageLicenses: witnesses (Name, City, State, LicenseID, Type 1) and the officiant
-- (LicenseID, Name, FirstName, LastName, Title, City, County, Street, Zip, Type 4,
-- CredentialsRecorded). State is a StateID.
CREATE TABLE MarriageWitnesses (
    WitnessID INTEGER PRIMARY KEY AUTOINCREMENT,
    LicenseID INTEGER,
    Name TEXT COLLATE NOCASE,
    FirstName TEXT COLLATE NOCASE,
    LastName TEXT COLLATE NOCASE,
    Title TEXT COLLATE NOCASE,
    Street TEXT COLLATE NOCASE,
    City TEXT COLLATE NOCASE,
    County TEXT COLLATE NOCASE,
    State INTEGER,
    Zip TEXT COLLATE NOCASE,
    Type INTEGER,
    CredentialsRecorded TEXT COLLATE NOCASE
);

-- ConvertPartyAddresses
CREATE TABLE PartyAddresses (
    PartyAddressID INTEGER PRIMARY KEY AUTOINCREMENT,
    PartyID INTEGER,
    Address1 TEXT COLLATE NOCASE,
    Address2 TEXT COLLATE NOCASE,
    City TEXT COLLATE NOCASE,
    State TEXT COLLATE NOCASE,
    Zip TEXT COLLATE NOCASE
);

-- ConvertRelatedDocs
CREATE TABLE RelatedDocs (
    RelatedDocsID INTEGER PRIMARY KEY AUTOINCREMENT,
    RelatedDocID INTEGER,
    DocID INTEGER,
    RelatedDocNumber TEXT COLLATE NOCASE,
    PartialRelease INTEGER,
    FullRelease INTEGER,
    Released INTEGER
);

-- ConvertAssessorNumbers
CREATE TABLE AssessorNumbers (
    AssessorNumberID INTEGER PRIMARY KEY AUTOINCREMENT,
    DocID INTEGER,
    AssessorNumber TEXT COLLATE NOCASE,
    FromReceipt INTEGER
);

-- GetStateFromZip, GetCityFromZip
CREATE TABLE ZipCodes (
    Zip TEXT COLLATE NOCASE,
    City TEXT COLLATE NOCASE,
    State TEXT COLLATE NOCASE
);

-- ConvertTitles_Liens inserts Number, OwnerName, SellerName; ConvertSecondOwnerAndSeller,
-- ConvertVesselCodes and ConvertMissedLiens update the rest, matched on Number. State here is
-- the prior state's text, not a StateID.
CREATE TABLE Titles (
    TitleID INTEGER PRIMARY KEY AUTOINCREMENT,
    Number TEXT COLLATE NOCASE,
    OwnerName TEXT COLLATE NOCASE,
    SellerName TEXT COLLATE NOCASE,
    OwnerName2 TEXT COLLATE NOCASE,
    SellerName2 TEXT COLLATE NOCASE,
    TypeCode TEXT COLLATE NOCASE,
    Body TEXT COLLATE NOCASE,
    VesselType TEXT COLLATE NOCASE,
    PropType TEXT COLLATE NOCASE,
    HullType TEXT COLLATE NOCASE,
    EngineType TEXT COLLATE NOCASE,
    State TEXT COLLATE NOCASE,
    SalesTaxNumber TEXT COLLATE NOCASE
);

-- ConvertTitles_Liens
CREATE TABLE Liens (
    LienID INTEGER PRIMARY KEY AUTOINCREMENT,
    TitleID INTEGER,
    LienholderName TEXT COLLATE NOCASE,
    LienDate DATETIME,
    ReleaseDate DATETIME
);

-- ---------------------------------------------------------------------------------------------
-- Rows the conversion jobs look up
-- ---------------------------------------------------------------------------------------------

INSERT INTO Departments (DeptName) VALUES ('RECORDING');
INSERT INTO Departments (DeptName) VALUES ('MARRIAGE');
INSERT INTO Departments (DeptName) VALUES ('TITLES');

INSERT INTO FeeStructures (Name) VALUES ('Recording');

INSERT INTO States (Name, Abbreviation) VALUES ('Wyoming', 'WY');
INSERT INTO States (Name, Abbreviation) VALUES ('South Dakota', 'SD');
INSERT INTO States (Name, Abbreviation) VALUES ('Montana', 'MT');
INSERT INTO States (Name, Abbreviation) VALUES ('Colorado', 'CO');
INSERT INTO States (Name, Abbreviation) VALUES ('Nebraska', 'NE');
INSERT INTO States (Name, Abbreviation) VALUES ('Idaho', 'ID');
INSERT INTO States (Name, Abbreviation) VALUES ('Utah', 'UT');

INSERT INTO Options (OptionKey, OptionValue) VALUES ('resource_path', '/tmp/telnovel/resources');

INSERT INTO Users (UserID, UserName) VALUES (1, 'docupro');
