' Holds the COD details for a carrier service: amount, currency, payment and charge types, a
' reference, tax identification fields, and a flag for adding the COD amount to the total. Each
' _baseCarrierService constructor creates one of these and exposes it through ServiceSurchargeCOD,
' whose setter ignores assignments, so callers fill in these properties on that existing object.
Imports System.Data.SqlClient

Public Class _baseServiceSurchargeCOD

    Private m_Amount As Double
    Private m_CurrencyType As String
    Private m_PaymentType As String
    Private m_ChargeType As String
    Private m_ReferenceID As String
    Private m_TinTypeID As String
    Private m_TinNoID As String
    '   True = add to total service costt
    Private m_AddCOD2Total As Boolean

    Private Sub error_DebugPint(ByVal routineName As String, ByVal errorDesc As String)
        _Debug.Print_("_baseServiceSurchargeCOD." & routineName & "(): " & errorDesc)
    End Sub

    ''' <summary>
    ''' Starts at 0 and is stored as given; no sign or currency check is made here.
    ''' </summary>
    Public Property Amount() As Double
        Get
            Return m_Amount
        End Get
        Set(ByVal value As Double)
            m_Amount = value
        End Set
    End Property

    Public Property CurrencyType() As String
        Get
            Return m_CurrencyType
        End Get
        Set(ByVal value As String)
            m_CurrencyType = value
        End Set
    End Property

    Public Property ChargeType() As String
        Get
            Return m_ChargeType
        End Get
        Set(ByVal value As String)
            m_ChargeType = value
        End Set
    End Property

    Public Property PaymentType() As String
        Get
            Return m_PaymentType
        End Get
        Set(ByVal value As String)
            m_PaymentType = value
        End Set
    End Property

    Public Property ReferenceID() As String
        Get
            Return m_ReferenceID
        End Get
        Set(ByVal value As String)
            m_ReferenceID = value
        End Set
    End Property

    Public Property TinTypeID() As String
        Get
            Return m_TinTypeID
        End Get
        Set(ByVal value As String)
            m_TinTypeID = value
        End Set
    End Property

    Public Property TinNoID() As String
        Get
            Return m_TinNoID
        End Get
        Set(ByVal value As String)
            m_TinNoID = value
        End Set
    End Property

    ''' <summary>
    ''' Only stored here; no code in this class adds Amount to anything.
    ''' </summary>
    Public Property AddCOD2Total() As Boolean
        Get
            Return m_AddCOD2Total
        End Get
        Set(ByVal value As Boolean)
            m_AddCOD2Total = value
        End Set
    End Property

End Class
