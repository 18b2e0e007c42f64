''' <summary>
''' Matches each raw party-address record by FieldName, but no branch has a body, so every call
''' returns a new default CleanedUpPartyAddress whatever the list contains.
''' </summary>
Public Class PartyAddressTextCleaner

    Public Shared Function Clean(dirtyFields As List(Of DirtyFieldData)) As CleanedUpPartyAddress
        Dim partyAddress As New CleanedUpPartyAddress
        For Each dirtyField In dirtyFields
            Select Case dirtyField.FieldName
                Case "PartyID"
                Case "Address1"
                Case "Address2"
                Case "City"
                Case "State"
                Case "Zip"
                Case "CityStateZip"
            End Select
        Next
        Return partyAddress
    End Function

End Class
