''' <summary>
''' Identify The MainDataTable Columns.
''' </summary>
''' <remarks></remarks>
Public Enum MDT_COLUMNS As Byte
    ''' <summary>
    ''' Values are column positions in declaration order, e.g. CONTROLLER_TYPE is 2 and
    ''' FIELD_NAME is 12. Inserting a member renumbers every later column.
    ''' </summary>
    COMMAND_NAME = 0 'String name - human readable
    COMMAND_ID = 1 'Unique index - Machine name or ID
    CONTROLLER_TYPE
    VENTILATION_MODE
    LEVEL_CONTROL
    SCALE_MODE
    FROM_MAJOR_VER
    TO_MAJOR_VER
    FROM_MINOR_VER
    TO_MINOR_VER
    FROM_MEMORY_VER
    TO_MEMORY_VER
    FIELD_NAME 'The decsription text displyed in the Label
    PARENT_FIELD
    FROM_ROW
    TO_ROW
    FROM_COLUMN
    TO_COLUMN
    COL_WIDTH
    MOBILE_COL_WIDTH
    MOBILE_HEADER_TEXT
    HEADER_TEXT
    DISPLAY_FORMAT
    EDIT_FORMAT
    MIN_VALUE
    MAX_VALUE
    DEFAULT_VALUE
    DATA_TYPE
    FIELD_TYPE
    UNIT_TYPE
    KEYPAD_TYPE
    KAYPAD_TITLE
    MOBILE_LIST_OF_VALUES
    LIST_OF_VALUES
    IS_READ_ONLY
    IS_MANDATORY
    MOBILE_CAPTION_TEXT
    CAPTION_TEXT
    VISIBLE_INDEX
    MOBILE_GROUP_NAME
    GROUP_NAME
    HEADER_CSS
    CELL_CSS
    ScreenTamplate
    CONTAINER_ID
    IS_COLUMn_LOCKED
    IS_IGNORED
    MOBILE_LANGKEY
    LANGKEY
    IsFilter
    ''' <summary>
    ''' Filters is 50, so 51 columns are named. As Byte allows at most 256.
    ''' </summary>
    Filters

    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    ' The feeders and drinkers' criteria: the field a row is bound to, and the language keys of its header and caption.
    BoundTo = FIELD_NAME
    ' The tables' (AC2000Breeder/AC2000Broiler) name for the caption column.
    Caption = CAPTION_TEXT
    CaptionText = CAPTION_TEXT
    ' The history tables' name for the column header they show.
    DisplayName = HEADER_TEXT
    FromLangKey = HEADER_TEXT
    HeaderText = HEADER_TEXT
    ' The system variables' (AC2000Broiler) criteria: the column of a row's language keys ("<HeaderText>..;<CaptionText>..;<GroupName>..;<ListOfValue>;").
    ListOfValue = LANGKEY
    LeftMenuItem = 55
    mdtColumnNumberonPrintOut = 57
    mdtData_Field = 58
    mdtIDS_to_be_replaced = 59
    Template = 60
    TextKey = 61
    ToLangKey = CAPTION_TEXT
End Enum
