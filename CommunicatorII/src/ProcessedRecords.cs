using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using CommunicatorIICommon;

namespace CommunicatorII
{
    /// <summary>An alarm read from a controller (or made by the service), with the house it belongs to and when it was read.</summary>
    public class ProcessedAlarmRecord
    {
        public int HouseId;
        public int Type;
        public int Attribute;
        public string Time = DateTime.Now.ToString();
        public string UniversalId = "0";

        /// <summary>An alarm of the communicator itself (house 0).</summary>
        public ProcessedAlarmRecord(RawAlarmRecord raw)
        {
            Type = raw.Type;
            Attribute = raw.Attribute;
        }

        public ProcessedAlarmRecord(HousesTable house, RawAlarmRecord raw) : this(raw)
        {
            HouseId = house.ID;
            UniversalId = house.UniversalId();
        }

        public override string ToString()
        {
            return "House " + HouseId + " " + new RawAlarmRecord(Type, Attribute);
        }
    }

    /// <summary>An alarm of the power board: the communicator's own (house 0).</summary>
    public class ProcessedPowerAlarmRecord
    {
        public int HouseId = 0;
        public int Type;
        public int Attribute;
        public string Time = DateTime.Now.ToString();

        public ProcessedPowerAlarmRecord(RawAlarmRecord raw)
        {
            Type = raw.Type;
            Attribute = raw.Attribute;
        }
    }

    /// <summary>A status value of a controller.</summary>
    public class ProcessedStatusRecord
    {
        public int HouseId;
        public int TypeId;
        public string Value;
        public string Time = DateTime.Now.ToString();

        public ProcessedStatusRecord(HousesTable house, int typeId, string value)
        {
            HouseId = house.ID;
            TypeId = typeId;
            Value = value;
        }
    }

    /// <summary>A status value of the power board (battery, mains, ...), by its name.</summary>
    public class ProcessedPowerStatusRecord
    {
        public int HouseId = 0;
        public int TypeId;
        public string StatusName;
        public string Value;
        public string Time = DateTime.Now.ToString();

        public ProcessedPowerStatusRecord(int typeId, string statusName, string value)
        {
            TypeId = typeId;
            StatusName = statusName;
            Value = value;
        }
    }

    /// <summary>The properties (name, value) of the first "properties" element of a reply.</summary>
    internal static class ReplyProperties
    {
        public static IEnumerable<KeyValuePair<string, string>> Read(XmlDocument reply)
        {
            if (reply == null)
                yield break;
            foreach (XmlNode properties in reply.GetElementsByTagName("properties"))
                foreach (XmlNode node in properties.ChildNodes)
                {
                    string name = node.Attributes?["name"]?.InnerText;
                    string value = node.Attributes?["value"]?.InnerText;
                    if (name != null && value != null)
                        yield return new KeyValuePair<string, string>(name, value);
                }
        }
    }

    /// <summary>The alarms of every connected controller, as the parser reads them now.</summary>
    public class RawAlarmsProcessed : HashSet<ProcessedAlarmRecord>
    {
        public RawAlarmsProcessed()
        {
            foreach (HousesTable house in ObjectFactory.CreateType<DbHouses>().GetActiveRooms().ToList())
            {
                try
                {
                    foreach (RawAlarmRecord raw in new RawAlarms(house))
                        Add(new ProcessedAlarmRecord(house, raw));
                }
                catch (Exception e)
                {
                    ErrorHandler.ProcessException(e);
                }
            }
        }

        public bool Contains(ActiveAlarmsTable alarm)
        {
            return this.Any(one => one.HouseId == alarm.HouseId && one.Type == alarm.TypeId && one.Attribute == alarm.Attribute);
        }
    }

    /// <summary>The alarms of the power board now (its "alarms" property: type | attribute &lt;&lt; 8, comma separated).</summary>
    public class RawPowerAlarmsProcessed : HashSet<ProcessedPowerAlarmRecord>
    {
        private const string AlarmsKeyword = "CommIIalarms";

        public RawPowerAlarmsProcessed()
        {
            XmlDocument reply = PowerSyncConnector.Send(AlarmsKeyword + "$1", MyResources.PrepareAlarmRequest("1"));
            foreach (var property in ReplyProperties.Read(reply).Where(p => p.Key == "alarms"))
                foreach (string alarm in property.Value.Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries))
                {
                    int code;
                    if (int.TryParse(alarm.Trim(), out code) && (code & 0xFF) != 0)
                        Add(new ProcessedPowerAlarmRecord(new RawAlarmRecord(code & 0xFF, code >> 8)));
                }
        }

        public bool Contains(ActiveAlarmsTable alarm)
        {
            return this.Any(one => one.Type == alarm.TypeId);
        }
    }

    /// <summary>The statuses of every connected controller, as the parser reads them now.</summary>
    public class RawStatusesProcessed : List<ProcessedStatusRecord>
    {
        private const string StatusesKeyword = "CommIIstatuses";

        public RawStatusesProcessed()
        {
            DbStatusTypes types = ObjectFactory.CreateType<DbStatusTypes>();
            foreach (HousesTable house in ObjectFactory.CreateType<DbHouses>().GetActiveRooms().ToList())
            {
                try
                {
                    string controller = house.UniversalId();
                    XmlDocument reply = SyncConnector.Send(StatusesKeyword + "$" + controller, MyResources.PrepareStatusRequest(controller));
                    foreach (var property in ReplyProperties.Read(reply))
                        Add(new ProcessedStatusRecord(house, types.TypeId(property.Key), property.Value));
                }
                catch (Exception e)
                {
                    ErrorHandler.ProcessException(e);
                }
            }
        }
    }

    /// <summary>The status values of the power board now (battery_voltage, mains_power_exist, battery_status, ...).</summary>
    public class RawPowerStatusesProcessed : List<ProcessedPowerStatusRecord>
    {
        private const string StatusKeyword = "PowerStatus";

        public RawPowerStatusesProcessed()
        {
            DbStatusTypes types = ObjectFactory.CreateType<DbStatusTypes>();
            XmlDocument reply = PowerSyncConnector.Send(StatusKeyword + "$1", MyResources.PreparePowerStatusRequest());
            foreach (var property in ReplyProperties.Read(reply))
                Add(new ProcessedPowerStatusRecord(types.TypeId(property.Key), property.Key, property.Value));
        }
    }
}
