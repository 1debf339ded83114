using System.Linq;
using System.Net.Mail;


namespace DalraZo.Helpers.Emails
{
    /// <summary>
    /// Encapsulates an e-mail message.
    ///
    /// </summary>
    public class clsEmailData
    {
        #region CLASS CTOR

        /// <summary>

        /// Creates an email message.

        /// </summary>

        /// <param name="from">The sender's email address.</param>

        /// <param name="to">The recipient's email address. To specify multiple recipients, use
        /// a comma between each recipient.</param>

        /// <param name="cc">The Cc email address. To specify multiple recipients, use a comma
        /// between each recipient.</param>

        /// <param name="bcc">The Bcc email address. To specify multiple recipients, use a comma
        /// between each recipient.</param>

        /// <param name="replyTo">The Reply-To email address. Set to null if reply-to
        /// functionality is not need, or to employ the FROM email value.</param>

        /// <param name="subject">The message subject.</param>

        /// <param name="body">The message body.</param>

        /// <param name="bodyTextType">The text type of the message body: HTML or Plain.</param>

        /// <param name="attachments">The attachments to the message. Set to null if
        /// attachments are not required.</param>

        public clsEmailData(string from, string to, string cc, string bcc, string replyTo, string subject, string body,

        eTextType bodyTextType, string[] attachments)
        {
            insertParams(from, to, cc, bcc, replyTo, subject, body, bodyTextType, attachments);
        }
        public clsEmailData(string from, string to, string cc, string bcc, string replyTo, string subject, string body,

        eTextType bodyTextType)
        {
            insertParams(from, to, cc, bcc, replyTo, subject, body, bodyTextType, null);
        }
        public clsEmailData(string from, string to, string cc, string bcc, string subject, string body,

        eTextType bodyTextType)
        {
            insertParams(from, to, cc, bcc, null, subject, body, bodyTextType, null);
        }

        #endregion

        #region PROPERTIES
        /// <summary>
        /// The sender's email address.
        /// </summary>
        public string From { get; set; }

        /// <summary>
        /// The recipient's email address. To specify multiple recipients, use a
        /// comma between each recipient.
        /// </summary>
        public string To { get; set; }

        /// <summary>
        /// The Cc email address. To specify multiple recipients, use a comma
        /// between each recipient.
        /// </summary>
        public string Cc { get; set; }

        /// <summary>
        /// The Bcc email address. To specify multiple recipients, use a comma
        /// between each recipient.
        /// </summary>
        public string Bcc { get; set; }

        /// <summary>
        /// The Reply-To email address.
        /// </summary>
        public string ReplyTo { get; set; }

        /// <summary>
        /// The message subject.
        /// </summary>
        public string Subject { get; set; }

        /// <summary>
        /// The message body.
        /// </summary>
        public string Body { get; set; }

        /// <summary>
        /// The text type of the message body: HTML or Plain.
        /// </summary>
        public eTextType BodyTextType { get; set; }

        /// <summary>
        /// The message attachments.
        /// </summary>
        public string[] Attachments { get; set; }

        /// <summary>
        /// The priority of the message. Default: MailPriority.Normal.
        /// </summary>
        public System.Net.Mail.MailPriority Priority { get; set; }

        private void insertParams(string from, string to, string cc, string bcc, string replyTo, string subject, string body,

        eTextType bodyTextType, string[] attachments)
        {
            this.From = from;
            this.To = to;
            this.Cc = cc;
            this.Bcc = bcc;
            this.ReplyTo = replyTo;
            this.Subject = subject;
            this.Body = body;
            this.BodyTextType = bodyTextType;
            this.Attachments = attachments;
            this.Priority = System.Net.Mail.MailPriority.Normal;
        }
        #endregion
    }
}
