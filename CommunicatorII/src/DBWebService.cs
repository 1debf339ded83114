/*
 * Serves the alarm system's stored data over WCF in two styles. Typed getters and setters read and
 * write the store through ObjectFactory.CreateType. The list getters return one 1000-row page
 * chosen by a static page number, so SetPageNumber must be called before them. Their failures are
 * logged and rethrown as FaultException carrying the exception's message chain. The two
 * notification entry points instead take an encrypted DataSet or parameter string, decrypt it with
 * clsCryptoHelper and dispatch on a request type; the handlers report problems as error codes in a
 * shared clsAlarmSystemResponse. Operator and alarm-setting updates also push new phone or country
 * values to the modem when cLastDataSentToPowerBoard reports a change.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Data;
using CommunicatorIICommon;
using DalraZo.Contract.AlarmSystem;
using Enums = DalraZo.Contract.AlarmSystem.Enums;
using System.ServiceModel;
using System.Net.Mail;
using System.Threading.Tasks;
using System.Text.RegularExpressions;

namespace CommunicatorII
{
	class DBWebService : IDBWebService
	{
		#region Fields
		/// <summary>
		/// Zero-based page index used by every paged getter. It is static, so one value is shared
		/// by all instances and all callers, and it persists between calls until SetPageNumber
		/// changes it.
		/// </summary>
		private static int _pageNumber;
		/// <summary>
		/// Rows per page for the paged getters. For example, page 2 skips 2000 rows and returns up
		/// to the next 1000.
		/// </summary>
		private const int PageLength = 1000;
		#endregion

		#region Error handling code

		/// <summary>
		/// Builds the same fault as the overload below, then puts the given context text and a
		/// newline in front of its message.
		/// </summary>
		private static CommunactorIIWebFault FormatException(string str, Exception ex)
		{
			var f = FormatException(ex);
			f.Message = (str + Environment.NewLine + f.Message);
			return f;
		}

		/// <summary>
		/// Joins the Message of the exception and of each InnerException, outermost first, with a
		/// newline after each. For example, outer "A" with inner "B" gives "A\nB\n". This lets the
		/// client see the root cause inside a single fault.
		/// </summary>
		private static CommunactorIIWebFault FormatException(Exception ex)
		{
			string str = string.Empty;
			do
			{
				str += ex.Message + Environment.NewLine;
				ex = ex.InnerException;
			} while (ex != null);

			return new CommunactorIIWebFault(str);
		}
		#endregion

		#region Page Length

		/// <summary>
		/// Stores the page index that all later paged calls use, whichever client makes them.
		/// </summary>
		public void SetPageNumber(int pageId)
		{
			try
			{
				_pageNumber = pageId;
			}
			catch (Exception ex)
			{
				ErrorHandler.ProcessException(ex);
				throw new FaultException<CommunactorIIWebFault>(FormatException(ex));
			}
		}

		public int GetPageNumber()
		{
			return _pageNumber;
		}

		/// <summary>
		/// Serialises the first table as a JSON array of objects. Every value is written as a
		/// string from ToString, so numbers and DBNull also come out quoted. For example, columns
		/// Id and Name with the row (1, a"b) give [{"Id":"1","Name":"a\"b"}]. A table with no rows
		/// returns null, not "[]".
		/// </summary>
		public string DataTableToJsonObj(DataTable dt)
		{
			DataSet ds = new DataSet();
			// Merge copies the table into a new DataSet, so the caller's DataTable is not attached
			// to it.
			ds.Merge(dt);
			StringBuilder JsonString = new StringBuilder();
			if (ds != null && ds.Tables[0].Rows.Count > 0)
			{
				JsonString.Append("[");
				for (int i = 0; i < ds.Tables[0].Rows.Count; i++)
				{
					JsonString.Append("{");
					for (int j = 0; j < ds.Tables[0].Columns.Count; j++)
					{
						// Every column but the last ends with a comma, which keeps the object free
						// of a trailing comma.
						if (j < ds.Tables[0].Columns.Count - 1)
						{
							JsonString.Append("\"" + ds.Tables[0].Columns[j].ColumnName.ToString() + "\":" + "\"" + EscapeJsonValue(ds.Tables[0].Rows[i][j].ToString()) + "\",");
						}
						else if (j == ds.Tables[0].Columns.Count - 1)
						{
							JsonString.Append("\"" + ds.Tables[0].Columns[j].ColumnName.ToString() + "\":" + "\"" + EscapeJsonValue(ds.Tables[0].Rows[i][j].ToString()) + "\"");
						}
					}
					/*end Of String*/
					if (i == ds.Tables[0].Rows.Count - 1)
					{
						// Likewise, only the last row's object is closed without a comma.
						JsonString.Append("}");
					}
					else
					{
						JsonString.Append("},");
					}
				}
				JsonString.Append("]");
				return JsonString.ToString();
			}
			else
			{
				return null;
			}
		}

		/// <summary>
		/// Backslashes are doubled first. Otherwise the backslashes added for quotes and control
		/// characters would be doubled again; for example, a tab becomes \t and not \\t.
		/// </summary>
		private static string EscapeJsonValue(string value)
		{
			return value.Replace("\\", "\\\\").Replace("\"", "\\\"").Replace("\r", "\\r").Replace("\n", "\\n").Replace("\t", "\\t");
		}

		#endregion
		#region Implementation

		/// <summary>
		/// Turns an alarm type and attribute into display text. It looks up the English template
		/// for the type, then fills its '#' placeholder when there is one. On any exception the
		/// error is logged and the text built so far is returned, which may still be the raw
		/// template or empty.
		/// </summary>
		private string ConvertTypeToString(int nType, int nAttribute)
		{
			string strRes = string.Empty;
			try
			{
				// The column argument has no effect, because BuildTranslatedStringByColPosition
				// always reads the English column.
				strRes = BuildTranslatedStringByColPosition(1, nType);
				//Return as is, we dont have to do more
				if (strRes.Contains('#'))
				{
					// For this type the attribute is a controller ID. It is replaced by the
					// matching house name with the "House_" prefix removed; for example,
					// "House_12" shows as "12". When no house matches, the number itself is used.
					if (nType == 173)
					{
						HousesTable house = DbHouseStaticMethods.GetHouseByControllerID(ObjectFactory.CreateType<DbHouses>(), nAttribute);
						if (house != null)
						{
							string HouseName = house.Name;
							HouseName = HouseName.Replace("House_", "");
							strRes = strRes.Replace('#'.ToString(), HouseName);
						}
						else
						{
							strRes = strRes.Replace('#'.ToString(), nAttribute.ToString());
						}
					}
					else if (nType == 195)//external alarm
					{
						// An empty result means no digital input has this number or the lookup
						// failed. In that case the raw attribute number fills the placeholder.
						string textByDINumber = GetExternalAlarmTextByDINumber(nAttribute);
						if (string.IsNullOrEmpty(textByDINumber))
						{
							strRes = strRes.Replace('#'.ToString(), nAttribute.ToString());
						}
						else
						{
							strRes = strRes.Replace('#'.ToString(), textByDINumber);
						}
					}
					else
					{
						// Every other type puts the attribute number into the placeholder
						// unchanged.
						strRes = strRes.Replace('#'.ToString(), nAttribute.ToString());
					}

				}
			}
			catch (Exception ex)
			{
				ErrorHandler.ProcessException(ex);
			}

			return strRes;
		}
		Dictionary<int, string> TranslationDictionary = new Dictionary<int, string>();

		/// <summary>
		/// Scans the digital inputs in order and returns the TextMessage of the first one whose
		/// DI_Number matches. It returns an empty string when none matches or when reading fails;
		/// the failure is logged, not thrown.
		/// </summary>
		private string GetExternalAlarmTextByDINumber(int nDINumber)
		{
			string strRes = string.Empty;
			try
			{
				DbDigitalInput digitalInputTable = ObjectFactory.CreateType<DbDigitalInput>();
				foreach (DigitalInput item in digitalInputTable)
				{
					if (item.DI_Number == nDINumber)
					{
						strRes = item.TextMessage;
						break;
					}
				}
			}
			catch (Exception ex)
			{
				ErrorHandler.ErrorMessage("Error getting text description from external alarm " + ex.ToString());
			}
			return strRes;
		}

		/// <summary>
		/// Returns the text in column index 2 of the language row for the alarm number, whatever
		/// column is passed in. When the alarm number has no row, it logs an error and returns the
		/// fixed text "Unknown Alarm received".
		/// </summary>
		private string BuildTranslatedStringByColPosition(int nColPostion, int nAlarmTypeNumber)
		{
			nColPostion = 2;// we always take the English text
			string strRes = string.Empty;
			DataRow TypeRow = LanguageTextDataTable.GetRowByAlarmNumber(nAlarmTypeNumber);
			if (TypeRow == null)
			{
				ErrorHandler.ErrorMessage("ERROR translating string for messages id od alarm not wxist in table");
				strRes = "Unknown Alarm received";

			}
			else
			{
				strRes = (string)TypeRow.ItemArray[nColPostion];

				if (strRes == string.Empty || strRes == null || strRes == "NULL")
				{
					strRes = (string)TypeRow.ItemArray[2];
				}

			}
			return strRes;
		}

		/// <summary>
		/// Returns the operators on the current shared page, or an empty list when the page lies
		/// past the end. The other paged getters follow the same pattern for their own tables.
		/// </summary>
		public List<OperatorsTable> GetOperators()
		{
			try
			{
				return ObjectFactory.CreateType<DbOperators>().Skip(PageLength * _pageNumber).Take(PageLength).ToList();
			}
			catch (Exception ex)
			{
				ErrorHandler.ProcessException(ex);
				throw new FaultException<CommunactorIIWebFault>(FormatException(ex));
			}
		}

		public List<PowerBoard> GetPowerBoard()
		{
			try
			{
				return ObjectFactory.CreateType<DbPowerBoards>().Skip(PageLength * _pageNumber).Take(PageLength).ToList();
			}
			catch (Exception ex)
			{
				ErrorHandler.ProcessException(ex);
				throw new FaultException<CommunactorIIWebFault>(FormatException(ex));
			}
		}

		public List<StatusHistoryTable> GetStatusHistory()
		{
			try
			{
				return ObjectFactory.CreateType<DbStatusHistory>().Skip(PageLength * _pageNumber).Take(PageLength).ToList();
			}
			catch (Exception ex)
			{
				ErrorHandler.ProcessException(ex);
				throw new FaultException<CommunactorIIWebFault>(FormatException(ex));
			}
		}

		public List<StatusManagersTable> GetStatusManagers()
		{
			try
			{
				return ObjectFactory.CreateType<DbStatusManagers>().Skip(PageLength * _pageNumber).Take(PageLength).ToList();
			}
			catch (Exception ex)
			{
				ErrorHandler.ProcessException(ex);
				throw new FaultException<CommunactorIIWebFault>(FormatException(ex));
			}
		}

		public List<DisabledTypesTable> GetDisableAlarmTypes()
		{
			try
			{
				return ObjectFactory.CreateType<DbDisabledAlarmsExtended>().Skip(PageLength * _pageNumber).Take(PageLength).ToList();
			}
			catch (Exception ex)
			{
				ErrorHandler.ProcessException(ex);
				throw new FaultException<CommunactorIIWebFault>(FormatException(ex));
			}
		}

		/// <summary>
		/// Removes the status manager whose OperatorID matches. The "not contain" fault raised
		/// inside the try is caught by the general catch below, logged, and rethrown as a new fault
		/// built from its message.
		/// </summary>
		public void DeleteStatusManager(int operatorId)
		{
			try
			{
				var statusManagers = ObjectFactory.CreateType<DbStatusManagers>();
				if (!statusManagers.Any(one => one.OperatorID == operatorId))
					throw new FaultException<CommunactorIIWebFault>(new CommunactorIIWebFault("Status Managers do not contain this id"));

				// Only the first matching record is removed, even if several share the OperatorID.
				var manager = statusManagers.First(rec => rec.OperatorID == operatorId);
				statusManagers.Remove(manager);
			}
			catch (Exception ex)
			{
				ErrorHandler.ProcessException(ex);
				throw new FaultException<CommunactorIIWebFault>(FormatException(ex));
			}
		}

		public List<StatusTypesTable> GetStatusTypes()
		{
			try
			{
				return ObjectFactory.CreateType<DbStatusTypes>().Skip(PageLength * _pageNumber).Take(PageLength).ToList();
			}
			catch (Exception ex)
			{
				ErrorHandler.ProcessException(ex);
				throw new FaultException<CommunactorIIWebFault>(FormatException(ex));
			}
		}

		/// <summary>
		/// Inserts a status manager only when its operator ID is known to the operators store and
		/// TimesInDay is between 0 and 4 inclusive. Checks run before the insert, so a rejected
		/// manager leaves the store unchanged.
		/// </summary>
		public void AddStatusManager(StatusManagersTable manager)
		{
			try
			{
				var dbOperators = ObjectFactory.CreateType<DbOperators>();
				var statusManagers = ObjectFactory.CreateType<DbStatusManagers>();

				if (!dbOperators.Contains(manager.OperatorID))
					throw new FaultException<CommunactorIIWebFault>(new CommunactorIIWebFault("Operators do not contain manager id"));

				if (manager.TimesInDay < 0 || manager.TimesInDay > 4)
					throw new FaultException<CommunactorIIWebFault>(new CommunactorIIWebFault("Illegal TimeInDay value. Should be 0..4"));

				statusManagers.Insert(manager);
			}
			catch (Exception ex)
			{
				ErrorHandler.ProcessException(ex);
				throw new FaultException<CommunactorIIWebFault>(FormatException(ex));
			}
		}

		public List<ActiveAlarmsTable> GetActiveAlarms()
		{
			try
			{
				return ObjectFactory.CreateType<DbActiveAlarmsExtended>().Skip(PageLength * _pageNumber).Take(PageLength).ToList();
			}
			catch (Exception ex)
			{
				ErrorHandler.ProcessException(ex);
				throw new FaultException<CommunactorIIWebFault>(FormatException(ex));
			}
		}

		/// <summary>
		/// Both times are parsed with DateTime.Parse, so unparsable text throws. That exception is
		/// caught below and returned as a fault.
		/// </summary>
		public void AddDisableAlarmType(DisabledTypesTable newType)
		{
			try
			{
				DateTime dtRes = DateTime.Parse(newType.StartTime);
				DateTime dt2Res = DateTime.Parse(newType.EndTime);
				// Equal start and end times are rejected as well, so the window must have a
				// positive length.
				if (dtRes >= dt2Res)
				{
					throw new FaultException<CommunactorIIWebFault>(new CommunactorIIWebFault("Start time cannot be bigger than end time."));

				}
				ObjectFactory.CreateType<DbDisabledAlarmsExtended>().Insert(newType);
			}
			catch (Exception ex)
			{
				ErrorHandler.ProcessException(ex);
				throw new FaultException<CommunactorIIWebFault>(FormatException(ex));
			}
		}

		public List<HousesTable> GetControllers()
		{
			try
			{
				return ObjectFactory.CreateType<DbHouses>().Skip(PageLength * _pageNumber).Take(PageLength).ToList();
			}
			catch (Exception ex)
			{
				ErrorHandler.ProcessException(ex);
				throw new FaultException<CommunactorIIWebFault>(FormatException(ex));
			}
		}

		/// <summary>
		/// The parameters shadow the class constant and the shared page number, so this call pages
		/// on its own terms. Events come newest first by descending ID.
		/// </summary>
		public List<CommunicatorIICommon.EventsTable> GetEvents(int PageNumber, int PageLength)
		{
			try
			{
				return ObjectFactory.CreateType<CommunicatorIICommon.DbEvents>().OrderByDescending(x => x.ID).
					Skip(PageLength * PageNumber).Take(PageLength).ToList();
			}
			catch (Exception ex)
			{
				ErrorHandler.ProcessException(ex);
				throw new FaultException<CommunactorIIWebFault>(FormatException(ex));
			}
		}

		/// <summary>
		/// Returns one page of alarm history, newest first. Sorting ascending by Time and then
		/// reversing gives that order, and the skip and take apply after it. Each row's display
		/// text is filled in through ConvertTypeToString.
		/// </summary>
		public List<HistoryTable> GetAlarmHistory(int PageNumber, int PageLength)
		{
			try
			{
				List<HistoryTable> lstAlarms = ObjectFactory.CreateType<DbHistory>().OrderBy(x => x.Time).
					Reverse().Skip(PageLength * PageNumber).Take(PageLength).ToList();

				foreach (HistoryTable item in lstAlarms)
				{
					item.TextAlarm = ConvertTypeToString(item.Type, item.Attribute);
					// A ControllerAlarmTime of zero ticks is the default DateTime, meaning no
					// controller time was stored. The server's own Time is used in its place.
					if (item.ControllerAlarmTime.Ticks == 0)
						item.ControllerAlarmTime = item.Time;
				}

				return lstAlarms;
			}
			catch (Exception ex)
			{
				ErrorHandler.ProcessException(ex);
				throw new FaultException<CommunactorIIWebFault>(FormatException(ex));
			}
		}

		public void DeleteOperator(int id)
		{
			try
			{
				ObjectFactory.CreateType<DbOperators>().Remove(id);
			}
			catch (Exception ex)
			{
				ErrorHandler.ProcessException(ex);
				throw new FaultException<CommunactorIIWebFault>(FormatException(ex));
			}
		}

		/// <summary>
		/// Collects every validation problem into one message, then raises a single fault before
		/// touching the store. For example, phone "12a" adds both "Bad phone." and "Bad phone
		/// number.". The SMS checks are chained with else, so they add at most one entry.
		/// </summary>
		public void AddOperator(OperatorsTable oper)
		{
			string errmsg = string.Empty;
			try
			{
				// The MailAddress constructor throws on a missing or malformed address. Only that
				// throw matters here; the object itself is discarded.
				new MailAddress(oper.Email);
			}
			catch { errmsg += "Bad email format."; }

			DateTime startTime;
			if (!DateTime.TryParse(oper.FromTime, out startTime))
				errmsg += "Bad from time.";

			DateTime endTime;
			if (!DateTime.TryParse(oper.ToTime, out endTime))
				errmsg += "Bad to time.";
			// Regex.IsMatch throws on a null input, and these checks sit outside the try. A null
			// phone or SMS number therefore surfaces as that exception and not as an
			// OperatorsTable fault.
			if (!Regex.IsMatch(oper.PhoneNumber, @"^\d+$"))
				errmsg += "Bad phone.";
			if (oper.PhoneNumber.Length < 7)
				errmsg += "Bad phone number.";


			if (!Regex.IsMatch(oper.SMSNumber, @"^\d+$"))
				errmsg += "Bad sms number.";
			else if (oper.SMSNumber.Length < 7)
				errmsg += "Bad sms number.";

			if (!string.IsNullOrEmpty(errmsg))
				throw new FaultException<CommunactorIIWebFault>(new CommunactorIIWebFault("OperatorsTable." + errmsg));
			try
			{
				ObjectFactory.CreateType<DbOperators>().Insert(oper);
			}
			catch (Exception ex)
			{
				ErrorHandler.ProcessException(ex);
				throw new FaultException<CommunactorIIWebFault>(FormatException(ex));
			}
		}

		/// <summary>
		/// Returns the name from the first farm row, or an empty string when the table has none.
		/// </summary>
		public string GetFarmName()
		{
			try
			{
				DBFarmName farmtable = ObjectFactory.CreateType<DBFarmName>();
				if (!farmtable.Any())
				{
					return string.Empty;
				}

				return farmtable.First().Name;
			}
			catch (Exception ex)
			{
				ErrorHandler.ProcessException(ex);
				throw new FaultException<CommunactorIIWebFault>(FormatException(ex));
			}
		}

		/// <summary>
		/// Removes every existing farm row, then inserts one row holding the new name, replacing
		/// whatever name was stored.
		/// </summary>
		public void SetFarmName(string name)
		{
			try
			{
				DBFarmName farmtable = ObjectFactory.CreateType<DBFarmName>();
				foreach (FarmNameTable item in farmtable)
				{
					farmtable.Remove(item);
				}

				var farm = new FarmNameTable() { Name = name };
				farmtable.Insert(farm);
			}
			catch (Exception ex)
			{
				ErrorHandler.ProcessException(ex);
				throw new FaultException<CommunactorIIWebFault>(FormatException(ex));
			}
		}

		/// <summary>
		/// Set Disabled Alarms
		/// </summary>
		/// <param name="strDisabledAlarmsInput"></param>
		/// <param name="response"></param>
		public void SetDisabledAlarmsTable(string strDisabledAlarmsInput, DalraZo.Contract.AlarmSystem.clsAlarmSystemResponse response)
		{
			// An empty payload is reported in the response as NODataReceived and nothing is
			// changed. Errors in this handler are recorded in the response, not thrown.
			if (string.IsNullOrEmpty(strDisabledAlarmsInput))
			{
				response.LstErrors.Add(Enums.eAlarmSystemErrorTypes.NODataReceived);
				ErrorHandler.ErrorMessage("Received no DisabledAlarms from GUI");
			}
			else
			{
				try
				{
					// The decrypted payload's first table carries the type ID in column 0 and the
					// IsDisabled flag for each alarm type.
					DataSet ds = clsCryptoHelper.DecryptToDataSet(strDisabledAlarmsInput);
					var dbDisabledAlarms = ObjectFactory.CreateType<DbDisabledAlarmsExtended>();
					DataTable dataTable = ds.Tables[0];
					if (dataTable != null && dataTable.Rows.Count > 0)
					{
						foreach (DataRow row in dataTable.Rows)
						{
							// IsDisabled is compared as text, so only "1" disables a type. Any
							// other value, such as "0" or "true", removes it from the disabled
							// list.
							if (row["IsDisabled"].ToString() == "1")
							{
								// The ContainsSuitable check keeps a type that is already disabled
								// from being inserted a second time.
								if (!dbDisabledAlarms.ContainsSuitable(Convert.ToInt32(row.ItemArray[0])))
								{
									DisabledTypesTable table = new DisabledTypesTable(Convert.ToInt32(row.ItemArray[0]));
									dbDisabledAlarms.Insert(table);
								}
							}
							else
							{
								dbDisabledAlarms.DeleteFromDisabledAlarms(Convert.ToInt32(row.ItemArray[0]));
							}
						}
					}
				}
				catch (Exception ex)
				{
					// Rows handled before the failure stay applied; the response only gets a
					// general handling error.
					response.LstErrors.Add(Enums.eAlarmSystemErrorTypes.ErrorHandlingRequest);
					ErrorHandler.ErrorMessage("Got exception when receiving table Disabled Alarms from GUI There is no table");
					ErrorHandler.ProcessException(ex);
				}
			}

		}
		/// <summary>
		/// Checks only that a payload arrived and records NODataReceived when it did not; it starts
		/// nothing else.
		/// </summary>
		public void StartComPortTest(string strDisabledAlarmsInput, DalraZo.Contract.AlarmSystem.clsAlarmSystemResponse response)
		{
			if (string.IsNullOrEmpty(strDisabledAlarmsInput))
			{
				response.LstErrors.Add(Enums.eAlarmSystemErrorTypes.NODataReceived);
				ErrorHandler.ErrorMessage("Received no DisabledAlarms from GUI");
			}

		}
		/// <summary>
		///  Set Farm Name
		/// </summary>
		/// <param name="Farm"></param>
		/// <param name="response"></param>
		public void SetFarmName(string Farm, DalraZo.Contract.AlarmSystem.clsAlarmSystemResponse response)
		{
			if (Farm == null || Farm == string.Empty)
			{
				response.LstErrors.Add(Enums.eAlarmSystemErrorTypes.NODataReceived);
				ErrorHandler.DebugMessage("Received no Farm Name from GUI");
			}
			else
			{
				try
				{
					// The decrypted DataSet is expected to hold the farm name table first. That
					// table is passed as a whole to ClsConnectToWebApp.UpdateFarmName.
					DataSet ds = clsCryptoHelper.DecryptToDataSet(Farm);
					DataTable FarmNameTable;

					try
					{
						// On an empty DataSet, Tables[0] throws. The inner catch logs it and
						// returns without adding an error code to the response.
						FarmNameTable = ds.Tables[0];
					}
					catch (Exception)
					{
						ErrorHandler.ErrorMessage("Got exception when receiving table Farm name from GUI There is no table");
						return;
					}
					ClsConnectToWebApp.UpdateFarmName(FarmNameTable);
				}

				catch (Exception ex)
				{
					response.LstErrors.Add(Enums.eAlarmSystemErrorTypes.ErrorHandlingRequest);
					ErrorHandler.ProcessException(ex);
				}
			}
		}


		/// <summary>
		///  Get Email results and update the DB accordingly
		/// </summary>
		/// <param name="strEmailResults"></param>
		/// <param name="response"></param>
		public void UpdateDBWithEmailResult(string strEmailResults, DalraZo.Contract.AlarmSystem.clsAlarmSystemResponse response)
		{
			// Writes one event per row of the decrypted email-results table, recording success or
			// failure for the address in EmailContent.
			if (strEmailResults == null || strEmailResults == string.Empty)
			{
				response.LstErrors.Add(Enums.eAlarmSystemErrorTypes.NODataReceived);
				ErrorHandler.DebugMessage("Received no Email Results from WebApp");
				return;
			}

			try
			{
				DataSet ds = clsCryptoHelper.DecryptToDataSet(strEmailResults);
				DataTable emailResultTable = ds.Tables[0];
				var events = ObjectFactory.CreateType<DbEventsExtended>();
				foreach (DataRow item in emailResultTable.Rows)
				{
					// Convert.ToBoolean accepts only "True" or "False" text, in any case. Any
					// other value throws, which stops the loop. Events already written for earlier
					// rows remain.
					bool isEmailSeeccss = Convert.ToBoolean(item["IsEmailSentSuccess"].ToString());
					string emailSend = item["EmailContent"].ToString();
					if (isEmailSeeccss)
					{
						events.AddToTable("Success sending email to " + emailSend);
					}
					else
					{
						events.AddToTable("Failed to send email to " + emailSend);
					}
				}
			}
			catch (Exception)
			{
				// The exception detail is not logged here; only a fixed message and the response
				// error code are recorded.
				response.LstErrors.Add(Enums.eAlarmSystemErrorTypes.ErrorHandlingRequest);
				ErrorHandler.ErrorMessage("Got exception when receiving the Email results");
				return;
			}
		}

		/// <summary>
		/// Sends the modem its initial parameters on a thread-pool task and returns at once. The
		/// country comes from cLastDataSentToPowerBoard and the phone number from the caller.
		/// Failures inside the task are only logged and never reach the caller or the response.
		/// </summary>
		private void UpdateModemInNewTask(string TelNumber)
		{
			_ = Task.Factory.StartNew(() =>
			{
				try
				{
					LineModemSetInitialParameters lineTel = new LineModemSetInitialParameters();
					ErrorHandler.DebugMessage("InitialParameters Sending Msg SetInitialParameters");
					lineTel.SetInitialParameters(Convert.ToByte(cLastDataSentToPowerBoard.Instance.GetCountryOfInstallation()), 180, 6, 0, 10, 1, TelNumber);
				}
				catch (Exception ex)
				{
					ErrorHandler.ProcessException(ex);
				}
			});
		}

		/// <summary>
		/// Replaces the stored operators with the rows of the decrypted table. The first row is
		/// given every notification channel. The modem is updated at most once, for the first
		/// operator whose phone number cLastDataSentToPowerBoard reports as changed.
		/// </summary>
		public void SetOperatorsTable(string Operators, DalraZo.Contract.AlarmSystem.clsAlarmSystemResponse response)
		{
			if (Operators == null || Operators == string.Empty)
			{
				response.LstErrors.Add(Enums.eAlarmSystemErrorTypes.NODataReceived);
				ErrorHandler.ErrorMessage("Received no operators from GUI");
			}
			else
			{
				DataTable dataTable;

				try
				{
					DataSet ds = clsCryptoHelper.DecryptToDataSet(Operators);
					// Records whether the decrypted DataSet lacked a first table, so the case
					// where the store holds exactly one operator can be handled.
					bool TableNotExist = false;
					try
					{
						dataTable = ds.Tables[0];

					}
					catch (Exception)
					{

						TableNotExist = true;
						ErrorHandler.ErrorMessage("Got exception when receiving table from GUI There is no table");
					}

					//This table is not exist so we should delete the operator which were in the table
					if (TableNotExist)
					{
						// With no incoming table and exactly one stored operator, the store is
						// emptied and the call ends. With any other count, the Tables[0] read
						// below throws again, and the outer catch records ErrorHandlingRequest.
						var dbOperators = ObjectFactory.CreateType<DbOperators>();
						//if the number of operators is 1, it is irrelevant because the tabel was emptied after it was inserted in start
						if (dbOperators.Count() == 1)
						{
							dbOperators.CleanTable();
							return;
						}
					}


					var OerpTable = ObjectFactory.CreateType<DbOperators>();
					dataTable = ds.Tables[0];
					// The store is cleared only when rows arrived. An empty incoming table leaves
					// the existing operators untouched, and the loop below inserts nothing.
					if (dataTable.Rows.Count > 0)
					{
						ErrorHandler.DebugMessage("We received " + dataTable.Rows.Count + " operators from GUI");
						if (OerpTable.Count() > 0)
						{
							OerpTable.CleanTable();
						}
					}
					bool bModemNumberUpdated = false;
					// Marks the first row, so only that operator gets push, email, text and voice
					// notifications switched on, overriding the values sent for it.
					bool isTake = true;
					foreach (DataRow row in dataTable.Rows)
					{
						OperatorsTable operatorsTable = new OperatorsTable(row);
						if (isTake)
						{
							operatorsTable.Push_Notification = true;
							operatorsTable.SendToEmailMsg = 1;
							operatorsTable.SendToTextMsg = 1;
							operatorsTable.SendToVoiceMsg = 1;
							isTake = false;
						}
						OerpTable.Insert(operatorsTable);
						// The flag stops the loop from starting more than one modem task per call.
						// Operators with an empty phone number never trigger an update.
						if (!bModemNumberUpdated && !string.IsNullOrEmpty(operatorsTable.PhoneNumber) && cLastDataSentToPowerBoard.Instance.IsTelNumberChanged(operatorsTable.PhoneNumber))
						{

							bModemNumberUpdated = true;
							UpdateModemInNewTask(operatorsTable.PhoneNumber);
						}
					}
				}
				catch (Exception ex)
				{
					response.LstErrors.Add(Enums.eAlarmSystemErrorTypes.ErrorHandlingRequest);
					ErrorHandler.ProcessException(ex);
				}
			}
		}

		/// <summary>
		/// Updates stored digital inputs from the decrypted table. Each row is matched to the
		/// stored row with the same DI_Number; no inputs are added or removed here.
		/// </summary>
		public void SetDigitalInputTable(string strDigitalInput, DalraZo.Contract.AlarmSystem.clsAlarmSystemResponse response)
		{
			if (strDigitalInput == null || strDigitalInput == string.Empty)
			{
				response.LstErrors.Add(Enums.eAlarmSystemErrorTypes.NODataReceived);
				ErrorHandler.ErrorMessage("Received no Digital input from GUI");
			}
			else
			{
				try
				{
					DataSet ds = clsCryptoHelper.DecryptToDataSet(strDigitalInput);
					var digitalInputTable = ObjectFactory.CreateType<DbDigitalInput>();
					DataTable dataTable = ds.Tables[0];
					if (dataTable.Rows.Count > 0)
					{
						foreach (DataRow row in dataTable.Rows)
						{
							DigitalInput digitalInput = new DigitalInput(row);
							digitalInputTable.Update(digitalInput, digitalInputTable.GetDigitalInputRow(digitalInput.DI_Number));
						}
					}
				}
				catch (Exception ex)
				{
					response.LstErrors.Add(Enums.eAlarmSystemErrorTypes.ErrorHandlingRequest);
					ErrorHandler.ErrorMessage("Got exception when receiving table Digital input from GUI There is no table");
					ErrorHandler.ProcessException(ex);
				}
			}
		}

		/// <summary>
		/// Update the alarm settings
		/// </summary>
		/// <param name="strAlarmSettings"></param>
		/// <param name="response"></param>
		public void SetAlarmsSettingsTable(string strAlarmSettings, DalraZo.Contract.AlarmSystem.clsAlarmSystemResponse response)
		{
			ErrorHandler.DebugMessage("SetAlarmSettings Received the request");
			if (strAlarmSettings == null || strAlarmSettings == string.Empty)
			{
				response.LstErrors.Add(Enums.eAlarmSystemErrorTypes.NODataReceived);
			}
			else
			{
				try
				{
					DataSet ds = clsCryptoHelper.DecryptToDataSet(strAlarmSettings);
					DataTable dataTable = ds.Tables[0];
					var alarmSettings = ObjectFactory.CreateType<DbAlarmSettings>();
					// The stored settings are cleared only when both the incoming and the existing
					// tables have rows, so an empty payload leaves the current settings in place.
					if (dataTable.Rows.Count > 0 && alarmSettings.GetDataTable().Rows.Count > 0)
					{
						alarmSettings.CleanTable();
					}


					foreach (DataRow row in dataTable.Rows)
					{
						AlarmSettings alarmSetting = new AlarmSettings(row);
						alarmSettings.Insert(alarmSetting);
						// For each inserted row whose country differs from the last one sent, the
						// modem's initial parameters are resent at once, on this thread. The
						// stored phone number is kept and only the country changes.
						if (cLastDataSentToPowerBoard.Instance.IsCountryOfInstallationChanged(alarmSetting.CountryOfInstallation))
						{
							ErrorHandler.DebugMessage("SetAlarmSettings country of installation is " + alarmSetting.CountryOfInstallation);
							LineModemSetInitialParameters lineTel = new LineModemSetInitialParameters();
							lineTel.SetInitialParameters(Convert.ToByte(alarmSetting.CountryOfInstallation), 180, 6, 0, 10, 1,
								cLastDataSentToPowerBoard.Instance.GetTelNumber());
						}
					}
				}
				catch (Exception ex)
				{
					response.LstErrors.Add(Enums.eAlarmSystemErrorTypes.ErrorHandlingRequest);
					ErrorHandler.ProcessException(ex);
					// Unlike the other Set handlers, this one rethrows as a fault after recording
					// the error. The fault then propagates out of SetAlarmSystemNotification.
					throw new FaultException<CommunactorIIWebFault>(FormatException(ex));
				}
			}
		}

		/// <summary>
		/// Replaces the saved controller IDs in three phases. First it decodes the payload and
		/// clears the old IDs. Then it closes every active alarm and clears the houses table. Last
		/// it inserts each new ID. An empty or unreadable payload returns before anything is
		/// cleared; later failures are logged, and the next phase still runs.
		/// </summary>
		public void HandleSaveControllers(string ControllersIds, DalraZo.Contract.AlarmSystem.clsAlarmSystemResponse response)
		{
			ErrorHandler.DebugMessage("Received message to save controllers IDs ");
			if (ControllersIds == null || ControllersIds == string.Empty)
			{
				response.LstErrors.Add(Enums.eAlarmSystemErrorTypes.NODataReceived);
				return;
			}
			// Declared outside the first try because the insert phase reads the same decrypted
			// table later.
			DataTable iControllersTable = null;
			try
			{
				var ds = clsCryptoHelper.DecryptToDataSet(ControllersIds);
				iControllersTable = ds.Tables[0];
				if (iControllersTable.Rows.Count > 0)
				{
					ObjectFactory.CreateType<DbControllersIds>().CleanTable();
					// The in-memory list of connected controllers is cleared together with the
					// stored IDs, so the two stay in step.
					cLastDataSentToPowerBoard.Instance.ClearArrayOfControllers();
				}
				else
				{
					// A table with no rows returns here, before alarms or houses are touched.
					ErrorHandler.ErrorMessage("Received no data in save controllers do nothing");
					return;
				}

			}
			catch (Exception ex)
			{
				response.LstErrors.Add(Enums.eAlarmSystemErrorTypes.ErrorHandlingRequest);
				ErrorHandler.ProcessException(ex);
				return;
			}


			try
			{
				//Clean all alarms
				var activeAlarms = ObjectFactory.CreateType<DbActiveAlarmsExtended>();
				// Each active alarm is closed as DisabledByOperator before the houses are cleared.
				ErrorHandler.DebugMessage("Received message from GUI to save controllersIDs delete all alarms in active alarms and close those alarms from histroy table");

				try
				{
					foreach (var item in activeAlarms)
					{
						activeAlarms.DisableAlarm(item, HistoryTable.DisabledMode.DisabledByOperator);
					}



					//Clear all other houses from house Table
					ErrorHandler.DebugMessage("Clear the house table, and Active alarms, because we received message for save controllers IDs");
					// Clearing the houses table also empties what the ControllersIDs notification
					// returns, because that reads DbHouses.
					ObjectFactory.CreateType<DbHouses>().CleanTable();

				}
				catch (Exception ex)
				{
					// A failure here is logged, and the saved IDs are still inserted below.
					ErrorHandler.ErrorMessage("Failed to close open alarms from historyTable");
					ErrorHandler.ProcessException(ex);
				}

			}
			catch (Exception ex)
			{
				ErrorHandler.ProcessException(ex);
				return;
			}


			//Insert all controller Ids to DB


			try
			{

				var controllersIdsTable = ObjectFactory.CreateType<DbControllersIds>();
				// One ControllersIDs object is reused. Its ControllerId is overwritten with each
				// parsed value before that row's Insert.
				ControllersIDs ct = new ControllersIDs();
				foreach (DataRow row in iControllersTable.Rows)
				{

					try
					{
						int res;
						string ss = row["HouseNumber"].ToString();
						// Int32.TryParse with default styles allows surrounding spaces. For
						// example, " 12" passes, the number 12 goes into the in-memory list, and "
						// 12" is stored as the ID. Rows that do not parse are skipped without any
						// log.
						if (Int32.TryParse(ss, out res))
						{
							ErrorHandler.DebugMessage("Add the number " + ss + " To list of connected controllers");
							cLastDataSentToPowerBoard.Instance.InsertControllerIDToArrayOfControllers(res);
							ct.ControllerId = ss;
							controllersIdsTable.Insert(ct);
						}

					}
					catch (Exception ex)
					{
						// A failing row is logged and the loop goes on with the next one.
						ErrorHandler.ProcessException(ex);
					}
				}

			}
			catch (Exception ex)
			{
				ErrorHandler.ProcessException(ex);
			}
		}


		/// <summary>
		/// Returns the encrypted hardware profile table, or an empty string on failure. Callers
		/// treat that empty string as their error signal.
		/// </summary>
		public string GetHardwareProfileTable()
		{
			string strRes = string.Empty;
			DataSet ds = null;
			try
			{

				DataTable h = ObjectFactory.CreateType<DbHardwareProfile>().GetDataTable();
				ds = new DataSet();
				ds.Tables.Add(h);
				strRes = clsCryptoHelper.EncryptFromDataSet(ds);
			}
			catch (Exception ex)
			{
				ErrorHandler.ProcessException(ex);
			}
			finally
			{
				// Clearing Tables detaches the DataTable from this temporary DataSet. A DataTable
				// can belong to only one DataSet at a time.
				if (ds != null)
					ds.Tables.Clear();
			}
			return strRes;
		}

		/// <summary>
		/// A query value as the caller sent it: Mono's WCF cuts a value at its first '=' (a Base64 padding), so it is read again
		/// from the request's own query, split at the first '=' and unescaped ('+' stays '+').
		/// </summary>
		private static string QueryValue(string name, string parsed)
		{
			// There is no web operation context when the method is called outside a WCF web
			// request; the value parsed by WCF is then used as is.
			var match = System.ServiceModel.Web.WebOperationContext.Current?.IncomingRequest.UriTemplateMatch;
			if (match == null)
				return parsed;
			// The first pair whose name matches, ignoring case, wins. Only the first '=' separates
			// name from value, so a pair "x=abc==" with name "x" yields "abc==".
			foreach (string pair in match.RequestUri.Query.TrimStart('?').Split('&'))
				if (pair.StartsWith(name + "=", StringComparison.OrdinalIgnoreCase))
					return Uri.UnescapeDataString(pair.Substring(name.Length + 1));
			return parsed;
		}

		/// <summary>
		/// Builds the encrypted reply for a read request. Each case copies one or more stored
		/// tables into a temporary DataSet, encrypts it into DataStr and detaches the tables again.
		/// Failures add ErrorHandlingRequest and leave DataStr empty. Types without a case return
		/// an empty DataStr with no error code.
		/// </summary>
		public clsAlarmSystemResponse GetAlarmSystemNotification(Enums.eAlarmSystemDataTypes RequestedType, string strEncryptedParams)
		{
			// The parameter is reread from the raw query so that Base64 values keep their trailing
			// '=' padding.
			strEncryptedParams = QueryValue("strEncryptedParams", strEncryptedParams);
			var Response = new clsAlarmSystemResponse();
			string encryptedRes = string.Empty;
			switch (RequestedType)
			{
				// The reply holds two tables in order: power boards first, then the hardware
				// profile.
				case Enums.eAlarmSystemDataTypes.PowerBoardInformation:

					DataSet dsPowerBoard = null;
					try
					{
						DataTable dtPowerBoard = ObjectFactory.CreateType<DbPowerBoards>().GetDataTable();
						DataTable dtHardwareProfile = ObjectFactory.CreateType<DbHardwareProfile>().GetDataTable();
						dsPowerBoard = new DataSet();
						dsPowerBoard.Tables.Add(dtPowerBoard);
						dsPowerBoard.Tables.Add(dtHardwareProfile);
						encryptedRes = clsCryptoHelper.EncryptFromDataSet(dsPowerBoard);
					}
					catch (Exception ex)
					{
						ErrorHandler.ProcessException(ex);
						Response.LstErrors.Add(Enums.eAlarmSystemErrorTypes.ErrorHandlingRequest);
					}
					finally
					{
						if (dsPowerBoard != null)
							dsPowerBoard.Tables.Clear();
					}
					break;
				case Enums.eAlarmSystemDataTypes.OperatorsTable:

					DataSet dsOperatorsTable = null;
					try
					{
						DataTable dtOperatorsTable = ObjectFactory.CreateType<DbOperators>().GetDataTable();
						dsOperatorsTable = new DataSet();
						dsOperatorsTable.Tables.Add(dtOperatorsTable);
						encryptedRes = clsCryptoHelper.EncryptFromDataSet(dsOperatorsTable);
					}
					catch (Exception ex)
					{
						Response.LstErrors.Add(Enums.eAlarmSystemErrorTypes.ErrorHandlingRequest);
						ErrorHandler.ProcessException(ex);
					}
					finally
					{
						if (dsOperatorsTable != null)
							dsOperatorsTable.Tables.Clear();
					}
					break;

				case Enums.eAlarmSystemDataTypes.AlarmSettings:


					DataSet dsAlamSettings = null;
					try
					{
						DataTable dtAlarmSettings = ObjectFactory.CreateType<DbAlarmSettings>().GetDataTable();
						dsAlamSettings = new DataSet();
						dsAlamSettings.Tables.Add(dtAlarmSettings);
						encryptedRes = clsCryptoHelper.EncryptFromDataSet(dsAlamSettings);
					}
					catch (Exception ex)
					{
						Response.LstErrors.Add(Enums.eAlarmSystemErrorTypes.ErrorHandlingRequest);
						ErrorHandler.ProcessException(ex);
					}
					finally
					{
						if (dsAlamSettings != null)
							dsAlamSettings.Tables.Clear();
					}
					break;
				case Enums.eAlarmSystemDataTypes.ControllersIDs:

					DataSet ds = null;
					try
					{
						DataTable ControllersNumbers = ObjectFactory.CreateType<DbHouses>().GetDataTable();
						ds = new DataSet();
						ds.Tables.Add(ControllersNumbers);
						encryptedRes = clsCryptoHelper.EncryptFromDataSet(ds);
					}
					catch (Exception ex)
					{
						Response.LstErrors.Add(Enums.eAlarmSystemErrorTypes.ErrorHandlingRequest);
						ErrorHandler.ProcessException(ex);
					}
					finally
					{
						if (ds != null)
							ds.Tables.Clear();
					}
					break;
				case Enums.eAlarmSystemDataTypes.ConnectedConollers:
					DataSet ds2 = null;
					DataTable UConnectedControllersIds = null;
					try
					{
						UConnectedControllersIds = ObjectFactory.CreateType<DbPowerBoards>().GetDataTable();
						ds2 = new DataSet();
						ds2.Tables.Add(UConnectedControllersIds);
						encryptedRes = clsCryptoHelper.EncryptFromDataSet(ds2);
					}
					catch (Exception ex)
					{
						Response.LstErrors.Add(Enums.eAlarmSystemErrorTypes.ErrorHandlingRequest);
						ErrorHandler.ProcessException(ex);
					}
					finally
					{
						if (ds2 != null)
							ds2.Tables.Clear();
					}
					break;
				case Enums.eAlarmSystemDataTypes.DigitalInput:

					DataSet dsDigitalInput = null;
					DataTable dtDigitalInput = null;
					try
					{
						dtDigitalInput = ObjectFactory.CreateType<DbDigitalInput>().GetDataTable();
						dsDigitalInput = new DataSet();
						dsDigitalInput.Tables.Add(dtDigitalInput);
						encryptedRes = clsCryptoHelper.EncryptFromDataSet(dsDigitalInput);
					}
					catch (Exception ex)
					{
						Response.LstErrors.Add(Enums.eAlarmSystemErrorTypes.ErrorHandlingRequest);
						ErrorHandler.ProcessException(ex);
					}
					finally
					{
						if (dsDigitalInput != null)
							dsDigitalInput.Tables.Clear();
					}
					break;

				// This type and the three that follow all return the hardware profile table.
				case Enums.eAlarmSystemDataTypes.HardwareProfileInformation:
					encryptedRes = GetHardwareProfileTable();
					if (encryptedRes == string.Empty)
					{
						Response.LstErrors.Add(Enums.eAlarmSystemErrorTypes.ErrorHandlingRequest);
					}
					break;
				case Enums.eAlarmSystemDataTypes.getGeneralDecodersInformation:
					encryptedRes = GetHardwareProfileTable();
					if (encryptedRes == string.Empty)
					{
						Response.LstErrors.Add(Enums.eAlarmSystemErrorTypes.ErrorHandlingRequest);
					}
					break;
				case Enums.eAlarmSystemDataTypes.GetLanguage:
					encryptedRes = GetHardwareProfileTable();
					if (encryptedRes == string.Empty)
					{
						Response.LstErrors.Add(Enums.eAlarmSystemErrorTypes.ErrorHandlingRequest);
					}
					break;
				// The decrypted parameters drive the test call. A false result from the test adds
				// an error, and the hardware profile is still returned. The SMS, email and push
				// tests below follow the same pattern.
				case Enums.eAlarmSystemDataTypes.SendTestCall:
					try
					{
						DataSet dataSet_Test = clsCryptoHelper.DecryptToDataSet(strEncryptedParams);
						if (!ClsTestImplementation.Instance.ImplementCreatePhoneCall(dataSet_Test))
						{
							Response.LstErrors.Add(Enums.eAlarmSystemErrorTypes.ErrorHandlingRequest);
						}
						encryptedRes = GetHardwareProfileTable();
					}
					catch (Exception ex)
					{
						Response.LstErrors.Add(Enums.eAlarmSystemErrorTypes.ErrorHandlingRequest);
						ErrorHandler.ProcessException(ex);
					}
					break;
				// Runs the buzzer and relay test and returns an empty DataStr with no error code.
				case Enums.eAlarmSystemDataTypes.TestBuzzerAndRelay:
					ClsTestImplementation.Instance.ImplementSendTestMsg();
					break;

				// Returns the hardware profile table, and like the similar cases above, flags an
				// error when that comes back empty.
				case Enums.eAlarmSystemDataTypes.TestELRO:
					encryptedRes = GetHardwareProfileTable();
					if (encryptedRes == string.Empty)
					{
						Response.LstErrors.Add(Enums.eAlarmSystemErrorTypes.ErrorHandlingRequest);
					}
					break;
				case Enums.eAlarmSystemDataTypes.SendTestSMS:
					try
					{
						DataSet dataSet_Test = clsCryptoHelper.DecryptToDataSet(strEncryptedParams);
						if (!ClsTestImplementation.Instance.ImplementSendSMS(dataSet_Test))
						{
							Response.LstErrors.Add(Enums.eAlarmSystemErrorTypes.ErrorHandlingRequest);
						}
						encryptedRes = GetHardwareProfileTable();
					}
					catch (Exception ex)
					{
						Response.LstErrors.Add(Enums.eAlarmSystemErrorTypes.ErrorHandlingRequest);
						ErrorHandler.ProcessException(ex);
					}
					break;
				case Enums.eAlarmSystemDataTypes.SendTestEmail:
					try
					{
						ErrorHandler.DebugMessage("We were asked by user to send Test Email message");
						DataSet dataSet_Test = clsCryptoHelper.DecryptToDataSet(strEncryptedParams);
						if (!ClsTestImplementation.Instance.ImplementSendEmail(dataSet_Test))
						{
							Response.LstErrors.Add(Enums.eAlarmSystemErrorTypes.ErrorHandlingRequest);
						}
						encryptedRes = GetHardwareProfileTable();
					}
					catch (Exception ex)
					{
						Response.LstErrors.Add(Enums.eAlarmSystemErrorTypes.ErrorHandlingRequest);
						ErrorHandler.ProcessException(ex);
					}
					break;
				case Enums.eAlarmSystemDataTypes.SendPushTest:

					try
					{
						ErrorHandler.DebugMessage("We were asked by user to send push notification test");
						DataSet dataSet_Test = clsCryptoHelper.DecryptToDataSet(strEncryptedParams);
						if (!ClsTestImplementation.Instance.ImplementSendPush(dataSet_Test))
						{
							Response.LstErrors.Add(Enums.eAlarmSystemErrorTypes.ErrorHandlingRequest);
						}
						encryptedRes = GetHardwareProfileTable();
					}
					catch (Exception ex)
					{
						Response.LstErrors.Add(Enums.eAlarmSystemErrorTypes.ErrorHandlingRequest);
						ErrorHandler.ProcessException(ex);
					}
					break;
				case Enums.eAlarmSystemDataTypes.Language:
					DataSet languageDataSet = null;
					try
					{
						DataTable LanguageTable = ObjectFactory.CreateType<DBLanguages>().GetDataTable();
						languageDataSet = new DataSet();
						languageDataSet.Tables.Add(LanguageTable);
						encryptedRes = clsCryptoHelper.EncryptFromDataSet(languageDataSet);
					}
					catch (Exception ex)
					{
						Response.LstErrors.Add(Enums.eAlarmSystemErrorTypes.ErrorHandlingRequest);
						ErrorHandler.ProcessException(ex);
					}
					finally
					{
						if (languageDataSet != null)
							languageDataSet.Tables.Clear();
					}
					break;
				// Sends every allowed alarm type with an added IsDisabled column that defaults to
				// 0. Types currently in the disabled store are marked 1.
				case Enums.eAlarmSystemDataTypes.DisabledAlarms:
					try
					{
						var disabledAlarmsTable = ObjectFactory.CreateType<DBAllowedDisabledAlarms>().GetDataTable();
						// The new column is an Int32, is writable, and defaults to 0, so every row
						// starts as enabled before the marking below.
						DataColumn dcDisabled = new DataColumn();
						dcDisabled.ReadOnly = false;
						dcDisabled.DataType = Type.GetType("System.Int32");
						dcDisabled.Caption = "IsDisabled";
						dcDisabled.ColumnName = "IsDisabled";
						dcDisabled.DefaultValue = 0;
						disabledAlarmsTable.Columns.Add(dcDisabled);
						var PrevDisabledAlarms = ObjectFactory.CreateType<DbDisabledAlarmsExtended>();
						if (PrevDisabledAlarms.Count() > 0)
						{
							var strToFind = string.Empty;
							foreach (DisabledTypesTable item in PrevDisabledAlarms)
							{
								strToFind = string.Format("Alarm_List_{0}", item.TypeId);
								// Rows are matched by KeyInEnglish; for example, TypeId 17 looks
								// for "Alarm_List_17". SingleOrDefault throws when two rows share
								// that key, and the catch below turns that into
								// ErrorHandlingRequest.
								DataRow existingRow = disabledAlarmsTable.AsEnumerable().SingleOrDefault(r => r.Field<string>("KeyInEnglish") == strToFind);
								if (existingRow != null)
								{
									existingRow["IsDisabled"] = 1;
								}
							}
						}
						DataSet dsDisabledAlarme = new DataSet();
						dsDisabledAlarme.Tables.Add(disabledAlarmsTable);
						encryptedRes = clsCryptoHelper.EncryptFromDataSet(dsDisabledAlarme);
					}
					catch (Exception ex)
					{
						Response.LstErrors.Add(Enums.eAlarmSystemErrorTypes.ErrorHandlingRequest);
						ErrorHandler.ProcessException(ex);
					}
					break;
				default:
					break;
			}

			// DataStr stays empty when a case failed or the type has no case.
			Response.DataStr = encryptedRes;
			return Response;
		}

		/// <summary>
		/// Dispatches an encrypted write request to the handler for its type and returns the
		/// response that handler filled in.
		/// </summary>
		public clsAlarmSystemResponse SetAlarmSystemNotification(Enums.eAlarmSystemDataTypes RequestedType, string strEncDataSet)
		{
			// The payload is reread from the raw query parameter "MyDataSet" so that Base64
			// padding is kept.
			strEncDataSet = QueryValue("MyDataSet", strEncDataSet);
			var Response = new clsAlarmSystemResponse();
			// An empty payload ends the call with NODataReceived before any handler runs.
			if (strEncDataSet == null || strEncDataSet == string.Empty)
			{
				Response.LstErrors.Add(Enums.eAlarmSystemErrorTypes.NODataReceived);
				ErrorHandler.DebugMessage("Received no data from GUI");
				return Response;
			}
			switch (RequestedType)
			{
				// NoRequest and any type not listed below are answered with
				// RequestNotInParsingList, and nothing is changed.
				case Enums.eAlarmSystemDataTypes.NoRequest:
					Response.LstErrors.Add(Enums.eAlarmSystemErrorTypes.RequestNotInParsingList);
					ErrorHandler.DebugMessage("Received No request from GUI GUI");
					break;

				case Enums.eAlarmSystemDataTypes.SetOperatorsTable:
					ErrorHandler.DebugMessage("Set operatorsTable");
					SetOperatorsTable(strEncDataSet, Response);
					ErrorHandler.DebugMessage("Finished to Set operatorsTable Successfully");
					break;
				case Enums.eAlarmSystemDataTypes.SetAlarmSettings:
					SetAlarmsSettingsTable(strEncDataSet, Response);
					break;

				case Enums.eAlarmSystemDataTypes.SaveControllerIDs:
					ErrorHandler.DebugMessage("Received request from user to reset House scan");
					HandleSaveControllers(strEncDataSet, Response);
					break;
				case Enums.eAlarmSystemDataTypes.FarmName:
					ErrorHandler.DebugMessage("Set FarmName ");
					SetFarmName(strEncDataSet, Response);
					break;
				case Enums.eAlarmSystemDataTypes.SetDigitalInput:
					ErrorHandler.DebugMessage("Set digital input table ");
					SetDigitalInputTable(strEncDataSet, Response);
					break;
				case Enums.eAlarmSystemDataTypes.SetDisabledAlarms:
					ErrorHandler.DebugMessage("Set disabled alarm table");
					SetDisabledAlarmsTable(strEncDataSet, Response);
					break;
				case Enums.eAlarmSystemDataTypes.StartComPortTest:
					ErrorHandler.DebugMessage("StartComPortTest");
					StartComPortTest(strEncDataSet, Response);
					break;
				// Types handled only by GetAlarmSystemNotification also end up here.
				default:
					Response.LstErrors.Add(Enums.eAlarmSystemErrorTypes.RequestNotInParsingList);
					break;
			}
			return Response;
		}

		#endregion
	}
}
