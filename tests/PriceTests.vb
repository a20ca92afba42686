' The rules Get_WheelPrice rests on.
Public Class PriceTests

    <Fact>
    Public Sub CasingWithTrayCostsAndWeighsMost()
        Dim Code As String = ""
        Dim WithTray() As Double = WheelPrice(PriceVin(1), Code)
        Dim WithoutTray() As Double = WheelPrice(PriceVin(3), Code)
        Dim NoCasing() As Double = WheelPrice(PriceVin(0), Code)

        Assert.True(WithTray(21) > WithoutTray(21))
        ' Casing 1 adds the covers and the tray of the 1.1 m casing.
        Assert.Equal(CoversWeight(1.1, 1.1) + TrayWeight(1.1), WithTray(25) - WithoutTray(25), 6)

        ' Without a casing only the wheel is left, at 1.0 m's margin factor.
        Dim WheelMass As Double
        Dim WheelCost As Double
        WheelCostCalc(PriceVin(0), New Double(50) {}, WheelMass, WheelCost)
        Assert.Equal(WheelMass, NoCasing(25), 6)
        Assert.Equal(WheelCost * 5.4025, NoCasing(21), 6)
    End Sub

    <Fact>
    Public Sub LabourAndGlueGrowWithDiameter()
        Dim Diameters() As Double = {0.5, 1.0, 1.49, 1.5, 2.5}
        Dim Previous(6) As Double
        Dim D As Double
        For Each D In Diameters
            Dim Hub As Double = If(D < 1.2, 0.09, 0.18)
            Dim Values() As Double = {AssemblyCasingTime(D), CutSpokesTime(D), SpinningTime(D, Hub, 0.0017, 0.00005), _
                                      WeldingTime(D), AssemblyWheelTime(D), PackingWheelTime(D), GlueMatrixWeight(D, 0, 0.0017, 0)}
            Dim i As Integer
            For i = 0 To 6
                Assert.True(Values(i) > Previous(i), $"value {i} at {D} m")
                Previous(i) = Values(i)
            Next
        Next
    End Sub

    <Fact>
    Public Sub CasingWheelGetsTheFullCode()
        Dim Code As String = ""
        WheelPrice(PriceVin(1), Code)
        Assert.Equal("EA1100x1100-1000H-018-2BAOO-8ARI-A", Code)
        ' Casing sizes 0 take D + 0.05 m, written as whole millimetres.
        WheelPrice(Filled(0, 7, 0.9, 0.0018, 0.2, 0, 3, 0, 0, 2, 9, 1, 1, 1, 0, 12, 0, 0, 0, 0), Code)
        Assert.Equal("EM0950x0950-0900H-018-2DAOO-9ARI-A", Code)
    End Sub

    ' A 1.0 m wheel in a casing 1.5 m high is 1.4 m long, with any motor: longer than the 0.5 to
    ' 1.1 m that take 0.276, so it takes 0.316.
    <Theory>
    <InlineData(8)>
    <InlineData(5)>
    Public Sub TallCasingTakesTheLongHeight(Motor As Double)
        Dim Vin() As Double = PriceVin(1)
        Vin(7) = 0.9
        Vin(8) = 1.5
        Vin(10) = Motor
        Dim Code As String = ""
        Assert.Equal(0.316, WheelPrice(Vin, Code)(28))
    End Sub

    ' At 1.0 m both wheel orientations have 8 separators and the same strips.
    <Fact>
    Public Sub BothOrientationsWeighTheSameAtOneMetre()
        Dim Vin() As Double = PriceVin(0)
        Dim Code As String = ""
        Dim Horizontal As Double = WheelPrice(Vin, Code)(25)
        Vin(17) = 1
        Assert.Equal(WheelPrice(Vin, Code)(25), Horizontal, 6)
    End Sub

    ' 1001: motor 5 on a 1.0 m wheel without casing; 1003: Vin(19) = 1 above 1.8 m; 1004: motor 7
    ' from 1.2 m.
    <Theory>
    <InlineData(1.0, 0, 8, 0, 0)>
    <InlineData(1.0, 0, 5, 0, 1001)>
    <InlineData(2.0, 1, 8, 1, 1003)>
    <InlineData(1.2, 1, 7, 0, 1004)>
    Public Sub WarningCodes(D As Double, Casing As Double, Motor As Double, Vin19 As Double, Expected As Double)
        Dim Vin() As Double = PriceVin(Casing)
        Vin(2) = D
        Vin(10) = Motor
        Vin(19) = Vin19
        Dim Code As String = ""
        Assert.Equal(Expected, WheelPrice(Vin, Code)(0))
    End Sub

End Class
