' Reads one XML run-configuration file, copies its settings into module-level state shared with
' the rest of Main, writes a readable summary of them to the sboutlog builder, and then starts the
' risk calculations that the Scenario setting selects. Control runs top to bottom: the element
' lists are fetched once, the comma-separated GLC, pollutant and pathway-receptor files named
' inside the XML are loaded into the rectArray tables, and then risk-scenario, pathway and
' per-animal settings are read and logged. A failure while reading any of those CSV files sets
' Err1 and returns before any calculation. A missing XML element instead throws out of the method.
' AMode decides both which CSV files are read and which calculation routines run at the end.
Imports System.IO
Imports System.Xml

Partial Module Main

    Public Sub LoadInputFile(ByVal Filename As String)

        ' These three suffixes are cleared first because the code below only appends to them
        ' (ScenarioFAH, ScenarioInfo) or sets them conditionally (ScenarioUD). Without this reset
        ' a second call would carry over text from the previous run.
        ScenarioFAH = ""
        ScenarioInfo = ""
        ScenarioUD = ""

        'Read XML Input File
        Dim doc As XmlDocument = New XmlDocument()
        ' Start age and exposure duration are held as Single and are filled by implicit conversion
        ' from element text before being passed to EDBinDistributions.
        Dim ScenarioE As Single
        Dim ScenarioEDB As Single
        ' XmlDocument.Load throws on a missing or malformed file. Nothing here catches that, so
        ' the exception reaches the caller before any setting is changed except the three cleared
        ' suffixes.
        doc.Load(Filename)
        ' Each lookup collects every element with that tag anywhere in the document, and only item
        ' 0 of each list is used below, so a repeated tag counts only at its first occurrence. An
        ' absent tag leaves an empty list, item 0 is Nothing, and the later .InnerText access
        ' throws outside any Try.
        xmlTitle = doc.GetElementsByTagName("Title")
        xmlMode = doc.GetElementsByTagName("AERMODMode")
        xmlGLCList = doc.GetElementsByTagName("GLCList")
        xmlPollutantList = doc.GetElementsByTagName("PollutantList")
        ' PollutantNum is fetched once, and its item 0 sizes all three CSV tables below.
        xmlPollutantNum = doc.GetElementsByTagName("PollutantNum")
        xmlPathwayRecConc = doc.GetElementsByTagName("PathwayRecConc")
        xmlOutput = doc.GetElementsByTagName("Output")
        xmlRiskScenario = doc.GetElementsByTagName("RiskScenario")
        xmlPathways = doc.GetElementsByTagName("Pathways")
        xmlTier2 = doc.GetElementsByTagName("Tier2")
        xmlVersion = doc.GetElementsByTagName("HRAVERSION")
        ' Val reads the leading numeric part of the text and returns 0 for text that does not
        ' start with a digit, so an empty or malformed HRAVERSION behaves like an old file in the
        ' version test below. For example, "16057" gives 16057, which passes the > 16056 test.
        Dim xmlVal As Integer = Val(xmlVersion(0).InnerText)

        'Set HRA title
        Title = xmlTitle(0).InnerText

        'Sets if the run is an AERMOD version
        AMode = False
        ' The comparison is exact and case-sensitive: only "Y" turns AERMOD mode on, while "y" or
        ' "Yes" leave it off.
        If xmlMode(0).InnerText = "Y" Then
            AMode = True
        End If

        'Reads in additional format options
        If AMode Then
            ' Only files with a version above 16056 carry Append, ReceptorIndex and SourceName.
            ' Older AERMOD-mode files get no append, RecInd -1 and SrcName All.
            If xmlVal > 16056 Then
                ' When AMode is False this whole block is skipped, so TAppend, RecInd and SrcName
                ' keep whatever values they held before the call.
                xmlAppend = doc.GetElementsByTagName("Append")
                xmlReceptor = doc.GetElementsByTagName("ReceptorIndex")
                xmlSource = doc.GetElementsByTagName("SourceName")
                ' Any text other than exactly "N" turns appending on, including an empty element.
                If xmlAppend(0).InnerText = "N" Then
                    TAppend = False
                Else
                    TAppend = True
                End If
                ' Val of a non-numeric index gives 0, so only the literal "NA" produces the -1
                ' value.
                If xmlReceptor(0).InnerText = "NA" Then
                    RecInd = -1
                Else
                    RecInd = Val(xmlReceptor(0).InnerText)
                End If
                If xmlSource(0).InnerText = "NA" Then
                    SrcName = "All"
                Else
                    SrcName = xmlSource(0).InnerText
                End If
            Else
                ' Files at version 16056 or below, including those whose version text Val reads as
                ' 0, get these fixed values instead of reading the three elements.
                RecInd = -1
                TAppend = False
                SrcName = "All"
            End If
        End If

        'Set output path
        OutputPath = xmlOutput(0).InnerText

        'Load GLC list
        GLCList = xmlGLCList(0).InnerText

        ' The GLC file is read only in AERMOD mode; otherwise rectArrayGLCs is left as it was.
        If AMode Then
            Try
                ' A path that does not exist skips the read without raising an error: the table is
                ' untouched and the success line below is still logged.
                If File.Exists(GLCList) Then
                    Dim intI, intvar, intCol As Integer
                    Dim NumRow As Double
                    ' NumRow converts the PollutantNum text to a number and subtracts one to get
                    ' the last row index, so PollutantNum "10" gives rows 0 to 9, ten rows of five
                    ' fields. Assigning the Double to the Integer intvar rounds it. ReDim Preserve
                    ' may change only the last dimension of an array that already exists, so a row
                    ' count different from an earlier call's raises an exception, which the Catch
                    ' below handles.
                    NumRow = xmlPollutantNum(0).InnerText - 1
                    intvar = NumRow
                    ReDim Preserve rectArrayGLCs(intvar, 4)
                    ' The Using block disposes the parser even when an exception leaves the loop,
                    ' before control reaches the Catch.
                    Using MyReader As New Microsoft.VisualBasic.FileIO.TextFieldParser(GLCList)
                        MyReader.TextFieldType = FileIO.FieldType.Delimited
                        MyReader.Delimiters = New String() {","}
                        ' Each pass of the While fills rows 0 to intvar from the next intvar+1
                        ' records. A file with more records than that starts again at row 0 and
                        ' overwrites earlier rows. A file that ends mid-pass makes ReadFields
                        ' return Nothing, and indexing that throws, which the Catch reports.
                        While Not MyReader.EndOfData
                            For intI = 0 To intvar
                                Dim currentRow As String() = MyReader.ReadFields()
                                For intCol = 0 To 4
                                    ' Only the first five fields of each record are kept. A record
                                    ' with fewer than five fields throws IndexOutOfRangeException
                                    ' and goes to the Catch.
                                    rectArrayGLCs(intI, intCol) = currentRow(intCol)
                                Next
                            Next
                        End While
                    End Using
                End If
            Catch ex As Exception
                ' Any exception while reading logs a generic message, sets Err1 for the caller to
                ' inspect and leaves the method, so pollutant loading, the remaining settings and
                ' all risk calculations are skipped.
                Console.WriteLine("Reading GLC/Receptor List Failed")
                outlog = "Error Reading Input File"
                sboutlog.AppendLine(outlog)
                Err1 = True
                Exit Sub
            End Try
        End If

        ' This line is logged in both modes, even when the GLC file was not read at all.
        outlog = "GLCs loaded successfully"
        sboutlog.AppendLine(outlog)

        'Load Pollutant List
        PollutantList = xmlPollutantList(0).InnerText

        ' The pollutant list is read in every mode, unlike the GLC and pathway-receptor files.
        Try
            If File.Exists(PollutantList) Then
                Dim intI, intvar, intCol As Integer
                Dim NumRow As Double
                ' Here one is added rather than subtracted, so PollutantNum "10" gives intvar 11:
                ' rows 0 to 11, twelve rows of 97 fields (columns 0 to 96). The grouped read
                ' finishes without an exception only when the file holds a multiple of
                ' PollutantNum+2 records, each with at least 97 fields.
                NumRow = xmlPollutantNum(0).InnerText + 1
                intvar = NumRow
                ReDim Preserve rectArrayPol(intvar, 96)
                Using MyReader As New Microsoft.VisualBasic.FileIO.TextFieldParser(PollutantList)
                    MyReader.TextFieldType = FileIO.FieldType.Delimited
                    MyReader.Delimiters = New String() {","}
                    While Not MyReader.EndOfData
                        For intI = 0 To intvar
                            Dim currentRow As String() = MyReader.ReadFields()
                            For intCol = 0 To 96
                                rectArrayPol(intI, intCol) = currentRow(intCol)
                            Next
                        Next
                    End While
                End Using
            End If
        Catch ex As Exception
            ' This uses the same failure path as the GLC read: Err1 is set, and the remaining
            ' settings and calculations are skipped.
            Console.WriteLine("Reading Pollutant List Failed")
            outlog = "Error Reading Input File"
            sboutlog.AppendLine(outlog)
            Err1 = True
            Exit Sub
        End Try

        outlog = "Pollutants loaded successfully"
        sboutlog.AppendLine(outlog)

        'Load pathway specific receptor concentrations
        
        If AMode Then
            ' PathwayRec holds either a CSV path or the literal "NA", and it is read only in
            ' AERMOD mode.
            PathwayRec = xmlPathwayRecConc(0).InnerText
            If PathwayRec <> "NA" Then
                Try
                    If File.Exists(PathwayRec) Then
                        Dim intI, intvar, intCol As Integer
                        Dim NumRow As Double
                        ' The sizing matches the pollutant table (PollutantNum+2 rows), but with
                        ' only five columns.
                        NumRow = xmlPollutantNum(0).InnerText + 1
                        intvar = NumRow
                        ReDim Preserve rectArrayPathway(intvar, 4)
                        Using MyReader As New Microsoft.VisualBasic.FileIO.TextFieldParser(PathwayRec)
                            MyReader.TextFieldType = FileIO.FieldType.Delimited
                            MyReader.Delimiters = New String() {","}
                            While Not MyReader.EndOfData
                                For intI = 0 To intvar
                                    Dim currentRow As String() = MyReader.ReadFields()
                                    For intCol = 0 To 4
                                        rectArrayPathway(intI, intCol) = currentRow(intCol)
                                    Next
                                Next
                            End While
                        End Using
                    End If
                Catch ex As Exception
                    Console.WriteLine("Reading Pathway Receptor List Failed")
                    outlog = "Error Reading Input File"
                    sboutlog.AppendLine(outlog)
                    Err1 = True
                    Exit Sub
                End Try

                ' This success line is logged even when the path did not exist and nothing was
                ' read.
                outlog = "Pathway receptors loaded successfully"
                sboutlog.AppendLine(outlog)
            Else
                ' With "NA", the table is sized like the file-backed case and every cell is set to
                ' the string "0", so later readers of rectArrayPathway see the same shape either
                ' way. PollutantNum "10" gives rows 0 to 11, each holding five "0" entries.
                Dim intvar As Integer
                Dim NumRow As Double
                NumRow = xmlPollutantNum(0).InnerText + 1
                intvar = NumRow
                ReDim Preserve rectArrayPathway(intvar, 4)
                Dim strParam As List(Of String)
                For i = 0 To intvar
                    strParam = New List(Of String)("0,0,0,0,0".Split(","c))
                    For j = 0 To 4
                        rectArrayPathway(i, j) = strParam.Item(j)
                    Next
                Next
                outlog = "Pathway receptors set to 0"
                sboutlog.AppendLine(outlog)
            End If
        End If

        'Print out risk scenario settings
        sboutlog.AppendLine("**********************************")
        sboutlog.AppendLine("RISK SCENARIO SETTINGS")
        sboutlog.AppendLine("")
        ' Item(name) returns the first child element with that name, or Nothing when there is
        ' none, in which case .InnerText throws. RiskScenario must therefore contain ReceptorType,
        ' Scenario and IntakeRatePercentile.
        RecType = xmlRiskScenario(0).Item("ReceptorType").InnerText
        outlog = "Receptor Type: " & RecType
        sboutlog.AppendLine(outlog)
        ' Scenario is matched later as exact text. "Cancer", "NCChronic", "NCChronic8HR",
        ' "NCAcute" and "All" select calculations, and "Acute" is also recognised in the
        ' worker-factor note.
        Scenario = xmlRiskScenario(0).Item("Scenario").InnerText
        outlog = "Scenario: " & Scenario
        sboutlog.AppendLine(outlog)
        CalcMethod = xmlRiskScenario(0).Item("IntakeRatePercentile").InnerText
        outlog = "Calculation Method: " & CalcMethod
        sboutlog.AppendLine(outlog)
        sboutlog.AppendLine("")

        'Check if Tier2 is enabled
        FlagTier2 = False
        ' Only an exact "Y" enables Tier 2. FlagTier2 is reset to False just above, so a previous
        ' call does not leak through.
        If xmlRiskScenario(0).Item("Tier2On").InnerText = "Y" Then
            FlagTier2 = True
        End If

        'Check if using unofficial database (Tier2)
        Tier2WWC = xmlTier2(0).Item("WhatWasChanged").InnerText
        Dim Tier2Str As String
        ' Left takes at most the first 34 characters, exactly the length of the marker text, so
        ' any WhatWasChanged value that begins with the marker matches whatever follows it.
        ' Shorter text is returned whole and cannot match.
        Tier2Str = Left(Tier2WWC, 34)
        If Tier2Str = "NOT USING OFFICIAL HEALTH DATABASE" Then
            ' UDDB is only set to True in this method, so a file without the marker leaves it at
            ' its previous value. ScenarioUD gets the _NotOfficialHDB suffix here; otherwise it
            ' stays empty from the reset at the top.
            UDDB = True
            outlog = "*!!!Health information was not supplied by the official health database!!!*"
            sboutlog.AppendLine(outlog)
            sboutlog.AppendLine("")
            ScenarioUD = "_NotOfficialHDB"
        End If

        'Calculate exposure duration for Inhalation pathway
        ScenarioE = xmlRiskScenario(0).Item("StartAge").InnerText
        ScenarioEDB = xmlRiskScenario(0).Item("ExposureDuration").InnerText
        ' ExposureD keeps the duration as read. EDBinDistributions then receives both the start
        ' age and the duration.
        ExposureD = ScenarioEDB
        EDBinDistributions(ScenarioE, ScenarioEDB)

        'Get enabled atmospheric pathways
        FlagInh = False
        ' All pathway flags are reset before reading, so each call reflects only the current file.
        FlagSoil = False
        FlagDermal = False
        FlagMMother = False
        FlagWater = False
        FlagFish = False
        FlagCrop = False
        FlagBeef = False
        FlagDairy = False
        FlagPig = False
        FlagChicken = False
        FlagEgg = False
        ScenarioInfo = ""
        ' ScenarioInfo is built in a fixed order (Inh, Soil, Derm, MMilk, Water, Fish, Crops,
        ' Beef, Dairy, Pig, Chicken, Egg) by appending a tag for each enabled pathway. Only the
        ' inhalation tag carries the leading underscore: Inhalation, Soil and Fish give
        ' "_InhSoilFish", while Soil alone gives "Soil".
        If xmlPathways(0).Item("PathwaysEnabled").Item("Inhalation").InnerText = "Y" Then
            FlagInh = True
            ScenarioInfo = "_Inh"
        End If
        If xmlPathways(0).Item("PathwaysEnabled").Item("Soil").InnerText = "Y" Then
            FlagSoil = True
            ScenarioInfo = ScenarioInfo & "Soil"
        End If
        If xmlPathways(0).Item("PathwaysEnabled").Item("Dermal").InnerText = "Y" Then
            FlagDermal = True
            ScenarioInfo = ScenarioInfo & "Derm"
        End If
        If xmlPathways(0).Item("PathwaysEnabled").Item("MothersMilk").InnerText = "Y" Then
            FlagMMother = True
            ScenarioInfo = ScenarioInfo & "MMilk"
        End If
        If xmlPathways(0).Item("PathwaysEnabled").Item("Water").InnerText = "Y" Then
            FlagWater = True
            ScenarioInfo = ScenarioInfo & "Water"
        End If
        If xmlPathways(0).Item("PathwaysEnabled").Item("Fish").InnerText = "Y" Then
            FlagFish = True
            ScenarioInfo = ScenarioInfo & "Fish"
        End If
        If xmlPathways(0).Item("PathwaysEnabled").Item("HomegrownCrop").InnerText = "Y" Then
            FlagCrop = True
            ScenarioInfo = ScenarioInfo & "Crops"
        End If
        If xmlPathways(0).Item("PathwaysEnabled").Item("Beef").InnerText = "Y" Then
            FlagBeef = True
            ScenarioInfo = ScenarioInfo & "Beef"
        End If
        If xmlPathways(0).Item("PathwaysEnabled").Item("Dairy").InnerText = "Y" Then
            FlagDairy = True
            ScenarioInfo = ScenarioInfo & "Dairy"
        End If
        If xmlPathways(0).Item("PathwaysEnabled").Item("Pig").InnerText = "Y" Then
            FlagPig = True
            ScenarioInfo = ScenarioInfo & "Pig"
        End If
        If xmlPathways(0).Item("PathwaysEnabled").Item("Chicken").InnerText = "Y" Then
            FlagChicken = True
            ScenarioInfo = ScenarioInfo & "Chicken"
        End If
        If xmlPathways(0).Item("PathwaysEnabled").Item("Egg").InnerText = "Y" Then
            FlagEgg = True
            ScenarioInfo = ScenarioInfo & "Egg"
        End If

        'Valid Enabled Atmospheric Pathways
        sboutlog.AppendLine("**********************************")
        sboutlog.AppendLine("PATHWAYS ENABLED")
        sboutlog.AppendLine("")
        sboutlog.AppendLine("NOTE: Inhalation is always enabled and used for all assessments.  The remaining pathways are only used for cancer and noncancer chronic assessments.")
        sboutlog.AppendLine("")
        sboutlog.AppendLine("Inhalation: " & FlagInh.ToString)
        sboutlog.AppendLine("Soil: " & FlagSoil.ToString)
        sboutlog.AppendLine("Dermal: " & FlagDermal.ToString)
        sboutlog.AppendLine("Mother's milk: " & FlagMMother.ToString)
        sboutlog.AppendLine("Water: " & FlagWater.ToString)
        sboutlog.AppendLine("Fish: " & FlagFish.ToString)
        sboutlog.AppendLine("Homegrown crops: " & FlagCrop.ToString)
        sboutlog.AppendLine("Beef: " & FlagBeef.ToString)
        sboutlog.AppendLine("Dairy: " & FlagDairy.ToString)
        sboutlog.AppendLine("Pig: " & FlagPig.ToString)
        sboutlog.AppendLine("Chicken: " & FlagChicken.ToString)
        sboutlog.AppendLine("Egg: " & FlagEgg.ToString)
        sboutlog.AppendLine("")

        'Set daily breath type
        sboutlog.AppendLine("**********************************")
        sboutlog.AppendLine("INHALATION")
        sboutlog.AppendLine("")
        ' DBRType1 is taken as raw text and echoed to the log as it stands.
        DBRType1 = xmlPathways(0).Item("Inhalation").Item("DBRType").InnerText
        sboutlog.AppendLine("Daily breathing rate: " & DBRType1)
        sboutlog.AppendLine("")

        'Set GLC Adjustment factor
        If xmlPathways(0).Item("Inhalation").Item("UseAdj").InnerText = "Y" Then
            ' Val gives 0 for a non-numeric factor, so a malformed value with UseAdj "Y" yields a
            ' factor of 0 rather than an error; for example, "4.2" gives 4.2. When UseAdj is not
            ' exactly "Y", the factor is fixed at 1. Val always treats "." as the decimal point,
            ' whatever the machine's culture.
            GLCAdjFactor = Val(xmlPathways(0).Item("Inhalation").Item("GLCAdjustmentFactor").InnerText)
        Else
            GLCAdjFactor = 1
        End If

        'Read in worker adjustment factors
        WorkerEF = xmlRiskScenario(0).Item("WorkerExposureFrequency").InnerText
        ' Worker exposure frequency and note are read from element text for every scenario,
        ' including acute ones where they are not logged.
        WorkerNote = xmlRiskScenario(0).Item("WorkerNote").InnerText

        'Print out worker adjustment factors
        sboutlog.AppendLine("**Worker Adjustment Factors**")
        ' The Case list includes "Acute" as well as "NCAcute". Any other Scenario text, including
        ' unrecognised values, writes the worker-factor lines.
        Select Case Scenario
            Case "Acute", "NCAcute"
                sboutlog.AppendLine("NOTE: Worker adjustment factors are not used in acute assessments.")
            Case Else
                ' UseAdj is tested again here rather than through a stored flag; GLCAdjFactor
                ' already reflects the same test.
                If xmlPathways(0).Item("Inhalation").Item("UseAdj").InnerText = "Y" Then
                    sboutlog.AppendLine("NOTE: The worker adjustment factors below are only used for cancer assessments.  However, the GLC adjustment factor is also applied to 8-hr noncancer chronic assessments.")
                    sboutlog.AppendLine("Worker adjustments factors enabled: YES")
                    sboutlog.AppendLine("GLC adjustment factor: " & GLCAdjFactor.ToString)
                    sboutlog.AppendLine("Exposure frequency: " & WorkerEF.ToString)
                Else
                    sboutlog.AppendLine("Worker adjustment factors enabled: NO")
                End If
        End Select
        
        sboutlog.AppendLine("")


        'Set Fraction of time at home modifer is TRUE
        FlagFAH16to70 = False
        ' Both FAH flags are reset and then set only from an exact "Y". They are read for every
        ' scenario, but the file suffix below is built only for Cancer and All.
        FlagFAH3rdTrito16 = False
        If xmlPathways(0).Item("Inhalation").Item("FAH3rdTrito16").InnerText = "Y" Then
            FlagFAH3rdTrito16 = True
        End If
        If xmlPathways(0).Item("Inhalation").Item("FAH16to70").InnerText = "Y" Then
            FlagFAH16to70 = True
        End If

        'Use refined pollutant files for 8-hr noncancer chronic assessment
        If xmlPathways(0).Item("Inhalation").Item("USEPOSTFILE8REL").InnerText = "Y" Then
            ' Only a "Y" changes these two flags, and only to True; any other value leaves them as
            ' they were before the call.
            POSTFILE8 = True
        End If

        If xmlPathways(0).Item("Inhalation").Item("USEPOSTFILECAN").InnerText = "Y" Then
            POSTFILECAN = True
        End If

        'Print out FAH information
        sboutlog.AppendLine("**Fraction at time at home**")
        Select Case Scenario
            Case "Cancer", "All"
                If FlagFAH3rdTrito16 Then
                    sboutlog.AppendLine("3rd Trimester to 16 years: ON")
                Else
                    sboutlog.AppendLine("3rd Trimester to 16 years: OFF")
                End If
                If FlagFAH16to70 Then
                    sboutlog.AppendLine("16 years to 70 years: ON")
                Else
                    sboutlog.AppendLine("16 years to 70 years: OFF")
                End If
                ' With at least one FAH flag on, the suffix names the span covered: 3rd trimester
                ' to 16 alone gives "_FAH3to16", 16 to 70 alone gives "_FAH16to70", and both give
                ' "_FAH3to70". ScenarioFAH was cleared at the top, so this is its whole value.
                If FlagFAH16to70 Or FlagFAH3rdTrito16 Then
                    If FlagFAH3rdTrito16 And FlagFAH16to70 = False Then
                        ScenarioFAH = ScenarioFAH & "_FAH3to16"
                    ElseIf FlagFAH3rdTrito16 = False And FlagFAH16to70 Then
                        ScenarioFAH = ScenarioFAH & "_FAH16to70"
                    Else
                        ScenarioFAH = ScenarioFAH & "_FAH3to70"
                    End If
                End If
            ' No FAH suffix is built for noncancer scenarios, and Scenario text matching neither
            ' case writes nothing in this block.
            Case "NCChronic", "NCChronic8HR", "NCAcute"
                sboutlog.AppendLine("NOTE: Exposure duration (i.e., start age, end age, ED, & FAH) are only adjusted for cancer assessments.")

        End Select
        sboutlog.AppendLine("")
        ' These notes are written for any Scenario once the matching flag is True.
        If POSTFILE8 Then
            sboutlog.AppendLine("Refined daily 8-hour average files were used for the 8-hour noncancer chronic assessment.")
        End If
        If POSTFILECAN Then
            sboutlog.AppendLine("Refined worker average files were used to assess the cancer inhalation pathway.")
        End If

        'Get settings for soil and dermal
        Deposition = Val(xmlPathways(0).Item("Deposition").InnerText)
        ' The soil, water, crop, fish and animal settings below are read on every run, even when
        ' their pathway is disabled; the pathway flags only decide whether they are logged. Each
        ' numeric one uses Val, so text without digits gives 0, but a missing element still throws
        ' at .InnerText.
        SoilMixingRate = Val(xmlPathways(0).Item("SoilMixingRate").InnerText)
        DermalClimate = xmlPathways(0).Item("DermalClimate").InnerText

        'Print out soil and dermal variables
        If FlagSoil Or FlagDermal Then
            sboutlog.AppendLine("**********************************")
            sboutlog.AppendLine("SOIL & DERMAL PATHWAY SETTINGS")
            sboutlog.AppendLine("")
            sboutlog.AppendLine("Deposition rate (m/s): " & Deposition.ToString)
            sboutlog.AppendLine("Soil mixing depth (m): " & SoilMixingRate.ToString)
            sboutlog.AppendLine("Dermal climate: " & DermalClimate)
            sboutlog.AppendLine("")
        End If

        'Get settings for drinking water
        HWaterSA = Val(xmlPathways(0).Item("HumanWater").Item("SurfaceArea").InnerText)
        HWaterVolume = Val(xmlPathways(0).Item("HumanWater").Item("WaterVolume").InnerText)
        HWaterVolYear = Val(xmlPathways(0).Item("HumanWater").Item("VolumeChangesPerYear").InnerText)
        HWaterFraction = Val(xmlPathways(0).Item("HumanWater").Item("FractionFromContamSource").InnerText)

        FlagHWaterHotClimate = False
        ' Only an exact "Y" sets the hot-climate flag, and the flag is never written to the log.
        If xmlPathways(0).Item("HumanWater").Item("RecPhysicallyActiveLivesWorkHotClimates").InnerText = "Y" Then
            FlagHWaterHotClimate = True
        End If

        'Print out water pathway variables
        If FlagWater Then
            sboutlog.AppendLine("**********************************")
            sboutlog.AppendLine("WATER PATHWAY SETTINGS")
            sboutlog.AppendLine("")
            sboutlog.AppendLine("Surface area (m^2): " & HWaterSA.ToString)
            sboutlog.AppendLine("Volume (kg): " & HWaterVolume.ToString)
            sboutlog.AppendLine("Volume changes per year: " & HWaterVolYear.ToString)
            sboutlog.AppendLine("Fraction from contaminated source: " & HWaterFraction.ToString)
            sboutlog.AppendLine("")
        End If

        'Get settings for Homegrown Crops
        HHomegrownCrop = xmlPathways(0).Item("Homegrown").Item("HouseholdType").InnerText
        ' HHomegrownCrop stays text, while the four crop fractions are parsed with Val.
        HLeafy = Val(xmlPathways(0).Item("Homegrown").Item("Leafy").InnerText)
        HExposed = Val(xmlPathways(0).Item("Homegrown").Item("Exposed").InnerText)
        HProtected = Val(xmlPathways(0).Item("Homegrown").Item("Protected").InnerText)
        HRoot = Val(xmlPathways(0).Item("Homegrown").Item("Root").InnerText)

        'Print out homegrown crop pathway variables
        If FlagCrop Then
            sboutlog.AppendLine("**********************************")
            sboutlog.AppendLine("HOMEGROWN CROP PATHWAY SETTINGS")
            sboutlog.AppendLine("")
            sboutlog.AppendLine("Household type: " & HHomegrownCrop)
            sboutlog.AppendLine("Fraction leafy: " & HLeafy.ToString)
            sboutlog.AppendLine("Fraction exposed: " & HExposed.ToString)
            sboutlog.AppendLine("Fraction protected: " & HProtected.ToString)
            sboutlog.AppendLine("Fraction root: " & HRoot.ToString)
            sboutlog.AppendLine("")
        End If

        'Get settings for Fishing
        FWaterSA = Val(xmlPathways(0).Item("Fish").Item("SurfaceArea").InnerText)
        FWaterVolume = Val(xmlPathways(0).Item("Fish").Item("WaterVolume").InnerText)
        FWaterVolYear = Val(xmlPathways(0).Item("Fish").Item("VolumeChangesPerYear").InnerText)
        FWaterFraction = Val(xmlPathways(0).Item("Fish").Item("FractionFromContamSource").InnerText)

        'Print out fish pathway variables
        If FlagFish Then
            sboutlog.AppendLine("**********************************")
            sboutlog.AppendLine("FISH PATHWAY SETTINGS")
            sboutlog.AppendLine("")
            sboutlog.AppendLine("Surface area (m^2): " & FWaterSA.ToString)
            sboutlog.AppendLine("Volume (kg): " & FWaterVolume.ToString)
            sboutlog.AppendLine("Volume changes per year: " & FWaterVolYear.ToString)
            sboutlog.AppendLine("Fraction from contaminated source: " & FWaterFraction.ToString)
            sboutlog.AppendLine("")
        End If

        'Get settings for animal fractions
        HAnimalBD = Val(xmlPathways(0).Item("AnimalFractions").Item("HouseholdTypeBD").InnerText)
        ' The animal fractions, including both household types, are parsed, but none of them is
        ' written to the log in this method.
        HAnimalPCE = Val(xmlPathways(0).Item("AnimalFractions").Item("HouseholdTypePCE").InnerText)
        HBeef = Val(xmlPathways(0).Item("AnimalFractions").Item("Beef").InnerText)
        HPork = Val(xmlPathways(0).Item("AnimalFractions").Item("Pork").InnerText)
        HPoultry = Val(xmlPathways(0).Item("AnimalFractions").Item("Poultry").InnerText)
        HEggs = Val(xmlPathways(0).Item("AnimalFractions").Item("Eggs").InnerText)
        HDairy = Val(xmlPathways(0).Item("AnimalFractions").Item("Dairy").InnerText)

        'Get settings for Beef and Dairy
        BDWaterSA = Val(xmlPathways(0).Item("BeefDairyWater").Item("SurfaceArea").InnerText)
        BDWaterVolume = Val(xmlPathways(0).Item("BeefDairyWater").Item("WaterVolume").InnerText)
        BDWaterVolYear = Val(xmlPathways(0).Item("BeefDairyWater").Item("VolumeChangesPerYear").InnerText)
        BWaterFraction = Val(xmlPathways(0).Item("BeefDairyWater").Item("FractionFromContamSourceBeef").InnerText)
        DWaterFraction = Val(xmlPathways(0).Item("BeefDairyWater").Item("FractionFromContamSourceDairy").InnerText)
        ' The grazing fractions sit directly under Pathways, not under BeefDairyWater like the
        ' water fractions above.
        BGrazingFraction = Val(xmlPathways(0).Item("BeefFractionFromGrazing").InnerText)
        DGrazingFraction = Val(xmlPathways(0).Item("DairyFractionFromGrazing").InnerText)

        'Print out beef and dairy variables
        If FlagBeef Or FlagDairy Then
            ' Both the beef and dairy lines are written when either pathway is on.
            sboutlog.AppendLine("**********************************")
            sboutlog.AppendLine("BEEF & DAIRY PATHWAY SETTINGS")
            sboutlog.AppendLine("")
            sboutlog.AppendLine("Surface area (m^2): " & BDWaterSA.ToString)
            sboutlog.AppendLine("Volume (kg): " & BDWaterVolume.ToString)
            sboutlog.AppendLine("Volume changes per year: " & BDWaterVolYear.ToString)
            sboutlog.AppendLine("")
            sboutlog.AppendLine("Beef")
            sboutlog.AppendLine("Fraction consumed from contaminated water source: " & BWaterFraction.ToString)
            sboutlog.AppendLine("Fraction consumed of contaminated grazing: " & BGrazingFraction.ToString)
            sboutlog.AppendLine("")
            sboutlog.AppendLine("Dairy")
            sboutlog.AppendLine("Fraction consumed from contaminated water source: " & DWaterFraction.ToString)
            sboutlog.AppendLine("Fraction consumed of contaminated grazing: " & DGrazingFraction.ToString)
            sboutlog.AppendLine("")
        End If

        'Get settings for Pig, Chicken, Eggs
        PCWaterSA = Val(xmlPathways(0).Item("PigChickenEggsWater").Item("SurfaceArea").InnerText)
        PCWaterVolume = Val(xmlPathways(0).Item("PigChickenEggsWater").Item("WaterVolume").InnerText)
        PCWaterVolYear = Val(xmlPathways(0).Item("PigChickenEggsWater").Item("VolumeChangesPerYear").InnerText)
        ' The Pig, Chicken and Egg elements each supply the same six fractions.
        ' FractionEatenOffGround and FractionFeedOnsiteContaminated are read but left out of the
        ' log block below.
        PWaterFraction = Val(xmlPathways(0).Item("PigChickenEggsWater").Item("FractionFromContamSourcePig").InnerText)
        CWaterFraction = Val(xmlPathways(0).Item("PigChickenEggsWater").Item("FractionFromContamSourceChicken").InnerText)
        EWaterFraction = Val(xmlPathways(0).Item("PigChickenEggsWater").Item("FractionFromContamSourceEggs").InnerText)
        PFGround = Val(xmlPathways(0).Item("Pig").Item("FractionEatenOffGround").InnerText)
        PFOnsiteFeed = Val(xmlPathways(0).Item("Pig").Item("FractionFeedOnsiteContaminated").InnerText)
        PFLeafy = Val(xmlPathways(0).Item("Pig").Item("Leafy").InnerText)
        PFExposed = Val(xmlPathways(0).Item("Pig").Item("Exposed").InnerText)
        PFProtected = Val(xmlPathways(0).Item("Pig").Item("Protected").InnerText)
        PFRoot = Val(xmlPathways(0).Item("Pig").Item("Root").InnerText)
        CFGround = Val(xmlPathways(0).Item("Chicken").Item("FractionEatenOffGround").InnerText)
        CFOnsiteFeed = Val(xmlPathways(0).Item("Chicken").Item("FractionFeedOnsiteContaminated").InnerText)
        CFLeafy = Val(xmlPathways(0).Item("Chicken").Item("Leafy").InnerText)
        CFExposed = Val(xmlPathways(0).Item("Chicken").Item("Exposed").InnerText)
        CFProtected = Val(xmlPathways(0).Item("Chicken").Item("Protected").InnerText)
        CFRoot = Val(xmlPathways(0).Item("Chicken").Item("Root").InnerText)
        EFGround = Val(xmlPathways(0).Item("Egg").Item("FractionEatenOffGround").InnerText)
        EFOnsiteFeed = Val(xmlPathways(0).Item("Egg").Item("FractionFeedOnsiteContaminated").InnerText)
        EFLeafy = Val(xmlPathways(0).Item("Egg").Item("Leafy").InnerText)
        EFExposed = Val(xmlPathways(0).Item("Egg").Item("Exposed").InnerText)
        EFProtected = Val(xmlPathways(0).Item("Egg").Item("Protected").InnerText)
        EFRoot = Val(xmlPathways(0).Item("Egg").Item("Root").InnerText)

        'Print out Pig,Chicken,and Egg variables
        If FlagPig Or FlagChicken Or FlagEgg Then
            ' One block covers all three animals whenever any of them is enabled, so disabled ones
            ' are listed too.
            sboutlog.AppendLine("**********************************")
            sboutlog.AppendLine("PIG, CHICKEN, & EGG PATHWAY SETTINGS")
            sboutlog.AppendLine("")
            sboutlog.AppendLine("Surface area (m^2): " & PCWaterSA.ToString)
            sboutlog.AppendLine("Volume (kg): " & PCWaterVolume.ToString)
            sboutlog.AppendLine("Volume changes per year: " & PCWaterVolYear.ToString)
            sboutlog.AppendLine("")
            sboutlog.AppendLine("Pig")
            sboutlog.AppendLine("Fraction consumed from contaminated water source: " & PWaterFraction.ToString)
            sboutlog.AppendLine("Fraction consumed of contaminated leafy crop: " & PFLeafy.ToString)
            sboutlog.AppendLine("Fraction consumed of contaminated exposed crop: " & PFExposed.ToString)
            sboutlog.AppendLine("Fraction consumed of contaminated protected crop: " & PFProtected.ToString)
            sboutlog.AppendLine("Fraction consumed of contaminated root crop: " & PFRoot.ToString)
            sboutlog.AppendLine("")
            sboutlog.AppendLine("Chicken")
            sboutlog.AppendLine("Fraction consumed from contaminated water source: " & CWaterFraction.ToString)
            sboutlog.AppendLine("Fraction consumed of contaminated leafy crop: " & CFLeafy.ToString)
            sboutlog.AppendLine("Fraction consumed of contaminated exposed crop: " & CFExposed.ToString)
            sboutlog.AppendLine("Fraction consumed of contaminated protected crop: " & CFProtected.ToString)
            sboutlog.AppendLine("Fraction consumed of contaminated root crop: " & CFRoot.ToString)
            sboutlog.AppendLine("")
            sboutlog.AppendLine("Egg")
            sboutlog.AppendLine("Fraction consumed from contaminated water source: " & EWaterFraction.ToString)
            sboutlog.AppendLine("Fraction consumed of contaminated leafy crop: " & EFLeafy.ToString)
            sboutlog.AppendLine("Fraction consumed of contaminated exposed crop: " & EFExposed.ToString)
            sboutlog.AppendLine("Fraction consumed of contaminated protected crop: " & EFProtected.ToString)
            sboutlog.AppendLine("Fraction consumed of contaminated root crop: " & EFRoot.ToString)
            sboutlog.AppendLine("")
        End If

        'Print out tier 2 variables
        If FlagTier2 Then
            ' FlagTier2 comes from RiskScenario/Tier2On, while the WhatWasChanged text logged here
            ' comes from the separate Tier2 element.
            sboutlog.AppendLine("**********************************")
            sboutlog.AppendLine("TIER 2 SETTINGS")
            sboutlog.AppendLine("")
            sboutlog.AppendLine("Tier2 adjustments were used in this assessment.  Please see the input file for details.")
            sboutlog.AppendLine("Tier2 - What was changed: " & Tier2WWC)
        Else
            ' The disabled branch also closes the section with a separator line, which the enabled
            ' branch does not write.
            sboutlog.AppendLine("**********************************")
            sboutlog.AppendLine("TIER 2 SETTINGS")
            sboutlog.AppendLine("Tier2 not used.")
            sboutlog.AppendLine("")
            sboutlog.AppendLine("**********************************")
            sboutlog.AppendLine("")
        End If

        'Calculate total numbers and run calculations
        If AMode Then

            ' In AERMOD mode the receptor total is computed once, before any calculation routine
            ' runs.
            TotalRec = GetTotalNoReceptor()

            'Run Calculations
            Select Case Scenario

                ' Scenario is matched exactly and case-sensitively. "All" runs cancer, chronic and
                ' acute in that order but not the 8-hour chronic calculation, and an unrecognised
                ' value runs nothing.
                Case "Cancer"
                    outlog = "Calculating cancer risk"
                    sboutlog.AppendLine(outlog)
                    Console.WriteLine("Calculating Cancer Risk... Please wait")
                    CancerCalculateRiskAERMOD()
                Case "NCChronic"
                    outlog = "Calculating chronic risk"
                    sboutlog.AppendLine(outlog)
                    Console.WriteLine("Calculating Chronic Risk... Please wait")
                    NCChronicCalculateRiskAERMOD()
                Case "NCChronic8HR"
                    outlog = "Calculating chronic 8hr risk"
                    sboutlog.AppendLine(outlog)
                    Console.WriteLine("Calculating Chronic 8Hr Risk... Please wait")
                    NCChronic8HrCalculateRiskAERMOD()

                Case "NCAcute"
                    outlog = "Calculating acute risk"
                    sboutlog.AppendLine(outlog)
                    Console.WriteLine("Calculating Acute Risk... Please wait")
                    NCAcuteCalculateRiskAERMOD()

                Case "All"
                    outlog = "Calculating cancer risk"
                    sboutlog.AppendLine(outlog)
                    Console.WriteLine("Calculating Cancer Risk... Please wait")
                    CancerCalculateRiskAERMOD()
                    outlog = "Calculating chronic risk"
                    sboutlog.AppendLine(outlog)
                    Console.WriteLine("Calculating Chronic Risk... Please wait")
                    NCChronicCalculateRiskAERMOD()
                    outlog = "Calculating acute risk"
                    sboutlog.AppendLine(outlog)
                    Console.WriteLine("Calculating Acute Risk... Please wait")
                    NCAcuteCalculateRiskAERMOD()

            End Select
        Else

            'Run Calculations
            Select Case Scenario

                ' The non-AERMOD routines follow the same Scenario mapping without computing a
                ' receptor total, so TotalRec is left untouched on this path.
                Case "Cancer"
                    outlog = "Calculating cancer risk"
                    sboutlog.AppendLine(outlog)
                    Console.WriteLine("Calculating Cancer Risk... Please wait")
                    CancerCalculateRisk()
                Case "NCChronic"
                    outlog = "Calculating chronic risk"
                    sboutlog.AppendLine(outlog)
                    Console.WriteLine("Calculating Chronic Risk... Please wait")
                    NCChronicCalculateRisk()
                Case "NCChronic8HR"
                    outlog = "Calculating chronic 8hr risk"
                    sboutlog.AppendLine(outlog)
                    Console.WriteLine("Calculating Chronic 8Hr Risk... Please wait")
                    NCChronic8HrCalculateRisk()

                Case "NCAcute"
                    outlog = "Calculating acute risk"
                    sboutlog.AppendLine(outlog)
                    Console.WriteLine("Calculating Acute Risk... Please wait")
                    NCAcuteCalculateRisk()

                Case "All"
                    outlog = "Calculating cancer risk"
                    sboutlog.AppendLine(outlog)
                    Console.WriteLine("Calculating Cancer Risk... Please wait")
                    CancerCalculateRisk()
                    outlog = "Calculating chronic risk"
                    sboutlog.AppendLine(outlog)
                    Console.WriteLine("Calculating Chronic Risk... Please wait")
                    NCChronicCalculateRisk()
                    outlog = "Calculating acute risk"
                    sboutlog.AppendLine(outlog)
                    Console.WriteLine("Calculating Acute Risk... Please wait")
                    NCAcuteCalculateRisk()

            End Select
        End If
        
        ' This prints whenever the method reaches its end, even if Scenario selected no
        ' calculation. The Exit Sub paths after a CSV read failure never reach it.
        Console.WriteLine("All Risk Calculated")

    End Sub


End Module
