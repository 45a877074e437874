''' <summary>
''' Plain value records with no methods or logic. TOHQinh and TOHQoral each hold the same fourteen
''' Boolean flags under identical names. TOHIs holds fourteen Double values using those same
''' fourteen names, so the three records line up field for field.
''' </summary>
Public Structure TOHQinh
    Dim CV As Boolean
    Dim CNS As Boolean
    Dim IMMUN As Boolean
    Dim KIDNEY As Boolean
    Dim GILV As Boolean
    Dim REPRODEVEL As Boolean
    Dim RESP As Boolean
    Dim SKIN As Boolean
    Dim EYE As Boolean
    Dim BONETEETH As Boolean
    Dim ENDO As Boolean
    Dim BLOOD As Boolean
    Dim ODOR As Boolean
    Dim GENERAL As Boolean
End Structure
Public Structure TOHQoral
    Dim CV As Boolean
    Dim CNS As Boolean
    Dim IMMUN As Boolean
    Dim KIDNEY As Boolean
    Dim GILV As Boolean
    Dim REPRODEVEL As Boolean
    Dim RESP As Boolean
    Dim SKIN As Boolean
    Dim EYE As Boolean
    Dim BONETEETH As Boolean
    Dim ENDO As Boolean
    Dim BLOOD As Boolean
    Dim ODOR As Boolean
    Dim GENERAL As Boolean
End Structure
Public Structure TOHIs
    Dim CV As Double
    Dim CNS As Double
    Dim IMMUN As Double
    Dim KIDNEY As Double
    Dim GILV As Double
    Dim REPRODEVEL As Double
    Dim RESP As Double
    Dim SKIN As Double
    Dim EYE As Double
    Dim BONETEETH As Double
    Dim ENDO As Double
    Dim BLOOD As Double
    Dim ODOR As Double
    Dim GENERAL As Double
End Structure

''' <summary>
''' Twelve String fields, one for each pathway name, ending with MMilk.
''' </summary>
Public Structure DIntakeP
    Dim Inh As String
    Dim Soil As String
    Dim Derm As String
    Dim Fish As String
    Dim Water As String
    Dim Crop As String
    Dim Beef As String
    Dim Dairy As String
    Dim Pig As String
    Dim Chick As String
    Dim Egg As String
    Dim MMilk As String
End Structure


''' <summary>
''' Eleven String fields: the same as DIntakeP except that MMilk is missing.
''' </summary>
Public Structure MDIntakeP
    Dim Inh As String
    Dim Soil As String
    Dim Derm As String
    Dim Fish As String
    Dim Water As String
    Dim Crop As String
    Dim Beef As String
    Dim Dairy As String
    Dim Pig As String
    Dim Chick As String
    Dim Egg As String
End Structure
