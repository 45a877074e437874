Module Crops

    ''' <summary>
    ''' Shared steps: choose intake rates, apply Tier 2 overrides, build the decayed soil term, add
    ''' the direct-deposition term, then scale to doses and cancer risk. Any exception, including a
    ''' missing XML node (the System.Xml indexer returns Nothing) or an unparsable number, is passed
    ''' on to the caller.
    ''' </summary>
    Public Function ExposedCalc(ByVal Tier2 As Boolean, ByVal Conc As Double, ByVal CPF As Single, ByVal RecType As String, _
                                ByVal CalcType As String, ByVal WorkerEF As Single, ByVal SD As Single, ByVal DepRate As Single, _
                                ByVal IntakePercentile As String, ByVal MMIntakePercentile As String, _
                                ByVal HalfLife As Single, ByVal GRAF As Single, ByVal UF2 As Single, ByVal L As Single) As ExposedRisk
        Dim SoilConc, SoilUptake As Double
        Dim ED As Integer = 350
        Dim TotalRisk As ExposedRisk
        Dim RESIDlo, RESIDas, RESIDa3, RESIDa16, RESIDo30, RESIDo16 As Single
        Dim PUF, C, CropDeposition, ITP, TOTDOSELS, TOTDOSEAS, TOTDOSEA3, TOTDOSEA16, TOTDOSElifetimeo16, TOTDOSELifetimeo30, MMTotDoseLifetimeo16, MMTotDoseLifetimeo30 As Double
        Dim MMIntakepercentileDouble As Single

        Try

            ' CInt rounds WorkerEF to the nearest integer, with halves going to the even number. A
            ' later Tier 2 EF can still override it.
            If RecType = "Worker" Then ED = CInt(WorkerEF)

            ' Only "HighEnd" and "Mean" are matched. Any other string leaves all six rates at 0,
            ' and the doses come out as 0 with no error.
            Select Case IntakePercentile
                Case "HighEnd"
                    RESIDa16 = 5.9
                    RESIDlo = 30.2
                    RESIDas = 21.7
                    RESIDa3 = 5.9
                    RESIDo16 = 5.9
                    RESIDo30 = 5.6
                Case "Mean"
                    RESIDa16 = 1.9
                    RESIDlo = 11.7
                    RESIDas = 7.4
                    RESIDa3 = 1.9
                    RESIDo16 = 1.9
                    RESIDo30 = 1.8
            End Select

            ' Same rule as above. Each default equals the RESIDo16 value for the same percentile.
            Select Case MMIntakePercentile
                Case "HighEnd"
                    MMIntakepercentileDouble = 5.9
                Case "Mean"
                    MMIntakepercentileDouble = 1.9
            End Select

            If Tier2 = True Then 'This makes sure that the tier 2 class has been instantiated and is running

                ' Each Tier 2 string must hold at least six comma-separated numbers in the order
                ' a16, lo, as, a3, o16, o30. Fewer entries or a non-numeric entry throws, and the
                ' run ends with an error. CSng reads the text with the current culture's decimal
                ' separator.
                If xmlTier2(0)("CropIROn").InnerText = "Y" Then 'Checks for default or not via UI for infant exposure
                    Select Case IntakePercentile
                        Case "HighEnd"
                            Dim RESEvalues As String = xmlTier2(0)("Exposed")("HighEnd").InnerText
                            Dim RESvals As New List(Of String)(RESEvalues.Split(CChar(",")))
                            RESIDa16 = CSng(RESvals(0))
                            RESIDlo = CSng(RESvals(1))
                            RESIDas = CSng(RESvals(2))
                            RESIDa3 = CSng(RESvals(3))
                            RESIDo16 = CSng(RESvals(4))
                            RESIDo30 = CSng(RESvals(5))
                        Case "Mean"
                            Dim RESEvalues As String = xmlTier2(0)("Exposed")("Mean").InnerText
                            Dim RESvals As New List(Of String)(RESEvalues.Split(CChar(",")))
                            RESIDa16 = CSng(RESvals(0))
                            RESIDlo = CSng(RESvals(1))
                            RESIDas = CSng(RESvals(2))
                            RESIDa3 = CSng(RESvals(3))
                            RESIDo16 = CSng(RESvals(4))
                            RESIDo30 = CSng(RESvals(5))
                    End Select

                    ' The MM rate is the fifth entry, the same slot as RESIDo16, and the built-in
                    ' defaults pair up the same way. Tier 2 MM values apply only when CropIROn is
                    ' "Y".
                    Select Case MMIntakePercentile
                        Case "HighEnd"
                            Dim MMvalHE As String = xmlTier2(0)("Exposed")("HighEnd").InnerText
                            Dim MMValv As New List(Of String)(MMvalHE.Split(CChar(",")))
                            MMIntakepercentileDouble = CSng(MMValv(4))
                        Case "Mean"
                            Dim MMValM As String = xmlTier2(0)("Exposed")("Mean").InnerText
                            Dim MMValv As New List(Of String)(MMValM.Split(CChar(",")))
                            MMIntakepercentileDouble = CSng(MMValv(4))
                    End Select
                End If
                ' This runs after the worker assignment, so when EFOn is "Y" it replaces ED for
                ' every receptor type, workers included.
                If xmlTier2(0)("EFOn").InnerText = "Y" Then ED = CInt(xmlTier2(0)("EF").InnerText)
            End If
            ' Default is 25550 days (70 x 365). A Tier 2 Tf of 0 makes Tp 0 and SoilConc 0/0. The
            ' resulting NaN spreads through ITP, so all four outputs are reset to 0.
            Dim Tf As Integer = 365 * 70 'Exposure time from soil deposition in days, for exposures to soil itself is assumed to equal extent of the contamination event

            If Tier2 Then
                If xmlTier2(0)("Soil")("TfOn").InnerText = "Y" Then
                    Tf = CInt(xmlTier2(0)("Soil")("Tf").InnerText)
                End If
            End If

            ' 86400 is the number of seconds in a day, so this turns the per-second product of
            ' Conc and DepRate into a daily amount.
            C = (Conc * DepRate * 86400) 'soil concentration pCi/m2

            ' HalfLife is in days. A HalfLife of 0 gives an infinite Lamda instead of an
            ' exception, because this is floating-point division.
            Dim Lamda As Double = 0.693 / HalfLife 'Decay constant, units = 1/days

            ' Equals Tf - (1 - e^(-Lamda*Tf))/Lamda. With HalfLife 10 days and Tf 25550, Lamda =
            ' 0.0693 and Tp = 25550 - 14.4 = 25535.6. When the half-life is long compared with Tf,
            ' Tp tends to Lamda*Tf^2/2, so Lamda cancels out of SoilConc.
            Dim Tp As Double = ((Math.Exp(-Lamda * Tf) - Math.Exp(-Lamda * 0)) / Lamda) + Tf 'time produced concentration returns to soil, accounts for decay and buildup of crops

            ' For a short half-life this tends to C/(Lamda*SD*1333). For a long one it tends to
            ' C*Tf/(2*SD*1333), about C*9.58/SD at the default Tf. An SD of 0 gives Infinity, or
            ' NaN when C is 0, and only NaN is reset below.
            SoilConc = (C * Tp) / (Lamda * SD * 1333 * Tf)

            ' UF2 scales only the soil term. The direct-deposition term added below is not scaled.
            SoilUptake = SoilConc * UF2


            C = (Conc * DepRate * 86400) 'soil concentration pCi/m2

            ' The factor here is 0.1/0.2, which halves C. Leafy uses 0.2/0.2, a factor of 1. Root
            ' and Protected use 0, which leaves only the soil term in ITP.
            PUF = (C * 0.1) / 0.2 'pCi/m2
            ' 1 - e^-9 = 0.99988, so CropDeposition is effectively equal to PUF.
            CropDeposition = PUF * (1 - Math.Exp(-9))             'pCi/day


            ITP = CropDeposition + SoilUptake  'pCi/m2

            'Exposed Fruit
            TOTDOSElifetimeo30 = (ITP * RESIDo30 * GRAF * L * (ED / 365)) * 0.000001 'mrem/yr
            ' ED is an Integer, but / is floating division, so 350/365 = 0.959. Integer division
            ' (\) would make every term here 0.
            TOTDOSELifetimeo16 = (ITP * RESIDo16 * GRAF * L * (ED / 365)) * 0.000001 'mrem/yr
            TOTDOSEA3 = (ITP * RESIDas * GRAF * L * (ED / 365)) * 0.000001  'mrem/yr
            TOTDOSEA16 = (ITP * RESIDa3 * GRAF * L * (ED / 365)) * 0.000001  'mrem/yr
            TOTDOSEAS = (ITP * RESIDa16 * GRAF * L * (ED / 365)) * 0.000001 ' mrem/yr
            TOTDOSELS = (ITP * RESIDlo * GRAF * L * (ED / 365)) * 0.000001 ' mrem/yr

            'Chronic Dose
            Dim ChronicA16 As Double = ITP * RESIDa3 * GRAF * L * 0.000001 * 14 / 70 'convert to mrem
            ' The chronic weights 2, 14 and 54 add up to 70, so the chronic dose is a 70-year
            ' time-weighted average of three intake rates. Unlike the cancer terms, it has no
            ' ED/365 factor.
            Dim ChronicLS As Double = ITP * RESIDlo * GRAF * L * 0.000001 * 2 / 70 'convert to mrem
            Dim ChronicA3 As Double = ITP * RESIDo30 * GRAF * L * 0.000001 * 54 / 70 'convert to mrem

            'MM dose
            MMTotDoseLifetimeo30 = (ITP * MMIntakepercentileDouble * GRAF * L * (ED / 365)) * 0.000001 ' mrem/yr
            ' This has no ED/365 factor, so it equals MMCancerDose * 365/ED. At ED 350 that is
            ' 1.043 times the cancer-side value.
            MMTotDoseLifetimeo16 = (ITP * MMIntakepercentileDouble * GRAF * L) * 0.000001
            TotalRisk.MMCancerDose = MMTotDoseLifetimeo30
            TotalRisk.MMChronicDose = MMTotDoseLifetimeo16


            'acute
            TOTDOSEAS = TOTDOSEAS * CPF * 10 * ged3rdTrimester / 70 'mrem/yr to rem/yr *
            ' Each age term is multiplied by CPF, by a factor of 10, 3 or 1, and by its ged value
            ' divided by 70. The six products are summed into Cancer. The per-year doses above
            ' must be computed before these lines overwrite them.
            TOTDOSELS = TOTDOSELS * CPF * 10 * ged0to2 / 70                    'Cancer Risk
            TOTDOSEA3 = TOTDOSEA3 * CPF * 3 * ged2to9 / 70
            TOTDOSEA16 = TOTDOSEA16 * CPF * 3 * ged2to16 / 70
            TOTDOSELifetimeo16 = TOTDOSELifetimeo16 * CPF * 1 * ged16to30 / 70
            TOTDOSELifetimeo30 = TOTDOSELifetimeo30 * CPF * 1 * ged16to70 / 70
            TotalRisk.Cancer = TOTDOSEAS + TOTDOSELS + TOTDOSEA3 + TOTDOSEA16 + TOTDOSELifetimeo16 + TOTDOSELifetimeo30
            TotalRisk.ChronicDose = ChronicLS + ChronicA16 + ChronicA3

            'Check for NANs
            If Double.IsNaN(TotalRisk.Cancer) = True Then TotalRisk.Cancer = 0
            ' Only NaN is reset. An infinite value, such as one from SD = 0 with nonzero
            ' deposition, passes through unchanged.
            If Double.IsNaN(TotalRisk.ChronicDose) = True Then TotalRisk.ChronicDose = 0
            If Double.IsNaN(TotalRisk.MMCancerDose) = True Then TotalRisk.MMCancerDose = 0
            If Double.IsNaN(TotalRisk.MMChronicDose) = True Then TotalRisk.MMChronicDose = 0

            Return TotalRisk

        Catch ex As Exception
            ' A missing or malformed Tier 2 setting ends the run with an error, not a zero result.
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Same steps as ExposedCalc, but with the leafy intake defaults, the "Leafy" Tier 2 node, a
    ''' deposition factor of 1 and 1 - e^-4.5 in place of 1 - e^-9.
    ''' </summary>
    Public Function LeafyCalc(ByVal Tier2 As Boolean, ByVal Conc As Double, ByVal CPF As Single, ByVal RecType As String, _
                              ByVal CalcType As String, ByVal WorkerEF As Single, ByVal SD As Single, ByVal DepRate As Single, _
                              ByVal IntakePercentile As String, ByVal MMIntakePercentile As String, _
                              ByVal HalfLife As Single, ByVal GRAF As Single, ByVal UF2 As Single, ByVal L As Single) As LeafyRisk
        Dim SoilConc, SoilUptake As Double
        Dim ED As Integer = 350
        Dim PUF, C, CropDeposition, ITP, TOTDOSELS, TOTDOSEAS, TOTDOSEA3, TOTDOSEA16, TOTDOSElifetimeo16, TOTDOSELifetimeo30, MMTotDoseLifetimeo16, MMTotDoseLifetimeo30 As Double
        Dim RESIDlo, RESIDas, RESIDa3, RESIDa16, RESIDo30, RESIDo16 As Single
        Dim TotalRisk As LeafyRisk
        Dim MMIntakepercentileDouble As Single


        Try

            If RecType = "Worker" Then ED = CInt(WorkerEF)

            ' Only "HighEnd" and "Mean" are matched. Any other string leaves all six rates at 0.
            Select Case IntakePercentile
                Case "HighEnd"
                    RESIDa16 = 3.2
                    RESIDlo = 10.8
                    RESIDas = 7.9
                    RESIDa3 = 3.2
                    RESIDo16 = 3.2
                    RESIDo30 = 3.4
                Case "Mean"
                    RESIDa16 = 0.9
                    RESIDlo = 3.8
                    RESIDas = 2.5
                    RESIDa3 = 0.9
                    RESIDo16 = 0.9
                    RESIDo30 = 1.1
            End Select


            Select Case MMIntakePercentile
                Case "HighEnd"
                    MMIntakepercentileDouble = 3.2
                Case "Mean"
                    MMIntakepercentileDouble = 0.9
            End Select


            If Tier2 = True Then 'This makes sure that the tier 2 class has been instantiated and is running

                ' Needs at least six comma-separated numbers in the order a16, lo, as, a3, o16,
                ' o30. Anything shorter or non-numeric throws and ends the run with an error.
                If xmlTier2(0)("CropIROn").InnerText = "Y" Then 'Checks for default or not via UI for infant exposure
                    Select Case IntakePercentile
                        Case "HighEnd"
                            Dim RESEvalues As String = xmlTier2(0)("Leafy")("HighEnd").InnerText
                            Dim RESvals As New List(Of String)(RESEvalues.Split(CChar(",")))
                            RESIDa16 = CSng(RESvals(0))
                            RESIDlo = CSng(RESvals(1))
                            RESIDas = CSng(RESvals(2))
                            RESIDa3 = CSng(RESvals(3))
                            RESIDo16 = CSng(RESvals(4))
                            RESIDo30 = CSng(RESvals(5))
                        Case "Mean"
                            Dim RESEvalues As String = xmlTier2(0)("Leafy")("Mean").InnerText
                            Dim RESvals As New List(Of String)(RESEvalues.Split(CChar(",")))
                            RESIDa16 = CSng(RESvals(0))
                            RESIDlo = CSng(RESvals(1))
                            RESIDas = CSng(RESvals(2))
                            RESIDa3 = CSng(RESvals(3))
                            RESIDo16 = CSng(RESvals(4))
                            RESIDo30 = CSng(RESvals(5))
                    End Select

                    Select Case MMIntakePercentile
                        Case "HighEnd"
                            Dim MMvalHE As String = xmlTier2(0)("Leafy")("HighEnd").InnerText
                            Dim MMValv As New List(Of String)(MMvalHE.Split(CChar(",")))
                            MMIntakepercentileDouble = CSng(MMValv(4))
                        Case "Mean"
                            Dim MMValM As String = xmlTier2(0)("Leafy")("Mean").InnerText
                            Dim MMValv As New List(Of String)(MMValM.Split(CChar(",")))
                            MMIntakepercentileDouble = CSng(MMValv(4))
                    End Select
                End If
                ' This runs after the worker assignment, so when EFOn is "Y" it replaces ED for
                ' workers too.
                If xmlTier2(0)("EFOn").InnerText = "Y" Then ED = CInt(xmlTier2(0)("EF").InnerText)
            End If
            ' Default is 25550 days. A Tier 2 Tf of 0 leads to 0/0 in SoilConc, and all outputs
            ' reset to 0.
            Dim Tf As Integer = 365 * 70 'Exposure time from soil deposition in days, for exposures to soil itself is assumed to equal extent of the contamination event

            If Tier2 Then
                If xmlTier2(0)("Soil")("TfOn").InnerText = "Y" Then
                    Tf = CInt(xmlTier2(0)("Soil")("Tf").InnerText)
                End If
            End If

            C = (Conc * DepRate * 86400) 'soil concentration pCi/m2

            Dim Lamda As Double = 0.693 / HalfLife 'Decay constant, units = 1/days

            Dim Tp As Double = ((Math.Exp(-Lamda * Tf) - Math.Exp(-Lamda * 0)) / Lamda) + Tf 'time produced concentration returns to soil, accounts for decay and buildup of crops

            SoilConc = (C * Tp) / (Lamda * SD * 1333 * Tf)

            SoilUptake = SoilConc * UF2


            C = (Conc * DepRate * 86400) 'soil concentration pCi/m2
            '0.2 for vegetables 0.46 for fruits based on wet season dry deposition

            PUF = (C * 0.2) / 0.2 'pCi/m2
            ' 1 - e^-4.5 = 0.98889, so this term is about 1.1% below PUF.
            CropDeposition = PUF * (1 - Math.Exp(-4.5))             'pCi/day


            ITP = CropDeposition + SoilUptake  'pCi/m2

            'Exposed Leafy Produce
            TOTDOSElifetimeo30 = (ITP * RESIDo30 * GRAF * L * (ED / 365)) * 0.000001  'mrem/yr
            TOTDOSELifetimeo16 = (ITP * RESIDo16 * GRAF * L * (ED / 365)) * 0.000001 'mrem/yr
            TOTDOSEA3 = (ITP * RESIDas * GRAF * L * (ED / 365)) * 0.000001  'mrem/yr
            TOTDOSEA16 = (ITP * RESIDa3 * GRAF * L * (ED / 365)) * 0.000001  'mrem/yr
            TOTDOSEAS = (ITP * RESIDa16 * GRAF * L * (ED / 365)) * 0.000001 ' mrem/yr
            TOTDOSELS = (ITP * RESIDlo * GRAF * L * (ED / 365)) * 0.000001 ' mrem/yr


            'Chronic Dose
            Dim ChronicA16 As Double = ITP * RESIDa3 * GRAF * L * 0.000001 * 14 / 70 'convert to mrem
            Dim ChronicLS As Double = ITP * RESIDlo * GRAF * L * 0.000001 * 2 / 70 'convert to mrem
            Dim ChronicA3 As Double = ITP * RESIDo30 * GRAF * L * 0.000001 * 54 / 70 'convert to mrem

            'MM dose
            'NOTE** put cancer and chronic in wrong variables, thus the reverse.
            MMTotDoseLifetimeo30 = (ITP * MMIntakepercentileDouble * GRAF * L * (ED / 365)) * 0.000001 ' mrem/yr
            ' At ED 350 this is 1.043 times the ED-scaled value on the line above.
            MMTotDoseLifetimeo16 = (ITP * MMIntakepercentileDouble * GRAF * L) * 0.000001
            TotalRisk.MMCancerDose = MMTotDoseLifetimeo30
            TotalRisk.MMChronicDose = MMTotDoseLifetimeo16


            'acute 
            TOTDOSEAS = TOTDOSEAS * CPF * 10 * ged3rdTrimester / 70 'mrem/yr to rem/yr *
            TOTDOSELS = TOTDOSELS * CPF * 10 * ged0to2 / 70                    'Cancer Risk
            TOTDOSEA3 = TOTDOSEA3 * CPF * 3 * ged2to9 / 70
            TOTDOSEA16 = TOTDOSEA16 * CPF * 3 * ged2to16 / 70
            TOTDOSELifetimeo16 = TOTDOSELifetimeo16 * CPF * 1 * ged16to30 / 70
            TOTDOSELifetimeo30 = TOTDOSELifetimeo30 * CPF * 1 * ged16to70 / 70
            TotalRisk.Cancer = TOTDOSEAS + TOTDOSELS + TOTDOSEA3 + TOTDOSEA16 + TOTDOSELifetimeo16 + TOTDOSELifetimeo30
            TotalRisk.ChronicDose = ChronicLS + ChronicA16 + ChronicA3

            'Check for NANs
            If Double.IsNaN(TotalRisk.Cancer) = True Then TotalRisk.Cancer = 0
            If Double.IsNaN(TotalRisk.ChronicDose) = True Then TotalRisk.ChronicDose = 0
            If Double.IsNaN(TotalRisk.MMCancerDose) = True Then TotalRisk.MMCancerDose = 0
            If Double.IsNaN(TotalRisk.MMChronicDose) = True Then TotalRisk.MMChronicDose = 0

            Return TotalRisk

        Catch ex As Exception
            ' A missing or malformed Tier 2 setting ends the run with an error, not a zero result.
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Same steps as ExposedCalc, but with the root intake defaults and the "Root" Tier 2 node. PUF
    ''' is 0 here, so the result depends only on the decayed soil term.
    ''' </summary>
    Public Function RootCalc(ByVal Tier2 As Boolean, ByVal Conc As Double, ByVal CPF As Single, ByVal RecType As String, _
                             ByVal CalcType As String, ByVal WorkerEF As Single, ByVal SD As Single, ByVal DepRate As Single, _
                             ByVal IntakePercentile As String, ByVal MMIntakePercentile As String, _
                             ByVal HalfLife As Single, ByVal GRAF As Single, ByVal UF2 As Single, ByVal L As Single) As RootRisk
        Dim SoilConc, SoilUptake As Double
        Dim ED As Integer = 350
        Dim PUF, C, CropDeposition, ITP, TOTDOSELS, TOTDOSEAS, TOTDOSEA3, TOTDOSEA16, TOTDOSElifetimeo16, TOTDOSELifetimeo30, MMTotDoseLifetimeo16, MMTotDoseLifetimeo30 As Double
        Dim RESIDlo, RESIDas, RESIDa3, RESIDa16, RESIDo30, RESIDo16 As Single
        Dim TotalRisk As RootRisk
        Dim MMIntakepercentileDouble As Single

        Try

            If RecType = "Worker" Then ED = CInt(WorkerEF)

            ' Only "HighEnd" and "Mean" are matched. Any other string leaves all six rates at 0.
            Select Case IntakePercentile
                Case "HighEnd"
                    RESIDa16 = 4.6
                    RESIDlo = 15.3
                    RESIDas = 10.8
                    RESIDa3 = 4.6
                    RESIDo16 = 4.6
                    RESIDo30 = 4.2
                Case "Mean"
                    RESIDa16 = 1.7
                    RESIDlo = 5.7
                    RESIDas = 3.9
                    RESIDa3 = 1.7
                    RESIDo16 = 1.7
                    RESIDo30 = 1.5
            End Select

            Select Case MMIntakePercentile
                Case "HighEnd"
                    MMIntakepercentileDouble = 4.6
                Case "Mean"
                    MMIntakepercentileDouble = 1.7
            End Select

            If Tier2 = True Then 'This makes sure that the tier 2 class has been instantiated and is running

                ' Needs at least six comma-separated numbers in the order a16, lo, as, a3, o16,
                ' o30. Anything shorter or non-numeric throws and ends the run with an error.
                If xmlTier2(0)("CropIROn").InnerText = "Y" Then 'Checks for default or not via UI for infant exposure
                    Select Case IntakePercentile
                        Case "HighEnd"
                            Dim RESEvalues As String = xmlTier2(0)("Root")("HighEnd").InnerText
                            Dim RESvals As New List(Of String)(RESEvalues.Split(CChar(",")))
                            RESIDa16 = CSng(RESvals(0))
                            RESIDlo = CSng(RESvals(1))
                            RESIDas = CSng(RESvals(2))
                            RESIDa3 = CSng(RESvals(3))
                            RESIDo16 = CSng(RESvals(4))
                            RESIDo30 = CSng(RESvals(5))
                        Case "Mean"
                            Dim RESEvalues As String = xmlTier2(0)("Root")("Mean").InnerText
                            Dim RESvals As New List(Of String)(RESEvalues.Split(CChar(",")))
                            RESIDa16 = CSng(RESvals(0))
                            RESIDlo = CSng(RESvals(1))
                            RESIDas = CSng(RESvals(2))
                            RESIDa3 = CSng(RESvals(3))
                            RESIDo16 = CSng(RESvals(4))
                            RESIDo30 = CSng(RESvals(5))
                    End Select

                    Select Case MMIntakePercentile
                        Case "HighEnd"
                            Dim MMvalHigh As String = xmlTier2(0)("Root")("HighEnd").InnerText
                            Dim MMvalsHigh As New List(Of String)(MMvalHigh.Split(CChar(",")))
                            MMIntakepercentileDouble = CSng(MMvalsHigh(4))
                        Case "Mean"
                            Dim MMvalmed As String = xmlTier2(0)("Root")("Mean").InnerText
                            Dim MMValsMean As New List(Of String)(MMvalmed.Split(CChar(",")))
                            MMIntakepercentileDouble = CSng(MMValsMean(4))
                    End Select
                End If
                ' This runs after the worker assignment, so when EFOn is "Y" it replaces ED for
                ' workers too.
                If xmlTier2(0)("EFOn").InnerText = "Y" Then ED = CInt(xmlTier2(0)("EF").InnerText)
            End If
            ' Default is 25550 days. A Tier 2 Tf of 0 leads to 0/0 in SoilConc, and all outputs
            ' reset to 0.
            Dim Tf As Integer = 365 * 70 'Exposure time from soil deposition in days, for exposures to soil itself is assumed to equal extent of the contamination event

            If Tier2 Then
                If xmlTier2(0)("Soil")("TfOn").InnerText = "Y" Then
                    Tf = CInt(xmlTier2(0)("Soil")("Tf").InnerText)
                End If
            End If

            C = (Conc * DepRate * 86400) 'soil concentration pCi/m2

            Dim Lamda As Double = 0.693 / HalfLife 'Decay constant, units = 1/days

            Dim Tp As Double = ((Math.Exp(-Lamda * Tf) - Math.Exp(-Lamda * 0)) / Lamda) + Tf 'time produced concentration returns to soil, accounts for decay and buildup of crops

            SoilConc = (C * Tp) / (Lamda * SD * 1333 * Tf)

            SoilUptake = SoilConc * UF2


            C = (Conc * DepRate * 86400) 'soil concentration pCi/m2

            ' Multiplying by 0 makes PUF 0 for any finite C, so the -4.5 exponent below has no
            ' effect on the result.
            PUF = (C * 0) / 0.2 'pCi/m2
            CropDeposition = PUF * (1 - Math.Exp(-4.5))             'pCi/day


            ITP = CropDeposition + SoilUptake  'pCi/m2

            'Exposed root
            TOTDOSElifetimeo30 = (ITP * RESIDo30 * GRAF * L * (ED / 365)) * 0.000001  'mrem/yr
            TOTDOSELifetimeo16 = (ITP * RESIDo16 * GRAF * L * (ED / 365)) * 0.000001 'mrem/yr
            TOTDOSEA3 = (ITP * RESIDas * GRAF * L * (ED / 365)) * 0.000001  'mrem/yr
            TOTDOSEA16 = (ITP * RESIDa3 * GRAF * L * (ED / 365)) * 0.000001  'mrem/yr
            TOTDOSEAS = (ITP * RESIDa16 * GRAF * L * (ED / 365)) * 0.000001 ' mrem/yr
            TOTDOSELS = (ITP * RESIDlo * GRAF * L * (ED / 365)) * 0.000001 ' mrem/yr

            'Chronic Dose
            Dim ChronicA16 As Double = ITP * RESIDa3 * GRAF * L * 0.000001 * 14 / 70 'convert to mrem
            Dim ChronicLS As Double = ITP * RESIDlo * GRAF * L * 0.000001 * 2 / 70 'convert to mrem
            Dim ChronicA3 As Double = ITP * RESIDo30 * GRAF * L * 0.000001 * 54 / 70 'convert to mrem

            'MM dose
            MMTotDoseLifetimeo30 = (ITP * MMIntakepercentileDouble * GRAF * L * (ED / 365)) * 0.000001 ' mrem/yr
            MMTotDoseLifetimeo16 = (ITP * MMIntakepercentileDouble * GRAF * L) * 0.000001
            TotalRisk.MMCancerDose = MMTotDoseLifetimeo30
            TotalRisk.MMChronicDose = MMTotDoseLifetimeo16


            'acute
            TOTDOSEAS = TOTDOSEAS * CPF * 10 * ged3rdTrimester / 70 'mrem/yr to rem/yr *
            TOTDOSELS = TOTDOSELS * CPF * 10 * ged0to2 / 70                    'Cancer Risk
            TOTDOSEA3 = TOTDOSEA3 * CPF * 3 * ged2to9 / 70
            TOTDOSEA16 = TOTDOSEA16 * CPF * 3 * ged2to16 / 70
            TOTDOSELifetimeo16 = TOTDOSELifetimeo16 * CPF * 1 * ged16to30 / 70
            TOTDOSELifetimeo30 = TOTDOSELifetimeo30 * CPF * 1 * ged16to70 / 70
            TotalRisk.Cancer = TOTDOSEAS + TOTDOSELS + TOTDOSEA3 + TOTDOSEA16 + TOTDOSELifetimeo16 + TOTDOSELifetimeo30
            TotalRisk.ChronicDose = ChronicLS + ChronicA16 + ChronicA3

            'Check for NANs
            If Double.IsNaN(TotalRisk.Cancer) = True Then TotalRisk.Cancer = 0
            If Double.IsNaN(TotalRisk.ChronicDose) = True Then TotalRisk.ChronicDose = 0
            If Double.IsNaN(TotalRisk.MMCancerDose) = True Then TotalRisk.MMCancerDose = 0
            If Double.IsNaN(TotalRisk.MMChronicDose) = True Then TotalRisk.MMChronicDose = 0

            Return TotalRisk

        Catch ex As Exception
            ' A missing or malformed Tier 2 setting ends the run with an error, not a zero result.
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Same steps as ExposedCalc, but with the protected-produce intake defaults and the
    ''' "Protected" Tier 2 node. PUF is 0 here, so only the decayed soil term reaches ITP.
    ''' </summary>
    Public Function ProtectedCalc(ByVal Tier2 As Boolean, ByVal Conc As Double, ByVal CPF As Single, ByVal RecType As String, _
                                  ByVal CalcType As String, ByVal WorkerEF As Single, ByVal SD As Single, ByVal DepRate As Single, _
                                  ByVal IntakePercentile As String, ByVal MMIntakePercentile As String, _
                                  ByVal HalfLife As Single, ByVal GRAF As Single, ByVal UF2 As Single, ByVal L As Single) As ProtectedRisk
        Dim SoilConc, SoilUptake As Double
        Dim ED As Integer = 350
        Dim PUF, C, CropDeposition, ITP, TOTDOSELS, TOTDOSEAS, TOTDOSEA3, TOTDOSEA16, TOTDOSElifetimeo16, TOTDOSELifetimeo30, MMTotDoseLifetimeo16, MMTotDoseLifetimeo30 As Double
        Dim RESIDlo, RESIDas, RESIDa3, RESIDa16, RESIDo30, RESIDo16 As Single
        Dim TotalRisk As ProtectedRisk
        Dim MMIntakepercentileDouble As Single

        Try

            If RecType = "Worker" Then ED = CInt(WorkerEF)

            ' Only "HighEnd" and "Mean" are matched. Any other string leaves all six rates at 0.
            Select Case IntakePercentile
                Case "HighEnd"
                    RESIDa16 = 5.8
                    RESIDlo = 17.5
                    RESIDas = 13.3
                    RESIDa3 = 5.8
                    RESIDo16 = 5.8
                    RESIDo30 = 5.2
                Case "Mean"
                    RESIDa16 = 1.7
                    RESIDlo = 5.9
                    RESIDas = 4.7
                    RESIDa3 = 1.7
                    RESIDo16 = 1.7
                    RESIDo30 = 1.6
            End Select

            Select Case MMIntakePercentile
                Case "HighEnd"
                    MMIntakepercentileDouble = 5.8
                Case "Mean"
                    MMIntakepercentileDouble = 1.7
            End Select

            If Tier2 = True Then 'This makes sure that the tier 2 class has been instantiated and is running

                ' Needs at least six comma-separated numbers in the order a16, lo, as, a3, o16,
                ' o30. Anything shorter or non-numeric throws and ends the run with an error.
                If xmlTier2(0)("CropIROn").InnerText = "Y" Then 'Checks for default or not via UI for infant exposure
                    Select Case IntakePercentile
                        Case "HighEnd"
                            Dim RESEvalues As String = xmlTier2(0)("Protected")("HighEnd").InnerText
                            Dim RESvals As New List(Of String)(RESEvalues.Split(CChar(",")))
                            RESIDa16 = CSng(RESvals(0))
                            RESIDlo = CSng(RESvals(1))
                            RESIDas = CSng(RESvals(2))
                            RESIDa3 = CSng(RESvals(3))
                            RESIDo16 = CSng(RESvals(4))
                            RESIDo30 = CSng(RESvals(5))
                        Case "Mean"
                            Dim RESEvalues As String = xmlTier2(0)("Protected")("Mean").InnerText
                            Dim RESvals As New List(Of String)(RESEvalues.Split(CChar(",")))
                            RESIDa16 = CSng(RESvals(0))
                            RESIDlo = CSng(RESvals(1))
                            RESIDas = CSng(RESvals(2))
                            RESIDa3 = CSng(RESvals(3))
                            RESIDo16 = CSng(RESvals(4))
                            RESIDo30 = CSng(RESvals(5))
                    End Select

                    Select Case MMIntakePercentile
                        Case "HighEnd"
                            Dim MMvalHE As String = xmlTier2(0)("Protected")("HighEnd").InnerText
                            Dim MMValsHE As New List(Of String)(MMvalHE.Split(CChar(",")))
                            MMIntakepercentileDouble = CSng(MMValsHE(4))
                        Case "Mean"
                            Dim MMvalmM As String = xmlTier2(0)("Protected")("Mean").InnerText
                            Dim MMValMean As New List(Of String)(MMvalmM.Split(CChar(",")))
                            MMIntakepercentileDouble = CSng(MMValMean(4))
                    End Select
                End If
                ' This runs after the worker assignment, so when EFOn is "Y" it replaces ED for
                ' workers too.
                If xmlTier2(0)("EFOn").InnerText = "Y" Then ED = CInt(xmlTier2(0)("EF").InnerText)
            End If
            ' Default is 25550 days. A Tier 2 Tf of 0 leads to 0/0 in SoilConc, and all outputs
            ' reset to 0.
            Dim Tf As Integer = 365 * 70 'Exposure time from soil deposition in days, for exposures to soil itself is assumed to equal extent of the contamination event

            If Tier2 Then
                If xmlTier2(0)("Soil")("TfOn").InnerText = "Y" Then
                    Tf = CInt(xmlTier2(0)("Soil")("Tf").InnerText)
                End If
            End If

            C = (Conc * DepRate * 86400) 'soil concentration pCi/m2

            Dim Lamda As Double = 0.693 / HalfLife 'Decay constant, units = 1/days

            Dim Tp As Double = ((Math.Exp(-Lamda * Tf) - Math.Exp(-Lamda * 0)) / Lamda) + Tf 'time produced concentration returns to soil, accounts for decay and buildup of crops

            SoilConc = (C * Tp) / (Lamda * SD * 1333 * Tf)

            SoilUptake = SoilConc * UF2


            C = (Conc * DepRate * 86400) 'soil concentration pCi/m2

            ' Multiplying by 0 makes PUF 0 for any finite C, so the -9 exponent below has no
            ' effect on the result.
            PUF = (C * 0) / 0.2 'pCi/m2
            CropDeposition = PUF * (1 - Math.Exp(-9))             'pCi/day


            ITP = CropDeposition + SoilUptake  'pCi/m2

            'Exposed protected
            TOTDOSElifetimeo30 = (ITP * RESIDo30 * GRAF * L * (ED / 365)) * 0.000001  'mrem/yr
            TOTDOSELifetimeo16 = (ITP * RESIDo16 * GRAF * L * (ED / 365)) * 0.000001 'mrem/yr
            TOTDOSEA3 = (ITP * RESIDas * GRAF * L * (ED / 365)) * 0.000001  'mrem/yr
            TOTDOSEA16 = (ITP * RESIDa3 * GRAF * L * (ED / 365)) * 0.000001  'mrem/yr
            TOTDOSEAS = (ITP * RESIDa16 * GRAF * L * (ED / 365)) * 0.000001 ' mrem/yr
            TOTDOSELS = (ITP * RESIDlo * GRAF * L * (ED / 365)) * 0.000001 ' mrem/yr

            'Chronic Dose
            Dim ChronicA16 As Double = ITP * RESIDa3 * GRAF * L * 0.000001 * 14 / 70 'convert to mrem
            Dim ChronicLS As Double = ITP * RESIDlo * GRAF * L * 0.000001 * 2 / 70 'convert to mrem
            Dim ChronicA3 As Double = ITP * RESIDo30 * GRAF * L * 0.000001 * 54 / 70 'convert to mrem

            'MM dose
            MMTotDoseLifetimeo30 = (ITP * MMIntakepercentileDouble * GRAF * L * (ED / 365)) * 0.000001 ' mrem/yr
            MMTotDoseLifetimeo16 = (ITP * MMIntakepercentileDouble * GRAF * L) * 0.000001
            TotalRisk.MMCancerDose = MMTotDoseLifetimeo30
            TotalRisk.MMChronicDose = MMTotDoseLifetimeo16


            'acute
            TOTDOSEAS = TOTDOSEAS * CPF * 10 * ged3rdTrimester / 70 'mrem/yr to rem/yr *
            TOTDOSELS = TOTDOSELS * CPF * 10 * ged0to2 / 70                    'Cancer Risk
            TOTDOSEA3 = TOTDOSEA3 * CPF * 3 * ged2to9 / 70
            TOTDOSEA16 = TOTDOSEA16 * CPF * 3 * ged2to16 / 70
            TOTDOSELifetimeo16 = TOTDOSELifetimeo16 * CPF * 1 * ged16to30 / 70
            TOTDOSELifetimeo30 = TOTDOSELifetimeo30 * CPF * 1 * ged16to70 / 70
            TotalRisk.Cancer = TOTDOSEAS + TOTDOSELS + TOTDOSEA3 + TOTDOSEA16 + TOTDOSELifetimeo16 + TOTDOSELifetimeo30
            TotalRisk.ChronicDose = ChronicLS + ChronicA16 + ChronicA3

            'Check for NANs
            If Double.IsNaN(TotalRisk.Cancer) = True Then TotalRisk.Cancer = 0
            If Double.IsNaN(TotalRisk.ChronicDose) = True Then TotalRisk.ChronicDose = 0
            If Double.IsNaN(TotalRisk.MMCancerDose) = True Then TotalRisk.MMCancerDose = 0
            If Double.IsNaN(TotalRisk.MMChronicDose) = True Then TotalRisk.MMChronicDose = 0

            Return TotalRisk

        Catch ex As Exception
            ' A missing or malformed Tier 2 setting ends the run with an error, not a zero result.
            Throw
        End Try
    End Function
End Module
