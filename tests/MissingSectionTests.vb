''' <summary>
''' Titles, Missing Maps Update and Add Missing Maps, run through Convert() as the other sections.
''' </summary>
Public Class MissingSectionTests

    ''' <summary>
    ''' A folder unique to each test instance, so source images from different tests never mix.
    ''' </summary>
    ReadOnly mImages As String = Path.Combine(Path.GetTempPath(), "telnovel-maps-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Db.Reset()
        Directory.CreateDirectory(mImages)
    End Sub

    Private Sub AddImage(ByVal name As String, ByVal content As String)
        File.WriteAllText(Path.Combine(mImages, name), content)
    End Sub

    ''' <summary>
    ''' The expected stored path is the image store, then a folder named for the DocID found through
    ''' ConversionKey, then the file name.
    ''' </summary>
    Private Function StoreFile(ByVal docNumber As String, ByVal name As String) As String
        Dim docID = Db.DestRows("SELECT DocID FROM ConversionKey WHERE DocumentID = @p0", docNumber)(0)(0)
        Return Path.Combine(Db.ImageStore, CStr(docID), name)
    End Function

    ''' <summary>
    ''' Inserts bare clerk transactions and runs the documents section alone, so the image tests
    ''' have converted documents and ConversionKey rows.
    ''' </summary>
    Private Sub ConvertDocuments(ByVal ParamArray numbers() As String)
        For Each number In numbers
            Db.Source("INSERT INTO TBL_TRANSACTIONS_CLERK (ReceivingNumber, ReceivingDate, ReturnTo3, ItemID, TransactionTotal) VALUES (@p0, @p1, '', '10', 0)", number, #1/2/2003#)
        Next
        FillForm(MainForm().chkDocs)
        MainForm().Convert()
    End Sub

    <Fact>
    Public Sub TitlesAndTheirLiensAreAddedForTheTitleSections()
        Db.Source("INSERT INTO tbl_Contacts (ContactID, Name, AdditionalName) VALUES (1, 'JOHN DOE', 'MARY DOE'), (2, 'ACME MOTORS', NULL), (3, 'FIRST BANK', NULL)")
        Db.Source("INSERT INTO tbl_Titles (TitleNumber, BuyerID, SellerID) VALUES ('AB-12345', 1, 2), ('CD-777', 2, NULL)")
        Db.Source("INSERT INTO tbl_Liens (TitleNumber, LienholderID, LienDate) VALUES ('AB-12345', 3, @p0), ('ZZ-1', 3, @p0)", #4/5/2010#)
        Dim logFolder = FillForm(MainForm().chkTitles)

        MainForm().Convert()

        Dim titles = Db.DestRows("SELECT TitleID, Number, OwnerName, SellerName FROM Titles ORDER BY Number")
        ' AB-12345 is padded to AB-0012345.
        Assert.Equal({"AB-0012345", "JOHN DOE", "ACME MOTORS"}, titles(0).ItemArray.Skip(1))
        ' CD-777 is padded to CD-0000777, and a null SellerID gives an empty SellerName.
        Assert.Equal({"CD-0000777", "ACME MOTORS", ""}, titles(1).ItemArray.Skip(1))
        Dim liens = Db.DestRows("SELECT TitleID, LienholderName, LienDate FROM Liens")
        ' The ZZ-1 lien matches no title, so only one lien is added and the miss is logged.
        Assert.Equal(1, liens.Count)
        Assert.Equal({titles(0)("TitleID"), "FIRST BANK", #4/5/2010#}, liens(0).ItemArray)
        Assert.Contains("2> no title ZZ-1 found for lien", ReadLog(logFolder))

        ' The party-address section reruns on the same form and updates the titles just added.
        FillForm(MainForm().chkPartyAddress)
        MainForm().Convert()
        Assert.Equal("MARY DOE", Db.DestRows("SELECT OwnerName2 FROM Titles WHERE Number = 'AB-0012345'")(0)(0))
    End Sub

    <Fact>
    Public Sub MissingMapsUpdateCopiesEachDocumentsImagesOnce()
        ConvertDocuments("2005-000001", "2005-000002")
        AddImage("2005-000001.tif", "first")
        AddImage("2005-000001.jpg", "first page 2")
        AddImage("OTHER.tif", "other")
        Dim logFolder = FillForm(MainForm().chkImages)
        MainForm().txtSrcImages.Text = mImages

        MainForm().Convert()

        ' Both the .tif and the .jpg starting with the document number are copied, OTHER.tif is
        ' not, and the document with no image is logged.
        Assert.Equal("first", File.ReadAllText(StoreFile("2005-000001", "2005-000001.tif")))
        Assert.True(File.Exists(StoreFile("2005-000001", "2005-000001.jpg")))
        Assert.Equal(2, Directory.GetFiles(Path.GetDirectoryName(StoreFile("2005-000001", "x"))).Length)
        Assert.Contains("2005-000002> no image found", ReadLog(logFolder))

        ' After the source file changes, the stored copy still reads "first": images already
        ' copied are not copied again.
        AddImage("2005-000001.tif", "changed")
        MainForm().Convert()
        Assert.Equal("first", File.ReadAllText(StoreFile("2005-000001", "2005-000001.tif")))
    End Sub

    <Fact>
    Public Sub MissingMapsUpdateStartsWithTheGivenDocNumber()
        ConvertDocuments("2005-000001", "2005-000002")
        AddImage("2005-000001.tif", "first")
        AddImage("2005-000002.tif", "second")
        FillForm(MainForm().chkImages)
        MainForm().txtSrcImages.Text = mImages
        ' Documents before the start number are skipped, so no folder is made for 2005-000001.
        MainForm().txtStartDoc.Text = "2005-000002"

        MainForm().Convert()

        Assert.True(File.Exists(StoreFile("2005-000002", "2005-000002.tif")))
        Assert.False(Directory.Exists(Path.GetDirectoryName(StoreFile("2005-000001", "x"))))
    End Sub

    <Fact>
    Public Sub AddMissingMapsStoresADocumentForEachUnmatchedImage()
        ' One image matches a converted document. MAP-77.tif matches none and becomes a new
        ' recording document named after the file without its extension.
        AddImage("2005-000001.tif", "converted")
        AddImage("MAP-77.tif", "map")
        Db.Source("INSERT INTO TBL_TRANSACTIONS_CLERK (ReceivingNumber, ReceivingDate, ReturnTo3, ItemID, TransactionTotal) VALUES ('2005-000001', @p0, '', '10', 0)", #1/2/2003#)
        Dim logFolder = FillForm(MainForm().chkDocs, MainForm().chkAddMissingMaps)
        MainForm().txtSrcImages.Text = mImages

        MainForm().Convert()

        Dim map = Db.DestRows("SELECT DocID, DepartmentID FROM Documents WHERE DocNumber = 'MAP-77'")
        Assert.Equal(1, map.Count)
        Assert.Equal(Db.DestRows("SELECT DeptID FROM Departments WHERE DeptName = 'RECORDING'")(0)(0), map(0)("DepartmentID"))
        Assert.Equal(map(0)("DocID"), Db.DestRows("SELECT DocID FROM ConversionKey WHERE DocumentID = 'MAP-77'")(0)(0))
        Assert.Equal({"Converted", "Created"}, Db.DestRows("SELECT Title FROM EventLogs WHERE ItemID = @p0 ORDER BY Title", map(0)("DocID")).Cast(Of DataRow).Select(Function(r) r(0)))
        Assert.Equal("map", File.ReadAllText(StoreFile("MAP-77", "MAP-77.tif")))
        Assert.Equal(2, Db.DestRows("SELECT * FROM Documents").Count)
        Assert.Contains("MAP-77> missing map added", ReadLog(logFolder))

        FillForm(MainForm().chkAddMissingMaps)
        MainForm().txtSrcImages.Text = mImages
        ' A second run finds MAP-77 already converted and adds no document.
        MainForm().Convert()
        Assert.Equal(2, Db.DestRows("SELECT * FROM Documents").Count)
    End Sub

End Class
