' Computes 8-hour chronic noncancer hazard values for each receptor and pollutant from fixed-width
' plot files and writes them to CSV files. In the first pass, each pollutant's plot file is read
' line by line. Each receptor concentration is turned into per-organ values using that pollutant's
' REL and organ flags from rectArrayPol. A detail line is written, and the values are added into
' arDataOut1 by receptor position. In the second pass, those totals are written per receptor with
' their largest organ value, and also to a cumulative per-source file when one source is selected.
' The routine depends on module state set before the call, such as SrcName, OutputPath, Title,
' TotalRec, RecInd, TAppend and GLCAdjFactor, and any exception ends it with a logged message.
Option Strict Off
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.Text
Partial Module Main

#Region "Calculations"
    Sub NCChronic8HrCalculateRiskAERMOD()
        'This subroutine calculates risks from file inputs on a PLOTFILE and outputs risk by pollutant and receptor
        Try
            ' SrcNum counts pollutants from 0, while their data sits in rectArrayPol row SrcNum +
            ' 2, so the first pollutant reads row 2.
            Dim SrcNum As Integer
            ' tRiskRec is the 1-based position of the current data line within the current plot
            ' file; it serves as the receptor number and picks row tRiskRec - 1 of arDataOut1, so
            ' receptors must appear in the same order in every pollutant's file for the sums to
            ' line up.
            Dim tRiskRec As Integer, isect As Integer

            Dim Outfile1 As StreamWriter, Outfile2 As StreamWriter, Outfile3 As StreamWriter, LineInput As StreamReader
            Dim delimiter1 As String, outstring As String

            ' One row per receptor: columns 0 to 5 are identifiers and columns 6 to 19 are the 14
            ' organ totals summed over pollutants. As Object elements they start as Nothing, and
            ' with Option Strict Off the first += treats Nothing as zero.
            Dim arDataOut1(,) As Object
            Dim date8Hr As String, Targetstring As String, ScenarioName As String, RecString As String
            Dim Conc As Double, AORMaxCount As Integer

            ' TOHQ holds the 14 organ flags and TOHI the 14 matching values for one pollutant at
            ' one receptor; both are reset on every data line so nothing carries over between
            ' receptors or pollutants.
            Dim TOHI As TOHIs
            Dim TOHQ As TOHQinh, OutputFileName As String, rel As String

            Dim X As Double, Y As Double
            Dim RECORD As String
            Dim LocID As String, REL8Hr As Single
            tRiskRec = 0
            delimiter1 = ","


            '============================================GNC 8HR===========================================================
            'Do for All receptors, and for each Source

            'SHOW 8-HR NON-CANCER RISK BY REC and TOTAL
            'Setup files by source type, array to hold information

            If SrcName <> "All" Then
                ' With a single source selected, its name prefixes the file, so runs for different
                ' sources write separate detail files.
                OutputFileName = OutputPath & "\" & SrcName & "." & Title & "NCChronic8HrRisk.csv"
            Else
                OutputFileName = OutputPath & "\" & Title & "NCChronic8HrRisk.csv"
            End If
            ' Opened without an append flag, so an existing file of this name is replaced.
            Outfile1 = New StreamWriter(OutputFileName)

            ' The title line begins with an asterisk, the same marker this routine treats as a
            ' header line when it reads plot files.
            Targetstring = "*HARP - HRACalc v" & version & " " & currdate & " - 8-Hour Chronic Risk -" & FileInputName
            Outfile1.WriteLine(Targetstring)
            ' REC receives tRiskRec, GRP the text from columns 80 to 87 of the plot line and NETID
            ' the text from columns 100 to 107, followed by the 14 organ columns in the same order
            ' as the flags below.
            Targetstring = "REC,GRP,NETID,X,Y,CONC,POLID,POLABBREV,SCENARIO,CV,CNS,IMMUN,KIDNEY,GILV,REPRO/DEVEL,RESP,SKIN,EYE,BONE/TEETH,ENDO,BLOOD,ODOR,GENERAL"
            Outfile1.WriteLine(Targetstring)
            ' Rows run from 0 to TotalRec - 1 and columns from 0 to 19. A plot file with more data
            ' lines than TotalRec makes tRiskRec - 1 pass the last row, the assignment throws, and
            ' the run ends in the Catch.
            ReDim arDataOut1(TotalRec - 1, 19)


            'Do for each Pollutant
            For SrcNum = 0 To xmlPollutantNum(0).InnerText - 1
                ' Each pass handles one pollutant, the count being XML text converted implicitly
                ' for the loop bound. isect picks the column of rectArrayGLCs holding the plot
                ' file path: 2 when POSTFILE8 is set, 0 otherwise.
                If POSTFILE8 = True Then ' 8 hour calcs
                    isect = 2
                Else ' regular 1-hour calcs
                    isect = 0
                End If
                ' Each pollutant's file is opened here and closed at the end of the same pass.
                LineInput = New StreamReader(rectArrayGLCs(SrcNum, isect))
                Do While LineInput.Peek >= 0
                    outstring = ""
                    RECORD = LineInput.ReadLine
                    ' Lines starting with an asterisk are headers; each one resets tRiskRec, so
                    ' numbering restarts at 1 on the next data line and every file fills
                    ' arDataOut1 from row 0.
                    rel = VB.Left(RECORD, 1)
                    If rel = "*" Then
                        tRiskRec = 0
                    End If


                    If rel <> "*" Then

                        ' Example: the first data line after the header block gets tRiskRec 1 and
                        ' fills row 0.
                        tRiskRec = tRiskRec + 1

                        ' Fields are fixed width with 1-based Mid positions: X in 1 to 14, Y in 15
                        ' to 28, concentration in 29 to 42. They convert implicitly to Double, so
                        ' a non-numeric or empty field, as on a short line, throws and ends the
                        ' run through the Catch.
                        Conc = Mid(RECORD, 29, 14)
                        LocID = RTrim(Mid(RECORD, 80, 8))

                        X = VB.Left(RECORD, 14)
                        Y = Mid(RECORD, 15, 14)

                        date8Hr = RTrim(Mid(RECORD, 100, 8))

                        'For each receptor, write to text file, 
                        outstring = tRiskRec.ToString & delimiter1 & LocID & delimiter1 & date8Hr _
                            & delimiter1 & X.ToString & delimiter1 & Y.ToString & delimiter1 _
                            & Conc.ToString & delimiter1 & rectArrayPol(SrcNum + 2, 0).ToString & delimiter1 & Chr(34) _
                            & rectArrayPol(SrcNum + 2, 1).ToString & Chr(34) & delimiter1

                        TOHQ.CV = False
                        TOHQ.CNS = False
                        TOHQ.IMMUN = False
                        TOHQ.KIDNEY = False
                        TOHQ.GILV = False
                        TOHQ.REPRODEVEL = False
                        TOHQ.RESP = False
                        TOHQ.SKIN = False
                        TOHQ.EYE = False
                        TOHQ.BONETEETH = False
                        TOHQ.ENDO = False
                        TOHQ.BLOOD = False
                        TOHQ.ODOR = False
                        TOHQ.GENERAL = False

                        ' Columns 80 to 93 of the pollutant row hold the organ flags in header
                        ' order from CV to GENERAL; an organ counts only when its stored value
                        ' compares equal to True.
                        If rectArrayPol(SrcNum + 2, 80) = True Then TOHQ.CV = True
                        If rectArrayPol(SrcNum + 2, 81) = True Then TOHQ.CNS = True
                        If rectArrayPol(SrcNum + 2, 82) = True Then TOHQ.IMMUN = True
                        If rectArrayPol(SrcNum + 2, 83) = True Then TOHQ.KIDNEY = True
                        If rectArrayPol(SrcNum + 2, 84) = True Then TOHQ.GILV = True
                        If rectArrayPol(SrcNum + 2, 85) = True Then TOHQ.REPRODEVEL = True
                        If rectArrayPol(SrcNum + 2, 86) = True Then TOHQ.RESP = True
                        If rectArrayPol(SrcNum + 2, 87) = True Then TOHQ.SKIN = True
                        If rectArrayPol(SrcNum + 2, 88) = True Then TOHQ.EYE = True
                        If rectArrayPol(SrcNum + 2, 89) = True Then TOHQ.BONETEETH = True
                        If rectArrayPol(SrcNum + 2, 90) = True Then TOHQ.ENDO = True
                        If rectArrayPol(SrcNum + 2, 91) = True Then TOHQ.BLOOD = True
                        If rectArrayPol(SrcNum + 2, 92) = True Then TOHQ.ODOR = True
                        If rectArrayPol(SrcNum + 2, 93) = True Then TOHQ.GENERAL = True

                        TOHI.CV = 0
                        TOHI.CNS = 0
                        TOHI.IMMUN = 0
                        TOHI.KIDNEY = 0
                        TOHI.GILV = 0
                        TOHI.REPRODEVEL = 0
                        TOHI.RESP = 0
                        TOHI.SKIN = 0
                        TOHI.EYE = 0
                        TOHI.BONETEETH = 0
                        TOHI.ENDO = 0
                        TOHI.BLOOD = 0
                        TOHI.ODOR = 0
                        TOHI.GENERAL = 0

                        ' Val returns 0 for non-numeric text. A zero divisor then gives an
                        ' infinite or NaN Double rather than an exception. Example: Conc 3.0,
                        ' REL8Hr 60, GLCAdjFactor 1 gives 0.05 for each flagged organ and 0 for
                        ' the rest.
                        REL8Hr = Val(rectArrayPol(SrcNum + 2, 79))

                        ' Every flagged organ gets the same value, the concentration over the REL
                        ' from column 79 scaled by GLCAdjFactor; unflagged organs keep the 0 set
                        ' above, so a pollutant adds only to its own organs.
                        If TOHQ.CV = True Then TOHI.CV = Conc / REL8Hr * GLCAdjFactor
                        If TOHQ.CNS = True Then TOHI.CNS = Conc / REL8Hr * GLCAdjFactor
                        If TOHQ.IMMUN = True Then TOHI.IMMUN = Conc / REL8Hr * GLCAdjFactor
                        If TOHQ.KIDNEY = True Then TOHI.KIDNEY = Conc / REL8Hr * GLCAdjFactor
                        If TOHQ.GILV = True Then TOHI.GILV = Conc / REL8Hr * GLCAdjFactor
                        If TOHQ.REPRODEVEL = True Then TOHI.REPRODEVEL = Conc / REL8Hr * GLCAdjFactor
                        If TOHQ.RESP = True Then TOHI.RESP = Conc / REL8Hr * GLCAdjFactor
                        If TOHQ.SKIN = True Then TOHI.SKIN = Conc / REL8Hr * GLCAdjFactor
                        If TOHQ.EYE = True Then TOHI.EYE = Conc / REL8Hr * GLCAdjFactor
                        If TOHQ.BONETEETH = True Then TOHI.BONETEETH = Conc / REL8Hr * GLCAdjFactor
                        If TOHQ.ENDO = True Then TOHI.ENDO = Conc / REL8Hr * GLCAdjFactor
                        If TOHQ.BLOOD = True Then TOHI.BLOOD = Conc / REL8Hr * GLCAdjFactor
                        If TOHQ.ODOR = True Then TOHI.ODOR = Conc / REL8Hr * GLCAdjFactor
                        If TOHQ.GENERAL = True Then TOHI.GENERAL = Conc / REL8Hr * GLCAdjFactor

                        ' The same scenario label goes into the detail line and column 5 of the
                        ' receptor row.
                        ScenarioName = "NonCancer8HrChronic" & ScenarioUD
                        outstring = outstring & ScenarioName & delimiter1
                        ' The format keeps one fixed and up to four optional decimals in
                        ' scientific notation: 0.05 prints as 5.0e-02, 0.000123456 as 1.2346e-04
                        ' and 0 as 0.0e+00.
                        outstring = outstring & Format(TOHI.CV, "0.0###e+00").ToString & delimiter1 _
                            & Format(TOHI.CNS, "0.0###e+00").ToString & delimiter1 & Format(TOHI.IMMUN, "0.0###e+00").ToString & delimiter1 _
                            & Format(TOHI.KIDNEY, "0.0###e+00").ToString & delimiter1
                        outstring = outstring & Format(TOHI.GILV, "0.0###e+00").ToString & delimiter1 _
                            & Format(TOHI.REPRODEVEL, "0.0###e+00").ToString & delimiter1 & Format(TOHI.RESP, "0.0###e+00").ToString & delimiter1
                        outstring = outstring & Format(TOHI.SKIN, "0.0###e+00").ToString & delimiter1 _
                            & Format(TOHI.EYE, "0.0###e+00").ToString & delimiter1 & Format(TOHI.BONETEETH, "0.0###e+00").ToString & delimiter1
                        outstring = outstring & Format(TOHI.ENDO, "0.0###e+00").ToString & delimiter1 _
                            & Format(TOHI.BLOOD, "0.0###e+00").ToString & delimiter1 & Format(TOHI.ODOR, "0.0###e+00").ToString & delimiter1 _
                            & Format(TOHI.GENERAL, "0.0###e+00").ToString

                        'write to text file if its all receptors or a specific receptor
                        If RecInd = -1 Then
                            ' RecInd -1 writes every receptor; any other value writes only the
                            ' line whose tRiskRec equals it, giving one line per pollutant for
                            ' that receptor. The totals below are filled for all receptors either
                            ' way.
                            Outfile1.WriteLine(outstring)
                        ElseIf RecInd = tRiskRec Then
                            Outfile1.WriteLine(outstring)
                        End If

                        'Load data into arrays for Receptor output
                        arDataOut1(tRiskRec - 1, 0) = tRiskRec.ToString
                        ' Identifier columns are overwritten by each pollutant, so a row keeps the
                        ' values from the last file read.
                        arDataOut1(tRiskRec - 1, 1) = LocID
                        arDataOut1(tRiskRec - 1, 2) = date8Hr
                        arDataOut1(tRiskRec - 1, 3) = X.ToString
                        arDataOut1(tRiskRec - 1, 4) = Y.ToString
                        arDataOut1(tRiskRec - 1, 5) = ScenarioName
                        ' Organ totals add across pollutants: if two pollutants flag CV at
                        ' receptor 1 with 0.05 and 0.02, column 6 of row 0 ends at 0.07.
                        arDataOut1(tRiskRec - 1, 6) += TOHI.CV
                        arDataOut1(tRiskRec - 1, 7) += TOHI.CNS
                        arDataOut1(tRiskRec - 1, 8) += TOHI.IMMUN
                        arDataOut1(tRiskRec - 1, 9) += TOHI.KIDNEY
                        arDataOut1(tRiskRec - 1, 10) += TOHI.GILV
                        arDataOut1(tRiskRec - 1, 11) += TOHI.REPRODEVEL
                        arDataOut1(tRiskRec - 1, 12) += TOHI.RESP
                        arDataOut1(tRiskRec - 1, 13) += TOHI.SKIN
                        arDataOut1(tRiskRec - 1, 14) += TOHI.EYE
                        arDataOut1(tRiskRec - 1, 15) += TOHI.BONETEETH
                        arDataOut1(tRiskRec - 1, 16) += TOHI.ENDO
                        arDataOut1(tRiskRec - 1, 17) += TOHI.BLOOD
                        arDataOut1(tRiskRec - 1, 18) += TOHI.ODOR
                        arDataOut1(tRiskRec - 1, 19) += TOHI.GENERAL

                    End If
                Loop
                LineInput.Close()
            Next
            'Write All and By source output
            Outfile1.Close()

            'Write Total Chronic Risk by Receptor to .csv

            If SrcName <> "All" Then '  if we selected a source to run...
                ' Same naming rule as the detail file: a selected source prefixes the name.
                OutputFileName = OutputPath & "\" & SrcName & "." & Title & "NCChronic8HrRiskSumByRec.csv"
            Else '  otherwise we want to sum overall
                OutputFileName = OutputPath & "\" & Title & "NCChronic8HrRiskSumByRec.csv"
            End If

            ' Replaced on each run, unlike the cumulative file below, which keeps earlier rows
            ' when TAppend is set.
            Outfile2 = New StreamWriter(OutputFileName)

            'outfile3 is the cumulative file
            Outfile3 = New StreamWriter(OutputPath & "\" & Title & "NCChronic8HrRiskSumByRecBySrc.csv", TAppend)
            delimiter1 = ","
            Targetstring = "*HARP - HRACalc v" & version & " " & currdate & " - Chronic 8Hr Risk -" & FileInputName
            Outfile2.WriteLine(Targetstring)

            ' No CONC or pollutant columns here, since each row is a sum over all pollutants;
            ' MAXHI is added at the end.
            Targetstring = "REC,GRP,NETID,X,Y,SCENARIO,CV,CNS,IMMUN,KIDNEY,GILV,REPRO/DEVEL,RESP,SKIN,EYE,BONE/TEETH,ENDO,BLOOD,ODOR,GENERAL,MAXHI"
            Outfile2.WriteLine(Targetstring)

            ' Headers for the cumulative file are written only when it starts fresh, and only for
            ' a selected source, the one case in which rows are written to it.
            If TAppend = True Then
                'This prevents writing multiple headers to file
            Else
                Targetstring = "*HARP - HRACalc v" & version & " " & currdate & " - Chronic 8Hr Risk by Receptor and Source -" & FileInputName

                If SrcName <> "All" Then
                    Outfile3.WriteLine(Targetstring)
                End If
                Targetstring = "SRC,REC,GRP,NETID,X,Y,SCENARIO,CV,CNS,IMMUN,KIDNEY,GILV,REPRO/DEVEL,RESP,SKIN,EYE,BONE/TEETH,ENDO,BLOOD,ODOR,GENERAL,MAXHI"
                If SrcName <> "All" Then
                    Outfile3.WriteLine(Targetstring)
                End If
            End If

            'Write maximum for each Receptor
            For AORMaxCount = 0 To TotalRec - 1
                Dim AORMax As Double
                ' Columns 0 to 5 are copied as text, and columns 6 to 19 are formatted as in the
                ' detail file.
                RecString = arDataOut1(AORMaxCount, 0) & delimiter1
                RecString = RecString + arDataOut1(AORMaxCount, 1) & delimiter1
                RecString = RecString + arDataOut1(AORMaxCount, 2) & delimiter1
                RecString = RecString + arDataOut1(AORMaxCount, 3) & delimiter1
                RecString = RecString + arDataOut1(AORMaxCount, 4) & delimiter1
                RecString = RecString + arDataOut1(AORMaxCount, 5) & delimiter1
                RecString = RecString & Format(arDataOut1(AORMaxCount, 6), "0.0###e+00").ToString & delimiter1
                RecString = RecString & Format(arDataOut1(AORMaxCount, 7), "0.0###e+00").ToString & delimiter1
                RecString = RecString & Format(arDataOut1(AORMaxCount, 8), "0.0###e+00").ToString & delimiter1
                RecString = RecString & Format(arDataOut1(AORMaxCount, 9), "0.0###e+00").ToString & delimiter1
                RecString = RecString & Format(arDataOut1(AORMaxCount, 10), "0.0###e+00").ToString & delimiter1
                RecString = RecString & Format(arDataOut1(AORMaxCount, 11), "0.0###e+00").ToString & delimiter1
                RecString = RecString & Format(arDataOut1(AORMaxCount, 12), "0.0###e+00").ToString & delimiter1
                RecString = RecString & Format(arDataOut1(AORMaxCount, 13), "0.0###e+00").ToString & delimiter1
                RecString = RecString & Format(arDataOut1(AORMaxCount, 14), "0.0###e+00").ToString & delimiter1
                RecString = RecString & Format(arDataOut1(AORMaxCount, 15), "0.0###e+00").ToString & delimiter1
                RecString = RecString & Format(arDataOut1(AORMaxCount, 16), "0.0###e+00").ToString & delimiter1
                RecString = RecString & Format(arDataOut1(AORMaxCount, 17), "0.0###e+00").ToString & delimiter1
                RecString = RecString & Format(arDataOut1(AORMaxCount, 18), "0.0###e+00").ToString & delimiter1
                RecString = RecString & Format(arDataOut1(AORMaxCount, 19), "0.0###e+00").ToString & delimiter1
                ' The largest organ total is found by starting from CV and raising the value
                ' whenever a later column is larger. Example: CV 0.07, RESP 0.12 and the rest 0
                ' give MAXHI 1.2e-01.
                AORMax = arDataOut1(AORMaxCount, 6)

                If AORMax < arDataOut1(AORMaxCount, 7) Then AORMax = arDataOut1(AORMaxCount, 7)
                If AORMax < arDataOut1(AORMaxCount, 8) Then AORMax = arDataOut1(AORMaxCount, 8)
                If AORMax < arDataOut1(AORMaxCount, 9) Then AORMax = arDataOut1(AORMaxCount, 9)
                If AORMax < arDataOut1(AORMaxCount, 10) Then AORMax = arDataOut1(AORMaxCount, 10)
                If AORMax < arDataOut1(AORMaxCount, 11) Then AORMax = arDataOut1(AORMaxCount, 11)
                If AORMax < arDataOut1(AORMaxCount, 12) Then AORMax = arDataOut1(AORMaxCount, 12)
                If AORMax < arDataOut1(AORMaxCount, 13) Then AORMax = arDataOut1(AORMaxCount, 13)
                If AORMax < arDataOut1(AORMaxCount, 14) Then AORMax = arDataOut1(AORMaxCount, 14)
                If AORMax < arDataOut1(AORMaxCount, 15) Then AORMax = arDataOut1(AORMaxCount, 15)
                If AORMax < arDataOut1(AORMaxCount, 16) Then AORMax = arDataOut1(AORMaxCount, 16)
                If AORMax < arDataOut1(AORMaxCount, 17) Then AORMax = arDataOut1(AORMaxCount, 17)
                If AORMax < arDataOut1(AORMaxCount, 18) Then AORMax = arDataOut1(AORMaxCount, 18)
                If AORMax < arDataOut1(AORMaxCount, 19) Then AORMax = arDataOut1(AORMaxCount, 19)
                RecString = RecString & Format(AORMax, "0.0###e+00").ToString
                ' RecInd -1 writes every receptor; otherwise only row RecInd - 1 is written, as
                ' rows count from 0 and receptor numbers from 1. The cumulative file gets the same
                ' line prefixed with the source name.
                If RecInd = -1 Then
                    Outfile2.WriteLine(RecString)
                    'Only write this if output for a specific source
                    If SrcName <> "All" Then
                        'Write to cumulative file the source name, then the receptor line
                        Outfile3.WriteLine(SrcName & delimiter1 & RecString)
                    End If
                ElseIf RecInd = AORMaxCount + 1 Then
                    Outfile2.WriteLine(RecString)
                    'Only write this if output for a specific source
                    If SrcName <> "All" Then
                        'Write to cumulative file the source name, then the receptor line
                        Outfile3.WriteLine(SrcName & delimiter1 & RecString)
                    End If
                End If
            Next AORMaxCount

            ' Outfile3 is closed even when nothing was written to it, and the deletion below
            ' depends on it being closed.
            Outfile2.Close()
            Outfile3.Close()

            'Write Text output about file names
            sboutlog.AppendLine("Chronic 8-hr risk breakdown by pollutant and receptor saved to: " & OutputPath & "\" _
                                & Title & "NCChronic8HrRisk.csv")
            sboutlog.AppendLine("Chronic 8-hr risk total by receptor saved to: " & OutputPath & "\" _
                                & Title & "NCChronic8HrRiskSumByRec.csv")
            ' Opened without append when every source runs together, the cumulative file was
            ' truncated and received no lines, so it is empty when deleted.
            If SrcName <> "All" Then
                sboutlog.AppendLine("Chronic 8-hr risk total by receptor and source saved to: " & OutputPath & "\" _
                                & Title & "NCChronic8HrRiskSumByRecBySrc.csv")
            ElseIf Not TAppend Then
                ' When every source is run together, there is no per-source breakdown to keep,
                ' unless the file is appended to and holds the rows of earlier runs.
                File.Delete(OutputPath & "\" & Title & "NCChronic8HrRiskSumByRecBySrc.csv")
            End If

            Console.WriteLine("Writing chronic 8hr results to file")
            '=========================================GNC 8HR WRITE DATA FINISHED============================    

        Catch ex As Exception
            ' Every failure in either pass ends here with the same message, including a missing
            ' plot file, an unparseable field or more data lines than TotalRec; Err1 is set to
            ' True for code that checks it.
            sboutlog.AppendLine("Error reading 8-hr plotfile.  Check to make sure the selected file is a plotfile or one is specified.")
            Err1 = True
        End Try

    End Sub
#End Region

End Module
