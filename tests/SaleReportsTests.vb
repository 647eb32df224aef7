Imports Xunit

Public Class SaleReportsTests
    <Fact>
    Public Sub InsertTargetThenTargetSaleThenDeleteTarget()
        Using db As New Db
            db.Add("productlevel", "ProductLevelID,ProductLevelCode,ProductLevelName", 2, "S01", "Siam")
            ClsSaleReports.InsertTarget(db.Util, db.Cnn, 2, New Date(2026, 1, 1), 1000D)
            ClsSaleReports.InsertTarget(db.Util, db.Cnn, 2, New Date(2026, 3, 1), 2500.5D)
            ClsSaleReports.InsertTarget(db.Util, db.Cnn, 2, New Date(2025, 3, 1), 700D)

            Dim shop As TargetSale_Data = ClsSaleReports.TargetSale(db.Util, db.Cnn, 2, 2026).Single()
            Assert.Equal("S01:Siam", shop.ProductLevelName)
            Assert.Equal(1000, shop.January)
            Assert.Equal(0, shop.February)
            Assert.Equal(2500.5, shop.March)
            Assert.Equal(3500.5, shop.TotalTarget)

            ClsSaleReports.DeleteTarget(db.Util, db.Cnn, 2, 2026)
            Assert.Equal(0, ClsSaleReports.TargetSale(db.Util, db.Cnn, 2, 2026).Single().TotalTarget)
            Assert.Equal(700, ClsSaleReports.TargetSale(db.Util, db.Cnn, 2, 2025).Single().March)
        End Using
    End Sub
End Class
