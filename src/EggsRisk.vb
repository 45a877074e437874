''' <summary>
''' Holds the egg pathway's four Double totals, each defaulting to zero.
''' </summary>
Public Structure EggsRisk
    Dim Cancer As Double
    Dim ChronicDose As Double
    Dim MMCancerDose As Double
    Dim MMChronicDose As Double
End Structure
