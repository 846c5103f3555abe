// Stand-in for MessageWindow of the terminal's compact runtime (Microsoft.WindowsCE.Forms), which
// these machines lack. Hwnd is the native-callable pointer of a delegate that the window keeps
// alive: native code calls it as it would PostMessage(hwnd, msg, wParam, lParam), and the message
// is posted to the SynchronizationContext of the thread that made the window, so WndProc runs on
// that thread through its Windows Forms message loop.
using System;
using System.Runtime.InteropServices;
using System.Threading;

namespace Microsoft.WindowsCE.Forms
{
    public class MessageWindow
    {
        [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
        private delegate void PostMessageProc(IntPtr hWnd, int msg, IntPtr wParam, IntPtr lParam);

        private readonly PostMessageProc post;
        private readonly SynchronizationContext context;
        private readonly IntPtr hwnd;

        public MessageWindow()
        {
            context = SynchronizationContext.Current ?? new SynchronizationContext();
            post = Post;
            hwnd = Marshal.GetFunctionPointerForDelegate(post);
        }

        public IntPtr Hwnd
        {
            get { return hwnd; }
        }

        private void Post(IntPtr hWnd, int msg, IntPtr wParam, IntPtr lParam)
        {
            context.Post(delegate
            {
                Message m = new Message { Msg = msg, WParam = wParam, LParam = lParam };
                WndProc(ref m);
            }, null);
        }

        protected virtual void WndProc(ref Message m)
        {
        }
    }
}
