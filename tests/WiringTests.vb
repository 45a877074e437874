''' <summary>Settings that reach the calculation under the name they were read with.</summary>
Public Class WiringTests
    <Fact>
    Public Sub SedentaryRateGivesTheSameNonzeroInhalationRiskInBothModes()
        ' Scale 1, so both modes see the same 0.5 concentration.
        Dim pol = HraRun.Pollutant(1, HraRun.InhCpf, 2, HraRun.Scale, 1)
        Dim settings = {"Pathways/Inhalation/DBRType", "SedentaryPassive8HR"}
        ' Default start age 0 for 30 years over 350 of 365 days. The rates 250, 120 and 40 are
        ' weighted 10, 3 and 1 over 2, 14 and 14 years.
        Dim expected = 0.5 * 2 * (350 / 365) * 0.000001 / 70 * (250 * 10 * 2 + 120 * 3 * 14 + 40 * 1 * 14)
        HraRun.Near(expected, HraRun.Num(New HraRun(True, settings).Add(pol, {0.5}).Run().Rows("TCancerRisk.csv")(0), "INH_RISK"))
        HraRun.Near(expected, HraRun.Num(New HraRun(False, settings).AddLine(pol, 0.5, 0).Run().Rows("TCancerRisk.csv")(0), "INH_RISK"))
    End Sub

    <Fact>
    Public Sub RmpWithDerivedNamesTheSameDriversInBothModes()
        ' At 24-hour rates the inhalation risk is just above the soil risk, at RMP rates just below.
        Dim pol = HraRun.Pollutant(1, HraRun.Media.Concat({HraRun.InhCpf, 1, HraRun.OralCpf, 0.03, HraRun.Scale, 1}).ToArray())
        ' With soil on and oral CPF 0.03 the soil risk is close to the inhalation risk, so the
        ' driver order depends on which rates RMP with Derived selects.
        Dim settings = {"Pathways/Inhalation/DBRType", "RMP", "RiskScenario/IntakeRatePercentile", "Derived", "PathwaysEnabled/Soil", "Y"}
        For Each row In {New HraRun(True, settings).Add(pol, {1.0}).Run().Rows("TCancerRisk.csv")(0),
                         New HraRun(False, settings).AddLine(pol, 1, 0).Run().Rows("TCancerRisk.csv")(0)}
            ' Each mode must rank inhalation first and soil second.
            Assert.Equal("INHALATION", row("1ST_DRIVER"))
            Assert.Equal("SOIL", row("2ND_DRIVER"))
        Next
    End Sub

    ''' <summary>
    ''' Oral CPF 1, with all five animal pathways on and pasture and water GLCs of 1. The given
    ''' settings are applied after these switches.
    ''' </summary>
    Private Shared Function AnimalRisks(ParamArray settings() As String) As Dictionary(Of String, String)
        Dim pol = HraRun.Pollutant(1, HraRun.Media.Concat({HraRun.OralCpf, 1, HraRun.Scale, 1}).ToArray())
        Return New HraRun(False, "PathwaysEnabled/Beef", "Y", "PathwaysEnabled/Dairy", "Y", "PathwaysEnabled/Pig", "Y",
                          "PathwaysEnabled/Chicken", "Y", "PathwaysEnabled/Egg", "Y").
            [Set](settings).AddLine(pol, 1, 0, pasture:=1, water:=1).Run().Rows("TCancerRisk.csv")(0)
    End Function

    <Fact>
    Public Sub EachAnimalTakesItsOwnWaterAndCropFractions()
        Dim before = AnimalRisks()
        Dim dairy = AnimalRisks("Pathways/BeefDairyWater/FractionFromContamSourceDairy", "0.2")
        ' Risks are compared as printed strings. Only the dairy risk may change with the dairy
        ' water fraction.
        Assert.NotEqual(before("DAIRY_RISK"), dairy("DAIRY_RISK"))
        Assert.Equal(before("BEEF_RISK"), dairy("BEEF_RISK"))
        ' The chicken and egg crop fractions change; pig keeps its own.
        Dim crops = AnimalRisks("Pathways/Chicken/Leafy", "1", "Pathways/Egg/Root", "1")
        Assert.NotEqual(before("CHICKEN_RISK"), crops("CHICKEN_RISK"))
        Assert.NotEqual(before("EGG_RISK"), crops("EGG_RISK"))
        Assert.Equal(before("PIG_RISK"), crops("PIG_RISK"))
    End Sub

    <Fact>
    Public Sub OlderAermodInputWritesTheAllSourcesFiles()
        ' With HRAVERSION set to 16000, the table must appear under its plain name and not with a
        ' leading dot.
        Dim run = New HraRun(True, "HRAVERSION", "16000").Add(HraRun.Pollutant(1, HraRun.InhCpf, 1), {1.0}).Run()
        Assert.True(File.Exists(Path.Combine(run.Folder, "out", "TCancerRisk.csv")))
        Assert.False(File.Exists(Path.Combine(run.Folder, "out", ".TCancerRisk.csv")))
    End Sub

    <Fact>
    Public Sub ShortPollutantLineIsLoggedAsAnErrorInTheOutputFolder()
        ' Keeps only the first 50 of the 97 fields.
        Dim line = String.Join(",", HraRun.Pollutant(1, HraRun.InhCpf, 1).Split(","c).Take(50))
        Dim run = New HraRun(True).Add(line, {1.0}).Run()
        ' The failure goes to standard output, while the log records the input error and no
        ' success line.
        Assert.Contains("Reading Pollutant List Failed", run.Console)
        Assert.Contains("Error Reading Input File", run.Log())
        Assert.DoesNotContain("HRA ran successfully", run.Log())
    End Sub
End Class
