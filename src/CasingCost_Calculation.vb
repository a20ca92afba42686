''' <summary>
''' Derives two casing bar sizes and a casing height class from the input vector and stores them in
''' the output vector. Each bar is the given width or height, raised to at least Dout plus a
''' clearance. The larger bar minus that clearance is the casing length, and the length selects the
''' height class. Arrays are reference types, so writing into Vout changes the caller's array even
''' though it is passed ByVal.
''' </summary>
Module CasingCost_Calculation
    ''' <summary>
    ''' Reads Vin(2) Dout, Vin(6) the casing choice, Vin(7) the width, Vin(8) the height and Vin(10)
    ''' the motor choice. It writes Vout(26) to Vout(28), so Vout needs at least 29 entries.
    ''' </summary>
    Sub CasingCostCalc(ByVal Vin() As Double, ByVal Vout() As Double)
        Dim _lWidth As Double 'CASING WIDTH
        Dim _lHeigth As Double 'CASING HEIGTH
        Dim _Hbar As Double
        Dim _Wbar As Double
        Dim CasingLengthVal As Double
        Dim Dout As Double
        Dim MotorChoice As Double
        Dim CasingLengthCorrected As Double
        Dim CasingHeigthCorrected As Double
        Dim CasingChoice As Double


        CasingChoice = Vin(6)

        Dout = Vin(2)
        _lWidth = Vin(7)
        _lHeigth = Vin(8)
        MotorChoice = Vin(10)


        ' Casing choices other than 0, 1 and 3, and motor choices outside 0 and 5 to 9, leave both
        ' bars and the length at 0.
        If CasingChoice = 0 Then
            _Hbar = 0
            _Wbar = 0
            CasingLengthVal = 0


        ElseIf CasingChoice = 1 Or CasingChoice = 3 Then
            ' Motors 0, 8 and 9 use a 0.05 clearance. For example, Dout 1.0 with width 1.2 and
            ' height 0.9 gives _Hbar 1.2 and raises _Wbar to 1.05, so the length is 1.15.
            If MotorChoice = 8 Or MotorChoice = 9 Or MotorChoice = 0 Then

                If _lWidth >= Math.Round(Dout + 0.05, 4) Then
                    _Hbar = _lWidth
                    If _lHeigth >= Math.Round(Dout + 0.05, 4) Then
                        _Wbar = _lHeigth
                    ElseIf _lHeigth < Math.Round(Dout + 0.05, 4) Then
                        _Wbar = Dout + 0.05
                    End If
                    If _Hbar > _Wbar Then
                        CasingLengthVal = _Hbar - 0.05
                    Else : CasingLengthVal = _Wbar - 0.05
                    End If

                ElseIf _lWidth < Math.Round(Dout + 0.05, 4) Then

                    _Hbar = Dout + 0.05
                    If _lHeigth >= Math.Round(Dout + 0.05, 4) Then
                        _Wbar = _lHeigth
                    ElseIf _lHeigth < Math.Round(Dout + 0.05, 4) Then
                        _Wbar = Dout + 0.05
                    End If
                    If _Hbar > _Wbar Then
                        CasingLengthVal = _Hbar - 0.05
                    Else : CasingLengthVal = _Wbar - 0.05

                    End If
                End If
            ElseIf MotorChoice = 5 Or MotorChoice = 6 Or MotorChoice = 7 Then
                ' Motors 5, 6 and 7 use a 0.1 clearance only when Dout is from 0.5 to 1.1. Outside
                ' that range they use 0.05 like the other motors.
                If Dout >= Math.Round(0.5, 4) And Dout <= Math.Round(1.1, 4) Then
                    If _lWidth >= Math.Round(Dout + 0.1, 4) Then
                        _Hbar = _lWidth
                        If _lHeigth >= Math.Round(Dout + 0.1, 4) Then
                            _Wbar = _lHeigth
                        ElseIf _lHeigth < Math.Round(Dout + 0.1, 4) Then
                            _Wbar = Dout + 0.1
                        End If
                        ' Comparing the raw width and height gives the same length as comparing
                        ' the bars. If the height was raised, the width already exceeds the raised
                        ' value.
                        If _lWidth > _lHeigth Then
                            CasingLengthVal = _lWidth - 0.1
                        Else
                            CasingLengthVal = _lHeigth - 0.1
                        End If

                    ElseIf _lWidth < Math.Round(Dout + 0.1, 4) Then
                        ' _Wbar is never below _Hbar here, so it gives the length.
                        _Hbar = Dout + 0.1
                        If _lHeigth >= Math.Round(Dout + 0.1, 4) Then
                            _Wbar = _lHeigth
                        ElseIf _lHeigth < Math.Round(Dout + 0.1, 4) Then
                            _Wbar = Dout + 0.1
                        End If
                        CasingLengthVal = _Wbar - 0.1
                    End If

                Else
                    If _lWidth >= Math.Round(Dout + 0.05, 4) Then
                        _Hbar = _lWidth
                        If _lHeigth >= Math.Round(Dout + 0.05, 4) Then
                            _Wbar = _lHeigth
                        ElseIf _lHeigth < Math.Round(Dout + 0.05, 4) Then
                            _Wbar = Dout + 0.05
                        End If
                        If _Hbar > _Wbar Then
                            CasingLengthVal = _Hbar - 0.05
                        Else : CasingLengthVal = _Wbar - 0.05
                        End If

                    ElseIf _lWidth < Math.Round(Dout + 0.05, 4) Then

                        ' Here too _Wbar is never below _Hbar.
                        _Hbar = Dout + 0.05
                        If _lHeigth >= Math.Round(Dout + 0.05, 4) Then
                            _Wbar = _lHeigth
                        ElseIf _lHeigth < Math.Round(Dout + 0.05, 4) Then
                            _Wbar = Dout + 0.05
                        End If
                        CasingLengthVal = _Wbar - 0.05

                    End If
                End If
            End If
        End If

        'This correction in case when CasingLengthVal  equal 0
        'around code hardwire but dont care
        If CasingLengthVal = 0 Then
            ' A zero length, from casing choice 0 or an unhandled code, falls back to Dout before
            ' the height class is chosen.
            CasingLengthCorrected = Math.Round(Dout, 3)
        Else : CasingLengthCorrected = Math.Round(CasingLengthVal, 3)
        End If

        ' Lengths from 0.5 to 1.1 get height 0.276, and all others, including lengths below 0.5,
        ' get 0.316. The 1.15 length in the example above therefore gets 0.316. A 1.0 by 1.0
        ' casing with Dout 1.0 gives length 1.0 and height 0.276.
        If CasingLengthCorrected >= Math.Round(0.5, 4) And CasingLengthCorrected <= Math.Round(1.1, 4) Then
            CasingHeigthCorrected = Math.Round(0.276, 3)
        Else : CasingHeigthCorrected = Math.Round(0.316, 3)
        End If
        'AND Directly Call the dimension as a Casing Height
        Vout(26) = _Hbar
        Vout(27) = _Wbar
        Vout(28) = CasingHeigthCorrected


    End Sub


End Module
