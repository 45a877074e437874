Module Water

    ''' <summary>
    ''' Drinking-water risk from deposition. It returns the same four results and follows the same
    ''' error rule as the soil and poultry calculations.
    ''' </summary>
    Public Function WaterCalc(ByVal Tier2 As Boolean, ByVal Conc As Double, ByVal CPF As Single, ByVal RecType As String, ByVal CalcType As String, ByVal WorkerEF As Single, ByVal DepRate As Single, ByVal IntakePercentile As String, ByVal MMIntakePercentile As String, ByVal SA As Single, ByVal WV As Single, ByVal VC As Single, ByVal Fdw As Single) As WaterRisk

        Const EF As Integer = 350
        ' A fixed multiplier of 1 applied to every water dose.
        Const Intakeraw As Single = 1
        Dim EFO As Integer = EF

        Dim IntakeWaterChAvg As Single
        Dim IntakeWater3rdTrimester As Single
        Dim IntakeWater0to2 As Single
        Dim IntakeWater2to16 As Single
        Dim IntakeWater2to9 As Single
        Dim IntakeWater16to30 As Single
        Dim MMQTY As Single
        Dim IntakeWater As Double

        Dim MMIntake As Double
        Dim MMlifetime As Double

        Dim Tier2arr() As String

        Try

            ' WorkerEF is rounded to whole days when stored in the Integer EFO.
            If RecType = "Worker" Then
                EFO = WorkerEF
            End If


            ' Matching is exact. An unknown percentile leaves every intake at zero. The six rates
            ' are, in order, those of the 3rd trimester, 0-2, 2-9, 2-16, 16-30 and 16-70, as in the
            ' Tier 2 list, so most names are one band off; the sums below use each for its band.
            Select Case IntakePercentile
                Case "HighEnd"
                    IntakeWaterChAvg = 47
                    IntakeWater3rdTrimester = 196
                    IntakeWater0to2 = 66
                    IntakeWater2to16 = 61
                    IntakeWater2to9 = 47
                    IntakeWater16to30 = 45

                Case "Mean"
                    IntakeWaterChAvg = 18
                    IntakeWater3rdTrimester = 113
                    IntakeWater0to2 = 26
                    IntakeWater2to16 = 24
                    IntakeWater2to9 = 18
                    IntakeWater16to30 = 18

            End Select

            Select Case MMIntakePercentile
                Case "HighEnd"
                    MMQTY = 47
                Case "Mean"
                    MMQTY = 18
            End Select

            If Tier2 = True Then

                ' The intake override here is switched by the Water TfOn flag.
                If xmlTier2(0)("Water")("TfOn").InnerText = "Y" Then

                    Select Case IntakePercentile
                        Case "HighEnd"
                            ' Needs six comma-separated numbers. Too few or non-numeric entries
                            ' throw, and the run ends with an error.
                            Tier2arr = xmlTier2(0)("Water").Item("HighEnd").InnerText.Split(",")
                            IntakeWaterChAvg = Tier2arr(0)
                            IntakeWater3rdTrimester = Tier2arr(1)
                            IntakeWater0to2 = Tier2arr(2)
                            IntakeWater2to16 = Tier2arr(3)
                            IntakeWater2to9 = Tier2arr(4)
                            IntakeWater16to30 = Tier2arr(5)

                        Case "Mean"
                            Tier2arr = xmlTier2(0)("Water").Item("Mean").InnerText.Split(",")
                            IntakeWaterChAvg = Tier2arr(0)
                            IntakeWater3rdTrimester = Tier2arr(1)
                            IntakeWater0to2 = Tier2arr(2)
                            IntakeWater2to16 = Tier2arr(3)
                            IntakeWater2to9 = Tier2arr(4)
                            IntakeWater16to30 = Tier2arr(5)

                    End Select

                    Select Case MMIntakePercentile
                        Case "HighEnd"
                            Tier2arr = xmlTier2(0)("Water").Item("HighEnd").InnerText.Split(",")
                            ' The breast-milk quantity reuses the fifth entry of the same list.
                            MMQTY = Tier2arr(4)
                        Case "Mean"
                            Tier2arr = xmlTier2(0)("Water").Item("Mean").InnerText.Split(",")
                            MMQTY = Tier2arr(4)
                    End Select

                End If

                'TIER2 ADDS
                If xmlTier2(0)("EFOn").InnerText = "Y" Then
                    EFO = CInt(xmlTier2(0)("EF").InnerText)
                End If
            End If

            ' For example, Conc 1, DepRate 0.01, SA 1000, WV 1000000 and VC 1 give 864 × 1000 ×
            ' 365 / 1000000 = 315.36. A zero WV or VC gives Infinity or NaN.
            IntakeWater = Conc * DepRate * 86400 * SA * 365 / (WV * VC)

            Dim WaterDoseChAvg As Double = IntakeWater * IntakeWaterChAvg * Intakeraw * Fdw * (EFO / 365) * 0.000001
            Dim WaterDose3rdTrimester As Double = IntakeWater * IntakeWater3rdTrimester * Intakeraw * Fdw * (EFO / 365) * 0.000001
            Dim WaterDose0to2 As Double = IntakeWater * IntakeWater0to2 * Intakeraw * Fdw * (EFO / 365) * 0.000001
            Dim WaterDose2to16 As Double = IntakeWater * IntakeWater2to16 * Intakeraw * Fdw * (EFO / 365) * 0.000001
            Dim WaterDose2to9 As Double = IntakeWater * IntakeWater2to9 * Intakeraw * Fdw * (EFO / 365) * 0.000001
            Dim WaterDose16to30 As Double = IntakeWater * IntakeWater16to30 * Intakeraw * Fdw * (EFO / 365) * 0.000001

            ' The age weights 2, 14 and 54 over 70 sum to one. EFO is left out of the chronic
            ' dose.
            Dim IntakeWaterNC As Double = IntakeWater * IntakeWater3rdTrimester * Intakeraw * Fdw * 0.000001 * 2 / 70
            Dim IntakeWater2to16NC As Double = IntakeWater * IntakeWater2to16 * Intakeraw * Fdw * 0.000001 * 14 / 70
            Dim IntakeWater16plusNC As Double = IntakeWater * IntakeWater16to30 * Intakeraw * Fdw * 0.000001 * 54 / 70

            ' The cancer-side breast-milk dose includes EFO/365, but the lifetime form on the next
            ' statement does not.
            MMIntake = IntakeWater * MMQTY * 1 * Fdw * (EFO / 365) * 0.000001

            MMlifetime = IntakeWater * MMQTY * 1 * Fdw * 0.000001

            ' Younger bands use multipliers 10 and 3 and adults 1, each scaled by its ged value
            ' over 70.
            Dim CancerRisk3rdTrimester As Double = WaterDoseChAvg * CPF * 10 * ged3rdTrimester / 70
            Dim CancerRisk0to2 As Double = WaterDose3rdTrimester * CPF * 10 * ged0to2 / 70
            Dim CancerRisk2to9 As Double = WaterDose0to2 * CPF * 3 * ged2to9 / 70
            Dim CancerRisk2to16 As Double = WaterDose2to16 * CPF * 3 * ged2to16 / 70
            Dim CancerRisk16to30 As Double = WaterDose2to9 * CPF * 1 * ged16to30 / 70
            Dim CancerRisk16to70 As Double = WaterDose16to30 * CPF * 1 * ged16to70 / 70

            Dim waterResults As New WaterRisk
            waterResults.Cancer = CancerRisk3rdTrimester + CancerRisk0to2 + CancerRisk2to9 + CancerRisk2to16 + CancerRisk16to30 + CancerRisk16to70
            waterResults.ChronicDose = IntakeWaterNC + IntakeWater2to16NC + IntakeWater16plusNC
            waterResults.MMCancerDose = MMIntake
            waterResults.MMChronicDose = MMlifetime

            ' Only NaN is reset to zero, and Infinity is returned as is.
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
''' Four totals from WaterCalc, with any NaN replaced by zero before return.
''' </summary>
Public Structure WaterRisk
    Dim Cancer As Double
    Dim ChronicDose As Double
    Dim MMCancerDose As Double
    Dim MMChronicDose As Double

End Structure
