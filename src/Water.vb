''' <summary>
''' Turns Conc and DepRate into a water concentration by multiplying by SA and dividing by WV × VC.
''' That concentration is multiplied by age-span intake rates, Fdw and 10⁻⁶. Intake rates and EFO
''' start from defaults, which Tier 2 values from the shared xmlTier2 settings can replace before
''' any dose is computed. The four totals return in a WaterRisk.
''' </summary>
Module Water

    ''' <summary>
    ''' Drinking-water risk from deposition. It returns the same four results and follows the same
    ''' error rule as the soil and poultry calculations.
    ''' </summary>
    Public Function WaterCalc(ByVal Tier2 As Boolean, ByVal Conc As Double, ByVal CPF As Single, ByVal RecType As String, ByVal CalcType As String, ByVal WorkerEF As Single, ByVal DepRate As Single, ByVal IntakePercentile As String, ByVal MMIntakePercentile As String, ByVal SA As Single, ByVal WV As Single, ByVal VC As Single, ByVal Fdw As Single) As WaterRisk

        ' Default EFO is 350. Only Worker receptors take WorkerEF, rounded to an Integer, and a
        ' Tier 2 EF overrides both.
        Const EF As Integer = 350
        ' Intakeraw is 1, so it leaves every dose unchanged.
        Const Intakeraw As Single = 1
        Dim EFO As Integer = EF

        Dim IR3rdTri As Single
        Dim IR0to2 As Single
        Dim IR2to9 As Single
        Dim IR2to16 As Single
        Dim IR16to30 As Single
        Dim IR16to70 As Single
        Dim MMIntakeRate As Single
        Dim ConcWater As Double

        Dim MMCancerDose As Double
        Dim MMChronicDose As Double

        Dim Tier2arr() As String

        Try

            If RecType = "Worker" Then
                EFO = WorkerEF
            End If


            ' If IntakePercentile matches neither case, all six rates stay zero, which zeroes
            ' Cancer and ChronicDose.
            Select Case IntakePercentile
                Case "HighEnd"
                    IR3rdTri = 47
                    IR0to2 = 196
                    IR2to9 = 66
                    IR2to16 = 61
                    IR16to30 = 47
                    IR16to70 = 45

                Case "Mean"
                    IR3rdTri = 18
                    IR0to2 = 113
                    IR2to9 = 26
                    IR2to16 = 24
                    IR16to30 = 18
                    IR16to70 = 18

            End Select

            ' These defaults equal the 16to30 rate for the same percentile, 47 or 18.
            Select Case MMIntakePercentile
                Case "HighEnd"
                    MMIntakeRate = 47
                Case "Mean"
                    MMIntakeRate = 18
            End Select

            If Tier2 = True Then

                ' Tier 2 water intake rates are read only when the Water element's TfOn flag is
                ' "Y".
                If xmlTier2(0)("Water")("TfOn").InnerText = "Y" Then

                    Select Case IntakePercentile
                        Case "HighEnd"
                            ' Needs six comma-separated numbers. Too few or non-numeric entries
                            ' throw, and the run ends with an error.
                            Tier2arr = xmlTier2(0)("Water").Item("HighEnd").InnerText.Split(",")
                            ' Entries map in order to 3rdTri, 0to2, 2to9, 2to16, 16to30 and
                            ' 16to70. Each converts implicitly to Single.
                            IR3rdTri = Tier2arr(0)
                            IR0to2 = Tier2arr(1)
                            IR2to9 = Tier2arr(2)
                            IR2to16 = Tier2arr(3)
                            IR16to30 = Tier2arr(4)
                            IR16to70 = Tier2arr(5)

                        Case "Mean"
                            Tier2arr = xmlTier2(0)("Water").Item("Mean").InnerText.Split(",")
                            IR3rdTri = Tier2arr(0)
                            IR0to2 = Tier2arr(1)
                            IR2to9 = Tier2arr(2)
                            IR2to16 = Tier2arr(3)
                            IR16to30 = Tier2arr(4)
                            IR16to70 = Tier2arr(5)

                    End Select

                    Select Case MMIntakePercentile
                        Case "HighEnd"
                            Tier2arr = xmlTier2(0)("Water").Item("HighEnd").InnerText.Split(",")
                            ' Fifth entry, matching IR16to30 from the same list.
                            MMIntakeRate = Tier2arr(4)
                        Case "Mean"
                            Tier2arr = xmlTier2(0)("Water").Item("Mean").InnerText.Split(",")
                            MMIntakeRate = Tier2arr(4)
                    End Select

                End If

                'TIER2 ADDS
                If xmlTier2(0)("EFOn").InnerText = "Y" Then
                    ' CInt rounds fractional text to the even neighbour, so "250.5" becomes 250
                    ' and "251.5" becomes 252. Non-numeric text throws.
                    EFO = CInt(xmlTier2(0)("EF").InnerText)
                End If
            End If

            ' No guard follows, so WV × VC = 0 yields Infinity or NaN. As an example, Conc 1,
            ' DepRate 1, SA 1 and WV × VC = 86400 × 365 give ConcWater = 1.
            ConcWater = Conc * DepRate * 86400 * SA * 365 / (WV * VC)

            ' For example, ConcWater 100, IR0to2 113, Fdw 1 and EFO 350 give 100 × 113 × 0.959 ×
            ' 10⁻⁶ ≈ 0.0108.
            Dim Dose3rdTri As Double = ConcWater * IR3rdTri * Intakeraw * Fdw * (EFO / 365) * 0.000001
            Dim Dose0to2 As Double = ConcWater * IR0to2 * Intakeraw * Fdw * (EFO / 365) * 0.000001
            Dim Dose2to9 As Double = ConcWater * IR2to9 * Intakeraw * Fdw * (EFO / 365) * 0.000001
            Dim Dose2to16 As Double = ConcWater * IR2to16 * Intakeraw * Fdw * (EFO / 365) * 0.000001
            Dim Dose16to30 As Double = ConcWater * IR16to30 * Intakeraw * Fdw * (EFO / 365) * 0.000001
            Dim Dose16to70 As Double = ConcWater * IR16to70 * Intakeraw * Fdw * (EFO / 365) * 0.000001

            ' Chronic weights 2/70 + 14/70 + 54/70 sum to 1, with no EFO/365 factor. Workers get
            ' the same weighting.
            Dim ChronicDose0to2 As Double = ConcWater * IR0to2 * Intakeraw * Fdw * 0.000001 * 2 / 70
            Dim ChronicDose2to16 As Double = ConcWater * IR2to16 * Intakeraw * Fdw * 0.000001 * 14 / 70
            Dim ChronicDose16to70 As Double = ConcWater * IR16to70 * Intakeraw * Fdw * 0.000001 * 54 / 70

            ' Only the cancer-side MM dose carries EFO/365.
            MMCancerDose = ConcWater * MMIntakeRate * 1 * Fdw * (EFO / 365) * 0.000001

            MMChronicDose = ConcWater * MMIntakeRate * 1 * Fdw * 0.000001

            ' Multipliers are 10, 10, 3, 3, 1 and 1 times each span's ged value over 70. All six
            ' risks are summed.
            Dim CancerRisk3rdTrimester As Double = Dose3rdTri * CPF * 10 * ged3rdTrimester / 70
            Dim CancerRisk0to2 As Double = Dose0to2 * CPF * 10 * ged0to2 / 70
            Dim CancerRisk2to9 As Double = Dose2to9 * CPF * 3 * ged2to9 / 70
            Dim CancerRisk2to16 As Double = Dose2to16 * CPF * 3 * ged2to16 / 70
            Dim CancerRisk16to30 As Double = Dose16to30 * CPF * 1 * ged16to30 / 70
            Dim CancerRisk16to70 As Double = Dose16to70 * CPF * 1 * ged16to70 / 70

            Dim waterResults As New WaterRisk
            waterResults.Cancer = CancerRisk3rdTrimester + CancerRisk0to2 + CancerRisk2to9 + CancerRisk2to16 + CancerRisk16to30 + CancerRisk16to70
            waterResults.ChronicDose = ChronicDose0to2 + ChronicDose2to16 + ChronicDose16to70
            waterResults.MMCancerDose = MMCancerDose
            waterResults.MMChronicDose = MMChronicDose

            ' Only NaN is replaced. Infinity from WV × VC = 0 with a nonzero numerator is returned
            ' as is.
            If Double.IsNaN(waterResults.Cancer) = True Then
                waterResults.Cancer = 0
            End If

            If Double.IsNaN(waterResults.ChronicDose) = True Then
                waterResults.ChronicDose = 0
            End If

            If Double.IsNaN(waterResults.MMCancerDose) = True Then
                waterResults.MMCancerDose = 0
            End If

            If Double.IsNaN(waterResults.MMChronicDose) = True Then
                waterResults.MMChronicDose = 0
            End If

            Return waterResults

        Catch ex As Exception
            ' A missing or malformed Tier 2 setting ends the run with an error, not a zero result.
            Throw
        End Try

    End Function
End Module
''' <summary>
''' Totals returned by WaterCalc, zero until assigned.
''' </summary>
Public Structure WaterRisk
    Dim Cancer As Double
    Dim ChronicDose As Double
    Dim MMCancerDose As Double
    Dim MMChronicDose As Double

End Structure
