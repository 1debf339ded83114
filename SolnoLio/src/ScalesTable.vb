''' <summary>
''' Holds CV, uniformity, weight count, standard deviation and weight; the friend enum numbers these
''' five fields in declaration order.
''' </summary>
Public Structure ScaleControllerData
  Public CV As Byte
  Public Uniformity As Byte
  Public NumOfWeights As Int16
  Public StandardDev As Int16
  Public Weight As Single
End Structure

Friend Enum ScaleStructMember
  CV = 0
  Uniformity = 1
  NumOfWeights = 2
  StandardDev = 3
  Weight = 4
End Enum
