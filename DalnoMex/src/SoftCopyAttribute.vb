''' <summary>
''' Custom attribute that carries a single name string, given to the constructor and stored in a
''' private field behind the Name property.
''' </summary>
Public Class SoftCopyAttribute
    Inherits Attribute
    Private _name As String

    Public Sub New(name As String)
        Me.Name = name
    End Sub

    Public Property Name() As String
        Get
            Return Me._name
        End Get
        Set(ByVal value As String)
            Me._name = value
        End Set
    End Property
End Class
