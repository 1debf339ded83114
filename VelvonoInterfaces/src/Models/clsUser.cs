namespace Velvono.Interfaces.Models
{
    public class clsUser
    {
        public string Username;
        public string Password;
        public bool IsReadOnlyPermissions;

        public clsUser() { }

        public clsUser(string Username, string Password, bool IsReadOnly)
        {
            this.Username = Username;
            this.Password = Password;
            this.IsReadOnlyPermissions = IsReadOnly;
        }
    }
}
