Imports System.Math

''' <summary>
''' Every DermalRisk that DermalCalc returns has four fields that are never NaN. A NaN ends as 0,
''' and an exception is passed on to the caller.
''' </summary>
Module Dermal
    ''' <summary>
    ''' Climate must be "Warm", "Mixed" or "Cold", and each percentile "HighEnd" or "Mean". Any
    ''' other value leaves the factors at 0, and the result at 0, unless the worker or Tier2 steps
    ''' below set them.
    ''' </summary>
    Function DermalCalc(ByVal Tier2 As Boolean, ByVal Conc As Double, ByVal CPF As Single, _
                      ByVal RecType As String, ByVal CalcType As String, ByVal SD As Single, ByVal DepRate As Single, _
                      ByVal IntakePercentile As String, ByVal MMIntakePercentile As String, ByVal HalfLife As Single, ByVal ABS As Single, _
                      ByVal Climate As String) As DermalRisk
        'Integrated D-R Calculation
        '****************************************************************************************************************
        'Purpose - This code is designed to allow the user to revise any of the calculations used in the program.
        'History - Original code August 2008 Version 6
        '****************************************************************************************************************

        Dim SABT As Integer = 350
        Dim Tf As Integer
        Dim DGM1 As Single
        Dim EPM1 As Single
        Dim PRM1 As Single
        Dim PRM2 As Single
        Dim PRM3 As Single
        Dim SEC1Central As Single
        Dim SEC1CentralC As Single
        Dim MM1C As Double
        Dim SECC1 As Double
        Dim SoilConc As Double
        Dim DailyDep As Double
        Dim IntCum As Double
        Dim OutcomeDermal As New DermalRisk
        Dim LambdaS As Double
        Dim Dose3rdTri, Dose0to2, Dose2to9, Dose2to16, Dose16to30, Dose16to70 As Double
        Dim ChronicDose0to2, ChronicDose2to16, ChronicDose16to70 As Double
        Dim Risk3rdTri, Risk0to2, Risk2to9, Risk2to16, Risk16to30, Risk16to70 As Double

        Try

            'Assign Climate Variables
            Select Case Climate
                ' The order is climate defaults, then worker values, then Tier2 overrides. Each
                ' step overwrites the one before, so Tier2 values win.
                Case Is = "Warm"
                    Select Case IntakePercentile
                        Case "HighEnd"
                            'High End Body Region and Study Geometric Mean (mg/m2)
                            SEC1Central = 2600
                            DGM1 = 4300
                            EPM1 = 9100
                            PRM1 = 8500
                            PRM2 = 2600
                            PRM3 = 2600
                        Case "Mean"
                            'Mean. Body Region and Study Geometric Mean (mg/m2)
                            SEC1Central = 1200
                            DGM1 = 3600
                            EPM1 = 7500
                            PRM1 = 6400
                            PRM2 = 1200
                            PRM3 = 1200
                    End Select
                    Select Case MMIntakePercentile
                        Case Is = "HighEnd"
                            ' SEC1CentralC defaults equal PRM2 for the same climate and
                            ' percentile, and the Tier2 branch keeps this by reading the fifth
                            ' token.
                            SEC1CentralC = 2600
                        Case Is = "Mean"
                            SEC1CentralC = 1200
                    End Select
                Case Is = "Mixed"
                    Select Case IntakePercentile
                        Case Is = "HighEnd"
                            'High End Body Region and Study Geometric Mean (mg/m2)
                            SEC1Central = 2400
                            DGM1 = 2900
                            EPM1 = 8700
                            PRM1 = 8100
                            PRM2 = 2400
                            PRM3 = 2400
                        Case Is = "Mean"
                            'Mean. Body Region and Study Geometric Mean (mg/m2)
                            SEC1Central = 1100
                            DGM1 = 2200
                            EPM1 = 6600
                            PRM1 = 5700
                            PRM2 = 1100
                            PRM3 = 1100
                    End Select
                    Select Case MMIntakePercentile
                        Case Is = "HighEnd"
                            SEC1CentralC = 2400
                        Case Is = "Mean"
                            SEC1CentralC = 1100
                    End Select
                Case Is = "Cold"
                    Select Case IntakePercentile
                        Case Is = "HighEnd"
                            'High End HRA Calculator Body Region and Study Geometric Mean (mg/m2)
                            SEC1Central = 2100
                            DGM1 = 1900
                            EPM1 = 5200
                            PRM1 = 5100
                            PRM2 = 2100
                            PRM3 = 2100
                        Case Is = "Mean"
                            'Mean. Body Region and Study Geometric Mean (mg/m2)
                            SEC1Central = 700
                            DGM1 = 1200
                            EPM1 = 3100
                            PRM1 = 2800
                            PRM2 = 700
                            PRM3 = 700
                    End Select
                    Select Case MMIntakePercentile
                        Case Is = "HighEnd"
                            SEC1CentralC = 2100
                        Case Is = "Mean"
                            SEC1CentralC = 700
                    End Select
            End Select

            ' Worker values replace all six intake factors whatever the Climate, but SEC1CentralC
            ' keeps its climate value.
            If RecType = "Worker" Then
                Select Case IntakePercentile
                    Case Is = "HighEnd"
                        'High End HRA Calculator Body Region and Study Geometric Mean (mg/m2)
                        SEC1Central = 5000
                        DGM1 = 5000
                        EPM1 = 5000
                        PRM1 = 5000
                        PRM2 = 5000
                        PRM3 = 5000
                    Case Is = "Mean"
                        'Mean. Body Region and Study Geometric Mean (mg/m2)
                        SEC1Central = 2600
                        DGM1 = 2600
                        EPM1 = 2600
                        PRM1 = 2600
                        PRM2 = 2600
                        PRM3 = 2600
                End Select
            End If

            If Tier2 = True Then

                ' The Dermal TfOn flag gates these overrides. The string needs at least six
                ' comma-separated values, in the order of the six variables. A missing node or a
                ' non-numeric token throws.
                If xmlTier2(0).Item("Dermal").Item("TfOn").InnerText = "Y" Then
                    Select Case IntakePercentile
                        Case "HighEnd"
                            Dim Tier2Item As String = xmlTier2(0).Item("Dermal").Item("HighEnd").InnerText
                            Dim TokenList As New List(Of String)(Tier2Item.Split(","))
                            SEC1Central = TokenList(0)
                            DGM1 = TokenList(1)
                            EPM1 = TokenList(2)
                            PRM1 = TokenList(3)
                            PRM2 = TokenList(4)
                            PRM3 = TokenList(5)
                        Case "Mean"
                            Dim Tier2Item As String = xmlTier2(0).Item("Dermal").Item("Mean").InnerText
                            Dim TokenList As New List(Of String)(Tier2Item.Split(","))
                            SEC1Central = TokenList(0)
                            DGM1 = TokenList(1)
                            EPM1 = TokenList(2)
                            PRM1 = TokenList(3)
                            PRM2 = TokenList(4)
                            PRM3 = TokenList(5)
                    End Select
                    Select Case MMIntakePercentile
                        Case "HighEnd"
                            Dim Tier2Item As String = xmlTier2(0).Item("Dermal").Item("HighEnd").InnerText
                            Dim TokenList As New List(Of String)(Tier2Item.Split(","))
                            ' The fifth token is PRM2's slot.
                            SEC1CentralC = TokenList(4)
                        Case "Mean"
                            Dim Tier2Item As String = xmlTier2(0).Item("Dermal").Item("Mean").InnerText
                            Dim TokenList As New List(Of String)(Tier2Item.Split(","))
                            SEC1CentralC = TokenList(4)
                    End Select
                End If
                If xmlTier2(0).Item("EFOn").InnerText = "Y" Then SABT = xmlTier2(0).Item("EF").InnerText
            End If

            ' The default is 25550 days, overridden only when the Soil TfOn flag is "Y".
            Tf = 365 * 70
            If Tier2 = True Then
                If xmlTier2(0).Item("Soil").Item("TfOn").InnerText = "Y" Then Tf = xmlTier2(0).Item("Soil").Item("Tf").InnerText
            End If

            'Derived Concentration

            DailyDep = Conc * DepRate * 86400
            ' Nothing here guards against NaN. A zero HalfLife makes IntCum NaN, which flows through
            ' SoilConc into every output and is reset to 0 at the end.
            LambdaS = 0.693 / HalfLife
            ' This has the same form as in Dairy: Tf - (1 - e^(-LambdaS*Tf))/LambdaS.
            IntCum = (Exp(-LambdaS * Tf) - Exp(-LambdaS * 0)) / LambdaS + Tf
            SoilConc = DailyDep * IntCum / (LambdaS * SD * 1333 * Tf)

            'Skin Exposure calculation
            Dose3rdTri = SEC1Central * SoilConc * ABS * 0.000000001 / 365
            ' Each bin's dose is its mg/m2 factor times SoilConc times ABS times 1e-9, spread over 365
            ' days.
            Dose0to2 = DGM1 * SoilConc * ABS * 0.000000001 / 365
            Dose2to9 = EPM1 * SoilConc * ABS * 0.000000001 / 365
            Dose2to16 = PRM1 * SoilConc * ABS * 0.000000001 / 365
            Dose16to30 = PRM2 * SoilConc * ABS * 0.000000001 / 365
            Dose16to70 = PRM3 * SoilConc * ABS * 0.000000001 / 365
            ' Workers get only the unweighted adult chronic term. Residents get the 2/70, 14/70,
            ' 54/70 split, which sums to 1. Both divide by SABT, 350 unless Tier 2 sets EF.
            If RecType = "Worker" Then
                ChronicDose0to2 = 0 'child
                ChronicDose2to16 = 0 'child
                ChronicDose16to70 = PRM3 * SoilConc * ABS * 0.000000001 / SABT 'adult
            Else
                ChronicDose0to2 = DGM1 * SoilConc * ABS * 2 / 70 * 0.000000001 / SABT 'child
                ChronicDose2to16 = PRM1 * SoilConc * ABS * 14 / 70 * 0.000000001 / SABT 'child
                ChronicDose16to70 = PRM3 * SoilConc * ABS * 54 / 70 * 0.000000001 / SABT 'adult
            End If

            'Calculate Multimedia Dermal Dose
            MM1C = SEC1CentralC * SoilConc * ABS * 0.000000001 / 365
            ' Example: SEC1CentralC 2600, SoilConc 1000 and ABS 0.1 give 2.6e-4/350 ≈ 7.4e-7 at the
            ' default SABT, against MM1C ≈ 7.1e-7 with /365.
            SECC1 = SEC1CentralC * SoilConc * ABS * 0.000000001 / SABT

            ' The age multipliers are 10 for the third trimester and 0–2, 3 for 2–9 and 2–16, and
            ' 1 for adults. Each is scaled by its ged value over 70.
            Risk3rdTri = Dose3rdTri * CPF * 10 * ged3rdTrimester / 70
            Risk0to2 = Dose0to2 * CPF * 10 * ged0to2 / 70
            Risk2to9 = Dose2to9 * CPF * 3 * ged2to9 / 70
            Risk2to16 = Dose2to16 * CPF * 3 * ged2to16 / 70
            Risk16to30 = Dose16to30 * CPF * 1 * ged16to30 / 70
            Risk16to70 = Dose16to70 * CPF * 1 * ged16to70 / 70

            OutcomeDermal.Cancer = Risk3rdTri + Risk0to2 + Risk2to9 + Risk2to16 + Risk16to30 + Risk16to70
            OutcomeDermal.ChronicDose = ChronicDose0to2 + ChronicDose2to16 + ChronicDose16to70
            OutcomeDermal.MMCancerDose = MM1C
            OutcomeDermal.MMChronicDose = SECC1

            ' A NaN from any earlier step, including a zero HalfLife, is reported as 0.
            If Double.IsNaN(OutcomeDermal.Cancer) = True Then
                OutcomeDermal.Cancer = 0
            End If
            If Double.IsNaN(OutcomeDermal.ChronicDose) = True Then
                OutcomeDermal.ChronicDose = 0
            End If
            If Double.IsNaN(OutcomeDermal.MMCancerDose) = True Then
                OutcomeDermal.MMCancerDose = 0
            End If
            If Double.IsNaN(OutcomeDermal.MMChronicDose) = True Then
                OutcomeDermal.MMChronicDose = 0
            End If

            Return OutcomeDermal
        Catch ex As Exception
            ' A missing or malformed Tier 2 setting ends the run with an error, not a zero result.
            Throw
        End Try
    End Function

End Module
