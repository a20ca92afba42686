' Plays the COM client's part: creates NorvotecEO and calls it with the numbers on the command
' line, as Vin(0), Vin(1), ... (values not given stay 0).
'   dotnet run --project example -- rotor <Vin(0)> <Vin(1)> ...
'   dotnet run --project example -- price <Vin(0)> <Vin(1)> ...
Module Program

    Function Main(ByVal args() As String) As Integer
        If args.Length = 0 OrElse (args(0) <> "rotor" And args(0) <> "price") Then
            Console.Error.WriteLine("usage: rotor|price <Vin(0)> <Vin(1)> ...")
            Return 2
        End If

        Dim Vin(20) As Double
        Dim Vout(50) As Double
        Dim i As Integer
        For i = 1 To Math.Min(args.Length - 1, Vin.Length)
            Vin(i - 1) = Double.Parse(args(i), CultureInfo.InvariantCulture)
        Next

        Dim Norvotec As New ERotor.NorvotecEO()
        If args(0) = "rotor" Then
            Norvotec.Get_RotorCalc(Vin, Vout)
        Else
            Dim NorvotecCode As String = ""
            Norvotec.Get_WheelPrice(Vin, Vout, NorvotecCode)
            Console.WriteLine(NorvotecCode)
        End If

        For i = 0 To Vout.Length - 1
            Console.WriteLine("Vout(" & i & ") = " & Vout(i).ToString(CultureInfo.InvariantCulture))
        Next
        Return 0
    End Function

End Module
