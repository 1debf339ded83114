using log4net;
using log4net.Core;
using log4net.Repository.Hierarchy;

namespace CommunicatorIICommon
{
    /// <summary>
    /// The level of the root logger of the log4net repository.
    /// </summary>
    public static class Log4NetHelper
    {
        public static Level LogLevel
        {
            get { return ((Hierarchy)LogManager.GetRepository()).Root.Level; }
            set
            {
                var hierarchy = (Hierarchy)LogManager.GetRepository();
                hierarchy.Root.Level = value;
                hierarchy.RaiseConfigurationChanged(System.EventArgs.Empty);
            }
        }
    }
}
