/*
 * Checks BluetoothLibNet.Api against a list of devices read from a temporary file. Each test
 * starts with that file written, BT_DEVICES_FILE pointing at it and the stack initialized, and
 * ends with BTDeInitialize. The helpers turn NUL-padded char fields into strings and back, and
 * build device records by address, so most tests need no inquiry. Because the library's state
 * carries over from test to test, tests that depend on a port's selected device set or clear it
 * first rather than assume it is empty.
 */
using System;
using System.IO;
using System.Text;
using Calib;
using Xunit;
using Api = Calib.BluetoothLibNet.Api;
using Def = Calib.BluetoothLibNet.Def;

namespace Calib.Tests
{
    // Every call goes through BluetoothLibNet.Api to the BluetoothLib stand-in, whose state lasts for
    // the process, so the tests share one class and run one at a time.
    public class BluetoothLibNetTests : IDisposable
    {
        /// <summary>
        /// The two addresses differ only in their last byte, so the search for "44:66" below
        /// matches the phone alone.
        /// </summary>
        const string Printer = "00:11:22:33:44:55";
        const string Phone = "00:11:22:33:44:66";
        readonly string devicesFile = Path.GetTempFileName();

        public BluetoothLibNetTests()
        {
            // Each line gives an address, a name, then profile UUIDs in hex; 1101, the standard
            // Serial Port UUID, is on the printer's line only, which is why a serial connect to
            // the phone fails later.
            File.WriteAllText(devicesFile, Printer + ",Receipt Printer,1101\n" + Phone + ",Phone,1105,1116,1108\n");
            // Set before the BTInitialize call below, so it is in place from the first library
            // call.
            Environment.SetEnvironmentVariable("BT_DEVICES_FILE", devicesFile);
            // Asserting here makes a test fail before its body runs if the stack cannot start.
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTInitialize());
        }

        public void Dispose()
        {
            // Runs even after tests that deinitialize themselves; those call BTInitialize again
            // before they end, so each test still finishes with one deinitialize.
            Api.BTDeInitialize();
        }

        static string Text(char[] chars)
        {
            return new string(chars).TrimEnd('\0');
        }

        /// <summary>
        /// The field is cleared first so no characters from an older, longer value stay behind the
        /// new text; a text longer than the field makes CopyTo throw.
        /// </summary>
        static void Put(char[] field, string text)
        {
            Array.Clear(field, 0, field.Length);
            text.CopyTo(0, field, 0, text.Length);
        }

        /// <summary>
        /// Builds a device record from an address through BTGetDeviceName and fails the test if the
        /// address is unknown.
        /// </summary>
        static BluetoothLibNet.BTST_DEVICEINFO Device(string address)
        {
            BluetoothLibNet.BTST_DEVICEINFO device = new BluetoothLibNet.BTST_DEVICEINFO();
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTGetDeviceName(device, address));
            return device;
        }

        [Fact]
        public void StackNeedsInitializeAndRemembersTheLastFailure()
        {
            // Starting at -1 proves that BTGetLibraryStatus wrote the status.
            int status = -1;
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTWaitForBtReady());
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTGetLibraryStatus(ref status));
            Assert.Equal(Def.BTSTATUS_INITIALIZED, status);

            Assert.Equal(Def.BTERR_SUCCESS, Api.BTDeInitialize());
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTGetLibraryStatus(ref status));
            Assert.Equal(Def.BTSTATUS_NOT_INITIALIZED, status);
            int handle = 0;
            // Once the stack is down, calls fail with BTERR_LIB_INIT, and BTGetLastError reports
            // that until a later call succeeds and resets it to BTERR_SUCCESS.
            Assert.Equal(Def.BTERR_LIB_INIT, Api.BTGetDeviceHandle(ref handle, Printer));
            Assert.Equal(Def.BTERR_LIB_INIT, Api.BTGetLastError());
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTInitialize());
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTGetDeviceHandle(ref handle, Printer));
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTGetLastError());
        }

        [Fact]
        public void LocalInfoIsReadBackAndTheRegisteredOneOutlivesTheStack()
        {
            BluetoothLibNet.BTST_LOCALINFO info = new BluetoothLibNet.BTST_LOCALINFO();
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTGetLocalInfo(info));
            // The default local name is compared with the machine name ignoring case.
            Assert.Equal(Environment.MachineName.ToLowerInvariant(), Text(info.LocalName).ToLowerInvariant());
            Assert.NotEqual("", Text(info.LocalAddress));

            Put(info.LocalName, "Terminal 7");
            info.LocalClass1 = Def.BTCOD_MAJOR_COMPUTER;
            info.Encryption = true;
            // Set alone changes the current info; after Register, the values survive the
            // BTDeInitialize and BTInitialize that follow and are read back from a fresh record.
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTSetLocalInfo(info));
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTRegisterLocalInfo());
            Api.BTDeInitialize();
            Api.BTInitialize();
            BluetoothLibNet.BTST_LOCALINFO back = new BluetoothLibNet.BTST_LOCALINFO();
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTGetLocalInfo(back));
            Assert.Equal("Terminal 7", Text(back.LocalName));
            Assert.Equal(Def.BTCOD_MAJOR_COMPUTER, back.LocalClass1);
            Assert.True(back.Encryption);
        }

        [Fact]
        public void InquiryFindsTheDevicesInRangeAndServiceInfoAddsTheirProfiles()
        {
            int[] handles = new int[Def.BTDEF_MAX_INQUIRY_NUM];
            int found = handles.Length;
            // found goes in as the array's capacity and comes back as 2, one for each line of the
            // devices file.
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTInquiry(handles, ref found, 5));
            Assert.Equal(2, found);

            BluetoothLibNet.BTST_DEVICEINFO[] all = { new BluetoothLibNet.BTST_DEVICEINFO(), new BluetoothLibNet.BTST_DEVICEINFO() };
            // Passing 0 instead of a handle array still fills both entries, in the order of the
            // devices file.
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTGetDeviceInfo(all, 2, 0));
            Assert.Equal("Receipt Printer", Text(all[0].DeviceName));
            Assert.Equal(Phone, Text(all[1].DeviceAddress));
            // The profile count stays 0 until BTGetServiceInfo is called; at 413 it becomes 3, the
            // phone's three UUIDs.
            Assert.Equal(0, all[1].ProfileNumber);

            BluetoothLibNet.BTST_DEVICEINFO[] one = { new BluetoothLibNet.BTST_DEVICEINFO() };
            // A one-element handle array holding handles[1] selects the phone alone.
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTGetDeviceInfo(one, 1, new[] { handles[1] }));
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTGetServiceInfo(one[0]));
            Assert.Equal(3, one[0].ProfileNumber);
            Assert.Equal(new short[] { 0x1105, 0x1116, 0x1108 }, new[] { one[0].ProfileUUID[0], one[0].ProfileUUID[1], one[0].ProfileUUID[2] });

            int handle = 0;
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTGetDeviceHandle(ref handle, Phone));
            // A lookup by address returns the same handle the inquiry gave.
            Assert.Equal(handles[1], handle);
            Assert.Equal(Def.BTERR_DEVICE_NOT_FOUND, Api.BTGetDeviceHandle(ref handle, "00:00:00:00:00:01"));
            Assert.Equal(Def.BTERR_DEVICE_NOT_FOUND, Api.BTGetDeviceName(new BluetoothLibNet.BTST_DEVICEINFO(), "00:00:00:00:00:01"));
        }

        [Fact]
        public void TrustingNeedsAPassKeyAndUnknownPortsFail()
        {
            BluetoothLibNet.BTST_DEVICEINFO printer = Device(Printer);
            // IntPtr.Zero clears the pass key, so trusting fails with BTERR_PASSKEY_SETTING until
            // "1000" is set.
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTSetPassKey(IntPtr.Zero));
            Assert.Equal(Def.BTERR_PASSKEY_SETTING, Api.BTTrustDevice(printer, Def.BTPORT_SERIAL));
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTSetPassKey("1000"));
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTTrustDevice(printer, Def.BTPORT_SERIAL));
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTSelectDevice(printer, Def.BTPORT_SERIAL));
            // A port name that is not one of the Def ports is refused with BTERR_INVALID_PORT.
            Assert.Equal(Def.BTERR_INVALID_PORT, Api.BTSelectDevice(printer, "BTPORT_NONE"));
        }

        [Fact]
        public void RegistryIsSearchedByPartOfANameOrAnAddressAndPerPort()
        {
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTRegisterDeviceInfo(Device(Printer)));
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTRegisterDeviceInfo(Device(Phone)));
            int count = 0;
            // With IntPtr.Zero for both the result array and the filter, the call only counts the
            // registered devices: 2.
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTSearchDeviceInfo(IntPtr.Zero, ref count, IntPtr.Zero));
            Assert.Equal(2, count);
            BluetoothLibNet.BTST_DEVICEINFO[] matches = { new BluetoothLibNet.BTST_DEVICEINFO(), new BluetoothLibNet.BTST_DEVICEINFO() };
            // count is reset to the array's room before each search, because each search
            // overwrites it with the number of matches.
            count = 2;
            // The lowercase "printer" matches "Receipt Printer", so a search matches part of a
            // name regardless of case.
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTSearchDeviceInfo(matches, ref count, "printer"));
            Assert.Equal(1, count);
            Assert.Equal(Printer, Text(matches[0].DeviceAddress));
            count = 2;
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTSearchDeviceInfo(matches, ref count, "44:66"));
            Assert.Equal("Phone", Text(matches[0].DeviceName));

            Assert.Equal(Def.BTERR_SUCCESS, Api.BTDeleteDeviceInfo(Device(Phone)));
            // Deleting the same device a second time reports BTERR_REG_NOT_FOUND, and a search
            // that finds nothing sets count to 0.
            Assert.Equal(Def.BTERR_REG_NOT_FOUND, Api.BTDeleteDeviceInfo(Device(Phone)));
            count = 2;
            Assert.Equal(Def.BTERR_REG_NOT_FOUND, Api.BTSearchDeviceInfo(matches, ref count, "Phone"));
            Assert.Equal(0, count);

            BluetoothLibNet.BTST_DEVICEINFO fallback = new BluetoothLibNet.BTST_DEVICEINFO();
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTSetDefaultDevice(Device(Printer), Def.BTPORT_SERIAL));
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTGetDefaultDeviceInfo(fallback, Def.BTPORT_SERIAL));
            Assert.Equal("Receipt Printer", Text(fallback.DeviceName));
            // IntPtr.Zero clears the default device for the serial port, so reading it afterwards
            // reports BTERR_REG_NOT_FOUND.
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTSetDefaultDevice(IntPtr.Zero, Def.BTPORT_SERIAL));
            Assert.Equal(Def.BTERR_REG_NOT_FOUND, Api.BTGetDefaultDeviceInfo(fallback, Def.BTPORT_SERIAL));
        }

        [Fact]
        public void SettingsAreReadBackAndGainsStayWithinRange()
        {
            int a = 0, b = 0;
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTSetWakeOnStatus(Def.BTWAKEON_ENABLE));
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTGetWakeOnStatus(ref a));
            Assert.Equal(Def.BTWAKEON_ENABLE, a);
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTSetConnectionParameter(Def.BTSRMODE_R2, Def.BTPARAM_ENABLE));
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTGetConnectionParameter(ref a, ref b));
            Assert.Equal(new[] { Def.BTSRMODE_R2, Def.BTPARAM_ENABLE }, new[] { a, b });
            // Assert.Equal on the two arrays passes only if BTAFH_CHANNEL_SIZE is 10, the length
            // of channels; ref channels[0] hands over the start of the array.
            byte[] channels = { 1, 2, 3, 4, 5, 6, 7, 8, 9, 10 };
            byte[] back = new byte[Def.BTAFH_CHANNEL_SIZE];
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTSetAFHStatus(Def.BTAFH_MANUAL, ref channels[0]));
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTGetAFHStatus(ref a, ref back[0]));
            Assert.Equal(Def.BTAFH_MANUAL, a);
            Assert.Equal(channels, back);
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTSetPANStatus(Def.BTPARAM_ENABLE));
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTGetPANStatus(ref a));
            Assert.Equal(Def.BTPARAM_ENABLE, a);
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTSetHeadsetServerStatus(Def.BTPARAM_ENABLE));
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTGetHeadsetServerStatus(ref a));
            Assert.Equal(Def.BTPARAM_ENABLE, a);
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTSetSoundPath(Def.BTSOUND_HEADSET));
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTGetSoundPath(ref a));
            Assert.Equal(Def.BTSOUND_HEADSET, a);

            // The first gain accepts 15 but not 16, the second refuses -1, and the refused calls
            // leave 15 and 0 in place.
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTSetHeadsetGain(15, 0));
            Assert.Equal(Def.BTERR_INVALID_PARAMETER, Api.BTSetHeadsetGain(16, 0));
            Assert.Equal(Def.BTERR_INVALID_PARAMETER, Api.BTSetHeadsetGain(3, -1));
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTGetHeadsetGain(ref a, ref b));
            Assert.Equal(new[] { 15, 0 }, new[] { a, b });
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTSetOBEXFolder("/inbox"));
            // The builder's capacity is passed as the size of the buffer the library may fill.
            StringBuilder folder = new StringBuilder(2 * Def.BTDEF_NAME_LENGTH);
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTGetOBEXFolder(folder, folder.Capacity));
            Assert.Equal("/inbox", folder.ToString());
        }

        [Fact]
        public void SerialConnectionEchoesToTheSelectedDevice()
        {
            // IntPtr.Zero clears the serial port's selected device, so connecting fails with
            // BTERR_DEFAULT_OBJECT_NOT_SET.
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTSelectDevice(IntPtr.Zero, Def.BTPORT_SERIAL));
            Assert.Equal(Def.BTERR_DEFAULT_OBJECT_NOT_SET, Api.BTConnectSerial(Def.BTMODE_NO_SCANS, 10, 10));
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTSelectDevice(Device(Phone), Def.BTPORT_SERIAL));
            // The phone has no 1101 profile, so a serial connect to it reports
            // BTERR_SERVICE_DOES_NOT_EXIST.
            Assert.Equal(Def.BTERR_SERVICE_DOES_NOT_EXIST, Api.BTConnectSerial(Def.BTMODE_NO_SCANS, 10, 10));

            Assert.Equal(Def.BTERR_SUCCESS, Api.BTSelectDevice(Device(Printer), Def.BTPORT_SERIAL));
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTConnectSerial(Def.BTMODE_NO_SCANS, 10, 10));
            byte[] line = Encoding.ASCII.GetBytes("receipt 42");
            // The 32-byte buffer is larger than the 10 bytes sent; received comes back as 10, and
            // only those bytes are decoded.
            byte[] echo = new byte[32];
            int sent = 0, received = 0, status = 0;
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTSendSerialData(ref line[0], line.Length, ref sent));
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTReceiveSerialData(ref echo[0], echo.Length, ref received));
            Assert.Equal("receipt 42", Encoding.ASCII.GetString(echo, 0, received));
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTGetConnectionStatus(ref status));
            Assert.Equal(Def.BTCONNECT_SERIAL_CLIENT, status);
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTDisconnectSerial());
            // After the disconnect, sending fails with BTERR_NO_CONNECTION.
            Assert.Equal(Def.BTERR_NO_CONNECTION, Api.BTSendSerialData(ref line[0], line.Length, ref sent));
        }

        [Fact]
        public void PanHeadsetAndObexReachTheDevicesSelectedForTheirPorts()
        {
            BluetoothLibNet.BTST_DEVICEINFO phone = Device(Phone);
            int status = 0;
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTSelectDevice(phone, Def.BTPORT_PAN));
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTSelectDevice(phone, Def.BTPORT_HEADSET));
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTConnectPAN(10));
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTConnectHeadset());
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTGetConnectionStatus(ref status));
            // The status is a bit set, so PAN and a headset connected together read as both flags
            // combined with OR.
            Assert.Equal(Def.BTCONNECT_PAN | Def.BTCONNECT_HEADSET_CLIENT, status);
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTDisconnectPAN());
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTDisconnectHeadset());

            // A fresh inbox directory, named in BT_OBEX_INBOX, receives the sent file under its
            // own file name.
            string inbox = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            Directory.CreateDirectory(inbox);
            Environment.SetEnvironmentVariable("BT_OBEX_INBOX", inbox);
            string card = Path.GetTempFileName();
            File.WriteAllText(card, "BEGIN:VCARD\nEND:VCARD\n");
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTSelectDevice(phone, Def.BTPORT_OBEX));
            Assert.Equal(Def.BTERR_SUCCESS, Api.BTSendOBEXFile(card, Def.BTOBEX_OBJECT_VCARD));
            Assert.Equal("BEGIN:VCARD\nEND:VCARD\n", File.ReadAllText(Path.Combine(inbox, Path.GetFileName(card))));
            Assert.Equal(Def.BTERR_FILE_NOT_FOUND, Api.BTSendOBEXFile(card + ".missing", Def.BTOBEX_OBJECT_VCARD));
        }
    }
}
