/*
 * Builds the line modem's initial-parameter request from six bytes and a phone number, then sends
 * it through PowerSyncConnector and logs the XML reply. The request is kept in a field between
 * building and sending, so SetInitialParameters must run before Send, and all calls on one
 * instance share that field.
 */
using System.Xml;
using CommunicatorIICommon;

namespace CommunicatorII
{
    public class LineModemSetInitialParameters
    {
        private const string InitialParamKeyword = "SetInitialParam";
        private const string NameKeyword = "name";

        private string _request;

        public void SetInitialParameters(byte val1, byte val2, byte val3 , byte val4, byte val5 , byte val6, string strPhoneNumber)
        {
            ErrorHandler.DebugMessage("InitialParameters " + " Set initial parameters in line modem");
            _request = MyResources.PrepareLineModemInitialParameters( val1,  val2,  val3 ,  val4,  val5 ,  val6, strPhoneNumber);
            ErrorHandler.DebugMessage("InitialParameters " + "Sending Init request " + _request);
            Send();
        }

        private void Send()
        {
            ErrorHandler.DebugMessage("InitialParameters " + "Sending InitialParamLineModem to " + " power board");
            try
            {
                XmlDocument reply = PowerSyncConnector.Send(InitialParamKeyword + "$1", _request);
                ErrorHandler.DebugMessage("LineModem " + "Got reply from " + "Sending InitialParam " + " " + reply.InnerXml);
            }
            catch (System.Exception e)
            {
                ErrorHandler.ErrorMessage("LineModem " + "Get exception when try to send request to update Leds in power"
                                          + e);
                // The exception is logged and rethrown, so a failed send reaches the caller of
                // SetInitialParameters.
                throw;
            }

        }
    }
}
