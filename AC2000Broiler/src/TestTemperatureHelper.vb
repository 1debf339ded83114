' Reads calibration temperatures from the controller and exposes them as one structure. ReadData
' builds a new CalibrationTemperature table on each call, reads it with the given primary and
' offset, then fills its structure from the read data.
Imports SolnoLio

Imports DalnoMex
''' <summary>
''' Wraps CalibrationTemperature. The property needs ReadData to have run first, because the wrapped
''' object is created only there.
''' </summary>
Public Class TestTemperatureHelper
    Inherits cAC2000Table
    Private m_objCalibrationTemperature As CalibrationTemperature

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, _
    Optional RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

    End Sub
    Public Overrides Function ReadData(ByVal Primary As Byte, ByVal offset As UInt16) As Boolean
        ' Replaced on every call, so the property reflects the most recent read.
        m_objCalibrationTemperature = CreateObjectReference("CalibrationTemperature", True, True)
        If Not m_objCalibrationTemperature.ReadData(Primary, offset) Then
            Return False
        End If
        ' Runs only after a successful read.
        m_objCalibrationTemperature.CopyData(DataDirection.DataToStruct)
        Return True
    End Function
    Public ReadOnly Property CalibrationTemperature As CalibrationTemperature.Calib_Temp_Struct
        Get
            Return m_objCalibrationTemperature.Calib_Struct
        End Get
    End Property
End Class
