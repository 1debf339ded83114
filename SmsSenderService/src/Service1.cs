using System.ServiceProcess;

namespace SmsSenderService
{
    /// <summary>
    /// The SmsSender Windows service: runs the SMSSenderManager from start to stop.
    /// </summary>
    public class Service1 : ServiceBase
    {
        private SMSSenderManager _manager;

        public Service1()
        {
            ServiceName = "SmsSender";
        }

        protected override void OnStart(string[] args)
        {
            _manager = new SMSSenderManager();
        }

        protected override void OnStop()
        {
            _manager?.ClosePhoneClientPort();
        }
    }
}
