''' <summary>
''' Root-crop totals held in four Double fields, defaulting to zero.
''' </summary>
Public Structure RootRisk
    Dim Cancer As Double
    Dim ChronicDose As Double
    Dim MMCancerDose As Double
    Dim MMChronicDose As Double
End Structure
