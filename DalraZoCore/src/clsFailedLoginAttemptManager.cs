/*
 * Tracks failed logins per username and suspends a user once too many failures fall within a
 * recent window. AddFailedUserLoginAttempt records each failure's time and sets a block-until time
 * when the count in the window reaches the limit. IsUserSuspended reports whether that time is
 * still ahead; once it has passed, it clears both the block and the failure history. Each user's
 * entry is locked while its list or block time changes, and entries are shared through a
 * concurrent dictionary.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;

namespace DalraZo.Core
{
    public class clsFailedUserLoginAttempts
    {
        public string Username { get; set; }
        public DateTime? BlockUntillDT { get; set; }

        public List<DateTime> LstFailedLogins { get; set; }

        public clsFailedUserLoginAttempts(string prmUsername)
        {
            this.Username = prmUsername;
            LstFailedLogins = new List<DateTime>();
        }
    }

    public class clsFailedLoginAttemptManager
    {
        private ConcurrentDictionary<string, clsFailedUserLoginAttempts> DicFailedLoginAttempt { get; set; }

        /// <summary>
        /// With these defaults, 10 failures within the last 5 minutes block the user for 20
        /// minutes.
        /// </summary>
        private int MaxAttemptsUntilBlock = 10;
        private int AttemptsPeriodInMinutesUntilBlock = 5;
        private int BlockUserNumMinutes = 20;

        public clsFailedLoginAttemptManager()
        {
            DicFailedLoginAttempt = new ConcurrentDictionary<string, clsFailedUserLoginAttempts>();
        }


        public bool IsUserSuspended(string prmUsername)
        {
            bool ret = false;
            if (DicFailedLoginAttempt.ContainsKey(prmUsername) == true)
            {
                clsFailedUserLoginAttempts item = null;
                if (DicFailedLoginAttempt.TryGetValue(prmUsername, out item))
                {
                    if (item.BlockUntillDT != null && item.BlockUntillDT.HasValue)
                    {
                        if (item.BlockUntillDT > DateTime.Now)
                        {
                            ret = true;
                        }
                        else
                        {
                            // Resetting an expired block also empties the history, so the earlier
                            // failures cannot immediately re-trigger a block.
                            lock (item)
                            {
                                item.BlockUntillDT = null;
                                item.LstFailedLogins.Clear();
                            }
                        }
                    }
                }
            }

            return ret;
        }

        public void AddFailedUserLoginAttempt(string prmUsername)
        {
            clsFailedUserLoginAttempts item = null;
            if (DicFailedLoginAttempt.ContainsKey(prmUsername) == true)
            {
                DicFailedLoginAttempt.TryGetValue(prmUsername, out item);
            }
            else
            {
                item = new clsFailedUserLoginAttempts(prmUsername);
                // TryAdd fails if another thread added this username after the ContainsKey check;
                // reusing that entry keeps both threads' failures in one list.
                if (!DicFailedLoginAttempt.TryAdd(prmUsername, item))
                {
                    item = DicFailedLoginAttempt[prmUsername];
                }

            }

            if (item != null)
            {
                lock (item)
                {
                    item.LstFailedLogins.Add(DateTime.Now);
                    // Only failures newer than 5 minutes are counted, though older ones stay in
                    // the list until a reset; for example, the tenth failure inside 5 minutes
                    // blocks the user.
                    if (item.LstFailedLogins.Where(ee => ee > DateTime.Now.AddMinutes(-AttemptsPeriodInMinutesUntilBlock)).ToList().Count >= MaxAttemptsUntilBlock)
                    {
                        // A further failure while the count in the window is still at or above the
                        // limit moves the block end to 20 minutes from that failure.
                        item.BlockUntillDT = DateTime.Now.AddMinutes(BlockUserNumMinutes);
                    }
                }
            }

        }
    }
}
