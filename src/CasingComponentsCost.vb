' Prices the add-on parts of a wheel casing from numeric choice codes and the wheel diameter in
' metres: the motor, the drive belt, the rotation detector, the seal and the purge sector. The
' functions share no state, so they can be called in any order. Choice codes are compared as exact
' Double values. Any code or diameter that no branch matches leaves the VB return variable at its
' default, so the function returns 0 instead of failing.
Imports System.Math
Module CasingComponentsCost


    ''' <summary>
    ''' Motor codes 0, 8 and 9 are priced in the first If chain and codes 6, 7 and 5 in a second,
    ''' separate chain. Materials are grouped as 0/1/6, 4/5 and 7, and each group has its own
    ''' diameter bands. For example code 8 with material 5 and a 1.2 m wheel falls in the band above
    ''' 1.05 up to 1.8 and costs 288.
    ''' </summary>
    Function MotorCost(ByVal MotorChoice As Double, _
                           ByVal WheelDiameter As Double, _
                           ByVal Material As Double) As Double


        If MotorChoice = 0 Then
            MotorCost = 0
        ElseIf MotorChoice = 8 Then
            If Material = 0 Or Material = 1 Or Material = 6 Then
                If WheelDiameter >= Math.Round(0.5, 4) And WheelDiameter <= Math.Round(1.5, 4) Then
                    MotorCost = 249
                ElseIf WheelDiameter > Math.Round(1.5, 4) And WheelDiameter <= Math.Round(2.5, 4) Then
                    MotorCost = 288
                End If
            ElseIf Material = 5 Or Material = 4 Then
                If WheelDiameter >= Math.Round(0.5, 4) And WheelDiameter <= Math.Round(1.05, 4) Then
                    MotorCost = 249
                ElseIf WheelDiameter > Math.Round(1.05, 4) And WheelDiameter <= Math.Round(1.8, 4) Then
                    MotorCost = 288
                ElseIf WheelDiameter > Math.Round(1.8, 4) And WheelDiameter <= Math.Round(2.5, 4) Then
                    MotorCost = 375
                End If
            ElseIf Material = 7 Then
                If WheelDiameter >= Math.Round(0.5, 4) And WheelDiameter <= Math.Round(0.799, 4) Then
                    MotorCost = 249
                ElseIf WheelDiameter > Math.Round(0.799, 4) And WheelDiameter <= Math.Round(1.399, 4) Then
                    MotorCost = 288
                ElseIf WheelDiameter > Math.Round(1.399, 4) And WheelDiameter <= Math.Round(2.5, 4) Then
                    MotorCost = 375
                End If
            End If
        ElseIf MotorChoice = 9 Then
            If Material = 0 Or Material = 1 Or Material = 6 Then
                If WheelDiameter >= Math.Round(0.5, 4) And WheelDiameter <= Math.Round(1.5, 4) Then
                    MotorCost = 254
                ElseIf WheelDiameter > Math.Round(1.5, 4) And WheelDiameter <= Math.Round(2.5, 4) Then
                    MotorCost = 314
                End If
            ElseIf Material = 5 Or Material = 4 Then
                If WheelDiameter >= Math.Round(0.5, 4) And WheelDiameter <= Math.Round(1.05, 4) Then
                    MotorCost = 254
                ElseIf WheelDiameter > Math.Round(1.05, 4) And WheelDiameter <= Math.Round(1.8, 4) Then
                    MotorCost = 314
                ElseIf WheelDiameter > Math.Round(1.8, 4) And WheelDiameter <= Math.Round(2.5, 4) Then
                    MotorCost = 400
                End If
            ElseIf Material = 7 Then
                If WheelDiameter >= Math.Round(0.5, 4) And WheelDiameter <= Math.Round(0.799, 4) Then
                    MotorCost = 254
                ElseIf WheelDiameter > Math.Round(0.799, 4) And WheelDiameter <= Math.Round(1.399, 4) Then
                    MotorCost = 314
                ElseIf WheelDiameter > Math.Round(1.399, 4) And WheelDiameter <= Math.Round(2.5, 4) Then
                    MotorCost = 400
                End If
            End If
        End If
        'alternative motors
        'Serie"S"	0,33	kW	-->	4-arms	22 bar	                                                         - Steel (CINI)
        'Serie"S"	0,18	kW	-->	3-arms	36 bar	Steel (CINI) / Stainless Steel / Aluminium
        '1410	rpm	    -->	4P	3 phases	230/400 V

        'rimega
        '830	    rpm	-->	4P	3 phases	230/400 V
        '1650	    rpm	-->	2P	3 phases	230/400 V
        If MotorChoice = 6 Then ' RIMEGA 0.18
            ' Codes 6 and 7 scale linearly with the diameter in millimetres. Code 6 with material
            ' 0 and a 1.0 m wheel gives 55 + 0.03 * 1000 = 85.
            If Material = 0 Or Material = 1 Or Material = 6 Then
                MotorCost = 55 + 0.03 * (WheelDiameter * 1000)
            ElseIf Material = 5 Or Material = 7 Or Material = 4 Then
                MotorCost = 67.5 + 0.035 * (WheelDiameter * 1000)
            End If

        ElseIf MotorChoice = 7 Then ' RIMEGA	0.12
            If Material = 0 Or Material = 1 Or Material = 6 Then
                MotorCost = 26.667 + 0.0667 * (WheelDiameter * 1000)
            ElseIf Material = 5 Or Material = 7 Or Material = 4 Then
                MotorCost = 38.33 + 0.0833 * (WheelDiameter * 1000)
            End If

        ElseIf MotorChoice = 5 Then
            'TITAN 0.33

            If Material = 0 Or Material = 1 Or Material = 6 Then
                ' Code 5 is priced only for materials 0, 1 and 6 and for diameters from 0.5 up to
                ' but not including 1.2. Any other material or diameter returns 0.
                If WheelDiameter >= Math.Round(0.5, 4) And WheelDiameter < Math.Round(0.7, 4) Then
                    MotorCost = 75.6
                ElseIf WheelDiameter >= Math.Round(0.7, 4) And WheelDiameter < Math.Round(0.9, 4) Then
                    MotorCost = 77.8
                ElseIf WheelDiameter >= Math.Round(0.9, 4) And WheelDiameter < Math.Round(1, 4) Then
                    MotorCost = 78.4
                ElseIf WheelDiameter >= Math.Round(1, 4) And WheelDiameter < Math.Round(1.1, 4) Then
                    MotorCost = 94.7
                ElseIf WheelDiameter >= Math.Round(1.1, 4) And WheelDiameter < Math.Round(1.2, 4) Then
                    MotorCost = 96.2
                End If
            End If

        End If

    End Function

    ''' <summary>
    ''' Estimates the belt length in millimetres around the wheel and the motor pulley, then applies
    ''' a per-metre rate for belt choice 1 or 2. Any other choice returns 0, although the geometry
    ''' is still evaluated.
    ''' </summary>
    Function BeltCost(ByVal BeltChoice As Double, _
                          ByVal WheelDiameter As Double, _
                          ByVal CasingHeight As Double, _
                          ByVal CasingWidth As Double) As Double



        Dim WD As Double


        Dim H As Double
        Dim W As Double
        Dim MotorLength As Double
        Dim MotorHeight As Double
        Dim RenforcementHeight As Double
        Dim RenforcementWidth As Double


        Dim a As Double
        Dim b As Double
        Dim Alpha As Double
        Dim Rodata As Double


        WD = Round(1000 * WheelDiameter, 0)
        H = Round(1000 * CasingHeight, 0)
        W = Round(1000 * CasingWidth, 0)


        MotorLength = 9.5
        ' A wheel from 500 to 1500 mm uses the smaller pulley and reinforcement sizes. Any other
        ' size, including wheels below 500 mm, uses the larger set.
        If WD >= Round(500, 0) And WD <= Round(1500, 0) Then
            MotorHeight = 67
            RenforcementHeight = 96.5
            RenforcementWidth = 125
        Else
            MotorHeight = 80
            RenforcementHeight = 150
            RenforcementWidth = 150
        End If


        ' b is the distance from the casing centre to a point set in from the corner by the
        ' reinforcement sizes. a follows from similar triangles: with R = (WD + MotorLength) / 2
        ' and r = (MotorHeight + MotorLength) / 2, a / (a + b) = r / R, so a = b / (R / r - 1).
        ' For a 1000 mm wheel, R / r is 1009.5 / 76.5, about 13.2.
        b = Sqrt((H / 2 - RenforcementWidth) ^ 2 + (W / 2 - RenforcementHeight) ^ 2)
        a = b / (((WD / 2 + MotorLength / 2) / (MotorHeight / 2 + MotorLength / 2)) - 1)
        ' Alpha is Acos(r / a) converted to degrees. Math.Acos returns NaN when r / a exceeds 1,
        ' and that NaN carries through to the cost.
        Alpha = 180 * (Acos((MotorHeight + MotorLength) / 2 / a) _
                                   / _
           3.14159265358979)


        ' The length adds three parts: the wheel arc over 360 - 2 * Alpha degrees, the pulley arc
        ' over 2 * Alpha degrees, and two straight spans. Each span is the difference of the
        ' tangent lengths measured from the points at distances a + b and a.
        Rodata = ((360 - 2 * Alpha) / 360) * (Math.PI * (WD + MotorLength)) + _
                                   ((2 * Alpha) / 360) * Math.PI * (MotorHeight + MotorLength) + _
                                   2 * (((a + b) ^ 2 - ((WD + MotorLength) / 2) ^ 2) ^ 0.5 - _
                                   (a ^ 2 - ((MotorHeight + MotorLength) / 2) ^ 2) ^ 0.5)

        If BeltChoice = 1 Then
            BeltCost = (2.12 * Rodata) / 1000
        ElseIf BeltChoice = 2 Then
            BeltCost = 9.64 * Rodata / 1000
        Else : BeltCost = 0
        End If


    End Function

    ' 'Rotation Detector cost
    Function RotatDetectCost(ByVal DetectorCHoice As Double, ByVal motorChoice As Double) As Double

        ' Motors 8 and 9 never add a detector. For motors 0, 5, 6 and 7, any detector choice other
        ' than 0 costs 13.6.
        If motorChoice = 8 Or motorChoice = 9 Then
            RotatDetectCost = 0
        ElseIf motorChoice = 0 Or motorChoice = 6 Or motorChoice = 7 Or motorChoice = 5 Then
            If DetectorCHoice = 0 Then
                RotatDetectCost = 0
            Else
                RotatDetectCost = 13.6
            End If
            ' 'PROXY SWITCH +24VDC OUTPUT-EO 98mm PROBE (rimega i titan ) #3022a41G05	0,00	13,60

        Else : RotatDetectCost = 0
        End If

    End Function


    Function SealCost(ByVal SealChoice As Double, ByVal WheelDiameter As Double) As Double

        ' Seal choice 0 is not free. A 1.0 m wheel costs 1.93 * (2π + 2), about 15.99, while
        ' choice 1 costs 10π + 12.5 + 0.86, about 44.78.
        If SealChoice = 0 Then
            SealCost = 1.93 * (2 * Math.PI * WheelDiameter + 2 * WheelDiameter)

        ElseIf SealChoice = 1 Then
            SealCost = 10 * Math.PI * WheelDiameter + 12.5 * WheelDiameter + 0.86

        Else : SealCost = 0
        End If

    End Function
    ' 'PurgeSector


    Function PurgeSectorCost(ByVal WheelDiameter As Double, ByVal PurgeSectorChoice As Double) As Double
        ' Any nonzero choice is priced by the quadratic in the diameter, so a 1.0 m wheel gives
        ' 0.6 + 0.9 + 3.5 = 5.0.
        If PurgeSectorChoice = 0 Then
            PurgeSectorCost = 0
        Else
            PurgeSectorCost = 0.6 * WheelDiameter ^ 2 + 0.9 * WheelDiameter + 3.5
        End If


    End Function

End Module
