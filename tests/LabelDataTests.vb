Imports ShipIt_LabelPreviewForm
Imports Xunit

Public Class LabelDataTests

    <Fact>
    Public Sub ImagesAndTrackingNumbersReadBackBySequenceFromOne()
        Dim labels As New LabelData

        labels.Add_Image("image 1")
        labels.Add_TrakingNo("111")
        labels.Add_Image("image 2")
        labels.Add_TrakingNo("222")

        ' Images and tracking numbers are counted separately in the order they were added,
        ' starting from 1; reading past the end returns String.Empty instead of throwing.
        Assert.Equal("image 2", labels.Read_Image(2))
        Assert.Equal("111", labels.Read_TrakingNo(1))
        Assert.Equal(String.Empty, labels.Read_Image(3))
        Assert.Equal(String.Empty, labels.Read_TrakingNo(3))
    End Sub

End Class
