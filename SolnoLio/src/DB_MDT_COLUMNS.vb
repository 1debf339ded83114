''' <summary>
''' Positions of the metadata columns that cXMLTable reads by number. A sub-header's options are
''' its list of values ("Off:0;On:1").
''' </summary>
Public Enum DB_MDT_COLUMNS
    SubHeaderOptions = MDT_COLUMNS.LIST_OF_VALUES
End Enum
