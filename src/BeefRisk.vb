''' <summary>
''' Four Double results for beef, each zero until a caller assigns it.
''' </summary>
Public Structure BeefRisk
    Dim Cancer As Double
    Dim ChronicDose As Double
    Dim MMCancerDose As Double
    Dim MMChronicDose As Double
End Structure
