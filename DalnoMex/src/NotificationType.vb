''' <summary>
''' NT_Message is 0 and is what an unset type reads as.
''' </summary>
Public Enum NotificationType As Integer
    NT_Message 'General Notification User dont have to check it
    NT_Error 'Important user have to call the suplier.
    NT_Warning 'User should hva to pay attention to this notification.
End Enum
