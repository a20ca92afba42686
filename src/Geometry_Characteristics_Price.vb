''' <summary>
''' Computes the same triangular channel area, perimeter, hydraulic diameter and side factor as
''' Geometry, but reads material from Vin(1) and thickness from Vin(3). It gives material 1 its own
''' de and always uses a base of l = 2b. It never assigns frictionFactor or Nu, so those ByRef
''' arguments keep the caller's values.
''' </summary>
Module Geometry_Characteristics_Price
    Sub GeometryPrice(ByVal Vin() As Double, ByRef b As Double, _
                 ByRef perimetre As Double, ByRef Dh As Double, _
                 ByRef frictionFactor As Double, ByRef Nu As Double, _
                 ByRef geometryFactor As Double, ByRef subformArea As _
                 Double)
        Dim Material As Double
        Dim de As Double
        Dim thickness As Double
        Dim geometry1 As Double

        Material = Vin(1)
        If (Material = 0) Then

            de = 0.00005
        ElseIf (Material = 1) Then
            de = 7.000000000000001E-05
        ElseIf (Material = 6) Then
            de = 0.000075
        ElseIf (Material = 5 Or Material = 7 Or Material = 4) Then
            de = 0.0001
        End If

        thickness = Vin(3)
        b = thickness - 2 * de

        Dim l As Double
        l = 2 * b


        geometry1 = 1

        subformArea = b * l / 2

        perimetre = l + 2 * Math.Sqrt(b ^ 2 + (l / 2) ^ 2) * geometry1

        Dh = 4 * subformArea / perimetre
        geometryFactor = geometry1 * 2 * Math.Sqrt(b ^ 2 + (l / 2) ^ 2) / l


    End Sub

End Module
