''' <summary>
''' Earlier version of 'HistoryFeed' table object where there is no difference on the struct.
''' </summary>
''' <remarks></remarks>
Public Class HistoryFeedVer8_13
    Inherits NewHistoryWaterFeed

    ''' <summary>
    ''' Feed table. It uses the base constructor's settings, but with the name "Feed" and its
    ''' own columns.
    ''' </summary>
    Sub New()
        MyBase.New()

        _ShowColumnsHeader = True
        struct_size = 6

        m_strTableName = "Feed"
        ' The base constructor already filled the water columns, so they are replaced before
        ' the table is built again.
        m_strListDBTableColumnsNames.Clear()
        m_strListDBTableColumnsNames.AddRange(New String() {"GrowthDay", "RecordIndex", "FeedDaily", "Accumulated", "DiffPercent"})
        CreateHistoryDBTable()

        select_last_row = True
        m_intRecordSize = struct_size
        m_intTableCommandID = 61

    End Sub

End Class
