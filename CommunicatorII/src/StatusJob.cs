/*
 * Brings the active statuses in line with the statuses just parsed. Active statuses that no longer
 * appear in the parsed set are disabled, every parsed status is passed to StatusMessages and sent,
 * and then each one is inserted or updated in the active set. The removal runs first, so it
 * compares against the previous active set before new statuses are added.
 */
using System;
using CommunicatorIICommon;
using Quartz;

using Bootstrap;

namespace CommunicatorII
{
    public class StatusJob : IJob
    {
        private DbActiveStatusesExtended _activeStatuses;
        private RawStatusesProcessed _rawStatuses;

        /// <summary>
        /// An active status is kept only when some parsed record has the same house, type and
        /// value. A status whose value changed is therefore disabled here and comes back through
        /// AddNewStatusesToActive.
        /// </summary>
        private void RemoveVanishedActiveStatuses()
        {
            bool exists = false;

            foreach (ActiveStatusesTable one in _activeStatuses)
            {
                exists = false;
                foreach (ProcessedStatusRecord two in _rawStatuses)
                {
                    if (two.HouseId == one.HouseId && two.TypeId == one.Type && two.Value == one.Value)
                    {
                        exists = true;
                        break;
                    }
                }

                if (!exists)
                {
                    _activeStatuses.DisableRawStatus(one);
                }
            }
        }

        public void AddNewStatusesToActive()
        {
            _rawStatuses.ForEach(one =>
            {
                _activeStatuses.InsertOrUpdateRawStatus(one);
            });

        }


        /// <summary>
        /// Every parsed status is added each cycle, not only new ones.
        /// </summary>
        private void PrepareMessages()
        {
            StatusMessages newMessages = new StatusMessages();
            _rawStatuses.ForEach(one =>
            {
                newMessages.Add(one);
            });
            ErrorHandler.DebugMessage("In function PrepareMessages");
            newMessages.SendMessages();
        }


        public void Execute(IJobExecutionContext context)
        {
            ErrorHandler.DebugMessage("Status Job one cycle.");
            try
            {
                _activeStatuses = ObjectFactory.CreateType<DbActiveStatusesExtended>();
                _rawStatuses = ObjectFactory.CreateType<RawStatusesProcessed>();
                ErrorHandler.DebugMessage("Status Job Got " + _rawStatuses.Count + " statuses from parser ");

                RemoveVanishedActiveStatuses();
                PrepareMessages();
                AddNewStatusesToActive();
            }
            catch (Exception ex)
            {
                ErrorHandler.ErrorMessage("Status Job one cycle failed. " + ex);
                ErrorHandler.ProcessException(ex);
            }
        }
    }
}
