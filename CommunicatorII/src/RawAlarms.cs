/*
 * Fetches one controller's current alarm list through SyncConnector and stores each entry as a
 * type and attribute pair. The constructor builds the request from the controller's universal id
 * and runs Init, so the set is already filled once it is constructed.
 */
namespace CommunicatorII
{
    using System;
	using System.Collections.Generic;
    using System.Globalization;
    using System.Xml;
    using Bootstrap;
    using Ninject.Infrastructure.Language;
    using CommunicatorIICommon;
    public class RawAlarmRecord
    {
        public const int ConnectivityLossAlarmType = 161;
        public int Type;
		public int Attribute;
		public RawAlarmRecord(int type, int attribute)
		{
			Type = type;
			Attribute = attribute;
		}
		public override string ToString()
		{
			string s= "Type " + Type + " ";
			s += "Attribute " + Attribute + " ";
			return s;
		}
	}

	/// <summary>
	/// Each entry becomes a new RawAlarmRecord, and that class overrides neither Equals nor
	/// GetHashCode, so two entries with the same type and attribute are both kept.
	/// </summary>
	public class RawAlarms : HashSet<RawAlarmRecord>
	{
		private const string AlarmsKeyword = "CommIIalarms";
		readonly string _request;
        readonly string _controller;
        public RawAlarms(HousesTable controller)
		{
			_controller = controller.UniversalId();
			ErrorHandler.DebugMessage("controller = " + _controller);
			_request = MyResources.PrepareAlarmRequest(_controller);
			Init();
		}

		#region Private functions used by RawAlarms Constructor
		/// <summary>
		/// Decodes one entry: the low 8 bits are the alarm type and the remaining bits the
		/// attribute, so 773 (0x305) gives type 5 and attribute 3. A value that fails to parse
		/// leaves addr at 0 and is skipped, like any entry whose type is 0.
		/// </summary>
		void AddAlarm(string alarm)
		{
			int addr;
			int.TryParse(alarm, NumberStyles.Integer, CultureInfo.CurrentCulture, out addr);
			int type = (addr & 0xFF);
			if (type == 0)
				return;
			int att = (addr >> 8);
			var rec = new RawAlarmRecord(type, att);
			Add(rec);
			ErrorHandler.DebugMessage(rec.Type +" = " + rec);
		}
        private void Init()
        {
            XmlNodeList devices = SyncConnector.Send(AlarmsKeyword + "$" + _controller, _request).GetElementsByTagName("properties");
            if (devices.Count == 0)
                return;
            #region get the alarms array
            XmlNode properties = devices[0]; 
            // The list sits in the value attribute of the last child, so fewer than two children
            // means there is no list; a missing value attribute gives an empty list.
            if (properties.ChildNodes.Count < 2)
                return;
            XmlNode first = properties.FirstChild;
            XmlNode last = properties.LastChild;
            if (first.Attributes == null)
                return;
            if (last.Attributes == null)
                return;
            XmlAttribute attAlarms = last.Attributes["value"];
            string alarms = attAlarms != null ? attAlarms.InnerText : string.Empty;
            #endregion
			ErrorHandler.DebugMessage("Alarms for controller " + _controller);
			ErrorHandler.DebugMessage("Alarms = " + alarms);
			// Empty items between commas are dropped before decoding.
			alarms.Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries).ToEnumerable().ForEach(AddAlarm);
        }
		#endregion 
    }
}
