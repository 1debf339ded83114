' Factory that picks which min/max level table object to create from the program's LevelControl
' setting, after MyBase.InitializeTable prepares the shared state.
Imports SolnoLio

Public Class MinMaxLevel
    Inherits cPlatinumTableFactoryWrapper
    Public Overrides Function CreateTable(ByVal TablePreferncesSet As Object) As cTable
        MyBase.InitializeTable(TablePreferncesSet, Nothing)

        ' By-day, by-day-curve and soft-min modes all share the MinMaxLevelDay object; any other
        ' setting leaves m_objActiveObject as this Select found it.
        Select Case m_objProgramSetup.LevelControl
            Case modConsts.LevelControl.CM_ByDay
                m_objActiveObject = CreateObjectReference("MinMaxLevelDay", False, True)
            Case modConsts.LevelControl.CM_ByTime
                m_objActiveObject = CreateObjectReference("MinMaxLevelByTime", False, True)
            Case modConsts.LevelControl.CM_ByDayCurve
                m_objActiveObject = CreateObjectReference("MinMaxLevelDay", False, True)
            Case modConsts.LevelControl.CM_ByWeight
                m_objActiveObject = CreateObjectReference("MinMaxLevelWeight", False, True)
            Case modConsts.LevelControl.CM_SoftMin
                m_objActiveObject = CreateObjectReference("MinMaxLevelDay", False, True)
        End Select


        Return m_objActiveObject
    End Function

End Class
