/*
 * Sends the controllers request to PowerSyncConnector under the "controllers" keyword as soon as
 * an instance is built. The reply is thrown away, and any exception goes to ErrorHandler instead
 * of being thrown.
 */
using CommunicatorIICommon;

namespace CommunicatorII
{
    public class RawPowerControllers
    {
        private const string ControllersKeyword = "controllers";
        private readonly string _request;
        private readonly string _keyword;
        private void Init()
        {
            try
            {
                PowerSyncConnector.Send(_keyword, _request);
                
            }
                // ReSharper disable once CatchAllClause
            catch (System.Exception exception)
            {
                ErrorHandler.ProcessException(exception);
                return;
            }
        }

        /// <summary>
        /// Both fields are assigned before Init is called, because Init reads them.
        /// </summary>
        public RawPowerControllers()
        {
            _request = MyResources.ControllersRequest;
            _keyword = ControllersKeyword;
            Init();
        }
    }
}
