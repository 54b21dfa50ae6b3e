' Describes one named service surcharge with its id, note, description, cost, sell price and
' discount, each an independent settable field. _baseCarrierService keeps these in its surcharge
' list, and its Read_Surcharges(name, ...) overload returns the first one whose Name matches.
' Nothing in this class computes one price field from another.
Imports System.Data.SqlClient

Public Class _baseServiceSurcharge

    Private m_ID As Long
    Private m_IDNote As String
    Private m_Name As String
    Private m_Description As String
    Private m_BaseCost As Double
    Private m_SellPrice As Double
    Private m_Discount As Double
    '   set to true to show in UI
    Private m_IsToShow As Boolean

    Public Property IsToShow() As Boolean
        Get
            Return m_IsToShow
        End Get
        Set(ByVal value As Boolean)
            m_IsToShow = value
        End Set
    End Property

    Public Property Discount() As Double
        Get
            Return m_Discount
        End Get
        Set(ByVal value As Double)
            m_Discount = value
        End Set
    End Property

    Public Property SellPrice() As Double
        Get
            Return m_SellPrice
        End Get
        Set(ByVal value As Double)
            m_SellPrice = value
        End Set
    End Property

    Public Property BaseCost() As Double
        Get
            Return m_BaseCost
        End Get
        Set(ByVal value As Double)
            m_BaseCost = value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return m_Description
        End Get
        Set(ByVal value As String)
            m_Description = value
        End Set
    End Property

    ''' <summary>
    ''' Match key for _baseCarrierService.Read_Surcharges by name; with duplicate names only the
    ''' first entry in the list is found.
    ''' </summary>
    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(ByVal Value As String)
            m_Name = Value
        End Set
    End Property

    Public Property ID() As Long
        Get
            Return m_ID
        End Get
        Set(ByVal Value As Long)
            m_ID = Value
        End Set
    End Property

    Public Property IDNote() As String
        Get
            Return m_IDNote
        End Get
        Set(ByVal Value As String)
            m_IDNote = Value
        End Set
    End Property

End Class
