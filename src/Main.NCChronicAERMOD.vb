' Computes chronic noncancer hazard quotients for every receptor and pollutant from fixed-width
' ground-level concentration files and writes them to comma-separated outputs.
' NCChronicCalculateRiskAERMOD reads one concentration file per pollutant and derives an
' inhalation term plus up to eleven further pathway doses per receptor through the shared pathway
' calculators. It adds these doses into fourteen target-organ quotients. When CalcMethod is
' "Derived" it ranks the pathway doses and reruns the calculators with high-end intakes for the
' two largest. Detail rows are written as they are computed, while a receptor-indexed array builds
' organ totals across pollutants for the summary files written after every pollutant file has been
' read. All inputs come from module-level settings, flags and pollutant tables that must be filled
' before the call.
Partial Module Main


#Region "NCChronicCalculateRisk"


	''' <summary>
	''' Takes no arguments and returns nothing: every input comes from module-level state (paths,
	''' flags, pollutant tables, exposure settings), and every result goes to files and to the
	''' sboutlog builder. Work happens in two phases. The pollutant loop writes one detail row per
	''' receptor and pollutant and accumulates organ totals in OutStruc, then a second loop writes
	''' one summary row per receptor. TotalRec must be at least the number of data lines in each
	''' concentration file, because LineNum - 1 indexes OutStruc rows.
	''' </summary>
	Public Sub NCChronicCalculateRiskAERMOD()
		Dim filefolderdest As String
		' Per-source runs prefix the file name with the source name and a dot. With SrcName "S1"
		' and Title "T" the detail file is OutputPath\S1.TNCChronicRisk.csv, while "All" gives
		' OutputPath\TNCChronicRisk.csv. The same naming rule is repeated for the summary file
		' after the pollutant loop.
		If SrcName <> "All" Then
			filefolderdest = OutputPath & "\" & SrcName & "." & Title & "NCChronicRisk.csv"
		Else
			filefolderdest = OutputPath & "\" & Title & "NCChronicRisk.csv"
		End If
		' The StreamWriter(path) constructor creates the file or truncates an existing one, so
		' each run replaces earlier detail output. The writer stays open across all pollutant
		' files and is closed once the outer loop ends.
		Dim NCChronicOutFile As New System.IO.StreamWriter(filefolderdest)

		Dim delim As String = ","
		Dim RecLine As String
		Dim buffer As String
		Dim reclinca As String
		' LineNum is the 1-based position of the current receptor within the current concentration
		' file. It is reset to zero on every "*" line, so numbering restarts after each file's
		' header block. It becomes the REC column and, minus one, the OutStruc row.
		Dim LineNum As Integer = 0
		Dim k As Integer

		Dim AERMODFile As System.IO.StreamReader
		Dim aline, keyword As String
		Dim regdesc, grid As String
		Dim xutm, yutm As Double

		Dim CHI_GLC As Double  '(ug/m3)
		Dim PathwayCol2, PathwayCol3, PathwayCol4 As Double

		' THQ accumulates the fourteen target-organ quotients for one receptor and pollutant. CHHQ
		' and CSS are flag sets over the same fourteen organs: CHHQ marks organs that receive the
		' inhalation quotient, and CSS marks organs that receive the other pathways' quotients.
		' Despite the shared prefix, the CSS flag set has nothing to do with the CSS_ dose
		' variables below.
		Dim THQ As TOHIs
		Dim CHHQ As TOHQinh
		Dim CSS As TOHQoral

		' Both divisors are read with Val from the pollutant table for every receptor. Val returns
		' 0 for text that does not start with a number. A Double divided by a zero Single gives
		' Infinity, or NaN when the dose is also zero, instead of raising an error, so such values
		' pass into the output as they are.
		Dim INH_ADJ_FACTOR As Single
		Dim ORAL_ADJ_FACTOR As Single

		' The CSS_ variables hold each pathway's MMChronicDose, summed later as the oral input to
		' the mother's milk calculation. They are assigned only when the pathway's flag is set and
		' are never reset between receptors or pollutants. A disabled pathway therefore keeps
		' contributing whatever it last held, which is zero if it was never assigned.
		Dim CSS_S As Double
		Dim CSS_FG As Double
		Dim CSS_W As Double
		Dim CSS_D, CSS_BD, CSS_DD, CSS_CD, CSS_PD, CSS_PRD, CSS_ED As Double
		Dim CHI_mmilk As Double '(ug/m3)
		Dim CDI_FG As Double  'Fish pathway
		Dim CDI_W As Double  'Drinking Water pathway
		Dim CDI_S As Double  'Soil pathway
		' The CDI_ variables hold each pathway's ChronicDose for the receptor. They feed the organ
		' quotients, the dose columns of the detail row and, in Derived mode, the ranking that
		' picks the second and third drivers. Like the CSS_ values, they persist between receptors
		' when their pathway is disabled.
		Dim CDI_D As Double
		Dim CDI_DD As Double
		Dim CDI_BD As Double
		Dim CDI_PD As Double
		Dim CDI_PRD As Double
		Dim CDI_CD As Double
		Dim CDI_ED As Double
		Dim CDI_mmilk As Double   'Derived Mothers Milk pathway
		Dim NCScenario As String

		'Output Arrays
		Dim InhRiskO As InhRisk
		' Result structures returned by the pathway calculators. Two members are read from each:
		' ChronicDose for the receptor and MMChronicDose for the mother's milk input.
		Dim SoilRiskO As SoilRisk
		Dim DermalRiskO As DermalRisk
		Dim WaterRiskO As WaterRisk
		Dim FishRiskO As FishRisk
		Dim ExposedRiskO As ExposedRisk
		Dim LeafyRiskO As LeafyRisk
		Dim ProtectedRiskO As ProtectedRisk
		Dim RootRiskO As RootRisk
		Dim BeefRiskO As BeefRisk
		Dim DairyRiskO As DairyRisk
		Dim PorkRiskO As PorkRisk
		Dim PoultryRiskO As PoultryRisk
		Dim EggsRiskO As EggsRisk
		Dim MMotherRiskO As Double

		' These hold the Derived-mode rerun done for the mother's milk pathway. Only their
		' MMChronicDose is read, to refresh the CSS_ values and CHI_mmilk before the milk dose is
		' recomputed.
		Dim HighEndInhCalc As InhRisk
		Dim HighEndSoilCalc As SoilRisk
		Dim HighEndDermalCalc As DermalRisk
		Dim HighEndWaterCalc As WaterRisk
		Dim HighEndFishCalc As FishRisk
		Dim HighEndExposedCropCalc As ExposedRisk
		Dim HighEndLeafyCalc As LeafyRisk
		Dim HighEndProtectedCalc As ProtectedRisk
		Dim HighEndRootCalc As RootRisk
		Dim HighEndBeefCalc As BeefRisk
		Dim HighEndDairyCalc As DairyRisk
		Dim HighEndPorkCalc As PorkRisk
		Dim HighEndPoultryCalc As PoultryRisk
		Dim HighEndEggsCalc As EggsRisk
		Dim HighEndMMotherCalc As Double
		' Per-pathway percentile choices for Derived mode, each member holding "HighEnd" or
		' "Mean". HighPerEggsCalc carries the receptor's choices and MMIntakeP the mother's. They
		' are passed as the two percentile arguments of every calculator in the final Derived
		' pass.
		Dim HighPerEggsCalc As DIntakeP
		Dim MMIntakeP As MDIntakeP

		' SortedList keeps entries ordered by key ascending. Here the keys are dose values and the
		' values are pathway names, so the entry at the last index names the largest dose and the
		' one before it the second largest.
		Dim TotalDoseArr As SortedList
		Dim HighEndDoseArr As SortedList
		' DominantPathway and HighEndPathway name the two largest mother inputs. tothiname and
		' tothiname2 name the two largest receptor doses, and are copied to RouteName and
		' RouteName2 for output.
		Dim DominantPathway As String
		Dim HighEndPathway As String
		Dim tothiname As String
		Dim tothiname2 As String
		Dim RouteName, RouteName2 As String
		Dim temptothi As Double

		' druntemp2 is the zero-based receptor row used when writing the summary files; doutname
		' and drun are that step's file name and output line.
		Dim druntemp2 As Integer
		Dim doutname As String
		Dim drun As String

		' The first line of the detail file, and likewise of the summary file later, is a banner
		' marked with a leading "*" that carries the version, the current date and the input file
		' name.
		RecLine = "*HARP - HRACalc v" & version & " " & currdate & " - Chronic Risk -" & FileInputName
		NCChronicOutFile.WriteLine(RecLine)
		' This column order must match the order in which buffer and reclinca are built below:
		' eight receptor and pollutant fields, the scenario, fourteen organ quotients, DETAILS,
		' the inhalation concentration, eleven pathway doses and three driver names.
		RecLine = "REC,GRP,NETID,X,Y,CONC,POLID,POLABBREV,SCENARIO,CV,CNS,IMMUN,KIDNEY,GILV,REPRO/DEVEL,RESP,SKIN,EYE,BONE/TEETH,ENDO,BLOOD,ODOR,GENERAL,DETAILS,INH_CONC,SOIL_DOSE,DERMAL_DOSE,MMILK_DOSE,WATER_DOSE,FISH_DOSE,CROP_DOSE,BEEF_DOSE,DAIRY_DOSE,PIG_DOSE,CHICKEN_DOSE,EGG_DOSE,1ST_DRIVER,2ND_DRIVER,3RD_DRIVER"
		NCChronicOutFile.WriteLine(RecLine)

		' OutStruc has one row per receptor and twenty columns. Columns 0-5 hold receptor number,
		' the two text fields, X, Y and scenario, and are overwritten by each pollutant. Columns
		' 6-19 hold the fourteen organ quotients summed across pollutants. Declared without a
		' type, its elements start as Nothing, which the late-bound += treats as zero on the first
		' pollutant.
		Dim OutStruc(TotalRec - 1, 19)

        ' One pass per pollutant, with the count taken from the text of the first xmlPollutantNum
        ' node. Pollutant k reads concentration file rectArrayGLCs(k, 0) and its table rows at
        ' index k + 2 in rectArrayPol and rectArrayPathway. A count of zero skips the loop and
        ' leaves OutStruc unfilled.
        For k = 0 To CDbl(xmlPollutantNum(0).InnerText) - 1
            ' --- Open AERMOD output file
            AERMODFile = New System.IO.StreamReader(rectArrayGLCs(k, 0))
            ' Main processing loop
            Do While AERMODFile.Peek >= 0
                ' Peek returns -1 at end of stream, which ends the loop. Each line is classified
                ' by its first character: "*" lines are headers, and everything else is a receptor
                ' record.
                buffer = ""
                aline = AERMODFile.ReadLine
                keyword = Left(aline, 1)
                If keyword = "*" Then
                    ' Resetting on each header line lets a file carry several of them. The
                    ' receptor counter starts again at 1 with the first data line that follows.
                    LineNum = 0
                End If
                If keyword <> "*" Then
                    ' Every non-"*" line, a blank one included, counts as a receptor and must
                    ' carry numeric text at the fixed positions below. CDbl raises
                    ' InvalidCastException on blank or non-numeric fields, and the exception
                    ' propagates out of this method.
                    LineNum = LineNum + 1
                    ' --- Extract fields to save in receptor arrays
                    CHI_GLC = CDbl(Mid(aline, 29, 14))
                    ' Fields are fixed width and 1-based: the concentration occupies columns
                    ' 29-42, the first text field 80-87 and the second 100-107, both
                    ' right-trimmed. For a line shorter than 80 characters, Mid returns an empty
                    ' string for the text fields instead of failing.
                    regdesc = RTrim(Mid(aline, 80, 8))

                    ' X and Y are the first two 14-character fields, columns 1-14 and 15-28.
                    xutm = CDbl(Left(aline, 14)) 'utm x
                    yutm = CDbl(Mid(aline, 15, 14)) 'utm y

                    grid = RTrim(Mid(aline, 100, 8)) 'grid
                    ' These three values come from the pollutant's pathway row, not from the
                    ' receptor line, so every receptor of a pollutant uses the same ones. Column 2
                    ' feeds the water, beef, dairy, pig, chicken and egg calculators. Column 3
                    ' feeds fish, and column 4 feeds beef and dairy.
                    PathwayCol2 = CDbl(rectArrayPathway(k + 2, 2))
                    PathwayCol3 = CDbl(rectArrayPathway(k + 2, 3))
                    PathwayCol4 = CDbl(rectArrayPathway(k + 2, 4))

                    ' buffer holds the first eight CSV fields and ends with a delimiter. The
                    ' pollutant abbreviation is wrapped in double quotes so that a comma inside it
                    ' does not split the field; the numbers are written with plain ToString.
                    buffer = LineNum.ToString() & delim & regdesc & delim & grid & delim & xutm.ToString() & delim & yutm.ToString() & delim &
                             CHI_GLC.ToString() & delim & rectArrayPol(k + 2, 0).ToString() & delim & """" & rectArrayPol(k + 2, 1).ToString() & """" & delim
                    'Run routine to caclulate risk

                    Select Case CalcMethod
                        ' IntakePercentile is module-level and is set again for each receptor.
                        ' Derived mode starts its first pass from "HighEnd". Any other CalcMethod
                        ' leaves IntakePercentile at whatever it held before.
                        Case "HighEnd"
                            IntakePercentile = "HighEnd"
                        Case "Mean"
                            IntakePercentile = "Mean"
                        Case "Derived"
                            IntakePercentile = "HighEnd"
                    End Select
                    ' All twenty-eight flags are cleared before being set from the table, so no
                    ' flag carries over from the previous pollutant. They depend only on k, so
                    ' every receptor of one pollutant gets the same flags.
                    CHHQ.CV = False : CHHQ.CNS = False : CHHQ.IMMUN = False : CHHQ.KIDNEY = False
                    CHHQ.GILV = False : CHHQ.REPRODEVEL = False : CHHQ.RESP = False : CHHQ.SKIN = False
                    CHHQ.EYE = False : CHHQ.BONETEETH = False : CHHQ.ENDO = False : CHHQ.BLOOD = False
                    CHHQ.ODOR = False : CHHQ.GENERAL = False

                    CSS.CV = False : CSS.CNS = False : CSS.IMMUN = False : CSS.KIDNEY = False
                    CSS.GILV = False : CSS.REPRODEVEL = False : CSS.RESP = False : CSS.SKIN = False
                    CSS.EYE = False : CSS.BONETEETH = False : CSS.ENDO = False : CSS.BLOOD = False
                    CSS.ODOR = False : CSS.GENERAL = False

                    ' Columns 23-36 of the pollutant row switch on the inhalation organs, and
                    ' columns 37-50 the other organs. Both use the order CV, CNS, IMMUN, KIDNEY,
                    ' GILV, REPRODEVEL, RESP, SKIN, EYE, BONETEETH, ENDO, BLOOD, ODOR, GENERAL.
                    ' Each cell is converted to Boolean by the If test.
                    If rectArrayPol(k + 2, 23) Then CHHQ.CV = True
                    If rectArrayPol(k + 2, 24) Then CHHQ.CNS = True
                    If rectArrayPol(k + 2, 25) Then CHHQ.IMMUN = True
                    If rectArrayPol(k + 2, 26) Then CHHQ.KIDNEY = True
                    If rectArrayPol(k + 2, 27) Then CHHQ.GILV = True
                    If rectArrayPol(k + 2, 28) Then CHHQ.REPRODEVEL = True
                    If rectArrayPol(k + 2, 29) Then CHHQ.RESP = True
                    If rectArrayPol(k + 2, 30) Then CHHQ.SKIN = True
                    If rectArrayPol(k + 2, 31) Then CHHQ.EYE = True
                    If rectArrayPol(k + 2, 32) Then CHHQ.BONETEETH = True
                    If rectArrayPol(k + 2, 33) Then CHHQ.ENDO = True
                    If rectArrayPol(k + 2, 34) Then CHHQ.BLOOD = True
                    If rectArrayPol(k + 2, 35) Then CHHQ.ODOR = True
                    If rectArrayPol(k + 2, 36) Then CHHQ.GENERAL = True

                    If rectArrayPol(k + 2, 37) Then CSS.CV = True
                    If rectArrayPol(k + 2, 38) Then CSS.CNS = True
                    If rectArrayPol(k + 2, 39) Then CSS.IMMUN = True
                    If rectArrayPol(k + 2, 40) Then CSS.KIDNEY = True
                    If rectArrayPol(k + 2, 41) Then CSS.GILV = True
                    If rectArrayPol(k + 2, 42) Then CSS.REPRODEVEL = True
                    If rectArrayPol(k + 2, 43) Then CSS.RESP = True
                    If rectArrayPol(k + 2, 44) Then CSS.SKIN = True
                    If rectArrayPol(k + 2, 45) Then CSS.EYE = True
                    If rectArrayPol(k + 2, 46) Then CSS.BONETEETH = True
                    If rectArrayPol(k + 2, 47) Then CSS.ENDO = True
                    If rectArrayPol(k + 2, 48) Then CSS.BLOOD = True
                    If rectArrayPol(k + 2, 49) Then CSS.ODOR = True
                    If rectArrayPol(k + 2, 50) Then CSS.GENERAL = True


                    ' Every organ starts from zero for each receptor and pollutant. The inhalation
                    ' block then assigns, and the other pathway blocks add.
                    THQ.CV = 0 : THQ.CNS = 0 : THQ.IMMUN = 0 : THQ.KIDNEY = 0
                    THQ.GILV = 0 : THQ.REPRODEVEL = 0 : THQ.RESP = 0 : THQ.SKIN = 0
                    THQ.EYE = 0 : THQ.BONETEETH = 0 : THQ.ENDO = 0 : THQ.BLOOD = 0
                    THQ.ODOR = 0 : THQ.GENERAL = 0


                    ' Column 6 divides the inhalation concentration, and column 7 divides every
                    ' other pathway's dose, when building organ quotients.
                    INH_ADJ_FACTOR = Val(rectArrayPol(k + 2, 6))

                    ORAL_ADJ_FACTOR = Val(rectArrayPol(k + 2, 7))

                    ' FlagInh is forced on here, so the inhalation block below runs for every
                    ' receptor. The concentration therefore always enters the quotients of the
                    ' organs flagged in CHHQ.
                    FlagInh = True
                    If FlagInh = True Then
                        ' In this first pass the same IntakePercentile is passed for both the
                        ' receptor and the mother percentile arguments.
                        InhRiskO = InhalationCalc(FlagTier2, CHI_GLC, GLCAdjFactor, Val(rectArrayPol(k + 2, 3)),
                                                  RecType, CalcMethod, WorkerEF, DBRType1, IntakePercentile,
                                                  IntakePercentile, FlagFAH3rdTrito16, FlagFAH16to70)
                        ' CHI_mmilk keeps the inhalation result's MMChronicDose for the mother's
                        ' milk step. The inhalation quotients below are assigned rather than
                        ' added, because they are the first term of each organ. Example: CHI_GLC =
                        ' 2 and a column-6 value of 4 give 0.5 for every organ flagged in CHHQ.
                        ' Unflagged organs stay at 0 and can still pick up the other pathway
                        ' terms.
                        CHI_mmilk = InhRiskO.MMChronicDose
                        'Adding out by media for array
                        If CHHQ.CV = True Then THQ.CV = CHI_GLC / INH_ADJ_FACTOR
                        If CHHQ.CNS = True Then THQ.CNS = CHI_GLC / INH_ADJ_FACTOR
                        If CHHQ.IMMUN = True Then THQ.IMMUN = CHI_GLC / INH_ADJ_FACTOR
                        If CHHQ.KIDNEY = True Then THQ.KIDNEY = CHI_GLC / INH_ADJ_FACTOR
                        If CHHQ.GILV = True Then THQ.GILV = CHI_GLC / INH_ADJ_FACTOR
                        If CHHQ.REPRODEVEL = True Then THQ.REPRODEVEL = CHI_GLC / INH_ADJ_FACTOR
                        If CHHQ.RESP = True Then THQ.RESP = CHI_GLC / INH_ADJ_FACTOR
                        If CHHQ.SKIN = True Then THQ.SKIN = CHI_GLC / INH_ADJ_FACTOR
                        If CHHQ.EYE = True Then THQ.EYE = CHI_GLC / INH_ADJ_FACTOR
                        If CHHQ.BONETEETH = True Then THQ.BONETEETH = CHI_GLC / INH_ADJ_FACTOR
                        If CHHQ.ENDO = True Then THQ.ENDO = CHI_GLC / INH_ADJ_FACTOR
                        If CHHQ.BLOOD = True Then THQ.BLOOD = CHI_GLC / INH_ADJ_FACTOR
                        If CHHQ.ODOR = True Then THQ.ODOR = CHI_GLC / INH_ADJ_FACTOR
                        If CHHQ.GENERAL = True Then THQ.GENERAL = CHI_GLC / INH_ADJ_FACTOR
                    End If

                    ' Soil is driven by the receptor's concentration and pollutant columns 4, 74
                    ' and 75. SoilMixingRate and Deposition are shared with the dermal and crop
                    ' calculators.
                    If FlagSoil = True Then
                        SoilRiskO = SoilCalc(FlagTier2, CHI_GLC, Val(rectArrayPol(k + 2, 4)), RecType,
                                            CalcMethod, WorkerEF, SoilMixingRate, Deposition,
                                            IntakePercentile, IntakePercentile,
                                            Val(rectArrayPol(k + 2, 74)), Val(rectArrayPol(k + 2, 75)))
                        ' Every non-inhalation pathway adds its ChronicDose divided by the
                        ' column-7 value to each organ flagged in CSS. Continuing the example, a
                        ' soil dose of 0.01 with a column-7 value of 0.02 adds 0.5, bringing an
                        ' organ flagged for both routes to 1.0. The same pattern repeats for each
                        ' pathway below.
                        CDI_S = SoilRiskO.ChronicDose
                        CSS_S = SoilRiskO.MMChronicDose

                        'Adding out by media for array
                        If CSS.CV = True Then THQ.CV = THQ.CV + CDI_S / ORAL_ADJ_FACTOR
                        If CSS.CNS = True Then THQ.CNS = THQ.CNS + CDI_S / ORAL_ADJ_FACTOR
                        If CSS.IMMUN = True Then THQ.IMMUN = THQ.IMMUN + CDI_S / ORAL_ADJ_FACTOR
                        If CSS.KIDNEY = True Then THQ.KIDNEY = THQ.KIDNEY + CDI_S / ORAL_ADJ_FACTOR
                        If CSS.GILV = True Then THQ.GILV = THQ.GILV + CDI_S / ORAL_ADJ_FACTOR
                        If CSS.REPRODEVEL = True Then THQ.REPRODEVEL = THQ.REPRODEVEL + CDI_S / ORAL_ADJ_FACTOR
                        If CSS.RESP = True Then THQ.RESP = THQ.RESP + CDI_S / ORAL_ADJ_FACTOR
                        If CSS.SKIN = True Then THQ.SKIN = THQ.SKIN + CDI_S / ORAL_ADJ_FACTOR
                        If CSS.EYE = True Then THQ.EYE = THQ.EYE + CDI_S / ORAL_ADJ_FACTOR
                        If CSS.BONETEETH = True Then THQ.BONETEETH = THQ.BONETEETH + CDI_S / ORAL_ADJ_FACTOR
                        If CSS.ENDO = True Then THQ.ENDO = THQ.ENDO + CDI_S / ORAL_ADJ_FACTOR
                        If CSS.BLOOD = True Then THQ.BLOOD = THQ.BLOOD + CDI_S / ORAL_ADJ_FACTOR
                        If CSS.ODOR = True Then THQ.ODOR = THQ.ODOR + CDI_S / ORAL_ADJ_FACTOR
                        If CSS.GENERAL = True Then THQ.GENERAL = THQ.GENERAL + CDI_S / ORAL_ADJ_FACTOR
                    End If

                    ' Dermal uses the same column 4 and 74 inputs as soil, but column 78 and
                    ' DermalClimate in place of column 75, and it gets no WorkerEF argument. Its
                    ' dose is added to the organ quotients with the same column-7 divisor as the
                    ' ingestion pathways.
                    If FlagDermal = True Then
                        DermalRiskO = DermalCalc(FlagTier2, CHI_GLC, Val(rectArrayPol(k + 2, 4)), RecType,
                                               CalcMethod, SoilMixingRate, Deposition,
                                                IntakePercentile, IntakePercentile,
                                                Val(rectArrayPol(k + 2, 74)), Val(rectArrayPol(k + 2, 78)), DermalClimate)
                        CDI_D = DermalRiskO.ChronicDose
                        CSS_D = DermalRiskO.MMChronicDose
                        'Adding out by media for array
                        If CSS.CV = True Then THQ.CV = THQ.CV + CDI_D / ORAL_ADJ_FACTOR
                        If CSS.CNS = True Then THQ.CNS = THQ.CNS + CDI_D / ORAL_ADJ_FACTOR
                        If CSS.IMMUN = True Then THQ.IMMUN = THQ.IMMUN + CDI_D / ORAL_ADJ_FACTOR
                        If CSS.KIDNEY = True Then THQ.KIDNEY = THQ.KIDNEY + CDI_D / ORAL_ADJ_FACTOR
                        If CSS.GILV = True Then THQ.GILV = THQ.GILV + CDI_D / ORAL_ADJ_FACTOR
                        If CSS.REPRODEVEL = True Then THQ.REPRODEVEL = THQ.REPRODEVEL + CDI_D / ORAL_ADJ_FACTOR
                        If CSS.RESP = True Then THQ.RESP = THQ.RESP + CDI_D / ORAL_ADJ_FACTOR
                        If CSS.SKIN = True Then THQ.SKIN = THQ.SKIN + CDI_D / ORAL_ADJ_FACTOR
                        If CSS.EYE = True Then THQ.EYE = THQ.EYE + CDI_D / ORAL_ADJ_FACTOR
                        If CSS.BONETEETH = True Then THQ.BONETEETH = THQ.BONETEETH + CDI_D / ORAL_ADJ_FACTOR
                        If CSS.ENDO = True Then THQ.ENDO = THQ.ENDO + CDI_D / ORAL_ADJ_FACTOR
                        If CSS.BLOOD = True Then THQ.BLOOD = THQ.BLOOD + CDI_D / ORAL_ADJ_FACTOR
                        If CSS.ODOR = True Then THQ.ODOR = THQ.ODOR + CDI_D / ORAL_ADJ_FACTOR
                        If CSS.GENERAL = True Then THQ.GENERAL = THQ.GENERAL + CDI_D / ORAL_ADJ_FACTOR
                    End If

                    ' Water is driven by pathway column 2 instead of the receptor's concentration,
                    ' together with the HWater settings. None of its arguments come from the
                    ' receptor line, so every receptor of a pollutant passes it the same inputs.
                    If FlagWater = True Then
                        WaterRiskO = WaterCalc(FlagTier2, PathwayCol2, Val(rectArrayPol(k + 2, 4)), RecType, CalcMethod,
                                          WorkerEF, Deposition, IntakePercentile, IntakePercentile, HWaterSA,
                                          HWaterVolume, HWaterVolYear, HWaterFraction)

                        CDI_W = WaterRiskO.ChronicDose
                        CSS_W = WaterRiskO.MMChronicDose

                        'Adding out by media for array
                        If CSS.CV = True Then THQ.CV = THQ.CV + CDI_W / ORAL_ADJ_FACTOR
                        If CSS.CNS = True Then THQ.CNS = THQ.CNS + CDI_W / ORAL_ADJ_FACTOR
                        If CSS.IMMUN = True Then THQ.IMMUN = THQ.IMMUN + CDI_W / ORAL_ADJ_FACTOR
                        If CSS.KIDNEY = True Then THQ.KIDNEY = THQ.KIDNEY + CDI_W / ORAL_ADJ_FACTOR
                        If CSS.GILV = True Then THQ.GILV = THQ.GILV + CDI_W / ORAL_ADJ_FACTOR
                        If CSS.REPRODEVEL = True Then THQ.REPRODEVEL = THQ.REPRODEVEL + CDI_W / ORAL_ADJ_FACTOR
                        If CSS.RESP = True Then THQ.RESP = THQ.RESP + CDI_W / ORAL_ADJ_FACTOR
                        If CSS.SKIN = True Then THQ.SKIN = THQ.SKIN + CDI_W / ORAL_ADJ_FACTOR
                        If CSS.EYE = True Then THQ.EYE = THQ.EYE + CDI_W / ORAL_ADJ_FACTOR
                        If CSS.BONETEETH = True Then THQ.BONETEETH = THQ.BONETEETH + CDI_W / ORAL_ADJ_FACTOR
                        If CSS.ENDO = True Then THQ.ENDO = THQ.ENDO + CDI_W / ORAL_ADJ_FACTOR
                        If CSS.BLOOD = True Then THQ.BLOOD = THQ.BLOOD + CDI_W / ORAL_ADJ_FACTOR
                        If CSS.ODOR = True Then THQ.ODOR = THQ.ODOR + CDI_W / ORAL_ADJ_FACTOR
                        If CSS.GENERAL = True Then THQ.GENERAL = THQ.GENERAL + CDI_W / ORAL_ADJ_FACTOR
                    End If

                    ' Fish takes pathway column 3, pollutant column 76 and the FWater settings. As
                    ' with water, none of its inputs come from the receptor line.
                    If FlagFish = True Then
                        FishRiskO = FishCalc(FlagTier2, PathwayCol3, Val(rectArrayPol(k + 2, 4)), RecType, CalcMethod, WorkerEF, Deposition,
                                            IntakePercentile, IntakePercentile, FWaterSA, FWaterVolume, FWaterVolYear,
                                            FWaterFraction, Val(rectArrayPol(k + 2, 76)))
                        CDI_FG = FishRiskO.ChronicDose
                        CSS_FG = FishRiskO.MMChronicDose

                        'Adding out by media for array
                        If CSS.CV = True Then THQ.CV = THQ.CV + CDI_FG / ORAL_ADJ_FACTOR
                        If CSS.CNS = True Then THQ.CNS = THQ.CNS + CDI_FG / ORAL_ADJ_FACTOR
                        If CSS.IMMUN = True Then THQ.IMMUN = THQ.IMMUN + CDI_FG / ORAL_ADJ_FACTOR
                        If CSS.KIDNEY = True Then THQ.KIDNEY = THQ.KIDNEY + CDI_FG / ORAL_ADJ_FACTOR
                        If CSS.GILV = True Then THQ.GILV = THQ.GILV + CDI_FG / ORAL_ADJ_FACTOR
                        If CSS.REPRODEVEL = True Then THQ.REPRODEVEL = THQ.REPRODEVEL + CDI_FG / ORAL_ADJ_FACTOR
                        If CSS.RESP = True Then THQ.RESP = THQ.RESP + CDI_FG / ORAL_ADJ_FACTOR
                        If CSS.SKIN = True Then THQ.SKIN = THQ.SKIN + CDI_FG / ORAL_ADJ_FACTOR
                        If CSS.EYE = True Then THQ.EYE = THQ.EYE + CDI_FG / ORAL_ADJ_FACTOR
                        If CSS.BONETEETH = True Then THQ.BONETEETH = THQ.BONETEETH + CDI_FG / ORAL_ADJ_FACTOR
                        If CSS.ENDO = True Then THQ.ENDO = THQ.ENDO + CDI_FG / ORAL_ADJ_FACTOR
                        If CSS.BLOOD = True Then THQ.BLOOD = THQ.BLOOD + CDI_FG / ORAL_ADJ_FACTOR
                        If CSS.ODOR = True Then THQ.ODOR = THQ.ODOR + CDI_FG / ORAL_ADJ_FACTOR
                        If CSS.GENERAL = True Then THQ.GENERAL = THQ.GENERAL + CDI_FG / ORAL_ADJ_FACTOR
                    End If


                    ' The crop dose is the sum of four calculators that share every argument
                    ' except one pollutant column and one per-crop setting. Exposed uses column 66
                    ' with HExposed, leafy 65 with HLeafy, root 68 with HRoot, and protected 67
                    ' with HProtected. The 0.15 literal is passed alike to every crop and animal
                    ' calculator.
                    If FlagCrop = True Then

                        ExposedRiskO = ExposedCalc(FlagTier2, CHI_GLC, Val(rectArrayPol(k + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(k + 2, 74)), Val(rectArrayPol(k + 2, 75)), Val(rectArrayPol(k + 2, 66)), HExposed)

                        LeafyRiskO = LeafyCalc(FlagTier2, CHI_GLC, Val(rectArrayPol(k + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(k + 2, 74)), Val(rectArrayPol(k + 2, 75)), Val(rectArrayPol(k + 2, 65)), HLeafy)

                        RootRiskO = RootCalc(FlagTier2, CHI_GLC, Val(rectArrayPol(k + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(k + 2, 74)), Val(rectArrayPol(k + 2, 75)), Val(rectArrayPol(k + 2, 68)), HRoot)


                        ProtectedRiskO = ProtectedCalc(FlagTier2, CHI_GLC, Val(rectArrayPol(k + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(k + 2, 74)), Val(rectArrayPol(k + 2, 75)), Val(rectArrayPol(k + 2, 67)), HProtected)

                        ' The receptor dose and the mother's input are both plain sums of the four
                        ' crop results. CROP therefore appears as a single dose column and a
                        ' single candidate in the driver ranking.
                        CDI_CD = ExposedRiskO.ChronicDose + LeafyRiskO.ChronicDose + RootRiskO.ChronicDose + ProtectedRiskO.ChronicDose
                        CSS_CD = ExposedRiskO.MMChronicDose + LeafyRiskO.MMChronicDose + RootRiskO.MMChronicDose + ProtectedRiskO.MMChronicDose

                        'Adding out by media for array
                        If CSS.CV = True Then THQ.CV = THQ.CV + CDI_CD / ORAL_ADJ_FACTOR
                        If CSS.CNS = True Then THQ.CNS = THQ.CNS + CDI_CD / ORAL_ADJ_FACTOR
                        If CSS.IMMUN = True Then THQ.IMMUN = THQ.IMMUN + CDI_CD / ORAL_ADJ_FACTOR
                        If CSS.KIDNEY = True Then THQ.KIDNEY = THQ.KIDNEY + CDI_CD / ORAL_ADJ_FACTOR
                        If CSS.GILV = True Then THQ.GILV = THQ.GILV + CDI_CD / ORAL_ADJ_FACTOR
                        If CSS.REPRODEVEL = True Then THQ.REPRODEVEL = THQ.REPRODEVEL + CDI_CD / ORAL_ADJ_FACTOR
                        If CSS.RESP = True Then THQ.RESP = THQ.RESP + CDI_CD / ORAL_ADJ_FACTOR
                        If CSS.SKIN = True Then THQ.SKIN = THQ.SKIN + CDI_CD / ORAL_ADJ_FACTOR
                        If CSS.EYE = True Then THQ.EYE = THQ.EYE + CDI_CD / ORAL_ADJ_FACTOR
                        If CSS.BONETEETH = True Then THQ.BONETEETH = THQ.BONETEETH + CDI_CD / ORAL_ADJ_FACTOR
                        If CSS.ENDO = True Then THQ.ENDO = THQ.ENDO + CDI_CD / ORAL_ADJ_FACTOR
                        If CSS.BLOOD = True Then THQ.BLOOD = THQ.BLOOD + CDI_CD / ORAL_ADJ_FACTOR
                        If CSS.ODOR = True Then THQ.ODOR = THQ.ODOR + CDI_CD / ORAL_ADJ_FACTOR
                        If CSS.GENERAL = True Then THQ.GENERAL = THQ.GENERAL + CDI_CD / ORAL_ADJ_FACTOR
                    End If

                    ' Beef takes pathway columns 4 and 2 instead of the receptor concentration. It
                    ' also takes the BDWater settings it shares with dairy, its own water and
                    ' grazing fractions, HBeef, a literal 0, and pollutant columns 65 and 72.
                    If FlagBeef = True Then
                        BeefRiskO = BeefCalc(FlagTier2, PathwayCol4, PathwayCol2, Val(rectArrayPol(k + 2, 4)), RecType, CalcMethod, WorkerEF,
                                         0.15F, Deposition, IntakePercentile, IntakePercentile,
                                         Val(rectArrayPol(k + 2, 74)), Val(rectArrayPol(k + 2, 75)),
                                         BDWaterSA, BDWaterVolume, BDWaterVolYear, BWaterFraction, 0, BGrazingFraction,
                                         HBeef, Val(rectArrayPol(k + 2, 65)), Val(rectArrayPol(k + 2, 72)))
                        CDI_BD = BeefRiskO.ChronicDose
                        CSS_BD = BeefRiskO.MMChronicDose
                        'Adding out by media for array
                        If CSS.CV = True Then THQ.CV = THQ.CV + CDI_BD / ORAL_ADJ_FACTOR
                        If CSS.CNS = True Then THQ.CNS = THQ.CNS + CDI_BD / ORAL_ADJ_FACTOR
                        If CSS.IMMUN = True Then THQ.IMMUN = THQ.IMMUN + CDI_BD / ORAL_ADJ_FACTOR
                        If CSS.KIDNEY = True Then THQ.KIDNEY = THQ.KIDNEY + CDI_BD / ORAL_ADJ_FACTOR
                        If CSS.GILV = True Then THQ.GILV = THQ.GILV + CDI_BD / ORAL_ADJ_FACTOR
                        If CSS.REPRODEVEL = True Then THQ.REPRODEVEL = THQ.REPRODEVEL + CDI_BD / ORAL_ADJ_FACTOR
                        If CSS.RESP = True Then THQ.RESP = THQ.RESP + CDI_BD / ORAL_ADJ_FACTOR
                        If CSS.SKIN = True Then THQ.SKIN = THQ.SKIN + CDI_BD / ORAL_ADJ_FACTOR
                        If CSS.EYE = True Then THQ.EYE = THQ.EYE + CDI_BD / ORAL_ADJ_FACTOR
                        If CSS.BONETEETH = True Then THQ.BONETEETH = THQ.BONETEETH + CDI_BD / ORAL_ADJ_FACTOR
                        If CSS.ENDO = True Then THQ.ENDO = THQ.ENDO + CDI_BD / ORAL_ADJ_FACTOR
                        If CSS.BLOOD = True Then THQ.BLOOD = THQ.BLOOD + CDI_BD / ORAL_ADJ_FACTOR
                        If CSS.ODOR = True Then THQ.ODOR = THQ.ODOR + CDI_BD / ORAL_ADJ_FACTOR
                        If CSS.GENERAL = True Then THQ.GENERAL = THQ.GENERAL + CDI_BD / ORAL_ADJ_FACTOR
                    End If

                    ' Dairy mirrors the beef call, with DWaterFraction, DGrazingFraction, HDairy
                    ' and pollutant column 69 in place of the beef-specific values.
                    If FlagDairy = True Then
                        DairyRiskO = DairyCalc(FlagTier2, PathwayCol4, PathwayCol2, Val(rectArrayPol(k + 2, 4)), RecType, CalcMethod, WorkerEF,
                                               0.15F, Deposition, IntakePercentile, IntakePercentile,
                                               Val(rectArrayPol(k + 2, 74)), Val(rectArrayPol(k + 2, 75)),
                                               BDWaterSA, BDWaterVolume, BDWaterVolYear, DWaterFraction, 0, DGrazingFraction,
                                               HDairy, Val(rectArrayPol(k + 2, 65)), Val(rectArrayPol(k + 2, 69)))
                        CDI_DD = DairyRiskO.ChronicDose
                        CSS_DD = DairyRiskO.MMChronicDose
                        'Adding out by media for array
                        If CSS.CV = True Then THQ.CV = THQ.CV + CDI_DD / ORAL_ADJ_FACTOR
                        If CSS.CNS = True Then THQ.CNS = THQ.CNS + CDI_DD / ORAL_ADJ_FACTOR
                        If CSS.IMMUN = True Then THQ.IMMUN = THQ.IMMUN + CDI_DD / ORAL_ADJ_FACTOR
                        If CSS.KIDNEY = True Then THQ.KIDNEY = THQ.KIDNEY + CDI_DD / ORAL_ADJ_FACTOR
                        If CSS.GILV = True Then THQ.GILV = THQ.GILV + CDI_DD / ORAL_ADJ_FACTOR
                        If CSS.REPRODEVEL = True Then THQ.REPRODEVEL = THQ.REPRODEVEL + CDI_DD / ORAL_ADJ_FACTOR
                        If CSS.RESP = True Then THQ.RESP = THQ.RESP + CDI_DD / ORAL_ADJ_FACTOR
                        If CSS.SKIN = True Then THQ.SKIN = THQ.SKIN + CDI_DD / ORAL_ADJ_FACTOR
                        If CSS.EYE = True Then THQ.EYE = THQ.EYE + CDI_DD / ORAL_ADJ_FACTOR
                        If CSS.BONETEETH = True Then THQ.BONETEETH = THQ.BONETEETH + CDI_DD / ORAL_ADJ_FACTOR
                        If CSS.ENDO = True Then THQ.ENDO = THQ.ENDO + CDI_DD / ORAL_ADJ_FACTOR
                        If CSS.BLOOD = True Then THQ.BLOOD = THQ.BLOOD + CDI_DD / ORAL_ADJ_FACTOR
                        If CSS.ODOR = True Then THQ.ODOR = THQ.ODOR + CDI_DD / ORAL_ADJ_FACTOR
                        If CSS.GENERAL = True Then THQ.GENERAL = THQ.GENERAL + CDI_DD / ORAL_ADJ_FACTOR
                    End If
                    ' Pig, chicken and egg share the PC water inputs but take their own crop
                    ' fractions, onsite feed, ground and per-animal pollutant column.
                    If FlagPig = True Then
                        ' Unlike beef and dairy, the pig, chicken and egg calculators take the
                        ' receptor's concentration as well as pathway column 2. Columns 65-68 are
                        ' passed in leafy, exposed, protected, root order (the columns the crop
                        ' calls use for those crops), matching the four fraction settings that
                        ' close the call. Pig's own column is 73.
                        PorkRiskO = PorkCalc(FlagTier2, CHI_GLC, PathwayCol2, Val(rectArrayPol(k + 2, 4)), RecType, CalcMethod, WorkerEF,
                                   0.15F, Deposition, IntakePercentile, IntakePercentile,
                                   Val(rectArrayPol(k + 2, 74)), Val(rectArrayPol(k + 2, 75)),
                                   PCWaterSA, PCWaterVolume, PCWaterVolYear, PWaterFraction, PFOnsiteFeed, PFGround,
                                   HPork, Val(rectArrayPol(k + 2, 73)), Val(rectArrayPol(k + 2, 65)),
                                   Val(rectArrayPol(k + 2, 66)), Val(rectArrayPol(k + 2, 67)),
                                   Val(rectArrayPol(k + 2, 68)),
                                   PFLeafy, PFExposed, PFProtected, PFRoot)
                        CDI_PD = PorkRiskO.ChronicDose
                        CSS_PD = PorkRiskO.MMChronicDose
                        'Adding out by media for array
                        If CSS.CV = True Then THQ.CV = THQ.CV + CDI_PD / ORAL_ADJ_FACTOR
                        If CSS.CNS = True Then THQ.CNS = THQ.CNS + CDI_PD / ORAL_ADJ_FACTOR
                        If CSS.IMMUN = True Then THQ.IMMUN = THQ.IMMUN + CDI_PD / ORAL_ADJ_FACTOR
                        If CSS.KIDNEY = True Then THQ.KIDNEY = THQ.KIDNEY + CDI_PD / ORAL_ADJ_FACTOR
                        If CSS.GILV = True Then THQ.GILV = THQ.GILV + CDI_PD / ORAL_ADJ_FACTOR
                        If CSS.REPRODEVEL = True Then THQ.REPRODEVEL = THQ.REPRODEVEL + CDI_PD / ORAL_ADJ_FACTOR
                        If CSS.RESP = True Then THQ.RESP = THQ.RESP + CDI_PD / ORAL_ADJ_FACTOR
                        If CSS.SKIN = True Then THQ.SKIN = THQ.SKIN + CDI_PD / ORAL_ADJ_FACTOR
                        If CSS.EYE = True Then THQ.EYE = THQ.EYE + CDI_PD / ORAL_ADJ_FACTOR
                        If CSS.BONETEETH = True Then THQ.BONETEETH = THQ.BONETEETH + CDI_PD / ORAL_ADJ_FACTOR
                        If CSS.ENDO = True Then THQ.ENDO = THQ.ENDO + CDI_PD / ORAL_ADJ_FACTOR
                        If CSS.BLOOD = True Then THQ.BLOOD = THQ.BLOOD + CDI_PD / ORAL_ADJ_FACTOR
                        If CSS.ODOR = True Then THQ.ODOR = THQ.ODOR + CDI_PD / ORAL_ADJ_FACTOR
                        If CSS.GENERAL = True Then THQ.GENERAL = THQ.GENERAL + CDI_PD / ORAL_ADJ_FACTOR
                    End If
                    ' Chicken uses column 71 for its per-animal input and the CF settings.
                    If FlagChicken = True Then
                        PoultryRiskO = PoultryCalc(FlagTier2, CHI_GLC, PathwayCol2, Val(rectArrayPol(k + 2, 4)), RecType, CalcMethod, WorkerEF,
                                   0.15F, Deposition, IntakePercentile, IntakePercentile,
                                   Val(rectArrayPol(k + 2, 74)), Val(rectArrayPol(k + 2, 75)),
                                   PCWaterSA, PCWaterVolume, PCWaterVolYear, CWaterFraction, CFOnsiteFeed, CFGround,
                                   HPoultry, Val(rectArrayPol(k + 2, 71)),
                                   Val(rectArrayPol(k + 2, 65)), Val(rectArrayPol(k + 2, 66)), Val(rectArrayPol(k + 2, 67)),
                                   Val(rectArrayPol(k + 2, 68)),
                                   CFLeafy, CFExposed, CFProtected, CFRoot)
                        CDI_PRD = PoultryRiskO.ChronicDose
                        CSS_PRD = PoultryRiskO.MMChronicDose
                        'Adding out by media for array
                        If CSS.CV = True Then THQ.CV = THQ.CV + CDI_PRD / ORAL_ADJ_FACTOR
                        If CSS.CNS = True Then THQ.CNS = THQ.CNS + CDI_PRD / ORAL_ADJ_FACTOR
                        If CSS.IMMUN = True Then THQ.IMMUN = THQ.IMMUN + CDI_PRD / ORAL_ADJ_FACTOR
                        If CSS.KIDNEY = True Then THQ.KIDNEY = THQ.KIDNEY + CDI_PRD / ORAL_ADJ_FACTOR
                        If CSS.GILV = True Then THQ.GILV = THQ.GILV + CDI_PRD / ORAL_ADJ_FACTOR
                        If CSS.REPRODEVEL = True Then THQ.REPRODEVEL = THQ.REPRODEVEL + CDI_PRD / ORAL_ADJ_FACTOR
                        If CSS.RESP = True Then THQ.RESP = THQ.RESP + CDI_PRD / ORAL_ADJ_FACTOR
                        If CSS.SKIN = True Then THQ.SKIN = THQ.SKIN + CDI_PRD / ORAL_ADJ_FACTOR
                        If CSS.EYE = True Then THQ.EYE = THQ.EYE + CDI_PRD / ORAL_ADJ_FACTOR
                        If CSS.BONETEETH = True Then THQ.BONETEETH = THQ.BONETEETH + CDI_PRD / ORAL_ADJ_FACTOR
                        If CSS.ENDO = True Then THQ.ENDO = THQ.ENDO + CDI_PRD / ORAL_ADJ_FACTOR
                        If CSS.BLOOD = True Then THQ.BLOOD = THQ.BLOOD + CDI_PRD / ORAL_ADJ_FACTOR
                        If CSS.ODOR = True Then THQ.ODOR = THQ.ODOR + CDI_PRD / ORAL_ADJ_FACTOR
                        If CSS.GENERAL = True Then THQ.GENERAL = THQ.GENERAL + CDI_PRD / ORAL_ADJ_FACTOR
                    End If
                    ' Egg uses column 70 and the EF settings; its dose is the last oral term added
                    ' before mother's milk.
                    If FlagEgg = True Then
                        EggsRiskO = EggsCalc(FlagTier2, CHI_GLC, PathwayCol2, Val(rectArrayPol(k + 2, 4)), RecType, CalcMethod, WorkerEF,
                                   0.15F, Deposition, IntakePercentile, IntakePercentile,
                                   Val(rectArrayPol(k + 2, 74)), Val(rectArrayPol(k + 2, 75)),
                                   PCWaterSA, PCWaterVolume, PCWaterVolYear, EWaterFraction, EFOnsiteFeed, EFGround,
                                   HEggs, Val(rectArrayPol(k + 2, 70)),
                                   Val(rectArrayPol(k + 2, 65)), Val(rectArrayPol(k + 2, 66)), Val(rectArrayPol(k + 2, 67)),
                                    Val(rectArrayPol(k + 2, 68)),
                                   EFLeafy, EFExposed, EFProtected, EFRoot)
                        CDI_ED = EggsRiskO.ChronicDose
                        CSS_ED = EggsRiskO.MMChronicDose
                        'Adding out by media for array
                        If CSS.CV = True Then THQ.CV = THQ.CV + CDI_ED / ORAL_ADJ_FACTOR
                        If CSS.CNS = True Then THQ.CNS = THQ.CNS + CDI_ED / ORAL_ADJ_FACTOR
                        If CSS.IMMUN = True Then THQ.IMMUN = THQ.IMMUN + CDI_ED / ORAL_ADJ_FACTOR
                        If CSS.KIDNEY = True Then THQ.KIDNEY = THQ.KIDNEY + CDI_ED / ORAL_ADJ_FACTOR
                        If CSS.GILV = True Then THQ.GILV = THQ.GILV + CDI_ED / ORAL_ADJ_FACTOR
                        If CSS.REPRODEVEL = True Then THQ.REPRODEVEL = THQ.REPRODEVEL + CDI_ED / ORAL_ADJ_FACTOR
                        If CSS.RESP = True Then THQ.RESP = THQ.RESP + CDI_ED / ORAL_ADJ_FACTOR
                        If CSS.SKIN = True Then THQ.SKIN = THQ.SKIN + CDI_ED / ORAL_ADJ_FACTOR
                        If CSS.EYE = True Then THQ.EYE = THQ.EYE + CDI_ED / ORAL_ADJ_FACTOR
                        If CSS.BONETEETH = True Then THQ.BONETEETH = THQ.BONETEETH + CDI_ED / ORAL_ADJ_FACTOR
                        If CSS.ENDO = True Then THQ.ENDO = THQ.ENDO + CDI_ED / ORAL_ADJ_FACTOR
                        If CSS.BLOOD = True Then THQ.BLOOD = THQ.BLOOD + CDI_ED / ORAL_ADJ_FACTOR
                        If CSS.ODOR = True Then THQ.ODOR = THQ.ODOR + CDI_ED / ORAL_ADJ_FACTOR
                        If CSS.GENERAL = True Then THQ.GENERAL = THQ.GENERAL + CDI_ED / ORAL_ADJ_FACTOR
                    End If

                    ' Mother's milk needs every other pathway computed first. CMOral1 sums the ten
                    ' CSS_ inputs, CHI_mmilk carries the inhalation input, and pollutant columns
                    ' 94 and 95 complete the call. MMotherChronicCalc returns a plain Double that
                    ' becomes the receptor's milk dose and is added to the flagged organs like the
                    ' others. Example: CSS_S = 1e-4 and CSS_W = 3e-4 with the rest zero give
                    ' CMOral1 = 4e-4.
                    If FlagMMother = True Then
                        Dim CMOral1 As Double
                        CMOral1 = CSS_S + CSS_D + CSS_W + CSS_FG + CSS_CD + CSS_BD + CSS_DD + CSS_PD + CSS_PRD + CSS_ED
                        MMotherRiskO = MMotherChronicCalc(CalcMethod, IntakePercentile, Val(rectArrayPol(k + 2, 94)), Val(rectArrayPol(k + 2, 95)), CHI_mmilk, CMOral1)
                        CDI_mmilk = MMotherRiskO
                        'Adding out by media for array
                        If CSS.CV = True Then THQ.CV = THQ.CV + CDI_mmilk / ORAL_ADJ_FACTOR
                        If CSS.CNS = True Then THQ.CNS = THQ.CNS + CDI_mmilk / ORAL_ADJ_FACTOR
                        If CSS.IMMUN = True Then THQ.IMMUN = THQ.IMMUN + CDI_mmilk / ORAL_ADJ_FACTOR
                        If CSS.KIDNEY = True Then THQ.KIDNEY = THQ.KIDNEY + CDI_mmilk / ORAL_ADJ_FACTOR
                        If CSS.GILV = True Then THQ.GILV = THQ.GILV + CDI_mmilk / ORAL_ADJ_FACTOR
                        If CSS.REPRODEVEL = True Then THQ.REPRODEVEL = THQ.REPRODEVEL + CDI_mmilk / ORAL_ADJ_FACTOR
                        If CSS.RESP = True Then THQ.RESP = THQ.RESP + CDI_mmilk / ORAL_ADJ_FACTOR
                        If CSS.SKIN = True Then THQ.SKIN = THQ.SKIN + CDI_mmilk / ORAL_ADJ_FACTOR
                        If CSS.EYE = True Then THQ.EYE = THQ.EYE + CDI_mmilk / ORAL_ADJ_FACTOR
                        If CSS.BONETEETH = True Then THQ.BONETEETH = THQ.BONETEETH + CDI_mmilk / ORAL_ADJ_FACTOR
                        If CSS.ENDO = True Then THQ.ENDO = THQ.ENDO + CDI_mmilk / ORAL_ADJ_FACTOR
                        If CSS.BLOOD = True Then THQ.BLOOD = THQ.BLOOD + CDI_mmilk / ORAL_ADJ_FACTOR
                        If CSS.ODOR = True Then THQ.ODOR = THQ.ODOR + CDI_mmilk / ORAL_ADJ_FACTOR
                        If CSS.GENERAL = True Then THQ.GENERAL = THQ.GENERAL + CDI_mmilk / ORAL_ADJ_FACTOR
                    End If
                    '******************************
                    If CalcMethod = "Derived" Then
                        ' Derived mode replaces the first-pass results. Separately for the mother
                        ' and the receptor, it chooses which two pathways get high-end intakes,
                        ' then recomputes every pathway. Both lists are rebuilt for each receptor
                        ' so that no entries carry over.
                        TotalDoseArr = New SortedList()
                        HighEndDoseArr = New SortedList()
                        tothiname = ""
                        tothiname2 = ""
                        DominantPathway = ""
                        HighEndPathway = ""
                        ' The mother's ranking runs only when milk is enabled and the first-pass
                        ' milk dose is non-zero; otherwise every mother percentile is "Mean". Zero
                        ' inputs are left out, so a disabled pathway cannot be chosen.
                        If FlagMMother = True And CDI_mmilk <> 0 Then
                            ' SortedList keys must be unique, so two mother inputs with exactly
                            ' the same non-zero value make Add raise ArgumentException.
                            If CSS_S <> 0 Then HighEndDoseArr.Add(CSS_S, "SOIL")
                            If CSS_D <> 0 Then HighEndDoseArr.Add(CSS_D, "DERMAL")
                            If CSS_W <> 0 Then HighEndDoseArr.Add(CSS_W, "WATER")
                            If CSS_FG <> 0 Then HighEndDoseArr.Add(CSS_FG, "FISH")
                            If CSS_CD <> 0 Then HighEndDoseArr.Add(CSS_CD, "CROP")
                            If CSS_BD <> 0 Then HighEndDoseArr.Add(CSS_BD, "BEEF")
                            If CSS_DD <> 0 Then HighEndDoseArr.Add(CSS_DD, "DAIRY")
                            If CSS_PD <> 0 Then HighEndDoseArr.Add(CSS_PD, "PIG")
                            If CSS_PRD <> 0 Then HighEndDoseArr.Add(CSS_PRD, "CHICKEN")
                            If CSS_ED <> 0 Then HighEndDoseArr.Add(CSS_ED, "EGG")
                            Dim TotalDoseArrCnt As Integer = HighEndDoseArr.Keys.Count

                            ' Example: soil 2e-4, water 9e-4 and crop 5e-4 sort as 2e-4, 5e-4,
                            ' 9e-4. Index 2 then names WATER as dominant and index 1 names CROP.
                            ' With a single entry HighEndPathway stays empty, and with none both
                            ' stay empty and nothing is promoted.
                            If TotalDoseArrCnt <> 0 Then DominantPathway = HighEndDoseArr.GetByIndex(TotalDoseArrCnt - 1).ToString
                            If TotalDoseArrCnt > 1 Then
                                HighEndPathway = HighEndDoseArr.GetByIndex(TotalDoseArrCnt - 2).ToString
                            End If

                            ' The mother's inhalation is set to high end regardless of the
                            ' ranking. The ten other pathways start at mean, and the two named
                            ' pathways are promoted below.
                            MMIntakeP.Inh = "HighEnd"
                            MMIntakeP.Soil = "Mean"
                            MMIntakeP.Derm = "Mean"
                            MMIntakeP.Water = "Mean"
                            MMIntakeP.Fish = "Mean"
                            MMIntakeP.Crop = "Mean"
                            MMIntakeP.Beef = "Mean"
                            MMIntakeP.Dairy = "Mean"
                            MMIntakeP.Pig = "Mean"
                            MMIntakeP.Chick = "Mean"
                            MMIntakeP.Egg = "Mean"
                            If DominantPathway = "SOIL" Or HighEndPathway = "SOIL" Then MMIntakeP.Soil = "HighEnd"
                            If DominantPathway = "DERMAL" Or HighEndPathway = "DERMAL" Then MMIntakeP.Derm = "HighEnd"
                            If DominantPathway = "WATER" Or HighEndPathway = "WATER" Then MMIntakeP.Water = "HighEnd"
                            If DominantPathway = "FISH" Or HighEndPathway = "FISH" Then MMIntakeP.Fish = "HighEnd"
                            If DominantPathway = "CROP" Or HighEndPathway = "CROP" Then MMIntakeP.Crop = "HighEnd"
                            If DominantPathway = "BEEF" Or HighEndPathway = "BEEF" Then MMIntakeP.Beef = "HighEnd"
                            If DominantPathway = "DAIRY" Or HighEndPathway = "DAIRY" Then MMIntakeP.Dairy = "HighEnd"
                            If DominantPathway = "PIG" Or HighEndPathway = "PIG" Then MMIntakeP.Pig = "HighEnd"
                            If DominantPathway = "CHICKEN" Or HighEndPathway = "CHICKEN" Then MMIntakeP.Chick = "HighEnd"
                            If DominantPathway = "EGG" Or HighEndPathway = "EGG" Then MMIntakeP.Egg = "HighEnd"
                            'New Singledose calculations with high pathways defined
                            If FlagInh = True Then
                                ' This rerun serves the mother only. Each enabled pathway is
                                ' recalculated with MMIntakeP as its mother percentile, and only
                                ' MMChronicDose is kept, refreshing CHI_mmilk and the CSS_ values.
                                ' The receptor's CDI_ values stay as the first pass left them.
                                HighEndInhCalc = InhalationCalc(FlagTier2, CHI_GLC, GLCAdjFactor, Val(rectArrayPol(k + 2, 3)),
                                                  RecType, CalcMethod, WorkerEF, DBRType1, IntakePercentile,
                                                  MMIntakeP.Inh, FlagFAH3rdTrito16, FlagFAH16to70)
                                CHI_mmilk = HighEndInhCalc.MMChronicDose
                            End If

                            If FlagSoil = True Then
                                HighEndSoilCalc = SoilCalc(FlagTier2, CHI_GLC, Val(rectArrayPol(k + 2, 4)), RecType,
                                          CalcMethod, WorkerEF, SoilMixingRate, Deposition,
                                           IntakePercentile, MMIntakeP.Soil,
                                           Val(rectArrayPol(k + 2, 74)), Val(rectArrayPol(k + 2, 75)))
                                CSS_S = HighEndSoilCalc.MMChronicDose
                            End If
                            'Derms
                            If FlagDermal = True Then
                                HighEndDermalCalc = DermalCalc(FlagTier2, CHI_GLC, Val(rectArrayPol(k + 2, 4)), RecType,
                                          CalcMethod, SoilMixingRate, Deposition,
                                           IntakePercentile, MMIntakeP.Derm, Val(rectArrayPol(k + 2, 74)), Val(rectArrayPol(k + 2, 78)), DermalClimate)
                                CSS_D = HighEndDermalCalc.MMChronicDose
                            End If
                            'Water
                            If FlagWater = True Then
                                HighEndWaterCalc = WaterCalc(FlagTier2, PathwayCol2, Val(rectArrayPol(k + 2, 4)), RecType, CalcMethod,
                                                  WorkerEF, Deposition, IntakePercentile, MMIntakeP.Water, HWaterSA,
                                                  HWaterVolume, HWaterVolYear, HWaterFraction)

                                CSS_W = HighEndWaterCalc.MMChronicDose
                            End If
                            'Fish
                            If FlagFish = True Then
                                HighEndFishCalc = FishCalc(FlagTier2, PathwayCol3, Val(rectArrayPol(k + 2, 4)), RecType, CalcMethod,
                                                  WorkerEF, Deposition, IntakePercentile, MMIntakeP.Fish, FWaterSA, FWaterVolume,
                                                  FWaterVolYear, FWaterFraction, Val(rectArrayPol(k + 2, 76)))
                                CSS_FG = HighEndFishCalc.MMChronicDose
                            End If
                            'Exposed,Leafy,Root,Protected 
                            If FlagCrop = True Then

                                HighEndExposedCropCalc = ExposedCalc(FlagTier2, CHI_GLC, Val(rectArrayPol(k + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, IntakePercentile, MMIntakeP.Crop, Val(rectArrayPol(k + 2, 74)), Val(rectArrayPol(k + 2, 75)), Val(rectArrayPol(k + 2, 66)), HExposed)

                                HighEndLeafyCalc = LeafyCalc(FlagTier2, CHI_GLC, Val(rectArrayPol(k + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, IntakePercentile, MMIntakeP.Crop, Val(rectArrayPol(k + 2, 74)), Val(rectArrayPol(k + 2, 75)), Val(rectArrayPol(k + 2, 65)), HLeafy)

                                HighEndRootCalc = RootCalc(FlagTier2, CHI_GLC, Val(rectArrayPol(k + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, IntakePercentile, MMIntakeP.Crop, Val(rectArrayPol(k + 2, 74)), Val(rectArrayPol(k + 2, 75)), Val(rectArrayPol(k + 2, 68)), HRoot)

                                HighEndProtectedCalc = ProtectedCalc(FlagTier2, CHI_GLC, Val(rectArrayPol(k + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, IntakePercentile, MMIntakeP.Crop, Val(rectArrayPol(k + 2, 74)), Val(rectArrayPol(k + 2, 75)), Val(rectArrayPol(k + 2, 67)), HProtected)

                                ' The crop input is rebuilt from the four rerun results, summed
                                ' the same way as in the first pass.
                                CSS_CD = HighEndExposedCropCalc.MMChronicDose + HighEndLeafyCalc.MMChronicDose + HighEndRootCalc.MMChronicDose + HighEndProtectedCalc.MMChronicDose
                            End If
                            'Beef
                            If FlagBeef = True Then
                                HighEndBeefCalc = BeefCalc(FlagTier2, PathwayCol4, PathwayCol2, Val(rectArrayPol(k + 2, 4)), RecType, CalcMethod, WorkerEF,
                                                 0.15F, Deposition, IntakePercentile, MMIntakeP.Beef,
                                                 Val(rectArrayPol(k + 2, 74)), Val(rectArrayPol(k + 2, 75)),
                                                 BDWaterSA, BDWaterVolume, BDWaterVolYear, BWaterFraction, 0, BGrazingFraction,
                                                 HBeef, Val(rectArrayPol(k + 2, 65)), Val(rectArrayPol(k + 2, 72)))
                                CSS_BD = HighEndBeefCalc.MMChronicDose
                            End If
                            'Dairy
                            If FlagDairy = True Then
                                HighEndDairyCalc = DairyCalc(FlagTier2, PathwayCol4, PathwayCol2, Val(rectArrayPol(k + 2, 4)), RecType, CalcMethod, WorkerEF,
                                               0.15F, Deposition, IntakePercentile, MMIntakeP.Dairy,
                                               Val(rectArrayPol(k + 2, 74)), Val(rectArrayPol(k + 2, 75)),
                                               BDWaterSA, BDWaterVolume, BDWaterVolYear, DWaterFraction, 0, DGrazingFraction,
                                               HDairy, Val(rectArrayPol(k + 2, 65)), Val(rectArrayPol(k + 2, 69)))
                                CSS_DD = HighEndDairyCalc.MMChronicDose
                            End If
                            'Pork
                            If FlagPig = True Then
                                HighEndPorkCalc = PorkCalc(FlagTier2, CHI_GLC, PathwayCol2, Val(rectArrayPol(k + 2, 4)), RecType, CalcMethod, WorkerEF,
                                           0.15F, Deposition, IntakePercentile, MMIntakeP.Pig,
                                           Val(rectArrayPol(k + 2, 74)), Val(rectArrayPol(k + 2, 75)),
                                           PCWaterSA, PCWaterVolume, PCWaterVolYear, PWaterFraction, PFOnsiteFeed, PFGround,
                                           HPork, Val(rectArrayPol(k + 2, 73)), Val(rectArrayPol(k + 2, 65)),
                                           Val(rectArrayPol(k + 2, 66)), Val(rectArrayPol(k + 2, 67)), Val(rectArrayPol(k + 2, 68)),
                                           PFLeafy, PFExposed, PFProtected, PFRoot)
                                CSS_PD = HighEndPorkCalc.MMChronicDose
                            End If
                            'Chicken
                            If FlagChicken = True Then
                                HighEndPoultryCalc = PoultryCalc(FlagTier2, CHI_GLC, PathwayCol2, Val(rectArrayPol(k + 2, 4)), RecType, CalcMethod, WorkerEF,
                                           0.15F, Deposition, IntakePercentile, MMIntakeP.Chick,
                                           Val(rectArrayPol(k + 2, 74)), Val(rectArrayPol(k + 2, 75)),
                                           PCWaterSA, PCWaterVolume, PCWaterVolYear, CWaterFraction, CFOnsiteFeed, CFGround,
                                           HPoultry, Val(rectArrayPol(k + 2, 71)), Val(rectArrayPol(k + 2, 65)),
                                           Val(rectArrayPol(k + 2, 66)), Val(rectArrayPol(k + 2, 67)), Val(rectArrayPol(k + 2, 68)),
                                           CFLeafy, CFExposed, CFProtected, CFRoot)
                                CSS_PRD = HighEndPoultryCalc.MMChronicDose
                            End If
                            'Eggs
                            If FlagEgg = True Then
                                HighEndEggsCalc = EggsCalc(FlagTier2, CHI_GLC, PathwayCol2, Val(rectArrayPol(k + 2, 4)), RecType, CalcMethod, WorkerEF,
                                           0.15F, Deposition, IntakePercentile, MMIntakeP.Egg,
                                           Val(rectArrayPol(k + 2, 74)), Val(rectArrayPol(k + 2, 75)),
                                           PCWaterSA, PCWaterVolume, PCWaterVolYear, EWaterFraction, EFOnsiteFeed, EFGround,
                                           HEggs, Val(rectArrayPol(k + 2, 70)),
                                           Val(rectArrayPol(k + 2, 65)), Val(rectArrayPol(k + 2, 66)), Val(rectArrayPol(k + 2, 67)),
                                            Val(rectArrayPol(k + 2, 68)),
                                           EFLeafy, EFExposed, EFProtected, EFRoot)
                                CSS_ED = HighEndEggsCalc.MMChronicDose
                            End If
                            ' With the refreshed mother inputs the milk dose is recomputed.
                            ' CDI_mmilk now reflects the high-end choices, and this is the value
                            ' ranked for the receptor below.
                            If FlagMMother = True Then
                                Dim CMOral2 As Double
                                CMOral2 = CSS_S + CSS_D + CSS_W + CSS_FG + CSS_CD + CSS_BD + CSS_DD + CSS_PD + CSS_PRD + CSS_ED
                                HighEndMMotherCalc = MMotherChronicCalc(CalcMethod, IntakePercentile, Val(rectArrayPol(k + 2, 94)), Val(rectArrayPol(k + 2, 95)), CHI_mmilk, CMOral2)
                                CDI_mmilk = HighEndMMotherCalc
                            End If
                        Else
                            ' Without a ranked mother dose, every mother percentile, inhalation
                            ' included, is "Mean" for the final pass.
                            MMIntakeP.Inh = "Mean"
                            MMIntakeP.Soil = "Mean"
                            MMIntakeP.Derm = "Mean"
                            MMIntakeP.Water = "Mean"
                            MMIntakeP.Fish = "Mean"
                            MMIntakeP.Crop = "Mean"
                            MMIntakeP.Beef = "Mean"
                            MMIntakeP.Dairy = "Mean"
                            MMIntakeP.Pig = "Mean"
                            MMIntakeP.Chick = "Mean"
                            MMIntakeP.Egg = "Mean"
                        End If

                        ' The receptor ranking mixes the first-pass CDI_ values for ten pathways
                        ' with CDI_mmilk, which may already come from the mother's rerun. As
                        ' before, zero doses are skipped and equal non-zero doses would collide as
                        ' keys.
                        If CDI_S <> 0 Then TotalDoseArr.Add(CDI_S, "SOIL")
                        If CDI_D <> 0 Then TotalDoseArr.Add(CDI_D, "DERMAL")
                        If CDI_mmilk <> 0 Then TotalDoseArr.Add(CDI_mmilk, "MMILK")
                        If CDI_W <> 0 Then TotalDoseArr.Add(CDI_W, "WATER")
                        If CDI_FG <> 0 Then TotalDoseArr.Add(CDI_FG, "FISH")
                        If CDI_CD <> 0 Then TotalDoseArr.Add(CDI_CD, "CROP")
                        If CDI_BD <> 0 Then TotalDoseArr.Add(CDI_BD, "BEEF")
                        If CDI_DD <> 0 Then TotalDoseArr.Add(CDI_DD, "DAIRY")
                        If CDI_PD <> 0 Then TotalDoseArr.Add(CDI_PD, "PIG")
                        If CDI_PRD <> 0 Then TotalDoseArr.Add(CDI_PRD, "CHICKEN")
                        If CDI_ED <> 0 Then TotalDoseArr.Add(CDI_ED, "EGG")
                        Dim TotalDoseArrCnt2 As Integer = TotalDoseArr.Keys.Count
                        ' tothiname names the largest receptor dose and tothiname2 the second
                        ' largest. In the detail row they become the second and third driver
                        ' columns, after the fixed INHALATION entry.
                        If TotalDoseArrCnt2 <> 0 Then tothiname = TotalDoseArr.GetByIndex(TotalDoseArrCnt2 - 1).ToString
                        If TotalDoseArrCnt2 > 1 Then tothiname2 = TotalDoseArr.GetByIndex(TotalDoseArrCnt2 - 2).ToString

                        RouteName = tothiname
                        RouteName2 = tothiname2

                        ' Receptor inhalation is high end regardless of the ranking. Every other
                        ' pathway, mother's milk included, stays at mean unless it is one of the
                        ' two largest receptor doses.
                        HighPerEggsCalc.Inh = "HighEnd"
                        HighPerEggsCalc.Soil = "Mean"
                        HighPerEggsCalc.Derm = "Mean"
                        HighPerEggsCalc.Water = "Mean"
                        HighPerEggsCalc.Fish = "Mean"
                        HighPerEggsCalc.Crop = "Mean"
                        HighPerEggsCalc.Beef = "Mean"
                        HighPerEggsCalc.Dairy = "Mean"
                        HighPerEggsCalc.Pig = "Mean"
                        HighPerEggsCalc.Chick = "Mean"
                        HighPerEggsCalc.Egg = "Mean"
                        HighPerEggsCalc.MMilk = "Mean"

                        If tothiname = "SOIL" Or tothiname2 = "SOIL" Then HighPerEggsCalc.Soil = "HighEnd"
                        If tothiname = "DERMAL" Or tothiname2 = "DERMAL" Then HighPerEggsCalc.Derm = "HighEnd"
                        If tothiname = "WATER" Or tothiname2 = "WATER" Then HighPerEggsCalc.Water = "HighEnd"
                        If tothiname = "FISH" Or tothiname2 = "FISH" Then HighPerEggsCalc.Fish = "HighEnd"
                        If tothiname = "CROP" Or tothiname2 = "CROP" Then HighPerEggsCalc.Crop = "HighEnd"
                        If tothiname = "BEEF" Or tothiname2 = "BEEF" Then HighPerEggsCalc.Beef = "HighEnd"
                        If tothiname = "DAIRY" Or tothiname2 = "DAIRY" Then HighPerEggsCalc.Dairy = "HighEnd"
                        If tothiname = "PIG" Or tothiname2 = "PIG" Then HighPerEggsCalc.Pig = "HighEnd"
                        If tothiname = "CHICKEN" Or tothiname2 = "CHICKEN" Then HighPerEggsCalc.Chick = "HighEnd"
                        If tothiname = "EGG" Or tothiname2 = "EGG" Then HighPerEggsCalc.Egg = "HighEnd"
                        If tothiname = "MMILK" Or tothiname2 = "MMILK" Then HighPerEggsCalc.MMilk = "HighEnd"

                        ' The quotients from the first pass are discarded and rebuilt entirely
                        ' from the final Derived pass.
                        THQ.CV = 0 : THQ.CNS = 0 : THQ.IMMUN = 0 : THQ.KIDNEY = 0
                        THQ.GILV = 0 : THQ.REPRODEVEL = 0 : THQ.RESP = 0 : THQ.SKIN = 0
                        THQ.EYE = 0 : THQ.BONETEETH = 0 : THQ.ENDO = 0 : THQ.BLOOD = 0
                        THQ.ODOR = 0 : THQ.GENERAL = 0
                        'Singledose calcs
                        If FlagInh = True Then
                            ' In the final pass each calculator gets HighPerEggsCalc for the
                            ' receptor and MMIntakeP for the mother. Both ChronicDose and
                            ' MMChronicDose are kept, so the written doses and quotients all come
                            ' from this pass.
                            InhRiskO = InhalationCalc(FlagTier2, CHI_GLC, GLCAdjFactor, Val(rectArrayPol(k + 2, 3)), RecType,
                                                      CalcMethod, WorkerEF, DBRType1, HighPerEggsCalc.Inh,
                                                      MMIntakeP.Inh, FlagFAH3rdTrito16, FlagFAH16to70)
                            CHI_mmilk = InhRiskO.MMChronicDose
                            'Adding out by media for array
                            If CHHQ.CV = True Then THQ.CV = CHI_GLC / INH_ADJ_FACTOR
                            If CHHQ.CNS = True Then THQ.CNS = CHI_GLC / INH_ADJ_FACTOR
                            If CHHQ.IMMUN = True Then THQ.IMMUN = CHI_GLC / INH_ADJ_FACTOR
                            If CHHQ.KIDNEY = True Then THQ.KIDNEY = CHI_GLC / INH_ADJ_FACTOR
                            If CHHQ.GILV = True Then THQ.GILV = CHI_GLC / INH_ADJ_FACTOR
                            If CHHQ.REPRODEVEL = True Then THQ.REPRODEVEL = CHI_GLC / INH_ADJ_FACTOR
                            If CHHQ.RESP = True Then THQ.RESP = CHI_GLC / INH_ADJ_FACTOR
                            If CHHQ.SKIN = True Then THQ.SKIN = CHI_GLC / INH_ADJ_FACTOR
                            If CHHQ.EYE = True Then THQ.EYE = CHI_GLC / INH_ADJ_FACTOR
                            If CHHQ.BONETEETH = True Then THQ.BONETEETH = CHI_GLC / INH_ADJ_FACTOR
                            If CHHQ.ENDO = True Then THQ.ENDO = CHI_GLC / INH_ADJ_FACTOR
                            If CHHQ.BLOOD = True Then THQ.BLOOD = CHI_GLC / INH_ADJ_FACTOR
                            If CHHQ.ODOR = True Then THQ.ODOR = CHI_GLC / INH_ADJ_FACTOR
                            If CHHQ.GENERAL = True Then THQ.GENERAL = CHI_GLC / INH_ADJ_FACTOR
                        End If

                        If FlagSoil = True Then
                            SoilRiskO = SoilCalc(FlagTier2, CHI_GLC, Val(rectArrayPol(k + 2, 4)), RecType,
                                               CalcMethod, WorkerEF, SoilMixingRate, Deposition,
                                                HighPerEggsCalc.Soil, MMIntakeP.Soil,
                                                Val(rectArrayPol(k + 2, 74)), Val(rectArrayPol(k + 2, 75)))
                            CDI_S = SoilRiskO.ChronicDose
                            CSS_S = SoilRiskO.MMChronicDose

                            'Adding out by media for array
                            If CSS.CV = True Then THQ.CV = THQ.CV + CDI_S / ORAL_ADJ_FACTOR
                            If CSS.CNS = True Then THQ.CNS = THQ.CNS + CDI_S / ORAL_ADJ_FACTOR
                            If CSS.IMMUN = True Then THQ.IMMUN = THQ.IMMUN + CDI_S / ORAL_ADJ_FACTOR
                            If CSS.KIDNEY = True Then THQ.KIDNEY = THQ.KIDNEY + CDI_S / ORAL_ADJ_FACTOR
                            If CSS.GILV = True Then THQ.GILV = THQ.GILV + CDI_S / ORAL_ADJ_FACTOR
                            If CSS.REPRODEVEL = True Then THQ.REPRODEVEL = THQ.REPRODEVEL + CDI_S / ORAL_ADJ_FACTOR
                            If CSS.RESP = True Then THQ.RESP = THQ.RESP + CDI_S / ORAL_ADJ_FACTOR
                            If CSS.SKIN = True Then THQ.SKIN = THQ.SKIN + CDI_S / ORAL_ADJ_FACTOR
                            If CSS.EYE = True Then THQ.EYE = THQ.EYE + CDI_S / ORAL_ADJ_FACTOR
                            If CSS.BONETEETH = True Then THQ.BONETEETH = THQ.BONETEETH + CDI_S / ORAL_ADJ_FACTOR
                            If CSS.ENDO = True Then THQ.ENDO = THQ.ENDO + CDI_S / ORAL_ADJ_FACTOR
                            If CSS.BLOOD = True Then THQ.BLOOD = THQ.BLOOD + CDI_S / ORAL_ADJ_FACTOR
                            If CSS.ODOR = True Then THQ.ODOR = THQ.ODOR + CDI_S / ORAL_ADJ_FACTOR
                            If CSS.GENERAL = True Then THQ.GENERAL = THQ.GENERAL + CDI_S / ORAL_ADJ_FACTOR
                        End If

                        ' Quotient building here uses the same flags and divisors as the first
                        ' pass; only the percentile arguments differ.
                        If FlagDermal = True Then
                            DermalRiskO = DermalCalc(FlagTier2, CHI_GLC, Val(rectArrayPol(k + 2, 4)), RecType,
                                                   CalcMethod, SoilMixingRate, Deposition,
                                                   HighPerEggsCalc.Derm, MMIntakeP.Derm,
                                                    Val(rectArrayPol(k + 2, 74)), Val(rectArrayPol(k + 2, 78)), DermalClimate)
                            CDI_D = DermalRiskO.ChronicDose
                            CSS_D = DermalRiskO.MMChronicDose
                            'Adding out by media for array
                            If CSS.CV = True Then THQ.CV = THQ.CV + CDI_D / ORAL_ADJ_FACTOR
                            If CSS.CNS = True Then THQ.CNS = THQ.CNS + CDI_D / ORAL_ADJ_FACTOR
                            If CSS.IMMUN = True Then THQ.IMMUN = THQ.IMMUN + CDI_D / ORAL_ADJ_FACTOR
                            If CSS.KIDNEY = True Then THQ.KIDNEY = THQ.KIDNEY + CDI_D / ORAL_ADJ_FACTOR
                            If CSS.GILV = True Then THQ.GILV = THQ.GILV + CDI_D / ORAL_ADJ_FACTOR
                            If CSS.REPRODEVEL = True Then THQ.REPRODEVEL = THQ.REPRODEVEL + CDI_D / ORAL_ADJ_FACTOR
                            If CSS.RESP = True Then THQ.RESP = THQ.RESP + CDI_D / ORAL_ADJ_FACTOR
                            If CSS.SKIN = True Then THQ.SKIN = THQ.SKIN + CDI_D / ORAL_ADJ_FACTOR
                            If CSS.EYE = True Then THQ.EYE = THQ.EYE + CDI_D / ORAL_ADJ_FACTOR
                            If CSS.BONETEETH = True Then THQ.BONETEETH = THQ.BONETEETH + CDI_D / ORAL_ADJ_FACTOR
                            If CSS.ENDO = True Then THQ.ENDO = THQ.ENDO + CDI_D / ORAL_ADJ_FACTOR
                            If CSS.BLOOD = True Then THQ.BLOOD = THQ.BLOOD + CDI_D / ORAL_ADJ_FACTOR
                            If CSS.ODOR = True Then THQ.ODOR = THQ.ODOR + CDI_D / ORAL_ADJ_FACTOR
                            If CSS.GENERAL = True Then THQ.GENERAL = THQ.GENERAL + CDI_D / ORAL_ADJ_FACTOR
                        End If

                        If FlagWater = True Then
                            WaterRiskO = WaterCalc(FlagTier2, PathwayCol2, Val(rectArrayPol(k + 2, 4)), RecType, CalcMethod,
                                                 WorkerEF, Deposition, HighPerEggsCalc.Water,
                                                 MMIntakeP.Water, HWaterSA,
                                                  HWaterVolume, HWaterVolYear, HWaterFraction)

                            CDI_W = WaterRiskO.ChronicDose
                            CSS_W = WaterRiskO.MMChronicDose
                            'Adding out by media for array
                            If CSS.CV = True Then THQ.CV = THQ.CV + CDI_W / ORAL_ADJ_FACTOR
                            If CSS.CNS = True Then THQ.CNS = THQ.CNS + CDI_W / ORAL_ADJ_FACTOR
                            If CSS.IMMUN = True Then THQ.IMMUN = THQ.IMMUN + CDI_W / ORAL_ADJ_FACTOR
                            If CSS.KIDNEY = True Then THQ.KIDNEY = THQ.KIDNEY + CDI_W / ORAL_ADJ_FACTOR
                            If CSS.GILV = True Then THQ.GILV = THQ.GILV + CDI_W / ORAL_ADJ_FACTOR
                            If CSS.REPRODEVEL = True Then THQ.REPRODEVEL = THQ.REPRODEVEL + CDI_W / ORAL_ADJ_FACTOR
                            If CSS.RESP = True Then THQ.RESP = THQ.RESP + CDI_W / ORAL_ADJ_FACTOR
                            If CSS.SKIN = True Then THQ.SKIN = THQ.SKIN + CDI_W / ORAL_ADJ_FACTOR
                            If CSS.EYE = True Then THQ.EYE = THQ.EYE + CDI_W / ORAL_ADJ_FACTOR
                            If CSS.BONETEETH = True Then THQ.BONETEETH = THQ.BONETEETH + CDI_W / ORAL_ADJ_FACTOR
                            If CSS.ENDO = True Then THQ.ENDO = THQ.ENDO + CDI_W / ORAL_ADJ_FACTOR
                            If CSS.BLOOD = True Then THQ.BLOOD = THQ.BLOOD + CDI_W / ORAL_ADJ_FACTOR
                            If CSS.ODOR = True Then THQ.ODOR = THQ.ODOR + CDI_W / ORAL_ADJ_FACTOR
                            If CSS.GENERAL = True Then THQ.GENERAL = THQ.GENERAL + CDI_W / ORAL_ADJ_FACTOR
                        End If

                        If FlagFish = True Then
                            FishRiskO = FishCalc(FlagTier2, PathwayCol3, Val(rectArrayPol(k + 2, 4)), RecType, CalcMethod, WorkerEF, Deposition,
                                                HighPerEggsCalc.Fish, MMIntakeP.Fish, FWaterSA, FWaterVolume, FWaterVolYear,
                                                FWaterFraction, Val(rectArrayPol(k + 2, 76)))
                            CDI_FG = FishRiskO.ChronicDose
                            CSS_FG = FishRiskO.MMChronicDose

                            'Adding out by media for array
                            If CSS.CV = True Then THQ.CV = THQ.CV + CDI_FG / ORAL_ADJ_FACTOR
                            If CSS.CNS = True Then THQ.CNS = THQ.CNS + CDI_FG / ORAL_ADJ_FACTOR
                            If CSS.IMMUN = True Then THQ.IMMUN = THQ.IMMUN + CDI_FG / ORAL_ADJ_FACTOR
                            If CSS.KIDNEY = True Then THQ.KIDNEY = THQ.KIDNEY + CDI_FG / ORAL_ADJ_FACTOR
                            If CSS.GILV = True Then THQ.GILV = THQ.GILV + CDI_FG / ORAL_ADJ_FACTOR
                            If CSS.REPRODEVEL = True Then THQ.REPRODEVEL = THQ.REPRODEVEL + CDI_FG / ORAL_ADJ_FACTOR
                            If CSS.RESP = True Then THQ.RESP = THQ.RESP + CDI_FG / ORAL_ADJ_FACTOR
                            If CSS.SKIN = True Then THQ.SKIN = THQ.SKIN + CDI_FG / ORAL_ADJ_FACTOR
                            If CSS.EYE = True Then THQ.EYE = THQ.EYE + CDI_FG / ORAL_ADJ_FACTOR
                            If CSS.BONETEETH = True Then THQ.BONETEETH = THQ.BONETEETH + CDI_FG / ORAL_ADJ_FACTOR
                            If CSS.ENDO = True Then THQ.ENDO = THQ.ENDO + CDI_FG / ORAL_ADJ_FACTOR
                            If CSS.BLOOD = True Then THQ.BLOOD = THQ.BLOOD + CDI_FG / ORAL_ADJ_FACTOR
                            If CSS.ODOR = True Then THQ.ODOR = THQ.ODOR + CDI_FG / ORAL_ADJ_FACTOR
                            If CSS.GENERAL = True Then THQ.GENERAL = THQ.GENERAL + CDI_FG / ORAL_ADJ_FACTOR
                        End If

                        ' One crop setting covers all four crop calculators, so CROP being among
                        ' the top two promotes exposed, leafy, root and protected together.
                        If FlagCrop = True Then

                            ExposedRiskO = ExposedCalc(FlagTier2, CHI_GLC, Val(rectArrayPol(k + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, HighPerEggsCalc.Crop, MMIntakeP.Crop, Val(rectArrayPol(k + 2, 74)), Val(rectArrayPol(k + 2, 75)), Val(rectArrayPol(k + 2, 66)), HExposed)

                            LeafyRiskO = LeafyCalc(FlagTier2, CHI_GLC, Val(rectArrayPol(k + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, HighPerEggsCalc.Crop, MMIntakeP.Crop, Val(rectArrayPol(k + 2, 74)), Val(rectArrayPol(k + 2, 75)), Val(rectArrayPol(k + 2, 65)), HLeafy)

                            RootRiskO = RootCalc(FlagTier2, CHI_GLC, Val(rectArrayPol(k + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, HighPerEggsCalc.Crop, MMIntakeP.Crop, Val(rectArrayPol(k + 2, 74)), Val(rectArrayPol(k + 2, 75)), Val(rectArrayPol(k + 2, 68)), HRoot)

                            ProtectedRiskO = ProtectedCalc(FlagTier2, CHI_GLC, Val(rectArrayPol(k + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15F, Deposition, HighPerEggsCalc.Crop, MMIntakeP.Crop, Val(rectArrayPol(k + 2, 74)), Val(rectArrayPol(k + 2, 75)), Val(rectArrayPol(k + 2, 67)), HProtected)

                            CDI_CD = ExposedRiskO.ChronicDose + LeafyRiskO.ChronicDose + RootRiskO.ChronicDose + ProtectedRiskO.ChronicDose
                            CSS_CD = ExposedRiskO.MMChronicDose + LeafyRiskO.MMChronicDose + RootRiskO.MMChronicDose + ProtectedRiskO.MMChronicDose

                            'Adding out by media for array
                            If CSS.CV = True Then THQ.CV = THQ.CV + CDI_CD / ORAL_ADJ_FACTOR
                            If CSS.CNS = True Then THQ.CNS = THQ.CNS + CDI_CD / ORAL_ADJ_FACTOR
                            If CSS.IMMUN = True Then THQ.IMMUN = THQ.IMMUN + CDI_CD / ORAL_ADJ_FACTOR
                            If CSS.KIDNEY = True Then THQ.KIDNEY = THQ.KIDNEY + CDI_CD / ORAL_ADJ_FACTOR
                            If CSS.GILV = True Then THQ.GILV = THQ.GILV + CDI_CD / ORAL_ADJ_FACTOR
                            If CSS.REPRODEVEL = True Then THQ.REPRODEVEL = THQ.REPRODEVEL + CDI_CD / ORAL_ADJ_FACTOR
                            If CSS.RESP = True Then THQ.RESP = THQ.RESP + CDI_CD / ORAL_ADJ_FACTOR
                            If CSS.SKIN = True Then THQ.SKIN = THQ.SKIN + CDI_CD / ORAL_ADJ_FACTOR
                            If CSS.EYE = True Then THQ.EYE = THQ.EYE + CDI_CD / ORAL_ADJ_FACTOR
                            If CSS.BONETEETH = True Then THQ.BONETEETH = THQ.BONETEETH + CDI_CD / ORAL_ADJ_FACTOR
                            If CSS.ENDO = True Then THQ.ENDO = THQ.ENDO + CDI_CD / ORAL_ADJ_FACTOR
                            If CSS.BLOOD = True Then THQ.BLOOD = THQ.BLOOD + CDI_CD / ORAL_ADJ_FACTOR
                            If CSS.ODOR = True Then THQ.ODOR = THQ.ODOR + CDI_CD / ORAL_ADJ_FACTOR
                            If CSS.GENERAL = True Then THQ.GENERAL = THQ.GENERAL + CDI_CD / ORAL_ADJ_FACTOR
                        End If

                        ' Beef and dairy are promoted independently even though they share the
                        ' BDWater settings.
                        If FlagBeef = True Then
                            BeefRiskO = BeefCalc(FlagTier2, PathwayCol4, PathwayCol2, Val(rectArrayPol(k + 2, 4)), RecType, CalcMethod, WorkerEF,
                                                 0.15F, Deposition, HighPerEggsCalc.Beef, MMIntakeP.Beef,
                                                 Val(rectArrayPol(k + 2, 74)), Val(rectArrayPol(k + 2, 75)),
                                                 BDWaterSA, BDWaterVolume, BDWaterVolYear, BWaterFraction, 0, BGrazingFraction,
                                                 HBeef, Val(rectArrayPol(k + 2, 65)), Val(rectArrayPol(k + 2, 72)))
                            CDI_BD = BeefRiskO.ChronicDose
                            CSS_BD = BeefRiskO.MMChronicDose
                            'Adding out by media for array
                            If CSS.CV = True Then THQ.CV = THQ.CV + CDI_BD / ORAL_ADJ_FACTOR
                            If CSS.CNS = True Then THQ.CNS = THQ.CNS + CDI_BD / ORAL_ADJ_FACTOR
                            If CSS.IMMUN = True Then THQ.IMMUN = THQ.IMMUN + CDI_BD / ORAL_ADJ_FACTOR
                            If CSS.KIDNEY = True Then THQ.KIDNEY = THQ.KIDNEY + CDI_BD / ORAL_ADJ_FACTOR
                            If CSS.GILV = True Then THQ.GILV = THQ.GILV + CDI_BD / ORAL_ADJ_FACTOR
                            If CSS.REPRODEVEL = True Then THQ.REPRODEVEL = THQ.REPRODEVEL + CDI_BD / ORAL_ADJ_FACTOR
                            If CSS.RESP = True Then THQ.RESP = THQ.RESP + CDI_BD / ORAL_ADJ_FACTOR
                            If CSS.SKIN = True Then THQ.SKIN = THQ.SKIN + CDI_BD / ORAL_ADJ_FACTOR
                            If CSS.EYE = True Then THQ.EYE = THQ.EYE + CDI_BD / ORAL_ADJ_FACTOR
                            If CSS.BONETEETH = True Then THQ.BONETEETH = THQ.BONETEETH + CDI_BD / ORAL_ADJ_FACTOR
                            If CSS.ENDO = True Then THQ.ENDO = THQ.ENDO + CDI_BD / ORAL_ADJ_FACTOR
                            If CSS.BLOOD = True Then THQ.BLOOD = THQ.BLOOD + CDI_BD / ORAL_ADJ_FACTOR
                            If CSS.ODOR = True Then THQ.ODOR = THQ.ODOR + CDI_BD / ORAL_ADJ_FACTOR
                            If CSS.GENERAL = True Then THQ.GENERAL = THQ.GENERAL + CDI_BD / ORAL_ADJ_FACTOR
                        End If

                        If FlagDairy = True Then
                            DairyRiskO = DairyCalc(FlagTier2, PathwayCol4, PathwayCol2, Val(rectArrayPol(k + 2, 4)), RecType, CalcMethod, WorkerEF,
                                                   0.15F, Deposition, HighPerEggsCalc.Dairy, MMIntakeP.Dairy,
                                                   Val(rectArrayPol(k + 2, 74)), Val(rectArrayPol(k + 2, 75)),
                                                   BDWaterSA, BDWaterVolume, BDWaterVolYear, DWaterFraction, 0, DGrazingFraction,
                                                   HDairy, Val(rectArrayPol(k + 2, 65)), Val(rectArrayPol(k + 2, 69)))
                            CDI_DD = DairyRiskO.ChronicDose
                            CSS_DD = DairyRiskO.MMChronicDose
                            'Adding out by media for array
                            If CSS.CV = True Then THQ.CV = THQ.CV + CDI_DD / ORAL_ADJ_FACTOR
                            If CSS.CNS = True Then THQ.CNS = THQ.CNS + CDI_DD / ORAL_ADJ_FACTOR
                            If CSS.IMMUN = True Then THQ.IMMUN = THQ.IMMUN + CDI_DD / ORAL_ADJ_FACTOR
                            If CSS.KIDNEY = True Then THQ.KIDNEY = THQ.KIDNEY + CDI_DD / ORAL_ADJ_FACTOR
                            If CSS.GILV = True Then THQ.GILV = THQ.GILV + CDI_DD / ORAL_ADJ_FACTOR
                            If CSS.REPRODEVEL = True Then THQ.REPRODEVEL = THQ.REPRODEVEL + CDI_DD / ORAL_ADJ_FACTOR
                            If CSS.RESP = True Then THQ.RESP = THQ.RESP + CDI_DD / ORAL_ADJ_FACTOR
                            If CSS.SKIN = True Then THQ.SKIN = THQ.SKIN + CDI_DD / ORAL_ADJ_FACTOR
                            If CSS.EYE = True Then THQ.EYE = THQ.EYE + CDI_DD / ORAL_ADJ_FACTOR
                            If CSS.BONETEETH = True Then THQ.BONETEETH = THQ.BONETEETH + CDI_DD / ORAL_ADJ_FACTOR
                            If CSS.ENDO = True Then THQ.ENDO = THQ.ENDO + CDI_DD / ORAL_ADJ_FACTOR
                            If CSS.BLOOD = True Then THQ.BLOOD = THQ.BLOOD + CDI_DD / ORAL_ADJ_FACTOR
                            If CSS.ODOR = True Then THQ.ODOR = THQ.ODOR + CDI_DD / ORAL_ADJ_FACTOR
                            If CSS.GENERAL = True Then THQ.GENERAL = THQ.GENERAL + CDI_DD / ORAL_ADJ_FACTOR
                        End If
                        If FlagPig = True Then
                            PorkRiskO = PorkCalc(FlagTier2, CHI_GLC, PathwayCol2, Val(rectArrayPol(k + 2, 4)), RecType, CalcMethod, WorkerEF,
                                       0.15F, Deposition, HighPerEggsCalc.Pig, MMIntakeP.Pig,
                                       Val(rectArrayPol(k + 2, 74)), Val(rectArrayPol(k + 2, 75)),
                                       PCWaterSA, PCWaterVolume, PCWaterVolYear, PWaterFraction, PFOnsiteFeed, PFGround,
                                       HPork, Val(rectArrayPol(k + 2, 73)), Val(rectArrayPol(k + 2, 65)),
                                       Val(rectArrayPol(k + 2, 66)), Val(rectArrayPol(k + 2, 67)),
                                       Val(rectArrayPol(k + 2, 68)),
                                       PFLeafy, PFExposed, PFProtected, PFRoot)
                            CDI_PD = PorkRiskO.ChronicDose
                            CSS_PD = PorkRiskO.MMChronicDose
                            'Adding out by media for array
                            If CSS.CV = True Then THQ.CV = THQ.CV + CDI_PD / ORAL_ADJ_FACTOR
                            If CSS.CNS = True Then THQ.CNS = THQ.CNS + CDI_PD / ORAL_ADJ_FACTOR
                            If CSS.IMMUN = True Then THQ.IMMUN = THQ.IMMUN + CDI_PD / ORAL_ADJ_FACTOR
                            If CSS.KIDNEY = True Then THQ.KIDNEY = THQ.KIDNEY + CDI_PD / ORAL_ADJ_FACTOR
                            If CSS.GILV = True Then THQ.GILV = THQ.GILV + CDI_PD / ORAL_ADJ_FACTOR
                            If CSS.REPRODEVEL = True Then THQ.REPRODEVEL = THQ.REPRODEVEL + CDI_PD / ORAL_ADJ_FACTOR
                            If CSS.RESP = True Then THQ.RESP = THQ.RESP + CDI_PD / ORAL_ADJ_FACTOR
                            If CSS.SKIN = True Then THQ.SKIN = THQ.SKIN + CDI_PD / ORAL_ADJ_FACTOR
                            If CSS.EYE = True Then THQ.EYE = THQ.EYE + CDI_PD / ORAL_ADJ_FACTOR
                            If CSS.BONETEETH = True Then THQ.BONETEETH = THQ.BONETEETH + CDI_PD / ORAL_ADJ_FACTOR
                            If CSS.ENDO = True Then THQ.ENDO = THQ.ENDO + CDI_PD / ORAL_ADJ_FACTOR
                            If CSS.BLOOD = True Then THQ.BLOOD = THQ.BLOOD + CDI_PD / ORAL_ADJ_FACTOR
                            If CSS.ODOR = True Then THQ.ODOR = THQ.ODOR + CDI_PD / ORAL_ADJ_FACTOR
                            If CSS.GENERAL = True Then THQ.GENERAL = THQ.GENERAL + CDI_PD / ORAL_ADJ_FACTOR
                        End If
                        If FlagChicken = True Then
                            PoultryRiskO = PoultryCalc(FlagTier2, CHI_GLC, PathwayCol2, Val(rectArrayPol(k + 2, 4)), RecType, CalcMethod, WorkerEF,
                                       0.15F, Deposition, HighPerEggsCalc.Chick, MMIntakeP.Chick,
                                       Val(rectArrayPol(k + 2, 74)), Val(rectArrayPol(k + 2, 75)),
                                       PCWaterSA, PCWaterVolume, PCWaterVolYear, CWaterFraction, CFOnsiteFeed, CFGround,
                                       HPoultry, Val(rectArrayPol(k + 2, 71)),
                                       Val(rectArrayPol(k + 2, 65)), Val(rectArrayPol(k + 2, 66)), Val(rectArrayPol(k + 2, 67)),
                                       Val(rectArrayPol(k + 2, 68)),
                                       CFLeafy, CFExposed, CFProtected, CFRoot)
                            CDI_PRD = PoultryRiskO.ChronicDose
                            CSS_PRD = PoultryRiskO.MMChronicDose
                            'Adding out by media for array
                            If CSS.CV = True Then THQ.CV = THQ.CV + CDI_PRD / ORAL_ADJ_FACTOR
                            If CSS.CNS = True Then THQ.CNS = THQ.CNS + CDI_PRD / ORAL_ADJ_FACTOR
                            If CSS.IMMUN = True Then THQ.IMMUN = THQ.IMMUN + CDI_PRD / ORAL_ADJ_FACTOR
                            If CSS.KIDNEY = True Then THQ.KIDNEY = THQ.KIDNEY + CDI_PRD / ORAL_ADJ_FACTOR
                            If CSS.GILV = True Then THQ.GILV = THQ.GILV + CDI_PRD / ORAL_ADJ_FACTOR
                            If CSS.REPRODEVEL = True Then THQ.REPRODEVEL = THQ.REPRODEVEL + CDI_PRD / ORAL_ADJ_FACTOR
                            If CSS.RESP = True Then THQ.RESP = THQ.RESP + CDI_PRD / ORAL_ADJ_FACTOR
                            If CSS.SKIN = True Then THQ.SKIN = THQ.SKIN + CDI_PRD / ORAL_ADJ_FACTOR
                            If CSS.EYE = True Then THQ.EYE = THQ.EYE + CDI_PRD / ORAL_ADJ_FACTOR
                            If CSS.BONETEETH = True Then THQ.BONETEETH = THQ.BONETEETH + CDI_PRD / ORAL_ADJ_FACTOR
                            If CSS.ENDO = True Then THQ.ENDO = THQ.ENDO + CDI_PRD / ORAL_ADJ_FACTOR
                            If CSS.BLOOD = True Then THQ.BLOOD = THQ.BLOOD + CDI_PRD / ORAL_ADJ_FACTOR
                            If CSS.ODOR = True Then THQ.ODOR = THQ.ODOR + CDI_PRD / ORAL_ADJ_FACTOR
                            If CSS.GENERAL = True Then THQ.GENERAL = THQ.GENERAL + CDI_PRD / ORAL_ADJ_FACTOR
                        End If
                        If FlagEgg = True Then
                            EggsRiskO = EggsCalc(FlagTier2, CHI_GLC, PathwayCol2, Val(rectArrayPol(k + 2, 4)), RecType, CalcMethod, WorkerEF,
                                       0.15F, Deposition, HighPerEggsCalc.Egg, MMIntakeP.Egg,
                                       Val(rectArrayPol(k + 2, 74)), Val(rectArrayPol(k + 2, 75)),
                                       PCWaterSA, PCWaterVolume, PCWaterVolYear, EWaterFraction, EFOnsiteFeed, EFGround,
                                       HEggs, Val(rectArrayPol(k + 2, 70)),
                                       Val(rectArrayPol(k + 2, 65)), Val(rectArrayPol(k + 2, 66)), Val(rectArrayPol(k + 2, 67)),
                                        Val(rectArrayPol(k + 2, 68)),
                                       EFLeafy, EFExposed, EFProtected, EFRoot)
                            CDI_ED = EggsRiskO.ChronicDose
                            CSS_ED = EggsRiskO.MMChronicDose

                            'Adding out by media for array
                            If CSS.CV = True Then THQ.CV = THQ.CV + CDI_ED / ORAL_ADJ_FACTOR
                            If CSS.CNS = True Then THQ.CNS = THQ.CNS + CDI_ED / ORAL_ADJ_FACTOR
                            If CSS.IMMUN = True Then THQ.IMMUN = THQ.IMMUN + CDI_ED / ORAL_ADJ_FACTOR
                            If CSS.KIDNEY = True Then THQ.KIDNEY = THQ.KIDNEY + CDI_ED / ORAL_ADJ_FACTOR
                            If CSS.GILV = True Then THQ.GILV = THQ.GILV + CDI_ED / ORAL_ADJ_FACTOR
                            If CSS.REPRODEVEL = True Then THQ.REPRODEVEL = THQ.REPRODEVEL + CDI_ED / ORAL_ADJ_FACTOR
                            If CSS.RESP = True Then THQ.RESP = THQ.RESP + CDI_ED / ORAL_ADJ_FACTOR
                            If CSS.SKIN = True Then THQ.SKIN = THQ.SKIN + CDI_ED / ORAL_ADJ_FACTOR
                            If CSS.EYE = True Then THQ.EYE = THQ.EYE + CDI_ED / ORAL_ADJ_FACTOR
                            If CSS.BONETEETH = True Then THQ.BONETEETH = THQ.BONETEETH + CDI_ED / ORAL_ADJ_FACTOR
                            If CSS.ENDO = True Then THQ.ENDO = THQ.ENDO + CDI_ED / ORAL_ADJ_FACTOR
                            If CSS.BLOOD = True Then THQ.BLOOD = THQ.BLOOD + CDI_ED / ORAL_ADJ_FACTOR
                            If CSS.ODOR = True Then THQ.ODOR = THQ.ODOR + CDI_ED / ORAL_ADJ_FACTOR
                            If CSS.GENERAL = True Then THQ.GENERAL = THQ.GENERAL + CDI_ED / ORAL_ADJ_FACTOR
                        End If

                        ' In the final pass the milk dose uses the receptor's own milk percentile,
                        ' which is HighEnd when MMILK was among the two largest receptor doses. It
                        ' also uses the CSS_ values just produced by this pass.
                        If FlagMMother = True Then
                            Dim CMOral As Double
                            CMOral = CSS_S + CSS_D + CSS_W + CSS_FG + CSS_CD + CSS_BD + CSS_DD + CSS_PD + CSS_PRD + CSS_ED
                            MMotherRiskO = MMotherChronicCalc(CalcMethod, HighPerEggsCalc.MMilk, Val(rectArrayPol(k + 2, 94)), Val(rectArrayPol(k + 2, 95)), CHI_mmilk, CMOral)
                            CDI_mmilk = MMotherRiskO
                            'Adding out by media for array
                            If CSS.CV = True Then THQ.CV = THQ.CV + CDI_mmilk / ORAL_ADJ_FACTOR
                            If CSS.CNS = True Then THQ.CNS = THQ.CNS + CDI_mmilk / ORAL_ADJ_FACTOR
                            If CSS.IMMUN = True Then THQ.IMMUN = THQ.IMMUN + CDI_mmilk / ORAL_ADJ_FACTOR
                            If CSS.KIDNEY = True Then THQ.KIDNEY = THQ.KIDNEY + CDI_mmilk / ORAL_ADJ_FACTOR
                            If CSS.GILV = True Then THQ.GILV = THQ.GILV + CDI_mmilk / ORAL_ADJ_FACTOR
                            If CSS.REPRODEVEL = True Then THQ.REPRODEVEL = THQ.REPRODEVEL + CDI_mmilk / ORAL_ADJ_FACTOR
                            If CSS.RESP = True Then THQ.RESP = THQ.RESP + CDI_mmilk / ORAL_ADJ_FACTOR
                            If CSS.SKIN = True Then THQ.SKIN = THQ.SKIN + CDI_mmilk / ORAL_ADJ_FACTOR
                            If CSS.EYE = True Then THQ.EYE = THQ.EYE + CDI_mmilk / ORAL_ADJ_FACTOR
                            If CSS.BONETEETH = True Then THQ.BONETEETH = THQ.BONETEETH + CDI_mmilk / ORAL_ADJ_FACTOR
                            If CSS.ENDO = True Then THQ.ENDO = THQ.ENDO + CDI_mmilk / ORAL_ADJ_FACTOR
                            If CSS.BLOOD = True Then THQ.BLOOD = THQ.BLOOD + CDI_mmilk / ORAL_ADJ_FACTOR
                            If CSS.ODOR = True Then THQ.ODOR = THQ.ODOR + CDI_mmilk / ORAL_ADJ_FACTOR
                            If CSS.GENERAL = True Then THQ.GENERAL = THQ.GENERAL + CDI_mmilk / ORAL_ADJ_FACTOR
                        End If
                    Else
                        ' Outside Derived mode no ranking is done, and both driver columns read
                        ' NA.
                        RouteName = "NA"
                        RouteName2 = "NA"
                    End If

                    ' The scenario label joins a fixed prefix, CalcMethod and two module-level
                    ' strings; a Mean run gives NonCancerChronicMean followed by whatever
                    ' ScenarioInfo and ScenarioUD hold.
                    NCScenario = "NonCancerChronic" & CalcMethod & ScenarioInfo & ScenarioUD
                    reclinca = buffer & NCScenario & delim
                    ' The format 0.0###e+00 writes one to four decimals and a signed two-digit
                    ' exponent. For example, 0.000123456 prints as 1.2346e-04 and 0.5 as 5.0e-01.
                    reclinca = reclinca & Format(THQ.CV, "0.0###e+00").ToString() & delim & Format(THQ.CNS, "0.0###e+00").ToString() & delim _
                          & Format(THQ.IMMUN, "0.0###e+00").ToString() & delim & Format(THQ.KIDNEY, "0.0###e+00").ToString() & delim
                    reclinca = reclinca & Format(THQ.GILV, "0.0###e+00").ToString() & delim & Format(THQ.REPRODEVEL, "0.0###e+00").ToString() & delim & Format(THQ.RESP, "0.0###e+00").ToString() & delim
                    reclinca = reclinca & Format(THQ.SKIN, "0.0###e+00").ToString() & delim & Format(THQ.EYE, "0.0###e+00").ToString() & delim & Format(THQ.BONETEETH, "0.0###e+00").ToString() & delim
                    reclinca = reclinca & Format(THQ.ENDO, "0.0###e+00").ToString() & delim & Format(THQ.BLOOD, "0.0###e+00").ToString() & delim & Format(THQ.ODOR, "0.0###e+00").ToString() & delim & Format(THQ.GENERAL, "0.0###e+00").ToString() & delim
                    ' After the fourteen quotients come a literal "*" in DETAILS, the
                    ' concentration, and the eleven doses in header order (soil, dermal, milk,
                    ' water, fish, crop, beef, dairy, pig, chicken, egg). The driver names close
                    ' the line, which has no trailing delimiter.
                    reclinca = reclinca & "*" & delim & Format(CHI_GLC, "0.0###e+00") & delim &
                        Format(CDI_S, "0.0###e+00").ToString() & delim &
                        Format(CDI_D, "0.0###e+00").ToString() & delim &
                        Format(CDI_mmilk, "0.0###e+00").ToString() & delim &
                        Format(CDI_W, "0.0###e+00").ToString() & delim &
                        Format(CDI_FG, "0.0###e+00").ToString() & delim &
                        Format(CDI_CD, "0.0###e+00").ToString() & delim &
                        Format(CDI_BD, "0.0###e+00").ToString() & delim &
                        Format(CDI_DD, "0.0###e+00").ToString() & delim &
                        Format(CDI_PD, "0.0###e+00").ToString() & delim &
                        Format(CDI_PRD, "0.0###e+00").ToString() & delim &
                        Format(CDI_ED, "0.0###e+00").ToString() & delim & "INHALATION" & delim & RouteName & delim & RouteName2

                    ' A RecInd of -1 writes every receptor. Any other value writes only the row
                    ' whose LineNum matches, once per pollutant. The OutStruc totals below are
                    ' updated for every receptor either way.
                    If RecInd = -1 Then
                        NCChronicOutFile.WriteLine(reclinca)
                    Else
                        If RecInd = LineNum Then
                            NCChronicOutFile.WriteLine(reclinca)
                        End If
                    End If

                    ' LineNum - 1 must be below TotalRec, or the assignment raises
                    ' IndexOutOfRangeException. Receptors are matched across pollutant files by
                    ' position only. Because the identity columns are overwritten per pollutant,
                    ' the summary shows the values from the last pollutant file.
                    OutStruc(LineNum - 1, 0) = LineNum.ToString()
                    OutStruc(LineNum - 1, 1) = regdesc
                    OutStruc(LineNum - 1, 2) = grid
                    OutStruc(LineNum - 1, 3) = xutm.ToString()
                    OutStruc(LineNum - 1, 4) = yutm.ToString()
                    OutStruc(LineNum - 1, 5) = NCScenario
                    ' Organ columns add across pollutants, so a receptor's summary quotient for an
                    ' organ is the sum over all pollutants. Example: 0.3 from the first pollutant
                    ' and 0.4 from the second leave 0.7 in column 6.
                    OutStruc(LineNum - 1, 6) += THQ.CV
                    OutStruc(LineNum - 1, 7) += THQ.CNS
                    OutStruc(LineNum - 1, 8) += THQ.IMMUN
                    OutStruc(LineNum - 1, 9) += THQ.KIDNEY
                    OutStruc(LineNum - 1, 10) += THQ.GILV
                    OutStruc(LineNum - 1, 11) += THQ.REPRODEVEL
                    OutStruc(LineNum - 1, 12) += THQ.RESP
                    OutStruc(LineNum - 1, 13) += THQ.SKIN
                    OutStruc(LineNum - 1, 14) += THQ.EYE
                    OutStruc(LineNum - 1, 15) += THQ.BONETEETH
                    OutStruc(LineNum - 1, 16) += THQ.ENDO
                    OutStruc(LineNum - 1, 17) += THQ.BLOOD
                    OutStruc(LineNum - 1, 18) += THQ.ODOR
                    OutStruc(LineNum - 1, 19) += THQ.GENERAL
                End If
            Loop 'loop to read aline
            ' Each concentration file is closed before the next pollutant opens its own.
            AERMODFile.Close()
        Next

        ' The detail writer is flushed and closed here, before the summary files are created.
        NCChronicOutFile.Close()
        If SrcName <> "All" Then
            doutname = OutputPath & "\" & SrcName & "." & Title & "NCChronicRiskSumByRec.csv"
        Else
            doutname = OutputPath & "\" & Title & "NCChronicRiskSumByRec.csv"
        End If

        ' The summary file is truncated like the detail file. The by-source file is named by Title
        ' only and opened with append set by TAppend, so successive single-source runs can add
        ' their rows to one shared file.
        Dim NCSumByRecFile As New System.IO.StreamWriter(doutname)
        Dim NCSumByRecBySrcFile As New System.IO.StreamWriter(OutputPath & "\" & Title & "NCChronicRiskSumByRecBySrc.csv", TAppend)
        delim = ","
        RecLine = "*HARP - HRACalc v" & version & " " & currdate & " - Chronic Risk -" & FileInputName
        NCSumByRecFile.WriteLine(RecLine)
        RecLine = "REC,GRP,NETID,X,Y,SCENARIO,CV,CNS,IMMUN,KIDNEY,GILV,REPRO/DEVEL,RESP,SKIN,EYE,BONE/TEETH,ENDO,BLOOD,ODOR,GENERAL,MAXHI"
        NCSumByRecFile.WriteLine(RecLine)
        ' The banner and column headers go to the by-source file only when it is started fresh and
        ' a single source is being processed. Appending runs add data rows only, and the empty
        ' branch does nothing.
        If TAppend = True Then
        Else
            RecLine = "*HARP - HRACalc v" & version & " " & currdate & " - Chronic Risk by Receptor and Source -" & FileInputName
            If SrcName <> "All" Then
                NCSumByRecBySrcFile.WriteLine(RecLine)
            End If

            RecLine = "SRC,REC,GRP,NETID,X,Y,SCENARIO,CV,CNS,IMMUN,KIDNEY,GILV,REPRO/DEVEL,RESP,SKIN,EYE,BONE/TEETH,ENDO,BLOOD,ODOR,GENERAL,MAXHI"
            If SrcName <> "All" Then
                NCSumByRecBySrcFile.WriteLine(RecLine)
            End If
        End If
        ' Receptor rows are written in array order, numbers 1 through TotalRec, once all
        ' pollutants have been processed.
        For druntemp2 = 0 To TotalRec - 1


            ' The six identity fields are copied from the last pollutant's values as text, each
            ' followed by a delimiter.
            drun = OutStruc(druntemp2, 0) & delim
            drun = drun + OutStruc(druntemp2, 1) & delim
            drun = drun + OutStruc(druntemp2, 2) & delim
            drun = drun + OutStruc(druntemp2, 3) & delim
            drun = drun + OutStruc(druntemp2, 4) & delim
            drun = drun + OutStruc(druntemp2, 5) & delim

            ' Fourteen organ totals follow, each formatted as in the detail file and followed by a
            ' delimiter, which leaves MAXHI as the last field.
            drun = drun & Format(OutStruc(druntemp2, 6), "0.0###e+00").ToString() & delim
            drun = drun & Format(OutStruc(druntemp2, 7), "0.0###e+00").ToString() & delim
            drun = drun & Format(OutStruc(druntemp2, 8), "0.0###e+00").ToString() & delim
            drun = drun & Format(OutStruc(druntemp2, 9), "0.0###e+00").ToString() & delim
            drun = drun & Format(OutStruc(druntemp2, 10), "0.0###e+00").ToString() & delim
            drun = drun & Format(OutStruc(druntemp2, 11), "0.0###e+00").ToString() & delim
            drun = drun & Format(OutStruc(druntemp2, 12), "0.0###e+00").ToString() & delim
            drun = drun & Format(OutStruc(druntemp2, 13), "0.0###e+00").ToString() & delim
            drun = drun & Format(OutStruc(druntemp2, 14), "0.0###e+00").ToString() & delim
            drun = drun & Format(OutStruc(druntemp2, 15), "0.0###e+00").ToString() & delim
            drun = drun & Format(OutStruc(druntemp2, 16), "0.0###e+00").ToString() & delim
            drun = drun & Format(OutStruc(druntemp2, 17), "0.0###e+00").ToString() & delim
            drun = drun & Format(OutStruc(druntemp2, 18), "0.0###e+00").ToString() & delim
            drun = drun & Format(OutStruc(druntemp2, 19), "0.0###e+00").ToString() & delim

            ' MAXHI is the largest of the fourteen organ totals, found by a running comparison
            ' that starts from CV. Example: CV 0.2, RESP 1.1 and the rest 0.05 give 1.1.
            temptothi = OutStruc(druntemp2, 6)
            If temptothi < OutStruc(druntemp2, 7) Then temptothi = OutStruc(druntemp2, 7)
            If temptothi < OutStruc(druntemp2, 8) Then temptothi = OutStruc(druntemp2, 8)
            If temptothi < OutStruc(druntemp2, 9) Then temptothi = OutStruc(druntemp2, 9)
            If temptothi < OutStruc(druntemp2, 10) Then temptothi = OutStruc(druntemp2, 10)
            If temptothi < OutStruc(druntemp2, 11) Then temptothi = OutStruc(druntemp2, 11)
            If temptothi < OutStruc(druntemp2, 12) Then temptothi = OutStruc(druntemp2, 12)
            If temptothi < OutStruc(druntemp2, 13) Then temptothi = OutStruc(druntemp2, 13)
            If temptothi < OutStruc(druntemp2, 14) Then temptothi = OutStruc(druntemp2, 14)
            If temptothi < OutStruc(druntemp2, 15) Then temptothi = OutStruc(druntemp2, 15)
            If temptothi < OutStruc(druntemp2, 16) Then temptothi = OutStruc(druntemp2, 16)
            If temptothi < OutStruc(druntemp2, 17) Then temptothi = OutStruc(druntemp2, 17)
            If temptothi < OutStruc(druntemp2, 18) Then temptothi = OutStruc(druntemp2, 18)
            If temptothi < OutStruc(druntemp2, 19) Then temptothi = OutStruc(druntemp2, 19)
            drun = drun & Format(temptothi, "0.0###e+00").ToString()

            ' The RecInd filter works as in the detail file: -1 writes every receptor, otherwise
            ' only the row numbered RecInd. The by-source copy is prefixed with the source name.
            ' When SrcName is "All", no by-source rows are written.
            If RecInd = -1 Then
                NCSumByRecFile.WriteLine(drun)
                If SrcName <> "All" Then
                    NCSumByRecBySrcFile.WriteLine(SrcName & delim & (drun))
                End If
            Else
                If RecInd = druntemp2 + 1 Then
                    NCSumByRecFile.WriteLine(drun)
                    If SrcName <> "All" Then
                        NCSumByRecBySrcFile.WriteLine(SrcName & delim & (drun))
                    End If
                End If
            End If

        Next

        ' Both summary writers are closed here, so the by-source file's handle is released before
        ' the possible deletion below.
        NCSumByRecFile.Close()
        NCSumByRecBySrcFile.Close()
        '************

        sboutlog.AppendLine("Chronic risk breakdown by pollutant and receptor saved to: " & OutputPath & "\" & Title & "NCChronicRisk.csv")
        ' The run log records the output names through the shared sboutlog builder. The by-source
        ' line is added only for single-source runs.
        sboutlog.AppendLine("Chronic risk total by receptor saved to: " & OutputPath & "\" & Title & "NCChronicRiskSumByRec.csv")
        If SrcName <> "All" Then
            sboutlog.AppendLine("Chronic risk total by receptor and source saved to: " & OutputPath & "\" & Title & "NCChronicRiskSumByRecBySrc.csv")
        ElseIf Not TAppend Then
            ' No rows are written to the by-source file for all sources, so it is removed unless
            ' it is appended to and keeps the rows of earlier runs.
            System.IO.File.Delete(OutputPath & "\" & Title & "NCChronicRiskSumByRecBySrc.csv")
        End If
    End Sub


#End Region

End Module
