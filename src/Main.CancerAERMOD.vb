' Computes cancer risk for each receptor and pollutant from fixed-width concentration plot files
' (one per pollutant) and writes three CSV files. For each data line it reads the coordinates and
' concentration, calls every enabled exposure-pathway calculator with that pollutant's parameters,
' sums the results and writes a per-pollutant row. Under the Derived method each receptor is
' computed up to three times: a high-end pass, a ranking of the two largest pathways, and a
' recomputation that raises only those two to high-end. Totals across pollutants build up in
' CRArray. CRArray then feeds the by-receptor file and, for a named source, the
' by-receptor-and-source file.
Imports System.IO
Partial Module Main

    'This subroutine calculates the cancer risk for each receptor. It is called if Cancer runtype is specified on the Calculate Risk tab
    Public Sub CancerCalculateRiskAERMOD()

        Dim line As String
        Dim filename As String
        ' Receptor counter within the current plot file. Each header line starting with "*" resets
        ' it to 0, and each data line adds 1. So the n-th data line of every pollutant file maps
        ' to row n-1 of CRArray, and the receptor order must be the same across files.
        Dim Cani As Integer = 0
        Dim fila, fila2 As StreamWriter
        ' One row per receptor (TotalRec rows) and 19 columns. Columns 0-4 hold identity and
        ' coordinates, 5 the total risk, 6 the scenario label, and 7-18 the pathway risks in
        ' output column order. Columns 5 and 7-18 are added to with += for each pollutant file, so
        ' after the loop they hold sums over all pollutants.
        Dim CRArray(,) As Object
        Dim CRii As Integer
        Dim Cancerline As String
        Dim SourceLine As String
        Dim PrevSource As String
        ' Per-pathway percentile choices ("HighEnd" or "Mean") for the final Derived recomputation
        ' of total risk. They are set from the two largest pathway risks. MMilk here selects the
        ' percentile for the mother's milk call.
        Dim Derived As DIntakeP
        Dim MMotherRisk As Double
        ' Per-pathway percentile choices for the modeled-mother doses, set from the two largest
        ' dose contributions. Every field stays "Mean" when no mother's milk ranking is made.
        Dim Derived_NO As MDIntakeP
        ' Each pathway's modeled-mother dose as returned in MMCancerDose. These values feed
        ' MMother.MMotherCancerCalc rather than the total risk directly.
        Dim InhRisk_MM, SoilRisk_MM, DermalRisk_MM, WaterRisk_MM, FishRisk_MM, CropRisk_MM, BeefRisk_MM, DairyRisk_MM, PorkRisk_MM, PoultryRisk_MM, EggsRisk_MM As Double
        Dim TotCancerRisk As Double
        Dim SortRef As String
        ' WaterGLC, FishGLC and BDFeedGLC come from the pollutant's row of rectArrayPathway, so
        ' they do not change between receptors of one pollutant; GLCadded changes with every line.
        ' BackADJx and BackADJy hold the receptor's X and Y as read from the line.
        Dim FishGLC, BDFeedGLC, WaterGLC, BackADJx, BackADJy As Double
        Dim inhs As InhRisk, soils As SoilRisk, dermals As DermalRisk, waters As WaterRisk, fishes As FishRisk, crops As ExposedRisk, leafys As LeafyRisk, protecteds As ProtectedRisk, roots As RootRisk, beefs As BeefRisk, dairys As DairyRisk, porks As PorkRisk, poultrys As PoultryRisk, eggss As EggsRisk, mothers As Double
        Const delimiter As String = ","
        Dim seperate As String
        Dim id As String
        Dim GLCadded As Double
        Dim BackPost As Double
        Dim PolStr As String
        Dim Dervread As String
        Dim ID1, ID2 As String
        ' SortedList keyed by the pathway's risk value, with the pathway name as the value, so
        ' entries sort ascending by risk and the last index holds the largest. Two pathways with
        ' exactly equal non-zero values make Add throw, and the Catch below handles that
        ' exception.
        Dim UniArray As SortedList
        Dim UniArrayDer As SortedList
        Dim driver1, driver2 As String
        Dim ID1Der, ID2Der As String
        Dim UniArraycount, UniArrayDercount As Integer
        ' Each pathway's cancer risk for the current receptor and pollutant. A value is assigned
        ' only when its pathway flag is set. The flags do not change inside this routine, so
        ' disabled pathways stay 0 and enabled ones are overwritten on every data line.
        Dim InhRisk_T, SoilRisk_T, DermalRisk_T, WaterRisk_T, FishRisk_T, CropRisk_T, BeefRisk_T, DairyRisk_T, PorkRisk_T, PoultryRisk_T, EggsRisk_T, MMotherRisk_T As Double
        ' Holds the inhalation modeled-mother dose used for the dose ranking. The first and third
        ' passes update it, but the second pass changes only InhRisk_MM.
        Dim InhRisk_Tm As Double
        ' The r-prefixed results come from the third Derived pass. Those are the values finally
        ' written when the method is Derived.
        Dim rinhs As InhRisk, rsoils As SoilRisk, rdermals As DermalRisk, rwaters As WaterRisk, rfishes As FishRisk, rcrops As ExposedRisk, rleafys As LeafyRisk, rprotecteds As ProtectedRisk, rroots As RootRisk, rbeefs As BeefRisk, rdairys As DairyRisk, rporks As PorkRisk, rpoultrys As PoultryRisk, reggss As EggsRisk, rmothers As Double
        Dim RecID As String
        Dim BRef As String


        ' A named source is put before the title so each source gets its own per-pollutant file,
        ' while "All" uses the title alone. Example: SrcName "STK1" and Title "Run" give
        ' OutputPath\STK1.RunCancerRisk.csv.
        If SrcName <> "All" Then
            filename = OutputPath & "\" & SrcName & "." & Title & "CancerRisk.csv" 'Name of the file where the cancer risk by pollutant and receptor will be saved
        Else
            filename = OutputPath & "\" & Title & "CancerRisk.csv" 'Name of the file where the cancer risk by pollutant and receptor will be saved
        End If
        ' The writer is opened before the Try, so a failure to create this file reaches the caller
        ' instead of the Catch below.
        fila = New StreamWriter(filename) 'Open stream writer

        seperate = ","
        ' The first line starts with "*", the same marker this routine treats as a header in plot
        ' files.
        line = "*HARP - HRACalc v" & version & " " & currdate & " - Cancer Risk -" & FileInputName
        fila.WriteLine(line) 'Write out the version, time, and file inputs to the top of the file
        ' The column order here must match the order in which the risk row is assembled after the
        ' pathway calculations; MMILK_RISK comes before WATER_RISK in both.
        SortRef = "REC" & delimiter & "GRP" & delimiter & "NETID" & delimiter & "X" & delimiter & "Y" & delimiter & "CONC" & delimiter & "POLID" & delimiter & "POLABBREV" & delimiter & "RISK_SUM" & delimiter & "SCENARIO" & delimiter & "DETAILS" & delimiter & "INH_RISK" & delimiter & "SOIL_RISK" & delimiter & "DERMAL_RISK" & delimiter & "MMILK_RISK" & delimiter & "WATER_RISK" & delimiter & "FISH_RISK" & delimiter &
            "CROP_RISK" & delimiter & "BEEF_RISK" & delimiter & "DAIRY_RISK" & delimiter & "PIG_RISK" & delimiter & "CHICKEN_RISK" & delimiter & "EGG_RISK" & delimiter & "1ST_DRIVER" & delimiter & "2ND_DRIVER" 'create the heard for the file
        fila.WriteLine(SortRef) 'write out the header
        'Create array to save the cancer risk spectre for each variabloe (as columns) for each receptor (as rows)
        ReDim CRArray(TotalRec - 1, 18)
        Try
            ' 'Loops through files
            For CRi As Integer = 0 To CInt(CDbl(xmlPollutantNum(0).InnerText) - 1)
                ' Column 0 of rectArrayGLCs for pollutant CRi is the plot file that drives the
                ' receptor loop; each of its non-header lines becomes one receptor row.
                Dim FH130 As New StreamReader(rectArrayGLCs(CRi, 0)) 'open a stream reader and point it to the dry deposition GLCd file
                Dim POSTCount2 As Integer
                ' With POSTFILECAN set, the file in column 3 is read in step with the primary
                ' file, and its concentration replaces GLCadded for inhalation only. Otherwise the
                ' file in column 1 is opened but never read, only closed after the loop. The
                ' paired file needs the same line layout, headers included, so that line n of both
                ' describes the same receptor.
                If POSTFILECAN = True Then
                    POSTCount2 = 3
                Else
                    POSTCount2 = 1
                End If
                Dim POSTFHCH130 As New StreamReader(rectArrayGLCs(CRi, POSTCount2)) 'Set up a stream readers for the GLCc. Use wet deposition file  receptors:  file is grouped by source with two plotfile headers for each
                ' Peek returns -1 at the end of the stream, so the loop handles every remaining
                ' line of the primary file, header lines included.
                While (FH130.Peek >= 0)
                    ' Cleared per line so a header line leaves no partial row from the previous
                    ' receptor.
                    Cancerline = ""
                    SourceLine = FH130.ReadLine()
                    Dim POSTSourceLine2 As String = ""
                    If POSTFILECAN = True Then
                        ' The paired file is read on every line, headers too, so both readers stay
                        ' on the same line number.
                        POSTSourceLine2 = POSTFHCH130.ReadLine
                    End If
                    'Read a line of data from the GLCs and find the name of pissible pollutant sources to target which chi value will be used for calculating each source's contribution to each receptor
                    PrevSource = Left(SourceLine, 1)
                    ' A line whose first character is "*" is a header and restarts the receptor
                    ' count. With several header blocks in one file, the count restarts at each
                    ' block, so later blocks write into the same CRArray rows again.
                    If PrevSource = "*" Then
                        Cani = 0
                    End If
                    ' If the source is not "*" (a comment line), then store the co-ordinates and GLC of each receptor in an array which is used to store the cancer risk for each receptor (with one receptor per line).
                    If PrevSource <> "*" Then
                        ' Receptor numbers are 1-based; CRArray rows use Cani - 1. A file with
                        ' more data lines than TotalRec indexes past the array, and the Catch
                        ' reports that.
                        Cani = Cani + 1
                        ' The line is read as fixed-width fields in 1-based character positions: X
                        ' is chars 1-14, Y 15-28, concentration 29-42, group 80-87 and network ID
                        ' 100-107. Example: if chars 29-42 read "   1.23450E-02", GLCadded becomes
                        ' 0.012345. A non-numeric field makes CDbl throw into the Catch.
                        GLCadded = CDbl(Mid(SourceLine, 29, 14))
                        If POSTFILECAN = True Then
                            ' The paired file's concentration is read from the same character
                            ' positions of its matching line. Without that file, BackPost is 0 and
                            ' no call uses it.
                            BackPost = CDbl(Mid(POSTSourceLine2, 29, 14))
                        Else
                            BackPost = 0
                        End If
                        RecID = RTrim(Mid(SourceLine, 80, 8))
                        BackADJx = CDbl(Left(SourceLine, 14))
                        BackADJy = CDbl(Mid(SourceLine, 15, 14))
                        BRef = RTrim(Mid(SourceLine, 100, 8))
                        ' Pollutant rows in rectArrayPathway and rectArrayPol start at index 2, so
                        ' pollutant CRi reads row CRi + 2.
                        WaterGLC = CDbl(rectArrayPathway(CRi + 2, 2))
                        FishGLC = CDbl(rectArrayPathway(CRi + 2, 3))
                        BDFeedGLC = CDbl(rectArrayPathway(CRi + 2, 4))

                        'Start writing the data into the file
                        'Write the receptor's coordinates
                        Cancerline = Cani.ToString & seperate & RecID & seperate & BRef & seperate & BackADJx.ToString & seperate & BackADJy.ToString & seperate & GLCadded.ToString & seperate & rectArrayPol(CRi + 2, 0).ToString & seperate & Chr(34) & rectArrayPol(CRi + 2, 1).ToString & Chr(34) & seperate

                        ' Chooses the first-pass percentile: "HighEnd" for both HighEnd and
                        ' Derived, "Mean" for Mean. Any other CalcMethod leaves IntakePercentile
                        ' at the value it already held.
                        Select Case CalcMethod
                            Case "HighEnd"

                                IntakePercentile = "HighEnd"
                            Case "Mean"

                                IntakePercentile = "Mean"
                            Case "Derived"

                                IntakePercentile = "HighEnd"
                        End Select
                        ' Maps DBRType1 to the breathing-rate string for the first-pass inhalation
                        ' call. RMP stays "RMP" only under HighEnd; under Derived, and under Mean
                        ' through the final Else, it becomes "LongTerm24HR". Example: DBRType1
                        ' "RMP" with CalcMethod "Mean" fails the first two tests and all three
                        ' named types, so PolStr is "LongTerm24HR".
                        If DBRType1 = "RMP" And CalcMethod = "Derived" Then
                            PolStr = "LongTerm24HR"
                        ElseIf DBRType1 = "RMP" And CalcMethod = "HighEnd" Then
                            PolStr = "RMP"
                        ElseIf DBRType1 = "LongTerm24HR" Then
                            PolStr = "LongTerm24HR"
                        ElseIf DBRType1 = "SedentaryPassive8HR" Then
                            PolStr = "SedentaryPassive8HR"
                        ElseIf DBRType1 = "Light8HR" Then
                            PolStr = "Light8HR"
                        ElseIf DBRType1 = "Moderate8HR" Then
                            PolStr = "Moderate8HR"
                        Else
                            PolStr = "LongTerm24HR"
                        End If


                        ' Inhalation takes column 3 of the pollutant row, while every other
                        ' pathway takes column 4. When the paired file is used, BackPost replaces
                        ' GLCadded here only. This first pass gives IntakePercentile for both
                        ' percentile arguments.
                        If FlagInh = True Then 'Calculate inhalation risk if appropriate

                            If POSTFILECAN = True Then
                                inhs = Inhalation.InhalationCalc(FlagTier2, BackPost, GLCAdjFactor, Val(rectArrayPol(CRi + 2, 3)), RecType, CalcMethod, WorkerEF, PolStr, IntakePercentile, IntakePercentile, FlagFAH3rdTrito16, FlagFAH16to70) 'calculate the inhalation risk
                            Else
                                inhs = Inhalation.InhalationCalc(FlagTier2, GLCadded, GLCAdjFactor, Val(rectArrayPol(CRi + 2, 3)), RecType, CalcMethod, WorkerEF, PolStr, IntakePercentile, IntakePercentile, FlagFAH3rdTrito16, FlagFAH16to70) 'calculate the inhalation risk
                            End If

                            ' The same dose is stored twice. InhRisk_Tm keeps it for the dose
                            ' ranking, while InhRisk_MM may be replaced by a recomputed dose
                            ' before the mother's milk call.
                            InhRisk_T = inhs.Cancer 'Cancer inhalation risk
                            InhRisk_Tm = inhs.MMCancerDose
                            InhRisk_MM = inhs.MMCancerDose 'Cancer inhalation Risk if modeled mother
                        End If

                        If FlagSoil = True Then 'Calculate the soil risk if appropriate
                            ' Soil passes the receptor's GLCadded together with pollutant columns
                            ' 74 and 75; dermal, below, uses columns 74 and 78 plus DermalClimate.
                            soils = Soil.SoilCalc(FlagTier2, GLCadded, Val(rectArrayPol(CRi + 2, 4)), RecType, CalcMethod, WorkerEF, SoilMixingRate, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(CRi + 2, 74)), Val(rectArrayPol(CRi + 2, 75))) 'calculate the soil risks
                            SoilRisk_T = soils.Cancer 'soil cancer risk
                            SoilRisk_MM = soils.MMCancerDose 'Soil cancer risk if modeled mother
                        End If

                        If FlagDermal = True Then 'Calculate the dermal risk if appropriate
                            dermals = Dermal.DermalCalc(FlagTier2, GLCadded, Val(rectArrayPol(CRi + 2, 4)), RecType, CalcMethod, SoilMixingRate, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(CRi + 2, 74)), Val(rectArrayPol(CRi + 2, 78)), DermalClimate)
                            DermalRisk_T = dermals.Cancer 'Dermal cancer risk
                            DermalRisk_MM = dermals.MMCancerDose 'dermal cancer risk if modeled mother
                        End If

                        ' Water and fish receive per-pollutant concentrations from
                        ' rectArrayPathway instead of GLCadded, so the concentration passed for
                        ' these two pathways is the same for every receptor of one pollutant.
                        If FlagWater = True Then 'Calculate the water risk if appropriate
                            waters = Water.WaterCalc(FlagTier2, WaterGLC, Val(rectArrayPol(CRi + 2, 4)), RecType, CalcMethod, WorkerEF, Deposition, IntakePercentile, IntakePercentile, HWaterSA, HWaterVolume, HWaterVolYear, HWaterFraction)
                            WaterRisk_T = waters.Cancer 'water cancer risk
                            WaterRisk_MM = waters.MMCancerDose 'water cancer risk if modeled mother
                        End If

                        If FlagFish = True Then 'Calculate the fish risk if appropriate
                            fishes = Fish.FishCalc(FlagTier2, FishGLC, Val(rectArrayPol(CRi + 2, 4)), RecType, CalcMethod, WorkerEF, Deposition, IntakePercentile, IntakePercentile, FWaterSA, FWaterVolume, FWaterVolYear, FWaterFraction, Val(rectArrayPol(CRi + 2, 76)))
                            FishRisk_T = fishes.Cancer 'fish cancer risk
                            FishRisk_MM = fishes.MMCancerDose 'fish cancer risk if modeled mother
                        End If

                        If FlagCrop = True Then 'Calculate the crop related risks if appropriate
                            ' Crop risk is built from four produce calls: exposed, leafy, root and
                            ' protected. Each takes its own pollutant column (66, 65, 68, 67) and
                            ' its own H fraction, and all four share the 0.15F argument.
                            crops = ExposedCalc(FlagTier2, GLCadded, Val(rectArrayPol(CRi + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(CRi + 2, 74)), Val(rectArrayPol(CRi + 2, 75)), Val(rectArrayPol(CRi + 2, 66)), HExposed) 'Calculates the cancer risk for exposed produce
                            leafys = LeafyCalc(FlagTier2, GLCadded, Val(rectArrayPol(CRi + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(CRi + 2, 74)), Val(rectArrayPol(CRi + 2, 75)), Val(rectArrayPol(CRi + 2, 65)), HLeafy) 'Calculates the cancer risk for leafy produce
                            roots = RootCalc(FlagTier2, GLCadded, Val(rectArrayPol(CRi + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(CRi + 2, 74)), Val(rectArrayPol(CRi + 2, 75)), Val(rectArrayPol(CRi + 2, 68)), HRoot) 'Calculates the cancer risk for root produce
                            protecteds = ProtectedCalc(FlagTier2, GLCadded, Val(rectArrayPol(CRi + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(CRi + 2, 74)), Val(rectArrayPol(CRi + 2, 75)), Val(rectArrayPol(CRi + 2, 67)), HProtected) 'Calculates the cancer risk for protectedecc produce
                            ' The four produce results are summed into one crop total, and their
                            ' modeled-mother doses are summed the same way, so CROP appears as a
                            ' single pathway in output and ranking.
                            CropRisk_T = crops.Cancer + leafys.Cancer + roots.Cancer + protecteds.Cancer 'returned total crop cancer risk
                            CropRisk_MM = crops.MMCancerDose + leafys.MMCancerDose + roots.MMCancerDose + protecteds.MMCancerDose 'returned total crop cancer risk if modeled mother
                        End If

                        If FlagBeef = True Then 'Calulate the beef related risk if appropriate
                            ' Beef and dairy receive BDFeedGLC for both concentration arguments,
                            ' so neither depends on the receptor's GLCadded.
                            beefs = Beef.BeefCalc(FlagTier2, BDFeedGLC, BDFeedGLC, Val(rectArrayPol(CRi + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(CRi + 2, 74)), Val(rectArrayPol(CRi + 2, 75)), BDWaterSA, BDWaterVolume, BDWaterVolYear, BWaterFraction, 0, BGrazingFraction, HBeef, Val(rectArrayPol(CRi + 2, 65)), Val(rectArrayPol(CRi + 2, 72)))
                            BeefRisk_T = beefs.Cancer 'beef total cancer risk
                            BeefRisk_MM = beefs.MMCancerDose 'beef total cancer risk if modeled mother
                        End If

                        If FlagDairy = True Then 'calculate the dairy related risk if appropriate
                            dairys = Dairy.DairyCalc(FlagTier2, BDFeedGLC, BDFeedGLC, Val(rectArrayPol(CRi + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(CRi + 2, 74)), Val(rectArrayPol(CRi + 2, 75)), BDWaterSA, BDWaterVolume, BDWaterVolYear, DWaterFraction, 0, DGrazingFraction, HDairy, Val(rectArrayPol(CRi + 2, 65)), Val(rectArrayPol(CRi + 2, 69)))
                            DairyRisk_T = dairys.Cancer 'dairy total cancer risk
                            DairyRisk_MM = dairys.MMCancerDose 'dariy total cancer risk if modeled mother
                        End If

                        If FlagPig = True Then 'Calculate the pork related risk if appropriate
                            ' Pork, poultry and eggs receive the receptor's GLCadded plus the
                            ' per-pollutant WaterGLC. Each also takes its own animal column (73,
                            ' 71 or 70), the four produce columns 65-68 and its own feed
                            ' fractions.
                            porks = Pork.PorkCalc(FlagTier2, GLCadded, WaterGLC, Val(rectArrayPol(CRi + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(CRi + 2, 74)), Val(rectArrayPol(CRi + 2, 75)), PCWaterSA, PCWaterVolume, PCWaterVolYear, PWaterFraction, PFOnsiteFeed, PFGround, HPork, Val(rectArrayPol(CRi + 2, 73)), Val(rectArrayPol(CRi + 2, 65)), Val(rectArrayPol(CRi + 2, 66)), Val(rectArrayPol(CRi + 2, 67)), Val(rectArrayPol(CRi + 2, 68)), PFLeafy, PFExposed, PFProtected, PFRoot)
                            PorkRisk_T = porks.Cancer 'pork total cancer risk
                            PorkRisk_MM = porks.MMCancerDose ' pork total cancer risk if modeled mothr
                        End If

                        If FlagChicken = True Then 'Calculate the broiler related risk if appropriate
                            poultrys = Poultry.PoultryCalc(FlagTier2, GLCadded, WaterGLC, Val(rectArrayPol(CRi + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(CRi + 2, 74)), Val(rectArrayPol(CRi + 2, 75)), PCWaterSA, PCWaterVolume, PCWaterVolYear, CWaterFraction, CFOnsiteFeed, CFGround, HPoultry, Val(rectArrayPol(CRi + 2, 71)), Val(rectArrayPol(CRi + 2, 65)), Val(rectArrayPol(CRi + 2, 66)), Val(rectArrayPol(CRi + 2, 67)), Val(rectArrayPol(CRi + 2, 68)), CFLeafy, CFExposed, CFProtected, CFRoot)
                            PoultryRisk_T = poultrys.Cancer 'poultry total cancer risk
                            PoultryRisk_MM = poultrys.MMCancerDose 'poultry total cancer risk if modeled mother
                        End If

                        If FlagEgg = True Then 'Calculate the egg related risk if appropriate
                            eggss = Eggs.EggsCalc(FlagTier2, GLCadded, WaterGLC, Val(rectArrayPol(CRi + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(CRi + 2, 74)), Val(rectArrayPol(CRi + 2, 75)), PCWaterSA, PCWaterVolume, PCWaterVolYear, EWaterFraction, EFOnsiteFeed, EFGround, HEggs, Val(rectArrayPol(CRi + 2, 70)), Val(rectArrayPol(CRi + 2, 65)), Val(rectArrayPol(CRi + 2, 66)), Val(rectArrayPol(CRi + 2, 67)), Val(rectArrayPol(CRi + 2, 68)), EFLeafy, EFExposed, EFProtected, EFRoot)
                            EggsRisk_T = eggss.Cancer 'egg total cancer risk
                            EggsRisk_MM = eggss.MMCancerDose 'egg total cancer risk if modeled mother
                        End If

                        If FlagMMother = True Then
                            ' Sums the non-inhalation modeled-mother doses, while the inhalation
                            ' dose is passed on its own. This step depends on every other enabled
                            ' pathway's result, so it must run after all of them.
                            MMotherRisk = SoilRisk_MM + DermalRisk_MM + WaterRisk_MM + FishRisk_MM + CropRisk_MM + BeefRisk_MM + DairyRisk_MM + PorkRisk_MM + PoultryRisk_MM + EggsRisk_MM
                            mothers = MMother.MMotherCancerCalc(FlagTier2, Val(rectArrayPol(CRi + 2, 4)), CalcMethod, IntakePercentile, Val(rectArrayPol(CRi + 2, 94)), Val(rectArrayPol(CRi + 2, 95)), InhRisk_MM, MMotherRisk) 'calculate the cancer risk for mother's milk
                            ' With FlagMMother off this is never assigned, so MMILK contributes 0
                            ' to every total.
                            MMotherRisk_T = mothers 'mother's milk total cancer risk
                        End If

                        ' Derived method. The results above are the high-end first pass. The
                        ' second pass, next, runs only when the modeled mother is on and its risk
                        ' is non-zero. It ranks the mother's milk doses, raises the top two
                        ' pathways to high-end and recomputes the doses. The third pass ranks the
                        ' total pathway risks, raises the top two and recomputes every pathway
                        ' using both choice sets.
                        If CalcMethod = "Derived" Then
                            ' Fresh lists for each receptor keep rankings from mixing receptors or
                            ' pollutants.
                            UniArray = New SortedList
                            UniArrayDer = New SortedList
                            ' Cleared so a receptor with fewer than two contributing pathways
                            ' leaves the unused driver empty instead of holding an earlier
                            ' receptor's name.
                            ID1 = "" : ID2 = "" : driver1 = "" : driver2 = ""
                            ' Zero doses are not added, so only contributing pathways can become
                            ' drivers and zero keys never collide. Inhalation is ranked by
                            ' InhRisk_Tm.
                            If FlagMMother = True And MMotherRisk_T <> 0 Then
                                If InhRisk_Tm <> 0 Then
                                    UniArrayDer.Add(InhRisk_Tm, "INHALATION")
                                End If
                                If SoilRisk_MM <> 0 Then
                                    UniArrayDer.Add(SoilRisk_MM, "SOIL")
                                End If
                                If DermalRisk_MM <> 0 Then
                                    UniArrayDer.Add(DermalRisk_MM, "DERMAL")
                                End If
                                If WaterRisk_MM <> 0 Then
                                    UniArrayDer.Add(WaterRisk_MM, "WATER")
                                End If
                                If FishRisk_MM <> 0 Then
                                    UniArrayDer.Add(FishRisk_MM, "FISH")
                                End If
                                If CropRisk_MM <> 0 Then
                                    UniArrayDer.Add(CropRisk_MM, "CROP")
                                End If
                                If BeefRisk_MM <> 0 Then
                                    UniArrayDer.Add(BeefRisk_MM, "BEEF")
                                End If
                                If DairyRisk_MM <> 0 Then
                                    UniArrayDer.Add(DairyRisk_MM, "DAIRY")
                                End If
                                If PorkRisk_MM <> 0 Then
                                    UniArrayDer.Add(PorkRisk_MM, "PIG")
                                End If
                                If PoultryRisk_MM <> 0 Then
                                    UniArrayDer.Add(PoultryRisk_MM, "CHICKEN")
                                End If
                                If EggsRisk_MM <> 0 Then
                                    UniArrayDer.Add(EggsRisk_MM, "EGG")
                                End If
                                ' The last index holds the largest dose and the one before it the
                                ' second largest. Example: inhalation 2e-6, soil 5e-7 and crop
                                ' 8e-6 sort as SOIL, INHALATION, CROP, giving driver1 CROP and
                                ' driver2 INHALATION. With one entry only driver1 is set.
                                UniArrayDercount = UniArrayDer.Keys.Count
                                If UniArrayDercount <> 0 Then
                                    driver1 = UniArrayDer.GetByIndex(UniArrayDercount - 1).ToString
                                End If
                                If UniArrayDercount > 1 Then
                                    driver2 = UniArrayDer.GetByIndex(UniArrayDercount - 2).ToString
                                End If

                                ' Every pathway starts at "Mean", and only the one or two driver
                                ' pathways are raised to "HighEnd" for the dose recomputation. All
                                ' four produce types share the single Crop choice.
                                Derived_NO.Inh = "Mean" : Derived_NO.Soil = "Mean" : Derived_NO.Derm = "Mean" : Derived_NO.Water = "Mean" : Derived_NO.Fish = "Mean" : Derived_NO.Crop = "Mean" : Derived_NO.Beef = "Mean" : Derived_NO.Dairy = "Mean" : Derived_NO.Pig = "Mean" : Derived_NO.Chick = "Mean" : Derived_NO.Egg = "Mean"
                                If driver1 = "INHALATION" Or driver2 = "INHALATION" Then
                                    Derived_NO.Inh = "HighEnd"
                                End If
                                If driver1 = "SOIL" Or driver2 = "SOIL" Then
                                    Derived_NO.Soil = "HighEnd"
                                End If
                                If driver1 = "DERMAL" Or driver2 = "DERMAL" Then
                                    Derived_NO.Derm = "HighEnd"
                                End If
                                If driver1 = "WATER" Or driver2 = "WATER" Then
                                    Derived_NO.Water = "HighEnd"
                                End If
                                If driver1 = "FISH" Or driver2 = "FISH" Then
                                    Derived_NO.Fish = "HighEnd"
                                End If
                                If driver1 = "CROP" Or driver2 = "CROP" Then
                                    Derived_NO.Crop = "HighEnd"
                                End If
                                If driver1 = "BEEF" Or driver2 = "BEEF" Then
                                    Derived_NO.Beef = "HighEnd"
                                End If
                                If driver1 = "DAIRY" Or driver2 = "DAIRY" Then
                                    Derived_NO.Dairy = "HighEnd"
                                End If
                                If driver1 = "PIG" Or driver2 = "PIG" Then
                                    Derived_NO.Pig = "HighEnd"
                                End If
                                If driver1 = "CHICKEN" Or driver2 = "CHICKEN" Then
                                    Derived_NO.Chick = "HighEnd"
                                End If
                                If driver1 = "EGG" Or driver2 = "EGG" Then
                                    Derived_NO.Egg = "HighEnd"
                                End If

                                ' The second pass recomputes only the modeled-mother doses. It
                                ' keeps IntakePercentile as the first percentile argument and
                                ' passes the Derived_NO choice as the second. The _T risks are
                                ' left as they were. These calls pass DBRType1 itself instead of
                                ' the PolStr mapping used in the first pass.
                                If FlagInh = True Then  'Calculate inhalation risk if appropriate
                                    If POSTFILECAN = True Then
                                        inhs = Inhalation.InhalationCalc(FlagTier2, BackPost, GLCAdjFactor, Val(rectArrayPol(CRi + 2, 3)), RecType, CalcMethod, WorkerEF, DBRType1, IntakePercentile, Derived_NO.Inh, FlagFAH3rdTrito16, FlagFAH16to70) 'calculate the inhalation risk
                                    Else
                                        inhs = Inhalation.InhalationCalc(FlagTier2, GLCadded, GLCAdjFactor, Val(rectArrayPol(CRi + 2, 3)), RecType, CalcMethod, WorkerEF, DBRType1, IntakePercentile, Derived_NO.Inh, FlagFAH3rdTrito16, FlagFAH16to70) 'calculate the inhalation risk
                                    End If
                                    InhRisk_MM = inhs.MMCancerDose
                                End If

                                If FlagSoil = True Then 'Calculate the soil risk if appropriate
                                    soils = Soil.SoilCalc(FlagTier2, GLCadded, Val(rectArrayPol(CRi + 2, 4)), RecType, CalcMethod, WorkerEF, SoilMixingRate, Deposition, IntakePercentile, Derived_NO.Soil, Val(rectArrayPol(CRi + 2, 74)), Val(rectArrayPol(CRi + 2, 75))) 'calculate the soil risks
                                    SoilRisk_MM = soils.MMCancerDose
                                End If

                                If FlagDermal = True Then 'Calculate the dermal risk if appropriate
                                    dermals = Dermal.DermalCalc(FlagTier2, GLCadded, Val(rectArrayPol(CRi + 2, 4)), RecType, CalcMethod, SoilMixingRate, Deposition, IntakePercentile, Derived_NO.Derm, Val(rectArrayPol(CRi + 2, 74)), Val(rectArrayPol(CRi + 2, 78)), DermalClimate) 'calculate the dermal risks
                                    DermalRisk_MM = dermals.MMCancerDose
                                End If

                                If FlagWater = True Then 'Calculate the water related risk if water is selected
                                    waters = Water.WaterCalc(FlagTier2, WaterGLC, Val(rectArrayPol(CRi + 2, 4)), RecType, CalcMethod, WorkerEF, Deposition, IntakePercentile, Derived_NO.Water, HWaterSA, HWaterVolume, HWaterVolYear, HWaterFraction)
                                    WaterRisk_MM = waters.MMCancerDose
                                End If

                                If FlagFish = True Then 'Calculate the fish related risk if fish is selected
                                    fishes = Fish.FishCalc(FlagTier2, FishGLC, Val(rectArrayPol(CRi + 2, 4)), RecType, CalcMethod, WorkerEF, Deposition, IntakePercentile, Derived_NO.Fish, FWaterSA, FWaterVolume, FWaterVolYear, FWaterFraction, Val(rectArrayPol(CRi + 2, 76)))
                                    FishRisk_MM = fishes.MMCancerDose
                                End If

                                If FlagCrop = True Then 'Calculate the crop related risks if appropriate
                                    crops = ExposedCalc(FlagTier2, GLCadded, Val(rectArrayPol(CRi + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, IntakePercentile, Derived_NO.Crop, Val(rectArrayPol(CRi + 2, 74)), Val(rectArrayPol(CRi + 2, 75)), Val(rectArrayPol(CRi + 2, 66)), HExposed) 'Calculates the cancer risk for exposed produce
                                    leafys = LeafyCalc(FlagTier2, GLCadded, Val(rectArrayPol(CRi + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, IntakePercentile, Derived_NO.Crop, Val(rectArrayPol(CRi + 2, 74)), Val(rectArrayPol(CRi + 2, 75)), Val(rectArrayPol(CRi + 2, 65)), HLeafy) 'Calculates the cancer risk for leafy produce
                                    roots = RootCalc(FlagTier2, GLCadded, Val(rectArrayPol(CRi + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, IntakePercentile, Derived_NO.Crop, Val(rectArrayPol(CRi + 2, 74)), Val(rectArrayPol(CRi + 2, 75)), Val(rectArrayPol(CRi + 2, 68)), HRoot) 'Calculates the cancer risk for root produce
                                    protecteds = ProtectedCalc(FlagTier2, GLCadded, Val(rectArrayPol(CRi + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, IntakePercentile, Derived_NO.Crop, Val(rectArrayPol(CRi + 2, 74)), Val(rectArrayPol(CRi + 2, 75)), Val(rectArrayPol(CRi + 2, 67)), HProtected)
                                    CropRisk_MM = crops.MMCancerDose + leafys.MMCancerDose + roots.MMCancerDose + protecteds.MMCancerDose 'returned total crop cancer risk if modeled mother
                                End If

                                If FlagBeef = True Then 'Calulate the beef related risk if appropriate
                                    beefs = Beef.BeefCalc(FlagTier2, BDFeedGLC, BDFeedGLC, Val(rectArrayPol(CRi + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, IntakePercentile, Derived_NO.Beef, Val(rectArrayPol(CRi + 2, 74)), Val(rectArrayPol(CRi + 2, 75)), BDWaterSA, BDWaterVolume, BDWaterVolYear, BWaterFraction, 0, BGrazingFraction, HBeef, Val(rectArrayPol(CRi + 2, 65)), Val(rectArrayPol(CRi + 2, 72)))
                                    BeefRisk_MM = beefs.MMCancerDose
                                End If

                                If FlagDairy = True Then 'calculate the dairy related risk if appropriate
                                    dairys = Dairy.DairyCalc(FlagTier2, BDFeedGLC, BDFeedGLC, Val(rectArrayPol(CRi + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, IntakePercentile, Derived_NO.Dairy, Val(rectArrayPol(CRi + 2, 74)), Val(rectArrayPol(CRi + 2, 75)), BDWaterSA, BDWaterVolume, BDWaterVolYear, DWaterFraction, 0, DGrazingFraction, HDairy, Val(rectArrayPol(CRi + 2, 65)), Val(rectArrayPol(CRi + 2, 69)))
                                    DairyRisk_MM = dairys.MMCancerDose
                                End If

                                If FlagPig = True Then 'Calculate the pork related risk if appropriate
                                    porks = Pork.PorkCalc(FlagTier2, GLCadded, WaterGLC, Val(rectArrayPol(CRi + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, IntakePercentile, Derived_NO.Pig, Val(rectArrayPol(CRi + 2, 74)), Val(rectArrayPol(CRi + 2, 75)), PCWaterSA, PCWaterVolume, PCWaterVolYear, PWaterFraction, PFOnsiteFeed, PFGround, HPork, Val(rectArrayPol(CRi + 2, 73)), Val(rectArrayPol(CRi + 2, 65)), Val(rectArrayPol(CRi + 2, 66)), Val(rectArrayPol(CRi + 2, 67)), Val(rectArrayPol(CRi + 2, 68)), PFLeafy, PFExposed, PFProtected, PFRoot)
                                    PorkRisk_MM = porks.MMCancerDose
                                End If

                                If FlagChicken = True Then 'Calculate the broiler related risk if appropriate
                                    poultrys = Poultry.PoultryCalc(FlagTier2, GLCadded, WaterGLC, Val(rectArrayPol(CRi + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, IntakePercentile, Derived_NO.Chick, Val(rectArrayPol(CRi + 2, 74)), Val(rectArrayPol(CRi + 2, 75)), PCWaterSA, PCWaterVolume, PCWaterVolYear, CWaterFraction, CFOnsiteFeed, CFGround, HPoultry, Val(rectArrayPol(CRi + 2, 71)), Val(rectArrayPol(CRi + 2, 65)), Val(rectArrayPol(CRi + 2, 66)), Val(rectArrayPol(CRi + 2, 67)), Val(rectArrayPol(CRi + 2, 68)), CFLeafy, CFExposed, CFProtected, CFRoot)
                                    PoultryRisk_MM = poultrys.MMCancerDose
                                End If

                                If FlagEgg = True Then 'Calculate the egg related risk if appropriate
                                    eggss = Eggs.EggsCalc(FlagTier2, GLCadded, WaterGLC, Val(rectArrayPol(CRi + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, IntakePercentile, Derived_NO.Egg, Val(rectArrayPol(CRi + 2, 74)), Val(rectArrayPol(CRi + 2, 75)), PCWaterSA, PCWaterVolume, PCWaterVolYear, EWaterFraction, EFOnsiteFeed, EFGround, HEggs, Val(rectArrayPol(CRi + 2, 70)), Val(rectArrayPol(CRi + 2, 65)), Val(rectArrayPol(CRi + 2, 66)), Val(rectArrayPol(CRi + 2, 67)), Val(rectArrayPol(CRi + 2, 68)), EFLeafy, EFExposed, EFProtected, EFRoot)
                                    EggsRisk_MM = eggss.MMCancerDose
                                End If

                                ' Mother's milk is recomputed from the second-pass doses and
                                ' MMotherRisk_T is replaced. This updated value, not the
                                ' first-pass one, enters the total-risk ranking below.
                                If FlagMMother = True Then
                                    MMotherRisk = SoilRisk_MM + DermalRisk_MM + WaterRisk_MM + FishRisk_MM + CropRisk_MM + BeefRisk_MM + DairyRisk_MM + PorkRisk_MM + PoultryRisk_MM + EggsRisk_MM
                                    mothers = MMother.MMotherCancerCalc(FlagTier2, Val(rectArrayPol(CRi + 2, 4)), CalcMethod, IntakePercentile, Val(rectArrayPol(CRi + 2, 94)), Val(rectArrayPol(CRi + 2, 95)), InhRisk_MM, MMotherRisk) 'calculate the cancer risk for mother's milk
                                    MMotherRisk_T = mothers 'mother's milk total cancer risk
                                End If
                            Else
                                ' Without a dose ranking, every dose percentile for the third pass
                                ' is "Mean".
                                Derived_NO.Inh = "Mean" : Derived_NO.Soil = "Mean" : Derived_NO.Derm = "Mean" : Derived_NO.Water = "Mean" : Derived_NO.Fish = "Mean" : Derived_NO.Crop = "Mean" : Derived_NO.Beef = "Mean" : Derived_NO.Dairy = "Mean" : Derived_NO.Pig = "Mean" : Derived_NO.Chick = "Mean" : Derived_NO.Egg = "Mean"
                            End If

                            ' The total-risk ranking lists MMILK as its own pathway, which the
                            ' dose ranking does not. Zero risks are left out here as well.
                            If InhRisk_T <> 0 Then
                                UniArray.Add(InhRisk_T, "INHALATION")
                            End If
                            If SoilRisk_T <> 0 Then
                                UniArray.Add(SoilRisk_T, "SOIL")
                            End If
                            If DermalRisk_T <> 0 Then
                                UniArray.Add(DermalRisk_T, "DERMAL")
                            End If
                            If MMotherRisk_T <> 0 Then
                                UniArray.Add(MMotherRisk_T, "MMILK")
                            End If
                            If WaterRisk_T <> 0 Then
                                UniArray.Add(WaterRisk_T, "WATER")
                            End If
                            If FishRisk_T <> 0 Then
                                UniArray.Add(FishRisk_T, "FISH")
                            End If
                            If CropRisk_T <> 0 Then
                                UniArray.Add(CropRisk_T, "CROP")
                            End If
                            If BeefRisk_T <> 0 Then
                                UniArray.Add(BeefRisk_T, "BEEF")
                            End If
                            If DairyRisk_T <> 0 Then
                                UniArray.Add(DairyRisk_T, "DAIRY")
                            End If
                            If PorkRisk_T <> 0 Then
                                UniArray.Add(PorkRisk_T, "PIG")
                            End If
                            If PoultryRisk_T <> 0 Then
                                UniArray.Add(PoultryRisk_T, "CHICKEN")
                            End If
                            If EggsRisk_T <> 0 Then
                                UniArray.Add(EggsRisk_T, "EGG")
                            End If

                            ' The selection works as for the doses. Example: soil 1e-7, inhalation
                            ' 3e-6 and MMILK 4e-6 give ID1 MMILK and ID2 INHALATION.
                            UniArraycount = UniArray.Keys.Count
                            If UniArraycount <> 0 Then
                                ID1 = UniArray.GetByIndex(UniArraycount - 1).ToString
                            End If
                            If UniArraycount > 1 Then
                                ID2 = UniArray.GetByIndex(UniArraycount - 2).ToString
                            End If

                            ' Driver names are copied for output before the third pass, so the
                            ' written drivers are the ones this ranking chose, even if the
                            ' recomputed values would order differently.
                            ID1Der = ID1 : ID2Der = ID2
                            ' Every pathway starts at "Mean", and only the top two total-risk
                            ' pathways are raised. MMilk exists only in this set; when MMILK is a
                            ' driver, the final mother's milk call uses "HighEnd".
                            Derived.Inh = "Mean" : Derived.Soil = "Mean" : Derived.Derm = "Mean" : Derived.Water = "Mean" : Derived.Fish = "Mean" : Derived.Crop = "Mean" : Derived.Beef = "Mean" : Derived.Dairy = "Mean" : Derived.Pig = "Mean" : Derived.Chick = "Mean" : Derived.Egg = "Mean" : Derived.MMilk = "Mean"
                            If ID1 = "INHALATION" Or ID2 = "INHALATION" Then
                                Derived.Inh = "HighEnd"
                            End If
                            If ID1 = "SOIL" Or ID2 = "SOIL" Then
                                Derived.Soil = "HighEnd"
                            End If
                            If ID1 = "DERMAL" Or ID2 = "DERMAL" Then
                                Derived.Derm = "HighEnd"
                            End If
                            If ID1 = "WATER" Or ID2 = "WATER" Then
                                Derived.Water = "HighEnd"
                            End If
                            If ID1 = "FISH" Or ID2 = "FISH" Then
                                Derived.Fish = "HighEnd"
                            End If
                            If ID1 = "CROP" Or ID2 = "CROP" Then
                                Derived.Crop = "HighEnd"
                            End If
                            If ID1 = "BEEF" Or ID2 = "BEEF" Then
                                Derived.Beef = "HighEnd"
                            End If
                            If ID1 = "DAIRY" Or ID2 = "DAIRY" Then
                                Derived.Dairy = "HighEnd"
                            End If
                            If ID1 = "PIG" Or ID2 = "PIG" Then
                                Derived.Pig = "HighEnd"
                            End If
                            If ID1 = "CHICKEN" Or ID2 = "CHICKEN" Then
                                Derived.Chick = "HighEnd"
                            End If
                            If ID1 = "EGG" Or ID2 = "EGG" Then
                                Derived.Egg = "HighEnd"
                            End If
                            If ID1 = "MMILK" Or ID2 = "MMILK" Then
                                Derived.MMilk = "HighEnd"
                            End If

                            ' Third pass: each enabled pathway is recomputed with Derived for its
                            ' total risk and Derived_NO for its modeled-mother dose. Both the _T
                            ' and _MM values are overwritten, and these are the results written
                            ' out.
                            If FlagInh = True Then  'Calculate inhalation risk if appropriate
                                If POSTFILECAN = True Then
                                    rinhs = Inhalation.InhalationCalc(FlagTier2, BackPost, GLCAdjFactor, Val(rectArrayPol(CRi + 2, 3)), RecType, CalcMethod, WorkerEF, DBRType1, Derived.Inh, Derived_NO.Inh, FlagFAH3rdTrito16, FlagFAH16to70) 'calculate the inhalation risk
                                Else
                                    rinhs = Inhalation.InhalationCalc(FlagTier2, GLCadded, GLCAdjFactor, Val(rectArrayPol(CRi + 2, 3)), RecType, CalcMethod, WorkerEF, DBRType1, Derived.Inh, Derived_NO.Inh, FlagFAH3rdTrito16, FlagFAH16to70) 'calculate the inhalation risk
                                End If
                                InhRisk_T = rinhs.Cancer
                                InhRisk_Tm = rinhs.MMCancerDose
                                InhRisk_MM = rinhs.MMCancerDose
                            End If

                            If FlagSoil = True Then 'Calculate the soil risk if appropriate
                                ' WorkerEF, SoilMixingRate and Deposition go through Val in this
                                ' call only; the other soil calls pass them unchanged.
                                rsoils = Soil.SoilCalc(FlagTier2, GLCadded, Val(rectArrayPol(CRi + 2, 4)), RecType, CalcMethod, Val(WorkerEF), Val(SoilMixingRate), Val(Deposition), Derived.Soil, Derived_NO.Soil, Val(rectArrayPol(CRi + 2, 74)), Val(rectArrayPol(CRi + 2, 75))) 'calculate the soil risks
                                SoilRisk_T = rsoils.Cancer
                                SoilRisk_MM = rsoils.MMCancerDose
                            End If

                            If FlagDermal = True Then 'Calculate the dermal risk if appropriate
                                rdermals = Dermal.DermalCalc(FlagTier2, GLCadded, Val(rectArrayPol(CRi + 2, 4)), RecType, CalcMethod, SoilMixingRate, Deposition, Derived.Derm, Derived_NO.Derm, Val(rectArrayPol(CRi + 2, 74)), Val(rectArrayPol(CRi + 2, 78)), DermalClimate) 'calculate the dermal risks
                                DermalRisk_T = rdermals.Cancer
                                DermalRisk_MM = rdermals.MMCancerDose
                            End If

                            If FlagWater = True Then 'Calculate the water related risk if water is selected
                                rwaters = Water.WaterCalc(FlagTier2, WaterGLC, Val(rectArrayPol(CRi + 2, 4)), RecType, CalcMethod, WorkerEF, Deposition, Derived.Water, Derived_NO.Water, HWaterSA, HWaterVolume, HWaterVolYear, HWaterFraction)
                                WaterRisk_T = rwaters.Cancer
                                WaterRisk_MM = rwaters.MMCancerDose
                            End If

                            If FlagFish = True Then 'Calculate the fish related risk if fish is selected
                                rfishes = Fish.FishCalc(FlagTier2, FishGLC, Val(rectArrayPol(CRi + 2, 4)), RecType, CalcMethod, WorkerEF, Deposition, Derived.Fish, Derived_NO.Fish, FWaterSA, FWaterVolume, FWaterVolYear, FWaterFraction, Val(rectArrayPol(CRi + 2, 76)))
                                FishRisk_T = rfishes.Cancer
                                FishRisk_MM = rfishes.MMCancerDose
                            End If

                            If FlagCrop = True Then 'Calculate the crop related risks if appropriate
                                rcrops = ExposedCalc(FlagTier2, GLCadded, Val(rectArrayPol(CRi + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, Derived.Crop, Derived_NO.Crop, Val(rectArrayPol(CRi + 2, 74)), Val(rectArrayPol(CRi + 2, 75)), Val(rectArrayPol(CRi + 2, 66)), HExposed) 'Calculates the cancer risk for exposed produce
                                rleafys = LeafyCalc(FlagTier2, GLCadded, Val(rectArrayPol(CRi + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, Derived.Crop, Derived_NO.Crop, Val(rectArrayPol(CRi + 2, 74)), Val(rectArrayPol(CRi + 2, 75)), Val(rectArrayPol(CRi + 2, 65)), HLeafy) 'Calculates the cancer risk for leafy produce
                                rroots = RootCalc(FlagTier2, GLCadded, Val(rectArrayPol(CRi + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, Derived.Crop, Derived_NO.Crop, Val(rectArrayPol(CRi + 2, 74)), Val(rectArrayPol(CRi + 2, 75)), Val(rectArrayPol(CRi + 2, 68)), HRoot) 'Calculates the cancer risk for root produce
                                rprotecteds = ProtectedCalc(FlagTier2, GLCadded, Val(rectArrayPol(CRi + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, Derived.Crop, Derived_NO.Crop, Val(rectArrayPol(CRi + 2, 74)), Val(rectArrayPol(CRi + 2, 75)), Val(rectArrayPol(CRi + 2, 67)), HProtected) 'Calculates the cancer risk for protectedecc produce
                                ' As in the first pass, the four produce types are summed into
                                ' single crop values, now at the Derived.Crop percentile.
                                CropRisk_T = rcrops.Cancer + rleafys.Cancer + rroots.Cancer + rprotecteds.Cancer
                                CropRisk_MM = rcrops.MMCancerDose + rleafys.MMCancerDose + rroots.MMCancerDose + rprotecteds.MMCancerDose 'returned total crop cancer risk if modeled mother
                            End If

                            If FlagBeef = True Then 'Calulate the beef related risk if appropriate
                                rbeefs = Beef.BeefCalc(FlagTier2, BDFeedGLC, BDFeedGLC, Val(rectArrayPol(CRi + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, Derived.Beef, Derived_NO.Beef, Val(rectArrayPol(CRi + 2, 74)), Val(rectArrayPol(CRi + 2, 75)), BDWaterSA, BDWaterVolume, BDWaterVolYear, BWaterFraction, 0, BGrazingFraction, HBeef, Val(rectArrayPol(CRi + 2, 65)), Val(rectArrayPol(CRi + 2, 72)))
                                BeefRisk_T = rbeefs.Cancer
                                BeefRisk_MM = rbeefs.MMCancerDose
                            End If

                            If FlagDairy = True Then 'calculate the dairy related risk if appropriate
                                rdairys = Dairy.DairyCalc(FlagTier2, BDFeedGLC, BDFeedGLC, Val(rectArrayPol(CRi + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, Derived.Dairy, Derived_NO.Dairy, Val(rectArrayPol(CRi + 2, 74)), Val(rectArrayPol(CRi + 2, 75)), BDWaterSA, BDWaterVolume, BDWaterVolYear, DWaterFraction, 0, DGrazingFraction, HDairy, Val(rectArrayPol(CRi + 2, 65)), Val(rectArrayPol(CRi + 2, 69)))
                                DairyRisk_T = rdairys.Cancer
                                DairyRisk_MM = rdairys.MMCancerDose
                            End If

                            If FlagPig = True Then 'Calculate the pork related risk if appropriate
                                rporks = Pork.PorkCalc(FlagTier2, GLCadded, WaterGLC, Val(rectArrayPol(CRi + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, Derived.Pig, Derived_NO.Pig, Val(rectArrayPol(CRi + 2, 74)), Val(rectArrayPol(CRi + 2, 75)), PCWaterSA, PCWaterVolume, PCWaterVolYear, PWaterFraction, PFOnsiteFeed, PFGround, HPork, Val(rectArrayPol(CRi + 2, 73)), Val(rectArrayPol(CRi + 2, 65)), Val(rectArrayPol(CRi + 2, 66)), Val(rectArrayPol(CRi + 2, 67)), Val(rectArrayPol(CRi + 2, 68)), PFLeafy, PFExposed, PFProtected, PFRoot)
                                PorkRisk_T = rporks.Cancer
                                PorkRisk_MM = rporks.MMCancerDose
                            End If

                            If FlagChicken = True Then 'Calculate the broiler related risk if appropriate
                                rpoultrys = Poultry.PoultryCalc(FlagTier2, GLCadded, WaterGLC, Val(rectArrayPol(CRi + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, Derived.Chick, Derived_NO.Chick, Val(rectArrayPol(CRi + 2, 74)), Val(rectArrayPol(CRi + 2, 75)), PCWaterSA, PCWaterVolume, PCWaterVolYear, CWaterFraction, CFOnsiteFeed, CFGround, HPoultry, Val(rectArrayPol(CRi + 2, 71)), Val(rectArrayPol(CRi + 2, 65)), Val(rectArrayPol(CRi + 2, 66)), Val(rectArrayPol(CRi + 2, 67)), Val(rectArrayPol(CRi + 2, 68)), CFLeafy, CFExposed, CFProtected, CFRoot)
                                PoultryRisk_T = rpoultrys.Cancer
                                PoultryRisk_MM = rpoultrys.MMCancerDose
                            End If

                            If FlagEgg = True Then 'Calculate the egg related risk if appropriate
                                reggss = Eggs.EggsCalc(FlagTier2, GLCadded, WaterGLC, Val(rectArrayPol(CRi + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, Derived.Egg, Derived_NO.Egg, Val(rectArrayPol(CRi + 2, 74)), Val(rectArrayPol(CRi + 2, 75)), PCWaterSA, PCWaterVolume, PCWaterVolYear, EWaterFraction, EFOnsiteFeed, EFGround, HEggs, Val(rectArrayPol(CRi + 2, 70)), Val(rectArrayPol(CRi + 2, 65)), Val(rectArrayPol(CRi + 2, 66)), Val(rectArrayPol(CRi + 2, 67)), Val(rectArrayPol(CRi + 2, 68)), EFLeafy, EFExposed, EFProtected, EFRoot)
                                EggsRisk_T = reggss.Cancer
                                EggsRisk_MM = reggss.MMCancerDose
                            End If

                            If FlagMMother = True Then
                                ' The final mother's milk risk uses the third-pass doses and takes
                                ' Derived.MMilk as its percentile. It replaces the value that took
                                ' part in the ranking.
                                MMotherRisk = SoilRisk_MM + DermalRisk_MM + WaterRisk_MM + FishRisk_MM + CropRisk_MM + BeefRisk_MM + DairyRisk_MM + PorkRisk_MM + PoultryRisk_MM + EggsRisk_MM
                                rmothers = MMother.MMotherCancerCalc(FlagTier2, Val(rectArrayPol(CRi + 2, 4)), CalcMethod, Derived.MMilk, Val(rectArrayPol(CRi + 2, 94)), Val(rectArrayPol(CRi + 2, 95)), InhRisk_MM, MMotherRisk) 'calculate the cancer risk for mother's milk
                                MMotherRisk_T = rmothers
                            End If

                        Else
                            ' Non-Derived methods make no ranking, so both driver columns read
                            ' "NA".
                            ID1Der = "NA" : ID2Der = "NA"
                        End If

                        ' Builds the scenario label; for RMP the method name is left out. Example:
                        ' DBRType1 other than RMP with CalcMethod "Mean" gives ExposureD, then
                        ' "YrCancerMean", then the three scenario suffixes.
                        If DBRType1 = "RMP" Then
                            Dervread = ExposureD & "YrCancerRMP" & ScenarioInfo & ScenarioFAH & ScenarioUD
                        Else
                            Dervread = ExposureD & "YrCancer" & CalcMethod & ScenarioInfo & ScenarioFAH & ScenarioUD
                        End If
                        ' The total is the plain sum of the twelve pathway risks, mother's milk
                        ' included; disabled pathways add 0.
                        TotCancerRisk = InhRisk_T + SoilRisk_T + DermalRisk_T + MMotherRisk_T + FishRisk_T + WaterRisk_T + BeefRisk_T + DairyRisk_T + CropRisk_T + PorkRisk_T + PoultryRisk_T + EggsRisk_T
                        ' Risks use the format "0.0###e+00". For example, 0.000012345 prints as
                        ' "1.2345e-05" and 0.000003 as "3.0e-06". The DETAILS column is always
                        ' "*".
                        Cancerline = Cancerline & Format(TotCancerRisk, "0.0###e+00").ToString & seperate & Dervread & seperate & "*" & seperate & Format(InhRisk_T, "0.0###e+00").ToString & seperate & Format(SoilRisk_T, "0.0###e+00").ToString & seperate & Format(DermalRisk_T, "0.0###e+00").ToString & seperate & Format(MMotherRisk_T, "0.0###e+00").ToString & seperate & Format(WaterRisk_T, "0.0###e+00").ToString & seperate & Format(FishRisk_T, "0.0###e+00").ToString & seperate & Format(CropRisk_T, "0.0###e+00").ToString & seperate & Format(BeefRisk_T, "0.0###e+00").ToString & seperate & Format(DairyRisk_T, "0.0###e+00").ToString & seperate & Format(PorkRisk_T, "0.0###e+00").ToString & seperate & Format(PoultryRisk_T, "0.0###e+00").ToString & seperate & Format(EggsRisk_T, "0.0###e+00").ToString & seperate & ID1Der & seperate & ID2Der
                        ' A RecInd of -1 writes every receptor. Any other value writes only the
                        ' receptor whose 1-based number equals it, in each pollutant file.
                        ' Receptors that are not written are still added into CRArray below.
                        If RecInd = -1 Then
                            fila.WriteLine(Cancerline)
                        Else
                            If RecInd = Cani Then
                                fila.WriteLine(Cancerline)
                            End If
                        End If


                        ' Identity columns are overwritten by each file, so the summary shows the
                        ' last file's values. Risk columns accumulate across pollutants. Example:
                        ' receptor 1 with totals 2e-6 for one pollutant and 3e-6 for another ends
                        ' with 5e-6 in column 5.
                        CRArray(Cani - 1, 0) = Cani.ToString
                        CRArray(Cani - 1, 1) = RecID
                        CRArray(Cani - 1, 2) = BRef
                        CRArray(Cani - 1, 3) = BackADJx.ToString
                        CRArray(Cani - 1, 4) = BackADJy.ToString
                        CRArray(Cani - 1, 5) += TotCancerRisk
                        CRArray(Cani - 1, 6) = Dervread
                        CRArray(Cani - 1, 7) += InhRisk_T
                        CRArray(Cani - 1, 8) += SoilRisk_T
                        CRArray(Cani - 1, 9) += DermalRisk_T
                        CRArray(Cani - 1, 10) += MMotherRisk_T
                        CRArray(Cani - 1, 11) += WaterRisk_T
                        CRArray(Cani - 1, 12) += FishRisk_T
                        CRArray(Cani - 1, 13) += CropRisk_T
                        CRArray(Cani - 1, 14) += BeefRisk_T
                        CRArray(Cani - 1, 15) += DairyRisk_T
                        CRArray(Cani - 1, 16) += PorkRisk_T
                        CRArray(Cani - 1, 17) += PoultryRisk_T
                        CRArray(Cani - 1, 18) += EggsRisk_T
                    End If

                End While
                ' Both readers are closed after each pollutant file, including the paired one when
                ' it was never read.
                FH130.Close()
                POSTFHCH130.Close()
            Next
            ' The per-pollutant file is complete here; the summaries below read only CRArray.
            fila.Close()

            If SrcName <> "All" Then
                ' The summary name follows the same source-prefix rule as the per-pollutant file.
                filename = OutputPath & "\" & SrcName & "." & Title & "CancerRiskSumByRec.csv" 'Name of the file where the cancer risk by receptor will be saved 
            Else
                filename = OutputPath & "\" & Title & "CancerRiskSumByRec.csv" 'Name of the file where the cancer risk by receptor will be saved (when no sources are selected)
            End If

            fila = New StreamWriter(filename)
            ' The by-source file name carries no source prefix, so one file can gather rows from
            ' runs for different sources. TAppend chooses between appending to it and recreating
            ' it.
            fila2 = New StreamWriter(OutputPath & "\" & Title & "CancerRiskSumByRecBySrc.csv", TAppend)

            seperate = ","
            line = "*HARP - HRACalc v" & version & " " & currdate & " - Cancer Risk - " & FileInputName
            fila.WriteLine(line) 'Write out the version, time, and file inputs to the top of the file
            SortRef = "REC" & delimiter & "GRP" & delimiter & "NETID" & delimiter & "X" & delimiter & "Y" & delimiter & "RISK_SUM" & delimiter & "SCENARIO" & delimiter & "INH_RISK" & delimiter & "SOIL_RISK" & delimiter & "DERMAL_RISK" & delimiter & "MMILK_RISK" & delimiter & "WATER_RISK" & delimiter & "FISH_RISK" & delimiter &
        "CROP_RISK" & delimiter & "BEEF_RISK" & delimiter & "DAIRY_RISK" & delimiter & "PIG_RISK" & delimiter & "CHICKEN_RISK" & delimiter & "EGG_RISK"
            fila.WriteLine(SortRef)
            ' The title and header go into the by-source file only when it is recreated and a
            ' named source is being written, so appended runs add data rows only.
            If TAppend = True Then
            Else

                line = "*HARP - HRACalc v" & version & " " & currdate & " - Cancer Risk by Receptor and Source -" & FileInputName
                If SrcName <> "All" Then
                    fila2.WriteLine(line)
                End If
                SortRef = "SRC" & delimiter & "REC" & delimiter & "GRP" & delimiter & "NETID" & delimiter & "X" & delimiter & "Y" & delimiter & "RISK_SUM" & delimiter & "SCENARIO" & delimiter & "INH_RISK" & delimiter & "SOIL_RISK" & delimiter & "DERMAL_RISK" & delimiter & "MMILK_RISK" & delimiter & "WATER_RISK" & delimiter & "FISH_RISK" & delimiter &
    "CROP_RISK" & delimiter & "BEEF_RISK" & delimiter & "DAIRY_RISK" & delimiter & "PIG_RISK" & delimiter & "CHICKEN_RISK" & delimiter & "EGG_RISK"

                If SrcName <> "All" Then
                    fila2.WriteLine(SortRef)
                End If

            End If

            ' Every row from 0 to TotalRec - 1 is visited, including rows that no plot-file line
            ' reached.
            For CRii = 0 To TotalRec - 1
                'create a single string of the data for each receptor and write that to a file

                id = CRArray(CRii, 0) & seperate

                ' The identity fields are written as stored, so they show the values from the last
                ' pollutant file that reached this row.
                id = id + CRArray(CRii, 1) & seperate
                id = id + CRArray(CRii, 2) & seperate
                id = id + CRArray(CRii, 3) & seperate
                id = id + CRArray(CRii, 4) & seperate
                ' Column 5 and the pathway columns hold sums over all pollutants and use the same
                ' number format as the per-pollutant file.
                id = id + Format(CRArray(CRii, 5), "0.0###e+00").ToString & seperate
                ' The scenario label is built only from values this routine does not change, so
                ' every pollutant stores the same label.
                id = id + CRArray(CRii, 6) & seperate 'save type of risk
                id = id + Format(CRArray(CRii, 7), "0.0###e+00").ToString & seperate 'save inhalation cancer risk
                id = id + Format(CRArray(CRii, 8), "0.0###e+00").ToString & seperate 'save soil cancer risk
                id = id + Format(CRArray(CRii, 9), "0.0###e+00").ToString & seperate 'save dermal cancer risk
                id = id + Format(CRArray(CRii, 10), "0.0###e+00").ToString & seperate 'save mother's milk cancer risk
                id = id + Format(CRArray(CRii, 11), "0.0###e+00").ToString & seperate 'save water cancer risk
                id = id + Format(CRArray(CRii, 12), "0.0###e+00").ToString & seperate 'save fish cancer risk
                id = id + Format(CRArray(CRii, 13), "0.0###e+00").ToString & seperate 'save crop cancer risk
                id = id + Format(CRArray(CRii, 14), "0.0###e+00").ToString & seperate 'save beef cancer risk
                id = id + Format(CRArray(CRii, 15), "0.0###e+00").ToString & seperate 'save dairy cancer risk
                id = id + Format(CRArray(CRii, 16), "0.0###e+00").ToString & seperate 'save pig cancer risk
                id = id + Format(CRArray(CRii, 17), "0.0###e+00").ToString & seperate 'save broiler cancer risk
                id = id + Format(CRArray(CRii, 18), "0.0###e+00").ToString 'save egg cancer risk

                ' The same RecInd filter applies as for the per-pollutant rows, but here the
                ' 1-based number is CRii + 1. Each by-source row is the summary row with the
                ' source name in front.
                If RecInd = -1 Then 'if no receptor is specific, then write all the data to the new file
                    fila.WriteLine(id)
                    If SrcName <> "All" Then
                        fila2.WriteLine(SrcName & seperate & id)
                    End If
                Else 'if a receptor is specified, then write only such recptor's data to the file
                    If RecInd = CRii + 1 Then
                        fila.WriteLine(id)
                        If SrcName <> "All" Then
                            fila2.WriteLine(SrcName & seperate & id)
                        End If

                    End If
                End If
            Next

            fila.Close()
            fila2.Close()

            sboutlog.AppendLine("Cancer risk breakdown by pollutant and receptor saved to: " & OutputPath & "\" & Title & "CancerRisk.csv") 'write to the log file
            sboutlog.AppendLine("Cancer risk total by receptor saved to: " & OutputPath & "\" & Title & "CancerRiskSumByRec.csv")  'write to the log file
            ' For a named source the by-source file is kept, so its path is logged.
            If SrcName <> "All" Then
                sboutlog.AppendLine("Cancer risk total by receptor and source saved to: " & OutputPath & "\" & Title & "CancerRiskSumByRecBySrc.csv")  'write to the log file
            ElseIf Not TAppend Then
                ' For All there is no source column to fill, so the by-source file created above
                ' is removed, unless it is appended to and holds the rows of earlier runs.
                File.Delete(OutputPath & "\" & Title & "CancerRiskSumByRecBySrc.csv")
            End If
        Catch ex As Exception 'error handling
            ' Reached on any exception inside the Try, including number parsing, array indexing
            ' and duplicate SortedList keys, not only plot-file format problems. Processing stops
            ' there and Err1 is set to True.
            sboutlog.AppendLine("Error reading cancer plotfile.  Check to make sure the selected file is a plotfile or one is specified.")
            Err1 = True
        End Try
    End Sub


End Module
