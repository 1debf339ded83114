/*
 * Numbers every item as a contiguous int from 0 to 105, with no gaps or repeats. Items are grouped
 * by kind in fixed-size runs: twenty of each fan kind, one StirFan, sixteen Heat items, twelve
 * Curtain items, and smaller groups of one to eight. Within a run an item's number follows from
 * its index, so code can step through a group by adding to its first member. Every value is
 * written out, so inserting a member means renumbering everything after it.
 */
namespace DalnoMex
{
    public enum VISION_ITEMS
    {
        TunFan1 = 0, //TUNNEL FAN 1

        /// <summary>
        /// TunFan N has value N minus 1, so TunFan20 is 19.
        /// </summary>
        TunFan2 = 1,
        TunFan3 = 2,
        TunFan4 = 3,
        TunFan5 = 4,
        TunFan6 = 5,
        TunFan7 = 6,
        TunFan8 = 7,
        TunFan9 = 8,
        TunFan10 = 9,
        TunFan11 = 10,
        TunFan12 = 11,
        TunFan13 = 12,
        TunFan14 = 13,
        TunFan15 = 14,
        TunFan16 = 15,
        TunFan17 = 16,
        TunFan18 = 17,
        TunFan19 = 18,
        TunFan20 = 19,

        ExsFan1 = 20, //EXHAUST FAN 1
        /// <summary>
        /// ExsFan N has value N plus 19, so ExsFan2 is 21 and ExsFan20 is 39.
        /// </summary>
        ExsFan2 = 21,
        ExsFan3 = 22,
        ExsFan4 = 23,
        ExsFan5 = 24,
        ExsFan6 = 25,
        ExsFan7 = 26,
        ExsFan8 = 27,
        ExsFan9 = 28,
        ExsFan10 = 29,
        ExsFan11 = 30,
        ExsFan12 = 31,
        ExsFan13 = 32,
        ExsFan14 = 33,
        ExsFan15 = 34, //EXHAUST FAN 15
        ExsFan16 = 35,
        ExsFan17 = 36,
        ExsFan18 = 37,
        ExsFan19 = 38,
        ExsFan20 = 39, //EXHAUST FAN 20

        StirFan = 40, //CIRC FAN

        /// <summary>
        /// Heat N has value N plus 40, so Heat1 is 41 and Heat16 is 56.
        /// </summary>
        Heat1 = 41, //HEATER 1
        Heat2 = 42,
        Heat3 = 43,
        Heat4 = 44,
        Heat5 = 45,
        Heat6 = 46,
        Heat7 = 47,
        Heat8 = 48,
        Heat9 = 49,
        Heat10 = 50,
        Heat11 = 51,
        Heat12 = 52,
        Heat13 = 53,
        Heat14 = 54,
        Heat15 = 55,
        Heat16 = 56, //HEATER 16

        Fogger1 = 57, //FOGGER 1
        Fogger2 = 58,
        Fogger3 = 59,
        Fogger4 = 60, 

        RadHeat1 = 61, //RAD HEATER 1
        RadHeat2 = 62, 
        
        CoolPad1 = 63,
        CoolPad2 = 64,        

        /// <summary>
        /// Curtain N has value N plus 64, giving 65 through 76.
        /// </summary>
        Curtain1 = 65,//CURTAIN 1
        Curtain2 = 66,
        Curtain3 = 67,
        Curtain4 = 68,
        Curtain5 = 69,
        Curtain6 = 70,
        Curtain7 = 71,
        Curtain8 = 72,
        Curtain9 = 73,
        Curtain10 = 74,
        Curtain11 = 75,
        Curtain12 = 76, //CURTAIN 12

        TunCurtain1 = 77, //TUNNEL CURTAIN 1
        TunCurtain2 = 78,
       
        Inlet1 = 79,
        Inlet2 = 80,
       
        Feed = 81,
        Water = 82,
        
        weight_f = 83,
        weight_m = 84,

        Silo1 = 85,
        Silo2 = 86,
        Silo3 = 87,

        Alarm = 88,

        WindDir = 89,
        WindSpeed = 90,
        InTemp = 91,
        OutTemp = 92,
        InHum = 93,
        OutHum = 94,
        Press = 95,
        WindChill = 96,

        TargetPress = 97,
        TargetTemp = 98,
        
        Light1 = 99,
        Light2 = 100,
        Light3 = 101,
        Light4 = 102,
        Light5 = 103,
        Light6 = 104,

        /// <summary>
        /// At 105, Flush is the last and highest value.
        /// </summary>
        Flush = 105,
    }
}
