''' <summary>
''' Writes a price-stage error code to Vout(0) from Dout Vin(2), motor Vin(10), belt Vin(13), seals
''' Vin(19) and the casing sizes in Vout(26) and Vout(27), so UnitCostCalc must fill Vout first, as
''' Get_WheelPrice does. The checks run in the order 1001, then 1002 or 1003, then 1004, and each
''' later match replaces the earlier one. When nothing matches, the code stays 0.
''' </summary>
Module Error_Code_Price

    Sub ErrorCodePrice(ByVal Vin() As Double, ByVal Vout() As Double)

        Dim errCode As Double


        Dim Dout As Double
        Dim CasingLength As Double
        Dim CasingHeight As Double
        Dim BeltCode As Double
        Dim SealsCode As Double
        Dim MotorChoice As Double

        Dout = Vin(2)

        MotorChoice = Vin(10)
        CasingHeight = Vout(26)
        CasingLength = Vout(27)
        SealsCode = Vin(19)
        BeltCode = Vin(13)
        ' kontroll starts False, and motors other than 5, 6 and 7 set it True without any size
        ' check.
        Dim kontroll As Boolean

        'ERROR 1001

        If MotorChoice = 5 Or MotorChoice = 6 Or MotorChoice = 7 Then


            ' For motors 5, 6 and 7, a Dout from 0.5 to 1.1 needs both Vout(26) and Vout(27) to be
            ' at least Dout + 0.1. For example, Dout 0.8 needs 0.9. A Dout outside 0.5 to 2.5
            ' leaves kontroll False.
            If Dout >= Math.Round(0.5, 4) And Dout <= Math.Round(1.1, 4) Then


                If CasingHeight >= Dout + 0.1 And CasingLength >= Dout + 0.1 Then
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
        If Not kontroll = True Then
            errCode = 1001
        End If

        'ERROR 1001


        'ERROR 1002

        If Dout >= 0.5 And Dout <= 1.8 And SealsCode = 1 And (MotorChoice = 8 Or MotorChoice = 9) And BeltCode = 1 Then
            ' 1002 needs seals 1, belt 1 and motor 8 or 9, while 1003 needs only seals 1 with Dout
            ' above 1.8.
            errCode = 1002
        ElseIf Dout > 1.8 And Dout <= 2.5 And SealsCode = 1 Then
            errCode = 1003
        End If

        'error 1002


        If Dout >= 1.2 And MotorChoice = 7 Then

            ' Motor 7 with Dout 2.0 and seals 1 first gets 1003, and this check then replaces it
            ' with 1004.
            errCode = 1004

        End If

        '1004 

        Vout(0) = errCode


    End Sub

End Module
