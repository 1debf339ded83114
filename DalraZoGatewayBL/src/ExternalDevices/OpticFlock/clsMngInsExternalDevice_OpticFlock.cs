/*
 * Holds the JSON settings shape for OpticFlock houses, an OpticFlock reader, and a static
 * serial-port manager. ComManager keeps one shared SerialPort. Initialize supplies the logger,
 * ConnectToSerialPort opens or reuses the port, write sends text, and SP_DataReceived raises each
 * incoming line through the ReceivedData event. CloseCom disposes the port, so the next connect
 * builds a new one. All ComManager state is static, so every caller shares the same port, logger
 * and subscribers.
 */
using Newtonsoft.Json;
using System;
using System.Net.Http;
using System.Threading.Tasks;
using System.Threading;
using System.IO.Ports;
using System.Collections.Generic;
using DalraZo.Core;
using DalraZo.Helpers.Logger;
namespace DalraZo.GatewayBL.ExternalDevices.OpticFlock
{
    #region JsonParse

    public class TTL
    {
        public bool? Enabled { get; set; }
        public string ComPort { get; set; }
    }

    public class TCP
    {
        public bool? Enabled { get; set; }
        public object TCPPort { get; set; }
        public object IP { get; set; }
    }

    /// <summary>
    /// Per-house settings: a house may be reached over a COM-port (TTL) link or a TCP link, each
    /// with its own Enabled flag.
    /// </summary>
    public class LstHous
    {
        public bool isOpen { get; set; }
        public string HouseNumber { get; set; }
        public string houseName { get; set; }
        public string StartPacketSource { get; set; }
        public DateTime? StartFlockDateTime { get; set; }
        public TTL TTL { get; set; }
        public TCP TCP { get; set; }
    }

    public class RootOpticFlockSettings
    {
        public bool isOn { get; set; }
        public List<LstHous> lstHouses { get; set; }
    }


    #endregion
    

    public class clsMngInsExternalDevice_OpticFlock : IDisposable
    {
        #region IDisposable implementation

        public void Dispose()
        {
            try
            {
            }
            catch { }
        }
        #endregion

        /// <summary>
        /// Makes no request and returns IsOK true with an empty Data string, using the same key
        /// layout as the FeedCast reader.
        /// </summary>
        public Dictionary<string, string> ReadDeviceInfo()
        {
            var dicOut = new Dictionary<string, string>();

            Task.Run(async () =>
            {
                using (HttpClient client = new HttpClient())
                {
                    try
                    {
                        dicOut["IsOK"] = "true";
                        dicOut["Data"] = "";

                    }
                    catch (Exception err)
                    {
                        clsSvc_RNBL_Gateway.LogManagerObj.AddExceptionMessageToLog(err, $"DalraZo.GatewayBL.clsMngInsExternalDevice_OpticFlock.ReadDeviceInfo -> Exception", DalraZo.Contract.eLogActionType.General);
                        dicOut["ErrorMessage"] = "Unable to read external device";
                        dicOut["IsOK"] = "false";
                    }
                }
            }).Wait();
           


            return dicOut;
        }
    }

    public class ComManager
    {
        /// <summary>
        /// The single shared port; null until ConnectToSerialPort runs, and null again after
        /// CloseCom.
        /// </summary>
        static private SerialPort _SerialPort = null;
        static private clsMngIns_Log _logger;
        static public event Notify ReceivedData;
        private static bool m_bReadLine { get; set; }
        /// <summary>
        /// Starts signaled so the first DataReceived handler can enter; after that only one handler
        /// reads from the port at a time.
        /// </summary>
        static private AutoResetEvent eventReceivingData = new AutoResetEvent(true);

        static public void SetCommManagerToReceiveLine(bool bReadLine)
        {
            m_bReadLine = bReadLine;
        }

        /// <summary>
        /// Must run before any ComManager call that can fail, because every catch block logs
        /// through _logger.
        /// </summary>
        static public void Initialize(clsMngIns_Log logger)
        {
            _logger = logger;
        }

        static public bool ConnectToSerialPort(string portName)
        {
            bool bResult = true;
            try
            {
                // Reuses an already open port with the same name; the name comparison is
                // case-sensitive, so COM3 versus com3 reopens the port.
                if (_SerialPort != null && _SerialPort.PortName == portName &&  _SerialPort.IsOpen)
                {
                    return true;
                }
                else
                {
                    // Disposes the old port first, so its handle is released before a new instance
                    // opens.
                    if (_SerialPort != null)
                        _SerialPort.Dispose();

                    // Fixed line settings: 9600 baud, no parity, 7 data bits, one stop bit.
                    _SerialPort = new SerialPort(portName, 9600, System.IO.Ports.Parity.None, 7, StopBits.One);

                    _SerialPort.Handshake = System.IO.Ports.Handshake.None;
                    // Each new instance gets the handler, so reading keeps working after a
                    // reconnect.
                    _SerialPort.DataReceived += SP_DataReceived;
                    _SerialPort.Open();
                    if (_SerialPort.IsOpen)
                    {
                        return true;
                    }
                    else
                    {
                        return false;
                    }
                }
            }
            catch (Exception e)
            {
                // Open throws if the port is missing or in use; the failure is logged and false is
                // returned, and _SerialPort is left as the unopened instance.
                _logger.AddExceptionMessageToLog(e, "OnCollectData ConnectToSerialPort");
                bResult = false;
            }
            return bResult;
        }

        static public void CloseCom()
        {
            try
            {
                if (_SerialPort != null)
                {
                    _SerialPort.Dispose();
                    _SerialPort = null;
                }
            }
            catch (Exception e)
            {
                _logger.AddExceptionMessageToLog(e, "OnCollectData CloseCom");
            }
        }

        /// <summary>
        /// Writes are dropped without error when no port is open.
        /// </summary>
        static public void write(string strDataToWrite)
        {
            try
            {
                if (_SerialPort != null && _SerialPort.IsOpen)
                {
                    _SerialPort.Write(strDataToWrite);
                }
            }
            catch (Exception e)
            {
                _logger.AddExceptionMessageToLog(e, "OnCollectData write to comport");
            }
        }


        static void SP_DataReceived(object sender, SerialDataReceivedEventArgs e)
        {
            // Waiting 100 ms lets more of the incoming bytes arrive before the read.
            System.Threading.Thread.Sleep(100);
            try
            {
                // Blocks while another handler is still reading; the finally below signals the
                // event again, even after an exception, so the next handler can run.
                eventReceivingData.WaitOne();
                try
                {
                    if (_SerialPort == null || !_SerialPort.IsOpen)
                    {
                        return;
                    }

                    string receivedData = string.Empty;
                    // ReadLine blocks until the port's NewLine sequence arrives and returns the
                    // text without it, so a bare line ending gives an empty string.
                    receivedData = _SerialPort.ReadLine();

                    if (receivedData == string.Empty)
                    {
                        return;
                    }
                    // Subscribers receive each non-empty line as a string; if none are attached,
                    // the line is discarded.
                    if (ReceivedData != null)
                    {
                        ReceivedData(receivedData);
                    }
                }
                finally
                {
                    eventReceivingData.Set();
                }
            }
            catch (Exception ex)
            {
                _logger.AddExceptionMessageToLog(ex, "OnCollectData data received from comport");
            }
        }
    }

}
