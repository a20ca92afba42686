' Exposes the rotor and price calculations to COM through a class with fixed class, interface and
' event identifiers. Get_RotorCalc runs Efficiency, then DropPressure unless Vout(0) already
' carries 1305, 1306, 1307 or 51. It follows with humidity guards, an optional efficiency-class
' pass and finally ErrorCode. Get_WheelPrice runs UnitCostCalc before ErrorCodePrice.
Imports System
Imports System.Text

<ComClass(NorvotecEO.ClassId, NorvotecEO.InterfaceId, NorvotecEO.EventsId)> _
Public Class NorvotecEO

    Public Const ClassId As String = "c9ce9396-ac13-4df1-965a-de510ab363f7"
    Public Const InterfaceId As String = "dc9565c5-9ba0-4dd1-9d6b-cc9391604ff0"
    Public Const EventsId As String = "9474d672-7810-4bd6-930f-59d0a94a168a"

    Public Sub New()
        ' COM creation needs this public parameterless constructor.
        MyBase.New()
    End Sub

    Public Sub Get_RotorCalc(ByRef Vin() As Double, ByRef Vout() As Double)

        Efficiency(Vin, Vout)


        If (Vout(0) <> 1305 And Vout(0) <> 1307 And Vout(0) <> 1306) And (Vout(0) <> 51) Then

            DropPressure(Vin, Vout)

        End If

        Dim RHin_sup As Double
        Dim RHin_ret As Double

        ' Relative humidities are truncated, so 100.9 still passes, and only 101 or more sets 51
        ' and returns before ErrorCode runs.
        RHin_sup = System.Math.Truncate(CalculationHelper.KgToRH(Vout(23), Vout(24), Vin(16)))
        RHin_ret = System.Math.Truncate(CalculationHelper.KgToRH(Vout(23), Vout(41), Vin(16)))

        If (RHin_sup > 100 Or RHin_ret > 100) Then
            Vout(0) = 51
            Exit Sub
        End If

        Dim RHout As Double

        RHout = System.Math.Truncate(CalculationHelper.KgToRH(Vout(27), Vout(28), Vin(16)))

        If (RHout > 100) Then
            Vout(0) = 51
            Exit Sub
        End If
        ' FormatNumber compares the two values as text rounded to three decimals. Only when they
        ' match is the efficiency class computed into Vout(50), from a separate run on
        ' Vin_Efficiency.
        If FormatNumber(Vout(21), 3) = FormatNumber(Vout(25), 3) Then

            Dim VoutForEfficiency(50) As Double
            Dim Vin_Efficiency(20) As Double
            InitializeForEfficiencyClass(Vin, Vin_Efficiency)
            Efficiency(Vin_Efficiency, VoutForEfficiency)
            If (VoutForEfficiency(0) <> 1305 And VoutForEfficiency(0) <> 1307 And VoutForEfficiency(0) <> 1306) And (VoutForEfficiency(0) <> 51) Then

                DropPressure(Vin_Efficiency, VoutForEfficiency)

            End If
            Vout(50) = CalculateEfficiencyClass(Vin, VoutForEfficiency)
        End If

        ' ErrorCode overwrites Vout(0) with its own result whenever Vout(0) is not 51.
        Error_Code.ErrorCode(Vin, Vout)

    End Sub


    ''' <summary>
    ''' Lists each element as a line "Vin(i) = value" ending in CRLF.
    ''' </summary>
    Private Function GetArrayAsString(ByVal Vin() As Double) As String
        Dim sbSummary As New StringBuilder
        Dim iCount As Integer

        For iCount = 0 To Vin.Length - 1

            sbSummary.Append("Vin(" + iCount.ToString + ") = " + Convert.ToString(Vin(iCount)) + vbCrLf)
        Next
        Return sbSummary.ToString
    End Function

    Public Sub Get_WheelPrice(ByRef Vin() As Double, ByRef Vout() As Double, ByRef NorvotecCodeDescription As String)


        UnitCostCalc(Vin, Vout, NorvotecCodeDescription)
        ErrorCodePrice(Vin, Vout)
    End Sub

End Class
