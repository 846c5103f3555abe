/*
 * Runs the library calls in the order a session needs: BTInitialize first, then inquiry, device
 * info, device selection, serial connect, send, receive and disconnect, with BTDeInitialize last,
 * which runs even when no device was found. Each call's return code is only printed and never
 * checked, so a failing step does not stop the steps after it.
 */
using System;
using System.Text;
using Calib;

namespace BluetoothExample
{
    // Finds the devices in range, then sends a line over the first one's serial port and reads it back.
    class Program
    {
        static string Text(char[] chars)
        {
            // Device fields are fixed-size char arrays padded with NULs, so trimming them turns
            // "Phone" followed by NULs into "Phone".
            return new string(chars).TrimEnd('\0');
        }

        static void Main()
        {
            Console.WriteLine("BTInitialize: " + BluetoothLibNet.Api.BTInitialize());
            int[] handles = new int[BluetoothLibNet.Def.BTDEF_MAX_INQUIRY_NUM];
            // found goes in as the room in handles and comes back as the number of handles the
            // inquiry filled.
            int found = handles.Length;
            Console.WriteLine("BTInquiry: " + BluetoothLibNet.Api.BTInquiry(handles, ref found, 10) + ", found " + found);
            if (found > 0)
            {
                // Each entry gets its own object before the call, for BTGetDeviceInfo to fill.
                BluetoothLibNet.BTST_DEVICEINFO[] devices = new BluetoothLibNet.BTST_DEVICEINFO[found];
                for (int i = 0; i < found; i++)
                    devices[i] = new BluetoothLibNet.BTST_DEVICEINFO();
                Console.WriteLine("BTGetDeviceInfo: " + BluetoothLibNet.Api.BTGetDeviceInfo(devices, found, handles));
                foreach (BluetoothLibNet.BTST_DEVICEINFO device in devices)
                    Console.WriteLine("  " + Text(device.DeviceName) + " " + Text(device.DeviceAddress));

                Console.WriteLine("BTSelectDevice: " + BluetoothLibNet.Api.BTSelectDevice(devices[0], BluetoothLibNet.Def.BTPORT_SERIAL));
                Console.WriteLine("BTConnectSerial: " + BluetoothLibNet.Api.BTConnectSerial(BluetoothLibNet.Def.BTMODE_NO_SCANS, 10, 10));
                byte[] line = Encoding.ASCII.GetBytes("Hello from the terminal");
                int sent = 0;
                // ref line[0] hands the library the start of the byte array, with line.Length as
                // its size, and sent receives how many bytes went out.
                Console.WriteLine("BTSendSerialData: " + BluetoothLibNet.Api.BTSendSerialData(ref line[0], line.Length, ref sent) + ", sent " + sent);
                // The receive buffer is as long as the line, and only the first received bytes are
                // decoded, so a short read prints a shorter string and a read of 0 prints an empty
                // one.
                byte[] echo = new byte[line.Length];
                int received = 0;
                Console.WriteLine("BTReceiveSerialData: " + BluetoothLibNet.Api.BTReceiveSerialData(ref echo[0], echo.Length, ref received)
                    + ", received \"" + Encoding.ASCII.GetString(echo, 0, received) + "\"");
                Console.WriteLine("BTDisconnectSerial: " + BluetoothLibNet.Api.BTDisconnectSerial());
            }
            Console.WriteLine("BTDeInitialize: " + BluetoothLibNet.Api.BTDeInitialize());
        }
    }
}
