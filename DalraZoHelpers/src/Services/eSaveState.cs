/*
 * Save states with implicit values; None is 0, then New 1, Modify 2, Delete 3.
 */
#region Using

using System.Xml.Serialization;


#endregion Using

namespace DalraZo.Helpers.Services
{
    public enum eSaveState { None, New, Modify, Delete }
}
