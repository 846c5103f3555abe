/*
 * Exposes OBReadLib.dll through static methods in Api, each of which passes its arguments
 * unchanged to the matching private dllApi import and returns the library's int result. Every
 * wrapper catches any exception from the native call, shows it in a message box titled with the
 * function's name, and then returns 0, the value its result starts with. Nothing is kept between
 * calls here: any state, such as an open scanner, lives in the DLL, and the order of the calls is
 * left to the caller.
 */
using System;
using System.Windows.Forms;
using System.Runtime.InteropServices;

namespace Calib
{
    //Summary: Wraps the laser scanner library OBReadLib.dll.
    public class OBReadLibNet
    {
        /// <summary>
        /// Callers use these methods instead of dllApi, so a missing DLL or entry point shows up as
        /// a message box rather than as an exception.
        /// </summary>
        public class Api
        {
            public static int OBRLoadConfigFile()
            {
                int iResult = 0;
                try
                {
                    iResult = dllApi.OBRLoadConfigFile();
                }
                catch (Exception e)
                {
                    // MessageBox.Show blocks until the user closes the box, so a failing call
                    // holds up the calling thread until then.
                    MessageBox.Show(e.ToString(), "Info OBRLoadConfigFile()");
                }
                // After an exception this is still 0, so a result of 0 alone does not show whether
                // the DLL ran.
                return iResult;
            }

            public static int OBRSetDefaultSymbology()
            {
                int iResult = 0;
                try
                {
                    iResult = dllApi.OBRSetDefaultSymbology();
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info OBRSetDefaultSymbology()");
                }
                return iResult;
            }

            public static int OBRSetScanningKey(int ScanningKey)
            {
                int iResult = 0;
                try
                {
                    iResult = dllApi.OBRSetScanningKey(ScanningKey);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info OBRSetScanningKey()");
                }
                return iResult;
            }

            public static int OBRSetScanningCode(int ScanningCode)
            {
                int iResult = 0;
                try
                {
                    iResult = dllApi.OBRSetScanningCode(ScanningCode);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info OBRSetScanningCode()");
                }
                return iResult;
            }

            public static int OBRSetBuffType(int BuffType)
            {
                int iResult = 0;
                try
                {
                    iResult = dllApi.OBRSetBuffType(BuffType);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info OBRSetBuffType()");
                }
                return iResult;
            }

            /// <summary>
            /// The window handle goes to the DLL as it is; this wrapper does not look at it.
            /// </summary>
            public static int OBRSetScanningNotification(int NotificationMode, IntPtr Window)
            {
                int iResult = 0;
                try
                {
                    iResult = dllApi.OBRSetScanningNotification(NotificationMode, Window);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info OBRSetScanningNotification()");
                }
                return iResult;
            }

            public static int OBROpen(IntPtr Window, int Mode)
            {
                int iResult = 0;
                try
                {
                    iResult = dllApi.OBROpen(Window, Mode);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info OBROpen()");
                }
                return iResult;
            }

            public static int OBRClearBuff()
            {
                int iResult = 0;
                try
                {
                    iResult = dllApi.OBRClearBuff();
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info OBRClearBuff()");
                }
                return iResult;
            }

            /// <summary>
            /// Length and Scanning are passed by reference so the DLL can write the status back
            /// into the caller's variables.
            /// </summary>
            public static int OBRGetStatus(ref int Length, ref byte Scanning)
            {
                int iResult = 0;
                try
                {
                    iResult = dllApi.OBRGetStatus(ref Length, ref Scanning);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info OBRGetStatus()");
                }
                return iResult;
            }

            /// <summary>
            /// Buffer is allocated by the caller and reaches the DLL as a pointer to its first
            /// element; FetchCount and ReadLength are passed by reference, so the DLL can both read
            /// and overwrite them.
            /// </summary>
            public static int OBRGets(byte[] Buffer, ref int FetchCount, ref byte ReadLength)
            {
                int iResult = 0;
                try
                {
                    iResult = dllApi.OBRGets(Buffer, ref FetchCount, ref ReadLength);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info OBRGets()");
                }
                return iResult;
            }

            /// <summary>
            /// Its result follows the same rule as the other wrappers: the DLL's value, or 0 after
            /// a caught exception.
            /// </summary>
            public static int OBRClose()
            {
                int iResult = 0;
                try
                {
                    iResult = dllApi.OBRClose();
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info OBRClose()");
                }
                return iResult;
            }
        }

        /// <summary>
        /// P/Invoke declarations: each is looked up in OBReadLib.dll on its first call, so a
        /// missing library or entry point throws DllNotFoundException or
        /// EntryPointNotFoundException at that moment, which the Api wrappers catch.
        /// </summary>
        private class dllApi
        {
            [DllImport("OBReadLib.dll")]
            public extern static int OBRLoadConfigFile();

            [DllImport("OBReadLib.dll")]
            public extern static int OBRSetDefaultSymbology();

            [DllImport("OBReadLib.dll")]
            public extern static int OBRSetScanningKey(int ScanningKey);

            [DllImport("OBReadLib.dll")]
            public extern static int OBRSetScanningCode(int ScanningCode);

            [DllImport("OBReadLib.dll")]
            public extern static int OBRSetBuffType(int BuffType);

            [DllImport("OBReadLib.dll")]
            public extern static int OBRSetScanningNotification(int NotificationMode, IntPtr Window);

            [DllImport("OBReadLib.dll")]
            public extern static int OBROpen(IntPtr Window, int Mode);

            [DllImport("OBReadLib.dll")]
            public extern static int OBRClearBuff();

            [DllImport("OBReadLib.dll")]
            public extern static int OBRGetStatus(ref int Length, ref byte Scanning);

            [DllImport("OBReadLib.dll")]
            public extern static int OBRGets(byte[] Buffer, ref int FetchCount, ref byte ReadLength);

            [DllImport("OBReadLib.dll")]
            public extern static int OBRClose();
        }
    }
}
