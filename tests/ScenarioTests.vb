''' <summary>
''' Checks two things. The All scenario writes the cancer, chronic and acute tables from one run in
''' both modes and leaves out the 8-hour table. A source name prefixes the output files, and Append
''' with ReceptorIndex adds one receptor's rows to the by-source table. A single pollutant line
''' carries a CPF and acute, chronic and 8-hour RELs on blood, so it feeds every table.
''' </summary>
Public Class ScenarioTests
    Private Shared ReadOnly Pol As String = HraRun.Pollutant(1, HraRun.InhCpf, 1, HraRun.AcuteRel, 10, HraRun.InhRel, 3, HraRun.Rel8, 3, HraRun.Scale, 1,
        HraRun.AcuteFlag + HraRun.BLOOD, True, HraRun.InhFlag + HraRun.BLOOD, True, HraRun.Flag8 + HraRun.BLOOD, True)

    <Fact>
    Public Sub AllWritesTheCancerChronicAndAcuteFilesFromOneRun()
        Dim aermod = New HraRun(True, "RiskScenario/Scenario", "All").Add(Pol, {1.0, 2.0}).Run()
        Dim standard = New HraRun(False, "RiskScenario/Scenario", "All").AddLine(Pol, 1, 20).Run()
        For Each name In {"TCancerRisk.csv", "TNCChronicRisk.csv", "TNCAcuteRisk.csv"}
            ' Two receptors in AERMOD mode, one GLC line in standard mode.
            Assert.Equal(2, aermod.Rows(name).Count)
            Assert.Single(standard.Rows(name))
            Assert.Contains(name, aermod.Log())
            Assert.Contains(name, standard.Log())
        Next
        ' One-hour GLC 20 over acute REL 10, with Scale 1.
        HraRun.Near(2.0, HraRun.Num(standard.Rows("TNCAcuteRisk.csv")(0), "BLOOD"))
        For Each name In {"TCancerRiskSumByRec.csv", "TNCChronicRiskSumByRec.csv", "TNCAcuteRiskSumByRec.csv"}
            Assert.Equal(2, aermod.Rows(name).Count)
        Next
        Assert.False(File.Exists(Path.Combine(aermod.Folder, "out", "TNCChronic8HrRisk.csv")))
        Assert.EndsWith("HRA ran successfully" & Environment.NewLine, aermod.Log())
    End Sub

    <Fact>
    Public Sub SourceRunsPrefixTheirFilesAndAppendToTheBySourceTable()
        Dim run = New HraRun(True, "SourceName", "S1").Add(Pol, {1.0, 2.0, 3.0}).Run()
        Assert.Equal(3, run.Rows("S1.TCancerRisk.csv").Count)
        Assert.Equal(3, run.Rows("S1.TCancerRiskSumByRec.csv").Count)
        Assert.False(File.Exists(Path.Combine(run.Folder, "out", "TCancerRisk.csv")))
        ' The second run reuses the folder, so the by-source table keeps S1's three rows and gains
        ' S2's.
        run.Set("SourceName", "S2", "Append", "Y", "ReceptorIndex", "2").Run()
        Dim s2 = run.Rows("S2.TCancerRisk.csv")
        Assert.Equal("2", s2.Single()("REC"))
        Assert.Equal("2", run.Rows("S2.TCancerRiskSumByRec.csv").Single()("REC"))
        Dim bySource = run.Rows("TCancerRiskSumByRecBySrc.csv")
        Assert.Equal({"S1,1", "S1,2", "S1,3", "S2,2"}, bySource.Select(Function(r) r("SRC") & "," & r("REC")))
        ' S2 at receptor 2 sees concentration 2.0 and S1 at receptor 1 sees 1.0, so the risk
        ' doubles.
        HraRun.Near(2 * HraRun.Num(bySource(0), "RISK_SUM"), HraRun.Num(bySource(3), "RISK_SUM"))
    End Sub
End Class
