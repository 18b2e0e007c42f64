''' <summary>
''' Builds a CleanedUpCustomer from a list of name/value field records, copying each recognised
''' field's SingleValue into the matching property after cutting it to a fixed width. A single pass
''' over the list drives a Select Case on FieldName. The only state carried between iterations is
''' the customer object itself, whose CustName supplies the log prefix for later fields. Each cut
''' writes one line through frmMain.WriteLogEntry. Names with no Case, and the listed dropped names,
''' leave the object unchanged.
''' </summary>
Public Class CustomerTextCleaner
    ''' <summary>
    ''' Each text field is cut to its column width: 50, State 2, Zip 10 and ExternalID 20. Every cut
    ''' is logged with the full original value. The log prefix is the CustName set so far, so fields
    ''' that arrive before CustomerName log with an empty prefix.
    ''' </summary>
    Public Shared Function Clean(ByVal dirtyFields As List(Of DirtyFieldData)) As CleanedUpCustomer
        ' Properties whose field never appears in the list keep whatever value a new
        ' CleanedUpCustomer starts with.
        Dim cleanedCustomer As New CleanedUpCustomer
        ' Fields are handled in list order, so if a name appears twice, the later value overwrites
        ' the earlier one.
        For Each dirtyField As DirtyFieldData In dirtyFields
            ' Matching is on the exact FieldName string; a name with no Case, including a
            ' misspelled one, falls out of the Select with no effect and no log line.
            Select Case dirtyField.FieldName

                Case "CustomerName"
                    Dim custName As String
                    ' There is no Nothing check, so a field with no SingleValue would throw at the
                    ' Length test; the same holds in every branch below.
                    custName = dirtyField.SingleValue
                    If custName.Length > 50 Then
                        ' This line has no name prefix, since it is the name itself being set; the
                        ' full untrimmed name is written before the cut.
                        frmMain.WriteLogEntry("Truncating customer " & custName)
                        ' Substring keeps the first 50 characters: a 63-character name keeps
                        ' characters 0 to 49, and the last 13 are lost.
                        custName = custName.Substring(0, 50)
                    End If
                    cleanedCustomer.CustName = custName
                Case "Address1"
                    Dim add1 As String
                    add1 = dirtyField.SingleValue
                    If add1.Length > 50 Then
                        frmMain.WriteLogEntry(cleanedCustomer.CustName & "> truncating address1 " & add1)
                        add1 = add1.Substring(0, 50)
                    End If
                    cleanedCustomer.Address1 = add1
                Case "Address2"
                    Dim add2 As String = dirtyField.SingleValue
                    If add2.Length > 50 Then
                        frmMain.WriteLogEntry(cleanedCustomer.CustName & "> truncating address2 " & add2)
                        add2 = add2.Substring(0, 50)
                    End If
                    cleanedCustomer.Address2 = add2
                Case "City"
                    Dim city As String
                    city = dirtyField.SingleValue
                    If city.Length > 50 Then
                        frmMain.WriteLogEntry(cleanedCustomer.CustName & "> truncating city " & city)
                        city = city.Substring(0, 50)
                    End If
                    cleanedCustomer.City = city
                Case "State"
                    Dim state As String
                    state = dirtyField.SingleValue
                    ' A spelled-out state such as "Iowa" is cut to "Io".
                    If state.Length > 2 Then
                        frmMain.WriteLogEntry(cleanedCustomer.CustName & "> truncating state " & state)
                        state = state.Substring(0, 2)
                    End If
                    cleanedCustomer.State = state
                Case "Zip"
                    Dim zip As String
                    zip = dirtyField.SingleValue
                    ' A nine-digit zip with a hyphen, "52240-1234", is exactly 10 characters and
                    ' fits.
                    If zip.Length > 10 Then
                        frmMain.WriteLogEntry(cleanedCustomer.CustName & "> truncting zip " & zip)
                        zip = zip.Substring(0, 10)
                    End If
                    cleanedCustomer.Zip = zip
                Case "Phone"
                    Dim phone As String
                    phone = dirtyField.SingleValue
                    If phone.Length > 50 Then
                        frmMain.WriteLogEntry(cleanedCustomer.CustName & "> truncating phone number " & phone)
                        phone = phone.Substring(0, 50)
                    End If
                    cleanedCustomer.Phone = phone
                Case "Fax"
                    Dim fax As String
                    fax = dirtyField.SingleValue
                    If fax.Length > 50 Then
                        frmMain.WriteLogEntry(cleanedCustomer.CustName & "> truncating fax " & fax)
                        fax = fax.Substring(0, 50)
                    End If
                    cleanedCustomer.Fax = fax
                Case "Email"
                    Dim email As String
                    email = dirtyField.SingleValue
                    If email.Length > 50 Then
                        frmMain.WriteLogEntry(cleanedCustomer.CustName & "> truncating e-mail " & email)
                        email = email.Substring(0, 50)
                    End If
                    cleanedCustomer.Email = email
                ' These fields are accepted and dropped.
                Case "Credit", "Debit", "Limit", "Active", "AccountType", "PrintReturnLabels"
                    'deprececated

                Case "ExternalID"
                    Dim externalID As String
                    externalID = dirtyField.SingleValue
                    ' A 24-character ID keeps its first 20 characters, and the logged line shows
                    ' all 24.
                    If externalID.Length > 20 Then
                        frmMain.WriteLogEntry(cleanedCustomer.CustName & "> truncating ExternalID " & externalID)
                        externalID = externalID.Substring(0, 20)
                    End If
                    cleanedCustomer.ExternalID = externalID
                ' Contact and Notes are matched so that they are also dropped.
                Case "Contact", "Notes"
            End Select
        Next
        ' Returned even when no field matched, in which case every property is still at its
        ' starting value.
        Return cleanedCustomer
    End Function

End Class
