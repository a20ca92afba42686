Module Error_Code

    Sub ErrorCodePrice(ByVal Vin() As Double, ByVal Vout() As Double)

        Dim errCode As Double


        Dim Dout As Double
        Dim Dout_mini As Double
        Dim DoutReturn As Double
        Dim Material As Double
        Dim OptionCode As Double
        Dim WheelOrientation As Double
        Dim GasPhase As Double

        ' The price input uses its own Vin layout, with index meanings different from
        ' Get_RotorCalc.
        Dout = Vin(2)

        GasPhase = Vin(10)
        DoutReturn = Vout(26)
        Dout_mini = Vout(27)
        WheelOrientation = Vin(19)
        Material = Vin(10)
        OptionCode = Vin(13)
        Dim kontroll As Boolean

        'ERROR 1001

        If GasPhase = 5 Or GasPhase = 6 Or GasPhase = 7 Then


            ' For types 5, 6 and 7, a Dout from 0.5 to 1.1 needs both Vout(26) and Vout(27) to be
            ' at least Dout + 0.1. For example, Dout 0.8 needs 0.9. A Dout outside 0.5 to 2.5
            ' leaves kontroll False.
            If Dout >= Math.Round(0.5, 4) And Dout <= Math.Round(1.1, 4) Then


                If DoutReturn >= Dout + 0.1 And Dout_mini >= Dout + 0.1 Then
                    kontroll = True
                Else
                    kontroll = False

                End If


            ElseIf Dout > Math.Round(1.1, 4) And _
                     Dout <= Math.Round(2.5, 4) Then

                kontroll = True
            End If
        Else
            kontroll = True

        End If
        ' Later rules overwrite 1001, so only the last matching code is returned.
        If Not kontroll = True Then
            errCode = 1001
        End If

        'ERROR 1001


        'ERROR 1002

        If Dout >= 0.5 And Dout <= 1.8 And WheelOrientation = 1 And (Material = 8 Or Material = 9) And OptionCode = 1 Then
            errCode = 1002
        ElseIf Dout > 1.8 And Dout <= 2.5 And WheelOrientation = 1 Then
            errCode = 1003
        End If

        'error 1002


        If Dout >= 1.2 And Material = 7 Then

            ' 1004 replaces 1002 or 1003 when both apply.
            errCode = 1004

        End If

        '1004 

        Vout(0) = errCode


    End Sub

End Module
