/*
 * Defines the single operation a message transport offers, sending a header with content and
 * reporting success.
 */
namespace SMSEmailSenderCommon
{
    public interface ICommunicationClient
    {
        bool Send(string header, string content);
    }
}
