Imports HostExample
Imports ShipIt_LabelPreviewForm
Imports Xunit

' The jobs share FedEx_Data2XML's settings and _XML.TagPrefix, so no two may run at once.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each job as the VB6 host calls it: through Interop.frmLabelPreview, with the example host's
''' setup and objects, against one carrier stand-in started on a free loopback port.
''' </summary>
Public Class JobsTests
    Implements IDisposable

    ''' <summary>
    ''' Shared, so the carrier web service server starts once when the class is first used, and
    ''' every test instance reuses its URL while each test gets a fresh library object and Setup
    ''' below.
    ''' </summary>
    Private Shared ReadOnly ServerURL As String = StartStandIn()
    Private ReadOnly m_Library As New Interop.frmLabelPreview()
    ''' <summary>
    ''' Each test builds its own Setup around a new GUID-named path under the temp folder, so the
    ''' request XML and labels saved by one test are never read by another.
    ''' </summary>
    Private ReadOnly m_Setup As New Setup(ServerURL, IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString()))

    ''' <summary>
    ''' Binding a listener to port 0 makes the OS pick a free loopback port; the port number is read
    ''' and the listener is stopped so that the server can bind that same port next.
    ''' </summary>
    Private Shared Function StartStandIn() As String
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, Net.IPEndPoint).Port
        probe.Stop()

        Dim standIn As New CarrierWebService.Server(port)
        standIn.Start()
        ' This URL is the one address every Setup in the class sends its requests to.
        Return standIn.Url
    End Function

    ''' <summary>
    ''' xUnit constructs the class once per test, so the save folder is created before each test,
    ''' and Dispose deletes it recursively afterwards with everything the library wrote into it.
    ''' </summary>
    Public Sub New()
        IO.Directory.CreateDirectory(m_Setup.Path_SaveDocXML)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        IO.Directory.Delete(m_Setup.Path_SaveDocXML, True)
    End Sub

    Private Function SavedFile(ByVal name As String) As String
        ' Code page 28591 is fixed here so that the ChrW characters in the label assertions are
        ' compared against one known decoding of the saved bytes.
        Return IO.File.ReadAllText(IO.Path.Combine(m_Setup.Path_SaveDocXML, name), Text.Encoding.GetEncoding(28591))
    End Function

    ''' <summary>
    ''' The call's response is passed as the assertion message, so a failed shipment shows the
    ''' service text; the return value holds the issued tracking numbers, which for several packages
    ''' are joined by "-".
    ''' </summary>
    Private Function Ship(ByVal shipment As _baseShipment, ByRef deliveryDate As String, ByRef deliveryDay As String, ByRef response As String) As String
        Dim multiTrackingNo As String = "", labelImage As String = "", result As String = ""

        Assert.True(m_Library.Request_Shipment_Data(m_Setup, shipment, deliveryDate, deliveryDay, multiTrackingNo, labelImage, result, response), response)
        Return multiTrackingNo
    End Function

    <Fact>
    Public Sub RegisterUserGetsKeyAndPasswordAndLogsNoPassword()
        Dim userKey As String = "", userPass As String = "", response As String = ""
        Dim logFile As String = "C:/RaldeVia/FedEx/RegisterUser.log"
        ' Recording the log's current length means only the text this call appends is checked for
        ' the password; if the log did not exist yet, the whole new file is checked.
        Dim logged As Integer = If(IO.File.Exists(logFile), IO.File.ReadAllText(logFile).Length, 0)

        Assert.True(m_Library.Request_RegisterUser_Data(m_Setup, Host.Shipper(), userKey, userPass, response))
        Assert.Equal(16, userKey.Length)
        Assert.Equal(25, userPass.Length)
        Assert.DoesNotContain(userPass, IO.File.ReadAllText(logFile).Substring(logged))
    End Sub

    <Fact>
    Public Sub RegisterUserWithoutCspKeyFailsWithTheServiceMessage()
        Dim userKey As String = "", userPass As String = "", response As String = ""
        ' With the key blanked the service rejects the request, and the ByRef key is expected to
        ' stay as the empty string it came in as.
        m_Setup.Web_CspCredential_Key = ""

        Assert.False(m_Library.Request_RegisterUser_Data(m_Setup, Host.Shipper(), userKey, userPass, response))
        Assert.Equal("ERROR: WebAuthenticationDetail/CspCredential/Key is required", response)
        Assert.Equal("", userKey)
    End Sub

    <Fact>
    Public Sub SubscriptionGetsMeterNumber()
        Dim meterNo As String = "", response As String = ""

        Assert.True(m_Library.Request_Subscription_Data(m_Setup, Host.Shipper(), meterNo, response))
        ' The meter number is exactly nine digits, with 1 as the first digit.
        Assert.Matches("^1[0-9]{8}$", meterNo)
    End Sub

    <Fact>
    Public Sub VersionCaptureSendsTheLocationIdOfThePostalCode()
        Dim response As String = ""
        Dim sent As New Xml.XmlDocument

        Assert.True(m_Library.Request_VersionCapture_Data(m_Setup, response), response)
        ' The library writes its request into the save folder, so the test can inspect exactly
        ' what was sent.
        sent.Load(IO.Path.Combine(m_Setup.Path_SaveDocXML, "VersionCapture_Request.xml"))
        Assert.Equal("UBAA", sent.GetElementsByTagName("OriginLocationId")(0).InnerText)
    End Sub

    <Fact>
    Public Sub AddressValidationGivesEachCandidateOnItsOwnLines()
        Dim validation As String = "", changes As String = "", residential As String = ""
        Dim address1 As String = "", address2 As String = "", address3 As String = "", response As String = ""
        Dim address As _baseContact = Host.Contact("", "Jane", "Doe", "1 Lincoln Way", "Springfield", "IL", "62701", True)

        Assert.True(m_Library.Request_AddressValidation_Data(m_Setup, address, validation, changes, residential, address1, address2, address3, response))
        ' Each candidate comes back as CRLF-joined lines in the order street, second street, city,
        ' state, postal code, country; an empty second street line is kept, so every field stays
        ' at a fixed line.
        Assert.Equal(String.Join(vbCrLf, "1 Lincoln Way", "", "Springfield", "IL", "62701", "US"), address1)
        Assert.Equal(String.Join(vbCrLf, "12 Lincoln Way", "Apt 3", "Springfield", "IL", "62701", "US"), address2)
        Assert.Equal("RESIDENTIAL", residential)
        Assert.Equal("CONFIRMED", validation)

        address.Zip = ""
        ' After the earlier success filled address1, a failed call has to clear it rather than
        ' leave the previous candidate behind.
        Assert.False(m_Library.Request_AddressValidation_Data(m_Setup, address, validation, changes, residential, address1, address2, address3, response))
        Assert.Equal("ERROR: AddressesToValidate/Address/PostalCode is required", response)
        Assert.Equal("", address1)
    End Sub

    <Fact>
    Public Sub ServiceAvailabilityTellsWhyAServiceIsNotOffered()
        Dim response As String = ""

        ' 16 Dec 2026 is a Wednesday and 20 Dec 2026 is a Sunday; the service gives its refusal
        ' reason in the response.
        Assert.True(m_Library.Request_ServiceAvailability_Data(m_Setup, Host.Shipment("FEDEX_GND", 1, 0, #12/16/2026#), response))
        Assert.False(m_Library.Request_ServiceAvailability_Data(m_Setup, Host.Shipment("FEDEX_GND", 1, 0, #12/20/2026#), response))
        Assert.Equal("ERROR: No service is offered on a Sunday", response)
    End Sub

    <Fact>
    Public Sub RateGivesTheTariffTotalsAndPassesWarningsOn()
        Dim shipment As _baseShipment = Host.Shipment("FEDEX_GND", 1, 50, Date.Today)
        Dim transitTime As String = "", fuelPercent As String = "", rateZone As String = "", billingWeight As String = ""
        Dim baseCharge As String = "", discounts As String = "", netFreight As String = "", surcharges As String = ""
        Dim netCharge As String = "", result As String = "", response As String = ""

        shipment.CarrierService.Add_Surcharges(New _baseServiceSurcharge With {.Description = "Adult Signature Required", .IsToShow = True})
        Assert.True(m_Library.Request_RateShipment_Data(m_Setup, shipment, transitTime, fuelPercent, rateZone, billingWeight, baseCharge,
                                                        discounts, netFreight, surcharges, netCharge, result, response))
        ' Zone 7 (100 to 627), 4 lb by the 10 x 8 x 6 in dimensions: 6.50 + 0.45 x 4 x 1.75 = 9.65, 10 %
        ' off for ACCOUNT; COD 9.00 + signature 5.25 + fuel 8.25 % of 8.68.
        Assert.Equal({"FIVE_DAYS", "8.25", "7", "4.0", "9.65", "0.97", "8.68", "14.97", "23.65", "SUCCESS"},
                     {transitTime, fuelPercent, rateZone, billingWeight, baseCharge, discounts, netFreight, surcharges, netCharge, result})

        ' A zero length means no dimensions are sent, so the billing weight is no longer the
        ' dimensional 4.0.
        shipment.PackageDetails.Dim_Length = 0
        ' The call still returns True when the service warns, so callers must read result as well,
        ' not only the Boolean.
        Assert.True(m_Library.Request_RateShipment_Data(m_Setup, shipment, transitTime, fuelPercent, rateZone, billingWeight, baseCharge,
                                                        discounts, netFreight, surcharges, netCharge, result, response))
        Assert.Equal("WARNING", result)
        Assert.Equal("No package dimensions were sent: the rate assumes none", response)
        Assert.Equal("2.0", billingWeight)
    End Sub

    <Fact>
    Public Sub GroundShipmentOfTwoPackagesJoinsTheirNumbersAndSavesEachLabel()
        Dim deliveryDate As String = "", deliveryDay As String = "", response As String = ""
        ' Splitting on "-" yields one tracking number per package, in package order.
        Dim trackingNos As String() = Ship(Host.Shipment("FEDEX_GND", 2, 0, Date.Today), deliveryDate, deliveryDay, response).Split("-"c)

        Assert.Equal(2, trackingNos.Length)
        Assert.NotEqual(trackingNos(0), trackingNos(1))
        Assert.Equal("in five business days", deliveryDate & " " & deliveryDay)
        For package As Integer = 1 To 2
            ' Each package's label is saved under its own file name, indexed from 1, so index
            ' package - 1 pairs it with its tracking number.
            Dim label As String = SavedFile(String.Format("0113387_Label_{0}.pdf", package))
            Assert.StartsWith("%PDF-1.4" & vbLf & "%" & ChrW(&HE2) & ChrW(&HE3) & ChrW(&HCF) & ChrW(&HD3), label)
            Assert.Contains("SHIP TO: Jane Doe", label)
            Assert.Contains("TRK# " & trackingNos(package - 1), label)
        Next
    End Sub

    <Fact>
    Public Sub CodShipmentSavesTheCodReturnLabel()
        Dim deliveryDate As String = "", deliveryDay As String = "", response As String = ""

        Ship(Host.Shipment("FEDEX_GND", 1, 125, Date.Today), deliveryDate, deliveryDay, response)
        ' A COD shipment saves two files: a COD return label, addressed to the other contact and
        ' showing the amount to collect, and the ordinary label.
        Assert.Contains("SHIP TO: John Sample", SavedFile("0113387COD_LabelCOD.pdf"))
        Assert.Contains("COLLECT: USD 125", SavedFile("0113387COD_LabelCOD.pdf"))
        Assert.Contains("SHIP TO: Jane Doe", SavedFile("0113387COD_Label.pdf"))
    End Sub

    <Fact>
    Public Sub ExpressShipmentGetsDeliveryDateAndDay()
        Dim deliveryDate As String = "", deliveryDay As String = "", response As String = ""

        ' Shipping on Friday 18 Dec 2026 gives Monday 21 Dec as the delivery date, skipping the
        ' weekend.
        Ship(Host.Shipment("FEDEX_SO", 1, 0, #12/18/2026#), deliveryDate, deliveryDay, response)
        Assert.Equal("2026-12-21", deliveryDate)
        Assert.Equal("MONDAY", deliveryDay)
    End Sub

    <Fact>
    Public Sub DeleteShipmentDeletesAnIssuedNumberOnce()
        Dim deliveryDate As String = "", deliveryDay As String = "", response As String = "", result As String = ""
        Dim trackingNo As String = Ship(Host.Shipment("FEDEX_GND", 1, 0, Date.Today), deliveryDate, deliveryDay, response)

        Assert.True(m_Library.Request_DeleteShipment_Data(m_Setup, "0113387", trackingNo, Date.Now.ToString(), result, response))
        ' A repeated delete of the same number fails with a not-found message, so deleting is not
        ' repeatable.
        Assert.False(m_Library.Request_DeleteShipment_Data(m_Setup, "0113387", trackingNo, Date.Now.ToString(), result, response))
        Assert.Equal("Tracking number " & trackingNo & " is not found", response)
    End Sub

    <Fact>
    Public Sub CloseGroundManifestSavesTheManifestOfTheShippedNumbers()
        Dim deliveryDate As String = "", deliveryDay As String = "", response As String = "", result As String = ""
        Dim trackingNo As String = Ship(Host.Shipment("FEDEX_GND", 1, 0, Date.Today), deliveryDate, deliveryDay, response)

        ' The manifest is saved as RTF, with each shipped number on a row of tab-separated
        ' tracking number, recipient and weight.
        Assert.True(m_Library.Request_CloseGroundManifest_Data(m_Setup, Date.Now.ToString(), "false", result, response))
        Assert.StartsWith("{\rtf1", SavedFile("Ground_Manifest.rtf"))
        Assert.Contains(trackingNo & "\tab Jane Doe\tab 2 LB", SavedFile("Ground_Manifest.rtf"))
    End Sub

End Class
