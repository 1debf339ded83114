/*
 * Implements IDialogService without any user interaction: the edit dialog returns an empty string
 * and messages are discarded.
 */
using Element.Common.Interfaces;

namespace RNBLNext.Bootstrap
{
    class DialogServiceStub : IDialogService
    {
        public string ShowEditXmlRequestDialog(string xmlString)
        {
           return "";
        }

        public void ShowMessage(string msg)
        {
            
        }
    }
}
