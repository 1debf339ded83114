namespace DalraZo.Contract.Enums
{
    /// <summary>Where the program runs; read from the RuntimeMode setting. The first three as Velvono.Interfaces has them.</summary>
    public enum eRuntimeModes
    {
        TouchController = 1,
        Gateway = 2,
        Web = 3,
        AgroApp, AgroAppNative, App, Application, CS, CentralWeb, Central_Farm_Web, Controller,
        DoubleServiceAPI_ClassicManager, GatewayRealHardware, GatewayRequestsManager, GatewaySimulation, GatewayWebFarm,
        HardwareSimulation, HardwareTest, IN_GateWayService, IN_WebServices, IsGateway, IsWeb, Main, PIH3,
        RN_OnGateway_DB, RemoteGateway, RuntimeGatewayMode, RuntimeTouchMode, RuntimeWebAppMode, Server,
        ShareData_InCloud_WebServices, Simulator, Simulators, Timmy, Touch, TripleService_WebData,
        VelvonoServiceBusiness, WCF_Customer, WCF_Gateway_BL_Simulation, WCF_Jenkin, WCF_Local, WCF_SQL, WebSite, Web_VS, WinForms
    }
}
