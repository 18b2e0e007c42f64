''' <summary>
''' Turns a list of raw name/value field records for a marriage license into one
''' CleanedUpMarriageLicense by walking the list once and routing each record by FieldName to a
''' property. Text fields are copied as they are, four date fields are parsed and range-checked, and
''' the related flag is derived from the HowRelated text. Names with no branch, or with an empty
''' branch, change nothing. The local docNumber carries over between iterations so date-failure log
''' lines can be prefixed with it, which makes that prefix depend on where DocNumber sits in the
''' list.
''' </summary>
Public Class MarriageLicenseTextCleaner

    ''' <summary>
    ''' Builds one result from the whole list; when a field name appears more than once, the last
    ''' record wins because each branch overwrites its property. An empty list returns a license
    ''' with every property at its default.
    ''' </summary>
    Public Shared Function Clean(dirtyFields As List(Of DirtyFieldData)) As CleanedUpMarriageLicense
        ' Holds the DocNumber seen so far; a date logged before the DocNumber record is reached
        ' gets a Nothing prefix, which concatenates as an empty string.
        Dim docNumber As String
        Dim marriageLicense As New CleanedUpMarriageLicense
        For Each dirtyField In dirtyFields
            Select Case dirtyField.FieldName
                Case "DocNumber"
                    docNumber = dirtyField.SingleValue
                    marriageLicense.LicenseNumber = docNumber
                Case "LicenseNumber"
                    'ignored for now
                Case "ApplicationDate"
                    ' A Nothing value skips validation and logging entirely, so ApplicationDate
                    ' keeps whatever it already held.
                    If Not dirtyField.SingleValue Is Nothing Then
                        Dim applicationDateTemp As String = dirtyField.SingleValue
                        ' Accepts only text that IsDate can parse and whose year is after 1800:
                        ' "5/2/1994" passes, "5/2/1750" parses but fails the year test, and "n/a"
                        ' fails IsDate. AndAlso keeps CDate from running on unparseable text,
                        ' where it would throw.
                        If IsDate(applicationDateTemp) AndAlso Year(CDate(applicationDateTemp)) > 1800 Then
                            marriageLicense.ApplicationDate = CDate(applicationDateTemp)
                        Else
                            ' A rejected date is logged through the main form with the document
                            ' number as prefix, then the property is cleared rather than left with
                            ' a value from an earlier record.
                            frmMain.WriteLogEntry(docNumber & "> Invalid application date " & applicationDateTemp)
                            marriageLicense.ApplicationDate = Nothing
                        End If
                    End If
                Case "MarriageDate"
                    If Not dirtyField.SingleValue Is Nothing Then
                        Dim marriageDateTemp As String = dirtyField.SingleValue
                        If IsDate(marriageDateTemp) AndAlso Year(CDate(marriageDateTemp)) > 1800 Then
                            marriageLicense.MarriageDate = CDate(marriageDateTemp)
                        Else
                            frmMain.WriteLogEntry(docNumber & "> Invalid marriage date " & marriageDateTemp)
                            marriageLicense.MarriageDate = Nothing
                        End If
                    End If
                Case "IssuedBy"
                    'deleted for now until mapping finalized
                Case "IssuedByCounty"
                    'deleted for now until mapping finalized
                Case "CeremonyType"
                    Dim ceremonyType As String = dirtyField.SingleValue
                    marriageLicense.CeremonyType = ceremonyType
                ' This branch has no body, so AreApplicantsRelated is set only from the HowRelated
                ' text below.
                Case "ApplicantsRelated"
                Case "HowRelated"
                    Dim howRelated As String = dirtyField.SingleValue
                    marriageLicense.HowRelated = howRelated
                    ' Whether the applicants are related is inferred from whether any text was
                    ' given: "cousins" gives True, while an empty string or Nothing gives False.
                    If Not String.IsNullOrEmpty(howRelated) Then
                        marriageLicense.AreApplicantsRelated = True
                    Else
                        marriageLicense.AreApplicantsRelated = False
                    End If
                Case "MaritalStatus"
                    'deleted for now until mapping finalized
                Case "CeremonyCity"
                    Dim ceremonyCity As String = dirtyField.SingleValue
                    marriageLicense.CeremonyCity = ceremonyCity
                Case "CeremonyCounty"
                    Dim ceremonyCounty As String = dirtyField.SingleValue
                    ' The ceremony county is stored in IssuedByCounty, because the IssuedByCounty
                    ' source field itself is not mapped.
                    marriageLicense.IssuedByCounty = ceremonyCounty
                Case "CeremonyState"
                    'deleted for now until mapping finalized
                Case "ReturnedDate"
                    If Not dirtyField.SingleValue Is Nothing Then
                        Dim returnedDateTemp As String = dirtyField.SingleValue
                        If IsDate(returnedDateTemp) AndAlso Year(CDate(returnedDateTemp)) > 1800 Then
                            marriageLicense.ReturnedDate = CDate(returnedDateTemp)
                        Else
                            frmMain.WriteLogEntry(docNumber & "> Invalid returned date " & returnedDateTemp)
                            marriageLicense.ReturnedDate = Nothing
                        End If
                    End If
                Case "ReturnedBy"
                    'deleted for now until mapping finalized
                Case "ReturnedByTitle"
                    'deleted for now until mapping finalized
                Case "ResidenceStreet"
                    Dim residenceStreet As String = dirtyField.SingleValue
                    marriageLicense.ResidenceStreet = residenceStreet
                Case "ResidenceCity"
                    Dim residenceCity As String = dirtyField.SingleValue
                    marriageLicense.ResidenceCity = residenceCity
                Case "ResidenceState"
                    Dim residenceState As String = dirtyField.SingleValue
                    marriageLicense.ResidenceState = residenceState
                Case "ResidenceZip"
                    Dim residenceZip As String = dirtyField.SingleValue
                    marriageLicense.ResidenceZip = residenceZip
                Case "ResidenceAddress"
                    'deleted for now until mapping finalized
                Case "IssueDate"
                    'deleted for now until mapping finalized
                Case "MarriageLocation"
                    'deleted for now until mapping finalized
                Case "RecordedDate"
                    If Not dirtyField.SingleValue Is Nothing Then
                        Dim recordedDateTemp As String = dirtyField.SingleValue
                        ' Uses the same parse-and-year rule and logging as the other three dates,
                        ' and the logged value is the raw text.
                        If IsDate(recordedDateTemp) AndAlso Year(CDate(recordedDateTemp)) > 1800 Then
                            marriageLicense.RecordedDate = CDate(recordedDateTemp)
                        Else
                            frmMain.WriteLogEntry(docNumber & "> Invalid recorded date " & recordedDateTemp)
                            marriageLicense.RecordedDate = Nothing
                        End If
                    End If
                Case "RecordedBy"
                    'deleted for now until mapping finalized
                Case "RecordedByTitle"
            End Select
        Next
        Return marriageLicense
    End Function

End Class
