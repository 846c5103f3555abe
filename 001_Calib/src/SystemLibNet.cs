/*
 * Wraps two SystemLib.dll entry points in static methods that forward to private imports, show any
 * caught exception in a blocking message box and then return 0. SysWaitForEvent lets
 * ThreadAbortException through instead of showing it.
 */
using System;
using System.Windows.Forms;
using System.Runtime.InteropServices;

namespace Calib
{
    //Summary: Wraps the terminal's system library SystemLib.dll.
    public class SystemLibNet
    {
        public class Api
        {
            /// <summary>
            /// Event, EventName and Timeout go to the DLL unchanged; the result is the DLL's, or 0
            /// after a caught exception.
            /// </summary>
            public static int SysWaitForEvent(IntPtr Event, string EventName, int Timeout)
            {
                int iResult = 0;
                try
                {
                    iResult = dllApi.SysWaitForEvent(Event, EventName, Timeout);
                }
                catch (System.Threading.ThreadAbortException)
                {
                    // A form ends its waiting thread with Abort: that is no failure to show.
                    throw;
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info SysWaitForEvent()");
                }
                return iResult;
            }

            public static int SysTerminateWaitEvent()
            {
                int iResult = 0;
                try
                {
                    iResult = dllApi.SysTerminateWaitEvent();
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info SysTerminateWaitEvent()");
                }
                return iResult;
            }
        }

        /// <summary>
        /// Both imports are looked up in SystemLib.dll on first use, so a missing library surfaces
        /// as an exception caught in Api.
        /// </summary>
        private class dllApi
        {
            [DllImport("SystemLib.dll")]
            public extern static int SysWaitForEvent(IntPtr Event, string EventName, int Timeout);

            [DllImport("SystemLib.dll")]
            public extern static int SysTerminateWaitEvent();
        }
    }
}
