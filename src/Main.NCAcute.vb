' Computes acute non-cancer hazard indices per target organ for each pollutant record in the
' GLCList file and writes them to a CSV report. Each record's concentration is scaled by a factor
' from the shared rectArrayPol table and divided by that pollutant's acute REL. The ratio goes
' only into the organ columns flagged for the pollutant. GLC records are matched to rectArrayPol
' rows by position, so record i reads row i + 2, and both sources must list pollutants in the same
' order. A line naming the output path is added to sboutlog once the file is closed.
Imports System.IO
Imports System.Text

Partial Module Main

    Public Sub NCAcuteCalculateRisk()
        Dim line As String
        Dim Tline As String
        Dim fields() As String
        Dim i As Integer
        Dim DelimChar As String
        Dim AcuteGLC As Double
        Dim HIs As TOHIs
        Dim THQs As TOHQinh
        Dim AcuteREL As Single
        Dim ScenarioName As String

        i = 0
        ' StreamWriter with only a path creates the file or overwrites an existing one, so each
        ' run replaces the previous NCAcuteRisk.csv for the same Title.
        Dim file As New System.IO.StreamWriter(OutputPath + "\" + Title + "NCAcuteRisk.csv")

        DelimChar = ","

        ' The first line carries the program version, run date and input file name; the second is
        ' the column header, whose 21 names match the 21 values built per record below.
        line = "*HARP - HRACalc v" + version + " " + currdate + " - Acute Risk -" + FileInputName
        file.WriteLine(line)
        line = "INDEX,GRP1,GRP2,POLID,POLABBREV,CONC,SCENARIO,CV,CNS,IMMUN,KIDNEY,GILV,REPRO/DEVEL,RESP,SKIN,EYE,BONE/TEETH,ENDO,BLOOD,ODOR,GENERAL"
        file.WriteLine(line)

        ' TextFieldParser splits each GLCList line on commas and honours quoted fields, so a comma
        ' inside a quoted name does not shift the column positions used below.
        Using MyReader As New Microsoft.VisualBasic.FileIO.TextFieldParser(GLCList)
            MyReader.TextFieldType = FileIO.FieldType.Delimited
            MyReader.Delimiters = New String() {","}

            While Not MyReader.EndOfData
                Tline = ""
                fields = MyReader.ReadFields()

                ' Copies fields 0–3 unchanged and re-quotes field 4 so it stays one CSV cell;
                ' field 5 is skipped, and CONC is Val of field 6, which becomes 0 if the text is
                ' not numeric.
                Tline = fields(0).ToString + DelimChar + fields(1).ToString + DelimChar + fields(2).ToString + DelimChar + fields(3).ToString + DelimChar + Chr(34) + fields(4).ToString + Chr(34) + DelimChar + Val(fields(6)).ToString + DelimChar

                ' The record's concentration times column 77 of the matching pollutant row, e.g. 2
                ' × 0.5 = 1.0; Val turns blank or non-numeric cells into 0, giving a GLC of 0.
                AcuteGLC = Val(fields(6)) * Val(rectArrayPol(i + 2, 77))
                'Default GLC false
                THQs.CV = False
                THQs.CNS = False
                THQs.IMMUN = False
                THQs.KIDNEY = False
                THQs.GILV = False
                THQs.REPRODEVEL = False
                THQs.RESP = False
                THQs.SKIN = False
                THQs.EYE = False
                THQs.BONETEETH = False
                THQs.ENDO = False
                THQs.BLOOD = False
                THQs.ODOR = False
                THQs.GENERAL = False
                'Cardiovascular
                If rectArrayPol(i + 2, 9) Then THQs.CV = True
                'CNS
                If rectArrayPol(i + 2, 10) Then THQs.CNS = True
                'Immunological
                If rectArrayPol(i + 2, 11) Then THQs.IMMUN = True
                'Urinary/Kidney
                If rectArrayPol(i + 2, 12) Then THQs.KIDNEY = True
                'GI/Liver
                If rectArrayPol(i + 2, 13) Then THQs.GILV = True
                'Reproductive/Developmental
                If rectArrayPol(i + 2, 14) Then THQs.REPRODEVEL = True
                'Respiratory
                If rectArrayPol(i + 2, 15) Then THQs.RESP = True
                'Skin
                If rectArrayPol(i + 2, 16) Then THQs.SKIN = True
                'Eyes
                If rectArrayPol(i + 2, 17) Then THQs.EYE = True
                'Bones/Teeth
                If rectArrayPol(i + 2, 18) Then THQs.BONETEETH = True
                'Endocrine
                If rectArrayPol(i + 2, 19) Then THQs.ENDO = True
                'Blood
                If rectArrayPol(i + 2, 20) Then THQs.BLOOD = True
                'Odor
                If rectArrayPol(i + 2, 21) Then THQs.ODOR = True
                'General
                If rectArrayPol(i + 2, 22) Then THQs.GENERAL = True

                ' THQs and HIs are declared once outside the loop, so they are cleared for every
                ' record; the flag tests only ever set True, and without the reset a previous
                ' pollutant's organs and values would carry over.
                HIs.CV = 0
                HIs.CNS = 0
                HIs.IMMUN = 0
                HIs.KIDNEY = 0
                HIs.GILV = 0
                HIs.REPRODEVEL = 0
                HIs.RESP = 0
                HIs.SKIN = 0
                HIs.EYE = 0
                HIs.BONETEETH = 0
                HIs.ENDO = 0
                HIs.BLOOD = 0
                HIs.ODOR = 0
                HIs.GENERAL = 0

                ' Column 5 holds the acute REL; the same value divides the GLC for every flagged
                ' organ.
                AcuteREL = Val(rectArrayPol(i + 2, 5)) 'ACUTE

                ' Each organ whose flag is set gets the same quotient, and unflagged organs keep
                ' 0, e.g. GLC 1.0 with REL 4 gives 0.25 in every flagged column.
                If THQs.CV Then
                    HIs.CV = AcuteGLC / AcuteREL
                End If

                If THQs.CNS Then
                    HIs.CNS = AcuteGLC / AcuteREL
                End If

                If THQs.IMMUN Then
                    HIs.IMMUN = AcuteGLC / AcuteREL
                End If

                If THQs.KIDNEY Then
                    HIs.KIDNEY = AcuteGLC / AcuteREL
                End If

                If THQs.GILV Then
                    HIs.GILV = AcuteGLC / AcuteREL
                End If

                If THQs.REPRODEVEL Then
                    HIs.REPRODEVEL = AcuteGLC / AcuteREL
                End If

                If THQs.RESP Then
                    HIs.RESP = AcuteGLC / AcuteREL
                End If

                If THQs.SKIN Then
                    HIs.SKIN = AcuteGLC / AcuteREL
                End If

                If THQs.EYE Then
                    HIs.EYE = AcuteGLC / AcuteREL
                End If

                If THQs.BONETEETH Then
                    HIs.BONETEETH = AcuteGLC / AcuteREL
                End If

                If THQs.ENDO Then
                    HIs.ENDO = AcuteGLC / AcuteREL
                End If

                If THQs.BLOOD Then
                    HIs.BLOOD = AcuteGLC / AcuteREL
                End If

                If THQs.ODOR Then
                    HIs.ODOR = AcuteGLC / AcuteREL
                End If

                If THQs.GENERAL Then
                    HIs.GENERAL = AcuteGLC / AcuteREL
                End If
                ' ScenarioUD is appended to a fixed prefix, so every row from one run has the same
                ' scenario label.
                ScenarioName = "NonCancerAcute" + ScenarioUD
                Tline = Tline + ScenarioName + DelimChar 'scenario

                ' "0.0###e+00" writes at least one and at most four decimals with a signed
                ' two-digit exponent, so 0.25 becomes 2.5e-01 and an unflagged 0 becomes 0.0e+00.
                Tline = Tline + Format(HIs.CV, "0.0###e+00").ToString + DelimChar + _
                    Format(HIs.CNS, "0.0###e+00").ToString + DelimChar + _
                    Format(HIs.IMMUN, "0.0###e+00").ToString + DelimChar + _
                    Format(HIs.KIDNEY, "0.0###e+00").ToString + DelimChar
                Tline = Tline + Format(HIs.GILV, "0.0###e+00").ToString + DelimChar + _
                    Format(HIs.REPRODEVEL, "0.0###e+00").ToString + DelimChar + _
                    Format(HIs.RESP, "0.0###e+00").ToString + DelimChar
                Tline = Tline + Format(HIs.SKIN, "0.0###e+00").ToString + DelimChar + _
                    Format(HIs.EYE, "0.0###e+00").ToString + DelimChar + _
                    Format(HIs.BONETEETH, "0.0###e+00").ToString + DelimChar
                Tline = Tline + Format(HIs.ENDO, "0.0###e+00").ToString + DelimChar + _
                    Format(HIs.BLOOD, "0.0###e+00").ToString + DelimChar + _
                    Format(HIs.ODOR, "0.0###e+00").ToString + DelimChar + _
                    Format(HIs.GENERAL, "0.0###e+00").ToString

                ' One output row per GLC record, in input order.
                file.WriteLine(Tline)

                ' Advancing i once per record keeps the next record aligned with the next
                ' rectArrayPol row.
                i = i + 1
            End While
        End Using

        ' The writer is closed only after every GLC record has been processed, which flushes
        ' buffered rows to disk before the path is logged.
        file.Close()
        sboutlog.AppendLine("Acute risk saved to: " + OutputPath + "\" + Title + "NCAcuteRisk.csv")
        Console.WriteLine("Writing acute results to file")
    End Sub


End Module
