Module Matrix_Glue

    ''' <summary>
    ''' Glue in the wound matrix, in kg: along the wound strip (hub and foil as WheelCostCalc takes
    ''' them) and at the separators, whose count follows WheelCostCalc's bands for WheelOrientation.
    ''' D and b in metres.
    ''' </summary>
    Function GlueMatrixWeight(ByVal D As Double, ByVal Material As Double, _
                              ByVal b As Double, ByVal WheelOrientation As Double) As Double
        Dim Hub As Double
        Dim FoilThick As Double
        Dim Separators As Double
        Dim StripLength As Double

        If D >= 0.5 And D < 1.2 Then
            Hub = 0.09
        ElseIf D >= 1.2 And D <= 2.5 Then
            Hub = 0.18
        End If
        ' Foil thickness in m.
        If Material = 1 Then
            FoilThick = 0.07 / 1000
        ElseIf Material = 0 Or Material = 6 Or Material = 5 Or Material = 7 Or Material = 4 Then
            FoilThick = 0.05 / 1000
        End If
        StripLength = (Math.PI / 4) * ((D - 0.006) ^ 2 - Hub ^ 2) / (b + 2 * FoilThick)

        If WheelOrientation = 1 Then
            If D <= 0.8 Then
                Separators = 4
            ElseIf D <= 1.5 Then
                Separators = 8
            Else
                Separators = 16
            End If
        ElseIf D < 1.5 Then
            Separators = 8
        Else
            Separators = 16
        End If

        ' 0.002 kg a metre of strip, and 0.1 kg a metre of separator ((D - hub) / 2 long).
        Return 0.002 * StripLength + 0.1 * Separators * (D - Hub) / 2
    End Function

End Module
