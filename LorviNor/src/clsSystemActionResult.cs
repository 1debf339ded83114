using System.Collections.Generic;

namespace LorviNor
{
    /// <summary>
    /// A class containing additional information as a result of action performed by one of the methods in the 'LorviNor' project.
    /// </summary>
    public class clsSystemActionResult
    {
        public bool IsSucceed { get; set; }
        public object ReturnValue { get; set; }
        public bool IsCriticalError { get; set; }
        public string ErrorMessage { get; set; }
        public List<string> LstLogMessages { get; set; }

        public clsSystemActionResult()
        {
            this.LstLogMessages = new List<string>();
        }
    }
}
