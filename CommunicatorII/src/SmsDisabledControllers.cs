/*
 * Handles operator SMS commands that disable a controller's alarms. The base constructor scans the
 * inbox for command files, deletes each one it accepts, checks the sender against the operators
 * table and groups the allowed requests by phone. The extended class's Send then works through
 * those requests, sending each controller its command once and filing each phone and controller
 * pair under Disabled or Failed. A controller already handled is filed in the same group for later
 * phones without being sent again.
 */
namespace CommunicatorII
{
	using System;
	using System.Collections.Generic;
	using System.IO;
	using System.Linq;
	using Bootstrap;
	using CommunicatorIICommon;
	public class SmsDisabledControllers
	{
        /// <summary>
        /// Live dictionaries mapping phone to controllers, filled only by
        /// SmsDisabledControllersExtended.Send.
        /// </summary>
        public Dictionary<string, HashSet<string>> Disabled
		{
            get
            {
                return _disabledControllers;
            }
		}

		public Dictionary<string, HashSet<string>> Failed
		{
            get
            {
                return _failedControllers;
            }
		}

		#region Privates
		protected readonly CollectionControllers _disabledControllers = new CollectionControllers();
		protected readonly CollectionControllers _failedControllers = new CollectionControllers();
		/// <summary>
		/// Requests accepted by the constructor, mapping phone to controllers; this is the input
		/// Send works through.
		/// </summary>
		protected CollectionControllers _newControllers = new CollectionControllers();
		// ReSharper disable once InconsistentNaming
        private readonly ConfigContainer _container = ObjectFactory.Container;

	    /// <summary>
	    /// Compares the last nine characters of both numbers, so 00123456789 becomes 123456789, and
	    /// a number shorter than nine characters never matches. The first matching operator
	    /// decides, so if its ResetMaster is not 1, later operators are not checked.
	    /// </summary>
	    private bool IsOperatorAllowedToResetController(string phoneNumber)
	    {
	        if (phoneNumber.Length > 9)
	            phoneNumber = phoneNumber.Substring(phoneNumber.Length - 9);
	        foreach (OperatorsTable op in ObjectFactory.CreateType<DbOperators>())
	        {
	            if (op.SMSNumber != null && op.SMSNumber.Length >= 9 && op.SMSNumber.Substring(op.SMSNumber.Length - 9) == phoneNumber)
	            {
	                if (op.ResetMaster == 1)
                        return true;
                    ErrorHandler.DebugMessage("phoneNumber " + phoneNumber + " is not allowed to reset controllers");
                    return false;
                }
	        }
	        return false;
	    }
		#endregion

		public SmsDisabledControllers()
		{
            DbEvents dbEvents = ObjectFactory.CreateType<DbEvents>();
			ErrorHandler.DebugMessage("SmsDisabledControllers called + folder  = " + _container.MyFolder.InBox);
			foreach (string fileName in Directory.GetFiles(_container.MyFolder.InBox))
			{
				try
				{
					ErrorHandler.DebugMessage("fileName = " + fileName);
					string name = Path.GetFileName(fileName);
					if (string.IsNullOrEmpty(name))
						continue;
					name = name.ToLower();
                    // The name is already lower-cased here; after the prefix it must carry the
                    // phone and the controller, separated by '$'.
                    if (!name.StartsWith("CommIIcommand", StringComparison.OrdinalIgnoreCase))
						continue;
					if (!name.EndsWith(_container.MyFolder.InBox.Ext))
						continue;
					// The file is deleted before parsing, so a name with fewer than three '$'
					// parts throws below and its request is dropped, only logged.
					FileExtensions.SafeDelete(fileName);
					// ReSharper disable once PossibleNullReferenceException
					string[] file = name.Split(new[] { '$' }, StringSplitOptions.RemoveEmptyEntries);
					string phone = file[1];
					string controller = file[2];
			        if (IsOperatorAllowedToResetController(phone))
			        {
			            _newControllers.AddPhone(phone, controller);
			            // Logs the phone's whole controller set so far, not only the controller
			            // just added.
			            dbEvents.AddResetRequest(phone, _newControllers[phone]);
			        }
			        else
			        {
			            dbEvents.AddUnAuthorizedResetRequest(phone);
			        }       
				}
				catch (Exception e)
				{
					ErrorHandler.ProcessException(e);
				}
			}
		}

		/// <summary>
		/// Per-phone controller sets plus one flat set of every controller added under any phone,
		/// which IsAddedController searches.
		/// </summary>
		protected class CollectionControllers :
		Dictionary<string, HashSet<string>>
		{
            readonly HashSet<string> Controllers = new HashSet<string>(); 

            public void AddPhone(string addedPhone, string controller)
            {
                if (!ContainsKey(addedPhone))
                    Add(addedPhone, new HashSet<string>());
                this[addedPhone].Add(controller);
                Controllers.Add(controller);
            }

		    public bool IsAddedController(string controller)
		    {
		        return Controllers.Contains(controller);
		    }
		}
	}
	public class SmsDisabledControllersExtended: SmsDisabledControllers
	{
        readonly DbHouses _houses = ObjectFactory.CreateType<DbHouses>();
		/// <summary>
		/// Checks run in order: already failed, then already disabled, then unknown controller,
		/// which fails without sending; only a new, known controller reaches SyncConnector.
		/// </summary>
		void Send(string phone, string controller)
		{
			if (_failedControllers.IsAddedController(controller))
			{
				_failedControllers.AddPhone(phone, controller);
				return;
			}
			if (_disabledControllers.IsAddedController(controller))
			{
				_disabledControllers.AddPhone(phone, controller);
				return;
			}
			if (!_houses.Any(house => (house.UniversalId() == controller)))
			{
				_failedControllers.AddPhone(phone, controller);
				return;
			}

			ErrorHandler.DebugMessage(phone + " sent command set/disable to controller " + controller);
			string request = MyResources.PrepareAlarmCommand(controller);
			request = request.Replace(@"PutIDHere", controller);
			try
			{
                ErrorHandler.DebugMessage("Because of user request delete all Active alarms that are connected to controller number " + controller);
                // Runs before the command is sent, so the house's active alarms are disabled even
                // if the send then fails; a non-numeric controller makes int.Parse throw, and the
                // catch below records it as failed.
                DeleteAlarmsFromActiveAlarmsBecauseOfUserRequest(controller);
				// A null reply counts as failed and any other reply as disabled.
				if (SyncConnector.Send("CommIIcommand$" + controller, request) == null)
					_failedControllers.AddPhone(phone, controller);
				else
					_disabledControllers.AddPhone(phone, controller);
			}
			catch
			{
				_failedControllers.AddPhone(phone, controller);
			}
		}

        /// <summary>
        /// Uses the first house whose ControllerID equals the number; if none matches, the method
        /// does nothing.
        /// </summary>
        private void DeleteAlarmsFromActiveAlarmsBecauseOfUserRequest(string controller)
        {
            int houseId = -1;
            foreach (HousesTable house in _houses)
            {
                if (house.ControllerID == int.Parse(controller))
                {
                    houseId = house.ID;
                    break;
                }
            }

            if (houseId == -1)
            {
                return;
            }

            DbActiveAlarmsExtended dbActiveAlarms = ObjectFactory.CreateType<DbActiveAlarmsExtended>();
            foreach (ActiveAlarmsTable activeAlarm in dbActiveAlarms)
            {
                if (activeAlarm.HouseId == houseId)
                {
                    dbActiveAlarms.DisableAlarm(activeAlarm, HistoryTable.DisabledMode.DisabledByOperator);
                }
            }
        }


        /// <summary>
        /// Call after construction; walks every phone and controller the constructor accepted.
        /// </summary>
        public void Send()
		{
			ErrorHandler.DebugMessage("send command set/disable to controllers");
			_newControllers.ForEach(one =>
				one.Value.ForEach(controller => Send(one.Key,controller)));
		}
	}
}
