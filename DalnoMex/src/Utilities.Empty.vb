Imports log4net.Core

Partial Public Class Utilities

#Region "Properties"


#End Region

#Region "Methods"


#End Region
End Class
