' The rules Get_RotorCalc rests on.
Public Class RotorTests

    <Fact>
    Public Sub MoistAirRelationsHoldAtKnownPoints()
        Assert.InRange(Physical_data.Psat(20), 2337.0, 2341.0)
        Assert.InRange(Physical_data.Psat(0), 610.0, 612.5)
        ' Over ice below 0 °C: 260 Pa at -10 °C, where water would give 286.
        Assert.InRange(Physical_data.Psat(-10), 258.0, 262.0)
        Assert.Equal(45472.0, Physical_data.Entalpi(20, 0.01), 6)
        ' Dew point, never above the air temperature.
        Assert.Equal(10.0, Physical_data.Tsat(Physical_data.Psat(10), 30), 4)
        Assert.Equal(20.0, Physical_data.Tsat(Physical_data.Psat(30), 20), 4)
        ' 20 °C at half saturation has its wet bulb near 13.7 °C.
        Dim Tdew As Double = Physical_data.Tsat(0.5 * Physical_data.Psat(20), 20)
        Assert.InRange(Physical_data.WetBulb_Temp(Tdew, 20, 101325), 13.4, 14.0)
        ' Balanced flows rely on Ce changing with temperature.
        Assert.True(Physical_data.Ce(30, 0) > Physical_data.Ce(0, 0))
    End Sub

    <Theory>
    <InlineData(0.71, 0, 0, 1)>
    <InlineData(0.7099, 0, 0, 2)>
    <InlineData(0.64, 0, 0, 2)>
    <InlineData(0.55, 0, 0, 3)>
    <InlineData(0.45, 0, 0, 4)>
    <InlineData(0.36, 0, 0, 5)>
    <InlineData(0.3599, 0, 0, 6)>
    <InlineData(0.72, 300, 0, 2)>
    <InlineData(0, 0, 0, 0)>
    <InlineData(0.8, 0, 51, 0)>
    Public Sub EfficiencyClassFollowsTheThresholds(EtaT As Double, DeltaP As Double, Status As Double, Expected As Double)
        Dim Vin() As Double = Filled()
        Dim VoutForEfficiency(50) As Double
        VoutForEfficiency(0) = Status
        VoutForEfficiency(32) = EtaT
        VoutForEfficiency(22) = -DeltaP / 2
        VoutForEfficiency(26) = -DeltaP / 2
        Assert.Equal(Expected, CalculateEfficiencyClass(Vin, VoutForEfficiency))
    End Sub

    <Fact>
    Public Sub PressureDropRisesWithFlow()
        Dim Drops(1) As Double
        Dim Flow As Integer
        For Flow = 1 To 2
            Dim Vin() As Double = RotorVin(0, 0.0018, 22, 0.008, -5, 0.002)
            Vin(1) = 1.2 * Flow
            Dim Vout(50) As Double
            Vout(23) = 10
            Vout(27) = 10
            DropPressure(Vin, Vout)
            Drops(Flow - 1) = -Vout(22)
            ' The entry and exit losses come on top of friction.
            Assert.True(Vout(42) < Vout(22))
        Next
        ' Laminar: twice the flow, twice the friction.
        Assert.Equal(2.0, Drops(1) / Drops(0), 3)
    End Sub

    <Fact>
    Public Sub UnbalancedFlowsGetNoClass()
        Dim Vin() As Double = RotorVin(0, 0.0018, 22, 0.008, -5, 0.002)
        Vin(5) = 1.0
        Dim Vout() As Double = RotorCalc(Vin)
        Assert.NotEqual(51.0, Vout(0))
        Assert.Equal(0.0, Vout(50))
    End Sub

    <Fact>
    Public Sub UnlistedMaterialAndHeightWarns1307()
        Dim Vout() As Double = RotorCalc(RotorVin(5, 0.0014, 22, 0.008, -5, 0.002))
        Assert.Equal(1307.0, Vout(0))
        Assert.Equal(0.0, Vout(50))
    End Sub

    ' Each outlet lies between the inlets, and the two streams' enthalpy (J/kg, weighted by flow) is
    ' kept. With more outdoor air than extract the balance starts below the band and must step down.
    <Theory>
    <InlineData(6, 0.0018, 22, 0.008, -5, 0.002, 1.2, 1.2)>
    <InlineData(6, 0.0018, 30, 0.014, 20, 0.008, 1.2, 1.2)>
    <InlineData(7, 0.002, 22, 0.008, -5, 0.002, 1.2, 1.2)>
    <InlineData(6, 0.0018, 22, 0.012, -5, 0.002, 1.0, 1.5)>
    <InlineData(7, 0.002, 20, 0.008, -15, 0.001, 1.2, 1.5)>
    Public Sub SorptionWheelsKeepTheEnergyBalance(Material As Double, A1 As Double, t1 As Double, x1 As Double, t2 As Double, x2 As Double, Flow1 As Double, Flow2 As Double)
        Dim Vin() As Double = RotorVin(Material, A1, t1, x1, t2, x2)
        Vin(1) = Flow1
        Vin(5) = Flow2
        Dim Vout() As Double = RotorCalc(Vin)

        Assert.NotEqual(51.0, Vout(0))
        Assert.InRange(Vout(23), t2, t1)
        Assert.InRange(Vout(27), t2, t1)
        Dim Before As Double = Flow1 * Physical_data.Entalpi(t1, x1) + Flow2 * Physical_data.Entalpi(t2, x2)
        Dim After As Double = Flow1 * Physical_data.Entalpi(Vout(23), Vout(41)) + Flow2 * Physical_data.Entalpi(Vout(27), Vout(28))
        Assert.InRange((After - Before) * 2 / (Flow1 + Flow2), -500.0, 500.0)
    End Sub

End Class
