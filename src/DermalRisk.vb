''' <summary>
''' Dermal results held as four Double fields, each starting at zero.
''' </summary>
Public Structure DermalRisk
    Dim Cancer As Double
    Dim ChronicDose As Double
    Dim MMCancerDose As Double
    Dim MMChronicDose As Double
End Structure
