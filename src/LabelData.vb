''' <summary>
''' Keeps two separate 1-based lists of strings, one of images and one of tracking numbers, filled
''' by the Add methods and read back by position. The lists are not linked, so positions pair up
''' only if callers add to both in step. Exceptions inside any Add or Read are caught and passed to
''' error_DebugPint rather than thrown.
''' </summary>
Public Class LabelData
    Private m_Images As List(Of String)
    Private m_TrakingNo As List(Of String)

    Private Sub error_DebugPint(ByVal routineName As String, ByVal errorDesc As String)
        _Debug.Print_("Label." & routineName & "(): " & errorDesc)
    End Sub

    Public Sub New()
        m_Images = New List(Of String)
        m_TrakingNo = New List(Of String)
    End Sub


    ''' <summary>
    ''' Returns True when the list grew; if Add throws, the error is logged and the function falls
    ''' through to its default False.
    ''' </summary>
    Public Function Add_Image(ByVal image As String) As Boolean
        Try
            Dim itemsSize As Integer = m_Images.Count
            m_Images.Add(image)

            Return (itemsSize < m_Images.Count)
        Catch aerr As Exception
            error_DebugPint("Add_Image", aerr.Message)
        End Try

    End Function

    Public Function Add_TrakingNo(ByVal trackingNo As String) As Boolean
        Try
            Dim itemsSize As Integer = m_TrakingNo.Count
            m_TrakingNo.Add(trackingNo)

            Return (itemsSize < m_TrakingNo.Count)
        Catch aerr As Exception
            error_DebugPint("Add_TrakingNo", aerr.Message)
        End Try

    End Function

    Public Function Read_Image(ByVal sequenceNumber As Integer) As String
        Dim hold As String = String.Empty

        Try
            ' Positions are 1-based, so 1 reads index 0. A position above Count, or a stored
            ' Nothing, gives the empty string; 0 or a negative number makes Item throw, which is
            ' caught, logged and also gives the empty string.
            If sequenceNumber <= m_Images.Count Then
                If Not m_Images.Item(sequenceNumber - 1) Is Nothing Then
                    hold = m_Images.Item(sequenceNumber - 1)
                End If
            End If
        Catch aerr As Exception
            error_DebugPint("Read_Image", aerr.Message)
        End Try
        Return hold
    End Function

    Public Function Read_TrakingNo(ByVal sequenceNumber As Integer) As String
        Dim hold As String = String.Empty

        Try
            If sequenceNumber <= m_TrakingNo.Count Then
                If Not m_TrakingNo.Item(sequenceNumber - 1) Is Nothing Then
                    hold = m_TrakingNo.Item(sequenceNumber - 1)
                End If
            End If
        Catch aerr As Exception
            error_DebugPint("Read_TrakingNo", aerr.Message)
        End Try
        Return hold
    End Function

    ''' <summary>
    ''' Counts the image list only, and the setter discards its value.
    ''' </summary>
    Public Property Items_Count() As Integer
        Get
            Return m_Images.Count
        End Get
        Set(ByVal value As Integer)
        End Set
    End Property


End Class
