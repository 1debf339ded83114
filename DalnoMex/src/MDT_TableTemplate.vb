''' <summary>
''' Integer with explicit values 0 to 6. An unset value reads as TT_NONE.
''' </summary>
Public Enum MDT_TableTemplate
    TT_NONE = 0
    TT_COLUMN_DATA = 1
    TT_CATPION_DATA = 2
    TT_COLUMN_CAPTION_COMBINED = 3
    TT_COLUMN_CAPTION_SEPERATED = 4
    TT_RELAYS = 5
    TT_HOUSE_DIMENTIONS = 6


    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    Metadata_Table_Template_1 = 7
End Enum
