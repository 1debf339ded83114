/*
 * Holds one user's login name, password and whether that user has read-only access, each taken
 * from the constructor.
 */
namespace Element.Common.Models
{
    public class User
    {
        public string Username;
        public string Password;
        public bool IsReadOnlyPermissions;

        public User(string Username,string Password, bool IsReadOnly)
        {
            this.Username = Username;
            this.Password = Password;
            this.IsReadOnlyPermissions = IsReadOnly;
        }
    }
}
