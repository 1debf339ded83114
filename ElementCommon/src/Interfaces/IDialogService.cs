/*
 * User dialogs: edit an XML request string and return the result, or show a message.
 */
namespace Element.Common.Interfaces
{
    public interface IDialogService
    {
        string ShowEditXmlRequestDialog(string xmlString);

        void ShowMessage(string msg);
    }
}
