Module Labour_Time
    ' Hours of labour for one wheel and its casing; the callers price them at 6.58 an hour. D is
    ' the wheel diameter in metres.

    Function AssemblyCasingTime(ByVal D As Double) As Double
        ' 1 h to set up, plus 1.5 h a metre of diameter.
        Return 1 + 1.5 * D
    End Function

    Function CutSpokesTime(ByVal D As Double) As Double
        Dim Spokes As Double
        ' WheelCostCalc's separator bands: 8 spokes below 1.5 m, 16 from 1.5 m.
        If D < 1.5 Then
            Spokes = 8
        Else
            Spokes = 16
        End If
        ' 0.05 h a spoke, plus 0.1 h a metre of spoke (D / 2 long).
        Return Spokes * (0.05 + 0.1 * D / 2)
    End Function

    ''' <summary>
    ''' Winding the matrix: the wound strip length in m (WheelCostCalc's ChMatrAreaVax) at a fixed
    ''' winding speed. ChannRadius is the hub (m), b and ChannThick the channel height
    ''' and foil thickness (m).
    ''' </summary>
    Function SpinningTime(ByVal D As Double, ByVal ChannRadius As Double, _
                          ByVal b As Double, ByVal ChannThick As Double) As Double
        Dim StripLength As Double
        StripLength = (Math.PI / 4) * ((D - 0.006) ^ 2 - ChannRadius ^ 2) / (b + 2 * ChannThick)
        ' 300 m of strip wound an hour.
        Return StripLength / 300
    End Function

    Function WeldingTime(ByVal D As Double) As Double
        ' 0.25 h, plus 0.5 h a metre of diameter.
        Return 0.25 + 0.5 * D
    End Function

    Function AssemblyWheelTime(ByVal D As Double) As Double
        ' 0.5 h, plus 1 h a metre of diameter.
        Return 0.5 + 1 * D
    End Function

    Function PackingWheelTime(ByVal D As Double) As Double
        ' 0.25 h, plus 0.25 h a metre of diameter.
        Return 0.25 + 0.25 * D
    End Function

End Module
