''' <summary>
''' Fish pathway totals: four Double fields, zero until set by code.
''' </summary>
Public Structure FishRisk
    Dim Cancer As Double
    Dim ChronicDose As Double
    Dim MMCancerDose As Double
    Dim MMChronicDose As Double
End Structure
