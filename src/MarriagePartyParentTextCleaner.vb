''' <summary>
''' Walks the raw field records for a marriage party's parent and matches each one by FieldName, but
''' every listed branch is empty, so no property is set. The returned CleanedUpMarriagePartyParent
''' is always a new default instance, whatever the list holds, including an empty list. Names that
''' are not listed fall through the Select with the same lack of effect.
''' </summary>
Public Class MarriagePartyParentTextCleaner

    Public Shared Function Clean(dirtyFields As List(Of DirtyFieldData)) As CleanedUpMarriagePartyParent
        Dim marriagePartyParent As New CleanedUpMarriagePartyParent
        For Each dirtyField In dirtyFields
            Select Case dirtyField.FieldName
                Case "DocNumber"
                    'ignore
                Case "Type"
                    'ignore
                Case "PartyID"
                    'ignore
                Case "FirstName"
                    'ignore
                Case "MiddleName"
                    'ignore
                Case "LastName"
                    'ignore
                Case "FullName"
                    'ignore
                Case "MaidenName"
                    'ignore
                Case "City"
                    'ignore
                Case "State"
                    'ignore
                Case "POB"
                    'ignore
                Case "Location"
                    'ignore
                Case "Address"
                    'ignore
                Case "Zip"
                    'ignore
            End Select
        Next
        Return marriagePartyParent
    End Function

End Class
