/*
 * Collects SMS requests from the inbox: each file named sms…$phone$request with the inbox
 * extension is deleted, and its request is added to that phone's list, in the order the files are
 * listed.
 */
namespace CommunicatorII
{
    using System;
    using System.Collections.Generic;
    using System.IO;
    using CommunicatorIICommon;
    public class SmsRequests : Dictionary<string, List<string>>
	{
		public IEnumerable<string> Phones
		{
			get
			{
				return Keys;
			}
		}

        // ReSharper disable once InconsistentNaming
        private readonly ConfigContainer _container = ObjectFactory.Container;
		public SmsRequests()
		{
			foreach(string fileName in Directory.GetFiles(_container.MyFolder.InBox))
			{
				try
				{
					string name = Path.GetFileName(fileName) ?? string.Empty;
					if (!name.ToLower().StartsWith("sms"))
						continue;
					if (!name.ToLower().EndsWith(_container.MyFolder.InBox.Ext))
						continue;
					// ReSharper disable once PossibleNullReferenceException
					FileExtensions.SafeDelete(fileName);
					// Unlike the lower-cased checks above, the split uses the original name, so
					// phone and request keep their case; fewer than three parts throws, and the
					// deleted file's request is only logged.
					string[] file = name.Split(new[] { '$' }, StringSplitOptions.RemoveEmptyEntries);
					string phone = file[1];
					string request = file[2];
					if (!ContainsKey(phone))
					{
						var newList = new List<string>();
						Add(phone, newList);
					}
					this[phone].Add(request);
				}
				catch (Exception e)
				{
					ErrorHandler.ProcessException(e);
				}
			}
		}
	}
}
