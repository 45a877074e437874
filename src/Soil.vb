''' <summary>
''' Computes soil-ingestion cancer risk and doses from deposited contaminant. EFO is built from
''' RecType, then the shared xmlPathways setting, then Tier 2 values, with each later step
''' overriding the earlier ones. Intake rates follow the same pattern of defaults replaced by Tier 2
''' values. SoilConc uses the deposition and half-life formula from PoultryCalc and is multiplied by
''' rates, GRAF and 10⁻⁹. Results return in a SoilRisk.
''' </summary>
Module Soil

    ''' <summary>
    ''' Soil ingestion risk. It uses the same result layout and error rule as the poultry
    ''' calculation, but scales by 0.000000001.
    ''' </summary>
    Public Function SoilCalc(ByVal Tier2 As Boolean, ByVal Conc As Double, ByVal CPF As Single, ByVal RecType As String, ByVal CalcType As String, ByVal WorkerEF As Single, ByVal SD As Single, ByVal DepRate As Single, ByVal IntakePercentile As String, ByVal MMIntakePercentile As String, ByVal HalfLife As Single, ByVal GRAF As Single) As SoilRisk

        ' EFO starts at 350 and Worker sets it to 250. UseAdj "Y" then replaces either value with
        ' WorkerEF for every RecType, and a Tier 2 EF replaces all of these. A worker with UseAdj
        ' "N" and no Tier 2 ends at 250.
        Dim EFO As Integer = 350
        Dim IntakeSoil3rdTri As Single
        Dim IntakeSoil0to2 As Single
        Dim IntakeSoil2to9 As Single
        Dim IntakeSoil2to16 As Single
        Dim IntakeSoil16to30 As Single
        Dim IntakeSoil16to70 As Single
        Dim MMIntakeRate As Single
        Dim TotalF As Integer
        Dim DailyDep As Double
        Dim SoilConc As Double

        Dim IntakeSoilNC As Double
        Dim IntakeSoilNC2to16 As Double
        Dim IntakeSoilworker As Double
        Dim MMIntake As Double

        Dim Tier2arr() As String

        Try

            If RecType = "Worker" Then
                EFO = 250
            End If

            ' xmlPathways is read on every call, even when Tier2 is False, so it must contain
            ' Inhalation/UseAdj or the call throws. WorkerEF is rounded to an Integer on
            ' assignment.
            If xmlPathways(0)("Inhalation")("UseAdj").InnerText = "Y" Then
                EFO = WorkerEF
            End If


            ' If IntakePercentile matches neither case, all six rates stay zero, which zeroes
            ' Cancer and ChronicDose.
            Select Case IntakePercentile
                Case "HighEnd"
                    IntakeSoil3rdTri = 3
                    IntakeSoil0to2 = 40
                    IntakeSoil2to9 = 20
                    IntakeSoil2to16 = 10
                    IntakeSoil16to30 = 3
                    IntakeSoil16to70 = 3
                Case "Mean"
                    IntakeSoil3rdTri = 0.7
                    IntakeSoil0to2 = 20
                    IntakeSoil2to9 = 5
                    IntakeSoil2to16 = 3
                    IntakeSoil16to30 = 0.7
                    IntakeSoil16to70 = 0.6
            End Select

            ' These defaults equal the 16to30 rate for the same percentile, 3 or 0.7.
            Select Case MMIntakePercentile
                Case "HighEnd"
                    MMIntakeRate = 3
                Case "Mean"
                    MMIntakeRate = 0.7
            End Select

            'TIER2 ADDS
            If Tier2 = True Then

                ' Tier 2 intake rates are read only when the Soil element's IROn flag is "Y". EF
                ' and Tf are checked separately.
                If (xmlTier2(0)("Soil").Item("IROn").InnerText = "Y") Then

                    Select Case IntakePercentile
                        Case "HighEnd"
                            ' Needs six comma-separated numbers. Missing or non-numeric entries
                            ' throw, and the run ends with an error.
                            Tier2arr = xmlTier2(0)("Soil").Item("HighEnd").InnerText.Split(",")
                            ' Entries map in order to 3rdTri, 0to2, 2to9, 2to16, 16to30 and
                            ' 16to70. Each converts implicitly to Single using the current
                            ' culture.
                            IntakeSoil3rdTri = Tier2arr(0)
                            IntakeSoil0to2 = Tier2arr(1)
                            IntakeSoil2to9 = Tier2arr(2)
                            IntakeSoil2to16 = Tier2arr(3)
                            IntakeSoil16to30 = Tier2arr(4)
                            IntakeSoil16to70 = Tier2arr(5)

                        Case "Mean"
                            Tier2arr = xmlTier2(0)("Soil").Item("Mean").InnerText.Split(",")
                            IntakeSoil3rdTri = Tier2arr(0)
                            IntakeSoil0to2 = Tier2arr(1)
                            IntakeSoil2to9 = Tier2arr(2)
                            IntakeSoil2to16 = Tier2arr(3)
                            IntakeSoil16to30 = Tier2arr(4)
                            IntakeSoil16to70 = Tier2arr(5)

                    End Select

                    Select Case MMIntakePercentile
                        Case "HighEnd"
                            Tier2arr = xmlTier2(0)("Soil").Item("HighEnd").InnerText.Split(",")
                            ' The MM rate takes the fifth entry, so it stays equal to
                            ' IntakeSoil16to30 from the same list.
                            MMIntakeRate = Tier2arr(4)
                        Case "Mean"
                            Tier2arr = xmlTier2(0)("Soil").Item("Mean").InnerText.Split(",")
                            MMIntakeRate = Tier2arr(4)
                    End Select

                End If

                If (xmlTier2(0)("EFOn").InnerText = "Y") Then

                    ' This is an implicit string-to-Integer conversion, so non-numeric text throws
                    ' and ends the run with an error.
                    EFO = xmlTier2(0)("EF").InnerText

                End If

            End If

            'soil intake
            TotalF = 25550

            ' This reads the same Soil Tf setting that PoultryCalc uses, so both pathways share
            ' one decay period when Tier 2 is on.
            If Tier2 = True Then
                If xmlTier2(0)("Soil")("TfOn").InnerText = "Y" Then
                    TotalF = CInt(xmlTier2(0)("Soil")("Tf").InnerText)
                End If
            End If

            DailyDep = Conc * DepRate * 86400
            ' No NaN guards follow. A NaN half-life or a zero TotalF carries NaN into every dose,
            ' and the checks at the end turn those results into 0.
            Dim LambdaS As Double = 0.693 / HalfLife
            Dim IntCum As Double = (Math.Exp(-LambdaS * TotalF) - Math.Exp(-LambdaS * 0)) / LambdaS + TotalF
            ' For example, λ = 1 and TotalF 25550 give IntCum 25549, so SoilConc ≈ 0.99996 ×
            ' DailyDep / (SD × 1333).
            SoilConc = DailyDep * IntCum / (LambdaS * SD * 1333 * TotalF)
            ' Doses scale by 10⁻⁹, a thousand times smaller than the 10⁻⁶ used by the food
            ' pathways. SoilConc 1000, GRAF 1, rate 40 and EFO 350 give about 3.84 × 10⁻⁵.
            Dim SoilDose3rdTri As Double = SoilConc * GRAF * IntakeSoil3rdTri * (EFO / 365) * 0.000000001
            Dim SoilDose0to2 As Double = SoilConc * GRAF * IntakeSoil0to2 * (EFO / 365) * 0.000000001
            Dim SoilDose2to9 As Double = SoilConc * GRAF * IntakeSoil2to9 * (EFO / 365) * 0.000000001
            Dim SoilDose2to16 As Double = SoilConc * GRAF * IntakeSoil2to16 * (EFO / 365) * 0.000000001
            Dim SoilDose16to30 As Double = SoilConc * GRAF * IntakeSoil16to30 * (EFO / 365) * 0.000000001
            Dim SoilDose16to70 As Double = SoilConc * GRAF * IntakeSoil16to70 * (EFO / 365) * 0.000000001

            ' Workers get the unweighted 16to70 intake as their whole chronic dose. Other
            ' receptors get the average of three spans weighted 2/70, 14/70 and 54/70, which sum
            ' to 1.
            Select Case RecType

                Case "Worker"

                    IntakeSoilNC = 0
                    IntakeSoilNC2to16 = 0
                    IntakeSoilworker = SoilConc * GRAF * IntakeSoil16to70 * 0.000000001

                Case Else

                    IntakeSoilNC = SoilConc * GRAF * IntakeSoil0to2 * 0.000000001 * 2 / 70
                    IntakeSoilNC2to16 = SoilConc * GRAF * IntakeSoil2to16 * 0.000000001 * 14 / 70
                    IntakeSoilworker = SoilConc * GRAF * IntakeSoil16to70 * 0.000000001 * 54 / 70
            End Select

            ' Only MMIntake carries EFO/365. MMlifetime uses the full year.
            MMIntake = (SoilConc * GRAF * MMIntakeRate * (EFO / 365) * 0.000000001)

            Dim MMlifetime As Double = SoilConc * GRAF * MMIntakeRate * 0.000000001

            ' The cancer total adds all six spans for every RecType, workers included, using the
            ' same multipliers as the other pathways.
            Dim CancerRisk3rdTri As Double = SoilDose3rdTri * CPF * 10 * ged3rdTrimester / 70

            Dim Cancer0to2 As Double = SoilDose0to2 * CPF * 10 * ged0to2 / 70

            Dim Cancer2to9 As Double = SoilDose2to9 * CPF * 3 * ged2to9 / 70

            Dim Cancer2to16 As Double = SoilDose2to16 * CPF * 3 * ged2to16 / 70

            Dim CancerRisk16to30 As Double = SoilDose16to30 * CPF * 1 * ged16to30 / 70
            Dim CancerRisk16to70 As Double = SoilDose16to70 * CPF * 1 * ged16to70 / 70

            Dim soilResults As New SoilRisk
            soilResults.Cancer = CancerRisk3rdTri + Cancer0to2 + Cancer2to9 + Cancer2to16 + CancerRisk16to30 + CancerRisk16to70
            soilResults.ChronicDose = IntakeSoilNC + IntakeSoilNC2to16 + IntakeSoilworker
            soilResults.MMCancerDose = MMIntake
            soilResults.MMChronicDose = MMlifetime

            ' Only NaN is replaced. Infinity, for example from SD = 0 with nonzero deposition, is
            ' returned as is.
            If Double.IsNaN(soilResults.Cancer) = True Then
                soilResults.Cancer = 0
            End If

            If Double.IsNaN(soilResults.ChronicDose) = True Then
                soilResults.ChronicDose = 0
            End If

            If Double.IsNaN(soilResults.MMCancerDose) = True Then
                soilResults.MMCancerDose = 0
            End If

            If Double.IsNaN(soilResults.MMChronicDose) = True Then
                soilResults.MMChronicDose = 0
            End If

            Return soilResults

        Catch ex As Exception
            ' A missing or malformed Tier 2 setting ends the run with an error, not a zero result.
            Throw
        End Try

    End Function


End Module
''' <summary>
''' Soil totals. ChronicDose holds either the worker value or the weighted value, depending on
''' RecType.
''' </summary>
Public Structure SoilRisk
    Dim Cancer As Double
    Dim ChronicDose As Double
    Dim MMCancerDose As Double
    Dim MMChronicDose As Double

End Structure
