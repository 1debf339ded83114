' Holds a 16-point curve for each bird sex and moves it between the controller byte buffer and an
' editing grid. Curve packs the points into conv_buf as unsigned 16-bit thousandths after a
' leading byte. CurveMale and CurveFemale fix the command ID for each sex. MaleFemaleCurve is the
' female curve plus a male one obtained in InitializeTable; it shows both side by side and sends
' both.
Imports DalnoMex
Imports SolnoLio
Public Class Curve
    Inherits cAC2000Table
    Protected _BirdSex As BirdSex
    ''' <summary>
    ''' A bound of 15 gives 16 points, indices 0 to 15, one for each of MaleFemaleCurve's 16 grid
    ''' rows.
    ''' </summary>
    Protected _Curve(15) As Single

    ''' <summary>
    ''' MaleFemaleCurve reaches the male curve's points through this; an index outside 0 to 15
    ''' throws IndexOutOfRangeException.
    ''' </summary>
    Default Public Property c(ByVal index As Integer) As Single
        Get
            Return _Curve(index)
        End Get
        Set(ByVal value As Single)
            _Curve(index) = value
        End Set
    End Property

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If MyBase.Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub
    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim offset As Integer = 1    'We skip on the first byte that contain the sex
        Dim i As Integer
        ' The buffer is created only when missing, with m_intTotalTableDataSize + 1 bytes, since a
        ' VB array bound is the last index.
        If MyBase.conv_buf Is Nothing Then MyBase.conv_buf = New Byte(m_intTotalTableDataSize) {}
        Dim curve_value As UShort
        For i = 0 To _Curve.Length - 1
            If data_direction = DataDirection.Write Then
                ' The Single is narrowed to UShort, which rounds and throws OverflowException
                ' outside 0 to 65535, so points must already be in thousandths.
                curve_value = _Curve(i)
            End If

            Utilities.ElementConverter(MyBase.conv_buf, curve_value, data_direction, offset, MyBase.IsBigEndian)
            If data_direction = DataDirection.Read Then
                ' On read the raw integer becomes units, for example 1250 becomes 1.25.
                _Curve(i) = curve_value / 1000
            End If
        Next
    End Sub

    Public Overrides Sub SetRowsAndColsNum()

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, ByVal SelectedLang As DalnoMex.Lang)

    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)

    End Sub

    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal offset As UShort) As Boolean
        Return MyBase.TransmitData(MyBase.conv_buf, Primery, m_intTableCommandID, MyBase.Table_Version, m_intTotalTableDataSize, offset, 2)

    End Function

End Class

Public Class CurveMale
    Inherits Curve
    Public Sub New()
        _BirdSex = BirdSex.Male
        m_intTableCommandID = 32
        MyBase.m_strTableName = "Male Female Curve"
    End Sub
End Class

Public Class CurveFemale
    Inherits Curve
    Public Sub New()
        _BirdSex = BirdSex.Female
        m_intTableCommandID = 29
        MyBase.m_strTableName = "Male Female Curve"
    End Sub
End Class

Public Class MaleFemaleCurve
    Inherits CurveFemale
    Private m_objCurveMale As CurveMale
    Public Sub New()
        MyBase.New()
        MyBase.m_strTableName = "Male Female Curve"
        MyBase.m_intTableCommandID = 29
    End Sub
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_objCurveMale = MyBase.CreateObjectReference("CurveMale", True, True)
    End Sub
    Public Overrides Sub SetRowsAndColsNum()
        ' Column 0 holds a label, column 1 the female point and column 2 the male point.
        m_intTableTotalColumns = 3
        m_intTableTotalRows = 16
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, ByVal SelectedLang As DalnoMex.Lang)

        For i As Integer = 0 To m_intTableTotalRows - 1
            dg_table(i, 0) = String.Format("BreederCurve{0}", i)
            dg_table(i, 1) = String.Format("{0:0.000}", _Curve(i))
            ' This needs m_objCurveMale, which only InitializeTable sets.
            dg_table(i, 2) = String.Format("{0:0.000}", m_objCurveMale.c(i))
        Next i
        MyBase.UpdateHelpArray(dg_table)

    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        For i As Integer = 0 To m_intTableTotalRows - 1
            ' Val reads leading numeric text and gives 0 otherwise. Scaling by 1000 turns "1.250"
            ' into 1250, the thousandths form the write path stores.
            _Curve(i) = Val(dg_table(i, 1, )) * 1000
            m_objCurveMale.c(i) = Val(dg_table(i, 2, )) * 1000
        Next i
    End Sub

    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal offset As UShort) As Boolean

        ' The female curve is sent first. The returned value is True only if both the female and
        ' the male transmissions succeed.
        Dim boolFemaleSent As Boolean = MyBase.TransmitData(Primery, offset)
        m_objCurveMale.CopyData(DataDirection.Write)
        Return m_objCurveMale.TransmitData(Primery, offset) AndAlso boolFemaleSent

    End Function
End Class
