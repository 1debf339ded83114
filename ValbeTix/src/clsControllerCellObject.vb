' Adds a field kind and a second-column flag to the partial cell class.
Imports DalnoMex

Partial Public Class clsControllerCellObject

    Public Property propertyType As GenericFieldType
    Public Property SecondColumnFlag As Boolean


End Class
