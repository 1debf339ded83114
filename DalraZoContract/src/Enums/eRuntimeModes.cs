namespace DalraZo.Contract.Enums
{
    /// <summary>Where the program runs; read from the RuntimeMode setting. The first three as Velvono.Interfaces has them.</summary>
    public enum eRuntimeModes
    {
        TouchController = 1,
        Gateway = 2,
        Web = 3,
        AgroAppNative, App, Application, CentralWeb, GatewayRealHardware, GatewaySimulation, HardwareSimulation, PIH3, Server, Simulators, Timmy, WCF_Customer, WCF_Jenkin, WCF_SQL, Web_VS, WinForms,
        Main = TouchController, CS = TouchController, Simulator = TouchController, VelvonoServiceBusiness = TouchController, RuntimeTouchMode = TouchController, Touch = TouchController, HardwareTest = TouchController, Controller = TouchController,
        WCF_Gateway_BL_Simulation = Gateway, RemoteGateway = Gateway, IsGateway = Gateway, RN_OnGateway_DB = Gateway, DoubleServiceAPI_ClassicManager = Gateway, GatewayRequestsManager = Gateway, IN_GateWayService = Gateway, RuntimeGatewayMode = Gateway, AgroApp = Gateway,
        RuntimeWebAppMode = Web, WCF_Local = Web, IsWeb = Web, IN_WebServices = Web, ShareData_InCloud_WebServices = Web, TripleService_WebData = Web, GatewayWebFarm = Web, Central_Farm_Web = Web, WebSite = Web
    }
}
