' The line money rules of the module, at the seed's 7 percent VAT
Public Class PriceTests
    <Fact>
    Public Sub LineTotalFollowsTheVATTypeAndTheDiscount()
        Using cnn As New MySql.Data.MySqlClient.MySqlConnection(Site.ConnectionString)
            cnn.Open()
            Dim objInv As New POSInventoryPOROModule.POSInventoryPOROModule(New POSMySQL.POSControl.CDBUtil, cnn, 1, 1, 1)
            ' 2 x 100 less 10: no VAT, VAT included in the price, VAT added on top
            Assert.Equal(190D, objInv.CalculateMaterialTotalPrice(2, 100, 10, False, 0))
            Assert.Equal(190D, objInv.CalculateMaterialTotalPrice(2, 100, 10, False, 1))
            Assert.Equal(203.3D, objInv.CalculateMaterialTotalPrice(2, 100, 10, False, 2))
            ' 10 percent off 200, then 7 percent on top
            Assert.Equal(192.6D, objInv.CalculateMaterialTotalPrice(2, 100, 10, True, 2))
        End Using
    End Sub
End Class
