/*
 * Holds one process-wide counter behind a lazily created shared instance; callers increment, read
 * and reset it.
 */
namespace CommunicatorII
{
    public class LostCommManagment
    {
        private static LostCommManagment instance;
        public int GetCounter()
        {
            return m_counter;
        }
        public void IncreaseCounter()
        {
            m_counter++;
        }
        public void SetCounterToZero()
        {
            m_counter = 0;
        }
        public static LostCommManagment Instance
        {
            get
            {

                if (instance == null)
                {
                    lock (syncRoot)
                    {
                        instance = new LostCommManagment();
                    }
                }
                return instance;
            }
        }
        public LostCommManagment() { }

        private static object syncRoot = new object();
        /// <summary>
        /// Static, so every instance, including ones made through the public constructor, shares
        /// the same count.
        /// </summary>
        static int m_counter = 0;
    }
}
