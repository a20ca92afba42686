Module Mollier_Calc

    Public Sub Mollier_Calculation(ByVal Temp As Double, ByVal Ptot As Double, ByVal OmegaDry As Double, ByRef HR As Double)
        'Temp:The Temperature in Celcius  (=>-0)   NOTE: temp = t1_ingoing_supply(0) in other functions
        'Ptot=Ambient pressure in kPa    NOTE: ptot = pintern or pt_in1 in other functions
        'OmegaDry= mass fraction between water vapor and dry air     NOTE: t.ex. OmegaDry(0)=OS_air(o2) in other functions
        'HR=Relative humidity  NOTE: HR = HR1

        Dim PsatValue As Double = Psat(Temp)
        Dim Pvap As Double

        ' 0.622 is the molar-mass ratio of water vapour to dry air. For example, OmegaDry 0.01 at
        ' 101.325 kPa gives Pvap of about 1.603 kPa.
        Pvap = OmegaDry * Ptot / (OmegaDry + 0.622)
        ' HR is a fraction, where 1 means saturated.
        HR = Pvap / PsatValue

    End Sub

End Module
