''' <summary>
''' Possible scale types
''' </summary>
Public Enum ScalesTypes As Integer
  ''' <summary>
  ''' Values are numbered in order from 0, so TotalScales equals the count of scale types (5).
  ''' </summary>
  Scale1Female1 = 0
  Scale2Male1
  Female2
  Male2
  Common ' first scale that used in in MP controller
  TotalScales
End Enum
