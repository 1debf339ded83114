/*
 * Defines the shape of the configuration XML that ConfigContainer deserializes and saves, together
 * with a default for each setting. ConfigXml is the root and holds one section object per child
 * element. Each section is created by its initializer, so a section or field missing from the file
 * keeps the defaults given here. Every element name is lowercase because ConfigContainer
 * lowercases the file's names before deserializing; a name with capitals here would never match.
 */
using System;
using System.Xml;
using System.Xml.Serialization;

namespace CommunicatorIICommon
{
    [XmlRoot("communicatoriiconfig")]
    public class ConfigXml
    {
        /// <summary>
        /// Receives an element under the root that no other member maps, so it is not lost between
        /// deserializing and saving.
        /// </summary>
        [XmlAnyElement]
        public XmlNode UI { get; set; }

        [XmlElement("folders")]public ConfigXmlFolder Folders { get; set; } = new ConfigXmlFolder();

        [XmlElement("lists")]
        public ConfigXmlLists Lists { get; set; } = new ConfigXmlLists();

        [XmlElement("email")]
        public ConfigXmlEmail Email { get; set; } = new ConfigXmlEmail();

        [XmlElement("sms")]
        public ConfigXmlSms Sms { get; set; } = new ConfigXmlSms();

        [XmlElement("frequencies")]
        public ConfigXmlFrequencies Frequenices { get; set; } = new ConfigXmlFrequencies();

        [XmlElement("pushnotification")]
        public ConfigXmlPushNotification PushNotification { get; set; } = new ConfigXmlPushNotification();

        [XmlElement("otherparams")]
        public ConfigXmlOtherParams OtherParams { get; set; } = new ConfigXmlOtherParams();
    }

    public class ConfigXmlUI
    {
        [XmlAnyElement]
        public string SomeText { get; set; } = string.Empty;
    }

    public class ConfigXmlFolder
    {
        #region SafteyCode

        /// <summary>
        /// Computed once, when the type is first used. The result is the install folder under
        /// Program Files if it exists, otherwise the one under Program Files (x86), otherwise the
        /// Program Files path even though it is missing. Static initializers complete before any
        /// instance is built, so the Deduce methods below see this value set.
        /// </summary>
        private static string VelvonoFolder = new Func<string>(
            () =>
            {
                if (System.IO.Directory.Exists("C:/Program Files/Velvono"))
                    return "C:/Program Files/Velvono";
                if (System.IO.Directory.Exists("C:/Program Files (x86)/Velvono"))
                    return "C:/Program Files (x86)/Velvono";
                return "C:/Program Files/Velvono";
            }).Invoke();

        /// <summary>
        /// Default for each per-service folder below when the file gives no value.
        /// </summary>
        private static string SafeDefaultFolder = "D:/";

        #endregion
        private const string GwcmFolderValue = "RCOMM_Gateway";
        private const string GwcmFolderPowerValue = "RCOMM_Gateway_com2";
        private const string PowerGwcmFolderName = "power_gwcmfolder";
        private const string ParserGwcmFolderName = "parser_gwcmfolder";
        private const string ParserMDTFolderName = "parser_mdt_folder";

        /// <summary>
        /// These public names equal the XmlElement names of the folder properties below;
        /// ConfigContainer passes them to FolderGroup together with each path.
        /// </summary>
        public const string ParserFolderName = "parserfolder";
        public const string PowerFolderName = "powerfolder";
        public const string SmsFolderName = "smsfolder";
        public const string PushNotificationFolderName = "pushnotificationfolder";
        public const string EmailFolderName = "emailfolder";
        public const string CommunicatorFolderName = "communicatorfolder";

        private static string DeduceMDTFolder()
        {
            return System.IO.Path.Combine(VelvonoFolder, ParserMDTFolderName);
        }

        /// <summary>
        /// Example: when the install folder exists only under Program Files (x86), the result is
        /// that folder combined with RCOMM_Gateway.
        /// </summary>
        private static string DeduceGwcmFolder()
        {
            return System.IO.Path.Combine(VelvonoFolder, GwcmFolderValue);
        }

        private static string DeduceGwcmPower_Folder()
        {
            return System.IO.Path.Combine(VelvonoFolder, GwcmFolderPowerValue);
        }

        [XmlElement("communicatorfolder")] public string CommunicatorFolder { get; set; } = SafeDefaultFolder;
        [XmlElement("emailfolder")] public string EmailFolder { get; set; } = SafeDefaultFolder;
        [XmlElement("smsfolder")] public string SmsFolder { get; set; } = SafeDefaultFolder;
        [XmlElement("pushnotificationfolder")] public string PushNotificationFolder { get; set; } = SafeDefaultFolder;
        [XmlElement("powerfolder")] public string PowerFolder { get; set; } = SafeDefaultFolder;
        [XmlElement("parserfolder")] public string ParserFolder { get; set; } = SafeDefaultFolder;

        /// <summary>
        /// The gateway folders default to subfolders of the install folder rather than to
        /// SafeDefaultFolder.
        /// </summary>
        [XmlElement("parser_gwcmfolder")] public string Parser_GwcmFolder { get; set; } = DeduceGwcmFolder();
        [XmlElement("power_gwcmfolder")] public string Power_GwcmFolder { get; set; } = DeduceGwcmPower_Folder();
        [XmlElement("parser_mdt_folder")] public string Parser_MdtFolder { get; set; } = DeduceMDTFolder();

    }

    public class ConfigXmlLists
    {
        [XmlElement("alarmslist")]
        public string AlarmsList { get; set; }
    }

    public class ConfigXmlEmail
    {
        [XmlElement("fromaddress")] public string FromAddress { get; set; } = "alerts@mail.example";
        [XmlElement("username")] public string UserName { get; set; } = "alertsuser";
        [XmlElement("password")] public string Password { get; set; } = "<password>";
        [XmlElement("smtpserver")] public string SmtpServer { get; set; } = "smtp.gmail.com";
    }

    public class ConfigXmlSms
    {            
        /// <summary>
        /// Empty by default, so no COM port is set until the file gives one.
        /// </summary>
        [XmlElement("comport")]public string ComPort { get; set; } = string.Empty;

        [XmlElement("baudrate")] public int BaudRate { get; set; } = 115200;
    }

    public class ConfigXmlFrequencies
    {
        /// <summary>
        /// The element names differ from the property names (statusfrequencyminutes,
        /// smsresendfrequencyminutes), and the file must use the element names.
        /// </summary>
        [XmlElement("statusfrequencyminutes")] public int StatusesFrequencyMinutes { get; set; } = 120;
        [XmlElement("alarmsfrequencyseconds")] public int AlarmsFrequencySeconds { get; set; } = 300;
        [XmlElement("alarmsrepeatmode")] public int AlarmsRepeatMode { get; set; } = 0;
        [XmlElement("smsresendfrequencyminutes")] public int SmsResendFrequency { get; set; } = 0;
        [XmlElement("smsresendperiod")] public int SmsResendPeriod { get; set; } = 0;
        [XmlElement("parsermaxtimeout")] public int ParserMaxTimeout { get; set; } = 3500;
    }
    
    public class ConfigXmlPushNotification
    {
        [XmlElement("pushnotification_server_ip")]
        public string PushNotificationServerIP { get; set; } = "0";
    }

    public class ConfigXmlOtherParams
    {
        /// <summary>
        /// The two log levels are strings, so any text is accepted for them, while text that is not
        /// a number in restport makes deserialization throw.
        /// </summary>
        [XmlElement("restport")] public int RestPort { get; set; } = 822;
        [XmlElement("loglevel")] public string LogLevel { get; set; } = "0";
        [XmlElement("parserloglevel")] public string ParserLogLevel { get; set; } = "0";
    }
}
