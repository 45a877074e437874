Imports System.Math

''' <summary>
''' Every EggsRisk that EggsCalc returns has four fields that are never NaN. A NaN ends as 0,
''' and an exception is passed on to the caller.
''' </summary>
Module Eggs

    ''' <summary>
    ''' WorkerEF is rounded to the Integer ED. Tier2 values come from xmlTier2(0), and any missing
    ''' node or non-numeric value throws and ends the run with an error.
    ''' </summary>
    Function EggsCalc(ByVal Tier2 As Boolean, ByVal Conc As Double, ByVal waterConc As Double, ByVal CPF As Single, ByVal RecType As String, ByVal CalcType As String, ByVal WorkerEF As Single, ByVal SD As Single, ByVal DepRate As Single, _
                      ByVal IntakePercentile As String, ByVal MMIntakePercentile As String, ByVal HalfLife As Single, ByVal GRAF As Single, ByVal SA As Single, ByVal WV As Single, ByVal VC As Single, ByVal FSW As Single, ByVal LFeed As Single, ByVal LSoil As Single, ByVal L As Single, ByVal Tco As Single, ByVal UF2Leafy As Single, _
                      ByVal UF2Exposed As Single, ByVal UF2Protected As Single, ByVal UF2Root As Single, _
                      ByVal FLeafy As Single, ByVal FExposed As Single, ByVal FProtected As Single, ByVal FRoot As Single) As EggsRisk
        'Integrated D-R Calculation
        '****************************************************************************************************************
        'Purpose - This code is designed to allow the user to revise any of the calculations used in the program.
        'History - Original code August 2008 Version 6
        '****************************************************************************************************************
        Dim SoilConc As Double

        Dim IFS As Single = 0.4 ' "kg" Incidental Soil Ingestion Rate
        Dim IFSM As Single = 1.6 '"kg" Incidental Soil Ingestion Rate for Mothers Milk Ingestion

        Dim ED As Integer = 350 ' Residential Exposure Duration
        Dim OutcomeEggs As New EggsRisk
        Dim Tf As Integer
        Dim DailyDep As Double
        Dim MMIntakeRate As Single
        Dim IR3rdTri As Single
        Dim IR0to2 As Single
        Dim IR2to9 As Single
        Dim IR2to16 As Single
        Dim IR16to30 As Single
        Dim IR16to70 As Single
        Dim LambdaS As Double
        Dim IntCum As Double
        Dim SoilUptake As Double
        Dim CropDeposition As Double
        Dim LeafyIntake, ExposedIntake, ProtectedIntake, RootIntake As Double
        Dim SoilIntake As Double
        Dim WaterIntake As Double
        Dim eggsOtherFd As Double
        Dim CropFeedIntake As Double
        Dim eggsChicFdFR1 As Double
        Dim eggL As Double
        Dim eggsLdz As Double
        Dim EggConc As Double
        Dim Intake3rdTri, Intake0to2, Intake2to9, Intake2to16, Intake16to30, Intake16to70 As Double
        Dim ChronicDose0to2, ChronicDose2to16, ChronicDose16to70 As Double
        Dim MMCancerCalc As Double
        Dim MMChronicCalc As Double
        Dim Risk3rdTri, Risk0to2, Risk2to9, Risk2to16, Risk16to30, Risk16to70 As Double
        Dim eggsFT As Single = 0
        Dim UF1 As Single = 0.23
        Dim UF2 As Single = 0.12
        Dim QL As Single = 0
        Dim QM As Single = 0.02

        'variables added for the multimedia tool
        Dim ConcWater As Double

        Try


            If RecType = "Worker" Then ED = WorkerEF

            'Assign Fractions
            Select Case IntakePercentile
                ' A percentile other than "HighEnd" or "Mean" leaves all six factors at 0, so
                ' every intake, dose and risk comes out 0.
                Case Is = "HighEnd"
                    IR3rdTri = 4.2
                    IR0to2 = 15
                    IR2to9 = 9.4
                    IR2to16 = 4.2
                    IR16to30 = 4.2
                    IR16to70 = 3.4
                Case Is = "Mean"
                    IR3rdTri = 1.6
                    IR0to2 = 6.1
                    IR2to9 = 3.9
                    IR2to16 = 1.6
                    IR16to30 = 1.6
                    IR16to70 = 1.3
            End Select


            'Assign MM Values
            Select Case MMIntakePercentile
                Case Is = "HighEnd"
                    ' MMIntakeRate defaults equal IR16to30 for the same percentile (4.2 and 1.6),
                    ' and the Tier2 branch keeps this by reading the fifth token.
                    MMIntakeRate = 4.2
                Case Is = "Mean"
                    MMIntakeRate = 1.6
            End Select

            If Tier2 = True Then

                ' PCEIROn gates these overrides. The string needs at least six comma-separated
                ' values, in the order of the six variables. Too few tokens or a non-numeric token
                ' throws.
                If xmlTier2(0).Item("PCEIROn").InnerText = "Y" Then
                    Select Case IntakePercentile
                        Case "HighEnd"
                            Dim Tier2Item As String = xmlTier2(0).Item("Egg").Item("HighEnd").InnerText
                            Dim TokenList As New List(Of String)(Tier2Item.Split(","))
                            IR3rdTri = TokenList(0)
                            IR0to2 = TokenList(1)
                            IR2to9 = TokenList(2)
                            IR2to16 = TokenList(3)
                            IR16to30 = TokenList(4)
                            IR16to70 = TokenList(5)
                        Case "Mean"
                            Dim Tier2Item As String = xmlTier2(0).Item("Egg").Item("Mean").InnerText
                            Dim TokenList As New List(Of String)(Tier2Item.Split(","))
                            IR3rdTri = TokenList(0)
                            IR0to2 = TokenList(1)
                            IR2to9 = TokenList(2)
                            IR2to16 = TokenList(3)
                            IR16to30 = TokenList(4)
                            IR16to70 = TokenList(5)
                    End Select
                    Select Case MMIntakePercentile
                        Case "HighEnd"
                            Dim Tier2Item As String = xmlTier2(0).Item("Egg").Item("HighEnd").InnerText
                            Dim TokenList As New List(Of String)(Tier2Item.Split(","))
                            MMIntakeRate = TokenList(4)
                        Case "Mean"
                            Dim Tier2Item As String = xmlTier2(0).Item("Egg").Item("Mean").InnerText
                            Dim TokenList As New List(Of String)(Tier2Item.Split(","))
                            MMIntakeRate = TokenList(4)
                    End Select
                End If

                ' This runs after the RecType check, so EF replaces the worker value as well.
                If xmlTier2(0).Item("EFOn").InnerText = "Y" Then ED = xmlTier2(0).Item("EF").InnerText
            End If


            Tf = 365 * 70 '(25550) Period of ingestion of contaminant
            If Tier2 = True Then
                If xmlTier2(0).Item("Soil").Item("TfOn").InnerText = "Y" Then Tf = xmlTier2(0).Item("Soil").Item("Tf").InnerText
            End If

            'Derived Concentration is a function of the untilled soil (Soil Stack Concentration in ug/kg dry soil wt), 
            'the surface density of the soil stack, the radioactive half-life, the mixing depth, and the length of the soil stack
            'See section of background document on agricultural/home food pathways
            DailyDep = Conc * DepRate * 86400
            ' Nothing in this method guards against NaN. A zero HalfLife makes IntCum NaN,
            ' which flows into every output and is reset to 0 at the end.
            LambdaS = 0.693 / HalfLife
            ' This equals Tf - (1 - e^(-LambdaS*Tf))/LambdaS, the same form as Dairy and Dermal.
            IntCum = (Exp(-LambdaS * Tf) - Exp(-LambdaS * 0)) / LambdaS + Tf

            'Incidental Soil Ingestion Rate
            SoilConc = (DailyDep * IntCum) / (LambdaS * SD * 1333 * Tf)   'mg/day



            'Incidental Soil Ingestion Rate Based on Leafy-Stage ('Leafy')
            SoilUptake = SoilConc * UF2Leafy 'mg/day
            ' All four vegetable stages share SoilConc and differ only in the uptake factor and
            ' the deposition factor. For leafy the factor is 0.2/0.2*(1 - e^-4.5) ≈ 0.989.
            DailyDep = Conc * DepRate * 86400 'ug/m2/day
            CropDeposition = DailyDep * 0.2 / 0.2 * (1 - Exp(-4.5))
            LeafyIntake = CropDeposition + SoilUptake

            'Incidental Soil Ingestion Rate Based on 'Fully Exposed' Vegetables
            SoilUptake = SoilConc * UF2Exposed 'mg/day
            DailyDep = Conc * DepRate * 86400
            ' The exposed factor is 0.1/0.2*(1 - e^-9) ≈ 0.500.
            CropDeposition = DailyDep * 0.1 / 0.2 * (1 - Exp(-9))
            ExposedIntake = CropDeposition + SoilUptake


            'Incidental Soil Ingestion Rate Based on 'Fully Protected' Vegetables
            SoilUptake = SoilConc * UF2Protected 'mg/day
            DailyDep = Conc * DepRate * 86400
            ' The deposition factor is 0 for protected and root stages, so their intake is the
            ' uptake term alone.
            CropDeposition = DailyDep * 0 / 0.2 * (1 - Exp(-9))
            ProtectedIntake = CropDeposition + SoilUptake

            'Incidental Soil Ingestion Rate Based on Root Vegetables 'Root'
            SoilUptake = SoilConc * UF2Root 'mg/day
            DailyDep = Conc * DepRate * 86400
            CropDeposition = DailyDep * 0 / 0.2 * (1 - Exp(-4.5))
            RootIntake = CropDeposition + SoilUptake


            'Calculate Multimedia intake
            ConcWater = waterConc * DepRate * 86400 * SA * 365 / (WV * VC)

            'Soil Intake
            SoilIntake = IFS * Conc

            'Water Intake
            WaterIntake = UF1 * FSW * ConcWater

            'Feed Intake
            eggsOtherFd = 0
            ' Each stage's intake is weighted by its fraction, and the sum is scaled by UF2 (0.12)
            ' and LFeed.
            CropFeedIntake = 1 * UF2 * LFeed * LeafyIntake * FLeafy + 1 * UF2 * LFeed * ExposedIntake * FExposed + 1 * UF2 * LFeed * ProtectedIntake * FProtected + 1 * UF2 * LFeed * RootIntake * FRoot
            eggsChicFdFR1 = 0

            'Chicken Soil Ingestion
            eggL = (1 - LSoil) * QL * UF2 + LSoil * QM * UF2

            ' With QL at 0, eggL is LSoil*0.02*0.12, so LSoil 1 gives 0.0024 times SoilConc.
            eggsLdz = eggL * SoilConc

            'Daily intake
            EggConc = (SoilIntake + WaterIntake + CropFeedIntake + eggsOtherFd + eggsChicFdFR1 + eggsLdz) * Tco

            ' The six bins use the six factors in their declared order. ED/365 is a Double
            ' fraction, for example 350/365 ≈ 0.959.
            Intake3rdTri = EggConc * IR3rdTri * GRAF * L * (ED / 365) * 0.000001
            Intake0to2 = EggConc * IR0to2 * GRAF * L * (ED / 365) * 0.000001
            Intake2to9 = EggConc * IR2to9 * GRAF * L * (ED / 365) * 0.000001
            Intake2to16 = EggConc * IR2to16 * GRAF * L * (ED / 365) * 0.000001
            Intake16to30 = EggConc * IR16to30 * GRAF * L * (ED / 365) * 0.000001
            Intake16to70 = EggConc * IR16to70 * GRAF * L * (ED / 365) * 0.000001
            ' The weights 2/70 + 14/70 + 54/70 sum to 1, using the same factors as Intake0to2,
            ' Intake2to16 and Intake16to70. ED is not applied.
            ChronicDose0to2 = EggConc * IR0to2 * GRAF * L * 0.000001 * 2 / 70
            ChronicDose2to16 = EggConc * IR2to16 * GRAF * L * 0.000001 * 14 / 70
            ChronicDose16to70 = EggConc * IR16to70 * GRAF * L * 0.000001 * 54 / 70

            'Multimedia calculation
            MMCancerCalc = EggConc * MMIntakeRate * GRAF * L * (ED / 365) * 0.000001
            ' This matches MMCancerCalc without the ED/365 fraction.
            MMChronicCalc = EggConc * MMIntakeRate * GRAF * L * 0.000001

            'Risk Assessment
            Risk3rdTri = Intake3rdTri * CPF * 10 * ged3rdTrimester / 70        '3rd Trimester - note the 10 multipler for "children"
            ' The age multipliers are 10, 10, 3, 3, 1 and 1 across the six bins. Cancer sums all
            ' six.
            Risk0to2 = Intake0to2 * CPF * 10 * ged0to2 / 70         '0 to 2 yr.- note the 10 multiplier for "children"
            Risk2to9 = Intake2to9 * CPF * 3 * ged2to9 / 70           '2 to 9 yr.- note the 3 multiplier for "children"

            Risk2to16 = Intake2to16 * CPF * 3 * ged2to16 / 70          '2 to 16 yr.- note the 3 multiplier for "children"
            Risk16to30 = Intake16to30 * CPF * 1 * ged16to30 / 70           '16 to 30 yr.- note the 1 multiplier for "adults"
            Risk16to70 = Intake16to70 * CPF * 1 * ged16to70 / 70            '16 to 70 yr.- note the 1 multiplier for "adults"

            OutcomeEggs.Cancer = Risk3rdTri + Risk0to2 + Risk2to9 + Risk2to16 + Risk16to30 + Risk16to70
            OutcomeEggs.ChronicDose = ChronicDose0to2 + ChronicDose2to16 + ChronicDose16to70
            OutcomeEggs.MMCancerDose = MMCancerCalc
            OutcomeEggs.MMChronicDose = MMChronicCalc

            ' A NaN from any earlier step, including 0/0 in ConcWater, is reported as 0.
            If Double.IsNaN(OutcomeEggs.Cancer) = True Then
                OutcomeEggs.Cancer = 0
            End If
            If Double.IsNaN(OutcomeEggs.ChronicDose) = True Then
                OutcomeEggs.ChronicDose = 0
            End If
            If Double.IsNaN(OutcomeEggs.MMCancerDose) = True Then
                OutcomeEggs.MMCancerDose = 0
            End If
            If Double.IsNaN(OutcomeEggs.MMChronicDose) = True Then
                OutcomeEggs.MMChronicDose = 0
            End If

            Return OutcomeEggs

        Catch ex As Exception
            ' A missing or malformed Tier 2 setting ends the run with an error, not a zero result.
            Throw
        End Try
    End Function

End Module
