' Holds one shipper contact in a module-level field that Load_ContactInfo fills with fixed sample
' values, GetContactObjectInfo hands out and DisposeContactObjectInfo clears. After a dispose,
' GetContactObjectInfo returns False until Load_ContactInfo runs again. Each function reports an
' exception in a message box and through _Debug.Print_, then returns the default False.
Imports Microsoft.VisualBasic

Module Shipper

    Dim m_Shipper As _baseContact = New _baseContact

    ''' <summary>
    ''' Builds the same text twice, once for the message box and once as a one-element array for
    ''' _Debug.Print_.
    ''' </summary>
    Private Sub error_DebugPint(ByVal routineName As String, ByVal errorDesc As String)
        MsgBox(String.Format("Shipper.{0}(): {1}", routineName, errorDesc))
        Dim messageDebugCollection(0) As String
        messageDebugCollection(0) = String.Format("Shipper.{0}(): {1}", routineName, errorDesc)
        _Debug.Print_(messageDebugCollection)
    End Sub

    Public Function Load_ContactInfo(ByVal path2db As String) As Boolean
        Try
            ' A record disposed by DisposeContactObjectInfo is made anew.
            If m_Shipper Is Nothing Then m_Shipper = New _baseContact
            m_Shipper.ContactID = 1
            m_Shipper.CompanyName = "Sample Shipping Co"
            m_Shipper.FName = "John"
            m_Shipper.LName = "Sample"
            m_Shipper.Addr1 = "100 Main St"
            m_Shipper.Addr2 = ""
            m_Shipper.City = "Springfield"
            m_Shipper.State = "NY"
            m_Shipper.Zip = "10001"
            m_Shipper.Province = "Sample County"
            m_Shipper.Country = "United States"
            m_Shipper.CountryCode = "US"
            m_Shipper.Tel = "555-555-0100"
            m_Shipper.Fax = "555-555-0101"
            m_Shipper.Email = "shipping@company.example"
            Return True

        Catch ex As Exception
            error_DebugPint("Load_ContactInfo", ex.Message)
        End Try
    End Function

    Public Function GetContactObjectInfo(ByRef objShipperContactInfo As _baseContact) As Boolean
        Try
            ' A ContactID of 0 counts as not loaded, so the function falls through and returns
            ' False.
            If Not m_Shipper Is Nothing _
            AndAlso Not m_Shipper.ContactID = 0 Then
                ' The caller receives the stored instance itself, so its edits change the module's
                ' record.
                objShipperContactInfo = m_Shipper
                Return (objShipperContactInfo.ContactID = m_Shipper.ContactID)
            End If
        Catch ex As Exception
            error_DebugPint("GetContactObjectInfo", ex.Message)
        End Try
    End Function

    Public Function DisposeContactObjectInfo() As Boolean
        Try
            m_Shipper = Nothing
            Return (m_Shipper Is Nothing)

        Catch ex As Exception
            error_DebugPint("DisposeContactObjectInfo", ex.Message)
        End Try
    End Function

End Module
