Imports System.Math
Module UnitCost_Calculation
    ''' <summary>
    ''' Reads inputs from Vin and writes unit cost to Vout(21), margin-adjusted cost to Vout(22) and
    ''' total weight to Vout(25).
    ''' </summary>
    Public Sub UnitCostCalc(ByVal Vin() As Double, ByVal Vout() As Double, _
                            ByRef NorvotecCodeDescription As String)
        Dim WheelMass As Double
        Dim WheelCost As Double
        Dim NorvotecCode As String = "0"

        Dim ExchMaterial As Double
        Dim Diameter As Double
        Dim SurfTreatm As Double
        Dim BrushMat As Double
        Dim PurgeSect As Double
        Dim MaxTemper As Double
        Dim BeltMat As Double
        Dim CCMaterial As Double
        Dim ProfileOption As Double
        Dim RotatDetect As Double

        ExchMaterial = Vin(1)
        Diameter = Vin(2)
        SurfTreatm = Vin(10)
        PurgeSect = Vin(12)
        BrushMat = Vin(13)
        MaxTemper = Vin(19)
        RotatDetect = Vin(16)
        CCMaterial = Vin(6)
        BeltMat = Vin(14)
        ProfileOption = Vin(9)

        ' The adjustments below change only local copies. WheelCostCalc and the other calls that
        ' take Vin still see the original values.
        If Diameter >= 0.5 And Diameter <= 1.5 And _
           MaxTemper = 1 And (SurfTreatm = 8 Or SurfTreatm = 9) And _
           BrushMat = 1 Then
            BrushMat = 2
        End If

        If ExchMaterial = 1 And ProfileOption = 2 Then
            ProfileOption = 7
        End If

        If Diameter >= 1.2 And SurfTreatm = 7 Then
            SurfTreatm = 6
        End If

        If (CCMaterial = 3 Or CCMaterial = 1) And ExchMaterial = 1 Then
            ProfileOption = 7
        ElseIf (CCMaterial = 3 Or CCMaterial = 1) And _
        (ExchMaterial = 0 Or ExchMaterial = 6 Or ExchMaterial = 5 Or _
         ExchMaterial = 7 Or ExchMaterial = 4) Then
            ProfileOption = 2
        End If

        ' Vout(26) to Vout(28) are read only after these three calls, so these calls must stay
        ' ahead of the strip reads below.
        WheelCostCalc(Vin, Vout, WheelMass, WheelCost)

        CasingCostCalc(Vin, Vout)

        HEXCode(Vin, Vout, NorvotecCode)


        Dim SeratedStriplength As Double
        SeratedStriplength = Vout(26)
        Dim SeratedStripThickness As Double
        SeratedStripThickness = Vout(27)
        Dim SeratedStripNumber As Double
        SeratedStripNumber = Vout(28)
        Dim ToTCasingWeightOption As Double
        Casing_OptionWeight(Vin, Vout, ToTCasingWeightOption)
        Dim ToTCasingCostOption As Double
        Casing_OptionPrice(Vin, Vout, ToTCasingCostOption)

        Dim ToTCasingWeightComp As Double
        Dim ToTCasingCostComp As Double
        ToTCasingWeightComp = _
        MotorWeight(SurfTreatm, Diameter, ExchMaterial) + _
        BeltWeight(BrushMat, Diameter, SeratedStriplength, SeratedStripThickness) + _
        SealWeight(MaxTemper, Diameter) + _
        RotatDetectWeight(RotatDetect, SurfTreatm)

        Dim ToTCasingWeight As Double
        ToTCasingWeight = ToTCasingWeightOption

        ToTCasingCostComp = _
        MotorCost(SurfTreatm, Diameter, ExchMaterial) + _
        PurgeSectorCost(Diameter, PurgeSect) + _
        BeltCost(BrushMat, Diameter, SeratedStriplength, SeratedStripThickness) + _
        SealCost(MaxTemper, Diameter) + _
        RotatDetectCost(RotatDetect, SurfTreatm)

        Dim ToTCasingCost As Double
        ToTCasingCost = ToTCasingCostOption
        Dim CasingCost As Double
        CasingCost = CasingCostAndWeight.CasingCost(SeratedStriplength, _
                                SeratedStripThickness, SeratedStripNumber, _
                                CCMaterial, Diameter, CInt(SurfTreatm)) + _
                        6.58 * AssemblyCasingTime(Diameter)



        ' With CCMaterial 0 the casing and component terms drop out, leaving wheel cost and mass.
        ' CasingWeight below is still called with CCMaterial.
        If CCMaterial = 0 Then
            ToTCasingWeightComp = 0
            ToTCasingWeight = 0
            ToTCasingCostComp = 0
            ToTCasingCost = 0
            CasingCost = 0
        End If

        Dim ULCM1 As Double 'UnloadedCoreCementMargin
        ' Vin(15) is a percentage: 12 gives 0.12, so Vout(22) is 88 % of Vout(21).
        ULCM1 = Vin(15) / 100
        Dim AdditionExchangerMargin As Double
        Dim CostNumbWheelSep As Double
        Dim EntrainedWheelCasing As Double

        ' The factors grow with diameter in millimetres: 1.0 m gives 5.4025 and 5.5375. Any other
        ' material leaves both at zero, dropping wheel and casing cost from Vout(21).
        If ExchMaterial = 0 Or ExchMaterial = 1 Or ExchMaterial = 6 Then
            AdditionExchangerMargin = 4.9625 + 0.00044 * (Diameter * 1000)
            EntrainedWheelCasing = 5.1675 + 0.00037 * (Diameter * 1000)
        ElseIf ExchMaterial = 5 Or ExchMaterial = 7 Or ExchMaterial = 4 Then
            AdditionExchangerMargin = 4.375 + 0.00025 * (Diameter * 1000)
            EntrainedWheelCasing = 4.75 + 0.0005 * (Diameter * 1000)
        End If

        ' At 1.0 m the factor for treatments other than 8 and 9 is 6.075.
        If SurfTreatm = 8 Or SurfTreatm = 9 Then
            CostNumbWheelSep = 5.9
        Else : CostNumbWheelSep = 5.925 + 0.00015 * (Diameter * 1000)
        End If

        Vout(21) = WheelCost * AdditionExchangerMargin + _
                        CasingCost * EntrainedWheelCasing + _
                            (ToTCasingCostComp + ToTCasingCost) _
                            * CostNumbWheelSep
        Vout(22) = Vout(21) * (1 - ULCM1)

        Vout(25) = WheelMass + _
                            CasingWeight(SeratedStriplength, _
                            SeratedStripThickness, SeratedStripNumber, _
                            Diameter, CCMaterial) + _
                            ToTCasingWeightComp + ToTCasingWeight
        NorvotecCodeDescription = NorvotecCode
    End Sub
End Module
