''' <summary>
''' Describes one main-screen parameter, covering its key, display flags, grid position and
''' metadata, and keeps a separate value for each controller number. Values are read and written
''' through the default indexed property, which stores them in a private list sorted by controller
''' number.
''' </summary>
Public Class MainScreenParameterExtendDefinition
    Public Key As MainScreenParametersKeys
    Public Name As String
    Public AllLanguageNames As List(Of String)
    Public DisplayStatus As Boolean
    Public IndexInGrid As Integer
    Public AllwayDisplay As Boolean
    Public IsRelevent As Boolean
    Public ReleventInfo As String
    Public Table As ParameterTable
    Public RelevantScreen As String
    Public Type As ParameterType
    Private ValuesList As New SortedList(Of Byte, Object)
    Default Public Property Value(controllerNumber As Byte) As Object
        Get
            If ValuesList.Keys.Contains(controllerNumber) Then
                Return ValuesList.Item(controllerNumber)
            Else
                ' A controller with no stored value reads as an empty string rather than Nothing.
                Return ""
            End If
        End Get
        Set(value As Object)
            ' Exceptions raised while storing are caught and discarded, so the setter never throws
            ' to its caller.
            Try
                ' The first write for a controller adds an entry, and later writes replace it.
                If ValuesList.Keys.Contains(controllerNumber) Then
                    ValuesList(controllerNumber) = value
                Else
                    ValuesList.Add(controllerNumber, value)
                End If
            Catch ex As Exception
            End Try
        End Set
    End Property
    Public ParameterMetaData As New FieldMetaData
    Public Category As String
    Public Position As Int16
    Public Title As String
    Public Icon As String
    Public ShortKeyName As String
    Public UnitType As MDT_UnitTypes
End Class
