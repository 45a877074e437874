' Estimates cancer risk and several dose measures from eating beef. It builds a soil concentration
' from pastConc deposition and decay, adds what the animal takes in from grass, water, pasture and
' soil, and scales the total by Tco to get a meat concentration. That concentration is then turned
' into doses and risks for each age band. Intake rates, EF and TotalF start from built-in defaults
' and are replaced by xmlTier2 settings when Tier2 is set. Those overrides must run before any
' dose line, because every dose reads them. Option Strict Off lets text and Single values convert
' to the numeric locals implicitly.
Option Strict Off
Module Beef
    ''' <summary>
    ''' Returns a BeefRisk filled in one pass. Every intermediate is a local, so the only outside
    ''' state it reads is xmlTier2 and the ged values.
    ''' </summary>
    Function BeefCalc(ByVal Tier2 As Boolean, ByVal pastConc As Double, ByVal waterConc As Double, ByVal CPF As Single, ByVal RecType As String, ByVal CalcType As String, ByVal WorkerEF As Single, ByVal SD As Single, ByVal DepRate As Single, _
                  ByVal IntakePercentile As String, ByVal MMIntakePercentile As String, ByVal HalfLife As Single, ByVal GRAF As Single, ByVal SA As Single, ByVal WV As Single, ByVal VC As Single, ByVal FSW As Single, ByVal LFeed As Single, ByVal LPasture As Single, ByVal L As Single, _
                  ByVal UF2 As Single, ByVal Tco As Single) As BeefRisk
        Dim result As BeefRisk
        Dim EF As Integer = 350          'd/yr
        Dim BWh As Single = 533          'kg       (beef specific)
        Dim Rth As Single = 107          'kg/day   (beef specific)
        Dim Cgrass As Double
        Dim Cwater As Double
        Dim Cfeed As Double
        Dim Cpasture As Double
        Dim soilIngToday As Double
        Dim Csoil As Double
        Dim CCF As Double
        Dim LambdaS As Double
        Dim IntCum As Double
        Dim DailyDep As Double
        Dim SoilConc As Double
        Dim SoilUptake As Double
        Dim CropDeposition As Double
        Dim ConcPasture As Double
        Dim ConcWater As Double
        Dim IR3rdTri As Single
        Dim IR0to2 As Single
        Dim IR2to9 As Single
        Dim IR2to16 As Single
        Dim IR16to30 As Single
        Dim IR16to70 As Single
        Dim MMIntakeRate As Single
        Dim CD3rdTrim As Double
        Dim CD0to2 As Double
        Dim CD2to9 As Double
        Dim CD2to16 As Double
        Dim CD16to30 As Double
        Dim CD16to70 As Double
        Dim CDc0to2 As Double
        Dim CDc2to16 As Double
        Dim CDc16to70 As Double
        Dim mmCDMeat As Double
        Dim mmCDMeatChronic As Double
        Dim Cp3rdTrim As Double
        Dim Cp0to2 As Double
        Dim Cp2to9 As Double
        Dim Cp2to16 As Double
        Dim Cp16to30 As Double
        Dim Cp16to70 As Double
        Dim TotalF As Integer
        Dim Rtw As Single = 45           'kg/d     (beef specific)
        Dim DWiw As Single = 9           'kg/d     (beef specific)
        Dim Ss As Single = 0
        Dim Bti As Single = 0.01
        Dim SsPasture As Single = 0.05

        Try
            ' Only the exact string "Worker" switches EF. The Single is rounded into the Integer
            ' EF, so 250.5 becomes 250 under banker's rounding.
            If RecType = "Worker" Then
                EF = WorkerEF
            End If

            ' A percentile other than "HighEnd" or "Mean" leaves every rate at 0. The Tier 2 block
            ' handles the same two strings only, so every age-band dose and the cancer risk then
            ' come out 0 rather than failing.
            Select Case IntakePercentile
                Case "HighEnd"
                    IR3rdTri = 4.8
                    IR0to2 = 11.3
                    IR2to9 = 8.6
                    IR2to16 = 4.8
                    IR16to30 = 4.8
                    IR16to70 = 4.4
                Case "Mean"
                    IR3rdTri = 2
                    IR0to2 = 3.9
                    IR2to9 = 3.5
                    IR2to16 = 2
                    IR16to30 = 2
                    IR16to70 = 1.7
            End Select

            ' Each default MM rate equals the IR16to30 value for the same percentile.
            Select Case MMIntakePercentile
                Case "HighEnd"
                    MMIntakeRate = 4.8
                Case "Mean"
                    MMIntakeRate = 2
            End Select

            If Tier2 = True Then
                ' If the element is absent, Item returns Nothing and the access throws, ending the
                ' run with an error.
                If xmlTier2(0).Item("BDIROn").InnerText = "Y" Then
                    Select Case IntakePercentile
                        Case "HighEnd"
                            Dim tempCurrent As String = xmlTier2(0).Item("Beef").Item("HighEnd").InnerText
                            Dim words As List(Of String) = New List(Of String)(tempCurrent.Split(New Char() {","c}))
                            ' Option Strict Off converts each text value to Single using the
                            ' current culture. A list with fewer than six values throws and ends
                            ' the run with an error.
                            IR3rdTri = words.Item(0)
                            IR0to2 = words.Item(1)
                            IR2to9 = words.Item(2)
                            IR2to16 = words.Item(3)
                            IR16to30 = words.Item(4)
                            IR16to70 = words.Item(5)
                        Case "Mean"
                            Dim tempCurrent As String = xmlTier2(0).Item("Beef").Item("Mean").InnerText
                            Dim words As List(Of String) = New List(Of String)(tempCurrent.Split(New Char() {","c}))
                            IR3rdTri = words.Item(0)
                            IR0to2 = words.Item(1)
                            IR2to9 = words.Item(2)
                            IR2to16 = words.Item(3)
                            IR16to30 = words.Item(4)
                            IR16to70 = words.Item(5)
                    End Select
                    ' The MM rate follows its own percentile, which may differ from
                    ' IntakePercentile. It takes the fifth list value, the slot read into
                    ' IR16to30, keeping the same pairing as the defaults.
                    Select Case MMIntakePercentile
                        Case "HighEnd"
                            Dim tempCurrent As String = xmlTier2(0).Item("Beef").Item("HighEnd").InnerText
                            Dim words As List(Of String) = New List(Of String)(tempCurrent.Split(New Char() {","c}))
                            MMIntakeRate = words.Item(4)
                        Case "Mean"
                            Dim tempCurrent As String = xmlTier2(0).Item("Beef").Item("Mean").InnerText
                            Dim words As List(Of String) = New List(Of String)(tempCurrent.Split(New Char() {","c}))
                            MMIntakeRate = words.Item(4)
                    End Select
                End If
                'Beef Tier 2 EFs 
                If xmlTier2(0).Item("EFOn").InnerText = "Y" Then
                    ' This runs after the Worker check, so an enabled Tier 2 EF also replaces
                    ' WorkerEF. The text converts to Integer, and non-numeric text throws.
                    EF = xmlTier2(0).Item("EF").InnerText
                End If
            End If

            '*** always default for water and beef ***
            TotalF = 25550       '(water and beef)
            ' The default TotalF of 25550 equals 70 × 365. TotalF feeds both IntCum and the
            ' divisor of SoilConc.
            If Tier2 = True Then
                If xmlTier2(0).Item("Soil").Item("TfOn").InnerText = "Y" Then
                    ' Text that is not an integer throws here and ends the run with an error.
                    TotalF = xmlTier2(0).Item("Soil").Item("Tf").InnerText
                End If
            End If

            'Soil
            DailyDep = pastConc * DepRate * 86400
            ' 0.693 approximates ln 2, so a half-life of 693 gives 0.001. A zero half-life yields
            ' infinity rather than NaN, so only a NaN half-life reaches this reset.
            LambdaS = 0.693 / HalfLife
            If Double.IsNaN(LambdaS) Then LambdaS = 0
            ' A zero decay rate (infinite or NaN half-life) makes this 0/0, so the NaN checks turn
            ' the soil terms to 0 rather than a no-decay value. Example: rate 0.001/day, TotalF
            ' 25550 gives about (0 - 1)/0.001 + 25550 = 24550.
            IntCum = (Math.Exp(-LambdaS * TotalF) - Math.Exp(-LambdaS * 0)) / LambdaS + TotalF
            If Double.IsNaN(IntCum) Then IntCum = 0
            ' The factor IntCum / (LambdaS × TotalF) averages the build-up over TotalF. With the
            ' IntCum example this is 24550 / 25.55 ≈ 960.9, so SoilConc ≈ DailyDep × 960.9 / (SD ×
            ' 1333).
            SoilConc = (DailyDep * IntCum) / (LambdaS * SD * 1333 * TotalF)
            If Double.IsNaN(SoilConc) Then SoilConc = 0
            SoilUptake = SoilConc * UF2
            DailyDep = pastConc * DepRate * 86400
            ' The constant factor is 0.7 / 0.2 × (1 − e^−4.5) = 3.5 × 0.9889 ≈ 3.461 times
            ' DailyDep.
            CropDeposition = DailyDep * 0.7 / 0.2 * (1 - Math.Exp(-4.5))
            ConcPasture = CropDeposition + SoilUptake
            'Water
            ConcWater = waterConc * DepRate * 86400 * SA * 365 / (WV * VC)
            ' This check catches only 0/0, such as a zero numerator over a zero WV × VC. A nonzero
            ' numerator over zero gives infinity, which passes through.
            If Double.IsNaN(ConcWater) Then ConcWater = 0

            'Grass
            Cgrass = Rth * pastConc
            'Water
            Cwater = Rtw * FSW * ConcWater
            'Feed
            Cfeed = (1 - LFeed) * DWiw * 0 * 0
            'Pasture
            Cpasture = LPasture * ConcPasture * DWiw
            'Soil
            soilIngToday = (1 - LPasture) * Bti * DWiw + LPasture * SsPasture * DWiw
            ' soilIngToday blends two soil fractions by LPasture. LPasture 0 gives 0.01 × 9 =
            ' 0.09, and LPasture 1 gives 0.05 × 9 = 0.45.
            Csoil = soilIngToday * SoilConc

            'Beef Conc
            CCF = (Cgrass + Cwater + Cfeed + Cpasture + Csoil) * Tco

            'Beef Dose
            CD3rdTrim = CCF * IR3rdTri * GRAF * L * (EF / 365) * 0.000001
            ' EF is an Integer, but / is floating division, so 350 / 365 ≈ 0.9589 scales each dose
            ' instead of truncating to 0.
            CD0to2 = CCF * IR0to2 * GRAF * L * (EF / 365) * 0.000001
            CD2to9 = CCF * IR2to9 * GRAF * L * (EF / 365) * 0.000001
            CD2to16 = CCF * IR2to16 * GRAF * L * (EF / 365) * 0.000001
            CD16to30 = CCF * IR16to30 * GRAF * L * (EF / 365) * 0.000001
            CD16to70 = CCF * IR16to70 * GRAF * L * (EF / 365) * 0.000001

            'Chronic doses - divided by 70 kg weight
            CDc0to2 = CCF * IR0to2 * GRAF * L * 0.000001 * 2 / 70
            ' The band weights 2, 14 and 54 sum to 70, so the three chronic terms form a weighted
            ' average of the per-band intake. Unlike the doses above, they omit EF/365.
            CDc2to16 = CCF * IR2to16 * GRAF * L * 0.000001 * 14 / 70
            CDc16to70 = CCF * IR16to70 * GRAF * L * 0.000001 * 54 / 70

            'MM beef
            mmCDMeat = CCF * MMIntakeRate * GRAF * L * (EF / 365) * 0.000001
            ' This dose is mmCDMeat without the EF/365 factor.
            mmCDMeatChronic = CCF * MMIntakeRate * GRAF * L * 0.000001

            'Cancer Risks
            Cp3rdTrim = CD3rdTrim * CPF * 10 * ged3rdTrimester / 70
            ' Each band's risk multiplies its dose by CPF, by a factor of 10, 3 or 1 depending on
            ' band, and by that band's ged value over 70. The six risks are summed into
            ' result.Cancer.
            Cp0to2 = CD0to2 * CPF * 10 * ged0to2 / 70
            Cp2to9 = CD2to9 * CPF * 3 * ged2to9 / 70
            Cp2to16 = CD2to16 * CPF * 3 * ged2to16 / 70
            Cp16to30 = CD16to30 * CPF * 1 * ged16to30 / 70
            Cp16to70 = CD16to70 * CPF * 1 * ged16to70 / 70

            'Finally Assign the calculated values
            result.Cancer = Cp3rdTrim + Cp0to2 + Cp2to9 + Cp2to16 + Cp16to30 + Cp16to70
            result.ChronicDose = CDc0to2 + CDc2to16 + CDc16to70
            result.MMCancerDose = mmCDMeat
            result.MMChronicDose = mmCDMeatChronic

            ' Each field is reset separately, so a NaN in one leaves the others intact. Infinite
            ' values are not reset.
            If Double.IsNaN(result.Cancer) Then result.Cancer = 0
            If Double.IsNaN(result.ChronicDose) Then result.ChronicDose = 0
            If Double.IsNaN(result.MMCancerDose) Then result.MMCancerDose = 0
            If Double.IsNaN(result.MMChronicDose) Then result.MMChronicDose = 0

            Return result
        Catch ex As Exception
            ' A missing or malformed Tier 2 setting ends the run with an error, not a zero result.
            Throw
        End Try
    End Function
End Module
