''' <summary>
''' Runs the risk tool through HraRun in receptor mode and in line-source mode, then checks the
''' TCancerRisk.csv and TCancerRiskSumByRec.csv rows against hand-computed inhalation risks. The
''' RISK_SUM column must equal the sum of the twelve pathway columns.
''' </summary>
Public Class CancerTests
    ''' <summary>Cancer potency x EF/365 x 1e-6 / 70, per unit concentration, for a resident.</summary>
    Private Const Resident = 350 / 365 * 0.000001 / 70
    ''' <summary>High-end 24-hour breathing rates x age factors x bin years for StartAge 0 and 30 years (bins 2, 14, 14).</summary>
    Private Const HighEnd24Hr = 1090 * 10 * 2 + 745 * 3 * 14 + 335 * 1 * 14

    ''' <summary>
    ''' These twelve pathway columns must sum to RISK_SUM, and the driver ranking is taken from
    ''' them.
    ''' </summary>
    Private Shared ReadOnly Pathways As String() = {"INH_RISK", "SOIL_RISK", "DERMAL_RISK", "MMILK_RISK", "WATER_RISK", "FISH_RISK",
        "CROP_RISK", "BEEF_RISK", "DAIRY_RISK", "PIG_RISK", "CHICKEN_RISK", "EGG_RISK"}

    Private Shared Sub AssertRiskSumAddsThePathways(row As Dictionary(Of String, String))
        HraRun.Near(Pathways.Sum(Function(p) HraRun.Num(row, p)), HraRun.Num(row, "RISK_SUM"))
    End Sub

    <Fact>
    Public Sub AermodModeWritesRiskByPollutantAndReceptorAndTheSumByReceptor()
        Dim run = New HraRun(True, "RiskScenario/IntakeRatePercentile", "Derived", "PathwaysEnabled/Soil", "Y", "PathwaysEnabled/Dermal", "Y").
            Add(HraRun.Pollutant(1, HraRun.InhCpf, 1.5), {2.0, 1.0, 0.5}).
            Add(HraRun.Pollutant(2, HraRun.Media.Concat({HraRun.InhCpf, 1, HraRun.OralCpf, 0.5}).ToArray()), {0.04, 0.02, 0.01}).Run()
        Dim rows = run.Rows("TCancerRisk.csv")
        ' Two pollutants times three receptors gives six rows, with pollutant 1 first, so rows r
        ' and r+3 are the same receptor.
        Assert.Equal(6, rows.Count)
        For r = 0 To 2
            ' For receptor 0 the expected value is 2.0 x 1.5 x Resident x 57780, since HighEnd24Hr
            ' = 21800 + 31290 + 4690.
            HraRun.Near({2.0, 1.0, 0.5}(r) * 1.5 * Resident * HighEnd24Hr, HraRun.Num(rows(r), "INH_RISK"))
            Assert.Equal("INHALATION", rows(r)("1ST_DRIVER"))
        Next
        Dim multi = rows(3)
        AssertRiskSumAddsThePathways(multi)
        Dim ranked = Pathways.OrderByDescending(Function(p) HraRun.Num(multi, p)).ToList()
        ' The top two pathways by value must match the two drivers, after "INHALATION" is mapped
        ' to the INH_RISK column name.
        Assert.Equal({ranked(0), ranked(1)}, {multi("1ST_DRIVER"), multi("2ND_DRIVER")}.Select(Function(d) If(d = "INHALATION", "INH", d) & "_RISK"))
        Dim sums = run.Rows("TCancerRiskSumByRec.csv")
        Assert.Equal(3, sums.Count)
        For r = 0 To 2
            Assert.Equal("G" & (r + 1), sums(r)("GRP"))
            ' Each group total adds the two pollutants' rows for the same receptor.
            HraRun.Near(HraRun.Num(rows(r), "RISK_SUM") + HraRun.Num(rows(r + 3), "RISK_SUM"), HraRun.Num(sums(r), "RISK_SUM"))
            HraRun.Near(HraRun.Num(rows(r), "INH_RISK") + HraRun.Num(rows(r + 3), "INH_RISK"), HraRun.Num(sums(r), "INH_RISK"))
        Next
    End Sub

    <Fact>
    Public Sub StandardModeWritesOneRowPerGlcLine()
        ' From the 3rd trimester, with the fraction-at-home factors of 0.85 and 0.72 up to age 16.
        Dim run = New HraRun(False, "RiskScenario/StartAge", "-0.25", "Pathways/Inhalation/FAH3rdTrito16", "Y", "PathwaysEnabled/Soil", "Y").
            AddLine(HraRun.Pollutant(1, HraRun.InhCpf, 1.5, HraRun.Scale, 2), 0.5, 9).
            AddLine(HraRun.Pollutant(2, HraRun.Media.Concat({HraRun.InhCpf, 1, HraRun.OralCpf, 0.5, HraRun.Scale, 1}).ToArray()), 0.01, 9).Run()
        Dim rows = run.Rows("TCancerRisk.csv")
        Assert.Equal(2, rows.Count)
        ' The terms are 767.125 + 18530 + 22528.8 + 4690 = 46515.925; the 0.25-year bin comes from
        ' StartAge -0.25.
        Dim rates = 361 * 10 * 0.25 * 0.85 + 1090 * 10 * 2 * 0.85 + 745 * 3 * 14 * 0.72 + 335 * 1 * 14
        HraRun.Near(0.5 * 2 * 1.5 * Resident * rates, HraRun.Num(rows(0), "INH_RISK"))
        ' Pollutant 2 has scale 1, so only its 0.01 concentration multiplies Resident x rates.
        HraRun.Near(0.01 * 1 * Resident * rates, HraRun.Num(rows(1), "INH_RISK"))
        Assert.True(HraRun.Num(rows(1), "SOIL_RISK") > 0)
        AssertRiskSumAddsThePathways(rows(1))
        ' In this mode the test expects "NA" in both driver columns.
        Assert.Equal({"NA", "NA"}, {rows(1)("1ST_DRIVER"), rows(1)("2ND_DRIVER")})
    End Sub
End Class
