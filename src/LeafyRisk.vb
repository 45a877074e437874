''' <summary>
''' Leafy-crop results in four Double fields, each defaulting to zero.
''' </summary>
Public Structure LeafyRisk
    Dim Cancer As Double
    Dim ChronicDose As Double
    Dim MMCancerDose As Double
    Dim MMChronicDose As Double
End Structure
