''' <summary>
''' One package of a shipment: weight in pounds, dimensions in inches, packaging type and declared
''' value. PackageID names the saved request, reply and label files.
''' </summary>
Public Class _baseShipmentPackage

    ''' <summary>
    ''' Not taken by the constructor, so it is Nothing until a caller sets it.
    ''' </summary>
    Private m_PackageID As String
    Private m_Weight_LBs As Double
    ''' <summary>
    ''' Length, width and height are whole numbers, so a measure such as 12.5 inches has to be
    ''' rounded by the caller before it can be stored.
    ''' </summary>
    Private m_Dim_Length As Integer
    Private m_Dim_Width As Integer
    Private m_Dim_Height As Integer
    Private m_PackagingType As String
    ''' <summary>
    ''' A plain number with no currency of its own.
    ''' </summary>
    Private m_DeclaredValue As Double

    ''' <summary>
    ''' Stores the values as given: zero or negative weights and dimensions are not refused here,
    ''' and PackageID is left unset.
    ''' </summary>
    Public Sub New(ByVal weight_LBs As Double, ByVal dim_Length As Integer, ByVal dim_Width As Integer, ByVal dim_Height As Integer, ByVal packagingType As String, ByVal declaredValue As Double)
        m_Weight_LBs = weight_LBs
        m_Dim_Length = dim_Length
        m_Dim_Width = dim_Width
        m_Dim_Height = dim_Height
        m_PackagingType = packagingType
        m_DeclaredValue = declaredValue
    End Sub

    Public Property PackageID() As String
        Get
            Return m_PackageID
        End Get
        Set(ByVal value As String)
            m_PackageID = value
        End Set
    End Property

    Public Property Weight_LBs() As Double
        Get
            Return m_Weight_LBs
        End Get
        Set(ByVal value As Double)
            m_Weight_LBs = value
        End Set
    End Property

    Public Property Dim_Length() As Integer
        Get
            Return m_Dim_Length
        End Get
        Set(ByVal value As Integer)
            m_Dim_Length = value
        End Set
    End Property

    Public Property Dim_Width() As Integer
        Get
            Return m_Dim_Width
        End Get
        Set(ByVal value As Integer)
            m_Dim_Width = value
        End Set
    End Property

    Public Property Dim_Height() As Integer
        Get
            Return m_Dim_Height
        End Get
        Set(ByVal value As Integer)
            m_Dim_Height = value
        End Set
    End Property

    Public Property PackagingType() As String
        Get
            Return m_PackagingType
        End Get
        Set(ByVal value As String)
            m_PackagingType = value
        End Set
    End Property

    Public Property DeclaredValue() As Double
        Get
            Return m_DeclaredValue
        End Get
        Set(ByVal value As Double)
            m_DeclaredValue = value
        End Set
    End Property

End Class
