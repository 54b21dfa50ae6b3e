' Does the work behind each VB6 call. Every Request_*_Data method first converts the VB6 setup
' object, plus a contact or shipment where needed, into .NET objects. It then builds a request
' XmlDocument through FedEx_XML and posts it with _XML.Send_HttpWebRequest to
' FedEx_Data2XML.Connect2ServerURL. The same document is reloaded from the response text and
' handed to the matching Reply_* parser, which fills the ByRef outputs. Each step is nested inside
' the previous step's success, so a method that never reaches a parser returns False by default.
' Exceptions are caught per method and reported through error_DebugPint instead of reaching the
' caller.
#Region " Option Statements "

Option Explicit On
Option Strict On

#End Region


#Region " Imported Namespaces "

Imports ShipIt_LabelPreviewForm.FedEx_Data2XML
Imports System.Xml
Imports Microsoft.InteropFormTools
Imports System.IO

#End Region

''' <summary>
''' Methods marked InteropFormMethod are the ones the COM proxy forwards to. Their parameter lists
''' must match the proxy's exactly, because the proxy passes arguments by position.
''' </summary>
Public Class frmLabelPreview

#Region " Error-Handling Procedure (DebugPrint) "
    '**************************************************************************************************
    '* Display error message box and print error messag on a debugger screen (View/Immediate Window) *
    '**************************************************************************************************
    Private Sub error_DebugPint(ByVal routineName As String, ByVal errorDesc As String)
        ' Both outputs carry the same "frmLabelPreview.Routine(): description" text. The message
        ' box is modal, so a failing method returns to its VB6 caller only after the user
        ' dismisses it.
        MsgBox(String.Format("frmLabelPreview.{0}(): {1}", routineName, errorDesc), _
            MsgBoxStyle.Exclamation, "DebugPrint")

        ' _Debug.Print_ takes a string array, hence the one-element array around the formatted
        ' message.
        _Debug.Print_(New String() {String.Format("frmLabelPreview.{0}(): {1}", _
            routineName, errorDesc)})
    End Sub
#End Region

#Region " Test FedEx Server Function for Replying Shipment Request "

    Private Sub frmLabelPreview_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' The Load test runs in a Debug build only: a Release build, the one users get, runs none.
#If DEBUG Then
        Try

            MsgBox("frmLabelPreview_Load event Fired!!!")

            Dim xdoc As New XmlDocument()
            Dim deliveryDate As String = String.Empty
            Dim deliveryDay As String = String.Empty
            Dim multiTrackingNo As String = String.Empty
            Dim message As String = String.Empty
            Dim labelImage As String = String.Empty
            Dim trackingNo As String = String.Empty


            Dim postalCode As String = String.Empty
            Dim trackingNumbers As String() = New String() {String.Empty, String.Empty}
            Dim response As String = String.Empty


            Dim objShipment As _baseShipment


            Test_LoadCredentials()

            objShipment = Nothing

            Dim objCarrierService = New _baseCarrierService(Date.Today, _
                    "FEDEX", "FEDEX_GND")

            Dim objShipperPackage = New _baseShipmentPackage(2, 1, 1, 1, "Other", 100)

            ' No contact is set, so the same Nothing value fills both contact arguments of the
            ' test shipment.
            Dim objShipper As _baseContact = Nothing

            objShipment = New _baseShipment(objCarrierService, objShipper, objShipper, objShipperPackage)

            ' Package ID, a count of one and non-air service are set by hand, because no VB6
            ' shipment is converted in this test.
            objShipment.PackageDetails.PackageID = "111111"
            objShipment.PackageCount = 1
            objShipment.CarrierService.IsAir = False

            ' The reply is read from a saved file instead of from the server, so the test
            ' exercises only the Reply_Shipment parsing path.
            xdoc.Load("C:\Users\jdoe\Documents\SPECS\FedEx\WSDLs - Web Services\Test\0113387COD_ReplyShipment.xml")
            ' Parses the reply as package sequence 1. The String.Empty literals sit where
            ' Request_Shipment_Data passes variables, so anything written to them is discarded.
            ' trackingNumbers is an array, so its elements can be read afterwards.
            FedEx_XML.Reply_Shipment(xdoc, objShipment, 1, String.Empty, String.Empty, String.Empty, _
                    trackingNumbers, String.Empty, String.Empty, String.Empty)

            ' trackingNo is never handed to the parser here, so only trackingNumbers(1) can hold a
            ' parsed value.
            MsgBox(trackingNo & " " & trackingNumbers(1))


        Catch ex As Exception
            error_DebugPint("frmLabelPreview_Load", ex.ToString)
        End Try
#End If

    End Sub

#End Region

#Region " Request RegisterUer - FedEx Web Server Request "

    ''' <summary>
    ''' Outputs are cleared first so an early failure never echoes the caller's inputs back. The
    ''' result is assigned to the function name instead of being returned, so the log lines after
    ''' the parser still run.
    ''' </summary>
    <InteropFormMethod()> _
    Public Function Request_RegisterUser_Data(ByVal objVB6_Setup As Object, _
                ByVal objVB6_ShipperContact As Object, _
                ByRef userKey As String, _
                ByRef userPass As String, _
                ByRef response As String) As Boolean

        userKey = String.Empty
        userPass = String.Empty
        response = String.Empty

        Try

            ' Each stage appends a line to the same log file, so the last line written shows how
            ' far a failed registration got.
            _Debug.Print2File("Entered Request_RegisterUser_Dat() procedure", _
                    "C:\RaldeVia\FedEx\RegisterUser.log")

            ' This conversion must succeed before anything else. It reports only a flag, and later
            ' steps read settings such as Connect2ServerURL from FedEx_Data2XML.
            If FedEx_Data2XML.Convert_VB6Setup2DotNetObject(objVB6_Setup) Then

                Dim xdoc As New XmlDocument()
                Dim objShipper As New _baseContact()

                _Debug.Print2File("Converted VB6Setup2DotNetObject(objVB6_Setup)", _
                        "C:\RaldeVia\FedEx\RegisterUser.log")

                If VB62DotNet.Convert_baseContactClass(objVB6_ShipperContact, objShipper) Then

                    _Debug.Print2File("Converted baseContactClass(objVB6_ShipperContact, objShipper)", _
                            "C:\RaldeVia\FedEx\RegisterUser.log")

                    If objShipper IsNot Nothing Then

                        _Debug.Print2File("objShipper is OK", _
                                "C:\RaldeVia\FedEx\RegisterUser.log")

                        If FedEx_XML.Request_RegisterUser(objShipper, xdoc) Then

                            _Debug.Print2File("File Created Request_RegisterUser(objShipper, xdoc)", _
                                "C:\RaldeVia\FedEx\RegisterUser.log")

                            ' On success response is expected to hold the reply text. The xdoc
                            ' that held the request is then reloaded from it.
                            If _XML.Send_HttpWebRequest(xdoc, FedEx_Data2XML.Connect2ServerURL, response) Then

                                _Debug.Print2File("Sent HttpWebRequest(xdoc, FedEx_Data2XML.Connect2ServerURL, response)", _
                                        "C:\RaldeVia\FedEx\RegisterUser.log")

                                _Debug.Print2File("Response received", _
                                        "C:\RaldeVia\FedEx\RegisterUser.log")

                                ' LoadXml throws when the response is not well-formed XML. The
                                ' Catch then reports the error and the function returns False.
                                xdoc.LoadXml(response)

                                _Debug.Print2File("Loaded xdoc.LoadXml(response)", _
                                        "C:\RaldeVia\FedEx\RegisterUser.log")

                                Request_RegisterUser_Data = FedEx_XML.Reply_RegisterUser(xdoc, userKey, userPass, response)

                                _Debug.Print2File("Read Reply_RegisterUser(xdoc, userKey, userPass, response)", _
                                        "C:\RaldeVia\FedEx\RegisterUser.log")

                                ' The password is masked in the log, but the user key and the
                                ' whole response are written as-is.
                                _Debug.Print2File("userKey:" & userKey & " userPass: ******** response: " & response, _
                                        "C:\RaldeVia\FedEx\RegisterUser.log")

                            End If

                        End If

                    End If

                End If

            End If

        Catch ex As Exception
            ' The function returns the value last assigned to its name, False if the parser was
            ' never reached.
            error_DebugPint("Request_RegisterUser_Data", ex.ToString)
        End Try
    End Function


#End Region

#Region " Request Subscription - FedEx Web Server Request "

    <InteropFormMethod()> _
    Public Function Request_Subscription_Data(ByVal objVB6_Setup As Object, _
                ByVal objVB6_ShipperContact As Object, ByRef userMeterNo As String, _
                ByRef response As String) As Boolean

        ' Only response is cleared here. userMeterNo keeps the caller's value unless
        ' Reply_Subscription sets it.
        response = String.Empty

        Try

            If FedEx_Data2XML.Convert_VB6Setup2DotNetObject(objVB6_Setup) Then

                Dim xdoc As New XmlDocument()
                Dim objShipper As New _baseContact()

                If VB62DotNet.Convert_baseContactClass(objVB6_ShipperContact, objShipper) Then
                    If objShipper IsNot Nothing Then

                        If FedEx_XML.Request_Subscription(objShipper, xdoc) Then

                            If _XML.Send_HttpWebRequest(xdoc, FedEx_Data2XML.Connect2ServerURL, _
                                        response) Then

                                xdoc.LoadXml(response)

                                ' Every path that does not reach this Return falls out of the
                                ' nested Ifs and returns False.
                                Return FedEx_XML.Reply_Subscription(xdoc, userMeterNo, response)

                            End If

                        End If

                    End If

                End If

            End If

        Catch ex As Exception
            error_DebugPint("Request_Subscription_Data", ex.ToString)
        End Try
    End Function


#End Region

#Region " Request Version Capture - FedEx Web Server Request "

    <InteropFormMethod()> _
    Public Function Request_VersionCapture_Data(ByVal objVB6_Setup As Object, _
                ByRef response As String) As Boolean

        response = String.Empty

        Try

            If FedEx_Data2XML.Convert_VB6Setup2DotNetObject(objVB6_Setup) Then

                Dim xdoc As New XmlDocument()

                ' Two round trips run in order. The first looks up a postal code from the shared
                ' OriginLocationId and Client_CountryCode. The second sends the version capture
                ' for that postal code.
                If FedEx_XML.Request_VersionCapture_PostalCode(xdoc, _
                            FedEx_Data2XML.OriginLocationId, _
                            FedEx_Data2XML.Client_CountryCode) Then

                    If _XML.Send_HttpWebRequest(xdoc, _
                                FedEx_Data2XML.Connect2ServerURL, response) Then

                        xdoc.LoadXml(response)

                        Dim postalCode As String = String.Empty

                        If FedEx_XML.Reply_VersionCapture_PostalCode(xdoc, _
                                    postalCode, response) Then

                            ' The looked-up postal code overwrites the shared OriginLocationId, so
                            ' the new value stays in place for every later request even if the
                            ' second round trip fails.
                            FedEx_Data2XML.OriginLocationId = postalCode

                            ' The same xdoc, last loaded with the postal-code reply, is handed to
                            ' Request_VersionCapture to build the second request.
                            If FedEx_XML.Request_VersionCapture(xdoc, postalCode) Then

                                If _XML.Send_HttpWebRequest(xdoc, _
                                            FedEx_Data2XML.Connect2ServerURL, response) Then

                                    xdoc.LoadXml(response)

                                    Return FedEx_XML.Reply_VersionCapture(xdoc, _
                                                    response)

                                End If

                            End If

                        End If

                    End If

                End If

            End If

        Catch ex As Exception
            error_DebugPint("Request_VersionCapture_Data", ex.ToString)
        End Try
    End Function


#End Region

#Region " Request Address Validation - FedEx Web Server Request "

    <InteropFormMethod()> _
    Public Function Request_AddressValidation_Data(ByVal objVB6_Setup As Object, _
                ByVal objVB6_Contact As Object, _
                ByRef addrValidation As String, _
                ByRef addrChanges As String, _
                ByRef addrResidential As String, _
                ByRef addrAddress1 As String, _
                ByRef addrAddress2 As String, _
                ByRef addrAddress3 As String, _
                ByRef response As String) As Boolean

        ' All seven outputs are cleared so a failed validation leaves empty strings, never the
        ' caller's inputs.
        addrAddress1 = String.Empty
        addrAddress2 = String.Empty
        addrAddress3 = String.Empty
        addrValidation = String.Empty
        addrChanges = String.Empty
        addrResidential = String.Empty
        response = String.Empty

        Try

            If FedEx_Data2XML.Convert_VB6Setup2DotNetObject(objVB6_Setup) Then

                Dim xdoc As XmlDocument = New XmlDocument()
                Dim objShipper As _baseContact = New _baseContact()

                If VB62DotNet.Convert_baseContactClass(objVB6_Contact, objShipper) Then
                    If objShipper IsNot Nothing Then

                        If FedEx_XML.Request_AddressValidation(objShipper, xdoc) Then

                            If _XML.Send_HttpWebRequest(xdoc, _
                                    FedEx_Data2XML.Connect2ServerURL, response) Then

                                xdoc.LoadXml(response)

                                Return FedEx_XML.Reply_AddressValidation(xdoc, addrValidation, addrChanges, _
                                    addrResidential, addrAddress1, addrAddress2, addrAddress3, _
                                    response)

                            End If

                        End If

                    End If

                End If

            End If

        Catch ex As Exception
            error_DebugPint("Request_AddressValidation_Data", ex.ToString)
        End Try
    End Function


#End Region

#Region " Request Service Availability - FedEx Web Server Request "

    <InteropFormMethod()> _
    Public Function Request_ServiceAvailability_Data(ByVal objVB6_Setup As Object, _
                ByVal objVB6_Shipment As Object, _
                ByRef response As String) As Boolean

        response = String.Empty

        Try

            If FedEx_Data2XML.Convert_VB6Setup2DotNetObject(objVB6_Setup) Then

                Dim xdoc As XmlDocument = New XmlDocument()
                ' objShipment starts as Nothing and is usable only if Convert_baseShipmentClass
                ' assigns it, which the IsNot Nothing check confirms.
                Dim objShipment As _baseShipment = Nothing

                If VB62DotNet.Convert_baseShipmentClass(objVB6_Shipment, objShipment) Then
                    If objShipment IsNot Nothing Then

                        If FedEx_XML.Request_ServiceAvailability(objShipment, xdoc) Then

                            If _XML.Send_HttpWebRequest(xdoc, _
                                    FedEx_Data2XML.Connect2ServerURL, response) Then

                                xdoc.LoadXml(response)

                                ' Reply_ServiceAvailability receives only the document and
                                ' response, so response is the sole output the VB6 caller gets
                                ' besides the flag.
                                Return FedEx_XML.Reply_ServiceAvailability(xdoc, _
                                        response)

                            End If

                        End If


                    End If

                End If

            End If
        Catch ex As Exception
            error_DebugPint("Request_ServiceAvailability_Data", ex.ToString)
        End Try
    End Function


#End Region

#Region " Request Shipment - FedEx Web Server Request "

    <InteropFormMethod()> _
    Public Function Request_Shipment_Data(ByVal objVB6_Setup As Object, _
                ByVal objVB6_Shipment As Object, _
                ByRef deliveryDate As String, _
                ByRef deliveryDay As String, _
                ByRef multiTrackingNo As String, _
                ByRef labelImage As String, _
                ByRef result As String, _
                ByRef response As String) As Boolean

        ' multiTrackingNo must start empty because the loop below appends to it. The other outputs
        ' are cleared so a failure returns empty strings.
        deliveryDate = String.Empty
        deliveryDay = String.Empty
        multiTrackingNo = String.Empty
        labelImage = String.Empty
        response = String.Empty
        result = String.Empty

        Try

            If FedEx_Data2XML.Convert_VB6Setup2DotNetObject(objVB6_Setup) Then

                Dim objShipment As _baseShipment = Nothing
                ' trackingNo and arrTrackingNos are declared outside the loop, so values the reply
                ' parser leaves in them for one package are passed into the next package's
                ' request.
                Dim trackingNo As String = String.Empty
                Dim arrTrackingNos As String() = New String() {String.Empty, String.Empty}

                If VB62DotNet.Convert_baseShipmentClass(objVB6_Shipment, objShipment) Then
                    If objShipment IsNot Nothing Then

                        ' A package count of 0 from VB6 is treated as one package, so the loop
                        ' runs at least once.
                        If objShipment.PackageCount = 0 Then
                            objShipment.PackageCount = 1
                        End If

                        ' Each package gets its own request and reply, numbered from 1, and each
                        ' iteration builds a fresh XmlDocument.
                        For packageSequence As Integer = 1 To objShipment.PackageCount

                            Dim xdoc As XmlDocument = New XmlDocument()

                            If FedEx_XML.Request_Shipment(objShipment, _
                                        packageSequence, trackingNo, arrTrackingNos(0), xdoc) Then

                                If _XML.Send_HttpWebRequest(xdoc, _
                                            FedEx_Data2XML.Connect2ServerURL, response) Then

                                    xdoc.LoadXml(response)

                                    ' The result is assigned to the function name, so the flag
                                    ' from the last parsed reply becomes the function result.
                                    ' deliveryDate, deliveryDay, labelImage, result and response
                                    ' are passed to the parser for every package, so they hold
                                    ' what the latest reply left in them.
                                    Request_Shipment_Data = FedEx_XML.Reply_Shipment(xdoc, objShipment, _
                                                packageSequence, deliveryDate, deliveryDay, trackingNo, _
                                                arrTrackingNos, labelImage, result, response)

                                    If Request_Shipment_Data Then

                                        ' Tracking numbers are joined with hyphens. For example,
                                        ' replies that leave "111" and then "222" in
                                        ' arrTrackingNos(1) produce "111-222".
                                        If multiTrackingNo.Length = 0 Then
                                            multiTrackingNo = arrTrackingNos(1)
                                        Else
                                            multiTrackingNo = String.Format("{0}-{1}", multiTrackingNo, arrTrackingNos(1))
                                        End If

                                    Else

                                        ' A reply that fails parsing stops the loop and the
                                        ' function returns False. multiTrackingNo keeps the
                                        ' numbers of the packages already processed.
                                        Exit For

                                    End If

                                Else

                                    ' A failed send is shown to the user and ends the loop, so no
                                    ' request is sent for the remaining packages.
                                    MsgBox("Shipment Request (" & packageSequence.ToString & ") to FedEx Web Server has Failed!", _
                                                MsgBoxStyle.Exclamation, "FedEx Web Services")

                                    Exit For

                                End If

                            End If

                        Next packageSequence

                    End If

                End If

            End If
        Catch ex As Exception
            ' An exception, such as one from LoadXml on a non-XML response, is reported here. The
            ' function then returns the value last assigned to its name.
            error_DebugPint("Request_Shipment_Data", ex.ToString)
        End Try
    End Function


#End Region

#Region " Request Shipment Delete - FedEx Web Server Request "

    <InteropFormMethod()> _
    Public Function Request_DeleteShipment_Data(ByVal objVB6_Setup As Object, _
                ByVal packageID As String, _
                ByVal packageTrackingNo As String, _
                ByVal shipTimestamp As String, _
                ByRef result As String, _
                ByRef response As String) As Boolean

        response = String.Empty
        result = String.Empty

        Try

            If FedEx_Data2XML.Convert_VB6Setup2DotNetObject(objVB6_Setup) Then

                Dim xdoc As New XmlDocument()

                ' CDate parses shipTimestamp using the current culture. A string it cannot parse
                ' throws, which lands in the Catch and makes the function return False.
                If FedEx_XML.Request_DeleteShipment(packageID, packageTrackingNo, _
                            CDate(shipTimestamp), xdoc) Then

                    If _XML.Send_HttpWebRequest(xdoc, _
                            FedEx_Data2XML.Connect2ServerURL, response) Then

                        xdoc.LoadXml(response)

                        Return FedEx_XML.Reply_DeleteShipment(xdoc, _
                                packageID, result, response)

                    Else

                        ' A failed send is reported with a message box, and the function then
                        ' returns False by default.
                        MsgBox("Delete Shipment Request to FedEx® Web Server has Failed!", _
                                            MsgBoxStyle.Exclamation, "FedEx Web Services")
                    End If

                End If

            End If
        Catch ex As Exception
            error_DebugPint("Request_DeleteShipment_Data", ex.ToString)
        End Try
    End Function


#End Region

#Region " Request Rate Shipment - FedEx Web Server Request "

    <InteropFormMethod()> _
    Public Function Request_RateShipment_Data(ByVal objVB6_Setup As Object, _
                ByVal objVB6_Shipment As Object, _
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
                ByRef response As String) As Boolean

        ' All eleven outputs are cleared so a failure at any step returns empty strings rather
        ' than the caller's values.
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

        Try

            If FedEx_Data2XML.Convert_VB6Setup2DotNetObject(objVB6_Setup) Then

                Dim xdoc As XmlDocument = New XmlDocument()
                Dim objShipment As _baseShipment = Nothing

                If VB62DotNet.Convert_baseShipmentClass(objVB6_Shipment, objShipment) Then
                    If objShipment IsNot Nothing Then

                        If FedEx_XML.Request_RateShipment(objShipment, xdoc) Then

                            If _XML.Send_HttpWebRequest(xdoc, _
                                        FedEx_Data2XML.Connect2ServerURL, response) Then

                                xdoc.LoadXml(response)

                                ' Values come back as strings in the order listed, and the parser
                                ' may also rewrite result and response.
                                Return FedEx_XML.Reply_RateShipment(xdoc, transitTime, fuelSurchargePercent, _
                                                rateZone, totalBillingWeight, totalBaseCharge, totalFreightDiscounts, _
                                                totalNetFreight, totalSurcharges, totalNetCharge, result, response)

                            End If

                        End If

                    End If

                End If

            End If
        Catch ex As Exception
            error_DebugPint("Request_RateShipment_Data", ex.ToString)
        End Try
    End Function


#End Region

#Region " Request Close Ground Manifest - FedEx Web Server Request "

    <InteropFormMethod()> _
    Public Function Request_CloseGroundManifest_Data(ByVal objVB6_Setup As Object, _
                ByVal shipTimestamp As String, ByVal reportOnly As String, _
                ByRef result As String, ByRef response As String) As Boolean

        response = String.Empty
        result = String.Empty

        Try

            If FedEx_Data2XML.Convert_VB6Setup2DotNetObject(objVB6_Setup) Then

                Dim xdoc As New XmlDocument()

                ' reportOnly is passed through as a string, while shipTimestamp is parsed with
                ' CDate, so an unparseable timestamp ends in the Catch.
                If FedEx_XML.Request_CloseGroundManifest( _
                            CDate(shipTimestamp), reportOnly, xdoc) Then

                    If _XML.Send_HttpWebRequest(xdoc, _
                                FedEx_Data2XML.Connect2ServerURL, response) Then

                        xdoc.LoadXml(response)

                        Return FedEx_XML.Reply_CloseGroundManifest(xdoc, result, response)

                    Else

                        ' As with the delete request, a failed send is shown to the user before
                        ' the function returns False.
                        MsgBox("Ground Manifest Request to FedEx Web Server has Failed!", _
                                MsgBoxStyle.Exclamation, "FedEx Web Services")

                    End If

                End If

            End If

        Catch ex As Exception
            ' The error is reported to the user and the debug output, and nothing is rethrown to
            ' the VB6 caller.
            error_DebugPint("Request_CloseGroundManifest_Data", ex.ToString)
        End Try
    End Function


#End Region

End Class
