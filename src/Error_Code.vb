''' <summary>
''' Writes a warning code to Vout(0) from Vin and from results already in Vout, and changes nothing
''' when Vout(0) already holds 51. It derives supply and return relative humidity with
''' Mollier_Calculation and a flow-weighted mixed temperature. It then checks temperature, paired
''' differences, humidity, Dout, and material against thickness, in a fixed order. Vout must already
''' hold indices 2, 6, 22, 26, 30, 42 and 43.
''' </summary>
Module Error_Code

    Sub ErrorCode(ByVal Vin() As Double, ByVal Vout() As Double)

        Dim errCode As Integer
        Dim HRin_Supply As Double
        Dim HRin_Return As Double

        ' An HR above 1 means the moisture is beyond saturation at that temperature, and it drives
        ' codes 1305 and 1306.
        Mollier_Calculation(Vin(3), Vin(16), Vin(4), HRin_Supply)
        Mollier_Calculation(Vin(7), Vin(16), Vin(8), HRin_Return)

        Dim Dout As Double
        Dim MixedTemp As Double

        ' Vin(3) is weighted by Vin(1) and Vin(7) by Vin(5), so -10 with weight 3 and 20 with
        ' weight 1 gives -2.5.
        MixedTemp = (Vin(3) * Vin(1) + Vin(7) * Vin(5)) / (Vin(1) + Vin(5))
        ' In the Vin(18) = 5 check below, And binds before Or, so any Dout under 0.2 sets 1307
        ' whatever the type.
        Dout = Vin(10)
        If Vout(0) = 51 Then

        Else


            ' Each check below overwrites errCode, so only the last matching code reaches
            ' Vout(0). errCode starts at 0, which means no warning.
            If MixedTemp < 0 And Vout(30) > 0 Then

                'warning 
                errCode = 1301
            ElseIf Vout(30) > 0 Then

                'warning 
                errCode = 1302
            End If


            ' The limit is 250 when Vin(10) exceeds 1.6 and 300 otherwise, so with Vin(10) at 1.5
            ' a difference of 260 passes both branches and reaches the 50 check instead.
            If Math.Round(Vin(10), 4) > Math.Round(1.6, 4) And (Math.Abs(Vout(42) - Vout(2)) >= 250 Or Math.Abs(Vout(22) - Vout(2)) >= 250 Or Math.Abs(Vout(43) - Vout(6)) >= 250 Or Math.Abs(Vout(26) - Vout(6)) >= 250) Then

                'warning 
                ' limits 
                errCode = 1308
            ElseIf Math.Round(Vin(10), 4) <= Math.Round(1.6, 4) And (Math.Abs(Vout(42) - Vout(2)) >= 300 Or Math.Abs(Vout(22) - Vout(2)) >= 300 Or Math.Abs(Vout(43) - Vout(6)) >= 300 Or Math.Abs(Vout(26) - Vout(6)) >= 300) Then

                'warning 
                ' d p limits 
                errCode = 1303

            Else

                If Math.Abs(Vout(42) - Vout(2)) <= 50 Or Math.Abs(Vout(22) - Vout(2)) <= 50 Or Math.Abs(Vout(43) - Vout(6)) <= 50 Or Math.Abs(Vout(26) - Vout(6)) <= 50 Then

                    'warning 
                    ' limits 
                    errCode = 1304
                End If
            End If


            'warning 
            If HRin_Supply > 1 Then

                errCode = 1305
            End If


            If HRin_Return > 1 Then

                'warning 
                errCode = 1306
            End If

            ' Types other than Vin(18) = 5 must keep Dout between 0.5 and 2.5.
            If (Dout < Math.Round(0.5, 3) Or Dout > Math.Round(2.5, 3)) And Not (Vin(18) = 5) Then
                'warning 
                errCode = 1307
            End If


            'warning 

            If Dout < Math.Round(0.2, 3) Or Dout > Math.Round(0.5, 3) And (Vin(18) = 5) Then
                'warning 
                errCode = 1307
            End If


            Dim MatChoice As Double
            Dim ThicknessCode As Double


            MatChoice = Vin(9)
            ThicknessCode = Vin(12)


            ThicknessCode = Math.Round(ThicknessCode, 4)

            ' Materials 0, 1 and 6 accept thicknesses 0.0014 to 0.0025, and materials 4, 5 and 7
            ' accept the same list without 0.0014, so material 5 at 0.0014 gets 1307.
            If Not ((MatChoice = 0 Or MatChoice = 1 Or MatChoice = 6) And (ThicknessCode = 0.0014 Or ThicknessCode = 0.0016 Or ThicknessCode = 0.0018 Or ThicknessCode = 0.002 Or ThicknessCode = 0.0022 Or ThicknessCode = 0.0025)) AndAlso Not ((MatChoice = 5 Or MatChoice = 7 Or MatChoice = 4) And (ThicknessCode = 0.0016 Or ThicknessCode = 0.0018 Or ThicknessCode = 0.002 Or ThicknessCode = 0.0022 Or ThicknessCode = 0.0025)) Then
                'warning 
                errCode = 1307
            End If

            Vout(0) = errCode
        End If
    End Sub

End Module
