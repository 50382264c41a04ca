Public Class FlatTaxModelTests

    <Fact>
    Public Sub BestFlatRateBalancesTheBudget()
        Dim model As New pro1.Form1
        Dim tl As Single = model.tls()
        Assert.InRange(tl, 0.001F, 0.4F)
        Assert.InRange(model.bud(tl, model.trs(tl)), -0.01F, 0.01F)
    End Sub

    <Fact>
    Public Sub LabourAndConsumptionFollowTheFormulaAndClampAtZero()
        Dim model As New pro1.Form1
        Assert.Equal(3.0F / 7.0F, model.lx(1, 0.3F, 0.1F), 5)
        Assert.Equal(0.4F, model.cx(1, 0.3F, 0.1F), 5)
        ' The transfer 1 exceeds after-tax pay 0.5: no labour, and consumption is the transfer.
        Assert.Equal(0.0F, model.lx(1, 0.5F, 1))
        Assert.Equal(1.0F, model.cx(1, 0.5F, 1), 5)
    End Sub

    <Fact>
    Public Sub BudgetWithoutTransferIsTheTaxPaid()
        ' With no transfer every level works half its time; earnings are 0.5 * (0.02 + ... + 2) = 50.5.
        Dim model As New pro1.Form1
        Assert.Equal(0.3F * 50.5F, model.bud(0.3F, 0), 3)
    End Sub

End Class
