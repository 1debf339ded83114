''' <summary>
''' Abstract table base whose subclasses all share one static integer-to-integer dictionary.
''' </summary>
Public MustInherit Class VentilationTable
    Inherits PlatinumPro.cPlatinumProTable
    Public Shared LevelsCFMdictionary As Dictionary(Of Integer, Integer)


End Class
