' One test a job, through NorvotecEO and CalculationHelper as a COM client calls them.
Public Class JobTests

    <Fact>
    Public Sub RotorCalcGivesOutletsPressureDropsAndClass()
        Dim Vin() As Double = RotorVin(0, 0.0018, 22, 0.008, -5, 0.002)
        Dim Vout() As Double = RotorCalc(Vin)

        Assert.NotEqual(51.0, Vout(0))
        Assert.InRange(Vout(23), -5.0, 22.0)
        Assert.InRange(Vout(27), -5.0, 22.0)
        Assert.InRange(Vout(32), 0.75, 0.85)
        Assert.InRange(Vin(2) - Vout(22), 100.0, 150.0)
        Assert.InRange(Vin(6) - Vout(26), 100.0, 150.0)
        Assert.InRange(Vout(50), 1.0, 6.0)
    End Sub

    <Fact>
    Public Sub WheelPriceGivesCodeCostAndWeight()
        Dim Code As String = ""
        Dim Vout() As Double = WheelPrice(PriceVin(0), Code)

        Assert.Equal("OA1000H-200-018-2OO-0-220", Code)
        Assert.True(Vout(21) > 0)
        Assert.Equal(0.88 * Vout(21), Vout(22), 6)
        Assert.True(Vout(25) > 0)
    End Sub

    <Fact>
    Public Sub KgToRHGivesPercent()
        ' 0.00726 kg/kg at 20 °C and 101325 Pa is half saturated.
        Assert.InRange(ERotor.CalculationHelper.KgToRH(20, 0.00726, 101325), 49.0, 51.0)
    End Sub

End Class
