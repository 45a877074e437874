' Splits a cancer exposure duration into age bins and counts the records in a receptor file.
' EDBinDistributions fills the bins in age order, with each bin taking part of what the earlier
' bins left. It then stores the bins in the [Global] bin fields and appends a summary to sboutlog.
' PorkCalc reads those fields, so EDBinDistributions must run before it. GetTotalNoReceptor works
' on its own and only reads the file named by rectArrayGLCs(0, 0).
Imports System.Math
Imports System.Text
Imports System.IO


Partial Module Main

    ''' <summary>
    ''' A negative StartAge adds a fixed 0.25-year third trimester bin, which is not counted in
    ''' useage. Worked case: StartAge -0.25 and TotalED 30 give 3rd trimester 0.25, 0&lt;2 = 2,
    ''' 2&lt;9 = 0 (28 years remain, more than 7), 2&lt;16 = 14, 16&lt;30 = 14 and 16 to 70 = 0.
    ''' </summary>
    Sub EDBinDistributions(ByVal StartAge As Single, ByVal TotalED As Single)
        Dim trimeshare As Boolean = False
        Dim ged0to2 As Single, ged2to16 As Single, ged2to9 As Single, _
            ged16to30 As Single, ged16to70 As Single, ged3rdTrimester As Single
        If StartAge >= 0 Then
            ged3rdTrimester = 0
        Else
            ged3rdTrimester = 0.25
        End If

        Dim useage As Single = 0
        If StartAge >= 2 Then
            ged0to2 = 0
        Else
            ' Max clamps a prenatal start to age 0, so only the years after birth decide whether
            ' the 0<2 bin fills. With StartAge -0.25 and TotalED 1, that sum is 1, less than 2, so
            ' the whole TotalED of 1 goes here.
            If Max(StartAge, 0) + TotalED >= 2 Then
                If StartAge < 2 Then
                    If StartAge < 0 Then
                        ged0to2 = 2
                    Else
                        ged0to2 = 2 - StartAge
                    End If
                Else
                    ged0to2 = 2
                End If
            Else
                ged0to2 = TotalED
            End If
        End If
        ' useage is the running total of years already placed, and each later bin works on TotalED
        ' - useage.
        useage = ged0to2
        If StartAge >= 9 Then
            ged2to9 = 0
        Else
            ' The 2<9 bin is used only when 7 years or fewer remain, and trimeshare then sends any
            ' remainder to 2<16. With more than 7 left, 2<9 stays 0 and 2<16 takes the childhood
            ' years. Example: StartAge 5 and TotalED 6 give 2<9 = 9 - 5 = 4 and 2<16 = 6 - 4 = 2.
            If TotalED - useage <= 7 Then
                If StartAge <= 2 Then
                    ged2to9 = TotalED - useage
                Else
                    If StartAge + TotalED < 9 Then
                        ged2to9 = TotalED - useage
                    Else
                        ged2to9 = 9 - StartAge
                    End If
                End If
                trimeshare = True
            Else
                ged2to9 = 0
            End If
        End If

        useage = useage + ged2to9
        If trimeshare = True Then
            If TotalED - useage > 0 Then
                ged2to16 = TotalED - useage
            Else
                ged2to16 = 0
            End If
        Else
            If StartAge >= 16 Then
                ged2to16 = 0
            Else
                If TotalED - useage <= 14 Then
                    If StartAge >= 2 And StartAge < 16 Then
                        If StartAge + TotalED - useage <= 16 Then
                            ged2to16 = TotalED - useage
                        Else
                            ged2to16 = 16 - StartAge
                        End If
                    Else
                        ged2to16 = TotalED - useage
                    End If
                Else
                    ' With more than 14 years left, 2<16 is capped at 14, or at 16 - StartAge when
                    ' the start is after age 2.
                    If StartAge > 2 Then
                        ged2to16 = 16 - StartAge
                    Else
                        ged2to16 = 14
                    End If
                End If
            End If
        End If

        useage = useage + ged2to16
        If StartAge >= 30 Then
            ged16to30 = 0
        Else
            ' When more than 14 years remain at this point, 16<30 gets nothing and all of them go
            ' to the 16 to 70 bin. For a start age from 16 up to 30, this bin is capped at 30 -
            ' StartAge once the exposure reaches age 30.
            If TotalED - useage <= 14 Then
                If StartAge >= 16 And StartAge < 30 Then
                    If StartAge + TotalED >= 30 Then
                        ged16to30 = 30 - StartAge
                    Else
                        ged16to30 = TotalED
                    End If
                Else
                    ged16to30 = TotalED - useage
                End If
            Else
                ged16to30 = 0
            End If
        End If
        useage = useage + ged16to30
        ' Every remainder is either at least 30 or at most 54, so this bin always receives TotalED
        ' - useage.
        If TotalED - useage >= 30 Then
            ged16to70 = TotalED - useage
        ElseIf TotalED - useage <= 54 Then
            ged16to70 = TotalED - useage
        Else
            ged16to70 = 0
        End If
        useage = useage + ged16to70

        [Global].ged3rdTrimester = ged3rdTrimester
        [Global].ged0to2 = ged0to2
        [Global].ged2to9 = ged2to9
        [Global].ged2to16 = ged2to16
        [Global].ged16to30 = ged16to30
        [Global].ged16to70 = ged16to70

        ' Only the cancer scenarios list the bin values. The noncancer ones log a note instead,
        ' and any other Scenario adds just the blank line below.
        Select Case Scenario
            Case "Cancer", "All"
                sboutlog.AppendLine("**********************************")
                sboutlog.AppendLine("EXPOSURE DURATION PARAMETERS FOR CANCER")
                sboutlog.AppendLine("")
                sboutlog.AppendLine("Start Age: " & StartAge.ToString)
                sboutlog.AppendLine("Total Exposure Duration: " & TotalED.ToString)
                sboutlog.AppendLine("")
                sboutlog.AppendLine("Exposure Duration Bin Distribution")
                sboutlog.AppendLine("3rd Trimester Bin: " & ged3rdTrimester.ToString)
                sboutlog.AppendLine("0<2 Years Bin: " & ged0to2.ToString)
                sboutlog.AppendLine("2<9 Years Bin: " & ged2to9.ToString)
                sboutlog.AppendLine("2<16 Years Bin: " & ged2to16.ToString)
                sboutlog.AppendLine("16<30 Years Bin: " & ged16to30.ToString)
                sboutlog.AppendLine("16 to 70 Years Bin: " & ged16to70.ToString)
            Case "NCChronic", "NCChronic8HR", "NCAcute"
                sboutlog.AppendLine("**********************************")
                sboutlog.AppendLine("EXPOSURE DURATION PARAMETERS FOR CANCER")
                sboutlog.AppendLine("**Exposure duration are only adjusted for cancer assessments**")


        End Select

        sboutlog.AppendLine("")

    End Sub

    Public Function GetTotalNoReceptor() As Long
        Dim fullPath As String 'File Path
        Dim strLineOfData As String 'Single line of data from the input file
        Dim sOne As String 'String containing first character of strLineOfData
        Dim cntRec As Integer 'Total number of receptors

        ' The first element of rectArrayGLCs supplies the path of the file that is read.
        fullPath = rectArrayGLCs(0, 0)

        Dim rSR As StreamReader = New StreamReader(fullPath)

        'loop through input file a record at a time
        Do While rSR.Peek() >= 0
            strLineOfData = rSR.ReadLine() 'Read one line at a time
            sOne = Left(strLineOfData, 1) 'Read first character

            ' Lines starting with * are not counted. An empty line has no first character, so Left
            ' returns an empty string and the line is counted.
            If sOne <> "*" Then
                cntRec = cntRec + 1
            End If
        Loop
        rSR.Close()
        Return cntRec
    End Function

End Module
