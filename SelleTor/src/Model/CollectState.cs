/*
 * Defines the collection-type and collection-lifecycle enumerations used by the model.
 */
using System;

namespace SelleTor.Model
{
	public enum CollectTypeEnum
	{
		MainScreen,
		History
	}
	public enum CollectStateEnum
	{
		Starting, Started, Cancelling, Cancelled, Progress, FileSent, FileSendingFailed, Completed, Failed
	}
}
