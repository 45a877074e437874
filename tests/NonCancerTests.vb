''' <summary>
''' Checks the chronic, 8-hour and acute non-cancer tables HRACalc writes, in both AERMOD and
''' standard mode. Each test builds pollutant lines with HraRun.Pollutant, feeds concentrations
''' through Add or AddLine, runs the program, and compares each flagged organ's hazard quotient with
''' concentration over REL worked out by hand. The expected values show standard mode multiplying
''' the GLC by the Scale column, and AERMOD mode using plot values as they are apart from the GLC
''' adjustment factor. AERMOD tables list rows pollutant by pollutant, each with every receptor, and
''' AssertSumsByReceptor relies on that order to check the SumByRec tables.
''' </summary>
Public Class NonCancerTests
    ''' <summary>
    ''' The 14 organ columns, in the order of the HraRun organ offsets.
    ''' </summary>
    Private Shared ReadOnly Organs As String() = {"CV", "CNS", "IMMUN", "KIDNEY", "GILV", "REPRO/DEVEL", "RESP", "SKIN", "EYE",
        "BONE/TEETH", "ENDO", "BLOOD", "ODOR", "GENERAL"}

    ''' <summary>Each organ of a SumByRec row adds the pollutants' rows, and MAXHI is the largest organ.</summary>
    Private Shared Sub AssertSumsByReceptor(rows As List(Of Dictionary(Of String, String)), sums As List(Of Dictionary(Of String, String)))
        ' One SumByRec row per receptor, so rows.Count \ receptors is the pollutant count.
        Dim receptors = sums.Count
        For r = 0 To receptors - 1
            ' These copies keep the lambdas below from capturing the loop variables.
            Dim receptor = r, sum = sums(r)
            For Each organ In Organs
                Dim name = organ
                ' Row k x receptors + receptor is pollutant k at that receptor. With two
                ' pollutants and two receptors, receptor 1 adds rows 1 and 3.
                Dim total = Enumerable.Range(0, rows.Count \ receptors).Sum(Function(k) HraRun.Num(rows(k * receptors + receptor), name))
                ' A zero total must read as exactly zero; other totals get Near's relative
                ' tolerance.
                If total = 0 Then Assert.Equal(0.0, HraRun.Num(sum, organ)) Else HraRun.Near(total, HraRun.Num(sum, organ))
            Next
            ' MAXHI must equal one of the printed organ values exactly.
            Assert.Equal(Organs.Max(Function(o) HraRun.Num(sum, o)), HraRun.Num(sum, "MAXHI"))
        Next
    End Sub

    ''' <summary>Inhalation on blood; inhalation on kidney and respiratory, oral on kidney and bone.</summary>
    Private Shared ReadOnly Chronic As String() = {
        HraRun.Pollutant(1, HraRun.InhRel, 3, HraRun.Scale, 1, HraRun.InhFlag + HraRun.BLOOD, True),
        HraRun.Pollutant(2, HraRun.Media.Concat({HraRun.InhRel, 0.2, HraRun.OralRel, 0.01, HraRun.Scale, 0.5, HraRun.InhFlag + HraRun.KIDNEY, True,
            HraRun.InhFlag + HraRun.RESP, True, HraRun.OralFlag + HraRun.KIDNEY, True, HraRun.OralFlag + HraRun.BONE, True}).ToArray())}

    ''' <summary>
    ''' Pollutant 1 acts by inhalation only. Pollutant 2 acts by inhalation and, with the soil
    ''' pathway on, orally. Two receptors give four rows.
    ''' </summary>
    <Fact>
    Public Sub ChronicAermodModeAddsInhalationAndOralQuotientsOnFlaggedOrgans()
        Dim run = New HraRun(True, "RiskScenario/Scenario", "NCChronic", "PathwaysEnabled/Soil", "Y").
            Add(Chronic(0), {1.5, 0.6}).Add(Chronic(1), {0.04, 0.02}).Run()
        Dim rows = run.Rows("TNCChronicRisk.csv")
        Assert.Equal(4, rows.Count)
        ' Receptor 1: 1.5 over the inhalation REL 3 gives 0.5.
        HraRun.Near(1.5 / 3, HraRun.Num(rows(0), "BLOOD"))
        Assert.Equal(0.0, HraRun.Num(rows(0), "KIDNEY"))
        ' High-end resident soil dose: soil concentration x (40 x 2 + 10 x 14 + 3 x 54) / 70 mg/kg-day x 1e-9.
        Dim lambda = 0.693 / 36500
        ' The soil term takes 0.04 as the period value, 0.02 from Deposition and 0.01 from
        ' SoilMixingRate in the input. λ comes from 36500, the Media value at column 74.
        Dim soil = 0.04 * 0.02 * 86400 * ((Math.Exp(-lambda * 25550) - 1) / lambda + 25550) / (lambda * 0.01 * 1333 * 25550) *
            (40 * 2 + 10 * 14 + 3 * 54) / 70 * 0.000000001
        ' Pollutant 2 at receptor 1.
        Dim multi = rows(2)
        HraRun.Near(soil, HraRun.Num(multi, "SOIL_DOSE"))
        ' RESP is flagged for inhalation only: 0.04 / 0.2 = 0.2, using the period value unscaled
        ' although Scale is 0.5.
        HraRun.Near(0.04 / 0.2, HraRun.Num(multi, "RESP"))
        ' KIDNEY is flagged for both routes, so the two quotients add; BONE/TEETH carries only the
        ' oral one.
        HraRun.Near(0.04 / 0.2 + soil / 0.01, HraRun.Num(multi, "KIDNEY"))
        HraRun.Near(soil / 0.01, HraRun.Num(multi, "BONE/TEETH"))
        Assert.Equal(0.0, HraRun.Num(multi, "BLOOD"))
        AssertSumsByReceptor(rows, run.Rows("TNCChronicRiskSumByRec.csv"))
    End Sub

    <Fact>
    Public Sub ChronicStandardModeScalesTheGlcByTheConcentrationMultiplier()
        ' Standard mode has one GLC line per pollutant, hence one row each.
        Dim rows = New HraRun(False, "RiskScenario/Scenario", "NCChronic", "PathwaysEnabled/Soil", "Y").
            AddLine(Chronic(0), 1.5, 9).AddLine(Chronic(1), 0.08, 9).Run().Rows("TNCChronicRisk.csv")
        Assert.Equal(2, rows.Count)
        HraRun.Near(1.5 / 3, HraRun.Num(rows(0), "BLOOD"))
        ' 0.08 times Scale 0.5 gives 0.04, the same concentration the AERMOD test read unscaled.
        HraRun.Near(0.04, HraRun.Num(rows(1), "INH_CONC"))
        HraRun.Near(0.04 / 0.2, HraRun.Num(rows(1), "RESP"))
        ' The soil dose is read back from the table instead of being recomputed.
        HraRun.Near(0.04 / 0.2 + HraRun.Num(rows(1), "SOIL_DOSE") / 0.01, HraRun.Num(rows(1), "KIDNEY"))
    End Sub

    ''' <summary>8-hour REL 0.4 on respiratory; 8-hour REL 2 on respiratory and eye.</summary>
    Private Shared ReadOnly EightHour As String() = {
        HraRun.Pollutant(1, HraRun.Rel8, 0.4, HraRun.Scale, 1, HraRun.Flag8 + HraRun.RESP, True),
        HraRun.Pollutant(2, HraRun.Rel8, 2, HraRun.Scale, 3, HraRun.Flag8 + HraRun.RESP, True, HraRun.Flag8 + HraRun.EYE, True)}

    <Fact>
    Public Sub EightHourAermodModeReadsThePeriodOrTheRefinedFile()
        ' With the defaults, the 8-hour quotient uses the period files: 0.8 / 0.4 = 2 for
        ' pollutant 1 at receptor 1.
        Dim run = New HraRun(True, "RiskScenario/Scenario", "NCChronic8HR").
            Add(EightHour(0), {0.8, 0.4}, hour8:={1.6, 1.2}).Add(EightHour(1), {1.0, 0.5}, hour8:={3.0, 2.0}).Run()
        Dim rows = run.Rows("TNCChronic8HrRisk.csv")
        HraRun.Near(0.8 / 0.4, HraRun.Num(rows(0), "RESP"))
        ' rows(2) is pollutant 2 at receptor 1: 1.0 / 2, with Scale 3 not applied.
        HraRun.Near(1.0 / 2, HraRun.Num(rows(2), "EYE"))
        AssertSumsByReceptor(rows, run.Rows("TNCChronic8HrRiskSumByRec.csv"))
        ' Set edits the same Input and Run rewrites input.xml, so the rerun reads the 8-hour files
        ' and multiplies by 2.5.
        run.Set("USEPOSTFILE8REL", "Y", "Pathways/Inhalation/UseAdj", "Y", "Pathways/Inhalation/GLCAdjustmentFactor", "2.5").Run()
        rows = run.Rows("TNCChronic8HrRisk.csv")
        HraRun.Near(1.6 / 0.4 * 2.5, HraRun.Num(rows(0), "RESP"))
        ' rows(3) is pollutant 2 at receptor 2: 2.0 / 2 x 2.5 = 2.5.
        HraRun.Near(2.0 / 2 * 2.5, HraRun.Num(rows(3), "RESP"))
        ' Pollutant 1 has no eye flag.
        Assert.Equal(0.0, HraRun.Num(rows(0), "EYE"))
    End Sub

    <Fact>
    Public Sub EightHourStandardModeDividesTheScaledGlcByThe8HourRel()
        Dim rows = New HraRun(False, "RiskScenario/Scenario", "NCChronic8HR", "Pathways/Inhalation/UseAdj", "Y", "Pathways/Inhalation/GLCAdjustmentFactor", "2").
            AddLine(EightHour(0), 0.8, 9).AddLine(EightHour(1), 1.0, 9).Run().Rows("TNCChronic8HrRisk.csv")
        ' 0.8 / 0.4 x adjustment 2 = 4.
        HraRun.Near(0.8 / 0.4 * 2, HraRun.Num(rows(0), "RESP"))
        ' Pollutant 2 also takes Scale 3: 1.0 x 3 / 2 x 2 = 3.
        HraRun.Near(1.0 * 3 / 2 * 2, HraRun.Num(rows(1), "EYE"))
        Assert.Equal(0.0, HraRun.Num(rows(0), "EYE"))
    End Sub

    ''' <summary>Acute REL 10 on immune and blood; acute REL 4 on blood and eye.</summary>
    Private Shared ReadOnly Acute As String() = {
        HraRun.Pollutant(1, HraRun.AcuteRel, 10, HraRun.Scale, 1, HraRun.AcuteFlag + HraRun.IMMUN, True, HraRun.AcuteFlag + HraRun.BLOOD, True),
        HraRun.Pollutant(2, HraRun.AcuteRel, 4, HraRun.Scale, 0.5, HraRun.AcuteFlag + HraRun.BLOOD, True, HraRun.AcuteFlag + HraRun.EYE, True)}

    <Fact>
    Public Sub AcuteAermodModeDividesTheOneHourMaximumByTheAcuteRel()
        ' The period values only fill the other files; the acute quotient reads hour1.
        Dim run = New HraRun(True, "RiskScenario/Scenario", "NCAcute").
            Add(Acute(0), {0.1, 0.1}, hour1:={30.0, 12.0}).Add(Acute(1), {0.1, 0.1}, hour1:={2.0, 6.0}).Run()
        Dim rows = run.Rows("TNCAcuteRisk.csv")
        ' 30 / 10 = 3 for pollutant 1 at receptor 1.
        HraRun.Near(30 / 10, HraRun.Num(rows(0), "IMMUN"))
        ' rows(3) is pollutant 2 at receptor 2: 6 / 4 = 1.5. It has no immune flag.
        HraRun.Near(6 / 4, HraRun.Num(rows(3), "EYE"))
        Assert.Equal(0.0, HraRun.Num(rows(3), "IMMUN"))
        Dim sums = run.Rows("TNCAcuteRiskSumByRec.csv")
        ' Receptor 2 blood adds 12 / 10 from pollutant 1 and 6 / 4 from pollutant 2, 2.7 in all.
        HraRun.Near(12 / 10 + 6 / 4, HraRun.Num(sums(1), "BLOOD"))
        AssertSumsByReceptor(rows, sums)
    End Sub

    <Fact>
    Public Sub AcuteStandardModeScalesTheOneHourGlc()
        Dim rows = New HraRun(False, "RiskScenario/Scenario", "NCAcute").AddLine(Acute(0), 0.1, 30).AddLine(Acute(1), 0.1, 6).
            Run().Rows("TNCAcuteRisk.csv")
        HraRun.Near(30 / 10, HraRun.Num(rows(0), "BLOOD"))
        ' 6 x Scale 0.5 / 4 = 0.75.
        HraRun.Near(6 * 0.5 / 4, HraRun.Num(rows(1), "EYE"))
        Assert.Equal(0.0, HraRun.Num(rows(1), "IMMUN"))
    End Sub
End Class
