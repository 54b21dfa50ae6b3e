Imports ShipIt_LabelPreviewForm

''' <summary>
''' The VB6 shipping application's setup object: one property for each setting the library
''' copies, under the same names. The credentials are samples for the carrier stand-in.
''' </summary>
Public Class Setup
    Public Property Connect2ServerURL As String
    ''' <summary>
    ''' Defaults to the folder the example runs from. The library copies it under the same name
    ''' along with the other settings.
    ''' </summary>
    Public Property Path_SOAPEnvelope As String = AppDomain.CurrentDomain.BaseDirectory
    Public Property Path_SaveDocXML As String
    Public Property Web_CspCredential_Key As String = "sample-csp-key"
    Public Property Web_CspCredential_Pass As String = "sample-csp-password"
    Public Property Web_UserCredential_Key As String = "sample-user-key"
    Public Property Web_UserCredential_Pass As String = "sample-user-password"
    ''' <summary>
    ''' These sample account, solution, meter and product values are handed unchanged to every
    ''' library call that takes the setup. A live server needs real ones.
    ''' </summary>
    Public Property CSP_AccountNumber As String = "510087000"
    Public Property CSP_SolutionId As String = "120"
    Public Property CSP_Type As String = "CERTIFIED_SOLUTION_PROVIDER"
    Public Property Client_AccountNumber As String = "510087020"
    Public Property Client_MeterNumber As String = "118500000"
    Public Property Client_ProductId As String = "SHIP"
    Public Property Client_ProductVersion As String = "1.0"
    Public Property Client_CountryCode As String = "US"
    Public Property OriginLocationId As String = "10001"
    Public Property ApplicationId As String = "SHIP"
    Public Property DropoffType As String = "REGULAR_PICKUP"
    Public Property PaymentType As String = "SENDER"
    Public Property LabelFormatType As String = "COMMON2D"
    Public Property LabelImageType As String = "PDF"
    Public Property LabelStockType As String = "PAPER_4X6"

    ''' <summary>
    ''' Only the server URL and the save folder change from run to run. They are Main's second and
    ''' third command-line arguments, and every other property keeps its default.
    ''' </summary>
    Public Sub New(ByVal serverURL As String, ByVal saveFolder As String)
        Connect2ServerURL = serverURL
        Path_SaveDocXML = saveFolder
    End Sub
End Class

''' <summary>
''' The start: does the VB6 host's part. It hands the library a setup and the project's own contact
''' and shipment objects, calls the COM class's method for the job named, and prints the result and
''' every ByRef output.
''' Usage: HostExample job serverURL saveFolder [job arguments]
'''   register | subscribe | version | validate [street] [postal code]
'''   available [service] [ship date] | rate [service] [package count] [COD amount]
'''   ship [service] [package count] [COD amount] | delete trackingNo | close [reportOnly] | form
''' </summary>
Public Module Host

    ''' <summary>
    ''' The sender of every sample shipment, and the user that the register and subscribe jobs send.
    ''' </summary>
    Public Function Shipper() As _baseContact
        Return Contact("Sample Shipping Co", "John", "Sample", "100 Main St", "New York", "NY", "10001", False)
    End Function

    ''' <summary>
    ''' Every contact gets ContactID 1, an empty Addr2, Province and Fax, and the same country,
    ''' phone and e-mail. Only the company, name, street, city, state, zip and residential flag
    ''' vary.
    ''' </summary>
    Public Function Contact(ByVal companyName As String, ByVal fName As String, ByVal lName As String, ByVal addr1 As String, ByVal city As String, ByVal state As String, ByVal zip As String, ByVal residential As Boolean) As _baseContact
        Return New _baseContact With {.ContactID = 1, .CompanyName = companyName, .FName = fName, .LName = lName,
                .Addr1 = addr1, .Addr2 = "", .City = city, .State = state, .Zip = zip, .Province = "", .Country = "United States",
                .CountryCode = "US", .Tel = "555-555-0100", .Fax = "", .Email = "shipping@company.example", .Residential = residential}
    End Function

    ''' <summary>
    ''' A domestic shipment of packageCount packages of 2 lb, 10 x 8 x 6 in, from the shipper to a
    ''' home in Springfield. A COD amount above 0 collects on delivery, in cash.
    ''' </summary>
    Public Function Shipment(ByVal serviceABBR As String, ByVal packageCount As Integer, ByVal codAmount As Double, ByVal shipDate As Date) As _baseShipment
        ' The service code comes from the command line. The ship date is today for rate and ship,
        ' and the parsed argument for available.
        Dim service As New _baseCarrierService(shipDate, "FEDEX", serviceABBR)
        ' Arguments are in the order VB62DotNet reads them: weight in lb, length, width, height,
        ' packaging type, declared value. "Other" matches none of GetPackagingType's cases, so
        ' that function would give YOUR_PACKAGING.
        Dim package As New _baseShipmentPackage(2, 10, 8, 6, "Other", 100)

        service.IsDomestic = True
        ' Only the two ground codes count as not air: FEDEX_GND and FEDEX_HD give False, while
        ' FEDEX_2D or any unlisted code gives True.
        service.IsAir = Not (serviceABBR = "FEDEX_GND" OrElse serviceABBR = "FEDEX_HD")
        service.ServiceSurchargeCOD.Amount = codAmount
        ' GetCodCollectionType looks for the word "Cash" and maps it to CASH.
        service.ServiceSurchargeCOD.PaymentType = "Cash"
        ' The suffix marks COD packages: a codAmount of 25 gives 0113387COD, and 0 gives 0113387.
        package.PackageID = "0113387" & If(codAmount > 0, "COD", "")

        ' The recipient is a residence with no company name. Package count, rate request type and
        ' comments are set after construction.
        Return New _baseShipment(service, Shipper(), Contact("", "Jane", "Doe", "1 Lincoln Way", "Springfield", "IL", "62701", True), package) _
                With {.PackageCount = packageCount, .RateRequestType = "ACCOUNT", .Comments = "Sample shipment"}
    End Function

    ''' <summary>
    ''' After the result come name/value pairs, read two at a time: ("a", x, "b", y) prints two
    ''' lines.
    ''' </summary>
    Private Sub Print(ByVal result As Boolean, ByVal ParamArray namesAndValues As String())
        Console.WriteLine("result: {0}", result)
        For i As Integer = 0 To namesAndValues.Length - 1 Step 2
            Console.WriteLine("{0}: {1}", namesAndValues(i), namesAndValues(i + 1))
        Next
    End Sub

    ''' <summary>
    ''' Reads optional arguments: with args of length 4, index 3 returns args(3) and index 4 returns
    ''' the default.
    ''' </summary>
    Private Function Argument(ByVal args As String(), ByVal index As Integer, ByVal defaultValue As String) As String
        If index < args.Length Then Return args(index)
        Return defaultValue
    End Function

    ''' <summary>
    ''' args(0) picks the job. args(1) and args(2) are required for every job, "form" included,
    ''' because the setup is built first. Later indexes are optional except delete's tracking
    ''' number.
    ''' </summary>
    Sub Main(ByVal args As String())
        Dim setup As New Setup(args(1), args(2))
        Dim library As New Interop.frmLabelPreview()
        Dim service As String = Argument(args, 3, "FEDEX_GND")
        ' ByRef output holders, all starting empty. Only one Case runs per run, so the cases can
        ' share them; the names printed beside them differ per job.
        Dim a As String = "", b As String = "", c As String = "", d As String = "", e As String = "", f As String = ""
        Dim g As String = "", h As String = "", i As String = "", j As String = "", response As String = ""

        ' Turns the backslashes of a Windows-style folder into the running system's separator, so
        ' the save folder exists before any call. The setup keeps the path as given.
        IO.Directory.CreateDirectory(setup.Path_SaveDocXML.Replace("\"c, IO.Path.DirectorySeparatorChar))
        Select Case args(0)
            Case "register"
                Print(library.Request_RegisterUser_Data(setup, Shipper(), a, b, response), "userKey", a, "userPass", b, "response", response)
            Case "subscribe"
                Print(library.Request_Subscription_Data(setup, Shipper(), a, response), "userMeterNo", a, "response", response)
            Case "version"
                Print(library.Request_VersionCapture_Data(setup, response), "response", response)
                Dim sent As New Xml.XmlDocument
                ' Reads back the request the library saved under this name in the save folder, to
                ' show which OriginLocationId it sent. Load throws if the file is absent.
                sent.Load(IO.Path.Combine(setup.Path_SaveDocXML, "VersionCapture_Request.xml"))
                Console.WriteLine("OriginLocationId sent: {0}", sent.GetElementsByTagName("OriginLocationId")(0).InnerText)
            Case "validate"
                ' Arguments 3 and 4 replace the default street and postal code, so an address can
                ' be checked by changing only those two.
                Dim address As _baseContact = Contact("", "Jane", "Doe", Argument(args, 3, "1 Lincoln Way"), "Springfield", "IL", Argument(args, 4, "62701"), True)
                Print(library.Request_AddressValidation_Data(setup, address, a, b, c, d, e, f, response),
                      "addrValidation", a, "addrChanges", b, "addrResidential", c, "addrAddress1", d, "addrAddress2", e, "addrAddress3", f, "response", response)
            Case "available"
                ' Date.Parse reads the argument in the current culture. The default is today's
                ' date in yyyy-MM-dd form.
                Dim shipDate As Date = Date.Parse(Argument(args, 4, Date.Today.ToString("yyyy-MM-dd")))
                Print(library.Request_ServiceAvailability_Data(setup, Shipment(service, 1, 0, shipDate), response), "response", response)
            Case "rate"
                ' CInt and CDbl also follow the current culture and throw on text that is not a
                ' number.
                Print(library.Request_RateShipment_Data(setup, Shipment(service, CInt(Argument(args, 4, "1")), CDbl(Argument(args, 5, "0")), Date.Today),
                                                        a, b, c, d, e, f, g, h, i, j, response),
                      "transitTime", a, "fuelSurchargePercent", b, "rateZone", c, "totalBillingWeight", d, "totalBaseCharge", e,
                      "totalFreightDiscounts", f, "totalNetFreight", g, "totalSurcharges", h, "totalNetCharge", i, "result", j, "response", response)
            Case "ship"
                Print(library.Request_Shipment_Data(setup, Shipment(service, CInt(Argument(args, 4, "1")), CDbl(Argument(args, 5, "0")), Date.Today),
                                                    a, b, c, d, e, response),
                      "deliveryDate", a, "deliveryDay", b, "multiTrackingNo", c, "labelImage", d, "result", e, "response", response)
            Case "delete"
                ' The tracking number has no default, so args(3) must be present. The fixed
                ' "0113387" is the same text that Shipment puts at the start of PackageID.
                Print(library.Request_DeleteShipment_Data(setup, "0113387", args(3), Date.Now.ToString(), a, response), "result", a, "response", response)
            Case "close"
                ' reportOnly is passed on as text, "false" when the argument is absent.
                Print(library.Request_CloseGroundManifest_Data(setup, Date.Now.ToString(), Argument(args, 3, "false"), a, response), "result", a, "response", response)
            Case "form"
                ' Opens the preview form directly, without the COM class or the setup, and blocks
                ' until the form closes.
                Windows.Forms.Application.Run(New frmLabelPreview())
        End Select
    End Sub

End Module
