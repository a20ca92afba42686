Module Mollier_Intern

    Public Sub MollierIntern_Calc(ByVal material As Double, ByVal Temp As Double, ByVal Ptot As Double, ByVal OmegaDry As Double, ByRef D1 As Double, ByRef HRout As Double, ByRef WetBulbTemp As Double, ByRef OmegaSat As Double)
        'Temp:The Temperature in Celcius  (=>-0)   NOTE: temp = t1_ingoing_supply(0) in other functions
        'Ptot=Ambient pressure in kPa    NOTE: ptot = pintern or pt_in1 in other functions
        'OmegaDry= mass fraction between water vapor and dry air     NOTE: t.ex. OmegaDry(0)=OS_air(o2) in other functions
        'HRout=Relative humidity  NOTE: HR = HR1
        Dim PsatValue As Double = Psat(Temp)
        Dim Pvap As Double
        Dim TSatValue As Double
        Dim WetBulb As Double

        ' This is the same vapour-pressure relation as Mollier_Calculation, with 0.622 as the
        ' water to dry-air molar-mass ratio.
        Pvap = OmegaDry * Ptot / (OmegaDry + 0.622)
        TSatValue = Tsat(Pvap, Temp)
        EntalpiAdi(Temp, Ptot, Pvap)
        WetBulb = WetBulb_Temp(TSatValue, Temp, Ptot)

        D1 = AirDensityWet(Ptot, Temp, OmegaDry)
        HRout = Pvap / PsatValue

        ' Materials 0, 1 and 6 cap HRout at 0.98 and take OmegaSat at 98 % saturation. Materials
        ' 4, 5 and 7 also cap at 0.98 but use full saturation. Any other material leaves HRout
        ' uncapped and OmegaSat and WetBulbTemp unchanged.
        If (material = 0 Or material = 1 Or material = 6) Then
            If (HRout > 0.98) Then
                HRout = 0.98


                ' For example, with Ptot 101.325 and Psat 2.339, this gives OmegaSat about 0.0144.
                ' Full saturation would give about 0.0147.
                OmegaSat = 0.622 / ((Ptot / (0.98 * PsatValue)) - 1)
                WetBulbTemp = WetBulb
                ' Leaving here keeps the capped values and the WetBulb_Temp result. The uncapped
                ' case uses TSatValue instead.
                Exit Sub
            End If


            OmegaSat = 0.622 / ((Ptot / PsatValue) - 1)
            WetBulbTemp = TSatValue
        ElseIf (material = 7 Or material = 5 Or material = 4) Then
            If (HRout > 0.98) Then
                HRout = 0.98


                OmegaSat = 0.622 / ((Ptot / (1 * PsatValue)) - 1)
                WetBulbTemp = WetBulb
                Exit Sub
            End If
            OmegaSat = 0.622 / ((Ptot / (PsatValue)) - 1)
            WetBulbTemp = TSatValue
        End If

    End Sub


End Module
