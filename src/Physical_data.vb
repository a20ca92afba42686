Module Physical_data
    ' Properties of moist air and water. Temperatures in °C, pressures in Pa, humidity ratios in
    ' kg of water per kg of dry air.

    ''' <summary>
    ''' Saturation vapour pressure in Pa, over water from 0 °C and over ice below (the
    ''' Hyland-Wexler fits). For example, 20 °C gives about 2339 Pa and 0 °C about 611 Pa.
    ''' </summary>
    Function Psat(ByVal T As Double) As Double
        Dim Tk As Double = T + 273.15
        If T >= 0 Then
            Return Math.Exp(-5800.2206 / Tk + 1.3914993 - 0.048640239 * Tk + 0.000041764768 * Tk ^ 2 _
                            - 0.000000014452093 * Tk ^ 3 + 6.5459673 * Math.Log(Tk))
        Else
            Return Math.Exp(-5674.5359 / Tk + 6.3925247 - 0.009677843 * Tk + 0.00000062215701 * Tk ^ 2 _
                            + 0.0000000020747825 * Tk ^ 3 - 0.0000000000009484024 * Tk ^ 4 + 4.1635019 * Math.Log(Tk))
        End If
    End Function

    ''' <summary>
    ''' Specific heat of moist air in J/(kg K): dry air, 1005 at 20 °C and rising 0.05 a kelvin,
    ''' plus 1860 for each kg of vapour.
    ''' </summary>
    Function Ce(ByVal T As Double, ByVal x As Double) As Double
        Return 1004 + 0.05 * T + 1860 * x
    End Function

    ''' <summary>
    ''' Thermal conductivity of air in W/(m K): 0.0257 at 20 °C, rising 0.000075 a kelvin.
    ''' </summary>
    Function K(ByVal T As Double) As Double
        Return 0.0242 + 0.000075 * T
    End Function

    ''' <summary>
    ''' Enthalpy of moist air in J per kg of dry air, h = 1000 (1.005 T + x (2500 + 1.86 T)).
    ''' </summary>
    Function Entalpi(ByVal T As Double, ByVal x As Double) As Double
        Return 1000 * (1.005 * T + x * (2500 + 1.86 * T))
    End Function

    ''' <summary>
    ''' Latent heat of water in J/kg: 2501000 at 0 °C, falling 2370 a kelvin.
    ''' </summary>
    Function HeatVaporization(ByVal T As Double) As Double
        Return 2501000 - 2370 * T
    End Function

    ''' <summary>
    ''' Dew point in °C at vapour pressure Pvap (Pa), found by halving the interval from -100 °C
    ''' to Temp. It is never above Temp.
    ''' </summary>
    Function Tsat(ByVal Pvap As Double, ByVal Temp As Double) As Double
        Dim Tlow As Double = -100
        Dim Thigh As Double = Temp
        Dim Tmid As Double
        Dim i As Integer

        If Psat(Temp) <= Pvap Then Return Temp
        For i = 1 To 60
            Tmid = (Tlow + Thigh) / 2
            If Psat(Tmid) > Pvap Then
                Thigh = Tmid
            Else
                Tlow = Tmid
            End If
        Next
        Return (Tlow + Thigh) / 2
    End Function

    ''' <summary>
    ''' Enthalpy in J/kg of air at Temp whose vapour pressure is Pvap, with Ptot the total pressure.
    ''' </summary>
    Function EntalpiAdi(ByVal Temp As Double, ByVal Ptot As Double, ByVal Pvap As Double) As Double
        Return Entalpi(Temp, 0.622 * Pvap / (Ptot - Pvap))
    End Function

    ''' <summary>
    ''' Thermodynamic wet-bulb temperature in °C of air at Temp with dew point Tdew: the
    ''' temperature at which the air, taking up water at that temperature (4186 J/(kg K)),
    ''' reaches saturation. It lies between Tdew and Temp.
    ''' </summary>
    Function WetBulb_Temp(ByVal Tdew As Double, ByVal Temp As Double, ByVal Ptot As Double) As Double
        Dim x As Double = 0.622 * Psat(Tdew) / (Ptot - Psat(Tdew))
        Dim Tlow As Double = Tdew
        Dim Thigh As Double = Temp
        Dim Twb As Double
        Dim xs As Double
        Dim i As Integer

        For i = 1 To 60
            Twb = (Tlow + Thigh) / 2
            xs = 0.622 * Psat(Twb) / (Ptot - Psat(Twb))
            If Entalpi(Twb, xs) - (xs - x) * 4186 * Twb > Entalpi(Temp, x) Then
                Thigh = Twb
            Else
                Tlow = Twb
            End If
        Next
        Return (Tlow + Thigh) / 2
    End Function

    ''' <summary>
    ''' Density of moist air in kg/m³ at total pressure Ptot (Pa), Temp and humidity ratio x.
    ''' </summary>
    Function AirDensityWet(ByVal Ptot As Double, ByVal Temp As Double, ByVal x As Double) As Double
        Return Ptot / (287.05 * (Temp + 273.15)) * (1 + x) / (1 + 1.6078 * x)
    End Function

End Module
