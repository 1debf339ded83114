namespace DalraZo.Contract.VelvonoUsers.Enums
{
    /// <summary>The e-mails of the user engine (clsMngIns_Email.SendMail picks the template and subject by it).</summary>
    public enum eMailType
    {
        SendUserInvitation,
        SendNonUserInvitation,
        SendResetPassword,
        SendAccountCreated,
        SendUserCreated,
        SendCommboxAlarmEmail,
        // The alarm relay (SendAlarmsEmail) names the Commbox alarm e-mail so: same mail, same template.
        Notification_When_Gateway_Is_Alarming = SendCommboxAlarmEmail,
    }
}
