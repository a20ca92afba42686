Imports System.Math
Public Class CalculationHelper

    'zbiór funkcji pomocniczych

    Private Sub New()
        ' prevent creation from outside
    End Sub

    ''' <summary>
    ''' Returns relative humidity in percent. Temp is in °C, lPressure in Pa and H2O is a humidity
    ''' ratio. Nothing limits the result to 100.
    ''' </summary>
    Public Shared Function KgToRH(Temp As Double, H2O As Double, lPressure As Double) As Double
        ' Adaption loi humide vers loi d'Arden
        Dim WBAR As Double
        Dim PWS As Double
        Dim PWSBAR As Double
        Dim LPVBAR As Double

        ' Partial vapour pressure in bar. The 1E+5 divisor turns Pa into bar, and 0.622 is the
        ' water to dry-air molar mass ratio.
        WBAR = H2O * lPressure / 1.0E+5 / (0.622 + H2O)

        Dim T As Double

        T = Temp + 273.15
        PWS = -2892.37 / T + 19.3011 - 1.2563 * Log(T)
        PWS = PWS - 0.00493697 * T
        PWS = PWS + 0.0000056069 * T ^ 2
        PWS = PWS - 0.00000000464587 * T ^ 3
        PWS = PWS + 0.0000000000037874 * T ^ 4
        ' 2.30258 is ln 10, so this gives 10^PWS in mmHg, which the 133.322 factor below turns
        ' into Pa.
        PWS = Exp(PWS * 2.30258)

        'Conversion des Pascal en bar
        PWSBAR = PWS * 1.33322E+2
        PWSBAR = PWSBAR * 9.999999E-06
        ' Calcul de la pression de vapeur de l'inlet
        LPVBAR = WBAR / PWSBAR * 100

        Return LPVBAR
    End Function

End Class
