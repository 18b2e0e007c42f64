-- Schema of the SQL Server stand-in's source database (the county clerk's legacy database), for
-- running TelnoVel where SQL Server cannot be had. The stand-in keeps the database in SQLite and
-- passes the program's T-SQL on to it, so this is SQLite dialect: sqlite3 source.db < source.sql
--
-- Tables are created empty. They carry every legacy table and column that the conversion
-- routines read over the source connection: the columns named in their SELECTs and joins and
-- every column their readers take by name from a SELECT *. SQLite table and column names are
-- case-insensitive, so TBL_TRANSACTIONS_CLERK also serves tbl_Transactions_clerk and
-- TBL_CONTACTS serves tbl_Contacts. Text columns compare without case, as SQL Server's default
-- collation does. Date columns are declared DATETIME so the stand-in returns them as dates.

-- ---------------------------------------------------------------------------------------------
-- Instruments (frmMain.Convert.vb ConvertInstruments: SELECT * FROM TBL_CLERKITEMS)
-- ---------------------------------------------------------------------------------------------

-- ItemID is the instrument code and is compared with Instruments.Code as text.
CREATE TABLE TBL_CLERKITEMS (
    ItemID TEXT COLLATE NOCASE,
    ItemDescription TEXT COLLATE NOCASE
);

-- ---------------------------------------------------------------------------------------------
-- Documents and parties (frmMain.TitleDocuments.vb ConvertTitleDocs, frmMain.Documents.vb ConvertDocs,
-- frmMain.Parties.vb ConvertTitleParties / ConvertParties)
-- ---------------------------------------------------------------------------------------------

-- ReceivingNumber LIKE '12-%' rows are title documents, the rest recording documents.
-- ItemID is the instrument code (text, as in TBL_CLERKITEMS).
CREATE TABLE TBL_TRANSACTIONS_CLERK (
    TransactionID INTEGER PRIMARY KEY AUTOINCREMENT,
    ReceivingNumber TEXT COLLATE NOCASE,
    ReceivingDate DATETIME,
    InstrumentDate DATETIME,
    ReceiveFrom TEXT COLLATE NOCASE,
    ReturnTo1 TEXT COLLATE NOCASE,
    ReturnTo2 TEXT COLLATE NOCASE,
    ReturnTo3 TEXT COLLATE NOCASE,
    ReturnDate DATETIME,
    ItemID TEXT COLLATE NOCASE,
    LienAmount NUMERIC,
    TransactionTotal NUMERIC,
    Notes TEXT COLLATE NOCASE,
    BookNumber TEXT COLLATE NOCASE,
    PageNumber TEXT COLLATE NOCASE,
    Grantor1 TEXT COLLATE NOCASE,
    Grantor2 TEXT COLLATE NOCASE,
    Grantor3 TEXT COLLATE NOCASE,
    Grantor4 TEXT COLLATE NOCASE,
    Grantee1 TEXT COLLATE NOCASE,
    Grantee2 TEXT COLLATE NOCASE,
    Grantee3 TEXT COLLATE NOCASE,
    Grantee4 TEXT COLLATE NOCASE
);

-- Item descriptions become the document's notes, ahead of the transaction's own Notes.
CREATE TABLE tbl_TransactionItems_CLERK (
    TransactionID INTEGER,
    Description TEXT COLLATE NOCASE
);

-- ---------------------------------------------------------------------------------------------
-- Marriage licenses (frmMain.MarriageLicenses.vb ConvertMarriageLicenses)
-- ---------------------------------------------------------------------------------------------

-- OfficerTitle, CeremonyType, BrideRaceID, GroomRaceID and Officient are ids into the lookup
-- tables below; the query reads their text through the aliases [Officer], [Ceremony Type],
-- [Bride Race], [Groom Race], Officiant and [Officiant Title].
CREATE TABLE tbl_MarriageLicenseData (
    MarriageLicenseID INTEGER PRIMARY KEY AUTOINCREMENT,
    BookNumber TEXT COLLATE NOCASE,
    PageNumber TEXT COLLATE NOCASE,
    SwornOnDate DATETIME,
    SwornOnTime DATETIME,
    DateOfMarriage DATETIME,
    DateReceived DATETIME,
    OfficerTitle INTEGER,
    CeremonyType INTEGER,
    Officient INTEGER,
    WhereMarriedCounty TEXT COLLATE NOCASE,
    WhereMarriedCity TEXT COLLATE NOCASE,
    BrideLastName TEXT COLLATE NOCASE,
    BrideFirstName TEXT COLLATE NOCASE,
    BrideMiddleName TEXT COLLATE NOCASE,
    BrideMaidenName TEXT COLLATE NOCASE,
    BrideStreet TEXT COLLATE NOCASE,
    BrideCity TEXT COLLATE NOCASE,
    BrideState TEXT COLLATE NOCASE,
    BrideCounty TEXT COLLATE NOCASE,
    BrideBirthPlace TEXT COLLATE NOCASE,
    BrideBirthDate DATETIME,
    BrideSSN TEXT COLLATE NOCASE,
    BrideRaceID INTEGER,
    BrideNumberOfPrevMarriages INTEGER,
    BrideDateEnded DATETIME,
    BrideReasonEnded TEXT COLLATE NOCASE,
    "BrideEducation <12" INTEGER,
    "BrideEducation >12" INTEGER,
    BrideFather TEXT COLLATE NOCASE,
    BrideFatherBirthPlace TEXT COLLATE NOCASE,
    BrideMother TEXT COLLATE NOCASE,
    BrideMotherBirthPlace TEXT COLLATE NOCASE,
    GroomLastName TEXT COLLATE NOCASE,
    GroomFirstName TEXT COLLATE NOCASE,
    GroomMiddleName TEXT COLLATE NOCASE,
    GroomStreet TEXT COLLATE NOCASE,
    GroomCity TEXT COLLATE NOCASE,
    GroomState TEXT COLLATE NOCASE,
    GroomCounty TEXT COLLATE NOCASE,
    GroomBirthPlace TEXT COLLATE NOCASE,
    GroomBirthDate DATETIME,
    GroomSSN TEXT COLLATE NOCASE,
    GroomRaceID INTEGER,
    GroomNumberOfPrevMarriages INTEGER,
    GroomDateEnded DATETIME,
    GroomReasonEnded TEXT COLLATE NOCASE,
    "GroomEducation <12" INTEGER,
    "GroomEducation >12" INTEGER,
    GroomFather TEXT COLLATE NOCASE,
    GroomFatherBirthPlace TEXT COLLATE NOCASE,
    GroomMother TEXT COLLATE NOCASE,
    GroomMotherBirthPlace TEXT COLLATE NOCASE,
    Witness1 TEXT COLLATE NOCASE,
    Witness1City TEXT COLLATE NOCASE,
    Witness1State TEXT COLLATE NOCASE,
    Witness2 TEXT COLLATE NOCASE,
    Witness2City TEXT COLLATE NOCASE,
    Witness2State TEXT COLLATE NOCASE
);

CREATE TABLE tbl_lk_MarriageOfficer (
    OfficerID INTEGER PRIMARY KEY AUTOINCREMENT,
    OfficerTitle TEXT COLLATE NOCASE
);

CREATE TABLE tbl_MarriageCeremonyType (
    CeremonyTypeID INTEGER PRIMARY KEY AUTOINCREMENT,
    CeremonyType TEXT COLLATE NOCASE
);

CREATE TABLE tbl_lk_Race (
    RaceID INTEGER PRIMARY KEY AUTOINCREMENT,
    Race TEXT COLLATE NOCASE
);

CREATE TABLE tbl_MarriageOfficient (
    OfficientID INTEGER PRIMARY KEY AUTOINCREMENT,
    Name TEXT COLLATE NOCASE,
    TitleID INTEGER
);

CREATE TABLE tbl_lk_MarriageOfficientTitle (
    TitleID INTEGER PRIMARY KEY AUTOINCREMENT,
    TitleDisc TEXT COLLATE NOCASE
);

-- ---------------------------------------------------------------------------------------------
-- Titles and liens (frmMain.TitlesAndMaps.vb ConvertTitles_Liens, ConvertSecondOwnerAndSeller,
-- ConvertVesselCodes)
-- ---------------------------------------------------------------------------------------------

CREATE TABLE tbl_Titles (
    TitleNumber TEXT COLLATE NOCASE,
    BuyerID INTEGER,
    SellerID INTEGER,
    VehicleHistoricalID INTEGER,
    PriorState TEXT COLLATE NOCASE
);

-- Buyers, sellers and lienholders. Also read as TBL_CONTACTS by ConvertCustomers.
CREATE TABLE tbl_Contacts (
    ContactID INTEGER PRIMARY KEY AUTOINCREMENT,
    Name TEXT COLLATE NOCASE,
    AdditionalName TEXT COLLATE NOCASE
);

CREATE TABLE tbl_Liens (
    LienID INTEGER PRIMARY KEY AUTOINCREMENT,
    TitleNumber TEXT COLLATE NOCASE,
    LienholderID INTEGER,
    LienDate DATETIME,
    ReleaseDate DATETIME
);

CREATE TABLE tbl_VehiclesHistory (
    VehicleID INTEGER PRIMARY KEY AUTOINCREMENT,
    BodyStyleCode TEXT COLLATE NOCASE
);

-- BodyStyle and BodyStyleClass are selected without a table prefix, so no other table in
-- ConvertVesselCodes' join may have columns of those names.
CREATE TABLE tbl_lk_BodyStyle (
    BodyStyleCode TEXT COLLATE NOCASE,
    BodyStyle TEXT COLLATE NOCASE,
    BodyStyleClass TEXT COLLATE NOCASE
);

-- PropulsionType, EngineDriveType and HullMaterial are ids into the three lookups below.
CREATE TABLE tbl_TitleVesselInfo (
    TitleNumber TEXT COLLATE NOCASE,
    PropulsionType INTEGER,
    EngineDriveType INTEGER,
    HullMaterial INTEGER
);

CREATE TABLE tbl_lk_PropulsionTypes (
    PropulsionTypesID INTEGER PRIMARY KEY AUTOINCREMENT,
    CodeValue TEXT COLLATE NOCASE
);

CREATE TABLE tbl_lk_EngineDriveTypes (
    EngineDriveTypesID INTEGER PRIMARY KEY AUTOINCREMENT,
    CodeValue TEXT COLLATE NOCASE
);

CREATE TABLE tbl_lk_HullMaterials (
    HullMaterialID INTEGER PRIMARY KEY AUTOINCREMENT,
    CodeValue TEXT COLLATE NOCASE
);
