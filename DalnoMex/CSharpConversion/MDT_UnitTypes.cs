/*
 * Names thirteen unit kinds as byte values 0 to 12, with UT_Volume last at 12; adding new members
 * at the end keeps earlier numbers unchanged.
 */
namespace DalnoMex
{
    public enum MDT_UnitTypes : byte
    {
        UT_Temperature,
        UT_Weight,
        UT_Pressure,
        UT_Length,   
        UT_Capacity,     
        UT_Number,      
        UT_Text,         
        UT_Date,           
        UT_Time,       
        UT_DateTime,      
        UT_Percent,  
        UT_OnOff,
        UT_Volume,
    }
}
