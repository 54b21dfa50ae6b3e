''' <summary>
''' Copies the VB6 host's contact and shipment objects, member by member and late bound, into new
''' .NET objects of the project's own classes. The host's objects carry the same member names, so
''' a host may also hand in the project's own objects.
''' </summary>
Module VB62DotNet

    ''' <summary>
    ''' Prefixes each message with the module and routine name, like the other modules' error
    ''' printers.
    ''' </summary>
    Private Sub error_DebugPint(ByVal routineName As String, ByVal errorDesc As String)
        _Debug.Print_("VB62DotNet." & routineName & "(): " & errorDesc)
    End Sub

    ''' <summary>
    ''' Copies every field of the host's contact into objContact. False when a member is missing.
    ''' </summary>
    Public Function Convert_baseContactClass(ByVal objVB6_Contact As Object, ByRef objContact As _baseContact) As Boolean
        ' Fills the object passed in rather than replacing it, so that object must already exist.
        ' A Nothing target, or a host contact missing a member, throws into the Catch. Each member
        ' is read late bound, and Residential is converted to Boolean on assignment.
        Try
            With objContact
                .ContactID = objVB6_Contact.ContactID
                .CompanyName = objVB6_Contact.CompanyName
                .FName = objVB6_Contact.FName
                .LName = objVB6_Contact.LName
                .Addr1 = objVB6_Contact.Addr1
                .Addr2 = objVB6_Contact.Addr2
                .City = objVB6_Contact.City
                .State = objVB6_Contact.State
                .Zip = objVB6_Contact.Zip
                .Province = objVB6_Contact.Province
                .Country = objVB6_Contact.Country
                .CountryCode = objVB6_Contact.CountryCode
                .Tel = objVB6_Contact.Tel
                .Fax = objVB6_Contact.Fax
                .Email = objVB6_Contact.Email
                .Residential = objVB6_Contact.Residential
            End With
            Return True
        Catch aerr As Exception
            ' There is no Return here, so the function's Boolean default, False, is the result.
            error_DebugPint("Convert_baseContactClass", aerr.Message)
        End Try
    End Function

    ''' <summary>
    ''' Creates objShipment from the host's shipment: its carrier service with the COD record and
    ''' every surcharge, its contacts, package, commercial invoice with commodities and freight, and
    ''' dry ice. A hold-at-location contact or dry ice that the host leaves as Nothing stays
    ''' Nothing. False when a member is missing.
    ''' </summary>
    Public Function Convert_baseShipmentClass(ByVal objVB6_Shipment As Object, ByRef objShipment As _baseShipment) As Boolean
        ' One Try covers the whole copy, including Convert_baseCommInvoiceClass, which has no Try
        ' of its own and lets its exceptions come up here.
        Try
            Dim vb6Service As Object = objVB6_Shipment.CarrierService
            Dim vb6Package As Object = objVB6_Shipment.PackageDetails
            ' The constructor takes only the ship date, carrier name and service code; the other
            ' service fields are set next.
            Dim objService As New _baseCarrierService(vb6Service.ShipDate, vb6Service.CarrierName, vb6Service.ServiceABBR)
            Dim objShipFrom As New _baseContact
            Dim objShipTo As New _baseContact

            With objService
                .DeliveryDate = vb6Service.DeliveryDate
                .DeliveryDays = vb6Service.DeliveryDays
                .ServiceZone = vb6Service.ServiceZone
                .IsDomestic = vb6Service.IsDomestic
                .IsAir = vb6Service.IsAir
            End With

            With objService.ServiceSurchargeCOD
                .Amount = vb6Service.ServiceSurchargeCOD.Amount
                .CurrencyType = vb6Service.ServiceSurchargeCOD.CurrencyType
                .PaymentType = vb6Service.ServiceSurchargeCOD.PaymentType
                .ChargeType = vb6Service.ServiceSurchargeCOD.ChargeType
                .ReferenceID = vb6Service.ServiceSurchargeCOD.ReferenceID
                .TinTypeID = vb6Service.ServiceSurchargeCOD.TinTypeID
                .TinNoID = vb6Service.ServiceSurchargeCOD.TinNoID
                .AddCOD2Total = vb6Service.ServiceSurchargeCOD.AddCOD2Total
            End With

            ' The host's surcharges are read 1-based through Read_Surcharges, so a TotalSurcharges
            ' of 0 runs no pass. Each one becomes a new object, added in the host's order.
            For i As Integer = 1 To vb6Service.TotalSurcharges
                Dim vb6Surcharge As Object = vb6Service.Read_Surcharges(i)
                Dim objSurcharge As New _baseServiceSurcharge

                With objSurcharge
                    .ID = vb6Surcharge.ID
                    .IDNote = vb6Surcharge.IDNote
                    .Name = vb6Surcharge.Name
                    .Description = vb6Surcharge.Description
                    .BaseCost = vb6Surcharge.BaseCost
                    .SellPrice = vb6Surcharge.SellPrice
                    .Discount = vb6Surcharge.Discount
                    .IsToShow = vb6Surcharge.IsToShow
                End With
                objService.Add_Surcharges(objSurcharge)
            Next

            ' objShipment is not assigned until the New below, so a False returned here leaves the
            ' caller's variable as it was.
            If Not Convert_baseContactClass(objVB6_Shipment.ShipFromContact, objShipFrom) Then Return False
            If Not Convert_baseContactClass(objVB6_Shipment.ShipToContact, objShipTo) Then Return False

            ' The package constructor takes, in order: weight in lb, length, width, height,
            ' packaging type, declared value.
            objShipment = New _baseShipment(objService, objShipFrom, objShipTo, _
                    New _baseShipmentPackage(vb6Package.Weight_LBs, vb6Package.Dim_Length, vb6Package.Dim_Width, _
                                             vb6Package.Dim_Height, vb6Package.PackagingType, vb6Package.DeclaredValue))

            With objShipment
                .PackageDetails.PackageID = vb6Package.PackageID
                .PackageCount = objVB6_Shipment.PackageCount
                .IsDocumentsOnly = objVB6_Shipment.IsDocumentsOnly
                .RateRequestType = objVB6_Shipment.RateRequestType
                .Comments = objVB6_Shipment.Comments

                ' The broker contact is required. Unlike the two optional parts below, it has no
                ' Nothing check, so a host broker of Nothing throws on its first member and the
                ' result is False, with objShipment already assigned.
                If Not Convert_baseContactClass(objVB6_Shipment.BrokerContact, .BrokerContact) Then Return False

                ' Optional: a new contact is made only when the host supplies one. Otherwise the
                ' shipment's property is left untouched.
                If objVB6_Shipment.HoldAtLocation IsNot Nothing Then
                    .HoldAtLocation = New _baseContact
                    If Not Convert_baseContactClass(objVB6_Shipment.HoldAtLocation, .HoldAtLocation) Then Return False
                End If

                ' Dry ice is handled the same way, and only its weight and units are copied.
                If objVB6_Shipment.DryIce IsNot Nothing Then
                    .DryIce = New _baseDryIce
                    .DryIce.Weight = objVB6_Shipment.DryIce.Weight
                    .DryIce.WeightUnits = objVB6_Shipment.DryIce.WeightUnits
                End If
            End With

            ' The invoice copy either returns True or throws. If it throws, objShipment is already
            ' assigned but only partly filled, and the Catch yields False.
            Return Convert_baseCommInvoiceClass(objVB6_Shipment.CommInvoice, objShipment.CommInvoice)
        Catch aerr As Exception
            error_DebugPint("Convert_baseShipmentClass", aerr.Message)
        End Try
    End Function

    ''' <summary>
    ''' ByVal is enough because the invoice object is filled in place, never replaced; it must
    ''' already exist on the shipment.
    ''' </summary>
    Private Function Convert_baseCommInvoiceClass(ByVal objVB6_CommInvoice As Object, ByVal objCommInvoice As _baseCommInvoice) As Boolean
        With objCommInvoice
            .InvoiceNo = objVB6_CommInvoice.InvoiceNo
            .Comments = objVB6_CommInvoice.Comments
            .IDTinType = objVB6_CommInvoice.IDTinType
            .IDTinNo = objVB6_CommInvoice.IDTinNo
            .DutiesPaymentType = objVB6_CommInvoice.DutiesPaymentType
            .DutiesChargeType = objVB6_CommInvoice.DutiesChargeType
            .DutiesPayorCountyCode = objVB6_CommInvoice.DutiesPayorCountyCode
            .TypeOfContents = objVB6_CommInvoice.TypeOfContents
            .TermsOfSale = objVB6_CommInvoice.TermsOfSale
            .FreightCharge = objVB6_CommInvoice.FreightCharge
            .InsuranceCharge = objVB6_CommInvoice.InsuranceCharge
            .TaxesOrMiscCharge = objVB6_CommInvoice.TaxesOrMiscCharge
            .CustomsValue = objVB6_CommInvoice.CustomsValue
            .B13AFilingOption = objVB6_CommInvoice.B13AFilingOption

            ' Commodities are read 1-based and appended in order; a total of 0 adds none.
            For i As Integer = 1 To objVB6_CommInvoice.CommoditiesTotalItems
                Dim vb6Item As Object = objVB6_CommInvoice.Read_CommodityItem(i)
                Dim objItem As New _baseCommodities

                objItem.Item_Code = vb6Item.Item_Code
                objItem.Item_CustomsValue = vb6Item.Item_CustomsValue
                objItem.Item_Weight = vb6Item.Item_Weight
                objItem.Item_UnitPrice = vb6Item.Item_UnitPrice
                objItem.Item_Quantity = vb6Item.Item_Quantity
                objItem.Item_Description = vb6Item.Item_Description
                objItem.Item_CountryOfOrigin = vb6Item.Item_CountryOfOrigin
                objItem.Item_UnitsOfMeasure = vb6Item.Item_UnitsOfMeasure
                .Add_CommodityItem(objItem)
            Next

            ' A host freight of Nothing clears the invoice's freight. Otherwise the three fields
            ' are written into the freight object the invoice already holds.
            If objVB6_CommInvoice.Freight Is Nothing Then
                .Freight = Nothing
            Else
                .Freight.IsPackagingListEnclosed = objVB6_CommInvoice.Freight.IsPackagingListEnclosed
                .Freight.TotalShipmentPieces = objVB6_CommInvoice.Freight.TotalShipmentPieces
                .Freight.BookingConfirmationNo = objVB6_CommInvoice.Freight.BookingConfirmationNo
            End If
        End With

        Return True
    End Function

End Module
