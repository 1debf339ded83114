''' <summary>
''' The temperature calibration table that TestTemperatureHelper asks for by
''' name. It holds one Int16 offset per sensor, read from offset 1, indexed 1 to 6 as
''' TestTemperature reads it (Calib(i + 1) for row i). The command ID is not named by any file:
''' 26 is the free number before the water (27) and feed (28) pulse calibrations.
''' </summary>
Public Class CalibrationTemperature
    Inherits cAC2000Table

    Public Calib_Struct As Calib_Temp_Struct

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 26
        Calib_Struct.init()
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim _step As Integer = 1
        For i As Integer = 1 To Calib_Struct.Calib.Length - 1
            Utilities.ElementConverter(conv_buf, Calib_Struct.Calib(i), data_direction, _step, IsBigEndian)
        Next
    End Sub

    Public Structure Calib_Temp_Struct
        Public Calib As Short()

        Public Sub init()
            ReDim Calib(6)
        End Sub
    End Structure
End Class
