Module Casing_Option
    ' Casing 1 is the casing with tray (casing 3 is without): CasingCost and CasingWeight leave the
    ' tray out. Its length is the casing length Vout(27) that UnitCostCalc hands CasingCost.

    ''' <summary>
    ''' Weight in kg of the tray (casing 1 only) and of the purge sector Vin(12).
    ''' </summary>
    Sub Casing_OptionWeight(ByVal Vin() As Double, ByVal Vout() As Double, ByRef Total As Double)
        Total = CasingComponentsWeight.PurgeSectorWeight(Vin(2), Vin(12))
        If Vin(6) = 1 Then
            Total = Total + CasingCostAndWeight.TrayWeight(Vout(27))
        End If
    End Sub

    ''' <summary>
    ''' Price of the tray for casing 1, at 1.446 a kg like the covers; 0 otherwise.
    ''' </summary>
    Sub Casing_OptionPrice(ByVal Vin() As Double, ByVal Vout() As Double, ByRef Total As Double)
        If Vin(6) = 1 Then
            Total = 1.446 * CasingCostAndWeight.TrayWeight(Vout(27))
        Else
            Total = 0
        End If
    End Sub

End Module
