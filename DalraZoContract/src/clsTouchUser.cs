/*
 * A touch user's login name and the name shown for it.
 */
namespace DalraZo.Contract
{
    public class clsTouchUser
    {
        public string UserName { get; set; }

        public string UserDisplayName { get; set; }
    }
}
