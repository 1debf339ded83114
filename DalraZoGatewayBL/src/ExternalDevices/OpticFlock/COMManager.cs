/*
 * Owns one process-wide serial port and turns its incoming lines into ReceivedData events.
 * Initialize starts a reader thread that subscribes the port's DataReceived handler, which reads
 * whole lines and queues them under a lock. The reader thread dequeues at most one line every 100
 * ms and raises ReceivedData while still holding the lock. ConnectToSerialPort sets 1200 baud, 8
 * data bits, no parity and one stop bit, then opens the port; write sends one line.
 */
using System;
using System.Collections.Generic;
using System.IO.Ports;
using System.Threading;
using DalraZo.Core;
using DalraZo.Helpers.Logger;

namespace DalraZo.GatewayBL.ExternalDevices.OpticFlock
{
    static class ComManager
    {
        static SerialPort _serialPort = new SerialPort();
        private static Thread mThreadOpticComPort;
        private static Boolean mConnected = false;
        private static string mRead;
        /// <summary>
        /// The reader thread creates this, so it is null until that thread runs; every access holds
        /// mLockBuffer.
        /// </summary>
        private static Queue<string> queBuffer;
        private static object mLockBuffer = new object();
        private static clsMngIns_Log mLogManagerObj;

        #region Public methods

        public static void Initialize(clsMngIns_Log prmLogManagerObj)
        {
            mLogManagerObj = prmLogManagerObj;


            mThreadOpticComPort = new Thread(() =>
            {
                try
                {

                    queBuffer = new Queue<string>();
                    _serialPort.DataReceived += new SerialDataReceivedEventHandler(_serialPort_DataReceived);

                    // readData loops without end, so this thread keeps running unless an exception
                    // ends it.
                    readData();

                }
                catch (Exception ex)
                {
                    mLogManagerObj.AddExceptionMessageToLog(ex, "clsGlobals.InitIndependentThreads");
                }
            }
           );
            mThreadOpticComPort.Start();
        }

        //create the event
        public static event Notify ReceivedData;

        //connect to serial port

        public static Boolean ConnectToSerialPort(string COMPort)
        {

            SettingsComPort(1200, 8, Parity.None, StopBits.One);
            // The port is closed before PortName is set, because SerialPort rejects a name change
            // while open; closeConnection also pauses 200 ms after closing.
            closeConnection();
            PortName(COMPort);
            // mConnected gates the reader loop, so queued lines are dispatched only while the last
            // connect succeeded.
            mConnected = OpenConnection();

            return mConnected;
        }

        private static void readData()
        {
            while (1 == 1)
            {
                if (mConnected)
                {

                    lock (mLockBuffer)
                    {

                        if (queBuffer.Count > 0)
                        {
                            string strToProcess = queBuffer.Dequeue();
                            // Subscribers run on this thread while the lock is held, so the
                            // DataReceived handler waits to enqueue until they return. At one line
                            // per 100 ms tick, 25 queued lines take about 2.5 seconds to drain.
                            ReceivedData(strToProcess);
                        }//if                            
                    }//loc  
                }

                Thread.Sleep(100);
            }
        }

        private static void closeConnection()
        {
            if (connected())
            {
                _serialPort.Close();

                System.Threading.Thread.Sleep(200);
            }
        }

        private static Boolean connected()
        {
            if (_serialPort.IsOpen == true)
            {
                return true;
            }
            else
            {
                return false;
            }
        }

        private static void SettingsComPort(int aBaudRate, int aBits, Parity aParity, StopBits aStopBits)
        {
            _serialPort.BaudRate = aBaudRate;
            _serialPort.DataBits = aBits;
            _serialPort.Parity = aParity;
            _serialPort.StopBits = aStopBits;
        }
        private static void PortName(string aPortName)
        {
            _serialPort.PortName = aPortName;
        }


        private static Boolean OpenConnection()
        {
            try
            {
                if (!(_serialPort.IsOpen))
                {
                    // The 2000 ms timeout bounds each ReadLine in the DataReceived handler; a read
                    // that times out makes the handler return without queuing anything.
                    _serialPort.ReadTimeout = 2000;
                    _serialPort.Open();
                    return _serialPort.IsOpen;
                }
                return false;
            }
            catch (Exception ex)
            {
                mLogManagerObj.AddExceptionMessageToLog(ex, "OpticFlock Open connection");
                return false;
            }
        }

        private static void _serialPort_DataReceived(object sender, SerialDataReceivedEventArgs e)
        {
            if (_serialPort.IsOpen)
            {
                try
                {
                    // ReadLine blocks until the port's NewLine arrives or the timeout passes, and
                    // returns the text without the NewLine.
                    mRead = _serialPort.ReadLine();
                }
                catch (TimeoutException)
                {
                    return;
                }

                lock (mLockBuffer)
                {
                    queBuffer.Enqueue(mRead);
                }

            }
        }

            

        /// <summary>
        /// write data to camera
        /// </summary>
        /// <param name="data">data</param>

        public static void write(string data)
        {
            // Opens the port itself if needed, using whatever settings and name were last applied;
            // WriteLine appends the port's NewLine.
            if (!(_serialPort.IsOpen == true)) _serialPort.Open();
            _serialPort.WriteLine(data);
        }

        #endregion
    }
}
