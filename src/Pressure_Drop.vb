Module Pressure_Drop

    ''' <summary>
    ''' Laminar pressure drop of each stream through its channels at the mean of its inlet and
    ''' outlet temperatures, 2 (f Re) μ u L / Dh². Vout(22) and Vout(26) take Vin(2) and Vin(6)
    ''' less that drop; Vout(42) and Vout(43) also take off one velocity head for the entry and exit
    ''' losses. Run after Efficiency, which writes the outlets Vout(23) and Vout(27).
    ''' </summary>
    Sub DropPressure(ByVal Vin() As Double, ByVal Vout() As Double)
        Dim b As Double, perimetre As Double, Dh As Double, frictionFactor As Double
        Dim Nu As Double, geometryFactor As Double, subformArea As Double
        Geometry_Characteristics.Geometry(Vin, b, perimetre, Dh, frictionFactor, Nu, geometryFactor, subformArea)
        Dim HeatAreaCore As Double, HeatAreaBypass As Double, grossArea1 As Double, grossArea2 As Double, faceArea1 As Double, faceArea2 As Double
        Dim channels1 As Double, channels2 As Double, yr As Double, matrixMass As Double, solidArea As Double
        Rotor_Characteristics.rotorChar(Vin, Vout, HeatAreaCore, HeatAreaBypass, grossArea1, grossArea2, faceArea1, faceArea2, channels1, channels2, yr, matrixMass, solidArea)

        Dim s As Integer
        Dim FreeArea As Double
        Dim tMean As Double
        Dim Density As Double
        Dim Viscosity As Double
        Dim Velocity As Double
        Dim Friction As Double

        ' s = 0 is stream 1 (Vin(1) to Vin(4), leaving at Vout(23)), s = 1 stream 2 (Vin(5) to
        ' Vin(8), leaving at Vout(27)).
        For s = 0 To 1
            If s = 0 Then
                FreeArea = faceArea2
            Else
                FreeArea = faceArea1
            End If
            tMean = (Vin(3 + 4 * s) + Vout(23 + 4 * s)) / 2
            Density = Physical_data.AirDensityWet(Vin(16), tMean, Vin(4 + 4 * s))
            ' Sutherland's law for air, in Pa s.
            Viscosity = 0.000001458 * (tMean + 273.15) ^ 1.5 / (tMean + 273.15 + 110.4)
            Velocity = Vin(1 + 4 * s) / (Density * FreeArea)
            Friction = 2 * frictionFactor * Viscosity * Velocity * Vin(13) / Dh ^ 2

            Vout(22 + 4 * s) = Vin(2 + 4 * s) - Friction
            Vout(42 + s) = Vin(2 + 4 * s) - Friction - Density * Velocity ^ 2 / 2
        Next

    End Sub

End Module
