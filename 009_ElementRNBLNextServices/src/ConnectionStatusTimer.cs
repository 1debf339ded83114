namespace Element.RNBLNext.Services
{
    // The timers RnblService keeps per house and room (it declares them; no line of it starts or reads them yet).
    public class ConnectionStatusTimer
    {
    }

    public class DashboardTimer
    {
    }

    public class ActiveAlarmsTimer
    {
    }
}
