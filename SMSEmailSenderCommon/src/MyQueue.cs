/*
 * Queues messages by key and delivers them one at a time on a background task that the constructor
 * starts, handing each to the current ICommunicationClient. Add and Get work on a dictionary
 * guarded by _syncObject, while Pull loops forever, picks an entry and passes it to Send. Send
 * makes one attempt per entry: whether the attempt succeeds, fails or throws, the entry is removed
 * and Sent or Failed is raised on the background task's thread. A client that throws is dropped,
 * so later entries fail until ChangeClient supplies another.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using CommunicatorIICommon;
using log4net;
using log4net.Config;
using log4net.Core;

namespace SMSEmailSenderCommon
{
    public delegate void FailedHandler(string message, string MessageContent);
    public delegate void SentHandler(string message, string messageContent);

    public class MessageQueue
    {
        private readonly ILog _logger;

        public event SentHandler Sent;
        public event FailedHandler Failed;

        private Task _taskPool;
        private const int DictionaryCapacity = 100;
        /// <summary>
        /// Pending messages keyed by the caller's key; an entry stays here only until Send has
        /// tried it once.
        /// </summary>
        private readonly Dictionary<string, DataPair> _dictionary = new Dictionary<string, DataPair>(DictionaryCapacity);
        private readonly object _syncObject = new object();

        public ICommunicationClient _client;

        public MessageQueue(ICommunicationClient mailClient)
        {
            Log4NetHelper.LogLevel = Level.All;
            XmlConfigurator.Configure();
            _logger = LogManager.GetLogger(typeof(MessageQueue));

            _client = mailClient;
            // The task starts before construction finishes and its loop never exits, so each
            // MessageQueue owns one polling loop.
            _taskPool = new Task(Pull);
            _taskPool.Start();
            
            _logger.Debug($"Builed the Constructor of MessageQueue object");
        }

        public void StopClient()
        {
        }

        public void ChangeClient(ICommunicationClient mailClient)
        {
            _client = mailClient;
        }

        private const int HoursPerDay = 24;

        private void Pull()
        {
            while (true)
            {
                try
                {
                    bool isAny;
                    lock (_syncObject)
                    {
                        // The emptiness check and Last() take the lock separately, which holds up
                        // because entries are removed only by Send on this same loop, so the
                        // dictionary cannot empty in between.
                        isAny = _dictionary.Any();
                    }
                    if (!isAny)
                    {
                        // With nothing queued the loop polls once per second, so a newly added
                        // message may wait about a second before it is sent.
                        Thread.Sleep(1000);
                        continue;
                    }

                    KeyValuePair<string, DataPair> pair;
                    lock (_syncObject)
                    {
                        pair = _dictionary.Last();
                    }
                    Send(pair);
                }
                catch (Exception exception)
                {
                    // Anything escaping Send is logged and the loop continues; an entry still in
                    // the dictionary is picked again on a later pass.
                    _logger.Error($"{nameof(MessageQueue)}.{nameof(Pull)}", exception);
                }
            }
        }
        
        private class Status
        {
            public string Text { get; private set; }

            private Status(string name)
            {
                Text = name;
            }
            public static readonly Status Sent = new Status("Sent: ");
            public static readonly Status Failed = new Status("Failed: ");
            public static readonly Status Error = new Status("Error: ");
        }

        private bool Send(KeyValuePair<string, DataPair> pair)
        {
            bool success = false;
            try
            {
                success = false;
                // With no client, success stays false and the entry takes the failure path below,
                // so messages queued while _client is null are dropped with a Failed event.
                if (_client != null)
                {
                    success = _client.Send(pair.Key, pair.Value.Text);
                }
                if (!success)
                {
                    // Failed is raised before the entry is removed, so a handler calling Get with
                    // this key still sees the text.
                    Failed?.Invoke($"{pair.Key}", pair.Value.Text);
                    _logger.Debug($"In {nameof(MessageQueue)} Receive error and stop the thread execution");
                    lock (_syncObject)
                    {
                        _dictionary.Remove(pair.Key);
                    }
                    return false;
                }

                pair.Value.MarkSent();
                _logger.Debug($"Remove request {pair.Key} From the dictionary");
                lock (_syncObject)
                {
                    _dictionary.Remove(pair.Key);
                }

                // Raised after removal, so Get for this key from a Sent handler returns an empty
                // string.
                Sent?.Invoke($"{pair.Key}", pair.Value.Text);
                
            }
            catch (Exception exception)
            {
                // The client is discarded after any exception here, including one thrown by a Sent
                // handler; every later send fails until ChangeClient is called.
                _client = null;
                CommunicatorIICommon.ErrorHandler.DebugMessage($"Got exception when trying to write to modem exception is {exception.ToString()}", string.Format("Send"));
                CommunicatorIICommon.ErrorHandler.DebugMessage($"Make sure sim is correctlly inside", string.Format("Send"));
                Failed?.Invoke($"{pair.Key}", pair.Value.Text);
                lock (_syncObject)
                {
                    _dictionary.Remove(pair.Key);
                }
                _logger.Error($"{nameof(MessageQueue)}.{nameof(Send)}", exception);
            }
            return success;
        }

        public void Add(string key, string value)
        {
            try
            {
                lock (_syncObject)
                {
                    // A key already pending is ignored and the first text is kept; once Send
                    // removes the entry, the same key can be queued again.
                    if (_dictionary.ContainsKey(key))
                    {
                        return;
                    }
                    _dictionary.Add(key, new DataPair(value));
                }
            }
            catch (Exception exception)
            {
                _logger.Error($"{nameof(MessageQueue)}.{nameof(Add)}", exception);
            }
        }

        public string Get(string key)
        {
            lock (_syncObject)
            {
                DataPair pair;
                // Returns an empty string both for unknown keys and for messages that have already
                // been attempted.
                return _dictionary.TryGetValue(key, out pair) ? pair.Text : string.Empty;
            }
        }

        private class DataPair
        {
            public string Text { get; }
            public DateTime Time { get; }
            public bool Sent { get; private set; }
            public void MarkSent() { Sent = true; }

            public DataPair(string newValue)
            {
                Text = newValue;
                Time = DateTime.Now;
                Sent = false;
            }
        }
    }
}
