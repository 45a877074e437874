' Computes acute non-cancer hazard indices from AERMOD concentration files, one file per
' pollutant, and writes them to CSV files. Each receptor line gives a concentration, which is
' divided by that pollutant's value in rectArrayPol column 5 for every flagged health endpoint.
' The results are written as detail rows and also summed per receptor into AcuteData across all
' pollutant files. A second pass writes the per-receptor sums with the largest endpoint sum, plus
' an optional by-source file. The code relies on module-level state set elsewhere, such as
' rectArrayGLCs, rectArrayPol, TotalRec, RecInd, SrcName, TAppend and the output path.
Imports System.Text
Imports System.Math
Imports System.IO
Partial Module Main

#Region "  Calculate acute NonCancer risk "
    ''' <summary>
    ''' Runs in two stages: it reads every pollutant file and writes the detail CSV, then writes the
    ''' summary CSVs from AcuteData. The second stage depends on all files having been read first.
    ''' </summary>
    Public Sub NCAcuteCalculateRiskAERMOD()
        Dim GLCCounter As Integer
        ' Counts data lines within one pollutant file and serves as the 1-based receptor number,
        ' so row RecCounter - 1 of AcuteData is the same receptor in every file.
        Dim RecCounter As Integer = 0
        Dim WorkLine As String
        Dim PollutantInd As String
        Dim Delim As String
        Dim RecName As String
        Dim NetID As String

        Dim X As Double
        Dim Y As Double

        Dim oHIFileCode As TOHQinh

        Dim Conc As Double

        ' Division is done in Double, so a zero Denom (including a non-numeric field, for which
        ' Val returns 0) gives Infinity or NaN rather than an exception.
        Dim Denom As Single

        Dim ConcID As String

        Dim oAcuteRisk As TOHIs
        Dim FileOutName As String
        Dim OutStm As StreamWriter
        Dim OutStm1 As StreamWriter

        Dim WorkLine1 As String
        ' One row per receptor: columns 0-5 hold identity text and columns 6-19 hold the 14
        ' endpoint sums. Cells start as Nothing, and the first late-bound += treats that as zero.
        Dim AcuteData(,) As Object
        Dim RecI As Integer
        Dim MaxHI As Double


        ' With SrcName "S1" and Title "Run", the file is OutputPath\S1.RunNCAcuteRisk.csv; for
        ' "All" the source prefix is dropped.
        If SrcName <> "All" Then
            FileOutName = OutputPath & "\" & SrcName & "." & Title & "NCAcuteRisk.csv"
        Else
            FileOutName = OutputPath & "\" & Title & "NCAcuteRisk.csv"
        End If
        OutStm = New StreamWriter(FileOutName)

        Delim = ","
        WorkLine = "*HARP - HRACalc v" & version & " " & currdate & " - Acute Risk -" & FileInputName
        OutStm.WriteLine(WorkLine)
        WorkLine = "REC" & Delim & "GRP" & Delim & "NETID" & Delim & "X" & Delim & "Y" & Delim & "CONC" & Delim _
                 & "POLID" & Delim & "POLABBREV" & Delim & "SCENARIO" & Delim _
                 & "CV" & Delim & "CNS" & Delim & "IMMUN" & Delim & "KIDNEY" & Delim & "GILV" & Delim & "REPRO/DEVEL" & Delim _
                 & "RESP" & Delim & "SKIN" & Delim & "EYE" & Delim & "BONE/TEETH" & Delim & "ENDO" & Delim & "BLOOD" & Delim & "ODOR" & Delim & "GENERAL"
        OutStm.WriteLine(WorkLine)

        ' Precondition: no pollutant file may have more than TotalRec data lines after its header,
        ' and all files must list receptors in the same order.
        ReDim AcuteData(TotalRec - 1, 19)

        ' The pollutant count is read as text from the XML node, and file GLCCounter pairs with
        ' pollutant row GLCCounter + 2 of rectArrayPol.
        For GLCCounter = 0 To CInt(CDbl(xmlPollutantNum(0).InnerText) - 1)
            'Open AERMOD file
            Dim HIInput As New System.IO.StreamReader(rectArrayGLCs(GLCCounter, 1))
            Do While HIInput.Peek() >= 0
                WorkLine = ""
                WorkLine1 = HIInput.ReadLine
                ' Lines starting with "*" are header lines; they restart receptor numbering so
                ' each file counts from 1.
                PollutantInd = Left(WorkLine1, 1)
                If PollutantInd = "*" Then RecCounter = 0

                If PollutantInd <> "*" Then
                    RecCounter = RecCounter + 1
                    ' Fixed 1-based columns: X in 1-14, Y in 15-28, concentration in 29-42, NetID
                    ' in 80-87, RecName in 100-107. CDbl throws on a blank or non-numeric field.
                    Conc = CDbl(Mid(WorkLine1, 29, 14))
                    NetID = RTrim(Mid(WorkLine1, 80, 8))
                    X = CDbl(Left(WorkLine1, 14))
                    Y = CDbl(Mid(WorkLine1, 15, 14))
                    RecName = RTrim(Mid(WorkLine1, 100, 8))

                    ' The value parsed as NetID goes under the GRP header and RecName goes under
                    ' NETID. The pollutant ID and quoted abbreviation come from columns 0 and 1 of
                    ' the pollutant row.
                    WorkLine = RecCounter.ToString & Delim & NetID & Delim & RecName & Delim & X.ToString & Delim & Y.ToString & Delim & Conc.ToString & Delim _
                             & rectArrayPol(GLCCounter + 2, 0).ToString & Delim & """" & rectArrayPol(GLCCounter + 2, 1).ToString & """" & Delim

                    ' The flags are cleared on every line, so an endpoint not flagged for this
                    ' pollutant reads False instead of keeping a value from an earlier file.
                    oHIFileCode.CV = False
                    oHIFileCode.CNS = False
                    oHIFileCode.IMMUN = False
                    oHIFileCode.KIDNEY = False
                    oHIFileCode.GILV = False
                    oHIFileCode.REPRODEVEL = False
                    oHIFileCode.RESP = False
                    oHIFileCode.SKIN = False
                    oHIFileCode.EYE = False
                    oHIFileCode.BONETEETH = False
                    oHIFileCode.ENDO = False
                    oHIFileCode.BLOOD = False
                    oHIFileCode.ODOR = False
                    oHIFileCode.GENERAL = False

                    ' Columns 9 through 22 of the pollutant row are the 14 endpoint flags, in the
                    ' same order as the CV..GENERAL header columns.
                    If CBool(rectArrayPol(GLCCounter + 2, 9)) Then oHIFileCode.CV = True
                    If CBool(rectArrayPol(GLCCounter + 2, 10)) Then oHIFileCode.CNS = True
                    If CBool(rectArrayPol(GLCCounter + 2, 11)) Then oHIFileCode.IMMUN = True
                    If CBool(rectArrayPol(GLCCounter + 2, 12)) Then oHIFileCode.KIDNEY = True
                    If CBool(rectArrayPol(GLCCounter + 2, 13)) Then oHIFileCode.GILV = True
                    If CBool(rectArrayPol(GLCCounter + 2, 14)) Then oHIFileCode.REPRODEVEL = True
                    If CBool(rectArrayPol(GLCCounter + 2, 15)) Then oHIFileCode.RESP = True
                    If CBool(rectArrayPol(GLCCounter + 2, 16)) Then oHIFileCode.SKIN = True
                    If CBool(rectArrayPol(GLCCounter + 2, 17)) Then oHIFileCode.EYE = True
                    If CBool(rectArrayPol(GLCCounter + 2, 18)) Then oHIFileCode.BONETEETH = True
                    If CBool(rectArrayPol(GLCCounter + 2, 19)) Then oHIFileCode.ENDO = True
                    If CBool(rectArrayPol(GLCCounter + 2, 20)) Then oHIFileCode.BLOOD = True
                    If CBool(rectArrayPol(GLCCounter + 2, 21)) Then oHIFileCode.ODOR = True
                    If CBool(rectArrayPol(GLCCounter + 2, 22)) Then oHIFileCode.GENERAL = True

                    ' Unflagged endpoints stay 0, so they print as zero and add nothing to the
                    ' receptor sums.
                    oAcuteRisk.CV = 0
                    oAcuteRisk.CNS = 0
                    oAcuteRisk.IMMUN = 0
                    oAcuteRisk.KIDNEY = 0
                    oAcuteRisk.GILV = 0
                    oAcuteRisk.REPRODEVEL = 0
                    oAcuteRisk.RESP = 0
                    oAcuteRisk.SKIN = 0
                    oAcuteRisk.EYE = 0
                    oAcuteRisk.BONETEETH = 0
                    oAcuteRisk.ENDO = 0
                    oAcuteRisk.BLOOD = 0
                    oAcuteRisk.ODOR = 0
                    oAcuteRisk.GENERAL = 0

                    ' Example: with Conc 0.5 and a column-5 value of 10, each flagged endpoint
                    ' gets 0.05, written as "5.0e-02".
                    Denom = CSng(Val(rectArrayPol(GLCCounter + 2, 5)))

                    If oHIFileCode.CV = True Then
                        oAcuteRisk.CV = Conc / Denom
                    End If
                    If oHIFileCode.CNS = True Then
                        oAcuteRisk.CNS = Conc / Denom
                    End If
                    If oHIFileCode.IMMUN = True Then
                        oAcuteRisk.IMMUN = Conc / Denom
                    End If
                    If oHIFileCode.KIDNEY = True Then
                        oAcuteRisk.KIDNEY = Conc / Denom
                    End If
                    If oHIFileCode.GILV = True Then
                        oAcuteRisk.GILV = Conc / Denom
                    End If
                    If oHIFileCode.REPRODEVEL = True Then
                        oAcuteRisk.REPRODEVEL = Conc / Denom
                    End If
                    If oHIFileCode.RESP = True Then
                        oAcuteRisk.RESP = Conc / Denom
                    End If
                    If oHIFileCode.SKIN = True Then
                        oAcuteRisk.SKIN = Conc / Denom
                    End If
                    If oHIFileCode.EYE = True Then
                        oAcuteRisk.EYE = Conc / Denom
                    End If
                    If oHIFileCode.BONETEETH = True Then
                        oAcuteRisk.BONETEETH = Conc / Denom
                    End If
                    If oHIFileCode.ENDO = True Then
                        oAcuteRisk.ENDO = Conc / Denom
                    End If
                    If oHIFileCode.BLOOD = True Then
                        oAcuteRisk.BLOOD = Conc / Denom
                    End If
                    If oHIFileCode.ODOR = True Then
                        oAcuteRisk.ODOR = Conc / Denom
                    End If
                    If oHIFileCode.GENERAL = True Then
                        oAcuteRisk.GENERAL = Conc / Denom
                    End If

                    ' Every row of a run gets the same scenario label: "NonCancerAcute" followed
                    ' by ScenarioUD.
                    ConcID = "NonCancerAcute" & ScenarioUD
                    WorkLine = WorkLine & ConcID & Delim
                    ' "0.0###e+00" keeps one to four decimals in the mantissa, so 0.123456 becomes
                    ' "1.2346e-01".
                    WorkLine = WorkLine _
                             & Format(oAcuteRisk.CV, "0.0###e+00").ToString & Delim _
                             & Format(oAcuteRisk.CNS, "0.0###e+00").ToString & Delim _
                             & Format(oAcuteRisk.IMMUN, "0.0###e+00").ToString & Delim _
                             & Format(oAcuteRisk.KIDNEY, "0.0###e+00").ToString & Delim
                    WorkLine = WorkLine _
                             & Format(oAcuteRisk.GILV, "0.0###e+00").ToString & Delim _
                             & Format(oAcuteRisk.REPRODEVEL, "0.0###e+00").ToString & Delim _
                             & Format(oAcuteRisk.RESP, "0.0###e+00").ToString & Delim
                    WorkLine = WorkLine _
                             & Format(oAcuteRisk.SKIN, "0.0###e+00").ToString & Delim _
                             & Format(oAcuteRisk.EYE, "0.0###e+00").ToString & Delim _
                             & Format(oAcuteRisk.BONETEETH, "0.0###e+00").ToString & Delim
                    WorkLine = WorkLine _
                             & Format(oAcuteRisk.ENDO, "0.0###e+00").ToString & Delim _
                             & Format(oAcuteRisk.BLOOD, "0.0###e+00").ToString & Delim _
                             & Format(oAcuteRisk.ODOR, "0.0###e+00").ToString & Delim _
                             & Format(oAcuteRisk.GENERAL, "0.0###e+00").ToString

                    ' A RecInd of -1 writes every receptor, and any other value writes only the
                    ' receptor with that number. AcuteData is filled for all receptors either way.
                    If RecInd = -1 Then
                        OutStm.WriteLine(WorkLine)
                    ElseIf RecInd = RecCounter Then
                        OutStm.WriteLine(WorkLine)
                    End If

                    ' Identity columns are overwritten by each pollutant file, so the last file's
                    ' values remain.
                    AcuteData(RecCounter - 1, 0) = RecCounter.ToString
                    AcuteData(RecCounter - 1, 1) = NetID
                    AcuteData(RecCounter - 1, 2) = RecName
                    AcuteData(RecCounter - 1, 3) = X.ToString
                    AcuteData(RecCounter - 1, 4) = Y.ToString
                    AcuteData(RecCounter - 1, 5) = ConcID

                    ' Sums accumulate across pollutants. For example, receptor 3 with CNS 0.05
                    ' from one pollutant and 0.02 from another ends at 0.07.
                    AcuteData(RecCounter - 1, 6) += oAcuteRisk.CV
                    AcuteData(RecCounter - 1, 7) += oAcuteRisk.CNS
                    AcuteData(RecCounter - 1, 8) += oAcuteRisk.IMMUN
                    AcuteData(RecCounter - 1, 9) += oAcuteRisk.KIDNEY
                    AcuteData(RecCounter - 1, 10) += oAcuteRisk.GILV
                    AcuteData(RecCounter - 1, 11) += oAcuteRisk.REPRODEVEL
                    AcuteData(RecCounter - 1, 12) += oAcuteRisk.RESP
                    AcuteData(RecCounter - 1, 13) += oAcuteRisk.SKIN
                    AcuteData(RecCounter - 1, 14) += oAcuteRisk.EYE
                    AcuteData(RecCounter - 1, 15) += oAcuteRisk.BONETEETH
                    AcuteData(RecCounter - 1, 16) += oAcuteRisk.ENDO
                    AcuteData(RecCounter - 1, 17) += oAcuteRisk.BLOOD
                    AcuteData(RecCounter - 1, 18) += oAcuteRisk.ODOR
                    AcuteData(RecCounter - 1, 19) += oAcuteRisk.GENERAL

                End If
            Loop
            HIInput.Close()
        Next GLCCounter
        ' The detail file is closed before OutStm is reused for the summary file.
        OutStm.Close()

        If SrcName <> "All" Then
            FileOutName = OutputPath & "\" & SrcName & "." & Title & "NCAcuteRiskSumByRec.csv"
        Else
            FileOutName = OutputPath & "\" & Title & "NCAcuteRiskSumByRec.csv"
        End If
        OutStm = New StreamWriter(FileOutName)
        ' The by-source file name has no SrcName prefix and uses TAppend as its append flag, so
        ' repeated calls for different sources can collect rows in one file.
        OutStm1 = New StreamWriter(OutputPath & "\" & Title & "NCAcuteRiskSumByRecBySrc.csv", TAppend)

        Delim = ","
        WorkLine = "*HARP - HRACalc v" & version & " " & currdate & " - Acute Risk -" & FileInputName
        OutStm.WriteLine(WorkLine)
        WorkLine = "REC" & Delim & "GRP" & Delim & "NETID" & Delim & "X" & Delim & "Y" & Delim _
                 & "SCENARIO" & Delim _
                 & "CV" & Delim & "CNS" & Delim & "IMMUN" & Delim & "KIDNEY" & Delim & "GILV" & Delim & "REPRO/DEVEL" & Delim _
                 & "RESP" & Delim & "SKIN" & Delim & "EYE" & Delim & "BONE/TEETH" & Delim & "ENDO" & Delim & "BLOOD" & Delim & "ODOR" & Delim & "GENERAL" & Delim & "MAXHI"
        OutStm.WriteLine(WorkLine)

        ' The by-source header is written only when starting a fresh file and only for a named
        ' source, so appended runs do not repeat it.
        If TAppend Then
        Else
            WorkLine = "*HARP - HRACalc v" & version & " " & currdate & " - Acute Risk by Receptor and Source -" & FileInputName
            If SrcName <> "All" Then OutStm1.WriteLine(WorkLine)
            WorkLine = "SRC" & Delim & "REC" & Delim & "GRP" & Delim & "NETID" & Delim & "X" & Delim & "Y" & Delim _
                                    & "SCENARIO" & Delim _
                                    & "CV" & Delim & "CNS" & Delim & "IMMUN" & Delim & "KIDNEY" & Delim & "GILV" & Delim & "REPRO/DEVEL" & Delim _
                                    & "RESP" & Delim & "SKIN" & Delim & "EYE" & Delim & "BONE/TEETH" & Delim & "ENDO" & Delim & "BLOOD" & Delim & "ODOR" & Delim & "GENERAL" & Delim & "MAXHI"
            If SrcName <> "All" Then OutStm1.WriteLine(WorkLine)

        End If
        ' Covers all TotalRec rows, including any receptor a file did not reach; those rows still
        ' hold Nothing cells.
        For RecI = 0 To TotalRec - 1
            WorkLine = AcuteData(RecI, 0) & Delim
            WorkLine = WorkLine + AcuteData(RecI, 1) & Delim
            WorkLine = WorkLine + AcuteData(RecI, 2) & Delim
            WorkLine = WorkLine + AcuteData(RecI, 3) & Delim
            WorkLine = WorkLine + AcuteData(RecI, 4) & Delim
            WorkLine = WorkLine + AcuteData(RecI, 5) & Delim

            ' Column order matches the 14 endpoint headers: sums 6-19 map to CV through GENERAL.
            WorkLine += Format(AcuteData(RecI, 6), "0.0###e+00").ToString & Delim
            WorkLine += Format(AcuteData(RecI, 7), "0.0###e+00").ToString & Delim
            WorkLine += Format(AcuteData(RecI, 8), "0.0###e+00").ToString & Delim
            WorkLine += Format(AcuteData(RecI, 9), "0.0###e+00").ToString & Delim
            WorkLine += Format(AcuteData(RecI, 10), "0.0###e+00").ToString & Delim
            WorkLine += Format(AcuteData(RecI, 11), "0.0###e+00").ToString & Delim
            WorkLine += Format(AcuteData(RecI, 12), "0.0###e+00").ToString & Delim
            WorkLine += Format(AcuteData(RecI, 13), "0.0###e+00").ToString & Delim
            WorkLine += Format(AcuteData(RecI, 14), "0.0###e+00").ToString & Delim
            WorkLine += Format(AcuteData(RecI, 15), "0.0###e+00").ToString & Delim
            WorkLine += Format(AcuteData(RecI, 16), "0.0###e+00").ToString & Delim
            WorkLine += Format(AcuteData(RecI, 17), "0.0###e+00").ToString & Delim
            WorkLine += Format(AcuteData(RecI, 18), "0.0###e+00").ToString & Delim
            WorkLine += Format(AcuteData(RecI, 19), "0.0###e+00").ToString & Delim

            ' MaxHI is the largest of the 14 endpoint sums, compared through late binding on
            ' Object cells. With CV 0.02, CNS 0.07 and the others 0, it is 0.07.
            MaxHI = AcuteData(RecI, 6)
            If MaxHI < AcuteData(RecI, 7) Then MaxHI = AcuteData(RecI, 7)
            If MaxHI < AcuteData(RecI, 8) Then MaxHI = AcuteData(RecI, 8)
            If MaxHI < AcuteData(RecI, 9) Then MaxHI = AcuteData(RecI, 9)
            If MaxHI < AcuteData(RecI, 10) Then MaxHI = AcuteData(RecI, 10)
            If MaxHI < AcuteData(RecI, 11) Then MaxHI = AcuteData(RecI, 11)
            If MaxHI < AcuteData(RecI, 12) Then MaxHI = AcuteData(RecI, 12)
            If MaxHI < AcuteData(RecI, 13) Then MaxHI = AcuteData(RecI, 13)
            If MaxHI < AcuteData(RecI, 14) Then MaxHI = AcuteData(RecI, 14)
            If MaxHI < AcuteData(RecI, 15) Then MaxHI = AcuteData(RecI, 15)
            If MaxHI < AcuteData(RecI, 16) Then MaxHI = AcuteData(RecI, 16)
            If MaxHI < AcuteData(RecI, 17) Then MaxHI = AcuteData(RecI, 17)
            If MaxHI < AcuteData(RecI, 18) Then MaxHI = AcuteData(RecI, 18)
            If MaxHI < AcuteData(RecI, 19) Then MaxHI = AcuteData(RecI, 19)
            WorkLine += Format(MaxHI, "0.0###e+00").ToString
            ' RecI + 1 turns the 0-based row into the receptor number that RecInd uses. The
            ' by-source copy of the row is prefixed with SrcName.
            If RecInd = -1 Then
                OutStm.WriteLine(WorkLine)
                If SrcName <> "All" Then OutStm1.WriteLine(SrcName & Delim & WorkLine)
            ElseIf RecInd = RecI + 1 Then
                OutStm.WriteLine(WorkLine)
                If SrcName <> "All" Then OutStm1.WriteLine(SrcName & Delim & WorkLine)
            End If
        Next RecI
        OutStm.Close()
        OutStm1.Close()
        sboutlog.AppendLine("Acute risk breakdown by pollutant and receptor saved to: " & OutputPath & "\" & Title & "NCAcuteRisk.csv")
        sboutlog.AppendLine("Acute risk total by receptor saved to: " & OutputPath & "\" & Title & "NCAcuteRiskSumByRec.csv")
        If SrcName <> "All" Then
            sboutlog.AppendLine("Acute risk total by receptor and source saved to: " & OutputPath & "\" & Title & "NCAcuteRiskSumByRecBySrc.csv")

        ElseIf Not TAppend Then
            ' For "All", the by-source file was opened, which creates it, but nothing was written
            ' to it, so it is removed unless it holds the rows of earlier runs.
            File.Delete(OutputPath & "\" & Title & "NCAcuteRiskSumByRecBySrc.csv")
        End If

        ' Printed only after every output file has been closed.
        Console.WriteLine("Writing acute results to file")
    End Sub
#End Region


End Module
