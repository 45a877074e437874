' Computes a cancer risk for each exposure pathway of every pollutant row in GLCList, plus their
' sum, and writes one CSV line per input line to Title & "CancerRisk.csv" in OutputPath. Each
' row's concentrations are scaled by a column of the matching rectArrayPol row (row inc + 2) and
' passed to the pathway calculators, whose Cancer and MMCancerDose results are collected. The
' results are then either reported as they are, or, when CalcMethod is "Derived", used to rank
' driver pathways before a recalculation. That recalculation uses HighEnd intakes for the top two
' drivers and Mean for the rest, with a separate ranking for the mother's-milk dose inputs. Shared
' flags, percentiles and site parameters are only read, except IntakePercentile, which is set from
' CalcMethod. A completion message is appended to sboutlog.
Partial Module Main

    ''' <summary>
    ''' The method makes a single sequential pass: it creates the output file, writes two header
    ''' lines, then turns each parsed GLCList line into one output line in the same order. Output
    ''' data row k therefore corresponds to input line k and to rectArrayPol row k + 2.
    ''' </summary>
    Public Sub CancerCalculateRisk()
        Dim delimiter As String
        ' Zero-based count of the input lines processed so far. It pairs each parsed line with
        ' rectArrayPol row inc + 2, so that array must reach index count + 1 for the last line of
        ' GLCList.
        Dim inc As Integer = 0
        Dim row As String

        ' The path is OutputPath, a backslash, Title and CancerRisk.csv joined with no separator
        ' between Title and the suffix. StreamWriter created this way replaces any existing file
        ' of that name rather than appending to it.
        Dim outputfile As New System.IO.StreamWriter(OutputPath & "\" & Title & "CancerRisk.csv")
        delimiter = ","
        ' The first line starts with an asterisk and carries version, currdate and FileInputName.
        ' Anything reading this CSV has to skip it before reaching the column header line.
        row = "*HARP - HRACalc v" & version & " " & currdate & " - Cancer Risk -" & FileInputName
        outputfile.WriteLine(row)
        ' The column order here must match the order in which values are appended to row2 below.
        ' That order is six input columns, RISK_SUM, SCENARIO, DETAILS, twelve pathway risks, two
        ' driver names and three concentrations, so inserting a column means changing both places.
        row = "INDEX" & "," & "GRP1" & "," & "GRP2" & "," & "POLID" & "," & "POLABBREV" & "," & "CONC" & "," & "RISK_SUM" & "," & "SCENARIO" & "," & "DETAILS" & "," & "INH_RISK" & "," & "SOIL_RISK" & "," & "DERMAL_RISK" & "," & "MMILK_RISK" & "," & "WATER_RISK" & "," & "FISH_RISK" & "," & "CROP_RISK" & "," & "BEEF_RISK" & "," & "DAIRY_RISK" & "," & "PIG_RISK" & "," & "CHICKEN_RISK" & "," & "EGG_RISK" & "," & "1ST_DRIVER" & "," & "2ND_DRIVER" & "," & "PASTURE_CONC" & "," & "FISH_CONC" & "," & "WATER_CONC"
        outputfile.WriteLine(row)
        ' Every line of GLCList is parsed as a comma-delimited data row. No line is skipped as a
        ' header, and row N of the results is tied to rectArrayPol purely by position.
        Using MyReader As New Microsoft.VisualBasic.FileIO.TextFieldParser(GLCList) ' Read list of initial GLC from results
            MyReader.TextFieldType = FileIO.FieldType.Delimited
            MyReader.Delimiters = New String() {","}

            Dim currentRow As String()
            While Not MyReader.EndOfData

                ' row2 begins with input fields 0 to 5. Field 4 is wrapped in double quotes so
                ' that a comma inside it stays in one CSV column. Field 5 goes through Val, so
                ' text with no leading number is written as 0.
                Dim row2 As String = "" 'initiate the output row to blank

                ' ReadFields splits on commas and respects quoted fields. Each line must supply at
                ' least ten fields, because indexes 0 to 5 and 7 to 9 are read below.
                currentRow = MyReader.ReadFields() 'start reading the text

                'format and write the starting of the output format
                row2 = currentRow(0).ToString() & delimiter & currentRow(1).ToString() & delimiter & currentRow(2).ToString() & delimiter & currentRow(3).ToString() & delimiter & Chr(34) & currentRow(4).ToString() & Chr(34) & delimiter & Val(currentRow(5)).ToString & delimiter

                'pathway concentrations
                Dim GLCPollAdjUPremYrL1 As Double
                ' These are the scaled concentrations: each is an input field multiplied by column
                ' 77 of the matching rectArrayPol row. BDFeedGLC, FishGLC and WaterGLC are also
                ' written to the last three output columns.
                Dim BDFeedGLC As Double
                Dim FishGLC As Double
                Dim WaterGLC As Double

                'multimedia doses
                Dim GLCInh As Double
                Dim GLCSoil As Double
                Dim GLCDerm As Double
                Dim GLCWater As Double
                Dim GLCFish As Double
                Dim GLCCrop As Double
                Dim GLCBeef As Double
                Dim GLCDairy As Double
                Dim GLCPig As Double
                Dim GLCChick As Double
                Dim GLCEgg As Double
                Dim GLCMMotherInh As Double
                Dim GLCMMotherMulti As Double

                'cancer risks
                Dim GLCCancerInh As Double
                ' In Visual Basic, locals declared in a loop body without an initializer keep
                ' their previous iteration's value. A pathway's risk and dose are overwritten only
                ' when its flag is set, so they stay zero only if that flag is off for every row.
                Dim GLCCancerSoil As Double
                Dim GLCCancerDermal As Double
                Dim GLCCancerMMilk As Double
                Dim GLCCancerWater As Double
                Dim GLCCancerFish As Double
                Dim GLCCancerCrop As Double
                Dim GLCCancerBeef As Double
                Dim GLCCancerDairy As Double
                Dim GLCCancerPig As Double
                Dim GLCCancerChick As Double
                Dim GLCCancerEgg As Double
                ' This holds the plain sum of the twelve pathway risks as finally computed, and it
                ' is written as RISK_SUM.
                Dim GLCPollAdjUReceptor As Double

                Dim str1 As String
                Dim LifeStageRMP As String  'for sensitive life stage for inhalation

                'more initialization
                Dim j As Integer
                ' Both lists map a Double value to a pathway name. SortedList keeps keys in
                ' ascending order, so the last index holds the name of the largest value.
                Dim dictVol As System.Collections.SortedList
                Dim DriverOrderList As System.Collections.SortedList
                ' firstDrvConc and secondDrvConc hold the names of the top two pathways by risk.
                ' firstMMDriver and secondMMDriver hold the top two by mother's-milk dose.
                Dim firstDriver As String
                Dim firstDrvConc As String
                Dim secondDriver As String
                Dim secondDrvConc As String
                Dim firstMMDriver As String
                Dim secondMMDriver As String
                Dim n As Integer
                ' Each result structure exposes Cancer, the pathway's risk, and MMCancerDose, the
                ' value that feeds the mother's-milk calculation and the dose ranking. This first
                ' set holds the first-pass results.
                Dim InhGLC As InhRisk
                Dim SoilGLC As SoilRisk
                Dim DermGLC As DermalRisk
                Dim WaterGLC1 As WaterRisk
                Dim FishGLC1 As FishRisk
                Dim CropExpGLC As ExposedRisk
                Dim CropLeafyGLC As LeafyRisk
                Dim CropProtectedGLC As ProtectedRisk
                Dim CropRootGLC As RootRisk
                Dim BeefGLC As BeefRisk
                Dim DairyGLC As DairyRisk
                Dim PorkGLC As PorkRisk
                Dim PoultryGLC As PoultryRisk
                Dim EggGLC As EggsRisk
                Dim MMGLC As Double
                'mother's milk driver screening values
                Dim InhMMGLC As InhRisk
                Dim SoilMMGLC As SoilRisk
                Dim DermMMGLC As DermalRisk
                Dim WaterMMGLC As WaterRisk
                Dim FishMMGLC As FishRisk
                Dim CropExpMMGLC As ExposedRisk
                Dim CropLeafyMMGLC As LeafyRisk
                Dim CropProtectedMMGLC As ProtectedRisk
                Dim CropRootMMGLC As RootRisk
                Dim BeefMMGLC As BeefRisk
                Dim DairyMMGLC As DairyRisk
                Dim PorkMMGLC As PorkRisk
                Dim PoultryMMGLC As PoultryRisk
                Dim EggMMGLC As EggsRisk
                Dim MMScreenGLC As Double
                'temporary value setting, copies
                Dim InhGLC1 As InhRisk
                Dim SoilGLC1 As SoilRisk
                Dim DermGLC1 As DermalRisk
                Dim WaterGLC2 As WaterRisk
                Dim FishGLC2 As FishRisk
                Dim CropExpGLC1 As ExposedRisk
                Dim CropLeafyGLC1 As LeafyRisk
                Dim CropProtectedGLC1 As ProtectedRisk
                Dim CropRootGLC1 As RootRisk
                Dim BeefGLC1 As BeefRisk
                Dim DairyGLC1 As DairyRisk
                Dim PorkGLC1 As PorkRisk
                Dim PoultryGLC1 As PoultryRisk
                Dim EggGLC1 As EggsRisk
                ' These are per-pathway percentile strings, "Mean" or "HighEnd". intakePct drives
                ' each pathway's own risk and has an extra MMilk entry. MMIntakePct drives the
                ' dose each pathway feeds into the mother's-milk calculation.
                Dim intakePct As DIntakeP
                Dim MMIntakePct As MDIntakeP
                Dim MMotherGLC As Double

                ' Column 77 scales all four concentrations alike. For example, a field 5 of 2.5
                ' and a column value of 0.4 give GLCPollAdjUPremYrL1 = 1.0. A non-numeric cell in
                ' either place gives 0 through Val, which makes this scaled concentration zero for
                ' the row.
                GLCPollAdjUPremYrL1 = Val(currentRow(5)) * Val(rectArrayPol(inc + 2, 77))
                ' BDFeedGLC (field 7) feeds the beef and dairy calls. FishGLC (field 8) feeds the
                ' fish call. WaterGLC (field 9) feeds the household water call and the pig,
                ' chicken and egg calls.
                BDFeedGLC = Val(currentRow(7)) * Val(rectArrayPol(inc + 2, 77))
                FishGLC = Val(currentRow(8)) * Val(rectArrayPol(inc + 2, 77))
                WaterGLC = Val(currentRow(9)) * Val(rectArrayPol(inc + 2, 77))

                ' Derived starts from HighEnd, so its first pass, whose results rank the drivers,
                ' uses high-end intakes. A CalcMethod other than the three listed leaves
                ' IntakePercentile at whatever value it already held.
                Select Case CalcMethod
                    Case "HighEnd"
                        IntakePercentile = "HighEnd"
                    Case "Mean"
                        IntakePercentile = "Mean"
                    Case "Derived"
                        IntakePercentile = "HighEnd"
                End Select

                ' RMP maps to LongTerm24HR unless CalcMethod is HighEnd, which includes Mean.
                ' Unrecognised values also fall back to LongTerm24HR. The comparisons are exact,
                ' so the spellings, including SedentaryPassive8HR, must match DBRType1 as stored.
                ' LifeStageRMP is used only in the first inhalation pass.
                If DBRType1 = "RMP" And CalcMethod = "Derived" Then
                    ' Example: DBRType1 "RMP" with CalcMethod "Mean" matches neither of the first
                    ' two branches and reaches the final Else, giving LongTerm24HR.
                    LifeStageRMP = "LongTerm24HR"
                ElseIf DBRType1 = "RMP" And CalcMethod = "HighEnd" Then
                    LifeStageRMP = "RMP"
                ElseIf DBRType1 = "LongTerm24HR" Then
                    LifeStageRMP = "LongTerm24HR"
                ElseIf DBRType1 = "SedentaryPassive8HR" Then
                    LifeStageRMP = "SedentaryPassive8HR"
                ElseIf DBRType1 = "Light8HR" Then
                    LifeStageRMP = "Light8HR"
                ElseIf DBRType1 = "Moderate8HR" Then
                    LifeStageRMP = "Moderate8HR"
                Else
                    LifeStageRMP = "LongTerm24HR"
                End If

                'cancer calculations for each of the medium exposed
                If FlagInh Then
                    ' Inhalation alone takes column 3 of rectArrayPol and GLCAdjFactor, while
                    ' every other pathway takes column 4. Its MMCancerDose is stored twice: GLCInh
                    ' is used for the dose ranking, and GLCMMotherInh is the separate inhalation
                    ' input to MMotherCancerCalc.
                    InhGLC = InhalationCalc(FlagTier2, GLCPollAdjUPremYrL1, GLCAdjFactor, Val(rectArrayPol(inc + 2, 3)), RecType, CalcMethod, WorkerEF, LifeStageRMP, IntakePercentile, IntakePercentile, FlagFAH3rdTrito16, FlagFAH16to70)
                    GLCCancerInh = InhGLC.Cancer
                    GLCInh = InhGLC.MMCancerDose
                    GLCMMotherInh = InhGLC.MMCancerDose
                End If
                If FlagSoil Then
                    ' Soil takes the scaled air concentration plus SoilMixingRate, Deposition and
                    ' columns 74 and 75. Crop and animal calls reuse the same two columns.
                    SoilGLC = SoilCalc(FlagTier2, GLCPollAdjUPremYrL1, Val(rectArrayPol(inc + 2, 4)), RecType, CalcMethod, WorkerEF, SoilMixingRate, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(inc + 2, 74)), Val(rectArrayPol(inc + 2, 75)))
                    GLCCancerSoil = SoilGLC.Cancer
                    GLCSoil = SoilGLC.MMCancerDose
                End If

                If FlagDermal Then
                    ' Dermal, unlike the other pathways, takes no WorkerEF argument. It uses
                    ' column 78 and DermalClimate in place of column 75.
                    DermGLC = DermalCalc(FlagTier2, GLCPollAdjUPremYrL1, Val(rectArrayPol(inc + 2, 4)), RecType, CalcMethod, SoilMixingRate, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(inc + 2, 74)), Val(rectArrayPol(inc + 2, 78)), DermalClimate)
                    GLCCancerDermal = DermGLC.Cancer
                    GLCDerm = DermGLC.MMCancerDose
                End If
                If FlagWater Then
                    ' Water is driven by WaterGLC (field 9) rather than the air concentration,
                    ' together with the household water settings HWaterSA, HWaterVolume,
                    ' HWaterVolYear and HWaterFraction.
                    WaterGLC1 = WaterCalc(FlagTier2, WaterGLC, Val(rectArrayPol(inc + 2, 4)), RecType, CalcMethod, WorkerEF, Deposition, IntakePercentile, IntakePercentile, HWaterSA, HWaterVolume, HWaterVolYear, HWaterFraction)
                    GLCCancerWater = WaterGLC1.Cancer
                    GLCWater = WaterGLC1.MMCancerDose
                End If
                If FlagFish Then
                    ' Fish uses FishGLC (field 8), the fish-water settings and column 76.
                    FishGLC1 = FishCalc(FlagTier2, FishGLC, Val(rectArrayPol(inc + 2, 4)), RecType, CalcMethod, WorkerEF, Deposition, IntakePercentile, IntakePercentile, FWaterSA, FWaterVolume, FWaterVolYear, FWaterFraction, Val(rectArrayPol(inc + 2, 76)))
                    GLCCancerFish = FishGLC1.Cancer
                    GLCFish = FishGLC1.MMCancerDose
                End If
                If FlagCrop Then 'start of crop RISK ASSESMENT
                    ' The four crop calls differ only in their crop column (66 exposed, 65 leafy,
                    ' 68 root, 67 protected) and their H fraction. The literal 0.15 is passed to
                    ' every crop and animal calculator.
                    CropExpGLC = ExposedCalc(FlagTier2, GLCPollAdjUPremYrL1, Val(rectArrayPol(inc + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(inc + 2, 74)), Val(rectArrayPol(inc + 2, 75)), Val(rectArrayPol(inc + 2, 66)), HExposed)
                    CropLeafyGLC = LeafyCalc(FlagTier2, GLCPollAdjUPremYrL1, Val(rectArrayPol(inc + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(inc + 2, 74)), Val(rectArrayPol(inc + 2, 75)), Val(rectArrayPol(inc + 2, 65)), HLeafy)
                    CropRootGLC = RootCalc(FlagTier2, GLCPollAdjUPremYrL1, Val(rectArrayPol(inc + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(inc + 2, 74)), Val(rectArrayPol(inc + 2, 75)), Val(rectArrayPol(inc + 2, 68)), HRoot)
                    CropProtectedGLC = ProtectedCalc(FlagTier2, GLCPollAdjUPremYrL1, Val(rectArrayPol(inc + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(inc + 2, 74)), Val(rectArrayPol(inc + 2, 75)), Val(rectArrayPol(inc + 2, 67)), HProtected)
                    ' Crop is reported as one pathway by summing the four results. For example,
                    ' Cancer values of 1e-7, 2e-7, 0 and 5e-8 give GLCCancerCrop = 3.5e-7, and the
                    ' MMCancerDose values are summed the same way.
                    GLCCancerCrop = CropExpGLC.Cancer + CropLeafyGLC.Cancer + CropRootGLC.Cancer + CropProtectedGLC.Cancer
                    GLCCrop = CropExpGLC.MMCancerDose + CropLeafyGLC.MMCancerDose + CropRootGLC.MMCancerDose + CropProtectedGLC.MMCancerDose
                End If


                If FlagBeef Then
                    ' Beef passes BDFeedGLC for both concentration arguments and 0 for the
                    ' argument after BWaterFraction. Column 72 is used only by beef, and column 65
                    ' is shared with leafy crops.
                    BeefGLC = BeefCalc(FlagTier2, BDFeedGLC, BDFeedGLC, Val(rectArrayPol(inc + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(inc + 2, 74)), Val(rectArrayPol(inc + 2, 75)), BDWaterSA, BDWaterVolume, BDWaterVolYear, BWaterFraction, 0, BGrazingFraction, HBeef, Val(rectArrayPol(inc + 2, 65)), Val(rectArrayPol(inc + 2, 72)))
                    GLCCancerBeef = BeefGLC.Cancer
                    GLCBeef = BeefGLC.MMCancerDose
                End If
                If FlagDairy Then
                    ' Dairy mirrors the beef call but uses DWaterFraction, DGrazingFraction,
                    ' HDairy and column 69.
                    DairyGLC = DairyCalc(FlagTier2, BDFeedGLC, BDFeedGLC, Val(rectArrayPol(inc + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(inc + 2, 74)), Val(rectArrayPol(inc + 2, 75)), BDWaterSA, BDWaterVolume, BDWaterVolYear, DWaterFraction, 0, DGrazingFraction, HDairy, Val(rectArrayPol(inc + 2, 65)), Val(rectArrayPol(inc + 2, 69)))
                    GLCCancerDairy = DairyGLC.Cancer
                    GLCDairy = DairyGLC.MMCancerDose
                End If
                If FlagPig Then
                    ' Pig passes the scaled air concentration and WaterGLC rather than BDFeedGLC.
                    ' It adds column 73, the four crop columns 65 to 68, and the PF feed
                    ' fractions.
                    PorkGLC = PorkCalc(FlagTier2, GLCPollAdjUPremYrL1, WaterGLC, Val(rectArrayPol(inc + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(inc + 2, 74)), Val(rectArrayPol(inc + 2, 75)), PCWaterSA, PCWaterVolume, PCWaterVolYear, PWaterFraction, PFOnsiteFeed, PFGround, HPork, Val(rectArrayPol(inc + 2, 73)), Val(rectArrayPol(inc + 2, 65)), Val(rectArrayPol(inc + 2, 66)), Val(rectArrayPol(inc + 2, 67)), Val(rectArrayPol(inc + 2, 68)), PFLeafy, PFExposed, PFProtected, PFRoot)
                    GLCCancerPig = PorkGLC.Cancer
                    GLCPig = PorkGLC.MMCancerDose
                End If
                If FlagChicken Then
                    ' Chicken has the same shape as the pig call, using column 71 and the CF
                    ' fractions.
                    PoultryGLC = PoultryCalc(FlagTier2, GLCPollAdjUPremYrL1, WaterGLC, Val(rectArrayPol(inc + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(inc + 2, 74)), Val(rectArrayPol(inc + 2, 75)), PCWaterSA, PCWaterVolume, PCWaterVolYear, CWaterFraction, CFOnsiteFeed, CFGround, HPoultry, Val(rectArrayPol(inc + 2, 71)), Val(rectArrayPol(inc + 2, 65)), Val(rectArrayPol(inc + 2, 66)), Val(rectArrayPol(inc + 2, 67)), Val(rectArrayPol(inc + 2, 68)), CFLeafy, CFExposed, CFProtected, CFRoot)
                    GLCCancerChick = PoultryGLC.Cancer
                    GLCChick = PoultryGLC.MMCancerDose
                End If
                If FlagEgg Then
                    ' Eggs has the same shape again, using column 70 and the EF fractions.
                    EggGLC = EggsCalc(FlagTier2, GLCPollAdjUPremYrL1, WaterGLC, Val(rectArrayPol(inc + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(inc + 2, 74)), Val(rectArrayPol(inc + 2, 75)), PCWaterSA, PCWaterVolume, PCWaterVolYear, EWaterFraction, EFOnsiteFeed, EFGround, HEggs, Val(rectArrayPol(inc + 2, 70)), Val(rectArrayPol(inc + 2, 65)), Val(rectArrayPol(inc + 2, 66)), Val(rectArrayPol(inc + 2, 67)), Val(rectArrayPol(inc + 2, 68)), EFLeafy, EFExposed, EFProtected, EFRoot)
                    GLCCancerEgg = EggGLC.Cancer
                    GLCEgg = EggGLC.MMCancerDose
                End If


                'mmother

                If FlagMMother Then
                    ' Total all multimedia doses
                    GLCMMotherMulti = GLCSoil + GLCDerm + GLCWater + GLCFish + GLCCrop + GLCBeef + GLCDairy + GLCPig + GLCChick + GLCEgg

                    ' calculate mmother risk
                    MMGLC = MMother.MMotherCancerCalc(FlagTier2, Val(rectArrayPol(inc + 2, 4)), CalcMethod, IntakePercentile, Val(rectArrayPol(inc + 2, 94)), Val(rectArrayPol(inc + 2, 95)), GLCMMotherInh, GLCMMotherMulti)
                    ' MMotherCancerCalc receives the inhalation dose separately from
                    ' GLCMMotherMulti, the sum of the ten other pathway doses, together with
                    ' columns 94 and 95. Its result is the MMILK risk.
                    GLCCancerMMilk = MMGLC
                End If

                ' Derived runs two extra stages. A screening stage sets HighEnd mother's-milk
                ' percentiles for the top two dose pathways. A final pass then uses HighEnd for
                ' the top two risk pathways and passes the screening percentiles as each pathway's
                ' mother's-milk percentile.
                If CalcMethod = "Derived" Then
                    ' Create sorted list for doses
                    dictVol = New SortedList
                    DriverOrderList = New SortedList
                    firstDrvConc = ""
                    secondDrvConc = ""
                    firstMMDriver = ""
                    secondMMDriver = ""

                    ' Populate sorted list of doses
                    ' MMother
                    If FlagMMother And GLCCancerMMilk <> 0 Then
                        ' Screening runs only when mother's milk is enabled and its first-pass
                        ' risk is nonzero. Only nonzero doses are added, so a pathway with zero
                        ' dose can never be a driver. SortedList.Add throws ArgumentException on
                        ' an existing key, so two pathways with exactly equal nonzero doses raise
                        ' an exception out of this method.
                        If GLCInh <> 0 Then
                            DriverOrderList.Add(GLCInh, "INHALATION")
                        End If

                        If GLCSoil <> 0 Then
                            DriverOrderList.Add(GLCSoil, "SOIL")
                        End If

                        If GLCDerm <> 0 Then
                            DriverOrderList.Add(GLCDerm, "DERMAL")
                        End If

                        If GLCWater <> 0 Then
                            DriverOrderList.Add(GLCWater, "WATER")
                        End If

                        If GLCFish <> 0 Then
                            DriverOrderList.Add(GLCFish, "FISH")
                        End If

                        If GLCCrop <> 0 Then
                            DriverOrderList.Add(GLCCrop, "CROP")
                        End If

                        If GLCBeef <> 0 Then
                            DriverOrderList.Add(GLCBeef, "BEEF")
                        End If

                        If GLCDairy <> 0 Then
                            DriverOrderList.Add(GLCDairy, "DAIRY")
                        End If

                        If GLCPig <> 0 Then
                            DriverOrderList.Add(GLCPig, "PIG")
                        End If

                        If GLCChick <> 0 Then
                            DriverOrderList.Add(GLCChick, "CHICKEN")
                        End If

                        If GLCEgg <> 0 Then
                            DriverOrderList.Add(GLCEgg, "EGG")
                        End If

                        ' Find key of max dose
                        n = DriverOrderList.Keys.Count
                        ' Keys ascend, so index n - 1 names the largest dose and n - 2 the second
                        ' largest. With a single entry only the first driver is set. Example: SOIL
                        ' 4e-3, CROP 9e-3 and INHALATION 1e-3 give n = 3, with firstMMDriver CROP
                        ' and secondMMDriver SOIL.
                        If n <> 0 Then
                            firstMMDriver = DriverOrderList.GetByIndex(n - 1).ToString
                        End If

                        If n > 1 Then
                            secondMMDriver = DriverOrderList.GetByIndex(n - 2).ToString
                        End If

                        ' Set values for inhalation, soil, dermal, water, fish
                        MMIntakePct.Inh = "Mean"
                        MMIntakePct.Soil = "Mean"
                        MMIntakePct.Derm = "Mean"
                        MMIntakePct.Water = "Mean"
                        MMIntakePct.Fish = "Mean"
                        MMIntakePct.Crop = "Mean"
                        MMIntakePct.Beef = "Mean"
                        MMIntakePct.Dairy = "Mean"
                        MMIntakePct.Pig = "Mean"
                        MMIntakePct.Chick = "Mean"
                        MMIntakePct.Egg = "Mean"

                        ' Inhalation
                        If firstMMDriver = "INHALATION" Or secondMMDriver = "INHALATION" Then
                            MMIntakePct.Inh = "HighEnd"
                        End If

                        ' Soil
                        If firstMMDriver = "SOIL" Or secondMMDriver = "SOIL" Then
                            MMIntakePct.Soil = "HighEnd"
                        End If

                        ' Dermal
                        If firstMMDriver = "DERMAL" Or secondMMDriver = "DERMAL" Then
                            MMIntakePct.Derm = "HighEnd"
                        End If

                        ' Water
                        If firstMMDriver = "WATER" Or secondMMDriver = "WATER" Then
                            MMIntakePct.Water = "HighEnd"
                        End If

                        ' Fish
                        If firstMMDriver = "FISH" Or secondMMDriver = "FISH" Then
                            MMIntakePct.Fish = "HighEnd"
                        End If

                        ' Crop
                        If firstMMDriver = "CROP" Or secondMMDriver = "CROP" Then
                            ' CROP stands for all four crop types together, so MMIntakePct.Crop is
                            ' applied to each of the four crop calls.
                            MMIntakePct.Crop = "HighEnd"
                        End If

                        'Beef
                        If firstMMDriver = "BEEF" Or secondMMDriver = "BEEF" Then
                            MMIntakePct.Beef = "HighEnd"
                        End If

                        'Dairy
                        If firstMMDriver = "DAIRY" Or secondMMDriver = "DAIRY" Then
                            MMIntakePct.Dairy = "HighEnd"
                        End If

                        'Pig
                        If firstMMDriver = "PIG" Or secondMMDriver = "PIG" Then
                            MMIntakePct.Pig = "HighEnd"
                        End If

                        'Chicken
                        If firstMMDriver = "CHICKEN" Or secondMMDriver = "CHICKEN" Then
                            MMIntakePct.Chick = "HighEnd"
                        End If

                        'Egg
                        If firstMMDriver = "EGG" Or secondMMDriver = "EGG" Then
                            MMIntakePct.Egg = "HighEnd"
                        End If

                        ' MMother driver screening

                        'calculate intake for inhalation
                        If FlagInh Then
                            ' The screening pass passes DBRType1 itself as the life-stage
                            ' argument, not LifeStageRMP. It keeps IntakePercentile as the first
                            ' percentile, so only the mother's-milk dose side changes.
                            InhMMGLC = InhalationCalc(FlagTier2, GLCPollAdjUPremYrL1, GLCAdjFactor, Val(rectArrayPol(inc + 2, 3)), RecType, CalcMethod, WorkerEF, DBRType1, IntakePercentile, MMIntakePct.Inh, FlagFAH3rdTrito16, FlagFAH16to70)
                            GLCMMotherInh = InhMMGLC.MMCancerDose
                        End If


                        'calculate intake for soil
                        If FlagSoil Then
                            SoilMMGLC = SoilCalc(FlagTier2, GLCPollAdjUPremYrL1, Val(rectArrayPol(inc + 2, 4)), RecType, CalcMethod, WorkerEF, SoilMixingRate, Deposition, IntakePercentile, MMIntakePct.Soil, Val(rectArrayPol(inc + 2, 74)), Val(rectArrayPol(inc + 2, 75)))
                            ' Each screening result overwrites the matching dose variable, so the
                            ' doses summed below reflect the driver percentiles. The pathway risk
                            ' variables keep their first-pass values through this stage.
                            GLCSoil = SoilMMGLC.MMCancerDose
                        End If

                        'calculate intake for dermal
                        If FlagDermal Then
                            DermMMGLC = DermalCalc(FlagTier2, GLCPollAdjUPremYrL1, Val(rectArrayPol(inc + 2, 4)), RecType, CalcMethod, SoilMixingRate, Deposition, IntakePercentile, MMIntakePct.Derm, Val(rectArrayPol(inc + 2, 74)), Val(rectArrayPol(inc + 2, 78)), DermalClimate)
                            GLCDerm = DermMMGLC.MMCancerDose
                        End If


                        'calculate intake for water
                        If FlagWater Then
                            WaterMMGLC = WaterCalc(FlagTier2, WaterGLC, Val(rectArrayPol(inc + 2, 4)), RecType, CalcMethod, WorkerEF, Deposition, IntakePercentile, MMIntakePct.Water, HWaterSA, HWaterVolume, HWaterVolYear, HWaterFraction)
                            GLCWater = WaterMMGLC.MMCancerDose
                        End If

                        'calculate intake for fish
                        If FlagFish Then
                            FishMMGLC = FishCalc(FlagTier2, FishGLC, Val(rectArrayPol(inc + 2, 4)), RecType, CalcMethod, WorkerEF, Deposition, IntakePercentile, MMIntakePct.Fish, FWaterSA, FWaterVolume, FWaterVolYear, FWaterFraction, Val(rectArrayPol(inc + 2, 76)))
                            GLCFish = FishMMGLC.MMCancerDose
                        End If

                        'calculate intake for crop
                        If FlagCrop Then

                            CropExpMMGLC = ExposedCalc(FlagTier2, GLCPollAdjUPremYrL1, Val(rectArrayPol(inc + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, MMIntakePct.Crop, Val(rectArrayPol(inc + 2, 74)), Val(rectArrayPol(inc + 2, 75)), Val(rectArrayPol(inc + 2, 66)), HExposed)
                            CropLeafyMMGLC = LeafyCalc(FlagTier2, GLCPollAdjUPremYrL1, Val(rectArrayPol(inc + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, MMIntakePct.Crop, Val(rectArrayPol(inc + 2, 74)), Val(rectArrayPol(inc + 2, 75)), Val(rectArrayPol(inc + 2, 65)), HLeafy)
                            CropRootMMGLC = RootCalc(FlagTier2, GLCPollAdjUPremYrL1, Val(rectArrayPol(inc + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, MMIntakePct.Crop, Val(rectArrayPol(inc + 2, 74)), Val(rectArrayPol(inc + 2, 75)), Val(rectArrayPol(inc + 2, 68)), HRoot)
                            CropProtectedMMGLC = ProtectedCalc(FlagTier2, GLCPollAdjUPremYrL1, Val(rectArrayPol(inc + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, MMIntakePct.Crop, Val(rectArrayPol(inc + 2, 74)), Val(rectArrayPol(inc + 2, 75)), Val(rectArrayPol(inc + 2, 67)), HProtected)

                            ' The crop dose is again the sum of the four crop types, now at
                            ' MMIntakePct.Crop.
                            GLCCrop = CropExpMMGLC.MMCancerDose + CropLeafyMMGLC.MMCancerDose + CropRootMMGLC.MMCancerDose + CropProtectedMMGLC.MMCancerDose
                        End If

                        'calculate intake for beef

                        If FlagBeef Then

                            ' Beef repeats its first-pass arguments, with MMIntakePct.Beef as the
                            ' only change.
                            BeefMMGLC = BeefCalc(FlagTier2, BDFeedGLC, BDFeedGLC, Val(rectArrayPol(inc + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, MMIntakePct.Beef, Val(rectArrayPol(inc + 2, 74)), Val(rectArrayPol(inc + 2, 75)), BDWaterSA, BDWaterVolume, BDWaterVolYear, BWaterFraction, 0, BGrazingFraction, HBeef, Val(rectArrayPol(inc + 2, 65)), Val(rectArrayPol(inc + 2, 72)))
                            GLCBeef = BeefMMGLC.MMCancerDose
                        End If

                        'calculate intake for dairy
                        If FlagDairy Then
                            DairyMMGLC = DairyCalc(FlagTier2, BDFeedGLC, BDFeedGLC, Val(rectArrayPol(inc + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, MMIntakePct.Dairy, Val(rectArrayPol(inc + 2, 74)), Val(rectArrayPol(inc + 2, 75)), BDWaterSA, BDWaterVolume, BDWaterVolYear, DWaterFraction, 0, DGrazingFraction, HDairy, Val(rectArrayPol(inc + 2, 65)), Val(rectArrayPol(inc + 2, 69)))
                            GLCDairy = DairyMMGLC.MMCancerDose
                        End If

                        'calculate intake for pork
                        If FlagPig Then
                            PorkMMGLC = PorkCalc(FlagTier2, GLCPollAdjUPremYrL1, WaterGLC, Val(rectArrayPol(inc + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, MMIntakePct.Pig, Val(rectArrayPol(inc + 2, 74)), Val(rectArrayPol(inc + 2, 75)), PCWaterSA, PCWaterVolume, PCWaterVolYear, PWaterFraction, PFOnsiteFeed, PFGround, HPork, Val(rectArrayPol(inc + 2, 73)), Val(rectArrayPol(inc + 2, 65)), Val(rectArrayPol(inc + 2, 66)), Val(rectArrayPol(inc + 2, 67)), Val(rectArrayPol(inc + 2, 68)), PFLeafy, PFExposed, PFProtected, PFRoot)
                            GLCPig = PorkMMGLC.MMCancerDose
                        End If

                        'calculate intake for chicken
                        If FlagChicken Then
                            PoultryMMGLC = PoultryCalc(FlagTier2, GLCPollAdjUPremYrL1, WaterGLC, Val(rectArrayPol(inc + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, MMIntakePct.Chick, Val(rectArrayPol(inc + 2, 74)), Val(rectArrayPol(inc + 2, 75)), PCWaterSA, PCWaterVolume, PCWaterVolYear, CWaterFraction, CFOnsiteFeed, CFGround, HPoultry, Val(rectArrayPol(inc + 2, 71)), Val(rectArrayPol(inc + 2, 65)), Val(rectArrayPol(inc + 2, 66)), Val(rectArrayPol(inc + 2, 67)), Val(rectArrayPol(inc + 2, 68)), CFLeafy, CFExposed, CFProtected, CFRoot)
                            GLCChick = PoultryMMGLC.MMCancerDose
                        End If

                        'calculate intake for eggs
                        If FlagEgg Then
                            EggMMGLC = EggsCalc(FlagTier2, GLCPollAdjUPremYrL1, WaterGLC, Val(rectArrayPol(inc + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, MMIntakePct.Egg, Val(rectArrayPol(inc + 2, 74)), Val(rectArrayPol(inc + 2, 75)), PCWaterSA, PCWaterVolume, PCWaterVolYear, EWaterFraction, EFOnsiteFeed, EFGround, HEggs, Val(rectArrayPol(inc + 2, 70)), Val(rectArrayPol(inc + 2, 65)), Val(rectArrayPol(inc + 2, 66)), Val(rectArrayPol(inc + 2, 67)), Val(rectArrayPol(inc + 2, 68)), EFLeafy, EFExposed, EFProtected, EFRoot)
                            GLCEgg = EggMMGLC.MMCancerDose
                        End If

                        'mmother:  we recalculate for derived
                        If FlagMMother Then
                            ' Total all multimedia doses
                            GLCMMotherMulti = GLCSoil + GLCDerm + GLCWater + GLCFish + GLCCrop + GLCBeef + GLCDairy + GLCPig + GLCChick + GLCEgg

                            ' calculate mmother risk
                            MMScreenGLC = MMother.MMotherCancerCalc(FlagTier2, Val(rectArrayPol(inc + 2, 4)), CalcMethod, IntakePercentile, Val(rectArrayPol(inc + 2, 94)), Val(rectArrayPol(inc + 2, 95)), GLCMMotherInh, GLCMMotherMulti)
                            ' GLCCancerMMilk is replaced by the screened value, which is still
                            ' computed at IntakePercentile. This new value, not the first-pass
                            ' one, competes in the risk ranking below.
                            GLCCancerMMilk = MMScreenGLC
                        End If
                    Else
                        ' If MMILK risk is zero, set all percentiles to mean
                        MMIntakePct.Inh = "Mean"
                        MMIntakePct.Soil = "Mean"
                        MMIntakePct.Derm = "Mean"
                        MMIntakePct.Water = "Mean"
                        MMIntakePct.Fish = "Mean"
                        MMIntakePct.Crop = "Mean"
                        MMIntakePct.Beef = "Mean"
                        MMIntakePct.Dairy = "Mean"
                        MMIntakePct.Pig = "Mean"
                        MMIntakePct.Chick = "Mean"
                        MMIntakePct.Egg = "Mean"
                    End If

                    ' Everything else (Setup for all exposed)

                    ' Populate sorted list of risks
                    If GLCCancerInh <> 0 Then
                        ' The risk ranking includes MMILK as a candidate, which the dose ranking
                        ' does not, and it skips zero risks. The duplicate-key exception applies
                        ' here too if two risks are exactly equal.
                        dictVol.Add(GLCCancerInh, "INHALATION")
                    End If

                    If GLCCancerSoil <> 0 Then
                        dictVol.Add(GLCCancerSoil, "SOIL")
                    End If

                    If GLCCancerDermal <> 0 Then
                        dictVol.Add(GLCCancerDermal, "DERMAL")
                    End If

                    If GLCCancerMMilk <> 0 Then
                        dictVol.Add(GLCCancerMMilk, "MMILK")
                    End If

                    If GLCCancerWater <> 0 Then
                        dictVol.Add(GLCCancerWater, "WATER")
                    End If

                    If GLCCancerFish <> 0 Then
                        dictVol.Add(GLCCancerFish, "FISH")
                    End If

                    If GLCCancerCrop <> 0 Then
                        dictVol.Add(GLCCancerCrop, "CROP")
                    End If

                    If GLCCancerBeef <> 0 Then
                        dictVol.Add(GLCCancerBeef, "BEEF")
                    End If

                    If GLCCancerDairy <> 0 Then
                        dictVol.Add(GLCCancerDairy, "DAIRY")
                    End If

                    If GLCCancerPig <> 0 Then
                        dictVol.Add(GLCCancerPig, "PIG")
                    End If

                    If GLCCancerChick <> 0 Then
                        dictVol.Add(GLCCancerChick, "CHICKEN")
                    End If

                    If GLCCancerEgg <> 0 Then
                        dictVol.Add(GLCCancerEgg, "EGG")
                    End If

                    ' Find pathways with the highest risk
                    j = dictVol.Keys.Count
                    ' Example: INHALATION 2e-6, SOIL 5e-7, MMILK 1e-6 and CROP 3e-6 sort as SOIL,
                    ' MMILK, INHALATION, CROP. With j = 4, firstDrvConc is CROP and secondDrvConc
                    ' is INHALATION. With no nonzero risks both names stay empty and every
                    ' percentile below stays Mean.
                    If j <> 0 Then
                        firstDrvConc = dictVol.GetByIndex(j - 1).ToString
                    End If

                    If j > 1 Then
                        secondDrvConc = dictVol.GetByIndex(j - 2).ToString
                    End If

                    ' These names fill the 1ST_DRIVER and 2ND_DRIVER columns. They come from the
                    ' ranking made before the final pass, so the reported drivers do not change
                    ' even if the final risks come out in a different order.
                    firstDriver = firstDrvConc
                    secondDriver = secondDrvConc

                    ' Set default percentiles
                    intakePct.Inh = "Mean"
                    intakePct.Soil = "Mean"
                    intakePct.Derm = "Mean"
                    intakePct.Water = "Mean"
                    intakePct.Fish = "Mean"
                    intakePct.Crop = "Mean"
                    intakePct.Beef = "Mean"
                    intakePct.Dairy = "Mean"
                    intakePct.Pig = "Mean"
                    intakePct.Chick = "Mean"
                    intakePct.Egg = "Mean"
                    intakePct.MMilk = "Mean"

                    ' Inhalation
                    If firstDrvConc = "INHALATION" Or secondDrvConc = "INHALATION" Then
                        intakePct.Inh = "HighEnd"
                    End If

                    ' Soil
                    If firstDrvConc = "SOIL" Or secondDrvConc = "SOIL" Then
                        intakePct.Soil = "HighEnd"
                    End If

                    ' Dermal
                    If firstDrvConc = "DERMAL" Or secondDrvConc = "DERMAL" Then
                        intakePct.Derm = "HighEnd"
                    End If

                    ' Water
                    If firstDrvConc = "WATER" Or secondDrvConc = "WATER" Then
                        intakePct.Water = "HighEnd"
                    End If

                    ' Fish
                    If firstDrvConc = "FISH" Or secondDrvConc = "FISH" Then
                        intakePct.Fish = "HighEnd"
                    End If

                    ' Crop
                    If firstDrvConc = "CROP" Or secondDrvConc = "CROP" Then
                        intakePct.Crop = "HighEnd"
                    End If

                    'Beef
                    If firstDrvConc = "BEEF" Or secondDrvConc = "BEEF" Then
                        intakePct.Beef = "HighEnd"
                    End If

                    'Dairy
                    If firstDrvConc = "DAIRY" Or secondDrvConc = "DAIRY" Then
                        intakePct.Dairy = "HighEnd"
                    End If

                    'Pig
                    If firstDrvConc = "PIG" Or secondDrvConc = "PIG" Then
                        intakePct.Pig = "HighEnd"
                    End If

                    'Chicken
                    If firstDrvConc = "CHICKEN" Or secondDrvConc = "CHICKEN" Then
                        intakePct.Chick = "HighEnd"
                    End If

                    'Egg
                    If firstDrvConc = "EGG" Or secondDrvConc = "EGG" Then
                        intakePct.Egg = "HighEnd"
                    End If

                    'MMILK
                    If firstDrvConc = "MMILK" Or secondDrvConc = "MMILK" Then
                        ' MMilk becomes HighEnd only when mother's milk was itself a top-two risk.
                        ' This affects only the final MMotherCancerCalc call.
                        intakePct.MMilk = "HighEnd"
                    End If

                    If FlagInh Then
                        ' In the final pass each pathway passes its intakePct value as the first
                        ' percentile and its MMIntakePct value as the second, and the new Cancer
                        ' and MMCancerDose replace the earlier values. Inhalation again uses
                        ' DBRType1, so with DBRType1 "RMP" this pass uses RMP where the first pass
                        ' used LongTerm24HR.
                        InhGLC1 = InhalationCalc(FlagTier2, GLCPollAdjUPremYrL1, GLCAdjFactor, Val(rectArrayPol(inc + 2, 3)), RecType, CalcMethod, WorkerEF, DBRType1, intakePct.Inh, MMIntakePct.Inh, FlagFAH3rdTrito16, FlagFAH16to70)
                        GLCCancerInh = InhGLC1.Cancer
                        GLCInh = InhGLC1.MMCancerDose
                        GLCMMotherInh = InhGLC1.MMCancerDose
                    End If

                    If FlagSoil Then
                        ' Soil risk is now calculated at intakePct.Soil, and its dose at the
                        ' screening MMIntakePct.Soil.
                        SoilGLC1 = SoilCalc(FlagTier2, GLCPollAdjUPremYrL1, Val(rectArrayPol(inc + 2, 4)), RecType, CalcMethod, Val(WorkerEF), Val(SoilMixingRate), Val(Deposition), intakePct.Soil, MMIntakePct.Soil, Val(rectArrayPol(inc + 2, 74)), Val(rectArrayPol(inc + 2, 75)))
                        GLCCancerSoil = SoilGLC1.Cancer
                        GLCSoil = SoilGLC1.MMCancerDose
                    End If

                    If FlagDermal Then
                        DermGLC1 = DermalCalc(FlagTier2, GLCPollAdjUPremYrL1, Val(rectArrayPol(inc + 2, 4)), RecType, CalcMethod, SoilMixingRate, Deposition, intakePct.Derm, MMIntakePct.Derm, Val(rectArrayPol(inc + 2, 74)), Val(rectArrayPol(inc + 2, 78)), DermalClimate)
                        GLCCancerDermal = DermGLC1.Cancer
                        GLCDerm = DermGLC1.MMCancerDose
                    End If

                    If FlagWater Then
                        WaterGLC2 = WaterCalc(FlagTier2, WaterGLC, Val(rectArrayPol(inc + 2, 4)), RecType, CalcMethod, WorkerEF, Deposition, intakePct.Water, MMIntakePct.Water, HWaterSA, HWaterVolume, HWaterVolYear, HWaterFraction)
                        GLCCancerWater = WaterGLC2.Cancer
                        GLCWater = WaterGLC2.MMCancerDose
                    End If

                    If FlagFish Then
                        FishGLC2 = FishCalc(FlagTier2, FishGLC, Val(rectArrayPol(inc + 2, 4)), RecType, CalcMethod, WorkerEF, Deposition, intakePct.Fish, MMIntakePct.Fish, FWaterSA, FWaterVolume, FWaterVolYear, FWaterFraction, Val(rectArrayPol(inc + 2, 76)))
                        GLCCancerFish = FishGLC2.Cancer
                        GLCFish = FishGLC2.MMCancerDose
                    End If

                    If FlagCrop Then 'start of crop RISK ASSESMENT

                        ' Crop results
                        CropExpGLC1 = ExposedCalc(FlagTier2, GLCPollAdjUPremYrL1, Val(rectArrayPol(inc + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, intakePct.Crop, MMIntakePct.Crop, Val(rectArrayPol(inc + 2, 74)), Val(rectArrayPol(inc + 2, 75)), Val(rectArrayPol(inc + 2, 66)), HExposed)
                        CropLeafyGLC1 = LeafyCalc(FlagTier2, GLCPollAdjUPremYrL1, Val(rectArrayPol(inc + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, intakePct.Crop, MMIntakePct.Crop, Val(rectArrayPol(inc + 2, 74)), Val(rectArrayPol(inc + 2, 75)), Val(rectArrayPol(inc + 2, 65)), HLeafy)
                        CropRootGLC1 = RootCalc(FlagTier2, GLCPollAdjUPremYrL1, Val(rectArrayPol(inc + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, intakePct.Crop, MMIntakePct.Crop, Val(rectArrayPol(inc + 2, 74)), Val(rectArrayPol(inc + 2, 75)), Val(rectArrayPol(inc + 2, 68)), HRoot)
                        CropProtectedGLC1 = ProtectedCalc(FlagTier2, GLCPollAdjUPremYrL1, Val(rectArrayPol(inc + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, intakePct.Crop, MMIntakePct.Crop, Val(rectArrayPol(inc + 2, 74)), Val(rectArrayPol(inc + 2, 75)), Val(rectArrayPol(inc + 2, 67)), HProtected)

                        ' The final crop risk and dose are summed across the four crop types, as
                        ' in the first pass.
                        GLCCancerCrop = CropExpGLC1.Cancer + CropLeafyGLC1.Cancer + CropRootGLC1.Cancer + CropProtectedGLC1.Cancer
                        GLCCrop = CropExpGLC1.MMCancerDose + CropLeafyGLC1.MMCancerDose + CropRootGLC1.MMCancerDose + CropProtectedGLC1.MMCancerDose
                    End If

                    ' Beef results

                    If FlagBeef Then
                        ' Beef repeats its first-pass arguments with the final percentile pair.
                        BeefGLC1 = BeefCalc(FlagTier2, BDFeedGLC, BDFeedGLC, Val(rectArrayPol(inc + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, intakePct.Beef, MMIntakePct.Beef, Val(rectArrayPol(inc + 2, 74)), Val(rectArrayPol(inc + 2, 75)), BDWaterSA, BDWaterVolume, BDWaterVolYear, BWaterFraction, 0, BGrazingFraction, HBeef, Val(rectArrayPol(inc + 2, 65)), Val(rectArrayPol(inc + 2, 72)))
                        GLCCancerBeef = BeefGLC1.Cancer
                        GLCBeef = BeefGLC1.MMCancerDose
                    End If

                    'calculate intake for dairy
                    If FlagDairy Then
                        DairyGLC1 = DairyCalc(FlagTier2, BDFeedGLC, BDFeedGLC, Val(rectArrayPol(inc + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, intakePct.Dairy, MMIntakePct.Dairy, Val(rectArrayPol(inc + 2, 74)), Val(rectArrayPol(inc + 2, 75)), BDWaterSA, BDWaterVolume, BDWaterVolYear, DWaterFraction, 0, DGrazingFraction, HDairy, Val(rectArrayPol(inc + 2, 65)), Val(rectArrayPol(inc + 2, 69)))
                        GLCCancerDairy = DairyGLC1.Cancer
                        GLCDairy = DairyGLC1.MMCancerDose
                    End If

                    'calculate intake for pork
                    If FlagPig Then
                        PorkGLC1 = PorkCalc(FlagTier2, GLCPollAdjUPremYrL1, WaterGLC, Val(rectArrayPol(inc + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, intakePct.Pig, MMIntakePct.Pig, Val(rectArrayPol(inc + 2, 74)), Val(rectArrayPol(inc + 2, 75)), PCWaterSA, PCWaterVolume, PCWaterVolYear, PWaterFraction, PFOnsiteFeed, PFGround, HPork, Val(rectArrayPol(inc + 2, 73)), Val(rectArrayPol(inc + 2, 65)), Val(rectArrayPol(inc + 2, 66)), Val(rectArrayPol(inc + 2, 67)), Val(rectArrayPol(inc + 2, 68)), PFLeafy, PFExposed, PFProtected, PFRoot)
                        GLCCancerPig = PorkGLC1.Cancer
                        GLCPig = PorkGLC1.MMCancerDose
                    End If

                    'calculate intake for chicken
                    If FlagChicken Then
                        PoultryGLC1 = PoultryCalc(FlagTier2, GLCPollAdjUPremYrL1, WaterGLC, Val(rectArrayPol(inc + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, intakePct.Chick, MMIntakePct.Chick, Val(rectArrayPol(inc + 2, 74)), Val(rectArrayPol(inc + 2, 75)), PCWaterSA, PCWaterVolume, PCWaterVolYear, CWaterFraction, CFOnsiteFeed, CFGround, HPoultry, Val(rectArrayPol(inc + 2, 71)), Val(rectArrayPol(inc + 2, 65)), Val(rectArrayPol(inc + 2, 66)), Val(rectArrayPol(inc + 2, 67)), Val(rectArrayPol(inc + 2, 68)), CFLeafy, CFExposed, CFProtected, CFRoot)
                        GLCCancerChick = PoultryGLC1.Cancer
                        GLCChick = PoultryGLC1.MMCancerDose
                    End If

                    'calculate intake for eggs
                    If FlagEgg Then
                        EggGLC1 = EggsCalc(FlagTier2, GLCPollAdjUPremYrL1, WaterGLC, Val(rectArrayPol(inc + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, intakePct.Egg, MMIntakePct.Egg, Val(rectArrayPol(inc + 2, 74)), Val(rectArrayPol(inc + 2, 75)), PCWaterSA, PCWaterVolume, PCWaterVolYear, EWaterFraction, EFOnsiteFeed, EFGround, HEggs, Val(rectArrayPol(inc + 2, 70)), Val(rectArrayPol(inc + 2, 65)), Val(rectArrayPol(inc + 2, 66)), Val(rectArrayPol(inc + 2, 67)), Val(rectArrayPol(inc + 2, 68)), EFLeafy, EFExposed, EFProtected, EFRoot)
                        GLCCancerEgg = EggGLC1.Cancer
                        GLCEgg = EggGLC1.MMCancerDose
                    End If

                    'mmother:  we recalculate for derived
                    If FlagMMother Then
                        ' Total all multimedia doses
                        GLCMMotherMulti = GLCSoil + GLCDerm + GLCWater + GLCFish + GLCCrop + GLCBeef + GLCDairy + GLCPig + GLCChick + GLCEgg

                        ' calculate mmother risk
                        MMotherGLC = MMother.MMotherCancerCalc(FlagTier2, Val(rectArrayPol(inc + 2, 4)), CalcMethod, intakePct.MMilk, Val(rectArrayPol(inc + 2, 94)), Val(rectArrayPol(inc + 2, 95)), GLCMMotherInh, GLCMMotherMulti)
                        ' The final MMILK risk uses intakePct.MMilk and the doses just refreshed
                        ' by this pass, so it reflects both the risk drivers and the mother's-milk
                        ' drivers.
                        GLCCancerMMilk = MMotherGLC
                    End If

                Else 'Conc Based
                    ' No driver pathways for the concentration based method
                    firstDriver = "NA"
                    secondDriver = "NA"
                End If

                ' Assign exposure name
                If DBRType1 = "RMP" Then
                    ' For RMP the SCENARIO text always says RMP, whatever CalcMethod is. Otherwise
                    ' CalcMethod is embedded. For example, ExposureD "30" with CalcMethod
                    ' "Derived" gives 30YrCancerDerived, followed by ScenarioInfo, ScenarioFAH and
                    ' ScenarioUD.
                    str1 = ExposureD & "YrCancerRMP" & ScenarioInfo & ScenarioFAH & ScenarioUD
                Else
                    str1 = ExposureD & "YrCancer" & CalcMethod & ScenarioInfo & ScenarioFAH & ScenarioUD
                End If

                ' Sum cancer risks over all pathways
                GLCPollAdjUReceptor = GLCCancerInh + GLCCancerSoil + GLCCancerDermal + GLCCancerMMilk + GLCCancerFish + GLCCancerWater + GLCCancerBeef + GLCCancerDairy + GLCCancerCrop + GLCCancerPig + GLCCancerChick + GLCCancerEgg

                'build the output row
                row2 = row2 & Format(GLCPollAdjUReceptor, "0.0###e+00").ToString & delimiter & str1 & delimiter & "*" & delimiter & Format(GLCCancerInh, "0.0###e+00").ToString & delimiter & Format(GLCCancerSoil, "0.0###e+00").ToString & delimiter & Format(GLCCancerDermal, "0.0###e+00").ToString & delimiter & Format(GLCCancerMMilk, "0.0###e+00").ToString & delimiter & Format(GLCCancerWater, "0.0###e+00").ToString & delimiter & Format(GLCCancerFish, "0.0###e+00").ToString & delimiter & Format(GLCCancerCrop, "0.0###e+00").ToString & delimiter & Format(GLCCancerBeef, "0.0###e+00").ToString & delimiter & Format(GLCCancerDairy, "0.0###e+00").ToString & delimiter & Format(GLCCancerPig, "0.0###e+00").ToString & delimiter & Format(GLCCancerChick, "0.0###e+00").ToString & delimiter & Format(GLCCancerEgg, "0.0###e+00").ToString & delimiter & firstDriver & delimiter & secondDriver & delimiter & Format(BDFeedGLC, "0.0###e+00").ToString & delimiter & Format(FishGLC, "0.0###e+00").ToString & delimiter & Format(WaterGLC, "0.0###e+00").ToString
                ' Values are formatted with 0.0###e+00: one integer digit, one to four decimals
                ' and a signed exponent of at least two digits. For example, 1.23456e-6 becomes
                ' 1.2346e-06, 3e-6 becomes 3.0e-06 and zero becomes 0.0e+00. The DETAILS column is
                ' an asterisk on every data line.
                outputfile.WriteLine(row2)
                ' Advancing inc keeps the next parsed line aligned with the next rectArrayPol row.
                inc = inc + 1
            End While
        End Using
        ' Closing the writer flushes the buffered lines to the file. It runs after the Using block
        ' has disposed the parser.
        outputfile.Close()

        ' Print output
        sboutlog.AppendLine("Cancer risk saved to: " & OutputPath & "\" & Title & "CancerRisk.csv")

    End Sub

End Module
