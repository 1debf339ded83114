/*
 * Declares a callback signature that receives a collector notification along with a list of data
 * collect log records.
 */
using System.Collections.Generic;
using SelleTor.Model;

namespace DalraZo.Core.Collect
{
    public delegate void OnDataCollectStateChangedEventHandler(CollectorNotificationEventArgs prmEvent, List<clsDataCollectLogRecord> prmQueLogRecords);
}
