''' <summary>
''' Checks that a valid AERMOD input logs the chosen settings and ends with the success line and
''' exit code 0. It also checks that starting without an input file prints an error and exits with
''' 1.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub ValidInputWritesTheSettingsLogInTheOutputFolder()
        Dim run = New HraRun(True, "RiskScenario/IntakeRatePercentile", "Mean", "Pathways/Inhalation/DBRType", "RMP").
            Add(HraRun.Pollutant(1, HraRun.InhCpf, 1), {1.0, 2.0}).Run()
        Dim log = run.Log()
        Assert.Contains("Receptor Type: Resident", log)
        Assert.Contains("Scenario: Cancer", log)
        Assert.Contains("Calculation Method: Mean", log)
        Assert.Contains("Daily breathing rate: RMP", log)
        Assert.EndsWith("HRA ran successfully" & Environment.NewLine, log)
        Assert.Equal(0, run.ExitCode)
    End Sub

    <Fact>
    Public Sub WithoutAnInputFileTheRunEndsWithAnError()
        ' "" leaves input.xml off the command line, although the file is still written.
        Dim run = New HraRun(True).Run("")
        Assert.Contains("No file found", run.Console)
        Assert.Equal(1, run.ExitCode)
    End Sub
End Class
