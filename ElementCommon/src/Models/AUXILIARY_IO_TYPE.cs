namespace Element.Common.Models
{
    enum AUXILIARY_IO_TYPE
    {
        IO_TYPE_NONE    = 0x00 ,	//	device type have to start from 1
        eDO = 0x001,
        eDI = 0x002,
        eAO = 0x004,
        eAI = 0X008,
        eTR = 0X010,
        ePR = 0X020,
        eTEMPR_ZONE = 0X040,
        eCS = 0x80,//current sensor
	
        eTOTAL_IO_TYPES= 0x100,
        eIO_DEVICES = 0x15,
        eIO_SENSORS = 0xAA
    };
}
