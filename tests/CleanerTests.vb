''' <summary>
''' Checks the document, marriage-license and instrument text cleaners directly, with no database
''' involved. Each test builds a field set with Fields from name, type and raw-value triples, passes
''' it to a Clean method, and asserts on the returned object. Logging tests call CaptureLog before
''' cleaning and read the log through the returned function afterwards. Log lines start with the
''' document number and "&gt; ". Entries from earlier Clean calls in the same test stay in the log,
''' so each case uses its own document number.
''' </summary>
Public Class CleanerTests

    ''' <summary>
    ''' S marks a string field and D a date field in the Fields triples.
    ''' </summary>
    Const S As ConvertedDataType = ConvertedDataType.String
    Const D As ConvertedDataType = ConvertedDataType.Date

    <Fact>
    Public Sub DocumentReturnAddressSplitsOnlyWithCityStateAndZip()
        ' City, state and zip are split out only when all three are present. The period after SD
        ' is dropped, the nine-digit zip is kept whole, and ReturnAdd2 is emptied once the split
        ' succeeds.
        Dim doc = DocumentTextCleaner.Clean(Fields("DocNumber", S, "D-1", "ReturnAdd2", S, "SIOUX FALLS SD. 57104-1234"))
        Assert.Equal("SIOUX FALLS", doc.ReturnCity)
        Assert.Equal("SD", doc.ReturnState)
        Assert.Equal("57104-1234", doc.ReturnZip)
        Assert.Equal("", doc.ReturnAdd2)

        ' With no city, the text stays in ReturnAdd2 and the split fields are empty strings, not
        ' Nothing.
        doc = DocumentTextCleaner.Clean(Fields("ReturnAdd2", S, "SD 57104"))
        Assert.Equal("SD 57104", doc.ReturnAdd2)
        Assert.Equal("", doc.ReturnCity)
        Assert.Equal("", doc.ReturnState)
        Assert.Equal("", doc.ReturnZip)

        ' A city and state with no zip are also left unsplit.
        doc = DocumentTextCleaner.Clean(Fields("ReturnAdd2", S, "PO BOX 12 CASPER WY"))
        Assert.Equal("PO BOX 12 CASPER WY", doc.ReturnAdd2)
    End Sub

    <Fact>
    Public Sub DocumentDatesBefore1801OrUnparseableAndConsiderationsNotNumbersAreLogged()
        Dim log = CaptureLog()
        Dim doc = DocumentTextCleaner.Clean(Fields("DocNumber", S, "D-7", "DocumentDate", D, "2/3/1800",
                                                   "RecordDate", D, "not a date", "ReturnDate", D, "2/3/1801"))
        ' A year before 1801 clears the nullable DocDate, while 2/3/1801 on ReturnDate passes, so
        ' 1801 is the first accepted year.
        Assert.Null(doc.DocDate)
        ' RecordDateTime is not nullable, so unparseable text falls back to 1/1/1900 and is
        ' logged.
        Assert.Equal(#1/1/1900#, doc.RecordDateTime)
        Assert.Equal(Of Date?)(#2/3/1801#, doc.ReturnDate)
        Assert.Contains("D-7> Invalid document date 2/3/1800", log())
        Assert.Contains("D-7> Invalid record date not a date. Defaulting to 1/1/1900.", log())

        doc = DocumentTextCleaner.Clean(Fields("DocNumber", S, "D-8", "DocumentDate", D, "4/5/2006 10:30:00", "RecordDate", D, "4/6/2006 11:00:00"))
        Assert.Equal(Of Date?)(#4/5/2006 10:30:00 AM#, doc.DocDate)
        Assert.Equal(#4/6/2006 11:00:00 AM#, doc.RecordDateTime)
        ' Valid dates keep their time of day and log nothing for D-8.
        Assert.DoesNotContain("D-8", log())

        doc = DocumentTextCleaner.Clean(Fields("DocNumber", S, "D-9", "RecordDate", D, Nothing, "Consideration", S, "N/A"))
        Assert.Equal(#1/1/1900#, doc.RecordDateTime)
        ' A null record date prints as nothing, which gives "date ." in the message.
        Assert.Contains("D-9> Invalid record date . Defaulting to 1/1/1900.", log())
        Assert.Contains("D-9> Invalid consideration N/A", log())
    End Sub

    <Fact>
    Public Sub MarriageLicenseDatesBefore1801AreLoggedAndCleared()
        Dim log = CaptureLog()
        ' DocNumber feeds LicenseNumber. The same 1801 cutoff clears ApplicationDate while keeping
        ' MarriageDate.
        Dim license = MarriageLicenseTextCleaner.Clean(Fields("DocNumber", S, "ML-9", "RecordedDate", D, "6/7/1990 2:30:00 PM",
                                                              "ApplicationDate", D, "5/1/1800", "MarriageDate", D, "5/1/1801",
                                                              "ReturnedDate", D, "6/20/1990"))
        Assert.Equal("ML-9", license.LicenseNumber)
        Assert.Null(license.ApplicationDate)
        Assert.Equal(Of Date?)(#5/1/1801#, license.MarriageDate)
        Assert.Equal(Of Date?)(#6/7/1990 2:30:00 PM#, license.RecordedDate)
        Assert.Equal(Of Date?)(#6/20/1990#, license.ReturnedDate)
        Assert.Contains("ML-9> Invalid application date 5/1/1800", log())

        ' An unparseable ReturnedDate is cleared and logged, and a HowRelated of "cousin" sets
        ' AreApplicantsRelated.
        license = MarriageLicenseTextCleaner.Clean(Fields("DocNumber", S, "ML-10", "ReturnedDate", D, "x", "HowRelated", S, "cousin"))
        Assert.Null(license.ReturnedDate)
        Assert.True(license.AreApplicantsRelated)
        Assert.Contains("ML-10> Invalid returned date x", log())
    End Sub

    <Fact>
    Public Sub InstrumentNameAndCodeAreCutAndLogged()
        Dim log = CaptureLog()
        ' A 51-character name is cut to 50 and a 16-character code to 15, and each log line
        ' carries the full original value.
        Dim inst = InstrumentTextCleaner.Clean(Fields("InstrumentName", S, New String("N"c, 51), "InstrumentCode", S, "ABCDEFGHIJKLMNOP"))
        Assert.Equal(New String("N"c, 50), inst.InstName)
        Assert.Equal("ABCDEFGHIJKLMNO", inst.InstCode)
        Assert.Contains("Truncating Instrument name " & New String("N"c, 51), log())
        Assert.Contains("Truncating instrument code ABCDEFGHIJKLMNOP", log())
    End Sub

End Class
