Imports ShipIt_LabelPreviewForm
Imports Xunit

Public Class LookupByKeyTests

    <Fact>
    Public Sub SurchargeAndCommodityAreFoundByTheirOwnKey()
        Dim service As New _baseCarrierService(Date.Today, "FEDEX", "FEDEX_GND")
        Dim invoice As New _baseCommInvoice
        Dim surcharge As _baseServiceSurcharge = Nothing
        Dim item As _baseCommodities = Nothing

        service.Add_Surcharges(New _baseServiceSurcharge With {.Name = "COD"})
        service.Add_Surcharges(New _baseServiceSurcharge With {.Name = "SIG"})
        invoice.Add_CommodityItem(New _baseCommodities With {.Item_Code = "4202.92"})
        invoice.Add_CommodityItem(New _baseCommodities With {.Item_Code = "6109.10"})

        ' Each Read_ method matches on the item's own key (Name for surcharges, Item_Code for
        ' commodities), not on position; on a hit it returns True and fills the ByRef argument,
        ' and on a miss it returns False, as the DRY and 0000.00 lookups show.
        Assert.True(service.Read_Surcharges("SIG", surcharge))
        Assert.Equal("SIG", surcharge.Name)
        Assert.False(service.Read_Surcharges("DRY", surcharge))
        Assert.True(invoice.Read_CommodityItem("6109.10", item))
        Assert.Equal("6109.10", item.Item_Code)
        Assert.False(invoice.Read_CommodityItem("0000.00", item))
    End Sub

End Class
