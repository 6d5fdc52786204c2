''' <summary>
''' Checks that Product, Sale and LogEntry keep their given values, with Sale stamping its date at
''' construction and LogEntry numbering entries consecutively.
''' </summary>
Public Class DataTests

    <Fact>
    Public Sub J1_ProductHoldsItsValues()
        Dim product As New Product() With {.Id = 7, .Name = "Pump", .Price = 12.5D, .Quantity = 3}
        Assert.Equal(12.5D, product.Price)
        Assert.Equal({"7", "Pump", "3"}, {product.Id.ToString(), product.Name, product.Quantity.ToString()})
    End Sub

    <Fact>
    Public Sub J2_SaleHoldsAmountAndConstructionDate()
        Dim before = DateTime.Now
        ' The constructor takes the quantity second and the amount third.
        Dim sale As New Sale(4, 2, 19.99D)
        Assert.Equal(19.99D, sale.Amount)
        Assert.Equal(2, sale.Quantity)
        Assert.InRange(sale.Date, before, DateTime.Now)
    End Sub

    <Fact>
    Public Sub J3_LogEntriesAreNumberedAndFormatted()
        Dim first As New LogEntry("Sale", "done")
        Dim second As New LogEntry("Sale", "again")
        ' Entries created one after another get consecutive ids.
        Assert.Equal(first.Id + 1, second.Id)
        Assert.Equal($"{second.Id}|Sale|again|{second.Timestamp}", second.FormatLine())
    End Sub

End Class
