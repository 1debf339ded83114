/*
 * Keeps a process-wide cache of which controller numbers exist, plus the last telephone number and
 * country of installation, shared through the lazily created Instance. Controller flags sit in a
 * 70-slot bool array indexed by controller number. bIsControllerExist reloads that array from the
 * database only when no slot from 1 upward is set, so an empty cache refills on the next lookup.
 * The Is...Changed methods compare a value with the cached one and store it when it differs. The
 * Get... methods refresh from database tables and fall back to the cached value on errors.
 */
using System;
using System.Linq;
using System.ServiceModel;
using System.ServiceModel.Activation;
using CommunicatorIICommon;

namespace CommunicatorII
{
    public class cLastDataSentToPowerBoard
    {
        public cLastDataSentToPowerBoard() { }

        private static cLastDataSentToPowerBoard instance;
        private string mstr_TelNumber = string.Empty;
        private int m_nCountryOfInstallation = 24;
        /// <summary>
        /// Sized from the static field, which is initialized before any instance is built.
        /// </summary>
        private bool[] ArrayOfControllers = new bool[ControllersArraySize];

        private static Object syncRoot = new Object();
        private static int ControllersArraySize = 70;

        public int GetArrayOfControllersSize() {
            return ControllersArraySize;
        }

        public void InsertControllerIDToArrayOfControllers(int nControllerNumber)
        {
            // Accepts 1 to 69. Zero and anything at or above the size are only logged.
            if (nControllerNumber > 0 && nControllerNumber < ControllersArraySize)
            {
                ArrayOfControllers[nControllerNumber] = true;
            }
            else {
                ErrorHandler.ErrorMessage("Received controller number of of range");
            }
        }

        public bool bDoWeHaveAtleastOneController()
        {
            // Starts at slot 1, the lowest number InsertControllerIDToArrayOfControllers accepts.
            for (int i = 1; i < ControllersArraySize; i++)
            {
                if (ArrayOfControllers[i])
                {
                    return true;
                }
            }
            return false;
        }

        public bool LoadControllersFromDb()
        {
            bool bSomethingExist = false;
            
            try
            {
                // Cleared first so the array holds only the rows read now.
                Array.Clear(ArrayOfControllers, 0, ArrayOfControllers.Length);
                DbControllersIds dbControllers = ObjectFactory.CreateType<DbControllersIds>();
                if (dbControllers.Count() > 0) {

                    foreach (ControllersIDs controllerid in dbControllers) {
                        try
                        {
                            int ControllerId = 0;
                            // Ids that fail to parse are skipped. A parsed id outside 0..69 throws
                            // on the index; the inner catch logs it and the loop moves to the next
                            // row.
                            if(int.TryParse(controllerid.ControllerId, out ControllerId)){
                                ArrayOfControllers[ControllerId] = true;
                                bSomethingExist = true;
                            }
                        }
                        catch (Exception ex) {
                            ErrorHandler.ProcessException(ex);
                        }
                    }
                }
                // True only when at least one row was stored. An empty table or an error gives
                // false.
                return bSomethingExist;
            }
            catch (Exception ex)
            {
                ErrorHandler.ProcessException(ex);
            }

            return bSomethingExist;
        }


        public bool bIsControllerExist(int nControllerNumber)
        {
            // An array that already holds any flag is not reloaded. If only 5 is set, asking about
            // 7 returns false without reading the database.
            if (!bDoWeHaveAtleastOneController())
            {
                //refresh the local array
                LoadControllersFromDb();
            }
            return ArrayOfControllers[nControllerNumber];
        }

        public void ClearArrayOfControllers()
        {
            ErrorHandler.DebugMessage("Clear the array ArrayOfControllers");
            Array.Clear(ArrayOfControllers, 0, ArrayOfControllers.Length);
        }

        public bool IsTelNumberChanged(string strTelNumber)
        {
            // Comparing also stores the new value: passing "555" twice returns true, then false.
            if (mstr_TelNumber.Equals(strTelNumber)) return false; else { mstr_TelNumber = strTelNumber; return true; }
        }

        public bool IsCountryOfInstallationChanged(int nCountryOfInstallation)
        {
            if (m_nCountryOfInstallation.Equals(nCountryOfInstallation)) return false; else { m_nCountryOfInstallation = nCountryOfInstallation; return true; }
        }


        public string GetTelNumber()
        {
            try {
                    DbOperators Dt_db = ObjectFactory.CreateType<DbOperators>();
                    if (Dt_db.Count() > 0) {
                        // Only the first row's PhoneNumber is used. An empty table returns an
                        // empty string and leaves the cached number as it was.
                        mstr_TelNumber = Convert.ToString(Dt_db.GetDataTable().Rows[0]["PhoneNumber"]);
                        return mstr_TelNumber;
                    }
            }
            catch (Exception ex)
            {
                ErrorHandler.ProcessException(ex);
                return (mstr_TelNumber);
            }
            return (string.Empty);
        }

        public int GetCountryOfInstallation()
        {
            try
            {
                    DbAlarmSettings lcl_db = ObjectFactory.CreateType<DbAlarmSettings>();
                    // Reads the first row; with no rows the indexer throws and the catch returns
                    // the cached value.
                    m_nCountryOfInstallation = Convert.ToInt32(lcl_db.GetDataTable().Rows[0]["CountryOfInstallation"]);
                    return m_nCountryOfInstallation;
            }
            catch (Exception ex)
            {
                ErrorHandler.ProcessException(ex);
                return (m_nCountryOfInstallation);
            }
        }

        public static cLastDataSentToPowerBoard Instance
        {
            get
            {
                // The outer check skips the lock once the instance exists. The inner check stops
                // two threads that both saw null from building two instances.
                if (instance == null)
                {
                    lock (syncRoot)
                    {
                        if (instance == null)
                            instance = new cLastDataSentToPowerBoard();
                    }
                }
                return instance;
            }
        }

    }
}
