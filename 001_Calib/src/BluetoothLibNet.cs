using System;
using System.Text;
using System.Windows.Forms;
using System.Runtime.InteropServices;

namespace Calib
{
    public class BluetoothLibNet
    {
        [StructLayout(LayoutKind.Sequential)]
        public class BTST_LOCALINFO
        {
            //char LocalName[Def.BTDEF_NAME_LENGTH];
            public char[] LocalName = new char[Def.BTDEF_NAME_LENGTH];

            //char LocalAddress[Def.BTDEF_ADDRESS_LENGTH];
            public char[] LocalAddress = new char[Def.BTDEF_ADDRESS_LENGTH];

            //int LocalDeviceMode;
            public int LocalDeviceMode = 0;

            //int LocalClass1
            public int LocalClass1 = 0;

            //int LocalClass2;
            public int LocalClass2 = 0;

            //int LocalClass3;
            public int LocalClass3 = 0;

            //BOOL Authentication;
            public bool Authentication = false;

            //BOOL Encryption;
            public bool Encryption = false;

            //length
            public int length
            {
                get
                {
                    return 224;
                }
            }
        }

        [StructLayout(LayoutKind.Sequential)]
        public class BTST_DEVICEINFO
        {
            //int DeviceErrorFlag;
            public int DeviceErrorFlag = 0;

            //int DeviceHandle;
            public int DeviceHandle = 0;

            //char DeviceName[Def.DEF_NAME_LENGTH];
            public char[] DeviceName = new char[Def.BTDEF_NAME_LENGTH];

            //char DeviceAddress[Def.DEF_ADDRESS_LENGTH];
            public char[] DeviceAddress = new char[Def.BTDEF_ADDRESS_LENGTH];

            //int LocalClass1
            public int LocalClass1 = 0;

            //int LocalClass2;
            public int LocalClass2 = 0;

            //int LocalClass3;
            public int LocalClass3 = 0;

            //int ProfileNumber;
            public int ProfileNumber = 0;

            //ushort ProfileUUID[Def.BTDEF_MAX_UUID_NUMBER];
            public short[] ProfileUUID = new short[Def.BTDEF_MAX_UUID_NUMBER];

            //length
            public int length
            {
                get
                {
                    return 256;
                }
            }
        }

        //*****************************************************************************
        //  Error Definitions
        //*****************************************************************************

        //Inquiry Discoverable Modes
        public class Def
        {
            public const int BTMODE_NO_SCANS = 0; //Not Discoverable
            public const int BTMODE_INQUIRY_ENABLED = 1; //Inquiry mode enabled
            public const int BTMODE_LIMITED_ACCESSIBLE = 2; //Limited Discoverable mode enabled
            public const int BTMODE_PAGE_ENABLED = 4; //Page mode is enabled.
            public const int BTMODE_BOTH_ENABLED = 5; //Inquiry and Page mode is enabled.

            //Bit masks for LocalClass and DeviceClass1
            public const int BTCOD_LIMITED_DISCOVERABLE = 0x000001; //bit 0
            public const int BTCOD_RESERVED_1           = 0x000002;
            public const int BTCOD_RESERVED_2           = 0x000004;
            public const int BTCOD_POSITIONING          = 0x000008; // bit 3
            public const int BTCOD_NETWORKING           = 0x000010;
            public const int BTCOD_RENDERING            = 0x000020;
            public const int BTCOD_CAPTURING            = 0x000040;
            public const int BTCOD_OBJECT_TRANSFER      = 0x000080;
            public const int BTCOD_AUDIO                = 0x000100;
            public const int BTCOD_TELEPHONY            = 0x000200;
            public const int BTCOD_INFORMATION          = 0x000400; // bit 10

            //Major Device classes for LocalClass and DeviceClass1
            public const int BTCOD_MAJOR_MISC                   = 0x000000;
            public const int BTCOD_MAJOR_COMPUTER               = 0x000001;
            public const int BTCOD_MAJOR_PHONE                  = 0x000002;
            public const int BTCOD_MAJOR_LAN_ACCESS_POINT       = 0x000003;
            public const int BTCOD_MAJOR_AUDIO                  = 0x000004;
            public const int BTCOD_MAJOR_PERIPHERAL             = 0x000005;
            public const int BTCOD_MAJOR_IMAGING                = 0x000006;
            public const int BTCOD_MAJOR_UNCLASSIFIED           = 0x00001f;

            //Minor Device classes for Computer class
            public const int BTCOD_MINOR_UNCLASSIFIED           = 0x000000;
            public const int BTCOD_COMPUTER_DESKTOP             = 0x000001;
            public const int BTCOD_COMPUTER_SERVER              = 0x000002;
            public const int BTCOD_COMPUTER_LAPTOP              = 0x000003;
            public const int BTCOD_COMPUTER_HANDHELD            = 0x000004;
            public const int BTCOD_COMPUTER_PALM                = 0x000005;
            public const int BTCOD_COMPUTER_WEARABLE            = 0x000006;

            //Minor Device classes for Phone class
            public const int BTCOD_PHONE_CELLULAR               = 0x000001;
            public const int BTCOD_PHONE_CORDLESS               = 0x000002;
            public const int BTCOD_PHONE_SMART                  = 0x000003;
            public const int BTCOD_PHONE_MODEM                  = 0x000004;

            //Minor Device classes for LAN access point
            public const int BTCOD_LAP_FULLY_AVAILABLE          = 0x000000;
            public const int BTCOD_LAP_USAGE_1                  = 0x000008;
            public const int BTCOD_LAP_USAGE_2                  = 0x000010;
            public const int BTCOD_LAP_USAGE_3                  = 0x000018;
            public const int BTCOD_LAP_USAGE_4                  = 0x000020;
            public const int BTCOD_LAP_USAGE_5                  = 0x000028;
            public const int BTCOD_LAP_USAGE_6                  = 0x000030;
            public const int BTCOD_LAP_NOT_AVAILABLE            = 0x000038;

            //Minor Device Classes for Audio/Video class
            public const int BTCOD_AUDIO_HEADSET_PROFILE        = 0x000001;
            public const int BTCOD_AUDIO_HANDS_FREE             = 0x000002;
            public const int BTCOD_AUDIO_RESERVED1              = 0x000003;
            public const int BTCOD_AUDIO_MICROPHONE             = 0x000004;
            public const int BTCOD_AUDIO_LOUDSPEAKER            = 0x000005;
            public const int BTCOD_AUDIO_HEADPHONES             = 0x000006;
            public const int BTCOD_AUDIO_PORTABLE_AUDIO         = 0x000007;
            public const int BTCOD_AUDIO_CAR_AUDIO              = 0x000008;
            public const int BTCOD_AUDIO_SET_TOP_BOX            = 0x000009;
            public const int BTCOD_AUDIO_HI_FI_DEVICE           = 0x00000a;
            public const int BTCOD_AUDIO_VCR                    = 0x00000b;
            public const int BTCOD_AUDIO_VIDEO_CAMERA           = 0x00000c;
            public const int BTCOD_AUDIO_CAMCORDER              = 0x00000d;
            public const int BTCOD_AUDIO_VIDEO_MONITOR          = 0x00000e;
            public const int BTCOD_AUDIO_DISPLAY_LOUDSPEAKER    = 0x00000f;
            public const int BTCOD_AUDIO_VIDEO_CONFERENCING     = 0x000010;
            public const int BTCOD_AUDIO_RESERVED               = 0x000011;
            public const int BTCOD_AUDIO_GAMING_TOY             = 0x000012;

            //Minor Device Classes for Peripheral class
            public const int BTCOD_PP_KEYBOARD                  = 0x000010;
            public const int BTCOD_PP_POINTING_DEVICE           = 0x000020;
            public const int BTCOD_PP_COMBO_DEVICE              = 0x000030;

            public const int BTCOD_PP_UNCATEGORIZED             = 0x000000;
            public const int BTCOD_PP_JOYSTICK                  = 0x000001;
            public const int BTCOD_PP_GAMEPAD                   = 0x000002;
            public const int BTCOD_PP_REMOTE_CONTROL            = 0x000003;
            public const int BTCOD_PP_SENSING_DEVICE            = 0x000004;

            public const int BTCOD_PP_KEYBOARD_UNCATEGORIZED    = 0x000010;
            public const int BTCOD_PP_KEYBOARD_JOYSTICK         = 0x000011;
            public const int BTCOD_PP_KEYBOARD_GAMEPAD          = 0x000012;
            public const int BTCOD_PP_KEYBOARD_REMOTE_CONTROL   = 0x000013;
            public const int BTCOD_PP_KEYBOARD_SENSING_DEVICE   = 0x000014;

            public const int BTCOD_PP_POINTING_DEVICE_UNCATEGORIZED     = 0x000020;
            public const int BTCOD_PP_POINTING_DEVICE_JOYSTICK          = 0x000021;
            public const int BTCOD_PP_POINTING_DEVICE_GAMEPAD           = 0x000022;
            public const int BTCOD_PP_POINTING_DEVICE_REMOTE_CONTROL    = 0x000023;
            public const int BTCOD_PP_POINTING_DEVICE_SENSING_DEVICE    = 0x000024;

            public const int BTCOD_PP_COMBO_DEVICE_UNCATEGORIZED        = 0x000030;
            public const int BTCOD_PP_COMBO_DEVICE_JOYSTICK             = 0x000031;
            public const int BTCOD_PP_COMBO_DEVICE_GAMEPAD              = 0x000032;
            public const int BTCOD_PP_COMBO_DEVICE_REMOTE_CONTROL       = 0x000033;
            public const int BTCOD_PP_COMBO_DEVICE_SENSING_DEVICE       = 0x000034;

            //Minor Device Classes for Imaging class
            public const int BTCOD_IMAGING_RESERVED1            = 0x000001;
            public const int BTCOD_IMAGING_RESERVED2            = 0x000002;
            public const int BTCOD_IMAGING_DISPLAY              = 0x000004;
            public const int BTCOD_IMAGING_CAMERA               = 0x000008;
            public const int BTCOD_IMAGING_SCANNER              = 0x000010;
            public const int BTCOD_IMAGING_PRINTER              = 0x000020;

            //Inquiry Bit masks
            public const int DEF_BTCOD_LIMITED_DISCOVERABLE = 0x000001; //bit 0
            public const int DEF_BTCOD_RESERVED_1 = 0x000002;
            public const int DEF_BTCOD_RESERVED_2 = 0x000004;
            public const int DEF_BTCOD_POSITIONING = 0x000008; // bit 3
            public const int DEF_BTCOD_NETWORKING = 0x000010;
            public const int DEF_BTCOD_RENDERING = 0x000020;
            public const int DEF_BTCOD_CAPTURING = 0x000040;
            public const int DEF_BTCOD_OBJECT_TRANSFER = 0x000080;
            public const int DEF_BTCOD_AUDIO = 0x000100;
            public const int DEF_BTCOD_TELEPHONY = 0x000200;
            public const int DEF_BTCOD_INFORMATION = 0x000400; // bit 10

            //BT UUID Protocols
            public const int BTUUID_SDP_PROTOCOL            = 0x0001;
            public const int BTUUID_RFCOMM_PROTOCOL         = 0x0003;
            public const int BTUUID_TCS_PROTOCOL            = 0x0005;
            public const int BTUUID_CTP_PROTOCOL            = 0x0007;
            public const int BTUUID_L2CAP_PROTOCOL          = 0x0100;
            public const int BTUUID_IP_PROTOCOL             = 0x0009;
            public const int BTUUID_UDP_PROTOCOL            = 0x0002;
            public const int BTUUID_TCP_PROTOCOL            = 0x0004;
            public const int BTUUID_TCS_AT_PROTOCOL         = 0x0006;
            public const int BTUUID_OBEX_PROTOCOL           = 0x0008;
            public const int BTUUID_FTP_PROTOCOL            = 0x000A;
            public const int BTUUID_HTTP_PROTOCOL           = 0x000C;
            public const int BTUUID_WSP_PROTOCOL            = 0x000E;
            public const int BTUUID_BNEP_PROTOCOL           = 0x000F;
            public const int BTUUID_UPNP_PROTOCOL           = 0x0010;
            public const int BTUUID_HIDP_PROTOCOL           = 0x0011;

            //BT UUIDs
            public const int BTUUID_SERVICE_DISCOVERY_SERVER        = 0x1000;
            public const int BTUUID_BROWSE_GROUP_DESCRIPTOR         = 0x1001;
            public const int BTUUID_PUBLIC_BROWSE_ROOT              = 0x1002;
            public const int BTUUID_PUBLIC_BROWSE_GROUP             = 0x1002;
            public const int BTUUID_SERIAL_PORT                     = 0x1101;
            public const int BTUUID_LAN_ACCESS_USING_PPP            = 0x1102;
            public const int BTUUID_DIALUP_NETWORKING               = 0x1103;
            public const int BTUUID_IR_MC_SYNC                      = 0x1104;
            public const int BTUUID_OBEX_OBJECT_PUSH                = 0x1105;
            public const int BTUUID_OBEX_FILE_TRANSFER              = 0x1106;
            public const int BTUUID_IR_MC_SYNC_COMMAND              = 0x1107;
            public const int BTUUID_HEADSET                         = 0x1108;
            public const int BTUUID_CORDLESS_TELEPHONY              = 0x1109;
            public const int BTUUID_INTERCOM                        = 0x1110;
            public const int BTUUID_FAX                             = 0x1111;
            public const int BTUUID_HEADSET_AUDIO_GATEWAY           = 0x1112;
            public const int BTUUID_WAP                             = 0x1113;
            public const int BTUUID_WAP_CLIENT                      = 0x1114;
            public const int BTUUID_PANU                            = 0x1115;
            public const int BTUUID_NAP                             = 0x1116;
            public const int BTUUID_GN                              = 0x1117;
            public const int BTUUID_DIRECT_PRINTING                 = 0x1118;
            public const int BTUUID_REFERENCE_PRINTING              = 0x1119;
            public const int BTUUID_IMAGING                         = 0x111a;
            public const int BTUUID_IMAGING_RESPONDER               = 0x111b;
            public const int BTUUID_IMAGING_AUTOMATIC_ARCHIVE       = 0x111c;
            public const int BTUUID_IMAGING_REFERENCE_OBJECTS       = 0x111d;
            public const int BTUUID_HANDSFREE                       = 0x111e;
            public const int BTUUID_HANDSFREE_AUDIO_GATEWAY         = 0x111f;
            public const int BTUUID_DIRECT_PRINTING_REFERENCE_OBJECTS = 0x1120;
            public const int BTUUID_REFLECTED_UI                    = 0x1121;
            public const int BTUUID_BASIC_PRINTING                  = 0x1122;
            public const int BTUUID_PRINTING_STATUS                 = 0x1123;
            public const int BTUUID_HUMAN_INTERFACE_DEVICE_SERVICE  = 0x1124;
            public const int BTUUID_HARDCOPY_CABLE_REPLACEMENT      = 0x1125;
            public const int BTUUID_CHR_PRINT                       = 0x1126;
            public const int BTUUID_HCR_SCAN                        = 0x1127;
            public const int BTUUID_COMMON_ISDN_ACCESS              = 0x1128;
            public const int BTUUID_VIDEO_CONFERENCING_GW           = 0x1129;
            public const int BTUUID_PNP_INFORMATION                 = 0x1200;
            public const int BTUUID_GENERIC_NETWORKING              = 0x1201;
            public const int BTUUID_GENERIC_FILE_TRANSFER           = 0x1202;
            public const int BTUUID_GENERIC_AUDIO                   = 0x1203;
            public const int BTUUID_GENERIC_TELEPHONY               = 0x1204;
            public const int BTUUID_CTP                             = 0x1205;

            //*************************************************************************
            // BlueTooth Protocol Message bases
            //*************************************************************************
            public const int BTERR_CAT_BASE                     = 0x8000; // BTLib Error code range
            public const int BTERR_SUCCESS                      = 0;

            // BT message categories that map to specific bases (higher bytes)
            public const int BTERR_CAT_NO_CATEGORY              = 0x000000; // No category
            public const int BTERR_CAT_UART                     = 0x100000; // UART message category base
            public const int BTERR_CAT_OSIF                     = 0xA00000; // OSIF message category base
            public const int BTERR_CAT_L2HCI                    = 0xB00000; // L2HCI message category base
            public const int BTERR_CAT_RFCOMM                   = 0xC00000; // RFCOMM message category base
            public const int BTERR_CAT_SDK                      = 0xD00000; // SDK message category base
            public const int BTERR_CAT_LYM                      = 0xE00000; // LYM message category base
            public const int BTERR_CAT_IPC_RPC                  = 0xF00000; // IPC RPC message category base
            public const int BTERR_CAT_OBEX                     = 0x900000; // OBEX message category base
            public const int BTERR_CAT_BLUETOOTH                = 0x400000; // BTUART.DLL message category base
            public const int BTERR_CAT_WSADAPTER                = 0x800000; // WSADAPTER message category base
            public const int BTERR_CAT_WINSOCK_2X               = 0x700000; // WINSOCK 2X message category base
            public const int BTERR_CAT_BNEP                     = 0x600000; // BNEP message category base
            public const int BTERR_CAT_WINDOWS_SYSTEM           = 0x500000; // Windows CE message category base
            public const int BTERR_CAT_WINDOWS_REGISTRY         = 0x1000000;// Windows CE registry message category base

            //*************************************************************************
            // WAVE Manager Specific Error Codes
            //*************************************************************************
            // Catergory 0: Windows CE or Platform builder
            // Catergory 1: UART/Bluetooth
            // Catergory 2: System
            // Catergory 3: App. WAVE Manager
            // Category 4: Registry

            // Category 0: Invalid Parameter
            public const int BTERR_INVALID_PARAMETER_1          = (BTERR_CAT_NO_CATEGORY + 0x0001);
            public const int BTERR_INVALID_PARAMETER_2          = (BTERR_CAT_NO_CATEGORY + 0x0002);
            public const int BTERR_INVALID_PARAMETER_3          = (BTERR_CAT_NO_CATEGORY + 0x0003);
            public const int BTERR_INVALID_PARAMETER_4          = (BTERR_CAT_NO_CATEGORY + 0x0004);
            public const int BTERR_INVALID_PARAMETER_5          = (BTERR_CAT_NO_CATEGORY + 0x0005);
            public const int BTERR_INVALID_PARAMETER_6          = (BTERR_CAT_NO_CATEGORY + 0x0006);
            public const int BTERR_INVALID_PARAMETER_7          = (BTERR_CAT_NO_CATEGORY + 0x0007);
            public const int BTERR_INVALID_PARAMETER_8          = (BTERR_CAT_NO_CATEGORY + 0x0008);
            public const int BTERR_INVALID_PARAMETER_9          = (BTERR_CAT_NO_CATEGORY + 0x0009);
            public const int BTERR_INVALID_PARAMETER_10         = (BTERR_CAT_NO_CATEGORY + 0x000A);
            public const int BTERR_INVALID_PARAMETER_11_OR_MORE = (BTERR_CAT_NO_CATEGORY + 0x000B);

            // Category 0: General Errors
            public const int BTERR_FAILED                       = (BTERR_CAT_NO_CATEGORY + 0x000C);
            public const int BTERR_PENDING                      = (BTERR_CAT_NO_CATEGORY + 0x000D);
            public const int BTERR_NO_MEMORY                    = (BTERR_CAT_NO_CATEGORY + 0x000E);
            public const int BTERR_INVALID_PARAMETER            = (BTERR_CAT_NO_CATEGORY + 0x000F);
            public const int BTERR_OPERATION_FAILED             = (BTERR_CAT_NO_CATEGORY + 0x0010);
            public const int BTERR_INVALID_HANDLE               = (BTERR_CAT_NO_CATEGORY + 0x0011);
            public const int BTERR_CONNECTION_CLOSED            = (BTERR_CAT_NO_CATEGORY + 0x0012);
            public const int BTERR_BUFFER_TOO_SMALL             = (BTERR_CAT_NO_CATEGORY + 0x0013);
            public const int BTERR_END_OF_LIST                  = (BTERR_CAT_NO_CATEGORY + 0x0014);
            public const int BTERR_ALREADY_EXISTST              = (BTERR_CAT_NO_CATEGORY + 0x0015);
            public const int BTERR_NOT_FOUND                    = (BTERR_CAT_NO_CATEGORY + 0x0016);
            public const int BTERR_OVERFLOW                     = (BTERR_CAT_NO_CATEGORY + 0x0017);
            public const int BTERR_TIMEOUT                      = (BTERR_CAT_NO_CATEGORY + 0x0018);
            public const int BTERR_NOT_IMPLEMENTED              = (BTERR_CAT_NO_CATEGORY + 0x0019);
            public const int BTERR_NO_RESOURCBTES               = (BTERR_CAT_NO_CATEGORY + 0x001A);
            public const int BTERR_INVALID_CONNECTION           = (BTERR_CAT_NO_CATEGORY + 0x001B);
            public const int BTERR_UNINITIALIZED                = (BTERR_CAT_NO_CATEGORY + 0x001C);
            public const int BTERR_UNLOADING                    = (BTERR_CAT_NO_CATEGORY + 0x001D);
            public const int BTERR_NO_SERVER                    = (BTERR_CAT_NO_CATEGORY + 0x001E);
            public const int BTERR_INVALID_STATE                = (BTERR_CAT_NO_CATEGORY + 0x001F);
            public const int BTERR_HW_ERROR                     = (BTERR_CAT_NO_CATEGORY + 0x0020);

            //*************************************************************************
            // GENERAL ERROR CODES
            //*************************************************************************
            public const int BTERR_DOES_NOT_EXIST               = (BTERR_CAT_NO_CATEGORY + 0x0021);
            public const int BTERR_CONNECTION_FAILED            = (BTERR_CAT_NO_CATEGORY + 0x0022);
            public const int BTERR_CONNECTION_LOST              = (BTERR_CAT_NO_CATEGORY + 0x0023);
            public const int BTERR_EARLY_RETURN                 = (BTERR_CAT_NO_CATEGORY + 0x0024);
            public const int BTERR_CANCELLED_BY_USER            = (BTERR_CAT_NO_CATEGORY + 0x0025);
            public const int BTERR_UNAUTHORIZED                 = (BTERR_CAT_NO_CATEGORY + 0x0026);
            public const int BTERR_INVALID_CHANNEL              = (BTERR_CAT_NO_CATEGORY + 0x0027);
            public const int BTERR_CONFLICT                     = (BTERR_CAT_NO_CATEGORY + 0x0028);
            public const int BTERR_COULD_NOT_WRITE_TO_FILE      = (BTERR_CAT_NO_CATEGORY + 0x0029);
            public const int BTERR_SHARE_DOES_NOT_EXIST         = (BTERR_CAT_NO_CATEGORY + 0x002A);
            public const int BTERR_SCATTERNET                   = (BTERR_CAT_NO_CATEGORY + 0x002B);
            public const int BTERR_PACKET_DROPPED               = (BTERR_CAT_NO_CATEGORY + 0x002C);
            public const int BTERR_MALFORMED_PACKET             = (BTERR_CAT_NO_CATEGORY + 0x002D);
            public const int BTERR_REDUNDANT                    = (BTERR_CAT_NO_CATEGORY + 0x002E);
            public const int BTERR_COULD_NOT_OPEN_FILE          = (BTERR_CAT_NO_CATEGORY + 0x002F);

            //*************************************************************************
            // TCPIP ERROR CODES
            //*************************************************************************
            public const int BTERR_TCPIP_NOT_AVAILABLE          = (BTERR_CAT_NO_CATEGORY + 0x0030);

            //*************************************************************************
            // MISC ERROR CODES
            //*************************************************************************
            public const int BTERR_INVALID_CRITICAL_SECTION     = (BTERR_CAT_NO_CATEGORY + 0x0031);
            public const int BTERR_BIND                         = (BTERR_CAT_NO_CATEGORY + 0x0032);
            public const int BTERR_OPENING_SOCKET               = (BTERR_CAT_NO_CATEGORY + 0x0033);
            public const int BTERR_MAXIMUM_RECURSION            = (BTERR_CAT_NO_CATEGORY + 0x0034);
            public const int BTERR_NO_MATCH                     = (BTERR_CAT_NO_CATEGORY + 0x0035);
            public const int BTERR_PROTOCOL_UNAVAILABLE         = (BTERR_CAT_NO_CATEGORY + 0x0036);
            public const int BTERR_VERSION                      = (BTERR_CAT_NO_CATEGORY + 0x0037);
            public const int BTERR_VALUE_NOT_FOUND              = (BTERR_CAT_NO_CATEGORY + 0x0038);

            //*************************************************************************
            // Object Exchange (OBEX) ERROR Codes
            //*************************************************************************
            public const int BTERR_SET_STRING_VALUE             = (BTERR_CAT_NO_CATEGORY + 0x0039);
            public const int BTERR_SET_UINT_VALUE               = (BTERR_CAT_NO_CATEGORY + 0x003A);
            public const int BTERR_SET_BIN_VALUE                = (BTERR_CAT_NO_CATEGORY + 0x003B);
            public const int BTERR_UNK_VALUE_TYPE               = (BTERR_CAT_NO_CATEGORY + 0x003C);

            //*************************************************************************
            // Special Protocol Interface Error Codes
            //*************************************************************************
            public const int BTERR_MALFORMED_ADDRESS            = (BTERR_CAT_NO_CATEGORY + 0x003D);
            public const int BTERR_INVALID_PORT                 = (BTERR_CAT_NO_CATEGORY + 0x003E);
            public const int BTERR_INVALID_UUID                 = (BTERR_CAT_NO_CATEGORY + 0x003F);
            public const int BTERR_SERVICE_DOES_NOT_EXIST       = (BTERR_CAT_NO_CATEGORY + 0x0040);
            public const int BTERR_OBJECT_TYPE_INVALID          = (BTERR_CAT_NO_CATEGORY + 0x0041);
            public const int BTERR_DEFAULT_OBJECT_NOT_SET       = (BTERR_CAT_NO_CATEGORY + 0x0042);
            public const int BTERR_MALFORMED_PROPERTY           = (BTERR_CAT_NO_CATEGORY + 0x0043);
            public const int BTERR_COULD_NOT_READ_FILE          = (BTERR_CAT_NO_CATEGORY + 0x0044);
            public const int BTERR_FILE_NOT_FOUND               = (BTERR_CAT_NO_CATEGORY + 0x0045);
            public const int BTERR_DIRECTORY_NOT_FOUND          = (BTERR_CAT_NO_CATEGORY + 0x0046);
            public const int BTERR_CONNECTED                    = (BTERR_CAT_NO_CATEGORY + 0x0047);
            public const int BTERR_MALFORMED_PRINTABLE_STRING   = (BTERR_CAT_NO_CATEGORY + 0x0048);
            public const int BTERR_MAX_FILESIZE_REACH           = (BTERR_CAT_NO_CATEGORY + 0x0049);

            public const int BTERR_LIB_INIT                     = (256);
            public const int BTERR_APP_EXIST                    = (257); //Application already exists
            public const int BTERR_DEVICE_LIST                  = (258); //No device in device list
            public const int BTERR_DEVICE_ADDRESS               = (259); //Invalid device address format
            public const int BTERR_POWER_MODULE                 = (260);

            //*************************************************************************
            // REGISTRY ERROR CODES
            //*************************************************************************
            public const int BTERR_REG_OPEN                     = (BTERR_CAT_NO_CATEGORY + 0x200);
            public const int BTERR_REG_WRITE                    = (BTERR_CAT_NO_CATEGORY + 0x201);
            public const int BTERR_REG_READ                     = (BTERR_CAT_NO_CATEGORY + 0x202);
            public const int BTERR_REG_DELETE                   = (BTERR_CAT_NO_CATEGORY + 0x203);
            public const int BTERR_REG_NO_DATA                  = (BTERR_CAT_NO_CATEGORY + 0x204);
            public const int BTERR_REG_NOT_FOUND                = (BTERR_CAT_NO_CATEGORY + 0x205);

            //*************************************************************************
            // UART ERROR CODES
            //*************************************************************************
            public const int BTERR_DISCONNECT                   = (BTERR_CAT_NO_CATEGORY + 0x300);
            public const int BTERR_NO_LINK                      = (BTERR_CAT_NO_CATEGORY + 0x301);
            public const int BTERR_IN_USE                       = (BTERR_CAT_NO_CATEGORY + 0x302);
            public const int BTERR_BUSY                         = (BTERR_CAT_NO_CATEGORY + 0x303); // Operation is busy - try again later
            public const int BTERR_DEVICE_NOT_FOUND             = (BTERR_CAT_NO_CATEGORY + 0x304);

            //*************************************************************************//
            public const int BTERR_NO_CONNECTION                = (BTERR_CAT_NO_CATEGORY + 0x305);
            public const int BTERR_INVALID_PARAM                = (BTERR_CAT_NO_CATEGORY + 0x306);
            public const int BTERR_IN_PROGRESS                  = (BTERR_CAT_NO_CATEGORY + 0x307);
            public const int BTERR_RESTRICTED                   = (BTERR_CAT_NO_CATEGORY + 0x308);
            public const int BTERR_INVALID_TYPE                 = (BTERR_CAT_NO_CATEGORY + 0x309);
            public const int BTERR_HCI_INIT_ERR                 = (BTERR_CAT_NO_CATEGORY + 0x30A);
            public const int BTERR_NOT_SUPPORTED                = (BTERR_CAT_NO_CATEGORY + 0x30B);
            public const int BTERR_SDP_CONT_STATE               = (BTERR_CAT_NO_CATEGORY + 0x30C);
            public const int BTERR_OPEN                         = (BTERR_CAT_NO_CATEGORY + 0x30D);
            public const int BTERR_STACK_DOWN                   = (BTERR_CAT_NO_CATEGORY + 0x30E);
            public const int BTERR_ABORT                        = (BTERR_CAT_NO_CATEGORY + 0x30F);
            public const int BTERR_CANCELLED                    = (BTERR_CAT_NO_CATEGORY + 0x310);
            public const int BTERR_UART_ONOFF                   = (BTERR_CAT_NO_CATEGORY + 0x311);
            public const int BTERR_PASSKEY_SETTING              = (BTERR_CAT_NO_CATEGORY + 0x312);
            public const int BTERR_BTSTACK_DISABLE              = (BTERR_CAT_NO_CATEGORY + 0x7FFF);
            public const int BTERR_BTSTACK_PDA_SLEEP            = (BTERR_CAT_NO_CATEGORY + 0x7FFE);
            public const int BTERR_BTSTACK_RADIO_OFF            = (BTERR_CAT_NO_CATEGORY + 0x7FFD);
            public const int BTERR_BTSTACK_RADIO_CRASHED        = (BTERR_CAT_NO_CATEGORY + 0x7FFC);
            public const int BTERR_BTSTACK_STKMGR_DOWN          = (BTERR_CAT_NO_CATEGORY + 0x7FFB);
            public const int BTERR_BTSTACK_NOT_OPERATIONAL      = (BTERR_CAT_NO_CATEGORY + 0x7FFA);

            //*************************************************************************
            // LAYER 2 HCI ERRORS
            //*************************************************************************
            // Unknown HCI Command
            public const int BTERR_UNKNOW_HCI_COMMAND   = (BTERR_CAT_NO_CATEGORY + 0x001);

            // No Connection
            public const int BTERR_NO_CONNECTION2       = (BTERR_CAT_NO_CATEGORY + 0x002);

            // Hardware Failure
            public const int BTERR_HARDWARE_FAILURE     = (BTERR_CAT_NO_CATEGORY + 0x003);

            /// Page Timeout
            public const int BTERR_PAGE_TIMEOUT         = (BTERR_CAT_NO_CATEGORY + 0x004);

            // Authentication Failure
            public const int BTERR_AUTHENTICATION_FAILURE = (BTERR_CAT_NO_CATEGORY + 0x005);

            // Key Missing
            public const int BTERR_KEY_MISSING = (BTERR_CAT_NO_CATEGORY + 0x006);

            // Memory Full
            public const int BTERR_MEMORY_FULL = (BTERR_CAT_NO_CATEGORY + 0x007);

            // Connection Timeout
            public const int BTERR_CONNECTION_TIMEOUT = (BTERR_CAT_NO_CATEGORY + 0x008);

            // Max Number of Connections
            public const int BTERR_MAX_NUM_CONNECTIONS = (BTERR_CAT_NO_CATEGORY + 0x009);

            // Max Number of SCO Connections to a Device
            public const int BTERR_MAX_NUM_SCO_CONNECTIONS = (BTERR_CAT_NO_CATEGORY + 0x00A);

            // ACL Connection Already Exists
            public const int BTERR_ACL_CONNECTION_EXISTS = (BTERR_CAT_NO_CATEGORY + 0x00B);

            // Command Disallowed
            public const int BTERR_COMMAND_DISALLOWED = (BTERR_CAT_NO_CATEGORY + 0x00C);

            // Host rejected due to limited resources
            public const int BTERR_HOST_REJECT_LIMIT_RES = (BTERR_CAT_NO_CATEGORY + 0x00D);

            // Host rejected due to security reasons
            public const int BTERR_HOST_REJECT_SECURITY = (BTERR_CAT_NO_CATEGORY + 0x00E);

            // Host rejected because remote device is only a personal device
            public const int BTERR_HOST_REJECT_PERSONAL_DEV = (BTERR_CAT_NO_CATEGORY + 0x00F);

            // Host Timeout
            public const int BTERR_HOST_TIMEOUT = (BTERR_CAT_NO_CATEGORY + 0x010);

            // Unsupported feature or parameter value
            public const int BTERR_UNSUPPORTED = (BTERR_CAT_NO_CATEGORY + 0x011);

            // Invalid HCI Command parameter
            public const int BTERR_INVALID_HCI_PARAMETER = (BTERR_CAT_NO_CATEGORY + 0x012);

            // Host terminated the connection
            public const int BTERR_HOST_TERM_CONNECTION = (BTERR_CAT_NO_CATEGORY + 0x013);

            // Host terminated the connection due to low resources
            public const int BTERR_HOST_LOW_RESOURCES = (BTERR_CAT_NO_CATEGORY + 0x014);

            // Host terminated the connection due to a power off
            public const int BTERR_HOST_ABOUT_TO_POWER_OFF = (BTERR_CAT_NO_CATEGORY + 0x015);

            // Connection terminated by Local Host
            public const int BTERR_CONNECTION_TERMINATED = (BTERR_CAT_NO_CATEGORY + 0x016);

            // Repeated attempts
            public const int BTERR_REPEATED_ATTEMPTS = (BTERR_CAT_NO_CATEGORY + 0x017);

            // Pairing not allowed
            public const int BTERR_PAIRING_NOT_ALLOWED = (BTERR_CAT_NO_CATEGORY + 0x018);

            // Unknown LMP PDU
            public const int BTERR_UNKNOWN_LMP_PDU = (BTERR_CAT_NO_CATEGORY + 0x019);

            // Unsupported Remote Feature
            public const int BTERR_UNSUPPORTED_REMOTE_FEATURE = (BTERR_CAT_NO_CATEGORY + 0x01A);

            // SCO Offset Rejected
            public const int BTERR_SCO_OFFSET_REJECTED = (BTERR_CAT_NO_CATEGORY + 0x01B);

            // SCO Interval Rejected
            public const int BTERR_SCO_INTERVAL_REJECTED = (BTERR_CAT_NO_CATEGORY + 0x01C);

            // SCO Air mode rejected
            public const int BTERR_SCO_AIR_MODE_REJECTED = (BTERR_CAT_NO_CATEGORY + 0x01D);

            // Invalid LMP Parameter
            public const int BTERR_INVALID_LMP_PARAMETER = (BTERR_CAT_NO_CATEGORY + 0x01E);

            // Unspecified Error
            public const int BTERR_UNSPECIFIED_ERROR = (BTERR_CAT_NO_CATEGORY + 0x01F);

            // LMP Parameter Value
            public const int BTERR_LMP_PARAMETER_VALUE = (BTERR_CAT_NO_CATEGORY + 0x020);

            // Unsupported LMP Parameter value
            public const int BTERR_UNSUPPORTED_LMP_PARAMETER = (BTERR_CAT_NO_CATEGORY + 0x021);

            // LMP Response Timeout
            public const int BTERR_LMP_RESPONCE_TIMEOUT = (BTERR_CAT_NO_CATEGORY + 0x022);

            // LMP Transaction Collision
            public const int BTERR_LMP_TRANSACTION_COLLISION = (BTERR_CAT_NO_CATEGORY + 0x023);

            // LMP PDU rejected
            public const int BTERR_LMP_PDU_NOT_ALLOWED = (BTERR_CAT_NO_CATEGORY + 0x024);

            // Encryption mode rejected
            public const int BTERR_ENCRYPTION_MODE_DENIED = (BTERR_CAT_NO_CATEGORY + 0x025);

            // Unit Key used
            public const int BTERR_UNIT_KEY_USED = (BTERR_CAT_NO_CATEGORY + 0x026);

            // QoS not supported
            public const int BTERR_QOS_NOT_SUPPORTED = (BTERR_CAT_NO_CATEGORY + 0x027);

            // Instant passed
            public const int BTERR_INSTANT_PASSED = (BTERR_CAT_NO_CATEGORY + 0x028);

            // Pairing not supported with a unit key
            public const int BTERR_BAD_PARING_WITH_UNIT_KEY = (BTERR_CAT_NO_CATEGORY + 0x029);

            //*************************************************************************
            // RFCOMM Error codes
            //*************************************************************************
            // Parameter Negotiation Failed
            public const int BTERR_PARAMETER_NEGOTIATION_FAILED = (BTERR_CAT_NO_CATEGORY + 0x7FFF);

            // No Channel
            public const int BTERR_NO_CHANNEL = (BTERR_CAT_NO_CATEGORY + 0x7FFE);

            // PN Failed (possibly security)
            public const int BTERR_PN_FAILED = (BTERR_CAT_NO_CATEGORY + 0x7FFD);

            // Not Supported Control (DLC_PARAMS_RESP received from remote)
            public const int BTERR_NSC_RECVED = (BTERR_CAT_NO_CATEGORY + 0x7FFC);

            // Flow control error
            public const int BTERR_FLOW_CONTROL = (BTERR_CAT_NO_CATEGORY + 0x7FFB);

            // FCS Error
            public const int BTERR_FCS_ERROR = (BTERR_CAT_NO_CATEGORY + 0x7FFA);

            //*************************************************************************
            // Native Windows Ce Errors
            //*************************************************************************
            public const int BTERR_OSIF_PERM     = (BTERR_CAT_NO_CATEGORY + 0x7FFF);   // permission denied
            public const int BTERR_OSIF_ACCESS   = (BTERR_CAT_NO_CATEGORY + 0x7FFE);   // permission denied
            public const int BTERR_OSIF_NAMETOOLONG = (BTERR_CAT_NO_CATEGORY + 0x7FFD);   // name too long */
            public const int BTERR_OSIF_NOENT    = (BTERR_CAT_NO_CATEGORY + 0x7FFC);   // no such file
            public const int BTERR_OSIF_NOTDIR   = (BTERR_CAT_NO_CATEGORY + 0x7FFB);   // Not a directory
            public const int BTERR_OSIF_ROFS     = (BTERR_CAT_NO_CATEGORY + 0x7FFA);   // Read-only file system
            public const int BTERR_OSIF_LOOP     = (BTERR_CAT_NO_CATEGORY + 0x7FF9);   // Too many symbolic links encountered
            public const int BTERR_OSIF_NOSPC    = (BTERR_CAT_NO_CATEGORY + 0x7FF8);   // No space left on device
            public const int BTERR_OSIF_EXIST    = (BTERR_CAT_NO_CATEGORY + 0x7FF7);   // file already exists
            public const int BTERR_OSIF_BADF     = (BTERR_CAT_NO_CATEGORY + 0x7FF6);   // Bad file descriptor

            //*************************************************************************
            // Service Discovery Protocol Errors
            //*************************************************************************
            public const int BTERR_SDK_UNKNOWN_ATTR_ID  = (BTERR_CAT_NO_CATEGORY + 0x7FFF);   // unknown service attribute identifier
            public const int BTERR_SDK_NO_CHILDREN      = (BTERR_CAT_NO_CATEGORY + 0x7FFE);   // Sequence element had no children

                                                 // Server response to invalid request
            public const int BTERR_SDK_ERROR_RESPONSE = (BTERR_CAT_NO_CATEGORY + 0x7FFD);

            public const int BTERR_SDK_INVALID_PDL_NO_UUID = (BTERR_CAT_NO_CATEGORY + 0x7FFC); // no uuid in protocol data list element
            public const int BTERR_SDK_INVALID_PDL_NO_PROTOCOL = (BTERR_CAT_NO_CATEGORY + 0x7FFB); // no protocol in protocol data list element

                                                                                    // Protocol data list is complex uint32, should be flat element chain.
            public const int BTERR_SDK_INVALID_PDL_BAD_TYPE = (BTERR_CAT_NO_CATEGORY + 0x7FFA);

            //*************************************************************************
            // Layer Manager Errors
            //*************************************************************************
            public const int BTERR_LYM_LOAD_FAILED_UNK      = (BTERR_CAT_NO_CATEGORY + 0x7FFF);   // Load error due to an instance exists
            public const int BTERR_LYM_LOAD_FAILED_NO_MODULES = (BTERR_CAT_NO_CATEGORY + 0x7FFE); // Load error due to no modules
            public const int BTERR_LYM_LOAD_FAILED_HCI      = (BTERR_CAT_NO_CATEGORY + 0x7FFD);   // Load error due to HCI
            public const int BTERR_LYM_LOAD_FAILED_L2C      = (BTERR_CAT_NO_CATEGORY + 0x7FFC);   // Load error due to L2CAP
            public const int BTERR_LYM_LOAD_FAILED_RFC      = (BTERR_CAT_NO_CATEGORY + 0x7FFB);   // Load error due to RFCOMM
            public const int BTERR_LYM_LOAD_FAILED_SDP      = (BTERR_CAT_NO_CATEGORY + 0x7FFA);   // Load error due to SDP
            public const int BTERR_LYM_LOAD_FAILED_WSAD     = (BTERR_CAT_NO_CATEGORY + 0x7FF9);   // Load error due to WSAD
            public const int BTERR_LYM_PSM_NOT_FOUND        = (BTERR_CAT_NO_CATEGORY + 0x7FEA);
            public const int BTERR_LYM_ASYNC_CMD            = (BTERR_CAT_NO_CATEGORY + 0x7FE9);

            //*************************************************************************
            // Driver Errors
            //*************************************************************************
            public const int BTERR_DRIVER                   = (BTERR_CAT_NO_CATEGORY + 0x0400); //Common driver error
            public const int FUNCTION_UNSUPPORT             = (BTERR_CAT_NO_CATEGORY - 0x06);

            public const int BTWAKEON_ENABLE                = 1;
            public const int BTWAKEON_DISABLE               = 0;

            public const int BTDEF_NAME_LENGTH = 82;
            public const int BTDEF_ADDRESS_LENGTH = 18;
            public const int BTDEF_MAX_UUID_NUMBER = 16;
            public const int BTDEF_MAX_INQUIRY_NUM = 16;

            public const string BTPORT_SERIAL = "BTPORT_SERIAL"; //SPP(Serial) connection
            public const string BTPORT_DIALUP = "BTPORT_DIALUP"; //Dial Up Networking connection
            public const string BTPORT_LAN = "BTPORT_LAN"; //Lan Access Point(LAP) connection
            public const string BTPORT_PAN = "BTPORT_PAN"; //Personal Area Networking(PAN) connection
            public const string BTPORT_OBEX = "BTPORT_OBEX"; //Object Exchange(OBEX) Push connection
            public const string BTPORT_HEADSET = "BTPORT_HSAG"; //Head Set (HSAG) connection */

            //BTStatus
            public const int BTSTATUS_NOT_INITIALIZED           = 0x0000;
            public const int BTSTATUS_INITIALIZED               = 0x0001;
            public const int BTSTATUS_REINITIALIZING            = 0x0002;
            public const int BTSTATUS_REINIT_FAILED             = 0x0004;

            public const int BTCONNECT_NO_CONNECTION = 0x00000000;
            public const int BTCONNECT_SERIAL_CLIENT = 0x00000001;
            public const int BTCONNECT_SERIAL_SERVER = 0x00000002;
            public const int BTCONNECT_DIALUP = 0x00000004;
            public const int BTCONNECT_LAN = 0x00000008;
            public const int BTCONNECT_PAN = 0x00000010;
            public const int BTCONNECT_OBEX_CLIENT = 0x00000020;
            public const int BTCONNECT_OBEX_SERVER = 0x00000040;
            public const int BTCONNECT_HEADSET_CLIENT = 0x00000080;
            public const int BTCONNECT_HEADSET_SERVER = 0x00000100;

            //Enable flag for BTSetPasskey and BTSetBondable
            public const int BTPARAM_ENABLE         = 1;
            public const int BTPARAM_DISABLE        = 0;

            //SRMode for BTSetConnectionParameter
            public const int BTSRMODE_R0            = 0;
            public const int BTSRMODE_R1            = 1;
            public const int BTSRMODE_R2            = 2;

            //AFHMode for BTSetAFHStatus
            public const int BTAFH_DISABLE          = 0;
            public const int BTAFH_AUTO             = 1;
            public const int BTAFH_MANUAL           = 2;

            public const int BTAFH_CHANNEL_SIZE     = 10;
            public const int BTAFH_MIN_FREQENCY     = 2402;
            public const int BTAFH_MAX_FREQENCY     = 2480;

            //Sound path for BTSetSoundPath
            public const int BTSOUND_INTERNAL       = 0;
            public const int BTSOUND_HEADSET        = 1;

            //Object type for OBEXSendFile
            public const int BTOBEX_OBJECT_VCARD        = 1;
            public const int BTOBEX_OBJECT_VCALENDAR    = 3;
            public const int BTOBEX_OBJECT_VNOTE        = 5;
            public const int BTOBEX_OBJECT_VMESSAGE     = 6;
            public const int BTOBEX_OBJECT_ALL          = 255;
        }

        public class Api
        {
            //Summary: This function initalizes the BT core stack.
            //Parameter: NONE.
            //Return: If the function succeeds, the return value is BTERR_SUCCESS.
            //Otherwise, the return value may be one of the following error values.
            //BTERR_DRIVER - Error related to the Bluetooth device driver
            //BTERR_APP_EXIST - Another application is already initialized
            //BTERR_STACK_DOWN -Bluetooth stack is down.
            public static int BTInitialize()
            {
                int iResult = 0;

                try
                {
                    iResult = dllApi.BTInitialize();
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTInitialize()");
                    iResult = Def.BTERR_DRIVER;
                }
                return iResult;
            }

            //Summary: This function closes the BT core stack.
            //Parameter: NONE
            //Return: If the function succeeds, the return value is BTERR_SUCCESS.
            //Otherwise, the return value may be one of the following error values.
            //BTERR_DRIVER
            public static int BTDeInitialize()
            {

                int iResult = 0;
                try
                {
                    iResult = dllApi.BTDeInitialize();
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTDeInitialize()");
                }
                return iResult;
            }
            //Summary: This function retrieves information about the local device in the local device struct.
            // Parameter:
            //  LocalInfo - Device information structure.
            //Return: If the function succeeds, the return value is BTERR_SUCCESS.
            //Otherwise, the return value may be one of the following error values.
            //BTERR_DRIVER

            public static int BTGetLocalInfo(BTST_LOCALINFO LocalInfo)
            {
                int iResult = 0;
                byte[] ByteBuf = new byte[LocalInfo.length];

                try
                {
                    iResult = dllApi.BTGetLocalInfo(ByteBuf);
                    inCall.ByteBufToLocalInfo(ByteBuf, ref LocalInfo);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTGetLocalInfo()");
                }
                return iResult;
            }
            // Parameter:
            //  LocalInfo - Device information structure.
            //Return: If the function succeeds, the return value is BTERR_SUCCESS.
            //Otherwise, the return value may be one of the following error values.
            //BTERR_DRIVER
            public static int BTSetLocalInfo(BTST_LOCALINFO LocalInfo)
            {
                int iResult = 0;
                byte[] ByteBuf = new byte[LocalInfo.length];

                try
                {
                    inCall.LocalInfoToByteBuf(ref LocalInfo, ByteBuf);
                    iResult = dllApi.BTSetLocalInfo(ByteBuf);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTSetLocalInfo()");
                }
                return iResult;
            }
            //Summary: This function searches for bluetooth enabled devices within its range.
            // Parameter:
            //  DeviceHandle[] - An array of the DeviceHandle of the discovered devices.
            //  DeviceNumber - The number of devices to search, returns how many devices found.
            //  InquiryTime - The number of inquiry seconds (1~60)
            //Return: If the function succeeds, the return value is BTERR_SUCCESS.
            //Otherwise, the return value may be one of the following error values.
            //BTERR_DRIVER
            //BTERR_BTSTACK_DISABLE
            //BTERR_BTSTACK_PDA_SLEEP
            //BTERR_BTSTACK_RADIO_OFF
            //BTERR_BTSTACK_RADIO_CRASHED
            //BTERR_BTSTACK_STKMGR_DOWN
            //BTERR_BTSTACK_NOT_OPERATIONAL
            public static int BTInquiry(int[] DeviceHandle, ref int DeviceNumber, int InquiryTime)
            {
                int iResult = 0;
                try
                {
                    iResult = dllApi.BTInquiry(DeviceHandle, ref DeviceNumber, InquiryTime);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTInquiry()");
                }
                return iResult;
            }

            public static int BTInquiry(IntPtr NullPtr, ref int DeviceNumber, int InquiryTime)
            {
                int iResult = 0;
                try
                {
                    iResult = dllApi.BTInquiry(NullPtr, ref DeviceNumber, InquiryTime);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTInquiry()");
                }
                return iResult;
            }

            //Summary: This function returns information about devices
            // Parameter:
            //  DeviceInfo[] - The linked list of discovered devices that need information.
            //  DeviceNumber - The number of devices to use from the linked list.
            //  DeviceHandle - If not NULL, return the information only for the device with matching handle. If NULL, return all the device info at once with link list.
            //Return: If the function succeeds, the return value is BTERR_SUCCESS.
            //Otherwise, the return value may be one of the following error values.
            //BTERR_DRIVER
            public static int BTGetDeviceInfo(BTST_DEVICEINFO[] DeviceInfo, int DeviceNumber, int[] DeviceHandle)
            {
                int iResult = 0;
                int index = 0;
                int i;
                byte[] ByteBuf = new byte[DeviceInfo[0].length * DeviceNumber];
                byte[] tempBuf = new byte[DeviceInfo[0].length];

                try
                {
                    iResult = dllApi.BTGetDeviceInfo(ByteBuf, DeviceNumber, DeviceHandle);

                    for (i = 0; i < DeviceNumber; i++)
                    {
                        Array.Copy(ByteBuf, index, tempBuf, 0, DeviceInfo[0].length);
                        index += DeviceInfo[0].length;

                        inCall.ByteBufToDeviceInfo(tempBuf, ref DeviceInfo[i]);
                    }
                }

                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTGetDeviceInfo()");
                }
                return iResult;
            }

            //Summary: This function returns information about all devices that have been found in the inquiry and are within range.
            // Parameter:
            //  DeviceInfo[] - The linked list of discovered devices that need information.
            //  DeviceNumber - The number of devices to use from the linked list.
            //  NullPtr - NULL to return all devices found in inquiry.
            //Return: If the function succeeds, the return value is BTERR_SUCCESS.
            //Otherwise, the return value may be one of the following error values.
            //BTERR_DRIVER
            public static int BTGetDeviceInfo(BTST_DEVICEINFO[] DeviceInfo, int DeviceNumber, int NullPtr)
            {
                int iResult = 0;
                int index = 0;
                int i;
                byte[] ByteBuf = new byte[DeviceInfo[0].length * DeviceNumber];
                byte[] tempBuf = new byte[DeviceInfo[0].length];

                try
                {
                    iResult = dllApi.BTGetDeviceInfo(ByteBuf, DeviceNumber, NullPtr);

                    for (i = 0; i < DeviceNumber; i++)
                    {
                        Array.Copy(ByteBuf, index, tempBuf, 0, DeviceInfo[0].length);
                        index += DeviceInfo[0].length;

                        inCall.ByteBufToDeviceInfo(tempBuf, ref DeviceInfo[i]);
                    }
                }

                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTGetDeviceInfo()");
                }
                return iResult;
            }
            //***This function is to be used in cooperation with BTGetDeviceInfo() when handling the 0x3a error
            //Summary: This function compares the local information with the information found when an inquiry is made.
            //If the compare indicates they are different, the information is updated.
            // Parameter:
            //  DeviceInfo - Device information structure.
            //Return: If the function succeeds, the return value is BTERR_SUCCESS.
            //Otherwise, the return value may be one of the following error values.
            //BTERR_DRIVER
            public static int BTGetServiceInfo(BTST_DEVICEINFO DeviceInfo)
            {
                int iResult = 0;
                byte[] ByteBuf = new byte[DeviceInfo.length];

                try
                {
                    inCall.DeviceInfoToByteBuf(ref DeviceInfo, ByteBuf);
                    iResult = dllApi.BTGetServiceInfo(ByteBuf);
                    inCall.ByteBufToDeviceInfo(ByteBuf, ref DeviceInfo);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTGetServiceInfo()");
                }
                return iResult;
            }
            //Summary: This function selects the device to communicate with via the selected port.
            // Parameter:
            //  DeviceInfo - A valid remote device with which to communicate.
            //  PortName - The logical port to use when communicating with this device.
            //Return: If the function succeeds, the return value is BTERR_SUCCESS.
            //Otherwise, the return value may be one of the following error values.
            //BTERR_DRIVER

            public static int BTSelectDevice(BTST_DEVICEINFO DeviceInfo, string PortName)
            {
                int iResult = 0;
                byte[] ByteBuf = new byte[DeviceInfo.length];
                try
                {
                    inCall.DeviceInfoToByteBuf(ref DeviceInfo, ByteBuf);
                    iResult = dllApi.BTSelectDevice(ByteBuf, PortName);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTSelectDevice( DeviceInfo )");
                }
                return iResult;
            }
            public static int BTSelectDevice(IntPtr NullPtr, string PortName)
            {
                int iResult = 0;
                try
                {
                    iResult = dllApi.BTSelectDevice(NullPtr, PortName);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTSelectDevice( NULL )");
                }
                return iResult;
            }

            public static int BTSetPassKey(string PassKey)
            {
                int iResult = 0;
                try
                {
                    iResult = dllApi.BTSetPassKey(PassKey);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTSetPassKey( PassKey )");
                }
                return iResult;
            }
            public static int BTSetPassKey(IntPtr NullPtr)
            {
                int iResult = 0;
                try
                {
                    iResult = dllApi.BTSetPassKey(NullPtr);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTSetPassKey( NULL )");
                }
                return iResult;
            }

            //Summary: This function sends the trusted information for each profile to the specified remote device.
            // Parameter:
            //  DeviceInfo - A valid remote device with which to trust.
            //  PortName - The logical port to use when trusting this device.
            //Return: If the function succeeds, the return value is BTERR_SUCCESS.
            //Otherwise, the return value may be one of the following error values.
            //BTERR_DRIVER

            public static int BTTrustDevice(BTST_DEVICEINFO DeviceInfo, string PortName)
            {
                int iResult = 0;
                byte[] ByteBuf = new byte[DeviceInfo.length];
                try
                {
                    inCall.DeviceInfoToByteBuf(ref DeviceInfo, ByteBuf);
                    iResult = dllApi.BTTrustDevice(ByteBuf, PortName);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTTrustDevice( DeviceInfo )");
                }
                return iResult;
            }
            public static int BTTrustDevice(IntPtr NullPtr, string PortName)
            {
                int iResult = 0;
                try
                {
                    iResult = dllApi.BTTrustDevice(NullPtr, PortName);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTTrustDevice( NULL )");
                }
                return iResult;
            }

            //Summary: This function uses the LocalInfo - local device information and save it in the registry.
            //Return: If the function succeeds, the return value is BTERR_SUCCESS.
            //Otherwise, the return value may be one of the following error values.
            //  BTERR_REG_WRITE
            //  BTERR_REG_OPENL
            //Remark: Calling this API after BTSetLocalInfo(), Wince device friendly name will be changed also
            public static int BTRegisterLocalInfo()
            {
                int iResult = 0;
                try
                {
                    iResult = dllApi.BTRegisterLocalInfo();
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTRegisterLocalInfo()");
                }
                return iResult;
            }
            //Summary: This function uses the DeviceInfo - remote device information and save it in the registry.
            //Return: If the function succeeds, the return value is BTERR_SUCCESS.
            //Otherwise, the return value may be one of the following error values.
            //  BTERR_REG_WRITE
            //  BTERR_REG_OPENL
            public static int BTRegisterDeviceInfo(BTST_DEVICEINFO DeviceInfo)
            {
                int iResult = 0;
                byte[] ByteBuf = new byte[DeviceInfo.length];
                try
                {
                    inCall.DeviceInfoToByteBuf(ref DeviceInfo, ByteBuf);
                    iResult = dllApi.BTRegisterDeviceInfo(ByteBuf);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTRegistDeviceInfo()");
                }
                return iResult;
            }

            //Summary: This function searches the specified device information within the registry.
            // Parameter:
            //  DeviceInfo[] - Recently-connected device information stored in the registry (device's name or address)
            //  DeviceNumber - The number of devices to search, returns how many devices found.
            //  SearchKey[] - The keyword of device name or address to search the registry for.
            //Return: If the function succeeds, the return value is BTERR_SUCCESS.
            //Otherwise, the return value may be one of the following error values.
            //  BTERR_REG_NOT_FOUND
            //  BTERR_REG_READ
            public static int BTSearchDeviceInfo(BTST_DEVICEINFO[] DeviceInfo, ref int DeviceNumber, string SearchKey)
            {
                int iResult = 0;
                int index = 0;
                int i;

                byte[] ByteBuf = new byte[DeviceInfo[0].length * DeviceNumber];
                byte[] tempBuf = new byte[DeviceInfo[0].length];

                try
                {
                    iResult = dllApi.BTSearchDeviceInfo(ByteBuf, ref DeviceNumber, SearchKey);

                    for (i = 0; i < DeviceNumber; i++)
                    {
                        Array.Copy(ByteBuf, index, tempBuf, 0, DeviceInfo[0].length);
                        index += DeviceInfo[0].length;

                        inCall.ByteBufToDeviceInfo(tempBuf, ref DeviceInfo[i]);
                    }
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTSearchDeviceInfo( DeviceInfo, , SearchKey )");
                }
                return iResult;
            }
            public static int BTSearchDeviceInfo(IntPtr NullPtr, ref int DeviceNumber, string SearchKey)
            {
                int iResult = 0;
                try
                {
                    iResult = dllApi.BTSearchDeviceInfo(NullPtr, ref DeviceNumber, SearchKey);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTSearchDeviceInfo( NULL, , SearchKey )");
                }
                return iResult;
            }

            public static int BTSearchDeviceInfo(BTST_DEVICEINFO[] DeviceInfo, ref int DeviceNumber, IntPtr NullPtr)
            {
                int iResult = 0;
                int index = 0;
                int i;

                byte[] ByteBuf = new byte[DeviceInfo[0].length * DeviceNumber];
                byte[] tempBuf = new byte[DeviceInfo[0].length];

                try
                {
                    iResult = dllApi.BTSearchDeviceInfo(ByteBuf, ref DeviceNumber, NullPtr);

                    for (i = 0; i < DeviceNumber; i++)
                    {
                        Array.Copy(ByteBuf, index, tempBuf, 0, DeviceInfo[0].length);
                        index += DeviceInfo[0].length;

                        inCall.ByteBufToDeviceInfo(tempBuf, ref DeviceInfo[i]);
                    }
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTSearchDeviceInfo( DeviceInfo, , NULL )");
                }
                return iResult;

            }

            //Summary: This function searches the registry for all device information.
            // Parameter:
            //  NullPtr1 - NULL
            //  DeviceNumber - The number of devices to search, returns how many devices found.
            //  NullPtr2 - NULL
            //Return: If the function succeeds, the return value is BTERR_SUCCESS.
            //Otherwise, the return value may be one of the following error values.
            //  BTERR_REG_NOT_FOUND
            //  BTERR_REG_READ
            public static int BTSearchDeviceInfo(IntPtr NullPtr1, ref int DeviceNumber, IntPtr NullPtr2)
            {
                int iResult = 0;
                try
                {
                    iResult = dllApi.BTSearchDeviceInfo(NullPtr1, ref DeviceNumber, NullPtr2);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTSearchDeviceInfo( NULL, , NULL )");
                }
                return iResult;
            }

            //Summary: This function deletes the DeviceInfo information from the registry.
            // Parameter:
            //  DeviceInfo[] - Recently-connected device information stored in the registry (device's name or address)
            //Return: If the function succeeds, the return value is BTERR_SUCCESS.
            //Otherwise, the return value may be one of the following error values.
            //  BTERR_REG_NOT_FOUND
            //  BTERR_REG_DELETE
            public static int BTDeleteDeviceInfo(BTST_DEVICEINFO DeviceInfo)
            {
                int iResult = 0;
                byte[] ByteBuf = new byte[DeviceInfo.length];
                try
                {
                    inCall.DeviceInfoToByteBuf(ref DeviceInfo, ByteBuf);
                    iResult = dllApi.BTDeleteDeviceInfo(ByteBuf);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTDeleteDeviceInfo()");
                }
                return iResult;
            }
            //Summary: This function gets the DeviceInfo information for the specified port from the registry.
            // Parameter:
            //  DeviceInfo - A valid remote device with which to link to the port.
            //  PortName - The logical port to lookup.
            //Return: If the function succeeds, the return value is BTERR_SUCCESS.
            //Otherwise, the return value may be one of the following error values.
            //  BTERR_REG_NOT_FOUND
            //  BTERR_REG_READ
            public static int BTGetDefaultDeviceInfo(BTST_DEVICEINFO DeviceInfo, string PortName)
            {
                int iResult = 0;
                byte[] ByteBuf = new byte[DeviceInfo.length];
                try
                {
                    iResult = dllApi.BTGetDefaultDeviceInfo(ByteBuf, PortName);
                    inCall.ByteBufToDeviceInfo(ByteBuf, ref DeviceInfo);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTGetDefaultDeviceInfo()");
                }
                return iResult;
            }

            //Summary: This function stores the DeviceInfo information for the specified port in the registry.
            // Parameter:
            //  DeviceInfo - A valid remote device with which to link to the port.
            //  PortName - The logical port to store for the device information.
            //Return: If the function succeeds, the return value is BTERR_SUCCESS.
            //Otherwise, the return value may be one of the following error values.
            //  BTERR_REG_WRITE
            public static int BTSetDefaultDevice(BTST_DEVICEINFO DeviceInfo, string PortName)
            {
                int iResult = 0;
                byte[] ByteBuf = new byte[DeviceInfo.length];
                try
                {
                    inCall.DeviceInfoToByteBuf(ref DeviceInfo, ByteBuf);
                    iResult = dllApi.BTSetDefaultDevice(ByteBuf, PortName);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTSetDefaultDevice( DeviceInfo )");
                }
                return iResult;
            }

            public static int BTSetDefaultDevice(IntPtr NullPtr, string PortName)
            {
                int iResult = 0;
                try
                {
                    iResult = dllApi.BTSetDefaultDevice(NullPtr, PortName);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTSetDefaultDevice( NULL )");
                }
                return iResult;
            }

            //Summary: This function gets the WIBREE signal setting.
            // Parameter:
            //  WakeOnStatus - a flag that shows Wibree signal, BTWAKEON_ENABLE or BTWAKEON_DISABLE.
            //Return: If the function succeeds, the return value is BTERR_SUCCESS.
            //Otherwise, the return value may be one of the following error values.
            //  BTERR_NOT_SUPPORTED
            public static int BTGetWakeOnStatus(ref int WakeOnStatus)
            {
                int iResult = 0;
                try
                {
                    iResult = dllApi.BTGetWakeOnStatus(ref WakeOnStatus);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTGetWakeOnStatus()");
                }
                return iResult;
            }
            //Summary: This function sets the WIBREE signal setting.
            // Parameter:
            //  WakeOnStatus - a flag that shows Wibree signal, BTWAKEON_ENABLE or BTWAKEON_DISABLE.
            //Return: If the function succeeds, the return value is BTERR_SUCCESS.
            //Otherwise, the return value may be one of the following error values.
            //   BTERR_NOT_SUPPORTED 
            public static int BTSetWakeOnStatus(int WakeOnStatus)
            {
                int iResult = 0;
                try
                {
                    iResult = dllApi.BTSetWakeOnStatus(WakeOnStatus);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTSetWakeOnStatus()");
                }
                return iResult;
            }

            //Summary: This function returns the specified device's DeviceHandle.
            // Parameter:
            //  DeviceHandle - a "device handle" that references a device to connect to.
            //  BTAddress - An optional identifier (hardware ID) for the remote device that is to receive the connection.
            //Return: If the function succeeds, the return value is BTERR_SUCCESS.
            //Otherwise, the return value may be one of the following error values.
            //  BTERR_INVALID_PARAMETER
            //  BTERR_LIB_INIT
            //  BTERR_NO_MEMORY     
            public static int BTGetDeviceHandle(ref int DeviceHandle, string BTAddress)
            {
                int iResult = 0;
                try
                {
                    iResult = dllApi.BTGetDeviceHandle(ref DeviceHandle, BTAddress);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTGetDeviceHandle()");
                }
                return iResult;
            }

            //Summary: This function obtaines the last error and then returns the error category and the error.
            // Return: The error to obtain may be of the following values, if no error occurred in the previous operation, it will return BTERR_SUCCESS.
            //  BTERR_SUCCESS
            //  BTERR_FAILED
            //  BTERR_NO_MEMORY
            //  BTERR_INVALID_PARAMETER
            //  BTERR_INVALID_PARAMETER_1
            //  BTERR_INVALID_PARAMETER_2
            //  BTERR_INVALID_PARAMETER_3
            //  BTERR_INVALID_PARAMETER_4
            //  BTERR_INVALID_PARAMETER_5
            //  BTERR_INVALID_PARAMETER_6
            //  BTERR_INVALID_PARAMETER_7
            //  BTERR_INVALID_PARAMETER_8
            //  BTERR_INVALID_PARAMETER_9
            //  BTERR_INVALID_PARAMETER_10
            //  BTERR_INVALID_PARAMETER_11_OR_MORE
            //  BTERR_INVALID_HANDLE
            //  BTERR_LIB_INIT
            //  BTERR_TOO_MANY_FILES_OPENED
            //  BTERR_ACCESS_DENIED
            //  BTERR_DEVICE_NO_INFO
            //  BTERR_DEVICE_NO_SUCH_DEVICE
            //  BTERR_DEVICE_NO_MEMORY
            //  BTERR_DEVICE_BAD_ADDRESS
            //  BTERR_DEVICE_BUSY
            //  BTERR_DEVICE_NOT_EXIST
            //  BTERR_DEVICE_INVALID_IMAGE
            //  BTERR_DEVICE_RESERVED1
            //  BTERR_DEVICE_CLOSED
            //  BTERR_DEVICE_LOAD_FAILED
            //  BTERR_DEVICE_RESERVED2
            //  BTERR_DEVICE_INVALID_IOCTL
            //  BTERR_OPERATION_FAILED
            //  BTERR_HIGH_LAYER_CALL_FAILED
            //  BTERR_HIGH_LAYER_CALL_TIMEOUT
            //  BTERR_HIGH_LAYER_RES_NO_RESOURCE
            //  BTERR_HIGH_LAYER_RES_INVALID_HANDLE
            //  BTERR_DEVICE_DISCONNECT
            //  BTERR_DEVICE_NO_LINK
            //  BTERR_DEVICE_IN_USE
            //  BTERR_DEVICE_BUSY
            //  BTERR_DEVICE_NOT_FOUND
            //  BTERR_DEVICE_NO_CONNETION
            //  BTERR_DEVICE_INVALID_PARAM
            //  BTERR_DEVICE_IN_PROGRESS
            //  BTERR_DEVICE_INVALID_TYPE
            //  BTERR_DEVICE_HCI_INIT_ERR
            //  BTERR_TIMEOUT
            //  BTERR_DEVICE_SDP_CONT_STATE
            //  BTERR_CONNECTION_FAILED
            //  BTERR_CONNECTION_LOST
            //  BTERR_INCOMING_CONNECTION
            //  BTERR_STACK_DOWN
            //  BTERR_BIND
            //  BTERR_OPENING_SOCKET
            //  BTERR_MAXIMUM_RECURSION
            //  BTERR_NO_MATCH
            //  BTERR_PROTOCOL_UNAVAILABLE
            //  BTERR_VERSION_NOT_SUPPORTED
            //  BTERR_VALUE_NOT_FOUND
            //  BTERR_SET_STRING_VALUE
            //  BTERR_SET_UINT_VALUE
            //  BTERR_SET_BIN_VALUE
            //  BTERR_UNK_VALUE_TYPE
            //  BTERR_MALFORMED_ADDRESS
            //  BTERR_INVALID_UUID
            //  BTERR_SERVICE_DOES_NOT_EXIST
            //  BTERR_OBJECT_TYPE_INVALID
            //  BTERR_NO_DEFAULT_OBJECT
            //  BTERR_DEVICE_LOAD_FAILED
            //  BTERR_DEVICE_NO_MORE_RESOURCE
            //  BTERR_DEVICE_RFCOM_INVALID_DLCI
            //  BTERR_DEVICE_RFCOMM_NOT_FOUND
            //  BTERR_INVALID_PORT
            //  BTERR_DEVICE_RFCOMM_PARAM_NEG_FAILED
            //  BTERR_DEVICE_RFCOMM_NO_CHANNEL
            //  BTERR_DEVICE_SDP_PROTO_UNAVAILABLE
            //  BTERR_DEVICE_UPNP_NOT_FOUND
            //  BTERR_DEVICE_BNEP_ERROR
            //  BTERR_DEVICE_BNEP_EXT_UNSUPPORTED
            //  BTERR_DEVICE_BNEP_CONN_REJECTED
            //  BTERR_DEVICE_BNEP_SECURITY_FAILED
            //  BTERR_DEVICE_NO_SCATTERNET
            //  BTERR_DEVICE_FLOW_CONTROL
            //  BTERR_DEVICE_FCS_ERROR
            //  BTERR_DRIVER            
            public static int BTGetLastError()
            {
                int iResult = 0;
                try
                {
                    iResult = dllApi.BTGetLastError();
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTGetLastError()");
                }
                return iResult;
            }

            //Summary: This function returns the current connection status of the library.
            // Parameter:
            //  LibraryStatus - Bluetooth device status, returned value may be BTSTATUS_INITIALIZED or BTSTATUS_REINITIALIZING.
            //Return: If the function succeeds, the return value is BTERR_SUCCESS.
            //Otherwise, the return value may be one of the following error values.
            //  BTERR_NOT_IMPLEMENTED
            public static int BTGetLibraryStatus(ref int LibraryStatus)
            {
                int iResult = 0;
                try
                {
                    iResult = dllApi.BTGetLibraryStatus(ref LibraryStatus);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTGetLibraryStatus()");
                }
                return iResult;
            }

            //Summary: This function returns the device name of the input device address.
            // Parameter:
            //  DeviceName[] - the return device name.
            //  DeviceAddress[] - an optional device address of which to return the device name.
            //Return: If the function succeeds, the return value is BTERR_SUCCESS.
            //Otherwise, the return value may be one of the following error values.
            //  BTERR_INVALID_HANDLE
            //  BTERR_GET_DEVICE_NAME
            public static int BTGetDeviceName(BTST_DEVICEINFO DeviceInfo, string DeviceAddress)
            {
                int iResult = 0;
                byte[] ByteBuf = new byte[DeviceInfo.length];
                try
                {
                    iResult = dllApi.BTGetDeviceName(ByteBuf, DeviceAddress);
                    inCall.ByteBufToDeviceInfo(ByteBuf, ref DeviceInfo);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTGetDeviceName( DeviceInfo )");
                }
                return iResult;
            }

            //Summary: This function gets the connection parameters.
            // Parameters:
            //  SRMode 
            //  FastConnection
            //Return: If the function succeeds, the return value is BTERR_SUCCESS.
            //Otherwise, the return value may be one of the following error values.
            //BTERR_DEVICE_INVALID_PARAM
            public static int BTGetConnectionParameter(ref int SRMode, ref int FastConnection)
            {
                int iResult = 0;
                try
                {
                    iResult = dllApi.BTGetConnectionParameter(ref SRMode, ref FastConnection);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTGetConnectionParameter()");
                }
                return iResult;
            }

            //Summary: This function sets the connection Parameters. The connection parameter should be disabled when connect to HTC-Diamond phone.
            // Parameters:
            //  SRMode 
            //  FastConnection
            //Return: If the function succeeds, the return value is BTERR_SUCCESS.
            //Otherwise, the return value may be one of the following error values.
            //BTERR_DEVICE_INVALID_PARAM
            public static int BTSetConnectionParameter(int SRMode, int FastConnection)
            {
                int iResult = 0;
                try
                {
                    iResult = dllApi.BTSetConnectionParameter(SRMode, FastConnection);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTSetConnectionParameter()");
                }
                return iResult;
            }
            //Summary: This function gets AFH parameters.
            //Parameters:
            // AFHMode 
            // AFHChannel[BTAFH_CHANNEL_SIZE]
            //Return: If the function succeeds, the return value is BTERR_SUCCESS.
            //Otherwise, the return value may be one of the following error values.
            //BTERR_DEVICE_INVALID_PARAM
            public static int BTGetAFHStatus(ref int AFHMode, ref byte AFHChannel)
            {
                int iResult = 0;
                try
                {
                    iResult = dllApi.BTGetAFHStatus(ref AFHMode, ref AFHChannel);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTGetAFHStatus()");
                }
                return iResult;
            }

            //Summary: This function configures AFH parameters. The AFH parameter should be disabled when communicate with Windows Server2003 based PC.
            //Parameters:
            // BTAFH_DISABLE 
            // BTAFH_AUTO 
            // BTAFH_MANUAL
            // AFHChannel array length(BTAFH_CHANNEL_SIZE)
            //Return: If the function succeeds, the return value is BTERR_SUCCESS.
            //Otherwise, the return value may be one of the following error values.
            //BTERR_DEVICE_INVALID_PARAM
            public static int BTSetAFHStatus(int AFHMode, ref byte AFHChannel)
            {
                int iResult = 0;
                try
                {
                    iResult = dllApi.BTSetAFHStatus(AFHMode, ref AFHChannel);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTSetAFHStatus()");
                }
                return iResult;
            }

            //Summary: This function gets the connection status with an SPP connection.
            //Parameter:
            //  ConnectionStatus - returned values follow:
            //  BTCONNECT_NO_CONNECTION
            //  BTCONNECT_SERIAL_CLIENT 
            //  BTCONNECT_SERIAL_SERVER
            //  BTCONNECT_DIALUP
            //  BTCONNECT_LAN
            //  BTCONNECT_PAN
            //  BTCONNECT_OBEX_CLIENT
            //  BTCONNECT_OBEX_SERVER
            //  BTCONNECT_HEADSET_CLIENT
            //  BTCONNECT_HEADSET_SERVER
            //Return: If the function succeeds, the return value is BTERR_SUCCESS.
            //Otherwise, the return value may be one of the following error values.
            //BTERR_DEVICE_INVALID_HANDLE
            //BTERR_DEVICE_NO_CONNECTION
            public static int BTGetConnectionStatus(ref int ConnectionStatus)
            {
                int iResult = 0;
                try
                {
                    iResult = dllApi.BTGetConnectionStatus(ref ConnectionStatus);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTGetConnectionStatus()");
                }
                return iResult;
            }

            // Summary: This function initiates an SPP (Serial) connection to a specific remote device.
            // Parameters:
            //  ConnectionMode - set to 0 - BTMODE_NO_SCANS, which makes it non-discoverable or non-connectable.Use the input device information to connect when calling BTSelectDevice.

            //Return: If the function succeeds, the return value is BTERR_SUCCESS.
            //Otherwise, the return value may be one of the following error values.
            //BTERR_BTSTACK_DISABLE
            //BTERR_BTSTACK_PDA_SLEEP
            //BTERR_BTSTACK_RADIO_OFF
            //BTERR_BTSTACK_RADIO_CRASHED
            //BTERR_BTSTACK_STKMGR_DOWN
            //BTERR_BTSTACK_NOT_OPERATIONAL
            public static int BTConnectSerial(int ConnectionMode, int ConnectionTimeout, int ReceiveTimeout)
            {
                int iResult = 0;
                try
                {
                    iResult = dllApi.BTConnectSerial(ConnectionMode, ConnectionTimeout, ReceiveTimeout);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTConnectSerial()");
                }
                return iResult;
            }

            //Summary: This function closes the connection to a BT SPP (Serial) device.
            // Parameters: NONE
            //Return: If the function succeeds, the return value is BTERR_SUCCESS.
            //Otherwise, the return value may be one of the following error values.
            // Wait for the SPP to disconnect so that communication can be re-established.
            public static int BTDisconnectSerial()
            {
                int iResult = 0;
                try
                {
                    iResult = dllApi.BTDisconnectSerial();
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTDisconnectSerial()");
                }
                return iResult;
            }

            //Summary: This function sends data to an SPP (Serial) device.
            // Parameters:
            //  Buffer - The send buffer which contains the data to send.
            //  DataSize - Byte size of data to send from the beginning of the buffer.
            //  SentSize - Indicate byte size of data actually sent.
            //Return: If the function succeeds, the return value is BTERR_SUCCESS.
            //Otherwise, the return value may be one of the following error values.
            //BTERR_BTSTACK_DISABLE
            //BTERR_BTSTACK_PDA_SLEEP
            //BTERR_BTSTACK_RADIO_OFF
            //BTERR_BTSTACK_RADIO_CRASHED
            //BTERR_BTSTACK_STKMGR_DOWN
            //BTERR_BTSTACK_NOT_OPERATIONAL
            public static int BTSendSerialData(ref byte Buffer, int DataSize, ref int SentSize)
            {
                int iResult = 0;
                try
                {
                    iResult = dllApi.BTSendSerialData(ref Buffer, DataSize, ref SentSize);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTSendSerialData()");
                }
                return iResult;
            }

            //Summary: This function receives data from an SPP (Serial) device. Blocked until all data is received.
            // Parameters:
            //  ReceiveBuffer - The receive buffer to contain the data.
            //  DataSize - Byte size of data to receive from the beginning of the buffer. Blocking waits until all data arrives.
            //  ReceivedSize - Indicate byte size of data actually received.
            //Return: If the function succeeds, the return value is BTERR_SUCCESS.
            //Otherwise, the return value may be one of the following error values.
            //BTERR_BTSTACK_DISABLE
            //BTERR_BTSTACK_PDA_SLEEP
            //BTERR_BTSTACK_RADIO_OFF
            //BTERR_BTSTACK_RADIO_CRASHED
            //BTERR_BTSTACK_STKMGR_DOWN
            //BTERR_BTSTACK_NOT_OPERATIONAL
            public static int BTReceiveSerialData(ref byte ReceiveBuffer, int DataSize, ref int ReceivedSize)
            {
                int iResult = 0;
                try
                {
                    iResult = dllApi.BTReceiveSerialData(ref ReceiveBuffer, DataSize, ref ReceivedSize);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTReceiveSerialData()");
                }
                return iResult;
            }

            //Summary: This function returns the status of the active PAN profile.
            // Parameters:
            //  BTPANStatus
            //Return: If the function succeeds, the return value is BTERR_SUCCESS.
            //Otherwise, the return value may be one of the following error values.
            //BTERR_SERVICE_NOT_FOUND
            //BTERR_DEVICE_INVALID_PARAM
            //BTERR_HIGH_LAYER_CALL_TIMEOUT
            //BTERR_DEVICE_BNEP_ERROR
            public static int BTGetPANStatus(ref int BTPANStatus)
            {
                int iResult = 0;
                try
                {
                    iResult = dllApi.BTGetPANStatus(ref BTPANStatus);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTGetPANStatus()");
                }
                return iResult;
            }

            //Summary: This function changes the status of the active PAN profile. All active PAN connections will disable if PAN status disables.
            // Parameters:
            //  BTPANStatus
            //Return: If the function succeeds, the return value is BTERR_SUCCESS.
            //Otherwise, the return value may be one of the following error values.
            //BTERR_SERVICE_NOT_FOUND
            //BTERR_DEVICE_INVALID_PARAM
            //BTERR_HIGH_LAYER_CALL_TIMEOUT
            //BTERR_DEVICE_BNEP_ERROR
            public static int BTSetPANStatus(int BTPANStatus)
            {
                int iResult = 0;
                try
                {
                    iResult = dllApi.BTSetPANStatus(BTPANStatus);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTSetPANStatus()");
                }
                return iResult;
            }

            //Summary: This function initiates a PAN (Personal Area Networking) connection to a specific remote device.
            // Parameters: 
            //  CcnnectionTimeout - timeout either success or fail state within specified(sec.) time.
            //Return: If the function succeeds, the return value is BTERR_SUCCESS.
            //Otherwise, the return value may be one of the following error values.
            //BTERR_DEVICE_INVALID_PARAM
            //BTERR_DEVICE_HCI_INIT_ERR
            //BTERR_REMOTE_TIMEOUT
            //BTERR_HCI_TIMEOUT
            //BTERR_REMOTE_SERVICE_NOT_FOUND
            //BTERR_DEVICE_BNEP_CONN_REJECTED
            //BTERR_DEVICE_BNEP_SECURITY_FAILED 
            public static int BTConnectPAN(int ConnectionTimeout)
            {
                int iResult = 0;
                try
                {
                    iResult = dllApi.BTConnectPAN(ConnectionTimeout);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTConnectPAN()");
                }
                return iResult;
            }
            public static int BTDisconnectPAN()
            {
                int iResult = 0;
                try
                {
                    iResult = dllApi.BTDisconnectPAN();
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTDisconnectPAN()");
                }
                return iResult;
            }

            //Summary: This function initiates a Headset connection to a specific remote device.
            //Parameters: None.
            //Return: If the function succeeds, the return value is BTERR_SUCCESS.
            //Otherwise, the return value may be one of the following error values.
            //BTERR_DEVICE_INVALID_PARAM
            //BTERR_REMOTE_SERVICE_NOT_FOUND 
            public static int BTConnectHeadset()
            {
                int iResult = 0;
                try
                {
                    iResult = dllApi.BTConnectHeadset();
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTConnectHeadset()");
                }
                return iResult;
            }
            public static int BTDisconnectHeadset()
            {
                int iResult = 0;
                try
                {
                    iResult = dllApi.BTDisconnectHeadset();
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTDisconnectHeadset()");
                }
                return iResult;
            }

            //Summary: This function set a PC sound path between internal device and headset device.
            //Parameters: 
            //  SoundPath - BTSOUND_INTERNAL or BTSOUND_HEADSET.
            //Return: If the function succeeds, the return value is BTERR_SUCCESS.
            //Otherwise, the return value may be one of the following error values.
            //BTERR_DEVICE_INVALID_PARAM
            public static int BTGetSoundPath(ref int SoundPath)
            {
                int iResult = 0;
                try
                {
                    iResult = dllApi.BTGetSoundPath(ref SoundPath);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTGetSoundPath()");
                }
                return iResult;
            }

            //Summary: This function set a PC sound path between internal device and headset device.
            //Parameters: 
            //  SoundPath - BTSOUND_INTERNAL or BTSOUND_HEADSET.
            //Return: If the function succeeds, the return value is BTERR_SUCCESS.
            //Otherwise, the return value may be one of the following error values.
            //BTERR_DEVICE_INVALID_PARAM
            public static int BTSetSoundPath(int SoundPath)
            {
                int iResult = 0;
                try
                {
                    iResult = dllApi.BTSetSoundPath(SoundPath);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTSetSoundPath()");
                }
                return iResult;
            }

            //Summary: This function set PC sound gain for a headset device.
            //Parameters: 
            //  SpeakerGain - 0 ~ 15
            //  MicrophoneGain - 0 ~ 15
            //Return: If the function succeeds, the return value is BTERR_SUCCESS.
            //Otherwise, the return value may be one of the following error values.
            //BTERR_DEVICE_INVALID_PARAM
            public static int BTGetHeadsetGain(ref int SpeakerGain, ref int MicrophoneGain)
            {
                int iResult = 0;
                try
                {
                    iResult = dllApi.BTGetHeadsetGain(ref SpeakerGain, ref MicrophoneGain);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTGetHeadsetGain()");
                }
                return iResult;
            }

            //Summary: This function set PC sound gain for a headset device.
            //Parameters: 
            //  SpeakerGain - 0 ~ 15
            //  MicrophoneGain - 0 ~ 15
            //Return: If the function succeeds, the return value is BTERR_SUCCESS.
            //Otherwise, the return value may be one of the following error values.
            //BTERR_DEVICE_INVALID_PARAM
            public static int BTSetHeadsetGain(int SpeakerGain, int MicrophoneGain)
            {
                int iResult = 0;
                try
                {
                    iResult = dllApi.BTSetHeadsetGain(SpeakerGain, MicrophoneGain);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTSetHeadsetGain()");
                }
                return iResult;
            }

            //Summary:  This function gets Headset server status. When enabling server status, other devices can connect to the HEADSET server of this PC.
            //Parameters: ServerStatus - BTPARAM_ENABLE or BTPARAM_DISABLE.
            //Return: If the function succeeds, the return value is BTERR_SUCCESS.
            //Otherwise, the return value may be one of the following error values.
            //BTERR_DEVICE_INVALID_PARAM 
            public static int BTGetHeadsetServerStatus(ref int ServerStatus)
            {
                int iResult = 0;
                try
                {
                    iResult = dllApi.BTGetHeadsetServerStatus(ref ServerStatus);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTGetHeadsetServerStatus()");
                }
                return iResult;
            }

            //Summary: This function set Headset server status. When enabling server status, other devices can connect to the HEADSET server of this PC.
            //Parameters: 
            //  ServerStatus - BTPARAM_ENABLE or BTPARAM_DISABLE.
            //Return: If the function succeeds, the return value is BTERR_SUCCESS.
            //Otherwise, the return value may be one of the following error values.
            //BTERR_DEVICE_INVALID_PARAM
            public static int BTSetHeadsetServerStatus(int ServerStatus)
            {
                int iResult = 0;
                try
                {
                    iResult = dllApi.BTSetHeadsetServerStatus(ServerStatus);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTSetHeadsetServerStatus()");
                }
                return iResult;
            }

            //OBEX
            //Summary: This function retrieves the current receive folder of the OBEX server.
            //Parameters:
            //  FolderName - Base address of return folder path.
            //  FolderLength - Array length of return folder path. Must have a length of at least Def.BTDEF_NAME_SIZE *2.
            //Return: If the function succeeds, the return value is BTERR_SUCCESS.
            //Otherwise, the return value may be one of the following error values.
            public static int BTGetOBEXFolder(StringBuilder FolderName, int FolderLength)
            {
                int iResult = 0;
                try
                {
                    iResult = dllApi.BTGetOBEXFolder(FolderName, FolderLength);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTGetOBEXFolder()");
                }
                return iResult;
            }

            //Summary: This function sets the current receive folder of the OBEX server.
            //Parameters:
            //  FolderName - Base address of OBEX folder path to set.
            //Return: If the function succeeds, the return value is BTERR_SUCCESS.
            //Otherwise, the return value may be one of the following error values.
            //BTERR_SSAP_ERROR
            public static int BTSetOBEXFolder(string FolderName)
            {
                int iResult = 0;
                try
                {
                    iResult = dllApi.BTSetOBEXFolder(FolderName);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTSetOBEXFolder()");
                }
                return iResult;
            }

            //Summary: This function has no response function and simply sends a file through the OBEX server.
            //Parameters:
            //  FileName - Base address of file name that need to send.
            //  ObjectType - BTOBEX_OBJECT_VCALENDAR / BTOBEX_OBJECT_VCARD / BTOBEX_OBJECT_VNOTE / BTOBEX_OBJECT_VMESSAGE / BTOBEX_OBJECT_ALL.
            //Return: If the function succeeds, the return value is BTERR_SUCCESS.
            //Otherwise, the return value may be one of the following error values.
            //BTERR_SSAP_ERROR
            public static int BTSendOBEXFile(string FileName, int ObjectType)
            {
                int iResult = 0;
                try
                {
                    iResult = dllApi.BTSendOBEXFile(FileName, ObjectType);
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTSendOBEXFile()");
                }
                return iResult;
            }

            //Summary: This function is responsible sending notifications to registered applications that called the BTRegisterNotification.
            //Parameters: NONE
            //Return: If the function succeeds, the return value is BTERR_SUCCESS.
            //Otherwise, the return value may be one of the following error values.
            //BTERR_BTSTACK_DISABLE
            public static int BTWaitForBtReady()
            {
                int iResult = 0;
                try
                {
                    iResult = dllApi.BTWaitForBtReady();
                }
                catch (Exception e)
                {
                    MessageBox.Show(e.ToString(), "Info BTWaitForBtReady()");
                }
                return iResult;
            }
        }

        private class inCall
        {
            public inCall()
            {
            }
            public static void LocalInfoToByteBuf(ref BTST_LOCALINFO LocalInfo, byte[] ByteBuf)
            {

                int Temp;

                //Fullname LocalName char to byte conversion
                int byteindex = 0;
                for (int i = 0; i < Def.BTDEF_NAME_LENGTH; i++)
                {
                    ByteBuf[byteindex++] = (byte)LocalInfo.LocalName[i];
                    ByteBuf[byteindex++] = (byte)(LocalInfo.LocalName[i] >> 8);
                }

                //Full Address char to byte conversion
                for (int i = 0; i < Def.BTDEF_ADDRESS_LENGTH; i++)
                {
                    ByteBuf[byteindex++] = (byte)LocalInfo.LocalAddress[i];
                    ByteBuf[byteindex++] = (byte)(LocalInfo.LocalAddress[i] >> 8);
                }

                Array.Copy(BitConverter.GetBytes(LocalInfo.LocalDeviceMode), 0, ByteBuf, byteindex, Marshal.SizeOf(LocalInfo.LocalDeviceMode));
                byteindex = byteindex + Marshal.SizeOf(LocalInfo.LocalDeviceMode);

                Array.Copy(BitConverter.GetBytes(LocalInfo.LocalClass1), 0, ByteBuf, byteindex, Marshal.SizeOf(LocalInfo.LocalClass1));
                byteindex = byteindex + Marshal.SizeOf(LocalInfo.LocalClass1);

                Array.Copy(BitConverter.GetBytes(LocalInfo.LocalClass2), 0, ByteBuf, byteindex, Marshal.SizeOf(LocalInfo.LocalClass2));
                byteindex = byteindex + Marshal.SizeOf(LocalInfo.LocalClass2);

                Array.Copy(BitConverter.GetBytes(LocalInfo.LocalClass3), 0, ByteBuf, byteindex, Marshal.SizeOf(LocalInfo.LocalClass3));
                byteindex = byteindex + Marshal.SizeOf(LocalInfo.LocalClass3);

                if (LocalInfo.Authentication == false)
                    Temp = 0;
                else
                    Temp = 1;

                Array.Copy(BitConverter.GetBytes(Temp), 0, ByteBuf, byteindex, Marshal.SizeOf(Temp));
                byteindex = byteindex + Marshal.SizeOf(Temp);

                if (LocalInfo.Encryption == false)
                    Temp = 0;
                else
                    Temp = 1;

                Array.Copy(BitConverter.GetBytes(Temp), 0, ByteBuf, byteindex, Marshal.SizeOf(Temp));
                byteindex = byteindex + Marshal.SizeOf(Temp);
            }

            public static void ByteBufToLocalInfo(byte[] ByteBuf, ref BTST_LOCALINFO LocalInfo)
            {
                //byte to LocalName
                int byteindex = 0;
                for (int i = 0; i < Def.BTDEF_NAME_LENGTH; i++)
                {
                    ushort Temp;
                    Temp = ByteBuf[byteindex++];
                    Temp = (ushort)(Temp + (ByteBuf[byteindex++] << 8));
                    LocalInfo.LocalName[i] = (char)Temp;
                }

                //byte to LocalAddress
                for (int i = 0; i < Def.BTDEF_ADDRESS_LENGTH; i++)
                {
                    ushort Temp;
                    Temp = ByteBuf[byteindex++];
                    Temp = (ushort)(Temp + (ByteBuf[byteindex++] << 8));
                    LocalInfo.LocalAddress[i] = (char)Temp;
                }

                LocalInfo.LocalDeviceMode = BitConverter.ToInt32(ByteBuf, byteindex);
                byteindex = byteindex + 4;

                LocalInfo.LocalClass1 = BitConverter.ToInt32(ByteBuf, byteindex);
                byteindex = byteindex + 4;

                LocalInfo.LocalClass2 = BitConverter.ToInt32(ByteBuf, byteindex);
                byteindex = byteindex + 4;

                LocalInfo.LocalClass3 = BitConverter.ToInt32(ByteBuf, byteindex);
                byteindex = byteindex + 4;

                if (BitConverter.ToInt32(ByteBuf, byteindex) == 0)
                    LocalInfo.Authentication = false;
                else
                    LocalInfo.Authentication = true;
                byteindex = byteindex + 4;

                if (BitConverter.ToInt32(ByteBuf, byteindex) == 0)
                    LocalInfo.Encryption = false;
                else
                    LocalInfo.Encryption = true;
                byteindex = byteindex + 4;
            }
            public static void DeviceInfoToByteBuf(ref BTST_DEVICEINFO DeviceInfo, byte[] ByteBuf)
            {
                int i;

                int byteindex = 0;

                Array.Copy(BitConverter.GetBytes(DeviceInfo.DeviceErrorFlag), 0, ByteBuf, byteindex, Marshal.SizeOf(DeviceInfo.DeviceErrorFlag));
                byteindex = byteindex + Marshal.SizeOf(DeviceInfo.DeviceErrorFlag);

                Array.Copy(BitConverter.GetBytes(DeviceInfo.DeviceHandle), 0, ByteBuf, byteindex, Marshal.SizeOf(DeviceInfo.DeviceHandle));
                byteindex = byteindex + Marshal.SizeOf(DeviceInfo.DeviceHandle);

                //DeviceName char to byte conversion
                for (i = 0; i < Def.BTDEF_NAME_LENGTH; i++)
                {
                    ByteBuf[byteindex++] = (byte)DeviceInfo.DeviceName[i];
                    ByteBuf[byteindex++] = (byte)(DeviceInfo.DeviceName[i] >> 8);
                }

                //Full DeviceAddress char to byte conversion
                for (i = 0; i < Def.BTDEF_ADDRESS_LENGTH; i++)
                {
                    ByteBuf[byteindex++] = (byte)DeviceInfo.DeviceAddress[i];
                    ByteBuf[byteindex++] = (byte)(DeviceInfo.DeviceAddress[i] >> 8);
                }

                Array.Copy(BitConverter.GetBytes(DeviceInfo.LocalClass1), 0, ByteBuf, byteindex, Marshal.SizeOf(DeviceInfo.LocalClass1));
                byteindex = byteindex + Marshal.SizeOf(DeviceInfo.LocalClass1);

                Array.Copy(BitConverter.GetBytes(DeviceInfo.LocalClass2), 0, ByteBuf, byteindex, Marshal.SizeOf(DeviceInfo.LocalClass2));
                byteindex = byteindex + Marshal.SizeOf(DeviceInfo.LocalClass2);

                Array.Copy(BitConverter.GetBytes(DeviceInfo.LocalClass3), 0, ByteBuf, byteindex, Marshal.SizeOf(DeviceInfo.LocalClass3));
                byteindex = byteindex + Marshal.SizeOf(DeviceInfo.LocalClass3);

                Array.Copy(BitConverter.GetBytes(DeviceInfo.ProfileNumber), 0, ByteBuf, byteindex, Marshal.SizeOf(DeviceInfo.ProfileNumber));
                byteindex = byteindex + Marshal.SizeOf(DeviceInfo.ProfileNumber);

                for (i = 0; i < DeviceInfo.ProfileUUID.Length; i++)
                {
                    Array.Copy(BitConverter.GetBytes(DeviceInfo.ProfileUUID[i]), 0, ByteBuf, byteindex, Marshal.SizeOf(DeviceInfo.ProfileUUID[0]));
                    byteindex = byteindex + Marshal.SizeOf(DeviceInfo.ProfileUUID[0]);
                }
            }
            public static void ByteBufToDeviceInfo(byte[] ByteBuf, ref BTST_DEVICEINFO DeviceInfo)
            {
                int i;
                int byteindex = 0;

                DeviceInfo.DeviceErrorFlag = BitConverter.ToInt32(ByteBuf, byteindex);
                byteindex = byteindex + 4;

                DeviceInfo.DeviceHandle = BitConverter.ToInt32(ByteBuf, byteindex);
                byteindex = byteindex + 4;

                //Byte -> Char converting
                for (i = 0; i < Def.BTDEF_NAME_LENGTH; i++)
                {
                    ushort Temp;
                    Temp = ByteBuf[byteindex++];
                    Temp = (ushort)(Temp + (ByteBuf[byteindex++] << 8));
                    DeviceInfo.DeviceName[i] = (char)Temp;
                }

                for (i = 0; i < Def.BTDEF_ADDRESS_LENGTH; i++)
                {
                    ushort Temp;
                    Temp = ByteBuf[byteindex++];
                    Temp = (ushort)(Temp + (ByteBuf[byteindex++] << 8));
                    DeviceInfo.DeviceAddress[i] = (char)Temp;
                }

                DeviceInfo.LocalClass1 = BitConverter.ToInt32(ByteBuf, byteindex);
                byteindex = byteindex + 4;

                DeviceInfo.LocalClass2 = BitConverter.ToInt32(ByteBuf, byteindex);
                byteindex = byteindex + 4;

                DeviceInfo.LocalClass3 = BitConverter.ToInt32(ByteBuf, byteindex);
                byteindex = byteindex + 4;

                DeviceInfo.ProfileNumber = BitConverter.ToInt32(ByteBuf, byteindex);
                byteindex = byteindex + 4;

                for (i = 0; i < DeviceInfo.ProfileUUID.Length; i++)
                {
                    DeviceInfo.ProfileUUID[i] = BitConverter.ToInt16(ByteBuf, byteindex);
                    byteindex = byteindex + 2;
                }
            }
        }
        private class dllApi
        {
            [DllImport("BluetoothLib.dll")]
            public extern static int BTInitialize();

            [DllImport("BluetoothLib.dll")]
            public extern static int BTDeInitialize();

            [DllImport("BluetoothLib.dll")]
            public extern static int BTGetLocalInfo([In] [Out] byte[] LocalInfo);

            [DllImport("BluetoothLib.dll")]
            public extern static int BTSetLocalInfo([In] [Out] byte[] LocalInfo);

            [DllImport("BluetoothLib.dll")]
            public extern static int BTInquiry([In] [Out] int[] DeviceHandle, ref int DeviceNumber, int InquiryTime);

            [DllImport("BluetoothLib.dll")]
            public extern static int BTInquiry(IntPtr NullPtr, ref int DeviceNumber, int InquiryTime);

            [DllImport("BluetoothLib.dll")]
            public extern static int BTGetDeviceInfo([In] [Out] byte[] DeviceInfo, int DeviceNumber, [In] [Out] int[] DeviceHandle);

            [DllImport("BluetoothLib.dll")]
            public extern static int BTGetDeviceInfo([In] [Out] byte[] DeviceInfo, int DeviceNumber, int NullPtr);

            [DllImport("BluetoothLib.dll")]
            public extern static int BTGetServiceInfo([In] [Out] byte[] DeviceInfo);

            [DllImport("BluetoothLib.dll")]
            public extern static int BTSelectDevice([In] [Out] byte[] DeviceInfo, string PortName);

            [DllImport("BluetoothLib.dll")]
            public extern static int BTSelectDevice(IntPtr NullPtr, string PortName);

            [DllImport("BluetoothLib.dll")]
            public extern static int BTSetPassKey(string PassKey);

            [DllImport("BluetoothLib.dll")]
            public extern static int BTSetPassKey(IntPtr NullPtr);

            [DllImport("BluetoothLib.dll")]
            public extern static int BTTrustDevice([In] [Out] byte[] DeviceInfo, string PortName);

            [DllImport("BluetoothLib.dll")]
            public extern static int BTTrustDevice(IntPtr NullPtr, string PortName);

            [DllImport("BluetoothLib.dll")]
            public extern static int BTRegisterLocalInfo();

            [DllImport("BluetoothLib.dll")]
            public extern static int BTRegisterDeviceInfo([In] [Out] byte[] DeviceInfo);

            [DllImport("BluetoothLib.dll")]
            public extern static int BTSearchDeviceInfo([In] [Out] byte[] DeviceInfo, ref int DeviceNumber, string SearchKey);

            [DllImport("BluetoothLib.dll")]
            public extern static int BTSearchDeviceInfo(IntPtr NullPtr, ref int DeviceNumber, string SearchKey);

            [DllImport("BluetoothLib.dll")]
            public extern static int BTSearchDeviceInfo([In] [Out] byte[] DeviceInfo, ref int DeviceNumber, IntPtr NullPtr);

            [DllImport("BluetoothLib.dll")]
            public extern static int BTSearchDeviceInfo(IntPtr NullPtr1, ref int DeviceNumber, IntPtr NullPtr2);

            [DllImport("BluetoothLib.dll")]
            public extern static int BTDeleteDeviceInfo([In] [Out] byte[] DeviceInfo);

            [DllImport("BluetoothLib.dll")]
            public extern static int BTGetDefaultDeviceInfo([In] [Out] byte[] DeviceInfo, string PortName);

            [DllImport("BluetoothLib.dll")]
            public extern static int BTSetDefaultDevice([In] [Out] byte[] DeviceInfo, string PortName);

            [DllImport("BluetoothLib.dll")]
            public extern static int BTSetDefaultDevice(IntPtr NullPtr, string PortName);

            [DllImport("BluetoothLib.dll")]
            public extern static int BTGetWakeOnStatus(ref int WakeOnStatus);

            [DllImport("BluetoothLib.dll")]
            public extern static int BTSetWakeOnStatus(int WakeOnStatus);

            [DllImport("BluetoothLib.dll")]
            public extern static int BTGetDeviceHandle(ref int DeviceHandle, string BTAddress);

            [DllImport("BluetoothLib.dll")]
            public extern static int BTGetLastError();

            [DllImport("BluetoothLib.dll")]
            public extern static int BTGetLibraryStatus(ref int LibraryStatus);

            [DllImport("BluetoothLib.dll")]
            public extern static int BTGetDeviceName([In] [Out] byte[] DeviceInfo, string DeviceAddress);

            [DllImport("BluetoothLib.dll")]
            public extern static int BTGetConnectionParameter(ref int SRMode, ref int FastConnection);

            [DllImport("BluetoothLib.dll")]
            public extern static int BTSetConnectionParameter(int SRMode, int FastConnection);

            [DllImport("BluetoothLib.dll")]
            public extern static int BTGetAFHStatus(ref int AFHMode, ref byte AFHChannel);

            [DllImport("BluetoothLib.dll")]
            public extern static int BTSetAFHStatus(int AFHMode, ref byte AFHChannel);

            [DllImport("BluetoothLib.dll")]
            public extern static int BTGetConnectionStatus(ref int ConnectionStatus);

            [DllImport("BluetoothLib.dll")]
            public extern static int BTConnectSerial(int ConnectionMode, int ConnectionTimeout, int ReceiveTimeout);

            [DllImport("BluetoothLib.dll")]
            public extern static int BTDisconnectSerial();

            [DllImport("BluetoothLib.dll")]
            public extern static int BTSendSerialData(ref byte Buffer, int DataSize, ref int SentSize);

            [DllImport("BluetoothLib.dll")]
            public extern static int BTReceiveSerialData(ref byte ReceiveBuffer, int DataSize, ref int ReceivedSize);

            [DllImport("BluetoothLib.dll")]
            public extern static int BTGetPANStatus(ref int BTPANStatus);

            [DllImport("BluetoothLib.dll")]
            public extern static int BTSetPANStatus(int BTPANStatus);

            [DllImport("BluetoothLib.dll")]
            public extern static int BTConnectPAN(int ConnectionTimeout);

            [DllImport("BluetoothLib.dll")]
            public extern static int BTDisconnectPAN();

            [DllImport("BluetoothLib.dll")]
            public extern static int BTConnectHeadset();

            [DllImport("BluetoothLib.dll")]
            public extern static int BTDisconnectHeadset();

            [DllImport("BluetoothLib.dll")]
            public extern static int BTGetSoundPath(ref int SoundPath);

            [DllImport("BluetoothLib.dll")]
            public extern static int BTSetSoundPath(int SoundPath);

            [DllImport("BluetoothLib.dll")]
            public extern static int BTGetHeadsetGain(ref int SpeakerGain, ref int MicrophoneGain);

            [DllImport("BluetoothLib.dll")]
            public extern static int BTSetHeadsetGain(int SpeakerGain, int MicrophoneGain);

            [DllImport("BluetoothLib.dll")]
            public extern static int BTGetHeadsetServerStatus(ref int ServerStatus);

            [DllImport("BluetoothLib.dll")]
            public extern static int BTSetHeadsetServerStatus(int ServerStatus);

            [DllImport("BluetoothLib.dll", CharSet = CharSet.Unicode)]
            public extern static int BTGetOBEXFolder(StringBuilder FolderName, int FolderLength);

            [DllImport("BluetoothLib.dll")]
            public extern static int BTSetOBEXFolder(string FolderName);

            [DllImport("BluetoothLib.dll")]
            public extern static int BTSendOBEXFile(string FileName, int ObjectType);

            [DllImport("BluetoothLib.dll")]
            public extern static int BTWaitForBtReady();

        }

    }
}
