/*
 * Loads alarm type names from the alarm list file and turns type and attribute pairs into message
 * text, putting the attribute wherever a name contains '#'.
 */
namespace CommunicatorII
{
	using System.IO;
	using System.Linq;
	using System.Collections.Generic;
	using CommunicatorIICommon;
	public class RawAlarmsNames : Dictionary<int, string>
	{
		/// <summary>
		/// Lines starting with '#' and lines whose first token is not an integer are skipped, and
		/// the rest of the line after that token is the name; a type listed twice makes Add throw,
		/// which ends the constructor.
		/// </summary>
		public RawAlarmsNames()
		{
			using (var reader = new StreamReader(ObjectFactory.Container.AlarmList))
			// ReSharper disable once PossibleNullReferenceException
			while (reader.EndOfStream == false)
			{
				string row = reader.ReadLine() ?? string.Empty;
				if ((row).StartsWith('#'.ToString()))
					continue;
				string[] rowContent = row.Split(new[] { ' ', '\t' }, System.StringSplitOptions.RemoveEmptyEntries);
				if (rowContent.Length == 0)
					continue;
				int type;
				if (!int.TryParse(rowContent[0].Trim(), out type))
					continue;
				string alarmName = row.Substring(rowContent[0].Length).Trim();
				Add(type, alarmName);
			}
		}
		/// <summary>
		/// An unknown type falls back to its number as text.
		/// </summary>
		string TypeName(int alarmType)
		{
			return this.Any(record => (record.Key == alarmType)) 
				? this.First(element => (element.Key == alarmType)).Value
				: alarmType.ToString();
		}

		public string PrepareAddMessage(ProcessedAlarmRecord alarm)
		{
			string s = TypeName(alarm.Type);
			if (s.Contains('#'))
				return s.Replace('#'.ToString(), alarm.Attribute.ToString());
			// When the name has no '#', a nonzero attribute is appended, so attribute 4 gives
			// "name Value = 4"; zero adds nothing.
			return alarm.Attribute == 0 ? s : (s + " Value = " +  alarm.Attribute);
		}
		
		public string PrepareAddMessage(ActiveAlarmsTable alarm)
		{
			string s = TypeName(alarm.TypeId);
			if (s.Contains('#'))
				return s.Replace('#'.ToString(), alarm.Attribute.ToString());
			return alarm.Attribute == 0 ? s : (s + " Value = " +  alarm.Attribute);
		}

		
		public string PrepareRemoveMessage(ActiveAlarmsTable alarm)
		{
			string s = TypeName(alarm.TypeId);
			// Unlike PrepareAddMessage, no value is ever appended here.
			s = s.Replace('#'.ToString(), alarm.Attribute.ToString());
			return "Removed " + s;
		}
	}
}
