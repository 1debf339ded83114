''' <summary>
''' Implicit values run from 0 to 13. An unset field type reads as FT_Text.
''' </summary>
Public Enum MDT_FieldTypes As Byte
    FT_Text = 0
    FT_CheckBox
    FT_ComboBox
    FT_Date
    FT_Time
    FT_DateTime
    FT_Picture
    FT_Header
    FT_TableCaption6
    FT_NumericUpDown
    FT_CheckBoxSlider
    FT_TwoState
    FT_TreeState
    FT_ToggleBtn
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    Hidden = 14
    Radio = 15
    TextBoxView = 16
End Enum
