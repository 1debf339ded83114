' Holds three touch switches that the XML serializer can read and write. Initialize turns the
' simulation and default-value switches off and sets SkipPasswordCheck on, and copy_exist_set
' takes values from a loaded set.
Imports System.Xml.Serialization
Imports DalnoMex

#Region "Touch settings" ' the configuration of the XML
''' <summary>
''' This add is not in use since Touch_setting are taken from the house image
''' </summary>
''' <remarks></remarks>
<Serializable()> _
Public Structure Touch_Setting

#Region "Fields"
    Public AddDefaultValuesForTouch As Boolean
    Public SkipPasswordCheck As Boolean
    '----------------
    Public SimulateSwitchesChangedEvents As Boolean
#End Region

#Region "Initialize"

    Public Sub Initialize()
        AddDefaultValuesForTouch = False
        SkipPasswordCheck = True
        SimulateSwitchesChangedEvents = False
    End Sub

    ''' <summary>
    ''' Unlike the other copy methods, this one does not call Initialize first, so a field rejected
    ''' by Utilities.has_valid_value keeps whatever this instance held. An exception is logged and
    ''' leaves in place the fields already copied.
    ''' </summary>
    Public Sub copy_exist_set(ByVal exist_set As Touch_Setting)
        Try
            If Utilities.has_valid_value(exist_set.AddDefaultValuesForTouch, Nothing, AddDefaultValuesForTouch) Then AddDefaultValuesForTouch = exist_set.AddDefaultValuesForTouch
            If Utilities.has_valid_value(exist_set.SkipPasswordCheck, Nothing, SkipPasswordCheck) Then SkipPasswordCheck = exist_set.SkipPasswordCheck
            If Utilities.has_valid_value(exist_set.SimulateSwitchesChangedEvents, Nothing, SimulateSwitchesChangedEvents) Then SimulateSwitchesChangedEvents = exist_set.SimulateSwitchesChangedEvents
        Catch ex As Exception
            Utilities.WriteErrorToFile("clsXML", "Debug_Parameters - copy_exit_set", 0, 0, ex.ToString())
        End Try

    End Sub

#End Region
End Structure
#End Region
