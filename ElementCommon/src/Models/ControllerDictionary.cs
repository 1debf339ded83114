namespace Element.Common.Models
{
    using System.Collections.Generic;

    /// <summary>
    /// Controller dictionary according to ID (key == ID)
    /// </summary>
    public class ControllerDictionary : Dictionary<int, Controller>
    {
        #region Ctors

        public ControllerDictionary()
            : base()
        {

        }
        #endregion
    }
}
