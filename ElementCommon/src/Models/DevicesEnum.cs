/*
 * Assembly-internal device kinds counting up from eNONE_DEVICE 0; eINVALID_DEVICE is -1, and
 * TOTAL_DEVICES lands at 16, one past the last kind.
 */
namespace Element.Common.Models
{
    enum DevicesEnum
    {
        eINVALID_DEVICE = -1,
        eNONE_DEVICE = 0,
        eCOOLING,
        eHEATER,
        eINLET,
        eINLET_OPEN,
        eINLET_CLOSE,
        ddddd,
        eFAN,
        eSTIRFAN,
        eCURTAIN,
        eCURTAIN_OPEN,
        eCURTAIN_CLOSE,
        eTIMER,
        eSAMEASANALOG,
        eSAMEASRELAY,
        eDEV_AVG_TEMPR_DECOR,
        TOTAL_DEVICES
    };
}
