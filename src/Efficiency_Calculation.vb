''' <summary>
''' Computes how two air streams exchange heat and moisture through a matrix: Efficiency reads the
''' input vector Vin, with D1 = Vin(9) and A1 = Vin(12) selecting fitted correlations, and fills
''' Vout with outlet temperatures, humidities, their ratios and enthalpy figures. Geometry and
''' matrix data come first from Geometry_Characteristics and Rotor_Characteristics, moisture
''' coefficients are picked per D1, then property temperatures are iterated until the outlet
''' temperatures from the effectiveness settle. A D1-specific block compares outlet humidity with
''' saturation from Mollier_Intern and walks outlet temperatures until the enthalpy balance lies
''' within ±100. Every non-converging loop sets Vout(0) to 51 and leaves early; ReturnZero guards
''' the humidity-ratio divisions.
''' </summary>
Module Efficiency_Calculation
    '*************************************************************
    '*                                                           *
    '*                     EFFICIENCY BLOCK                      *
    '*************************************************************
    Function ReturnZero(ByVal nb As Double, ByVal nb1 As Double) As Double
        ' Guarded division: returns nb / nb1, or 0 when the divisor is exactly 0. Efficiency
        ' passes humidity differences here, so equal inlet humidities give ratios of 0 instead of
        ' a non-finite value; for example ReturnZero(0.002, 0.004) gives 0.5 and ReturnZero(0.002,
        ' 0) gives 0.
        If nb1 = 0 Then
            ReturnZero = 0
        Else
            ReturnZero = nb / nb1
        End If
    End Function
    ''' <summary>
    ''' Vin is read by index, and Vin(11) may be overwritten with a default; the caller sees that
    ''' change because array elements are shared, not copied, under ByVal. Vout is both read
    ''' (Vout(23) and Vout(27) for D1 = 6, as left by the caller) and written, and indices not
    ''' assigned below keep their previous content. On success Vout(0) is left untouched; the only
    ''' value this routine writes there is 51, on failure.
    ''' </summary>
    Sub Efficiency(ByVal Vin() As Double, ByVal Vout() As Double)
        ' Locals start at 0, or False for associaxial, and several results lean on that: Rw2 is
        ' never assigned for D1 0 and 1 and stays 0, deltahsep stays 0 on every path without
        ' condensation so Vout(30) ends as 0, and effHmin and effHmin2 stay 0 when the humidity
        ' difference lies outside ±0.002, so effHc stands unless it is negative.
        Dim A1 As Double, D1 As Double
        Dim iter As Long
        Dim b As Double, perimetre As Double, Dh As Double, frictionFactor As Double, Nu As Double, geometryFactor As Double, subformArea As Double
        Dim HeatAreaCore As Double, HeatAreaBypass As Double, grossArea1 As Double, grossArea2 As Double, faceArea1 As Double, faceArea2 As Double
        Dim channels1 As Double, channels2 As Double, yr As Double, matrixMass As Double, solidArea As Double
        Dim speed As Double, tConv As Double, tin1 As Double, tin2 As Double
        Dim deltatemp As Double, tOut1 As Double, tOut2 As Double, tfGap1 As Double, tfGap2 As Double, uOut1 As Double, uOut2 As Double
        Dim hc01 As Double, hc02 As Double, NtuBypass1 As Double, NtuCore1 As Double, NtuTotal As Double
        Dim effT As Double, effH As Double, ratioH As Double
        Dim associaxial As Boolean
        Dim psat1 As Double, xtin1 As Double, tinA As Double, RHin1 As Double
        Dim pw1 As Double, KD3 As Double, pw2 As Double, Rw2 As Double
        Dim psat_In As Double, tMean As Double, xMean As Double, phi_In As Double
        Dim densaria11 As Double, densaria21 As Double, Ma11 As Double, Ma21 As Double, mb01 As Double
        Dim MposIn As Double, pwSIN As Double, MposOut As Double, mpMax As Double, pwMax As Double, KD2 As Double
        Dim xnO As Double, xpO As Double, xpA As Double, xnA As Double
        Dim Ma1p As Double, Ma2p As Double, OkA1 As Double, OkA2 As Double, deltahsep As Double
        Dim airDensity As Double, phiOut As Double, temp_sat As Double, x_sat As Double
        Dim phiOut2 As Double, temp_sat2 As Double, x_sat2 As Double
        Dim tac1p As Double, tac2p As Double, TU1p As Double, TU2p As Double, pat As Double
        Dim entalpiaINcomp1 As Double, entalpiaINcomp2 As Double, entalpiaOUTcomp1 As Double, entalpiaOUTcomp2 As Double
        Dim xdeltah00 As Double, xdeltah20 As Double, xdeltah0 As Double, U02 As Double, deltaH As Double
        Dim TAC1 As Double, TAC2 As Double, deltah2 As Double, rifraz1 As Double, rifraz2 As Double
        Dim NtuCore0 As Double, NtuBypass0 As Double, Qtot As Double, hmin As Double, hmax As Double, CThermal2 As Double, RIF_hmin As Double
        Dim ma_min As Double, ma_max As Double, Rw2_1 As Double, sperk As Double, phiNum As Double, Hratio As Double
        Dim deltaX As Double, deltaTin As Double, effC1 As Double, effS As Double, NtuM As Double, crM As Double
        Dim NtuM2 As Double, sperkM As Double, Rw2M As Double, effP As Double, effHc As Double
        Dim corrF As Double, lambdaW As Double, sqrtW As Double, deltaEff As Double, kWall As Double
        Dim deltahGAP As Double, mIn1 As Double, mIn2 As Double, ratio As Double
        Dim effHlow As Double, coefN As Double, xNtu As Double, effHpos As Double, effHneg As Double, corrL As Double
        Dim psat1b As Double, psat2b As Double, phi1b As Double, phi2b As Double, effHmin As Double, coefPos As Double, coefNeg As Double
        Dim psat1c As Double, psat2c As Double, phi1c As Double, phi2c As Double, corrL2 As Double, effHmin2 As Double, coefPos2 As Double, coefNeg2 As Double
        Dim dxRound As Double, zeroOld As Double
        Dim associaxial1 As Double, associaxial2 As Double
        Dim deltaaux As Double, deltauout1 As Double, uout1ref As Double, uin1ref As Double

        D1 = Vin(9)
        A1 = Vin(12)

        ' Only the listed D1/A1 pairs are computed; any other pair skips the whole body, leaving
        ' Vout as it was with no error code. A1 is compared by exact Double equality with the
        ' runtime quotients 14/10000 to 25/10000, so the caller must pass values that produce the
        ' identical Doubles. D1 values 0, 1 and 6 accept all six sizes, while D1 values 4, 5 and 7
        ' accept five, without 14/10000.
        If ((D1 = 0 Or D1 = 1 Or D1 = 6) And (A1 = 14 / 10000 Or A1 = 16 / 10000 Or A1 = 18 / 10000 Or A1 = 20 / 10000 Or A1 = 22 / 10000 Or A1 = 25 / 10000)) OrElse _
            ((D1 = 5 Or D1 = 7 Or D1 = 4) And (A1 = 16 / 10000 Or A1 = 18 / 10000 Or A1 = 20 / 10000 Or A1 = 22 / 10000 Or A1 = 25 / 10000)) Then
            'check whether the combination is present
            Call Geometry_Characteristics.Geometry(Vin, b, perimetre, Dh, frictionFactor, Nu, geometryFactor, subformArea)
            ' Nothing else in this routine assigns b, Dh, Nu, the heat and face areas, yr,
            ' matrixMass or solidArea, so every later use of them depends on these two calls, and
            ' both must run before the densities and face-velocity terms below.
            Call Rotor_Characteristics.rotorChar(Vin, Vout, HeatAreaCore, HeatAreaBypass, grossArea1, grossArea2, faceArea1, faceArea2, channels1, channels2, yr, matrixMass, solidArea)

            ' speed is a fixed factor used only in Qtot, multiplied by matrixMass - yr and by
            ' Vin(11) / 60. associaxial starts False and can become True only when D1 is 0 or 1,
            ' in the condensation branch further down.
            speed = 896
            associaxial = False
            ' A Vin(11) of 0 is replaced by a default per D1 family: 12 for D1 0, 1 and 6, 17 for
            ' D1 4 and 5, and 25 for D1 7. The default is written into Vin itself, feeds Qtot and
            ' Rw2_1 in the loop, and is echoed to Vout(11) at the end.
            If D1 = 0 Or D1 = 1 Or D1 = 6 Then
                If Vin(11) = 0 Then
                    Vin(11) = 12
                End If
            ElseIf D1 = 5 Or D1 = 4 Then
                If Vin(11) = 0 Then
                    Vin(11) = 17
                End If
            ElseIf D1 = 7 Then
                If Vin(11) = 0 Then
                    Vin(11) = 25
                End If
            End If

            ' pw1, KD3 and pw2 start at 0 and are filled only by the D1 6, 4/5 and 7 branches
            ' below. For D1 0 and 1 they, and Rw2, stay 0, so Rw2_1 and then phiNum evaluate to 0
            ' in the loop and those D1 values get a sensible-only effectiveness.
            pw1 = 0
            KD3 = 0
            pw2 = 0
            tinA = Vin(3)
            psat1 = Physical_data.Psat(tinA)
            RHin1 = Vin(4)
            ' Vin(4) enters as a humidity ratio and Vin(16) as the total pressure: x·p / (x +
            ' 0.622) / psat converts the ratio to a relative humidity at the inlet temperature
            ' Vin(3). xtin1 is read only by the D1 = 7 branch, where it selects the KD3
            ' correlation.
            xtin1 = RHin1 * Vin(16) / (RHin1 + 0.622) / psat1

            ' phi_In applies the same conversion to the means of both inlet temperatures and both
            ' inlet humidities. The loop recomputes it on each pass, because the D1 7 and 4/5
            ' effectiveness arms overwrite tMean and phi_In with flow-weighted values.
            tMean = (Vin(3) + Vin(7)) / 2
            psat_In = Physical_data.Psat(tMean)
            xMean = (Vin(4) + Vin(8)) / 2
            phi_In = xMean * Vin(16) / (xMean + 0.622) / psat_In

            tin2 = Vin(7)
            tin1 = Vin(3)
            ' Each density is Vin(16) / (287 · (t + 273.15)) at the inlet temperature of the
            ' matching stream: densaria11 pairs Vin(7) with flow Vin(5) and faceArea1, and
            ' densaria21 pairs Vin(3) with Vin(1) and faceArea2. Ma11 and Ma21 are flow over area
            ' times density, and their mean mb01 is the abscissa of every Rw2 fit. Example: Vin(5)
            ' = 1.2, faceArea1 = 1 and density 1.2 give Ma11 = 1.0.
            densaria11 = Vin(16) / (287 * (tin2 + 273.15))
            densaria21 = Vin(16) / (287 * (tin1 + 273.15))

            'portata aria
            Ma11 = Vin(5) / (faceArea1 * densaria11)
            Ma21 = Vin(1) / (faceArea2 * densaria21)
            mb01 = (Ma11 + Ma21) / 2

            ' For D1 = 6 the densities and mb01 are redone at the mean of each inlet temperature
            ' and the outlet temperature already held in Vout(27) or Vout(23). The result
            ' therefore depends on what those slots hold on entry, such as the outlet temperatures
            ' of an earlier call that shared this Vout.
            If Vin(9) = 6 Then
                tin2 = (Vin(7) + Vout(27)) / 2
                tin1 = (Vin(3) + Vout(23)) / 2
                densaria11 = Vin(16) / (287 * (tin2 + 273.15))
                densaria21 = Vin(16) / (287 * (tin1 + 273.15))

                'portata aria
                Ma11 = Vin(5) / (faceArea1 * densaria11)
                Ma21 = Vin(1) / (faceArea2 * densaria21)
                mb01 = (Ma11 + Ma21) / 2

                ' These are fitted curves in tMean: MposIn, pwSIN and the first pw1 term are
                ' logistic, while mpMax, pwMax and the KD3 base are linear. pw1 and KD3 each add a
                ' term scaled by phi_In, so a low mean humidity can drive them to zero or below,
                ' which the block after Rw2 handles. pw2 is fixed at 0.01.
                MposIn = 1.57558670425 / (1 + 209.768359286 * Math.Exp(-0.216394782117 * tMean))
                pwSIN = 0.678513491348 / (1 + 375.632060916 * Math.Exp(-0.28251293233 * tMean))
                MposOut = MposIn * phi_In - pwSIN
                pw1 = 0.510805599707 / (1 + 96.6985330764 * Math.Exp(-0.166279725432 * tMean)) + MposOut
                mpMax = 0.0042 * tMean + 0.0466
                pwMax = 0.0022 * tMean + 0.0245
                KD2 = mpMax * phi_In - pwMax
                KD3 = -0.0002 * tMean + 0.0309 + KD2
                pw2 = 0.01

                ' Above a 20 degree mean inlet temperature, Rw2 is yr times a fit in mb01: linear
                ' below 1.1 and quartic from 1.1 up. A1 = 0.002 scales that result by a quadratic
                ' in mb01, and A1 = 0.0025 replaces it with its own linear/cubic pair. A result at
                ' or below 0 falls back to a plain quadratic in mb01 without yr.
                If (Vin(7) + Vin(3)) / 2 > 20 Then
                    If mb01 < 1.1 Then
                        Rw2 = yr * (0.0645 * mb01)
                    Else
                        Rw2 = yr * (-0.0115 * mb01 ^ 4 + 0.1432 * mb01 ^ 3 - 0.5461 * mb01 ^ 2 + 0.983 * mb01 - 0.5231)
                    End If

                    If Math.Round(A1, 5) = Math.Round(0.002, 5) Then
                        Rw2 = Rw2 * (0.0296 * mb01 ^ 2 - 0.0875 * mb01 + 1.1525)
                    ElseIf Math.Round(A1, 5) = Math.Round(0.0025, 5) Then
                        If mb01 < 1.1 Then
                            Rw2 = yr * (0.1226 * mb01)
                        Else
                            Rw2 = yr * (-0.58472 + 0.973702 * mb01 - 0.385227 * mb01 ^ 2 + 0.0764345 * mb01 ^ 3)
                        End If
                    End If
                    If Rw2 <= 0 Then
                        Rw2 = 0.0403 * mb01 ^ 2 - 0.0289 * mb01 + 0.0096
                    End If
                Else
                    ' At or below 20 degrees a single quadratic in mb01 is used. When the geometry
                    ' value b, rounded to five decimals, equals 0.00235, or A1 is exactly 0.0022
                    ' with tMean below 20, the result is multiplied by the A1 = 0.002 factor and
                    ' by 1.5. Again, a non-positive Rw2 falls back to a cubic without yr.
                    Rw2 = yr * (0.0378 * mb01 ^ 2 + 0.0115 * mb01 - 0.0401)
                    If Math.Round(b, 5) = Math.Round(0.00235, 5) Or (A1 = 0.0022 And tMean < 20) Then
                        Rw2 = Rw2 * (0.0296 * mb01 ^ 2 - 0.0875 * mb01 + 1.1525) * 1.5
                    End If
                    If Rw2 <= 0 Then
                        Rw2 = -0.0089 * mb01 ^ 3 + 0.0192 * mb01 ^ 2 - 0.0118 * mb01 + 0.0024
                    End If
                End If
                ' pw1 and KD3 leave this block either both positive or both 0. If either is
                ' non-positive, both are replaced by linear fits in phi_In chosen by the 20 degree
                ' split, and if either is still non-positive, or phi_In is 0, both become 0. Both
                ' being 0 later makes phiNum 0, which the D1 = 6 arms treat as zero latent
                ' effectiveness.
                If (pw1 <= 0 Or KD3 <= 0) And phi_In <> 0 Then
                    If (Vin(7) + Vin(3)) / 2 > 20 Then
                        pw1 = 1.1988 * phi_In - 0.3193
                        KD3 = 0.1719 * phi_In - 0.0667
                    Else
                        pw1 = 0.0967 * phi_In - 0.0228
                        KD3 = pw1
                    End If
                    If pw1 <= 0 Or KD3 <= 0 Then
                        pw1 = 0
                        KD3 = 0
                    End If
                ElseIf (pw1 <= 0 Or KD3 <= 0) And phi_In = 0 Then
                    pw1 = 0
                    KD3 = 0
                End If
            ElseIf Vin(9) = 5 Or Vin(9) = 4 Then
                ' For D1 4 and 5, Rw2 uses one line in mb01 from 30 degrees up, another at or
                ' below 12 degrees, and between them a quadratic scaled by 6 - 0.1667·tMean, which
                ' is about 4.0 at 12 and 1.0 at 30. Above mb01 = 5, each regime holds the constant
                ' of its own branch.
                If tMean >= 30 Then
                    Rw2 = yr * (-0.1967 * mb01 + 1.594)
                    If mb01 > 5 Then Rw2 = yr * 0.6105
                ElseIf tMean <= 12 Then
                    Rw2 = yr * (-0.6109 * mb01 + 5.24)
                    If mb01 > 5 Then Rw2 = yr * 2.1855
                Else
                    Rw2 = yr * (6 - 0.1667 * tMean) * (0.0764 * mb01 ^ 2 - 0.7272 * mb01 + 2.3427)
                    If mb01 > 5 Then Rw2 = yr * (6 - 0.1667 * tMean) * 0.6167
                End If
                ' At tMean ≤ 0 the coefficients are constants; otherwise tMean is raised to
                ' negative and fractional powers, and this guard keeps zero and negative bases
                ' away from them. As tMean approaches 0 from above, pw1 tends to its constant
                ' 0.755898 because the exponential term vanishes.
                If tMean <= 0 Then
                    pw1 = 0.755898
                    KD3 = 0.614469
                    pw2 = 0.003602
                Else
                    pw1 = 0.755898 - 0.3084815 * Math.Exp(-13046.165 * tMean ^ (-3.275715553))
                    KD3 = 0.620370482 - 0.21650683875 * Math.Exp(-5.68543168 * tMean ^ (-0.65828224))
                    pw2 = 0.0380496683 - 0.0347115251686 * Math.Exp(-0.00200003698 * tMean ^ 1.93121846)
                End If
            ElseIf Vin(9) = 7 Then
                ' For D1 = 7, pw1 is a quartic in tMean, clamped to 0.767 below 0 and to 0.3 above
                ' 30. KD3 depends on the band of xtin1: a power law in phi_In for 0.2 < xtin1 ≤ 1,
                ' and a quadratic for 0 ≤ xtin1 ≤ 0.2. Outside both bands KD3 keeps the 0 set
                ' earlier.
                If tMean < 0 Then
                    pw1 = 0.767
                ElseIf tMean > 30 Then
                    pw1 = 0.3
                Else
                    pw1 = 1.0086401 - 0.090416154 * tMean + 0.010784802 * tMean ^ 2 - 0.000511133 * tMean ^ 3 + 0.00000752915 * tMean ^ 4
                End If
                If 0.2 < xtin1 And xtin1 <= 1 Then
                    If tMean < 0 Then
                        KD3 = 0.0051 * phi_In ^ (-2.066)
                    ElseIf tMean > 30 Then
                        KD3 = 0.000243 * phi_In ^ (-2.066)
                    Else
                        KD3 = (-0.0001561 * tMean + 0.0049256) * phi_In ^ (-2.066)
                    End If
                ElseIf 0 <= xtin1 And xtin1 <= 0.2 Then
                    If tMean > 30 Then
                        KD3 = 0.3995 * phi_In ^ 2 - 0.246 * phi_In + 0.0409
                    Else
                        KD3 = (6.9755 - 0.2192 * tMean) * phi_In ^ 2 + (0.1266 * tMean - 4.0428) * phi_In + (0.6571 - 0.0205 * tMean)
                    End If
                End If
                pw2 = 0.01
                ' Rw2 for D1 = 7 is yr times a piecewise fit in mb01 with breaks at 0.75, 2.5 and
                ' 4, in three tMean regimes. The middle regime, 28 to 31, shares its two lowest
                ' segments with the upper one. An mb01 of 0 or below matches no segment and leaves
                ' Rw2 at 0.
                If tMean > 31 Then
                    If mb01 > 0 And mb01 <= 0.75 Then
                        Rw2 = yr * (-0.067 * mb01 + 1.3101)
                    ElseIf mb01 > 0.75 And mb01 <= 2.5 Then
                        Rw2 = yr * (-0.375 * mb01 + 1.5489)
                    ElseIf mb01 > 2.5 And mb01 < 4 Then
                        Rw2 = yr * (0.0563 * mb01 ^ 2 - 0.5098 * mb01 + 1.5738)
                    ElseIf mb01 >= 4 Then
                        Rw2 = yr * 0.43
                    End If
                ElseIf tMean <= 31 And tMean >= 28 Then
                    If mb01 > 0 And mb01 <= 0.75 Then
                        Rw2 = yr * (-0.067 * mb01 + 1.3101)
                    ElseIf mb01 > 0.75 And mb01 <= 2.5 Then
                        Rw2 = yr * (-0.375 * mb01 + 1.5489)
                    ElseIf mb01 > 2.5 And mb01 < 4 Then
                        Rw2 = yr * ((0.011 * tMean - 0.2894) * mb01 ^ 2 + (-0.0866 * tMean + 2.219) * mb01 + (0.1365 * tMean - 2.7376))
                    ElseIf mb01 >= 4 Then
                        Rw2 = yr * (1.67 - 0.04 * tMean)
                    End If
                Else
                    If mb01 > 0 And mb01 <= 0.75 Then
                        Rw2 = yr * ((0.0092 * tMean - 0.3415) * mb01 + (-0.0969 * tMean + 4.2176))
                    ElseIf mb01 > 0.75 And mb01 <= 2.5 Then
                        Rw2 = yr * ((0.0122 * tMean - 0.7415) * mb01 + (-0.0986 * tMean + 4.5059))
                    ElseIf mb01 > 2.5 And mb01 < 4 Then
                        Rw2 = yr * ((-0.003 * tMean - 0.0339) * mb01 + (-0.0615 * tMean + 2.744))
                    ElseIf mb01 >= 4 Then
                        ' Above mb01 = 4, the cool-regime line is frozen at mb01 = 4, so Rw2 there
                        ' equals the value of the 2.5 to 4 segment at its end.
                        Rw2 = yr * ((-0.003 * tMean - 0.0339) * 4 + (-0.0615 * tMean + 2.744))
                    End If
                End If
                ' A1 = 0.0025, which rounds to itself at four decimals, doubles whatever Rw2 the
                ' branches above produced.
                If A1 = Math.Round(0.0025, 4) Then
                    Rw2 = 2 * Rw2
                End If
            End If
            ' tin1 and tin2 are the temperatures at which the loop reads Physical_data properties.
            ' They restart from the inlets because the D1 = 6 branch moved them.
            tin1 = Vin(3)
            tin2 = Vin(7)
            iter = 0
            ' This is a fixed-point loop. Each pass evaluates capacity rates and conductivity at
            ' tin1/tin2, computes effectiveness and outlet temperatures, then moves tin2 and tin1
            ' to the mean temperatures tfGap1 and tfGap2 and repeats. It stops when tin2 moves by
            ' at most 0.0001, when that change is NaN or infinite, or after 50000 passes.
            Do
                hc01 = Vin(1) * Physical_data.Ce(tin1, 0)
                hc02 = Vin(5) * Physical_data.Ce(tin2, 0)
                ' hc01 and hc02 are flow times Physical_data.Ce at zero humidity. Qtot depends on
                ' no temperature, so it is the same on every pass.
                Qtot = (matrixMass - yr) * speed * (Vin(11) / 60)

                densaria11 = Vin(16) / (287 * (tin2 + 273.15))
                densaria21 = Vin(16) / (287 * (tin1 + 273.15))

                ' Nu·k/Dh gives a transfer coefficient per stream. Multiplied by its heat area and
                ' divided by that stream's capacity rate, it becomes a per-side NTU: the core area
                ' is paired with hc01 and the bypass area with hc02.
                NtuCore0 = Nu * Physical_data.K(tin1) / Dh
                NtuBypass0 = Nu * Physical_data.K(tin2) / Dh

                ' hmin and hmax are chosen by strict comparison, so CThermal2 = hmin / hmax does
                ' not exceed 1 when they are set on this pass. RIF_hmin is the matrix term Qtot
                ' relative to the smaller capacity rate.
                If hc01 < hc02 Then
                    hmin = hc01
                    hmax = hc02
                ElseIf hc02 < hc01 Then
                    hmin = hc02
                    hmax = hc01
                End If
                CThermal2 = hmin / hmax
                RIF_hmin = Qtot / hmin

                NtuCore1 = NtuCore0 * HeatAreaCore / hc01
                NtuBypass1 = NtuBypass0 * HeatAreaBypass / hc02

                ' NtuTotal adds the inverse per-side NTUs as series resistances, with the side of
                ' the larger capacity rate weighted by the capacity ratio. Example: hc01/hc02 =
                ' 0.8, NtuBypass1 = 8 and NtuCore1 = 10 give 1 / (0.8/8 + 1/10) = 5.
                If hc01 < hc02 Then
                    NtuTotal = 1 / ((hc01 / hc02) * (1 / NtuBypass1) + 1 / NtuCore1)
                ElseIf hc02 < hc01 Then
                    NtuTotal = 1 / ((hc02 / hc01) * (1 / NtuCore1) + 1 / NtuBypass1)
                End If

                ' ma_min and ma_max are recomputed on every pass from Vin(1) and Vin(5), which
                ' undoes the enlargement of ma_min applied near the end of the previous pass. With
                ' equal flows, Vin(5) becomes ma_min.
                If Vin(1) < Vin(5) Then
                    ma_min = Vin(1)
                    ma_max = Vin(5)
                Else
                    ma_min = Vin(5)
                    ma_max = Vin(1)
                End If

                ' tMean and phi_In are reset to the arithmetic inlet means on each pass, before
                ' phiNum below uses them. This undoes the flow-weighted values that the D1 7 and
                ' 4/5 arms stored on the previous pass.
                tMean = (Vin(3) + Vin(7)) / 2
                psat_In = Physical_data.Psat(tMean)
                xMean = (Vin(4) + Vin(8)) / 2
                phi_In = xMean * Vin(16) / (xMean + 0.622) / psat_In

                ' Rw2_1 rescales Rw2 by Vin(11) / 60 over the smaller flow, and sperk equals
                ' RIF_hmin. Hratio is 2500 times the inlet humidity difference over the inlet
                ' temperature difference, taken as a magnitude: deltaX = 0.004 with deltaTin = 20
                ' gives 0.5, and so does deltaX = -0.004.
                Rw2_1 = Rw2 * Vin(11) / (ma_min * 60)
                sperk = Qtot / hmin
                deltaX = Vin(4) - Vin(8)
                deltaTin = Vin(3) - Vin(7)
                Hratio = 2500 * deltaX / deltaTin
                If Hratio < 0 Then
                    Hratio = -Hratio
                End If
                ' phiNum is a product of powers, so any of Rw2_1, pw1 or KD3 at 0 makes it 0. That
                ' happens for every D1 0 or 1 case, and for D1 = 6 when the coefficients were
                ' zeroed. The D1 7 and 4/5 arms with CThermal2 < 1 recompute it with flow-weighted
                ' tMean and phi_In.
                phiNum = Rw2_1 ^ 0.58 * pw1 ^ 0.33 * KD3 ^ 0.2 * sperk ^ 1.13 * (Math.Exp(1482 / (273 + tMean)) / 47.9 - 1.26 * phi_In ^ 0.5) ^ 4.66

                '*********************************************************************************
                '*********************EFFICIENCY BLOCK********************************************
                '*********************************************************************************

                If Vin(9) = 0 Or Vin(9) = 1 Then
                    If CThermal2 >= 1 Then
                        effS = (1 - Math.Exp(-NtuTotal * (1 - CThermal2))) / (1 - CThermal2 * Math.Exp(-NtuTotal * (1 - CThermal2))) * (1 - 1 / (9 * RIF_hmin ^ 1.93))
                    ElseIf CThermal2 < 1 Then
                        ' With unequal capacity rates, the NTU and matrix term are first rescaled
                        ' to a balanced case by 2C/(1 + C). A balanced effectiveness effC1 is
                        ' formed, and the final expression turns it back into the effectiveness
                        ' for ratio C. Example: NtuTotal = 10 and C = 0.8 give NtuM = 2·10·0.8/1.8
                        ' ≈ 8.89 and NtuM/(1 + NtuM) ≈ 0.899 before the matrix factor.
                        NtuM = 2 * NtuTotal * CThermal2 / (1 + CThermal2)
                        crM = 2 * RIF_hmin * CThermal2 / (1 + CThermal2)
                        effC1 = NtuM / (1 + NtuM) * (1 - 1 / (9 * crM ^ 1.93))
                        effS = (1 - Math.Exp(effC1 * (CThermal2 ^ 2 - 1) / (2 * CThermal2 * (1 - effC1)))) / (1 - CThermal2 * Math.Exp(effC1 * (CThermal2 ^ 2 - 1) / (2 * CThermal2 * (1 - effC1))))
                    End If
                ElseIf Vin(9) = 6 Then
                    If CThermal2 >= 1 Then
                        effS = (1 - Math.Exp(-NtuTotal * (1 - CThermal2))) / (1 - CThermal2 * Math.Exp(-NtuTotal * (1 - CThermal2))) * (1 - 1 / (9 * RIF_hmin ^ 1.93))
                        ' effH is forced to 0 when phiNum is 0, since the latent formula divides
                        ' by powers of phiNum.
                        If phiNum = 0 Then
                            effH = 0
                        Else
                            effH = NtuTotal / (1 + NtuTotal) * (1 - 1 / (0.54 * phiNum ^ 0.86)) * (1 - 1 / (NtuTotal ^ 0.51 * phiNum ^ 0.54 * Hratio))
                        End If
                    ElseIf CThermal2 < 1 Then
                        ' NtuM and NtuM2 hold the same balanced NTU, and sperkM and Rw2M get the
                        ' same 2C/(1 + C) scaling, so every balanced quantity in this arm shares
                        ' one factor.
                        NtuM = 2 * NtuTotal * CThermal2 / (1 + CThermal2)
                        crM = 2 * RIF_hmin * CThermal2 / (1 + CThermal2)
                        NtuM2 = 2 * NtuTotal * CThermal2 / (1 + CThermal2)
                        sperkM = 2 * sperk * CThermal2 / (1 + CThermal2)
                        Rw2M = 2 * Rw2_1 * CThermal2 / (1 + CThermal2)
                        If phiNum = 0 Then
                            effHc = 0
                        Else
                            effHc = NtuM2 / (1 + NtuM2) * (1 - 1 / (0.54 * phiNum ^ 0.86)) * (1 - 1 / (NtuM2 ^ 0.51 * phiNum ^ 0.54 * Hratio))
                        End If
                        ' Above 20 degrees, when Hratio is at most 1.75 or effHc is 0, a per-A1
                        ' quadratic in Hratio gives a floor effHlow that can only raise effHc. A1
                        ' = 0.0022 matches no fit, so effHlow then keeps its value from an earlier
                        ' pass, which is 0 on the first.
                        If tMean > 20 And (Hratio <= 1.75 Or effHc = 0) Then
                            If A1 = Math.Round(0.0014, 4) Then
                                effHlow = NtuM2 / (1 + NtuM2) * (-0.0615 * Hratio ^ 2 + 0.2912 * Hratio + 0.1716)
                            ElseIf A1 = Math.Round(0.0016, 4) Then
                                effHlow = NtuM2 / (1 + NtuM2) * (-0.072 * Hratio ^ 2 + 0.3389 * Hratio + 0.0067)
                            ElseIf A1 = Math.Round(0.0018, 4) Then
                                effHlow = NtuM2 / (1 + NtuM2) * (-0.0757 * Hratio ^ 2 + 0.3563 * Hratio - 0.1271)
                            ElseIf A1 = Math.Round(0.002, 4) Then
                                effHlow = NtuM2 / (1 + NtuM2) * (-0.0865 * Hratio ^ 2 + 0.4021 * Hratio - 0.2036)
                            ElseIf A1 = Math.Round(0.0025, 4) Then
                                effHlow = NtuM2 / (1 + NtuM2) * (-0.0841 * Hratio ^ 2 + 0.3945 * Hratio - 0.2483)
                            End If
                            If effHlow > effHc Then
                                effHc = effHlow
                            End If
                        End If
                        ' xNtu scales the inlet humidity difference by the balanced NTU fraction.
                        ' For deltaX ≤ 0, a piecewise fit coefN in xNtu, with breaks at -0.00125
                        ' and -0.004, gives effHneg. effHneg replaces effHc when it is larger yet
                        ' below 1, or when effHc exceeds 1.
                        xNtu = NtuM2 / (1 + NtuM2) * deltaX
                        If deltaX <= 0 Then
                            If 0 > xNtu And xNtu >= -0.00125 Then
                                coefN = 232567 * xNtu ^ 2 - 32.92 * xNtu
                            ElseIf -0.00125 > xNtu And xNtu >= -0.004 Then
                                coefN = -34329 * xNtu ^ 2 - 268.95 * xNtu + 0.1638
                            ElseIf -0.004 > xNtu Then
                                coefN = -26.455 * xNtu + 0.5844
                            End If
                            effHneg = NtuM2 / (1 + NtuM2) * coefN
                            If effHneg > effHc And effHneg < 1 Then
                                effHc = effHneg
                            ElseIf effHc > 1 Then
                                effHc = effHneg
                            End If
                        End If
                        ' A small positive xNtu, below 0.0027, gives a linear effHpos. It replaces
                        ' effHc when it is larger and below 1, but only below 20 degrees and for
                        ' A1 other than 0.0022; it also replaces effHc whenever effHc exceeds 1.
                        ' Example: NtuM2/(1 + NtuM2) = 0.9 and xNtu = 0.001 give 0.9·233.09·0.001
                        ' ≈ 0.21.
                        If xNtu > 0 And xNtu < 0.0027 Then
                            effHpos = NtuM2 / (1 + NtuM2) * 233.09 * xNtu
                            If effHpos > effHc And effHpos < 1 And tMean < 20 And A1 <> 0.0022 Then
                                effHc = effHpos
                            ElseIf effHc > 1 Then
                                effHc = effHpos
                            End If
                        End If
                        effH = effHc
                        ' For Hratio above 2, corrL damps the moisture penalty in effP with a
                        ' power law. At Hratio = 2 it gives 1.722·2^-0.761 ≈ 1.02, close to the
                        ' constant 1 used at or below 2.
                        If Hratio > 2 Then
                            corrL = 1.722 * Hratio ^ (-0.761)
                        Else
                            corrL = 1
                        End If
                        ' effP is the balanced sensible effectiveness. Above 20 degrees with
                        ' phiNum > 0, a moisture penalty that grows with Hratio is subtracted.
                        ' Above 20 degrees with Rw2_1 = 0, only the matrix factor applies. Every
                        ' other case uses the simpler factor 1 - 1/(7.5·sperkM). effS then maps
                        ' effP to ratio CThermal2 as in the D1 0/1 arm.
                        If tMean > 20 And phiNum > 0 Then
                            effP = NtuM2 / (1 + NtuM2) * (1 - 1 / (9 * sperkM ^ 1.93)) - corrL * (Hratio / CThermal2 ^ 0.33) * (0.26 * (sperkM / (pw1 ^ 2 * Rw2M)) ^ 0.28 / (7.2 * sperkM ^ 1.53 + 210 / NtuM2 ^ 2.9 - 5.2) + 0.31 * pw2 / NtuM2 ^ 0.68)
                        ElseIf tMean > 20 And Rw2_1 = 0 Then
                            effP = NtuM2 / (1 + NtuM2) * (1 - 1 / (9 * sperkM ^ 1.93))
                        Else
                            effP = NtuM2 / (1 + NtuM2) * (1 - 1 / (7.5 * sperkM))
                        End If
                        effS = (1 - Math.Exp(effP * (CThermal2 ^ 2 - 1) / (2 * CThermal2 * (1 - effP)))) / (1 - CThermal2 * Math.Exp(effP * (CThermal2 ^ 2 - 1) / (2 * CThermal2 * (1 - effP))))
                        effT = effS
                    End If
                ElseIf Vin(9) = 7 Then
                    ' For D1 = 7 with CThermal2 of 1, effS subtracts the same moisture penalty
                    ' from the NTU/matrix term using the unscaled NtuTotal, sperk and Rw2_1, and
                    ' effH uses the latent formula directly.
                    If CThermal2 >= 1 Then
                        effS = NtuTotal / (1 + NtuTotal) * (1 - 1 / (9 * sperk ^ 1.93)) - Hratio / CThermal2 ^ 0.33 * (0.26 * (sperk / (pw1 ^ 2 * Rw2_1)) ^ 0.28 / (7.2 * sperk ^ 1.53 + 210 / NtuTotal ^ 2.9 - 5.2) + 0.31 * pw2 / NtuTotal ^ 0.68)
                        effH = NtuTotal / (1 + NtuTotal) * (1 - 1 / (0.54 * phiNum ^ 0.86)) * (1 - 1 / (NtuTotal ^ 0.51 * phiNum ^ 0.54 * Hratio))
                        effT = effS
                    ElseIf CThermal2 < 1 Then
                        NtuM2 = 2 * NtuTotal * CThermal2 / (1 + CThermal2)
                        NtuM = NtuM2
                        sperkM = 2 * sperk * CThermal2 / (1 + CThermal2)
                        Rw2M = 2 * Rw2_1 * CThermal2 / (1 + CThermal2)
                        ' tMean and phi_In become flow-weighted means of the two inlets, each
                        ' relative humidity taken at its own inlet temperature, and phiNum is
                        ' recomputed with them. Example: Vin(1) = 1, Vin(3) = 30, Vin(5) = 3 and
                        ' Vin(7) = 10 give tMean = (30 + 30)/4 = 15. This tMean persists after the
                        ' loop and feeds the kWall choice and the later tMean tests.
                        tMean = (Vin(1) * Vin(3) + Vin(5) * Vin(7)) / (Vin(1) + Vin(5))
                        psat1b = Physical_data.Psat(Vin(3))
                        psat2b = Physical_data.Psat(Vin(7))
                        phi2b = Vin(8) * Vin(16) / (Vin(8) + 0.622) / psat2b
                        phi1b = Vin(4) * Vin(16) / (Vin(4) + 0.622) / psat1b
                        phi_In = (Vin(1) * phi1b + Vin(5) * phi2b) / (Vin(1) + Vin(5))
                        phiNum = Rw2_1 ^ 0.58 * pw1 ^ 0.33 * KD3 ^ 0.2 * sperk ^ 1.13 * (Math.Exp(1482 / (273 + tMean)) / 47.9 - 1.26 * phi_In ^ 0.5) ^ 4.66
                        effP = NtuM2 / (1 + NtuM2) * (1 - 1 / (9 * sperkM ^ 1.93)) - Hratio / CThermal2 ^ 0.33 * (0.26 * (sperkM / (pw1 ^ 2 * Rw2M)) ^ 0.28 / (7.2 * sperkM ^ 1.53 + 210 / NtuM2 ^ 2.9 - 5.2) + 0.31 * pw2 / NtuM2 ^ 0.68)
                        ' Hratio = 0, meaning equal inlet humidities, sets effHc to 0. Otherwise
                        ' the latent formula uses the unbalanced NtuTotal. When the humidity
                        ' difference lies within ±0.002, a fitted floor, 0.8 times the NTU
                        ' fraction times coefPos or coefNeg, can raise it.
                        If Hratio = 0 Then
                            effHc = 0
                        Else
                            effHc = NtuTotal / (1 + NtuTotal) * (1 - 1 / (0.54 * phiNum ^ 0.86)) * (1 - 1 / (NtuTotal ^ 0.51 * phiNum ^ 0.54 * Hratio))
                            If Vin(4) - Vin(8) < Math.Round(0.002, 4) And Vin(4) - Vin(8) > 0 Then
                                coefPos = (0.0007126642659967741 + 2.917889692 * (Vin(4) - Vin(8)) ^ 0.27959652) / (0.618160506 + (Vin(4) - Vin(8)) ^ 0.27959652)
                                effHmin = NtuTotal / (1 + NtuTotal) * coefPos * 0.8
                            ElseIf Vin(4) - Vin(8) > Math.Round(-0.002, 4) And Vin(4) - Vin(8) < 0 Then
                                coefNeg = (0.003476511 + -2001.19964 * (Vin(4) - Vin(8))) / (1 - 2535.389 * (Vin(4) - Vin(8)) - 31869.948 * (Vin(4) - Vin(8)) ^ 2)
                                effHmin = NtuTotal / (1 + NtuTotal) * coefNeg * 0.8
                            End If
                            If effHc > effHmin Then
                                effHc = effHc
                            Else
                                effHc = effHmin
                            End If
                        End If
                        ' effS converts effP as in the other arms. The effT set here is replaced
                        ' after the wall correction.
                        effS = (1 - Math.Exp(effP * (CThermal2 ^ 2 - 1) / (2 * CThermal2 * (1 - effP)))) / (1 - CThermal2 * Math.Exp(effP * (CThermal2 ^ 2 - 1) / (2 * CThermal2 * (1 - effP))))
                        effH = effHc
                        effT = effS
                    End If
                ElseIf Vin(9) = 5 Or Vin(9) = 8 Or Vin(9) = 4 Then
                    If CThermal2 >= 1 Then
                        effS = NtuTotal / (1 + NtuTotal) * (1 - 1 / (9 * sperk ^ 1.93)) - Hratio / CThermal2 ^ 0.33 * (0.26 * (sperk / (pw1 ^ 2 * Rw2_1)) ^ 0.28 / (7.2 * sperk ^ 1.53 + 210 / NtuTotal ^ 2.9 - 5.2) + 0.31 * pw2 / NtuTotal ^ 0.68)
                        effH = NtuTotal / (1 + NtuTotal) * (1 - 1 / (0.54 * phiNum ^ 0.86)) * (1 - 1 / (NtuTotal ^ 0.51 * phiNum ^ 0.54 * Hratio))
                        effT = effS
                    ElseIf CThermal2 < 1 Then
                        NtuM2 = 2 * NtuTotal * CThermal2 / (1 + CThermal2)
                        NtuM = NtuM2
                        sperkM = 2 * sperk * CThermal2 / (1 + CThermal2)
                        Rw2M = 2 * Rw2_1 * CThermal2 / (1 + CThermal2)
                        tMean = (Vin(1) * Vin(3) + Vin(5) * Vin(7)) / (Vin(1) + Vin(5))
                        psat1c = Physical_data.Psat(Vin(3))
                        psat2c = Physical_data.Psat(Vin(7))
                        phi2c = Vin(8) * Vin(16) / (Vin(8) + 0.622) / psat2c
                        phi1c = Vin(4) * Vin(16) / (Vin(4) + 0.622) / psat1c
                        phi_In = (Vin(1) * phi1c + Vin(5) * phi2c) / (Vin(1) + Vin(5))
                        phiNum = Rw2_1 ^ 0.58 * pw1 ^ 0.33 * KD3 ^ 0.2 * sperk ^ 1.13 * (Math.Exp(1482 / (273 + tMean)) / 47.9 - 1.26 * phi_In ^ 0.5) ^ 4.66
                        If Hratio > 2 Then
                            corrL2 = 1.722 * Hratio ^ (-0.761)
                        Else
                            corrL2 = 1
                        End If
                        effP = NtuM2 / (1 + NtuM2) * (1 - 1 / (9 * sperkM ^ 1.93)) - corrL2 * (Hratio / CThermal2 ^ 0.33) * (0.26 * (sperkM / (pw1 ^ 2 * Rw2M)) ^ 0.28 / (7.2 * sperkM ^ 1.53 + 210 / NtuM2 ^ 2.9 - 5.2) + 0.31 * pw2 / NtuM2 ^ 0.68)
                        If Hratio = 0 Then
                            effHc = 0
                        Else
                            effHc = NtuTotal / (1 + NtuTotal) * (1 - 1 / (0.54 * phiNum ^ 0.86)) * (1 - 1 / (NtuTotal ^ 0.51 * phiNum ^ 0.54 * Hratio))
                            If Vin(4) - Vin(8) < Math.Round(0.002, 4) And Vin(4) - Vin(8) > 0 Then
                                coefPos2 = (0.0007126642659967741 + 2.917889692 * (Vin(4) - Vin(8)) ^ 0.27959652) / (0.618160506 + (Vin(4) - Vin(8)) ^ 0.27959652)
                                effHmin2 = NtuTotal / (1 + NtuTotal) * coefPos2 * 0.8
                            ElseIf Vin(4) - Vin(8) > Math.Round(-0.002, 4) And Vin(4) - Vin(8) < 0 Then
                                coefNeg2 = (0.003476511 + -2001.19964 * (Vin(4) - Vin(8))) / (1 - 2535.389 * (Vin(4) - Vin(8)) - 31869.948 * (Vin(4) - Vin(8)) ^ 2)
                                effHmin2 = NtuTotal / (1 + NtuTotal) * coefNeg2 * 0.8
                            End If
                            If effHc > effHmin2 Then
                                effHc = effHc
                            Else
                                effHc = effHmin2
                            End If
                        End If
                        effS = (1 - Math.Exp(effP * (CThermal2 ^ 2 - 1) / (2 * CThermal2 * (1 - effP)))) / (1 - CThermal2 * Math.Exp(effP * (CThermal2 ^ 2 - 1) / (2 * CThermal2 * (1 - effP))))
                        effH = effHc
                        effT = effS
                    End If
                End If
                ' effH is clamped into [0, 1], with values above 1 set to 0.98 rather than 1. A
                ' negative effS becomes 0, and effS has no upper clamp.
                If effH < 0 Then
                    effH = 0
                ElseIf effH > 1 Then
                    effH = 0.98
                End If
                If effS < 0 Then
                    effS = 0
                End If
                ' kWall is 150 for D1 0, 1 and 6. For D1 4, 5 and 7 it drops to 110 at or below 20
                ' degrees of tMean, which here may be the flow-weighted mean set above.
                If Vin(9) = 0 Or Vin(9) = 1 Or Vin(9) = 6 Then
                    kWall = 150
                ElseIf Vin(9) = 5 Or Vin(9) = 7 Or Vin(9) = 4 Then
                    If tMean > 20 Then
                        kWall = 150
                    Else
                        kWall = 110
                    End If
                End If
                ' Wall-conduction correction: lambdaW relates kWall·solidArea to Vin(13)·hmin,
                ' deltaEff is the effectiveness loss it causes at the balanced NtuM, and corrF = 1
                ' - deltaEff/(2 - CThermal2). With lambdaW = 0, sqrtW and deltaEff are 0 and corrF
                ' is 1.
                lambdaW = kWall * solidArea / (Vin(13) * hmin)
                sqrtW = Math.Sqrt(lambdaW * NtuM / (1 + lambdaW * NtuM))
                deltaEff = 1 / (1 + NtuM * (1 + lambdaW * sqrtW) / (1 + lambdaW * NtuM)) - 1 / (1 + NtuM)
                corrF = 1 - deltaEff / (2 - CThermal2)
                ' For A1 of 0.0014, 0.0016 and 0.0018, fitted curves in NtuM replace corrF once
                ' NtuM exceeds a threshold that depends on A1 and D1; below the threshold the
                ' analytic corrF stays. A1 = 0.0018 has no D1 = 7 fit, and A1 of 0.002, 0.0022 and
                ' 0.0025 keep the analytic value throughout.
                If A1 = Math.Round(0.0014, 4) Then
                    If D1 = 0 Or D1 = 1 Or D1 = 6 Then
                        If NtuM > 15 And NtuM < 25 Then
                            corrF = 6.000000000000001E-05 * NtuM ^ 2 - 0.004 * NtuM + 0.9865
                        ElseIf NtuM >= 25 Then
                            corrF = -0.0002 * NtuM + 0.9287
                        End If
                    ElseIf D1 = 7 Then
                        If NtuM > 17.5 And NtuM <= 35 Then
                            corrF = 0.94362805 - 0.000610597765 * NtuM + 1.931027 / NtuM ^ 2
                        ElseIf NtuM > 35 Then
                            corrF = 0.907202371484 / (1 - 0.0383839465 * Math.Exp(-0.02417779167 * NtuM))
                        End If
                    ElseIf D1 = 5 Or D1 = 4 Then
                        If NtuM > 13.5 And NtuM <= 39 Then
                            corrF = 0.9213338 + 0.10380855894 / NtuM
                        ElseIf NtuM > 39 Then
                            corrF = 0.96161183 * (NtuM + 2.9493) ^ (-0.0106491783)
                        End If
                    End If
                End If
                If A1 = Math.Round(0.0016, 4) Then
                    If D1 = 0 Or D1 = 1 Or D1 = 6 Then
                        If NtuM > 13 And NtuM < 25 Then
                            corrF = 6.000000000000001E-05 * NtuM ^ 2 - 0.004 * NtuM + 0.9865
                        ElseIf NtuM >= 25 Then
                            corrF = -0.0002 * NtuM + 0.9287
                        End If
                    ElseIf D1 = 7 Then
                        If NtuM > 17 And NtuM <= 29 Then
                            corrF = 1.032562 - 0.0120477 * NtuM + 0.0004857563 * NtuM ^ 2 - 6.989457E-06 * NtuM ^ 3
                        ElseIf NtuM > 29 Then
                            corrF = 0.901720036988 / (1 - 0.0493738484217 * Math.Exp(-0.0295588947604 * NtuM))
                        End If
                    ElseIf D1 = 5 Or D1 = 4 Then
                        If NtuM > 9 And NtuM <= 29 Then
                            corrF = 0.942152 + 0.000788335 * NtuM - 0.00010647400000000001 * NtuM ^ 2 + 1.8715859999999998E-06 * NtuM ^ 3
                        ElseIf NtuM > 29 Then
                            corrF = 0.898064 / (1 - 0.0557488375 * Math.Exp(-0.02769327152 * NtuM))
                        End If
                    End If
                End If
                If A1 = Math.Round(0.0018, 4) Then
                    If D1 = 0 Or D1 = 1 Or D1 = 6 Then
                        If NtuM > 11.5 And NtuM < 25 Then
                            corrF = 6.000000000000001E-05 * NtuM ^ 2 - 0.004 * NtuM + 0.9865
                        ElseIf NtuM >= 25 Then
                            corrF = -0.0002 * NtuM + 0.9287
                        End If
                    ElseIf D1 = 5 Or D1 = 4 Then
                        If NtuM > 7.5 And NtuM <= 23 Then
                            corrF = 0.941479742 - 0.000921839797064 * NtuM + 0.730107988787 / NtuM ^ 2
                        ElseIf NtuM > 23 Then
                            corrF = 0.89936444 / (1 - 0.0447834171 * Math.Exp(-0.02655094513 * NtuM))
                        End If
                    End If
                End If
                ' effT is the only effectiveness used for the outlet temperatures.
                effT = effS * corrF

                ' Outlet temperatures come from effT: deltatemp is the maximum transferable heat
                ' rate, split by each stream's capacity rate. Example: Vin(3) = 30, Vin(7) = 10,
                ' hc01 = hmin = 1000, hc02 = 1200 and effT = 0.8 give deltatemp = 20000, tOut1 =
                ' 30 - 16 = 14 and tOut2 = 10 + 13.33 = 23.33.
                deltatemp = hmin * (Vin(3) - Vin(7))
                tOut1 = Vin(3) - effT * deltatemp / hc01
                tOut2 = Vin(7) + effT * deltatemp / hc02
                ' tfGap1 and tfGap2 are the mean temperatures of each stream across the exchanger,
                ' 16.67 and 22 in the example above. They become the property temperatures of the
                ' next pass.
                tfGap1 = (Vin(7) + tOut2) / 2
                tfGap2 = (tOut1 + Vin(3)) / 2

                mIn1 = Vin(1)
                mIn2 = Vin(5)
                ' When Vin(1) is the smaller flow, ma_min is enlarged by a tenth of the excess
                ' ratio times ma_max before deltahGAP is formed. Example: Vin(1) = 1 and Vin(5) =
                ' 1.5 give ratio = 0.05 and ma_min = 1 + 0.075 = 1.075.
                If mIn1 < mIn2 Then
                    ratio = 0.1 * (ma_max / ma_min - 1)
                    ma_min = ma_min + ratio * ma_max
                    deltahGAP = ma_min * (Vin(4) - Vin(8))
                Else
                    deltahGAP = ma_min * (Vin(4) - Vin(8))
                End If

                ' Outlet humidities move by effH·deltahGAP divided by each stream's own flow, so
                ' with effH = 0 they equal the inlet humidities.
                uOut1 = Vin(4) - effH * deltahGAP / mIn1
                uOut2 = Vin(8) + effH * deltahGAP / mIn2

                ' Only the change of tin2 is tested for convergence; tin1 is updated alongside it.
                tConv = tfGap1 - tin2
                tin2 = tfGap1
                tin1 = tfGap2
                iter = iter + 1
            Loop Until (Math.Abs(tConv) <= 0.0001) Or (Double.IsNaN(tConv) Or Double.IsInfinity(tConv)) Or iter = 50000

            ' Failure path: a non-finite change or 50000 passes sets Vout(0) = 51 and returns
            ' before this routine writes any other Vout slot.
            If Double.IsNaN(tConv) Or Double.IsInfinity(tConv) Or iter = 50000 Then
                Vout(0) = 51
                Exit Sub
            End If

            ' From here on, TAC2, Ma1p and tac1p follow the stream entering at Vin(7), and TAC1,
            ' Ma2p and tac2p follow the stream entering at Vin(3). TU1p and TU2p are the flows
            ' Vin(1) and Vin(5), and pat is Vin(16).
            tac1p = Vin(7)
            tac2p = Vin(3)
            Ma1p = tOut2
            Ma2p = tOut1
            TU1p = Vin(1)
            TU2p = Vin(5)
            pat = Vin(16)
            If Vin(9) = 0 Or Vin(9) = 1 Then
                ' MollierIntern_Calc is evaluated at each loop outlet temperature with that
                ' stream's inlet humidity. x_sat and temp_sat from the first call decide whether
                ' the Vin(3) stream condenses.
                Call Mollier_Intern.MollierIntern_Calc(Vin(9), Ma2p, pat, Vin(4), airDensity, phiOut, temp_sat, x_sat)
                Call Mollier_Intern.MollierIntern_Calc(Vin(9), Ma1p, pat, Vin(8), airDensity, phiOut2, temp_sat2, x_sat2)

                ' No condensation: the outlet temperatures are those of the loop and both
                ' humidities pass through unchanged, so the ReturnZero ratios after this If come
                ' out 0.
                If x_sat >= Vin(4) Then

                    OkA1 = Vin(4)

                    OkA2 = Vin(8)

                    TAC2 = Ma1p
                    TAC1 = Ma2p

                    Vout(41) = OkA1
                    Vout(28) = OkA2
                    Vout(23) = TAC1
                    Vout(27) = TAC2

                    ' These are temperature changes as fractions of the inlet difference. Example:
                    ' inlets 30 and 10 with TAC1 = 14 and TAC2 = 23.33 give xnO = 0.8 and xpO ≈
                    ' 0.667.
                    xpO = (TAC2 - tac1p) / (tac2p - tac1p)
                    xnO = (tac2p - TAC1) / (tac2p - tac1p)

                    xpA = 0
                    xnA = 0

                ElseIf x_sat < Vin(4) Then

                    ' Condensation: the excess xdeltah20 over saturation is split. xdeltah0, half
                    ' of it, or 0.7 of it when the rounded humidity difference exceeds 0.007, is
                    ' added to the other stream as U02, and the remainder xdeltah00 enters the
                    ' enthalpy balance. Example: Vin(4) = 0.012, x_sat = 0.010 and a difference of
                    ' 0.005 give xdeltah0 = xdeltah00 = 0.001.
                    xdeltah20 = Vin(4) - x_sat
                    dxRound = Math.Round(Vin(4) - Vin(8), 6)
                    If dxRound <= 0.007 Then
                        xdeltah0 = 0.5 * xdeltah20
                    ElseIf dxRound > 0.007 Then
                        xdeltah0 = 0.7 * xdeltah20
                    End If

                    xdeltah00 = xdeltah20 - xdeltah0
                    'U02 is the new value of the humidity at the end of the condensation
                    U02 = Vin(8) + xdeltah0
                    'enthalpy calculation
                    entalpiaINcomp1 = Physical_data.Entalpi(tac1p, Vin(8))
                    entalpiaINcomp2 = Physical_data.Entalpi(tac2p, Vin(4))
                    entalpiaOUTcomp1 = Physical_data.Entalpi(Ma1p, Vin(8))
                    entalpiaOUTcomp2 = Physical_data.Entalpi(Ma2p, x_sat)
                    'difference of enthalpy
                    If Vin(1) <> Vin(5) Then
                        deltaH = Vin(5) * entalpiaINcomp1 + Vin(1) * entalpiaINcomp2 - Vin(5) * entalpiaOUTcomp1 - Vin(1) * entalpiaOUTcomp2 - Vin(1) * xdeltah20 * Physical_data.HeatVaporization(temp_sat)
                    Else
                        deltaH = entalpiaINcomp1 + entalpiaINcomp2 - entalpiaOUTcomp1 - entalpiaOUTcomp2 - xdeltah20 * Physical_data.HeatVaporization(temp_sat)
                    End If
                    TAC2 = Ma1p
                    TAC1 = Ma2p
                    ' associaxial is set only for A1 = 0.002, D1 0 or 1, a flow ratio
                    ' Vin(1)/Vin(5) strictly between 0.95 and 1.005, and tMean ≤ 20. It forces the
                    ' loop mode with steps of 0.028 and 0.0035, and triggers the xpO shift after
                    ' the D1 branches.
                    If A1 = Math.Round(0.002, 4) AndAlso (D1 = 0 Or D1 = 1) Then
                        If (Vin(1) / Vin(5) < 1.005) And (Vin(1) / Vin(5) > 0.95) Then
                            If tMean <= 20 Then
                                associaxial = True
                            End If
                        End If
                    End If

                    iter = 0
                    Dim crossed As Boolean

                    ' Runs at least once. When deltaH already lies within plus or minus 100,
                    ' nothing changes. Otherwise TAC1 and TAC2 step up while deltaH is above the band
                    ' and down while it is below, while shares of xdeltah00 times the latent heat
                    ' move between the outlet enthalpies. A step that jumps straight across the
                    ' band sets crossed and is accepted; only the 50000 cap sets Vout(0) = 51.
                    ' deltaH is taken before each step, as in the other loops.
                    Do
                        If deltaH > 100 Or deltaH < -100 Then
                            zeroOld = deltaH
                            ' Mode choice: a rounded humidity difference below 0.007, or
                            ' associaxial, moves TAC1 by 0.028 and TAC2 by 0.0035 per step;
                            ' otherwise the steps are 0.005 and 0.00165. The modes also differ in
                            ' the latent shares of xdeltah00 given to each outlet and in the
                            ' flow-ratio factors on the downward side.
                            If dxRound < 0.007 Or associaxial Then
                                If deltaH > 100 Then
                                    entalpiaINcomp1 = Physical_data.Entalpi(tac1p, Vin(8))
                                    entalpiaINcomp2 = Physical_data.Entalpi(tac2p, Vin(4))
                                    entalpiaOUTcomp1 = Physical_data.Entalpi(TAC2, U02) - 0.1 * xdeltah00 * Physical_data.HeatVaporization(temp_sat)
                                    entalpiaOUTcomp2 = Physical_data.Entalpi(TAC1, x_sat) + 0.6 * xdeltah00 * Physical_data.HeatVaporization(temp_sat)
                                    If Vin(1) <> Vin(5) Then
                                        deltaH = Vin(5) * entalpiaINcomp1 + Vin(1) * entalpiaINcomp2 - Vin(5) * entalpiaOUTcomp1 - Vin(1) * entalpiaOUTcomp2 - Vin(1) * 0.3 * xdeltah00 * Physical_data.HeatVaporization(temp_sat)
                                    Else
                                        deltaH = entalpiaINcomp1 + entalpiaINcomp2 - entalpiaOUTcomp1 - entalpiaOUTcomp2 - 0.3 * xdeltah00 * Physical_data.HeatVaporization(temp_sat)
                                    End If
                                    TAC2 = TAC2 + 0.0035
                                    TAC1 = TAC1 + 0.028
                                ElseIf deltaH < -100 Then
                                    entalpiaINcomp1 = Physical_data.Entalpi(tac1p, Vin(8))
                                    entalpiaINcomp2 = Physical_data.Entalpi(tac2p, Vin(4))
                                    entalpiaOUTcomp1 = Physical_data.Entalpi(TAC2, U02) - 0.2 * (Vin(5) / Vin(1)) * xdeltah00 * Physical_data.HeatVaporization(temp_sat)
                                    entalpiaOUTcomp2 = Physical_data.Entalpi(TAC1, x_sat) + 0.5 * (Vin(1) / Vin(5)) * xdeltah00 * Physical_data.HeatVaporization(temp_sat)
                                    If Vin(1) <> Vin(5) Then
                                        deltaH = Vin(5) * entalpiaINcomp1 + Vin(1) * entalpiaINcomp2 - Vin(5) * entalpiaOUTcomp1 - Vin(1) * entalpiaOUTcomp2 - Vin(1) * 0.3 * xdeltah00 * Physical_data.HeatVaporization(temp_sat)
                                    Else
                                        deltaH = entalpiaINcomp1 + entalpiaINcomp2 - entalpiaOUTcomp1 - entalpiaOUTcomp2 - 0.3 * xdeltah00 * Physical_data.HeatVaporization(temp_sat)
                                    End If
                                    TAC2 = TAC2 - 0.0035
                                    TAC1 = TAC1 - 0.028
                                End If
                            ElseIf dxRound >= 0.007 And Not associaxial Then
                                If deltaH > 100 Then
                                    entalpiaINcomp1 = Physical_data.Entalpi(tac1p, Vin(8))
                                    entalpiaINcomp2 = Physical_data.Entalpi(tac2p, Vin(4))
                                    entalpiaOUTcomp1 = Physical_data.Entalpi(TAC2, U02) - 0.2 * xdeltah00 * Physical_data.HeatVaporization(temp_sat)
                                    entalpiaOUTcomp2 = Physical_data.Entalpi(TAC1, x_sat) + 0.4 * xdeltah00 * Physical_data.HeatVaporization(temp_sat)
                                    If Vin(1) <> Vin(5) Then
                                        deltaH = Vin(5) * entalpiaINcomp1 + Vin(1) * entalpiaINcomp2 - Vin(5) * entalpiaOUTcomp1 - Vin(1) * entalpiaOUTcomp2 - Vin(1) * 0.4 * xdeltah00 * Physical_data.HeatVaporization(temp_sat)
                                    Else
                                        deltaH = entalpiaINcomp1 + entalpiaINcomp2 - entalpiaOUTcomp1 - entalpiaOUTcomp2 - 0.4 * xdeltah00 * Physical_data.HeatVaporization(temp_sat)
                                    End If
                                    TAC2 = TAC2 + 0.00165
                                    TAC1 = TAC1 + 0.005
                                ElseIf deltaH < -100 Then
                                    entalpiaINcomp1 = Physical_data.Entalpi(tac1p, Vin(8))
                                    entalpiaINcomp2 = Physical_data.Entalpi(tac2p, Vin(4))
                                    entalpiaOUTcomp1 = Physical_data.Entalpi(TAC2, U02) - 0.5 * (Vin(5) / Vin(1)) * xdeltah00 * Physical_data.HeatVaporization(temp_sat)
                                    entalpiaOUTcomp2 = Physical_data.Entalpi(TAC1, x_sat) + 0.3 * (Vin(1) / Vin(5)) * xdeltah00 * Physical_data.HeatVaporization(temp_sat)
                                    If Vin(1) <> Vin(5) Then
                                        deltaH = Vin(5) * entalpiaINcomp1 + Vin(1) * entalpiaINcomp2 - Vin(5) * entalpiaOUTcomp1 - Vin(1) * entalpiaOUTcomp2 - Vin(1) * 0.2 * xdeltah00 * Physical_data.HeatVaporization(temp_sat)
                                    Else
                                        deltaH = entalpiaINcomp1 + entalpiaINcomp2 - entalpiaOUTcomp1 - entalpiaOUTcomp2 - 0.2 * xdeltah00 * Physical_data.HeatVaporization(temp_sat)
                                    End If
                                    TAC2 = TAC2 - 0.00165
                                    TAC1 = TAC1 - 0.005
                                End If
                            End If
                        End If
                        ' zeroOld holds deltaH from before this step, so a sign change straight
                        ' across the ±100 band ends the loop with the stepped temperatures kept.
                        If (zeroOld > 100 And deltaH < -100) Or (zeroOld < -100 And deltaH > 100) Then
                            crossed = True
                        Else
                            crossed = False
                        End If
                        iter = iter + 1
                    Loop Until (deltaH <= 100 And deltaH >= -100) Or crossed Or iter = 50000

                    If iter = 50000 Then
                        Vout(0) = 51
                        Exit Sub
                    End If
                    OkA1 = x_sat
                    OkA2 = U02
                    deltahsep = xdeltah00
                    ' TAC2 differing from Ma1p means at least one step was taken. In both arms the
                    ' ratios are formed from the final TAC1/TAC2 against the inlet temperatures.
                    If TAC2 <> Ma1p Then
                        Vout(23) = TAC1
                        Vout(27) = TAC2
                        xpO = (TAC2 - tac1p) / (tac2p - tac1p)
                        xnO = (tac2p - TAC1) / (tac2p - tac1p)
                    Else
                        Vout(27) = TAC2
                        Vout(23) = TAC1
                        xnO = (Vin(3) - Vout(23)) / (Vin(3) - Vin(7))
                        xpO = (Vout(27) - Vin(7)) / (Vin(3) - Vin(7))
                    End If
                End If
                ' The humidity outputs are x_sat and U02 after condensation, and the inlets
                ' otherwise. xpA and xnA are the humidity changes as fractions of the inlet
                ' difference, made 0 by ReturnZero when the inlet humidities are equal.
                Vout(41) = OkA1
                Vout(28) = OkA2
                Vout(33) = temp_sat
                xpA = ReturnZero(Vin(4) - Vout(41), Vin(4) - Vin(8))
                xnA = ReturnZero(Vout(28) - Vin(8), Vin(4) - Vin(8))
            ElseIf Vin(9) = 6 Then
                ' D1 = 6 starts from the loop's latent outlets uOut1/uOut2 instead of the inlet
                ' humidities, and tests saturation against uOut1.
                Vout(41) = uOut1
                Vout(28) = uOut2
                Call Mollier_Intern.MollierIntern_Calc(Vin(9), Ma2p, pat, Vout(41), airDensity, phiOut, temp_sat, x_sat)
                Call Mollier_Intern.MollierIntern_Calc(Vin(9), Ma1p, pat, Vout(28), airDensity, phiOut2, temp_sat2, x_sat2)

                If x_sat >= Vout(41) Then

                    OkA1 = Vout(41)
                    OkA2 = Vout(28)

                    xpA = 0
                    xnA = 0

                    TAC2 = Ma1p
                    TAC1 = Ma2p

                    Vout(23) = TAC1
                    Vout(27) = TAC2

                    Vout(41) = OkA1
                    Vout(28) = OkA2
                    entalpiaOUTcomp1 = Physical_data.Entalpi(TAC2, Vout(28))
                    entalpiaOUTcomp2 = Physical_data.Entalpi(TAC1, Vout(41))

                    xpO = (Vout(27) - Vin(7)) / (Vin(3) - Vin(7))
                    xnO = (Vin(3) - Vout(23)) / (Vin(3) - Vin(7))
                    xpA = ReturnZero(Vin(4) - Vout(41), Vin(4) - Vin(8))
                    xnA = ReturnZero(Vout(28) - Vin(8), Vin(4) - Vin(8))

                ElseIf x_sat < Vout(41) Then

                    ' The excess over saturation is split as for D1 0 and 1, but with 0.85 instead
                    ' of 0.7 above a humidity difference of 0.007, and the difference is compared
                    ' unrounded.
                    xdeltah20 = Vout(41) - x_sat
                    Dim dxDiff As Double = Vin(4) - Vin(8)

                    If dxDiff <= 0.007 Then
                        xdeltah0 = 0.5 * xdeltah20
                    ElseIf dxDiff > 0.007 Then
                        xdeltah0 = 0.85 * xdeltah20
                    End If

                    xdeltah00 = xdeltah20 - xdeltah0
                    'U02 is the new value of the humidity at the end of the condensation
                    U02 = Vout(28) + xdeltah0

                    'enthalpy calculation
                    entalpiaINcomp1 = Physical_data.Entalpi(tac1p, Vin(8))
                    entalpiaINcomp2 = Physical_data.Entalpi(tac2p, Vin(4))
                    entalpiaOUTcomp1 = Physical_data.Entalpi(Ma1p, Vout(28))
                    entalpiaOUTcomp2 = Physical_data.Entalpi(Ma2p, Vout(41))

                    'difference of enthalpy
                    deltaH = entalpiaINcomp1 + entalpiaINcomp2 - entalpiaOUTcomp1 - entalpiaOUTcomp2 - xdeltah20 * 2500000
                    ' The starting deltaH just above uses the fixed factor 2500000 and the
                    ' unweighted sum for every flow pair. The loop steps instead use
                    ' HeatVaporization(temp_sat) and flow weighting.
                    TAC2 = Ma1p
                    TAC1 = Ma2p
                    ' flip becomes 1 when deltaH jumps across the ±100 band between two passes.
                    ' zeroPrev starts at 0, so the first pass cannot flip.
                    Dim zeroPrev As Double = 0
                    Dim flip As Integer = 0
                    If A1 = Math.Round(0.002, 4) AndAlso (D1 = 0 Or D1 = 1) Then
                        If (Vin(1) / Vin(5) < 1.005) And (Vin(1) / Vin(5) > 0.95) Then
                            If tMean <= 20 Then
                                associaxial = True
                            End If
                        End If
                    End If

                    iter = 0

                    ' Unlike the D1 0/1 loop, this one tests before each pass, so a starting
                    ' deltaH within ±100 runs no pass, iter stays 0 and the temperatures remain
                    ' the loop outlets. The step sizes and latent shares match the D1 0/1 modes.
                    Do While (deltaH > 100 Or deltaH < -100) And flip = 0 And iter < 50000
                        iter = iter + 1

                        If dxDiff < 0.007 Or associaxial Then
                            If deltaH > 100 Then
                                entalpiaINcomp1 = Physical_data.Entalpi(tac1p, Vin(8))
                                entalpiaINcomp2 = Physical_data.Entalpi(tac2p, Vin(4))
                                entalpiaOUTcomp1 = Physical_data.Entalpi(TAC2, U02) - 0.1 * xdeltah00 * Physical_data.HeatVaporization(temp_sat)
                                entalpiaOUTcomp2 = Physical_data.Entalpi(TAC1, x_sat) + 0.6 * xdeltah00 * Physical_data.HeatVaporization(temp_sat)
                                ' Flows are compared at four decimals here, so flows that differ
                                ' only beyond that use the unweighted form.
                                If Math.Round(Vin(1), 4) <> Math.Round(Vin(5), 4) Then
                                    deltaH = Vin(5) * entalpiaINcomp1 + Vin(1) * entalpiaINcomp2 - Vin(5) * entalpiaOUTcomp1 - Vin(1) * entalpiaOUTcomp2 - Vin(1) * 0.3 * xdeltah00 * Physical_data.HeatVaporization(temp_sat)
                                Else
                                    deltaH = entalpiaINcomp1 + entalpiaINcomp2 - entalpiaOUTcomp1 - entalpiaOUTcomp2 - 0.3 * xdeltah00 * Physical_data.HeatVaporization(temp_sat)
                                End If
                                TAC1 = TAC1 + 0.028
                                TAC2 = TAC2 + 0.0035
                            ElseIf deltaH < -100 Then
                                entalpiaINcomp1 = Physical_data.Entalpi(tac1p, Vin(8))
                                entalpiaINcomp2 = Physical_data.Entalpi(tac2p, Vin(4))
                                entalpiaOUTcomp1 = Physical_data.Entalpi(TAC2, U02) - 0.2 * (Vin(5) / Vin(1)) * xdeltah00 * Physical_data.HeatVaporization(temp_sat)
                                entalpiaOUTcomp2 = Physical_data.Entalpi(TAC1, x_sat) + 0.5 * (Vin(1) / Vin(5)) * xdeltah00 * Physical_data.HeatVaporization(temp_sat)
                                If Math.Round(Vin(1), 4) <> Math.Round(Vin(5), 4) Then
                                    deltaH = Vin(5) * entalpiaINcomp1 + Vin(1) * entalpiaINcomp2 - Vin(5) * entalpiaOUTcomp1 - Vin(1) * entalpiaOUTcomp2 - Vin(1) * 0.3 * xdeltah00 * Physical_data.HeatVaporization(temp_sat)
                                Else
                                    deltaH = entalpiaINcomp1 + entalpiaINcomp2 - entalpiaOUTcomp1 - entalpiaOUTcomp2 - 0.3 * xdeltah00 * Physical_data.HeatVaporization(temp_sat)
                                End If
                                TAC2 = TAC2 - 0.0035
                                TAC1 = TAC1 - 0.028
                            End If
                        ElseIf dxDiff >= 0.007 And Not associaxial Then
                            If deltaH > 100 Then
                                entalpiaINcomp1 = Physical_data.Entalpi(tac1p, Vin(8))
                                entalpiaINcomp2 = Physical_data.Entalpi(tac2p, Vin(4))
                                entalpiaOUTcomp1 = Physical_data.Entalpi(TAC2, U02) - 0.2 * xdeltah00 * Physical_data.HeatVaporization(temp_sat)
                                entalpiaOUTcomp2 = Physical_data.Entalpi(TAC1, x_sat) + 0.4 * xdeltah00 * Physical_data.HeatVaporization(temp_sat)
                                If Math.Round(Vin(1), 4) <> Math.Round(Vin(5), 4) Then
                                    deltaH = Vin(5) * entalpiaINcomp1 + Vin(1) * entalpiaINcomp2 - Vin(5) * entalpiaOUTcomp1 - Vin(1) * entalpiaOUTcomp2 - Vin(1) * 0.4 * xdeltah00 * Physical_data.HeatVaporization(temp_sat)
                                Else
                                    deltaH = entalpiaINcomp1 + entalpiaINcomp2 - entalpiaOUTcomp1 - entalpiaOUTcomp2 - 0.4 * xdeltah00 * Physical_data.HeatVaporization(temp_sat)
                                End If
                                TAC2 = TAC2 + 0.00165
                                TAC1 = TAC1 + 0.005
                            ElseIf deltaH < -100 Then
                                entalpiaINcomp1 = Physical_data.Entalpi(tac1p, Vin(8))
                                entalpiaINcomp2 = Physical_data.Entalpi(tac2p, Vin(4))
                                entalpiaOUTcomp1 = Physical_data.Entalpi(TAC2, U02) - 0.5 * (Vin(5) / Vin(1)) * xdeltah00 * Physical_data.HeatVaporization(temp_sat)
                                entalpiaOUTcomp2 = Physical_data.Entalpi(TAC1, x_sat) + 0.3 * (Vin(1) / Vin(5)) * xdeltah00 * Physical_data.HeatVaporization(temp_sat)
                                If Math.Round(Vin(1), 4) <> Math.Round(Vin(5), 4) Then
                                    deltaH = Vin(5) * entalpiaINcomp1 + Vin(1) * entalpiaINcomp2 - Vin(5) * entalpiaOUTcomp1 - Vin(1) * entalpiaOUTcomp2 - Vin(1) * 0.2 * xdeltah00 * Physical_data.HeatVaporization(temp_sat)
                                Else
                                    deltaH = entalpiaINcomp1 + entalpiaINcomp2 - entalpiaOUTcomp1 - entalpiaOUTcomp2 - 0.2 * xdeltah00 * Physical_data.HeatVaporization(temp_sat)
                                End If
                                TAC2 = TAC2 - 0.00165
                                TAC1 = TAC1 - 0.005
                            End If
                        End If
                        If (zeroPrev > 100 And deltaH < -100) Or (zeroPrev < -100 And deltaH > 100) Then
                            flip = 1
                        Else
                            flip = 0
                        End If
                        zeroPrev = deltaH
                    Loop

                    ' Reaching 50000 passes returns with Vout(0) = 51, while a flip is accepted as
                    ' converged.
                    If iter = 50000 Then
                        Vout(0) = 51
                        Exit Sub
                    End If
                    OkA1 = x_sat
                    OkA2 = U02
                    deltahsep = xdeltah00
                    ' When TAC2, rounded to three decimals, still equals Ma1p, the temperatures
                    ' are reset exactly to the loop outlets before the ratios are formed.
                    If Math.Round(TAC2, 3) <> Math.Round(Ma1p, 3) Then
                        Vout(23) = TAC1
                        Vout(27) = TAC2
                        xpO = (TAC2 - tac1p) / (tac2p - tac1p)
                        xnO = (tac2p - TAC1) / (tac2p - tac1p)
                    Else
                        TAC1 = Ma2p
                        TAC2 = Ma1p
                        Vout(23) = TAC1
                        Vout(27) = TAC2
                        xpO = (TAC2 - tac1p) / (tac2p - tac1p)
                        xnO = (tac2p - TAC1) / (tac2p - tac1p)
                    End If
                End If

                Vout(41) = OkA1
                Vout(28) = OkA2
                ' Vout(30) receives deltahsep here, but the output section later overwrites it
                ' with deltahsep times TU1p.
                Vout(30) = deltahsep
                Vout(33) = temp_sat

                xpA = ReturnZero(Vin(4) - Vout(41), Vin(4) - Vin(8))
                xnA = ReturnZero(Vout(28) - Vin(8), Vin(4) - Vin(8))

            ElseIf Vin(9) = 5 Or Vin(9) = 7 Or Vin(9) = 4 Then
                ' D1 4, 5 and 7 keep the loop's outlet temperatures and latent humidities, then
                ' test saturation of the Vin(3) stream at TAC1.
                TAC2 = tOut2
                TAC1 = tOut1
                Vout(41) = uOut1
                Vout(28) = uOut2
                Call Mollier_Intern.MollierIntern_Calc(Vin(9), TAC1, pat, Vout(41), airDensity, phiOut, temp_sat, x_sat)
                Call Mollier_Intern.MollierIntern_Calc(Vin(9), TAC2, pat, Vout(28), airDensity, phiOut2, temp_sat2, x_sat2)
                ' If saturation is at or below uOut1, that stream's humidity is capped at x_sat
                ' and the surplus moves to the other stream, keeping uOut1 + uOut2 unchanged.
                ' Example: uOut1 = 0.012, x_sat = 0.011 and uOut2 = 0.008 give 0.011 and 0.009.
                ' xdeltah00 is 0 in both arms, so the latent terms below vanish.
                If x_sat <= Vout(41) Then
                    Vout(41) = x_sat
                    Vout(28) = uOut2 + (uOut1 - x_sat)
                    xdeltah00 = 0
                Else
                    Vout(41) = uOut1
                    Vout(28) = uOut2
                    xdeltah00 = 0
                End If
                xpO = (TAC2 - tac1p) / (tac2p - tac1p)
                xnO = (tac2p - TAC1) / (tac2p - tac1p)
                entalpiaINcomp1 = Physical_data.Entalpi(tac1p, Vin(8))
                entalpiaINcomp2 = Physical_data.Entalpi(tac2p, Vin(4))
                entalpiaOUTcomp1 = Physical_data.Entalpi(TAC2, Vout(28))
                entalpiaOUTcomp2 = Physical_data.Entalpi(TAC1, Vout(41))
                If Vin(1) <> Vin(5) Then
                    deltaH = Vin(5) * entalpiaINcomp1 + Vin(1) * entalpiaINcomp2 - Vin(5) * entalpiaOUTcomp1 - Vin(1) * entalpiaOUTcomp2 - xdeltah00 * Physical_data.HeatVaporization(temp_sat)
                Else
                    deltaH = entalpiaINcomp1 + entalpiaINcomp2 - entalpiaOUTcomp1 - entalpiaOUTcomp2 - Vin(1) * xdeltah00 * 2500000
                End If
                ' ratioH is weighted inlet enthalpy over weighted outlet enthalpy. Within 0.99 to
                ' 1.0015, or up to 1.0018 when Vin(5) < Vin(1) above 20 degrees, deltaH is set to
                ' 0 and the loop below makes no step.
                ratioH = (Vin(5) * entalpiaINcomp1 + Vin(1) * entalpiaINcomp2) / (Vin(5) * entalpiaOUTcomp1 + Vin(1) * entalpiaOUTcomp2)
                If xdeltah00 = 0 And Math.Round(ratioH, 5) < 1.0015 And Math.Round(ratioH, 5) > 0.99 Then
                    deltaH = 0
                ElseIf Vin(5) < Vin(1) And tMean > 20 And (xdeltah00 = 0 And Math.Round(ratioH, 5) < 1.0018 And Math.Round(ratioH, 5) > 0.99) Then
                    deltaH = 0
                End If

                iter = 0
                ' The loop runs at least once and steps only while deltaH is outside ±100. Each
                ' step evaluates deltaH at the current values, then moves TAC1 and TAC2. Except
                ' for a negative imbalance below 0 degrees of tMean, it also moves the outlet
                ' humidities in opposite directions. Here the cap is 500000 passes.
                Do
                    If deltaH < -100 Then
                        'parameters enthalpy calculation
                        entalpiaINcomp1 = Physical_data.Entalpi(tac1p, Vin(8))
                        entalpiaINcomp2 = Physical_data.Entalpi(tac2p, Vin(4))
                        entalpiaOUTcomp1 = Physical_data.Entalpi(TAC2, Vout(28)) - 0.2 * xdeltah00 * Physical_data.HeatVaporization(temp_sat)
                        entalpiaOUTcomp2 = Physical_data.Entalpi(TAC1, Vout(41)) + 0.3 * xdeltah00 * Physical_data.HeatVaporization(temp_sat)
                        'difference of enthalpy
                        If Vin(1) <> Vin(5) Then
                            deltaH = Vin(5) * entalpiaINcomp1 + Vin(1) * entalpiaINcomp2 - Vin(5) * entalpiaOUTcomp1 - Vin(1) * entalpiaOUTcomp2 - 0.5 * Vin(1) * xdeltah00 * Physical_data.HeatVaporization(temp_sat)
                        Else
                            deltaH = entalpiaINcomp1 + entalpiaINcomp2 - entalpiaOUTcomp1 - entalpiaOUTcomp2 - 0.5 * Vin(1) * xdeltah00 * Physical_data.HeatVaporization(temp_sat)
                        End If
                        'if no condensation
                        If xdeltah00 = 0 Then
                            ' Below 0 degrees, a negative imbalance moves TAC2 down by 0.005 and
                            ' TAC1 up by 0.0025 without touching the humidities. Otherwise TAC2
                            ' moves down by 0.0025 and TAC1 up by 0.001, while Vout(41) rises by
                            ' 0.000005 and Vout(28) falls by 0.000007.
                            If tMean < 0 Then
                                TAC2 = TAC2 - 0.005
                                TAC1 = TAC1 + 0.0025
                            Else
                                TAC2 = TAC2 - 0.0025
                                TAC1 = TAC1 + 0.001
                                Vout(41) = Vout(41) + 0.000005
                                Vout(28) = Vout(28) - 0.000007

                            End If
                        Else
                            TAC2 = TAC2 - 0.003
                            TAC1 = TAC1 + 0.001
                        End If
                    ElseIf deltaH > 100 Then
                        'parameters enthalpy calculation
                        entalpiaINcomp1 = Physical_data.Entalpi(tac1p, Vin(8))
                        entalpiaINcomp2 = Physical_data.Entalpi(tac2p, Vin(4))
                        entalpiaOUTcomp1 = Physical_data.Entalpi(TAC2, Vout(28)) - 0.1 * xdeltah00 * 2500000
                        entalpiaOUTcomp2 = Physical_data.Entalpi(TAC1, Vout(41)) + 0.4 * xdeltah00 * 2500000
                        'difference of enthalpy
                        If Vin(1) <> Vin(5) Then
                            deltaH = Vin(5) * entalpiaINcomp1 + Vin(1) * entalpiaINcomp2 - Vin(5) * entalpiaOUTcomp1 - Vin(1) * entalpiaOUTcomp2 - 0.5 * Vin(1) * xdeltah00 * Physical_data.HeatVaporization(temp_sat)
                        Else
                            deltaH = entalpiaINcomp1 + entalpiaINcomp2 - entalpiaOUTcomp1 - entalpiaOUTcomp2 - 0.5 * Vin(1) * xdeltah00 * 2500000
                        End If
                        'if no condensation
                        If xdeltah00 = 0 Then
                            TAC2 = TAC2 + 0.0025
                            TAC1 = TAC1 - 0.001
                            Vout(41) = Vout(41) - 0.000005
                            Vout(28) = Vout(28) + 0.000007
                        Else
                            TAC2 = TAC2 - 0.003
                            TAC1 = TAC1 + 0.001
                        End If
                    End If
                    iter = iter + 1
                Loop Until (deltaH > -100 And deltaH < 100) Or iter = 500000
                ' The failure code is the same as elsewhere. On success, the stepped TAC1/TAC2 and
                ' humidities become the outputs and the ratios are formed from them.
                If iter = 500000 Then
                    Vout(0) = 51
                    Exit Sub
                End If
                Vout(27) = TAC2
                Vout(23) = TAC1
                xnO = (Vin(3) - Vout(23)) / (Vin(3) - Vin(7))
                xpO = (Vout(27) - Vin(7)) / (Vin(3) - Vin(7))
                xpA = ReturnZero(Vin(4) - Vout(41), Vin(4) - Vin(8))
                xnA = ReturnZero(Vout(28) - Vin(8), Vin(4) - Vin(8))
                Vout(33) = temp_sat
            End If

            ' associaxial can only be True for D1 0 or 1 after condensation. xpO is shifted by
            ' (associaxial1 + associaxial2·m)/100, with m = mb01 clamped to [1.62, 4.32]: m = 1.62
            ' lowers xpO by about 0.0299, and m = 4.32 lowers it by about 0.0099.
            If associaxial Then
                associaxial1 = -4.1925926
                associaxial2 = 0.74074074
                If mb01 < 1.62 Then
                    xpO = (xpO * 100 + (associaxial1 + associaxial2 * 1.62)) / 100
                ElseIf mb01 >= 1.62 And mb01 < 4.32 Then
                    xpO = (xpO * 100 + (associaxial1 + associaxial2 * mb01)) / 100
                Else
                    xpO = (xpO * 100 + (associaxial1 + associaxial2 * 4.32)) / 100
                End If
                'NEW ENTALPY CALCULATION
                TAC2 = (tac2p - tac1p) * xpO + tac1p
                ' TAC2 is rebuilt from the new xpO, and outlet enthalpy is moved between the
                ' streams so that their sum stays constant: entalpiaOUTcomp2 gains what
                ' entalpiaOUTcomp1 loses. The old entalpiaOUTcomp1 is the value last assigned in
                ' the condensation branch.
                deltaaux = entalpiaOUTcomp1
                entalpiaOUTcomp1 = Physical_data.Entalpi(TAC2, Vout(28))
                entalpiaOUTcomp2 += deltaaux - entalpiaOUTcomp1
                'TAC1 new temperature
                TAC1 = (entalpiaOUTcomp2 / 1000 - 2500 * Vout(41)) / (1.005 + Vout(41) * 1.86)
                ' TAC1 above solves h/1000 = 1.005·t + x·(2500 + 1.86·t) for t with x = Vout(41),
                ' so it is the temperature matching the adjusted enthalpy at the current humidity.
                Vout(27) = TAC2
                Vout(23) = TAC1
            End If
            ' A further adjustment applies for A1 = 0.0018 with D1 = 6 and a flow ratio strictly
            ' between 0.95 and 1.005, split at tMean = 20, which is the arithmetic mean for D1 6.
            ' At or below 20, xpO drops by 0.011, and xnA drops by 0.041 when above 0.033. Above
            ' 20, xnO drops by 0.018, and xpA drops by 0.046 when above 0.037.
            If A1 = Math.Round(0.0018, 4) AndAlso D1 = 6 AndAlso (Vin(1) / Vin(5) < 1.005 And Vin(1) / Vin(5) > 0.95) Then
                If tMean <= 20 Then
                    xpO = (xpO * 100 - 1.1) / 100
                    If xnA > 0.033 Then xnA = (xnA * 100 - 4.1) / 100

                    TAC2 = (tac2p - tac1p) * xpO + tac1p
                    uout1ref = Vout(28)
                    ' Vout(28) is rebuilt from the reduced xnA, and Vout(41) is shifted by the
                    ' same magnitude: downward when Vin(8) exceeds the previous Vout(28), upward
                    ' otherwise. The enthalpy transfer and the TAC1 inversion then follow the
                    ' associaxial pattern.
                    Vout(28) = Vin(8) + xnA * (Vin(4) - Vin(8))
                    If Vin(8) > uout1ref Then
                        deltauout1 = Math.Abs(Vout(28) - uout1ref)
                        Vout(41) = Vout(41) - deltauout1
                    Else
                        deltauout1 = Math.Abs(Vout(28) - uout1ref)
                        Vout(41) = Vout(41) + deltauout1
                    End If
                    deltaaux = entalpiaOUTcomp1
                    entalpiaOUTcomp1 = Physical_data.Entalpi(TAC2, Vout(28))
                    entalpiaOUTcomp2 += deltaaux - entalpiaOUTcomp1

                    TAC1 = (entalpiaOUTcomp2 / 1000 - 2500 * Vout(41)) / (1.005 + Vout(41) * 1.86)
                    Vout(27) = TAC2
                    Vout(23) = TAC1
                Else
                    ' This is the mirror case. TAC1 comes from the reduced xnO, Vout(41) from the
                    ' reduced xpA, and Vout(28) shifts by the same magnitude. entalpiaOUTcomp1
                    ' absorbs the change of entalpiaOUTcomp2, and TAC2 is solved from it with the
                    ' same inversion at x = Vout(28).
                    xnO = (xnO * 100 - 1.8) / 100
                    If xpA > 0.037 Then xpA = (xpA * 100 - 4.6) / 100

                    TAC1 = tac2p - (tac2p - tac1p) * xnO
                    uin1ref = Vout(41)
                    Vout(41) = Vin(4) - xpA * (Vin(4) - Vin(8))
                    If Vin(4) > uin1ref Then
                        deltauout1 = Math.Abs(Vout(41) - uin1ref)
                        Vout(28) = Vout(28) - deltauout1
                    Else
                        deltauout1 = Math.Abs(Vout(41) - uin1ref)
                        Vout(28) = Vout(28) + deltauout1
                    End If
                    deltaaux = entalpiaOUTcomp2
                    entalpiaOUTcomp2 = Physical_data.Entalpi(TAC1, Vout(41))
                    entalpiaINcomp1 = Physical_data.Entalpi(Vin(7), Vin(8))
                    entalpiaINcomp2 = Physical_data.Entalpi(Vin(3), Vin(4))
                    entalpiaOUTcomp1 += deltaaux - entalpiaOUTcomp2
                    'new imposed temperature
                    TAC2 = (entalpiaOUTcomp1 / 1000 - 2500 * Vout(28)) / (1.005 + Vout(28) * 1.86)
                    Vout(27) = TAC2
                    Vout(23) = TAC1
                End If
            End If
            ' Equal inlet humidities force both humidity ratios to 0, whatever the earlier
            ' adjustments did.
            If Vin(4) = Vin(8) Then
                xpA = 0
                xnA = 0
            End If
            ' Ratios above 1 are capped at 0.98, and the matching humidity output is rebuilt from
            ' the capped ratio. xpA is checked first, and when it is capped, xnA is left as it is.
            If xpA > 1 Then
                xpA = 0.98
                Vout(41) = Vin(4) - xpA * (Vin(4) - Vin(8))
            ElseIf xnA > 1 Then
                xnA = 0.98
                Vout(28) = Vin(8) + xnA * (Vin(4) - Vin(8))
            End If
            ' D1 = 4 lowers both humidity ratios by 0.01 and rebuilds both humidity outputs from
            ' them. For a positive inlet difference, Vout(41) rises and Vout(28) falls by 0.01
            ' times that difference.
            If D1 = 4 Then
                xpA = xpA - 0.01
                xnA = xnA - 0.01
                Vout(41) = Vin(4) - xpA * (Vin(4) - Vin(8))
                Vout(28) = Vin(8) + xnA * (Vin(4) - Vin(8))
            End If
            ' The final enthalpies use the outlet temperatures and humidities as finally written
            ' to Vout, after every adjustment above.
            entalpiaINcomp1 = Physical_data.Entalpi(Vin(7), Vin(8))
            entalpiaINcomp2 = Physical_data.Entalpi(Vin(3), Vin(4))
            'enthalpy calculation after the evaporation/condensation unit
            entalpiaOUTcomp1 = Physical_data.Entalpi(Vout(27), Vout(28))
            entalpiaOUTcomp2 = Physical_data.Entalpi(Vout(23), Vout(41))
            ' deltah2 is the enthalpy rise of the Vin(7) stream times its flow TU2p, and it is
            ' reported in Vout(29).
            deltah2 = TU2p * (entalpiaOUTcomp1 - entalpiaINcomp1)
            ' rifraz1 and rifraz2 express each stream's enthalpy change as a fraction of the inlet
            ' enthalpy difference. Example: inlet enthalpies of 60000 and 30000 with outlets of
            ' 36000 and 54000 give 0.8 for both.
            rifraz1 = (entalpiaINcomp2 - entalpiaOUTcomp2) / (entalpiaINcomp2 - entalpiaINcomp1)
            rifraz2 = (entalpiaOUTcomp1 - entalpiaINcomp1) / (entalpiaINcomp2 - entalpiaINcomp1)
            ' When a fraction exceeds both the temperature ratio and the humidity ratio of its
            ' stream, both fractions are recomputed with zero humidity, that is, from temperatures
            ' alone.
            If (rifraz1 > xnO And rifraz1 > xpA) Or (rifraz2 > xpO And rifraz2 > xnA) Then
                entalpiaINcomp1 = Physical_data.Entalpi(Vin(7), 0)
                entalpiaINcomp2 = Physical_data.Entalpi(Vin(3), 0)
                entalpiaOUTcomp1 = Physical_data.Entalpi(Vout(27), 0)
                entalpiaOUTcomp2 = Physical_data.Entalpi(Vout(23), 0)
                rifraz1 = (entalpiaINcomp2 - entalpiaOUTcomp2) / (entalpiaINcomp2 - entalpiaINcomp1)
                rifraz2 = (entalpiaOUTcomp1 - entalpiaINcomp1) / (entalpiaINcomp2 - entalpiaINcomp1)
            End If
            'OUTPUT

            Vout(1) = Vin(1)
            ' Vout(1) to Vout(19) echo the inputs, including any default written into Vin(11)
            ' above.
            Vout(2) = Vin(2)
            Vout(3) = Vin(3)
            Vout(4) = Vin(4)
            Vout(5) = Vin(5)
            Vout(6) = Vin(6)
            Vout(7) = Vin(7)
            Vout(8) = Vin(8)
            Vout(9) = Vin(9)
            Vout(10) = Vin(10)
            Vout(11) = Vin(11)
            Vout(12) = Vin(12)
            Vout(13) = Vin(13)
            Vout(14) = Vin(14)
            Vout(15) = Vin(15)
            Vout(16) = Vin(16)
            Vout(17) = Vin(17)
            Vout(18) = Vin(18)
            Vout(19) = Vin(19)

            Vout(21) = TU1p
            ' TAC1 and TAC2 are written again, so the values callers see include every adjustment
            ' made to them. The humidity ratios are floored at 0 here, while xnO and xpO are
            ' written as computed.
            Vout(23) = TAC1
            Vout(31) = xnO
            Vout(39) = Math.Max(0, xpA)

            Vout(25) = TU2p
            Vout(27) = TAC2
            Vout(32) = xpO
            Vout(40) = Math.Max(0, xnA)

            Vout(29) = deltah2
            ' Vout(30) is the separated excess times TU1p, which is 0 whenever no condensation
            ' path set deltahsep.
            Vout(30) = deltahsep * TU1p

        End If

    End Sub
End Module
