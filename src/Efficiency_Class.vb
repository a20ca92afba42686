Module Efficiency_Class

    ''' <summary>
    ''' Copies Vin into Vin_Efficiency and sets the dry rating conditions of EN 308: stream 1
    ''' (extract) at 25 °C, stream 2 (outdoor) at 5 °C with the same flow, both at the same low
    ''' humidity ratio, so no moisture moves and nothing condenses.
    ''' </summary>
    Sub InitializeForEfficiencyClass(ByVal Vin() As Double, ByVal Vin_Efficiency() As Double)
        Array.Copy(Vin, Vin_Efficiency, Vin_Efficiency.Length)
        Vin_Efficiency(3) = 25
        Vin_Efficiency(7) = 5
        Vin_Efficiency(5) = Vin(1)
        ' kg/kg on both sides.
        Vin_Efficiency(4) = 0.002
        Vin_Efficiency(8) = 0.002
    End Sub

    ''' <summary>
    ''' EN 13053 heat-recovery class of the rating run, 1 for H1 to 6 for H6, from the supply-side
    ''' temperature ratio VoutForEfficiency(32) and the two friction pressure drops. Returns 0
    ''' when that run gave no temperature ratio (51, or a pair Efficiency does not compute).
    ''' </summary>
    Function CalculateEfficiencyClass(ByVal Vin() As Double, ByVal VoutForEfficiency() As Double) As Double
        Dim EtaT As Double = VoutForEfficiency(32)
        If VoutForEfficiency(0) = 51 Or EtaT = 0 Then Return 0

        Dim DeltaP As Double = Math.Abs(VoutForEfficiency(22) - Vin(2)) + Math.Abs(VoutForEfficiency(26) - Vin(6))
        ' ρ 1.2 kg/m³, cp 1005 J/(kg K), Δt 20 K and fan efficiency 0.6.
        Dim Epsilon As Double = EtaT * 1.2 * 1005 * 20 * 0.6 / DeltaP
        Dim EtaE As Double = EtaT * (1 - 1 / Epsilon)

        If EtaE >= 0.71 Then
            Return 1
        ElseIf EtaE >= 0.64 Then
            Return 2
        ElseIf EtaE >= 0.55 Then
            Return 3
        ElseIf EtaE >= 0.45 Then
            Return 4
        ElseIf EtaE >= 0.36 Then
            Return 5
        End If
        Return 6
    End Function

End Module
