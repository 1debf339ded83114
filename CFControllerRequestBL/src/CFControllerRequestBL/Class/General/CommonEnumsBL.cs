/*
 * Declares enums for exception sources, request outcomes and time or date layouts; only
 * EnumTimeFormat gives its members explicit values, 0 to 12.
 */
namespace CFControllerRequestBL.Class.General
{
     public enum EnumExceptionSource
    {
        GUI_EXCEPTION,
        COMM_EXCEPTION,
        DATA_EXCEPTION,
        SCHEMA_EXCEPTION,
        CONVERSION_EXCEPTION
    }

     public enum EnumRequestResult
     {
         /// <summary>
         /// As the first member, Null has value 0, so an unassigned field of this type reads as
         /// Null.
         /// </summary>
         Null,
         Success,
         Failure,
         Interrupted,
         NotCompleated
     }

     public enum EnumTimeFormat
     {
         HH_MM = 0,
         HH_MM_SS = 1,
         MM_SS = 2,
         HHD_MM_SS = 3,
         HHD_MM = 4,
         MMD_SS_FLOAT = 5,
         MMD_SS_SHORT = 6,
         DD_Mmm = 7,
         DD_MM_YY = 8,
         SSSS = 9,
         SSS = 10,
         SS = 11,
         SS_ms = 12
     }
}
