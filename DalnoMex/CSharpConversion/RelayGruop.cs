/*
 * Names eleven relay groups numbered 0 to 10. Several are overlapping combinations, and each has
 * its own value rather than being a combination of bit flags.
 */
namespace DalnoMex
{
    public enum RelayGruop
    {
        Feeders_And_Drinkers,
        Stir_Fans,
        Stir_Fans_And_Var_Stir_Fans,
        Tunnel_And_Exh_Funs,
        Tunnel_And_Exh_Funs_And_Var_Fan,
        VariableSpeedFans,
        WaterAndFeed,
        Light,
        Tunnel_And_Exh_Funs_AnalogOut,
        WaterOnDemand_Relay_And_AnalogOut,
        Tunnel_And_Exh_Funs_VirtualCard,
    }
}
