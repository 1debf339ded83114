/*
 * Holds one controller's raw fields, where int.MinValue marks a field as not set; Done is true
 * only after ID, Type and Status have all been assigned.
 */
namespace CommunicatorII
{
    public class RawPowerController
    {
        public int ID = int.MinValue;
        public int Type = int.MinValue;
        private int _status = int.MinValue;

        public int NumberOfRooms;
        public bool Status { get { return _status == 1; } set { _status = value ? 1 : 0; } }

        public bool Done
        {
            get
            {
                return (ID != int.MinValue
                        && Type != int.MinValue
                        && _status != int.MinValue);
            }
        }
    }
}
