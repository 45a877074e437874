' Computes a pork ingestion cancer risk and chronic and mother's milk doses from an air
' concentration and a water concentration. PorkCalc turns the air concentration into daily
' deposition and builds a soil concentration with first-order loss. It then sums the pig's intake
' from air, water, crop feed and soil, and scales the total by Tco into a pork concentration. That
' value becomes a dose for each age bin, and the risk weights those doses by the [Global] bin
' durations stored by EDBinDistributions. Tier 2 settings in xmlTier2(0) may replace the intake
' rates, EF and Tf.
Imports System.Math

Module Pork


    ''' <summary>
    ''' Returns the pork cancer risk, the chronic dose and the two mother's milk doses. Any
    ''' exception, such as a Tier 2 Pig list with fewer than six values or non-numeric text, is
    ''' passed on to the caller. Each NaN result is reset to 0.
    ''' </summary>
    Function PorkCalc(ByVal Tier2 As Boolean, ByVal Conc As Double, ByVal waterConc As Double, ByVal CPF As Single, ByVal RecType As String, ByVal CalcType As String, ByVal WorkerEF As Single, ByVal SD As Single, ByVal DepRate As Single, ByVal IntakePercentile As String, _
                     ByVal MMIntakePercentile As String, ByVal HalfLife As Single, ByVal GRAF As Single, ByVal SA As Single, ByVal WV As Single, ByVal VC As Single, ByVal FSW As Single, _
                     ByVal LFeed As Single, ByVal LSoil As Single, ByVal L As Single, ByVal Tco As Single, ByVal UF2Leafy As Single, ByVal UF2Exposed As Single, _
                     ByVal UF2Protected As Single, ByVal UF2Root As Single, ByVal FLeafy As Single, ByVal FExposed As Single, ByVal FProtected As Single, ByVal FRoot As Single) As PorkRisk
        ' EF is an Integer, so a fractional WorkerEF or Tier 2 EF is rounded to a whole number.
        Dim EF As Integer = 350

        Dim EDFQ As Single = 55
        Dim FB As Single = 7
        Dim DBR As Single = 6.6
        Dim CSA As Single = 0
        Dim AAF As Single = 2.4
        Dim IAF As Single = 0
        Dim DRSA As Single = 0.04

        Dim LambdaS As Double
        Dim TotalF As Integer
        Dim IR3rdTri, IR0to2, IR2to9, IR2to16, IR16to30, IR16to70 As Single
        Dim MMIntakeRate As Single
        Dim DailyDep As Double
        Dim PorkResults As PorkRisk
        Try
            If RecType = "Worker" Then
                EF = WorkerEF
            End If
            ' A percentile other than HighEnd or Mean leaves every rate at 0, so all bin doses and
            ' the cancer risk come out 0. The same holds for MMIntakeRate below.
            Select Case IntakePercentile
                Case "HighEnd" '95th Percentile
                    IR3rdTri = 4.7
                    IR0to2 = 11.4
                    IR2to9 = 9
                    IR2to16 = 4.7
                    IR16to30 = 4.7
                    IR16to70 = 3.8

                Case "Mean" 'Mean Value
                    IR3rdTri = 1.8
                    IR0to2 = 4.5
                    IR2to9 = 3.7
                    IR2to16 = 1.8
                    IR16to30 = 1.8
                    IR16to70 = 1.5
            End Select

            Select Case MMIntakePercentile
                Case "HighEnd" 'Mother's Milk 95th Percentile
                    MMIntakeRate = 4.7

                Case "Mean" 'Mother's Milk Mean
                    MMIntakeRate = 1.8

            End Select

            If Tier2 = True Then
                If xmlTier2(0)("PCEIROn").InnerText = "Y" Then
                    ' The Tier 2 list is read in bin order: third trimester, 0<2, 2<9, 2<16,
                    ' 16<30, 16 to 70.
                    Select Case IntakePercentile
                        Case "HighEnd"
                            Dim TextArray1() As String = xmlTier2(0)("Pig")("HighEnd").InnerText.Split(",")
                            Dim TextArray As New List(Of String)(TextArray1)
                            IR3rdTri = TextArray(0)
                            IR0to2 = TextArray(1)
                            IR2to9 = TextArray(2)
                            IR2to16 = TextArray(3)
                            IR16to30 = TextArray(4)
                            IR16to70 = TextArray(5)

                        Case "Mean"
                            Dim TextArray1() As String = xmlTier2(0)("Pig")("Mean").InnerText.Split(",")
                            Dim TextArray As New List(Of String)(TextArray1)
                            IR3rdTri = TextArray(0)
                            IR0to2 = TextArray(1)
                            IR2to9 = TextArray(2)
                            IR2to16 = TextArray(3)
                            IR16to30 = TextArray(4)
                            IR16to70 = TextArray(5)
                    End Select
                    ' The mother's milk rate reuses the fifth Pig entry, the same slot as
                    ' IR16to30. This matches the defaults of 4.7 and 1.8.
                    Select Case MMIntakePercentile
                        Case "HighEnd" 'Mother's Milk 95th Percentile
                            Dim TextArray4() As String = xmlTier2(0)("Pig")("HighEnd").InnerText.Split(",")
                            Dim TextArray5 As New List(Of String)(TextArray4)
                            MMIntakeRate = TextArray5(4)

                        Case "Mean" 'Mother's Milk Mean
                            Dim TextArray4() As String = xmlTier2(0)("Pig")("Mean").InnerText.Split(",")
                            Dim TextArray5 As New List(Of String)(TextArray4)
                            MMIntakeRate = TextArray5(4)

                    End Select
                End If


                ' This check runs whatever RecType is, so when it is on it also replaces a worker
                ' EF.
                If xmlTier2(0)("EFOn").InnerText = "Y" Then
                    EF = xmlTier2(0)("EF").InnerText
                End If
            End If

            ' The default accumulation time is 365 * 70 = 25550. A Tier 2 Tf is rounded to a whole
            ' number because TotalF is an Integer.
            TotalF = 365 * 70
            If Tier2 = True Then
                If xmlTier2(0)("Soil")("TfOn").InnerText = "Y" Then
                    TotalF = xmlTier2(0)("Soil")("Tf").InnerText
                End If
            End If

            DailyDep = Conc * DepRate * 86400
            ' 0.693 approximates ln 2, turning HalfLife into a first-order loss rate k. A HalfLife
            ' of 0 makes k infinite. IntCum then becomes NaN and is reset to 0, so SoilConc ends up
            ' 0.
            LambdaS = 0.693 / HalfLife
            If Double.IsNaN(LambdaS) = True Then LambdaS = 0

            ' IntCum equals Tf - (1 - e^(-k*Tf)) / k. With k = 0.001 and Tf = 25550 it is about
            ' 24550.
            Dim IntCum As Double = (Exp(-LambdaS * TotalF) - Exp(-LambdaS * 0)) / LambdaS + TotalF

            If Double.IsNaN(IntCum) = True Then IntCum = 0

            ' With k = 0.001, Tf = 25550 and IntCum about 24550, SoilConc comes to about 0.721 *
            ' DailyDep / SD.
            Dim SoilConc As Double = DailyDep * IntCum / (LambdaS * SD * 1333 * TotalF)
            If Double.IsNaN(SoilConc) = True Then SoilConc = 0

            ' Each crop concentration is a direct deposition term plus SoilConc times its uptake
            ' factor. The deposition term is about 0.989 of DailyDep for ConcLeafy and 0.5 for
            ' ConcExposed. It is 0 for ConcProtected and ConcRoot, so those two come from soil
            ' alone.
            Dim SoilUptake As Double = SoilConc * UF2Leafy
            ' DailyDep is recomputed from the same inputs before each crop, so its value does not
            ' change.
            DailyDep = Conc * DepRate * 86400
            Dim CropDeposition As Double = DailyDep * 0.2 / 0.2 * (1 - Exp(-4.5))
            Dim ConcLeafy As Double = CropDeposition + SoilUptake
            SoilUptake = SoilConc * UF2Exposed
            DailyDep = Conc * DepRate * 86400
            CropDeposition = DailyDep * 0.1 / 0.2 * (1 - Exp(-9))
            Dim ConcExposed As Double = CropDeposition + SoilUptake
            SoilUptake = SoilConc * UF2Protected
            DailyDep = Conc * DepRate * 86400
            CropDeposition = DailyDep * 0 / 0.2 * (1 - Exp(-9))
            Dim ConcProtected As Double = CropDeposition + SoilUptake
            SoilUptake = SoilConc * UF2Root
            DailyDep = Conc * DepRate * 86400
            CropDeposition = DailyDep * 0 / 0.2 * (1 - Exp(-4.5))
            Dim ConcRoot As Double = CropDeposition + SoilUptake

            ' Deposition on surface area SA over 365 days is spread through the volume WV * VC.
            ' Only 0/0 gives NaN here and is reset; a nonzero amount over a zero volume gives
            ' infinity.
            Dim ConcWater As Double = waterConc * DepRate * 86400 * SA * 365 / (WV * VC)
            If Double.IsNaN(ConcWater) = True Then ConcWater = 0

            Dim CSairIngest As Double = FB * Conc

            Dim CSdrinkIngest As Double = DBR * FSW * ConcWater

            Dim CPestIngest As Double = 0

            ' Feed intake is AAF * LFeed times the fraction-weighted sum of the four crop
            ' concentrations. The leading factors of 1 leave it unchanged.
            Dim CropFeedIntake As Double = 1 * AAF * LFeed * ConcLeafy * FLeafy + 1 * AAF * LFeed * ConcExposed * FExposed + _
                                         1 * AAF * LFeed * ConcProtected * FProtected + 1 * AAF * LFeed * ConcRoot * FRoot

            Dim CProtectedIngestGard As Double = 0

            Dim SoilIngestRate As Double = (1 - LSoil) * IAF * AAF + LSoil * DRSA * AAF
            Dim CsoilIngest As Double = SoilIngestRate * SoilConc

            ' The pesticide and garden terms are fixed at 0, so the pork concentration comes from
            ' air, drinking water, feed and soil only.
            Dim CPork As Double = (CSairIngest + CSdrinkIngest + CropFeedIntake + CPestIngest + CProtectedIngestGard + CsoilIngest) * Tco

            ' Each bin dose scales CPork by its intake rate, GRAF, L and the yearly exposure
            ' fraction, then by 0.000001. In Visual Basic, / is floating division, so EF = 350
            ' gives 350/365 ≈ 0.959, not 0.
            Dim Dose3rdTri As Double = CPork * IR3rdTri * GRAF * L * (EF / 365) * 0.000001
            Dim Dose0to2 As Double = CPork * IR0to2 * GRAF * L * (EF / 365) * 0.000001
            Dim Dose2to9 As Double = CPork * IR2to9 * GRAF * L * (EF / 365) * 0.000001
            Dim Dose2to16 As Double = CPork * IR2to16 * GRAF * L * (EF / 365) * 0.000001
            Dim Dose16to30 As Double = CPork * IR16to30 * GRAF * L * (EF / 365) * 0.000001
            Dim Dose16to70 As Double = CPork * IR16to70 * GRAF * L * (EF / 365) * 0.000001

            ' Chronic doses ignore EF and weight three bins by their share of 70 years: 2, 14 and
            ' 54, which add up to 70.
            Dim ChronicDose0to2 As Double = CPork * IR0to2 * GRAF * L * 0.000001 * 2 / 70
            Dim ChronicDose2to16 As Double = CPork * IR2to16 * GRAF * L * 0.000001 * 14 / 70
            Dim ChronicDose16to70 As Double = CPork * IR16to70 * GRAF * L * 0.000001 * 54 / 70

            ' The mother's milk cancer dose carries the EF fraction and the chronic one does not,
            ' in the same way as the bin doses and the chronic doses above.
            Dim MMCancerDose As Double = CPork * MMIntakeRate * GRAF * L * (EF / 365) * 0.000001
            Dim MMChronicDose As Double = CPork * MMIntakeRate * GRAF * L * 0.000001

            ' Bins are weighted 10 for the third trimester and 0<2, 3 for 2<9 and 2<16, and 1 for
            ' 16<30 and 16 to 70, each times its years out of 70. With bins 0.25, 2, 0, 14, 14, 0
            ' and one dose D for every bin, the sum is D * CPF * (2.5 + 20 + 42 + 14) / 70 ≈ 1.12
            ' * D * CPF.
            Dim Risk3rdTri As Double = Dose3rdTri * CPF * 10 * [Global].ged3rdTrimester / 70
            Dim Risk0to2 As Double = Dose0to2 * CPF * 10 * [Global].ged0to2 / 70
            Dim Risk2to9 As Double = Dose2to9 * CPF * 3 * [Global].ged2to9 / 70
            Dim Risk2to16 As Double = Dose2to16 * CPF * 3 * [Global].ged2to16 / 70
            Dim Risk16to30 As Double = Dose16to30 * CPF * 1 * [Global].ged16to30 / 70
            Dim Risk16to70 As Double = Dose16to70 * CPF * 1 * [Global].ged16to70 / 70

            PorkResults.Cancer = Risk3rdTri + Risk0to2 + Risk2to9 + Risk2to16 + Risk16to30 + Risk16to70
            PorkResults.ChronicDose = ChronicDose0to2 + ChronicDose2to16 + ChronicDose16to70
            PorkResults.MMCancerDose = MMCancerDose
            PorkResults.MMChronicDose = MMChronicDose

            If Double.IsNaN(PorkResults.Cancer) Then
                PorkResults.Cancer = 0
            End If
            If Double.IsNaN(PorkResults.ChronicDose) Then
                PorkResults.ChronicDose = 0
            End If
            If Double.IsNaN(PorkResults.MMCancerDose) Then
                PorkResults.MMCancerDose = 0
            End If
            If Double.IsNaN(PorkResults.MMChronicDose) Then
                PorkResults.MMChronicDose = 0
            End If
            ' Assigning to the function name sets the value returned when the Try block ends.
            PorkCalc = PorkResults
        Catch ex As Exception
            ' A missing or malformed Tier 2 setting ends the run with an error, not a zero result.
            Throw
        End Try

    End Function

End Module
