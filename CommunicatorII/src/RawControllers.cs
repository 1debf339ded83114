namespace CommunicatorII
{
    using System;
    using System.Collections.Generic;
    using System.Xml;
    using CommunicatorIICommon;

    // ReSharper disable once InconsistentNaming
	public class RawController
	{
		public int ID = int.MinValue;
        public int NumberOfRooms;
        public int Type = int.MinValue;
        int _status = int.MinValue;
		public bool Done
		{
			get
			{
				return ((ID != int.MinValue) & (Type!= int.MinValue) & (_status != int.MinValue));
			}
		}
		public bool Status
		{
			get { return _status == 1; }
			set { _status = value ? 1 : 0; }
		}

	}

	/* controllers structure
	<properties Length="11">
			<property Length="4" className="ComEthernet" displayName="Location" name="clocation" type="string" value="Test site"/>
			<property Length="4" className="ComEthernet" displayName="Serial Number" name="deviceserialnumber" type="string" value="11366703"/>
			<property Length="4" className="ComEthernet" displayName="Version" name="devicetrioversion" type="string" value="1.0"/>
			<property Length="4" className="ComEthernet" displayName="Type" name="devicetype" type="string" value="Netsrv"/>
			<property Length="4" className="ComEthernet" displayName="Model Type" name="devicemodeltype" type="int" value="30"/>
			<property Length="4" className="ComEthernet" displayName="Subtype Version" name="devicemodelsubtypeversion" type="int" value="6"/>
			<property Length="4" className="ComEthernet" displayName="Status" name="devicestatus" type="string" value="Connected"/>
			<property Length="4" className="ComEthernet" displayName="Address" name="deviceaddress" type="int" value="9370"/>
			<property Length="4" className="ComEthernet" displayName="Device ID" name="deviceid" type="string" value="ComEthernet1801"/>
			<property Length="4" className="ComEthernet" displayName="Number of Rooms" name="numberofrooms" type="int" value="80"/>
			<property Length="4" className="ComEthernet" displayName="Ethernet Offline" name="ethernetoffline" type="string" value="YES"/>
	</properties>
	<ack type="request" keyword="CommIIcontrollers" action="get"/>
	*/
	public class RawControllers : HashSet<RawController>
	{
		enum DEVICE_STATUS:byte
		{
			DS_UNKNOWN = 0,
			DS_SET_DISCONNECTED = 1,
			DS_DISCONNECTED = 2,
			DS_CONNECTED = 3,
			DS_SET_CONNECTED = 4
		}
		const string ControllersKeyword= "CommIIcontrollers";
		const string RoomsKeyword = "CommIIrooms";
		const string SuccessKeyword = "success";

		readonly string _request;
		readonly string _keyword;

		const string DeviceSerialNumber = "deviceserialnumber";
		const string DeviceStatus = "devicestatus";
		const string DeviceModelType = "devicemodeltype";
		const string NumberOfRooms = "numberofrooms";
		const string DeviceSubVersion = "devicemodelsubtypeversion";
		const string DeviceAddress = "deviceaddress";
		const string StatusOnline = "connected";

		private static int GetId(string value, string fieldName)
		{
			int id;
			if (!int.TryParse(value, out id))
				// ReSharper disable once NotResolvedInText
				throw new Exception("Bad " + fieldName);
			return id;
		}
		private RawController ProcessProperties(XmlNode properties)
		{
			var newRecord = new RawController();
			foreach (XmlNode node in properties)
			{
                string name = node?.Attributes?["name"]?.InnerText;
				string value = node?.Attributes?["value"]?.InnerText;
				if (name == null)
					// ReSharper disable once NotResolvedInText
					throw new Exception("Bad name");
				if (value == null)
					// ReSharper disable once NotResolvedInText
					throw new Exception("Bad value");
				if (name == DeviceAddress)
				{
					newRecord.ID = GetId(value, DeviceAddress);
					continue;
				}
				if (name == DeviceModelType)
				{
					newRecord.Type = GetId(value, DeviceModelType);
					continue;
				}
				if (name == NumberOfRooms)
				{
					newRecord.NumberOfRooms = GetId(value, NumberOfRooms);
					continue;
				}
				if (name == DeviceStatus)
				{
                    newRecord.Status = string.Equals(value, StatusOnline, StringComparison.OrdinalIgnoreCase);
                    DEVICE_STATUS status;
					if (Enum.TryParse(value, true, out status))
					{
                        newRecord.Status = (status >= DEVICE_STATUS.DS_CONNECTED);
					}
					else
					{
						int index;
						if (int.TryParse(value, out index))
						{
                            newRecord.Status = (index >= (int)DEVICE_STATUS.DS_CONNECTED);
						}
					}
				}
			}
            ErrorHandler.DebugMessage("New record = " + newRecord);
			return newRecord;
		}
		void Init()
		{
			XmlNodeList devices = SyncConnector.Send(_keyword, _request).GetElementsByTagName("properties");
			if (devices.Count == 0)
				return;
			foreach (XmlNode properties in devices)
			{
				try
				{
					RawController newRecord = ProcessProperties(properties);
					if (!newRecord.Done)
						continue;
                    if (newRecord.Type == 45 && _keyword == RoomsKeyword) //Hack for Lil Pro because the controller isnt answer to request for room
						continue;
                    Add(newRecord);
				}
				catch (Exception e)
				{
					ErrorHandler.ProcessException(e);
				}
			}
			ErrorHandler.DebugMessage(" Count = " + Count);
		}
		public RawControllers()
		{
			_request = MyResources.ControllersRequest;
			_keyword = ControllersKeyword;
			Init();
		}

		public RawControllers(HousesTable parent)
		{
            _request= MyResources.PrepareRoomsRequest(parent.ControllerID.ToString());
			_keyword = RoomsKeyword;
			Init();
		}
	}
}
