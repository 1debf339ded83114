''' <summary>
''' Holds the identity and firmware version of one controller, with its type kept both as a
''' ControllerType enum and as that enum's name in strControllerType, plus a name, screen index,
''' class name, menu object and room number. The constructors fill these fields from another
''' instance, from an enum and version numbers, or with defaults. initialize and IsNothing work on
''' the same type and version fields. copy_exist_set merges another instance's fields in one by one.
''' IsEqual compares two instances at a chosen ControllerInfoCheckLevel using the private ID and
''' version helpers, and ExtandControllerInfo adds unit strings on top of the copy constructor.
''' </summary>
Public Class ControllerInfo
    Public ControllerID As Integer
    Public ControllerName As String
    Public strControllerType As String
    Public ControllerMemoryVersion As Integer
    Public ControllerVersionMajor As Integer
    Public ControllerVersionMinor As Integer
    Public ControllerVersionRevision As Integer
    Public MainScreenIndex As Byte
    Public ClassName As String
    Public ControllerType As ControllerType
    Public TheMenu As Object = Nothing
    Public RoomNumber As Integer = 0


    ''' <summary>
    ''' Only the name is set; every other field keeps its type default, so strControllerType stays
    ''' Nothing.
    ''' </summary>
    Public Sub New()
        ControllerName = ""
    End Sub


    ''' <summary>
    ''' Copies the ID, type and version fields from the source, but not its name, memory version,
    ''' class name, menu or room. The name is reset to "" and MainScreenIndex to 1.
    ''' </summary>
    Public Sub New(_ControllerInfo As ControllerInfo)
        ControllerName = ""
        strControllerType = _ControllerInfo.strControllerType
        MainScreenIndex = 1
        ' The enum is rebuilt by parsing the source's type string, so that string must name a
        ' ControllerType member. Enum.Parse throws for Nothing, for an empty string, or for an
        ' unknown name.
        ControllerType = [Enum].Parse(ControllerType.GetType, _ControllerInfo.strControllerType)
        ControllerVersionMajor = _ControllerInfo.ControllerVersionMajor
        ControllerVersionMinor = _ControllerInfo.ControllerVersionMinor
        ControllerVersionRevision = _ControllerInfo.ControllerVersionRevision
        ControllerID = _ControllerInfo.ControllerID
    End Sub

    ''' <summary>
    ''' The enum and its string form are set from the same value, so here the two always agree; the
    ''' Short version parts widen into the Integer fields.
    ''' </summary>
    Public Sub New(_ControllerType As ControllerType, _ControllerVersionMajor As Short, _ControllerVersionMinor As Short, _ControllerVersionRevision As Short)
        ControllerName = ""
        MainScreenIndex = 1
        ControllerType = _ControllerType
        strControllerType = _ControllerType.ToString
        ControllerVersionMajor = _ControllerVersionMajor
        ControllerVersionMinor = _ControllerVersionMinor
        ControllerVersionRevision = _ControllerVersionRevision
    End Sub

    ''' <summary>
    ''' Unlike the constructor above, this one takes MainScreenIndex and the memory version from the
    ''' caller instead of defaulting the screen index to 1.
    ''' </summary>
    Public Sub New(ControllerType As ControllerType, ControlelrMajor As Integer, ControlelrMinor As Integer, ControlelrRevision As Integer, MainScreenIndex As Byte, MemoryVersion As Integer)
        Me.ControllerType = ControllerType
        Me.MainScreenIndex = MainScreenIndex
        strControllerType = ControllerType.ToString
        ControllerVersionMajor = ControlelrMajor
        ControllerVersionMinor = ControlelrMinor
        ControllerVersionRevision = ControlelrRevision
        ControllerMemoryVersion = MemoryVersion

    End Sub

    ''' <summary>
    ''' Resets only the name, the type string and the screen index; the enum, the ID and the version
    ''' numbers keep their current values.
    ''' </summary>
    Public Sub initialize()
        ControllerName = ""
        strControllerType = "NONE"
        MainScreenIndex = 1
    End Sub

    Public Function IsNothing() As Boolean
        ' And does not short-circuit, so all three tests run and all must hold. VB string equality
        ' treats Nothing as "", so an unset type string also passes. Once initialize has set the
        ' string to "NONE", this returns False even with type NONE and major 0.
        If strControllerType = "" And ControllerType = ControllerType.NONE And ControllerVersionMajor = 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Each field is copied from exist_set only when has_valid_value accepts its value with Nothing
    ''' and the given second argument (0 for numbers, "" for strings, 1 for MainScreenIndex);
    ''' rejected fields keep this instance's value. The ControllerType enum, TheMenu and RoomNumber
    ''' are never copied, so strControllerType can change while the enum keeps its old value.
    ''' </summary>
    Public Sub copy_exist_set(ByVal exist_set As ControllerInfo)

        If has_valid_value(exist_set.ControllerID, Nothing, 0) Then ControllerID = exist_set.ControllerID
        If has_valid_value(exist_set.ControllerName, Nothing, "") Then ControllerName = exist_set.ControllerName
        If has_valid_value(exist_set.strControllerType, Nothing, "") Then strControllerType = exist_set.strControllerType
        If has_valid_value(exist_set.ControllerMemoryVersion, Nothing, 0) Then ControllerMemoryVersion = exist_set.ControllerMemoryVersion
        If has_valid_value(exist_set.ControllerVersionMajor, Nothing, 0) Then ControllerVersionMajor = exist_set.ControllerVersionMajor
        If has_valid_value(exist_set.ControllerVersionMinor, Nothing, 0) Then ControllerVersionMinor = exist_set.ControllerVersionMinor
        If has_valid_value(exist_set.ControllerVersionRevision, Nothing, 0) Then ControllerVersionRevision = exist_set.ControllerVersionRevision
        If has_valid_value(exist_set.MainScreenIndex, Nothing, 1) Then MainScreenIndex = exist_set.MainScreenIndex
        If has_valid_value(exist_set.ClassName, Nothing, "") Then ClassName = exist_set.ClassName

    End Sub

#Region "Equals methods"

    ''' <summary>
    ''' HouseData is the instance compared with this one. A level with no Case below returns True
    ''' once the type strings match.
    ''' </summary>
    Public Overloads Function IsEqual(HouseData As ControllerInfo, Optional LevelOfCheck As ControllerInfoCheckLevel = ControllerInfoCheckLevel.CheckAll) As Boolean

        ' Except at CheckIDOnly and CheckProcessTypeDiffOnly, differing type strings fail before
        ' the Select runs. For example, equal versions with different type strings are unequal
        ' under CheckMajorOnly.
        If strControllerType <> HouseData.strControllerType And LevelOfCheck <> ControllerInfoCheckLevel.CheckIDOnly And LevelOfCheck <> ControllerInfoCheckLevel.CheckProcessTypeDiffOnly Then
            Return False
        End If

        Select Case LevelOfCheck
            Case ControllerInfoCheckLevel.CheckTypeOnly
                If strControllerType <> HouseData.strControllerType Then
                    Return False
                End If
            Case ControllerInfoCheckLevel.CheckIDOnly
                Return CheckID(HouseData.ControllerID)
            ' CheckAll requires equal ID, major, minor and revision on top of the type check.
            Case (ControllerInfoCheckLevel.CheckAll)
                If Not CheckMajorAndMinorAndID(HouseData) Then
                    Return False
                End If
                If ControllerVersionRevision <> HouseData.ControllerVersionRevision Then
                    Return False
                End If
            Case ControllerInfoCheckLevel.CheckMajorOnly
                If ControllerVersionMajor <> HouseData.ControllerVersionMajor Then
                    Return False
                End If
            Case ControllerInfoCheckLevel.CheckMajorAndMinor
                ' Returns directly, so the ID and revision are not compared at this level.
                Return CheckMajorAndMinor(HouseData)

            Case ControllerInfoCheckLevel.CheckMajorAndID
                If Not CheckID(HouseData.ControllerID) Then
                    Return False
                End If
                If ControllerVersionMajor <> HouseData.ControllerVersionMajor Then Return False
            Case ControllerInfoCheckLevel.CheckMajorAndMinorAndID
                If Not CheckID(HouseData.ControllerID) Then
                    Return False
                End If
                If Not CheckMajorAndMinor(HouseData) Then
                    Return False
                End If
            Case (ControllerInfoCheckLevel.CheckProcessTypeDiffOnly)
                Dim eitherIsMajor4 As Boolean = False
                Dim eitherIsMajor3 As Boolean = False
                ' At least one of the two types must pass Utilities.IsPLatinumFamily; the type
                ' strings themselves are not compared at this level.
                If Not Utilities.IsPLatinumFamily(ControllerType) And Not Utilities.IsPLatinumFamily(HouseData.ControllerType) Then
                    Return False
                End If
                ' Minor and revision must match. The majors then count as equal if they are the
                ' same or if one is 3 and the other 4. So 3.2.1 against 4.2.1 returns True, while
                ' 3.2.1 against 5.2.1 returns False.
                If ControllerVersionMinor <> HouseData.ControllerVersionMinor Then Return False
                If ControllerVersionRevision <> HouseData.ControllerVersionRevision Then Return False
                If ControllerVersionMajor = HouseData.ControllerVersionMajor Then Return True
                If ControllerVersionMajor = 4 Or HouseData.ControllerVersionMajor = 4 Then eitherIsMajor4 = True
                If ControllerVersionMajor = 3 Or HouseData.ControllerVersionMajor = 3 Then eitherIsMajor3 = True
                If eitherIsMajor4 And eitherIsMajor3 Then Return True

                Return False
        End Select

        Return True
    End Function

    Private Function CheckID(ControllerID As Integer) As Boolean
        If Me.ControllerID <> ControllerID Then Return False
        Return True
    End Function

    Private Function CheckMajorAndMinor(HouseData As ControllerInfo) As Boolean
        If ControllerVersionMajor <> HouseData.ControllerVersionMajor Then
            Return False
        ElseIf ControllerVersionMinor <> HouseData.ControllerVersionMinor Then
            Return False
        End If

        Return True
    End Function


    ''' <summary>
    ''' Called only from CheckAll; the ID is tested first, then major and minor through
    ''' CheckMajorAndMinor.
    ''' </summary>
    Private Function CheckMajorAndMinorAndID(HouseData As ControllerInfo) As Boolean
        If ControllerID <> HouseData.ControllerID Then
            Return False
        ElseIf Not CheckMajorAndMinor(HouseData) Then
            Return False
        End If

        Return True
    End Function


#End Region


End Class


''' <summary>
''' Adds six unit name strings to the controller data; they are stored as given, with no checks.
''' </summary>
Public Class ExtandControllerInfo
    Inherits ControllerInfo
    Public Property strTemperatureUnit As String
    Public Property strPressureUnit As String
    Public Property strLengthUnit As String
    Public Property strCapcityUnit As String
    Public Property strWeightUnit As String
    Public Property strVolumeUnit As String

    ''' <summary>
    ''' The base parameterless constructor runs implicitly, so the name is "" and every unit string
    ''' stays Nothing.
    ''' </summary>
    Public Sub New()
    End Sub


    Public Sub New(_ControllerInfo As ControllerInfo, TemperatureUnit As String, PressureUnit As String, LengthUnit As String, CapcityUnit As String, WeightUnit As String, VolumeUnit As String)
        MyBase.New(_ControllerInfo)
        strTemperatureUnit = TemperatureUnit
        strPressureUnit = PressureUnit
        strLengthUnit = LengthUnit
        strCapcityUnit = CapcityUnit
        strWeightUnit = WeightUnit
        strVolumeUnit = VolumeUnit
    End Sub


    ''' <summary>
    ''' Controller fields come from _ControllerInfo through the base copy constructor, while the
    ''' units come from _ExtControllerInfo, so the two arguments can be different objects.
    ''' </summary>
    Public Sub New(_ControllerInfo As ControllerInfo, _ExtControllerInfo As ExtandControllerInfo)
        MyBase.New(_ControllerInfo)
        strTemperatureUnit = _ExtControllerInfo.strTemperatureUnit
        strPressureUnit = _ExtControllerInfo.strPressureUnit
        strLengthUnit = _ExtControllerInfo.strLengthUnit
        strCapcityUnit = _ExtControllerInfo.strCapcityUnit
        strWeightUnit = _ExtControllerInfo.strWeightUnit
        strVolumeUnit = _ExtControllerInfo.strVolumeUnit
    End Sub

End Class
