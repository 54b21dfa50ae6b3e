' Gathers the data for one commercial invoice: invoice number, duty and tax identifiers, terms of
' sale, charge amounts, an ordered list of _baseCommodities lines and one _baseFreight record.
' Lines are appended with Add_CommodityItem and read back by 1-based position or by item code, and
' CommoditiesTotalItems and CommoditiesTotalValue recompute their answers from that same list on
' each read. The constructor creates both the list and the freight record, so neither is Nothing
' on a new instance unless Freight is later assigned Nothing. Caught exceptions go to
' error_DebugPint instead of propagating.
Imports System.Data.SqlClient

Public Class _baseCommInvoice

    Private m_InvoiceNo As String
    Private m_Comments As String
    Private m_IDTinType As String
    Private m_IDTinNo As String
    Private m_DutiesPaymentType As String
    Private m_DutiesChargeType As String
    Private m_DutiesPayorCountyCode As String
    Private m_TypeOfContents As String
    Private m_TermsOfSale As String
    Private m_FreightCharge As Double
    Private m_InsuranceCharge As Double
    Private m_TaxesOrMiscCharge As Double
    Private m_CustomsValue As Double
    Private m_B13AFilingOption As String

    ''' <summary>
    ''' Keeps insertion order; position n in the Read methods maps to index n - 1 here.
    ''' </summary>
    Private m_CommoditiesList As List(Of _baseCommodities)
    Private m_Freight As _baseFreight

    Private Sub error_DebugPint(ByVal routineName As String, ByVal errorDesc As String)
        _Debug.Print_("_baseCommInvoice." & routineName & "(): " & errorDesc)
    End Sub

    Public Sub New()
        m_CommoditiesList = New System.Collections.Generic.List(Of _baseCommodities)
        m_Freight = New _baseFreight()
    End Sub

    Public Property InvoiceNo() As String
        Get
            Return m_InvoiceNo
        End Get
        Set(ByVal value As String)
            m_InvoiceNo = value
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

    Public Property IDTinType() As String
        Get
            Return m_IDTinType
        End Get
        Set(ByVal value As String)
            m_IDTinType = value
        End Set
    End Property

    Public Property IDTinNo() As String
        Get
            Return m_IDTinNo
        End Get
        Set(ByVal value As String)
            m_IDTinNo = value
        End Set
    End Property

    Public Property DutiesPaymentType() As String
        Get
            Return m_DutiesPaymentType
        End Get
        Set(ByVal value As String)
            m_DutiesPaymentType = value
        End Set
    End Property

    Public Property DutiesChargeType() As String
        Get
            Return m_DutiesChargeType
        End Get
        Set(ByVal value As String)
            m_DutiesChargeType = value
        End Set
    End Property

    Public Property DutiesPayorCountyCode() As String
        Get
            Return m_DutiesPayorCountyCode
        End Get
        Set(ByVal value As String)
            m_DutiesPayorCountyCode = value
        End Set
    End Property

    Public Property TypeOfContents() As String
        Get
            Return m_TypeOfContents
        End Get
        Set(ByVal value As String)
            m_TypeOfContents = value
        End Set
    End Property

    Public Property TermsOfSale() As String
        Get
            Return m_TermsOfSale
        End Get
        Set(ByVal value As String)
            m_TermsOfSale = value
        End Set
    End Property

    Public Property FreightCharge() As Double
        Get
            Return m_FreightCharge
        End Get
        Set(ByVal value As Double)
            m_FreightCharge = value
        End Set
    End Property

    Public Property InsuranceCharge() As Double
        Get
            Return m_InsuranceCharge
        End Get
        Set(ByVal value As Double)
            m_InsuranceCharge = value
        End Set
    End Property

    Public Property TaxesOrMiscCharge() As Double
        Get
            Return m_TaxesOrMiscCharge
        End Get
        Set(ByVal value As Double)
            m_TaxesOrMiscCharge = value
        End Set
    End Property

    ''' <summary>
    ''' Set directly by callers and stored apart from CommoditiesTotalValue; it is never
    ''' recalculated from the commodity lines.
    ''' </summary>
    Public Property CustomsValue() As Double
        Get
            Return m_CustomsValue
        End Get
        Set(ByVal value As Double)
            m_CustomsValue = value
        End Set
    End Property

    Public Property B13AFilingOption() As String
        Get
            Return m_B13AFilingOption
        End Get
        Set(ByVal value As String)
            m_B13AFilingOption = value
        End Set
    End Property

    '   Commodities
    Public Function Add_CommodityItem(ByVal objItem As _baseCommodities) As Boolean

        Try
            Dim itemsSize As Integer = m_CommoditiesList.Count
            m_CommoditiesList.Add(objItem)

            ' True when the list grew. Nothing is accepted and stored like any other item; on an
            ' exception the function logs and returns its default False.
            Return (itemsSize < m_CommoditiesList.Count)
        Catch aerr As Exception
            error_DebugPint("Add_CommodityItem", aerr.Message)
        End Try

    End Function

    ''' <summary>
    ''' Position 1 reads the first line. A position above Count, or a stored Nothing, yields
    ''' Nothing; 0 or less makes the indexer throw, which is logged and also yields Nothing.
    ''' </summary>
    Public Overloads Function Read_CommodityItem(ByVal sequenceNumber As Integer) As _baseCommodities
        Dim hold As _baseCommodities = Nothing

        Try
            If sequenceNumber <= m_CommoditiesList.Count Then
                If Not m_CommoditiesList(sequenceNumber - 1) Is Nothing Then
                    hold = m_CommoditiesList(sequenceNumber - 1)
                End If
            End If
        Catch aerr As Exception
            error_DebugPint("1 Read_CommodityItem", aerr.Message)
        End Try
        Return hold
    End Function

    ''' <summary>
    ''' objItem is written only on success. Otherwise the caller's variable is left as it was
    ''' and the function returns False.
    ''' </summary>
    Public Overloads Function Read_CommodityItem(ByVal sequenceNumber As Integer, ByRef objItem As _baseCommodities) As Boolean

        Try
            If sequenceNumber <= m_CommoditiesList.Count Then
                If Not m_CommoditiesList(sequenceNumber - 1) Is Nothing Then
                    objItem = m_CommoditiesList(sequenceNumber - 1)
                    Return True
                End If
            End If
        Catch aerr As Exception
            error_DebugPint("2 Read_CommodityItem", aerr.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns the first non-Nothing line whose Item_Code equals itemCode, so later lines with the
    ''' same code are unreachable through this overload. With no match objItem is left as it was and
    ''' the result is False.
    ''' </summary>
    Public Overloads Function Read_CommodityItem(ByVal itemCode As String, ByRef objItem As _baseCommodities) As Boolean
        Dim objHold As _baseCommodities

        Try
            For sequenceNumber As Integer = 0 To m_CommoditiesList.Count - 1
                objHold = m_CommoditiesList(sequenceNumber)
                If Not objHold Is Nothing AndAlso objHold.Item_Code = itemCode Then
                    objItem = objHold
                    Return True
                End If
            Next
        Catch aerr As Exception
            error_DebugPint("3 Read_CommodityItem", aerr.Message)
        End Try
    End Function

    ''' <summary>
    ''' Includes any Nothing entries, so it can exceed the number of lines the Read methods can
    ''' return.
    ''' </summary>
    Public Property CommoditiesTotalItems() As Integer
        Get
            Return m_CommoditiesList.Count
        End Get
        Set(ByVal value As Integer)
        End Set
    End Property

    ''' <summary>
    ''' Recomputed on every read by adding each line's Item_CustomsValue, while the setter discards
    ''' its value. An empty list gives 0.
    ''' </summary>
    Public Property CommoditiesTotalValue() As Double
        Get

            Dim hold As Double = 0
            Dim itemData As _baseCommodities
            Dim x As Integer

            Try


                For x = 0 To m_CommoditiesList.Count - 1
                    itemData = m_CommoditiesList.Item(x)
                    ' A Nothing entry throws here; the exception is logged and the sum so far is
                    ' returned, so values 10, 5, Nothing, 7 give 15, not 22.
                    hold += itemData.Item_CustomsValue
                Next x
            Catch aerr As Exception
                error_DebugPint("1 CommoditiesTotalValue", aerr.Message)
            End Try

            Return hold
        End Get
        Set(ByVal value As Double)
        End Set
    End Property

    '   Freight Information
    Public Property Freight() As _baseFreight
        Get
            Return m_Freight
        End Get
        Set(ByVal value As _baseFreight)
            ' Replaces the record created in the constructor; the invoice holds whatever object is
            ' assigned, Nothing included.
            m_Freight = value
        End Set
    End Property


End Class
