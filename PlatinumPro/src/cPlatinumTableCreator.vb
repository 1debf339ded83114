''' <summary>
''' Stands in front of another table object held in m_objActiveObject and forwards almost every
''' read, transmit, metadata and conversion call to it. Most calls go through SolnoLio.cTable, and
''' the conversion, copy, row-count and update calls go through SolnoLio.cEmptyTable. TableCmd,
''' ReadTableSizeFromController and TableSize fall back to this object's own fields while no active
''' object is set, and the other forwarding members need it set first. Only
''' SetCurrentLangStrInMetaData and SetMetaDataFieldsNameInDataTable do their own work: the first
''' fills language text into the active object's metadata, and the second copies the captions into
''' the grid.
''' </summary>
Public Class cPlatinumTableCreator
    'הוספת מחלקה זו כאשר קיימת טבלה שאינה נתמכת בבקר 
    'יש להוסיף חלק זה בטבלה שתרצה להוריד ממנה את השדות הבלתי נתמכים בבקר 
    Inherits cPlatinumProTable
    'מוסיף טבלה היכן שחסרות מספר שדות בטבלה שאנו בודקים

    Sub New()
        ' Placeholder command used until TableCmd is set or an active object supplies its own.
        m_intTableCommandID = DUMMY_COMMAND_ID
    End Sub
    Public Overrides Function ReadRelatedTables() As Boolean
        ' Locks on this wrapper so that concurrent callers of ReadRelatedTables reach the active
        ' table one at a time; no other member here takes this lock.
        SyncLock Me
            Return DirectCast(m_objActiveObject, SolnoLio.cTable).ReadRelatedTables
        End SyncLock
    End Function
    ''' <summary>
    ''' Forwards straight to the active object, so m_objActiveObject must be set before this
    ''' property is read or written.
    ''' </summary>
    Public Overrides Property RelatedObjects() As List(Of Object)
        Get
            Return DirectCast(m_objActiveObject, SolnoLio.cTable).RelatedObjects
        End Get
        Set(ByVal value As List(Of Object))
            DirectCast(m_objActiveObject, SolnoLio.cTable).RelatedObjects = value
        End Set
    End Property

    Public Overrides Property TableCmd() As Short
        Get
            ' With no active object the locally stored command is reported, so a value set earlier
            ' is still returned.
            If m_objActiveObject Is Nothing Then
                Return m_intTableCommandID
            Else
                Return DirectCast(m_objActiveObject, SolnoLio.cTable).TableCmd
            End If
        End Get
        Set(ByVal value As Short)
            ' The local copy is always updated, and the active object is written only when its
            ' command differs.
            m_intTableCommandID = value
            If m_objActiveObject IsNot Nothing AndAlso DirectCast(m_objActiveObject, SolnoLio.cTable).TableCmd <> value Then
                DirectCast(m_objActiveObject, SolnoLio.cTable).TableCmd = value
            End If
        End Set
    End Property

    Public Overrides Property MetadataTable() As System.Data.DataTable
        Get
            Return DirectCast(m_objActiveObject, SolnoLio.cTable).MetadataTable
        End Get
        Set(ByVal value As System.Data.DataTable)
            DirectCast(m_objActiveObject, SolnoLio.cTable).MetadataTable = value
        End Set
    End Property
    Public Overrides Property SecondaryMetadataTable() As DataTable
        Get
            Return DirectCast(m_objActiveObject, SolnoLio.cTable).SecondaryMetadataTable
        End Get
        Set(ByVal value As System.Data.DataTable)
            DirectCast(m_objActiveObject, SolnoLio.cTable).SecondaryMetadataTable = value
        End Set
    End Property

    Public Overrides ReadOnly Property ReadTableSizeFromController() As Boolean
        Get
            ' Falls back to the local flag until an active object exists.
            If m_objActiveObject Is Nothing Then
                Return m_boolReadTableSizeFromController
            Else
                Return DirectCast(m_objActiveObject, SolnoLio.cTable).ReadTableSizeFromController
            End If
        End Get
    End Property

    Public Overrides Property TableSize() As Integer
        Get
            If m_objActiveObject Is Nothing Then
                Return m_intTotalTableDataSize
            Else
                Return DirectCast(m_objActiveObject, SolnoLio.cTable).TableSize
            End If
        End Get
        Set(ByVal value As Integer)
            ' The size is always kept locally; with an active object it is passed on, and
            ' otherwise the row count may be derived here.
            m_intTotalTableDataSize = value
            If m_objActiveObject IsNot Nothing Then
                DirectCast(m_objActiveObject, SolnoLio.cTable).TableSize = value
            Else
                ' Rows are the size divided by the record size, rounded by CInt to the nearest
                ' whole number with ties going to even. For example, 100 bytes of 16-byte records
                ' gives 6.25 and so 6 rows, and 40 bytes gives 2.5 and so 2 rows. The record-size
                ' check prevents division by zero when no record size is known.
                If m_boolReadTableSizeFromController And m_intRecordSize > 0 Then
                    m_intTableTotalRows = CInt(m_intTotalTableDataSize / m_intRecordSize)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Only the base initialisation runs; nothing is delegated to the active object here.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub

    ''' <summary>
    ''' Both ReadData overloads forward their arguments unchanged, and the active table performs the
    ''' transfer.
    ''' </summary>
    Public Overrides Function ReadData(ByVal Primary As Byte, ByVal offset As UShort) As Boolean
        Return DirectCast(m_objActiveObject, SolnoLio.cTable).ReadData(Primary, offset)
    End Function
    Public Overrides Function ReadData(ByVal Primary As Byte, ByVal bytes_to_read As UShort, ByVal offset As UShort) As Boolean
        Return DirectCast(m_objActiveObject, SolnoLio.cTable).ReadData(Primary, bytes_to_read, offset)
    End Function

    Public Overrides Sub AddRowsAndColumnsToDatatable(ByRef dg_table As DalnoMex.datagridTable)
        DirectCast(m_objActiveObject, SolnoLio.cTable).AddRowsAndColumnsToDatatable(dg_table)
    End Sub
    Public Overrides Function TableMenuCanBeDisplay() As String
        Return DirectCast(m_objActiveObject, SolnoLio.cTable).TableMenuCanBeDisplay()
    End Function

    Public Overrides Function ExtensionNumber() As Dictionary(Of Integer, String)
        Return DirectCast(m_objActiveObject, SolnoLio.cTable).ExtensionNumber()
    End Function

    ''' <summary>
    ''' These members cast to cEmptyTable, as do CopyData, SetRowsAndColsNum and UpdateStruct, so
    ''' they need an active object of that type; any other type raises InvalidCastException.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, ByVal SelectedLanguage As DalnoMex.Lang)
        DirectCast(m_objActiveObject, SolnoLio.cEmptyTable).ConvertDataFromStructureToDataTable(dg_table, SelectedLanguage)
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        DirectCast(m_objActiveObject, SolnoLio.cEmptyTable).CopyData(data_direction)
    End Sub

    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal offset As UShort) As Boolean
        Return DirectCast(m_objActiveObject, SolnoLio.cTable).TransmitData(Primery, offset)
    End Function

    Public Overrides Function TransmitData(ByRef conv_buf() As Byte, ByVal Primery As Byte, ByVal Table_Type As Short, _
                             ByVal Table_Version As DalnoMex.TableVersion, ByVal m_intTotalTableDataSize As UShort, _
                             ByVal offset As UShort, ByVal Request As Byte) As Boolean
        ' The parameter named m_intTotalTableDataSize hides the field of the same name, so the
        ' caller's argument is what gets forwarded.
        Return DirectCast(m_objActiveObject, SolnoLio.cTable).TransmitData(conv_buf, Primery, Table_Type, Table_Version, m_intTotalTableDataSize, offset, Request)
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        DirectCast(m_objActiveObject, SolnoLio.cEmptyTable).SetRowsAndColsNum()
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        ' AbortTransmit is passed ByRef, so a value set by the active table reaches the caller.
        DirectCast(m_objActiveObject, SolnoLio.cEmptyTable).UpdateStruct(dg_table, AbortTransmit)
    End Sub

    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As DataTable) As DalnoMex.CheckValidationResult
        Return DirectCast(m_objActiveObject, SolnoLio.cTable).CheckValidation(value, row_num, col_num, TableDataBeforeChange)
    End Function

    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As System.Data.DataTable, ByVal UserUnitSettings As Object) As DalnoMex.NumricMinMaxValueObject
        Return DirectCast(m_objActiveObject, SolnoLio.cTable).GetMinMaxValue(row_num, col_num, dt_table, UserUnitSettings)
    End Function

    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As DalnoMex.Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        Return DirectCast(m_objActiveObject, SolnoLio.cTable).PrepareMDT(SelectedLanguage, isWeb)
    End Function

    Public Overrides Function PrepareSecondaryMDT() As Boolean
        Return DirectCast(m_objActiveObject, SolnoLio.cTable).PrepareSecondaryMDT
    End Function

    Public Overrides Sub SetCurrentLangStrInMetaData(ByVal ClientLanguage As DalnoMex.Lang)
        ' Each metadata row keeps its language text in LANGKEY and MOBILE_LANGKEY as ';'-separated
        ' entries shaped '<Name>value'. Each recognised entry is written into the matching display
        ' column of the same row.
        For Each textString As DataRow In DirectCast(m_objActiveObject, SolnoLio.cTable).MetadataTable.Rows
            Dim listOfLanguangeAndDefaultIndexes As IList(Of String) = textString(DalnoMex.MDT_COLUMNS.LANGKEY).ToString.Split(";"c)
            Dim listOfLanguangeAndDefaultIndexes_mobile As IList(Of String) = textString(DalnoMex.MDT_COLUMNS.MOBILE_LANGKEY).ToString.Split(";"c)

            For Each textIndex As String In listOfLanguangeAndDefaultIndexes
                ' The name is the text up to and including the first '>', so
                ' '<HeaderText>Temperature' gives the name '<HeaderText>' and the value
                ' 'Temperature'. With no '>' present, IndexOf returns -1, the name is empty, and
                ' the whole entry becomes a value that matches no case.
                Dim FieldName As String = textIndex.Substring(0, textIndex.IndexOf(">"c) + 1)
                ' Entries with a name but no value are skipped, so the column keeps its existing
                ' text.
                If textIndex.Length > FieldName.Length Then
                    Dim FieldValue As String = textIndex.Substring(FieldName.Length)

                    Select Case FieldName
                        Case "<HeaderText>"
                            textString(DalnoMex.MDT_COLUMNS.HEADER_TEXT) = FieldValue
                        Case "<CaptionText>"
                            textString(DalnoMex.MDT_COLUMNS.CAPTION_TEXT) = FieldValue
                        Case "<ListOfValues>"
                            ' The list-of-values text is passed on with True for the desktop list,
                            ' while the mobile loop passes False.
                            SetCurrentLangStrInListOfValue(textString, FieldValue, True)
                        Case "<GroupName>"
                            textString(DalnoMex.MDT_COLUMNS.GROUP_NAME) = FieldValue
                    End Select
                End If
            Next

            ' Mobile entries are parsed the same way and written into the mobile columns.
            For Each textIndex As String In listOfLanguangeAndDefaultIndexes_mobile
                Dim FieldName As String = textIndex.Substring(0, textIndex.IndexOf(">"c) + 1)
                If textIndex.Length > FieldName.Length Then
                    Dim FieldValue As String = textIndex.Substring(FieldName.Length)

                    Select Case FieldName
                        Case "<MobileHeaderText>"
                            textString(DalnoMex.MDT_COLUMNS.MOBILE_HEADER_TEXT) = FieldValue
                        Case "<MobileCaptionText>"
                            textString(DalnoMex.MDT_COLUMNS.MOBILE_CAPTION_TEXT) = FieldValue
                        Case "<MobileListOfValues>"
                            SetCurrentLangStrInListOfValue(textString, FieldValue, False)
                        Case "<MobileGroupName>"
                    End Select
                End If
            Next
        Next
    End Sub

    Public Overrides Function SetMetaDataFieldsNameInDataTable(ByRef dg_table As DalnoMex.datagridTable) As Boolean
        Try
            ' The screen template in metadata row 0 decides the layout. For Horizontal, each
            ' caption names a grid column; otherwise, each caption goes into column -1 of its grid
            ' row.
            If CInt([Enum].Parse(GetType(DalnoMex.MDT_ScreenTemplate), Me.MetadataTable.Rows(0).Item(DalnoMex.MDT_COLUMNS.ScreenTamplate))) = DalnoMex.MDT_ScreenTemplate.Horizontal Then
                ' Metadata row j supplies the caption for grid column j, so the metadata must have
                ' at least TableTotalColumns rows.
                For j As Integer = 0 To TableTotalColumns - 1
                    dg_table.ColumnName(j) = CType(Me.MetadataTable.Rows(j).Item(DalnoMex.MDT_COLUMNS.CAPTION_TEXT), String)
                Next
            Else
                For j As Integer = 0 To TableTotalRows - 1
                    ' Rows listed in m_listIntTitleRows keep their own text and get no caption.
                    If Not m_listIntTitleRows.Contains(J) Then
                        dg_table.Item(j, -1) = Me.MetadataTable.Rows(j).Item(DalnoMex.MDT_COLUMNS.CAPTION_TEXT)
                    End If
                    ' The default 'Column1' naming is replaced with 'key' and 'text'. After the
                    ' first pass the check no longer matches, so the rename happens only once.
                    If dg_table.TheDataTable.Columns(0).ColumnName = "Column1" Then
                        dg_table.TheDataTable.Columns(0).ColumnName = "key"
                        dg_table.TheDataTable.Columns(1).ColumnName = "text"
                    End If
                Next
            End If
        Catch ex As Exception
            ' Any exception, such as an unparsable template value or too few metadata rows,
            ' returns False instead of propagating; captions set before the failure remain in the
            ' grid.
            Return False
        End Try
        Return True
    End Function

End Class
