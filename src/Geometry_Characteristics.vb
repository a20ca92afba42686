''' <summary>
''' Computes the geometry of a triangular channel with height b and base l from material Vin(9) and
''' thickness Vin(12). It returns the area, perimeter, hydraulic diameter and side-to-base factor,
''' plus a fitted friction factor and Nusselt number, all through ByRef arguments.
''' </summary>
Module Geometry_Characteristics
    Sub Geometry(ByVal Vin() As Double, ByRef b As Double, _
                 ByRef perimetre As Double, ByRef Dh As Double, _
                 ByRef frictionFactor As Double, ByRef Nu As Double, _
                 ByRef geometryFactor As Double, ByRef subformArea As _
                 Double)
        Dim Material As Double
        Dim de As Double
        Dim thickness As Double
        Dim geometry1 As Double


        Material = Vin(9)
        ' A material outside the listed codes leaves de at 0, so b equals the full thickness.
        If (Material = 0 Or Material = 1) Then

            de = 0.00005
        ElseIf (Material = 6) Then
            de = 0.000075
        ElseIf (Material = 5 Or Material = 7 Or Material = 4) Then
            de = 0.0001
        End If

        thickness = Vin(12)
        b = thickness - 2 * de

        Dim l As Double
        If (Material = 6) Then

            l = 2 * b
        Else
            l = 2 * Math.Round(thickness - 0.0001, 5)

        End If


        ' Thickness 0.0022 overrides the base to 4.8 mm for every material.
        If (Math.Round(thickness, 4) = Math.Round(0.0022, 4)) Then
            l = 4.8 / 1000

        End If
        Dim Beta As Double
        Beta = b / l

        geometry1 = 1


        subformArea = b * l / 2

        perimetre = l + 2 * Math.Sqrt(b ^ 2 + (l / 2) ^ 2) * geometry1

        ' Material 0 at thickness 0.0018 gives b 1.7 mm, l 3.4 mm, Beta 0.5 and a Dh of about 1.41
        ' mm.
        Dh = 4 * subformArea / perimetre
        geometryFactor = geometry1 * 2 * Math.Sqrt(b ^ 2 + (l / 2) ^ 2) / l


        ' Separate polynomial fits cover Beta up to 1 and Beta above 1.
        If (Beta <= 1) Then
            frictionFactor = 12 * (1 - 0.0115 * Beta + 1.7099 * Beta ^ 2 - 4.3394 * Beta ^ 3 + 4.2732 * Beta ^ 4 - 1.5817 * Beta ^ 5 + 0.0599 * Beta ^ 6)
            Nu = 2.059 * (1 + 0.7139 * Beta + 2.954 * (Beta ^ 2) - 7.8785 * (Beta ^ 3) + 5.645 * (Beta ^ 4) + 0.2144 * (Beta ^ 5) - 1.1387 * (Beta ^ 6))
        ElseIf (Beta > 1) Then
            frictionFactor = 12 * (Beta ^ 3 + 0.2595 * Beta ^ 2 - 0.2046 * Beta + 0.0522) / Beta ^ 3
            Nu = 2.059 * (Beta ^ 5 + 1.2489 * Beta ^ 4 - 1.0559 * Beta ^ 3 + 0.2515 * Beta ^ 2 + 0.152 * Beta - 0.0901) / Beta ^ 5
        End If


    End Sub

End Module
