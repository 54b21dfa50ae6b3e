Module FedEx

    ''' <summary>
    ''' True for the freight services, whose international shipments carry ExpressFreightDetail.
    ''' </summary>
    Public Function IsFreight(ByVal serviceABBR As String) As Boolean
        Return _Controls.Contains(FedEx_Data2XML.GetServiceType(serviceABBR), "FREIGHT")
    End Function

End Module
