' Decodes a block of equipment status read under command 73: per-item bytes for fans, curtains and
' heaters, followed by circulation, silo inventory, light and speed. InitializeTable must run
' first, since it sizes the arrays that CopyData walks, and the heater count depends on the table
' version. CopyData always uses the version-3 layout whatever the version is.
Imports DalnoMex
Imports SolnoLio
Imports System
Imports System.Collections.Generic

Public Class Vision
    Inherits cEmptyTable
    Private VisionStruct As Vision_Struct
    Public Sub New()
        MyBase.new()
        m_intTableCommandID = 73
    End Sub
    Public ReadOnly Property VisionStructer As Vision_Struct
        Get
            Return VisionStruct
        End Get
    End Property

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        VisionStruct.initilaize(Table_Version)
    End Sub
    Public Overrides Sub CopyData(data_direction As DataDirection)
        CopyDataVer3(data_direction)
    End Sub
    Private Sub CopyDataVer3(data_direction As DalnoMex.DataDirection)
        Dim offset As Integer = 1
        ' Any exception, such as arrays left unsized because InitializeTable was not called, ends
        ' the copy without notice and keeps the fields converted so far.
        Try
            Dim cnt As Integer
            For cnt = 0 To VisionStruct.fans.Length - 1
                Utilities.ElementConverter(conv_buf, VisionStruct.fans(cnt), data_direction, offset, IsBigEndian)
            Next
            For cnt = 0 To VisionStruct.curtains.Length - 1
                Utilities.ElementConverter(conv_buf, VisionStruct.curtains(cnt), data_direction, offset, IsBigEndian)
            Next
            For cnt = 0 To VisionStruct.heaters.Length - 1
                Utilities.ElementConverter(conv_buf, VisionStruct.heaters(cnt), data_direction, offset, IsBigEndian)
            Next
            Utilities.ElementConverter(conv_buf, VisionStruct.circulation, data_direction, offset, IsBigEndian)
            ' silo_inventory is a Single, so it takes four bytes. With version-3 sizes the whole
            ' block is 8+5+6+1+4+1+1+5 = 31 bytes from offset 1, and light_level is not part of
            ' it.
            Utilities.ElementConverter(conv_buf, VisionStruct.silo_inventory, data_direction, offset, IsBigEndian)
            Utilities.ElementConverter(conv_buf, VisionStruct.light, data_direction, offset, IsBigEndian)
            Utilities.ElementConverter(conv_buf, VisionStruct.speed, data_direction, offset, IsBigEndian)
            For cnt = 0 To 4
                Utilities.ElementConverter(conv_buf, VisionStruct.dummy(cnt), data_direction, offset, IsBigEndian)
            Next
        Catch ex As Exception

        End Try
    End Sub

    Public Structure Vision_Struct
        Public fans() As Byte
        Public curtains() As Byte
        Public heaters() As Byte
        Public circulation As Byte '0-false 1-true
        Public silo_inventory As Single
        Public light_level As Byte
        Public light As Byte '0-false 1-true
        Public speed As Byte
        Public dummy() As Byte
        Public Sub initilaize(TableVersion As TableVersion)
            ' fans is always sized 8; fans_num sets the heater count: 3 for version 2, 12 for
            ' version 4, otherwise 6.
            Dim fans_num = 6
            Dim fans_ver4_5_6_7_11_num = 8
            Select Case TableVersion
                Case 2
                    fans_num = 3
                Case 4
                    fans_num = 12
            End Select
            ReDim Me.fans(fans_ver4_5_6_7_11_num - 1)
            ReDim Me.curtains(4)
            ReDim Me.heaters(fans_num - 1)
            ' ReDim gives upper bounds, so curtains and dummy get five elements each.
            ReDim Me.dummy(4)
        End Sub
    End Structure
End Class
