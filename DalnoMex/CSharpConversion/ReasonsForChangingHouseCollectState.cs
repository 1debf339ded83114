/*
 * Reasons numbered 0 to 6: NONE is 0, followed by two Remove_ reasons and then four Add_ reasons.
 */
namespace DalnoMex
{
    public enum ReasonsForChangingHouseCollectState
    {
        NONE,
        Remove_ControllerNotFoundInScan, 
        Remove_ByUserFromCollectForm,  
        Add_ControllerReFoundInScan, 
        Add_ByUserFromCollectForm, 
        Add_NewConroller, 
        Add_ByDefault
    }
}
