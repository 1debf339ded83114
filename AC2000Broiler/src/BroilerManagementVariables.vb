' Table classes that move broiler management settings between a controller's byte buffer and a
' data grid of two or three columns. Each table follows the same cycle: CopyData packs or unpacks
' conv_buf in a fixed field order, ConvertDataFromStructureToDataTable fills the grid from stored
' values, UpdateStruct reads edited cells back, and TransmitData sends a buffer. The wind chill
' and curve tables scale values between device integers and display numbers, and pick their layout
' by table version. The mortality and bird count tables send through a companion table object
' rather than their own buffer, so that object must exist before TransmitData runs.
Option Explicit On

Imports SolnoLio
Imports DalnoMex


''' <summary>
''' Wind chill settings: an enable flag, a house dimension, twelve fan air capacities, a limit and,
''' from version 2, an RH effect value. Two structures are kept, and every method uses the table
''' version to choose one.
''' </summary>
Public Class WindChillControl
    Inherits cAC2000Table

    ''' <summary>
    ''' Layout for table versions below 2, without RHEffect.
    ''' </summary>
    Private m_structWindCillControl As WindChillControl_Struct
    ''' <summary>
    ''' Layout for table version 2 and above.
    ''' </summary>
    Private m_structWindCillControlVer2 As WindChillControl_StructVER2
    ' 1.1.00.029 - Total fan changed back to 12 fans 
    Const TOTAL_FANS As Integer = 12
    ''' <summary>
    ''' Scale between the device fan capacity and the displayed value, e.g. a stored 25000 shows as
    ''' 2.5; InitializeTable lowers it to 1000 for version 3 or higher, so the same 25000 then shows
    ''' as 25.
    ''' </summary>
    Dim m_intWindChillFactor As Int16 = 10000

    ''' <summary>
    ''' Command ID 39 identifies this table on transmit; passing 11 to both structures gives
    ''' twelve-element fan arrays.
    ''' </summary>
    Public Sub New()
        Me.m_intTableCommandID = 39
        Me.enable_send_to = True
        Me._ShowColumnsHeader = False

        ' 1.1.00.029 - Total fan changed back to 12 fans 
        Me.m_structWindCillControl = New WindChillControl_Struct(11)
        Me.m_structWindCillControlVer2 = New WindChillControl_StructVER2(11)

    End Sub

    ''' <summary>
    ''' The factor change affects only the grid conversions in ConvertDataFromStructureToDataTable
    ''' and UpdateStruct; CopyData moves the raw integers either way.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        'Update wind chill factor if table version is 3 or higher
        If (Me.m_enumTableVersion >= 3) Then
            m_intWindChillFactor = 1000
        End If

    End Sub

    ''' <summary>
    ''' Packs or unpacks the selected structure starting at buffer position 1, in this order: flag,
    ''' dimension, twelve capacities, limit, then RHEffect for version 2 or above. The same code
    ''' serves both directions, so this order is the buffer layout; reordering or inserting a field
    ''' shifts every later value.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim index As Integer = 1

        If Me.Table_Version < 2 Then

            ElementConverter(conv_buf, Me.m_structWindCillControl.EnableWindChill, data_direction, index, Me.IsBigEndian)
            ElementConverter(conv_buf, Me.m_structWindCillControl.Housedimension, data_direction, index, Me.IsBigEndian)

            For ii As Integer = 0 To Me.m_structWindCillControl.FansAirCapacity.Length - 1
                ElementConverter(conv_buf, Me.m_structWindCillControl.FansAirCapacity(ii), data_direction, index, Me.IsBigEndian)
            Next

            ElementConverter(conv_buf, Me.m_structWindCillControl.WindChillLimit, data_direction, index, Me.IsBigEndian)
        Else
            ElementConverter(conv_buf, Me.m_structWindCillControlVer2.EnableWindChill, data_direction, index, Me.IsBigEndian)
            ElementConverter(conv_buf, Me.m_structWindCillControlVer2.Housedimension, data_direction, index, Me.IsBigEndian)

            For ii As Integer = 0 To Me.m_structWindCillControlVer2.FansAirCapacity.Length - 1
                ElementConverter(conv_buf, Me.m_structWindCillControlVer2.FansAirCapacity(ii), data_direction, index, Me.IsBigEndian)
            Next

            ElementConverter(conv_buf, Me.m_structWindCillControlVer2.WindChillLimit, data_direction, index, Me.IsBigEndian)
            ElementConverter(conv_buf, Me.m_structWindCillControlVer2.RHEffect, data_direction, index, Me.IsBigEndian)
        End If

    End Sub

    ''' <summary>
    ''' Rows are 1 flag + 1 dimension + 12 fans + 1 limit = 15, plus one RHEffect row for version 2
    ''' or above = 16.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        Me.m_intTableTotalColumns = 2
        If (Me.Table_Version >= 2) Then
            Me.m_intTableTotalRows = 16
        Else
            Me.m_intTableTotalRows = 15
        End If
    End Sub

    ''' <summary>
    ''' Column 1 is filled in the same row order as the structure fields, with Utilities.increase
    ''' stepping index once per row.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLang As Lang)
        Dim index As Integer
        Dim f_index As Integer

        If Me.Table_Version >= 2 Then


            index = 0
            dg_table(Utilities.increase(index), 1) = Me.m_structWindCillControlVer2.EnableWindChill
            ' The device dimension is divided by 10000 before LengthConvert, e.g. 123000 becomes
            ' 12.3 and is then converted from device units for display.
            dg_table(Utilities.increase(index), 1) = Me.LengthConvert(Me.m_structWindCillControlVer2.Housedimension / 10000, DataDirection.FromDevice, True)

            For f_index = 0 To TOTAL_FANS - 1
                ' Division by m_intWindChillFactor turns the raw capacity into the displayed
                ' number.
                dg_table(Utilities.increase(index), 1) = (Me.m_structWindCillControlVer2.FansAirCapacity(f_index)) / m_intWindChillFactor
            Next

            dg_table(Utilities.increase(index), 1) = Me.m_structWindCillControlVer2.WindChillLimit
            dg_table(Utilities.increase(index), 1) = Me.m_structWindCillControlVer2.RHEffect
        Else


            index = 0
            ' Version 1 shows the flag through a yes/no language key, while version 2 above shows
            ' the raw byte.
            dg_table(Utilities.increase(index), 1) = Utilities.LANG_KEY_YES_NO(Me.m_structWindCillControl.EnableWindChill)
            dg_table(Utilities.increase(index), 1) = Me.LengthConvert(Me.m_structWindCillControl.Housedimension / 10000, DataDirection.FromDevice, True)

            For f_index = 0 To TOTAL_FANS - 1
                dg_table(Utilities.increase(index), 1) = (Me.m_structWindCillControl.FansAirCapacity(f_index)) / m_intWindChillFactor
            Next

            dg_table(Utilities.increase(index), 1) = Me.m_structWindCillControl.WindChillLimit
        End If

        MyBase.UpdateHelpArray(dg_table)

    End Sub

    ''' <summary>
    ''' Reverses ConvertDataFromStructureToDataTable by reading cells in the same row order and
    ''' scaling back: the dimension is multiplied by 10000 and each fan capacity by
    ''' m_intWindChillFactor. Val returns 0 for text that does not start with a number, so such a
    ''' cell is stored as zero.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Dim index As Integer
        Dim f_index As Integer

        If Me.Table_Version >= 2 Then
            With m_structWindCillControlVer2

                index = 0
                .EnableWindChill = dg_table(Utilities.increase(index), 1)
                .Housedimension = Me.LengthConvert((Val(dg_table(Utilities.increase(index), 1)) * 10000), DataDirection.ToDevice, True)

                For f_index = 0 To TOTAL_FANS - 1
                    ' E.g. 2.5 entered with a factor of 10000 stores 25000; the product must fit a
                    ' UInt32.
                    m_structWindCillControlVer2.FansAirCapacity(f_index) = Val(dg_table(Utilities.increase(index), 1)) * m_intWindChillFactor
                Next

                .WindChillLimit = Val(dg_table(Utilities.increase(index), 1))
                .RHEffect = dg_table(index, 1)
            End With
        Else
            With m_structWindCillControl
                index = 0
                .EnableWindChill = dg_table(Utilities.increase(index), 1)
                .Housedimension = Me.LengthConvert((Val(dg_table(Utilities.increase(index), 1)) * 10000), DataDirection.ToDevice, True)

                For f_index = 0 To TOTAL_FANS - 1
                    ' Same scaling as the version 2 branch, using the factor set in
                    ' InitializeTable.
                    m_structWindCillControl.FansAirCapacity(f_index) = Val(dg_table(Utilities.increase(index), 1)) * m_intWindChillFactor
                Next

                .WindChillLimit = dg_table(index, 1)
            End With
        End If

    End Sub

    ''' <summary>
    ''' Field order matches both CopyData and the grid rows.
    ''' </summary>
    Private Structure WindChillControl_Struct
        Public EnableWindChill As Byte  'Coloum 1
        Public Housedimension As UInt32 'Coloum 2
        Public FansAirCapacity() As UInt32 'Coloum 3 - 14
        Public WindChillLimit As Single ' Coloum 15

        ''' <summary>
        ''' NumberOfFans is the upper array bound, not a count: 11 yields 12 elements.
        ''' </summary>
        Public Sub New(ByVal NumberOfFans As Object)
            Me.FansAirCapacity = New UInt32(CInt(NumberOfFans)) {}
        End Sub

    End Structure

    ''' <summary>
    ''' Same fields as the version 1 layout plus RHEffect, which is row 16 and the last element in
    ''' the buffer.
    ''' </summary>
    Private Structure WindChillControl_StructVER2
        Public EnableWindChill As Byte  'Coloum 1
        Public Housedimension As UInt32 'Coloum 2
        Public FansAirCapacity() As UInt32 'Coloum 3 - 14
        Public WindChillLimit As Single ' Coloum 15
        Public RHEffect As Single ' Coloum 16

        Public Sub New(ByVal NumberOfFans As Object)
            Me.FansAirCapacity = New UInt32(CInt(NumberOfFans)) {}
        End Sub

    End Structure

End Class


''' <summary>
''' A bird curve of sixteen points, one for each day label in m_strListDays, stored on the device as
''' UInt16 thousandths.
''' </summary>
Public Class Curve
    Inherits cAC2000Table

    ''' <summary>
    ''' Set by the male and female subclasses.
    ''' </summary>
    Protected _BirdSex As BirdSex

    ''' <summary>
    ''' Sixteen entries, 0 to 15, one for each day label below.
    ''' </summary>
    Protected _Curve() As Single = New Single(15) {}
    ''' <summary>
    ''' Default indexer through which another table can read or write curve points, as
    ''' MaleFemaleCurve does with its male curve.
    ''' </summary>
    Default Public Property h(ByVal index As Integer) As Single
        Get
            Return Me._Curve(index)
        End Get
        Set(ByVal value As Single)
            Me._Curve(index) = value
        End Set
    End Property

    Protected m_strListDays As List(Of String) = New List(Of String)(New String() {"1", "7", "14", "21", "28", "35", "42", "49", "56", "63", "70", "77", "84", "91", "98", "105"})

    ''' <summary>
    ''' Only version 1 has a layout; for any other version conv_buf and _Curve are left untouched.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        If (Me.Table_Version = 1) Then
            Me.CopyDataVer1(data_direction)
        End If

    End Sub

    ''' <summary>
    ''' Each point is one UInt16. From the device the value is divided by 1000, e.g. 1234 becomes
    ''' 1.234. Toward the device the Single is converted unscaled, so _Curve must already hold
    ''' thousandths, as MaleFemaleCurve.UpdateStruct leaves it, and each value must fit 0 to 65535.
    ''' </summary>
    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim us_value As UInt16
        Dim index As Integer = 1

        ' The buffer is created on first use, sized from m_intTotalTableDataSize.
        If (conv_buf Is Nothing) Then
            ReDim conv_buf(Me.m_intTotalTableDataSize)
        End If

        For ii As Integer = 0 To Me._Curve.Length - 1
            If data_direction = DataDirection.ToDevice Then  'to device
                ' The implicit Single to UInt16 conversion rounds to the nearest integer.
                us_value = Me._Curve(ii)
            End If

            ElementConverter(conv_buf, us_value, data_direction, index, Me.IsBigEndian)

            If data_direction = DataDirection.FromDevice Then   'from device
                Me._Curve(ii) = us_value / 1000
            End If
        Next

    End Sub

    ''' <summary>
    ''' Left empty here; MaleFemaleCurve supplies the grid layout and conversions.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLang As Lang)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)

    End Sub

    ''' <summary>
    ''' Sends conv_buf with this table's command ID, version and total data size at the given
    ''' offset.
    ''' </summary>
    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal offset As UInt16) As Boolean

        TransmitData = MyBase.TransmitData(Me.conv_buf, Primery, Me.m_intTableCommandID, Me.Table_Version, CUShort(Me.m_intTotalTableDataSize), offset, 2)

    End Function

End Class

''' <summary>
''' Male curve, sent with command ID 32.
''' </summary>
Public Class CurveMale
    Inherits Curve


    Public Sub New()
        Me._BirdSex = BirdSex.Male
        Me.m_intTableCommandID = 32
        Me.m_strTableName = "Bird Curve"
    End Sub

End Class

''' <summary>
''' Female curve, sent with command ID 29.
''' </summary>
Public Class CurveFemale
    Inherits Curve

    Public Sub New()
        Me._BirdSex = BirdSex.Female
        Me.m_intTableCommandID = 29
        Me.m_strTableName = "Bird Curve"
    End Sub

End Class

''' <summary>
''' Shows female and male curves side by side: this object holds the female points, and a separate
''' CurveMale object holds the male points.
''' </summary>
Public Class MaleFemaleCurve
    Inherits CurveFemale

#Region "B. Members"
    ''' <summary>
    ''' Set in InitializeTable; the grid and transmit methods dereference it, so InitializeTable
    ''' must run first.
    ''' </summary>
    Private m_objCurveMale As CurveMale
#End Region

#Region "C. Constructor"
    Public Sub New()
        Me.m_strTableName = "Bird Curve"
        'Bug 484
        Me.m_intTableCommandID = 29
    End Sub
#End Region

#Region "F. Methods"
#Region "C. Public"
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        Me.m_objCurveMale = CreateObjectReference("CurveMale", True, True)
    End Sub
#End Region

#Region "D. Overridden Methods"
#Region "1. Public"

    ''' <summary>
    ''' Columns are day label, female value and male value, with one row per curve point.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()

        Me.m_intTableTotalColumns = 3
        Me.m_intTableTotalRows = 16
    End Sub

    ''' <summary>
    ''' Each curve entry is shown as held, formatted with three decimals.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLang As Lang)

        For index As Integer = 0 To Me.m_intTableTotalRows - 1
            dg_table(index, 0) = m_strListDays(index)
            dg_table(index, 1) = String.Format("{0:0.000}", Me._Curve(index))
            dg_table(index, 2) = String.Format("{0:0.000}", Me.m_objCurveMale.h(index))
        Next

        MyBase.UpdateHelpArray(dg_table)

    End Sub

    ''' <summary>
    ''' Multiplies by 1000 so both arrays hold the thousandths that CopyDataVer1 sends, e.g. 1.234
    ''' entered becomes 1234.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)

        For index As Integer = 0 To Me.m_intTableTotalRows - 1
            Me._Curve(index) = Val(dg_table(index, 1)) * 1000
            Me.m_objCurveMale.h(index) = Val(dg_table(index, 2)) * 1000
        Next

    End Sub

#End Region

#Region "2. Protected"
    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal offset As UInt16) As Boolean

        ' The female curve is sent first. The returned value is True only if both the female and
        ' the male transmissions succeed.
        Dim boolFemaleSent As Boolean = MyBase.TransmitData(Primery, offset)
        ' The male buffer is refilled from its array just before sending; the female send above
        ' uses conv_buf as it stands.
        Me.m_objCurveMale.CopyData(DataDirection.ToDevice)
        Dim boolMaleSent As Boolean = Me.m_objCurveMale.TransmitData(Primery, offset)
        ' Both sends run before AndAlso combines their results, so the male curve is sent even
        ' when the female send fails.
        Return boolFemaleSent AndAlso boolMaleSent

    End Function
#End Region
#End Region

#End Region

End Class


''' <summary>
''' Daily mortality entry: the grid takes new deaths and culls for the current day, adds them to the
''' day's accumulated totals, and sends the sums through a NewMortalityUpdate table.
''' </summary>
Public Class NewManagementMortality
    Inherits NewHistoryMortality

#Region "B. Members"
    ''' <summary>
    ''' Sums of accumulated and newly entered values; UpdateStruct sets them and TransmitData reads
    ''' them.
    ''' </summary>
    Protected m_intMortality As Short
    Protected m_intCulled As Short

    Private m_objMortalityUpdate As NewMortalityUpdate

#End Region

#Region "C. Public Constructor"
    Public Sub New()
    End Sub
#End Region

#Region "D. Methods"
#Region "1. Public"
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        Me.m_objMortalityUpdate = CreateObjectReference("NewMortalityUpdate", True, True)

        ' For albelioVer1 the record offset always follows the growth day. For other versions,
        ' day 0 or 1 keeps the offset set by the base class. For example, with a record size of 4
        ' on day 3, the offset is 8.
        If Me.m_enumTableVersion = TableVersion.albelioVer1 Then
            Me.m_intCurrentPCIndex = Me.m_intRecordSize * (Me.m_intGrowthDay - 1)
        Else
            If (Me.m_intGrowthDay > 1) Then
                Me.m_intCurrentPCIndex = Me.m_intRecordSize * (Me.m_intGrowthDay - 1)
            End If
        End If


    End Sub

    ''' <summary>
    ''' The offset argument is ignored; the update table's buffer is filled from the two sums and
    ''' always sent at offset 0.
    ''' </summary>
    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal offset As UShort) As Boolean

        Me.m_objMortalityUpdate.AddMortality = Me.m_intMortality
        Me.m_objMortalityUpdate.AddedCulled = Me.m_intCulled

        Me.m_objMortalityUpdate.CopyData(DataDirection.ToDevice)
        Return Me.m_objMortalityUpdate.TransmitData(Primery, 0)

    End Function

#End Region

#Region "2. Private"
    ''' <summary>
    ''' Four rows: new mortality, accumulated mortality, new culled, accumulated culled.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        Me.m_intTableTotalColumns = 2
        Me.m_intTableTotalRows = 4
    End Sub

    ''' <summary>
    ''' Rows 0 and 2 are entry cells reset to 0 on each refresh; rows 1 and 3 show the day's
    ''' accumulated totals.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLang As Lang)
        dg_table(0, 1) = 0 'm_intMortality
        dg_table(1, 1) = Me.m_intAccumulateForDay(0)
        dg_table(2, 1) = 0 'm_intCulled 
        dg_table(3, 1) = Me.m_intAccumulateForDay(1)

        MyBase.UpdateHelpArray(dg_table)

    End Sub
    ''' <summary>
    ''' Each entered value is added to its accumulated total, e.g. 5 entered with 12 accumulated
    ''' stores 17; CShort throws OverflowException if the sum exceeds 32767.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Me.m_intMortality = CShort(Val(dg_table(0, 1)) + Me.m_intAccumulateForDay(0))

        Me.m_intCulled = CShort(Val(dg_table(2, 1)) + Me.m_intAccumulateForDay(1))
    End Sub

#End Region
#End Region


End Class

''' <summary>
''' Same behaviour as NewManagementMortality, built on NewHistoryMortalityVer8_13.
''' </summary>
Public Class NewManagementMortalityVer8_13
    Inherits NewHistoryMortalityVer8_13

#Region "B. Members"
    Protected m_intMortality As Short
    Protected m_intCulled As Short

    Private m_objMortalityUpdate As NewMortalityUpdate

#End Region

#Region "C. Public Constructor"
    Public Sub New()
    End Sub
#End Region

#Region "D. Methods"
#Region "1. Public"
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        Me.m_objMortalityUpdate = CreateObjectReference("NewMortalityUpdate", True, True)

        ' For albelioVer1 the record offset always follows the growth day. For other versions,
        ' day 0 or 1 keeps the offset set by the base class.
        If Me.m_enumTableVersion = TableVersion.albelioVer1 Then
            Me.m_intCurrentPCIndex = Me.m_intRecordSize * (Me.m_intGrowthDay - 1)
        Else
            If (Me.m_intGrowthDay > 1) Then
                Me.m_intCurrentPCIndex = Me.m_intRecordSize * (Me.m_intGrowthDay - 1)
            End If
        End If


    End Sub

    ''' <summary>
    ''' The offset argument is ignored, and the update is sent at offset 0.
    ''' </summary>
    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal offset As UShort) As Boolean

        Me.m_objMortalityUpdate.AddMortality = Me.m_intMortality
        Me.m_objMortalityUpdate.AddedCulled = Me.m_intCulled

        Me.m_objMortalityUpdate.CopyData(DataDirection.ToDevice)
        Return Me.m_objMortalityUpdate.TransmitData(Primery, 0)

    End Function

#End Region

#Region "2. Private"
    Public Overrides Sub SetRowsAndColsNum()
        Me.m_intTableTotalColumns = 2
        Me.m_intTableTotalRows = 4
    End Sub

    ''' <summary>
    ''' Entry rows start at 0, and accumulated rows show the day's totals.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLang As Lang)
        dg_table(0, 1) = 0 'm_intMortality
        dg_table(1, 1) = Me.m_intAccumulateForDay(0)
        dg_table(2, 1) = 0 'm_intCulled 
        dg_table(3, 1) = Me.m_intAccumulateForDay(1)

        MyBase.UpdateHelpArray(dg_table)

    End Sub
    ''' <summary>
    ''' Same addition as NewManagementMortality, with the same Short range limit.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Me.m_intMortality = CShort(Val(dg_table(0, 1)) + Me.m_intAccumulateForDay(0))

        Me.m_intCulled = CShort(Val(dg_table(2, 1)) + Me.m_intAccumulateForDay(1))
    End Sub

#End Region
#End Region


End Class

''' <summary>
''' Initial bird count and a current count derived from it; only the initial count can be edited and
''' sent.
''' </summary>
Public Class PoultryCount
    Inherits NewHistoryMortality


    Public ReadOnly Property InitiateBirdsCount() As Integer
        Get
            Return Me.m_objInitiatePoultry.InitPoultry
        End Get
    End Property

    ''' <summary>
    ''' Initial count minus total mortality, e.g. 10000 initial and 150 dead gives 9850.
    ''' </summary>
    Public ReadOnly Property TotalBirdsCount() As Integer
        Get
            Return Me.m_objInitiatePoultry.InitPoultry - Me.m_intMortalitySum

        End Get
    End Property


    ''' <summary>
    ''' Upload conversion starts at row 0 of column 1, the value column.
    ''' </summary>
    Public Sub New()
        Me.m_listStrColumnsCaptionsKeys = New List(Of String)(New String() {"Initial Chicks", "Updated Count"})
        Me.m_intNofRecordsInBlockSizeInBytes = 4
        Me.m_intCurrentPCIndex = 0
        Me.m_intStartColumnIndexForConvertDataForUpload = 1
        Me.m_intStartRowIndexForConvertDataForUpload = 0
        Me.m_boolConvertDataForUpload = True
    End Sub

   
    Public Overrides Sub SetRowsAndColsNum()
        Me.m_intTableTotalColumns = 2

        Me.m_intTableTotalRows = 2

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLang As Lang)


        dg_table(0, 1) = Me.m_objInitiatePoultry.InitPoultry
        ' Row 1 is derived, so UpdateStruct never reads edits made to it.
        dg_table(1, 1) = Me.m_objInitiatePoultry.InitPoultry - Me.m_intMortalitySum

        MyBase.UpdateHelpArray(dg_table)

    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        ' Only the initial count is read back; the companion table sends it.
        Me.m_objInitiatePoultry.InitPoultry = dg_table(0, 1)
    End Sub


    ''' <summary>
    ''' Sends the InitiatePoultry table at offset 0; the offset argument is ignored.
    ''' </summary>
    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal offset As UShort) As Boolean

        Me.m_objInitiatePoultry.CopyData(DataDirection.ToDevice)
        Return Me.m_objInitiatePoultry.TransmitData(Primery, 0)

    End Function

End Class

''' <summary>
''' Same behaviour as PoultryCount, built on NewHistoryMortalityVer8_13.
''' </summary>
Public Class PoultryCountVer8_13
    Inherits NewHistoryMortalityVer8_13


    Public ReadOnly Property InitiateBirdsCount() As Integer
        Get
            Return Me.m_objInitiatePoultry.InitPoultry
        End Get
    End Property

    Public ReadOnly Property TotalBirdsCount() As Integer
        Get
            Return Me.m_objInitiatePoultry.InitPoultry - Me.m_intMortalitySum

        End Get
    End Property


    Public Sub New()
        Me.m_listStrColumnsCaptionsKeys = New List(Of String)(New String() {"Initial Chicks", "Updated Count"})
        Me.m_intNofRecordsInBlockSizeInBytes = 4
        Me.m_intCurrentPCIndex = 0
        Me.m_intStartColumnIndexForConvertDataForUpload = 1
        Me.m_intStartRowIndexForConvertDataForUpload = 0
        Me.m_boolConvertDataForUpload = True
    End Sub


    Public Overrides Sub SetRowsAndColsNum()
        Me.m_intTableTotalColumns = 2

        Me.m_intTableTotalRows = 2

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLang As Lang)


        dg_table(0, 1) = Me.m_objInitiatePoultry.InitPoultry
        ' Current count equals initial count minus the mortality sum, as in TotalBirdsCount.
        dg_table(1, 1) = Me.m_objInitiatePoultry.InitPoultry - Me.m_intMortalitySum

        MyBase.UpdateHelpArray(dg_table)

    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Me.m_objInitiatePoultry.InitPoultry = dg_table(0, 1)
    End Sub


    ''' <summary>
    ''' Offset ignored; the initial count table is sent at 0.
    ''' </summary>
    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal offset As UShort) As Boolean

        Me.m_objInitiatePoultry.CopyData(DataDirection.ToDevice)
        Return Me.m_objInitiatePoultry.TransmitData(Primery, 0)

    End Function

End Class

''' <summary>
''' Table holding a single integer, the initial bird count, sent with command ID 24.
''' </summary>
Public Class InitiatePoultry
    Inherits cEmptyTable

    Private m_InitiatePoultry As Integer

    Public Property InitPoultry() As Integer
        Get
            Return Me.m_InitiatePoultry
        End Get
        Set(ByVal value As Integer)
            Me.m_InitiatePoultry = value
        End Set
    End Property

    Public Sub New()
        Me.m_intTableCommandID = 24
    End Sub

    ''' <summary>
    ''' Converts the one Integer at buffer position 1 in either direction.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ElementConverter(Me.conv_buf, Me.m_InitiatePoultry, data_direction, 1, Me.IsBigEndian)
    End Sub

End Class

''' <summary>
''' Same behaviour as PoultryCount, with an Animal Count caption and no read-only count properties.
''' </summary>
Public Class AnimalCount
    Inherits NewHistoryMortality
    

    Public Sub New()
        Me.m_listStrColumnsCaptionsKeys = New List(Of String)(New String() {"Animal Count", "Updated Count"})
        Me.m_intNofRecordsInBlockSizeInBytes = 4
        Me.m_intCurrentPCIndex = 0
        Me.m_intStartColumnIndexForConvertDataForUpload = 1
        Me.m_intStartRowIndexForConvertDataForUpload = 0
        Me.m_boolConvertDataForUpload = True
    End Sub


    Public Overrides Sub SetRowsAndColsNum()
        Me.m_intTableTotalColumns = 2

        Me.m_intTableTotalRows = 2

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLang As Lang)


        dg_table(0, 1) = Me.m_objInitiatePoultry.InitPoultry
        ' Row 1 is the initial count minus the mortality sum, for display only.
        dg_table(1, 1) = Me.m_objInitiatePoultry.InitPoultry - Me.m_intMortalitySum

        MyBase.UpdateHelpArray(dg_table)

    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Me.m_objInitiatePoultry.InitPoultry = dg_table(0, 1)
    End Sub


    ''' <summary>
    ''' Sends the initial count table at offset 0, ignoring the offset argument.
    ''' </summary>
    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal offset As UShort) As Boolean

        Me.m_objInitiatePoultry.CopyData(DataDirection.ToDevice)
        Return Me.m_objInitiatePoultry.TransmitData(Primery, 0)

    End Function

End Class
