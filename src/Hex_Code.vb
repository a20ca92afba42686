' Builds the product code string returned through NorvotecCode from the Vin codes and the casing
' sizes in Vout(26) and Vout(27), which must be filled first. A type prefix chosen from Vin(18)
' and the casing choice selects either a short layout or a long one. The long layout adds casing
' length by height, plus segments from the casing, purge, option, drive, belt, rotation detector
' and seals description helpers. Dimensions in metres are turned into millimetre text.
Imports System

Module Hex_Code


    Sub HEXCode(ByVal Vin() As Double, ByVal Vout() As Double, ByRef NorvotecCode As String)

        Dim Material As Double 'Material Choice                       Vin(1)
        Dim Dout As Double   'Rotor diameter                       Vin(2)
        Dim ChannelHeight As Double
        Dim AxialLength As Double
        Dim RotorPositionCode As Double
        Dim CasingChoice As Double             'Casing Choice                       Vin(6)
        Dim CasingHeight As Double
        Dim HubType As Double
        Dim DriveCode As Double
        Dim DrivePlatsCode As Double
        Dim PurgeSectorCode As Double
        Dim BeltCode As Double
        Dim OptionCode As Double                  'OptionCode                       Vin(14)
        Dim RotationDetectorCode As Double
        Dim WheelOrientation As Double
        Dim NorvotecGEOType As Double
        Dim SealsCode As Double
        Dim TypeAxialOrMoller As String


        Material = Vin(1)
        Dout = Vin(2)
        ChannelHeight = Vin(3)
        AxialLength = Vin(4)
        RotorPositionCode = Vin(5)
        CasingChoice = Vin(6)

        CasingHeight = Vout(26)
        Dim CasingLength As Double = Vout(27)

        HubType = Vin(9)
        DriveCode = Vin(10)
        DrivePlatsCode = Vin(11)
        PurgeSectorCode = Vin(12)
        BeltCode = Vin(13)
        OptionCode = Vin(14)
        RotationDetectorCode = Vin(16)
        WheelOrientation = Vin(17)
        NorvotecGEOType = Vin(18)
        SealsCode = Vin(19)



        ' G15 writes the millimetre value with at most 15 significant digits, and PadLeft only
        ' widens short strings, so Dout 0.8 becomes "0800" while a fifth digit would not be cut.
        Dim DoutSt As String = (Dout * 1000).ToString("G15")
        DoutSt = DoutSt.PadLeft(4, "0"c)

        Dim CasingHeightSt As String = (CasingHeight * 1000).ToString("G15")
        CasingHeightSt = CasingHeightSt.PadLeft(4, "0"c)
        Dim CasingLengthSt As String = (CasingLength * 1000).ToString("G15")
        CasingLengthSt = CasingLengthSt.PadLeft(4, "0"c)
        ' Vin(18) = 5 takes "EN" before the casing choice is looked at, so it uses the short
        ' layout whatever Vin(6) holds.
        If Vin(18) = 5 Then
            TypeAxialOrMoller = "EN"

        ElseIf CasingChoice = 0 Then
            TypeAxialOrMoller = "O"
        Else
            TypeAxialOrMoller = "E"
        End If

        ' Short code: AxialLength goes in millimetres, and ChannelHeight is multiplied by 10000 with
        ' a leading "0". For example, 0.0018 gives "018". The segment "OO-0-220" is fixed.
        ' Math.Round rounds halves to even.
        If TypeAxialOrMoller = "O" Or TypeAxialOrMoller = "EN" Then
            ' The short layout leaves out the casing size, casing code, purge, option, drive,
            ' belt, detector and seals segments.
            NorvotecCode = TypeAxialOrMoller.Trim + MaterialChoiceDescription(Material) + DoutSt + HEXPositionDescription(WheelOrientation) + "-" + _
                            Convert.ToString(Math.Round(AxialLength * 1000, 0)) + "-" + "0" & Convert.ToString(Math.Round(ChannelHeight * 10000, 0)) + "-" + _
                            NaveDescription(HubType, Material) + "OO" & "-" & "0-220"
        Else
            ' For example, type E with casing 1.2 by 1.0 and Dout 0.8 gives E, then the material
            ' text, then "1200x1000-0800".
            NorvotecCode = TypeAxialOrMoller.Trim + MaterialChoiceDescription(Material) + CasingLengthSt + "x" + CasingHeightSt + "-" + DoutSt + HEXPositionDescription(WheelOrientation) + "-" + _
                            "0" & Convert.ToString(Math.Round(ChannelHeight * 10000, 0)) + "-" + _
                            NaveDescription(HubType, Material) + CasingCodeDescription(CasingChoice, RotorPositionCode) _
                                                               + PurgeSectorDescription(PurgeSectorCode) _
                                                               + OptionDescritpion(OptionCode) + "-" _
                                                               + DriveChoiceDescription(DriveCode, Dout) _
                                                               + DrivePlatsDescription(DrivePlatsCode) _
                                                               + BeltChoiceDescription(BeltCode, Dout, SealsCode, DriveCode) _
                                                               + RotationDetectorDescription(RotationDetectorCode, DriveCode) + "-" + SealsDescription(SealsCode, Dout)
        End If

    End Sub

End Module
