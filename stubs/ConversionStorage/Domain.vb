' Stand-in for the destination database's storage library (ConversionStorage), which can't be had
' here. Its domain records carry the properties that TelnoVel sets; DataController stores them.
Namespace ConversionStorage.Domain

    Public Class Document
        Public Property DocNum As String
        Public Property DocDate As Date?
        Public Property RecDateTime As Date?
        Public Property DeptID As Integer
        Public Property Consideration As Decimal
        Public Property Notes As String
        Public Property CreatorID As Integer
        Public Property DateCreated As Date
        Public Property DateModified As Date
        Public Property DateReturned As Date?
        Public Property DateValidated As Date?
        Public Property Pages As Integer
        Public Property CustID As Integer
        Public Property UCCDesc As String
        Public Property ReturnTo As String
        Public Property ReturnAddress1 As String
        Public Property ReturnAddress2 As String
        Public Property ReturnCity As String
        Public Property ReturnState As String
        Public Property ReturnZip As String
        Public Property FileNumber As String
        Public Property OldDocNumber As String
        Public Property Paid As Decimal
        Public Property eVendorID As Integer
        Public Property ReceivedFrom As String
        Public Property TitleNumber As String
        Public Property ReleasedBy As String
        Public Property ReceiptID As Integer
    End Class

    Public Class DocumentInstrument
        Public Property DocumentId As Integer
        Public Property InstrumentId As Integer
        Public Property Book As String
        Public Property Page As String
    End Class

    Public Class Instrument
        Public Property Name As String
        Public Property Code As String
        Public Property BookTypeID As Integer
        Public Property FeeStructureID As Integer
        Public Property Party1 As String
        Public Property Party2 As String
    End Class

    Public Class Receipt
        Public Property ReceiptNumber As String
        Public Property ReceiptDateTime As Date?
        Public Property Memo As String
        Public Property CustomeriD As Integer
        Public Property CustomerName As String
        Public Property Amount As Decimal
    End Class

    Public Class ReceiptItem
        Public Property ReceiptID As Integer
        Public Property DocID As Integer
        Public Property InstrumentID As Integer
        Public Property ChargeTotal As Decimal
    End Class

    Public Class Transaction
        Public Property ReceiptID As Integer
        Public Property ReceiptItemID As Integer
        Public Property DocID As Integer
        Public Property AccountID As Integer
        Public Property Amount As Decimal
        Public Property PaymentType As String
    End Class

    ''' <summary>
    ''' DefinedType.DocItm, EventLogItemType.DocumentEvent and Enum.EventLogItemType.Document are
    ''' three names of one item type; ItemType stores the same value for each.
    ''' </summary>
    Public Class EventLog
        Public Enum DefinedType
            DocItm = ConversionStorage.Enum.EventLogItemType.Document
        End Enum

        Public Property Title As String
        Public Property Details As String
        Public Property ItemType As ConversionStorage.Enum.EventLogItemType
        Public Property EventDateTime As Date
        Public Property UserID As Integer
        Public Property ItemID As Integer
        Public Property WorkStation As String
    End Class

    Public Enum EventLogItemType
        DocumentEvent = ConversionStorage.Enum.EventLogItemType.Document
    End Enum

    Public Class Party
        Public Property DocumentID As Integer
        Public Property PartyName As String
        Public Property PartyType As Integer
        Public Property SortOrder As Integer
    End Class

    Public Class Legal
        Public Property DocID As Integer
        Public Property CityID As Integer
        Public Property SubdivisionID As Integer
        Public Property Lot As String
        Public Property Block As String
        Public Property Twp As String
        Public Property Rge As String
        Public Property Sec As String
        Public Property Legal As String
        Public Property Notes As String
        Public Property Custom1 As String
        Public Property Custom2 As String
        Public Property Custom3 As String
        Public Property LegalSort As Integer
        Public Property SurveyName As String
        Public Property AbstractNumber As Integer
        Public Property Page As Integer
        Public Property LegalCompare As Long
    End Class

    Public Class MarriageLicense
        Public Property DocID As Integer
        Public Property ReceiptID As Integer
        Public Property LicenseNumber As String
        Public Property IssuedBy As Integer
        Public Property ApplicationDate As Date?
        Public Property IssuedByCounty As String
        Public Property CeremonyCounty As String
        Public Property CeremonyType As String
        Public Property RecordedDocID As Integer
        Public Property AreApplicantsRelated As Boolean
        Public Property HowRelated As String
        Public Property IssuedByTitle As String
        Public Property MarriageLocation As String
        Public Property CeremonyCity As String
        Public Property CeremonyState As String
        Public Property RecordeByTitle As String
        Public Property MarriageDate As Date?
        Public Property ReturnedDate As Date?
        Public Property ResidenceStreet As String
        Public Property ResidenceCity As String
        Public Property ResidenceState As Integer
        Public Property ResidenceZip As String
        Public Property RecordedDate As Date?
    End Class

    Public Class MarriageParty
        Public Property LicenseID As Integer
        Public Property Type As Integer
        Public Property LastName As String
        Public Property FirstName As String
        Public Property MiddleName As String
        Public Property MarrigeCount As Integer
        Public Property CourtType As String
        Public Property POB As Integer
        Public Property ResidenceCounty As String
        Public Property BirthPlace As String
        Public Property DOB As Date?
        Public Property RaceID As Integer
        Public Property DateEnded As Date?
        Public Property EndReasonID As Integer
        Public Property Education As Integer?
        Public Property College As Integer?
        Public Property MaidenName As String
        Public Property MaritalStatus As String
        Public Property ProofDescription As String
        Public Property MaritalStatusID As Integer
        Public Property SSN As String
        Public Property PreviousMarriageLocation As String
        Public Property FatherBirthLocation As String
        Public Property FatherName As String
        Public Property FatherPOB As Integer
        Public Property MotherBirthLocation As String
        Public Property MotherName As String
        Public Property MotherPOB As Integer
        Public Property Street As String
        Public Property City As String
        Public Property State As Integer
        Public Property Zip As String
        Public Property AltCity As String
        Public Property AltCounty As String
        Public Property BirthName As String
        Public Property AltFirstName As String
        Public Property AltMiddleName As String
        Public Property AltLastName As String
        Public Property FelonyLocation As String
        Public Property HasFelonyConviction As Boolean
    End Class

End Namespace

Namespace ConversionStorage.Enum

    Public Enum EventLogItemType
        Document = 1
    End Enum

End Namespace
