/*
 * Lists fourteen field kinds numbered 0 to 13 in declaration order, stored as a byte so each fits
 * one byte.
 */
namespace DalnoMex
{
    public enum MDT_FieldTypes : byte
    {
        FT_Text,
        FT_CheckBox,
        FT_ComboBox,
        FT_Date,
        FT_Time,
        FT_DateTime,
        FT_Picture,
        FT_Header,
        FT_TableCaption6,
        FT_NumericUpDown,
        FT_CheckBoxSlider,
        FT_TwoState,
        FT_TreeState,
        FT_ToggleBtn
    }
}
