' Stand-in for the destination database's storage library (ConversionStorage), which can't be had
' here. Each store inserts its records, with parameters, into the destination table that TelnoVel's
' own SQL reads back, and nowhere else, so "SELECT IDENT_CURRENT('<table>')" after a store gives
' the new row's ID.
Imports ConversionStorage.Domain

Namespace ConversionStorage

    Public Class DataController
        Friend Shared ConnectionString As String

        ''' <summary>
        ''' Every store connects with this string, made in the form of TelnoVel's SQLCLIENT_CONSTR.
        ''' </summary>
        Public Shared Function CreateConnectionString(ByVal server As String, ByVal database As String) As String
            ConnectionString = "Data Source=" & server & ";Initial Catalog=" & database & ";Integrated Security=SSPI;"
            Return ConnectionString
        End Function

        Public Shared ReadOnly Property Instruments As New InstrumentStore
        Public Shared ReadOnly Property Documents As New DocumentStore
        Public Shared ReadOnly Property DocumentInstruments As New DocumentInstrumentStore
        Public Shared ReadOnly Property receipt As New ReceiptStore
        Public Shared ReadOnly Property receiptitem As New ReceiptItemStore
        Public Shared ReadOnly Property transaction As New TransactionStore
        Public Shared ReadOnly Property EventLogProvider As New EventLogStore
        Public Shared ReadOnly Property Parties As New PartyStore
        Public Shared ReadOnly Property legals As New LegalStore
        Public Shared ReadOnly Property MarriageLicense As New MarriageLicenseStore
        Public Shared ReadOnly Property MarriageParty As New MarriagePartyStore
    End Class

    ''' <summary>
    ''' Inserts a record's properties into one table, each under its own name unless renamed.
    ''' </summary>
    Public MustInherit Class TableStore
        Private ReadOnly mTable As String
        Private ReadOnly mRenames As New Dictionary(Of String, String)

        Protected Sub New(ByVal table As String, ByVal ParamArray renames() As String)
            mTable = table
            For i As Integer = 0 To renames.Length - 1 Step 2
                mRenames(renames(i)) = renames(i + 1)
            Next
        End Sub

        Protected Sub Insert(ByVal items As IEnumerable)
            Using con As New SqlConnection(DataController.ConnectionString)
                con.Open()
                For Each item As Object In items
                    Using cmd As New SqlCommand("", con)
                        Dim columns As New List(Of String)
                        For Each prop In item.GetType().GetProperties()
                            Dim column As String = If(mRenames.ContainsKey(prop.Name), mRenames(prop.Name), prop.Name)
                            Dim value As Object = prop.GetValue(item)
                            If value Is Nothing Then value = DBNull.Value
                            If TypeOf value Is Global.System.Enum Then value = CInt(value)
                            cmd.Parameters.AddWithValue("@" & column, value)
                            columns.Add(column)
                        Next
                        cmd.CommandText = "INSERT INTO " & mTable & " ([" & String.Join("], [", columns) & _
                            "]) VALUES (@" & String.Join(", @", columns) & ")"
                        cmd.ExecuteNonQuery()
                    End Using
                Next
            End Using
        End Sub
    End Class

    Public Class InstrumentStore
        Inherits TableStore
        Friend Sub New()
            MyBase.New("Instruments")
        End Sub
        Public Sub StoreInstrument(ByVal inst As Instrument)
            Insert({inst})
        End Sub
    End Class

    Public Class DocumentStore
        Inherits TableStore
        Friend Sub New()
            MyBase.New("Documents", "DocNum", "DocNumber", "RecDateTime", "RecordDateTime", "DeptID", "DepartmentID", "CustID", "CustomerID")
        End Sub
        Public Sub StoreDocument(ByVal doc As Document)
            Insert({doc})
        End Sub
    End Class

    Public Class DocumentInstrumentStore
        Inherits TableStore
        Friend Sub New()
            MyBase.New("DocInstruments", "DocumentId", "DocID", "InstrumentId", "InstrumentID")
        End Sub
        Public Sub StoreDocumentInstrument(ByVal docInst As DocumentInstrument)
            Insert({docInst})
        End Sub
    End Class

    Public Class ReceiptStore
        Inherits TableStore
        Friend Sub New()
            MyBase.New("Receipts", "CustomeriD", "CustomerID")
        End Sub
        Public Sub StoreReceipt(ByVal rcpt As Receipt)
            Insert({rcpt})
        End Sub
    End Class

    Public Class ReceiptItemStore
        Inherits TableStore
        Friend Sub New()
            MyBase.New("ReceiptItems")
        End Sub
        Public Sub StoreReceiptItems(ByVal items As List(Of ReceiptItem))
            Insert(items)
        End Sub
    End Class

    Public Class TransactionStore
        Inherits TableStore
        Friend Sub New()
            MyBase.New("Transactions")
        End Sub
        Public Sub StoreTransactions(ByVal transactions As List(Of Transaction))
            Insert(transactions)
        End Sub
    End Class

    Public Class EventLogStore
        Inherits TableStore
        Friend Sub New()
            MyBase.New("EventLogs")
        End Sub
        Public Sub StoreEventLogs(ByVal events As List(Of EventLog))
            Insert(events)
        End Sub
    End Class

    Public Class PartyStore
        Inherits TableStore
        Friend Sub New()
            MyBase.New("Parties", "DocumentID", "DocID")
        End Sub
        Public Sub StoreParties(ByVal parties As List(Of Party))
            Insert(parties)
        End Sub
    End Class

    Public Class LegalStore
        Inherits TableStore
        Friend Sub New()
            MyBase.New("Legals")
        End Sub
        Public Sub StoreLegal(ByVal legal As Legal)
            Insert({legal})
        End Sub
    End Class

    Public Class MarriageLicenseStore
        Inherits TableStore
        Friend Sub New()
            MyBase.New("MarriageLicenses", "RecordeByTitle", "RecordedByTitle")
        End Sub
        Public Sub StoreLicenses(ByVal licenses As List(Of MarriageLicense))
            Insert(licenses)
        End Sub
    End Class

    Public Class MarriagePartyStore
        Inherits TableStore
        Friend Sub New()
            MyBase.New("MarriageParties", "MarrigeCount", "MarriageCount")
        End Sub
        Public Sub StoreMarriageParties(ByVal parties As List(Of MarriageParty))
            Insert(parties)
        End Sub
    End Class

End Namespace
