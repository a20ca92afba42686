' Vin and Vout arrays as a COM client fills them: Vin 0 to 20, Vout 0 to 50.
Module Inputs

    Function Filled(ParamArray values() As Double) As Double()
        Dim Vin(20) As Double
        Array.Copy(values, Vin, values.Length)
        Return Vin
    End Function

    ' A rotor of D 1.0 m, depth 0.2 m, 1.2 kg/s each way at 101325 Pa.
    Function RotorVin(Material As Double, A1 As Double, t1 As Double, x1 As Double, t2 As Double, x2 As Double) As Double()
        Return Filled(0, 1.2, 0, t1, x1, 1.2, 0, t2, x2, Material, 1.0, 0, A1, 0.2, 0, 0, 101325)
    End Function

    Function RotorCalc(Vin() As Double) As Double()
        Dim Vout(50) As Double
        Call New ERotor.NorvotecEO().Get_RotorCalc(Vin, Vout)
        Return Vout
    End Function

    ' The wheel of the README: material 0, 1.0 m, 0.0018, depth 0.2, casing 1.1 x 1.1 m, motor 8.
    Function PriceVin(Casing As Double) As Double()
        Return Filled(0, 0, 1.0, 0.0018, 0.2, 0, Casing, 1.1, 1.1, 2, 8, 1, 1, 1, 0, 12, 0, 0, 0, 0)
    End Function

    Function WheelPrice(Vin() As Double, ByRef Code As String) As Double()
        Dim Vout(50) As Double
        Call New ERotor.NorvotecEO().Get_WheelPrice(Vin, Vout, Code)
        Return Vout
    End Function

End Module
