using DalnoMex;

namespace Velvono.Interfaces.Models
{
    public class clsControllerInfo
    {
        public int ControllerID;
        public string ControllerName;
        public string strControllerType;
        public int ControllerMemoryVersion;
        public int ControllerVersionMajor;
        public int ControllerVersionMinor;
        public int ControllerVersionRevision;
        public byte MainScreenIndex;
        public string ClassName;
        public ControllerType ControllerType;
        public object TheMenu = null;
    }
}
