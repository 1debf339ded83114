/*
 * Shows a standard modal message box that can dismiss itself after a countdown. Show records the
 * title, buttons and countdown, starts a one-second timer and then blocks in MessageBox.Show. On
 * each tick the timer looks the dialog up by its window title, and either lowers the shared
 * countdown or, at zero, posts window messages to dismiss it. The countdown field persists between
 * calls, so a later Show without an explicit time reuses whatever value the last one left.
 */
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Timers;
using System.Windows.Forms;
using DalnoMex.My;

namespace DalnoMex
{
    public class cVelvonoMessageBox
    {
        private string message_text;
        private string message_title;
        private System.Timers.Timer _msg_timer;
        private int message_time;
        private MessageBoxButtons message_buttons;

        private const int WM_CLOSE = 0x10;
        private const int WM_SETFOCUS = 0x7;
        private const int WM_ACTIVATE = 0x6;
        private const int WM_KEYDOWN = 0x100;

        [DllImport("user32", SetLastError = true, CharSet = CharSet.Ansi)]
        private static extern int FindWindow(string lpClassName, string lpWindowName);

        [DllImport("user32", SetLastError = true, CharSet = CharSet.Ansi)]
        private static extern int PostMessage(int hwnd, int wMsg, int wParam, int lParam);

        public cVelvonoMessageBox(int default_msg_time)
        {
            // Assigned through the msg_timer property so that the Elapsed handler gets attached.
            msg_timer = new System.Timers.Timer();
            message_time = default_msg_time;
            msg_timer.Stop();
        }

        public cVelvonoMessageBox()
        {
            msg_timer = new System.Timers.Timer();
            message_time = 5;
            msg_timer.Stop();
        }

        public string message
        {
            get { return message_text; }
            set { message_text = value; }
        }

        public string title
        {
            get { return message_title; }
            set { message_title = value; }
        }

        public int time
        {
            get { return message_time; }
            set { message_time = value; }
        }





        public DialogResult Show(string text, int message_display_time = -1, string caption = " Message"
                                 , MessageBoxButtons buttons = MessageBoxButtons.OK, MessageBoxIcon icon = MessageBoxIcon.Hand
                                 , MessageBoxDefaultButton defaultButton = MessageBoxDefaultButton.Button1, MessageBoxOptions options = MessageBoxOptions.ServiceNotification)
        {

            DialogResult result_box = DialogResult.None;
            // The window title is the product name followed by the caption, including the leading
            // space of the default " Message". The timer later finds the window by exactly this
            // title.
            caption = MyApplication.Application.Info.ProductName + caption;

            // Passing -1 keeps the stored countdown. After an earlier auto-close that value is 0,
            // so no timer is started.
            if (message_display_time != -1)
                message_time = message_display_time;

            message_text = text;
            message_title = caption;
            message_buttons = buttons;

            if (message_time > 0)
            {
                msg_timer.Interval = 1000;
                msg_timer.Start();
            }

            result_box = MessageBox.Show(text, caption, buttons, icon, defaultButton);

            return result_box;
        }
        /// <summary>
        /// The setter unhooks the handler from the old timer before hooking the new one, so the
        /// handler is never attached twice.
        /// </summary>
        private System.Timers.Timer msg_timer
        {
            [DebuggerNonUserCode()]
            get { return _msg_timer; }
            [DebuggerNonUserCode()]
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                if (_msg_timer != null)
                {
                    _msg_timer.Elapsed -= msg_timer_Elapsed;
                }
                _msg_timer = value;
                if (value != null)
                {
                    _msg_timer.Elapsed += msg_timer_Elapsed;
                }
            }
        }

        /// <summary>
        /// Runs once per second on a thread-pool thread, because no SynchronizingObject is set.
        /// With a countdown of 5, ticks one to five take it down to 0 and the sixth tick dismisses
        /// the box, about six seconds after Show.
        /// </summary>
        private void msg_timer_Elapsed(object sender, ElapsedEventArgs e)
        {

            int hwnd;
            hwnd = FindWindow(null, message_title);
            // FindWindow returns 0 when no window has this title, for example when the user
            // already closed the box. The timer then stops, and the countdown keeps its partly
            // used value.
            if (hwnd == 0)
            {
                msg_timer.Stop();
                return;
            }
            if (message_time == 0)
            {
                // An OK-only box is closed with WM_CLOSE. Other button layouts are focused,
                // activated and sent a key-down with the Enter key code (0xD) instead.
                if (message_buttons == MessageBoxButtons.OK)
                {
                    PostMessage(hwnd, WM_CLOSE, 0, 0);
                }
                else
                {
                    PostMessage(hwnd, WM_SETFOCUS, 0, 0);
                    PostMessage(hwnd, WM_ACTIVATE, 0, 0);
                    PostMessage(hwnd, WM_KEYDOWN, 0xD, 0);
                }

                msg_timer.Stop();

                return;
            }

            message_time -= 1;
        }
    }
}
