''' <summary>
''' Computes poultry-pathway cancer risk and doses in one pass. Conc and DepRate become a decayed
''' soil concentration, which feeds crop, water and soil terms that are summed into CPoultry and
''' then multiplied by age-span intake rates. Intake rates and EFO start from built-in defaults.
''' When Tier2 is set, values from the shared xmlTier2 settings replace them before any dose is
''' computed. The four totals return in a PoultryRisk.
''' </summary>
Module Poultry

    ''' <summary>
    ''' Returns cancer risk, chronic dose and breast-milk doses for the food-chain pathway. A NaN
    ''' total yields zero, and an exception is passed on to the caller.
    ''' </summary>
    Public Function PoultryCalc(ByVal Tier2 As Boolean, ByVal Conc As Double, ByVal waterConc As Double, ByVal CPF As Single, ByVal RecType As String, ByVal CalcType As String, ByVal WorkerEF As Single, ByVal SD As Single, ByVal DepRate As Single, ByVal IntakePercentile As String, ByVal MMIntakePercentile As String, ByVal HalfLife As Single, ByVal GRAF As Single, ByVal SA As Single, ByVal WV As Single, ByVal VC As Single, ByVal FSW As Single, ByVal LFeed As Single, ByVal LSoil As Single, ByVal L As Single, ByVal Tco As Single, ByVal UF2Leafy As Single, ByVal UF2Exposed As Single, ByVal UF2Protected As Single, ByVal UF2Root As Single, ByVal FLeafy As Single, ByVal FExposed As Single, ByVal FProtected As Single, ByVal FRoot As Single) As PoultryRisk
        ' EFO / 365 later scales every cancer-side dose, and with the default 350 that factor is
        ' about 0.959. VB's / on two Integers yields a Double, so the fraction is not truncated.
        Const EF As Integer = 350
        ' uF, Fi, DSA, DGO and DSO are fixed multipliers used only in building CPoultry. Because
        ' DGO is 0, one half of the ConcSoil term drops out.
        Const uF As Single = 0.4
        Const Fi As Single = 0.16
        Const DSA As Single = 0.13
        Const DGO As Single = 0
        Const DSO As Single = 0.02
        Dim EFO As Integer = EF
        Dim SoilUptake As Double
        Dim CropDeposition As Double
        Dim IntakeDGO As Double
        Dim ConcFa As Double
        Dim ConcAv As Double
        Dim WV92a As Double
        Dim ConcWater As Double
        Dim DailyDep As Double

        Dim IR2to9 As Single
        Dim IR0to2 As Single
        Dim IR2to16 As Single
        Dim IR3rdTri As Single
        Dim IR16to30 As Single
        Dim IR16to70 As Single
        Dim MMIntakeRate As Single
        Dim TotalF As Integer

        'Tier 2 Additions
        Dim Tier2arr() As String
        Try


            ' Worker receptors take the caller's WorkerEF, but a Tier 2 EF read later overrides
            ' it.
            If RecType = "Worker" Then
                ' Assigning the Single WorkerEF to the Integer EFO rounds to the nearest whole
                ' number, with .5 going to the even neighbour, so 250.5 becomes 250.
                EFO = WorkerEF
            End If


            ' If IntakePercentile matches neither case, all six rates stay zero, which zeroes
            ' Cancer and ChronicDose.
            Select Case IntakePercentile
                Case "HighEnd"
                    IR3rdTri = 2.9
                    IR0to2 = 10.5
                    IR2to9 = 7.8
                    IR2to16 = 2.9
                    IR16to30 = 2.9
                    IR16to70 = 2.8
                Case "Mean"
                    IR3rdTri = 0.9
                    IR0to2 = 2.9
                    IR2to9 = 2.2
                    IR2to16 = 0.9
                    IR16to30 = 0.9
                    IR16to70 = 0.9
            End Select

            ' The MM rate is chosen from its own percentile argument. An unmatched value leaves it
            ' zero, which zeroes both MM outputs.
            Select Case MMIntakePercentile
                Case "HighEnd"
                    MMIntakeRate = 2.9
                Case "Mean"
                    MMIntakeRate = 0.9
            End Select

            ' Overrides run after the defaults are set, so they replace them. xmlTier2(0) must
            ' contain every element read here, and any failure is rethrown by the Catch.
            If Tier2 = True Then

                'food chain
                If xmlTier2(0)("PCEIROn").InnerText = "Y" Then
                    'chicken
                    Select Case IntakePercentile
                        Case "HighEnd"
                            ' The list must hold at least six comma-separated numbers. Fewer or
                            ' non-numeric entries throw, and the run ends with an error. Commas
                            ' cannot serve as decimal separators.
                            Tier2arr = xmlTier2(0)("Chicken").Item("HighEnd").InnerText.Split(",")
                            ' The entries map in order to 3rdTri, 0to2, 2to9, 2to16, 16to30 and
                            ' 16to70. Entries beyond the sixth are ignored.
                            IR3rdTri = Tier2arr(0)
                            IR0to2 = Tier2arr(1)
                            IR2to9 = Tier2arr(2)
                            IR2to16 = Tier2arr(3)
                            IR16to30 = Tier2arr(4)
                            IR16to70 = Tier2arr(5)
                        Case "Mean"
                            ' Same six-entry layout as the HighEnd list, read from the Mean
                            ' element.
                            Tier2arr = xmlTier2(0)("Chicken").Item("Mean").InnerText.Split(",")
                            IR3rdTri = Tier2arr(0)
                            IR0to2 = Tier2arr(1)
                            IR2to9 = Tier2arr(2)
                            IR2to16 = Tier2arr(3)
                            IR16to30 = Tier2arr(4)
                            IR16to70 = Tier2arr(5)
                    End Select

                    'milk
                    Select Case MMIntakePercentile
                        Case "HighEnd"
                            Tier2arr = xmlTier2(0)("Chicken").Item("HighEnd").InnerText.Split(",")
                            ' The MM rate reuses the fifth entry, so it equals IR16to30 from the
                            ' same list.
                            MMIntakeRate = Tier2arr(4)
                        Case "Mean"

                            Tier2arr = xmlTier2(0)("Chicken").Item("Mean").InnerText.Split(",")
                            MMIntakeRate = Tier2arr(4)
                    End Select

                End If

                'EF
                If xmlTier2(0)("EFOn").InnerText = "Y" Then
                    ' A non-numeric EF throws and ends the run with an error.
                    EFO = CInt(xmlTier2(0)("EF").InnerText)
                End If

            End If

            'soil intake
            TotalF = 25550
            ' TotalF defaults to 25550 (70 × 365). A Tier 2 Tf of zero makes SoilConc 0/0, which
            ' is NaN, and the guard below resets it to 0.
            If Tier2 = True Then
                If xmlTier2(0)("Soil")("TfOn").InnerText = "Y" Then
                    TotalF = CInt(xmlTier2(0)("Soil")("Tf").InnerText)
                End If
            End If

            ' DailyDep = Conc × DepRate × 86400. The same expression is recomputed before each
            ' crop block and gives the same value each time.
            DailyDep = Conc * DepRate * 86400

            ' 0.693 ≈ ln 2 turns the half-life into a first-order decay rate. Only a NaN half-life
            ' is reset here. A zero half-life gives +Infinity, which makes SoilConc 0 later.
            Dim LambdaS As Double = 0.693 / HalfLife
            If Double.IsNaN(LambdaS) = True Then
                LambdaS = 0
            End If

            ' IntCum = TotalF − (1 − e^(−λ·TotalF))/λ. For example, HalfLife 0.693 gives λ = 1, so
            ' IntCum ≈ 25549. With λ forced to 0 the expression is 0/0, and the guard sets it to
            ' 0.
            Dim IntCum As Double = (Math.Exp(-LambdaS * TotalF) - Math.Exp(-LambdaS * 0)) / LambdaS + TotalF
            If Double.IsNaN(IntCum) = True Then
                IntCum = 0
            End If
            ' Continuing the example, SoilConc = DailyDep × 25549 / (SD × 1333 × 25550). When λ
            ' and IntCum are both 0 this is 0/0 and ends as 0.
            Dim SoilConc As Double = DailyDep * IntCum / (LambdaS * SD * 1333 * TotalF)
            If Double.IsNaN(SoilConc) = True Then
                SoilConc = 0
            End If

            ' Each crop concentration is deposition onto the crop plus SoilConc times that crop's
            ' uptake factor. The four blocks differ only in the uptake factor and the deposition
            ' multipliers.
            SoilUptake = SoilConc * UF2Leafy
            DailyDep = Conc * DepRate * 86400
            ' 0.2 / 0.2 cancels, leaving DailyDep × (1 − e^−4.5), which is about 0.989 × DailyDep.
            CropDeposition = DailyDep * 0.2 / 0.2 * (1 - Math.Exp(-4.5))
            Dim ConcLeafy As Double = CropDeposition + SoilUptake

            SoilUptake = SoilConc * UF2Exposed
            DailyDep = Conc * DepRate * 86400
            ' 0.1 / 0.2 = 0.5 and 1 − e^−9 ≈ 0.9999, so exposed-crop deposition is about half of
            ' DailyDep.
            CropDeposition = DailyDep * 0.1 / 0.2 * (1 - Math.Exp(-9))
            Dim ConcExposed As Double = CropDeposition + SoilUptake

            SoilUptake = SoilConc * UF2Protected
            DailyDep = Conc * DepRate * 86400
            ' The leading 0 makes CropDeposition zero, so ConcProtected, and ConcRoot below, come
            ' from soil uptake alone.
            CropDeposition = DailyDep * 0 / 0.2 * (1 - Math.Exp(-9))
            Dim ConcProtected As Double = CropDeposition + SoilUptake

            SoilUptake = SoilConc * UF2Root
            DailyDep = Conc * DepRate * 86400
            CropDeposition = DailyDep * 0 / 0.2 * (1 - Math.Exp(-4.5))
            Dim ConcRoot As Double = CropDeposition + SoilUptake

            ' Same expression as WaterCalc's ConcWater, but driven by waterConc. Only 0/0 gives
            ' NaN and becomes 0. A nonzero numerator over WV × VC = 0 gives Infinity, which is
            ' kept.
            ConcWater = waterConc * DepRate * 86400 * SA * 365 / (WV * VC)
            If Double.IsNaN(ConcWater) = True Then
                ConcWater = 0
            End If

            ' Air contributes 0.4 × Conc and water 0.16 × FSW × ConcWater to CPoultry below. WV92a
            ' stays zero.
            ConcFa = uF * Conc
            ConcAv = Fi * FSW * ConcWater
            WV92a = 0
            ' Sums DSA × LFeed × concentration × weight over the four crop types. With FLeafy,
            ' FExposed, FProtected and FRoot all zero, this term is zero.
            Dim IntakeConc As Double = 1 * DSA * LFeed * ConcLeafy * FLeafy + 1 * DSA * LFeed * ConcExposed * FExposed + 1 * DSA * LFeed * ConcProtected * FProtected + 1 * DSA * LFeed * ConcRoot * FRoot

            IntakeDGO = 0
            ' Since DGO is 0, this reduces to 0.0026 × LSoil. For LSoil = 1 the soil term becomes
            ' 0.0026 × SoilConc.
            Dim ConcSoil As Double = ((1 - LSoil) * DGO * DSA) + (LSoil * DSO * DSA)
            Dim IntakeSoilp As Double = ConcSoil * SoilConc

            'PER-ANIMAL MEAT AND EGG INTAKES
            Dim CPoultry As Double = (ConcFa + ConcAv + IntakeConc + WV92a + IntakeDGO + IntakeSoilp) * Tco
            ' For example, CPoultry 1000, rate 0.9, GRAF and L of 1, and EFO 350 give 1000 × 0.9 ×
            ' 0.959 × 10⁻⁶ ≈ 0.000863.
            Dim Dose3rdTri As Double = CPoultry * IR3rdTri * GRAF * L * (EFO / 365) * 0.000001
            Dim Dose0to2 As Double = CPoultry * IR0to2 * GRAF * L * (EFO / 365) * 0.000001
            Dim Dose2to9 As Double = CPoultry * IR2to9 * GRAF * L * (EFO / 365) * 0.000001
            Dim Dose2to16 As Double = CPoultry * IR2to16 * GRAF * L * (EFO / 365) * 0.000001
            Dim Dose16to30 As Double = CPoultry * IR16to30 * GRAF * L * (EFO / 365) * 0.000001
            Dim Dose16to70 As Double = CPoultry * IR16to70 * GRAF * L * (EFO / 365) * 0.000001

            ' Chronic doses drop EFO/365 and weight three spans by 2/70, 14/70 and 54/70, which
            ' sum to 1, so the total is a time-weighted average. The 3rdTri, 2to9 and 16to30 rates
            ' play no part here.
            Dim ChronicDose0to2 As Double = CPoultry * IR0to2 * GRAF * L * 0.000001 * 2 / 70
            Dim ChronicDose2to16 As Double = CPoultry * IR2to16 * GRAF * L * 0.000001 * 14 / 70
            Dim ChronicDose16to70 As Double = CPoultry * IR16to70 * GRAF * L * 0.000001 * 54 / 70

            ' Only this MM dose is scaled by EFO/365. MMChronicDose uses the full year.
            Dim MMCancerDose As Double = CPoultry * MMIntakeRate * GRAF * L * (EFO / 365) * 0.000001

            Dim MMChronicDose As Double = CPoultry * MMIntakeRate * GRAF * L * 0.000001

            ' Each span's risk multiplies its dose by CPF, a span multiplier (10, 10, 3, 3, 1, 1)
            ' and that span's ged value over 70. All six risks are summed into Cancer.
            Dim CancerRisk3rdTri As Double = Dose3rdTri * CPF * 10 * ged3rdTrimester / 70
            Dim CancerRisk0to2 As Double = Dose0to2 * CPF * 10 * ged0to2 / 70
            Dim CancerRisk2to9 As Double = Dose2to9 * CPF * 3 * ged2to9 / 70
            Dim CancerRisk2to16 As Double = Dose2to16 * CPF * 3 * ged2to16 / 70
            Dim CancerRisk16to30 As Double = Dose16to30 * CPF * 1 * ged16to30 / 70
            Dim CancerRisk16to70 As Double = Dose16to70 * CPF * 1 * ged16to70 / 70

            Dim poultryResults As New PoultryRisk
            poultryResults.Cancer = CancerRisk3rdTri + CancerRisk0to2 + CancerRisk2to9 + CancerRisk2to16 + CancerRisk16to30 + CancerRisk16to70
            poultryResults.ChronicDose = ChronicDose0to2 + ChronicDose2to16 + ChronicDose16to70
            poultryResults.MMCancerDose = MMCancerDose
            poultryResults.MMChronicDose = MMChronicDose

            ' Only NaN is replaced with zero here and in the checks below. Infinite values are
            ' returned to the caller unchanged.
            If Double.IsNaN(poultryResults.Cancer) = True Then
                poultryResults.Cancer = 0
            End If

            If Double.IsNaN(poultryResults.ChronicDose) = True Then
                poultryResults.ChronicDose = 0
            End If

            If Double.IsNaN(poultryResults.MMCancerDose) = True Then
                poultryResults.MMCancerDose = 0
            End If

            If Double.IsNaN(poultryResults.MMChronicDose) = True Then
                poultryResults.MMChronicDose = 0
            End If

            Return poultryResults

        Catch ex As Exception
            ' A missing or malformed Tier 2 setting ends the run with an error, not a zero result.
            Throw
        End Try

    End Function


End Module
''' <summary>
''' Totals returned by PoultryCalc, each zero until assigned.
''' </summary>
Public Structure PoultryRisk
    Dim Cancer As Double
    Dim ChronicDose As Double
    Dim MMCancerDose As Double
    Dim MMChronicDose As Double
End Structure
