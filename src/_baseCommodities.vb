''' <summary>
''' Holds one line of a commercial invoice as plain settable fields, with no validation and no
''' computed values. _baseCommInvoice stores these in its commodities list, finds them by Item_Code
''' in one Read_CommodityItem overload, and sums Item_CustomsValue across all of them in
''' CommoditiesTotalValue. Nothing in this class relates unit price, quantity and customs value to
''' one another.
''' </summary>
Public Class _baseCommodities

    ''' <summary>
    ''' Used as the match key by Read_CommodityItem(itemCode, ...); duplicate codes are allowed, but
    ''' only the first is found there.
    ''' </summary>
    Private m_Item_Code As String
    ''' <summary>
    ''' Summed by _baseCommInvoice.CommoditiesTotalValue; it is stored as given, not derived from
    ''' unit price and quantity.
    ''' </summary>
    Private m_Item_CustomsValue As Double
    Private m_Item_Weight As Double
    Private m_Item_UnitPrice As Double
    Private m_Item_Quantity As Integer
    Private m_Item_Description As String
    Private m_Item_CountryOfOrigin As String
    Private m_Item_UnitsOfMeasure As String

    Private Sub error_DebugPint(ByVal routineName As String, ByVal errorDesc As String)
        _Debug.Print_("_baseCommodities." & routineName & "(): " & errorDesc)
    End Sub

    Public Property Item_Code() As String
        Get
            Return m_Item_Code
        End Get
        Set(ByVal value As String)
            m_Item_Code = value
        End Set
    End Property

    Public Property Item_CustomsValue() As Double
        Get
            Return m_Item_CustomsValue
        End Get
        Set(ByVal value As Double)
            m_Item_CustomsValue = value
        End Set
    End Property

    Public Property Item_Weight() As Double
        Get
            Return m_Item_Weight
        End Get
        Set(ByVal value As Double)
            m_Item_Weight = value
        End Set
    End Property

    Public Property Item_UnitPrice() As Double
        Get
            Return m_Item_UnitPrice
        End Get
        Set(ByVal value As Double)
            m_Item_UnitPrice = value
        End Set
    End Property

    Public Property Item_Quantity() As Integer
        Get
            Return m_Item_Quantity
        End Get
        Set(ByVal value As Integer)
            m_Item_Quantity = value
        End Set
    End Property

    Public Property Item_Description() As String
        Get
            Return m_Item_Description
        End Get
        Set(ByVal value As String)
            m_Item_Description = value
        End Set
    End Property

    Public Property Item_CountryOfOrigin() As String
        Get
            Return m_Item_CountryOfOrigin
        End Get
        Set(ByVal value As String)
            m_Item_CountryOfOrigin = value
        End Set
    End Property

    Public Property Item_UnitsOfMeasure() As String
        Get
            Return m_Item_UnitsOfMeasure
        End Get
        Set(ByVal value As String)
            m_Item_UnitsOfMeasure = value
        End Set
    End Property

End Class
