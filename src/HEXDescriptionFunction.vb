''' <summary>
''' Turns numeric selections, each passed as a Double, into the short letter or digit codes of a
''' product designation, one function per field. Each function compares its input with exact
''' equality against a fixed set of values, so a fractional or unlisted value drops to that
''' function's fallback. The fallbacks differ: "0", "CI", "Not Valid" or "not valid". Hub, drive and
''' belt functions first let a second input replace the choice, changing only their local copy. No
''' state is shared, so the functions can be called in any order and each result depends only on its
''' own arguments.
''' </summary>
Module HEXDescriptionFunction

    ''' <summary>
    ''' Any value other than 0 gives "E".
    ''' </summary>
    Function HEXChoiceDescription(ByVal CasingChoice As Double) As String
        ' The comparison is exact, so -0.0 equals 0 and gives "O", while a tiny value such as 1E-9
        ' gives "E".
        If CasingChoice = 0 Then
            HEXChoiceDescription = "O"
        Else
            HEXChoiceDescription = "E"
        End If

    End Function

    ''' <summary>
    ''' An unknown material gives the digit "0", not the letter O.
    ''' </summary>
    Function MaterialChoiceDescription(ByVal Material As Double) As String

        ' The branch order 0, 1, 6, 5, 7, 4 has no effect because the values are distinct.
        ' Materials 2 and 3 have no letter and reach the fallback.
        If Material = 0 Then
            MaterialChoiceDescription = "A"
        ElseIf Material = 1 Then
            MaterialChoiceDescription = "E"
        ElseIf Material = 6 Then
            MaterialChoiceDescription = "K"
        ElseIf Material = 5 Then
            MaterialChoiceDescription = "D"
        ElseIf Material = 7 Then
            MaterialChoiceDescription = "M"
        ElseIf Material = 4 Then
            MaterialChoiceDescription = "H"
        Else
            MaterialChoiceDescription = "0"

        End If

    End Function

    Function HEXPositionDescription(ByVal WheelOrientation As Double) As String

        ' Only 0 and 1 are accepted. Any other value returns the nine-character text "Not Valid"
        ' instead of a one-letter code.
        If WheelOrientation = 0 Then
            HEXPositionDescription = "H"
        ElseIf WheelOrientation = 1 Then
            HEXPositionDescription = "V"
        Else
            HEXPositionDescription = "Not Valid"
        End If

    End Function

    ''' <summary>
    ''' HubType is passed ByVal, so changing it to 7 for material 1 does not affect the caller.
    ''' </summary>
    Function NaveDescription(ByVal HubType As Double, ByVal Material As Double) As String
        ' VB's And evaluates both comparisons, which is harmless here. For example, Material 1
        ' with HubType 2 gives "7", Material 0 with HubType 2 gives "2", and HubType 7 gives "7"
        ' for any material.
        If Material = 1 And HubType = 2 Then
            HubType = 7
        End If


        If HubType = 2 Then
            NaveDescription = "2"
        ElseIf HubType = 7 Then
            NaveDescription = "7"
        Else
            ' The fallback is written in lower case, unlike the "Not Valid" returned by the other
            ' functions.
            NaveDescription = "not valid"
        End If

    End Function

    ''' <summary>
    ''' Unknown casing and position pairs fall back to "0", the same as no casing.
    ''' </summary>
    Function CasingCodeDescription(ByVal CasingChoice As Double, _
            ByVal RotorPosition As Double) As String
        ' Casing 0 gives "0" whatever the rotor position. Casing 2, and rotor positions other than
        ' 0 and 1, also end in the "0" fallback.
        If CasingChoice = 0 Then
            CasingCodeDescription = "0"
        ElseIf CasingChoice = 1 And RotorPosition = 0 Then
            CasingCodeDescription = "B"
        ElseIf CasingChoice = 3 And RotorPosition = 0 Then
            CasingCodeDescription = "D"
        ElseIf CasingChoice = 1 And RotorPosition = 1 Then
            CasingCodeDescription = "E"
        ElseIf CasingChoice = 3 And RotorPosition = 1 Then
            CasingCodeDescription = "G"
        Else
            CasingCodeDescription = "0"
        End If

    End Function

    Function PurgeSectorDescription(ByVal PurgeSectorChoice As Double) As String
        ' Choices 1 to 4 map in order to A to D. A value of 0 gives the digit "0", and anything
        ' else gives "Not Valid".
        If PurgeSectorChoice = 0 Then
            PurgeSectorDescription = "0"
        ElseIf PurgeSectorChoice = 1 Then
            PurgeSectorDescription = "A"
        ElseIf PurgeSectorChoice = 2 Then
            PurgeSectorDescription = "B"
        ElseIf PurgeSectorChoice = 3 Then
            PurgeSectorDescription = "C"
        ElseIf PurgeSectorChoice = 4 Then
            PurgeSectorDescription = "D"
        Else
            PurgeSectorDescription = "Not Valid"
        End If

    End Function

    ''' <summary>
    ''' OptionCode is read as a decimal number whose digits are 0/1 flags, padded to 7 characters.
    ''' For example, 10010 becomes "0010010", which gives "RH". Unlisted combinations, fractional
    ''' values and values with more than 7 digits all give "CI", the same as "1000000".
    ''' </summary>
    Function OptionDescritpion(ByVal OptionCode As Double) As String
        Dim OptionCode1 As String = "0000000"
        ' Double-to-string conversion uses the current culture, so a fractional input such as 1.5
        ' contains a decimal separator and cannot match any pattern.
        OptionCode1 = Convert.ToString(OptionCode)
        ' PadLeft only adds zeros on the left and never shortens the text. A negative input such
        ' as -10 becomes "0000-10" and reaches the "CI" fallback.
        OptionCode1 = OptionCode1.PadLeft(7, "0"c)
        ' Each of the five rightmost digits set alone gives DB, RA, RB, RC or RD. The sixth digit
        ' from the right has no entry of its own, so 100000 ("0100000") falls back to "CI". As
        ' another example, 110 pads to "0000110" and gives "RF".
        If OptionCode1 = "0000000" Then
            OptionDescritpion = "OO"
        ElseIf OptionCode1 = "0000001" Then
            OptionDescritpion = "DB"
        ElseIf OptionCode1 = "0000010" Then
            OptionDescritpion = "RA"
        ElseIf OptionCode1 = "0000100" Then
            OptionDescritpion = "RB"
        ElseIf OptionCode1 = "0001000" Then
            OptionDescritpion = "RC"
        ElseIf OptionCode1 = "0010000" Then
            OptionDescritpion = "RD"
        ElseIf OptionCode1 = "1000000" Then
            OptionDescritpion = "CI"
        ElseIf OptionCode1 = "0000110" Then
            OptionDescritpion = "RF"
        ElseIf OptionCode1 = "0001010" Then
            OptionDescritpion = "RG"
        ElseIf OptionCode1 = "0010010" Then
            OptionDescritpion = "RH"
        ElseIf OptionCode1 = "0010110" Then
            OptionDescritpion = "RK"
        ElseIf OptionCode1 = "0011010" Then
            OptionDescritpion = "RN"
        ElseIf OptionCode1 = "0010100" Then
            OptionDescritpion = "RU"
        ElseIf OptionCode1 = "0011000" Then
            OptionDescritpion = "SA"
        ElseIf OptionCode1 = "0000011" Then
            OptionDescritpion = "SK"
        ElseIf OptionCode1 = "0000101" Then
            OptionDescritpion = "SL"
        ElseIf OptionCode1 = "0001001" Then
            OptionDescritpion = "SM"
        ElseIf OptionCode1 = "0010001" Then
            OptionDescritpion = "SN"
        ElseIf OptionCode1 = "0010111" Then
            OptionDescritpion = "SP"
        ElseIf OptionCode1 = "0011011" Then
            OptionDescritpion = "ST"
        ElseIf OptionCode1 = "0010101" Then
            OptionDescritpion = "TB"
        ElseIf OptionCode1 = "0011001" Then
            OptionDescritpion = "TH"
        ElseIf OptionCode1 = "0000111" Then
            OptionDescritpion = "TS"
        ElseIf OptionCode1 = "0001011" Then
            OptionDescritpion = "TT"
        ElseIf OptionCode1 = "0010011" Then
            OptionDescritpion = "TU"
        Else
            OptionDescritpion = "CI"
        End If
    End Function

    Function DriveChoiceDescription(ByVal DriveChoice As Double, ByVal Dout As Double) As String
        ' A Dout of 1.2 or more with drive 7 is coded as drive 6. The change is local to this
        ' function.
        If Dout >= 1.2 And DriveChoice = 7 Then
            DriveChoice = 6
        End If

        ' After the substitution, DriveChoice 7 with Dout 1.2 gives "6", but with Dout 1.19 it
        ' stays "7". Drive values 1 to 4 have no code and give "Not Valid".
        If DriveChoice = 0 Then
            DriveChoiceDescription = "0"
        ElseIf DriveChoice = 8 Then
            DriveChoiceDescription = "8"
        ElseIf DriveChoice = 9 Then
            DriveChoiceDescription = "9"
        ElseIf DriveChoice = 5 Then
            DriveChoiceDescription = "5"
        ElseIf DriveChoice = 6 Then
            DriveChoiceDescription = "6"
        ElseIf DriveChoice = 7 Then
            DriveChoiceDescription = "7"
        Else
            DriveChoiceDescription = "Not Valid"
        End If

    End Function

    ''' <summary>
    ''' Note that 3 maps to "D" and 4 maps to "C".
    ''' </summary>
    Function DrivePlatsDescription(ByVal DrivePlats As Double) As String
        ' Any value outside 0 to 4, including a fractional one, returns "Not Valid".
        If DrivePlats = 0 Then
            DrivePlatsDescription = "0"
        ElseIf DrivePlats = 1 Then
            DrivePlatsDescription = "A"
        ElseIf DrivePlats = 2 Then
            DrivePlatsDescription = "B"
        ElseIf DrivePlats = 3 Then
            DrivePlatsDescription = "D"
        ElseIf DrivePlats = 4 Then
            DrivePlatsDescription = "C"
        Else
            DrivePlatsDescription = "Not Valid"
        End If

    End Function

    Function BeltChoiceDescription(ByVal BeltChoice As Double, _
            ByVal Dout As Double, ByVal SealKod As Double, ByVal driveCode As Double) As String

        ' Belt R becomes P for Dout from 0.5 to 1.5 when SealKod is 1 and the drive is 8 or 9.
        If Dout >= 0.5 And Dout <= 1.5 And SealKod = 1 And (driveCode = 8 Or driveCode = 9) And BeltChoice = 1 Then
            BeltChoice = 2
        End If
        ' For example, BeltChoice 1 with Dout 1.0, SealKod 1 and driveCode 9 gives "P", while the
        ' same choice with Dout 1.6 stays "R". Passing BeltChoice 2 directly also gives "P",
        ' whatever the other inputs are.
        If BeltChoice = 0 Then
            BeltChoiceDescription = "0"
        ElseIf BeltChoice = 1 Then
            BeltChoiceDescription = "R"
        ElseIf BeltChoice = 2 Then
            BeltChoiceDescription = "P"
        Else
            BeltChoiceDescription = "Not Valid"
        End If

    End Function

    Function RotationDetectorDescription(ByVal RotationDetector As Double, _
            ByVal MotorChoice As Double) As String

        ' A detector value of 1 gives "I" whatever the motor value. MotorChoice is only consulted
        ' when the detector value is 0.
        If RotationDetector = 0 Then
            ' Drives 8 and 9 always report a detector "I", even when none was chosen.
            If MotorChoice = 8 Or MotorChoice = 9 Then
                RotationDetectorDescription = "I"
            Else
                RotationDetectorDescription = "0"
            End If
        ElseIf RotationDetector = 1 Then
            RotationDetectorDescription = "I"
        Else
            RotationDetectorDescription = "Not Valid"
        End If
    End Function

    ''' <summary>
    ''' Any value other than 0 or 1 writes "Not Valid" into the product code.
    ''' </summary>
    Function SealsDescription(ByVal Seals As Double, _
            ByVal Dout As Double) As String
        ' Only the Seals value decides the result. The Dout argument plays no part in this choice.
        If Seals = 0 Then
            SealsDescription = "A"
        ElseIf Seals = 1 Then
            SealsDescription = "B"
        Else
            SealsDescription = "Not Valid"
        End If

    End Function

End Module
