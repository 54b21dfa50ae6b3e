''' <summary>
''' One shipment: the carrier service, both contacts and one package description that every
''' package of the shipment shares. A broker contact and a commercial invoice exist from the start,
''' since international shipments read them; DryIce and HoldAtLocation stay Nothing until set.
''' </summary>
Public Class _baseShipment

    Private m_CarrierService As _baseCarrierService
    Private m_ShipFromContact As _baseContact
    Private m_ShipToContact As _baseContact
    Private m_BrokerContact As _baseContact = New _baseContact
    Private m_HoldAtLocation As _baseContact
    ''' <summary>
    ''' Held by reference, not copied: the one package object given to the constructor describes
    ''' every package of the shipment, so a later change to it, such as setting its PackageID, shows
    ''' through this shipment too.
    ''' </summary>
    Private m_PackageDetails As _baseShipmentPackage
    ''' <summary>
    ''' The constructor does not set this, so it stays 0 until assigned; nothing here ties it to
    ''' PackageDetails or checks that it is positive.
    ''' </summary>
    Private m_PackageCount As Integer
    Private m_CommInvoice As _baseCommInvoice = New _baseCommInvoice
    Private m_DryIce As _baseDryIce
    ''' <summary>
    ''' False by default, so a shipment counts as not documents-only until the setter runs.
    ''' </summary>
    Private m_IsDocumentsOnly As Boolean
    ''' <summary>
    ''' Nothing until set, like Comments; no value is checked here.
    ''' </summary>
    Private m_RateRequestType As String
    Private m_Comments As String

    ''' <summary>
    ''' Takes the four parts every shipment starts with. PackageCount, IsDocumentsOnly,
    ''' RateRequestType and Comments keep their defaults (0, False, Nothing, Nothing) until their
    ''' setters run.
    ''' </summary>
    Public Sub New(ByVal carrierService As _baseCarrierService, ByVal shipFromContact As _baseContact, ByVal shipToContact As _baseContact, ByVal package As _baseShipmentPackage)
        m_CarrierService = carrierService
        m_ShipFromContact = shipFromContact
        m_ShipToContact = shipToContact
        m_PackageDetails = package
    End Sub

    ''' <summary>
    ''' None of the setters check their value, so any property can be set to Nothing, including the
    ''' four the constructor filled and the broker contact and invoice created with the object.
    ''' </summary>
    Public Property CarrierService() As _baseCarrierService
        Get
            Return m_CarrierService
        End Get
        Set(ByVal value As _baseCarrierService)
            m_CarrierService = value
        End Set
    End Property

    Public Property ShipFromContact() As _baseContact
        Get
            Return m_ShipFromContact
        End Get
        Set(ByVal value As _baseContact)
            m_ShipFromContact = value
        End Set
    End Property

    Public Property ShipToContact() As _baseContact
        Get
            Return m_ShipToContact
        End Get
        Set(ByVal value As _baseContact)
            m_ShipToContact = value
        End Set
    End Property

    Public Property BrokerContact() As _baseContact
        Get
            Return m_BrokerContact
        End Get
        Set(ByVal value As _baseContact)
            m_BrokerContact = value
        End Set
    End Property

    Public Property HoldAtLocation() As _baseContact
        Get
            Return m_HoldAtLocation
        End Get
        Set(ByVal value As _baseContact)
            m_HoldAtLocation = value
        End Set
    End Property

    ''' <summary>
    ''' Replacing the package swaps the one description that every package of the shipment shares.
    ''' </summary>
    Public Property PackageDetails() As _baseShipmentPackage
        Get
            Return m_PackageDetails
        End Get
        Set(ByVal value As _baseShipmentPackage)
            m_PackageDetails = value
        End Set
    End Property

    Public Property PackageCount() As Integer
        Get
            Return m_PackageCount
        End Get
        Set(ByVal value As Integer)
            m_PackageCount = value
        End Set
    End Property

    Public Property CommInvoice() As _baseCommInvoice
        Get
            Return m_CommInvoice
        End Get
        Set(ByVal value As _baseCommInvoice)
            m_CommInvoice = value
        End Set
    End Property

    Public Property DryIce() As _baseDryIce
        Get
            Return m_DryIce
        End Get
        Set(ByVal value As _baseDryIce)
            m_DryIce = value
        End Set
    End Property

    Public Property IsDocumentsOnly() As Boolean
        Get
            Return m_IsDocumentsOnly
        End Get
        Set(ByVal value As Boolean)
            m_IsDocumentsOnly = value
        End Set
    End Property

    Public Property RateRequestType() As String
        Get
            Return m_RateRequestType
        End Get
        Set(ByVal value As String)
            m_RateRequestType = value
        End Set
    End Property

    Public Property Comments() As String
        Get
            Return m_Comments
        End Get
        Set(ByVal value As String)
            m_Comments = value
        End Set
    End Property

End Class
