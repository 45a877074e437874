Module Inhalation
    'InhalationCalc determines the cancer risk, the multipathway cancer dose and the multipathway chronic dose
    'due to inhaled chemical concentrations for the breathing rate scenario selected by the user.
    Function InhalationCalc(ByVal Tier2 As Boolean, ByVal Conc As Double, ByVal AdjFactor As Single, ByVal CPF As Single, _
                 ByVal RecType As String, ByVal CalcType As String, ByVal WorkerEF As Single, ByVal DBRType As String, _
                 ByVal IntakePercentile As String, ByVal MMIntakePercentile As String, ByVal FAH0to16Flag As Boolean, _
                 ByVal FAH16to70Flag As Boolean) As InhRisk

        Dim I3rdTrimester As Single
        Dim I0to2 As Single
        Dim I2to9 As Single
        Dim I2to16 As Single
        Dim I16to30 As Single
        Dim I16to70 As Single
        ' Non-workers keep 350 days a year unless the adjustment override below replaces it.
        Dim EF As Integer = 350                'This is equivalent to .95 EF
        Dim PostintakeAdj16to30, PostintakeAdj16to70, PostintakeAdj0to2, _
            PostintakeAdj2to9, PostintakeAdj2to16, PostintakeAdj3rdTrimester As Single            'Postintake adjustment factors
        Dim IRM0to1840 As Single
        ' CDI0to1840 holds the 3rd trimester intake and pairs with ged3rdTrimester; CDIM0to1840 is
        ' the multipathway chronic dose.
        Dim CDI0to1840, CDI0to2, CDI2to9, CDI2to16, CDI16to30, CDI16to70, _
            CDIM0to1840, CDIMM As Double
        Dim LHR As InhRisk

        Try
            If RecType = "Worker" Then          'Worker receptor is assumed to be exposed for 5 days out of the week
                EF = 250
            Else
                ' Only the Worker receptor keeps the caller's AdjFactor, with EF 250; every other
                ' type is forced to 1.
                AdjFactor = 1  'Otherwise the adjustment factor is equal to one (100%)
            End If

            'Gets the adjustment factor if directly specified
            If [Global].xmlPathways(0).Item("Inhalation")("UseAdj").InnerText = "Y" Then
                ' This override applies to every receptor type and also replaces EF with WorkerEF,
                ' rounded to an Integer. Val returns 0 for non-numeric text, so a bad entry sets
                ' AdjFactor to 0 and zeroes the cancer risk without an exception. Val always reads
                ' "." as the decimal point.
                AdjFactor = (Val([Global].xmlPathways(0).Item("Inhalation")("GLCAdjustmentFactor").InnerText))
                EF = WorkerEF
            End If

            ' An unmatched DBRType leaves every rate at 0, so results are 0 unless Tier 2
            ' overrides supply rates. In every scenario the default multipathway rate equals that
            ' scenario's 16-30 rate.
            Select Case DBRType
                Case "LongTerm24HR"
                    'The intake rates for the exposure receptors are determined
                    'by the scenario selected by the user and by user selection
                    'of whether to use mean or high-end values.

                    Select Case IntakePercentile
                        Case "HighEnd"
                            I3rdTrimester = 361
                            I0to2 = 1090
                            I2to9 = 861
                            I2to16 = 745
                            I16to30 = 335
                            I16to70 = 290
                        Case "Mean"
                            I3rdTrimester = 225
                            I0to2 = 658
                            I2to9 = 535
                            I2to16 = 452
                            I16to30 = 210
                            I16to70 = 185
                    End Select

                    'Select the high-end or mean intake rate for multipathway
                    Select Case MMIntakePercentile
                        Case "HighEnd"
                            IRM0to1840 = 335
                        Case "Mean"
                            IRM0to1840 = 210
                    End Select

                ' RMP shares the LongTerm24HR mean values; only its high-end rates from 2-9 onward
                ' differ.
                Case "RMP"

                    Select Case IntakePercentile
                        Case "HighEnd"
                            I3rdTrimester = 361
                            I0to2 = 1090
                            I2to9 = 631
                            I2to16 = 572
                            I16to30 = 261
                            I16to70 = 233
                        Case "Mean"
                            I3rdTrimester = 225
                            I0to2 = 658
                            I2to9 = 535
                            I2to16 = 452
                            I16to30 = 210
                            I16to70 = 185
                    End Select

                    'Select the high-end or mean intake rate for multipathway
                    Select Case MMIntakePercentile
                        Case "HighEnd"
                            IRM0to1840 = 261
                        Case "Mean"
                            IRM0to1840 = 210
                    End Select

                Case "SedentaryPassive8HR"
                    'The intake rates for the exposure receptors are determined
                    'by the scenario selected by the user and by user selection
                    'of whether to use mean or high-end values.

                    Select Case IntakePercentile
                        Case "HighEnd"
                            I3rdTrimester = 40
                            I0to2 = 250
                            I2to9 = 140
                            I2to16 = 120
                            I16to30 = 40
                            I16to70 = 40
                        Case "Mean"
                            I3rdTrimester = 30
                            I0to2 = 200
                            I2to9 = 100
                            I2to16 = 80
                            I16to30 = 30
                            I16to70 = 30
                    End Select

                    'Select the high-end or mean intake rate for multipathway
                    Select Case MMIntakePercentile
                        Case "HighEnd"
                            IRM0to1840 = 40
                        Case "Mean"
                            IRM0to1840 = 30
                    End Select

                Case "Light8HR"

                    'The intake rates for the exposure receptors are determined
                    'by the scenario selected by the user and by user selection
                    'of whether to use mean or high-end values.

                    Select Case IntakePercentile
                        Case "HighEnd"
                            I3rdTrimester = 100
                            I0to2 = 600
                            I2to9 = 340
                            I2to16 = 270
                            I16to30 = 100
                            I16to70 = 100
                        Case "Mean"
                            I3rdTrimester = 80
                            I0to2 = 490
                            I2to9 = 250
                            I2to16 = 200
                            I16to30 = 80
                            I16to70 = 80
                    End Select

                    'Select the high-end or mean intake rate for multipathway
                    Select Case MMIntakePercentile
                        Case "HighEnd"
                            IRM0to1840 = 100
                        Case "Mean"
                            IRM0to1840 = 80
                    End Select

                Case "Moderate8HR"
                    'The intake rates for the exposure receptors are determined
                    'by the scenario selected by the user and by user selection
                    'of whether to use mean or high-end values.

                    Select Case IntakePercentile
                        Case "HighEnd"
                            I3rdTrimester = 240
                            I0to2 = 1200
                            I2to9 = 640
                            I2to16 = 520
                            I16to30 = 240
                            I16to70 = 230
                        Case "Mean"
                            I3rdTrimester = 170
                            I0to2 = 890
                            I2to9 = 470
                            I2to16 = 380
                            I16to30 = 170
                            I16to70 = 170
                    End Select

                    'Select the high-end or mean intake rate for multipathway
                    Select Case MMIntakePercentile
                        Case "HighEnd"
                            IRM0to1840 = 240
                        Case "Mean"
                            IRM0to1840 = 170
                    End Select

            End Select

            'Adjustment factors for the 3rd trimester to 16 year age groups.
            If FAH0to16Flag = True Then
                ' FAH0to16Flag covers the 3rd trimester through 2-16 groups, and FAH16to70Flag
                ' covers the 16-30 and 16-70 groups. These factors scale only the cancer terms;
                ' the multipathway doses ignore them.
                PostintakeAdj3rdTrimester = 0.85
                PostintakeAdj0to2 = 0.85
                PostintakeAdj2to9 = 0.72
                PostintakeAdj2to16 = 0.72
            Else
                PostintakeAdj3rdTrimester = 1
                PostintakeAdj0to2 = 1
                PostintakeAdj2to9 = 1
                PostintakeAdj2to16 = 1
            End If

            'Adjustment factors for the 16 to 70 year age groups.
            If FAH16to70Flag = True Then
                PostintakeAdj16to30 = 0.73
                PostintakeAdj16to70 = 0.73
            Else
                PostintakeAdj16to30 = 1
                PostintakeAdj16to70 = 1
            End If

            ' Tier 2 values are applied after the scenario defaults so that they replace them. The
            ' same override lists are used whatever DBRType is selected.
            If Tier2 Then
                ' The following values are entered in the Tier 2
                ' tables and may be used in place of the default values

                'User has selected to modify inhalation intake rates
                If [Global].xmlTier2(0).Item("Inhalation")("IROn").InnerText = "Y" Then
                    ' Each list needs at least six comma-separated numbers in the order 3rd
                    ' trimester, 0-2, 2-9, 2-16, 16-30, 16-70. Fewer or non-numeric entries throw,
                    ' and the run ends with an error. Conversion here uses the current culture,
                    ' unlike Val above.
                    Select Case IntakePercentile          'Select inhalation intake rate
                        Case "HighEnd"
                            Dim HEIR As String
                            Dim RSHEIR As List(Of String)
                            HEIR = [Global].xmlTier2(0).Item("Inhalation")("HighEnd").InnerText
                            RSHEIR = HEIR.Split(CChar(",")).ToList()
                            I3rdTrimester = RSHEIR.Item(0)
                            I0to2 = RSHEIR.Item(1)
                            I2to9 = RSHEIR.Item(2)
                            I2to16 = RSHEIR.Item(3)
                            I16to30 = RSHEIR.Item(4)
                            I16to70 = RSHEIR.Item(5)
                        Case "Mean"
                            Dim MeanIR As String
                            Dim RSMeanIR As List(Of String)
                            MeanIR = [Global].xmlTier2(0).Item("Inhalation")("Mean").InnerText
                            RSMeanIR = MeanIR.Split(CChar(",")).ToList()
                            I3rdTrimester = RSMeanIR.Item(0)
                            I0to2 = RSMeanIR.Item(1)
                            I2to9 = RSMeanIR.Item(2)
                            I2to16 = RSMeanIR.Item(3)
                            I16to30 = RSMeanIR.Item(4)
                            I16to70 = RSMeanIR.Item(5)
                    End Select

                    Select Case MMIntakePercentile          'Select multipathway intake rate
                        Case "HighEnd"
                            Dim HEIR As String
                            Dim RSHEIR As List(Of String)
                            HEIR = [Global].xmlTier2(0).Item("Inhalation")("HighEnd").InnerText
                            RSHEIR = HEIR.Split(CChar(",")).ToList()
                            ' The multipathway rate is the fifth entry, the 16-30 rate, as with
                            ' the defaults.
                            IRM0to1840 = RSHEIR.Item(4)
                        Case "Mean"
                            Dim MeanIR As String
                            Dim RSMeanIR As List(Of String)
                            MeanIR = [Global].xmlTier2(0).Item("Inhalation")("Mean").InnerText
                            RSMeanIR = MeanIR.Split(CChar(",")).ToList()
                            IRM0to1840 = RSMeanIR.Item(4)
                    End Select
                End If

                ' Replaces both flag-selected sets of factors with six values in the same age
                ' order.
                If [Global].xmlTier2(0).Item("Inhalation")("FAHOn").InnerText = "Y" Then
                    Dim FAH As String
                    Dim RSFAH As List(Of String)
                    FAH = [Global].xmlTier2(0).Item("Inhalation")("FAH").InnerText
                    RSFAH = FAH.Split(CChar(",")).ToList()
                    PostintakeAdj3rdTrimester = RSFAH.Item(0)
                    PostintakeAdj0to2 = RSFAH.Item(1)
                    PostintakeAdj2to9 = RSFAH.Item(2)
                    PostintakeAdj2to16 = RSFAH.Item(3)
                    PostintakeAdj16to30 = RSFAH.Item(4)
                    PostintakeAdj16to70 = RSFAH.Item(5)
                End If
            End If

            'Each intake rate is multiplied by the concentration,
            'the adjustment factor and the exposure frequency
            'to produce the chronic daily intake for each age group.


            CDI0to1840 = Conc * AdjFactor * I3rdTrimester * 1 * (EF / 365) * 0.000001       '3rd trimester
            ' Each age intake is Conc x AdjFactor x rate x EF/365 x 0.000001; e.g. Conc 2,
            ' AdjFactor 1, rate 1090 and EF 350 give about 2.09e-3.
            CDI0to2 = Conc * AdjFactor * I0to2 * 1 * (EF / 365) * 0.000001                   '0-2 years
            CDI2to9 = Conc * AdjFactor * I2to9 * 1 * (EF / 365) * 0.000001                   '2-9 years
            CDI2to16 = Conc * AdjFactor * I2to16 * 1 * (EF / 365) * 0.000001                 '2-16 years
            CDI16to30 = Conc * AdjFactor * I16to30 * 1 * (EF / 365) * 0.000001               '16-30 years
            ' In the cancer sum each intake is multiplied by CPF, an age factor (10, 3 or 1), its
            ' ged weight and its post-intake factor, then divided by 70. With CPF 1, ged0to2 1 and
            ' factor 0.85, the 0-2 term above is about 2.54e-4.
            CDI16to70 = Conc * AdjFactor * I16to70 * 1 * (EF / 365) * 0.000001               '16-70 years

            ' Multipathway doses leave out AdjFactor. With Conc 2 and rate 335 the chronic dose is
            ' 6.7e-4, and at EF 350 the cancer dose is about 6.42e-4.
            CDIMM = Conc * IRM0to1840 * 1 * (EF / 365) * 0.000001            'milligrams per kilogram body weight per day (mg/kg/d)
            CDIM0to1840 = Conc * IRM0to1840 * 1 * 0.000001                  'milligrams per kilogram body weight per day (mg/kg/d)

            'Cancer risk summed over all age groups, weighted and
            'adjusted for each age group.
            LHR.Cancer = (CDI0to1840 * CPF * 10 * [Global].ged3rdTrimester / 70) * PostintakeAdj3rdTrimester + _
                          (CDI0to2 * CPF * 10 * [Global].ged0to2 / 70) * PostintakeAdj0to2 + (CDI2to9 * CPF * 3 * [Global].ged2to9 / 70) * _
                          PostintakeAdj2to9 + (CDI2to16 * CPF * 3 * [Global].ged2to16 / 70) * PostintakeAdj2to16 + _
                          (CDI16to30 * CPF * 1 * [Global].ged16to30 / 70) * PostintakeAdj16to30 + (CDI16to70 * CPF * 1 * [Global].ged16to70 / 70) * _
                          PostintakeAdj16to70

            LHR.MMCancerDose = CDIMM
            LHR.MMChronicDose = CDIM0to1840

            ' NaN becomes 0 so callers get a number; Infinity passes through.
            If Double.IsNaN(LHR.Cancer) Then LHR.Cancer = 0
            If Double.IsNaN(LHR.MMCancerDose) Then LHR.MMCancerDose = 0
            If Double.IsNaN(LHR.MMChronicDose) Then LHR.MMChronicDose = 0

            InhalationCalc = LHR

        Catch ex As Exception
            ' A missing or malformed Tier 2 setting ends the run with an error, not a zero result.
            Throw
        End Try

    End Function


End Module
