''' <summary>
''' Three Double results only; unlike the other result records, there is no ChronicDose field.
''' </summary>
Public Structure InhRisk
    Dim Cancer As Double
    Dim MMCancerDose As Double
    Dim MMChronicDose As Double
End Structure
