' Part of the plain stand-in for the carrier's SOAP web service (see Program.vb).
Imports System.Globalization
Imports System.Xml

''' <summary>
''' Answers each request kind from what the request holds. The stand-in's own small tariff sets
''' the rates and transit times, and the tracking numbers it issues are kept in memory until they
''' are deleted; the ground ones also wait for the next close.
''' </summary>
Module Requests

    Private Class Tariff
        Public ReadOnly Base As Double, PerPound As Double, TransitDays As Integer

        ''' <summary>transitDays 0: ground, where the zone sets the transit time.</summary>
        Public Sub New(ByVal base As Double, ByVal perPound As Double, ByVal transitDays As Integer)
            Me.Base = base
            Me.PerPound = perPound
            Me.TransitDays = transitDays
        End Sub
    End Class

    Private Class IssuedPackage
        Public Recipient As String, Weight As Double
    End Class

    ''' <summary>
    ''' Charges and transit days come from this fixed table and the formulas below, not from the
    ''' carrier's own rate tables, so the amounts agree only with each other; for example,
    ''' FEDEX_2_DAY at 5 billing pounds in zone 2 has a base of 16 + 1.3 × 5 = 22.50.
    ''' </summary>
    Private ReadOnly Tariffs As New Dictionary(Of String, Tariff) From {
        {"FEDEX_GROUND", New Tariff(6.5, 0.45, 0)},
        {"GROUND_HOME_DELIVERY", New Tariff(7.5, 0.45, 0)},
        {"FEDEX_EXPRESS_SAVER", New Tariff(14, 1.1, 3)},
        {"FEDEX_2_DAY", New Tariff(16, 1.3, 2)},
        {"FEDEX_2_DAY_AM", New Tariff(19, 1.4, 2)},
        {"STANDARD_OVERNIGHT", New Tariff(24, 1.8, 1)},
        {"PRIORITY_OVERNIGHT", New Tariff(28, 2, 1)},
        {"FIRST_OVERNIGHT", New Tariff(55, 2.2, 1)},
        {"INTERNATIONAL_ECONOMY", New Tariff(45, 3, 5)},
        {"INTERNATIONAL_PRIORITY", New Tariff(55, 3.5, 3)},
        {"INTERNATIONAL_FIRST", New Tariff(95, 4, 2)}}

    Private ReadOnly TransitTimes As String() = {"ONE_DAY", "TWO_DAYS", "THREE_DAYS", "FOUR_DAYS", "FIVE_DAYS"}

    ''' <summary>
    ''' Kept only in this process's memory, so a restart forgets every issued number and a later
    ''' DeleteShipmentRequest for one of them gets the not-found error, whereas the carrier's
    ''' service keeps shipments on its side.
    ''' </summary>
    Private ReadOnly Issued As New Dictionary(Of String, IssuedPackage)
    Private ReadOnly GroundManifest As New List(Of String)
    ''' <summary>
    ''' Tracking numbers are this counter plus one per package, starting at 794800000001, rather
    ''' than numbers the carrier's service issues.
    ''' </summary>
    Private m_LastTrackingNo As Long = 794800000000

    ''' <summary>
    ''' Every request needs the CSP credential key and, but for registration, the user's key.
    ''' </summary>
    Public Function Answer(ByVal request As XmlElement) As XmlDocument
        Dim reply As New Reply(request)

        If reply.Require(request, "WebAuthenticationDetail/CspCredential/Key") AndAlso
           (request.LocalName = "RegisterCSPUserRequest" OrElse reply.Require(request, "WebAuthenticationDetail/UserCredential/Key")) Then
            Select Case request.LocalName
                Case "RegisterCSPUserRequest" : RegisterUser(request, reply)
                Case "SubscriptionRequest" : Subscription(request, reply)
                Case "PostalCodeInquiryRequest" : PostalCodeInquiry(request, reply)
                Case "VersionCaptureRequest" : reply.Require(request, "OriginLocationId")
                Case "AddressValidationRequest" : AddressValidation(request, reply)
                Case "ServiceAvailabilityRequest" : ServiceAvailability(request, reply)
                Case "RateRequest" : Rate(request, reply)
                Case "ProcessShipmentRequest" : ProcessShipment(request, reply)
                Case "DeleteShipmentRequest" : DeleteShipment(request, reply)
                Case "CloseRequest" : Close(request, reply)
                Case Else : reply.Notify("ERROR", request.LocalName & " is not a request this service answers")
            End Select
        End If

        Return reply.Finish()
    End Function

    ''' <summary>
    ''' The text of the element that path names below element, each step a local name; empty when
    ''' there is none.
    ''' </summary>
    Public Function Value(ByVal element As XmlElement, ByVal path As String) As String
        element = Node(element, path)
        If element Is Nothing Then Return String.Empty
        Return element.InnerText.Trim()
    End Function

    Private Function Node(ByVal element As XmlElement, ByVal path As String) As XmlElement
        For Each name As String In path.Split("/"c)
            If element Is Nothing Then Return Nothing
            element = element.ChildNodes.OfType(Of XmlElement)().FirstOrDefault(Function(child) child.LocalName = name)
        Next
        Return element
    End Function

    Private Function Values(ByVal element As XmlElement, ByVal localName As String) As List(Of String)
        Return element.GetElementsByTagName(localName, "*").OfType(Of XmlElement)().Select(Function(found) found.InnerText.Trim()).ToList()
    End Function

    Private Function Number(ByVal text As String) As Double
        If text.Length = 0 Then Return 0
        Return Double.Parse(text, CultureInfo.InvariantCulture)
    End Function

    Private Function Money(ByVal amount As Double) As String
        Return amount.ToString("0.00", CultureInfo.InvariantCulture)
    End Function

    Private Function Hash(ByVal seed As String) As Byte()
        Using sha As Security.Cryptography.SHA256 = Security.Cryptography.SHA256.Create()
            Return sha.ComputeHash(Text.Encoding.UTF8.GetBytes(seed))
        End Using
    End Function

    Private Sub RegisterUser(ByVal request As XmlElement, ByVal reply As Reply)
        Dim seed As String = String.Join("|", Value(request, "WebAuthenticationDetail/CspCredential/Key"),
                                         Value(request, "ClientDetail/AccountNumber"),
                                         Value(request, "UserContactAndAddress/Contact/EMailAddress"))
        Dim credential As XmlElement = reply.Add(reply.Root, "Credential")

        ' The credential is derived, not issued: the same CSP key, account number and e-mail
        ' address always give the same key and password.
        reply.Add(credential, "Key", BitConverter.ToString(Hash(seed), 0, 8).Replace("-", ""))
        reply.Add(credential, "Password", Convert.ToBase64String(Hash("password|" & seed)).Substring(0, 25))
    End Sub

    Private Sub Subscription(ByVal request As XmlElement, ByVal reply As Reply)
        If Not reply.Require(request, "Subscriber/AccountNumber") Then Return
        reply.Add(reply.Root, "MeterNumber", "1" & String.Concat(Hash(Value(request, "Subscriber/AccountNumber")).Take(8).Select(Function(b) b Mod 10)))
    End Sub

    ''' <summary>
    ''' The location id is the country code's first letter and the first three characters of the
    ''' postal code, digits turned into letters: US 10001 is UBAA.
    ''' </summary>
    Private Sub PostalCodeInquiry(ByVal request As XmlElement, ByVal reply As Reply)
        If Not reply.Require(request, "PostalCode") Then Return
        Dim locationId As String = (Value(request, "CountryCode") & "X").Substring(0, 1)

        For Each c As Char In Value(request, "PostalCode").Take(3)
            locationId &= If(Char.IsDigit(c), ChrW(AscW("A"c) + AscW(c) - AscW("0"c)), c)
        Next
        reply.Add(reply.Add(reply.Root, "ExpressFreightDescription"), "LocationId", locationId.ToUpperInvariant())
    End Sub

    ''' <summary>
    ''' Proposes the reference addresses that share the request's postal code, those whose street
    ''' shares the most words with the request's first, up to MaximumNumberOfMatches.
    ''' </summary>
    Private Sub AddressValidation(ByVal request As XmlElement, ByVal reply As Reply)
        If Not reply.Require(request, "AddressesToValidate/Address/PostalCode") Then Return
        Dim address As XmlElement = Node(request, "AddressesToValidate/Address")
        Dim postalCode As String = Value(address, "PostalCode")
        Dim street As String = Value(address, "StreetLines")
        Dim maximum As Integer = CInt(Number(Value(request, "Options/MaximumNumberOfMatches")))
        Dim results As XmlElement = reply.Add(reply.Root, "AddressResults")

        reply.Add(results, "AddressId", Value(request, "AddressesToValidate/AddressId"))
        ' Addresses come from addresses.txt beside the executable instead of the carrier's address
        ' data. Each line holds street|second street|city|state|postal code|country|residential
        ' status, and lines starting with # are skipped. If the file is missing, the exception
        ' reaches Server.Listen and the request gets HTTP 400.
        Dim candidates = IO.File.ReadAllLines(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "addresses.txt")) _
                .Where(Function(line) Not line.StartsWith("#")).Select(Function(line) line.Split("|"c)) _
                .Where(Function(fields) String.Equals(fields(4), postalCode.Replace(" ", ""), StringComparison.OrdinalIgnoreCase)) _
                .OrderByDescending(Function(fields) fields(0).Split(" "c).Count(Function(word) street.Split(" "c).Contains(word, StringComparer.OrdinalIgnoreCase))) _
                .Take(If(maximum > 0, maximum, 10)).ToList()

        If candidates.Count = 0 Then reply.Notify("WARNING", "No address is known for postal code " & postalCode)
        For Each fields As String() In candidates
            Dim details As XmlElement = reply.Add(results, "ProposedAddressDetails")
            Dim proposed As XmlElement
            Dim changes As String = "MODIFIED_TO_ACHIEVE_MATCH"

            If fields(0) = street Then
                changes = "NO_CHANGES"
            ElseIf String.Equals(fields(0), street, StringComparison.OrdinalIgnoreCase) Then
                changes = "NORMALIZED"
            End If
            reply.Add(details, "Changes", changes)
            reply.Add(details, "ResidentialStatus", fields(6))
            reply.Add(details, "DeliveryPointValidation", If(String.Equals(fields(0), street, StringComparison.OrdinalIgnoreCase), "CONFIRMED", "UNCONFIRMED"))
            proposed = reply.Add(details, "Address")
            reply.Add(proposed, "StreetLines", fields(0))
            reply.Add(proposed, "StreetLines", fields(1))
            reply.Add(proposed, "City", fields(2))
            reply.Add(proposed, "StateOrProvinceCode", fields(3))
            reply.Add(proposed, "PostalCode", fields(4))
            reply.Add(proposed, "CountryCode", fields(5))
        Next
    End Sub

    ''' <summary>
    ''' Empty when the service is offered from the origin to the destination on the ship date, else
    ''' the reason: nothing on a Sunday, no ground on a Saturday, ground and domestic express within
    ''' one country only, international services between two countries only.
    ''' </summary>
    Private Function Unavailable(ByVal service As String, ByVal origin As XmlElement, ByVal destination As XmlElement, ByVal shipDate As Date) As String
        Dim isOneCountry As Boolean = String.Equals(Value(origin, "CountryCode"), Value(destination, "CountryCode"), StringComparison.OrdinalIgnoreCase)

        If Not Tariffs.ContainsKey(service) Then Return service & " is not a service that is offered"
        If shipDate.DayOfWeek = DayOfWeek.Sunday Then Return "No service is offered on a Sunday"
        If service.Contains("GROUND") AndAlso shipDate.DayOfWeek = DayOfWeek.Saturday Then Return service & " is not offered on a Saturday"
        If service.StartsWith("INTERNATIONAL") Then
            If isOneCountry Then Return service & " is offered only between two countries"
        ElseIf Not isOneCountry Then
            Return service & " is offered only within one country"
        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' Zone 2 to 8 from how far apart the first three digits of the two postal codes lie; 9 between
    ''' two countries.
    ''' </summary>
    Private Function Zone(ByVal origin As XmlElement, ByVal destination As XmlElement) As Integer
        If Not String.Equals(Value(origin, "CountryCode"), Value(destination, "CountryCode"), StringComparison.OrdinalIgnoreCase) Then Return 9
        ' Zones come from postal-code distance, not from the carrier's zone charts. 100xx to 940xx
        ' gives |100 − 940| \ 100 = 8, which is capped at 6, so the zone is 8. Postal codes that
        ' do not start with digits count as 0 through Val.
        Return 2 + Math.Min(6, CInt(Math.Abs(Val(Left(Value(origin, "PostalCode"), 3)) - Val(Left(Value(destination, "PostalCode"), 3)))) \ 100)
    End Function

    Private Function TransitDays(ByVal service As String, ByVal zone As Integer) As Integer
        If Tariffs(service).TransitDays = 0 Then Return Math.Min(5, zone - 1)
        Return Tariffs(service).TransitDays
    End Function

    ''' <summary>
    ''' Adds the transit days to the ship date as business days, passing over weekends.
    ''' </summary>
    Private Function DeliveryDate(ByVal shipDate As Date, ByVal days As Integer) As Date
        Dim delivery As Date = shipDate
        While 0 < days
            delivery = delivery.AddDays(1)
            If delivery.DayOfWeek <> DayOfWeek.Saturday AndAlso delivery.DayOfWeek <> DayOfWeek.Sunday Then days -= 1
        End While
        Return delivery
    End Function

    Private Function ShipDate(ByVal text As String) As Date
        Return Date.ParseExact(Left(text, 10), "yyyy-MM-dd", CultureInfo.InvariantCulture)
    End Function

    Private Sub AddDelivery(ByVal reply As Reply, ByVal parent As XmlElement, ByVal service As String, ByVal days As Integer, ByVal shipDay As Date)
        If Tariffs(service).TransitDays = 0 Then
            reply.Add(parent, "TransitTime", TransitTimes(days - 1))
        Else
            Dim delivery As Date = DeliveryDate(shipDay, days)
            reply.Add(parent, "DeliveryDate", delivery.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture))
            reply.Add(parent, "DeliveryDay", delivery.DayOfWeek.ToString().ToUpperInvariant())
        End If
    End Sub

    Private Sub ServiceAvailability(ByVal request As XmlElement, ByVal reply As Reply)
        If Not reply.Require(request, "Origin/PostalCode", "Destination/PostalCode", "ShipDate", "Service") Then Return
        Dim service As String = Value(request, "Service")
        Dim origin As XmlElement = Node(request, "Origin")
        Dim destination As XmlElement = Node(request, "Destination")
        Dim shipDay As Date = ShipDate(Value(request, "ShipDate"))
        Dim reason As String = Unavailable(service, origin, destination, shipDay)

        If reason.Length <> 0 Then
            reply.Notify("ERROR", reason)
        Else
            Dim options As XmlElement = reply.Add(reply.Root, "Options")
            reply.Add(options, "Service", service)
            AddDelivery(reply, options, service, TransitDays(service, Zone(origin, destination)), shipDay)
        End If
    End Sub

    ''' <summary>
    ''' The billing weight is the weight or the dimensional weight (length x width x height / 139),
    ''' whichever is more, up to the next pound. Base = the service's base + its per-pound rate x
    ''' billing weight x (1 + 0.15 per zone past 2); ACCOUNT rates take 10 % off; each special
    ''' service adds its surcharge, and fuel its percent (8.25 ground, 12.5 express) of the net
    ''' freight.
    ''' </summary>
    Private Sub Rate(ByVal request As XmlElement, ByVal reply As Reply)
        If Not reply.Require(request, "Origin/PostalCode", "Destination/PostalCode", "ServiceType") Then Return
        Dim service As String = Value(request, "ServiceType")
        Dim weight As Double = Number(Value(request, "RateRequestPackageSummary/TotalWeight/Value"))
        Dim dimensions As XmlElement = Node(request, "RateRequestPackageSummary/PerPieceDimensions")
        Dim origin As XmlElement = Node(request, "Origin")
        Dim destination As XmlElement = Node(request, "Destination")

        If Not Tariffs.ContainsKey(service) Then reply.Notify("ERROR", service & " is not a service that is offered")
        If weight <= 0 Then reply.Notify("ERROR", "The package weight must be more than zero")
        If reply.Failed Then Return

        Dim cubicInches As Double = 0
        If dimensions Is Nothing Then
            reply.Notify("WARNING", "No package dimensions were sent: the rate assumes none")
        Else
            cubicInches = Number(Value(dimensions, "Length")) * Number(Value(dimensions, "Width")) * Number(Value(dimensions, "Height"))
        End If

        Dim rateZone As Integer = Zone(origin, destination)
        Dim billingWeight As Double = Math.Ceiling(Math.Max(weight, cubicInches / 139))
        Dim baseCharge As Double = Math.Round(Tariffs(service).Base + Tariffs(service).PerPound * billingWeight * (1 + 0.15 * (rateZone - 2)), 2)
        Dim discounts As Double = If(Value(request, "RateRequestTypes") = "ACCOUNT", Math.Round(baseCharge * 0.1, 2), 0)
        Dim fuelPercent As Double = If(Tariffs(service).TransitDays = 0, 8.25, 12.5)
        Dim surcharges As Double = Values(request, "SpecialServiceTypes").Sum(Function(type) SpecialServiceCharge(type)) +
                                   Math.Round((baseCharge - discounts) * fuelPercent / 100, 2)

        Dim details As XmlElement = reply.Add(reply.Root, "RateReplyDetails")
        reply.Add(details, "ServiceType", service)
        reply.Add(details, "TransitTime", TransitTimes(TransitDays(service, rateZone) - 1))
        Dim rate As XmlElement = reply.Add(reply.Add(details, "RatedShipmentDetails"), "ShipmentRateDetail")
        reply.Add(rate, "RateZone", rateZone.ToString())
        reply.Add(rate, "FuelSurchargePercent", fuelPercent.ToString(CultureInfo.InvariantCulture))
        Dim billing As XmlElement = reply.Add(rate, "TotalBillingWeight")
        reply.Add(billing, "Units", "LB")
        reply.Add(billing, "Value", billingWeight.ToString("0.0", CultureInfo.InvariantCulture))
        AddMoney(reply, rate, "TotalBaseCharge", baseCharge)
        AddMoney(reply, rate, "TotalFreightDiscounts", discounts)
        AddMoney(reply, rate, "TotalNetFreight", baseCharge - discounts)
        AddMoney(reply, rate, "TotalSurcharges", surcharges)
        AddMoney(reply, rate, "TotalNetCharge", baseCharge - discounts + surcharges)
    End Sub

    Private Function SpecialServiceCharge(ByVal specialServiceType As String) As Double
        Select Case specialServiceType
            Case "COD" : Return 9
            Case "SATURDAY_DELIVERY" : Return 16
            Case "SIGNATURE_OPTION" : Return 5.25
        End Select
        Return 4
    End Function

    Private Sub AddMoney(ByVal reply As Reply, ByVal parent As XmlElement, ByVal name As String, ByVal amount As Double)
        Dim element As XmlElement = reply.Add(parent, name)
        reply.Add(element, "Currency", "USD")
        reply.Add(element, "Amount", Money(amount))
    End Sub

    ''' <summary>
    ''' Issues a tracking number for the one package the request holds and labels it. The first
    ''' package of a multi-package shipment becomes its master; later packages send the master
    ''' back, and every reply carries it before the package's own number.
    ''' </summary>
    Private Sub ProcessShipment(ByVal request As XmlElement, ByVal reply As Reply)
        If Not reply.Require(request, "RequestedShipment/Recipient/Address/PostalCode", "RequestedShipment/ServiceType") Then Return
        Dim shipment As XmlElement = Node(request, "RequestedShipment")
        Dim service As String = Value(shipment, "ServiceType")
        Dim weight As Double = Number(Value(shipment, "RequestedPackages/Weight/Value"))
        Dim recipient As XmlElement = Node(shipment, "Recipient")

        If Not Tariffs.ContainsKey(service) Then reply.Notify("ERROR", service & " is not a service that is offered")
        If weight <= 0 Then reply.Notify("ERROR", "The package weight must be more than zero")
        If reply.Failed Then Return

        Dim isGround As Boolean = Tariffs(service).TransitDays = 0
        Dim formId As String = If(isGround, "0430", "0201")
        Dim imageType As String = Value(shipment, "LabelSpecification/ImageType")
        m_LastTrackingNo += 1
        Dim trackingNo As String = m_LastTrackingNo.ToString()
        Dim package As New IssuedPackage With {.Recipient = PartyName(recipient), .Weight = weight}

        Issued.Add(trackingNo, package)
        If isGround Then GroundManifest.Add(trackingNo)

        Dim detail As XmlElement = reply.Add(reply.Root, "CompletedShipmentDetail")
        If 1 < Number(Value(shipment, "PackageCount")) Then
            Dim master As XmlElement = reply.Add(detail, "MasterTrackingId")
            Dim masterTrackingNo As String = Value(shipment, "MasterTrackingId/TrackingNumber")
            If masterTrackingNo.Length = 0 Then masterTrackingNo = trackingNo
            reply.Add(master, "FormId", formId)
            reply.Add(master, "TrackingNumber", masterTrackingNo)
        End If
        AddDelivery(reply, reply.Add(detail, "RoutingDetail"), service,
                    TransitDays(service, Zone(Node(shipment, "Shipper/Address"), Node(recipient, "Address"))), ShipDate(Value(shipment, "ShipTimestamp")))

        Dim cod As XmlElement = request.GetElementsByTagName("CodCollectionAmount", "*").OfType(Of XmlElement)().FirstOrDefault()
        If cod IsNot Nothing Then
            Dim codRecipient As XmlElement = request.GetElementsByTagName("CodRecipient", "*").OfType(Of XmlElement)().FirstOrDefault()
            AddLabel(reply, reply.Add(detail, "CodReturnDetail"), "COD_RETURN_LABEL", imageType,
                     {"COD RETURN " & service}.Concat(Addressee(codRecipient)).Concat(
                     {String.Format("COLLECT: {0} {1}", Value(cod, "Currency"), Value(cod, "Amount")), "TRK# " & trackingNo}))
        End If

        Dim completed As XmlElement = reply.Add(detail, "CompletedPackageDetails")
        Dim ids As XmlElement = reply.Add(completed, "TrackingIds")
        reply.Add(ids, "TrackingIdType", If(isGround, "GROUND", "EXPRESS"))
        reply.Add(ids, "FormId", formId)
        reply.Add(ids, "TrackingNumber", trackingNo)
        AddLabel(reply, completed, "OUTBOUND_LABEL", imageType,
                 {service}.Concat(Addressee(recipient)).Concat(
                 {String.Format(CultureInfo.InvariantCulture, "WEIGHT: {0} LB", weight), "TRK# " & trackingNo}))
    End Sub

    Private Function PartyName(ByVal party As XmlElement) As String
        Dim name As String = Value(party, "Contact/PersonName")
        If name.Length = 0 Then name = Value(party, "Contact/CompanyName")
        Return name
    End Function

    ''' <summary>
    ''' "SHIP TO:" with the party's name, company, street lines, and city, state, postal code and
    ''' country, leaving out what is empty.
    ''' </summary>
    Private Function Addressee(ByVal party As XmlElement) As IEnumerable(Of String)
        Dim address As XmlElement = Node(party, "Address")
        Dim lines As New List(Of String) From {"SHIP TO: " & PartyName(party), Value(party, "Contact/CompanyName")}

        lines.AddRange(Values(address, "StreetLines"))
        lines.Add(String.Join(" ", Value(address, "City"), Value(address, "StateOrProvinceCode"), Value(address, "PostalCode"), Value(address, "CountryCode")))
        Return lines.Where(Function(line) line.Trim().Length <> 0)
    End Function

    Private Sub AddLabel(ByVal reply As Reply, ByVal parent As XmlElement, ByVal labelType As String, ByVal imageType As String, ByVal lines As IEnumerable(Of String))
        Dim label As XmlElement = reply.Add(parent, "Label")
        reply.Add(label, "Type", labelType)
        reply.Add(label, "ImageType", imageType)
        reply.Add(label, "Image", Documents.Label(imageType, lines))
    End Sub

    Private Sub DeleteShipment(ByVal request As XmlElement, ByVal reply As Reply)
        If Not reply.Require(request, "TrackingNumber") Then Return
        Dim trackingNo As String = Value(request, "TrackingNumber")

        If Issued.Remove(trackingNo) Then
            GroundManifest.Remove(trackingNo)
        Else
            reply.Notify("ERROR", "Tracking number " & trackingNo & " is not found")
        End If
    End Sub

    ''' <summary>
    ''' The manifest lists the ground packages issued since the last close. ReportOnly true keeps
    ''' them listed; any other close clears the list.
    ''' </summary>
    Private Sub Close(ByVal request As XmlElement, ByVal reply As Reply)
        Dim lines As New List(Of String) From {"GROUND MANIFEST " & Left(Value(request, "RequestedTimestamp"), 10), "Tracking number" & vbTab & "Recipient" & vbTab & "Weight"}
        Dim manifest As XmlElement = reply.Add(reply.Root, "Manifest")

        For Each trackingNo As String In GroundManifest
            lines.Add(String.Format(CultureInfo.InvariantCulture, "{0}{1}{2}{1}{3} LB", trackingNo, vbTab, Issued(trackingNo).Recipient, Issued(trackingNo).Weight))
        Next
        If Not Value(request, "ReportOnly").Equals("true", StringComparison.OrdinalIgnoreCase) AndAlso Value(request, "ReportOnly") <> "1" Then GroundManifest.Clear()

        reply.Add(manifest, "FileName", "Ground_Manifest.rtf")
        reply.Add(manifest, "File", Documents.Manifest(lines))
    End Sub

End Module
