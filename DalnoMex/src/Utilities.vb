' Provides a message box that can close or answer itself after a countdown, plus two comparers for
' sorting. cVelvonoMessageBox keeps text, title, buttons and seconds in fields that Show fills
' before blocking in MessageBox.Show. A System.Timers.Timer then fires once a second on a separate
' thread, finds the box by its title and counts the seconds down. ReverseComparer inverts the
' order given by an inner comparer or by IComparable values, and object_comparer orders objects,
' or one named member of them, through reflection.
Imports System.Reflection

Public Class cVelvonoMessageBox

    Dim message_text As String
    Dim message_title As String
    Dim WithEvents msg_timer As New Timers.Timer
    ''' <summary>
    ''' Seconds still to wait; the timer decrements it once per tick, and it persists between Show
    ''' calls.
    ''' </summary>
    Dim message_time As Integer
    Dim message_buttons As MessageBoxButtons

    Const WM_CLOSE = &H10
    Const WM_SETFOCUS = &H7
    Const WM_ACTIVATE = &H6
    Const WM_KEYDOWN = &H100

    Private Declare Function FindWindow Lib "user32" Alias "FindWindowA" (ByVal lpClassName As String, ByVal lpWindowName As String) As Integer
    Private Declare Function PostMessage Lib "user32" Alias "PostMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

    ''' <summary>
    ''' The timer is stopped here and starts only when Show is given a positive time.
    ''' </summary>
    Public Sub New(default_msg_time As Integer)
        message_time = default_msg_time
        msg_timer.Stop()
    End Sub

    Public Sub New()
        message_time = 5
        msg_timer.Stop()
    End Sub


    Public Property message As String
        Get
            Return message_text
        End Get
        Set(value As String)
            message_text = value
        End Set
    End Property


    Public Property title As String
        Get
            Return message_title
        End Get
        Set(value As String)
            message_title = value
        End Set
    End Property

    Public Property time As Integer
        Get
            Return message_time
        End Get
        Set(value As Integer)
            message_time = value
        End Set
    End Property


    ''' <summary>
    ''' The default time of -1 keeps the time set by the constructor or property; a time of -1 leaves
    ''' the timer off, so the box stays until the user answers.
    ''' </summary>
    Public Function Show(text As String, Optional message_display_time As Integer = -1, Optional caption As String = " Message", Optional buttons As MessageBoxButtons = MessageBoxButtons.OK _
                            , Optional icon As MessageBoxIcon = MessageBoxIcon.Error Or MessageBoxIcon.Stop, Optional defaultButton As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1 _
                            , Optional options As MessageBoxOptions = MessageBoxOptions.ServiceNotification) As DialogResult

        ' The product name is prefixed, and this full caption is the title the timer later
        ' searches for, for example ProductName & " Message".
        caption = My.Application.Info.ProductName & caption

        ' The stored time carries over between calls. A countdown that has run out leaves it at 0,
        ' so a later Show with the default -1 starts no timer.
        If message_display_time <> -1 Then message_time = message_display_time
        message_text = text
        message_title = caption
        message_buttons = buttons

        If message_time > 0 Then
            ' Ticks are one second apart, and the box is acted on at the tick after the count
            ' reaches 0. A time of 5 therefore acts after about six seconds.
            msg_timer.Interval = 1000
            msg_timer.Start()
        End If

        Return MessageBox.Show(text, caption, buttons, icon, defaultButton)

    End Function

    Private Sub msg_timer_Elapsed(sender As Object, e As Timers.ElapsedEventArgs) Handles msg_timer.Elapsed
        Dim intMsg_BOXHwnd As Integer

        ' The window is found by exact title. If the user already closed it, no handle is found
        ' and the timer stops, leaving the remaining count as it was.
        intMsg_BOXHwnd = FindWindow(Nothing, message_title)

        If intMsg_BOXHwnd = 0 Then
            msg_timer.Stop()
            Exit Sub
        End If

        If message_time = 0 Then
            ' A box with only OK is closed. Any other button set gets focus, activate and key-down
            ' messages instead of a close.
            If message_buttons = MessageBoxButtons.OK Then
                Call PostMessage(intMsg_BOXHwnd, WM_CLOSE, 0, 0)
            Else
                PostMessage(intMsg_BOXHwnd, WM_SETFOCUS, 0, 0)
                PostMessage(intMsg_BOXHwnd, WM_ACTIVATE, 0, 0)
                PostMessage(intMsg_BOXHwnd, WM_KEYDOWN, 13, 0)
            End If
            msg_timer.Stop()
        Else
            message_time -= 1
        End If
    End Sub
End Class

Public Class ReverseComparer : Implements IComparer

    Private comparer As IComparer

    Public Sub New()
    End Sub

    Public Sub New(ByVal comparer As IComparer)
        Me.comparer = comparer
    End Sub

    ''' <summary>
    ''' With an inner comparer the arguments are swapped. Otherwise x.CompareTo(y) is negated, or
    ''' y.CompareTo(x) is used when x is Nothing or not IComparable. For example, 1 against 2 gives
    ''' -(-1) = 1, so 2 sorts first.
    ''' </summary>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        If comparer IsNot Nothing Then
            Return comparer.Compare(y, x)
        Else
            If x IsNot Nothing AndAlso TypeOf x Is IComparable Then
                Return -DirectCast(x, IComparable).CompareTo(y)
            Else
                If y IsNot Nothing AndAlso TypeOf y Is IComparable Then
                    Return DirectCast(y, IComparable).CompareTo(x)
                Else
                    ' Also thrown when both arguments are Nothing and no inner comparer was given.
                    Throw New ArgumentException("Neither argument supports the IComparable interface")
                End If
            End If
        End If
    End Function

End Class

''' <summary>
''' Orders objects, placing Nothing first. With a member name it compares the public fields or
''' properties of that name; otherwise it compares the objects themselves.
''' </summary>
Public Class object_comparer
    Implements IComparer(Of Object)

    Dim compered_member As String
    Dim x_val, y_val As Object

    Sub New()
        compered_member = ""
    End Sub

    Sub New(comper_member As String)
        compered_member = comper_member
    End Sub

    Function Compare(x As Object, y As Object) As Integer Implements IComparer(Of Object).Compare

        ' Nothing values sort first, and two Nothing values are equal.
        If y Is Nothing And x Is Nothing Then Return 0
        If y Is Nothing Then Return 1
        If x Is Nothing Then Return -1

        If compered_member <> "" Then

            ' Compare the members given on calling
            x_val = Nothing
            y_val = Nothing
            ' Members are read only if y's type has public fields or properties; otherwise both
            ' values stay Nothing.
            If y.GetType.GetFields.Length > 0 OrElse y.GetType.GetProperties.Length > 0 Then
                Dim ytype As Type = y.GetType()
                Dim xtype As Type = x.GetType()

                ' get x, y members
                For Each ymember In ytype.GetMembers
                    If ymember.Name = compered_member Then
                        y_val = GetMemberValue(ymember, y)
                    End If
                Next

                For Each ymember In xtype.GetMembers
                    If ymember.Name = compered_member Then
                        x_val = GetMemberValue(ymember, x)
                    End If
                Next

            End If

        Else
            x_val = x
            y_val = y
        End If


        ' The operands are Object, so the comparison is late-bound and the two values must be
        ' types that VB can compare at run time, such as numbers, strings or dates.
        If x_val > y_val Then Return 1
        If x_val < y_val Then Return -1

        Return 0
    End Function

    ''' <summary>
    ''' Reads fields and non-indexed properties; any other member kind, including an indexed
    ''' property, gives Nothing.
    ''' </summary>
    Private Shared Function GetMemberValue(member As MemberInfo, obj As Object) As Object
        If TypeOf member Is FieldInfo Then Return CType(member, FieldInfo).GetValue(obj)
        If TypeOf member Is PropertyInfo AndAlso CType(member, PropertyInfo).GetIndexParameters.Length = 0 Then Return CType(member, PropertyInfo).GetValue(obj, Nothing)
        Return Nothing
    End Function

End Class
