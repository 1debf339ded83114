' Two table classes keep a list of reference weights, two or four Single values, and exchange them
' through the inherited conversion buffer; they differ only in the command ID their constructors
' set. InitializeTable must run first: it calls the base setup, then picks the weight count from
' Table_Version and the platinum type, and allocates the Reference holder that the one-based
' indexer and CopyData both read and write. CopyData walks the weights in order: two always, then
' two more when the larger layout applies.
Imports DalnoMex
Imports DalnoMex.Utilities
Imports System.Runtime.InteropServices

Public Class ReferenceWeight
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Count of usable weights, 2 or 4, equal to the array length; the indexer checks bounds
    ''' against it.
    ''' </summary>
    Public Reference_Size As Integer
    Public m_structReference As Reference
    ''' <summary>
    ''' True only when the four-weight layout was chosen; CopyData tests it together with
    ''' Table_Version to move the extra pair.
    ''' </summary>
    Public P_Type As Boolean

    Public Sub New()
        m_intTableCommandID = 79
    End Sub

    ''' <summary>
    ''' One-based access: with Reference_Size 4, Weight(4) maps to reference_weight(3), while
    ''' Weight(0) or Weight(5) reads 0 and a write to it is dropped.
    ''' </summary>
    Default Property Weight(index As Integer) As Single
        Get
            If index >= 1 And index <= Reference_Size Then
                Weight = m_structReference.reference_weight(index - 1)
            Else
                Weight = 0
            End If
        End Get
        Set(ByVal value As Single)
            If index >= 1 And index <= Reference_Size Then m_structReference.reference_weight(index - 1) = value
        End Set
    End Property

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Version 1 always gets two weights, whatever the platinum type; any other version decides
        ' by type below.
        Select Case Table_Version
            Case 1
                m_structReference = New Reference(1)
                Reference_Size = 2
                P_Type = False

            Case Else
                ' Types 1101-1103, 1107-1109, 1117, 1118 and 1120 keep the two-weight layout; type
                ' 1105, for example, falls to Case Else and gets four.
                Select Case CInt(m_enumPlatinumType)
                    Case 1101 To 1103,
                         1107 To 1109,
                         1117, 1118,
                         1120
                        m_structReference = New Reference(1)
                        Reference_Size = 2
                        P_Type = False
                    Case Else
                        m_structReference = New Reference(3)
                        Reference_Size = 4
                        P_Type = True
                End Select
        End Select
    End Sub

    Public Class Reference
        Public reference_weight() As Single

        ''' <summary>
        ''' ReDim takes the upper bound, so 1 yields two elements and 3 yields four, matching
        ''' Reference_Size.
        ''' </summary>
        Public Sub New(SizeByVersion As Single)
            ReDim reference_weight(SizeByVersion)
        End Sub
    End Class
    ''' <summary>
    ''' Weights are converted in this fixed order because every call shares the running index into
    ''' conv_buf, which starts at 1.
    ''' </summary>
    Public Overrides Sub CopyData(data_direction As DataDirection)
        Dim index As Integer = 1
        ElementConverterA(conv_buf, m_structReference.reference_weight(0), data_direction, index)
        ElementConverterA(conv_buf, m_structReference.reference_weight(1), data_direction, index)
        ' When the version is 1, or the type uses two weights, only the first pair is moved.
        If Table_Version >= 2 And P_Type = True Then
            ElementConverterA(conv_buf, m_structReference.reference_weight(2), data_direction, index)
            ElementConverterA(conv_buf, m_structReference.reference_weight(3), data_direction, index)
        End If
    End Sub


    Public Overrides Sub SetRowsAndColsNum()


    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
    End Sub
End Class

''' <summary>
''' Same layout and size rules as ReferenceWeight, bound to command 305 instead of 79.
''' </summary>
Public Class ReferenceWeightNew
    Inherits cPlatinumProTable

    Public Reference_Size As Integer
    Public m_structReference As Reference
    Public P_Type As Boolean

    Public Sub New()
        m_intTableCommandID = 305
    End Sub

    Default Property Weight(index As Integer) As Single
        Get
            If index >= 1 And index <= Reference_Size Then
                Weight = m_structReference.reference_weight(index - 1)
            Else
                Weight = 0
            End If
        End Get
        Set(ByVal value As Single)
            If index >= 1 And index <= Reference_Size Then m_structReference.reference_weight(index - 1) = value
        End Set
    End Property

    ''' <summary>
    ''' Mirrors ReferenceWeight.InitializeTable, so the same version and type give the same weight
    ''' count in both tables.
    ''' </summary>
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        Select Case Table_Version
            Case 1
                m_structReference = New Reference(1)
                Reference_Size = 2
                P_Type = False

            Case Else

                Select Case CInt(m_enumPlatinumType)
                    Case 1101 To 1103,
                         1107 To 1109,
                         1117, 1118,
                         1120
                        m_structReference = New Reference(1)
                        Reference_Size = 2
                        P_Type = False
                    Case Else
                        m_structReference = New Reference(3)
                        Reference_Size = 4
                        P_Type = True
                End Select


        End Select
    End Sub

    Public Class Reference
        Public reference_weight() As Single

        Public Sub New(SizeByVersion As Single)
            ReDim reference_weight(SizeByVersion)
        End Sub
    End Class
    ''' <summary>
    ''' Same ordered two-or-four-weight conversion as ReferenceWeight.CopyData, with the index again
    ''' starting at 1.
    ''' </summary>
    Public Overrides Sub CopyData(data_direction As DataDirection)
        Dim index As Integer = 1
        ElementConverterA(conv_buf, m_structReference.reference_weight(0), data_direction, index)
        ElementConverterA(conv_buf, m_structReference.reference_weight(1), data_direction, index)
        If Table_Version >= 2 And P_Type = True Then
            ElementConverterA(conv_buf, m_structReference.reference_weight(2), data_direction, index)
            ElementConverterA(conv_buf, m_structReference.reference_weight(3), data_direction, index)
        End If

    End Sub


    Public Overrides Sub SetRowsAndColsNum()
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)

    End Sub
End Class
