/*
 * Names five network recovery stages, numbered 0 to 4 in order.
 */
namespace DalnoMex
{
    public enum NetworkRecoverState
    {
        Network_Failure_Detected,    
        Try_To_Reconnect,     
        Connected,      
        Done,     
        Abort    
    }
}
