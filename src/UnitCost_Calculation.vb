' Prices one exchanger unit from the input vector Vin and writes the list price to Vout(21), the
' price after margin to Vout(22) and the total mass to Vout(25). It first adjusts a few local
' option codes, then runs the wheel, casing and code subroutines, which fill Vout(26) to Vout(28)
' with the casing dimensions used by the casing, belt and option terms. Component and option costs
' and weights are summed, and each cost group is multiplied by its own diameter-dependent factor.
' The code string from HEXCode is handed back through the ByRef argument.
Imports System.Math
Module UnitCost_Calculation
    Public Sub UnitCostCalc(ByVal Vin() As Double, ByVal Vout() As Double, _
                            ByRef NorvotecCodeDescription As String)
        Dim WheelMass As Double
        Dim WheelCost As Double
        Dim NorvotecCode As String = "0"

        Dim ExchMaterial As Double
        Dim Diameter As Double
        Dim MotorChoice As Double
        Dim BeltChoice As Double
        Dim PurgeSect As Double
        Dim SealChoice As Double
        Dim OptionCode As Double
        Dim CasingChoice As Double
        Dim HubType As Double
        Dim RotatDetect As Double

        ExchMaterial = Vin(1)
        Diameter = Vin(2)
        MotorChoice = Vin(10)
        PurgeSect = Vin(12)
        BeltChoice = Vin(13)
        SealChoice = Vin(19)
        RotatDetect = Vin(16)
        CasingChoice = Vin(6)
        OptionCode = Vin(14)
        HubType = Vin(9)

        ' These remaps change only the local copies. WheelCostCalc, CasingCostCalc and HEXCode
        ' receive Vin unchanged, so the adjusted belt and motor codes reach just the component
        ' weight, cost and margin terms below.
        If Diameter >= 0.5 And Diameter <= 1.5 And _
           SealChoice = 1 And (MotorChoice = 8 Or MotorChoice = 9) And _
           BeltChoice = 1 Then
            BeltChoice = 2
        End If

        If ExchMaterial = 1 And HubType = 2 Then
            HubType = 7
        End If

        If Diameter >= 1.2 And MotorChoice = 7 Then
            MotorChoice = 6
        End If

        If (CasingChoice = 3 Or CasingChoice = 1) And ExchMaterial = 1 Then
            HubType = 7
        ElseIf (CasingChoice = 3 Or CasingChoice = 1) And _
        (ExchMaterial = 0 Or ExchMaterial = 6 Or ExchMaterial = 5 Or _
         ExchMaterial = 7 Or ExchMaterial = 4) Then
            HubType = 2
        End If

        ' Vout(26) to Vout(28) are read only after these three calls, so these calls must stay
        ' ahead of the reads below.
        WheelCostCalc(Vin, Vout, WheelMass, WheelCost)

        CasingCostCalc(Vin, Vout)

        HEXCode(Vin, Vout, NorvotecCode)


        Dim CasingHeight As Double
        CasingHeight = Vout(26)
        Dim CasingLength As Double
        CasingLength = Vout(27)
        Dim CasingWidth As Double
        CasingWidth = Vout(28)
        Dim ToTCasingWeightOption As Double
        Casing_OptionWeight(Vin, Vout, ToTCasingWeightOption)
        Dim ToTCasingCostOption As Double
        Casing_OptionPrice(Vin, Vout, ToTCasingCostOption)

        Dim ToTCasingWeightComp As Double
        Dim ToTCasingCostComp As Double
        ToTCasingWeightComp = _
        MotorWeight(MotorChoice, Diameter, ExchMaterial) + _
        BeltWeight(BeltChoice, Diameter, CasingHeight, CasingLength) + _
        SealWeight(SealChoice, Diameter) + _
        RotatDetectWeight(RotatDetect, MotorChoice)

        Dim ToTCasingWeight As Double
        ToTCasingWeight = ToTCasingWeightOption

        ToTCasingCostComp = _
        MotorCost(MotorChoice, Diameter, ExchMaterial) + _
        PurgeSectorCost(Diameter, PurgeSect) + _
        BeltCost(BeltChoice, Diameter, CasingHeight, CasingLength) + _
        SealCost(SealChoice, Diameter) + _
        RotatDetectCost(RotatDetect, MotorChoice)

        Dim ToTCasingCost As Double
        ToTCasingCost = ToTCasingCostOption
        Dim CasingCost As Double
        ' Casing cost adds assembly time times 6.58, the same multiplier that the wheel assembly
        ' cost uses.
        CasingCost = CasingCostAndWeight.CasingCost(CasingHeight, _
                                CasingLength, CasingWidth, _
                                CasingChoice, Diameter, MotorChoice) + _
                        6.58 * AssemblyCasingTime(Diameter)



        ' With CasingChoice 0 the casing and component terms drop out, leaving wheel cost and mass.
        ' CasingWeight below is still called with CasingChoice.
        If CasingChoice = 0 Then
            ToTCasingWeightComp = 0
            ToTCasingWeight = 0
            ToTCasingCostComp = 0
            ToTCasingCost = 0
            CasingCost = 0
        End If

        Dim Margin As Double
        Margin = Vin(15) / 100
        Dim AdditionExchangerMargin As Double
        Dim ComponentMargin As Double
        Dim CasingMargin As Double

        ' Both factors grow linearly with diameter in millimetres. For material 0 at diameter 1.0,
        ' AdditionExchangerMargin is 4.9625 + 0.44 = 5.4025 and CasingMargin is 5.1675 + 0.37 =
        ' 5.5375. Materials outside both lists leave both factors at 0, which drops wheel and
        ' casing cost from the price.
        If ExchMaterial = 0 Or ExchMaterial = 1 Or ExchMaterial = 6 Then
            AdditionExchangerMargin = 4.9625 + 0.00044 * (Diameter * 1000)
            CasingMargin = 5.1675 + 0.00037 * (Diameter * 1000)
        ElseIf ExchMaterial = 5 Or ExchMaterial = 7 Or ExchMaterial = 4 Then
            AdditionExchangerMargin = 4.375 + 0.00025 * (Diameter * 1000)
            CasingMargin = 4.75 + 0.0005 * (Diameter * 1000)
        End If

        ' Motors 8 and 9 use a flat factor. Other motors give 5.925 + 0.15 = 6.075 at diameter
        ' 1.0.
        If MotorChoice = 8 Or MotorChoice = 9 Then
            ComponentMargin = 5.9
        Else : ComponentMargin = 5.925 + 0.00015 * (Diameter * 1000)
        End If

        Vout(21) = WheelCost * AdditionExchangerMargin + _
                        CasingCost * CasingMargin + _
                            (ToTCasingCostComp + ToTCasingCost) _
                            * ComponentMargin
        ' Vin(15) is a percentage. A value of 20 gives Margin 0.2, so Vout(22) is 80 percent of
        ' Vout(21).
        Vout(22) = Vout(21) * (1 - Margin)

        ' Mass sums the wheel mass, the casing weight, the component weights and the option weight
        ' from Casing_OptionWeight, which is carried in ToTCasingWeight.
        Vout(25) = WheelMass + _
                            CasingWeight(CasingHeight, _
                            CasingLength, CasingWidth, _
                            Diameter, CasingChoice) + _
                            ToTCasingWeightComp + ToTCasingWeight
        NorvotecCodeDescription = NorvotecCode
    End Sub
End Module
