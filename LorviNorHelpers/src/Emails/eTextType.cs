/*
 * Distinguishes plain-text from HTML content, numbered from one.
 */
using System.Net.Mail;

namespace LorviNor.Helpers.Emails
{
    public enum eTextType
    {
        Text = 1,
        Html = 2
    }
}
