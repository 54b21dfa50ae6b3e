' Describes one carrier service for a shipment: ship date, carrier and service abbreviation fixed
' at construction, plus delivery estimates, zone, and air and domestic flags set later. It owns
' one COD surcharge object created in the constructor, and an ordered list of
' _baseServiceSurcharge entries filled with Add_Surcharges and read back by 1-based position or by
' name through the Read_Surcharges overloads. Errors inside these methods are caught and sent to
' error_DebugPint, so callers see False, Nothing or an untouched ByRef argument instead of an
' exception.
Imports System.Data.SqlClient

Public Class _baseCarrierService

    Private m_ShipDate As DateTime
    Private m_DeliveryDate As DateTime
    Private m_DeliveryDays As Integer

    Private m_CarrierName As String
    Private m_ServiceABBR As String
    Private m_ServiceZone As String
    '   True = air
    '   False = ground
    Private m_IsAir As Boolean

    '   True = domestic
    '   False = international
    Private m_IsDomestic As Boolean
    Private m_ServiceSurchargeCOD As _baseServiceSurchargeCOD
    ''' <summary>
    ''' Initialised at declaration, so the list exists before the constructor body runs.
    ''' </summary>
    Private m_SurchargeList As List(Of _baseServiceSurcharge) = New List(Of _baseServiceSurcharge)

    Private Sub error_DebugPint(ByVal routineName As String, ByVal errorDesc As String)
        _Debug.Print_("_baseCarrierService." & routineName & "(): " & errorDesc)
    End Sub

    ''' <summary>
    ''' The COD object is created here so ServiceSurchargeCOD does not return Nothing; because that
    ''' property's setter discards its value, callers change COD details on the returned object
    ''' instead of replacing it.
    ''' </summary>
    Public Sub New(ByVal shipDate As DateTime, ByVal carrierName As String, ByVal serviceABBR As String)
        Try
            m_ShipDate = shipDate
            m_CarrierName = carrierName
            m_ServiceABBR = serviceABBR

            m_ServiceSurchargeCOD = New _baseServiceSurchargeCOD

        Catch aerr As Exception
            error_DebugPint("New", aerr.Message)
        End Try
    End Sub

    ''' <summary>
    ''' ShipDate, CarrierName, ServiceABBR and ServiceSurchargeCOD keep the constructor's values,
    ''' because their setters accept a value and discard it.
    ''' </summary>
    Public Property ShipDate() As DateTime
        Get
            Return m_ShipDate
        End Get
        Set(ByVal value As DateTime)
        End Set
    End Property

    Public Property DeliveryDate() As DateTime
        Get
            Return m_DeliveryDate
        End Get
        Set(ByVal value As DateTime)
            m_DeliveryDate = value
        End Set
    End Property

    Public Property DeliveryDays() As Integer
        Get
            Return m_DeliveryDays
        End Get
        Set(ByVal value As Integer)
            m_DeliveryDays = value
        End Set
    End Property

    Public Property CarrierName() As String
        Get
            Return m_CarrierName
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    Public Property ServiceABBR() As String
        Get
            Return m_ServiceABBR
        End Get
        Set(ByVal value As String)
        End Set
    End Property

    Public Property ServiceZone() As String
        Get
            Return m_ServiceZone
        End Get
        Set(ByVal value As String)
            m_ServiceZone = value
        End Set
    End Property

    Public Property ServiceSurchargeCOD() As _baseServiceSurchargeCOD
        Get
            Return m_ServiceSurchargeCOD
        End Get
        Set(ByVal value As _baseServiceSurchargeCOD)
        End Set
    End Property

    ''' <summary>
    ''' Counts every entry in the surcharge list, including any Nothing that was added.
    ''' </summary>
    Public Property TotalSurcharges() As Integer
        Get
            Return m_SurchargeList.Count
        End Get
        Set(ByVal value As Integer)
        End Set
    End Property


    Public Property IsDomestic() As Boolean
        Get
            Return m_IsDomestic
        End Get
        Set(ByVal value As Boolean)
            m_IsDomestic = value
        End Set
    End Property

    Public Property IsAir() As Boolean
        Get
            Return m_IsAir
        End Get
        Set(ByVal value As Boolean)
            m_IsAir = value
        End Set
    End Property

    '   Surcharges
    Public Function Add_Surcharges(ByVal objSurcharges As _baseServiceSurcharge) As Boolean

        Try
            Dim itemsSize As Integer = m_SurchargeList.Count
            m_SurchargeList.Add(objSurcharges)

            ' True only when the list grew; an exception is logged and the function then returns
            ' its default False.
            Return (itemsSize < m_SurchargeList.Count)
        Catch aerr As Exception
            error_DebugPint("Add_Surcharges", aerr.Message)
        End Try

    End Function

    ''' <summary>
    ''' 1-based, so 1 reads the first surcharge. A position above Count, or a stored Nothing,
    ''' returns Nothing; 0 or below makes the indexer throw, which is logged and also returns
    ''' Nothing.
    ''' </summary>
    Public Overloads Function Read_Surcharges(ByVal sequenceNumber As Integer) As _baseServiceSurcharge
        Dim hold As _baseServiceSurcharge = Nothing

        Try
            If sequenceNumber <= m_SurchargeList.Count Then
                If Not m_SurchargeList(sequenceNumber - 1) Is Nothing Then
                    hold = m_SurchargeList(sequenceNumber - 1)
                End If
            End If
        Catch aerr As Exception
            error_DebugPint("1 Read_Surcharges", aerr.Message)
        End Try
        Return hold
    End Function

    ''' <summary>
    ''' Same lookup as the single-argument overload, but it writes objSurcharges and returns True
    ''' only on a hit; on any miss the caller's variable keeps its old value and False comes back.
    ''' </summary>
    Public Overloads Function Read_Surcharges(ByVal sequenceNumber As Integer, ByRef objSurcharges As _baseServiceSurcharge) As Boolean

        Try
            If sequenceNumber <= m_SurchargeList.Count Then
                If Not m_SurchargeList(sequenceNumber - 1) Is Nothing Then
                    objSurcharges = m_SurchargeList(sequenceNumber - 1)
                    Return True
                End If
            End If
        Catch aerr As Exception
            error_DebugPint("2 Read_Surcharges", aerr.Message)
        End Try
    End Function

    ''' <summary>
    ''' Linear scan returning the first non-Nothing surcharge whose Name equals surchargeName, so
    ''' later entries with a duplicate name are never found this way. With no match objSurcharges is
    ''' left unchanged and the result is False.
    ''' </summary>
    Public Overloads Function Read_Surcharges(ByVal surchargeName As String, ByRef objSurcharges As _baseServiceSurcharge) As Boolean
        Dim objHold As _baseServiceSurcharge

        Try
            For sequenceNumber As Integer = 0 To m_SurchargeList.Count - 1
                objHold = m_SurchargeList(sequenceNumber)
                If Not objHold Is Nothing AndAlso objHold.Name = surchargeName Then
                    objSurcharges = objHold
                    Return True
                End If
            Next
        Catch aerr As Exception
            error_DebugPint("3 Read_Surcharges", aerr.Message)
        End Try
    End Function

End Class
