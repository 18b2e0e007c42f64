''' <summary>
''' Copies named field values from a list onto a new CleanedUpParty, then limits the party name to
''' 70 characters. Each field is matched by its exact name, unmatched names are ignored, and a
''' repeated name overwrites the earlier value. An over-long name is logged through frmMain before
''' it is cut.
''' </summary>
Public Class PartyTextCleaner

    Public Shared Function Clean(ByVal dirtyFields As List(Of DirtyFieldData)) As CleanedUpParty
        Dim cleanedUpParty As New CleanedUpParty
        Dim DocNumber As String
        Dim PartyName As String
        Dim PartyType As Integer
        Dim SortOrder As Integer
        Dim partyTypeText As String


        ' PartyType and SortOrder pass through Integer locals, so their values are converted to
        ' Integer on assignment.
        For Each fdata In dirtyFields
            Select Case fdata.FieldName
                Case "DocNumber"
                    DocNumber = fdata.SingleValue
                    cleanedUpParty.DocNumber = DocNumber
                Case "PartyName"
                    PartyName = fdata.SingleValue
                    cleanedUpParty.PartyName = PartyName
                Case "PartyType"
                    PartyType = fdata.SingleValue
                    cleanedUpParty.PartyType = PartyType
                Case "SortOrder"
                    SortOrder = fdata.SingleValue
                    cleanedUpParty.SortOrder = SortOrder

            End Select
        Next

        ' Only names longer than 70 characters are cut, and one of exactly 70 stays unchanged; an
        ' 85-character name keeps its first 70.
        If cleanedUpParty.PartyName.Length > 70 Then
            If cleanedUpParty.PartyType = 1 Then

                partyTypeText = "grantor"
            ElseIf cleanedUpParty.PartyType = 2 Then

                partyTypeText = "grantee"
            End If
            frmMain.WriteLogEntry(cleanedUpParty.DocNumber + "> truncating " + _
                                  partyTypeText + " party name " + cleanedUpParty.PartyName)

            cleanedUpParty.PartyName = cleanedUpParty.PartyName.Substring(0, 70)
        End If

        Return cleanedUpParty


    End Function

End Class
