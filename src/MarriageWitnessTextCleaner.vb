''' <summary>
''' Iterates the raw field records for a marriage witness and matches each one on FieldName, yet
''' every branch is empty, so the result is never populated. Each call returns a fresh default
''' CleanedUpMarriageWitness regardless of input. Unlisted names have no effect, just like the
''' listed ones.
''' </summary>
Public Class MarriageWitnessTextCleaner

    Public Shared Function Clean(dirtyFields As List(Of DirtyFieldData)) As CleanedUpMarriageWitness
        Dim marriageWitness As New CleanedUpMarriageWitness
        For Each dirtyField In dirtyFields
            Select Case dirtyField.FieldName
                Case "DocNumber"
                    'ignore
                Case "LicenseID"
                    'ignore
                Case "Name"
                    'ignore
                Case "City"
                    'ignore
                Case "Type"
                    'ignore
                Case "County"
                    'ignore
                Case "State"
                    'ignore
                Case "FirstName"
                    'ignore
                Case "LastName"
                    'ignore
                Case "Title"
                    'delete for now
                Case "Street"
                    'ignore
                Case "Zip"
                    'ignore
                Case "CredentialsRecorded"
            End Select
        Next
        Return marriageWitness
    End Function

End Class
