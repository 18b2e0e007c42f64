''' <summary>
''' Maps a list of raw field records for one marriage party onto a CleanedUpMarriageParty by
''' visiting each record once and dispatching on FieldName. Most branches copy the text value
''' straight to a property, sometimes under a different name. Two fields are converted to integers,
''' and two are parsed as dates with the same year check used for license dates, but without
''' logging. Records whose names have an empty branch or no branch leave the result untouched, and a
''' repeated name overwrites the earlier value.
''' </summary>
Public Class MarriagePartyTextCleaner

    ''' <summary>
    ''' Each call returns a new object, and an empty list gives all defaults.
    ''' </summary>
    Public Shared Function Clean(dirtyFields As List(Of DirtyFieldData)) As CleanedUpMarriageParty
        Dim marriageParty As New CleanedUpMarriageParty
        For Each dirtyField In dirtyFields
            Select Case dirtyField.FieldName
                Case "DocNumber"
                    'ignore
                Case "Type"
                    ' CInt rounds a decimal to the nearest even integer, so "1.5" and "2.5" both
                    ' become 2. Text that is not numeric makes CInt throw, which aborts the whole
                    ' Clean call instead of skipping this field.
                    Dim partyType As Integer = CInt(dirtyField.SingleValue)
                    marriageParty.PartyType = partyType
                Case "FirstName"
                    'deleted for now
                Case "MiddleName"
                    'deleted for now
                Case "LastName"
                    'deleted for now
                Case "MaidenName"
                    ' The source MaidenName feeds BirthName, while the source BirthName record
                    ' below is not mapped.
                    Dim maidenName As String = dirtyField.SingleValue
                    marriageParty.BirthName = maidenName
                Case "SSN"
                    Dim ssn As String = dirtyField.SingleValue
                    marriageParty.SSN = ssn
                Case "Street"
                    Dim residenceStreet As String = dirtyField.SingleValue
                    marriageParty.Street = residenceStreet
                Case "City"
                    Dim residenceCity As String = dirtyField.SingleValue
                    marriageParty.City = residenceCity
                Case "State"
                    Dim residenceState As String = dirtyField.SingleValue
                    marriageParty.State = residenceState
                Case "Zip"
                    'deleted for now
                Case "POB"
                    Dim pob As String = dirtyField.SingleValue
                    marriageParty.POB = pob
                Case "DOB"
                    ' Nothing skips the field. Otherwise the text must parse and have a year after
                    ' 1800: "7/4/1960" is kept and "7/4/1799" clears DOB. Unlike the license
                    ' dates, no log entry is written.
                    If Not dirtyField.SingleValue Is Nothing Then
                        Dim dobTemp As String = dirtyField.SingleValue
                        If IsDate(dobTemp) AndAlso Year(CDate(dobTemp)) > 1800 Then
                            marriageParty.DOB = CDate(dobTemp)
                        Else
                            marriageParty.DOB = Nothing
                        End If
                    End If
                Case "DateEnded"
                    If Not dirtyField.SingleValue Is Nothing Then
                        Dim dateEndedTemp As String = dirtyField.SingleValue
                        ' Follows the same rule as DOB, so a failed parse or an early year clears
                        ' DateEnded without any log entry.
                        If IsDate(dateEndedTemp) AndAlso Year(CDate(dateEndedTemp)) > 1800 Then
                            marriageParty.DateEnded = CDate(dateEndedTemp)
                        Else
                            marriageParty.DateEnded = Nothing
                        End If
                    End If
                Case "Education"
                    'deleted for now
                Case "ProofType"
                    'deleted for now
                Case "BirthPlace"
                    Dim birthPlace As String = dirtyField.SingleValue
                    marriageParty.BirthPlace = birthPlace
                Case "CourtType"
                    'deleted for now
                Case "PreviousMarriageLocation"
                    Dim previousMarriageLocation As String = dirtyField.SingleValue
                    marriageParty.PreviousMarriageLocation = previousMarriageLocation
                Case "EndReason"
                    Dim endReason As String = dirtyField.SingleValue
                    ' EndReason is stored as PreviousEndReason.
                    marriageParty.PreviousEndReason = endReason
                Case "BirthName"
                    'deleted for now
                Case "ResidenceCounty"
                    ' ResidenceCounty is stored in the County property.
                    Dim county As String = dirtyField.SingleValue
                    marriageParty.County = county
                Case "Race"
                    Dim race As String = dirtyField.SingleValue
                    marriageParty.Race = race
                Case "MaritalStatus"
                    'deleted for now
                Case "DivorceLocation"
                    'deleted for now
                Case "MarriageCount"
                    ' Converted with CInt like Type, so the same rounding applies and non-numeric
                    ' text throws in the same way.
                    Dim marriageCount As Integer = CInt(dirtyField.SingleValue)
                    marriageParty.MarriageCount = marriageCount
                Case "InCityLimits"
                    'deleted for now
                Case "AltStreet"
                    'deleted for now
                Case "AltCity"
                    'deleted for now
                Case "AltState"
                    'deleted for now
                Case "AltZip"
                    'deleted for now
                Case "AltCounty"
                    'deleted for now
                Case "AltAddress"
                    'deleted for now
                Case "AltInCityLimits"
                    'deleted for now
                Case "AltFirstName"
                    ' Only the name parts of the alternate group are copied; the alternate address
                    ' fields above are not mapped.
                    Dim altFirstName As String = dirtyField.SingleValue
                    marriageParty.AltFirstName = altFirstName
                Case "AltMiddleName"
                    Dim altMiddleName As String = dirtyField.SingleValue
                    marriageParty.AltMiddleName = altMiddleName
                Case "AltLastName"
                    Dim altLastName As String = dirtyField.SingleValue
                    marriageParty.AltLastName = altLastName
                Case "PreviousFirstName"
                    Dim prevFirstName As String = dirtyField.SingleValue
                    marriageParty.PrevFirstName = prevFirstName
                Case "PreviousMiddleName"
                    Dim prevMiddleName As String = dirtyField.SingleValue
                    marriageParty.PrevMiddleName = prevMiddleName
                Case "PreviousLastName"
                    Dim prevLastName As String = dirtyField.SingleValue
                    marriageParty.PrevLastName = prevLastName
                Case "HasFelonyConviction"
                    'deleted for now
                Case "FelonyLocation"
                    'deleted for now
                Case "FatherName"
                    'deleted for now
                Case "FatherPOB"
                    'deleted for now
                Case "MotherName"
                    'deleted for now
                Case "MotherPOB"
                    'deleted for now
                Case "ApproximateEndDate"
            End Select
        Next
        Return marriageParty
    End Function

End Class
