Module Rotor_Characteristics

    ''' <summary>
    ''' The wheel's matrix from Vin(9) the material, Vin(10) the diameter (m), Vin(12) the channel
    ''' height A1 (m) and Vin(13) the depth (m). The face is π/4 ((D - 0.006)² - hub²) as the price
    ''' code takes it, wound in layers of pitch A1; one wave of width l holds two channels, and the
    ''' face is split equally between the two streams. Areas in m², masses in kg.
    ''' </summary>
    Sub rotorChar(ByVal Vin() As Double, ByVal Vout() As Double, _
                  ByRef HeatAreaCore As Double, ByRef HeatAreaBypass As Double, _
                  ByRef grossArea1 As Double, ByRef grossArea2 As Double, _
                  ByRef faceArea1 As Double, ByRef faceArea2 As Double, _
                  ByRef channels1 As Double, ByRef channels2 As Double, _
                  ByRef yr As Double, ByRef matrixMass As Double, ByRef solidArea As Double)
        Dim b As Double
        Dim perimetre As Double
        Dim Dh As Double
        Dim frictionFactor As Double
        Dim Nu As Double
        Dim geometryFactor As Double
        Dim subformArea As Double
        Geometry_Characteristics.Geometry(Vin, b, perimetre, Dh, frictionFactor, Nu, geometryFactor, subformArea)

        Dim Material As Double = Vin(9)
        Dim Diameter As Double = Vin(10)
        Dim Depth As Double = Vin(13)
        Dim Hub As Double
        If Diameter < 1.2 Then
            Hub = 0.09
        Else
            Hub = 0.18
        End If
        Dim FaceArea As Double = (Math.PI / 4) * ((Diameter - 0.006) ^ 2 - Hub ^ 2)

        ' Waves of width l and height A1 over the whole face, two channels each.
        Dim l As Double = 2 * subformArea / b
        Dim Waves As Double = FaceArea / (Vin(12) * l)

        grossArea1 = FaceArea / 2
        grossArea2 = FaceArea / 2
        channels1 = Waves
        channels2 = Waves
        HeatAreaCore = channels1 * perimetre * Depth
        HeatAreaBypass = channels2 * perimetre * Depth
        faceArea1 = channels2 * subformArea
        faceArea2 = channels1 * subformArea

        ' Each wave takes one flat and one corrugated foil, together one perimetre long.
        Dim FoilArea As Double = Waves * perimetre * Depth
        ' Aluminium foil thickness in m.
        Dim FoilThick As Double = 0.00005
        If Material = 1 Then FoilThick = 0.00007
        ' Density in kg/m³ of the sorption coating, 0.05 mm thick over the foil.
        Dim CoatingDensity As Double
        If Material = 6 Or Material = 5 Then
            CoatingDensity = 700
        ElseIf Material = 4 Then
            CoatingDensity = 730
        ElseIf Material = 7 Then
            CoatingDensity = 760
        End If

        yr = CoatingDensity * 0.00005 * FoilArea
        matrixMass = 2700 * FoilThick * FoilArea + yr
        solidArea = FoilArea / Depth * FoilThick

    End Sub

End Module
