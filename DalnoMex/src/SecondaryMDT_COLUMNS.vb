''' <summary>
''' Byte codes 0 through 8 naming columns, with FromRow first and IsGroupReadOnly last.
''' </summary>
Public Enum SecondaryMDT_COLUMNS As Byte
    FromRow
    ToRow
    GroupName
    GroupData
    ContainerID
    ReadonlyColumnName
    DisplayFormatColumnName
    DisplayFormat
    IsGroupReadOnly

End Enum
