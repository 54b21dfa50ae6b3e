''' <summary>
''' The host's setup, copied here at the start of every COM call, and the mappings from the
''' product's own codes to the values of the carrier's published enumerations.
''' </summary>
Module FedEx_Data2XML

    ''' <summary>
    ''' Module-level copies of the setup, one per setting and named after it. Each starts empty and
    ''' is overwritten by every COM call, so these fields hold whichever setup was copied last,
    ''' shared by everything in the process.
    ''' </summary>
    Public Connect2ServerURL As String = String.Empty
    Public Path_SOAPEnvelope As String = String.Empty
    Public Path_SaveDocXML As String = String.Empty
    Public Web_CspCredential_Key As String = String.Empty
    Public Web_CspCredential_Pass As String = String.Empty
    Public Web_UserCredential_Key As String = String.Empty
    Public Web_UserCredential_Pass As String = String.Empty
    Public CSP_AccountNumber As String = String.Empty
    Public CSP_SolutionId As String = String.Empty
    Public CSP_Type As String = String.Empty
    Public Client_AccountNumber As String = String.Empty
    Public Client_MeterNumber As String = String.Empty
    Public Client_ProductId As String = String.Empty
    Public Client_ProductVersion As String = String.Empty
    Public Client_CountryCode As String = String.Empty
    Public OriginLocationId As String = String.Empty
    Public ApplicationId As String = String.Empty
    Public DropoffType As String = String.Empty
    Public PaymentType As String = String.Empty
    Public LabelFormatType As String = String.Empty
    Public LabelImageType As String = String.Empty
    Public LabelStockType As String = String.Empty

    ''' <summary>
    ''' Every message names the module and routine, as in "FedEx_Data2XML.Name(): message", so debug
    ''' output shows where it came from.
    ''' </summary>
    Private Sub error_DebugPint(ByVal routineName As String, ByVal errorDesc As String)
        _Debug.Print_("FedEx_Data2XML." & routineName & "(): " & errorDesc)
    End Sub

    ''' <summary>
    ''' Copies every setting from the VB6 setup object, read late bound under the same names. A
    ''' setup that lacks one of them returns False.
    ''' </summary>
    Public Function Convert_VB6Setup2DotNetObject(ByVal objVB6_Setup As Object) As Boolean
        ' Each read is late bound, so a member the setup lacks throws and lands in the Catch.
        ' Fields copied before that point keep the new values; those after it keep the previous
        ' setup's.
        Try
            With objVB6_Setup
                Connect2ServerURL = .Connect2ServerURL
                Path_SOAPEnvelope = .Path_SOAPEnvelope
                Path_SaveDocXML = .Path_SaveDocXML
                Web_CspCredential_Key = .Web_CspCredential_Key
                Web_CspCredential_Pass = .Web_CspCredential_Pass
                Web_UserCredential_Key = .Web_UserCredential_Key
                Web_UserCredential_Pass = .Web_UserCredential_Pass
                CSP_AccountNumber = .CSP_AccountNumber
                CSP_SolutionId = .CSP_SolutionId
                CSP_Type = .CSP_Type
                Client_AccountNumber = .Client_AccountNumber
                Client_MeterNumber = .Client_MeterNumber
                Client_ProductId = .Client_ProductId
                Client_ProductVersion = .Client_ProductVersion
                Client_CountryCode = .Client_CountryCode
                OriginLocationId = .OriginLocationId
                ApplicationId = .ApplicationId
                DropoffType = .DropoffType
                PaymentType = .PaymentType
                LabelFormatType = .LabelFormatType
                LabelImageType = .LabelImageType
                LabelStockType = .LabelStockType
            End With
            ' Reached only when every member was read. The Catch has no Return, so a failure
            ' yields the Boolean default, False.
            Return True
        Catch aerr As Exception
            error_DebugPint("Convert_VB6Setup2DotNetObject", aerr.Message)
        End Try
    End Function

    ''' <summary>
    ''' For the form's Load test only: the folder its saved ship reply lies in, where the labels
    ''' read from it are saved too, and the label image type. No credential is set.
    ''' </summary>
    Public Sub Test_LoadCredentials()
        ' A fixed Windows folder. Every other setting, the credentials and server URL included,
        ' keeps whatever the last copied setup left.
        Path_SaveDocXML = "C:\Users\jdoe\Documents\SPECS\FedEx\WSDLs - Web Services\Test"
        LabelImageType = "PDF"
    End Sub

    Public Function GetShipTimeStamp(ByVal shipDate As DateTime) As String
        ' The invariant culture keeps the separators fixed. zzz writes the local offset with a
        ' colon, giving the form yyyy-MM-ddTHH:mm:ss±hh:mm.
        Return shipDate.ToString("yyyy-MM-ddTHH:mm:sszzz", Globalization.CultureInfo.InvariantCulture)
    End Function

    Public Function GetShipDate_IntlFormat(ByVal shipDate As DateTime) As String
        ' Delegates to _Date.DateTime2DateString with the international flag, giving yyyy-MM-dd.
        Return _Date.DateTime2DateString(shipDate, True)
    End Function

    ''' <summary>
    ''' The product's service codes, such as FEDEX_GND, to the carrier's ServiceType. A code that
    ''' is not one of them is passed on as it is.
    ''' </summary>
    Public Function GetServiceType(ByVal serviceABBR As String) As String
        ' UCase makes the matching case-insensitive, but an unmatched code is returned as it came
        ' in, not upper-cased: "fedex_gnd" gives FEDEX_GROUND, while "fedex_xyz" gives fedex_xyz.
        Select Case UCase(serviceABBR)
            Case "FEDEX_GND" : Return "FEDEX_GROUND"
            Case "FEDEX_HD" : Return "GROUND_HOME_DELIVERY"
            Case "FEDEX_ES" : Return "FEDEX_EXPRESS_SAVER"
            Case "FEDEX_2D" : Return "FEDEX_2_DAY"
            Case "FEDEX_2DAM" : Return "FEDEX_2_DAY_AM"
            Case "FEDEX_SO" : Return "STANDARD_OVERNIGHT"
            Case "FEDEX_PO" : Return "PRIORITY_OVERNIGHT"
            Case "FEDEX_FO" : Return "FIRST_OVERNIGHT"
            Case "FEDEX_IE" : Return "INTERNATIONAL_ECONOMY"
            Case "FEDEX_IP" : Return "INTERNATIONAL_PRIORITY"
            Case "FEDEX_IF" : Return "INTERNATIONAL_FIRST"
            Case "FEDEX_1DF" : Return "FEDEX_1_DAY_FREIGHT"
            Case "FEDEX_2DF" : Return "FEDEX_2_DAY_FREIGHT"
            Case "FEDEX_3DF" : Return "FEDEX_3_DAY_FREIGHT"
            Case "FEDEX_IEF" : Return "INTERNATIONAL_ECONOMY_FREIGHT"
            Case "FEDEX_IPF" : Return "INTERNATIONAL_PRIORITY_FREIGHT"
        End Select
        Return serviceABBR
    End Function

    ''' <summary>
    ''' Ground services go to FDXG, every other service to FDXE (express).
    ''' </summary>
    Public Function GetCarrierCodeType(ByVal serviceABBR As String) As String
        ' Decides by the mapped name. FEDEX_GND becomes FEDEX_GROUND and FEDEX_HD becomes
        ' GROUND_HOME_DELIVERY; both contain GROUND, so both give FDXG. FEDEX_2D becomes
        ' FEDEX_2_DAY and gives FDXE. An unmapped code containing "ground" in any case also gives
        ' FDXG.
        If _Controls.Contains(GetServiceType(serviceABBR), "GROUND") Then Return "FDXG"
        Return "FDXE"
    End Function

    Public Function GetPackagingType(ByVal packagingType As String) As String
        ' Names must match exactly after upper-casing, so "10kg box" matches. Anything else,
        ' including the sample's "Other" and an empty string, is treated as the shipper's own
        ' packaging.
        Select Case UCase(packagingType)
            Case "ENVELOPE" : Return "FEDEX_ENVELOPE"
            Case "PAK" : Return "FEDEX_PAK"
            Case "BOX" : Return "FEDEX_BOX"
            Case "TUBE" : Return "FEDEX_TUBE"
            Case "10KG BOX" : Return "FEDEX_10KG_BOX"
            Case "25KG BOX" : Return "FEDEX_25KG_BOX"
        End Select
        Return "YOUR_PACKAGING"
    End Function

    ''' <summary>
    ''' A surcharge Description to one of the service names that
    ''' createBlock_SpecialServicesRequested sorts; empty when none fits, and the surcharge is then
    ''' dropped.
    ''' </summary>
    Public Function GetShipmentSpecialServiceType(ByVal description As String) As String
        ' Select Case True takes the first case whose test is True, so the order decides overlaps.
        ' "Home Delivery Appointment" gives HOME_DELIVERY_PREMIUM, not APPOINTMENT_DELIVERY, and
        ' "Saturday Pickup Hold at Location" gives HOLD_AT_LOCATION. Contains returns False for
        ' Nothing, so Nothing gives the empty result.
        Select Case True
            Case _Controls.Contains(description, "Broker") : Return "BROKER_SELECT_OPTION"
            Case _Controls.Contains(description, "Home Delivery") : Return "HOME_DELIVERY_PREMIUM"
            Case _Controls.Contains(description, "Hold Saturday") : Return "HOLD_SATURDAY"
            Case _Controls.Contains(description, "Hold at Location") : Return "HOLD_AT_LOCATION"
            Case _Controls.Contains(description, "Future Day") : Return "FUTURE_DAY_SHIPMENT"
            Case _Controls.Contains(description, "Saturday Pickup") : Return "SATURDAY_PICKUP"
            Case _Controls.Contains(description, "Saturday Delivery") : Return "SATURDAY_DELIVERY"
            Case _Controls.Contains(description, "Weekday Delivery") : Return "WEEKDAY_DELIVERY"
            Case _Controls.Contains(description, "Inside Delivery") : Return "INSIDE_DELIVERY"
            Case _Controls.Contains(description, "Inside Pickup") : Return "INSIDE_PICKUP"
            Case _Controls.Contains(description, "Third Party Consignee") : Return "THIRD_PARTY_CONSIGNEE"
            Case _Controls.Contains(description, "Signature") : Return "SIGNATURE_OPTION"
            Case _Controls.Contains(description, "Dry Ice") : Return "DRY_ICE"
            Case _Controls.Contains(description, "Appointment") : Return "APPOINTMENT_DELIVERY"
            Case _Controls.Contains(description, "Priority Alert") : Return "PRIORITY_ALERT"
            Case _Controls.Contains(description, "Non-Standard Container") : Return "NON_STANDARD_CONTAINER"
            Case _Controls.Contains(description, "Dangerous Goods") : Return "DANGEROUS_GOODS"
        End Select
        Return String.Empty
    End Function

    Public Function GetSignatureOptionType(ByVal description As String) As String
        Select Case True
            ' Indirect must be tested before Direct, because Contains ignores case and "Indirect"
            ' contains "direct". With the order swapped, every indirect description would map to
            ' DIRECT.
            Case _Controls.Contains(description, "Adult") : Return "ADULT"
            Case _Controls.Contains(description, "Indirect") : Return "INDIRECT"
            Case _Controls.Contains(description, "Direct") : Return "DIRECT"
            Case _Controls.Contains(description, "No Signature") : Return "NO_SIGNATURE_REQUIRED"
        End Select
        ' Nothing also reaches this line, since Contains returns False for it.
        Return "SERVICE_DEFAULT"
    End Function

    Public Function GetHomeDeliveryPremiumType(ByVal description As String) As String
        Select Case True
            ' Appointment wins over Evening when a description holds both. Anything else, empty
            ' included, gives DATE_CERTAIN.
            Case _Controls.Contains(description, "Appointment") : Return "APPOINTMENT"
            Case _Controls.Contains(description, "Evening") : Return "EVENING"
        End Select
        Return "DATE_CERTAIN"
    End Function

    ''' <summary>
    ''' Certified funds and money orders are guaranteed funds, cash is cash, anything else any.
    ''' </summary>
    Public Function GetCodCollectionType(ByVal paymentType As String) As String
        Select Case True
            ' One case with two tests, either of which selects it: "Certified Check" and "Money
            ' Order" both give GUARANTEED_FUNDS, while "Company Check" matches neither case and
            ' gives ANY.
            Case _Controls.Contains(paymentType, "Certified"), _Controls.Contains(paymentType, "Money Order") : Return "GUARANTEED_FUNDS"
            Case _Controls.Contains(paymentType, "Cash") : Return "CASH"
        End Select
        Return "ANY"
    End Function

    ''' <summary>
    ''' True adds the COD amount to the shipment's net charge; False collects only the COD surcharge.
    ''' </summary>
    Public Function GetCodAddTransportationChargesType(ByVal addCOD2Total As Boolean) As String
        If addCOD2Total Then Return "ADD_ACCOUNT_NET_CHARGE"
        Return "ADD_ACCOUNT_COD_SURCHARGE"
    End Function

    Public Function GetCodReturnReferenceIndicatorType(ByVal referenceID As String) As String
        ' Only the three listed codes pass through, upper-cased: "po" gives PO, and "Order" gives
        ' REFERENCE.
        Select Case UCase(referenceID)
            Case "INVOICE", "PO", "TRACKING" : Return UCase(referenceID)
        End Select
        Return "REFERENCE"
    End Function

    Public Function GetPurposeOfShipmentType(ByVal typeOfContents As String) As String
        Select Case True
            ' The first match wins: "Gift Sample" gives GIFT. "Return" shares the repair case, so
            ' "Returned goods" gives REPAIR_AND_RETURN. No match, including empty or Nothing,
            ' gives SOLD.
            Case _Controls.Contains(typeOfContents, "Gift") : Return "GIFT"
            Case _Controls.Contains(typeOfContents, "Sample") : Return "SAMPLE"
            Case _Controls.Contains(typeOfContents, "Repair"), _Controls.Contains(typeOfContents, "Return") : Return "REPAIR_AND_RETURN"
            Case _Controls.Contains(typeOfContents, "Personal") : Return "PERSONAL_EFFECTS"
            Case _Controls.Contains(typeOfContents, "Not Sold") : Return "NOT_SOLD"
        End Select
        Return "SOLD"
    End Function

    Public Function GetB13AFilingOptionType(ByVal b13AFilingOption As String) As String
        Select Case True
            ' Tested in order, and the first match wins. A description naming none of the three,
            ' or Nothing, gives NOT_REQUIRED.
            Case _Controls.Contains(b13AFilingOption, "Electronic") : Return "FILED_ELECTRONICALLY"
            Case _Controls.Contains(b13AFilingOption, "Manual") : Return "MANUALLY_ATTACHED"
            Case _Controls.Contains(b13AFilingOption, "Summary") : Return "SUMMARY_REPORTING"
        End Select
        Return "NOT_REQUIRED"
    End Function

    Public Function GetInternationalDocumentContentType(ByVal isDocumentsOnly As Boolean) As String
        ' Only the Boolean decides; nothing about the commodities is read.
        If isDocumentsOnly Then Return "DOCUMENTS_ONLY"
        Return "NON_DOCUMENTS"
    End Function

End Module
