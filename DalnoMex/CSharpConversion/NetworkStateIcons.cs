/*
 * Names six network state icons, numbered 0 to 5 in declaration order.
 */
namespace DalnoMex
{
    public enum NetworkStateIcons
    {
        Offline_icon,        
        Transmiting_icon,        
        Error_icon,        
        Connected_icon,        
        Reciving_icon,        
        Disconnected_icon
    }
}
