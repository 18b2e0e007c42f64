''' <summary>
''' The visible conversion sections, each run through Convert() on the form's default instance
''' against the stand-in databases, as a user runs it.
''' </summary>
Public Class ConversionTests

    ''' <summary>
    ''' Db.Reset empties the tables and their sqlite_sequence rows before every test, so generated
    ''' IDs and numbers such as CO000001 and C-4 start from the same point each time.
    ''' </summary>
    Public Sub New()
        Db.Reset()
    End Sub

    ''' <summary>
    ''' Shorthand for MainForm(), used both to fill the form's controls and to run Convert.
    ''' </summary>
    Private Shared Function Form() As frmMain
        Return MainForm()
    End Function

    ''' <summary>
    ''' Only the number, item ID, third return line, total and instrument date vary between calls.
    ''' The other columns are fixed, and the document rules are exercised through the varying
    ''' values.
    ''' </summary>
    Private Shared Sub AddTransaction(ByVal number As String, ByVal itemID As String, ByVal returnTo3 As String, ByVal total As Decimal,
                                      Optional ByVal instrumentDate As Date = #3/1/2005#)
        ' @p0 to @p6 bind in order: number, receiving date, instrument date, ReturnTo3, return
        ' date, item ID, total. Db.Rows turns Nothing into DBNull, which is how a row with a null
        ' ReceivingNumber gets inserted.
        Db.Source("INSERT INTO TBL_TRANSACTIONS_CLERK (ReceivingNumber, ReceivingDate, InstrumentDate, ReceiveFrom, ReturnTo1, ReturnTo2, ReturnTo3, ReturnDate, ItemID, LienAmount, TransactionTotal, Notes, BookNumber, PageNumber, Grantor1, Grantee1) " &
                  "VALUES (@p0, @p1, @p2, 'FIRST BANK', 'JOHN SMITH', '12 MAIN ST', @p3, @p4, @p5, 1500.25, @p6, 'REC NOTE', '512', '77', 'SMITH JOHN', 'DOE JANE')",
                  number, #3/4/2005 10:15:00 AM#, instrumentDate, returnTo3, #3/10/2005#, itemID, total)
    End Sub

    <Fact>
    Public Sub InstrumentsComeFromClerkItemsWithTheRecordingFeeStructure()
        ' Item 10 has padding around its description and item 20 has none at all. Only item 10 is
        ' expected to become an instrument, with its name trimmed.
        Db.Source("INSERT INTO TBL_CLERKITEMS (ItemID, ItemDescription) VALUES ('10', ' WARRANTY DEED '), ('20', NULL)")
        FillForm(Form().chkInst)

        Form().Convert()

        Dim rows = Db.DestRows("SELECT Name, Code, FeeStructureID FROM Instruments")
        Assert.Equal(1, rows.Count)
        Assert.Equal("WARRANTY DEED", rows(0)("Name"))
        Assert.Equal("10", rows(0)("Code"))
        ' The fee structure must be the seeded one named Recording.
        Assert.Equal(Db.DestRows("SELECT FeeStructureID FROM FeeStructures WHERE Name = 'Recording'")(0)(0), rows(0)("FeeStructureID"))
    End Sub

    <Fact>
    Public Sub DocumentsBecomeDocumentsWithKeysEventsBookPageAndReceipts()
        Db.Dest("INSERT INTO Instruments (Name, Code) VALUES ('WARRANTY DEED', '10')")
        ' Two rows are inserted, but only 2005-000123 is expected among the documents here; 12-345
        ' is picked up by the chkParcel section instead.
        AddTransaction("2005-000123", "10", "CASPER WY 82601", 25D)
        AddTransaction("12-345", "10", "CASPER WY 82601", 25D)
        Dim transactionID = Db.Rows(Db.SourceName, "SELECT TransactionID FROM TBL_TRANSACTIONS_CLERK WHERE ReceivingNumber = '2005-000123'").Rows(0)(0)
        ' Both items point at the same transaction through @p0.
        Db.Source("INSERT INTO tbl_TransactionItems_CLERK (TransactionID, Description) VALUES (@p0, 'FIRST ITEM'), (@p0, 'SECOND ITEM')", transactionID)
        Dim logFolder = FillForm(Form().chkDocs)

        Form().Convert()

        Dim docs = Db.DestRows("SELECT * FROM Documents")
        Assert.Equal(1, docs.Count)
        Dim doc = docs(0)
        Dim docID = doc("DocID")
        Assert.Equal("2005-000123", doc("DocNumber"))
        Assert.Equal(Db.DestRows("SELECT DeptID FROM Departments WHERE DeptName = 'RECORDING'")(0)(0), doc("DepartmentID"))
        Assert.Equal(#3/4/2005 10:15:00 AM#, doc("RecordDateTime"))
        Assert.Equal(#3/1/2005#, doc("DocDate"))
        ' Notes joins the item descriptions in insertion order and then the transaction's own
        ' note, one per line.
        Assert.Equal("FIRST ITEM" & Environment.NewLine & "SECOND ITEM" & Environment.NewLine & "REC NOTE", doc("Notes"))
        ' Consideration comes from LienAmount, not TransactionTotal.
        Assert.Equal(1500.25, CDbl(doc("Consideration")))
        ' ReturnTo2 becomes ReturnAddress1, and ReturnTo3 is split into city, state and zip.
        Assert.Equal("12 MAIN ST", doc("ReturnAddress1"))
        Assert.Equal("CASPER", doc("ReturnCity"))
        Assert.Equal("WY", doc("ReturnState"))
        Assert.Equal("82601", doc("ReturnZip"))
        ' ConversionKey maps the source number to the new DocID. StoreFile in MissingSectionTests
        ' relies on this mapping.
        Assert.Equal(docID, Db.DestRows("SELECT DocID FROM ConversionKey WHERE DocumentID = '2005-000123'")(0)(0))
        ' Each converted document gets two ItemType 1 event rows, titled Converted and Created.
        Assert.Equal({"Converted", "Created"}, Db.DestRows("SELECT Title FROM EventLogs WHERE ItemID = @p0 AND ItemType = 1 ORDER BY Title", docID).Cast(Of DataRow).Select(Function(r) r(0)))
        Dim docInst = Db.DestRows("SELECT InstrumentID, Book, Page FROM DocInstruments WHERE DocID = @p0", docID)(0)
        ' Book and page are carried over as text from BookNumber and PageNumber.
        Assert.Equal({Db.DestRows("SELECT InstrumentID FROM Instruments WHERE Code = '10'")(0)(0), "512", "77"}, docInst.ItemArray)
        Dim receipt = Db.DestRows("SELECT ReceiptID, ReceiptNumber, Amount FROM Receipts")(0)
        ' The sequence reset makes the first receipt CO000001, and its amount is the
        ' TransactionTotal of 25.
        Assert.Equal("CO000001", receipt("ReceiptNumber"))
        Assert.Equal(25.0, CDbl(receipt("Amount")))
        Assert.Equal(receipt("ReceiptID"), doc("ReceiptID"))
        Assert.Equal(1, Db.DestRows("SELECT * FROM ReceiptItems WHERE ReceiptID = @p0 AND DocID = @p1 AND ChargeTotal = 25", receipt("ReceiptID"), docID).Count)
        ' The receipt is written as two Transactions rows, -25 and 25, that cancel out.
        Assert.Equal({-25.0, 25.0}, Db.DestRows("SELECT Amount FROM Transactions WHERE DocID = @p0 ORDER BY Amount", docID).Cast(Of DataRow).Select(Function(r) CDbl(r(0))))
        Assert.Contains("Converting documents...", ReadLog(logFolder))
    End Sub

    <Fact>
    Public Sub DocumentRulesLogBadDatesStatesZipsAndUnknownInstruments()
        ' Each row trips one rule: the 1799 date, the unknown state ZZZ, the over-long zip, and
        ' the null number. Item 99 matches no instrument.
        AddTransaction("2005-000001", "99", "CASPER WYOMING 82601", 0D, #5/1/1799#)
        AddTransaction("2005-000002", "99", "SPRINGFIELD ZZZ 12345", 0D)
        AddTransaction("2005-000003", "99", "CASPER WY 82601-123456", 0D)
        AddTransaction(Nothing, "99", "CASPER WY 82601", 0D)
        Dim logFolder = FillForm(Form().chkDocs)

        Form().Convert()

        Dim docs = Db.DestRows("SELECT DocNumber, DocDate, ReturnState, ReturnZip, ReceiptID FROM Documents ORDER BY DocNumber")
        ' The 1799 date leaves DocDate null, while the full name WYOMING still yields WY.
        Assert.Equal(DBNull.Value, docs(0)("DocDate"))
        Assert.Equal("WY", docs(0)("ReturnState"))
        Assert.Equal("", docs(1)("ReturnState"))
        ' 82601-123456 is cut to ten characters, giving 82601-1234.
        Assert.Equal("82601-1234", docs(2)("ReturnZip"))
        ' The row inserted with no number comes back as C-4 and sorts last.
        Assert.Equal("C-4", docs(3)("DocNumber"))
        ' Zero totals create no receipt: ReceiptID is 0 rather than null, and Receipts stays
        ' empty.
        Assert.All(docs.Cast(Of DataRow), Sub(r) Assert.Equal(0L, CLng(r("ReceiptID"))))
        Assert.Equal(0, Db.DestRows("SELECT * FROM Receipts").Count)
        Dim added = Db.DestRows("SELECT InstrumentID FROM Instruments WHERE Name = '99' AND Code = '99'")
        Assert.Equal(1, added.Count)
        ' The unknown code 99 adds a single instrument, shared by all four documents.
        Assert.Equal(Enumerable.Repeat(added(0)(0), 4), Db.DestRows("SELECT InstrumentID FROM DocInstruments").Cast(Of DataRow).Select(Function(r) r(0)))
        Dim log = ReadLog(logFolder)
        Assert.Contains("2005-000001> Invalid document date", log)
        ' Messages differ in case between rules, so the expected text must match exactly.
        Assert.Contains("2005-000002> invalid return state ZZZ", log)
        Assert.Contains("2005-000003> truncating return zip 82601-123456", log)
        Assert.Contains("C-4> Instrument not found. Added new instrument using code 99 for the name and code fields.", log)
    End Sub

    <Fact>
    Public Sub PartiesBecomePartiesOfTheConvertedDocuments()
        AddTransaction("2005-000123", "10", "CASPER WY 82601", 0D)
        ' The UPDATE touches every source row, here the single transaction: a 75-character
        ' Grantor3 and a second grantee.
        Db.Source("UPDATE TBL_TRANSACTIONS_CLERK SET Grantor3 = @p0, Grantee2 = 'ROE RICHARD'", New String("G"c, 75))
        ' Both sections run together so that parties attach to documents converted in the same
        ' run.
        Dim logFolder = FillForm(Form().chkDocs, Form().chkNames)

        Form().Convert()

        Dim docID = Db.DestRows("SELECT DocID FROM Documents")(0)(0)
        Dim parties = Db.DestRows("SELECT DocID, PartyName, PartyType, SortOrder FROM Parties ORDER BY PartyType, SortOrder")
        ' Grantor1, Grantor3, Grantee1 and Grantee2 give four parties; the empty Grantor2 adds
        ' none.
        Assert.Equal(4, parties.Count)
        ' Integer values are widened to Long so the comparison does not depend on how the provider
        ' types the columns. The first row is grantor type 1, sort order 1.
        Assert.Equal({CLng(docID), "SMITH JOHN", 1L, 1L}, parties(0).ItemArray.Select(Function(v) If(TypeOf v Is Integer, CLng(v), v)))
        ' The grantor is cut to 70 characters.
        Assert.Equal(New String("G"c, 70), parties(1)("PartyName"))
        ' SortOrder 3 follows the Grantor3 slot, not a running count of parties.
        Assert.Equal(3L, CLng(parties(1)("SortOrder")))
        Assert.Equal({"DOE JANE", "ROE RICHARD"}, {parties(2)("PartyName"), parties(3)("PartyName")})
        Assert.Contains("2005-000123> truncating grantor " & New String("G"c, 75), ReadLog(logFolder))
    End Sub

    <Fact>
    Public Sub TitleDocumentsAreTheTwelveNumbersPadded()
        ' This section takes only the 12-345 row: the part after the dash is zero-padded to seven
        ' digits, so 345 becomes 0000345.
        AddTransaction("2005-000123", "10", "CASPER WY 82601", 0D)
        AddTransaction("12-345", "10", "CASPER WY 82601", 10D)
        FillForm(Form().chkParcel)

        Form().Convert()

        Dim docs = Db.DestRows("SELECT DocID, DocNumber, ReceiptID FROM Documents")
        Assert.Equal(1, docs.Count)
        Assert.Equal("12-0000345", docs(0)("DocNumber"))
        Assert.Equal(docs(0)("DocID"), Db.DestRows("SELECT DocID FROM ConversionKey WHERE DocumentID = '12-0000345'")(0)(0))
        Assert.Equal(2, Db.DestRows("SELECT * FROM EventLogs WHERE ItemID = @p0", docs(0)("DocID")).Count)
        ' The total of 10 yields a receipt with two Transactions rows.
        Assert.Equal(2, Db.DestRows("SELECT * FROM Transactions WHERE ReceiptID = @p0", docs(0)("ReceiptID")).Count)
    End Sub

    <Fact>
    Public Sub MarriageLicensesBecomeDocumentsLicensesPartiesParentsAndWitnesses()
        Db.Dest("INSERT INTO Instruments (Name, Code) VALUES ('MAR LIC', '47')")
        Db.Source("INSERT INTO tbl_lk_Race (Race) VALUES ('WHITE')")
        Db.Source("INSERT INTO tbl_MarriageCeremonyType (CeremonyType) VALUES ('CIVIL')")
        Db.Source("INSERT INTO tbl_lk_MarriageOfficientTitle (TitleDisc) VALUES ('JUDGE')")
        Db.Source("INSERT INTO tbl_MarriageOfficient (Name, TitleID) VALUES ('ANN LEE', 1)")
        ' The IDs of 1 for ceremony type, officiant, race and previous-marriage count rely on the
        ' lookup rows above being the first after the reset. @p0 to @p4 are sworn date, sworn
        ' time, marriage date, received date and bride birth date.
        Db.Source("INSERT INTO tbl_MarriageLicenseData (BookNumber, PageNumber, SwornOnDate, SwornOnTime, DateOfMarriage, DateReceived, CeremonyType, Officient, " &
                  "WhereMarriedCounty, WhereMarriedCity, BrideLastName, BrideFirstName, BrideMaidenName, BrideState, BrideBirthPlace, BrideBirthDate, BrideRaceID, " &
                  "BrideNumberOfPrevMarriages, BrideReasonEnded, BrideFather, BrideFatherBirthPlace, BrideMother, GroomLastName, GroomFirstName, GroomState, GroomCity, " &
                  "GroomBirthPlace, GroomRaceID, GroomReasonEnded, Witness1, Witness1City, Witness1State, Witness2) " &
                  "VALUES ('M1', '9', @p0, @p1, @p2, @p3, 1, 1, 'NATRONA', 'CASPER', 'DOE', 'JANE', 'ROE', 'WY', 'Wyoming', @p4, 1, 1, 'DIVORCE', " &
                  "'JOHN PAUL ROE', 'CO', 'MARY ROE', 'SMITH', 'JOHN', 'WY', 'CASPER', 'MT', 1, 'NONE', 'BOB WHITE', 'MILLS', 'WY', 'SUE GREEN')",
                  #6/7/1990#, #1/1/1900 2:30:00 PM#, #6/9/1990#, #6/20/1990#, #2/3/1965#)
        FillForm(Form().chkMarriageLicenses)

        Form().Convert()

        Dim doc = Db.DestRows("SELECT * FROM Documents")(0)
        Dim docID = doc("DocID")
        ' The single license gets document number 1.
        Assert.Equal("1", doc("DocNumber"))
        ' RecordDateTime combines SwornOnDate's date with SwornOnTime's time, 6/7/1990 plus 2:30
        ' PM, and DateReceived becomes DateReturned.
        Assert.Equal(#6/7/1990 2:30:00 PM#, doc("RecordDateTime"))
        Assert.Equal(#6/20/1990#, doc("DateReturned"))
        Assert.Equal(docID, Db.DestRows("SELECT DocID FROM ConversionKey WHERE DocumentID = '1'")(0)(0))
        Assert.Equal(2, Db.DestRows("SELECT * FROM EventLogs WHERE ItemID = @p0 AND ItemType = 1", docID).Count)
        Assert.Equal(1, Db.DestRows("SELECT * FROM DocInstruments WHERE DocID = @p0 AND Book = 'M1' AND Page = '9'", docID).Count)
        Dim license = Db.DestRows("SELECT * FROM MarriageLicenses")(0)
        Assert.Equal(docID, license("DocID"))
        Assert.Equal("CIVIL", license("CeremonyType"))
        Assert.Equal("NATRONA", license("IssuedByCounty"))
        Assert.Equal(#6/9/1990#, license("MarriageDate"))
        ' Sorted by Type descending, the bride comes first and the groom second.
        Dim parties = Db.DestRows("SELECT PartyID, Type, FirstName, LastName, BirthPlace, POB, RaceID, EndReasonID FROM MarriageParties WHERE LicenseID = @p0 ORDER BY Type DESC", license("LicenseID"))
        Assert.Equal({"JANE", "DOE"}, {parties(0)("FirstName"), parties(0)("LastName")})
        Assert.Equal({"JOHN", "SMITH", "MT"}, {parties(1)("FirstName"), parties(1)("LastName"), parties(1)("BirthPlace")})
        ' POB resolves the groom's birthplace MT to its seeded States ID, while BirthPlace keeps
        ' the text.
        Assert.Equal(Db.DestRows("SELECT StateID FROM States WHERE Abbreviation = 'MT'")(0)(0), parties(1)("POB"))
        Assert.Equal(Db.DestRows("SELECT RaceID FROM MarriageRaces WHERE Race = 'WHITE'")(0)(0), parties(0)("RaceID"))
        Assert.Equal(Db.DestRows("SELECT ReasonID FROM MarriageEndReasons WHERE Reason = 'DIVORCE'")(0)(0), parties(0)("EndReasonID"))
        ' Each party is also written to Parties as first name, then last name.
        Assert.Equal({"JANE DOE", "JOHN SMITH"}, Db.DestRows("SELECT PartyName FROM Parties WHERE DocID = @p0 ORDER BY PartyType DESC", docID).Cast(Of DataRow).Select(Function(r) r(0)))
        ' The three-word father name is split into first, middle and last; the mother is stored as
        ' Type 2.
        Dim father = Db.DestRows("SELECT FirstName, MiddleName, LastName FROM MarriagePartyParents WHERE PartyID = @p0 AND Type = 1", parties(0)("PartyID"))(0)
        Assert.Equal({"JOHN", "PAUL", "ROE"}, father.ItemArray)
        Assert.Equal(1, Db.DestRows("SELECT * FROM MarriagePartyParents WHERE PartyID = @p0 AND Type = 2 AND MaidenName = 'ROE'", parties(0)("PartyID")).Count)
        Assert.Equal({"BOB WHITE", "SUE GREEN"}, Db.DestRows("SELECT Name FROM MarriageWitnesses WHERE LicenseID = @p0 AND Type = 1 ORDER BY Name", license("LicenseID")).Cast(Of DataRow).Select(Function(r) r(0)))
        ' The officiant sits in MarriageWitnesses as Type 4, with the name split in two and the
        ' title taken from its lookup.
        Dim officiant = Db.DestRows("SELECT FirstName, LastName, Title FROM MarriageWitnesses WHERE Type = 4")(0)
        Assert.Equal({"ANN", "LEE", "JUDGE"}, officiant.ItemArray)
    End Sub

    <Fact>
    Public Sub SecondOwnerAndSellerUpdateExistingTitles()
        ' Only AB-0012345 matches a source title after padding. AB-0099999 has no source row and
        ' must keep nulls.
        Db.Dest("INSERT INTO Titles (Number) VALUES ('AB-0012345'), ('AB-0099999')")
        ' The seller's 45-character additional name exceeds the 40-character limit.
        Db.Source("INSERT INTO tbl_Contacts (ContactID, Name, AdditionalName) VALUES (1, 'JOHN DOE', 'MARY DOE'), (2, 'ACME', @p0)", New String("S"c, 45))
        Db.Source("INSERT INTO tbl_Titles (TitleNumber, BuyerID, SellerID) VALUES ('AB-12345', 1, 2)")
        Dim logFolder = FillForm(Form().chkPartyAddress)

        Form().Convert()

        Dim titles = Db.DestRows("SELECT OwnerName2, SellerName2 FROM Titles ORDER BY Number")
        ' The buyer's AdditionalName becomes OwnerName2, and the seller's is cut to 40 and logged.
        Assert.Equal({"MARY DOE", New String("S"c, 40)}, titles(0).ItemArray)
        Assert.Equal({DBNull.Value, DBNull.Value}, titles(1).ItemArray)
        Assert.Contains("AB-0012345> truncating seller2 name " & New String("S"c, 45), ReadLog(logFolder))
    End Sub

    <Fact>
    Public Sub VesselCodesUpdateExistingTitles()
        Db.Dest("INSERT INTO Titles (Number) VALUES ('AB-0012345'), ('CD-0007777')")
        ' PriorState fills State; the vehicle IDs tie each title to its body-style code.
        Db.Source("INSERT INTO tbl_Titles (TitleNumber, VehicleHistoricalID, PriorState) VALUES ('AB-12345', 5, 'CO'), ('CD-7777', 6, 'WY')")
        Db.Source("INSERT INTO tbl_VehiclesHistory (VehicleID, BodyStyleCode) VALUES (5, 'PONT'), (6, 'SAIL')")
        Db.Source("INSERT INTO tbl_lk_BodyStyle (BodyStyleCode, BodyStyle, BodyStyleClass) VALUES ('PONT', 'PONTOON', 'VSL'), ('SAIL', 'SAILBOAT', 'BT')")
        Db.Source("INSERT INTO tbl_TitleVesselInfo (TitleNumber, PropulsionType, EngineDriveType, HullMaterial) VALUES ('AB-12345', 1, 1, 1), ('CD-7777', 1, 1, 1)")
        Db.Source("INSERT INTO tbl_lk_PropulsionTypes (CodeValue) VALUES ('OB')")
        Db.Source("INSERT INTO tbl_lk_EngineDriveTypes (CodeValue) VALUES ('PR')")
        Db.Source("INSERT INTO tbl_lk_HullMaterials (CodeValue) VALUES ('AL')")
        FillForm(Form().chkRelated)

        Form().Convert()

        Dim titles = Db.DestRows("SELECT TypeCode, Body, VesselType, PropType, HullType, EngineType, State FROM Titles ORDER BY Number")
        ' Class VSL gives TypeCode W, VesselType PONT and an empty Body. Class BT gives R and Body
        ' BOAT with an empty VesselType. Propulsion, hull and engine codes come from their lookup
        ' rows.
        Assert.Equal({"W", "", "PONT", "OB", "AL", "PR", "CO"}, titles(0).ItemArray)
        Assert.Equal({"R", "BOAT", "", "OB", "AL", "PR", "WY"}, titles(1).ItemArray)
    End Sub

End Class
