Imports System.IO


Partial Module Main
    ''' <summary>
    ''' Writes one chronic non-cancer line per row of GLCList to Title &amp; "NCChronicRisk.csv".
    ''' Input row m is paired with pollutant row m + 2 of rectArrayPol, so both must list pollutants
    ''' in the same order. Each of the 14 organ columns holds the inhalation term plus the sum of
    ''' every enabled oral pathway's dose divided by Tchronic, counted only for organs flagged in
    ''' the pollutant row. In Derived mode the row is computed again with the largest pathways at
    ''' HighEnd, and only that result is written.
    ''' </summary>
    Sub NCChronicCalculateRisk()
        ' evar is rebuilt for every input row. It is cleared, given the six copied input fields,
        ' then SCENARIO, the 14 organ totals and the dose and driver fields, and written as one
        ' CSV line. Before the loop the same variable carries the two header lines. delimiter is
        ' the comma placed between all of these fields.
        Dim evar, delimiter As String
        ' These doses are declared once for the whole call and never reset per row. A pathway
        ' whose flag is off keeps whatever value it already held, which is zero unless an earlier
        ' row set it.
        Dim ASoilDose, ADermalDose, AFishDose, AWaterDose As Double
        ' MMSoilDose, MMDermalDose, MMWaterDose and MMFishDose receive each pathway's ChronicDose.
        ' That is the direct dose that is divided by Tchronic into the oral-flagged organs and
        ' written under SOIL_DOSE, DERMAL_DOSE, WATER_DOSE and FISH_DOSE. In Derived mode the
        ' first-pass values are the ones ranked, and the final pass overwrites them before the row
        ' is written.
        Dim MMSoilDose, MMDermalDose, MMWaterDose, MMFishDose As Double
        ' ACropDose sums the ChronicDose of the four crop calls, and beefd and dairyd hold the
        ' beef and dairy ChronicDose. Like the other direct doses, they feed both the organ totals
        ' and their report columns (CROP_DOSE, BEEF_DOSE, DAIRY_DOSE). In Derived mode they enter
        ' the ranking under the names CROP, BEEF and DAIRY.
        Dim ACropDose, beefd, dairyd As Double
        ' These are the pork, poultry and egg direct doses. They are written under PIG_DOSE,
        ' CHICKEN_DOSE and EGG_DOSE and ranked in Derived mode as PIG, CHICKEN and EGG.
        Dim MMPorkDose, MMChickenDose, MMEggDose As Double
        ' MMInhDose is the MMChronicDose of the inhalation result. It is never written to the
        ' report and never added to an organ total. Its only use is as an input to
        ' MMotherChronicCalc, so each pass that recomputes the milk dose refreshes it first.
        Dim MMInhDose As Double
        ' Both are Single; dividing a Double dose by them widens them to Double.
        Dim BWeight, Tchronic As Single
        ' AMMilkDoseTotal is the sum of the ten PM doses handed to MMotherChronicCalc. For
        ' example, soil 1e-4 plus water 2e-4, with every other pathway at 0, gives 3e-4. It is
        ' rebuilt from the PM variables each time it is needed, so it reflects the most recent
        ' assignment of each.
        Dim AMMilkDoseTotal As Double
        ' The PM variables hold each pathway's MMChronicDose. They never enter an organ total
        ' directly. Instead they are summed into AMMilkDoseTotal and, in Derived round 2, ranked
        ' to decide which feeding pathways the mother's-milk side raises to HighEnd.
        Dim MMSoilDosePM, MMDermalDosePM, MMWaterDosePM, MMFishDosePM, MMCropDosePM As Double
        ' MMBeefDosePM through MMEggDosePM complete the ten terms of AMMilkDoseTotal. That total
        ' is built in three places (first pass, round 2, final pass), and every PM variable must
        ' appear in each of them.
        Dim MMBeefDosePM, MMDairyDosePM, MMPorkDosePM, MMChickenDosePM, MMEggDosePM As Double
        ' MMMMilkDosePM is the mother's-milk dose from MMotherChronicCalc and the one value with
        ' several roles. It is divided by Tchronic into the oral-flagged organs, written under
        ' MMILK_DOSE and ranked as MMILK. It is also tested for zero to decide whether Derived
        ' round 2 runs at all.
        Dim MMMMilkDosePM As Double
        ' driver3 and driver2 name the largest and second-largest nonzero PM doses in round 2.
        ' They steer only MMIntake and never reach the report. peracute holds the SCENARIO text
        ' for the current row.
        Dim driver3, driver2, peracute As String
        ' ChronicCNS holds the 14 organ totals of the row being built. It is the only structure
        ' formatted into the organ columns of the report.
        Dim ChronicCNS As TOHIs
        ' ChronicCNS2 gates the inhalation term, with one flag per organ.
        Dim ChronicCNS2 As TOHQinh
        ' ChronicCNS3 gates every oral term, dermal and mother's milk included. A pollutant with
        ' no oral flags therefore ignores all those pathway doses in its totals, even though the
        ' doses are still computed and written to the dose columns whenever the pathway flag is
        ' on.
        Dim ChronicCNS3 As TOHQoral

        ' Inh through EggsRes receive the pathway results of the first pass and, in Derived mode,
        ' of the final pass. The doses the code needs are copied out right after each call, so the
        ' structures are not read again later in the row.
        Dim Inh As InhRisk
        Dim SoilRes As SoilRisk
        Dim Derm As DermalRisk
        Dim WaterRes As WaterRisk
        Dim FishRes As FishRisk
        Dim Exp As ExposedRisk
        Dim Leaf As LeafyRisk
        Dim Prot As ProtectedRisk
        Dim Root As RootRisk
        Dim BeefRes As BeefRisk
        Dim DairyRes As DairyRisk
        Dim PorkRes As PorkRisk
        Dim PoultryRes As PoultryRisk
        Dim EggsRes As EggsRisk

        ' AMMotherCalc takes the return value of MMotherChronicCalc. It is copied straight into
        ' MMMMilkDosePM, which is what the rest of the row uses.
        Dim AMMotherCalc As Double

        ' driv3 and driv2 are assigned on every row in both branches of the CalcMethod test, so
        ' drivers from an earlier row cannot leak into the current row's output.
        Dim driv3, driv2 As String
        ' pplvars ranks the first-pass direct doses plus the milk dose to pick the final-pass
        ' HighEnd pathways. pplvarsorder ranks the ten PM doses in round 2. Both are created anew
        ' for every Derived row, so keys from one pollutant cannot collide with the next.
        Dim pplvars As SortedList
        Dim pplvarsorder As SortedList
        ' Maxdriver1 and Maxdriver2 name the top two entries of pplvars. They decide which DIntake
        ' fields become HighEnd and are the names that reach the report's driver columns.
        Dim Maxdriver1 As String
        Dim Maxdriver2 As String
        ' itemindex is the entry count of whichever SortedList was just filled. It is reused for
        ' both rankings, so it is read right after each list is built.
        Dim itemindex As Integer
        ' The evar-prefixed results belong to round 2 only. Their ChronicDose is never read, only
        ' MMChronicDose, so round 2 changes the mother's-milk inputs without touching the direct
        ' doses or the organ totals.
        Dim evarInh As InhRisk
        Dim evarSoil As SoilRisk
        Dim evarDerm As DermalRisk
        Dim evarWater As WaterRisk
        Dim evarFish As FishRisk
        Dim evarExp As ExposedRisk
        Dim evarLeaf As LeafyRisk
        Dim evarProt As ProtectedRisk
        Dim evarRoot As RootRisk
        Dim evarBeef As BeefRisk
        Dim evarDairy As DairyRisk
        Dim evarPork As PorkRisk
        Dim evarPoultry As PoultryRisk
        Dim evarEggs As EggsRisk
        ' MMIntake and DIntake hold one percentile name per pathway and are only set in Derived
        ' mode.
        Dim MMIntake As MDIntakeP
        ' Only DIntake's MMilk field is read in this routine, as the percentile for the final milk
        ' calculation. MMIntake's fields go only into the second percentile slot of the pathway
        ' calls.
        Dim DIntake As DIntakeP

        ' m is the zero-based count of rows already processed. Throughout the loop body, row m of
        ' GLCList uses pollutant row m + 2.
        Dim m As Integer = 0
        delimiter = ","
        ' Opening by path creates the file or overwrites an existing one of the same name.
        Dim riskfile As New System.IO.StreamWriter(OutputPath & "\" & Title & "NCChronicRisk.csv")

        ' The title line starts with * and precedes the column header, so two lines come before
        ' the first result.
        evar = "*HARP - HRACalc v" & version & " " & currdate & " - Chronic Risk -" & FileInputName
        ' The title joins version, currdate and FileInputName with no delimiter, so this line is a
        ' single field unless one of those values contains a comma.
        riskfile.WriteLine(evar)

        ' The 40 header fields must stay in step with the row built below. They are 6 input
        ' fields, SCENARIO, 14 organ totals, DETAILS, 12 dose fields, 3 drivers and 3
        ' concentrations. The last three columns receive ADermalDose, AFishDose and AWaterDose.
        evar = "INDEX,GRP1,GRP2,POLID,POLABBREV,CONC,SCENARIO,CV,CNS,IMMUN,KIDNEY,GILV,REPRO/DEVEL,RESP,SKIN,EYE,BONE/TEETH,ENDO,BLOOD,ODOR,GENERAL,DETAILS,INH_CONC,SOIL_DOSE,DERMAL_DOSE,MMILK_DOSE,WATER_DOSE,FISH_DOSE,CROP_DOSE,BEEF_DOSE,DAIRY_DOSE,PIG_DOSE,CHICKEN_DOSE,EGG_DOSE,1ST_DRIVER,2ND_DRIVER,3RD_DRIVER,PASTURE_CONC,FISH_CONC,WATER_CONC"
        ' The header is written before any input is read, so an empty GLCList still yields a file
        ' with exactly these two lines.
        riskfile.WriteLine(evar)
        'Instantiate the TextFieldParser, passing the file to be parsed to the 
        'constructor.
        Using MyReader As New Microsoft.VisualBasic.FileIO.TextFieldParser _
        (GLCList)
            'Set the text field type.
            MyReader.TextFieldType = FileIO.FieldType.Delimited
            'Set the delimiting character.
            MyReader.Delimiters = New String() {","}
            ' currentRow is replaced by each ReadFields call. TextFieldParser splits on the comma
            ' and by default keeps a quoted field with an embedded comma as one field.
            Dim currentRow As String()
            'Loop through all the fields in the file.

            Do While Not MyReader.EndOfData

                'Read in the fields for the current line.  
                evar = ""
                ' No header line is skipped: the first line of GLCList is treated as a pollutant
                ' and paired with pollutant row 2.
                currentRow = MyReader.ReadFields()


                ' Fields 0 to 3 are copied as read and field 4 is wrapped in quotes, so only field
                ' 4 may hold a comma. A comma in any other field would shift every later column.
                ' Field 5 goes through Val, so CONC shows 0 for non-numeric text.
                evar = currentRow(0).ToString & delimiter & currentRow(1).ToString & delimiter & currentRow(2).ToString _
                    & delimiter & currentRow(3).ToString & delimiter & """" & currentRow(4).ToString & """" & delimiter _
                    & Val(currentRow(5)).ToString & delimiter

                ' ASoilDose is column 5 of the input row times column 77 of the paired pollutant
                ' row; column 6 is not read. Example: 2.0 times 0.5 gives 1.0. This value is
                ' passed as the concentration to inhalation, soil, dermal, crops, pork, poultry
                ' and eggs, and is written under INH_CONC. Val turns blank or non-numeric text
                ' into 0, so such a cell gives a zero dose rather than an error.
                ASoilDose = Val(currentRow(5)) * Val(rectArrayPol(m + 2, 77))
                ' ADermalDose feeds beef and dairy and is written under PASTURE_CONC. AFishDose
                ' and AWaterDose are written under FISH_CONC and WATER_CONC. Every input row needs
                ' at least ten fields, or currentRow(9) throws IndexOutOfRangeException.
                ADermalDose = Val(currentRow(7)) * Val(rectArrayPol(m + 2, 77))
                ' AFishDose uses field 8 and is passed only to FishCalc, in every pass. For
                ' example, field 8 = 4 and column 77 = 0.5 give 2.0.
                AFishDose = Val(currentRow(8)) * Val(rectArrayPol(m + 2, 77))
                ' AWaterDose uses field 9 and is passed to the water call and to all five animal
                ' calls (beef, dairy, pork, poultry, eggs). A change to field 9 therefore moves
                ' several dose columns at once; for example, 3 times 2 gives 6 for each of those
                ' calls.
                AWaterDose = Val(currentRow(9)) * Val(rectArrayPol(m + 2, 77))

                'CALLING OUT IF MEAN EXPOSURE WAS SELECTED
                Select Case CalcMethod
                    ' Derived starts from HighEnd for its first pass. IntakePercentile is not
                    ' local, and any other CalcMethod value leaves it as it was.
                    Case "HighEnd"
                        ' With HighEnd or Mean, this one percentile goes into both percentile
                        ' arguments of every call and no second pass runs, so the whole row uses a
                        ' single percentile.
                        IntakePercentile = "HighEnd"
                    Case "Mean"
                        IntakePercentile = "Mean"
                    Case "Derived"
                        ' The Derived first pass runs entirely at HighEnd. Those HighEnd doses are
                        ' what gets ranked later, and the first-pass organ totals are discarded
                        ' before the row is written.
                        IntakePercentile = "HighEnd"
                End Select

                ' The flag and total structures are declared outside the loop, so all 28 flags are
                ' cleared for each row. Otherwise an organ flagged for one pollutant would stay
                ' flagged for the next. Columns 23 to 36 hold the inhalation flags and columns 37
                ' to 50 the oral flags, both in the organ order of the report header.
                ChronicCNS2.CV = False
                ChronicCNS2.CNS = False
                ChronicCNS2.IMMUN = False
                ChronicCNS2.KIDNEY = False
                ChronicCNS2.GILV = False
                ChronicCNS2.REPRODEVEL = False
                ChronicCNS2.RESP = False
                ChronicCNS2.SKIN = False
                ChronicCNS2.EYE = False
                ChronicCNS2.BONETEETH = False
                ChronicCNS2.ENDO = False
                ChronicCNS2.BLOOD = False
                ChronicCNS2.ODOR = False
                ChronicCNS2.GENERAL = False
                ChronicCNS3.CV = False
                ChronicCNS3.CNS = False
                ChronicCNS3.IMMUN = False
                ChronicCNS3.KIDNEY = False
                ChronicCNS3.GILV = False
                ChronicCNS3.REPRODEVEL = False
                ChronicCNS3.RESP = False
                ChronicCNS3.SKIN = False
                ChronicCNS3.EYE = False
                ChronicCNS3.BONETEETH = False
                ChronicCNS3.ENDO = False
                ChronicCNS3.BLOOD = False
                ChronicCNS3.ODOR = False
                ChronicCNS3.GENERAL = False
                'INHALATION
                If rectArrayPol(m + 2, 23) Then ChronicCNS2.CV = True
                ' Each flag cell is converted implicitly to Boolean. Text must be True, False or
                ' numeric (nonzero is true), otherwise the conversion throws. Flags are only ever
                ' set to True here, so the clears above are what leaves an unflagged organ False.
                If rectArrayPol(m + 2, 24) Then ChronicCNS2.CNS = True
                If rectArrayPol(m + 2, 25) Then ChronicCNS2.IMMUN = True
                If rectArrayPol(m + 2, 26) Then ChronicCNS2.KIDNEY = True
                If rectArrayPol(m + 2, 27) Then ChronicCNS2.GILV = True
                If rectArrayPol(m + 2, 28) Then ChronicCNS2.REPRODEVEL = True
                If rectArrayPol(m + 2, 29) Then ChronicCNS2.RESP = True
                If rectArrayPol(m + 2, 30) Then ChronicCNS2.SKIN = True
                If rectArrayPol(m + 2, 31) Then ChronicCNS2.EYE = True
                If rectArrayPol(m + 2, 32) Then ChronicCNS2.BONETEETH = True
                If rectArrayPol(m + 2, 33) Then ChronicCNS2.ENDO = True
                If rectArrayPol(m + 2, 34) Then ChronicCNS2.BLOOD = True
                If rectArrayPol(m + 2, 35) Then ChronicCNS2.ODOR = True
                If rectArrayPol(m + 2, 36) Then ChronicCNS2.GENERAL = True


                'ORAL
                If rectArrayPol(m + 2, 37) Then ChronicCNS3.CV = True
                ' An organ can be flagged in both tables. It then gets the inhalation term plus
                ' every oral term; for example, inhalation 2.0 plus soil 0.3 gives 2.3 for that
                ' organ.
                If rectArrayPol(m + 2, 38) Then ChronicCNS3.CNS = True
                If rectArrayPol(m + 2, 39) Then ChronicCNS3.IMMUN = True
                If rectArrayPol(m + 2, 40) Then ChronicCNS3.KIDNEY = True
                If rectArrayPol(m + 2, 41) Then ChronicCNS3.GILV = True
                If rectArrayPol(m + 2, 42) Then ChronicCNS3.REPRODEVEL = True
                If rectArrayPol(m + 2, 43) Then ChronicCNS3.RESP = True
                If rectArrayPol(m + 2, 44) Then ChronicCNS3.SKIN = True
                If rectArrayPol(m + 2, 45) Then ChronicCNS3.EYE = True
                If rectArrayPol(m + 2, 46) Then ChronicCNS3.BONETEETH = True
                If rectArrayPol(m + 2, 47) Then ChronicCNS3.ENDO = True
                If rectArrayPol(m + 2, 48) Then ChronicCNS3.BLOOD = True
                If rectArrayPol(m + 2, 49) Then ChronicCNS3.ODOR = True
                If rectArrayPol(m + 2, 50) Then ChronicCNS3.GENERAL = True

                'USING ZERO VALUES IF NOTHING EXISTS IN RISK MATRIX
                ChronicCNS.CV = 0.0 : ChronicCNS.CNS = 0.0 : ChronicCNS.IMMUN = 0.0 : ChronicCNS.KIDNEY = 0.0 : ChronicCNS.GILV = 0.0
                ' Organs flagged in neither table stay at zero and print as 0.0e+00.
                ChronicCNS.REPRODEVEL = 0.0 : ChronicCNS.RESP = 0.0 : ChronicCNS.SKIN = 0.0 : ChronicCNS.EYE = 0.0 : ChronicCNS.BONETEETH = 0.0
                ' The inhalation block never assigns an organ that is flagged only for oral
                ' exposure. Without this reset, that organ's oral sum would start from the
                ' previous row's total.
                ChronicCNS.ENDO = 0.0 : ChronicCNS.BLOOD = 0.0 : ChronicCNS.ODOR = 0.0 : ChronicCNS.GENERAL = 0.0

                ' BWeight and Tchronic divide the inhalation and oral terms. A blank or zero cell
                ' does not throw: floating division gives Infinity, or NaN when the dose is also
                ' zero, in every flagged organ column.
                BWeight = Val(rectArrayPol(m + 2, 6))
                ' Tchronic comes from column 7 and BWeight from column 6, read once per row. The
                ' Derived final pass reuses both unchanged, so only the doses, not the divisors,
                ' differ between passes.
                Tchronic = Val(rectArrayPol(m + 2, 7))


                'CHRONIC INHALATION CALC
                FlagInh = True

                ' FlagInh is set True just above, so this block always runs. It must come before
                ' the oral pathways because it assigns the organ totals with =, while the oral
                ' pathways add with +. If it ran later, it would overwrite their sums.
                If FlagInh = True Then
                    ' IntakePercentile fills both percentile arguments here. In the final derived
                    ' pass these two slots receive DIntake and MMIntake respectively.
                    Inh = Inhalation.InhalationCalc(FlagTier2, ASoilDose, GLCAdjFactor, Val(rectArrayPol(m + 2, 3)), RecType, CalcMethod, WorkerEF, DBRType1, IntakePercentile, IntakePercentile, FlagFAH3rdTrito16, FlagFAH16to70)
                    ' In HighEnd and Mean mode, this is the value the milk calculation receives.
                    ' In Derived mode, round 2 and the final pass may each replace it before their
                    ' own milk calculation.
                    MMInhDose = Inh.MMChronicDose

                    ' The inhalation term is ASoilDose / BWeight, not a value taken from the
                    ' InhalationCalc result. That result only supplies MMInhDose for the
                    ' mother's-milk calculation. Example: 1.0 / 0.5 puts 2.0 in each
                    ' inhalation-flagged organ.
                    If ChronicCNS2.CV = True Then ChronicCNS.CV = ASoilDose / BWeight
                    ' Every inhalation-flagged organ gets the same quotient, so those columns are
                    ' identical until oral terms are added on top.
                    If ChronicCNS2.CNS = True Then ChronicCNS.CNS = ASoilDose / BWeight
                    If ChronicCNS2.IMMUN = True Then ChronicCNS.IMMUN = ASoilDose / BWeight
                    If ChronicCNS2.KIDNEY = True Then ChronicCNS.KIDNEY = ASoilDose / BWeight
                    If ChronicCNS2.GILV = True Then ChronicCNS.GILV = ASoilDose / BWeight
                    If ChronicCNS2.REPRODEVEL = True Then ChronicCNS.REPRODEVEL = ASoilDose / BWeight
                    If ChronicCNS2.RESP = True Then ChronicCNS.RESP = ASoilDose / BWeight
                    If ChronicCNS2.SKIN = True Then ChronicCNS.SKIN = ASoilDose / BWeight
                    If ChronicCNS2.EYE = True Then ChronicCNS.EYE = ASoilDose / BWeight
                    If ChronicCNS2.BONETEETH = True Then ChronicCNS.BONETEETH = ASoilDose / BWeight
                    If ChronicCNS2.ENDO = True Then ChronicCNS.ENDO = ASoilDose / BWeight
                    If ChronicCNS2.BLOOD = True Then ChronicCNS.BLOOD = ASoilDose / BWeight
                    If ChronicCNS2.ODOR = True Then ChronicCNS.ODOR = ASoilDose / BWeight
                    If ChronicCNS2.GENERAL = True Then ChronicCNS.GENERAL = ASoilDose / BWeight

                End If

                'SOIL CALCULATIONS
                If FlagSoil = True Then
                    ' Column 4 of the pollutant row follows the concentration in every oral call.
                    ' Soil also takes columns 74 and 75, SoilMixingRate and Deposition. The same
                    ' argument list is repeated in round 2 and in the final pass, so a change to
                    ' this call must be made in all three places.
                    SoilRes = Soil.SoilCalc(FlagTier2, ASoilDose, Val(rectArrayPol(m + 2, 4)), RecType, CalcMethod, WorkerEF, SoilMixingRate, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(m + 2, 74)), Val(rectArrayPol(m + 2, 75)))
                    ' ChronicDose feeds the organ totals and the report, while MMChronicDose is
                    ' kept apart for the mother's-milk total. Each enabled oral pathway adds its
                    ' direct dose divided by Tchronic to every oral-flagged organ; example: 3e-4 /
                    ' 1e-3 adds 0.3.
                    MMSoilDose = SoilRes.ChronicDose
                    MMSoilDosePM = SoilRes.MMChronicDose

                    ' Soil adds MMSoilDose / Tchronic to each oral-flagged organ. Organs without
                    ' an oral flag keep only the inhalation term or zero.
                    If ChronicCNS3.CV = True Then ChronicCNS.CV = ChronicCNS.CV + (MMSoilDose / Tchronic)
                    If ChronicCNS3.CNS = True Then ChronicCNS.CNS = ChronicCNS.CNS + (MMSoilDose / Tchronic)
                    If ChronicCNS3.IMMUN = True Then ChronicCNS.IMMUN = ChronicCNS.IMMUN + (MMSoilDose / Tchronic)
                    If ChronicCNS3.KIDNEY = True Then ChronicCNS.KIDNEY = ChronicCNS.KIDNEY + (MMSoilDose / Tchronic)
                    If ChronicCNS3.GILV = True Then ChronicCNS.GILV = ChronicCNS.GILV + (MMSoilDose / Tchronic)
                    If ChronicCNS3.REPRODEVEL = True Then ChronicCNS.REPRODEVEL = ChronicCNS.REPRODEVEL + (MMSoilDose / Tchronic)
                    If ChronicCNS3.RESP = True Then ChronicCNS.RESP = ChronicCNS.RESP + (MMSoilDose / Tchronic)
                    If ChronicCNS3.SKIN = True Then ChronicCNS.SKIN = ChronicCNS.SKIN + (MMSoilDose / Tchronic)
                    If ChronicCNS3.EYE = True Then ChronicCNS.EYE = ChronicCNS.EYE + (MMSoilDose / Tchronic)
                    If ChronicCNS3.BONETEETH = True Then ChronicCNS.BONETEETH = ChronicCNS.BONETEETH + (MMSoilDose / Tchronic)
                    If ChronicCNS3.ENDO = True Then ChronicCNS.ENDO = ChronicCNS.ENDO + (MMSoilDose / Tchronic)
                    If ChronicCNS3.BLOOD = True Then ChronicCNS.BLOOD = ChronicCNS.BLOOD + (MMSoilDose / Tchronic)
                    If ChronicCNS3.ODOR = True Then ChronicCNS.ODOR = ChronicCNS.ODOR + (MMSoilDose / Tchronic)
                    If ChronicCNS3.GENERAL = True Then ChronicCNS.GENERAL = ChronicCNS.GENERAL + (MMSoilDose / Tchronic)

                End If

                'DERMAL CALCULATIONS
                If FlagDermal = True Then
                    ' Unlike the other pathways, DermalCalc takes no WorkerEF. It reads column 78
                    ' where soil reads 75, and also takes DermalClimate.
                    Derm = Dermal.DermalCalc(FlagTier2, ASoilDose, Val(rectArrayPol(m + 2, 4)), RecType, CalcMethod, SoilMixingRate, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(m + 2, 74)), Val(rectArrayPol(m + 2, 78)), DermalClimate)
                    ' There is no separate dermal flag table. The dermal direct dose goes into the
                    ' oral-flagged organs exactly like an ingestion dose.
                    MMDermalDose = Derm.ChronicDose
                    MMDermalDosePM = Derm.MMChronicDose

                    If ChronicCNS3.CV = True Then ChronicCNS.CV = ChronicCNS.CV + (MMDermalDose / Tchronic)
                    If ChronicCNS3.CNS = True Then ChronicCNS.CNS = ChronicCNS.CNS + (MMDermalDose / Tchronic)
                    If ChronicCNS3.IMMUN = True Then ChronicCNS.IMMUN = ChronicCNS.IMMUN + (MMDermalDose / Tchronic)
                    If ChronicCNS3.KIDNEY = True Then ChronicCNS.KIDNEY = ChronicCNS.KIDNEY + (MMDermalDose / Tchronic)
                    If ChronicCNS3.GILV = True Then ChronicCNS.GILV = ChronicCNS.GILV + (MMDermalDose / Tchronic)
                    If ChronicCNS3.REPRODEVEL = True Then ChronicCNS.REPRODEVEL = ChronicCNS.REPRODEVEL + (MMDermalDose / Tchronic)
                    If ChronicCNS3.RESP = True Then ChronicCNS.RESP = ChronicCNS.RESP + (MMDermalDose / Tchronic)
                    If ChronicCNS3.SKIN = True Then ChronicCNS.SKIN = ChronicCNS.SKIN + (MMDermalDose / Tchronic)
                    If ChronicCNS3.EYE = True Then ChronicCNS.EYE = ChronicCNS.EYE + (MMDermalDose / Tchronic)
                    If ChronicCNS3.BONETEETH = True Then ChronicCNS.BONETEETH = ChronicCNS.BONETEETH + (MMDermalDose / Tchronic)
                    If ChronicCNS3.ENDO = True Then ChronicCNS.ENDO = ChronicCNS.ENDO + (MMDermalDose / Tchronic)
                    If ChronicCNS3.BLOOD = True Then ChronicCNS.BLOOD = ChronicCNS.BLOOD + (MMDermalDose / Tchronic)
                    If ChronicCNS3.ODOR = True Then ChronicCNS.ODOR = ChronicCNS.ODOR + (MMDermalDose / Tchronic)
                    If ChronicCNS3.GENERAL = True Then ChronicCNS.GENERAL = ChronicCNS.GENERAL + (MMDermalDose / Tchronic)

                End If


                'WATER CALCULATIONS
                If FlagWater = True Then
                    ' Water takes AWaterDose rather than ASoilDose, together with the HWater
                    ' settings.
                    WaterRes = Water.WaterCalc(FlagTier2, AWaterDose, Val(rectArrayPol(m + 2, 4)), RecType, CalcMethod, WorkerEF, Deposition, IntakePercentile, IntakePercentile, HWaterSA, HWaterVolume, HWaterVolYear, HWaterFraction)
                    ' The water direct dose feeds the organs and WATER_DOSE. AWaterDose, the
                    ' scaled input value, is what appears under WATER_CONC, so the two columns
                    ' hold different quantities.
                    MMWaterDose = WaterRes.ChronicDose
                    MMWaterDosePM = WaterRes.MMChronicDose

                    If ChronicCNS3.CV = True Then ChronicCNS.CV = ChronicCNS.CV + (MMWaterDose / Tchronic)
                    If ChronicCNS3.CNS = True Then ChronicCNS.CNS = ChronicCNS.CNS + (MMWaterDose / Tchronic)
                    If ChronicCNS3.IMMUN = True Then ChronicCNS.IMMUN = ChronicCNS.IMMUN + (MMWaterDose / Tchronic)
                    If ChronicCNS3.KIDNEY = True Then ChronicCNS.KIDNEY = ChronicCNS.KIDNEY + (MMWaterDose / Tchronic)
                    If ChronicCNS3.GILV = True Then ChronicCNS.GILV = ChronicCNS.GILV + (MMWaterDose / Tchronic)
                    If ChronicCNS3.REPRODEVEL = True Then ChronicCNS.REPRODEVEL = ChronicCNS.REPRODEVEL + (MMWaterDose / Tchronic)
                    If ChronicCNS3.RESP = True Then ChronicCNS.RESP = ChronicCNS.RESP + (MMWaterDose / Tchronic)
                    If ChronicCNS3.SKIN = True Then ChronicCNS.SKIN = ChronicCNS.SKIN + (MMWaterDose / Tchronic)
                    If ChronicCNS3.EYE = True Then ChronicCNS.EYE = ChronicCNS.EYE + (MMWaterDose / Tchronic)
                    If ChronicCNS3.BONETEETH = True Then ChronicCNS.BONETEETH = ChronicCNS.BONETEETH + (MMWaterDose / Tchronic)
                    If ChronicCNS3.ENDO = True Then ChronicCNS.ENDO = ChronicCNS.ENDO + (MMWaterDose / Tchronic)
                    If ChronicCNS3.BLOOD = True Then ChronicCNS.BLOOD = ChronicCNS.BLOOD + (MMWaterDose / Tchronic)
                    If ChronicCNS3.ODOR = True Then ChronicCNS.ODOR = ChronicCNS.ODOR + (MMWaterDose / Tchronic)
                    If ChronicCNS3.GENERAL = True Then ChronicCNS.GENERAL = ChronicCNS.GENERAL + (MMWaterDose / Tchronic)

                End If


                'FISH CALCULATIONS
                If FlagFish = True Then
                    ' Fish takes AFishDose and column 76, together with the FWater settings.
                    FishRes = Fish.FishCalc(FlagTier2, AFishDose, Val(rectArrayPol(m + 2, 4)), RecType, CalcMethod, WorkerEF, Deposition, IntakePercentile, IntakePercentile, FWaterSA, FWaterVolume, FWaterVolYear, FWaterFraction, Val(rectArrayPol(m + 2, 76)))
                    ' In the same way, FISH_DOSE holds FishRes.ChronicDose while FISH_CONC holds
                    ' AFishDose.
                    MMFishDose = FishRes.ChronicDose
                    MMFishDosePM = FishRes.MMChronicDose

                    If ChronicCNS3.CV = True Then ChronicCNS.CV = ChronicCNS.CV + (MMFishDose / Tchronic)
                    If ChronicCNS3.CNS = True Then ChronicCNS.CNS = ChronicCNS.CNS + (MMFishDose / Tchronic)
                    If ChronicCNS3.IMMUN = True Then ChronicCNS.IMMUN = ChronicCNS.IMMUN + (MMFishDose / Tchronic)
                    If ChronicCNS3.KIDNEY = True Then ChronicCNS.KIDNEY = ChronicCNS.KIDNEY + (MMFishDose / Tchronic)
                    If ChronicCNS3.GILV = True Then ChronicCNS.GILV = ChronicCNS.GILV + (MMFishDose / Tchronic)
                    If ChronicCNS3.REPRODEVEL = True Then ChronicCNS.REPRODEVEL = ChronicCNS.REPRODEVEL + (MMFishDose / Tchronic)
                    If ChronicCNS3.RESP = True Then ChronicCNS.RESP = ChronicCNS.RESP + (MMFishDose / Tchronic)
                    If ChronicCNS3.SKIN = True Then ChronicCNS.SKIN = ChronicCNS.SKIN + (MMFishDose / Tchronic)
                    If ChronicCNS3.EYE = True Then ChronicCNS.EYE = ChronicCNS.EYE + (MMFishDose / Tchronic)
                    If ChronicCNS3.BONETEETH = True Then ChronicCNS.BONETEETH = ChronicCNS.BONETEETH + (MMFishDose / Tchronic)
                    If ChronicCNS3.ENDO = True Then ChronicCNS.ENDO = ChronicCNS.ENDO + (MMFishDose / Tchronic)
                    If ChronicCNS3.BLOOD = True Then ChronicCNS.BLOOD = ChronicCNS.BLOOD + (MMFishDose / Tchronic)
                    If ChronicCNS3.ODOR = True Then ChronicCNS.ODOR = ChronicCNS.ODOR + (MMFishDose / Tchronic)
                    If ChronicCNS3.GENERAL = True Then ChronicCNS.GENERAL = ChronicCNS.GENERAL + (MMFishDose / Tchronic)

                End If


                'CROP CALCULATIONS
                If FlagCrop = True Then

                    ' The four crop calls differ only in the pollutant column (66 exposed, 65
                    ' leafy, 68 root, 67 protected) and the H fraction. Their direct doses add up
                    ' to ACropDose and their mother's-milk doses to MMCropDosePM.
                    Exp = Crops.ExposedCalc(FlagTier2, ASoilDose, Val(rectArrayPol(m + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(m + 2, 74)), Val(rectArrayPol(m + 2, 75)), Val(rectArrayPol(m + 2, 66)), HExposed)
                    ' Every crop and animal call receives the literal 0.15 in the same position
                    ' after WorkerEF, in all three passes. The crops also read columns 4, 74 and
                    ' 75, as soil does.
                    Leaf = Crops.LeafyCalc(FlagTier2, ASoilDose, Val(rectArrayPol(m + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(m + 2, 74)), Val(rectArrayPol(m + 2, 75)), Val(rectArrayPol(m + 2, 65)), HLeafy)
                    Root = Crops.RootCalc(FlagTier2, ASoilDose, Val(rectArrayPol(m + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(m + 2, 74)), Val(rectArrayPol(m + 2, 75)), Val(rectArrayPol(m + 2, 68)), HRoot)
                    Prot = Crops.ProtectedCalc(FlagTier2, ASoilDose, Val(rectArrayPol(m + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(m + 2, 74)), Val(rectArrayPol(m + 2, 75)), Val(rectArrayPol(m + 2, 67)), HProtected)
                    ' ACropDose is the direct crop dose used in the organ totals and written under
                    ' CROP_DOSE.
                    ACropDose = Exp.ChronicDose + Leaf.ChronicDose + Root.ChronicDose + Prot.ChronicDose
                    ' MMCropDosePM adds the four crop milk doses, so CROP is a single entry in the
                    ' rankings however many crops contribute. For example, four crops at 1e-5 each
                    ' give 4e-5.
                    MMCropDosePM = Exp.MMChronicDose + Leaf.MMChronicDose + Root.MMChronicDose + Prot.MMChronicDose

                    ' ACropDose is added once as a whole. For example, 2e-4 with Tchronic 1e-2
                    ' adds 0.02 to each oral-flagged organ.
                    If ChronicCNS3.CV = True Then ChronicCNS.CV = ChronicCNS.CV + (ACropDose / Tchronic)
                    If ChronicCNS3.CNS = True Then ChronicCNS.CNS = ChronicCNS.CNS + (ACropDose / Tchronic)
                    If ChronicCNS3.IMMUN = True Then ChronicCNS.IMMUN = ChronicCNS.IMMUN + (ACropDose / Tchronic)
                    If ChronicCNS3.KIDNEY = True Then ChronicCNS.KIDNEY = ChronicCNS.KIDNEY + (ACropDose / Tchronic)
                    If ChronicCNS3.GILV = True Then ChronicCNS.GILV = ChronicCNS.GILV + (ACropDose / Tchronic)
                    If ChronicCNS3.REPRODEVEL = True Then ChronicCNS.REPRODEVEL = ChronicCNS.REPRODEVEL + (ACropDose / Tchronic)
                    If ChronicCNS3.RESP = True Then ChronicCNS.RESP = ChronicCNS.RESP + (ACropDose / Tchronic)
                    If ChronicCNS3.SKIN = True Then ChronicCNS.SKIN = ChronicCNS.SKIN + (ACropDose / Tchronic)
                    If ChronicCNS3.EYE = True Then ChronicCNS.EYE = ChronicCNS.EYE + (ACropDose / Tchronic)
                    If ChronicCNS3.BONETEETH = True Then ChronicCNS.BONETEETH = ChronicCNS.BONETEETH + (ACropDose / Tchronic)
                    If ChronicCNS3.ENDO = True Then ChronicCNS.ENDO = ChronicCNS.ENDO + (ACropDose / Tchronic)
                    If ChronicCNS3.BLOOD = True Then ChronicCNS.BLOOD = ChronicCNS.BLOOD + (ACropDose / Tchronic)
                    If ChronicCNS3.ODOR = True Then ChronicCNS.ODOR = ChronicCNS.ODOR + (ACropDose / Tchronic)
                    If ChronicCNS3.GENERAL = True Then ChronicCNS.GENERAL = ChronicCNS.GENERAL + (ACropDose / Tchronic)

                End If


                'BEEF CALCULATIONS
                If FlagBeef = True Then

                    ' Beef and dairy take ADermalDose and AWaterDose. Pork, poultry and eggs take
                    ' ASoilDose and AWaterDose plus crop columns 65 to 68.
                    BeefRes = Beef.BeefCalc(FlagTier2, ADermalDose, AWaterDose, Val(rectArrayPol(m + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(m + 2, 74)), Val(rectArrayPol(m + 2, 75)), BDWaterSA, BDWaterVolume, BDWaterVolYear, BWaterFraction, 0.0, BGrazingFraction, HBeef, Val(rectArrayPol(m + 2, 65)), Val(rectArrayPol(m + 2, 72)))
                    ' beefd and MMBeefDosePM come from the same call. Beef reads pollutant columns
                    ' 65 and 72 and passes 0.0 and BGrazingFraction among its settings.
                    beefd = BeefRes.ChronicDose
                    MMBeefDosePM = BeefRes.MMChronicDose

                    If ChronicCNS3.CV = True Then ChronicCNS.CV = ChronicCNS.CV + (beefd / Tchronic)
                    If ChronicCNS3.CNS = True Then ChronicCNS.CNS = ChronicCNS.CNS + (beefd / Tchronic)
                    If ChronicCNS3.IMMUN = True Then ChronicCNS.IMMUN = ChronicCNS.IMMUN + (beefd / Tchronic)
                    If ChronicCNS3.KIDNEY = True Then ChronicCNS.KIDNEY = ChronicCNS.KIDNEY + (beefd / Tchronic)
                    If ChronicCNS3.GILV = True Then ChronicCNS.GILV = ChronicCNS.GILV + (beefd / Tchronic)
                    If ChronicCNS3.REPRODEVEL = True Then ChronicCNS.REPRODEVEL = ChronicCNS.REPRODEVEL + (beefd / Tchronic)
                    If ChronicCNS3.RESP = True Then ChronicCNS.RESP = ChronicCNS.RESP + (beefd / Tchronic)
                    If ChronicCNS3.SKIN = True Then ChronicCNS.SKIN = ChronicCNS.SKIN + (beefd / Tchronic)
                    If ChronicCNS3.EYE = True Then ChronicCNS.EYE = ChronicCNS.EYE + (beefd / Tchronic)
                    If ChronicCNS3.BONETEETH = True Then ChronicCNS.BONETEETH = ChronicCNS.BONETEETH + (beefd / Tchronic)
                    If ChronicCNS3.ENDO = True Then ChronicCNS.ENDO = ChronicCNS.ENDO + (beefd / Tchronic)
                    If ChronicCNS3.BLOOD = True Then ChronicCNS.BLOOD = ChronicCNS.BLOOD + (beefd / Tchronic)
                    If ChronicCNS3.ODOR = True Then ChronicCNS.ODOR = ChronicCNS.ODOR + (beefd / Tchronic)
                    If ChronicCNS3.GENERAL = True Then ChronicCNS.GENERAL = ChronicCNS.GENERAL + (beefd / Tchronic)

                End If

                'DAIRY CALCULATIONS
                If FlagDairy = True Then

                    ' Dairy's argument list matches beef's except for DWaterFraction,
                    ' DGrazingFraction, HDairy and pollutant column 69 in place of 72.
                    DairyRes = Dairy.DairyCalc(FlagTier2, ADermalDose, AWaterDose, Val(rectArrayPol(m + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(m + 2, 74)), Val(rectArrayPol(m + 2, 75)), BDWaterSA, BDWaterVolume, BDWaterVolYear, DWaterFraction, 0.0, DGrazingFraction, HDairy, Val(rectArrayPol(m + 2, 65)), Val(rectArrayPol(m + 2, 69)))
                    dairyd = DairyRes.ChronicDose
                    MMDairyDosePM = DairyRes.MMChronicDose

                    If ChronicCNS3.CV = True Then ChronicCNS.CV = ChronicCNS.CV + (dairyd / Tchronic)
                    If ChronicCNS3.CNS = True Then ChronicCNS.CNS = ChronicCNS.CNS + (dairyd / Tchronic)
                    If ChronicCNS3.IMMUN = True Then ChronicCNS.IMMUN = ChronicCNS.IMMUN + (dairyd / Tchronic)
                    If ChronicCNS3.KIDNEY = True Then ChronicCNS.KIDNEY = ChronicCNS.KIDNEY + (dairyd / Tchronic)
                    If ChronicCNS3.GILV = True Then ChronicCNS.GILV = ChronicCNS.GILV + (dairyd / Tchronic)
                    If ChronicCNS3.REPRODEVEL = True Then ChronicCNS.REPRODEVEL = ChronicCNS.REPRODEVEL + (dairyd / Tchronic)
                    If ChronicCNS3.RESP = True Then ChronicCNS.RESP = ChronicCNS.RESP + (dairyd / Tchronic)
                    If ChronicCNS3.SKIN = True Then ChronicCNS.SKIN = ChronicCNS.SKIN + (dairyd / Tchronic)
                    If ChronicCNS3.EYE = True Then ChronicCNS.EYE = ChronicCNS.EYE + (dairyd / Tchronic)
                    If ChronicCNS3.BONETEETH = True Then ChronicCNS.BONETEETH = ChronicCNS.BONETEETH + (dairyd / Tchronic)
                    If ChronicCNS3.ENDO = True Then ChronicCNS.ENDO = ChronicCNS.ENDO + (dairyd / Tchronic)
                    If ChronicCNS3.BLOOD = True Then ChronicCNS.BLOOD = ChronicCNS.BLOOD + (dairyd / Tchronic)
                    If ChronicCNS3.ODOR = True Then ChronicCNS.ODOR = ChronicCNS.ODOR + (dairyd / Tchronic)
                    If ChronicCNS3.GENERAL = True Then ChronicCNS.GENERAL = ChronicCNS.GENERAL + (dairyd / Tchronic)

                End If

                'PORK CALCULATIONS
                If FlagPig = True Then

                    ' Pork, poultry and eggs share the PCWater settings and crop columns 65 to 68.
                    ' They differ only in their P-, C- or E-prefixed fraction and feed settings,
                    ' their H factor and one pollutant column (73 pork, 71 poultry, 70 eggs).
                    PorkRes = Pork.PorkCalc(FlagTier2, ASoilDose, AWaterDose, Val(rectArrayPol(m + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(m + 2, 74)), Val(rectArrayPol(m + 2, 75)), PCWaterSA, PCWaterVolume, PCWaterVolYear, PWaterFraction, PFOnsiteFeed, PFGround, HPork, Val(rectArrayPol(m + 2, 73)), Val(rectArrayPol(m + 2, 65)), Val(rectArrayPol(m + 2, 66)), Val(rectArrayPol(m + 2, 67)), Val(rectArrayPol(m + 2, 68)), PFLeafy, PFExposed, PFProtected, PFRoot)

                    ' MMPorkDose is the pork ChronicDose, used for PIG_DOSE and the organ totals.
                    ' MMPorkDosePM goes only to the milk total.
                    MMPorkDose = PorkRes.ChronicDose
                    MMPorkDosePM = PorkRes.MMChronicDose

                    If ChronicCNS3.CV = True Then ChronicCNS.CV = ChronicCNS.CV + (MMPorkDose / Tchronic)
                    If ChronicCNS3.CNS = True Then ChronicCNS.CNS = ChronicCNS.CNS + (MMPorkDose / Tchronic)
                    If ChronicCNS3.IMMUN = True Then ChronicCNS.IMMUN = ChronicCNS.IMMUN + (MMPorkDose / Tchronic)
                    If ChronicCNS3.KIDNEY = True Then ChronicCNS.KIDNEY = ChronicCNS.KIDNEY + (MMPorkDose / Tchronic)
                    If ChronicCNS3.GILV = True Then ChronicCNS.GILV = ChronicCNS.GILV + (MMPorkDose / Tchronic)
                    If ChronicCNS3.REPRODEVEL = True Then ChronicCNS.REPRODEVEL = ChronicCNS.REPRODEVEL + (MMPorkDose / Tchronic)
                    If ChronicCNS3.RESP = True Then ChronicCNS.RESP = ChronicCNS.RESP + (MMPorkDose / Tchronic)
                    If ChronicCNS3.SKIN = True Then ChronicCNS.SKIN = ChronicCNS.SKIN + (MMPorkDose / Tchronic)
                    If ChronicCNS3.EYE = True Then ChronicCNS.EYE = ChronicCNS.EYE + (MMPorkDose / Tchronic)
                    If ChronicCNS3.BONETEETH = True Then ChronicCNS.BONETEETH = ChronicCNS.BONETEETH + (MMPorkDose / Tchronic)
                    If ChronicCNS3.ENDO = True Then ChronicCNS.ENDO = ChronicCNS.ENDO + (MMPorkDose / Tchronic)
                    If ChronicCNS3.BLOOD = True Then ChronicCNS.BLOOD = ChronicCNS.BLOOD + (MMPorkDose / Tchronic)
                    If ChronicCNS3.ODOR = True Then ChronicCNS.ODOR = ChronicCNS.ODOR + (MMPorkDose / Tchronic)
                    If ChronicCNS3.GENERAL = True Then ChronicCNS.GENERAL = ChronicCNS.GENERAL + (MMPorkDose / Tchronic)

                End If

                'POULTRY CALCULATIONS
                If FlagChicken = True Then

                    ' Poultry mirrors the pork call with the C-prefixed settings, HPoultry and
                    ' column 71.
                    PoultryRes = Poultry.PoultryCalc(FlagTier2, ASoilDose, AWaterDose, Val(rectArrayPol(m + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(m + 2, 74)), Val(rectArrayPol(m + 2, 75)), PCWaterSA, PCWaterVolume, PCWaterVolYear, CWaterFraction, CFOnsiteFeed, CFGround, HPoultry, Val(rectArrayPol(m + 2, 71)), Val(rectArrayPol(m + 2, 65)), Val(rectArrayPol(m + 2, 66)), Val(rectArrayPol(m + 2, 67)), Val(rectArrayPol(m + 2, 68)), CFLeafy, CFExposed, CFProtected, CFRoot)

                    ' As with pork, MMChickenDose feeds the organs and CHICKEN_DOSE, while
                    ' MMChickenDosePM feeds only the milk total.
                    MMChickenDose = PoultryRes.ChronicDose
                    MMChickenDosePM = PoultryRes.MMChronicDose

                    If ChronicCNS3.CV = True Then ChronicCNS.CV = ChronicCNS.CV + (MMChickenDose / Tchronic)
                    If ChronicCNS3.CNS = True Then ChronicCNS.CNS = ChronicCNS.CNS + (MMChickenDose / Tchronic)
                    If ChronicCNS3.IMMUN = True Then ChronicCNS.IMMUN = ChronicCNS.IMMUN + (MMChickenDose / Tchronic)
                    If ChronicCNS3.KIDNEY = True Then ChronicCNS.KIDNEY = ChronicCNS.KIDNEY + (MMChickenDose / Tchronic)
                    If ChronicCNS3.GILV = True Then ChronicCNS.GILV = ChronicCNS.GILV + (MMChickenDose / Tchronic)
                    If ChronicCNS3.REPRODEVEL = True Then ChronicCNS.REPRODEVEL = ChronicCNS.REPRODEVEL + (MMChickenDose / Tchronic)
                    If ChronicCNS3.RESP = True Then ChronicCNS.RESP = ChronicCNS.RESP + (MMChickenDose / Tchronic)
                    If ChronicCNS3.SKIN = True Then ChronicCNS.SKIN = ChronicCNS.SKIN + (MMChickenDose / Tchronic)
                    If ChronicCNS3.EYE = True Then ChronicCNS.EYE = ChronicCNS.EYE + (MMChickenDose / Tchronic)
                    If ChronicCNS3.BONETEETH = True Then ChronicCNS.BONETEETH = ChronicCNS.BONETEETH + (MMChickenDose / Tchronic)
                    If ChronicCNS3.ENDO = True Then ChronicCNS.ENDO = ChronicCNS.ENDO + (MMChickenDose / Tchronic)
                    If ChronicCNS3.BLOOD = True Then ChronicCNS.BLOOD = ChronicCNS.BLOOD + (MMChickenDose / Tchronic)
                    If ChronicCNS3.ODOR = True Then ChronicCNS.ODOR = ChronicCNS.ODOR + (MMChickenDose / Tchronic)
                    If ChronicCNS3.GENERAL = True Then ChronicCNS.GENERAL = ChronicCNS.GENERAL + (MMChickenDose / Tchronic)

                End If

                'EGG CALCULATIONS
                If FlagEgg = True Then

                    ' Eggs mirrors the pork call with the E-prefixed settings, HEggs and column
                    ' 70.
                    EggsRes = Eggs.EggsCalc(FlagTier2, ASoilDose, AWaterDose, Val(rectArrayPol(m + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, IntakePercentile, Val(rectArrayPol(m + 2, 74)), Val(rectArrayPol(m + 2, 75)), PCWaterSA, PCWaterVolume, PCWaterVolYear, EWaterFraction, EFOnsiteFeed, EFGround, HEggs, Val(rectArrayPol(m + 2, 70)), Val(rectArrayPol(m + 2, 65)), Val(rectArrayPol(m + 2, 66)), Val(rectArrayPol(m + 2, 67)), Val(rectArrayPol(m + 2, 68)), EFLeafy, EFExposed, EFProtected, EFRoot)

                    ' MMEggDose feeds the organs and EGG_DOSE, and MMEggDosePM feeds only the milk
                    ' total.
                    MMEggDose = EggsRes.ChronicDose
                    MMEggDosePM = EggsRes.MMChronicDose

                    If ChronicCNS3.CV = True Then ChronicCNS.CV = ChronicCNS.CV + (MMEggDose / Tchronic)
                    If ChronicCNS3.CNS = True Then ChronicCNS.CNS = ChronicCNS.CNS + (MMEggDose / Tchronic)
                    If ChronicCNS3.IMMUN = True Then ChronicCNS.IMMUN = ChronicCNS.IMMUN + (MMEggDose / Tchronic)
                    If ChronicCNS3.KIDNEY = True Then ChronicCNS.KIDNEY = ChronicCNS.KIDNEY + (MMEggDose / Tchronic)
                    If ChronicCNS3.GILV = True Then ChronicCNS.GILV = ChronicCNS.GILV + (MMEggDose / Tchronic)
                    If ChronicCNS3.REPRODEVEL = True Then ChronicCNS.REPRODEVEL = ChronicCNS.REPRODEVEL + (MMEggDose / Tchronic)
                    If ChronicCNS3.RESP = True Then ChronicCNS.RESP = ChronicCNS.RESP + (MMEggDose / Tchronic)
                    If ChronicCNS3.SKIN = True Then ChronicCNS.SKIN = ChronicCNS.SKIN + (MMEggDose / Tchronic)
                    If ChronicCNS3.EYE = True Then ChronicCNS.EYE = ChronicCNS.EYE + (MMEggDose / Tchronic)
                    If ChronicCNS3.BONETEETH = True Then ChronicCNS.BONETEETH = ChronicCNS.BONETEETH + (MMEggDose / Tchronic)
                    If ChronicCNS3.ENDO = True Then ChronicCNS.ENDO = ChronicCNS.ENDO + (MMEggDose / Tchronic)
                    If ChronicCNS3.BLOOD = True Then ChronicCNS.BLOOD = ChronicCNS.BLOOD + (MMEggDose / Tchronic)
                    If ChronicCNS3.ODOR = True Then ChronicCNS.ODOR = ChronicCNS.ODOR + (MMEggDose / Tchronic)
                    If ChronicCNS3.GENERAL = True Then ChronicCNS.GENERAL = ChronicCNS.GENERAL + (MMEggDose / Tchronic)

                End If

                'MMOTHER CALCULATION
                If FlagMMother = True Then

                    'CALCULATE TOTAL DAILY DOSE TO ESTIMATE CONCENTRATION IN MOTHER'S MILK
                    AMMilkDoseTotal = MMSoilDosePM + MMDermalDosePM + MMWaterDosePM + MMFishDosePM + MMCropDosePM + MMBeefDosePM + MMDairyDosePM + MMPorkDosePM + MMChickenDosePM + MMEggDosePM
                    ' This must follow all ten pathway blocks because it sums their MMChronicDose
                    ' values. It uses columns 94 and 95 of the pollutant row, MMInhDose and that
                    ' sum. The result is then added to the oral-flagged organs the same way as a
                    ' direct dose.
                    AMMotherCalc = MMother.MMotherChronicCalc(CalcMethod, IntakePercentile, Val(rectArrayPol(m + 2, 94)), Val(rectArrayPol(m + 2, 95)), MMInhDose, AMMilkDoseTotal)
                    ' In Derived mode, the ranking below tests this first-pass value for zero to
                    ' decide whether round 2 runs. When FlagMMother is off, the variable is never
                    ' assigned here.
                    MMMMilkDosePM = AMMotherCalc
                    ' The milk term is added like any oral dose; for example, 5e-5 with Tchronic
                    ' 1e-3 adds 0.05 to each oral-flagged organ.
                    If ChronicCNS3.CV = True Then ChronicCNS.CV = ChronicCNS.CV + (MMMMilkDosePM / Tchronic)
                    If ChronicCNS3.CNS = True Then ChronicCNS.CNS = ChronicCNS.CNS + (MMMMilkDosePM / Tchronic)
                    If ChronicCNS3.IMMUN = True Then ChronicCNS.IMMUN = ChronicCNS.IMMUN + (MMMMilkDosePM / Tchronic)
                    If ChronicCNS3.KIDNEY = True Then ChronicCNS.KIDNEY = ChronicCNS.KIDNEY + (MMMMilkDosePM / Tchronic)
                    If ChronicCNS3.GILV = True Then ChronicCNS.GILV = ChronicCNS.GILV + (MMMMilkDosePM / Tchronic)
                    If ChronicCNS3.REPRODEVEL = True Then ChronicCNS.REPRODEVEL = ChronicCNS.REPRODEVEL + (MMMMilkDosePM / Tchronic)
                    If ChronicCNS3.RESP = True Then ChronicCNS.RESP = ChronicCNS.RESP + (MMMMilkDosePM / Tchronic)
                    If ChronicCNS3.SKIN = True Then ChronicCNS.SKIN = ChronicCNS.SKIN + (MMMMilkDosePM / Tchronic)
                    If ChronicCNS3.EYE = True Then ChronicCNS.EYE = ChronicCNS.EYE + (MMMMilkDosePM / Tchronic)
                    If ChronicCNS3.BONETEETH = True Then ChronicCNS.BONETEETH = ChronicCNS.BONETEETH + (MMMMilkDosePM / Tchronic)
                    If ChronicCNS3.ENDO = True Then ChronicCNS.ENDO = ChronicCNS.ENDO + (MMMMilkDosePM / Tchronic)
                    If ChronicCNS3.BLOOD = True Then ChronicCNS.BLOOD = ChronicCNS.BLOOD + (MMMMilkDosePM / Tchronic)
                    If ChronicCNS3.ODOR = True Then ChronicCNS.ODOR = ChronicCNS.ODOR + (MMMMilkDosePM / Tchronic)
                    If ChronicCNS3.GENERAL = True Then ChronicCNS.GENERAL = ChronicCNS.GENERAL + (MMMMilkDosePM / Tchronic)


                End If


                '****************DERIVED METHOD***********************

                'SORT LIST OF VARIABLES
                If CalcMethod = "Derived" Then
                    'SET UP AN AARAY LIST FOR DOSES
                    pplvars = New SortedList
                    ' Both lists are SortedList objects keyed by dose, with the pathway name as
                    ' value. They stay in ascending dose order, so GetByIndex(count - 1) is the
                    ' largest dose. Two pathways with exactly the same nonzero dose would collide
                    ' on the key, and SortedList.Add throws ArgumentException on a duplicate key.
                    pplvarsorder = New SortedList
                    ' Both Maxdriver names are cleared here because they are compared by name
                    ' below. A cleared name matches none of the pathway names, so a row with no
                    ' nonzero ranked doses leaves every DIntake field except inhalation at Mean.
                    Maxdriver1 = ""
                    Maxdriver2 = ""
                    driver3 = ""
                    ' The drivers are cleared for each row, so one row's ranking never carries
                    ' into the next.
                    driver2 = ""

                    'ROUND 2 - IF MMILK EXISTS AND IS NOT ZERO, REDO THE DOSES THAT FEED THE MMILK CALC
                    If (FlagMMother And Not MMMMilkDosePM = 0.0) Then

                        ' Only nonzero doses are added, which keeps disabled or empty pathways out
                        ' of the ranking and avoids several zero keys. Example: SOIL 2e-3, WATER
                        ' 5e-3 and FISH 1e-3 sort as FISH, SOIL, WATER, so driver3 becomes WATER
                        ' and driver2 SOIL.
                        If MMSoilDosePM <> 0.0 Then pplvarsorder.Add(MMSoilDosePM, "SOIL")
                        If MMDermalDosePM <> 0.0 Then pplvarsorder.Add(MMDermalDosePM, "DERMAL")
                        If MMWaterDosePM <> 0.0 Then pplvarsorder.Add(MMWaterDosePM, "WATER")
                        If MMFishDosePM <> 0.0 Then pplvarsorder.Add(MMFishDosePM, "FISH")
                        If MMCropDosePM <> 0.0 Then pplvarsorder.Add(MMCropDosePM, "CROP")
                        If MMBeefDosePM <> 0.0 Then pplvarsorder.Add(MMBeefDosePM, "BEEF")
                        If MMDairyDosePM <> 0.0 Then pplvarsorder.Add(MMDairyDosePM, "DAIRY")
                        If MMPorkDosePM <> 0.0 Then pplvarsorder.Add(MMPorkDosePM, "PIG")
                        If MMChickenDosePM <> 0.0 Then pplvarsorder.Add(MMChickenDosePM, "CHICKEN")
                        If MMEggDosePM <> 0.0 Then pplvarsorder.Add(MMEggDosePM, "EGG")

                        'SORT DOSES INTO ORDERED LISTS
                        itemindex = pplvarsorder.Keys.Count

                        ' Not binds looser than =, so this reads Not (itemindex = 0). With one
                        ' entry only driver3 is set. With none, both stay empty and no feeding
                        ' pathway is raised to HighEnd.
                        If Not itemindex = 0 Then driver3 = pplvarsorder.GetByIndex(itemindex - 1).ToString
                        ' GetByIndex returns the stored pathway name, not the dose key, so the
                        ' names can be compared directly below. For example, CROP 1e-3 and BEEF
                        ' 5e-3 give itemindex 2, driver3 BEEF and driver2 CROP.
                        If itemindex > 1 Then driver2 = pplvarsorder.GetByIndex(itemindex - 2).ToString


                        ' In round 2, inhalation is always HighEnd on the mother's-milk side,
                        ' whatever the ranking.
                        MMIntake.Inh = "HighEnd"
                        MMIntake.Soil = "Mean"
                        MMIntake.Derm = "Mean"
                        MMIntake.Water = "Mean"
                        MMIntake.Fish = "Mean"
                        MMIntake.Crop = "Mean"
                        MMIntake.Beef = "Mean"
                        MMIntake.Dairy = "Mean"
                        MMIntake.Pig = "Mean"
                        MMIntake.Chick = "Mean"
                        MMIntake.Egg = "Mean"

                        ' Only the two top-ranked feeding pathways are raised; every other one
                        ' stays Mean.
                        If (driver3 = "SOIL" Or driver2 = "SOIL") Then
                            ' These names must match the strings added to pplvarsorder exactly. A
                            ' spelling difference would leave that pathway at Mean without raising
                            ' any error.
                            MMIntake.Soil = "HighEnd"
                        End If
                        If (driver3 = "DERMAL" Or driver2 = "DERMAL") Then
                            MMIntake.Derm = "HighEnd"
                        End If
                        If (driver3 = "WATER" Or driver2 = "WATER") Then
                            MMIntake.Water = "HighEnd"
                        End If
                        If (driver3 = "FISH" Or driver2 = "FISH") Then
                            MMIntake.Fish = "HighEnd"
                        End If
                        If (driver3 = "CROP" Or driver2 = "CROP") Then
                            MMIntake.Crop = "HighEnd"
                        End If
                        If (driver3 = "BEEF" Or driver2 = "BEEF") Then
                            MMIntake.Beef = "HighEnd"
                        End If
                        If (driver3 = "DAIRY" Or driver2 = "DAIRY") Then
                            MMIntake.Dairy = "HighEnd"
                        End If
                        If (driver3 = "PIG" Or driver2 = "PIG") Then
                            MMIntake.Pig = "HighEnd"
                        End If
                        If (driver3 = "CHICKEN" Or driver2 = "CHICKEN") Then
                            MMIntake.Chick = "HighEnd"
                        End If
                        If (driver3 = "EGG" Or driver2 = "EGG") Then
                            MMIntake.Egg = "HighEnd"
                        End If

                        'CHRONIC INHALATION CALC
                        If FlagInh = True Then
                            ' Only MMInhDose is kept from this call; it feeds the recomputed milk
                            ' dose below.
                            evarInh = Inhalation.InhalationCalc(FlagTier2, ASoilDose, GLCAdjFactor, Val(rectArrayPol(m + 2, 3)), RecType, CalcMethod, WorkerEF, DBRType1, IntakePercentile, MMIntake.Inh, FlagFAH3rdTrito16, FlagFAH16to70)
                            ' Round 2 passes MMIntake.Inh, which is HighEnd here, as the second
                            ' percentile. The resulting MMInhDose replaces the first pass's value
                            ' before the milk dose is recomputed.
                            MMInhDose = evarInh.MMChronicDose
                        End If

                        'SOIL CALCULATIONS
                        If FlagSoil = True Then
                            ' In round 2 only the second percentile argument changes. The first
                            ' stays IntakePercentile, which Derived mode set to HighEnd. Only
                            ' MMChronicDose is kept from these calls; the direct doses behind the
                            ' organ totals come from the final pass.
                            evarSoil = Soil.SoilCalc(FlagTier2, ASoilDose, Val(rectArrayPol(m + 2, 4)), RecType, CalcMethod, WorkerEF, SoilMixingRate, Deposition, IntakePercentile, MMIntake.Soil, Val(rectArrayPol(m + 2, 74)), Val(rectArrayPol(m + 2, 75)))
                            MMSoilDosePM = evarSoil.MMChronicDose
                        End If

                        'DERMAL CALCULATIONS
                        If FlagDermal = True Then
                            evarDerm = Dermal.DermalCalc(FlagTier2, ASoilDose, Val(rectArrayPol(m + 2, 4)), RecType, CalcMethod, SoilMixingRate, Deposition, IntakePercentile, MMIntake.Derm, Val(rectArrayPol(m + 2, 74)), Val(rectArrayPol(m + 2, 78)), DermalClimate)
                            MMDermalDosePM = evarDerm.MMChronicDose
                        End If

                        'WATER CALCULATIONS
                        If FlagWater = True Then
                            evarWater = Water.WaterCalc(FlagTier2, AWaterDose, Val(rectArrayPol(m + 2, 4)), RecType, CalcMethod, WorkerEF, Deposition, IntakePercentile, MMIntake.Water, HWaterSA, HWaterVolume, HWaterVolYear, HWaterFraction)
                            MMWaterDosePM = evarWater.MMChronicDose
                        End If

                        'FISH CALCULATIONS
                        If FlagFish = True Then
                            evarFish = Fish.FishCalc(FlagTier2, AFishDose, Val(rectArrayPol(m + 2, 4)), RecType, CalcMethod, WorkerEF, Deposition, IntakePercentile, MMIntake.Fish, FWaterSA, FWaterVolume, FWaterVolYear, FWaterFraction, Val(rectArrayPol(m + 2, 76)))
                            MMFishDosePM = evarFish.MMChronicDose
                        End If

                        'CROP CALCULATIONS
                        If FlagCrop = True Then
                            evarExp = Crops.ExposedCalc(FlagTier2, ASoilDose, Val(rectArrayPol(m + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, MMIntake.Crop, Val(rectArrayPol(m + 2, 74)), Val(rectArrayPol(m + 2, 75)), Val(rectArrayPol(m + 2, 66)), HExposed)
                            evarLeaf = Crops.LeafyCalc(FlagTier2, ASoilDose, Val(rectArrayPol(m + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, MMIntake.Crop, Val(rectArrayPol(m + 2, 74)), Val(rectArrayPol(m + 2, 75)), Val(rectArrayPol(m + 2, 65)), HLeafy)
                            evarRoot = Crops.RootCalc(FlagTier2, ASoilDose, Val(rectArrayPol(m + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, MMIntake.Crop, Val(rectArrayPol(m + 2, 74)), Val(rectArrayPol(m + 2, 75)), Val(rectArrayPol(m + 2, 68)), HRoot)
                            evarProt = Crops.ProtectedCalc(FlagTier2, ASoilDose, Val(rectArrayPol(m + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, MMIntake.Crop, Val(rectArrayPol(m + 2, 74)), Val(rectArrayPol(m + 2, 75)), Val(rectArrayPol(m + 2, 67)), HProtected)
                            ' All four crops share MMIntake.Crop, so they are raised to HighEnd or
                            ' left at Mean together.
                            MMCropDosePM = evarExp.MMChronicDose + evarLeaf.MMChronicDose + evarRoot.MMChronicDose + evarProt.MMChronicDose
                        End If

                        'BEEF CALCULATIONS
                        If FlagBeef = True Then
                            evarBeef = Beef.BeefCalc(FlagTier2, ADermalDose, AWaterDose, Val(rectArrayPol(m + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, MMIntake.Beef, Val(rectArrayPol(m + 2, 74)), Val(rectArrayPol(m + 2, 75)), BDWaterSA, BDWaterVolume, BDWaterVolYear, BWaterFraction, 0.0, BGrazingFraction, HBeef, Val(rectArrayPol(m + 2, 65)), Val(rectArrayPol(m + 2, 72)))
                            MMBeefDosePM = evarBeef.MMChronicDose
                        End If

                        'DAIRY CALCULATIONS
                        If FlagDairy = True Then
                            evarDairy = Dairy.DairyCalc(FlagTier2, ADermalDose, AWaterDose, Val(rectArrayPol(m + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, MMIntake.Dairy, Val(rectArrayPol(m + 2, 74)), Val(rectArrayPol(m + 2, 75)), BDWaterSA, BDWaterVolume, BDWaterVolYear, DWaterFraction, 0.0, DGrazingFraction, HDairy, Val(rectArrayPol(m + 2, 65)), Val(rectArrayPol(m + 2, 69)))
                            MMDairyDosePM = evarDairy.MMChronicDose
                        End If

                        'PORK CALCULATIONS
                        If FlagPig = True Then
                            evarPork = Pork.PorkCalc(FlagTier2, ASoilDose, AWaterDose, Val(rectArrayPol(m + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, MMIntake.Pig, Val(rectArrayPol(m + 2, 74)), Val(rectArrayPol(m + 2, 75)), PCWaterSA, PCWaterVolume, PCWaterVolYear, PWaterFraction, PFOnsiteFeed, PFGround, HPork, Val(rectArrayPol(m + 2, 73)), Val(rectArrayPol(m + 2, 65)), Val(rectArrayPol(m + 2, 66)), Val(rectArrayPol(m + 2, 67)), Val(rectArrayPol(m + 2, 68)), PFLeafy, PFExposed, PFProtected, PFRoot)
                            MMPorkDosePM = evarPork.MMChronicDose
                        End If

                        'POULTRY CALCULATIONS
                        If FlagChicken = True Then
                            evarPoultry = Poultry.PoultryCalc(FlagTier2, ASoilDose, AWaterDose, Val(rectArrayPol(m + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, MMIntake.Chick, Val(rectArrayPol(m + 2, 74)), Val(rectArrayPol(m + 2, 75)), PCWaterSA, PCWaterVolume, PCWaterVolYear, CWaterFraction, CFOnsiteFeed, CFGround, HPoultry, Val(rectArrayPol(m + 2, 71)), Val(rectArrayPol(m + 2, 65)), Val(rectArrayPol(m + 2, 66)), Val(rectArrayPol(m + 2, 67)), Val(rectArrayPol(m + 2, 68)), CFLeafy, CFExposed, CFProtected, CFRoot)
                            MMChickenDosePM = evarPoultry.MMChronicDose
                        End If

                        'EGG CALCULATIONS
                        If FlagEgg = True Then
                            evarEggs = Eggs.EggsCalc(FlagTier2, ASoilDose, AWaterDose, Val(rectArrayPol(m + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, IntakePercentile, MMIntake.Egg, Val(rectArrayPol(m + 2, 74)), Val(rectArrayPol(m + 2, 75)), PCWaterSA, PCWaterVolume, PCWaterVolYear, EWaterFraction, EFOnsiteFeed, EFGround, HEggs, Val(rectArrayPol(m + 2, 70)), Val(rectArrayPol(m + 2, 65)), Val(rectArrayPol(m + 2, 66)), Val(rectArrayPol(m + 2, 67)), Val(rectArrayPol(m + 2, 68)), EFLeafy, EFExposed, EFProtected, EFRoot)
                            MMEggDosePM = evarEggs.MMChronicDose
                        End If

                        'MMOTHER CALCULATION
                        If FlagMMother = True Then
                            ' The total uses the round 2 feeding doses. Pathways whose flag is off
                            ' contribute whatever value they already held.
                            AMMilkDoseTotal = MMSoilDosePM + MMDermalDosePM + MMWaterDosePM + MMFishDosePM + MMCropDosePM + MMBeefDosePM + MMDairyDosePM + MMPorkDosePM + MMChickenDosePM + MMEggDosePM
                            ' This round-2 milk dose still uses IntakePercentile rather than a
                            ' ranked percentile. It replaces the first-pass MMMMilkDosePM and is
                            ' the value the MMILK entry below is ranked with.
                            AMMotherCalc = MMother.MMotherChronicCalc(CalcMethod, IntakePercentile, Val(rectArrayPol(m + 2, 94)), Val(rectArrayPol(m + 2, 95)), MMInhDose, AMMilkDoseTotal)
                            MMMMilkDosePM = AMMotherCalc
                        End If

                    Else

                        ' Without a nonzero milk dose, every mother's-milk-side percentile is
                        ' Mean, inhalation included. The final pass passes these as its second
                        ' percentile argument.
                        MMIntake.Inh = "Mean"
                        ' Here MMIntake.Inh is Mean, unlike in round 2, so the final inhalation
                        ' call passes Mean as its second percentile when there is no milk dose.
                        MMIntake.Soil = "Mean"
                        MMIntake.Derm = "Mean"
                        MMIntake.Water = "Mean"
                        MMIntake.Fish = "Mean"
                        MMIntake.Crop = "Mean"
                        MMIntake.Beef = "Mean"
                        MMIntake.Dairy = "Mean"
                        MMIntake.Pig = "Mean"
                        MMIntake.Chick = "Mean"
                        MMIntake.Egg = "Mean"

                    End If

                    ' Ranks the first-pass direct doses together with the mother's-milk dose,
                    ' which was recomputed in round 2 when that ran. Inhalation is never ranked:
                    ' it is always reported as the first driver and always set to HighEnd below.
                    If MMSoilDose <> 0 Then pplvars.Add(MMSoilDose, "SOIL")
                    ' The direct doses ranked here come from the first pass, which used HighEnd
                    ' for both percentile arguments, so the drivers are chosen from high-end
                    ' doses.
                    If MMDermalDose <> 0 Then pplvars.Add(MMDermalDose, "DERMAL")
                    ' MMILK competes on the same scale as the direct doses. For example, SOIL
                    ' 2e-3, MMILK 4e-3 and WATER 1e-3 make MMILK the first ranked driver and SOIL
                    ' the second.
                    If MMMMilkDosePM <> 0 Then pplvars.Add(MMMMilkDosePM, "MMILK")
                    If MMWaterDose <> 0 Then pplvars.Add(MMWaterDose, "WATER")
                    If MMFishDose <> 0 Then pplvars.Add(MMFishDose, "FISH")
                    If ACropDose <> 0 Then pplvars.Add(ACropDose, "CROP")
                    If beefd <> 0 Then pplvars.Add(beefd, "BEEF")
                    If dairyd <> 0 Then pplvars.Add(dairyd, "DAIRY")
                    If MMPorkDose <> 0 Then pplvars.Add(MMPorkDose, "PIG")
                    If MMChickenDose <> 0 Then pplvars.Add(MMChickenDose, "CHICKEN")
                    If MMEggDose <> 0 Then pplvars.Add(MMEggDose, "EGG")

                    'SORT DOSES INTO ORDERED LISTS
                    itemindex = pplvars.Keys.Count

                    ' Maxdriver1 is the largest ranked dose and Maxdriver2 the second largest.
                    ' Through driv3 and driv2 they land under 2ND_DRIVER and 3RD_DRIVER, after the
                    ' fixed INHALATION entry. With fewer than two nonzero doses, the missing
                    ' drivers are written as empty fields.
                    If Not itemindex = 0 Then Maxdriver1 = pplvars.GetByIndex(itemindex - 1).ToString
                    ' When fewer than two doses are nonzero, Maxdriver2 keeps its cleared value
                    ' and matches none of the names below.
                    If itemindex > 1 Then Maxdriver2 = pplvars.GetByIndex(itemindex - 2).ToString

                    'OUTPUTS
                    driv3 = Maxdriver1
                    driv2 = Maxdriver2

                    ' Direct-side percentiles for the final pass: inhalation is always HighEnd,
                    ' the two ranked drivers are HighEnd, and every other pathway is Mean.
                    DIntake.Inh = "HighEnd"
                    ' Every DIntake field is reset on each Derived row, so HighEnd choices made
                    ' for the previous pollutant do not carry over.
                    DIntake.Soil = "Mean"
                    DIntake.Derm = "Mean"
                    DIntake.Water = "Mean"
                    DIntake.Fish = "Mean"
                    DIntake.Crop = "Mean"
                    DIntake.Beef = "Mean"
                    DIntake.Dairy = "Mean"
                    DIntake.Pig = "Mean"
                    DIntake.Chick = "Mean"
                    DIntake.Egg = "Mean"
                    ' DIntake.MMilk is the percentile the final milk calculation receives.
                    DIntake.MMilk = "Mean"

                    ' Only the two ranked names can raise a DIntake field, so at most two of these
                    ' pathways, plus inhalation, are HighEnd on the direct side. For example,
                    ' MMILK and SOIL ranked first and second raise DIntake.MMilk and DIntake.Soil
                    ' and leave the rest at Mean.
                    If (Maxdriver1 = "SOIL") Or (Maxdriver2 = "SOIL") Then
                        DIntake.Soil = "HighEnd"
                    End If
                    If (Maxdriver1 = "DERMAL") Or (Maxdriver2 = "DERMAL") Then
                        DIntake.Derm = "HighEnd"
                    End If
                    If (Maxdriver1 = "WATER") Or (Maxdriver2 = "WATER") Then
                        DIntake.Water = "HighEnd"
                    End If
                    If (Maxdriver1 = "FISH") Or (Maxdriver2 = "FISH") Then
                        DIntake.Fish = "HighEnd"
                    End If
                    If (Maxdriver1 = "CROP") Or (Maxdriver2 = "CROP") Then
                        DIntake.Crop = "HighEnd"
                    End If
                    If (Maxdriver1 = "BEEF") Or (Maxdriver2 = "BEEF") Then
                        DIntake.Beef = "HighEnd"
                    End If
                    If (Maxdriver1 = "DAIRY") Or (Maxdriver2 = "DAIRY") Then
                        DIntake.Dairy = "HighEnd"
                    End If
                    If (Maxdriver1 = "PIG") Or (Maxdriver2 = "PIG") Then
                        DIntake.Pig = "HighEnd"
                    End If
                    If (Maxdriver1 = "CHICKEN") Or (Maxdriver2 = "CHICKEN") Then
                        DIntake.Chick = "HighEnd"
                    End If
                    If (Maxdriver1 = "EGG") Or (Maxdriver2 = "EGG") Then
                        DIntake.Egg = "HighEnd"
                    End If
                    ' MMILK is raised only when the milk dose ranked in the top two.
                    If (Maxdriver1 = "MMILK") Or (Maxdriver2 = "MMILK") Then
                        DIntake.MMilk = "HighEnd"
                    End If

                    ' The first-pass organ totals are thrown away here. The final pass rebuilds
                    ' them from zero with DIntake on the direct side and MMIntake on the
                    ' mother's-milk side. Its doses also replace the first-pass doses in the
                    ' report row, so only this pass is written.
                    ChronicCNS.CV = 0.0 : ChronicCNS.CNS = 0.0 : ChronicCNS.IMMUN = 0.0 : ChronicCNS.KIDNEY = 0.0 : ChronicCNS.GILV = 0.0
                    ChronicCNS.REPRODEVEL = 0.0 : ChronicCNS.RESP = 0.0 : ChronicCNS.SKIN = 0.0 : ChronicCNS.EYE = 0.0 : ChronicCNS.BONETEETH = 0.0
                    ChronicCNS.ENDO = 0.0 : ChronicCNS.BLOOD = 0.0 : ChronicCNS.ODOR = 0.0 : ChronicCNS.GENERAL = 0.0

                    'CHRONIC INHALATION CALC

                    If FlagInh = True Then
                        ' MMInhDose is reassigned here because the mother's-milk calculation at
                        ' the end of this pass reads it.
                        Inh = Inhalation.InhalationCalc(FlagTier2, ASoilDose, GLCAdjFactor, Val(rectArrayPol(m + 2, 3)), RecType, CalcMethod, WorkerEF, DBRType1, DIntake.Inh, MMIntake.Inh, FlagFAH3rdTrito16, FlagFAH16to70)
                        MMInhDose = Inh.MMChronicDose

                        ' The inhalation term is ASoilDose / BWeight whatever DIntake.Inh holds.
                        ' The inhalation part of each organ total therefore equals the first pass;
                        ' only the oral terms and MMInhDose can change.
                        If ChronicCNS2.CV = True Then ChronicCNS.CV = ASoilDose / BWeight
                        If ChronicCNS2.CNS = True Then ChronicCNS.CNS = ASoilDose / BWeight
                        If ChronicCNS2.IMMUN = True Then ChronicCNS.IMMUN = ASoilDose / BWeight
                        If ChronicCNS2.KIDNEY = True Then ChronicCNS.KIDNEY = ASoilDose / BWeight
                        If ChronicCNS2.GILV = True Then ChronicCNS.GILV = ASoilDose / BWeight
                        If ChronicCNS2.REPRODEVEL = True Then ChronicCNS.REPRODEVEL = ASoilDose / BWeight
                        If ChronicCNS2.RESP = True Then ChronicCNS.RESP = ASoilDose / BWeight
                        If ChronicCNS2.SKIN = True Then ChronicCNS.SKIN = ASoilDose / BWeight
                        If ChronicCNS2.EYE = True Then ChronicCNS.EYE = ASoilDose / BWeight
                        If ChronicCNS2.BONETEETH = True Then ChronicCNS.BONETEETH = ASoilDose / BWeight
                        If ChronicCNS2.ENDO = True Then ChronicCNS.ENDO = ASoilDose / BWeight
                        If ChronicCNS2.BLOOD = True Then ChronicCNS.BLOOD = ASoilDose / BWeight
                        If ChronicCNS2.ODOR = True Then ChronicCNS.ODOR = ASoilDose / BWeight
                        If ChronicCNS2.GENERAL = True Then ChronicCNS.GENERAL = ASoilDose / BWeight

                    End If

                    'SOIL CALCULATIONS
                    If FlagSoil = True Then
                        ' From here on, each pathway call passes DIntake in the first percentile
                        ' slot and MMIntake in the second.
                        SoilRes = Soil.SoilCalc(FlagTier2, ASoilDose, Val(rectArrayPol(m + 2, 4)), RecType, CalcMethod, WorkerEF, SoilMixingRate, Deposition, DIntake.Soil, MMIntake.Soil, Val(rectArrayPol(m + 2, 74)), Val(rectArrayPol(m + 2, 75)))
                        ' From here on the first-pass direct doses are overwritten. The dose
                        ' columns in the report show final-pass values, while the drivers were
                        ' chosen from the first-pass values.
                        MMSoilDose = SoilRes.ChronicDose
                        ' The final-pass PM doses are computed with MMIntake in the second slot
                        ' and feed the final milk total below.
                        MMSoilDosePM = SoilRes.MMChronicDose

                        If ChronicCNS3.CV = True Then ChronicCNS.CV = ChronicCNS.CV + (MMSoilDose / Tchronic)
                        If ChronicCNS3.CNS = True Then ChronicCNS.CNS = ChronicCNS.CNS + (MMSoilDose / Tchronic)
                        If ChronicCNS3.IMMUN = True Then ChronicCNS.IMMUN = ChronicCNS.IMMUN + (MMSoilDose / Tchronic)
                        If ChronicCNS3.KIDNEY = True Then ChronicCNS.KIDNEY = ChronicCNS.KIDNEY + (MMSoilDose / Tchronic)
                        If ChronicCNS3.GILV = True Then ChronicCNS.GILV = ChronicCNS.GILV + (MMSoilDose / Tchronic)
                        If ChronicCNS3.REPRODEVEL = True Then ChronicCNS.REPRODEVEL = ChronicCNS.REPRODEVEL + (MMSoilDose / Tchronic)
                        If ChronicCNS3.RESP = True Then ChronicCNS.RESP = ChronicCNS.RESP + (MMSoilDose / Tchronic)
                        If ChronicCNS3.SKIN = True Then ChronicCNS.SKIN = ChronicCNS.SKIN + (MMSoilDose / Tchronic)
                        If ChronicCNS3.EYE = True Then ChronicCNS.EYE = ChronicCNS.EYE + (MMSoilDose / Tchronic)
                        If ChronicCNS3.BONETEETH = True Then ChronicCNS.BONETEETH = ChronicCNS.BONETEETH + (MMSoilDose / Tchronic)
                        If ChronicCNS3.ENDO = True Then ChronicCNS.ENDO = ChronicCNS.ENDO + (MMSoilDose / Tchronic)
                        If ChronicCNS3.BLOOD = True Then ChronicCNS.BLOOD = ChronicCNS.BLOOD + (MMSoilDose / Tchronic)
                        If ChronicCNS3.ODOR = True Then ChronicCNS.ODOR = ChronicCNS.ODOR + (MMSoilDose / Tchronic)
                        If ChronicCNS3.GENERAL = True Then ChronicCNS.GENERAL = ChronicCNS.GENERAL + (MMSoilDose / Tchronic)

                    End If

                    'DERMAL CALCULATIONS
                    If FlagDermal = True Then
                        Derm = Dermal.DermalCalc(FlagTier2, ASoilDose, Val(rectArrayPol(m + 2, 4)), RecType, CalcMethod, SoilMixingRate, Deposition, DIntake.Derm, MMIntake.Derm, Val(rectArrayPol(m + 2, 74)), Val(rectArrayPol(m + 2, 78)), DermalClimate)
                        MMDermalDose = Derm.ChronicDose
                        MMDermalDosePM = Derm.MMChronicDose

                        If ChronicCNS3.CV = True Then ChronicCNS.CV = ChronicCNS.CV + (MMDermalDose / Tchronic)
                        If ChronicCNS3.CNS = True Then ChronicCNS.CNS = ChronicCNS.CNS + (MMDermalDose / Tchronic)
                        If ChronicCNS3.IMMUN = True Then ChronicCNS.IMMUN = ChronicCNS.IMMUN + (MMDermalDose / Tchronic)
                        If ChronicCNS3.KIDNEY = True Then ChronicCNS.KIDNEY = ChronicCNS.KIDNEY + (MMDermalDose / Tchronic)
                        If ChronicCNS3.GILV = True Then ChronicCNS.GILV = ChronicCNS.GILV + (MMDermalDose / Tchronic)
                        If ChronicCNS3.REPRODEVEL = True Then ChronicCNS.REPRODEVEL = ChronicCNS.REPRODEVEL + (MMDermalDose / Tchronic)
                        If ChronicCNS3.RESP = True Then ChronicCNS.RESP = ChronicCNS.RESP + (MMDermalDose / Tchronic)
                        If ChronicCNS3.SKIN = True Then ChronicCNS.SKIN = ChronicCNS.SKIN + (MMDermalDose / Tchronic)
                        If ChronicCNS3.EYE = True Then ChronicCNS.EYE = ChronicCNS.EYE + (MMDermalDose / Tchronic)
                        If ChronicCNS3.BONETEETH = True Then ChronicCNS.BONETEETH = ChronicCNS.BONETEETH + (MMDermalDose / Tchronic)
                        If ChronicCNS3.ENDO = True Then ChronicCNS.ENDO = ChronicCNS.ENDO + (MMDermalDose / Tchronic)
                        If ChronicCNS3.BLOOD = True Then ChronicCNS.BLOOD = ChronicCNS.BLOOD + (MMDermalDose / Tchronic)
                        If ChronicCNS3.ODOR = True Then ChronicCNS.ODOR = ChronicCNS.ODOR + (MMDermalDose / Tchronic)
                        If ChronicCNS3.GENERAL = True Then ChronicCNS.GENERAL = ChronicCNS.GENERAL + (MMDermalDose / Tchronic)

                    End If


                    'WATER CALCULATIONS
                    If FlagWater = True Then
                        WaterRes = Water.WaterCalc(FlagTier2, AWaterDose, Val(rectArrayPol(m + 2, 4)), RecType, CalcMethod, WorkerEF, Deposition, DIntake.Water, MMIntake.Water, HWaterSA, HWaterVolume, HWaterVolYear, HWaterFraction)
                        MMWaterDose = WaterRes.ChronicDose
                        MMWaterDosePM = WaterRes.MMChronicDose

                        If ChronicCNS3.CV = True Then ChronicCNS.CV = ChronicCNS.CV + (MMWaterDose / Tchronic)
                        If ChronicCNS3.CNS = True Then ChronicCNS.CNS = ChronicCNS.CNS + (MMWaterDose / Tchronic)
                        If ChronicCNS3.IMMUN = True Then ChronicCNS.IMMUN = ChronicCNS.IMMUN + (MMWaterDose / Tchronic)
                        If ChronicCNS3.KIDNEY = True Then ChronicCNS.KIDNEY = ChronicCNS.KIDNEY + (MMWaterDose / Tchronic)
                        If ChronicCNS3.GILV = True Then ChronicCNS.GILV = ChronicCNS.GILV + (MMWaterDose / Tchronic)
                        If ChronicCNS3.REPRODEVEL = True Then ChronicCNS.REPRODEVEL = ChronicCNS.REPRODEVEL + (MMWaterDose / Tchronic)
                        If ChronicCNS3.RESP = True Then ChronicCNS.RESP = ChronicCNS.RESP + (MMWaterDose / Tchronic)
                        If ChronicCNS3.SKIN = True Then ChronicCNS.SKIN = ChronicCNS.SKIN + (MMWaterDose / Tchronic)
                        If ChronicCNS3.EYE = True Then ChronicCNS.EYE = ChronicCNS.EYE + (MMWaterDose / Tchronic)
                        If ChronicCNS3.BONETEETH = True Then ChronicCNS.BONETEETH = ChronicCNS.BONETEETH + (MMWaterDose / Tchronic)
                        If ChronicCNS3.ENDO = True Then ChronicCNS.ENDO = ChronicCNS.ENDO + (MMWaterDose / Tchronic)
                        If ChronicCNS3.BLOOD = True Then ChronicCNS.BLOOD = ChronicCNS.BLOOD + (MMWaterDose / Tchronic)
                        If ChronicCNS3.ODOR = True Then ChronicCNS.ODOR = ChronicCNS.ODOR + (MMWaterDose / Tchronic)
                        If ChronicCNS3.GENERAL = True Then ChronicCNS.GENERAL = ChronicCNS.GENERAL + (MMWaterDose / Tchronic)

                    End If


                    'FISH CALCULATIONS
                    If FlagFish = True Then
                        FishRes = Fish.FishCalc(FlagTier2, AFishDose, Val(rectArrayPol(m + 2, 4)), RecType, CalcMethod, WorkerEF, Deposition, DIntake.Fish, MMIntake.Fish, FWaterSA, FWaterVolume, FWaterVolYear, FWaterFraction, Val(rectArrayPol(m + 2, 76)))
                        MMFishDose = FishRes.ChronicDose
                        MMFishDosePM = FishRes.MMChronicDose

                        If ChronicCNS3.CV = True Then ChronicCNS.CV = ChronicCNS.CV + (MMFishDose / Tchronic)
                        If ChronicCNS3.CNS = True Then ChronicCNS.CNS = ChronicCNS.CNS + (MMFishDose / Tchronic)
                        If ChronicCNS3.IMMUN = True Then ChronicCNS.IMMUN = ChronicCNS.IMMUN + (MMFishDose / Tchronic)
                        If ChronicCNS3.KIDNEY = True Then ChronicCNS.KIDNEY = ChronicCNS.KIDNEY + (MMFishDose / Tchronic)
                        If ChronicCNS3.GILV = True Then ChronicCNS.GILV = ChronicCNS.GILV + (MMFishDose / Tchronic)
                        If ChronicCNS3.REPRODEVEL = True Then ChronicCNS.REPRODEVEL = ChronicCNS.REPRODEVEL + (MMFishDose / Tchronic)
                        If ChronicCNS3.RESP = True Then ChronicCNS.RESP = ChronicCNS.RESP + (MMFishDose / Tchronic)
                        If ChronicCNS3.SKIN = True Then ChronicCNS.SKIN = ChronicCNS.SKIN + (MMFishDose / Tchronic)
                        If ChronicCNS3.EYE = True Then ChronicCNS.EYE = ChronicCNS.EYE + (MMFishDose / Tchronic)
                        If ChronicCNS3.BONETEETH = True Then ChronicCNS.BONETEETH = ChronicCNS.BONETEETH + (MMFishDose / Tchronic)
                        If ChronicCNS3.ENDO = True Then ChronicCNS.ENDO = ChronicCNS.ENDO + (MMFishDose / Tchronic)
                        If ChronicCNS3.BLOOD = True Then ChronicCNS.BLOOD = ChronicCNS.BLOOD + (MMFishDose / Tchronic)
                        If ChronicCNS3.ODOR = True Then ChronicCNS.ODOR = ChronicCNS.ODOR + (MMFishDose / Tchronic)
                        If ChronicCNS3.GENERAL = True Then ChronicCNS.GENERAL = ChronicCNS.GENERAL + (MMFishDose / Tchronic)

                    End If

                    'CROP CALCULATIONS
                    If FlagCrop = True Then

                        ' These are the same four crop calls as in the first pass, now with
                        ' DIntake.Crop and MMIntake.Crop.
                        Exp = Crops.ExposedCalc(FlagTier2, ASoilDose, Val(rectArrayPol(m + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, DIntake.Crop, MMIntake.Crop, Val(rectArrayPol(m + 2, 74)), Val(rectArrayPol(m + 2, 75)), Val(rectArrayPol(m + 2, 66)), HExposed)
                        Leaf = Crops.LeafyCalc(FlagTier2, ASoilDose, Val(rectArrayPol(m + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, DIntake.Crop, MMIntake.Crop, Val(rectArrayPol(m + 2, 74)), Val(rectArrayPol(m + 2, 75)), Val(rectArrayPol(m + 2, 65)), HLeafy)
                        Root = Crops.RootCalc(FlagTier2, ASoilDose, Val(rectArrayPol(m + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, DIntake.Crop, MMIntake.Crop, Val(rectArrayPol(m + 2, 74)), Val(rectArrayPol(m + 2, 75)), Val(rectArrayPol(m + 2, 68)), HRoot)
                        Prot = Crops.ProtectedCalc(FlagTier2, ASoilDose, Val(rectArrayPol(m + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, DIntake.Crop, MMIntake.Crop, Val(rectArrayPol(m + 2, 74)), Val(rectArrayPol(m + 2, 75)), Val(rectArrayPol(m + 2, 67)), HProtected)
                        ' ACropDose is reassigned here, so CROP_DOSE shows the crop dose at
                        ' DIntake.Crop, while the CROP ranking used the first-pass value.
                        ACropDose = Exp.ChronicDose + Leaf.ChronicDose + Root.ChronicDose + Prot.ChronicDose
                        MMCropDosePM = Exp.MMChronicDose + Leaf.MMChronicDose + Root.MMChronicDose + Prot.MMChronicDose


                        If ChronicCNS3.CV = True Then ChronicCNS.CV = ChronicCNS.CV + (ACropDose / Tchronic)
                        If ChronicCNS3.CNS = True Then ChronicCNS.CNS = ChronicCNS.CNS + (ACropDose / Tchronic)
                        If ChronicCNS3.IMMUN = True Then ChronicCNS.IMMUN = ChronicCNS.IMMUN + (ACropDose / Tchronic)
                        If ChronicCNS3.KIDNEY = True Then ChronicCNS.KIDNEY = ChronicCNS.KIDNEY + (ACropDose / Tchronic)
                        If ChronicCNS3.GILV = True Then ChronicCNS.GILV = ChronicCNS.GILV + (ACropDose / Tchronic)
                        If ChronicCNS3.REPRODEVEL = True Then ChronicCNS.REPRODEVEL = ChronicCNS.REPRODEVEL + (ACropDose / Tchronic)
                        If ChronicCNS3.RESP = True Then ChronicCNS.RESP = ChronicCNS.RESP + (ACropDose / Tchronic)
                        If ChronicCNS3.SKIN = True Then ChronicCNS.SKIN = ChronicCNS.SKIN + (ACropDose / Tchronic)
                        If ChronicCNS3.EYE = True Then ChronicCNS.EYE = ChronicCNS.EYE + (ACropDose / Tchronic)
                        If ChronicCNS3.BONETEETH = True Then ChronicCNS.BONETEETH = ChronicCNS.BONETEETH + (ACropDose / Tchronic)
                        If ChronicCNS3.ENDO = True Then ChronicCNS.ENDO = ChronicCNS.ENDO + (ACropDose / Tchronic)
                        If ChronicCNS3.BLOOD = True Then ChronicCNS.BLOOD = ChronicCNS.BLOOD + (ACropDose / Tchronic)
                        If ChronicCNS3.ODOR = True Then ChronicCNS.ODOR = ChronicCNS.ODOR + (ACropDose / Tchronic)
                        If ChronicCNS3.GENERAL = True Then ChronicCNS.GENERAL = ChronicCNS.GENERAL + (ACropDose / Tchronic)

                    End If

                    'BEEF CALCULATIONS
                    If FlagBeef = True Then

                        BeefRes = Beef.BeefCalc(FlagTier2, ADermalDose, AWaterDose, Val(rectArrayPol(m + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, DIntake.Beef, MMIntake.Beef, Val(rectArrayPol(m + 2, 74)), Val(rectArrayPol(m + 2, 75)), BDWaterSA, BDWaterVolume, BDWaterVolYear, BWaterFraction, 0.0, BGrazingFraction, HBeef, Val(rectArrayPol(m + 2, 65)), Val(rectArrayPol(m + 2, 72)))
                        beefd = BeefRes.ChronicDose
                        MMBeefDosePM = BeefRes.MMChronicDose

                        If ChronicCNS3.CV = True Then ChronicCNS.CV = ChronicCNS.CV + (beefd / Tchronic)
                        If ChronicCNS3.CNS = True Then ChronicCNS.CNS = ChronicCNS.CNS + (beefd / Tchronic)
                        If ChronicCNS3.IMMUN = True Then ChronicCNS.IMMUN = ChronicCNS.IMMUN + (beefd / Tchronic)
                        If ChronicCNS3.KIDNEY = True Then ChronicCNS.KIDNEY = ChronicCNS.KIDNEY + (beefd / Tchronic)
                        If ChronicCNS3.GILV = True Then ChronicCNS.GILV = ChronicCNS.GILV + (beefd / Tchronic)
                        If ChronicCNS3.REPRODEVEL = True Then ChronicCNS.REPRODEVEL = ChronicCNS.REPRODEVEL + (beefd / Tchronic)
                        If ChronicCNS3.RESP = True Then ChronicCNS.RESP = ChronicCNS.RESP + (beefd / Tchronic)
                        If ChronicCNS3.SKIN = True Then ChronicCNS.SKIN = ChronicCNS.SKIN + (beefd / Tchronic)
                        If ChronicCNS3.EYE = True Then ChronicCNS.EYE = ChronicCNS.EYE + (beefd / Tchronic)
                        If ChronicCNS3.BONETEETH = True Then ChronicCNS.BONETEETH = ChronicCNS.BONETEETH + (beefd / Tchronic)
                        If ChronicCNS3.ENDO = True Then ChronicCNS.ENDO = ChronicCNS.ENDO + (beefd / Tchronic)
                        If ChronicCNS3.BLOOD = True Then ChronicCNS.BLOOD = ChronicCNS.BLOOD + (beefd / Tchronic)
                        If ChronicCNS3.ODOR = True Then ChronicCNS.ODOR = ChronicCNS.ODOR + (beefd / Tchronic)
                        If ChronicCNS3.GENERAL = True Then ChronicCNS.GENERAL = ChronicCNS.GENERAL + (beefd / Tchronic)


                    End If

                    'DAIRY CALCULATIONS
                    If FlagDairy = True Then

                        DairyRes = Dairy.DairyCalc(FlagTier2, ADermalDose, AWaterDose, Val(rectArrayPol(m + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, DIntake.Dairy, MMIntake.Dairy, Val(rectArrayPol(m + 2, 74)), Val(rectArrayPol(m + 2, 75)), BDWaterSA, BDWaterVolume, BDWaterVolYear, DWaterFraction, 0.0, DGrazingFraction, HDairy, Val(rectArrayPol(m + 2, 65)), Val(rectArrayPol(m + 2, 69)))
                        dairyd = DairyRes.ChronicDose
                        MMDairyDosePM = DairyRes.MMChronicDose

                        If ChronicCNS3.CV = True Then ChronicCNS.CV = ChronicCNS.CV + (dairyd / Tchronic)
                        If ChronicCNS3.CNS = True Then ChronicCNS.CNS = ChronicCNS.CNS + (dairyd / Tchronic)
                        If ChronicCNS3.IMMUN = True Then ChronicCNS.IMMUN = ChronicCNS.IMMUN + (dairyd / Tchronic)
                        If ChronicCNS3.KIDNEY = True Then ChronicCNS.KIDNEY = ChronicCNS.KIDNEY + (dairyd / Tchronic)
                        If ChronicCNS3.GILV = True Then ChronicCNS.GILV = ChronicCNS.GILV + (dairyd / Tchronic)
                        If ChronicCNS3.REPRODEVEL = True Then ChronicCNS.REPRODEVEL = ChronicCNS.REPRODEVEL + (dairyd / Tchronic)
                        If ChronicCNS3.RESP = True Then ChronicCNS.RESP = ChronicCNS.RESP + (dairyd / Tchronic)
                        If ChronicCNS3.SKIN = True Then ChronicCNS.SKIN = ChronicCNS.SKIN + (dairyd / Tchronic)
                        If ChronicCNS3.EYE = True Then ChronicCNS.EYE = ChronicCNS.EYE + (dairyd / Tchronic)
                        If ChronicCNS3.BONETEETH = True Then ChronicCNS.BONETEETH = ChronicCNS.BONETEETH + (dairyd / Tchronic)
                        If ChronicCNS3.ENDO = True Then ChronicCNS.ENDO = ChronicCNS.ENDO + (dairyd / Tchronic)
                        If ChronicCNS3.BLOOD = True Then ChronicCNS.BLOOD = ChronicCNS.BLOOD + (dairyd / Tchronic)
                        If ChronicCNS3.ODOR = True Then ChronicCNS.ODOR = ChronicCNS.ODOR + (dairyd / Tchronic)
                        If ChronicCNS3.GENERAL = True Then ChronicCNS.GENERAL = ChronicCNS.GENERAL + (dairyd / Tchronic)


                    End If

                    'PORK CALCULATIONS
                    If FlagPig = True Then

                        PorkRes = Pork.PorkCalc(FlagTier2, ASoilDose, AWaterDose, Val(rectArrayPol(m + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, DIntake.Pig, MMIntake.Pig, Val(rectArrayPol(m + 2, 74)), Val(rectArrayPol(m + 2, 75)), PCWaterSA, PCWaterVolume, PCWaterVolYear, PWaterFraction, PFOnsiteFeed, PFGround, HPork, Val(rectArrayPol(m + 2, 73)), Val(rectArrayPol(m + 2, 65)), Val(rectArrayPol(m + 2, 66)), Val(rectArrayPol(m + 2, 67)), Val(rectArrayPol(m + 2, 68)), PFLeafy, PFExposed, PFProtected, PFRoot)

                        MMPorkDose = PorkRes.ChronicDose
                        MMPorkDosePM = PorkRes.MMChronicDose

                        If ChronicCNS3.CV = True Then ChronicCNS.CV = ChronicCNS.CV + (MMPorkDose / Tchronic)
                        If ChronicCNS3.CNS = True Then ChronicCNS.CNS = ChronicCNS.CNS + (MMPorkDose / Tchronic)
                        If ChronicCNS3.IMMUN = True Then ChronicCNS.IMMUN = ChronicCNS.IMMUN + (MMPorkDose / Tchronic)
                        If ChronicCNS3.KIDNEY = True Then ChronicCNS.KIDNEY = ChronicCNS.KIDNEY + (MMPorkDose / Tchronic)
                        If ChronicCNS3.GILV = True Then ChronicCNS.GILV = ChronicCNS.GILV + (MMPorkDose / Tchronic)
                        If ChronicCNS3.REPRODEVEL = True Then ChronicCNS.REPRODEVEL = ChronicCNS.REPRODEVEL + (MMPorkDose / Tchronic)
                        If ChronicCNS3.RESP = True Then ChronicCNS.RESP = ChronicCNS.RESP + (MMPorkDose / Tchronic)
                        If ChronicCNS3.SKIN = True Then ChronicCNS.SKIN = ChronicCNS.SKIN + (MMPorkDose / Tchronic)
                        If ChronicCNS3.EYE = True Then ChronicCNS.EYE = ChronicCNS.EYE + (MMPorkDose / Tchronic)
                        If ChronicCNS3.BONETEETH = True Then ChronicCNS.BONETEETH = ChronicCNS.BONETEETH + (MMPorkDose / Tchronic)
                        If ChronicCNS3.ENDO = True Then ChronicCNS.ENDO = ChronicCNS.ENDO + (MMPorkDose / Tchronic)
                        If ChronicCNS3.BLOOD = True Then ChronicCNS.BLOOD = ChronicCNS.BLOOD + (MMPorkDose / Tchronic)
                        If ChronicCNS3.ODOR = True Then ChronicCNS.ODOR = ChronicCNS.ODOR + (MMPorkDose / Tchronic)
                        If ChronicCNS3.GENERAL = True Then ChronicCNS.GENERAL = ChronicCNS.GENERAL + (MMPorkDose / Tchronic)

                    End If

                    'POULTRY CALCULATIONS
                    If FlagChicken = True Then

                        PoultryRes = Poultry.PoultryCalc(FlagTier2, ASoilDose, AWaterDose, Val(rectArrayPol(m + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, DIntake.Chick, MMIntake.Chick, Val(rectArrayPol(m + 2, 74)), Val(rectArrayPol(m + 2, 75)), PCWaterSA, PCWaterVolume, PCWaterVolYear, CWaterFraction, CFOnsiteFeed, CFGround, HPoultry, Val(rectArrayPol(m + 2, 71)), Val(rectArrayPol(m + 2, 65)), Val(rectArrayPol(m + 2, 66)), Val(rectArrayPol(m + 2, 67)), Val(rectArrayPol(m + 2, 68)), CFLeafy, CFExposed, CFProtected, CFRoot)

                        MMChickenDose = PoultryRes.ChronicDose
                        MMChickenDosePM = PoultryRes.MMChronicDose

                        If ChronicCNS3.CV = True Then ChronicCNS.CV = ChronicCNS.CV + (MMChickenDose / Tchronic)
                        If ChronicCNS3.CNS = True Then ChronicCNS.CNS = ChronicCNS.CNS + (MMChickenDose / Tchronic)
                        If ChronicCNS3.IMMUN = True Then ChronicCNS.IMMUN = ChronicCNS.IMMUN + (MMChickenDose / Tchronic)
                        If ChronicCNS3.KIDNEY = True Then ChronicCNS.KIDNEY = ChronicCNS.KIDNEY + (MMChickenDose / Tchronic)
                        If ChronicCNS3.GILV = True Then ChronicCNS.GILV = ChronicCNS.GILV + (MMChickenDose / Tchronic)
                        If ChronicCNS3.REPRODEVEL = True Then ChronicCNS.REPRODEVEL = ChronicCNS.REPRODEVEL + (MMChickenDose / Tchronic)
                        If ChronicCNS3.RESP = True Then ChronicCNS.RESP = ChronicCNS.RESP + (MMChickenDose / Tchronic)
                        If ChronicCNS3.SKIN = True Then ChronicCNS.SKIN = ChronicCNS.SKIN + (MMChickenDose / Tchronic)
                        If ChronicCNS3.EYE = True Then ChronicCNS.EYE = ChronicCNS.EYE + (MMChickenDose / Tchronic)
                        If ChronicCNS3.BONETEETH = True Then ChronicCNS.BONETEETH = ChronicCNS.BONETEETH + (MMChickenDose / Tchronic)
                        If ChronicCNS3.ENDO = True Then ChronicCNS.ENDO = ChronicCNS.ENDO + (MMChickenDose / Tchronic)
                        If ChronicCNS3.BLOOD = True Then ChronicCNS.BLOOD = ChronicCNS.BLOOD + (MMChickenDose / Tchronic)
                        If ChronicCNS3.ODOR = True Then ChronicCNS.ODOR = ChronicCNS.ODOR + (MMChickenDose / Tchronic)
                        If ChronicCNS3.GENERAL = True Then ChronicCNS.GENERAL = ChronicCNS.GENERAL + (MMChickenDose / Tchronic)

                    End If

                    'EGG CALCULATIONS
                    If FlagEgg = True Then

                        EggsRes = Eggs.EggsCalc(FlagTier2, ASoilDose, AWaterDose, Val(rectArrayPol(m + 2, 4)), RecType, CalcMethod, WorkerEF, 0.15, Deposition, DIntake.Egg, MMIntake.Egg, Val(rectArrayPol(m + 2, 74)), Val(rectArrayPol(m + 2, 75)), PCWaterSA, PCWaterVolume, PCWaterVolYear, EWaterFraction, EFOnsiteFeed, EFGround, HEggs, Val(rectArrayPol(m + 2, 70)), Val(rectArrayPol(m + 2, 65)), Val(rectArrayPol(m + 2, 66)), Val(rectArrayPol(m + 2, 67)), Val(rectArrayPol(m + 2, 68)), EFLeafy, EFExposed, EFProtected, EFRoot)

                        MMEggDose = EggsRes.ChronicDose
                        MMEggDosePM = EggsRes.MMChronicDose

                        If ChronicCNS3.CV = True Then ChronicCNS.CV = ChronicCNS.CV + (MMEggDose / Tchronic)
                        If ChronicCNS3.CNS = True Then ChronicCNS.CNS = ChronicCNS.CNS + (MMEggDose / Tchronic)
                        If ChronicCNS3.IMMUN = True Then ChronicCNS.IMMUN = ChronicCNS.IMMUN + (MMEggDose / Tchronic)
                        If ChronicCNS3.KIDNEY = True Then ChronicCNS.KIDNEY = ChronicCNS.KIDNEY + (MMEggDose / Tchronic)
                        If ChronicCNS3.GILV = True Then ChronicCNS.GILV = ChronicCNS.GILV + (MMEggDose / Tchronic)
                        If ChronicCNS3.REPRODEVEL = True Then ChronicCNS.REPRODEVEL = ChronicCNS.REPRODEVEL + (MMEggDose / Tchronic)
                        If ChronicCNS3.RESP = True Then ChronicCNS.RESP = ChronicCNS.RESP + (MMEggDose / Tchronic)
                        If ChronicCNS3.SKIN = True Then ChronicCNS.SKIN = ChronicCNS.SKIN + (MMEggDose / Tchronic)
                        If ChronicCNS3.EYE = True Then ChronicCNS.EYE = ChronicCNS.EYE + (MMEggDose / Tchronic)
                        If ChronicCNS3.BONETEETH = True Then ChronicCNS.BONETEETH = ChronicCNS.BONETEETH + (MMEggDose / Tchronic)
                        If ChronicCNS3.ENDO = True Then ChronicCNS.ENDO = ChronicCNS.ENDO + (MMEggDose / Tchronic)
                        If ChronicCNS3.BLOOD = True Then ChronicCNS.BLOOD = ChronicCNS.BLOOD + (MMEggDose / Tchronic)
                        If ChronicCNS3.ODOR = True Then ChronicCNS.ODOR = ChronicCNS.ODOR + (MMEggDose / Tchronic)
                        If ChronicCNS3.GENERAL = True Then ChronicCNS.GENERAL = ChronicCNS.GENERAL + (MMEggDose / Tchronic)


                    End If

                    'MMOTHER CALCULATION
                    If FlagMMother = True Then

                        'CALCULATE TOTAL DAILY DOSE TO ESTIMATE CONCENTRATION IN MOTHER'S MILK
                        AMMilkDoseTotal = MMSoilDosePM + MMDermalDosePM + MMWaterDosePM + MMFishDosePM + MMCropDosePM + MMBeefDosePM + MMDairyDosePM + MMPorkDosePM + MMChickenDosePM + MMEggDosePM
                        ' The first pass passed IntakePercentile here. This call passes
                        ' DIntake.MMilk instead, which is HighEnd only when MMILK ranked in the
                        ' top two.
                        AMMotherCalc = MMother.MMotherChronicCalc(CalcMethod, DIntake.MMilk, Val(rectArrayPol(m + 2, 94)), Val(rectArrayPol(m + 2, 95)), MMInhDose, AMMilkDoseTotal)
                        ' This final milk dose, not the round-2 value that was ranked, is written
                        ' under MMILK_DOSE and added to the organs.
                        MMMMilkDosePM = AMMotherCalc

                        If ChronicCNS3.CV = True Then ChronicCNS.CV = ChronicCNS.CV + (MMMMilkDosePM / Tchronic)
                        If ChronicCNS3.CNS = True Then ChronicCNS.CNS = ChronicCNS.CNS + (MMMMilkDosePM / Tchronic)
                        If ChronicCNS3.IMMUN = True Then ChronicCNS.IMMUN = ChronicCNS.IMMUN + (MMMMilkDosePM / Tchronic)
                        If ChronicCNS3.KIDNEY = True Then ChronicCNS.KIDNEY = ChronicCNS.KIDNEY + (MMMMilkDosePM / Tchronic)
                        If ChronicCNS3.GILV = True Then ChronicCNS.GILV = ChronicCNS.GILV + (MMMMilkDosePM / Tchronic)
                        If ChronicCNS3.REPRODEVEL = True Then ChronicCNS.REPRODEVEL = ChronicCNS.REPRODEVEL + (MMMMilkDosePM / Tchronic)
                        If ChronicCNS3.RESP = True Then ChronicCNS.RESP = ChronicCNS.RESP + (MMMMilkDosePM / Tchronic)
                        If ChronicCNS3.SKIN = True Then ChronicCNS.SKIN = ChronicCNS.SKIN + (MMMMilkDosePM / Tchronic)
                        If ChronicCNS3.EYE = True Then ChronicCNS.EYE = ChronicCNS.EYE + (MMMMilkDosePM / Tchronic)
                        If ChronicCNS3.BONETEETH = True Then ChronicCNS.BONETEETH = ChronicCNS.BONETEETH + (MMMMilkDosePM / Tchronic)
                        If ChronicCNS3.ENDO = True Then ChronicCNS.ENDO = ChronicCNS.ENDO + (MMMMilkDosePM / Tchronic)
                        If ChronicCNS3.BLOOD = True Then ChronicCNS.BLOOD = ChronicCNS.BLOOD + (MMMMilkDosePM / Tchronic)
                        If ChronicCNS3.ODOR = True Then ChronicCNS.ODOR = ChronicCNS.ODOR + (MMMMilkDosePM / Tchronic)
                        If ChronicCNS3.GENERAL = True Then ChronicCNS.GENERAL = ChronicCNS.GENERAL + (MMMMilkDosePM / Tchronic)


                    End If


                Else 'NON-DERIVED

                    ' Outside Derived mode no ranking is done, so both ranked driver columns read
                    ' NA.
                    driv3 = "NA"
                    ' NA is written as literal text. In both modes, the first driver column is
                    ' fixed to INHALATION.
                    driv2 = "NA"

                End If

                ' SCENARIO joins CalcMethod, ScenarioInfo and ScenarioUD with no separator between
                ' them.
                peracute = "NonCancerChronic" & CalcMethod & ScenarioInfo & ScenarioUD
                ' SCENARIO follows CONC directly because the copied input fields already end with
                ' a delimiter.
                evar = evar & peracute & delimiter
                ' The format 0.0###e+00 always keeps one decimal and a signed exponent of at least
                ' two digits: 2 prints as 2.0e+00 and 0.000123 as 1.23e-04.
                evar = evar & Format(ChronicCNS.CV, "0.0###e+00").ToString & delimiter & Format(ChronicCNS.CNS, "0.0###e+00").ToString & delimiter & Format(ChronicCNS.IMMUN, "0.0###e+00").ToString & delimiter & Format(ChronicCNS.KIDNEY, "0.0###e+00").ToString & delimiter
                evar = evar & Format(ChronicCNS.GILV, "0.0###e+00").ToString & delimiter & Format(ChronicCNS.REPRODEVEL, "0.0###e+00").ToString & delimiter & Format(ChronicCNS.RESP, "0.0###e+00").ToString & delimiter
                evar = evar & Format(ChronicCNS.SKIN, "0.0###e+00").ToString & delimiter & Format(ChronicCNS.EYE, "0.0###e+00").ToString & delimiter & Format(ChronicCNS.BONETEETH, "0.0###e+00").ToString & delimiter
                ' The line ends with a delimiter because DETAILS comes next. The organ columns
                ' stay in header order from CV to GENERAL.
                evar = evar & Format(ChronicCNS.ENDO, "0.0###e+00").ToString & delimiter & Format(ChronicCNS.BLOOD, "0.0###e+00").ToString & delimiter & Format(ChronicCNS.ODOR, "0.0###e+00").ToString & delimiter & Format(ChronicCNS.GENERAL, "0.0###e+00").ToString & delimiter
                ' DETAILS is always *, and INH_CONC holds ASoilDose. MMILK_DOSE is the only dose
                ' column that carries the mother's-milk value.
                evar = evar & "*" & delimiter & Format(ASoilDose, "0.0###e+00") & delimiter & Format(MMSoilDose, "0.0###e+00").ToString & delimiter & Format(MMDermalDose, "0.0###e+00").ToString & delimiter _
                    & Format(MMMMilkDosePM, "0.0###e+00").ToString & delimiter & Format(MMWaterDose, "0.0###e+00").ToString & delimiter & Format(MMFishDose, "0.0###e+00").ToString & delimiter _
                    & Format(ACropDose, "0.0###e+00").ToString & delimiter & Format(beefd, "0.0###e+00").ToString & delimiter & Format(dairyd, "0.0###e+00").ToString & delimiter _
                    & Format(MMPorkDose, "0.0###e+00").ToString & delimiter & Format(MMChickenDose, "0.0###e+00").ToString & delimiter & Format(MMEggDose, "0.0###e+00").ToString & delimiter _
                    & "INHALATION" & delimiter & driv3 & delimiter & driv2 & delimiter & Format(ADermalDose, "0.0###e+00").ToString & delimiter & Format(AFishDose, "0.0###e+00").ToString & delimiter & Format(AWaterDose, "0.0###e+00").ToString
                ' One line is written for every input row, including rows with zero concentration.
                riskfile.WriteLine(evar)
                ' m advances once per parsed row, which keeps the next row paired with pollutant
                ' row m + 2. Blank lines are skipped by TextFieldParser and do not advance it.
                m += 1

            Loop
        End Using

        ' Close flushes the buffered rows; before this the file on disk may be incomplete.
        riskfile.Close()
        ' The log records the same path the writer used.
        sboutlog.AppendLine("Chronic risk saved to: " & OutputPath & "\" & Title & "NCChronicRisk.csv")
    End Sub

End Module
