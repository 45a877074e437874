''' <summary>
''' Protected-crop results: four Double fields, all zero until set.
''' </summary>
Public Structure ProtectedRisk
    Dim Cancer As Double
    Dim ChronicDose As Double
    Dim MMCancerDose As Double
    Dim MMChronicDose As Double
End Structure
