''' <summary>
''' One run of the built HRACalc.exe in a folder of its own: the test fills in the input XML, the
''' pollutant list and the dispersion results, runs the program as its users do and reads back the
''' files it wrote.
''' </summary>
Public Class HraRun
    ''' <summary>
    ''' Column indices into a pollutant line as Pollutant builds it. The tests expect standard mode
    ''' to multiply each GLC by the Scale column (0.08 x 0.5 gives INH_CONC 0.04). In AERMOD mode
    ''' they expect plot values to be used unscaled.
    ''' </summary>
    Public Const InhCpf = 3, OralCpf = 4, AcuteRel = 5, InhRel = 6, OralRel = 7, Rel8 = 79, Scale = 77
    ''' <summary>
    ''' First columns of the four organ flag blocks. A flag column is the base plus an organ offset
    ''' from the next line, so InhFlag + BLOOD = 34. Each block spans 14 columns, so all four lie
    ''' inside the ranges Pollutant fills with "False".
    ''' </summary>
    Public Const AcuteFlag = 9, InhFlag = 23, OralFlag = 37, Flag8 = 80
    ''' <summary>
    ''' Organ offsets match positions in the Organs list of NonCancerTests, from 0 for CV to 13 for
    ''' GENERAL.
    ''' </summary>
    Public Const IMMUN = 2, KIDNEY = 3, RESP = 6, EYE = 8, BONE = 9, BLOOD = 11

    ''' <summary>Uptake, transfer, half-life, GRAF, fish, dermal and mother's milk columns of a multipathway pollutant.</summary>
    Public Shared ReadOnly Media As Object() = {65, 0.01, 66, 0.005, 67, 0.002, 68, 0.004, 69, 0.001, 70, 0.02, 71, 0.01,
        72, 0.0005, 73, 0.0003, 74, 36500, 75, 1, 76, 50, 78, 0.01, 94, 0.1, 95, 0.2}

    ''' <summary>
    ''' A GUID without dashes gives each run its own folder under the temp path, so parallel tests
    ''' do not share files; nothing here deletes the folder.
    ''' </summary>
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "hra" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' An instance field, so every HraRun starts from these defaults and Set edits them in place.
    ''' The GLCList, PollutantList and Output names match the files Run writes and the out folder
    ''' the constructor creates.
    ''' </summary>
    Public ReadOnly Input As XElement =
        <HRAInput>
            <HRAVERSION>17023</HRAVERSION><Title>T</Title><AERMODMode>Y</AERMODMode><Append>N</Append>
            <ReceptorIndex>NA</ReceptorIndex><SourceName>NA</SourceName><PathwayRecConc>NA</PathwayRecConc>
            <GLCList>glc.csv</GLCList><PollutantList>pollutants.csv</PollutantList><PollutantNum>0</PollutantNum><Output>out</Output>
            <RiskScenario>
                <ReceptorType>Resident</ReceptorType><Scenario>Cancer</Scenario><IntakeRatePercentile>HighEnd</IntakeRatePercentile>
                <Tier2On>N</Tier2On><StartAge>0</StartAge><ExposureDuration>30</ExposureDuration>
                <WorkerExposureFrequency>250</WorkerExposureFrequency><WorkerNote>NA</WorkerNote>
            </RiskScenario>
            <Pathways>
                <PathwaysEnabled>
                    <Inhalation>Y</Inhalation><Soil>N</Soil><Dermal>N</Dermal><MothersMilk>N</MothersMilk><Water>N</Water><Fish>N</Fish>
                    <HomegrownCrop>N</HomegrownCrop><Beef>N</Beef><Dairy>N</Dairy><Pig>N</Pig><Chicken>N</Chicken><Egg>N</Egg>
                </PathwaysEnabled>
                <Inhalation>
                    <DBRType>LongTerm24HR</DBRType><UseAdj>N</UseAdj><GLCAdjustmentFactor>1</GLCAdjustmentFactor>
                    <FAH3rdTrito16>N</FAH3rdTrito16><FAH16to70>N</FAH16to70><USEPOSTFILE8REL>N</USEPOSTFILE8REL><USEPOSTFILECAN>N</USEPOSTFILECAN>
                </Inhalation>
                <Deposition>0.02</Deposition><SoilMixingRate>0.01</SoilMixingRate><DermalClimate>Mixed</DermalClimate>
                <BeefFractionFromGrazing>1</BeefFractionFromGrazing><DairyFractionFromGrazing>1</DairyFractionFromGrazing>
                <HumanWater><SurfaceArea>100000</SurfaceArea><WaterVolume>1E+9</WaterVolume><VolumeChangesPerYear>1</VolumeChangesPerYear>
                    <FractionFromContamSource>1</FractionFromContamSource><RecPhysicallyActiveLivesWorkHotClimates>N</RecPhysicallyActiveLivesWorkHotClimates></HumanWater>
                <Homegrown><HouseholdType>HouseholdsThatGarden</HouseholdType><Leafy>0.137</Leafy><Exposed>0.137</Exposed><Protected>0.137</Protected><Root>0.137</Root></Homegrown>
                <Fish><SurfaceArea>100000</SurfaceArea><WaterVolume>1E+9</WaterVolume><VolumeChangesPerYear>1</VolumeChangesPerYear><FractionFromContamSource>1</FractionFromContamSource></Fish>
                <AnimalFractions><HouseholdTypeBD>HouseholdsThatRaiseAnimals</HouseholdTypeBD><HouseholdTypePCE>HouseholdsThatRaiseAnimals</HouseholdTypePCE>
                    <Beef>0.1</Beef><Pork>0.1</Pork><Poultry>0.15</Poultry><Eggs>0.15</Eggs><Dairy>0.1</Dairy></AnimalFractions>
                <BeefDairyWater><SurfaceArea>100000</SurfaceArea><WaterVolume>1E+9</WaterVolume><VolumeChangesPerYear>1</VolumeChangesPerYear>
                    <FractionFromContamSourceBeef>1</FractionFromContamSourceBeef><FractionFromContamSourceDairy>1</FractionFromContamSourceDairy></BeefDairyWater>
                <PigChickenEggsWater><SurfaceArea>100000</SurfaceArea><WaterVolume>1E+9</WaterVolume><VolumeChangesPerYear>1</VolumeChangesPerYear>
                    <FractionFromContamSourcePig>1</FractionFromContamSourcePig><FractionFromContamSourceChicken>1</FractionFromContamSourceChicken>
                    <FractionFromContamSourceEggs>1</FractionFromContamSourceEggs></PigChickenEggsWater>
                <Pig><FractionEatenOffGround>0.05</FractionEatenOffGround><FractionFeedOnsiteContaminated>1</FractionFeedOnsiteContaminated>
                    <Leafy>0.25</Leafy><Exposed>0.25</Exposed><Protected>0.25</Protected><Root>0.25</Root></Pig>
                <Chicken><FractionEatenOffGround>0.05</FractionEatenOffGround><FractionFeedOnsiteContaminated>1</FractionFeedOnsiteContaminated>
                    <Leafy>0.25</Leafy><Exposed>0.25</Exposed><Protected>0.25</Protected><Root>0.25</Root></Chicken>
                <Egg><FractionEatenOffGround>0.05</FractionEatenOffGround><FractionFeedOnsiteContaminated>1</FractionFeedOnsiteContaminated>
                    <Leafy>0.25</Leafy><Exposed>0.25</Exposed><Protected>0.25</Protected><Root>0.25</Root></Egg>
            </Pathways>
            <Tier2>
                <WhatWasChanged>NA</WhatWasChanged><EFOn>N</EFOn><EF>350</EF><CropIROn>N</CropIROn><BDIROn>N</BDIROn><PCEIROn>N</PCEIROn>
                <Inhalation><IROn>N</IROn><HighEnd>0,0,0,0,0,0</HighEnd><Mean>0,0,0,0,0,0</Mean><FAHOn>N</FAHOn><FAH>1,1,1,1,1,1</FAH></Inhalation>
            </Tier2>
        </HRAInput>
    ''' <summary>
    ''' Everything the program wrote to standard output during the last Run.
    ''' </summary>
    Public Console As String
    Public ExitCode As Integer
    ''' <summary>
    ''' Pollutant lines in the order added. Their count goes into PollutantNum and numbers the plot
    ''' files.
    ''' </summary>
    Private ReadOnly Pollutants As New List(Of String)
    ''' <summary>
    ''' One GLC line per pollutant, kept in step with Pollutants.
    ''' </summary>
    Private ReadOnly Glcs As New List(Of String)

    ''' <summary>
    ''' settings are applied after the defaults and after AERMODMode, so a pair naming AERMODMode
    ''' would override the aermod flag.
    ''' </summary>
    Public Sub New(aermod As Boolean, ParamArray settings() As String)
        ' Creating out also creates Folder, which becomes the program's working directory.
        Directory.CreateDirectory(Path.Combine(Folder, "out"))
        ' Adds one Tier2 block per named pathway or crop, with its switches off and six-entry
        ' intake lists. RuleTests later switches these on and corrupts the HighEnd lists.
        For Each name In {"Soil", "Dermal", "Water", "Fish", "MothersMilk", "Exposed", "Leafy", "Root", "Protected", "Beef", "Dairy", "Pig", "Chicken", "Egg"}
            Input.Element("Tier2").Add(New XElement(name, New XElement("IROn", "N"), New XElement("TfOn", "N"), New XElement("Tf", "25550"),
                                                    New XElement("HighEnd", "1,1,1,1,1,1"), New XElement("Mean", "1,1,1,1,1,1")))
        Next
        [Set]("AERMODMode", If(aermod, "Y", "N"))
        [Set](settings)
    End Sub

    ''' <summary>Pairs of an element path and its text; the path starts at the first element of its first name.</summary>
    Public Function [Set](ParamArray settings() As String) As HraRun
        ' Even entries are paths and odd entries are values; an odd count makes settings(i + 1)
        ' throw.
        For i = 0 To settings.Length - 1 Step 2
            Dim names = settings(i).Split("/"c)
            ' The first name is looked up anywhere, root included, and the first match in document
            ' order wins. So "Inhalation" alone hits PathwaysEnabled/Inhalation, while
            ' "Pathways/Inhalation/UseAdj" reaches the inhalation settings. An unknown first name
            ' throws from First. An unknown later name leaves e as Nothing, and the assignment
            ' throws.
            Dim e = Input.DescendantsAndSelf(names(0)).First()
            For Each name In names.Skip(1)
                e = e.Element(name)
            Next
            ' Replaces the element's content with this text.
            e.Value = settings(i + 1)
        Next
        ' Returning Me lets construction, Add, Set and Run chain.
        Return Me
    End Function

    ''' <summary>A pollutant list line: pairs of a column and its value, all other fields 0 or False.</summary>
    Public Shared Function Pollutant(id As Integer, ParamArray cells() As Object) As String
        ' Builds 97 fields. Columns 9 to 50 and 80 to 93, the organ flag blocks, default to
        ' "False"; all others default to "0".
        Dim f = Enumerable.Range(0, 97).Select(Function(c) If((c >= 9 And c <= 50) Or (c >= 80 And c <= 93), "False", "0")).ToArray()
        ' Column 0 holds the id and column 1 holds "P" plus the id; later cells can overwrite
        ' both.
        f(0) = id.ToString() : f(1) = "P" & id
        For i = 0 To cells.Length - 1 Step 2
            ' Invariant culture writes 0.01 with a dot and True as "True". Values are not quoted,
            ' so none may contain a comma.
            f(CInt(cells(i))) = Convert.ToString(cells(i + 1), Globalization.CultureInfo.InvariantCulture)
        Next
        Return String.Join(",", f)
    End Function

    ''' <summary>AERMOD mode: a pollutant with its period, one-hour, 8-hour and worker-average plot files.</summary>
    Public Function Add(line As String, period As Double(), Optional hour1 As Double() = Nothing,
                        Optional hour8 As Double() = Nothing, Optional worker As Double() = Nothing) As HraRun
        Pollutants.Add(line)
        ' 1-based position of this pollutant. Example: k = 2 gives p2per.plt, p21hr.plt, p28hr.plt
        ' and p2wrk.plt.
        Dim k = Pollutants.Count
        Dim names = {"per", "1hr", "8hr", "wrk"}.Select(Function(n) $"p{k}{n}.plt").ToArray()
        ' Missing files reuse the period values, so Add(line, {1.5, 0.6}) writes 1.5 and 0.6 into
        ' all four files.
        Dim concs = {period, If(hour1, period), If(hour8, period), If(worker, period)}
        For i = 0 To 3
            ' Two header lines starting with "*" come before the data rows.
            Dim lines = New List(Of String) From {"* plot file", "*  X  Y  CONC"}
            ' One row per array entry, so the array length sets how many receptors the file holds.
            For r = 0 To concs(i).Length - 1
                ' Row r lies at X = 1000 x (r + 1) and Y = 2000, with the concentration third,
                ' followed by fixed fields. {3} prints 0.0 three times and {6:D8} prints 1 as
                ' 00000001. Example: r = 1 gives G2 and NET2.
                lines.Add(String.Format(Globalization.CultureInfo.InvariantCulture, " {0,13:F5} {1,13:F5} {2,13:F5} {3,8:F2} {3,8:F2} {3,8:F2}  {4,-6}  {5,-8}  {6:D8}  {7,-8}",
                                        1000.0 * (r + 1), 2000.0, concs(i)(r), 0.0, "PERIOD", "G" & (r + 1), 1, "NET" & (r + 1)))
            Next
            ' Plot files sit in Folder itself, so the bare names in the GLC line resolve against
            ' the working directory.
            File.WriteAllLines(Path.Combine(Folder, names(i)), lines)
        Next
        ' The GLC line names the four files in per, 1hr, 8hr, wrk order and ends with NA.
        Glcs.Add(String.Join(",", names) & ",NA")
        Return Me
    End Function

    ''' <summary>Standard mode: one GLC line with the pollutant line it pairs with.</summary>
    Public Function AddLine(line As String, longTerm As Double, hour1 As Double, Optional pasture As Double = 0,
                            Optional fish As Double = 0, Optional water As Double = 0) As HraRun
        Pollutants.Add(line)
        ' Fields are the 1-based sequence number, G1, G2, the pollutant id from the line's first
        ' field, P, then the long-term, one-hour, pasture, fish and water values. Example: a
        ' second call AddLine(Chronic(1), 0.08, 9) writes 2,G1,G2,2,P,0.08,9,0,0,0.
        Glcs.Add(String.Join(",", {CObj(Glcs.Count + 1), "G1", "G2", line.Split(","c)(0), "P", longTerm, hour1, pasture, fish, water}.
                 Select(Function(v) Convert.ToString(v, Globalization.CultureInfo.InvariantCulture))))
        Return Me
    End Function

    ''' <summary>
    ''' arguments follows the exe path on the command line; "" starts the program with no input file
    ''' named.
    ''' </summary>
    Public Function Run(Optional arguments As String = "input.xml") As HraRun
        ' Refreshed on every Run, so pollutants added after construction are counted.
        [Set]("PollutantNum", Pollutants.Count.ToString())
        ' Two header rows of 97 "H" cells come before the pollutant lines.
        File.WriteAllLines(Path.Combine(Folder, "pollutants.csv"), Enumerable.Repeat(String.Join(",", Enumerable.Repeat("H", 97)), 2).Concat(Pollutants))
        File.WriteAllLines(Path.Combine(Folder, "glc.csv"), Glcs)
        ' All three files are rewritten on each Run, so a rerun after Set reads the changed
        ' settings.
        Input.Save(Path.Combine(Folder, "input.xml"))
        ' Runs HRACalc.exe from the test output folder under mono. The path is quoted in case it
        ' holds spaces, and Folder is the working directory so relative names resolve there.
        Dim start As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "HRACalc.exe") & """ " & arguments) With {
            .WorkingDirectory = Folder, .UseShellExecute = False, .RedirectStandardOutput = True}
        ' Lets Mono match file paths regardless of letter case and separator.
        start.EnvironmentVariables("MONO_IOMAP") = "all"
        Using p = Process.Start(start)
            ' Standard output is read to the end before waiting, because waiting first could block
            ' once the pipe buffer fills.
            Console = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            ExitCode = p.ExitCode
        End Using
        Return Me
    End Function

    ''' <summary>
    ''' Reads TOutput.txt in the out folder; ReadAllText throws if the program never wrote it.
    ''' </summary>
    Public Function Log() As String
        Return File.ReadAllText(Path.Combine(Folder, "out", "TOutput.txt"))
    End Function

    ''' <summary>The rows of an output table, by column name, after its title and header lines.</summary>
    Public Function Rows(name As String) As List(Of Dictionary(Of String, String))
        ' Every line starting with "*" is dropped, so the first remaining line is the header.
        Dim lines = File.ReadAllLines(Path.Combine(Folder, "out", name)).Where(Function(l) Not l.StartsWith("*")).ToList()
        Dim header = lines(0).Split(","c)
        ' Zip stops at the shorter list, so a short row loses its trailing columns instead of
        ' throwing. Surrounding quotes are trimmed from values only. A repeated header name makes
        ' ToDictionary throw.
        Return lines.Skip(1).Select(Function(l) header.Zip(l.Split(","c), Function(h, v) New KeyValuePair(Of String, String)(h, v.Trim(""""c))).
                                        ToDictionary(Function(p) p.Key, Function(p) p.Value)).ToList()
    End Function

    Public Shared Function Num(row As Dictionary(Of String, String), column As String) As Double
        ' Throws on a missing column or on non-numeric text.
        Return Double.Parse(row(column), Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>The tables print four decimals in scientific form.</summary>
    Public Shared Sub Near(expected As Double, actual As Double)
        ' Relative tolerance of 0.05%: expected 0.5 accepts 0.49975 to 0.50025. Four printed
        ' decimals in scientific form err by at most 0.005% of the value, well inside this. With
        ' expected 0, only an exact 0 passes.
        Assert.True(Math.Abs(expected - actual) <= 0.0005 * Math.Abs(expected), $"expected {expected:G6}, got {actual:G6}")
    End Sub
End Class
