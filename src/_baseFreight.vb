' Holds freight details for a commercial invoice: whether a packing list is enclosed, the piece
' count and a booking confirmation number. _baseCommInvoice creates one in its constructor and
' exposes it through its Freight property.
Imports System.Data.SqlClient

Public Class _baseFreight

    Private m_IsPackagingListEnclosed As Boolean
    Private m_TotalShipmentPieces As Integer
    Private m_BookingConfirmationNo As String

    Private Sub error_DebugPint(ByVal routineName As String, ByVal errorDesc As String)
        _Debug.Print_("_baseFreight." & routineName & "(): " & errorDesc)
    End Sub

    Public Property IsPackagingListEnclosed() As Boolean
        Get
            Return m_IsPackagingListEnclosed
        End Get
        Set(ByVal value As Boolean)
            m_IsPackagingListEnclosed = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as given, with no check against the invoice's commodity lines.
    ''' </summary>
    Public Property TotalShipmentPieces() As Integer
        Get
            Return m_TotalShipmentPieces
        End Get
        Set(ByVal value As Integer)
            m_TotalShipmentPieces = value
        End Set
    End Property

    Public Property BookingConfirmationNo() As String
        Get
            Return m_BookingConfirmationNo
        End Get
        Set(ByVal value As String)
            m_BookingConfirmationNo = value
        End Set
    End Property

End Class
