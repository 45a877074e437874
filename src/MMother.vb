Module MMother
    ''' <summary>
    ''' Returns the mother's milk cancer risk. It returns 0 when the result is NaN, and passes an
    ''' exception on to the caller. An IntakePercentile other than HighEnd or Mean leaves
    ''' DailyIntake at 0, so the result is 0.
    ''' </summary>
    Function MMotherCancerCalc(ByVal Tier2 As Boolean, ByVal CPF As Single, ByVal CalcType As String, ByVal IntakePercentile As String, _
                          ByVal TcoInh As Single, ByVal TcoOral As Single, ByVal MMInhDose As Double, ByVal MMOralDose As Double) As Double
        Dim CancerResults As Double

        Dim EDED As Single = 1
        Dim EDFQ As Single = 2
        Dim FB As Single = 0.5
        Dim DBR As Single = 70.7
        Dim DailyIntake As Single
        Dim CancerMMINHFB As Double
        Try

            Select Case IntakePercentile
                Case "HighEnd"
                    DailyIntake = 139
                Case "Mean"
                    DailyIntake = 101
            End Select
            ' Under Tier 2, with TfOn set to Y, the first comma-separated value of the matching
            ' MothersMilk node replaces the default rate. Text that does not convert to a number
            ' throws, and the run ends with an error.
            If Tier2 = True Then
                If xmlTier2(0)("MothersMilk")("TfOn").InnerText = "Y" Then
                    Select Case IntakePercentile
                        Case "HighEnd"
                            Dim TextArray1() As String = xmlTier2(0)("MothersMilk")("HighEnd").InnerText.Split(",")
                            Dim TextArray As New List(Of String)(TextArray1)
                            DailyIntake = TextArray(0)

                        Case "Mean"
                            Dim TextArray1() As String = xmlTier2(0)("MothersMilk")("Mean").InnerText.Split(",")
                            Dim TextArray As New List(Of String)(TextArray1)
                            DailyIntake = TextArray(0)

                    End Select
                End If

            End If
            Dim MACADose As Double = (MMInhDose * TcoInh + MMOralDose * TcoOral) * DBR
            Dim MACAMMIntake As Double = MACADose * DailyIntake * EDED * 0.001
            ' EDFQ * FB is 1, so the risk reduces to intake * CPF * 10 / 70. For example, an
            ' intake of 0.7 gives 0.1 * CPF.
            CancerMMINHFB = (MACAMMIntake * CPF * 10 * EDFQ * FB) / 70
            If Double.IsNaN(CancerMMINHFB) Then
                CancerMMINHFB = 0
            End If
            CancerResults = CancerMMINHFB
        Catch ex As Exception
            ' A missing or malformed Tier 2 setting ends the run with an error, not a zero result.
            Throw
        End Try

        Return CancerResults

    End Function

    ''' <summary>
    ''' Returns the mother's milk intake dose with no duration or potency factors. Here Tier 2
    ''' values depend on CalcType being Tier2 or Tier2Derived, and they are read without checking
    ''' TfOn.
    ''' </summary>
    Function MMotherChronicCalc(ByVal CalcType As String, ByVal IntakePercentile As String, _
                          ByVal TcoInh As Single, ByVal TcoOral As Single, ByVal MMInhDose As Double, ByVal MMOralDose As Double) As Double
        Dim CancerResults As Double

        Dim EDED As Single = 1
        Dim EDFQ As Single = 2
        Dim FB As Single = 0.5
        Dim DBR As Single = 70.7
        Dim DailyIntake As Single
        Dim MACAMMIntake As Double
        Try

            Select Case IntakePercentile
                Case "HighEnd"
                    DailyIntake = 139
                Case "Mean"
                    DailyIntake = 101
            End Select
            If CalcType = "Tier2" Or CalcType = "Tier2Derived" Then
                Select Case IntakePercentile
                    Case "HighEnd"
                        Dim TextArray1() As String = xmlTier2(0)("MothersMilk")("HighEnd").InnerText.Split(",")
                        Dim TextArray As New List(Of String)(TextArray1)
                        DailyIntake = TextArray(0)

                    Case "Mean"
                        Dim TextArray1() As String = xmlTier2(0)("MothersMilk")("Mean").InnerText.Split(",")
                        Dim TextArray As New List(Of String)(TextArray1)
                        DailyIntake = TextArray(0)

                End Select


            End If


            Dim MACADose As Double = (MMInhDose * TcoInh + MMOralDose * TcoOral) * DBR
            ' For example, MACADose 2 at the HighEnd rate of 139 gives 0.278.
            MACAMMIntake = MACADose * DailyIntake * 0.001
            If Double.IsNaN(MACAMMIntake) Then
                MACAMMIntake = 0
            End If
            CancerResults = MACAMMIntake


        Catch ex As Exception
            ' A missing or malformed Tier 2 setting ends the run with an error, not a zero result.
            Throw
        End Try


        Return CancerResults


    End Function
End Module
