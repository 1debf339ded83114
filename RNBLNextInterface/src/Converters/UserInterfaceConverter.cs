/*
 * Converts a user into clsUser by passing username, password and read-only flag to its constructor
 * by position. A null input yields an empty clsUser.
 */
using Element.Common.Models;
using Velvono.Interfaces.Models;

namespace RNBLNext.Interface.Converters {
    public class UserInterfaceConverter : BaseConverter<User, clsUser> {
        public override clsUser Convert(User entityFrom) {
            if (entityFrom == null)
                return new clsUser();

            return new clsUser(entityFrom.Username, entityFrom.Password, entityFrom.IsReadOnlyPermissions);
        }
    }
}
