''' <summary>
''' Builds SOAP request documents for the FedEx web services (registration, subscription, version
''' capture, address validation, service availability, ship, delete, rate and ground close) and
''' reads their replies. Each Request_ function loads the SOAP-Envelope.xml template into the
''' caller's XmlDocument and appends one request element under the root's last child. It fills that
''' element in a fixed order through private builders, each of which appends elements and reports
''' success, then saves the file under Path_SaveDocXML. Each Reply_ function first sets the shared
''' _XML.TagPrefix via isTagPrefixed so prefixTag matches prefixed names. It then reads
''' HighestSeverity, extracts values or gathers Message texts, and saves the reply.
''' </summary>
Module FedEx_XML

#Region " PRIVATE "

    Private Sub error_DebugPint(ByVal routineName As String, ByVal errorDesc As String)
        MsgBox(String.Format( _
               "FedEx_XML.{0}(): {1}", _
               routineName, _
               errorDesc), MsgBoxStyle.Exclamation)

        _Debug.Print_(String.Format( _
               "FedEx_XML.{0}(): {1}", _
               routineName, _
               errorDesc))
    End Sub

    ''' <summary>
    ''' Appends a block named by blockName that holds only PostalCode and then CountryCode of the
    ''' contact. Request_ServiceAvailability uses it twice: as Origin with the ship-from contact and
    ''' as Destination with the ship-to contact. The result is False when the block itself cannot be
    ''' created.
    ''' </summary>
    Private Function createBlock_withCountryCode( _
                ByVal blockName As String, _
                ByVal xdoc As Xml.XmlDocument, _
                ByVal xParent As Xml.XmlElement, _
                ByVal objContact As _baseContact, _
                ByRef xBlock As Xml.XmlElement _
            ) As Boolean

        Dim isSuccess As Boolean = False
        Dim xblockChild As Xml.XmlElement = Nothing

        If _XML.Element_CreateChild(xdoc, blockName, xParent, xBlock) Then
            _XML.Element_CreateChild_WithValue(xdoc, "PostalCode", objContact.Zip, xBlock)
            ' Only the CountryCode write decides the result. A failed PostalCode write goes
            ' unreported, so a block can count as good while lacking its postal code.
            isSuccess = _XML.Element_CreateChild_WithValue(xdoc, "CountryCode", objContact.CountryCode, xBlock)
        End If

        Return isSuccess
    End Function

    ''' <summary>
    ''' Builds the one address entry sent by Request_AddressValidation: AddressId holds the
    ''' contact's ContactID as text, followed by CompanyName and a nested Address from
    ''' createComplexType_Address. The AddressId and CompanyName writes are not checked. The result
    ''' is the address helper's, which is True only after every element down to Residential was
    ''' written.
    ''' </summary>
    Private Function createBlock_AddressesToValidate( _
                ByVal xdoc As Xml.XmlDocument, _
                ByVal xParent As Xml.XmlElement, _
                ByVal objContact As _baseContact, _
                ByRef xBlock As Xml.XmlElement _
            ) As Boolean

        Dim isSuccess As Boolean = False
        Dim xblockChild As Xml.XmlElement = Nothing

        If _XML.Element_CreateChild(xdoc, "AddressesToValidate", xParent, xBlock) Then
            _XML.Element_CreateChild_WithValue(xdoc, "AddressId", objContact.ContactID.ToString, xBlock)
            _XML.Element_CreateChild_WithValue(xdoc, "CompanyName", objContact.CompanyName, xBlock)
            isSuccess = createComplexType_Address(xdoc, "Address", xBlock, objContact)
        End If

        Return isSuccess
    End Function

    ''' <summary>
    ''' Writes a fixed set of validation options, with "1" and "0" as flag values and MEDIUM, LOOSE
    ''' and TIGHT as accuracy levels for street, directional and company name matching. None of the
    ''' option writes is checked, so once the Options element exists the function returns True.
    ''' </summary>
    Private Function createBlock_AddressOptions( _
                ByVal xdoc As Xml.XmlDocument, _
                ByVal xParent As Xml.XmlElement, _
                ByRef xBlock As Xml.XmlElement _
            ) As Boolean

        Dim isSuccess As Boolean = False
        Dim xblockChild As Xml.XmlElement = Nothing

        If _XML.Element_CreateChild(xdoc, "Options", xParent, xBlock) Then
            _XML.Element_CreateChild_WithValue(xdoc, "VerifyAddresses", "1", xBlock)
            _XML.Element_CreateChild_WithValue(xdoc, "CheckResidentialStatus", "1", xBlock)
            ' Up to ten matches are asked for, but Reply_AddressValidation stops after the third
            ' Address block. Any further matches stay only in the saved reply file.
            _XML.Element_CreateChild_WithValue(xdoc, "MaximumNumberOfMatches", "10", xBlock)
            _XML.Element_CreateChild_WithValue(xdoc, "StreetAccuracy", "MEDIUM", xBlock)
            _XML.Element_CreateChild_WithValue(xdoc, "DirectionalAccuracy", "LOOSE", xBlock)
            _XML.Element_CreateChild_WithValue(xdoc, "CompanyNameAccuracy", "TIGHT", xBlock)
            _XML.Element_CreateChild_WithValue(xdoc, "ConvertToUpperCase", "0", xBlock)
            _XML.Element_CreateChild_WithValue(xdoc, "RecognizeAlternateCityNames", "1", xBlock)
            _XML.Element_CreateChild_WithValue(xdoc, "ReturnParsedElements", "0", xBlock)
            isSuccess = True
        End If

        Return isSuccess
    End Function

    ''' <summary>
    ''' Builds the RequestedPackages element of a shipment request for one package: optional
    ''' sequence number, insured value, weight, optional dimensions, optional customer reference,
    ''' then the package-level special services. Each step runs only if every earlier checked step
    ''' succeeded. The first failure leaves the block partly built and the function returns False,
    ''' and Request_Shipment takes this result as its own overall result.
    ''' </summary>
    Private Function createBlock_RequestedPackages( _
                ByVal xdoc As Xml.XmlDocument, _
                ByVal xParent As Xml.XmlElement, _
                ByVal objShipment As _baseShipment, _
                ByVal packageSequenceNo As Integer, _
                ByRef xBlock As Xml.XmlElement _
            ) As Boolean

        Dim blnReturn As Boolean = False
        Dim xblockChild As Xml.XmlElement = Nothing
        Dim isSuccess As Boolean = False

        If _XML.Element_CreateChild(xdoc, "RequestedPackages", xParent, xBlock) Then
            ' A sequence number is written only for multi-package shipments. With PackageCount 3
            ' and packageSequenceNo 2 the element holds "2"; a single-package request has none.
            If 1 < objShipment.PackageCount Then
                _XML.Element_CreateChild_WithValue(xdoc, "SequenceNumber", packageSequenceNo.ToString, xBlock)
            End If

            ' Insured value is always sent in USD, with DeclaredValue formatted by ToString. This
            ' sub-block sets the first isSuccess, so if any of its three writes fails nothing
            ' after it is added.
            If _XML.Element_CreateChild(xdoc, "InsuredValue", xBlock, xblockChild) Then
                If _XML.Element_CreateChild_WithValue(xdoc, "Currency", "USD", xblockChild) Then
                    isSuccess = _XML.Element_CreateChild_WithValue(xdoc, "Amount", objShipment.PackageDetails.DeclaredValue.ToString, xblockChild)
                End If
            End If

            If isSuccess Then
                ' xblockChild is reused for each nested block; after this call it points at the
                ' new Weight element, no longer at InsuredValue.
                If _XML.Element_CreateChild(xdoc, "Weight", xBlock, xblockChild) Then
                    If _XML.Element_CreateChild_WithValue(xdoc, "Units", "LB", xblockChild) Then
                        isSuccess = _XML.Element_CreateChild_WithValue(xdoc, "Value", objShipment.PackageDetails.Weight_LBs.ToString, xblockChild)
                    End If
                End If
            End If

            If isSuccess Then
                ' Dimensions are sent only when all three measures are non-zero. For example, 12 x
                ' 10 x 8 gives Length 12, Width 10, Height 8 and Units IN, while 12 x 10 x 0
                ' writes no Dimensions and leaves isSuccess True from the weight step.
                If 0 <> objShipment.PackageDetails.Dim_Length AndAlso _
                   0 <> objShipment.PackageDetails.Dim_Width AndAlso _
                   0 <> objShipment.PackageDetails.Dim_Height Then
                    If _XML.Element_CreateChild(xdoc, "Dimensions", xBlock, xblockChild) Then
                        If _XML.Element_CreateChild_WithValue(xdoc, "Length", objShipment.PackageDetails.Dim_Length.ToString, xblockChild) Then
                            If _XML.Element_CreateChild_WithValue(xdoc, "Width", objShipment.PackageDetails.Dim_Width.ToString, xblockChild) Then
                                If _XML.Element_CreateChild_WithValue(xdoc, "Height", objShipment.PackageDetails.Dim_Height.ToString, xblockChild) Then
                                    isSuccess = _XML.Element_CreateChild_WithValue(xdoc, "Units", "IN", xblockChild)
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            If isSuccess Then
                ' The PackageID is sent as a CUSTOMER_REFERENCE only when it is non-empty. An
                ' empty or Nothing PackageID skips the reference and keeps isSuccess as it was.
                If Not String.IsNullOrEmpty(objShipment.PackageDetails.PackageID) Then
                    If _XML.Element_CreateChild(xdoc, "CustomerReferences", xBlock, xblockChild) Then
                        If _XML.Element_CreateChild_WithValue(xdoc, "CustomerReferenceType", "CUSTOMER_REFERENCE", xblockChild) Then
                            isSuccess = _XML.Element_CreateChild_WithValue(xdoc, "Value", objShipment.PackageDetails.PackageID, xblockChild)
                        End If
                    End If
                End If
            End If

            If isSuccess Then
                ' Package-level services are added with the shipment flag set. That function
                ' returns True whenever it is reached, so the result here reflects only the steps
                ' above.
                blnReturn = createBlock_SpecialServicesRequested(xdoc, xBlock, objShipment, True, True)
            End If
        End If

        Return blnReturn
    End Function

    ''' <summary>
    ''' Writes label format, image type and stock type from FedEx_Data2XML settings, each write
    ''' needing the one before it. It then adds a fixed printing orientation and a
    ''' CustomerSpecifiedDetail asking for SHIPPER_ACCOUNT_NUMBER to be masked.
    ''' </summary>
    Private Function createBlock_LabelSpecification( _
                ByVal xdoc As Xml.XmlDocument, _
                ByVal xParent As Xml.XmlElement, _
                ByRef xBlock As Xml.XmlElement _
            ) As Boolean

        Dim isSuccess As Boolean = False
        Dim xblockChild As Xml.XmlElement = Nothing

        If _XML.Element_CreateChild(xdoc, "LabelSpecification", xParent, xBlock) Then
            If _XML.Element_CreateChild_WithValue(xdoc, "LabelFormatType", FedEx_Data2XML.LabelFormatType, xBlock) Then
                If _XML.Element_CreateChild_WithValue(xdoc, "ImageType", FedEx_Data2XML.LabelImageType, xBlock) Then
                    ' The result is set by the stock type write. The orientation and masking
                    ' elements that follow are added without checking, so their failure still
                    ' returns True.
                    isSuccess = _XML.Element_CreateChild_WithValue(xdoc, "LabelStockType", FedEx_Data2XML.LabelStockType, xBlock)
                    _XML.Element_CreateChild_WithValue(xdoc, "LabelPrintingOrientation", "BOTTOM_EDGE_OF_TEXT_FIRST", xBlock)
                    If _XML.Element_CreateChild(xdoc, "CustomerSpecifiedDetail", xBlock, xblockChild) Then
                        _XML.Element_CreateChild_WithValue(xdoc, "MaskedData", "SHIPPER_ACCOUNT_NUMBER", xblockChild)
                    End If
                End If
            End If
        End If

        Return isSuccess
    End Function

    ''' <summary>
    ''' Builds InternationalDetail for a shipment that is not domestic: optional broker party,
    ''' optional duties payment, document content, customs value, commercial invoice, commodities
    ''' and optional export detail. A domestic shipment writes nothing and returns True, so
    ''' Request_Shipment can call this for every shipment.
    ''' </summary>
    Private Function createBlock_InternationalDetail( _
                ByVal xdoc As Xml.XmlDocument, _
                ByVal xParent As Xml.XmlElement, _
                ByVal objShipment As _baseShipment, _
                ByRef xBlock As Xml.XmlElement _
            ) As Boolean

        Dim xblockChild As Xml.XmlElement = Nothing
        Dim xblockChildSub As Xml.XmlElement = Nothing
        Dim blnReturn As Boolean

        ' blnReturn starts as IsDomestic, so for an international shipment it is False until the
        ' Commodities step sets it. Failures of every other part of this block are not reported.
        blnReturn = objShipment.CarrierService.IsDomestic
        If Not blnReturn Then
            If _XML.Element_CreateChild(xdoc, "InternationalDetail", xParent, xBlock) Then

                ' A broker party is written only when the broker company name is non-empty. It
                ' carries an empty account number and takes its TIN type and number from the
                ' commercial invoice.
                If Not String.IsNullOrEmpty(objShipment.BrokerContact.CompanyName) AndAlso _
                   0 <> objShipment.BrokerContact.CompanyName.Length Then
                    createComplexType_Party(xdoc, xBlock, "Broker", objShipment.BrokerContact, String.Empty, objShipment.CommInvoice.IDTinType, objShipment.CommInvoice.IDTinNo)
                End If

                ' Duties payment is written when DutiesPaymentType is non-empty; that value must
                ' not be Nothing, since Length is read directly. createComplexType_Payment adds a
                ' Payor only when its account argument, here DutiesChargeType, is non-empty.
                If 0 <> objShipment.CommInvoice.DutiesPaymentType.Length Then
                    createComplexType_Payment(xdoc, xBlock, "DutiesPayment", objShipment.CommInvoice.DutiesPaymentType, objShipment.CommInvoice.DutiesChargeType, objShipment.CommInvoice.DutiesPayorCountyCode)
                End If

                ' The document content code comes from FedEx_Data2XML, chosen by whether the
                ' shipment holds documents only.
                _XML.Element_CreateChild_WithValue(xdoc, "DocumentContent", FedEx_Data2XML.GetInternationalDocumentContentType(objShipment.IsDocumentsOnly), xBlock)

                If _XML.Element_CreateChild(xdoc, "CustomsValue", xBlock, xblockChild) Then
                    ' CustomsValue is always sent in USD through createComplexType_Money, using
                    ' the invoice value's ToString text.
                    createComplexType_Money(xdoc, xblockChild, objShipment.CommInvoice.CustomsValue.ToString)
                End If

                ' Writes CommercialInvoice only when the invoice has an InvoiceNo; its result is
                ' not checked.
                createElements_InternationalDetail_CommercialInvoice(xdoc, xBlock, objShipment.CommInvoice)
                If _XML.Element_CreateChild(xdoc, "Commodities", xBlock, xblockChild) Then
                    ' This is the only checked step. createComplexType_Commodity returns True once
                    ' NumberOfPieces is written, even for an invoice with zero commodity items.
                    blnReturn = createComplexType_Commodity(xdoc, xblockChild, objShipment.CommInvoice)
                End If

                ' ExportDetail is written only when a B13A filing option is set; the raw option is
                ' translated by FedEx_Data2XML before writing.
                If Not String.IsNullOrEmpty(objShipment.CommInvoice.B13AFilingOption) AndAlso 0 <> objShipment.CommInvoice.B13AFilingOption.Length Then
                    If _XML.Element_CreateChild(xdoc, "ExportDetail", xBlock, xblockChild) Then
                        _XML.Element_CreateChild_WithValue(xdoc, "B13AFilingOption", FedEx_Data2XML.GetB13AFilingOptionType(objShipment.CommInvoice.B13AFilingOption), xblockChild)
                    End If
                End If
            End If
        End If

        Return blnReturn
    End Function

    ''' <summary>
    ''' Writes who pays transport charges: PaymentType from FedEx_Data2XML, then a Payor with the
    ''' client account number and country code. The PaymentType write is unchecked and the result is
    ''' the country code write. The same PaymentType setting also decides, in createBlock_Shipper
    ''' and createBlock_Recipient, which party carries the TIN.
    ''' </summary>
    Private Function createBlock_ShippingChargesPayment( _
                ByVal xdoc As Xml.XmlDocument, _
                ByVal xParent As Xml.XmlElement, _
                ByRef xBlock As Xml.XmlElement _
            ) As Boolean

        Dim blnReturn As Boolean = False
        Dim xblockChild As Xml.XmlElement = Nothing
        Dim isSuccess As Boolean = False

        If _XML.Element_CreateChild(xdoc, "ShippingChargesPayment", xParent, xBlock) Then
            _XML.Element_CreateChild_WithValue(xdoc, "PaymentType", FedEx_Data2XML.PaymentType, xBlock)

            If _XML.Element_CreateChild(xdoc, "Payor", xBlock, xblockChild) Then
                If _XML.Element_CreateChild_WithValue(xdoc, "AccountNumber", FedEx_Data2XML.Client_AccountNumber, xblockChild) Then
                    blnReturn = _XML.Element_CreateChild_WithValue(xdoc, "CountryCode", FedEx_Data2XML.Client_CountryCode, xblockChild)
                End If
            End If
        End If

        Return blnReturn
    End Function

    Private Function createBlock_ContactParty( _
                ByVal elementName As String, _
                ByVal xdoc As Xml.XmlDocument, _
                ByVal xParent As Xml.XmlElement, _
                ByVal objContact As _baseContact, _
                ByRef xBlock As Xml.XmlElement _
            ) As Boolean

        Dim blnReturn As Boolean = False
        Dim xblockChild As Xml.XmlElement = Nothing
        Dim isSuccess As Boolean = False

        If _XML.Element_CreateChild(xdoc, elementName, xParent, xBlock) Then
            If _XML.Element_CreateChild(xdoc, "Contact", xBlock, xblockChild) Then
                If _XML.Element_CreateChild_WithValue(xdoc, "PersonName", objContact.FNameLName, xblockChild) Then
                    If _XML.Element_CreateChild_WithValue(xdoc, "CompanyName", objContact.CompanyName, xblockChild) Then
                        isSuccess = _XML.Element_CreateChild_WithValue(xdoc, "PhoneNumber", _Controls.Replace(objContact.Tel, "-", ""), xblockChild)
                    End If
                End If
            End If

            If isSuccess Then
                blnReturn = createComplexType_Address(xdoc, "Address", xBlock, objContact)
            End If
        End If

        Return blnReturn
    End Function

    ''' <summary>
    ''' Builds the Subscriber block of Request_Subscription: the client account number, a Contact
    ''' through createComplexType_Contact and a nested Address from the shipper's fields. The
    ''' Contact step returns its phone write, so the address is added only after that succeeds. The
    ''' result is the final CountryCode write.
    ''' </summary>
    Private Function createBlock_Subscriber( _
                ByVal xdoc As Xml.XmlDocument, _
                ByVal xParent As Xml.XmlElement, _
                ByVal objShipperInfo As _baseContact, _
                ByRef xBlock As Xml.XmlElement _
            ) As Boolean

        Dim isSuccess As Boolean = False
        Dim xblockChild As Xml.XmlElement = Nothing

        If _XML.Element_CreateChild(xdoc, "Subscriber", xParent, xBlock) Then
            ' The account number write is not checked; a failure here still lets the contact and
            ' address follow.
            _XML.Element_CreateChild_WithValue(xdoc, "AccountNumber", FedEx_Data2XML.Client_AccountNumber, xBlock)
            If createComplexType_Contact(xdoc, xBlock, objShipperInfo) Then
                If _XML.Element_CreateChild(xdoc, "Address", xBlock, xblockChild) Then
                    If _XML.Element_CreateChild_WithValue(xdoc, "StreetLines", objShipperInfo.Addr1, xblockChild) Then
                        ' Here the second street line must be written successfully for the chain
                        ' to go on, even when Addr2 is empty. createComplexType_Address ignores
                        ' that same write. This block also has no Residential element.
                        If _XML.Element_CreateChild_WithValue(xdoc, "StreetLines", objShipperInfo.Addr2, xblockChild) Then
                            If _XML.Element_CreateChild_WithValue(xdoc, "City", objShipperInfo.City, xblockChild) Then
                                If _XML.Element_CreateChild_WithValue(xdoc, "StateOrProvinceCode", objShipperInfo.State, xblockChild) Then
                                    If _XML.Element_CreateChild_WithValue(xdoc, "PostalCode", objShipperInfo.Zip, xblockChild) Then
                                        isSuccess = _XML.Element_CreateChild_WithValue(xdoc, "CountryCode", objShipperInfo.CountryCode, xblockChild)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        Return isSuccess
    End Function

    ''' <summary>
    ''' Builds UserContactAndAddress for Request_RegisterUser: a Contact with a nested PersonName
    ''' split into first and last name, company, phone, fax and email, then a nested Address. The
    ''' address is written only while isSuccess is still True after the contact part. The result is
    ''' the address's CountryCode write.
    ''' </summary>
    Private Function createBlock_UserContactAndAddress( _
                ByVal xdoc As Xml.XmlDocument, _
                ByVal xParent As Xml.XmlElement, _
                ByVal objShipperInfo As _baseContact, _
                ByRef xBlock As Xml.XmlElement _
            ) As Boolean

        Dim blnReturn As Boolean = False
        Dim xblockChild As Xml.XmlElement = Nothing
        Dim xblockGrandChild As Xml.XmlElement = Nothing
        Dim isSuccess As Boolean = False

        If _XML.Element_CreateChild(xdoc, "UserContactAndAddress", xParent, xBlock) Then
            If _XML.Element_CreateChild(xdoc, "Contact", xBlock, xblockChild) Then
                ' The name is split into FirstName and LastName here, while
                ' createComplexType_Contact sends the combined FNameLName as a single PersonName
                ' value.
                If _XML.Element_CreateChild(xdoc, "PersonName", xblockChild, xblockGrandChild) Then
                    If _XML.Element_CreateChild_WithValue(xdoc, "FirstName", objShipperInfo.FName, xblockGrandChild) Then
                        isSuccess = _XML.Element_CreateChild_WithValue(xdoc, "LastName", objShipperInfo.LName, xblockGrandChild)
                    End If
                End If

                If isSuccess Then
                    'note: The name used in WebServices is already trimmed as FName+LName.
                    _XML.Element_CreateChild_WithValue(xdoc, "CompanyName", objShipperInfo.CompanyName, xblockChild)
                    ' The phone is sent as stored, dashes included, whereas
                    ' createComplexType_Contact strips them. If this write fails, isSuccess keeps
                    ' the True from the name step: fax and email are skipped, but the address is
                    ' still written.
                    If _XML.Element_CreateChild_WithValue(xdoc, "PhoneNumber", objShipperInfo.Tel, xblockChild) Then
                        _XML.Element_CreateChild_WithValue(xdoc, "FaxNumber", objShipperInfo.Fax, xblockChild)
                        ' The email write decides whether the Address part follows; the fax write
                        ' is not checked.
                        isSuccess = _XML.Element_CreateChild_WithValue(xdoc, "EMailAddress", objShipperInfo.Email, xblockChild)
                    End If
                End If
            End If

            If isSuccess Then
                ' This is the same six-element address chain as in createBlock_Subscriber. Each
                ' element needs the previous one, including the possibly empty second street line.
                If _XML.Element_CreateChild(xdoc, "Address", xBlock, xblockChild) Then
                    If _XML.Element_CreateChild_WithValue(xdoc, "StreetLines", objShipperInfo.Addr1, xblockChild) Then
                        If _XML.Element_CreateChild_WithValue(xdoc, "StreetLines", objShipperInfo.Addr2, xblockChild) Then
                            If _XML.Element_CreateChild_WithValue(xdoc, "City", objShipperInfo.City, xblockChild) Then
                                If _XML.Element_CreateChild_WithValue(xdoc, "StateOrProvinceCode", objShipperInfo.State, xblockChild) Then
                                    If _XML.Element_CreateChild_WithValue(xdoc, "PostalCode", objShipperInfo.Zip, xblockChild) Then
                                        blnReturn = _XML.Element_CreateChild_WithValue(xdoc, "CountryCode", objShipperInfo.CountryCode, xblockChild)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        Return blnReturn
    End Function

    ''' <summary>
    ''' Writes the shipper's address lines directly under AccountShippingAddress, with no nested
    ''' Address element; Request_Subscription uses it. Every write, including the second street
    ''' line, must succeed for the next one to run. The result is the CountryCode write.
    ''' </summary>
    Private Function createBlock_AccountShippingAddress( _
                ByVal xdoc As Xml.XmlDocument, _
                ByVal xParent As Xml.XmlElement, _
                ByVal objShipperInfo As _baseContact, _
                ByRef xBlock As Xml.XmlElement _
            ) As Boolean

        Dim isSuccess As Boolean = False

        If _XML.Element_CreateChild(xdoc, "AccountShippingAddress", xParent, xBlock) Then
            If _XML.Element_CreateChild_WithValue(xdoc, "StreetLines", objShipperInfo.Addr1, xBlock) Then
                If _XML.Element_CreateChild_WithValue(xdoc, "StreetLines", objShipperInfo.Addr2, xBlock) Then
                    If _XML.Element_CreateChild_WithValue(xdoc, "City", objShipperInfo.City, xBlock) Then
                        If _XML.Element_CreateChild_WithValue(xdoc, "StateOrProvinceCode", objShipperInfo.State, xBlock) Then
                            If _XML.Element_CreateChild_WithValue(xdoc, "PostalCode", objShipperInfo.Zip, xBlock) Then
                                isSuccess = _XML.Element_CreateChild_WithValue(xdoc, "CountryCode", objShipperInfo.CountryCode, xBlock)
                            End If
                        End If
                    End If
                End If
            End If
        End If

        Return isSuccess
    End Function

    ''' <summary>
    ''' Uses the same flat chain as createBlock_AccountShippingAddress under the BillingAddress
    ''' name. Request_RegisterUser calls it with the same shipper contact that fills
    ''' UserContactAndAddress.
    ''' </summary>
    Private Function createBlock_BillingAddress( _
                ByVal xdoc As Xml.XmlDocument, _
                ByVal xParent As Xml.XmlElement, _
                ByVal objShipperInfo As _baseContact, _
                ByRef xBlock As Xml.XmlElement _
            ) As Boolean

        Dim isSuccess As Boolean = False

        If _XML.Element_CreateChild(xdoc, "BillingAddress", xParent, xBlock) Then
            If _XML.Element_CreateChild_WithValue(xdoc, "StreetLines", objShipperInfo.Addr1, xBlock) Then
                If _XML.Element_CreateChild_WithValue(xdoc, "StreetLines", objShipperInfo.Addr2, xBlock) Then
                    If _XML.Element_CreateChild_WithValue(xdoc, "City", objShipperInfo.City, xBlock) Then
                        If _XML.Element_CreateChild_WithValue(xdoc, "StateOrProvinceCode", objShipperInfo.State, xBlock) Then
                            If _XML.Element_CreateChild_WithValue(xdoc, "PostalCode", objShipperInfo.Zip, xBlock) Then
                                isSuccess = _XML.Element_CreateChild_WithValue(xdoc, "CountryCode", objShipperInfo.CountryCode, xBlock)
                            End If
                        End If
                    End If
                End If
            End If
        End If

        Return isSuccess
    End Function

    ''' <summary>
    ''' Chooses how the Recipient party is written. An international shipment whose
    ''' FedEx_Data2XML.PaymentType contains Recipient gets the commercial invoice's TIN type and
    ''' number; domestic shipments and other international ones get no TIN. All branches send an
    ''' empty account number and write under xParent; xBlock is not assigned here.
    ''' </summary>
    Private Function createBlock_Recipient( _
                ByVal xdoc As Xml.XmlDocument, _
                ByVal xParent As Xml.XmlElement, _
                ByVal objShipment As _baseShipment, _
                ByRef xBlock As Xml.XmlElement _
            ) As Boolean

        If objShipment.CarrierService.IsDomestic Then
            Return createComplexType_Party(xdoc, xParent, "Recipient", objShipment.ShipToContact, String.Empty, String.Empty, String.Empty)
        Else
            ' Example: an international shipment whose payment type mentions Recipient attaches
            ' the invoice TIN to the recipient, so the shipper branch below does not carry it
            ' unless the type also contains Third or Party.
            If _Controls.Contains(FedEx_Data2XML.PaymentType, "Recipient") Then
                Return createComplexType_Party(xdoc, xParent, "Recipient", objShipment.ShipToContact, String.Empty, objShipment.CommInvoice.IDTinType, objShipment.CommInvoice.IDTinNo)
            Else
                Return createComplexType_Party(xdoc, xParent, "Recipient", objShipment.ShipToContact, String.Empty, String.Empty, String.Empty)
            End If
        End If
    End Function

    ''' <summary>
    ''' Makes the same choice for the Shipper party. An international shipment whose payment type
    ''' contains Third or Party carries the invoice TIN; both tests are joined with Or, so both are
    ''' evaluated. Every other case, domestic included, sends none.
    ''' </summary>
    Private Function createBlock_Shipper( _
                ByVal xdoc As Xml.XmlDocument, _
                ByVal xParent As Xml.XmlElement, _
                ByVal objShipment As _baseShipment, _
                ByRef xBlock As Xml.XmlElement _
            ) As Boolean

        If objShipment.CarrierService.IsDomestic Then
            Return createComplexType_Party(xdoc, xParent, "Shipper", objShipment.ShipFromContact, String.Empty, String.Empty, String.Empty)
        Else
            If _Controls.Contains(FedEx_Data2XML.PaymentType, "Third") Or _
               _Controls.Contains(FedEx_Data2XML.PaymentType, "Party") Then
                Return createComplexType_Party(xdoc, xParent, "Shipper", objShipment.ShipFromContact, String.Empty, objShipment.CommInvoice.IDTinType, objShipment.CommInvoice.IDTinNo)
            Else
                Return createComplexType_Party(xdoc, xParent, "Shipper", objShipment.ShipFromContact, String.Empty, String.Empty, String.Empty)
            End If
        End If
    End Function

    ''' <summary>
    ''' Creates RequestedShipment, the parent that Request_Shipment passes to every later
    ''' shipment-level builder. It fills four fields in a chain: ship timestamp from the service's
    ''' ShipDate, drop-off type, service type mapped from ServiceABBR, and packaging type. The
    ''' result is the packaging write.
    ''' </summary>
    Private Function createBlock_RequestedShipment( _
                ByVal xdoc As Xml.XmlDocument, _
                ByVal xParent As Xml.XmlElement, _
                ByVal objShipment As _baseShipment, _
                ByRef xBlock As Xml.XmlElement _
            ) As Boolean

        Dim isSuccess As Boolean = False
        Dim xblockChild As Xml.XmlElement = Nothing

        If _XML.Element_CreateChild(xdoc, "RequestedShipment", xParent, xBlock) Then
            If _XML.Element_CreateChild_WithValue(xdoc, "ShipTimestamp", FedEx_Data2XML.GetShipTimeStamp(objShipment.CarrierService.ShipDate), xBlock) Then
                If _XML.Element_CreateChild_WithValue(xdoc, "DropoffType", FedEx_Data2XML.DropoffType, xBlock) Then
                    If _XML.Element_CreateChild_WithValue(xdoc, "ServiceType", FedEx_Data2XML.GetServiceType(objShipment.CarrierService.ServiceABBR), xBlock) Then
                        isSuccess = _XML.Element_CreateChild_WithValue(xdoc, "PackagingType", FedEx_Data2XML.GetPackagingType(objShipment.PackageDetails.PackagingType), xBlock)

                        ' TotalWeight is added only for multi-package shipments, using this
                        ' package's Weight_LBs in LB. Its result is ignored, so it cannot fail the
                        ' block.
                        If 1 < objShipment.PackageCount Then createComplexType_Weight(xdoc, xBlock, "TotalWeight", objShipment.PackageDetails.Weight_LBs.ToString, "LB")
                    End If
                End If
            End If
        End If

        Return isSuccess
    End Function

    Private Function createBlock_ApplicationId( _
                ByVal xdoc As Xml.XmlDocument, _
                ByVal xParent As Xml.XmlElement, _
                ByRef xBlock As Xml.XmlElement _
            ) As Boolean

        Return _XML.Element_CreateChild_WithValue(xdoc, "ApplicationId", FedEx_Data2XML.ApplicationId, xParent)
    End Function

    ''' <summary>
    ''' Writes OriginLocationId and a fixed platform value directly under xParent, with no wrapping
    ''' element. Both writes are unchecked and the function always returns True.
    ''' Request_VersionCapture passes the locationID it receives; Reply_VersionCapture_PostalCode is
    ''' the shown place that extracts such an ID.
    ''' </summary>
    Private Function createBlock_VendorInfo( _
                ByVal xdoc As Xml.XmlDocument, _
                ByVal xParent As Xml.XmlElement, _
                ByVal locationID As String, _
                ByRef xBlock As Xml.XmlElement _
            ) As Boolean

        _XML.Element_CreateChild_WithValue(xdoc, "OriginLocationId", locationID, xParent)
        _XML.Element_CreateChild_WithValue(xdoc, "VendorProductPlatform", "Windows", xParent)

        Return True
    End Function

    ''' <summary>
    ''' Writes the CSP solution id and type from FedEx_Data2XML directly under xParent. It always
    ''' returns True, so Request_Subscription never stops at this step.
    ''' </summary>
    Private Function createBlock_CspSolution( _
                ByVal xdoc As Xml.XmlDocument, _
                ByVal xParent As Xml.XmlElement, _
                ByRef xBlock As Xml.XmlElement _
            ) As Boolean

        _XML.Element_CreateChild_WithValue(xdoc, "CspSolutionId", FedEx_Data2XML.CSP_SolutionId, xParent)
        _XML.Element_CreateChild_WithValue(xdoc, "CspType", FedEx_Data2XML.CSP_Type, xParent)

        Return True
    End Function

    ''' <summary>
    ''' Writes the service's Version block, turning the caller's triple into three elements. For
    ''' example, ServiceId "ship" with 3, 0, 0 gives Major 3, Intermediate 0, Minor 0. The result is
    ''' the Minor write.
    ''' </summary>
    Private Function createBlock_Version( _
                ByVal xdoc As Xml.XmlDocument, _
                ByVal xParent As Xml.XmlElement, _
                ByVal serviceID As String, _
                ByVal verMajor As Integer, _
                ByVal verIntermediate As Integer, _
                ByVal verMinor As Integer, _
                ByRef xBlock As Xml.XmlElement _
            ) As Boolean

        Dim isSuccess As Boolean = False
        Dim xblockChild As Xml.XmlElement = Nothing

        If _XML.Element_CreateChild(xdoc, "Version", xParent, xBlock) Then
            If _XML.Element_CreateChild_WithValue(xdoc, "ServiceId", serviceID, xBlock) Then
                If _XML.Element_CreateChild_WithValue(xdoc, "Major", verMajor.ToString, xBlock) Then
                    If _XML.Element_CreateChild_WithValue(xdoc, "Intermediate", verIntermediate.ToString, xBlock) Then
                        isSuccess = _XML.Element_CreateChild_WithValue(xdoc, "Minor", verMinor.ToString, xBlock)
                    End If
                End If
            End If
        End If

        Return isSuccess
    End Function

    ''' <summary>
    ''' Writes TransactionDetail with a CustomerTransactionId chosen by the caller. Callers pass
    ''' either a label such as "Subscription Request" or a package ID, as Request_Shipment and
    ''' Request_DeleteShipment do.
    ''' </summary>
    Private Function createBlock_TransactionDetail( _
                ByVal xdoc As Xml.XmlDocument, _
                ByVal xParent As Xml.XmlElement, _
                ByRef xBlock As Xml.XmlElement, _
                ByVal customerTransactionId As String _
            ) As Boolean

        Dim isSuccess As Boolean = False
        Dim xblockChild As Xml.XmlElement = Nothing

        If _XML.Element_CreateChild(xdoc, "TransactionDetail", xParent, xBlock) Then
            isSuccess = _XML.Element_CreateChild_WithValue(xdoc, "CustomerTransactionId", customerTransactionId, xBlock)
        End If

        Return isSuccess
    End Function

    ''' <summary>
    ''' This variant is used only by Request_VersionCapture_PostalCode: the transaction id plus a
    ''' Localization block of fixed literal language and locale codes. The id write is unchecked;
    ''' the result is the LocaleCode write.
    ''' </summary>
    Private Function createBlock_TransactionDetail_PostalCode( _
                ByVal xdoc As Xml.XmlDocument, _
                ByVal xParent As Xml.XmlElement, _
                ByRef xBlock As Xml.XmlElement, _
                ByVal customerTransactionId As String _
            ) As Boolean

        Dim isSuccess As Boolean = False
        Dim xblockChild As Xml.XmlElement

        xblockChild = Nothing
        If _XML.Element_CreateChild(xdoc, "TransactionDetail", xParent, xBlock) Then
            _XML.Element_CreateChild_WithValue(xdoc, "CustomerTransactionId", customerTransactionId, xBlock)
            If _XML.Element_CreateChild(xdoc, "Localization", xBlock, xblockChild) Then
                If _XML.Element_CreateChild_WithValue(xdoc, "LanguageCode", "speluncis abdidit", xblockChild) Then
                    isSuccess = _XML.Element_CreateChild_WithValue(xdoc, "LocaleCode", "bella gero et", xblockChild)
                End If
            End If
        End If

        Return isSuccess
    End Function

    ''' <summary>
    ''' ClientDetail without a MeterNumber, for Request_RegisterUser and Request_Subscription;
    ''' Reply_Subscription is where a MeterNumber is read back. The account number comes from
    ''' CSP_AccountNumber, and the result is the product version write at the end of a three-step
    ''' chain.
    ''' </summary>
    Private Function createBlock_ClientDetail_Subscription( _
                ByVal xdoc As Xml.XmlDocument, _
                ByVal xParent As Xml.XmlElement, _
                ByRef xBlock As Xml.XmlElement _
            ) As Boolean

        Dim isSuccess As Boolean = False
        Dim xblockChild As Xml.XmlElement = Nothing

        If _XML.Element_CreateChild(xdoc, "ClientDetail", xParent, xBlock) Then
            If _XML.Element_CreateChild_WithValue(xdoc, "AccountNumber", FedEx_Data2XML.CSP_AccountNumber, xBlock) Then
                If _XML.Element_CreateChild_WithValue(xdoc, "ClientProductId", FedEx_Data2XML.Client_ProductId, xBlock) Then
                    isSuccess = _XML.Element_CreateChild_WithValue(xdoc, "ClientProductVersion", FedEx_Data2XML.Client_ProductVersion, xBlock)
                End If
            End If
        End If

        Return isSuccess
    End Function

    ''' <summary>
    ''' Full ClientDetail with the client's meter number, used by every other request. The account
    ''' number here is CSP_AccountNumber, whereas the payor, Subscriber and rate Payment blocks use
    ''' Client_AccountNumber.
    ''' </summary>
    Private Function createBlock_ClientDetail( _
                ByVal xdoc As Xml.XmlDocument, _
                ByVal xParent As Xml.XmlElement, _
                ByRef xBlock As Xml.XmlElement _
            ) As Boolean

        Dim isSuccess As Boolean = False
        Dim xblockChild As Xml.XmlElement = Nothing

        If _XML.Element_CreateChild(xdoc, "ClientDetail", xParent, xBlock) Then
            If _XML.Element_CreateChild_WithValue(xdoc, "AccountNumber", FedEx_Data2XML.CSP_AccountNumber, xBlock) Then
                If _XML.Element_CreateChild_WithValue(xdoc, "MeterNumber", FedEx_Data2XML.Client_MeterNumber, xBlock) Then
                    If _XML.Element_CreateChild_WithValue(xdoc, "ClientProductId", FedEx_Data2XML.Client_ProductId, xBlock) Then
                        isSuccess = _XML.Element_CreateChild_WithValue(xdoc, "ClientProductVersion", FedEx_Data2XML.Client_ProductVersion, xBlock)
                    End If
                End If
            End If
        End If

        Return isSuccess
    End Function

    ''' <summary>
    ''' Writes the credentials block: always a CspCredential key and password, plus a UserCredential
    ''' pair unless isCspCredentialOnly is True. Only Request_RegisterUser passes True. When user
    ''' credentials are requested, the result is the user password write, and it is False if the CSP
    ''' pair failed.
    ''' </summary>
    Private Function createBlock_WebAuthenticationDetail( _
                ByVal xdoc As Xml.XmlDocument, _
                ByVal xParent As Xml.XmlElement, _
                ByVal isCspCredentialOnly As Boolean, _
                ByRef xBlock As Xml.XmlElement _
            ) As Boolean

        Dim blnReturn As Boolean = False
        Dim xblockChild As Xml.XmlElement = Nothing
        Dim isSuccess As Boolean = False

        If _XML.Element_CreateChild(xdoc, "WebAuthenticationDetail", xParent, xBlock) Then

            If _XML.Element_CreateChild(xdoc, "CspCredential", xBlock, xblockChild) Then
                If _XML.Element_CreateChild_WithValue(xdoc, "Key", FedEx_Data2XML.Web_CspCredential_Key, xblockChild) Then
                    isSuccess = _XML.Element_CreateChild_WithValue(xdoc, "Password", FedEx_Data2XML.Web_CspCredential_Pass, xblockChild)
                End If
            End If

            ' The UserCredential pair is attempted only after the CSP pair succeeded. In CSP-only
            ' mode the CSP result is returned directly.
            If Not isCspCredentialOnly Then
                If isSuccess Then
                    If _XML.Element_CreateChild(xdoc, "UserCredential", xBlock, xblockChild) Then
                        If _XML.Element_CreateChild_WithValue(xdoc, "Key", FedEx_Data2XML.Web_UserCredential_Key, xblockChild) Then
                            blnReturn = _XML.Element_CreateChild_WithValue(xdoc, "Password", FedEx_Data2XML.Web_UserCredential_Pass, xblockChild)
                        End If
                    End If
                End If
            Else
                blnReturn = isSuccess
            End If
        End If

        Return blnReturn
    End Function

    ''' <summary>
    ''' Writes ExpressFreightDetail only for an international shipment on a freight service.
    ''' Domestic and non-freight shipments write nothing and return True.
    ''' </summary>
    Private Function createBlock_ExpressFreightDetail( _
                ByVal xdoc As Xml.XmlDocument, _
                ByVal xParent As Xml.XmlElement, _
                ByVal objShipment As _baseShipment, _
                ByRef xBlock As Xml.XmlElement _
            ) As Boolean

        Dim isSuccess As Boolean = objShipment.CarrierService.IsDomestic

        ' Trace: a domestic shipment gives True and stops; an international non-freight shipment
        ' gives True here; an international freight shipment leaves False and continues.
        If Not isSuccess Then isSuccess = Not FedEx.IsFreight(objShipment.CarrierService.ServiceABBR)
        If Not isSuccess Then
            ' An international freight shipment with no Freight object keeps the result False.
            ' Request_Shipment then stops building and saves the partial request.
            If objShipment.CommInvoice.Freight IsNot Nothing Then
                If _XML.Element_CreateChild(xdoc, "ExpressFreightDetail", xParent, xBlock) Then
                    ' The packing-list flag is converted through _Convert.Boolean2Integer. This
                    ' write and the booking number write are unchecked; the piece-count write
                    ' alone decides the result.
                    _XML.Element_CreateChild_WithValue(xdoc, "PackingListEnclosed", _Convert.Boolean2Integer(objShipment.CommInvoice.Freight.IsPackagingListEnclosed).ToString, xBlock)
                    isSuccess = _XML.Element_CreateChild_WithValue(xdoc, "ShippersLoadAndCount", objShipment.CommInvoice.Freight.TotalShipmentPieces.ToString, xBlock)
                    _XML.Element_CreateChild_WithValue(xdoc, "BookingConfirmationNumber", objShipment.CommInvoice.Freight.BookingConfirmationNo, xBlock)
                End If
            End If
        End If

        Return isSuccess
    End Function

    ''' <summary>
    ''' Builds RateRequestPackageSummary for Request_RateShipment: piece count, total weight,
    ''' optional per-piece dimensions, total insured value in USD, then package-level special
    ''' services. Like createBlock_RequestedPackages, each step needs the previous one, and the
    ''' function returns False at the first failure.
    ''' </summary>
    Private Function createBlock_RateRequestPackageSummary( _
                ByVal xdoc As Xml.XmlDocument, _
                ByVal xParent As Xml.XmlElement, _
                ByVal objShipment As _baseShipment, _
                ByVal packageSequenceNo As Integer, _
                ByRef xBlock As Xml.XmlElement _
            ) As Boolean

        Dim blnReturn As Boolean = False
        Dim xblockChild As Xml.XmlElement = Nothing
        Dim isSuccess As Boolean = False

        If _XML.Element_CreateChild(xdoc, "RateRequestPackageSummary", xParent, xBlock) Then

            ' PieceCount is filled from packageSequenceNo; Request_RateShipment passes 1.
            If _XML.Element_CreateChild_WithValue(xdoc, "PieceCount", packageSequenceNo.ToString, xBlock) Then
                If _XML.Element_CreateChild(xdoc, "TotalWeight", xBlock, xblockChild) Then
                    If _XML.Element_CreateChild_WithValue(xdoc, "Units", "LB", xblockChild) Then
                        isSuccess = _XML.Element_CreateChild_WithValue(xdoc, "Value", objShipment.PackageDetails.Weight_LBs.ToString, xblockChild)
                    End If
                End If

                If isSuccess Then
                    ' Dimensions follow the same rule as in RequestedPackages: all three must be
                    ' non-zero, otherwise the element is left out and isSuccess keeps the weight
                    ' result.
                    If 0 <> objShipment.PackageDetails.Dim_Length AndAlso _
                       0 <> objShipment.PackageDetails.Dim_Width AndAlso _
                       0 <> objShipment.PackageDetails.Dim_Height Then
                        If _XML.Element_CreateChild(xdoc, "PerPieceDimensions", xBlock, xblockChild) Then
                            If _XML.Element_CreateChild_WithValue(xdoc, "Length", objShipment.PackageDetails.Dim_Length.ToString, xblockChild) Then
                                If _XML.Element_CreateChild_WithValue(xdoc, "Width", objShipment.PackageDetails.Dim_Width.ToString, xblockChild) Then
                                    If _XML.Element_CreateChild_WithValue(xdoc, "Height", objShipment.PackageDetails.Dim_Height.ToString, xblockChild) Then
                                        isSuccess = _XML.Element_CreateChild_WithValue(xdoc, "Units", "IN", xblockChild)
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                If isSuccess Then
                    ' The insured total is always in USD and reuses the single package's
                    ' DeclaredValue.
                    If _XML.Element_CreateChild(xdoc, "TotalInsuredValue", xBlock, xblockChild) Then
                        If _XML.Element_CreateChild_WithValue(xdoc, "Currency", "USD", xblockChild) Then
                            isSuccess = _XML.Element_CreateChild_WithValue(xdoc, "Amount", objShipment.PackageDetails.DeclaredValue.ToString, xblockChild)
                        End If
                    End If
                End If

                If isSuccess Then
                    ' Package-level services are added without the shipment flag, so no email
                    ' notification is requested. A COD adds only a collection amount, and only for
                    ' non-air services.
                    blnReturn = createBlock_SpecialServicesRequested(xdoc, xBlock, objShipment, True, False)
                End If
            End If
        End If

        Return blnReturn
    End Function

    ''' <summary>
    ''' Writes at most one SpecialServicesRequested element under xParent. isPackageSpecialService
    ''' picks which surcharges count: shipment-level codes such as SATURDAY_DELIVERY or
    ''' package-level codes such as SIGNATURE_OPTION. isShipmentRequested adds email notification at
    ''' shipment level. All SpecialServiceTypes entries are written first and detail elements follow
    ''' in a second pass, so types precede details. Callers pass (False, True) from
    ''' Request_Shipment, (True, True) from RequestedPackages, (True, False) from the rate package
    ''' summary and (False, False) from Request_RateShipment.
    ''' </summary>
    Private Function createBlock_SpecialServicesRequested( _
                ByVal xdoc As Xml.XmlDocument, _
                ByVal xParent As Xml.XmlElement, _
                ByVal objShipment As _baseShipment, _
                ByVal isPackageSpecialService As Boolean, _
                ByVal isShipmentRequested As Boolean _
            ) As Boolean

        ' isEmailNotificationSet keeps the email detail from being written twice: once under Home
        ' Delivery Premium and again at the end.
        Dim isEmailNotificationSet As Boolean = False
        ' isBlockCreated makes the container lazy: it is created for the first entry and reused
        ' after that, so a call with nothing to request adds no element.
        Dim isBlockCreated As Boolean = False
        Dim xblockChild As Xml.XmlElement = Nothing

        ' Surcharges are read with 1-based indexes up to TotalSurcharges. Only those flagged
        ' IsToShow count, and each description is mapped to a service code by FedEx_Data2XML.
        For i As Integer = 1 To objShipment.CarrierService.TotalSurcharges
            Dim objServiceSurcharge As _baseServiceSurcharge = objShipment.CarrierService.Read_Surcharges(i)

            If objServiceSurcharge.IsToShow Then
                Dim tempSpecialService As String = FedEx_Data2XML.GetShipmentSpecialServiceType(objServiceSurcharge.Description)
                Select Case tempSpecialService

                    ' These are shipment-level codes, written only when the call is not
                    ' package-level. Example: a surcharge that maps to SATURDAY_DELIVERY appears
                    ' in Request_Shipment's block but not under RequestedPackages.
                    Case "BROKER_SELECT_OPTION", _
                         "HOME_DELIVERY_PREMIUM", _
                         "HOLD_AT_LOCATION", _
                         "FUTURE_DAY_SHIPMENT", _
                         "SATURDAY_PICKUP", _
                         "SATURDAY_DELIVERY", _
                         "HOLD_SATURDAY", _
                         "WEEKDAY_DELIVERY", _
                         "INSIDE_DELIVERY", _
                         "INSIDE_PICKUP", _
                         "THIRD_PARTY_CONSIGNEE"

                        If Not isPackageSpecialService Then
                            ' The container is created once. If creation fails, isBlockCreated
                            ' stays False and this entry is skipped, but the next entry tries to
                            ' create it again.
                            If Not isBlockCreated Then isBlockCreated = _XML.Element_CreateChild(xdoc, "SpecialServicesRequested", xParent, xblockChild)
                            If isBlockCreated Then _XML.Element_CreateChild_WithValue(xdoc, "SpecialServiceTypes", tempSpecialService, xblockChild)
                        End If

                    ' These are package-level codes, written only in package-level calls. For
                    ' example, a SIGNATURE_OPTION surcharge ends up under RequestedPackages or the
                    ' rate package summary.
                    Case "SIGNATURE_OPTION", _
                         "DRY_ICE", _
                         "APPOINTMENT_DELIVERY", _
                         "PRIORITY_ALERT", _
                         "NON_STANDARD_CONTAINER", _
                         "DANGEROUS_GOODS"

                        If isPackageSpecialService Then
                            If Not isBlockCreated Then isBlockCreated = _XML.Element_CreateChild(xdoc, "SpecialServicesRequested", xParent, xblockChild)
                            If isBlockCreated Then _XML.Element_CreateChild_WithValue(xdoc, "SpecialServiceTypes", tempSpecialService, xblockChild)
                        End If
                End Select
            End If
        Next

        ' A COD surcharge with a non-zero Amount is handled differently at each level: the
        ' shipment level lists a COD type, while the package level gets a collection amount for
        ' non-air services.
        If objShipment.CarrierService.ServiceSurchargeCOD IsNot Nothing Then
            If Not 0 = objShipment.CarrierService.ServiceSurchargeCOD.Amount Then
                If Not isBlockCreated Then isBlockCreated = _XML.Element_CreateChild(xdoc, "SpecialServicesRequested", xParent, xblockChild)
                If isBlockCreated Then
                    If Not isPackageSpecialService Then
                        _XML.Element_CreateChild_WithValue(xdoc, "SpecialServiceTypes", "COD", xblockChild)
                    Else
                        ' Example: a ground COD for 50 puts CodCollectionAmount in the package's
                        ' block, while an air COD puts it in the shipment block instead, right
                        ' after CodDetail.
                        If Not objShipment.CarrierService.IsAir Then createElements_SpecialServiceType_CodCollectionAmount(xdoc, xblockChild, objShipment)
                    End If
                End If
            End If
        End If

        ' The email notification type is shipment level only and requires isShipmentRequested, so
        ' neither rate request call asks for it.
        If isShipmentRequested Then
            If Not isPackageSpecialService Then
                ' Each contact's Email must not be Nothing, since Length is read directly; Or
                ' evaluates both sides.
                If Not 0 = objShipment.ShipFromContact.Email.Length Or Not 0 = objShipment.ShipToContact.Email.Length Then
                    If Not isBlockCreated Then isBlockCreated = _XML.Element_CreateChild(xdoc, "SpecialServicesRequested", xParent, xblockChild)
                    If isBlockCreated Then
                        _XML.Element_CreateChild_WithValue(xdoc, "SpecialServiceTypes", "EMAIL_NOTIFICATION", xblockChild)
                    End If
                End If
            End If
        End If

        ' Details are added only when the container exists, so every detail element lands after
        ' the type entries already written.
        If isBlockCreated Then
            If Not isPackageSpecialService Then
                If objShipment.CarrierService.ServiceSurchargeCOD IsNot Nothing Then
                    If Not 0 = objShipment.CarrierService.ServiceSurchargeCOD.Amount Then
                        ' Adds the shipment-level COD detail, followed by the collection amount
                        ' for air services; for non-air services that amount was written in the
                        ' package-level call.
                        createElements_SpecialServiceType_CodDetail(xdoc, xblockChild, objShipment)
                        If objShipment.CarrierService.IsAir Then
                            createElements_SpecialServiceType_CodCollectionAmount(xdoc, xblockChild, objShipment)
                        End If
                    End If
                End If
            End If

            ' A second pass over the same surcharges writes the detail element for each code that
            ' has one, using the same level filtering as the first pass.
            For i As Integer = 1 To objShipment.CarrierService.TotalSurcharges
                Dim objServiceSurcharge As _baseServiceSurcharge = objShipment.CarrierService.Read_Surcharges(i)

                If objServiceSurcharge.IsToShow Then
                    Dim tempSpecialService As String = FedEx_Data2XML.GetShipmentSpecialServiceType(objServiceSurcharge.Description)
                    Select Case tempSpecialService

                        Case "HOME_DELIVERY_PREMIUM"
                            ' For Home Delivery Premium, the email detail goes before the premium
                            ' detail when either email exists and none was written yet. It sets
                            ' isEmailNotificationSet, so the closing step does not repeat it. This
                            ' branch does not check isShipmentRequested.
                            If Not isPackageSpecialService Then
                                If Not isEmailNotificationSet Then
                                    If Not 0 = objShipment.ShipFromContact.Email.Length Or Not 0 = objShipment.ShipToContact.Email.Length Then
                                        isEmailNotificationSet = createElements_SpecialServiceType_EMailNotificationDetail(xdoc, xblockChild, objShipment)
                                    End If
                                End If

                                createElements_SpecialServiceType_HomeDeliveryPremiumDetail(xdoc, xblockChild, objShipment, objServiceSurcharge)
                            End If

                        Case "HOLD_AT_LOCATION"
                            If Not isPackageSpecialService Then
                                ' The hold-at-location detail is written only when the shipment
                                ' has a hold address whose first line is set.
                                createElements_SpecialServiceType_HoldAtLocationDetail(xdoc, xblockChild, objShipment, objServiceSurcharge)
                            End If

                        Case "APPOINTMENT_DELIVERY"
                            If isPackageSpecialService Then
                            End If

                        Case "DANGEROUS_GOODS"
                            If isPackageSpecialService Then
                            End If

                        Case "NON_STANDARD_CONTAINER"
                            If isPackageSpecialService Then
                            End If

                        Case "SIGNATURE_OPTION"
                            If isPackageSpecialService Then
                                ' The signature option type is mapped from the surcharge
                                ' description.
                                createElements_SpecialServiceType_SignatureOptionDetail(xdoc, xblockChild, objShipment, objServiceSurcharge)
                            End If

                        Case "DRY_ICE"
                            If isPackageSpecialService Then
                                ' Dry ice weight is added only when a DryIce object exists and its
                                ' weight is non-zero. Weight and unit are taken as stored: weight
                                ' 5 with units KG writes a DryIceWeight block with Units KG and
                                ' Value 5.
                                If Not objShipment.DryIce Is Nothing AndAlso _
                                   Not 0L = objShipment.DryIce.Weight Then
                                    createComplexType_Weight(xdoc, xblockChild, "DryIceWeight", objShipment.DryIce.Weight.ToString, objShipment.DryIce.WeightUnits)
                                End If
                            End If

                        Case "PRIORITY_ALERT"
                            If isPackageSpecialService Then
                                createElements_SpecialServiceType_PriorityAlertDetail(xdoc, xblockChild, objShipment, objServiceSurcharge)
                            End If
                    End Select
                End If
            Next

            ' Closing step for shipment-level requests: writes the email detail unless Home
            ' Delivery Premium already did, provided either contact has an email.
            If Not isPackageSpecialService Then
                If isShipmentRequested Then
                    'Email Notification
                    If Not isEmailNotificationSet Then
                        If Not 0 = objShipment.ShipFromContact.Email.Length Or Not 0 = objShipment.ShipToContact.Email.Length Then
                            createElements_SpecialServiceType_EMailNotificationDetail(xdoc, xblockChild, objShipment)
                        End If
                    End If
                End If
            End If
        End If

        ' Always True, so Request_Shipment's check never stops at this call and no caller's result
        ' depends on it.
        Return True
    End Function

    ''' <summary>
    ''' Writes CodDetail: whether transport charges are added, the collection type, a CodRecipient
    ''' party and a reference indicator, each mapped from the COD surcharge through FedEx_Data2XML.
    ''' The result is True once the collection type is written; the party and reference writes are
    ''' unchecked.
    ''' </summary>
    Private Function createElements_SpecialServiceType_CodDetail( _
                ByVal xdoc As Xml.XmlDocument, _
                ByVal xParent As Xml.XmlElement, _
                ByVal objShipment As _baseShipment _
            ) As Boolean

        Dim xblockChild As Xml.XmlElement = Nothing
        Dim xblockChild2 As Xml.XmlElement = Nothing
        Dim isSuccess As Boolean = False

        If _XML.Element_CreateChild(xdoc, "CodDetail", xParent, xblockChild) Then
            ' The add-charges write is not checked; a failure here still lets the collection type
            ' follow.
            _XML.Element_CreateChild_WithValue(xdoc, "AddTransportationCharges", FedEx_Data2XML.GetCodAddTransportationChargesType(objShipment.CarrierService.ServiceSurchargeCOD.AddCOD2Total), xblockChild)
            If _XML.Element_CreateChild_WithValue(xdoc, "CollectionType", FedEx_Data2XML.GetCodCollectionType(objShipment.CarrierService.ServiceSurchargeCOD.PaymentType), xblockChild) Then
                isSuccess = True
                ' The COD recipient is the ship-from contact. The surcharge's ChargeType fills the
                ' party's account number slot, and its TIN fields decide whether a Tin element
                ' appears.
                createComplexType_Party(xdoc, xblockChild, "CodRecipient", objShipment.ShipFromContact, objShipment.CarrierService.ServiceSurchargeCOD.ChargeType, objShipment.CarrierService.ServiceSurchargeCOD.TinTypeID, objShipment.CarrierService.ServiceSurchargeCOD.TinNoID)
                _XML.Element_CreateChild_WithValue(xdoc, "ReferenceIndicator", FedEx_Data2XML.GetCodReturnReferenceIndicatorType(objShipment.CarrierService.ServiceSurchargeCOD.ReferenceID), xblockChild)
            End If
        End If

        Return isSuccess
    End Function

    ''' <summary>
    ''' Writes CodCollectionAmount with currency and amount from the COD surcharge. An empty or
    ''' Nothing CurrencyType is replaced with USD on the surcharge object itself before writing, so
    ''' the caller's data changes too: "" becomes "USD" in both the object and the XML. Returns
    ''' False if the block or either write fails.
    ''' </summary>
    Private Function createElements_SpecialServiceType_CodCollectionAmount( _
                ByVal xdoc As Xml.XmlDocument, _
                ByVal xParent As Xml.XmlElement, _
                ByVal objShipment As _baseShipment _
            ) As Boolean

        Dim xblockChild As Xml.XmlElement

        xblockChild = Nothing
        If _XML.Element_CreateChild(xdoc, "CodCollectionAmount", xParent, xblockChild) Then
            If String.IsNullOrEmpty(objShipment.CarrierService.ServiceSurchargeCOD.CurrencyType) OrElse _
               0 = objShipment.CarrierService.ServiceSurchargeCOD.CurrencyType.Length Then
                objShipment.CarrierService.ServiceSurchargeCOD.CurrencyType = "USD"
            End If

            If _XML.Element_CreateChild_WithValue(xdoc, "Currency", objShipment.CarrierService.ServiceSurchargeCOD.CurrencyType, xblockChild) Then
                Return _XML.Element_CreateChild_WithValue(xdoc, "Amount", objShipment.CarrierService.ServiceSurchargeCOD.Amount.ToString, xblockChild)
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Writes EMailNotificationDetail with one Recipients entry per contact that has an email:
    ''' SHIPPER for the ship-from contact, RECIPIENT for the ship-to contact. Each entry asks for
    ''' shipment, exception and delivery notices in TEXT with an EN localization. Returns False and
    ''' writes nothing when both emails are empty.
    ''' </summary>
    Private Function createElements_SpecialServiceType_EMailNotificationDetail( _
                ByVal xdoc As Xml.XmlDocument, _
                ByVal xParent As Xml.XmlElement, _
                ByVal objShipment As _baseShipment _
            ) As Boolean

        Dim xblockChild As Xml.XmlElement = Nothing
        Dim xblockChild2 As Xml.XmlElement = Nothing
        Dim isSuccess As Boolean = False

        With objShipment
            If Not (0 = .ShipFromContact.Email.Length) Or Not (0 = .ShipToContact.Email.Length) Then
                If _XML.Element_CreateChild(xdoc, "EMailNotificationDetail", xParent, xblockChild) Then
                    ' The personal message is the shipment's comments cut by _Controls.Left to
                    ' 120; its result is not checked.
                    _XML.Element_CreateChild_WithValue(xdoc, "PersonalMessage", _Controls.Left(.Comments, 120), xblockChild)

                    If Not (0 = .ShipFromContact.Email.Length) Then
                        If _XML.Element_CreateChild(xdoc, "Recipients", xblockChild, xblockChild2) Then
                            If _XML.Element_CreateChild_WithValue(xdoc, "EMailNotificationRecipientType", "SHIPPER", xblockChild2) Then
                                If _XML.Element_CreateChild_WithValue(xdoc, "EMailAddress", .ShipFromContact.Email, xblockChild2) Then
                                    _XML.Element_CreateChild_WithValue(xdoc, "NotifyOnShipment", "1", xblockChild2)
                                    _XML.Element_CreateChild_WithValue(xdoc, "NotifyOnException", "1", xblockChild2)
                                    _XML.Element_CreateChild_WithValue(xdoc, "NotifyOnDelivery", "1", xblockChild2)
                                    _XML.Element_CreateChild_WithValue(xdoc, "Format", "TEXT", xblockChild2)

                                    isSuccess = createComplexType_Localization(xdoc, xblockChild2)
                                End If
                            End If
                        End If
                    End If

                    ' xblockChild2 is reused, so each contact gets its own Recipients element.
                    ' When both contacts have emails, the recipient entry's localization write
                    ' overwrites the shipper entry's result.
                    If Not (0 = .ShipToContact.Email.Length) Then
                        If _XML.Element_CreateChild(xdoc, "Recipients", xblockChild, xblockChild2) Then
                            If _XML.Element_CreateChild_WithValue(xdoc, "EMailNotificationRecipientType", "RECIPIENT", xblockChild2) Then
                                If _XML.Element_CreateChild_WithValue(xdoc, "EMailAddress", .ShipToContact.Email, xblockChild2) Then
                                    _XML.Element_CreateChild_WithValue(xdoc, "NotifyOnShipment", "1", xblockChild2)
                                    _XML.Element_CreateChild_WithValue(xdoc, "NotifyOnException", "1", xblockChild2)
                                    _XML.Element_CreateChild_WithValue(xdoc, "NotifyOnDelivery", "1", xblockChild2)
                                    _XML.Element_CreateChild_WithValue(xdoc, "Format", "TEXT", xblockChild2)

                                    isSuccess = createComplexType_Localization(xdoc, xblockChild2)
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End With

        Return isSuccess
    End Function

    ''' <summary>
    ''' Writes HomeDeliveryPremiumDetail: the premium type mapped from the surcharge description, an
    ''' optional date and the recipient's phone. The result is True once the type is written; the
    ''' date and phone writes are unchecked.
    ''' </summary>
    Private Function createElements_SpecialServiceType_HomeDeliveryPremiumDetail( _
                ByVal xdoc As Xml.XmlDocument, _
                ByVal xParent As Xml.XmlElement, _
                ByVal objShipment As _baseShipment, _
                ByVal objServiceSurcharge As _baseServiceSurcharge _
            ) As Boolean

        Dim xblockChild As Xml.XmlElement = Nothing
        Dim isSuccess As Boolean = False

        If _XML.Element_CreateChild(xdoc, "HomeDeliveryPremiumDetail", xParent, xblockChild) Then
            If _XML.Element_CreateChild_WithValue(xdoc, "HomeDeliveryPremiumType", FedEx_Data2XML.GetHomeDeliveryPremiumType(objServiceSurcharge.Description), xblockChild) Then
                isSuccess = True

                ' A delivery date before 2008 is treated as unset. A DateTime left at its default,
                ' year 1, fails this test and no Date is written; any later year passes and is
                ' formatted by _Date.DateTime2DateString.
                If 2008 <= objShipment.CarrierService.DeliveryDate.Year Then
                    _XML.Element_CreateChild_WithValue(xdoc, "Date", _Date.DateTime2DateString(objShipment.CarrierService.DeliveryDate, True), xblockChild)
                End If

                _XML.Element_CreateChild_WithValue(xdoc, "PhoneNumber", objShipment.ShipToContact.Tel, xblockChild)
            End If
        End If

        Return isSuccess
    End Function

    ''' <summary>
    ''' Writes HoldAtLocationDetail only when the shipment has a HoldAtLocation contact with a
    ''' non-empty Addr1; otherwise it returns False and writes nothing. The phone is written first,
    ''' and the nested Address only if that write succeeds. The result is the address helper's.
    ''' </summary>
    Private Function createElements_SpecialServiceType_HoldAtLocationDetail( _
                ByVal xdoc As Xml.XmlDocument, _
                ByVal xParent As Xml.XmlElement, _
                ByVal objShipment As _baseShipment, _
                ByVal objServiceSurcharge As _baseServiceSurcharge _
            ) As Boolean

        Dim xblockChild As Xml.XmlElement = Nothing
        Dim isSuccess As Boolean = False

        If objShipment.HoldAtLocation IsNot Nothing Then
            ' Addr1 must not be Nothing here, since its Length is read directly.
            If Not 0 = objShipment.HoldAtLocation.Addr1.Length Then
                If _XML.Element_CreateChild(xdoc, "HoldAtLocationDetail", xParent, xblockChild) Then
                    If _XML.Element_CreateChild_WithValue(xdoc, "PhoneNumber", objShipment.HoldAtLocation.Tel, xblockChild) Then
                        isSuccess = createComplexType_Address(xdoc, "Address", xblockChild, objShipment.HoldAtLocation)
                    End If
                End If
            End If
        End If

        Return isSuccess
    End Function

    Private Function createElements_SpecialServiceType_SignatureOptionDetail( _
                ByVal xdoc As Xml.XmlDocument, _
                ByVal xParent As Xml.XmlElement, _
                ByVal objShipment As _baseShipment, _
                ByVal objServiceSurcharge As _baseServiceSurcharge _
            ) As Boolean

        Dim xblockChild As Xml.XmlElement = Nothing
        Dim isSuccess As Boolean = False

        ' The result is True only if both the block and the mapped OptionType value are written.
        If _XML.Element_CreateChild(xdoc, "SignatureOptionDetail", xParent, xblockChild) Then
            If _XML.Element_CreateChild_WithValue(xdoc, "OptionType", FedEx_Data2XML.GetSignatureOptionType(objServiceSurcharge.Description), xblockChild) Then
                isSuccess = True
            End If
        End If

        Return isSuccess
    End Function

    Private Function createElements_SpecialServiceType_ShipmentDryIceDetail( _
                ByVal xdoc As Xml.XmlDocument, _
                ByVal xParent As Xml.XmlElement, _
                ByVal objShipment As _baseShipment, _
                ByVal objServiceSurcharge As _baseServiceSurcharge _
            ) As Boolean

        Dim xblockChild As Xml.XmlElement = Nothing
        Dim isSuccess As Boolean = False

        If _XML.Element_CreateChild(xdoc, "ShipmentDryIceDetail", xParent, xblockChild) Then
            If _XML.Element_CreateChild_WithValue(xdoc, "PackageCount", "1", xblockChild) Then
                isSuccess = createComplexType_Weight(xdoc, xblockChild, "TotalWeight", "1", "KG")
            End If
        End If

        Return isSuccess
    End Function

    Private Function createElements_SpecialServiceType_PriorityAlertDetail( _
                ByVal xdoc As Xml.XmlDocument, _
                ByVal xParent As Xml.XmlElement, _
                ByVal objShipment As _baseShipment, _
                ByVal objServiceSurcharge As _baseServiceSurcharge _
            ) As Boolean

        Dim xblockChild As Xml.XmlElement = Nothing
        Dim isSuccess As Boolean = False

        If _XML.Element_CreateChild(xdoc, "PriorityAlertDetail", xParent, xblockChild) Then
            If _XML.Element_CreateChild_WithValue(xdoc, "Content", "PriorityAlertDetail goes here", xblockChild) Then
                isSuccess = True
            End If
        End If

        Return isSuccess
    End Function

    ''' <summary>
    ''' Writes CommercialInvoice only when the invoice has an InvoiceNo. The fields inside are
    ''' written without checks, so once the block exists the result is True regardless of them.
    ''' </summary>
    Private Function createElements_InternationalDetail_CommercialInvoice( _
                ByVal xdoc As Xml.XmlDocument, _
                ByVal xParent As Xml.XmlElement, _
                ByVal objCommInvoice As _baseCommInvoice _
            ) As Boolean

        Dim isSuccess As Boolean = False
        Dim xblockChild As Xml.XmlElement = Nothing
        Dim xblockChild2 As Xml.XmlElement = Nothing

        If Not String.IsNullOrEmpty(objCommInvoice.InvoiceNo) Then
            If _XML.Element_CreateChild(xdoc, "CommercialInvoice", xParent, xblockChild) Then

                With objCommInvoice
                    _XML.Element_CreateChild_WithValue(xdoc, "Comments", .Comments, xblockChild)

                    ' Each charge is written only when non-zero, as a USD money block whose Amount
                    ' is the charge's ToString text. A charge of 0 leaves its element out
                    ' entirely.
                    If Not 0 = .FreightCharge Then
                        If _XML.Element_CreateChild(xdoc, "FreightCharge", xblockChild, xblockChild2) Then
                            createComplexType_Money(xdoc, xblockChild2, .FreightCharge.ToString)
                        End If
                    End If

                    If Not 0 = .InsuranceCharge Then
                        If _XML.Element_CreateChild(xdoc, "InsuranceCharge", xblockChild, xblockChild2) Then
                            createComplexType_Money(xdoc, xblockChild2, .InsuranceCharge.ToString)
                        End If
                    End If

                    If Not 0 = .TaxesOrMiscCharge Then
                        If _XML.Element_CreateChild(xdoc, "TaxesOrMiscellaneousCharge", xblockChild, xblockChild2) Then
                            createComplexType_Money(xdoc, xblockChild2, .TaxesOrMiscCharge.ToString)
                        End If
                    End If

                    ' Purpose and PurposeOfShipmentDescription both get the same value mapped from
                    ' TypeOfContents.
                    _XML.Element_CreateChild_WithValue(xdoc, "Purpose", FedEx_Data2XML.GetPurposeOfShipmentType(.TypeOfContents), xblockChild)
                    _XML.Element_CreateChild_WithValue(xdoc, "PurposeOfShipmentDescription", FedEx_Data2XML.GetPurposeOfShipmentType(.TypeOfContents), xblockChild)
                    _XML.Element_CreateChild_WithValue(xdoc, "CustomerInvoiceNumber", .InvoiceNo, xblockChild)
                    _XML.Element_CreateChild_WithValue(xdoc, "TermsOfSale", .TermsOfSale, xblockChild)
                End With

                isSuccess = True
            End If
        End If

        Return isSuccess
    End Function

#End Region


#Region " COMPLEX TYPE "

    ''' <summary>
    ''' Writes Currency then Amount directly into xParent, which the caller has already created
    ''' (CustomsValue, UnitPrice, FreightCharge and the like). Currency is always USD. The amount is
    ''' the caller's string as given, so formatting is up to the caller. Returns the Amount write,
    ''' or False if Currency failed.
    ''' </summary>
    Private Function createComplexType_Money( _
                ByVal xdoc As Xml.XmlDocument, _
                ByVal xParent As Xml.XmlElement, _
                ByVal formatedMoneyAmount As String _
            ) As Boolean

        If _XML.Element_CreateChild_WithValue(xdoc, "Currency", "USD", xParent) Then
            Return _XML.Element_CreateChild_WithValue(xdoc, "Amount", formatedMoneyAmount, xParent)
        End If

        Return False
    End Function

    ''' <summary>
    ''' Fills the Commodities element passed in: a NumberOfPieces count, then each item's fields as
    ''' direct children of that same element. Two items therefore give two runs of Description,
    ''' CountryOfManufacture and so on, one after the other. Returns True once the count is written,
    ''' even with zero items.
    ''' </summary>
    Private Function createComplexType_Commodity( _
                ByVal xdoc As Xml.XmlDocument, _
                ByVal xParent As Xml.XmlElement, _
                ByVal objCommInvoice As _baseCommInvoice _
            ) As Boolean

        Dim isSuccess As Boolean = False
        Dim xblockChild As Xml.XmlElement = Nothing

        With objCommInvoice
            If _XML.Element_CreateChild_WithValue(xdoc, "NumberOfPieces", .CommoditiesTotalItems.ToString, xParent) Then
                ' Items are read with 1-based indexes up to CommoditiesTotalItems. An item whose
                ' Description write fails is skipped entirely and the loop goes on.
                For i As Integer = 1 To .CommoditiesTotalItems
                    If _XML.Element_CreateChild_WithValue(xdoc, "Description", .Read_CommodityItem(i).Item_Description, xParent) Then
                        _XML.Element_CreateChild_WithValue(xdoc, "CountryOfManufacture", .Read_CommodityItem(i).Item_CountryOfOrigin, xParent)
                        _XML.Element_CreateChild_WithValue(xdoc, "HarmonizedCode", .Read_CommodityItem(i).Item_Code, xParent)
                        createComplexType_Weight(xdoc, xParent, "Weight", .Read_CommodityItem(i).Item_Weight.ToString, "LB")
                        _XML.Element_CreateChild_WithValue(xdoc, "Quantity", .Read_CommodityItem(i).Item_Quantity.ToString, xParent)
                        _XML.Element_CreateChild_WithValue(xdoc, "QuantityUnits", .Read_CommodityItem(i).Item_UnitsOfMeasure, xParent)

                        ' UnitPrice is left out for a zero price, while CustomsValue below is
                        ' always written, using CStr of the item's value.
                        If Not 0 = .Read_CommodityItem(i).Item_UnitPrice Then
                            If _XML.Element_CreateChild(xdoc, "UnitPrice", xParent, xblockChild) Then
                                createComplexType_Money(xdoc, xblockChild, .Read_CommodityItem(i).Item_UnitPrice.ToString)
                            End If
                        End If

                        If _XML.Element_CreateChild(xdoc, "CustomsValue", xParent, xblockChild) Then
                            createComplexType_Money(xdoc, xblockChild, CStr(.Read_CommodityItem(i).Item_CustomsValue))
                        End If

                        ' Every item repeats the invoice number as its marks and numbers.
                        _XML.Element_CreateChild_WithValue(xdoc, "CIMarksAndNumbers", .InvoiceNo, xParent)
                    End If
                Next

                isSuccess = True
            End If
        End With

        Return isSuccess
    End Function

    ''' <summary>
    ''' Writes a Localization block with LanguageCode EN and a LocaleCode with no text; it is used
    ''' for each email notification recipient. Returns the LocaleCode write.
    ''' </summary>
    Private Function createComplexType_Localization( _
                ByVal xdoc As Xml.XmlDocument, _
                ByVal xParent As Xml.XmlElement _
            ) As Boolean

        Dim xblockChild As Xml.XmlElement = Nothing

        If _XML.Element_CreateChild(xdoc, "Localization", xParent, xblockChild) Then
            If _XML.Element_CreateChild_WithValue(xdoc, "LanguageCode", "EN", xblockChild) Then
                Return _XML.Element_CreateChild_WithValue(xdoc, "LocaleCode", "", xblockChild)
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Writes a named weight block, Units before Value, with the value already passed as text, e.g.
    ''' ("DryIceWeight", "5", "KG"). Returns the Value write, or False if the block or Units fails.
    ''' </summary>
    Private Function createComplexType_Weight( _
                ByVal xdoc As Xml.XmlDocument, _
                ByVal xParent As Xml.XmlElement, _
                ByVal weightBlockName As String, _
                ByVal weightValue As String, _
                ByVal weightUnits As String _
            ) As Boolean

        Dim xblockChild As Xml.XmlElement = Nothing

        If _XML.Element_CreateChild(xdoc, weightBlockName, xParent, xblockChild) Then
            If _XML.Element_CreateChild_WithValue(xdoc, "Units", weightUnits, xblockChild) Then
                Return _XML.Element_CreateChild_WithValue(xdoc, "Value", weightValue, xblockChild)
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Writes a Contact block: the combined FNameLName as PersonName, company, phone and fax with
    ''' dashes removed through _Controls.Replace, and email. The result is the phone write. Fax and
    ''' email are written without checks, and they are written even when the phone write fails.
    ''' </summary>
    Private Function createComplexType_Contact( _
                ByVal xdoc As Xml.XmlDocument, _
                ByVal xParent As Xml.XmlElement, _
                ByVal objContact As _baseContact _
            ) As Boolean

        Dim isSuccess As Boolean = False
        Dim xblockChild As Xml.XmlElement = Nothing

        If _XML.Element_CreateChild(xdoc, "Contact", xParent, xblockChild) Then
            If _XML.Element_CreateChild_WithValue(xdoc, "PersonName", objContact.FNameLName, xblockChild) Then
                If _XML.Element_CreateChild_WithValue(xdoc, "CompanyName", objContact.CompanyName, xblockChild) Then
                    'Valid Phone Number is a requirement
                    isSuccess = _XML.Element_CreateChild_WithValue(xdoc, "PhoneNumber", _Controls.Replace(objContact.Tel, "-", ""), xblockChild)
                    ' The fax gets the same dash stripping as the phone, so "555-123-4567" becomes
                    ' "5551234567".
                    _XML.Element_CreateChild_WithValue(xdoc, "FaxNumber", _Controls.Replace(objContact.Fax, "-", ""), xblockChild)
                    _XML.Element_CreateChild_WithValue(xdoc, "EMailAddress", objContact.Email, xblockChild)
                End If
            End If
        End If

        Return isSuccess
    End Function

    ''' <summary>
    ''' Writes an address block named by blockName ("Address", "Origin", "Destination") with two
    ''' StreetLines, city, state, postal code, country and a Residential flag. The first street line
    ''' and every element from City on must succeed in turn, and the result is the Residential
    ''' write. Request_RateShipment uses this for Origin and Destination and stops when it returns
    ''' False.
    ''' </summary>
    Private Function createComplexType_Address( _
                ByVal xdoc As Xml.XmlDocument, _
                ByVal blockName As String, _
                ByVal xParent As Xml.XmlElement, _
                ByVal objContact As _baseContact _
            ) As Boolean

        Dim xblockChild As Xml.XmlElement = Nothing

        If _XML.Element_CreateChild(xdoc, blockName, xParent, xblockChild) Then
            If _XML.Element_CreateChild_WithValue(xdoc, "StreetLines", objContact.Addr1, xblockChild) Then
                ' The second street line is written even when Addr2 is empty, and its failure is
                ' ignored, so the chain continues at City.
                _XML.Element_CreateChild_WithValue(xdoc, "StreetLines", objContact.Addr2, xblockChild)
                If _XML.Element_CreateChild_WithValue(xdoc, "City", objContact.City, xblockChild) Then
                    If _XML.Element_CreateChild_WithValue(xdoc, "StateOrProvinceCode", objContact.State, xblockChild) Then
                        If _XML.Element_CreateChild_WithValue(xdoc, "PostalCode", objContact.Zip, xblockChild) Then
                            If _XML.Element_CreateChild_WithValue(xdoc, "CountryCode", objContact.CountryCode, xblockChild) Then
                                ' Residential is the contact's Boolean turned into a number by
                                ' _Convert.Boolean2Integer, then into text.
                                Return _XML.Element_CreateChild_WithValue(xdoc, "Residential", _Convert.Boolean2Integer(objContact.Residential).ToString, xblockChild)
                            End If
                        End If
                    End If
                End If
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Writes a party block named partyBlockName: AccountNumber, an optional Tin, a Contact and an
    ''' Address. A Tin appears only when tinType is non-empty, and its Number is written only after
    ''' TinType succeeds. The result is the Contact's phone write; the address result is ignored, so
    ''' a party can count as good with an incomplete address.
    ''' </summary>
    Private Function createComplexType_Party( _
                ByVal xdoc As Xml.XmlDocument, _
                ByVal xParent As Xml.XmlElement, _
                ByVal partyBlockName As String, _
                ByVal objContact As _baseContact, _
                ByVal accountNo As String, _
                ByVal tinType As String, _
                ByVal tinNo As String _
            ) As Boolean

        Dim xblockChild As Xml.XmlElement = Nothing
        Dim xblockChild2 As Xml.XmlElement = Nothing
        Dim isSuccess As Boolean = False

        If _XML.Element_CreateChild(xdoc, partyBlockName, xParent, xblockChild2) Then
            ' The account number is always written, even when callers pass String.Empty, as every
            ' party call for shipper, recipient and broker does.
            _XML.Element_CreateChild_WithValue(xdoc, "AccountNumber", accountNo, xblockChild2)
            If Not String.IsNullOrEmpty(tinType) AndAlso _
               0 <> tinType.Length Then
                If _XML.Element_CreateChild(xdoc, "Tin", xblockChild2, xblockChild) Then
                    If _XML.Element_CreateChild_WithValue(xdoc, "TinType", tinType, xblockChild) Then
                        _XML.Element_CreateChild_WithValue(xdoc, "Number", tinNo, xblockChild)
                    End If
                End If
            End If

            isSuccess = createComplexType_Contact(xdoc, xblockChild2, objContact)
            createComplexType_Address(xdoc, "Address", xblockChild2, objContact)
        End If

        Return isSuccess
    End Function

    ''' <summary>
    ''' Writes a payment block with a PaymentType and, when payorAccountNo is non-empty, a Payor
    ''' with account number and country code. The result is True only when the Payor's country code
    ''' is written, so a payment without an account returns False. The shown callers ignore the
    ''' result.
    ''' </summary>
    Private Function createComplexType_Payment( _
                ByVal xdoc As Xml.XmlDocument, _
                ByVal xParent As Xml.XmlElement, _
                ByVal blockName As String, _
                ByVal paymentType As String, _
                ByVal payorAccountNo As String, _
                ByVal payorCountryCode As String _
            ) As Boolean

        Dim xblockChild As Xml.XmlElement = Nothing
        Dim xblockChild2 As Xml.XmlElement = Nothing
        Dim isSuccess As Boolean = False

        If _XML.Element_CreateChild(xdoc, blockName, xParent, xblockChild2) Then
            _XML.Element_CreateChild_WithValue(xdoc, "PaymentType", paymentType, xblockChild2)

            If Not String.IsNullOrEmpty(payorAccountNo) Then
                If Not 0 = payorAccountNo.Length Then
                    If _XML.Element_CreateChild(xdoc, "Payor", xblockChild2, xblockChild) Then
                        If _XML.Element_CreateChild_WithValue(xdoc, "AccountNumber", payorAccountNo, xblockChild) Then
                            isSuccess = _XML.Element_CreateChild_WithValue(xdoc, "CountryCode", payorCountryCode, xblockChild)
                        End If
                    End If
                End If
            End If
        End If

        Return isSuccess
    End Function

    ''' <summary>
    ''' Writes a tracking id block only when trackingNo is non-empty: FormId from trackingID, then
    ''' TrackingNumber, whose write is the result. With an empty trackingNo nothing is added and
    ''' False comes back. Request_Shipment ignores that result, so MasterTrackingId is simply
    ''' absent.
    ''' </summary>
    Private Function createComplexType_TrackingId( _
                ByVal xdoc As Xml.XmlDocument, _
                ByVal xParent As Xml.XmlElement, _
                ByVal blockName As String, _
                ByVal trackingID As String, _
                ByVal trackingNo As String _
            ) As Boolean

        Dim xblockChild As Xml.XmlElement = Nothing

        If Not String.IsNullOrEmpty(trackingNo) Then
            If Not String.IsNullOrEmpty(trackingNo) AndAlso _
               Not 0 = trackingNo.Length Then
                If _XML.Element_CreateChild(xdoc, blockName, xParent, xblockChild) Then
                    _XML.Element_CreateChild_WithValue(xdoc, "FormId", trackingID, xblockChild)
                    Return _XML.Element_CreateChild_WithValue(xdoc, "TrackingNumber", trackingNo, xblockChild)
                End If
            End If
        End If

        Return False
    End Function

#End Region

#Region " FUNCTIONALITIES "

    ''' <summary>
    ''' Points path2file at SOAP-Envelope.xml in FedEx_Data2XML.Path_SOAPEnvelope and returns
    ''' _Files.IsFileExist's answer. Every Request_ function calls this first, and when it is False,
    ''' returns False without loading or saving anything.
    ''' </summary>
    Private Function soap_EnvelopeHeaderFile(ByRef path2file As String) As Boolean

        path2file = IO.Path.Combine(FedEx_Data2XML.Path_SOAPEnvelope, "SOAP-Envelope.xml")
        Return _Files.IsFileExist(path2file, True)
    End Function

    ''' <summary>
    ''' Gathers every Message value in the reply, in document order, into one string; callers use it
    ''' when HighestSeverity is not a plain success. With title "ERROR" and messages "A" and "B",
    ''' the result is "ERROR: A", then _Controls.vbCr_, then "B". With an empty title, only the
    ''' joined messages come back.
    ''' </summary>
    Private Function read_ErrorMessage( _
                ByVal xdoc As Xml.XmlDocument, _
                ByVal title2add As String _
            ) As String

        Dim msg As String = String.Empty
        Dim tempMsg As String = String.Empty

        Using xreader As New Xml.XmlNodeReader(xdoc)
            While Not xreader.EOF
                ' Names are matched through prefixTag, so isTagPrefixed must already have run on
                ' this document. The loop ends only when the reader reaches EOF, which depends on
                ' this helper moving it forward.
                _XML.NodeReader_GetValueByNodeName(xreader, prefixTag("Message"), tempMsg)

                ' Empty values are skipped, so an empty Message adds no separator.
                If Not 0 = tempMsg.Length Then
                    If 0 = msg.Length Then
                        msg = tempMsg
                    Else
                        msg = String.Format("{1}{0}{2}", _
                                            _Controls.vbCr_, _
                                            msg, _
                                            tempMsg)
                    End If
                End If
            End While
        End Using

        If 0 = title2add.Length Then
            Return msg
        Else
            Return String.Format("{0}: {1}", _
                                 title2add, _
                                 msg)
        End If
    End Function

    ''' <summary>
    ''' Finds the HighestSeverity element and stores its prefix in the shared _XML.TagPrefix, which
    ''' prefixTag then adds to every name a reply reads. nodeName is overwritten; reply functions
    ''' pass their response variable here, and the severity read right after overwrites it again.
    ''' Returns the helper's answer through the function name.
    ''' </summary>
    Private Function isTagPrefixed( _
                ByVal xdoc As Xml.XmlDocument, _
                ByRef nodeName As String _
            ) As Boolean
        nodeName = String.Empty

        ' The prefix is cleared first, so a prefix left by an earlier reply does not carry over
        ' when this document has none or the lookup fails.
        _XML.TagPrefix = String.Empty
        isTagPrefixed = _XML.NodeReader_GetNodeNameWithPrefix(xdoc, "HighestSeverity", nodeName)
        ' Example: a found name of "v3:HighestSeverity" leaves "v3:" as the prefix, and
        ' prefixTag("Message") then gives "v3:Message".
        If isTagPrefixed Then _XML.TagPrefix = _Controls.Replace(nodeName, "HighestSeverity", "")
    End Function

    ''' <summary>
    ''' Joins the current shared prefix and the name; with no prefix set, the name comes back
    ''' unchanged.
    ''' </summary>
    Private Function prefixTag(ByVal tagName As String) As String
        Return String.Format("{0}{1}", _XML.TagPrefix, tagName)
    End Function

#End Region


#Region " REQUESTS "

    ''' <summary>
    ''' Builds the RegisterCSPUserRequest. It holds CSP-only credentials, ClientDetail without a
    ''' meter number, transaction detail labelled with xnodeParent and Version fcas 1.0.0. The
    ''' billing address and the user contact and address follow, both from the shipper. Returns True
    ''' only when every block succeeded; Reply_RegisterUser reads the answer for the user key and
    ''' password.
    ''' </summary>
    Public Function Request_RegisterUser(ByVal objShipper As _baseContact, ByRef xdoc As Xml.XmlDocument) As Boolean
        Dim path2file As String = String.Empty
        Dim isSuccess As Boolean = False
        Dim xnode As Xml.XmlElement
        Dim xmlElementEnvelope As Xml.XmlElement
        Dim xnodeParent As String
        Dim xblock0 As Xml.XmlElement

        Dim xblockChild_1 As Xml.XmlElement = Nothing
        Dim xblockChild_2 As Xml.XmlElement = Nothing
        Dim xblockChild_3 As Xml.XmlElement = Nothing
        Dim xblockChild_4 As Xml.XmlElement = Nothing
        Dim xblockChild_5 As Xml.XmlElement = Nothing
        Dim xblockChild_6 As Xml.XmlElement = Nothing


        ' Without the template file the function returns False at once and writes no file.
        ' Otherwise xdoc must already be an XmlDocument instance, because Load is called on it and
        ' replaces whatever it held with the template.
        If Not soap_EnvelopeHeaderFile(path2file) Then GoTo ReturnFault

        'Envelope
        xdoc.Load(path2file)

        xnode = xdoc.DocumentElement
        ' The request element is added under the last child of the template's root, so the
        ' template must end with the element meant to receive it. CType throws if that last child
        ' is not an element, such as a trailing comment.
        xmlElementEnvelope = CType(xnode.LastChild, System.Xml.XmlElement)

        'Register CSP User Service Request
        xnodeParent = "Register CSP User Service Request"
        ' xnodeParent is the request's label; it becomes the CustomerTransactionId in the
        ' transaction detail.
        xblock0 = Nothing
        ' Every failure from here on jumps to SaveDoc, which still writes the partly built request
        ' to disk while isSuccess stays False.
        If Not _XML.Element_CreateChild(xdoc, "RegisterCSPUserRequest", xmlElementEnvelope, xblock0) Then GoTo SaveDoc
        ' The request's namespace is added as a plain xmlns attribute on the request element; each
        ' request type sets its own.
        If Not _XML.Element_AddAttribute(xblock0, "xmlns", "http://fedex.com/ws/registration/v1") Then GoTo SaveDoc

        '----
        'WebAuthenticationDetail
        If Not createBlock_WebAuthenticationDetail(xdoc, xblock0, True, xblockChild_1) Then GoTo SaveDoc

        'ClientDetail
        If Not createBlock_ClientDetail_Subscription(xdoc, xblock0, xblockChild_2) Then GoTo SaveDoc

        'TransactionDetail
        If Not createBlock_TransactionDetail(xdoc, xblock0, xblockChild_3, xnodeParent) Then GoTo SaveDoc

        'Version
        If Not createBlock_Version(xdoc, xblock0, "fcas", 1, 0, 0, xblockChild_4) Then GoTo SaveDoc

        'BillingAddress
        If Not createBlock_BillingAddress(xdoc, xblock0, objShipper, xblockChild_5) Then GoTo SaveDoc

        'UserContactAndAddress
        If Not createBlock_UserContactAndAddress(xdoc, xblock0, objShipper, xblockChild_6) Then GoTo SaveDoc

        ' Reached only when every block above succeeded; the order of the calls is the order of
        ' the elements in the request.
        isSuccess = True

' Runs after success and after block failures alike, so the saved request file always shows how
' far building got.
SaveDoc:
        xdoc.Save(IO.Path.Combine(FedEx_Data2XML.Path_SaveDocXML, _
                                  "RegisterUser_Request.xml"))

' Only a missing envelope template jumps straight here, skipping both Load and Save.
ReturnFault:
        Return isSuccess
    End Function

    ''' <summary>
    ''' Builds the SubscriptionRequest: CSP and user credentials, ClientDetail without a meter
    ''' number, transaction detail, Version fcas 1.0.0, the CSP solution, then Subscriber and
    ''' AccountShippingAddress from the shipper. Reply_Subscription reads the meter number from the
    ''' answer. Save and return follow the same pattern as Request_RegisterUser.
    ''' </summary>
    Public Function Request_Subscription(ByVal objShipper As _baseContact, ByRef xdoc As Xml.XmlDocument) As Boolean
        Dim path2file As String = String.Empty
        Dim isSuccess As Boolean = False
        Dim xnode As Xml.XmlElement
        Dim xmlElementEnvelope As Xml.XmlElement
        Dim xnodeParent As String
        Dim xblock0 As Xml.XmlElement

        Dim xblockChild_1 As Xml.XmlElement = Nothing
        Dim xblockChild_2 As Xml.XmlElement = Nothing
        Dim xblockChild_3 As Xml.XmlElement = Nothing
        Dim xblockChild_4 As Xml.XmlElement = Nothing
        Dim xblockChild_5 As Xml.XmlElement = Nothing
        Dim xblockChild_6 As Xml.XmlElement = Nothing
        Dim xblockChild_7 As Xml.XmlElement = Nothing


        If Not soap_EnvelopeHeaderFile(path2file) Then GoTo ReturnFault

        'Envelope
        xdoc.Load(path2file)

        xnode = xdoc.DocumentElement
        xmlElementEnvelope = CType(xnode.LastChild, System.Xml.XmlElement)

        'Subscription Request
        xnodeParent = "Subscription Request"
        xblock0 = Nothing
        If Not _XML.Element_CreateChild(xdoc, "SubscriptionRequest", xmlElementEnvelope, xblock0) Then GoTo SaveDoc
        If Not _XML.Element_AddAttribute(xblock0, "xmlns", "http://fedex.com/ws/registration/v1") Then GoTo SaveDoc

        '----
        'WebAuthenticationDetail
        If Not createBlock_WebAuthenticationDetail(xdoc, xblock0, False, xblockChild_1) Then GoTo SaveDoc

        'ClientDetail
        If Not createBlock_ClientDetail_Subscription(xdoc, xblock0, xblockChild_2) Then GoTo SaveDoc

        'TransactionDetail
        If Not createBlock_TransactionDetail(xdoc, xblock0, xblockChild_3, xnodeParent) Then GoTo SaveDoc

        'Version
        If Not createBlock_Version(xdoc, xblock0, "fcas", 1, 0, 0, xblockChild_4) Then GoTo SaveDoc

        'CspSolution
        If Not createBlock_CspSolution(xdoc, xblock0, xblockChild_5) Then GoTo SaveDoc

        'Subscriber
        If Not createBlock_Subscriber(xdoc, xblock0, objShipper, xblockChild_6) Then GoTo SaveDoc

        'AccountShippingAddress
        If Not createBlock_AccountShippingAddress(xdoc, xblock0, objShipper, xblockChild_7) Then GoTo SaveDoc

        ' True only after the shipping address, the last block, is written.
        isSuccess = True

SaveDoc:
        xdoc.Save(IO.Path.Combine(FedEx_Data2XML.Path_SaveDocXML, _
                                  "Subscription_Request.xml"))

ReturnFault:
        Return isSuccess
    End Function

    ''' <summary>
    ''' Builds the PostalCodeInquiryRequest for the package movement service. It holds full
    ''' credentials, ClientDetail with meter number, the localized transaction detail and Version
    ''' pmis 2.0.0. Carrier code FDXG, the store's postal code and country code follow. The result
    ''' is the country code write, reached only after the earlier checked steps.
    ''' </summary>
    Public Function Request_VersionCapture_PostalCode( _
                ByRef xdoc As Xml.XmlDocument, _
                ByVal shipStorePostalCode As String, _
                ByVal shipStoreCountryCode As String _
            ) As Boolean

        Dim path2file As String = String.Empty
        Dim isSuccess As Boolean = False
        Dim xnode As Xml.XmlElement
        Dim xmlElementEnvelope As Xml.XmlElement
        Dim xnodeParent As String
        Dim xblock0 As Xml.XmlElement

        Dim xblockChild_1 As Xml.XmlElement = Nothing
        Dim xblockChild_2 As Xml.XmlElement = Nothing
        Dim xblockChild_3 As Xml.XmlElement = Nothing
        Dim xblockChild_4 As Xml.XmlElement = Nothing


        If Not soap_EnvelopeHeaderFile(path2file) Then GoTo ReturnFault

        'Envelope
        xdoc.Load(path2file)

        xnode = xdoc.DocumentElement
        xmlElementEnvelope = CType(xnode.LastChild, System.Xml.XmlElement)

        'Version Capture PostalCode Request
        xnodeParent = "Version Capture PostalCode Request"
        xblock0 = Nothing
        If Not _XML.Element_CreateChild(xdoc, "PostalCodeInquiryRequest", xmlElementEnvelope, xblock0) Then GoTo SaveDoc
        If Not _XML.Element_AddAttribute(xblock0, "xmlns", "http://fedex.com/ws/packagemovementinformationservice/v2") Then GoTo SaveDoc

        '----
        'WebAuthenticationDetail
        If Not createBlock_WebAuthenticationDetail(xdoc, xblock0, False, xblockChild_1) Then GoTo SaveDoc

        'ClientDetail
        If Not createBlock_ClientDetail(xdoc, xblock0, xblockChild_2) Then GoTo SaveDoc

        'TransactionDetail
        If Not createBlock_TransactionDetail_PostalCode(xdoc, xblock0, xblockChild_3, xnodeParent) Then GoTo SaveDoc

        'Version
        If Not createBlock_Version(xdoc, xblock0, "pmis", 2, 0, 0, xblockChild_4) Then GoTo SaveDoc

        'CarrierCode:
        If Not _XML.Element_CreateChild_WithValue(xdoc, "CarrierCode", "FDXG", xblock0) Then GoTo SaveDoc
        'PostalCode:
        If Not _XML.Element_CreateChild_WithValue(xdoc, "PostalCode", shipStorePostalCode, xblock0) Then GoTo SaveDoc
        'CountryCode:
        isSuccess = _XML.Element_CreateChild_WithValue(xdoc, "CountryCode", shipStoreCountryCode, xblock0)

' Reached after the country code write or on any earlier failure; in either case the partial or
' complete request is saved.
SaveDoc:
        xdoc.Save(IO.Path.Combine(FedEx_Data2XML.Path_SaveDocXML, _
                                  "VersionCapturePostalCode_Request.xml"))

ReturnFault:
        Return isSuccess
    End Function

    ''' <summary>
    ''' Builds the VersionCaptureRequest: full credentials, ClientDetail, transaction detail,
    ''' Version fcas 1.0.0 and vendor info. The vendor info carries the caller's locationID;
    ''' Reply_VersionCapture_PostalCode is the shown source of such an ID.
    ''' </summary>
    Public Function Request_VersionCapture(ByRef xdoc As Xml.XmlDocument, ByVal locationID As String) As Boolean
        Dim path2file As String = String.Empty
        Dim isSuccess As Boolean = False
        Dim xnode As Xml.XmlElement
        Dim xmlElementEnvelope As Xml.XmlElement
        Dim xnodeParent As String
        Dim xblock0 As Xml.XmlElement

        Dim xblockChild_1 As Xml.XmlElement = Nothing
        Dim xblockChild_2 As Xml.XmlElement = Nothing
        Dim xblockChild_3 As Xml.XmlElement = Nothing
        Dim xblockChild_4 As Xml.XmlElement = Nothing
        Dim xblockChild_5 As Xml.XmlElement = Nothing


        If Not soap_EnvelopeHeaderFile(path2file) Then GoTo ReturnFault

        'Envelope
        xdoc.Load(path2file)

        xnode = xdoc.DocumentElement
        xmlElementEnvelope = CType(xnode.LastChild, System.Xml.XmlElement)

        'Version Capture Request
        xnodeParent = "Version Capture Request"
        xblock0 = Nothing
        If Not _XML.Element_CreateChild(xdoc, "VersionCaptureRequest", xmlElementEnvelope, xblock0) Then GoTo SaveDoc
        If Not _XML.Element_AddAttribute(xblock0, "xmlns", "http://fedex.com/ws/registration/v1") Then GoTo SaveDoc

        '----
        'WebAuthenticationDetail
        If Not createBlock_WebAuthenticationDetail(xdoc, xblock0, False, xblockChild_1) Then GoTo SaveDoc

        'ClientDetail
        If Not createBlock_ClientDetail(xdoc, xblock0, xblockChild_2) Then GoTo SaveDoc

        'TransactionDetail
        If Not createBlock_TransactionDetail(xdoc, xblock0, xblockChild_3, xnodeParent) Then GoTo SaveDoc

        'Version
        If Not createBlock_Version(xdoc, xblock0, "fcas", 1, 0, 0, xblockChild_4) Then GoTo SaveDoc

        'VendorInfo
        If Not createBlock_VendorInfo(xdoc, xblock0, locationID, xblockChild_5) Then GoTo SaveDoc

        isSuccess = True

SaveDoc:
        xdoc.Save(IO.Path.Combine(FedEx_Data2XML.Path_SaveDocXML, _
                                  "VersionCapture_Request.xml"))

ReturnFault:
        Return isSuccess
    End Function

    ''' <summary>
    ''' Builds the AddressValidationRequest: full credentials, ClientDetail, transaction detail and
    ''' Version aval 2.0.0. A request timestamp from the current local time, the fixed options and
    ''' the one contact address to validate follow.
    ''' </summary>
    Public Function Request_AddressValidation(ByVal objContact As _baseContact, ByRef xdoc As Xml.XmlDocument) As Boolean
        Dim path2file As String = String.Empty
        Dim isSuccess As Boolean = False
        Dim xnode As Xml.XmlElement
        Dim xmlElementEnvelope As Xml.XmlElement
        Dim xnodeParent As String
        Dim xblock0 As Xml.XmlElement

        Dim xblockChild_1 As Xml.XmlElement = Nothing
        Dim xblockChild_2 As Xml.XmlElement = Nothing
        Dim xblockChild_3 As Xml.XmlElement = Nothing
        Dim xblockChild_4 As Xml.XmlElement = Nothing
        Dim xblockChild_5 As Xml.XmlElement = Nothing
        Dim xblockChild_6 As Xml.XmlElement = Nothing


        If Not soap_EnvelopeHeaderFile(path2file) Then GoTo ReturnFault

        'Envelope
        xdoc.Load(path2file)

        xnode = xdoc.DocumentElement
        xmlElementEnvelope = CType(xnode.LastChild, System.Xml.XmlElement)

        'Address Validation Request
        xnodeParent = "Address Validation Request"
        xblock0 = Nothing
        If Not _XML.Element_CreateChild(xdoc, "AddressValidationRequest", xmlElementEnvelope, xblock0) Then GoTo SaveDoc
        If Not _XML.Element_AddAttribute(xblock0, "xmlns", "http://fedex.com/ws/addressvalidation/v2") Then GoTo SaveDoc

        '----
        'WebAuthenticationDetail
        If Not createBlock_WebAuthenticationDetail(xdoc, xblock0, False, xblockChild_1) Then GoTo SaveDoc

        'ClientDetail
        If Not createBlock_ClientDetail(xdoc, xblock0, xblockChild_2) Then GoTo SaveDoc

        'TransactionDetail
        If Not createBlock_TransactionDetail(xdoc, xblock0, xblockChild_3, xnodeParent) Then GoTo SaveDoc

        'Version
        If Not createBlock_Version(xdoc, xblock0, "aval", 2, 0, 0, xblockChild_4) Then GoTo SaveDoc

        'RequestTimestamp:
        If Not _XML.Element_CreateChild_WithValue(xdoc, "RequestTimestamp", FedEx_Data2XML.GetShipTimeStamp(Date.Now), xblock0) Then GoTo SaveDoc

        'AddressOptions
        If Not createBlock_AddressOptions(xdoc, xblock0, xblockChild_5) Then GoTo SaveDoc

        'AddressesToValidate
        If Not createBlock_AddressesToValidate(xdoc, xblock0, objContact, xblockChild_6) Then GoTo SaveDoc

        ' True only once the address entry, built last, has a complete Address.
        isSuccess = True

SaveDoc:
        xdoc.Save(IO.Path.Combine(FedEx_Data2XML.Path_SaveDocXML, _
                                  "AddressValidation_Request.xml"))

ReturnFault:
        Return isSuccess
    End Function

    ''' <summary>
    ''' Builds the ServiceAvailabilityRequest: full credentials, ClientDetail, transaction detail
    ''' and Version pmis 2.0.0. Origin and destination postal and country codes come from the two
    ''' contacts, followed by ship date, carrier code, service and packaging.
    ''' </summary>
    Public Function Request_ServiceAvailability(ByVal objShipment As _baseShipment, ByRef xdoc As Xml.XmlDocument) As Boolean
        Dim path2file As String = String.Empty
        Dim isSuccess As Boolean = False
        Dim xnode As Xml.XmlElement
        Dim xmlElementEnvelope As Xml.XmlElement
        Dim xnodeParent As String
        Dim xblock0 As Xml.XmlElement

        Dim xblockChild_1 As Xml.XmlElement = Nothing
        Dim xblockChild_2 As Xml.XmlElement = Nothing
        Dim xblockChild_3 As Xml.XmlElement = Nothing
        Dim xblockChild_4 As Xml.XmlElement = Nothing
        Dim xblockChild_5 As Xml.XmlElement = Nothing
        Dim xblockChild_6 As Xml.XmlElement = Nothing


        If Not soap_EnvelopeHeaderFile(path2file) Then GoTo ReturnFault

        'Envelope
        xdoc.Load(path2file)

        xnode = xdoc.DocumentElement
        xmlElementEnvelope = CType(xnode.LastChild, System.Xml.XmlElement)

        'Service Availability Request
        xnodeParent = "Service Availability Request"
        xblock0 = Nothing
        If Not _XML.Element_CreateChild(xdoc, "ServiceAvailabilityRequest", xmlElementEnvelope, xblock0) Then GoTo SaveDoc
        If Not _XML.Element_AddAttribute(xblock0, "xmlns", "http://fedex.com/ws/packagemovementinformationservice/v2") Then GoTo SaveDoc

        '----
        'WebAuthenticationDetail
        If Not createBlock_WebAuthenticationDetail(xdoc, xblock0, False, xblockChild_1) Then GoTo SaveDoc

        'ClientDetail
        If Not createBlock_ClientDetail(xdoc, xblock0, xblockChild_2) Then GoTo SaveDoc

        'TransactionDetail
        If Not createBlock_TransactionDetail(xdoc, xblock0, xblockChild_3, xnodeParent) Then GoTo SaveDoc

        'Version
        If Not createBlock_Version(xdoc, xblock0, "pmis", 2, 0, 0, xblockChild_4) Then GoTo SaveDoc

        'Origin:
        If Not createBlock_withCountryCode("Origin", xdoc, xblock0, objShipment.ShipFromContact, xblockChild_5) Then GoTo SaveDoc
        'Destination:
        If Not createBlock_withCountryCode("Destination", xdoc, xblock0, objShipment.ShipToContact, xblockChild_6) Then GoTo SaveDoc

        'ShipDate:
        isSuccess = _XML.Element_CreateChild_WithValue(xdoc, "ShipDate", FedEx_Data2XML.GetShipDate_IntlFormat(objShipment.CarrierService.ShipDate), xblock0)
        ' The result is the ShipDate write. Carrier code, service and packaging come after it,
        ' with only the carrier code gating the other two, and none of them changes the result.
        If isSuccess Then
            'CarrierCode:
            If _XML.Element_CreateChild_WithValue(xdoc, "CarrierCode", FedEx_Data2XML.GetCarrierCodeType(objShipment.CarrierService.ServiceABBR), xblock0) Then
                'Service:
                _XML.Element_CreateChild_WithValue(xdoc, "Service", FedEx_Data2XML.GetServiceType(objShipment.CarrierService.ServiceABBR), xblock0)
                'Packaging:
                _XML.Element_CreateChild_WithValue(xdoc, "Packaging", FedEx_Data2XML.GetPackagingType(objShipment.PackageDetails.PackagingType), xblock0)
            End If
        End If

SaveDoc:
        xdoc.Save(IO.Path.Combine(FedEx_Data2XML.Path_SaveDocXML, _
                                  "ServiceAvailability_Request.xml"))

ReturnFault:
        Return isSuccess
    End Function

    ''' <summary>
    ''' Builds the ProcessShipmentRequest for one package. It holds credentials, ClientDetail,
    ''' transaction detail keyed by PackageID and Version ship 3.0.0, then RequestedShipment.
    ''' RequestedShipment contains shipper, recipient, payment, shipment-level services, freight and
    ''' international detail, label specification and rate request types. An optional master
    ''' tracking id, an optional package count and the package itself complete it. For multi-package
    ''' shipments, trackingID and trackingNo feed MasterTrackingId and packageSequenceNo numbers the
    ''' package.
    ''' </summary>
    Public Function Request_Shipment(ByVal objShipment As _baseShipment, _
                                     ByVal packageSequenceNo As Integer, _
                                     ByVal trackingID As String, _
                                     ByVal trackingNo As String, _
                                     ByRef xdoc As Xml.XmlDocument _
                                    ) As Boolean
        Dim path2file As String = String.Empty
        Dim isSuccess As Boolean = False
        Dim xnode As Xml.XmlElement
        Dim xmlElementEnvelope As Xml.XmlElement
        Dim xblock0 As Xml.XmlElement

        ' createBlock_RequestedShipment sets this, and every later shipment-level block uses it as
        ' parent, so a failure there stops the rest.
        Dim xblockRequestedShipment As Xml.XmlElement
        Dim xblockChild_1 As Xml.XmlElement = Nothing
        Dim xblockChild_2 As Xml.XmlElement = Nothing
        Dim xblockChild_3 As Xml.XmlElement = Nothing
        Dim xblockChild_4 As Xml.XmlElement = Nothing
        Dim xblockChild_5 As Xml.XmlElement = Nothing
        Dim xblockChild_6 As Xml.XmlElement = Nothing
        Dim xblockChild_7 As Xml.XmlElement = Nothing
        Dim xblockChild_8 As Xml.XmlElement = Nothing
        Dim xblockChild_9 As Xml.XmlElement = Nothing
        Dim xblockChild_10 As Xml.XmlElement = Nothing
        Dim xblockChild_11 As Xml.XmlElement = Nothing

        Dim pkgSeqNoAdd As String

        '----------------
        If Not soap_EnvelopeHeaderFile(path2file) Then GoTo ReturnFault

        'Envelope
        xdoc.Load(path2file)

        xnode = xdoc.DocumentElement
        xmlElementEnvelope = CType(xnode.LastChild, System.Xml.XmlElement)

        'ProcessShipmentRequest
        xblockRequestedShipment = Nothing
        xblock0 = Nothing
        ' Any failed checked step jumps to SaveDoc. After the builders, RateRequestTypes is the
        ' only direct write that can do so; the master tracking id and package count writes are
        ' unchecked.
        If Not _XML.Element_CreateChild(xdoc, "ProcessShipmentRequest", xmlElementEnvelope, xblock0) Then GoTo SaveDoc
        If Not _XML.Element_AddAttribute(xblock0, "xmlns", "http://fedex.com/ws/ship/v3") Then GoTo SaveDoc

        'WebAuthenticationDetail
        If Not createBlock_WebAuthenticationDetail(xdoc, xblock0, False, xblockChild_1) Then GoTo SaveDoc

        'ClientDetail
        If Not createBlock_ClientDetail(xdoc, xblock0, xblockChild_2) Then GoTo SaveDoc

        'TransactionDetail
        If Not createBlock_TransactionDetail(xdoc, xblock0, xblockChild_3, objShipment.PackageDetails.PackageID) Then GoTo SaveDoc

        'Versions
        If Not createBlock_Version(xdoc, xblock0, "ship", 3, 0, 0, xblockChild_4) Then GoTo SaveDoc

        'RequestedShipment -----------
        If Not createBlock_RequestedShipment(xdoc, xblock0, objShipment, xblockRequestedShipment) Then GoTo SaveDoc

        'Shipper
        If Not createBlock_Shipper(xdoc, xblockRequestedShipment, objShipment, xblockChild_5) Then GoTo SaveDoc

        'Recipient
        If Not createBlock_Recipient(xdoc, xblockRequestedShipment, objShipment, xblockChild_6) Then GoTo SaveDoc

        'ShippingChargesPayment
        If Not createBlock_ShippingChargesPayment(xdoc, xblockRequestedShipment, xblockChild_7) Then GoTo SaveDoc

        'Shipment Level SpecialServices - Note: CODDETAIL lies here
        If Not createBlock_SpecialServicesRequested(xdoc, xblockRequestedShipment, objShipment, False, True) Then GoTo SaveDoc

        'ExpressFreightDetail
        If Not createBlock_ExpressFreightDetail(xdoc, xblockRequestedShipment, objShipment, xblockChild_8) Then GoTo SaveDoc

        'InternationalDetail
        If Not createBlock_InternationalDetail(xdoc, xblockRequestedShipment, objShipment, xblockChild_9) Then GoTo SaveDoc

        'LabelSpecification
        If Not createBlock_LabelSpecification(xdoc, xblockRequestedShipment, xblockChild_10) Then GoTo SaveDoc

        'RateRequestTypes
        If Not _XML.Element_CreateChild_WithValue(xdoc, "RateRequestTypes", objShipment.RateRequestType, xblockRequestedShipment) Then GoTo SaveDoc
        'MasterTrackingId
        createComplexType_TrackingId(xdoc, xblockRequestedShipment, "MasterTrackingId", trackingID, trackingNo)

        'PackageCount
        If 1 < objShipment.PackageCount Then
            ' The package count is written only for multi-package shipments, matching the sequence
            ' number and TotalWeight rules in the builders.
            _XML.Element_CreateChild_WithValue(xdoc, "PackageCount", objShipment.PackageCount.ToString, xblockRequestedShipment)
        End If


        'RequestedPackages
        isSuccess = createBlock_RequestedPackages(xdoc, xblockRequestedShipment, objShipment, packageSequenceNo, xblockChild_11)


        '----------------
SaveDoc:
        ' The saved file name gets a package suffix only for multi-package shipments. PackageID
        ' "P100", package 2 of 3, gives P100_RequestShipment_2.xml; a single package gives
        ' P100_RequestShipment.xml.
        pkgSeqNoAdd = String.Empty
        If 1 < objShipment.PackageCount Then pkgSeqNoAdd = String.Format("_{0}", packageSequenceNo)

        xdoc.Save(IO.Path.Combine(FedEx_Data2XML.Path_SaveDocXML, _
                                  String.Format("{0}{1}{2}{3}", _
                                                objShipment.PackageDetails.PackageID, _
                                                "_RequestShipment", _
                                                pkgSeqNoAdd, _
                                                ".xml")))

' A failure here, a missing envelope template included, also shows a message box before returning.
ReturnFault:
        If Not isSuccess Then MsgBox("Failed to format Shipment Request data to FedEx Web Services standards!", MsgBoxStyle.Exclamation, "FedEx Web Services")
        Return isSuccess

    End Function

    ''' <summary>
    ''' Builds the DeleteShipmentRequest for one package: credentials, ClientDetail, transaction
    ''' detail keyed by packageID and Version ship 3.0.0. The original ship timestamp, the tracking
    ''' number and DELETE_ONE_PACKAGE follow. The request is saved as packageID followed by
    ''' _RequestDeleteShipment.xml, even when building stopped early.
    ''' </summary>
    Public Function Request_DeleteShipment(ByVal packageID As String, ByVal packageTrackingNo As String, ByVal shipTimestamp As DateTime, ByRef xdoc As Xml.XmlDocument) As Boolean
        Dim path2file As String = String.Empty
        Dim isSuccess As Boolean = False
        Dim xnode As Xml.XmlElement
        Dim xmlElementEnvelope As Xml.XmlElement
        Dim xblock0 As Xml.XmlElement

        Dim xblockChild_1 As Xml.XmlElement = Nothing
        Dim xblockChild_2 As Xml.XmlElement = Nothing
        Dim xblockChild_3 As Xml.XmlElement = Nothing
        Dim xblockChild_4 As Xml.XmlElement = Nothing


        If Not soap_EnvelopeHeaderFile(path2file) Then GoTo ReturnFault

        'Envelope
        xdoc.Load(path2file)

        xnode = xdoc.DocumentElement
        xmlElementEnvelope = CType(xnode.LastChild, System.Xml.XmlElement)

        'Delete Shipment Request
        xblock0 = Nothing
        If Not _XML.Element_CreateChild(xdoc, "DeleteShipmentRequest", xmlElementEnvelope, xblock0) Then GoTo SaveDoc
        If Not _XML.Element_AddAttribute(xblock0, "xmlns", "http://fedex.com/ws/ship/v3") Then GoTo SaveDoc

        '----
        'WebAuthenticationDetail
        If Not createBlock_WebAuthenticationDetail(xdoc, xblock0, False, xblockChild_1) Then GoTo SaveDoc

        'ClientDetail
        If Not createBlock_ClientDetail(xdoc, xblock0, xblockChild_2) Then GoTo SaveDoc

        'TransactionDetail
        If Not createBlock_TransactionDetail(xdoc, xblock0, xblockChild_3, packageID) Then GoTo SaveDoc

        'Versions
        If Not createBlock_Version(xdoc, xblock0, "ship", 3, 0, 0, xblockChild_4) Then GoTo SaveDoc

        'ShipTimestamp:
        If Not _XML.Element_CreateChild_WithValue(xdoc, "ShipTimestamp", FedEx_Data2XML.GetShipTimeStamp(shipTimestamp), xblock0) Then GoTo SaveDoc

        'TrackingNumber:
        If Not _XML.Element_CreateChild_WithValue(xdoc, "TrackingNumber", packageTrackingNo, xblock0) Then GoTo SaveDoc

        'DeletionControl:
        If Not _XML.Element_CreateChild_WithValue(xdoc, "DeletionControl", "DELETE_ONE_PACKAGE", xblock0) Then GoTo SaveDoc

        ' Reached only after the deletion control, the last element, is written.
        isSuccess = True

        '----------------
SaveDoc:
        xdoc.Save(IO.Path.Combine(FedEx_Data2XML.Path_SaveDocXML, _
                                  String.Format("{0}{1}{2}", _
                                                packageID, _
                                                "_RequestDeleteShipment", _
                                                ".xml")))

ReturnFault:
        Return isSuccess

    End Function

    ''' <summary>
    ''' Builds the RateRequest, with xblock as the request element and xblock0 holding only the
    ''' customs value. Origin and destination use createComplexType_Address, so a missing street,
    ''' city, state, postal or country line fails the whole request. The summary's result becomes
    ''' the function's result.
    ''' </summary>
    Public Function Request_RateShipment(ByVal objShipment As _baseShipment, ByRef xdoc As Xml.XmlDocument) As Boolean
        Dim path2file As String = String.Empty
        Dim isSuccess As Boolean = False
        Dim xnode As Xml.XmlElement
        Dim xmlElementEnvelope As Xml.XmlElement
        Dim xblock As Xml.XmlElement
        Dim xblock0 As Xml.XmlElement

        Dim xblockChild_2 As Xml.XmlElement = Nothing
        Dim xblockChild_3 As Xml.XmlElement = Nothing
        Dim xblockChild_4 As Xml.XmlElement = Nothing
        Dim xblockChild_5 As Xml.XmlElement = Nothing
        Dim xblockChild_6 As Xml.XmlElement = Nothing

        If Not soap_EnvelopeHeaderFile(path2file) Then GoTo ReturnFault

        'Envelope
        xdoc.Load(path2file)

        xnode = xdoc.DocumentElement
        xmlElementEnvelope = CType(xnode.LastChild, System.Xml.XmlElement)

        'RateRequest
        xblock = Nothing
        xblock0 = Nothing
        If Not _XML.Element_CreateChild(xdoc, "RateRequest", xmlElementEnvelope, xblock) Then GoTo SaveDoc
        If Not _XML.Element_AddAttribute(xblock, "xmlns", "http://fedex.com/ws/rate/v3") Then GoTo SaveDoc

        'WebAuthenticationDetail
        If Not createBlock_WebAuthenticationDetail(xdoc, xblock, False, xblockChild_2) Then GoTo SaveDoc

        'ClientDetail
        If Not createBlock_ClientDetail(xdoc, xblock, xblockChild_3) Then GoTo SaveDoc

        'TransactionDetail
        If Not createBlock_TransactionDetail(xdoc, xblock, xblockChild_4, "Rate Shipment Request") Then GoTo SaveDoc

        'Versions
        If Not createBlock_Version(xdoc, xblock, "crs", 3, 0, 0, xblockChild_5) Then GoTo SaveDoc

        'Origin
        If Not createComplexType_Address(xdoc, "Origin", xblock, objShipment.ShipFromContact) Then GoTo SaveDoc

        'Destination
        If Not createComplexType_Address(xdoc, "Destination", xblock, objShipment.ShipToContact) Then GoTo SaveDoc

        ' The customs value is sent only when the destination country code is not "US".
        If Not "US" = objShipment.ShipToContact.CountryCode Then
            If _XML.Element_CreateChild(xdoc, "CustomsValue", xblock, xblock0) Then
                ' The customs amount is always written in USD, from the invoice's CustomsValue
                ' text.
                createComplexType_Money(xdoc, xblock0, objShipment.CommInvoice.CustomsValue.ToString)
            End If
        End If

        'Payment
        createComplexType_Payment(xdoc, xblock, _
                                  "Payment", _
                                  "SENDER", _
                                  FedEx_Data2XML.Client_AccountNumber, _
                                  FedEx_Data2XML.Client_CountryCode)

        'Pickup/Drop Off Type:
        If _XML.Element_CreateChild_WithValue(xdoc, "DropoffType", FedEx_Data2XML.DropoffType, xblock) Then
            ' The payment block above sends SENDER with the client account and country, and its
            ' result is ignored. From here each type write gates the next, and a failure saves the
            ' request and returns False.
            If _XML.Element_CreateChild_WithValue(xdoc, "ServiceType", FedEx_Data2XML.GetServiceType(objShipment.CarrierService.ServiceABBR), xblock) Then
                If _XML.Element_CreateChild_WithValue(xdoc, "PackagingType", FedEx_Data2XML.GetPackagingType(objShipment.PackageDetails.PackagingType), xblock) Then

                    _XML.Element_CreateChild_WithValue(xdoc, "ShipDate", FedEx_Data2XML.GetShipDate_IntlFormat(objShipment.CarrierService.ShipDate), xblock)

                    ' Adds shipment-level services without email notification. The result is not
                    ' checked, since the function always returns True.
                    createBlock_SpecialServicesRequested(xdoc, xblock, objShipment, False, False)

                    'RateRequestTypes
                    _XML.Element_CreateChild_WithValue(xdoc, "RateRequestTypes", objShipment.RateRequestType, xblock)

                    ' The package summary counts as one piece, and its result is the result of the
                    ' whole request.
                    isSuccess = createBlock_RateRequestPackageSummary(xdoc, xblock, objShipment, 1, xblockChild_6)
                End If
            End If
        End If

        '---------------------
SaveDoc:
        xdoc.Save(IO.Path.Combine(FedEx_Data2XML.Path_SaveDocXML, _
                                  "RateShipment_Request.xml"))

ReturnFault:
        Return isSuccess

    End Function

    ''' <summary>
    ''' Builds the CloseRequest that closes the ground manifest: credentials, ClientDetail,
    ''' transaction detail and Version ship 3.0.0. A requested timestamp, the caller's reportOnly
    ''' text as given and the fixed report type MANIFEST follow. Reply_CloseGroundManifest reads the
    ''' answer and writes the returned manifest file.
    ''' </summary>
    Public Function Request_CloseGroundManifest(ByVal shipTimestamp As DateTime, ByVal reportOnly As String, ByRef xdoc As Xml.XmlDocument) As Boolean
        Dim path2file As String = String.Empty
        Dim isSuccess As Boolean = False
        Dim xnode As Xml.XmlElement
        Dim xmlElementEnvelope As Xml.XmlElement
        Dim xblock0 As Xml.XmlElement

        Dim xblockChild_1 As Xml.XmlElement = Nothing
        Dim xblockChild_2 As Xml.XmlElement = Nothing
        Dim xblockChild_3 As Xml.XmlElement = Nothing
        Dim xblockChild_4 As Xml.XmlElement = Nothing


        If Not soap_EnvelopeHeaderFile(path2file) Then GoTo ReturnFault

        'Envelope
        xdoc.Load(path2file)

        xnode = xdoc.DocumentElement
        xmlElementEnvelope = CType(xnode.LastChild, System.Xml.XmlElement)

        'Close Request
        xblock0 = Nothing
        If Not _XML.Element_CreateChild(xdoc, "CloseRequest", xmlElementEnvelope, xblock0) Then GoTo SaveDoc
        If Not _XML.Element_AddAttribute(xblock0, "xmlns", "http://fedex.com/ws/ship/v3") Then GoTo SaveDoc

        '----
        'WebAuthenticationDetail
        If Not createBlock_WebAuthenticationDetail(xdoc, xblock0, False, xblockChild_1) Then GoTo SaveDoc

        'ClientDetail
        If Not createBlock_ClientDetail(xdoc, xblock0, xblockChild_2) Then GoTo SaveDoc

        'TransactionDetail
        If Not createBlock_TransactionDetail(xdoc, xblock0, xblockChild_3, "Close Shipment (Ground Manifest)") Then GoTo SaveDoc

        'Versions
        If Not createBlock_Version(xdoc, xblock0, "ship", 3, 0, 0, xblockChild_4) Then GoTo SaveDoc

        'RequestedTimestamp
        If Not _XML.Element_CreateChild_WithValue(xdoc, "RequestedTimestamp", FedEx_Data2XML.GetShipTimeStamp(shipTimestamp), xblock0) Then GoTo SaveDoc

        'ReportOnly
        If Not _XML.Element_CreateChild_WithValue(xdoc, "ReportOnly", reportOnly, xblock0) Then GoTo SaveDoc

        'CloseReportType
        If Not _XML.Element_CreateChild_WithValue(xdoc, "CloseReportType", "MANIFEST", xblock0) Then GoTo SaveDoc

        ' Reached only after ReportOnly and CloseReportType were written; reportOnly itself is
        ' passed through unchecked.
        isSuccess = True

SaveDoc:
        xdoc.Save(IO.Path.Combine(FedEx_Data2XML.Path_SaveDocXML, _
                                  "GroundManifest_Request.xml"))

ReturnFault:
        Return isSuccess
    End Function

#End Region


#Region " REPLIES "

    ''' <summary>
    ''' Reads the registration reply. When HighestSeverity contains Success, the user key and
    ''' password come from the first Key and Password elements; otherwise response becomes the
    ''' severity and the joined error messages. All outputs are cleared first, so on failure the key
    ''' and password stay empty. A Nothing xdoc returns False and saves nothing.
    ''' </summary>
    Public Function Reply_RegisterUser(ByVal xdoc As Xml.XmlDocument, ByRef userKey As String, ByRef userPass As String, ByRef response As String) As Boolean

        userKey = String.Empty
        userPass = String.Empty
        response = String.Empty

        Dim isSuccess As Boolean = False

        'Save XML:
        If Not xdoc Is Nothing Then
            ' Must run before any prefixTag call; response serves only as a scratch holder for the
            ' found name here.
            isTagPrefixed(xdoc, response)

            ' On success, response keeps the severity text itself. If HighestSeverity cannot be
            ' read, nothing else is read and the result stays False, though the reply is still
            ' saved.
            If _XML.NodeReader_GetValueByNodeName(xdoc, prefixTag("HighestSeverity"), response) Then
                If _Controls.Contains(response, "Success") Then
                    'Success:

                    If _XML.NodeReader_GetValueByNodeName(xdoc, prefixTag("Key"), userKey) Then
                        ' The result is the password read, reached only after the key read
                        ' succeeded.
                        isSuccess = _XML.NodeReader_GetValueByNodeName(xdoc, prefixTag("Password"), userPass)
                    End If
                Else
                    'error:
                    response = read_ErrorMessage(xdoc, response)

                End If
            End If

            ' The reply is saved for every non-Nothing document, success or not, replacing any
            ' earlier RegisterUser_Reply.xml.
            xdoc.Save(IO.Path.Combine(FedEx_Data2XML.Path_SaveDocXML, _
                                      "RegisterUser_Reply.xml"))
        End If

        Return isSuccess
    End Function

    ''' <summary>
    ''' Reads the subscription reply. On a severity containing Success, the meter number comes from
    ''' the first MeterNumber element and that read decides the result. Otherwise response becomes
    ''' the severity followed by the joined messages.
    ''' </summary>
    Public Function Reply_Subscription(ByVal xdoc As Xml.XmlDocument, ByRef userMeterNo As String, ByRef response As String) As Boolean

        userMeterNo = String.Empty
        response = String.Empty

        Dim isSuccess As Boolean = False

        'Save XML:
        If Not xdoc Is Nothing Then
            isTagPrefixed(xdoc, response)

            If _XML.NodeReader_GetValueByNodeName(xdoc, prefixTag("HighestSeverity"), response) Then
                If _Controls.Contains(response, "Success") Then
                    'Success:

                    'MeterNumber
                    isSuccess = _XML.NodeReader_GetValueByNodeName(xdoc, prefixTag("MeterNumber"), userMeterNo)
                Else
                    'error:
                    response = read_ErrorMessage(xdoc, response)

                End If
            End If

            xdoc.Save(IO.Path.Combine(FedEx_Data2XML.Path_SaveDocXML, _
                                      "Subscription_Reply.xml"))
        End If

        Return isSuccess
    End Function

    ''' <summary>
    ''' The version capture reply carries nothing to extract; success means only that
    ''' HighestSeverity contains Success.
    ''' </summary>
    Public Function Reply_VersionCapture(ByVal xdoc As Xml.XmlDocument, ByRef response As String) As Boolean

        response = String.Empty

        Dim isSuccess As Boolean = False

        'Save XML:
        If Not xdoc Is Nothing Then
            isTagPrefixed(xdoc, response)

            If _XML.NodeReader_GetValueByNodeName(xdoc, prefixTag("HighestSeverity"), response) Then
                If _Controls.Contains(response, "Success") Then
                    'Success:

                    isSuccess = True
                Else
                    'error:
                    response = read_ErrorMessage(xdoc, response)

                End If
            End If

            xdoc.Save(IO.Path.Combine(FedEx_Data2XML.Path_SaveDocXML, _
                                      "VersionCapture_Reply.xml"))
        End If

        Return isSuccess
    End Function

    ''' <summary>
    ''' Reads the postal code inquiry reply. On success it takes the first ExpressFreightDescription
    ''' block and the first LocationId inside it, and the result is whether that ID was read. That
    ''' ID is what Request_VersionCapture takes as locationID.
    ''' </summary>
    Public Function Reply_VersionCapture_PostalCode(ByVal xdoc As Xml.XmlDocument, ByRef locationID As String, ByRef response As String) As Boolean

        Dim xblock As Xml.XmlElement

        locationID = String.Empty
        response = String.Empty

        Dim isSuccess As Boolean = False

        'Save XML:
        If Not xdoc Is Nothing Then
            isTagPrefixed(xdoc, response)

            If _XML.NodeReader_GetValueByNodeName(xdoc, prefixTag("HighestSeverity"), response) Then
                If _Controls.Contains(response, "Success") Then
                    'Success:
                    xblock = Nothing
                    ' Index 0 selects the first matching block, the same zero-based indexing that
                    ' Reply_AddressValidation uses for StreetLines 0 and 1.
                    If _XML.NodeList_GetBlockByName2Read(xdoc, prefixTag("ExpressFreightDescription"), 0, xblock) Then

                        isSuccess = _XML.NodeList_GetNodeValueInBlock(xdoc, prefixTag("LocationId"), 0, xblock, locationID)
                    End If
                Else
                    'error:
                    response = read_ErrorMessage(xdoc, response)

                End If
            End If

            xdoc.Save(IO.Path.Combine(FedEx_Data2XML.Path_SaveDocXML, _
                                      "VersionCapturePostalCode_Reply.xml"))
        End If

        Return isSuccess
    End Function

    ''' <summary>
    ''' Reads the address validation reply. On success it reads the change, residential and delivery
    ''' point validation values from their first occurrences. It then turns up to three Address
    ''' blocks into multi-line strings in addrAddress1 to addrAddress3. The result is True if at
    ''' least one block yields every part through CountryCode.
    ''' </summary>
    Public Function Reply_AddressValidation(ByVal xdoc As Xml.XmlDocument, _
                                            ByRef addrValidation As String, _
                                            ByRef addrChanges As String, _
                                            ByRef addrResidential As String, _
                                            ByRef addrAddress1 As String, _
                                            ByRef addrAddress2 As String, _
                                            ByRef addrAddress3 As String, _
                                            ByRef response As String _
                                           ) As Boolean

        Dim isSuccess As Boolean = False

        addrAddress1 = String.Empty
        addrAddress2 = String.Empty
        addrAddress3 = String.Empty
        addrValidation = String.Empty
        addrChanges = String.Empty
        addrResidential = String.Empty
        response = String.Empty

        ' addrMulti has three slots, indexes 0 to 2, which is why the loop below stops after three
        ' blocks.
        Dim addrMulti(2) As String

        Dim tempValue As String = String.Empty
        Dim xblockChild As Xml.XmlNode = Nothing
        Dim xblock As Xml.XmlElement
        Dim index As Integer

        'Save XML:
        If Not xdoc Is Nothing Then
            isTagPrefixed(xdoc, response)

            If _XML.NodeReader_GetValueByNodeName(xdoc, prefixTag("HighestSeverity"), response) Then
                If _Controls.Contains(response, "Success") Then
                    'Success:
                    _XML.NodeReader_GetValueByNodeName(xdoc, prefixTag("Changes"), addrChanges)
                    _XML.NodeReader_GetValueByNodeName(xdoc, prefixTag("ResidentialStatus"), addrResidential)
                    _XML.NodeReader_GetValueByNodeName(xdoc, prefixTag("DeliveryPointValidation"), addrValidation)

                    xblock = Nothing
                    ' With zero Address blocks the loop body never runs and the result stays
                    ' False.
                    For index = 0 To _XML.NodeList_GetBlocksCount2Read(xdoc, prefixTag("Address")) - 1
                        ' Stops at the fourth block, so addrMulti is never indexed past 2.
                        If Not index < 3 Then
                            Exit For
                        End If

                        If _XML.NodeList_GetBlockByName2Read(xdoc, prefixTag("Address"), index, xblock) Then
                            ' Each address is joined with _Controls.vbCr_ between its parts.
                            ' Street lines L1 and L2, city C, state S, postal P and country N give
                            ' L1, L2, C, S, P, N separated by five vbCr_ marks, even when L2 is
                            ' empty.
                            If _XML.NodeList_GetNodeValueInBlock(xdoc, prefixTag("StreetLines"), 0, xblock, tempValue) Then
                                addrMulti(index) = tempValue
                                ' The second street line read is not checked, and tempValue is
                                ' appended as it stands after the call.
                                _XML.NodeList_GetNodeValueInBlock(xdoc, prefixTag("StreetLines"), 1, xblock, tempValue)
                                addrMulti(index) = String.Format("{0}{1}{2}", _
                                                                    addrMulti(index), _
                                                                    _Controls.vbCr_, tempValue)

                                ' Each further part is appended only if the part before it was
                                ' read. A block that stops early keeps its partial text and is
                                ' still handed out below.
                                If _XML.NodeList_GetNodeValueInBlock(xdoc, prefixTag("City"), 0, xblock, tempValue) Then
                                    addrMulti(index) = String.Format("{0}{1}{2}", _
                                                                     addrMulti(index), _
                                                                     _Controls.vbCr_, tempValue)

                                    If _XML.NodeList_GetNodeValueInBlock(xdoc, prefixTag("StateOrProvinceCode"), 0, xblock, tempValue) Then
                                        addrMulti(index) = String.Format("{0}{1}{2}", _
                                                                                addrMulti(index), _
                                                                                _Controls.vbCr_, tempValue)

                                        If _XML.NodeList_GetNodeValueInBlock(xdoc, prefixTag("PostalCode"), 0, xblock, tempValue) Then
                                            addrMulti(index) = String.Format("{0}{1}{2}", _
                                                                             addrMulti(index), _
                                                                             _Controls.vbCr_, tempValue)

                                            If _XML.NodeList_GetNodeValueInBlock(xdoc, prefixTag("CountryCode"), 0, xblock, tempValue) Then
                                                addrMulti(index) = String.Format("{0}{1}{2}", _
                                                                                    addrMulti(index), _
                                                                                    _Controls.vbCr_, tempValue)
                                                ' One complete block is enough for True; later
                                                ' incomplete blocks do not clear it.
                                                isSuccess = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        ' Every slot is printed through _Debug.Print_, including a partial or
                        ' unset one.
                        _Debug.Print_(addrMulti(index))

                        '----------------------
                        Select Case index
                            ' Slots map in order: the first Address block goes to addrAddress1,
                            ' the second to addrAddress2 and the third to addrAddress3.
                            Case 0 : addrAddress1 = addrMulti(index)
                            Case 1 : addrAddress2 = addrMulti(index)
                            Case 2 : addrAddress3 = addrMulti(index)
                        End Select
                    Next

                Else
                    'error:
                    response = read_ErrorMessage(xdoc, response)

                End If
            End If

            xdoc.Save(IO.Path.Combine(FedEx_Data2XML.Path_SaveDocXML, _
                                      "AddressValidation_Reply.xml"))
        End If

        Return isSuccess
    End Function

    ''' <summary>
    ''' In the service availability reply, success means only a HighestSeverity containing Success;
    ''' otherwise response gets the severity and the joined messages. The reply is saved as
    ''' ServiceAvailability_Reply.xml whenever a document is given.
    ''' </summary>
    Public Function Reply_ServiceAvailability(ByVal xdoc As Xml.XmlDocument, ByRef response As String) As Boolean

        response = String.Empty

        Dim isSuccess As Boolean = False

        'Save XML:
        If Not xdoc Is Nothing Then
            isTagPrefixed(xdoc, response)

            If _XML.NodeReader_GetValueByNodeName(xdoc, prefixTag("HighestSeverity"), response) Then
                If _Controls.Contains(response, "Success") Then
                    'Success:

                    isSuccess = True
                Else
                    'error:
                    response = read_ErrorMessage(xdoc, response)

                End If
            End If

            xdoc.Save(IO.Path.Combine(FedEx_Data2XML.Path_SaveDocXML, _
                                      "ServiceAvailability_Reply.xml"))
        End If

        Return isSuccess
    End Function

    ''' <summary>
    ''' Reads a shipment reply for one package. Any severity not containing Error or Failure counts
    ''' as processed: delivery data, form id and tracking numbers are read, each label image is
    ''' decoded and saved, and non-success severities also collect messages into response.
    ''' trackingNo must have at least two slots, since slots 0 and 1 are cleared up front. The
    ''' result is the last tracking number read, not the label saving.
    ''' </summary>
    Public Function Reply_Shipment(ByVal xdoc As Xml.XmlDocument, _
                                   ByVal objShipment As _baseShipment, _
                                   ByVal packageSequenceNo As Integer, _
                                   ByRef deliveryDate As String, _
                                   ByRef deliveryDay As String, _
                                   ByRef trackingID As String, _
                                   ByRef trackingNo() As String, _
                                   ByRef labelImage As String, _
                                   ByRef result As String, _
                                   ByRef response As String _
                                  ) As Boolean

        Dim isSuccess As Boolean = False
        Dim labelPathFilename As String
        Dim encodedLabelImage As String = String.Empty
        Dim pkgSeqNoAdd As String = String.Empty

        deliveryDate = String.Empty
        deliveryDay = String.Empty
        trackingNo(0) = String.Empty
        trackingNo(1) = String.Empty
        labelImage = String.Empty
        result = String.Empty
        response = String.Empty

        'Save XML:
        If Not xdoc Is Nothing Then
            ' An empty literal is passed as the name holder, so the found name is discarded.
            isTagPrefixed(xdoc, "")

            If _XML.NodeReader_GetValueByNodeName(xdoc, prefixTag("HighestSeverity"), result) Then

                ' A warning-level severity passes this test, so labels are still saved; Error or
                ' Failure goes straight to message gathering.
                If Not _Controls.Contains(result, "Error") And _
                   Not _Controls.Contains(result, "Failure") Then
                    'Success:

                    If objShipment.CarrierService.IsAir Then
                        ' Air services read the delivery date and day as the reply gives them.
                        _XML.NodeReader_GetValueByNodeName(xdoc, prefixTag("DeliveryDate"), deliveryDate)
                        _XML.NodeReader_GetValueByNodeName(xdoc, prefixTag("DeliveryDay"), deliveryDay)
                    Else
                        ' Other services read the transit time into response as scratch.
                        ' "TWO_DAYS" gives deliveryDate "in" and deliveryDay "two business days":
                        ' Replace turns the underscore into " business " and ToLower lowercases
                        ' the text. response keeps the raw "TWO_DAYS" unless messages replace it
                        ' below.
                        If _XML.NodeReader_GetValueByNodeName(xdoc, prefixTag("TransitTime"), response) Then
                            deliveryDate = "in"
                            deliveryDay = response.Replace("_", " business ").ToLower
                        End If
                    End If

                    ' The first FormId in the reply becomes trackingID.
                    _XML.NodeReader_GetValueByNodeName(xdoc, prefixTag("FormId"), trackingID)

                    ' For multi-package shipments, one reader walks forward and picks the first
                    ' two TrackingNumber values, into trackingNo(0) and trackingNo(1). A
                    ' single-package reply fills only trackingNo(1) and leaves trackingNo(0)
                    ' empty.
                    If 1 < objShipment.PackageCount Then
                        Using xreader As New Xml.XmlNodeReader(xdoc)
                            For i As Integer = 0 To 1 'TrackingNos
                                ' Once the reader hits EOF, the second read is skipped and
                                ' isSuccess keeps the first read's result.
                                If Not xreader.EOF Then
                                    isSuccess = _XML.NodeReader_GetValueByNodeName(xreader, prefixTag("TrackingNumber"), trackingNo(i))
                                End If
                            Next
                        End Using
                    Else
                        isSuccess = _XML.NodeReader_GetValueByNodeName(xdoc, prefixTag("TrackingNumber"), trackingNo(1))
                    End If

                    Dim labelType As String = String.Empty
                    Using xreader As New Xml.XmlNodeReader(xdoc)
                        While Not xreader.EOF
                            Dim labelFilename As String

                            '-------------------------------------------------
                            pkgSeqNoAdd = String.Empty
                            ' Same suffix rule as the saved request: "_2" for package 2 of a
                            ' multi-package shipment, nothing for a single package.
                            If 1 < objShipment.PackageCount Then pkgSeqNoAdd = "_" & packageSequenceNo.ToString
                            ' labelType doubles as the state of the loop: empty means look for a
                            ' Type, "COD" means the previous image was the COD return label.
                            If 0 = labelType.Length Then
                                ' A Type that does not name a COD return label resets labelType,
                                ' so the image saved in this pass carries no COD mark.
                                If _XML.NodeReader_GetValueByNodeName(xreader, prefixTag("Type"), labelType) Then
                                    If _Controls.Contains(labelType, "COD_RETURN_LABEL") Then
                                        labelType = "COD"
                                    Else
                                        labelType = String.Empty
                                    End If
                                End If
                            Else
                                labelType = String.Empty

                                Dim tempTrackingNo As String = String.Empty
                                ' After a COD image, the next TrackingNumber found overwrites
                                ' trackingNo(1).
                                If _XML.NodeReader_GetValueByNodeName(xreader, prefixTag("TrackingNumber"), tempTrackingNo) Then
                                    trackingNo(1) = tempTrackingNo
                                End If
                            End If

                            '-------------------------------------------------
                            labelFilename = String.Format("{0}\{1}_Label{2}{3}", _
                                                          FedEx_Data2XML.Path_SaveDocXML, _
                                                          objShipment.PackageDetails.PackageID, _
                                                          labelType, _
                                                          pkgSeqNoAdd)
                            ' The extension follows the label image type setting: .pdf when the
                            ' PDF check passes, otherwise .txt. PackageID P100, package 2 of 3,
                            ' with a COD return label gives Path_SaveDocXML\P100_LabelCOD_2.pdf.
                            If _Controls.Contains("PDF", FedEx_Data2XML.LabelImageType) Then
                                labelPathFilename = String.Format("{0}.pdf", labelFilename)
                            Else
                                labelPathFilename = String.Format("{0}.txt", labelFilename)
                            End If

                            ' Each Image found is decoded from base64 and written out; the
                            ' decode's return value is not acted on, so labelImage holds whatever
                            ' the decoder left.
                            If _XML.NodeReader_GetValueByNodeName(xreader, prefixTag("Image"), encodedLabelImage) Then
                                If _Convert.Base64_Decode(encodedLabelImage, labelImage) Then
                                End If

                                ' A failed file write only shows a message box. It does not change
                                ' the result, and the loop moves on to the next image.
                                If Not _Files.Creat_File(labelPathFilename, labelImage) Then
                                    MsgBox("Failed to save Label image to a file!", MsgBoxStyle.Exclamation, "FedEx Web Services")
                                End If
                            End If
                        End While
                    End Using

                    ' A processed reply whose severity is not plain success still returns its
                    ' messages in response, replacing the transit time text held there.
                    If Not _Controls.Contains(result, "Success") Then
                        response = read_ErrorMessage(xdoc, String.Empty)
                    End If
                Else
                    'error:
                    response = read_ErrorMessage(xdoc, String.Empty)

                End If
            End If

            ' The reply file gets the same package suffix as the request, e.g.
            ' P100_ReplyShipment_2.xml.
            pkgSeqNoAdd = String.Empty
            If 1 < objShipment.PackageCount Then pkgSeqNoAdd = String.Format("_{0}", packageSequenceNo)

            xdoc.Save(IO.Path.Combine(FedEx_Data2XML.Path_SaveDocXML, _
                                      String.Format("{0}{1}{2}{3}", _
                                                    objShipment.PackageDetails.PackageID, _
                                                    "_ReplyShipment", _
                                                    pkgSeqNoAdd, _
                                                    ".xml")))

        End If

        Return isSuccess
    End Function

    ''' <summary>
    ''' Reads a delete reply. Any severity without Error or Failure counts as deleted, and a
    ''' non-success one also fills response with the joined messages. result holds the severity text
    ''' itself. The reply is saved as packageID followed by _ReplyDeleteShipment.xml.
    ''' </summary>
    Public Function Reply_DeleteShipment(ByVal xdoc As Xml.XmlDocument, _
                                         ByVal packageID As String, _
                                         ByRef result As String, _
                                         ByRef response As String _
                                        ) As Boolean

        result = String.Empty
        response = String.Empty

        Dim isSuccess As Boolean = False

        'Save XML:
        If Not xdoc Is Nothing Then
            isTagPrefixed(xdoc, String.Empty)

            If _XML.NodeReader_GetValueByNodeName(xdoc, prefixTag("HighestSeverity"), result) Then

                If Not _Controls.Contains(result, "Error") And _
                   Not _Controls.Contains(result, "Failure") Then
                    'Success:
                    isSuccess = True

                    If Not _Controls.Contains(result, "Success") Then
                        response = read_ErrorMessage(xdoc, String.Empty)
                    End If
                Else
                    'error:
                    response = read_ErrorMessage(xdoc, String.Empty)

                End If
            End If

            xdoc.Save(IO.Path.Combine(FedEx_Data2XML.Path_SaveDocXML, _
                                      String.Format("{0}{1}{2}", _
                                                    packageID, _
                                                    "_ReplyDeleteShipment", _
                                                    ".xml")))

        End If

        Return isSuccess
    End Function

    ''' <summary>
    ''' Reads a rate reply. On a severity without Error or Failure, it reads the first TransitTime,
    ''' then the zone, fuel surcharge percent and six totals from the first ShipmentRateDetail
    ''' block. The result is whether TotalBaseCharge was read; every other value is read without
    ''' checks and stays empty when missing.
    ''' </summary>
    Public Function Reply_RateShipment( _
                ByVal xdoc As Xml.XmlDocument, _
                ByRef transitTime As String, _
                ByRef fuelSurchargePercent As String, _
                ByRef rateZone As String, _
                ByRef totalBillingWeight As String, _
                ByRef totalBaseCharge As String, _
                ByRef totalFreightDiscounts As String, _
                ByRef totalNetFreight As String, _
                ByRef totalSurcharges As String, _
                ByRef totalNetCharge As String, _
                ByRef result As String, _
                ByRef response As String _
            ) As Boolean

        Dim xblock As Xml.XmlElement

        transitTime = String.Empty
        fuelSurchargePercent = String.Empty
        rateZone = String.Empty
        totalBillingWeight = String.Empty
        totalBaseCharge = String.Empty
        totalFreightDiscounts = String.Empty
        totalNetFreight = String.Empty
        totalSurcharges = String.Empty
        totalNetCharge = String.Empty
        result = String.Empty
        response = String.Empty

        Dim isSuccess As Boolean = False

        'Save XML:
        If Not xdoc Is Nothing Then
            isTagPrefixed(xdoc, String.Empty)

            If _XML.NodeReader_GetValueByNodeName(xdoc, prefixTag("HighestSeverity"), result) Then
                If Not _Controls.Contains(result, "Error") And _
                   Not _Controls.Contains(result, "Failure") Then
                    'Success:

                    _XML.NodeReader_GetValueByNodeName(xdoc, prefixTag("TransitTime"), transitTime)

                    xblock = Nothing
                    ' Without a ShipmentRateDetail block, the totals stay empty and the result is
                    ' False, even when the severity was acceptable.
                    If _XML.NodeList_GetBlockByName2Read(xdoc, prefixTag("ShipmentRateDetail"), 0, xblock) Then
                        ' Zone and fuel surcharge percent use the element-value lookup inside the
                        ' block rather than an indexed node read.
                        _XML.NodeList_GetElementValueInBlock(xdoc, prefixTag("RateZone"), xblock, rateZone)
                        _XML.NodeList_GetElementValueInBlock(xdoc, prefixTag("FuelSurchargePercent"), xblock, fuelSurchargePercent)

                        '----------------------
                        _XML.NodeList_GetNodeValueInBlock(xdoc, prefixTag("TotalBillingWeight"), 1, xblock, totalBillingWeight)
                        ' The totals use index 1, the second matching node inside the block under
                        ' the zero-based indexing seen in Reply_AddressValidation. The base charge
                        ' read alone decides the result.
                        isSuccess = _XML.NodeList_GetNodeValueInBlock(xdoc, prefixTag("TotalBaseCharge"), 1, xblock, totalBaseCharge)
                        _XML.NodeList_GetNodeValueInBlock(xdoc, prefixTag("TotalFreightDiscounts"), 1, xblock, totalFreightDiscounts)
                        _XML.NodeList_GetNodeValueInBlock(xdoc, prefixTag("TotalNetFreight"), 1, xblock, totalNetFreight)
                        _XML.NodeList_GetNodeValueInBlock(xdoc, prefixTag("TotalSurcharges"), 1, xblock, totalSurcharges)
                        _XML.NodeList_GetNodeValueInBlock(xdoc, prefixTag("TotalNetCharge"), 1, xblock, totalNetCharge)
                    End If

                    If Not _Controls.Contains(result, "Success") Then
                        response = read_ErrorMessage(xdoc, String.Empty)
                    End If
                Else
                    'error:
                    response = read_ErrorMessage(xdoc, String.Empty)

                End If
            End If

            xdoc.Save(IO.Path.Combine(FedEx_Data2XML.Path_SaveDocXML, _
                                      "RateShipment_Reply.xml"))
        End If

        Return isSuccess
    End Function

    ''' <summary>
    ''' Reads a ground close reply. Any severity without Error or Failure counts as closed. A File
    ''' element, when present, is base64-decoded and written to Ground_Manifest.rtf in
    ''' Path_SaveDocXML. Non-success severities fill response with the joined messages.
    ''' </summary>
    Public Function Reply_CloseGroundManifest(ByVal xdoc As Xml.XmlDocument, ByRef result As String, ByRef response As String) As Boolean

        Dim fileContent As String = String.Empty
        Dim pathFilename As String = String.Format("{0}\Ground_Manifest.rtf", FedEx_Data2XML.Path_SaveDocXML)
        Dim fileDecoded As String = String.Empty

        result = String.Empty
        response = String.Empty

        Dim isSuccess As Boolean = False

        'Save XML:
        If Not xdoc Is Nothing Then
            isTagPrefixed(xdoc, String.Empty)

            If _XML.NodeReader_GetValueByNodeName(xdoc, prefixTag("HighestSeverity"), result) Then
                If Not _Controls.Contains(result, "Error") And _
                   Not _Controls.Contains(result, "Failure") Then
                    'Success:

                    isSuccess = True

                    If _XML.NodeReader_GetValueByNodeName(xdoc, prefixTag("File"), fileContent) Then
                        If _Convert.Base64_Decode(fileContent, fileDecoded) Then
                        End If

                        ' The manifest file is written anew on each accepted close. A write
                        ' failure shows a message box but leaves the result True.
                        If Not _Files.Creat_File(pathFilename, fileDecoded) Then
                            MsgBox("Failed to save Ground Manifest to a file!", MsgBoxStyle.Exclamation, "FedEx Web Services")
                        End If
                    End If

                    ' A warning-level close still returns True, with its messages in response.
                    If Not _Controls.Contains(result, "Success") Then
                        response = read_ErrorMessage(xdoc, String.Empty)
                    End If
                Else
                    'error:
                    response = read_ErrorMessage(xdoc, String.Empty)

                End If
            End If

            xdoc.Save(IO.Path.Combine(FedEx_Data2XML.Path_SaveDocXML, _
                                      "GroundManifest_Reply.xml"))

        End If

        Return isSuccess
    End Function

#End Region

End Module
