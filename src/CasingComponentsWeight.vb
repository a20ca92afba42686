Imports System.Math
''' <summary>
''' Returns the weight in kilograms of each optional casing component. Inputs are a numeric choice
''' code plus dimensions in metres. The functions are independent and share no state, so they can be
''' called in any order. Each one maps a choice to either a constant table by diameter band or a
''' formula. The belt weight first rebuilds a belt length in millimetres from the wheel, motor and
''' casing sizes. A choice or band that no branch matches leaves the function's Double result at its
''' default of 0.
''' </summary>
Module CasingComponentsWeight


    ''' <summary>
    ''' Weight in kg. Any diameter outside a choice's bands returns 0.
    ''' </summary>
    Function MotorWeight(ByVal MotorChoice As Double, _
                           ByVal WheelDiameter As Double, _
                           ByVal Material As Double) As Double


        ' Choice 0 returns 0 explicitly, and any code other than 0, 5, 6, 7, 8 or 9 matches no
        ' branch and also returns 0. Math.Round(x, 4) on these literals leaves each one unchanged,
        ' so every band compares against the plain value shown.
        If MotorChoice = 0 Then
            MotorWeight = 0
        ElseIf MotorChoice = 8 Then

            ' The upper step for motor 8 starts above 1.5 m, while motor 9 steps above 1.2 m.
            If WheelDiameter >= Math.Round(0.5, 4) And WheelDiameter <= Math.Round(1.5, 4) Then
                MotorWeight = 4.1
            ElseIf WheelDiameter > Math.Round(1.5, 4) And WheelDiameter <= Math.Round(2.5, 4) Then
                MotorWeight = 6.2
            End If
        ElseIf MotorChoice = 9 Then
            ' Exactly 1.2 still falls in the lower band and gives 4.2, while 1.3 gives 6.2, the
            ' same upper weight as motor 8.
            If WheelDiameter >= Math.Round(0.5, 4) And WheelDiameter <= Math.Round(1.2, 4) Then
                MotorWeight = 4.2
            ElseIf WheelDiameter > Math.Round(1.2, 4) And WheelDiameter <= Math.Round(2.5, 4) Then
                MotorWeight = 6.2
            End If

        ElseIf MotorChoice = 6 Then ' RIMEGA	0.18
            ' Bands are half-open, including their lower bound, except the last, which also
            ' includes 2.5. For example, D = 0.7 gives 5, not 3. Adjacent bands often share a
            ' weight, so the result steps 3, 5, 6, 8, 10 and 15 kg, with the steps at 0.7, 0.9,
            ' 1.1, 1.9 and 2.4.
            If WheelDiameter >= Math.Round(0.5, 4) And WheelDiameter < Math.Round(0.7, 4) Then
                MotorWeight = 3
            ElseIf WheelDiameter >= Math.Round(0.7, 4) And WheelDiameter < Math.Round(0.8, 4) Then
                MotorWeight = 5
            ElseIf WheelDiameter >= Math.Round(0.8, 4) And WheelDiameter < Math.Round(0.9, 4) Then
                MotorWeight = 5
            ElseIf WheelDiameter >= Math.Round(0.9, 4) And WheelDiameter < Math.Round(1, 4) Then
                MotorWeight = 6
            ElseIf WheelDiameter >= Math.Round(1, 4) And WheelDiameter < Math.Round(1.1, 4) Then
                MotorWeight = 6
            ElseIf WheelDiameter >= Math.Round(1.1, 4) And WheelDiameter < Math.Round(1.2, 4) Then
                MotorWeight = 8
            ElseIf WheelDiameter >= Math.Round(1.2, 4) And WheelDiameter < Math.Round(1.3, 4) Then
                MotorWeight = 8
            ElseIf WheelDiameter >= Math.Round(1.3, 4) And WheelDiameter < Math.Round(1.6, 4) Then
                MotorWeight = 8
            ElseIf WheelDiameter >= Math.Round(1.6, 4) And WheelDiameter < Math.Round(1.7, 4) Then
                MotorWeight = 8
            ElseIf WheelDiameter >= Math.Round(1.7, 4) And WheelDiameter < Math.Round(1.9, 4) Then
                MotorWeight = 8
            ElseIf WheelDiameter >= Math.Round(1.9, 4) And WheelDiameter < Math.Round(2.1, 4) Then
                MotorWeight = 10
            ElseIf WheelDiameter >= Math.Round(2.1, 4) And WheelDiameter < Math.Round(2.2, 4) Then
                MotorWeight = 10
            ElseIf WheelDiameter >= Math.Round(2.2, 4) And WheelDiameter < Math.Round(2.4, 4) Then
                MotorWeight = 10
            ElseIf WheelDiameter >= Math.Round(2.4, 4) And WheelDiameter <= Math.Round(2.5, 4) Then
                MotorWeight = 15


            End If

        ElseIf MotorChoice = 7 Then ' RIMEGA	0.12
            ' Choice 7 stops below 1.2, so any larger wheel returns 0. Its steps are 3 up to 0.7,
            ' 5 up to 1.0, and 8 up to 1.2.
            If WheelDiameter >= Math.Round(0.5, 4) And WheelDiameter < Math.Round(0.7, 4) Then
                MotorWeight = 3
            ElseIf WheelDiameter >= Math.Round(0.7, 4) And WheelDiameter < Math.Round(0.8, 4) Then
                MotorWeight = 5
            ElseIf WheelDiameter >= Math.Round(0.8, 4) And WheelDiameter < Math.Round(0.9, 4) Then
                MotorWeight = 5
            ElseIf WheelDiameter >= Math.Round(0.9, 4) And WheelDiameter < Math.Round(1, 4) Then
                MotorWeight = 5
            ElseIf WheelDiameter >= Math.Round(1, 4) And WheelDiameter < Math.Round(1.1, 4) Then
                MotorWeight = 8
            ElseIf WheelDiameter >= Math.Round(1.1, 4) And WheelDiameter < Math.Round(1.2, 4) Then
                MotorWeight = 8
            End If
        ElseIf MotorChoice = 5 Then
            'TITAN 0.33
            If WheelDiameter >= Math.Round(0.5, 4) And WheelDiameter < Math.Round(0.7, 4) Then
                MotorWeight = 4
            ElseIf WheelDiameter >= Math.Round(0.7, 4) And WheelDiameter < Math.Round(0.9, 4) Then
                MotorWeight = 4
            ElseIf WheelDiameter >= Math.Round(0.9, 4) And WheelDiameter < Math.Round(1, 4) Then
                MotorWeight = 5
            ElseIf WheelDiameter >= Math.Round(1, 4) And WheelDiameter < Math.Round(1.1, 4) Then
                MotorWeight = 5
            ElseIf WheelDiameter >= Math.Round(1.1, 4) And WheelDiameter < Math.Round(1.2, 4) Then
                MotorWeight = 5
            End If
        End If

    End Function

    ''' <summary>
    ''' Uses the same belt-length geometry as BeltCost, so both must change together.
    ''' </summary>
    Function BeltWeight(ByVal BeltChoice As Double, _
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


        ' All geometry below works in whole millimetres. For example, 0.75 m becomes 750.
        WD = Round(1000 * WheelDiameter, 0)
        H = Round(1000 * CasingHeight, 0)
        W = Round(1000 * CasingWidth, 0)


        ' The 9.5 offset is added to both the wheel diameter and the motor height wherever they
        ' enter the length formula.
        MotorLength = 9.5
        ' Only wheels from 500 to 1500 mm get the smaller motor and reinforcement sizes. Any other
        ' diameter, including one below 500, gets the larger set.
        If WD >= Round(500, 0) And WD <= Round(1500, 0) Then
            MotorHeight = 67
            RenforcementHeight = 96.5
            RenforcementWidth = 125
        Else
            MotorHeight = 80
            RenforcementHeight = 150
            RenforcementWidth = 150
        End If

        ' b joins, by Pythagoras, half the height less RenforcementWidth and half the width less
        ' RenforcementHeight.
        b = Sqrt((H / 2 - RenforcementWidth) ^ 2 + (W / 2 - RenforcementHeight) ^ 2)
        ' a comes from b and the ratio of the offset wheel size to the offset motor size. A larger
        ' wheel relative to the motor makes a smaller a.
        a = b / (((WD / 2 + MotorLength / 2) / (MotorHeight / 2 + MotorLength / 2)) - 1)
        ' Math.Acos gives radians, and dividing by π and multiplying by 180 turns Alpha into
        ' degrees. If the ratio passed in exceeds 1, Acos returns NaN, and the NaN carries through
        ' to the weight.
        Alpha = 180 * (Acos((MotorHeight + MotorLength) / 2 / a) _
                                   / _
           3.14159265358979)


        ' The length adds the wheel arc over 360 − 2·Alpha degrees and the motor arc over 2·Alpha
        ' degrees. It then adds two straight runs, each the tangent length √(d² − r²) from
        ' distance a + b at the wheel less that from distance a at the motor.
        Rodata = ((360 - 2 * Alpha) / 360) * (Math.PI * (WD + MotorLength)) + _
                                   ((2 * Alpha) / 360) * Math.PI * (MotorHeight + MotorLength) + _
                                   2 * (((a + b) ^ 2 - ((WD + MotorLength) / 2) ^ 2) ^ 0.5 - _
                                   (a ^ 2 - ((MotorHeight + MotorLength) / 2) ^ 2) ^ 0.5)

        ' kg per metre of belt. For example, 3419 mm at choice 1 gives 0.26 kg. Other choices
        ' return 0.
        If BeltChoice = 1 Then
            BeltWeight = (0.076 * Rodata) / 1000
        ElseIf BeltChoice = 2 Then
            BeltWeight = 0.077 * Rodata / 1000
        Else : BeltWeight = 0
        End If

    End Function


    ''' <summary>
    ''' Both formulas grow linearly with the diameter in metres. Choice 1 at D = 1 gives 0.15π +
    ''' 0.15 + 0.5 ≈ 1.12 kg, and codes other than 0 and 1 give 0.
    ''' </summary>
    Function SealWeight(ByVal SealChoice As Double, ByVal WheelDiameter As Double) As Double

        ' Choice 0 still has weight, 0.059 kg per metre over 2πD + 2D. For example, D = 1 gives
        ' 0.49 kg.
        If SealChoice = 0 Then
            SealWeight = 0.059 * (2 * Math.PI * WheelDiameter + 2 * WheelDiameter)

        ElseIf SealChoice = 1 Then
            ' The last two terms add a fixed 0.5 kg.
            SealWeight = 0.15 * Math.PI * WheelDiameter + 0.15 * WheelDiameter + 0.1 + 0.4

        Else : SealWeight = 0
        End If

    End Function

    ''' <summary>
    ''' Only DetectorCHoice 1 adds weight, while RotatDetectCost charges any non-zero choice. Motor
    ''' choices 8 and 9 always give 0.
    ''' </summary>
    Function RotatDetectWeight(ByVal DetectorCHoice As Double, ByVal motorChoice As Double) As Double
        If motorChoice = 8 Or motorChoice = 9 Then
            RotatDetectWeight = 0
        ElseIf motorChoice = 0 Or motorChoice = 6 Or motorChoice = 7 Or motorChoice = 5 Then
            ' A DetectorCHoice other than 0 or 1 matches neither branch, so the function returns
            ' the default 0.
            If DetectorCHoice = 1 Then
                RotatDetectWeight = 0.12
            ElseIf DetectorCHoice = 0 Then
                RotatDetectWeight = 0
            End If
        Else : RotatDetectWeight = 0
        End If


    End Function

    ''' <summary>
    ''' Weight grows quadratically with the diameter. For example, D = 2 gives 0.4 + 1.6 + 0.075 =
    ''' 2.075 kg.
    ''' </summary>
    Function PurgeSectorWeight(ByVal WheelDiameter As Double, ByVal PurgeSectorChoice As Double) As Double

        ' Any non-zero choice adds weight. For example, D = 1 gives 0.1 + 0.8 + 0.075 = 0.975 kg.
        If PurgeSectorChoice = 0 Then
            PurgeSectorWeight = 0
        Else : PurgeSectorWeight = 0.1 * WheelDiameter ^ 2 + 0.8 * WheelDiameter + 0.075
        End If

    End Function

End Module
