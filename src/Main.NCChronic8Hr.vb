' Writes the 8-hour chronic non-cancer hazard file: each row of the CSV at GLCList is paired by
' position with a pollutant row of rectArrayPol. The row's concentration is scaled by that
' pollutant's factor, divided by its exposure level and multiplied by GLCAdjFactor. The result
' goes into every endpoint column the pollutant is flagged for, and every other endpoint column
' gets zero. The method relies on module-level state (paths, title, version, GLCList,
' rectArrayPol, GLCAdjFactor, ScenarioUD, sboutlog) being set before it is called.
Partial Module Main

    Public Sub NCChronic8HrCalculateRisk()
        ' Counts rows read from GLCList; row n of the CSV is matched to rectArrayPol row n+2, so
        ' both lists must hold pollutants in the same order.
        Dim index As Integer = 0
        'Chronic 8hr risk calculation
        Dim objWriter As New System.IO.StreamWriter(OutputPath & "\" & Title & "NCChronic8HrRisk.csv")
        Dim strLine As String
        Dim delimiter As String = ","
        strLine = "*HARP - HRACalc v" & version & " " & currdate & " - 8-Hour Chronic Risk -" & FileInputName
        objWriter.WriteLine(strLine)
        ' The 21 header columns must stay in the same order as the fields concatenated into each
        ' row below.
        strLine = "INDEX,GRP1,GRP2,POLID,POLABBREV,CONC,SCENARIO,CV,CNS,IMMUN,KIDNEY,GILV,REPRO/DEVEL,RESP,SKIN,EYE,BONE/TEETH,ENDO,BLOOD,ODOR,GENERAL"
        objWriter.WriteLine(strLine)
        ' No line is skipped, so every line of GLCList, whatever its content, becomes one output
        ' row and advances index.
        Using MyReader As New Microsoft.VisualBasic.FileIO.TextFieldParser(GLCList)
            MyReader.TextFieldType = FileIO.FieldType.Delimited
            MyReader.Delimiters = New String() {","}
            Dim currentRow As String()
            While Not MyReader.EndOfData
                Dim CalcRiskLine As String = ""
                currentRow = MyReader.ReadFields()
                ' The abbreviation is wrapped in double quotes so a comma inside it does not split
                ' the column. The concentration goes through Val, so text gives 0 and "1.5abc"
                ' gives 1.5. A row with fewer than six fields raises an exception.
                CalcRiskLine = currentRow(0).ToString & delimiter & currentRow(1).ToString & delimiter & currentRow(2).ToString & delimiter & currentRow(3).ToString & delimiter & Chr(34) & currentRow(4).ToString & Chr(34) & delimiter & Val(currentRow(5)).ToString & delimiter
                Dim GLC8Hr As Double
                ' The concentration is multiplied by column 77 of the pollutant row, e.g. 2 × 0.5
                ' = 1.
                GLC8Hr = Val(currentRow(5)) * Val(rectArrayPol(index + 2, 77))

                Dim REL8Hr As Single
                Dim dbl As TOHQinh
                ' Every flag is set explicitly on each row so no endpoint carries over from the
                ' previous pollutant.
                dbl.CV = False
                dbl.CNS = False
                dbl.IMMUN = False
                dbl.KIDNEY = False
                dbl.GILV = False
                dbl.REPRODEVEL = False
                dbl.RESP = False
                dbl.SKIN = False
                dbl.EYE = False
                dbl.BONETEETH = False
                dbl.ENDO = False
                dbl.BLOOD = False
                dbl.ODOR = False
                dbl.GENERAL = False


                ' Columns 80 to 93 hold one flag per endpoint, in the same order as the header
                ' from CV to GENERAL; each cell is converted to Boolean.
                If rectArrayPol(index + 2, 80) Then
                    dbl.CV = True
                End If
                If rectArrayPol(index + 2, 81) Then
                    dbl.CNS = True
                End If
                If rectArrayPol(index + 2, 82) Then
                    dbl.IMMUN = True
                End If
                If rectArrayPol(index + 2, 83) Then
                    dbl.KIDNEY = True
                End If
                If rectArrayPol(index + 2, 84) Then
                    dbl.GILV = True
                End If
                If rectArrayPol(index + 2, 85) Then
                    dbl.REPRODEVEL = True
                End If
                If rectArrayPol(index + 2, 86) Then
                    dbl.RESP = True
                End If
                If rectArrayPol(index + 2, 87) Then
                    dbl.SKIN = True
                End If
                If rectArrayPol(index + 2, 88) Then
                    dbl.EYE = True
                End If
                If rectArrayPol(index + 2, 89) Then
                    dbl.BONETEETH = True
                End If
                If rectArrayPol(index + 2, 90) Then
                    dbl.ENDO = True
                End If
                If rectArrayPol(index + 2, 91) Then
                    dbl.BLOOD = True
                End If
                If rectArrayPol(index + 2, 92) Then
                    dbl.ODOR = True
                End If
                If rectArrayPol(index + 2, 93) Then
                    dbl.GENERAL = True
                End If
                Dim TOH As TOHIs
                ' Unflagged endpoints keep zero, which is written as 0.0e+00.
                TOH.CV = 0
                TOH.CNS = 0
                TOH.IMMUN = 0
                TOH.KIDNEY = 0
                TOH.GILV = 0
                TOH.REPRODEVEL = 0
                TOH.RESP = 0
                TOH.SKIN = 0
                TOH.EYE = 0
                TOH.BONETEETH = 0
                TOH.ENDO = 0
                TOH.BLOOD = 0
                TOH.ODOR = 0
                TOH.GENERAL = 0
                ' The exposure level comes from column 79. A zero value does not raise an error
                ' here; the Double division yields infinity or NaN instead.
                REL8Hr = CSng(Val(rectArrayPol(index + 2, 79)))
                If dbl.CV Then
                    ' Hazard quotient = GLC8Hr / REL8Hr × GLCAdjFactor, e.g. 1 / 4 × 1 = 0.25.
                    ' Every flagged endpoint receives this same value.
                    TOH.CV = GLC8Hr / REL8Hr * GLCAdjFactor
                End If
                If dbl.CNS Then
                    TOH.CNS = GLC8Hr / REL8Hr * GLCAdjFactor
                End If
                If dbl.IMMUN Then
                    TOH.IMMUN = GLC8Hr / REL8Hr * GLCAdjFactor
                End If
                If dbl.KIDNEY Then
                    TOH.KIDNEY = GLC8Hr / REL8Hr * GLCAdjFactor
                End If
                If dbl.GILV Then
                    TOH.GILV = GLC8Hr / REL8Hr * GLCAdjFactor
                End If
                If dbl.REPRODEVEL Then
                    TOH.REPRODEVEL = GLC8Hr / REL8Hr * GLCAdjFactor
                End If
                If dbl.RESP Then
                    TOH.RESP = GLC8Hr / REL8Hr * GLCAdjFactor
                End If
                If dbl.SKIN Then
                    TOH.SKIN = GLC8Hr / REL8Hr * GLCAdjFactor
                End If
                If dbl.EYE Then
                    TOH.EYE = GLC8Hr / REL8Hr * GLCAdjFactor
                End If
                If dbl.BONETEETH Then
                    TOH.BONETEETH = GLC8Hr / REL8Hr * GLCAdjFactor
                End If
                If dbl.ENDO Then
                    TOH.ENDO = GLC8Hr / REL8Hr * GLCAdjFactor
                End If
                If dbl.BLOOD Then
                    TOH.BLOOD = GLC8Hr / REL8Hr * GLCAdjFactor
                End If
                If dbl.ODOR Then
                    TOH.ODOR = GLC8Hr / REL8Hr * GLCAdjFactor
                End If
                If dbl.GENERAL Then
                    TOH.GENERAL = GLC8Hr / REL8Hr * GLCAdjFactor
                End If

                ' The scenario column joins a fixed label with the module-level ScenarioUD.
                Dim scenarioud8Hr = "NonCancer8HrChronic" & ScenarioUD
                CalcRiskLine = CalcRiskLine & scenarioud8Hr & delimiter
                ' Values are written in scientific notation with one to four decimals, e.g. 0.25
                ' becomes 2.5e-01.
                CalcRiskLine = CalcRiskLine & Format(TOH.CV, "0.0###e+00").ToString & delimiter & Format(TOH.CNS, "0.0###e+00").ToString & delimiter & Format(TOH.IMMUN, "0.0###e+00").ToString & delimiter & Format(TOH.KIDNEY, "0.0###e+00").ToString & delimiter
                CalcRiskLine = CalcRiskLine & Format(TOH.GILV, "0.0###e+00").ToString & delimiter & Format(TOH.REPRODEVEL, "0.0###e+00").ToString & delimiter & Format(TOH.RESP, "0.0###e+00").ToString & delimiter
                CalcRiskLine = CalcRiskLine & Format(TOH.SKIN, "0.0###e+00").ToString & delimiter & Format(TOH.EYE, "0.0###e+00").ToString & delimiter & Format(TOH.BONETEETH, "0.0###e+00").ToString & delimiter
                CalcRiskLine = CalcRiskLine & Format(TOH.ENDO, "0.0###e+00").ToString & delimiter & Format(TOH.BLOOD, "0.0###e+00").ToString & delimiter & Format(TOH.ODOR, "0.0###e+00").ToString & delimiter & Format(TOH.GENERAL, "0.0###e+00").ToString

                objWriter.WriteLine(CalcRiskLine)

                ' Advanced once per CSV row, keeping the pairing with rectArrayPol in step.
                index = index + 1

            End While
        End Using
        ' Closing flushes the buffered rows to disk before the path is logged.
        objWriter.Close()
        sboutlog.AppendLine("Chronic 8-hr risk saved to: " & OutputPath & "\" & Title & "NCChronic8HrRisk.csv")
        Console.WriteLine("Writing chronic 8hr results to file")

    End Sub


End Module
