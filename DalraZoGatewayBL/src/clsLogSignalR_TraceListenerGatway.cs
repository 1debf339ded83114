/*
 * Turns text written to a TextWriter into SignalR trace entries in the gateway log. Every
 * overridden Write and WriteLine overload builds one string and passes it to writeToLog.
 * writeToLog pulls a connection id from the text and hands the message and id to the shared
 * LogManagerObj, logging any failure as an exception instead of throwing it.
 */
using System;
using System.IO;
using System.Text;
using DalraZo.Contract;

namespace DalraZo.GatewayBL
{
    public class clsLogSignalR_TraceListenerGatway : TextWriter
    {
        public clsLogSignalR_TraceListenerGatway() : base()
        {
        }

        public override void Write(string value)
        {
            writeToLog( value);
        }

        public override void Write(string value, params object[] arg)
        {
            writeToLog(string.Format(value, arg));
        }

        public override void Write(char[] buffer, int index, int count)
        {
            string result = new string(buffer, index, count);
            writeToLog( result);
        }

        public override void WriteLine(string value)
        {
            writeToLog( value);
        }

        public override void WriteLine(string value, params object[] arg)
        {
            writeToLog(string.Format(value, arg));
        }

        /// <summary>
        /// Like the other WriteLine overrides, no line terminator is added; each call becomes one
        /// separate log entry.
        /// </summary>
        public override void WriteLine(char[] buffer, int index, int count)
        {
            string result = new string(buffer, index, count);
            writeToLog(result);
        }

        private void writeToLog(string prmStr)
        {
            try
            {
                string connectionId = null;
                // The connection id is the trimmed text between the first dash and the next " - ",
                // so for "Conn-abc12 - sent" it is "abc12"; without both markers it stays null.
                int posFirstDash = (prmStr.IndexOf("-"));
                if (posFirstDash > -1)
                {
                    string prmFirstPart = prmStr.Substring(posFirstDash + 1);
                    int posSecondDash = (prmFirstPart.IndexOf(" - "));
                    if (posSecondDash > -1)
                        connectionId = prmFirstPart.Substring(0, posSecondDash).Trim();
                }
                string msgText = string.Format("--- DalraZo.GatewayBL.clsLogSignalR_TraceListenerGatway --> signalRMessage: '{0}'", prmStr);
                clsSvc_RNBL_Gateway.LogManagerObj.AddSignalR_TraceListenerClient_MessageToLog(msgText, eLogActionType.SignalR_TraceListenerClient, connectionId);
            }
            catch (Exception err)
            {
                // A null input throws at IndexOf and is logged here rather than propagated.
                clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(err, "DalraZo.GatewayBL.clsLogSignalR_TraceListenerGatway -> Exception", eLogActionType.SignalR_TraceListenerClient);
            }
        }

        /// <summary>
        /// TextWriter declares Encoding abstract, so it must be overridden; UTF-8 is reported.
        /// </summary>
        public override Encoding Encoding
        {
            get
            {
                return Encoding.UTF8;
            }
        }
    }
}
