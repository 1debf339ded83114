/*
 * Byte controller types with explicit codes 0x02 to 0x09, where each V variant is one above its
 * base (4C is 2, 4CV is 3), and NONE is 0xff.
 */
namespace DalnoMex
{
    public enum SmartType : byte
    {
        Controller_Smart_4C = 0x02,    
        Controller_Smart_4CV = 0x03,   
        Controller_Smart_6C = 0x04,   
        Controller_Smart_6CV = 0x05,   
        Controller_Smart_8C = 0x06,   
        Controller_Smart_8CV = 0x07,   
        Controller_Smart_10D = 0x08,   
        Controller_Smart_10DV = 0x09   ,
        NONE=0xff
    }
}
