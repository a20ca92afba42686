' Estimates the mass and cost of an exchanger wheel from the inputs in Vin and returns them
' through WheelMass and WheelCost. GeometryPrice supplies b and geometryFactor, which turn the
' ring area of the matrix into a foil area and then into foil and rib masses by material. Diameter
' bands and WheelOrientation pick the separator, strip and seal terms, and the hub type and
' material pick the chamber and brush rates. Labour-time functions give the assembly cost. The
' GlueMatrixWeight value enters twice: times 7.4 in the cost, and as is in the mass.
Imports System.Math
Module Wheel_Cost

    ''' <summary>
    ''' Fills WheelMass and WheelCost from Vin. Diameters, materials or WheelOrientation values
    ''' outside the cases below leave their terms at zero rather than raising an error.
    ''' </summary>
    Public Sub WheelCostCalc(ByVal Vin() As Double, ByVal Vout() As Double, _
                             ByRef WheelMass As Double, ByRef WheelCost As Double)

        ' Of these outputs, only b and geometryFactor are read later. b sets the matrix area
        ' divisor and feeds the spinning time, and geometryFactor scales the foil mass.
        Dim b As Double
        Dim perimetre As Double
        Dim Dh As Double
        Dim frictionFactor As Double
        Dim Nu As Double
        Dim geometryFactor As Double
        Dim subformArea As Double
        Geometry_Characteristics_Price.GeometryPrice(Vin, b, perimetre, _
                Dh, frictionFactor, Nu, geometryFactor, _
                subformArea)

        Dim ExchDiameterConst As Double
        Dim AxialLength As Double
        Dim ExchMaterial As Double
        Dim WheelOrientation As Double
        Dim FoilArea As Double
        Dim ChannRadius As Double
        Dim HubType As Double
        ExchDiameterConst = Vin(2)
        AxialLength = Vin(4)
        ExchMaterial = Vin(1)
        WheelOrientation = Vin(17)
        HubType = Vin(9)

        ' Material 1 is excluded from the hub-type-2 cost table below, so this remap to 7 is what
        ' gives it nonzero chamber and brush costs.
        If ExchMaterial = 1 And HubType = 2 Then
            HubType = 7
        End If

        Dim UnitMassFunctioChannBack As Double
        ' This 2700 base density is shared by the foil and rib sheet masses of every material.
        UnitMassFunctioChannBack = 2700
        'compute the radius of the profile
        If ExchDiameterConst >= 0.5 And ExchDiameterConst < 1.2 Then
            ChannRadius = 0.09
        ElseIf ExchDiameterConst >= 1.2 And ExchDiameterConst <= 2.5 Then
            ChannRadius = 0.18
        End If

        Dim SurfaceMatr As Double
        ' Example: diameter 1.0 gives ChannRadius 0.09 and SurfaceMatr = π/4 × (0.994² − 0.0081) ≈
        ' 0.7696.
        SurfaceMatr = (PI / 4) * ((ExchDiameterConst - 0.006) ^ 2 - ChannRadius ^ 2)

        Dim ChMatrAreaVax As Double
        Dim ChannThick As Double
        Dim ChannRibThick As Double
        Dim TangThick As Double

        ' Divides the area by the channel pitch, so b from GeometryPrice must be nonzero.
        ' Unlisted materials leave ChMatrAreaVax at 0 and every mass term below at zero.
        If ExchMaterial = 0 Then
            ChannThick = 0.05 / 1000
            ' With material 0 the divisor is b + 0.0001, which is two sheet thicknesses of 0.00005
            ' each. Materials 4 to 7 add three separate thicknesses instead.
            ChMatrAreaVax = SurfaceMatr / (b + 2 * ChannThick)
        ElseIf ExchMaterial = 1 Then
            ChannThick = 0.07 / 1000
            ChMatrAreaVax = SurfaceMatr / (b + 2 * ChannThick)
        ElseIf ExchMaterial = 6 Then
            ChannThick = 0.05 / 1000
            ChannRibThick = 0.05 / 1000
            TangThick = 0.05 / 1000
            ChMatrAreaVax = SurfaceMatr / _
                (b + ChannThick + ChannRibThick + TangThick)
        ElseIf ExchMaterial = 5 Or ExchMaterial = 7 Or _
        ExchMaterial = 4 Then
            ChannThick = 0.05 / 1000
            ChannRibThick = 0.05 / 1000
            TangThick = 0.05 / 1000
            ChMatrAreaVax = SurfaceMatr / _
                (b + ChannThick + ChannRibThick + TangThick)
        End If

        ' ChMatrAreaVax is an area per unit axial length, so multiplying it by AxialLength gives
        ' the total foil area.
        FoilArea = ChMatrAreaVax * AxialLength

        Dim ToTRotorMaterialMass As Double
        Dim ChanRibMass As Double

        Dim FoilMass As Double

        ' Materials 0 and 1 carry the foil as (1 + geometryFactor) with no rib mass. The others
        ' add a separate rib term using a per-material density.
        If ExchMaterial = 0 Or ExchMaterial = 1 Then
            ChanRibMass = 0
            ' Example: material 0 uses 2700 × FoilArea × 0.00005 × (1 + geometryFactor), so a
            ' geometryFactor of 1 doubles the single-sheet mass.
            FoilMass = UnitMassFunctioChannBack * FoilArea * ChannThick * (1 + geometryFactor)
        ElseIf ExchMaterial = 6 Then
            ' The tangent sheet density is 700 for materials 6 and 5, 730 for 4 and 760 for 7. The
            ' rib sheet uses the 2700 base density.
            ChanRibMass = 700 * FoilArea * TangThick + _
            UnitMassFunctioChannBack * FoilArea * ChannRibThick
            FoilMass = UnitMassFunctioChannBack * FoilArea * ChannThick * geometryFactor
        ElseIf ExchMaterial = 5 Then
            ChanRibMass = 700 * FoilArea * TangThick + _
            UnitMassFunctioChannBack * FoilArea * ChannRibThick
            FoilMass = UnitMassFunctioChannBack * FoilArea * ChannThick * geometryFactor
        ElseIf ExchMaterial = 4 Then
            ChanRibMass = 730 * FoilArea * TangThick + _
            UnitMassFunctioChannBack * FoilArea * ChannRibThick
            FoilMass = UnitMassFunctioChannBack * FoilArea * ChannThick * geometryFactor
        ElseIf ExchMaterial = 7 Then
            ChanRibMass = 760 * FoilArea * TangThick + _
            UnitMassFunctioChannBack * FoilArea * ChannRibThick
            FoilMass = UnitMassFunctioChannBack * FoilArea * ChannThick * geometryFactor
        End If
        ' Materials outside 0, 1 and 4 to 7 leave both terms at 0, so the rotor mass and SepCost
        ' vanish for them.
        ToTRotorMaterialMass = FoilMass + ChanRibMass

        Dim Seps_Diam_Int As Double
        Dim Seps_Diam_Ext As Double
        Dim Sep_Intern As Double
        Dim Sep_Extern As Double

        ' Materials outside these lists leave the separator values at 0, which removes them from
        ' the mass.
        If ExchMaterial = 0 Or ExchMaterial = 6 Or _
            ExchMaterial = 5 Or ExchMaterial = 7 Or _
            ExchMaterial = 4 Then
            Seps_Diam_Int = 0.502
            Seps_Diam_Ext = 3.06
            Sep_Intern = 0.502
            Sep_Extern = 3.318
        ElseIf ExchMaterial = 1 Then
            Seps_Diam_Int = 0.496
            Seps_Diam_Ext = 3.068
            Sep_Intern = 0.496
            Sep_Extern = 4.44
        End If

        Dim SepLength As Double
        Dim Sep_Internal As Double = 0.703
        ' Sep_Internal and Sep_External become SepLength, a mass term, in the small and large
        ' bands.
        Dim Sep_External As Double = 1.378
        Dim Seps_Di As Double
        Dim Seps_Di_Int As Double
        Dim Seps_Di_Ext As Double

        ' Materials 4, 5 and 7 are absent here, so Seps_Di stays 0 for them whatever band is
        ' picked.
        If ExchMaterial = 0 Or ExchMaterial = 6 Then
            Seps_Di_Int = 0.463
            Seps_Di_Ext = 1.153
        ElseIf ExchMaterial = 1 Then
            Seps_Di_Int = 0.4757
            Seps_Di_Ext = 1.172
        End If

        Dim SeparatorWidt As Double
        Dim SepMass As Double
        Dim SeratStripPerimeter As Double
        Dim SeratStripThickness As Double

        ' Only 0 and 1 are handled. Band limits differ between the two cases: with 0 a diameter of
        ' 1.5 falls in the top band, with 1 it falls in the 1.2 band.
        If WheelOrientation = 0 Then
            ' Orientation 0 takes SepMass from Sep_Intern or Sep_Extern, while orientation 1 takes
            ' it from Seps_Diam_Int or Seps_Diam_Ext. SeparatorWidt and SeratStripThickness use
            ' matching multipliers, 8 and 21600 here, which double to 16 and 43200 in the top
            ' band. Example at diameter 1.0: SeparatorWidt = 8 × 0.91 / 2 = 3.64 and
            ' SeratStripThickness = 21600 × 0.000175 × 0.91 / 2 ≈ 1.72.
            If ExchDiameterConst >= 0.5 And ExchDiameterConst < 1.2 Then
                SeparatorWidt = 8 * (ExchDiameterConst - ChannRadius) / 2
                ' SeratStripPerimeter grows linearly with diameter and is about 5.089 at diameter
                ' 1.0.
                SeratStripPerimeter = 0.001884955592153876 * ExchDiameterConst * 2700
                SepMass = Sep_Intern
                SeratStripThickness = 21600 * (0.00017500000000000003 * (ExchDiameterConst - ChannRadius) / 2)
                SepLength = Sep_Internal
                Seps_Di = Seps_Di_Int

            ElseIf ExchDiameterConst >= 1.2 And ExchDiameterConst < 1.5 Then
                SeparatorWidt = 8 * (ExchDiameterConst - ChannRadius) / 2
                SeratStripThickness = 21600 * (0.00017500000000000003 * (ExchDiameterConst - ChannRadius) / 2)
                SepMass = Sep_Extern
                SeratStripPerimeter = 0.001884955592153876 * ExchDiameterConst * 2700
                SepLength = Sep_External
                Seps_Di = Seps_Di_Ext
            ElseIf ExchDiameterConst >= 1.5 And ExchDiameterConst <= 2.5 Then
                SeparatorWidt = 16 * (ExchDiameterConst - ChannRadius) / 2
                SeratStripPerimeter = 0.001884955592153876 * ExchDiameterConst * 2700
                SeratStripThickness = 43200 * (0.00017500000000000003 * (ExchDiameterConst - ChannRadius) / 2)
                SepMass = Sep_Extern
                SepLength = Sep_External
                Seps_Di = Seps_Di_Ext
            End If
        ElseIf WheelOrientation = 1 Then
            ' Orientation 1 splits into four bands. The smallest band halves the multipliers to 4
            ' and 10800.
            If ExchDiameterConst >= 0.5 And ExchDiameterConst <= 0.8 Then
                SeparatorWidt = 4 * (ExchDiameterConst - ChannRadius) / 2
                SeratStripPerimeter = 0.001884955592153876 * ExchDiameterConst * 2700
                SeratStripThickness = 10800 * (0.00017500000000000003 * (ExchDiameterConst - ChannRadius) / 2)
                SepMass = Seps_Diam_Int
                SepLength = Sep_Internal
                Seps_Di = Seps_Di_Int
            ElseIf ExchDiameterConst > 0.8 And ExchDiameterConst < 1.2 Then
                SeparatorWidt = 8 * (ExchDiameterConst - ChannRadius) / 2
                SeratStripPerimeter = 0.001884955592153876 * ExchDiameterConst * 2700
                SeratStripThickness = 21600 * (0.00017500000000000003 * (ExchDiameterConst - ChannRadius) / 2)
                SepMass = Seps_Diam_Int
                SepLength = Sep_Internal
                Seps_Di = Seps_Di_Int

            ElseIf ExchDiameterConst >= 1.2 And ExchDiameterConst <= 1.5 Then
                SeparatorWidt = 8 * (ExchDiameterConst - ChannRadius) / 2
                SeratStripPerimeter = 0.001884955592153876 * ExchDiameterConst * 2700
                SeratStripThickness = 21600 * (0.00017500000000000003 * (ExchDiameterConst - ChannRadius) / 2)
                SepMass = Seps_Diam_Ext
                SepLength = Sep_External
                Seps_Di = Seps_Di_Ext
            ElseIf ExchDiameterConst > 1.5 And ExchDiameterConst <= 2.5 Then
                SeparatorWidt = 16 * (ExchDiameterConst - ChannRadius) / 2
                SeratStripPerimeter = 0.001884955592153876 * ExchDiameterConst * 2700
                SeratStripThickness = 43200 * (0.00017500000000000003 * (ExchDiameterConst - ChannRadius) / 2)
                SepMass = Seps_Diam_Ext
                SepLength = Sep_External
                Seps_Di = Seps_Di_Ext
            End If
        End If

        Dim GlueMatrMass As Double
        Dim SealingStripCost As Double
        Dim SeparatorCost As Double
        Dim ChMCostOfAxiSpriLength As Double
        Dim ChMCostOfAxBiLength As Double
        Dim ChMCostOfAxBiAllWheLength As Double
        Dim ChMCostOfAxSpriAllWheLength As Double
        Dim BrushSealCost As Double
        Dim BrushCost As Double
        Dim WheelBrushCost As Double
        Dim ChamMaterCostBiRibAllWheLength As Double
        Dim UnitChamMaterialCost As Double
        ' Any other hub type and material combination leaves every cost here at 0.
        If HubType = 2 And (ExchMaterial = 0 Or _
        ExchMaterial = 6 Or ExchMaterial = 5 Or _
        ExchMaterial = 4 Or ExchMaterial = 7) Then
            ChMCostOfAxiSpriLength = 14.252
            ChMCostOfAxBiLength = 32.296
            ChMCostOfAxBiAllWheLength = 22.518
            ChMCostOfAxSpriAllWheLength = 45.894
            BrushSealCost = 2.953
            BrushCost = 3.317
        ElseIf HubType = 7 Then
            ChMCostOfAxiSpriLength = 66.02
            ChMCostOfAxBiLength = 228.46
            ChMCostOfAxBiAllWheLength = 80
            ChMCostOfAxSpriAllWheLength = 232.6
            BrushSealCost = 14.045
            BrushCost = 19.87
        End If

        Dim SepCost As Double
        Dim CostOfMatrGlue As Double = 7.4
        Dim SealingFinCost As Double
        Dim SealingFinMass As Double
        Dim UnitAssemblCostWheel As Double


        ' Rotor material is priced per unit mass by material. Material 6 prices the rib and foil
        ' masses at different rates.
        If ExchMaterial = 0 Then
            ' Materials not listed here leave SepCost at 0.
            SepCost = ToTRotorMaterialMass * 3.188
        ElseIf ExchMaterial = 1 Then
            SepCost = ToTRotorMaterialMass * 4.959
        ElseIf ExchMaterial = 6 Then
            ' Example: a rib mass of 0.5 and a foil mass of 2.0 give 0.5 × 6.72 + 2.0 × 3.188 =
            ' 9.736.
            SepCost = ChanRibMass * 6.72 + FoilMass * 3.188
        ElseIf ExchMaterial = 5 Then
            SepCost = ToTRotorMaterialMass * 6.72
        ElseIf ExchMaterial = 4 Then
            SepCost = ToTRotorMaterialMass * 7.01
        ElseIf ExchMaterial = 7 Then
            SepCost = ToTRotorMaterialMass * 7.3
        End If

        ' Fin and separator strip costs scale linearly with the band values. At diameter 1.0 they
        ' are 3.64 × 1.203 ≈ 4.38 and 5.089 × 2.77 ≈ 14.10.
        SealingFinCost = SeparatorWidt * 1.203

        SeparatorCost = SeratStripPerimeter * 2.77

        ' Bands here split at 1.2 only, unlike the strip bands above.
        If WheelOrientation = 0 Then
            If ExchDiameterConst >= 0.5 And ExchDiameterConst < 1.2 Then
                ' Orientation 0 uses the all-wheel-length chamber rates and orientation 1 uses the
                ' per-length ones. In both, the small band pairs with BrushSealCost and the 4.804
                ' strip cost, and the large band pairs with BrushCost and 11.883.
                ChamMaterCostBiRibAllWheLength = ChMCostOfAxBiAllWheLength
                SealingStripCost = 4.804
                WheelBrushCost = BrushSealCost
            ElseIf ExchDiameterConst >= 1.2 And ExchDiameterConst <= 2.5 Then
                ChamMaterCostBiRibAllWheLength = ChMCostOfAxSpriAllWheLength
                SealingStripCost = 11.883
                WheelBrushCost = BrushCost
            End If
            UnitChamMaterialCost = ChamMaterCostBiRibAllWheLength
            ' GlueMatrMass holds a cost: the glue weight times the 7.4 rate. Any orientation other
            ' than 0 or 1 leaves it at 0, along with the chamber, strip and brush costs.
            GlueMatrMass = GlueMatrixWeight(ExchDiameterConst, _
            ExchMaterial, b, WheelOrientation) * CostOfMatrGlue
        ElseIf WheelOrientation = 1 Then
            If ExchDiameterConst >= 0.5 And ExchDiameterConst < 1.2 Then
                ChamMaterCostBiRibAllWheLength = ChMCostOfAxiSpriLength
                SealingStripCost = 4.804
                WheelBrushCost = BrushSealCost
            ElseIf ExchDiameterConst >= 1.2 And ExchDiameterConst <= 2.5 Then
                ChamMaterCostBiRibAllWheLength = ChMCostOfAxBiLength
                SealingStripCost = 11.883
                WheelBrushCost = BrushCost
            End If
            UnitChamMaterialCost = ChamMaterCostBiRibAllWheLength
            GlueMatrMass = GlueMatrixWeight(ExchDiameterConst, _
            ExchMaterial, b, WheelOrientation) * CostOfMatrGlue
        End If


        ' Assembly cost is 6.58 times the sum of five labour times. Only the spinning time also
        ' takes ChannRadius, b and ChannThick; the other four take the diameter alone.
        UnitAssemblCostWheel = 6.58 * (CutSpokesTime(ExchDiameterConst) + _
            SpinningTime(ExchDiameterConst, ChannRadius, b, _
            ChannThick) + WeldingTime(ExchDiameterConst) + _
            AssemblyWheelTime(ExchDiameterConst) + _
            PackingWheelTime(ExchDiameterConst))


        ' WheelCost adds the material, strip, fin, chamber, separator, brush, glue and assembly
        ' costs. Any term that no branch set contributes 0.
        WheelCost = SepCost + SealingStripCost + SealingFinCost + UnitChamMaterialCost + _
        SeparatorCost + WheelBrushCost + GlueMatrMass + SealingFinMass + _
            UnitAssemblCostWheel


        ' WheelMass reuses several strip and separator values as mass terms, SeratStripPerimeter
        ' included. It adds the glue weight itself rather than its cost.
        WheelMass = ToTRotorMaterialMass + SeratStripThickness + _
                SepMass + SeratStripPerimeter + SepLength + Seps_Di + _
                GlueMatrixWeight(ExchDiameterConst, _
                ExchMaterial, b, WheelOrientation)

    End Sub

End Module
