/*
 * Shows a balloon tip on a WinForms NotifyIcon by calling the Windows shell directly. ShowBalloon
 * uses reflection to read the icon's private "id" and "window" fields, then the "handle" field on
 * the window's base type. It fills a NotifyIconData with that window handle, ID, title and text,
 * and sends it to Shell_NotifyIcon as a Modify command. If no window handle is found, nothing is
 * sent.
 */
using System;
using System.Windows.Forms;
using System.Runtime.InteropServices;

namespace NotifyBalloon
{
    public class NotifyIconBalloon
    {
        /// <summary>
        /// Callback shape for EnumThreadWindows, which calls it once per window of the thread while
        /// it returns nonzero.
        /// </summary>
        public delegate int EnumThreadWndProc(IntPtr hWnd, uint lParam);

        /// <summary>
        /// Values passed as the first argument of Shell_NotifyIcon; ShowBalloon only uses Modify,
        /// which changes an icon already added.
        /// </summary>
        public enum NotifyCommand
        {
            Add = 0,
            Modify = 0x1,
            Delete = 0x2,
            SetFocus = 0x3,
            SetVersion = 0x4
        }

        /// <summary>
        /// Bit flags that tell the shell which NotifyIconData members to read; they can be combined
        /// with bitwise OR.
        /// </summary>
        public enum NotifyFlags
        {
            Message = 0x1,
            Icon = 0x2,
            Tip = 0x4,
            State = 0x8,
            Info = 0x10,
            Guid = 0x20
        }

        /// https://msdn.microsoft.com/en-us/library/windows/desktop/bb773352%28v=vs.85%29.aspx
        /// https://msdn.microsoft.com/ru-ru/library/system.windows.forms.notifyicon.aspx
        /// https://xakep.ru/2009/06/19/52111/
        [StructLayoutAttribute(LayoutKind.Sequential)]
        public struct NotifyIconData
        {
            /// <summary>
            /// The shell uses this size to tell which layout of the structure it was given, so it
            /// must be set before each call.
            /// </summary>
            public int cbSize;
            public IntPtr hWnd;
            public int uID;
            public NotifyFlags uFlags;
            public int uCallbackMessage;
            public IntPtr hIcon;
            /// <summary>
            /// Marshalled as fixed inline character buffers, so longer strings are cut to fit
            /// SizeConst including the terminator.
            /// </summary>
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 128)]
            public string szTip;
            public int dwState;
            public int dwStateMask;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 256)]
            public string szInfo;
            public int uTimeoutOrVersion;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 64)]
            public string szInfoTitle;
            public int dwInfoFlags;
        }

        /// <summary>
        /// Returns nonzero on success.
        /// </summary>
        [DllImport("shell32.Dll", EntryPoint = "Shell_NotifyIcon")]
        public static extern int Shell_NotifyIcon(NotifyCommand cmd, ref NotifyIconData data);

        [DllImport("Kernel32.Dll", EntryPoint = "GetCurrentThreadId")]
        public static extern uint GetCurrentThreadId();

        [DllImport("user32.Dll", EntryPoint = "EnumThreadWindows")]
        public static extern int EnumThreadWindows(uint threadId, EnumThreadWndProc callback, uint param);

        [DllImport("user32.Dll", EntryPoint = "GetClassName")]
        public static extern int GetClassName(IntPtr hWnd, System.Text.StringBuilder className, int maxCount);

        public void ShowBalloon(NotifyIcon ni, string title, string text, NotifyFlags BalloonType)
        {
            // The handle is checked first, so the ID is only read when a window exists.
            IntPtr NotifyIconNativeWindowHandle = GetNotifyIconHandle(ni);
            if (NotifyIconNativeWindowHandle != IntPtr.Zero)
            {
                NotifyIconData _notifyIconData = new NotifyIconData(); // https://habr.com/ru/articles/66621/
                _notifyIconData.cbSize = Marshal.SizeOf(typeof(NotifyIconData));
                _notifyIconData.hWnd = NotifyIconNativeWindowHandle;
                _notifyIconData.uID = GetNotifyIconID(ni);
                // The caller's flags are copied as is, so the title and text are used only if they
                // include Info.
                _notifyIconData.uFlags = BalloonType;
                _notifyIconData.uTimeoutOrVersion = 15000; // Таймаут для пузыря https://msdn.microsoft.com/en-us/library/windows/desktop/bb773352%28v=vs.85%29.aspx
                _notifyIconData.szInfo = text;
                _notifyIconData.szInfoTitle = title;
                // Modify targets the icon identified by both hWnd and uID, so these must match the
                // values the NotifyIcon registered.
                Shell_NotifyIcon(NotifyCommand.Modify, ref _notifyIconData);
            }
        }

        /// <summary>
        /// Returns null when no member of that name exists on type; members that are not fields
        /// make the cast below throw.
        /// </summary>
        public static object GetField(object o, string fieldName, Type type)
        {
            var members = type.GetMember(fieldName,
                System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic);
            if (members.Length == 0)
                return null;
            var field = (System.Reflection.FieldInfo)members[0];
            return field.GetValue(o);
        }

        public static object GetField(object o, string fieldName)
        {
            return GetField(o, fieldName, o.GetType());
        }

        /// <summary>
        /// If the field is missing, unboxing the null result throws.
        /// </summary>
        public static int GetNotifyIconID(NotifyIcon ni)
        {
            return (int)GetField(ni, "id");
        }

        public static IntPtr GetNotifyIconHandle(NotifyIcon ni)
        {
            // A null window means the field is absent or no window has been created, and this
            // returns IntPtr.Zero.
            object window = GetField(ni, "window");
            if (window == null)
            {
                return IntPtr.Zero;
            }
            // The "handle" field is looked up on the base type of the window object. A runtime whose
            // NotifyIcon lacks these fields gives GetField's null, which means no handle.
            object handle = GetField(window, "handle", window.GetType().BaseType);
            return handle is IntPtr ? (IntPtr)handle : IntPtr.Zero;
        }

    }

}
