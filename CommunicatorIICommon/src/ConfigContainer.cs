/*
 * Loads the application configuration from an XML file in a folder held by ActualFolder, exposes
 * each setting as a property, and writes the settings back on Save. Each constructor builds the
 * ActualFolder and then calls Init. Init first runs Choose, which may copy the FileName0 file over
 * FileName, then reads FileName, lowercases every element and attribute name, and deserializes the
 * text into a ConfigXml. Every property getter and setter works on that one in-memory ConfigXml,
 * so changes reach disk only when Save is called.
 */
using System;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using System.Xml.Serialization;

namespace CommunicatorIICommon
{
    public class ConfigContainer
    {
        /// <summary>
        /// Source file for Choose: it is copied over FileName when FileName is not found or is
        /// older than this file.
        /// </summary>
        public static string FileName0 = "CommunicatorIIConfig0.xml";
        public static string FileName = "CommunicatorIIConfig.xml";

        /// <summary>
        /// Deserialized settings that every property below reads and writes; Init assigns it once.
        /// </summary>
        private ConfigXml _configXml;
        private ActualFolder _actualFolder = null;

        /// <summary>
        /// Returns SafeCopy's result when a copy from FileName0 to FileName is attempted, and false
        /// otherwise. When _actualFolder.Choose fails for FileName, FileName0 is copied into its
        /// place. When both files exist, the copy happens only if FileName0 is newer. Example:
        /// FileName0 written at 10:00 and FileName at 09:00 gives dt &lt; dt0, so FileName0
        /// overwrites FileName; with FileName at 11:00 nothing is copied and the result is false.
        /// </summary>
        private bool Choose()
        {
            if (!_actualFolder.Choose(FileName))
            {
                if (!_actualFolder.Choose(FileName0))
                    return false;

                var src = Path.Combine(_actualFolder.Value, FileName0);
                var dst = Path.Combine(_actualFolder.Value, FileName);
                return src.SafeCopy(dst);
            }

            var file0Name = Path.Combine(_actualFolder.Value, FileName0);
            // FileName was found but there is no FileName0 in the same folder, so there is nothing
            // to refresh it from.
            if (!File.Exists(file0Name))
                return false;

            var fileName = Path.Combine(_actualFolder.Value, FileName);
            var dt0 = File.GetLastWriteTime(file0Name);
            var dt  = File.GetLastWriteTime(fileName);
            // Equal write times count as up to date, so the main file is kept.
            if (dt >= dt0)
                return false;
            
            return file0Name.SafeCopy(fileName);
        }

        private StringReader LoadDocument()
        {
            var logFileName = Path.Combine(_actualFolder.Value, FileName);
            var s = logFileName.SafeRead();
            // Names are lowercased before deserializing so that they match the all-lowercase names
            // in ConfigXml's XmlRoot and XmlElement attributes, whatever case the file uses.
            s = LowerNames(s);
            return new StringReader(s);
        }

        /// <summary>
        /// Renames every element to lower case, including the root, and does the same to every
        /// attribute name, namespace names included. Values and text stay as they are. Example: an
        /// element Folders with a child SmsFolder holding D:/Sms becomes folders with smsfolder,
        /// still holding D:/Sms. The result is the re-serialized XDocument, so its layout may
        /// differ from the input. Text that is not valid XML makes XDocument.Parse throw.
        /// </summary>
        private static string LowerNames(string s)
        {
            var doc = XDocument.Parse(s);
            // ToList takes a snapshot of all elements before any of them is renamed.
            foreach (var e in doc.Descendants().ToList())
            {
                e.Name = XName.Get(e.Name.LocalName.ToLower(), e.Name.NamespaceName.ToLower());
                var attrs = e.Attributes()
                    .Select(a => new XAttribute(XName.Get(a.Name.LocalName.ToLower(), a.Name.NamespaceName.ToLower()), a.Value))
                    .ToList();
                // The attributes are rebuilt instead of renamed, and ReplaceAttributes swaps in
                // the whole new set at once.
                e.ReplaceAttributes(attrs);
            }
            return doc.ToString();
        }

        /// <summary>
        /// Init runs inside the constructor, so a missing file or bad XML raises its exception
        /// here.
        /// </summary>
        public ConfigContainer(String folderName)
        {
            _actualFolder = new ActualFolder(folderName);
            Init();
        }
        
        public String FullPathFileName
        {
            get
            {
                return Path.Combine(_actualFolder.Value, FileName);
            }
        }

        public ConfigContainer()
        {
            _actualFolder = new ActualFolder();
            Init();
        }

        /// <summary>
        /// Field initializers run before either constructor body, so the serializer already exists
        /// when the constructor calls Init.
        /// </summary>
        private XmlSerializer _serializer = new XmlSerializer(typeof (ConfigXml));

        /// <summary>
        /// FileMode.Truncate needs the file to exist already. It empties the file, and the current
        /// ConfigXml is then written in full with the lowercase names from its attributes.
        /// </summary>
        public void Save()
        {
            var fileName = Path.Combine(_actualFolder.Value, FileName);
            Stream writer = new FileStream(fileName, FileMode.Truncate, FileAccess.Write);
            _serializer.Serialize(writer, _configXml);

            writer.Close();
            writer.Dispose();
        } 

        private void Init()
        {
            // Init goes on to read FileName whatever Choose returns.
            Choose();
            var stringReader = LoadDocument();

            // XmlSerializer creates the ConfigXml through its default constructor, so any element
            // missing from the file keeps its initializer default from ConfigXml.
            _configXml = (ConfigXml)_serializer.Deserialize(stringReader);
        }

        public FolderGroup MyFolder
        {
            // Each read creates a new FolderGroup that pairs the configured path with the element
            // name of that folder.
            get { return new FolderGroup(_configXml.Folders.CommunicatorFolder, ConfigXmlFolder.CommunicatorFolderName); }
        }

        public FolderGroup ParserFolder
        {
            get { return new FolderGroup(_configXml.Folders.ParserFolder, ConfigXmlFolder.ParserFolderName); }
        }

        public FolderGroup SmsFolder
        {
            get { return new FolderGroup(_configXml.Folders.SmsFolder, ConfigXmlFolder.SmsFolderName); }
        }
                
        public FolderGroup PushNotificationFolder
        {
            get { return new FolderGroup(_configXml.Folders.PushNotificationFolder, ConfigXmlFolder.PushNotificationFolderName); }
        }

        public FolderGroup EmailFolder
        {
            get { return new FolderGroup(_configXml.Folders.EmailFolder, ConfigXmlFolder.EmailFolderName); }
        }

        public FolderGroup PowerFolder
        {
            get { return new FolderGroup(_configXml.Folders.PowerFolder, ConfigXmlFolder.PowerFolderName); }
        }

        /// <summary>
        /// Setters change only the in-memory ConfigXml; Save must be called for the change to reach
        /// the file.
        /// </summary>
        public string Parser_GwcmFolder
        {
            get { return _configXml.Folders.Parser_GwcmFolder; }
            set { _configXml.Folders.Parser_GwcmFolder = value; }
        }
       
        public string Power_GwcmFolder
        {
            get { return _configXml.Folders.Power_GwcmFolder; }
            set { _configXml.Folders.Power_GwcmFolder = value; }
        }

        public string ParserMDTFolderName
        {
            get { return _configXml.Folders.Parser_MdtFolder; }
            set { _configXml.Folders.Parser_MdtFolder = value; }
        }
               
        /// <summary>
        /// Takes the parent of the actual folder and appends mdt. Example: C:\App\bin gives
        /// C:\App\mdt. For a root such as C:\, GetDirectoryName returns null and Path.Combine
        /// throws; the exception thrown from here carries the folder value and wraps that error.
        /// </summary>
        public string MdtFolder
        {
            get
            {
                try
                {
                    var path = Path.GetDirectoryName(_actualFolder.Value);
                    return Path.Combine(path, MdtFolderValue);
                }
                catch(Exception e)
                {
                    throw new Exception("ActualFolder = " + _actualFolder.Value, e);
                }
            }
        }

        private const string MdtFolderValue = "mdt";

        public string Username
        {
            get { return _configXml.Email.UserName; }
            set { _configXml.Email.UserName = value; }
        }

        public string Password
        {
            get { return _configXml.Email.Password; }
            set { _configXml.Email.Password = value; }
        }

        public string FromEmail
        {
            get { return _configXml.Email.FromAddress; }
            set { _configXml.Email.FromAddress = value; }
        }
            
        public string SmtpServer
        {
            get { return _configXml.Email.SmtpServer; }
            set { _configXml.Email.SmtpServer = value; }
        }
          
        public string AlarmList
        {
            get { return _configXml.Lists.AlarmsList; }
            set { _configXml.Lists.AlarmsList = value; }
        }

        public int StatusJobFrequencyMinutes
        {
            get { return _configXml.Frequenices.StatusesFrequencyMinutes; }
            set { _configXml.Frequenices.StatusesFrequencyMinutes = value; }
        }
  
        public int AlarmsJobFrequencySeconds
        {
            get { return _configXml.Frequenices.AlarmsFrequencySeconds; }
            set { _configXml.Frequenices.AlarmsFrequencySeconds = value; }
        }

        public int AlarmsJobRepeatMode
        {
            get { return _configXml.Frequenices.AlarmsRepeatMode; }
            set { _configXml.Frequenices.AlarmsRepeatMode = value; }
        }

        public int SmsResendFrequency
        {
            get { return _configXml.Frequenices.SmsResendFrequency; }
            set { _configXml.Frequenices.SmsResendFrequency = value; }
        }

        public int SmsResendPeriod
        {
            get { return _configXml.Frequenices.SmsResendPeriod; }
            set { _configXml.Frequenices.SmsResendPeriod = value; }
        }

        public int ParserMaxTimeout
        {
            get { return _configXml.Frequenices.ParserMaxTimeout; }
            set { _configXml.Frequenices.ParserMaxTimeout = value; }
        }

        /// <summary>
        /// Read-only: the log levels can be changed only by editing the file.
        /// </summary>
        public string LogLevel => _configXml.OtherParams.LogLevel;

        public string ParserLogLevel => _configXml.OtherParams.ParserLogLevel;

        public int RESTPort
        {
            get { return _configXml.OtherParams.RestPort; }
            set { _configXml.OtherParams.RestPort = value; }
        }

        public string ComPort
        {
            get { return _configXml.Sms.ComPort; }
            set
            {
                _configXml.Sms.ComPort = value;
            }
        }

        public int BaudRate
        {
            get { return _configXml.Sms.BaudRate;}
            set
            {
                _configXml.Sms.BaudRate = value;
            }
        }

        public string PushNotificationServerIP
        {
            get { return _configXml.PushNotification.PushNotificationServerIP; }
            set { _configXml.PushNotification.PushNotificationServerIP = value; }
        }
    }
}
