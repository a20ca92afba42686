''' <summary>
''' Estimates casing weight in kilograms from sheet-steel strip sizes, and casing cost from fitted
''' polynomials, with all dimensions in metres. CasingWeight and CasingCost both call CoversWeight
''' and add the covers only for casing code 1. Both return 0 for code 0. Most band tests round to
''' three or four decimals first, so a diameter of 1.1004 counts as 1.1.
''' </summary>
Module CasingCostAndWeight


    Function CasingWeight(ByVal CasingHeight As Double, _
                               ByVal CasingLength As Double, _
                               ByVal CasingWidth As Double, _
                               ByVal Dout As Double, _
                               ByVal CasingCode As Double) As Double

        Dim SteelDensity As Double


        Dim R As Double


        Dim SSR As Double

        Dim StiffenerWeight As Double


        SteelDensity = 7850

        R = Dout / 2
        ' The stiffener factor grows with the diameter: 1.1 or less gives 0.2, above 1.1 and below
        ' 1.7 gives 0.4, and 1.7 or more gives 0.5. The height factor below uses the same pattern
        ' at 1.15 and 2.1.
        If Math.Round(Dout, 3) <= Math.Round(1.1, 3) Then
            SSR = 0.2
        ElseIf Math.Round(Dout, 3) > Math.Round(1.1, 3) And Math.Round(Dout, 3) < Math.Round(1.7, 3) Then
            SSR = 0.4
        Else
            SSR = 0.5
        End If
        Dim Tetist As Double
        If Math.Round(CasingHeight, 3) <= Math.Round(1.15, 3) Then
            Tetist = 0
        ElseIf Math.Round(CasingHeight, 3) > Math.Round(1.15, 3) And Math.Round(CasingHeight, 3) < Math.Round(2.1, 3) Then
            Tetist = 0.5
        Else : Tetist = 0.7
        End If
        ' Each term is a strip or plate volume in cubic metres, using a thickness of 2 or 4 mm.
        ' The plate term subtracts the wheel opening with 3.14 for pi, and the sum is doubled for
        ' the two sides before the 7850 kg/m³ density turns it into mass.
        StiffenerWeight = ((CasingLength - 0.05) * 0.12 * 0.002 + (CasingHeight / 2 - 0.025) * 0.12 * 0.002 + CasingLength * 0.11 * 0.002 + _
                            CasingHeight * 0.11 * 0.002 + (CasingLength * CasingHeight - (R ^ 2) * 3.14) * 0.002 + (SSR * 0.286 * 0.004) + (0.236 * Tetist * 0.002)) * 2

        Dim CoverWeigthValue As Double
        If CasingCode = 1 Then
            CoverWeigthValue = CoversWeight(CasingLength, CasingHeight)
        Else : CoverWeigthValue = 0
        End If
        If CasingCode = 0 Then

            CasingWeight = 0

        Else : CasingWeight = StiffenerWeight * SteelDensity + 5 + CoverWeigthValue

        End If


    End Function

    Function TrayWeight(ByVal CasingLength As Double) As Double


        Dim SteelDensity As Double

        SteelDensity = 7850
        TrayWeight = CasingLength * 0.318 * 0.001 * SteelDensity

    End Function

    Function CoversWeight(ByVal CasingLength As Double, ByVal CasingHeight As Double) As Double

        Dim SteelDensity As Double


        SteelDensity = 7850
        ' A 1 m by 1 m casing gives 2 * 0.318 * 0.002 * 7850, about 9.99 kg.
        CoversWeight = (CasingLength * 0.318 * 0.002 + CasingHeight * 0.318 * 0.002) * SteelDensity


    End Function

    Function CasingCost(ByVal CasingHeight As Double, _
                           ByVal CasingLength As Double, _
                           ByVal CasingWidth As Double, _
                           ByVal CasingCode As Double, _
                           ByVal Dout As Double, _
                           ByVal MotorChoice As Integer) As Double

        Dim __OneMeterCon As Double = 0
        Dim __H As Double
        Dim __L As Double
        Dim __DSquare As Double
        Dim _CoverCost As Double


        __H = CasingHeight
        __L = CasingLength

        ' For a 1 m by 1 m casing this is 1.446 * 9.985 + 9.8571, about 24.30. It is always
        ' computed but added only for casing code 1.
        _CoverCost = 1.446 * CoversWeight(__L, __H) + 9.8571 'zawiera wagę aluminiowych ścian ograniczających (nie wliczona wysokość)

        Dim ValueHtoD As Double = Math.Round(__H - Dout, 3)
        Dim ValueLtoD As Double = Math.Round(__L - Dout, 3)
        Dim __CasingDim As Double
        ' When the height or the length exceeds Dout by more than the clearance, the smaller side
        ' is raised to the larger, so the casing is priced as a square. The band dimension is then
        ' that side minus the clearance. The clearance is 0.05, or 0.1 for motors 5, 6 and 7 with
        ' Dout below 1.1. For example, motor 8 with Dout 1.0, H 1.2 and L 1.0 gives a 1.2 square
        ' and a band dimension of 1.15.
        If MotorChoice = 8 Or MotorChoice = 9 Then
            If ValueHtoD > 0.05 Or ValueLtoD > 0.05 Then
                If __L > __H Then
                    __H = __L
                ElseIf __H > __L Then
                    __L = __H
                End If
                __CasingDim = __L - 0.05
            Else
                __CasingDim = Dout
            End If
            'Wheeldiameter is an Inlet to another module! (as a parameter, but defined externally!)
        ElseIf MotorChoice = 6 Or MotorChoice = 7 Or MotorChoice = 5 Then
            If Dout < Math.Round(1.1, 3) Then
                If ValueHtoD > 0.1 Or ValueLtoD > 0.1 Then
                    If __L > __H Then
                        __H = __L
                    ElseIf __H > __L Then
                        __L = __H
                    End If
                    __CasingDim = __L - 0.1
                Else
                    __CasingDim = Dout
                End If

            ElseIf Dout >= 1.1 Then
                'he correction in case of when Hout is higher than 12.5 cm {Hout - D}
                If ValueHtoD > 0.05 Or ValueLtoD > 0.05 Then
                    If __L > __H Then
                        __H = __L
                    ElseIf __H > __L Then
                        __L = __H
                    End If
                    __CasingDim = __L - 0.05
                Else
                    __CasingDim = Dout
                End If
            End If
        End If 'motor choice

        __DSquare = __L * __H

        ' Motor codes not handled above leave the band dimension at 0, so it falls back to Dout.
        If __CasingDim = 0 Then
            __CasingDim = Dout
        End If

        ' The polynomial uses the casing area, not the band dimension. A 1 by 1 casing gives
        ' 2.8363 - 35.277 + 180.2 + 12.986, about 160.75. A band dimension below 0.5 or above 3.0
        ' leaves the cost at 0.
        If __CasingDim >= Math.Round(0.5, 4) And __CasingDim < Math.Round(2.4, 4) Then

            __OneMeterCon = 2.8363 * __DSquare ^ 3 - 35.277 * __DSquare ^ 2 + 180.2 * __DSquare + 12.986

        ElseIf __CasingDim >= Math.Round(2.4, 4) And __CasingDim <= Math.Round(3.0, 4) Then

            __OneMeterCon = ((-2.0307) * __DSquare ^ 2) + 61.655 * __DSquare + 117.02

        End If

        'jeśli __CasingDim = 0 oznacza że D = 0 / ('CasingDim = D)

        If CasingCode = 0 Then
            CasingCost = 0
        ElseIf CasingCode = 3 Then 'CoverCode = "without tray" 
            CasingCost = __OneMeterCon
        ElseIf CasingCode = 1 Then
            CasingCost = __OneMeterCon + _CoverCost
        Else
            CasingCost = 0
        End If

    End Function

End Module
