Module Fish
    'FishCalc calculates the cancer risk and the chronic dose for the fisherman's receptor, and the
    'cancer and chronic doses for the multipathway receptor, that are caused by eating fish
    'contaminated with a chemical deposited into the water body.

    Function FishCalc(ByVal Tier2 As Boolean, ByVal Conc As Double, ByVal CPF As Single, ByVal RecType As String, _
                  ByVal CalcType As String, ByVal WorkerEF As Single, ByVal DepRate As Single, _
                  ByVal IntakePercentile As String, ByVal MMIntakePercentile As String, ByVal SA As Single, _
                  ByVal WV As Single, ByVal VC As Single, ByVal L As Single, ByVal BAF As Single) As FishRisk

        ' EF is days per year. The division by 365 below is floating point in VB, so 350 gives
        ' 350/365 ≈ 0.959 rather than 0.
        Dim EF As Integer = 350      '1 EF = 365/year, 350/year = .95 EF
        Dim IRI, IR0to2, IR2to9, IR2to16, IR16to30, IR16to70, IRMM As Single
        Dim VCkgFW As Double         'Concentration in water body
        Dim VCfish As Double         'Concentration in fish
        Dim CDI3rdTrimester As Double
        Dim CDI0to2 As Double
        Dim CDI2to9 As Double
        Dim CDI2to16 As Double
        Dim CDI16to30 As Double
        Dim CDI16to70 As Double
        Dim CDIMM As Double
        Dim CDDAdultHHMean As Double
        Dim CDD2to16 As Double
        Dim CDD16to70 As Double
        Dim CDIMMMean As Double
        Dim HRA As FishRisk

        Try
            If RecType = "Worker" Then
                ' WorkerEF is a Single stored into an Integer, so a fractional value is rounded.
                EF = WorkerEF
            End If

            'The intake rate for the fishing rate variable is selected
            'by user selection of high-end or mean.
            'This is done for the fisherman's receptor and the
            'multipathway receptor
            Select Case IntakePercentile
                ' If IntakePercentile is neither "HighEnd" nor "Mean", every age rate stays 0 and
                ' all fisherman results are 0. These defaults are divided by 10; the Tier 2
                ' overrides below are used as read, with no such division.
                Case "HighEnd"
                    IRI = 12.2 / 10
                    IR0to2 = 5.8 / 10
                    IR2to9 = 11.6 / 10
                    IR2to16 = 11.6 / 10
                    IR16to30 = 12.2 / 10
                    IR16to70 = 11.6 / 10

                Case "Mean"
                    IRI = 3.8 / 10
                    IR0to2 = 1.8 / 10
                    IR2to9 = 3.6 / 10
                    IR2to16 = 3.6 / 10
                    IR16to30 = 3.8 / 10
                    IR16to70 = 3.6 / 10
            End Select

            ' An unmatched MMIntakePercentile leaves IRMM at 0. The default IRMM equals the
            ' default 16-30 rate.
            Select Case MMIntakePercentile
                Case "HighEnd"
                    IRMM = 12.2 / 10
                Case "Mean"
                    IRMM = 3.8 / 10
            End Select


            If Tier2 Then

                'Fish section
                If [Global].xmlTier2(0).Item("Fish")("TfOn").InnerText = "Y" Then
                    'user has selected to modify fisherman fish-intake rate values
                    'and the multipathway receptor
                    Dim HEIR As String
                    Dim MeanIR As String
                    Dim RSHEIR As List(Of String)
                    Dim RSMeanIR As List(Of String)
                    Select Case IntakePercentile
                        Case "HighEnd"
                            HEIR = [Global].xmlTier2(0).Item("Fish")("HighEnd").InnerText
                            ' The override needs at least six comma-separated numbers in the order
                            ' 3rd trimester, 0-2, 2-9, 2-16, 16-30, 16-70. Fewer or non-numeric
                            ' entries throw, and the run ends with an error. Text converts to
                            ' Single using the current culture.
                            RSHEIR = HEIR.Split(CChar(",")).ToList()
                            IRI = RSHEIR.Item(0)
                            IR0to2 = RSHEIR.Item(1)
                            IR2to9 = RSHEIR.Item(2)
                            IR2to16 = RSHEIR.Item(3)
                            IR16to30 = RSHEIR.Item(4)
                            IR16to70 = RSHEIR.Item(5)
                        Case "Mean"
                            MeanIR = [Global].xmlTier2(0).Item("Fish")("Mean").InnerText
                            RSMeanIR = MeanIR.Split(CChar(",")).ToList()
                            IRI = RSMeanIR.Item(0)
                            IR0to2 = RSMeanIR.Item(1)
                            IR2to9 = RSMeanIR.Item(2)
                            IR2to16 = RSMeanIR.Item(3)
                            IR16to30 = RSMeanIR.Item(4)
                            IR16to70 = RSMeanIR.Item(5)
                    End Select

                    Select Case MMIntakePercentile
                        Case "HighEnd"
                            HEIR = [Global].xmlTier2(0).Item("Fish")("HighEnd").InnerText
                            RSHEIR = HEIR.Split(CChar(",")).ToList()
                            ' The multipathway rate is the fifth entry, the 16-30 rate, matching
                            ' the defaults.
                            IRMM = RSHEIR.Item(4)
                        Case "Mean"
                            MeanIR = [Global].xmlTier2(0).Item("Fish")("Mean").InnerText
                            RSMeanIR = MeanIR.Split(CChar(",")).ToList()
                            IRMM = RSMeanIR.Item(4)
                    End Select
                End If

                'user has selected to modify exposure frequency
                If [Global].xmlTier2(0).Item("EFOn").InnerText = "Y" Then
                    ' Applies to every receptor type, replacing the worker value too.
                    EF = [Global].xmlTier2(0).Item("EF").InnerText
                End If

            End If

            'fisherman's receptor calculations
            'Determine Vfish (ingested fish) FWCHEM dose rate
            VCkgFW = Conc * DepRate * 86400 * SA * 365 / (WV * VC)
            ' In VCkgFW, 86400 and 365 turn a per-second rate into a yearly one (31,536,000 when
            ' the other inputs are 1). BAF then scales water concentration to fish. A zero WV or
            ' VC gives Infinity or NaN, not an exception.
            VCfish = VCkgFW * BAF

            '       CDI = Chronic Daily Intake
            CDI3rdTrimester = VCfish * IRI * 1 * L * (EF / 365) * 0.000001               '3rd Trimester
            ' Each intake is VCfish x rate x L x EF/365 x 0.000001; e.g. VCfish 100, rate 1.22, L
            ' 1 and EF 350 give about 1.17e-4. In the cancer sum each intake is multiplied by CPF,
            ' an age factor and its ged weight, then divided by 70. The age factor is 10 for 3rd
            ' trimester and 0-2, 3 for 2-9 and 2-16, and 1 for 16-30 and 16-70.
            CDI0to2 = VCfish * IR0to2 * 1 * L * (EF / 365) * 0.000001                   '0-2 yrs
            CDI2to9 = VCfish * IR2to9 * 1 * L * (EF / 365) * 0.000001                   '2-9 yrs
            CDI2to16 = VCfish * IR2to16 * 1 * L * (EF / 365) * 0.000001                 '2-16 yrs
            CDI16to30 = VCfish * IR16to30 * 1 * L * (EF / 365) * 0.000001               '16-30 yrs
            CDI16to70 = VCfish * IR16to70 * 1 * L * (EF / 365) * 0.000001               '16-70 yrs


            'Chronic dose for 2 years of the 0-2 intake rate
            CDDAdultHHMean = VCfish * IR0to2 * 1 * L * 0.000001 * 2 / 70                    'Divide by 70 to get daily average
            'Chronic dose for 14 years of the 2-16 intake rate
            CDD2to16 = VCfish * IR2to16 * 1 * L * 0.000001 * 14 / 70                   'Divide by 70 to get daily average
            'Chronic dose for 54 years of the 16-70 intake rate
            CDD16to70 = VCfish * IR16to70 * 1 * L * 0.000001 * 54 / 70                   'Divide by 70 to get daily average

            'Multipathway receptor calculations
            '       CDI = Chronic Daily Intake
            CDIMM = VCfish * IRMM * 1 * L * (EF / 365) * 0.000001
            'Chronic dose = VCfish * multipathway intake rate * L
            CDIMMMean = VCfish * IRMM * 1 * L * 0.000001


            'fisherman's receptor and cancer risks summation
            HRA.Cancer = (CDI3rdTrimester * CPF * 10 * [Global].ged3rdTrimester / 70) + _
                         (CDI0to2 * CPF * 10 * [Global].ged0to2 / 70) + _
                         (CDI2to9 * CPF * 3 * [Global].ged2to9 / 70) + _
                         (CDI2to16 * CPF * 3 * [Global].ged2to16 / 70) + _
                         (CDI16to30 * CPF * 1 * [Global].ged16to30 / 70) + _
                         (CDI16to70 * CPF * 1 * [Global].ged16to70 / 70)
            'chronic dose summation
            HRA.ChronicDose = CDDAdultHHMean + CDD2to16 + CDD16to70

            'Multipathway receptor doses
            HRA.MMCancerDose = CDIMM
            ' Unlike MMCancerDose, the multipathway chronic dose has no EF/365 factor.
            HRA.MMChronicDose = CDIMMMean

            ' NaN becomes 0 so callers get a number; Infinity from a zero divisor passes through.
            If Double.IsNaN(HRA.Cancer) Then HRA.Cancer = 0
            If Double.IsNaN(HRA.ChronicDose) Then HRA.ChronicDose = 0
            If Double.IsNaN(HRA.MMCancerDose) Then HRA.MMCancerDose = 0
            If Double.IsNaN(HRA.MMChronicDose) Then HRA.MMChronicDose = 0

            Return HRA

        Catch ex As Exception
            ' A missing or malformed Tier 2 setting ends the run with an error, not a zero result.
            Throw
        End Try

    End Function

End Module
