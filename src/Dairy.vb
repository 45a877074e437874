Imports System.Math

''' <summary>
''' Every DairyRisk that DairyCalc returns has four fields that are never NaN. A NaN ends as 0,
''' and an exception is passed on to the caller.
''' </summary>
Module Dairy

    ''' <summary>
    ''' Tier2 reads override values from xmlTier2(0). A missing node or a non-numeric value throws,
    ''' and the run ends with an error.
    ''' </summary>
    Function DairyCalc(ByVal Tier2 As Boolean, ByVal pastConc As Double, ByVal waterConc As Double, ByVal CPF As Single, ByVal RecType As String, _
                       ByVal CalcType As String, ByVal WorkerEF As Single, ByVal SD As Single, ByVal DepRate As Single, _
                       ByVal IntakePercentile As String, ByVal MMIntakePercentile As String, ByVal HalfLife As Single, ByVal GRAF As Single, ByVal SA As Single, _
                       ByVal WV As Single, ByVal VC As Single, ByVal FSW As Single, ByVal LFeed As Single, ByVal LPasture As Single, ByVal L As Single, _
                       ByVal UF2 As Single, ByVal Tco As Single) As DairyRisk
        'Integrated D-R Calculation
        '****************************************************************************************************************
        'Purpose - This code is designed to allow the user to revise any of the calculations used in the program.
        'History - Original code August 2008 Version 6
        '****************************************************************************************************************
        Dim SoilConc, WaterIntake As Double
        Dim IFS As Single = 115 '(mg/day) Incidental Soil Ingestion Rate
        Dim IFSM As Single = 575 'mg/day Incidental Soil Ingestion Rate for Mothers Milk Ingestion
        Dim BW As Single = 22 ' kg Beef Cow Body Weight
        Dim WaterIngestion As Single = 110
        Dim ED As Integer = 350
        Dim IntCum As Double
        Dim DailyDep As Double
        Dim CFPasture As Double
        Dim TotalPasture As Double
        Dim LambdaS As Double
        Dim Fdoses As Single = 0
        Dim FracDayGrz As Single = 0.01
        Dim FracDayFeed As Single = 0.05
        Dim SoilUptake As Double
        Dim ConcPasture As Double
        Dim Tf As Integer
        Dim OutcomeDairy As New DairyRisk
        Dim CDairy As Double
        Dim IR3rdTri As Single
        Dim IR0to2 As Single
        Dim IR16to30 As Single
        Dim IR16to70 As Single
        Dim IR2to9 As Single
        Dim IR2to16 As Single
        Dim MMIntakeRate As Single
        Dim CropDeposition As Double
        Dim SoilIntake As Double
        Dim ForageIntake As Double
        Dim FeedIntake As Double
        Dim Intake3rdTri, Intake0to2, Intake2to9, Intake2to16, Intake16to30, Intake16to70 As Double
        Dim ChronicDose0to2, ChronicDose2to16, ChronicDose16to70 As Double
        Dim MMCancerCalc As Double
        Dim MMChronicCalc As Double
        Dim Risk3rdTri, Risk0to2, Risk2to9, Risk2to16, Risk16to30, Risk16to70 As Double
        'multimedia calculation
        Dim ConcWater As Double
        ' WorkerEF is a Single, and assigning it to the Integer ED rounds it to a whole number of
        ' days.
        Try

            'Assign the worker Exposure Frequency
            If RecType = "Worker" Then ED = WorkerEF

            'Assign Fraction of Homegrown Foods
            Select Case IntakePercentile
                ' A percentile other than "HighEnd" or "Mean" leaves all six factors at 0, so
                ' every intake, dose and risk comes out 0.
                Case Is = "HighEnd"
                    IR3rdTri = 15.9
                    IR0to2 = 116
                    IR2to9 = 61.4
                    IR2to16 = 15.9
                    IR16to30 = 15.9
                    IR16to70 = 13.2
                Case Is = "Mean"
                    IR3rdTri = 5.4
                    IR0to2 = 50.9
                    IR2to9 = 23.3
                    IR2to16 = 5.4
                    IR16to30 = 5.4
                    IR16to70 = 4.3
            End Select

            'Assign MM Impacts
            Select Case MMIntakePercentile
                ' MMIntakeRate defaults equal IR16to30 for the same percentile (15.9 and 5.4).
                Case Is = "HighEnd"
                    MMIntakeRate = 15.9
                Case Is = "Mean"
                    MMIntakeRate = 5.4
            End Select


            If Tier2 = True Then

                ' The string needs at least six comma-separated values, in the order of the six
                ' variables. Each token converts implicitly to Single, and too few tokens or a
                ' non-numeric token throws.
                If xmlTier2(0).Item("BDIROn").InnerText = "Y" Then
                    Select Case IntakePercentile
                        Case "HighEnd"
                            Dim Tier2Item As String = xmlTier2(0).Item("Dairy").Item("HighEnd").InnerText
                            Dim TokenList As New List(Of String)(Tier2Item.Split(","))
                            IR3rdTri = TokenList(0)
                            IR0to2 = TokenList(1)
                            IR2to9 = TokenList(2)
                            IR2to16 = TokenList(3)
                            IR16to30 = TokenList(4)
                            IR16to70 = TokenList(5)
                        Case "Mean"
                            Dim Tier2Item As String = xmlTier2(0).Item("Dairy").Item("Mean").InnerText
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
                            Dim Tier2Item As String = xmlTier2(0).Item("Dairy").Item("HighEnd").InnerText
                            Dim TokenList As New List(Of String)(Tier2Item.Split(","))
                            ' The fifth token is IR16to30's slot, which keeps the same
                            ' pairing as the defaults.
                            MMIntakeRate = TokenList(4)
                        Case "Mean"
                            Dim Tier2Item As String = xmlTier2(0).Item("Dairy").Item("Mean").InnerText
                            Dim TokenList As New List(Of String)(Tier2Item.Split(","))
                            MMIntakeRate = TokenList(4)
                    End Select
                End If
                ' This runs after the RecType check, so EF replaces the worker value as well.
                If xmlTier2(0).Item("EFOn").InnerText = "Y" Then ED = xmlTier2(0).Item("EF").InnerText
            End If

            ' 70 years of 365 days gives 25550 days.
            Tf = 365 * 70
            If Tier2 = True Then
                If xmlTier2(0).Item("Soil").Item("TfOn").InnerText = "Y" Then Tf = xmlTier2(0).Item("Soil").Item("Tf").InnerText
            End If

            ' Derived Concentration is a function of the untilled soil (Soil Stack Concentration in ug/kg dry soil wt), 
            'the surface density of the soil stack, the radioactive half-life, the mixing depth, and the length of the soil stack
            ' see section of background document on agricultural/home food pathways

            DailyDep = pastConc * DepRate * 86400 ' ug/m2/day
            ' A zero HalfLife makes LambdaS infinite rather than NaN. Exp(-LambdaS * 0) is then
            ' NaN, so IntCum falls to 0 below.
            LambdaS = 0.693 / HalfLife
            If Double.IsNaN(LambdaS) Then LambdaS = 0 'divide by zero
            ' This equals Tf - (1 - e^(-LambdaS*Tf))/LambdaS. For example, HalfLife = 0.693*Tf
            ' gives LambdaS*Tf = 1 and IntCum ≈ 0.368*Tf, about 9400 for Tf 25550.
            IntCum = (Exp(-LambdaS * Tf) - Exp(-LambdaS * 0)) / LambdaS + Tf
            If Double.IsNaN(IntCum) Then IntCum = 0 'divide by zero

            'Ingestion rate of soil in pasture feed
            SoilConc = (DailyDep * IntCum) / (LambdaS * SD * 1333 * Tf)
            If Double.IsNaN(SoilConc) Then SoilConc = 0 'divide by zero

            SoilUptake = SoilConc * UF2

            'Dose Calculations
            DailyDep = pastConc * DepRate * 86400 'ug/m2/day
            ' The factor 0.7/0.2*(1 - e^-4.5) ≈ 3.5*0.989 ≈ 3.46, so CropDeposition is about 3.46
            ' times the daily deposition.
            CropDeposition = DailyDep * 0.7 / 0.2 * (1 - Exp(-4.5))

            ConcPasture = CropDeposition + SoilUptake

            'Calculate Multimedia intake
            ConcWater = waterConc * DepRate * 86400 * SA * 365 / (WV * VC)
            If Double.IsNaN(ConcWater) Then ConcWater = 0 'divide by zero

            'Soil Intake
            SoilIntake = IFS * pastConc
            'Water Intake
            WaterIntake = WaterIngestion * FSW * ConcWater

            'Forage intake
            ForageIntake = (1 - LFeed) * BW * 0 * 0
            'Feed Intake
            FeedIntake = LPasture * ConcPasture * BW
            'Pasture Intake
            CFPasture = (1 - LPasture) * FracDayGrz * BW + LPasture * FracDayFeed * BW
            ' Example: LPasture 0.5 and BW 22 give 0.5*0.01*22 + 0.5*0.05*22 = 0.11 + 0.55 = 0.66.
            TotalPasture = CFPasture * SoilConc

            'Daily intake
            CDairy = (SoilIntake + WaterIntake + ForageIntake + FeedIntake + TotalPasture) * Tco

            ' In VB "/" always yields Double, so ED/365 is a fraction (350/365 ≈ 0.959) and is not
            ' truncated to 0.
            Intake3rdTri = CDairy * IR3rdTri * GRAF * L * (ED / 365) * 0.000001
            Intake0to2 = CDairy * IR0to2 * GRAF * L * (ED / 365) * 0.000001
            Intake2to9 = CDairy * IR2to9 * GRAF * L * (ED / 365) * 0.000001
            Intake2to16 = CDairy * IR2to16 * GRAF * L * (ED / 365) * 0.000001
            Intake16to30 = CDairy * IR16to30 * GRAF * L * (ED / 365) * 0.000001
            Intake16to70 = CDairy * IR16to70 * GRAF * L * (ED / 365) * 0.000001
            ' The weights 2/70 + 14/70 + 54/70 sum to 1, a 70-year average over the 0–2, 2–16 and
            ' 16–70 factors. ED is not applied to the chronic dose.
            ChronicDose0to2 = CDairy * IR0to2 * GRAF * L * 0.000001 * 2 / 70
            ChronicDose2to16 = CDairy * IR2to16 * GRAF * L * 0.000001 * 14 / 70
            ChronicDose16to70 = CDairy * IR16to70 * GRAF * L * 0.000001 * 54 / 70

            'Mothers milk
            MMCancerCalc = CDairy * MMIntakeRate * GRAF * L * (ED / 365) * 0.000001
            ' This matches MMCancerCalc without the ED/365 fraction.
            MMChronicCalc = CDairy * MMIntakeRate * GRAF * L * 0.000001

            'Risk Assessment
            Risk3rdTri = Intake3rdTri * CPF * 10 * ged3rdTrimester / 70      '3rd Trimester - note the 10 multipler for "children"
            Risk0to2 = Intake0to2 * CPF * 10 * ged0to2 / 70 '0 to 2 yr.- note the 10 multiplier for "children"
            Risk2to9 = Intake2to9 * CPF * 3 * ged2to9 / 70 '2 to 9 yr.- note the 3 multiplier for "children"
            Risk2to16 = Intake2to16 * CPF * 3 * ged2to16 / 70 '2 to 16 yr.- note the 3 multiplier for "children"
            Risk16to30 = Intake16to30 * CPF * 1 * ged16to30 / 70 '16 to 30 yr.- note the 1 multiplier for "adults"
            Risk16to70 = Intake16to70 * CPF * 1 * ged16to70 / 70    '16 to 70 yr.- note the 1 multiplier for "adults"

            ' Cancer is the sum of all six bins, each scaled by its age multiplier and its ged
            ' value over 70.
            OutcomeDairy.Cancer = Risk3rdTri + Risk0to2 + Risk2to9 + Risk2to16 + Risk16to30 + Risk16to70
            OutcomeDairy.ChronicDose = ChronicDose0to2 + ChronicDose2to16 + ChronicDose16to70
            OutcomeDairy.MMCancerDose = MMCancerCalc
            OutcomeDairy.MMChronicDose = MMChronicCalc

            ' A NaN from any earlier step, such as a 0/0, propagates to here and is reported as 0.
            If Double.IsNaN(OutcomeDairy.Cancer) = True Then
                OutcomeDairy.Cancer = 0
            End If
            If Double.IsNaN(OutcomeDairy.ChronicDose) = True Then
                OutcomeDairy.ChronicDose = 0
            End If
            If Double.IsNaN(OutcomeDairy.MMCancerDose) = True Then
                OutcomeDairy.MMCancerDose = 0
            End If
            If Double.IsNaN(OutcomeDairy.MMChronicDose) = True Then
                OutcomeDairy.MMChronicDose = 0
            End If

            Return OutcomeDairy
        Catch ex As Exception
            ' A missing or malformed Tier 2 setting ends the run with an error, not a zero result.
            Throw
        End Try
    End Function

End Module
