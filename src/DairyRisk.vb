''' <summary>
''' Dairy results: Cancer, ChronicDose, MMCancerDose and MMChronicDose, all Double, default zero.
''' </summary>
Public Structure DairyRisk
    Dim Cancer As Double
    Dim ChronicDose As Double
    Dim MMCancerDose As Double
    Dim MMChronicDose As Double
End Structure
