''' <summary>The rules the cancer jobs rest on, each checked on the inhalation risk of one pollutant at one receptor.</summary>
Public Class RuleTests
    ''' <summary>
    ''' One pollutant with inhalation CPF 2 at one receptor. The worker-average file holds three
    ''' times the period value, so the result shows which file was read. Returns INH_RISK from the
    ''' first cancer row.
    ''' </summary>
    Private Shared Function InhalationRisk(conc As Double, ParamArray settings() As String) As Double
        Dim run = New HraRun(True, settings).Add(HraRun.Pollutant(1, HraRun.InhCpf, 2), {conc}, worker:={conc * 3}).Run()
        Return HraRun.Num(run.Rows("TCancerRisk.csv")(0), "INH_RISK")
    End Function

    <Fact>
    Public Sub StartAgeAndExposureDurationSplitIntoAgeBins()
        ' Log labels, in the order the expected arrays below use.
        Dim bins = {"3rd Trimester Bin: ", "0<2 Years Bin: ", "2<9 Years Bin: ", "2<16 Years Bin: ", "16<30 Years Bin: ", "16 to 70 Years Bin: "}
        ' The key is the start age and the exposure duration; the value is the years expected in
        ' each bin. Example: starting at 25 for 14 years expects 5 in 16<30 and 9 in 16 to 70.
        Dim cases = New Dictionary(Of String, Double()) From {
            {"-0.25,30", {0.25, 2, 0, 14, 14, 0}}, {"0,70", {0, 2, 0, 14, 0, 54}}, {"5,6", {0, 0, 4, 2, 0, 0}}, {"25,14", {0, 0, 0, 0, 5, 9}},
            {"25,10", {0, 0, 0, 0, 5, 5}}}
        For Each c In cases
            Dim input = c.Key.Split(","c)
            Dim log = New HraRun(True, "RiskScenario/StartAge", input(0), "RiskScenario/ExposureDuration", input(1)).
                Add(HraRun.Pollutant(1, HraRun.InhCpf, 1), {1.0}).Run().Log()
            For i = 0 To 5
                ' The trailing newline stops a short value such as 0 from matching the start of
                ' 0.25.
                Assert.Contains(bins(i) & c.Value(i).ToString(Globalization.CultureInfo.InvariantCulture) & Environment.NewLine, log)
            Next
        Next
    End Sub

    <Fact>
    Public Sub WorkerTakes250DaysOrTheWorkerAdjustmentAndTheWorkerAverageFile()
        ' Shared by both checks below. Without USEPOSTFILECAN the first check reads the period
        ' value 0.5 and the default 250 days.
        Dim worker = {"RiskScenario/ReceptorType", "Worker", "RiskScenario/StartAge", "16", "RiskScenario/ExposureDuration", "25",
                      "Pathways/Inhalation/DBRType", "Moderate8HR"}
        ' High-end moderate 8-hour rate for 16 to 70 years, 25 years in that bin.
        HraRun.Near(0.5 * 2 * (250 / 365) * 0.000001 / 70 * 230 * 25, InhalationRisk(0.5, worker))
        Dim adjusted = worker.Concat({"Pathways/Inhalation/UseAdj", "Y", "Pathways/Inhalation/GLCAdjustmentFactor", "4.2",
                                      "RiskScenario/WorkerExposureFrequency", "245", "USEPOSTFILECAN", "Y"}).ToArray()
        ' 1.5 is the worker-average value, three times 0.5. It is multiplied by the adjustment 4.2
        ' and taken over 245 of 365 days.
        HraRun.Near(1.5 * 4.2 * 2 * (245 / 365) * 0.000001 / 70 * 230 * 25, InhalationRisk(0.5, adjusted))
    End Sub

    <Fact>
    Public Sub MeanTakesTheMeanBreathingRates()
        ' Default start age 0 for 30 years: 2 years weighted 10, 14 weighted 3 and 14 weighted 1,
        ' over 350 of 365 days.
        HraRun.Near(0.5 * 2 * (350 / 365) * 0.000001 / 70 * (658 * 10 * 2 + 452 * 3 * 14 + 210 * 14),
                    InhalationRisk(0.5, "RiskScenario/IntakeRatePercentile", "Mean"))
    End Sub

    <Fact>
    Public Sub Tier2InhalationRatesReplaceTheDefaults()
        ' Of the six Tier 2 rates, the expected value uses the second, fourth and fifth (200, 400,
        ' 500). These are the 0<2, 2<16 and 16<30 entries in the age-bin order above.
        HraRun.Near(0.5 * 2 * (350 / 365) * 0.000001 / 70 * (200 * 10 * 2 + 400 * 3 * 14 + 500 * 14),
                    InhalationRisk(0.5, "Tier2On", "Y", "Tier2/Inhalation/IROn", "Y", "Tier2/Inhalation/HighEnd", "100,200,300,400,500,600"))
    End Sub

    <Fact>
    Public Sub Tier2ExposureFrequencyDividesTheDermalChronicDose()
        ' Oral REL 0.01 on kidney, with the Media columns filled so the dermal pathway has a dose.
        Dim pol = HraRun.Pollutant(1, HraRun.Media.Concat({HraRun.OralRel, 0.01, HraRun.Scale, 1, HraRun.OralFlag + HraRun.KIDNEY, True}).ToArray())
        ' Tier 2 is on, but its exposure-frequency switch is still off.
        Dim run = New HraRun(False, "RiskScenario/Scenario", "NCChronic", "Tier2On", "Y", "PathwaysEnabled/Dermal", "Y").AddLine(pol, 1, 0).Run()
        Dim days350 = HraRun.Num(run.Rows("TNCChronicRisk.csv")(0), "DERMAL_DOSE")
        Assert.NotEqual(0.0, days350)
        ' Halving the exposure frequency from 350 to 175 must double the dose.
        run.Set("Tier2/EFOn", "Y", "Tier2/EF", "175").Run()
        HraRun.Near(2 * days350, HraRun.Num(run.Rows("TNCChronicRisk.csv")(0), "DERMAL_DOSE"))
    End Sub

    ''' <summary>Each pathway's switch, its Tier 2 switch and intake list, and its risk column.</summary>
    Private Shared ReadOnly Tier2Lists As String(,) = {
        {"Inhalation", "Tier2/Inhalation/IROn", "Tier2/Inhalation/HighEnd", "INH_RISK"}, {"Soil", "Tier2/Soil/IROn", "Tier2/Soil/HighEnd", "SOIL_RISK"},
        {"Dermal", "Tier2/Dermal/TfOn", "Tier2/Dermal/HighEnd", "DERMAL_RISK"}, {"MothersMilk", "Tier2/MothersMilk/TfOn", "Tier2/MothersMilk/HighEnd", "MMILK_RISK"},
        {"Water", "Tier2/Water/TfOn", "Tier2/Water/HighEnd", "WATER_RISK"}, {"Fish", "Tier2/Fish/TfOn", "Tier2/Fish/HighEnd", "FISH_RISK"},
        {"HomegrownCrop", "Tier2/CropIROn", "Tier2/Exposed/HighEnd", "CROP_RISK"}, {"Beef", "Tier2/BDIROn", "Tier2/Beef/HighEnd", "BEEF_RISK"},
        {"Dairy", "Tier2/BDIROn", "Tier2/Dairy/HighEnd", "DAIRY_RISK"}, {"Pig", "Tier2/PCEIROn", "Tier2/Pig/HighEnd", "PIG_RISK"},
        {"Chicken", "Tier2/PCEIROn", "Tier2/Chicken/HighEnd", "CHICKEN_RISK"}, {"Egg", "Tier2/PCEIROn", "Tier2/Egg/HighEnd", "EGG_RISK"}}

    <Fact>
    Public Sub MalformedTier2ListEndsTheRunWithAnErrorAndNotAZeroRisk()
        Dim settings As New List(Of String) From {"Tier2On", "Y"}
        ' Turns on every pathway, its Tier 2 switch and a valid six-entry list.
        For i = 0 To Tier2Lists.GetLength(0) - 1
            settings.AddRange({"PathwaysEnabled/" & Tier2Lists(i, 0), "Y", Tier2Lists(i, 1), "Y", Tier2Lists(i, 2), "1,1,1,1,1,1"})
        Next
        Dim pol = HraRun.Pollutant(1, HraRun.Media.Concat({HraRun.InhCpf, 1, HraRun.OralCpf, 1, HraRun.Scale, 1}).ToArray())
        ' Pasture, fish and water GLCs of 1 give the non-inhalation pathways a concentration to
        ' work with.
        Dim run = New HraRun(False, settings.ToArray()).AddLine(pol, 1, 0, pasture:=1, fish:=1, water:=1).Run()
        Dim row = run.Rows("TCancerRisk.csv")(0)
        For i = 0 To Tier2Lists.GetLength(0) - 1
            ' Each risk must be nonzero first, so the failing run below cannot pass just because a
            ' pathway is off.
            Assert.NotEqual(0.0, HraRun.Num(row, Tier2Lists(i, 3)))
            ' A non-numeric first entry must end the run with exit code 1 and no success line.
            run.Set(Tier2Lists(i, 2), "x,1,1,1,1,1").Run()
            Assert.Equal(1, run.ExitCode)
            Assert.DoesNotContain("HRA ran successfully", run.Log())
            ' Restores the list so only one pathway is malformed per run; the next Run writes it
            ' out.
            run.Set(Tier2Lists(i, 2), "1,1,1,1,1,1")
        Next
    End Sub
End Class
