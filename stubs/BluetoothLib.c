/* Stand-in for the terminal's Bluetooth library BluetoothLib.dll (a device these machines lack):
   a plain model of one terminal's radio, held in memory for the process. The devices in range are
   the lines of the file named by BT_DEVICES_FILE ("address,name,1101,1105": profile UUIDs in hex);
   the serial port's remote end echoes what is sent; an OBEX push lands in the folder BT_OBEX_INBOX.
   Buffers are packed as Calib.BluetoothLibNet's inCall packs them: 2-byte characters for names and
   addresses, then 4-byte integers and 2-byte profile UUIDs. */
#define _GNU_SOURCE
#include <ctype.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <sys/stat.h>
#include <unistd.h>

#define BTERR_SUCCESS 0
#define BTERR_INVALID_PARAMETER 0x000F
#define BTERR_INVALID_HANDLE 0x0011
#define BTERR_SERVICE_DOES_NOT_EXIST 0x0040
#define BTERR_DEFAULT_OBJECT_NOT_SET 0x0042
#define BTERR_FILE_NOT_FOUND 0x0045
#define BTERR_DIRECTORY_NOT_FOUND 0x0046
#define BTERR_INVALID_PORT 0x003E
#define BTERR_LIB_INIT 256
#define BTERR_REG_NOT_FOUND 0x205
#define BTERR_DEVICE_NOT_FOUND 0x304
#define BTERR_NO_CONNECTION 0x305
#define BTERR_PASSKEY_SETTING 0x312

#define BTSTATUS_NOT_INITIALIZED 0
#define BTSTATUS_INITIALIZED 1
#define BTCONNECT_SERIAL_CLIENT 0x01
#define BTCONNECT_PAN 0x10
#define BTCONNECT_HEADSET_CLIENT 0x80

#define NAME_LENGTH 82
#define ADDRESS_LENGTH 18
#define MAX_UUID 16
#define MAX_DEVICES 16
#define MAX_REGISTERED 32
#define AFH_CHANNEL_SIZE 10

typedef struct {
    uint16_t LocalName[NAME_LENGTH], LocalAddress[ADDRESS_LENGTH];
    int32_t LocalDeviceMode, LocalClass1, LocalClass2, LocalClass3, Authentication, Encryption;
} BTST_LOCALINFO;

typedef struct {
    int32_t DeviceErrorFlag, DeviceHandle;
    uint16_t DeviceName[NAME_LENGTH], DeviceAddress[ADDRESS_LENGTH];
    int32_t LocalClass1, LocalClass2, LocalClass3, ProfileNumber;
    uint16_t ProfileUUID[MAX_UUID];
} BTST_DEVICEINFO;

_Static_assert(sizeof(BTST_LOCALINFO) == 224, "BTST_LOCALINFO as inCall packs it");
_Static_assert(sizeof(BTST_DEVICEINFO) == 256, "BTST_DEVICEINFO as inCall packs it");

enum { PORT_SERIAL, PORT_DIALUP, PORT_LAN, PORT_PAN, PORT_OBEX, PORT_HEADSET, PORTS };
static const char *port_names[PORTS] = {
    "BTPORT_SERIAL", "BTPORT_DIALUP", "BTPORT_LAN", "BTPORT_PAN", "BTPORT_OBEX", "BTPORT_HSAG"
};

static int initialized, last_error, connections;
static BTST_LOCALINFO local, registered;
static BTST_DEVICEINFO in_range[MAX_DEVICES];  /* with their profiles, as the devices file says */
static int in_range_count, found_count, serviced[MAX_DEVICES];
static BTST_DEVICEINFO registry[MAX_REGISTERED];
static int registry_count;
static BTST_DEVICEINFO selected[PORTS], defaults[PORTS];
static int is_selected[PORTS], has_default[PORTS];
static char passkey[17];
static int wake_on, sr_mode, fast_connection, afh_mode, pan_status, headset_server, sound_path;
static int speaker_gain = 8, microphone_gain = 8;
static uint8_t afh_channel[AFH_CHANNEL_SIZE];
static char obex_folder[260] = "/";
static uint8_t echo[65536];
static int echo_length;

static int fail(int error)
{
    last_error = error;
    return error;
}

/* Each call starts with no error; a failing one keeps its own through fail(). */
#define NEED_STACK() do { last_error = BTERR_SUCCESS; if (!initialized) return fail(BTERR_LIB_INIT); } while (0)

static void widen(uint16_t *to, const char *from, int size)
{
    int i;
    for (i = 0; i < size - 1 && from[i]; i++)
        to[i] = (unsigned char)from[i];
    for (; i < size; i++)
        to[i] = 0;
}

/* Compares a 2-byte character string with a C string, ignoring case. */
static int same_text(const uint16_t *wide, const char *text, int size)
{
    int i;
    for (i = 0; i < size && text[i]; i++)
        if (wide[i] > 127 || tolower(wide[i]) != tolower((unsigned char)text[i]))
            return 0;
    return i == size || wide[i] == 0;
}

static int contains_text(const uint16_t *wide, const char *key, int size)
{
    char narrow[NAME_LENGTH + 1];
    int i;
    for (i = 0; i < size && wide[i]; i++)
        narrow[i] = wide[i] < 128 ? (char)wide[i] : '?';
    narrow[i] = 0;
    return strcasestr(narrow, key) != NULL;
}

static int port_index(const char *name)
{
    for (int i = 0; name && i < PORTS; i++)
        if (strcmp(name, port_names[i]) == 0)
            return i;
    return -1;
}

/* Reads the devices in range from BT_DEVICES_FILE; handles are their line's order from 1. */
static void load_devices(void)
{
    const char *path = getenv("BT_DEVICES_FILE");
    FILE *f = path ? fopen(path, "r") : NULL;
    char line[512];
    in_range_count = 0;
    while (f && in_range_count < MAX_DEVICES && fgets(line, sizeof line, f)) {
        char *field, *rest = line;
        BTST_DEVICEINFO *d = &in_range[in_range_count];
        line[strcspn(line, "\r\n")] = 0;
        if (line[0] == 0 || line[0] == '#')
            continue;
        memset(d, 0, sizeof *d);
        d->DeviceHandle = in_range_count + 1;
        widen(d->DeviceAddress, strsep(&rest, ","), ADDRESS_LENGTH);
        widen(d->DeviceName, (field = strsep(&rest, ",")) ? field : "", NAME_LENGTH);
        while ((field = strsep(&rest, ",")) && d->ProfileNumber < MAX_UUID)
            d->ProfileUUID[d->ProfileNumber++] = (uint16_t)strtol(field, NULL, 16);
        in_range_count++;
    }
    if (f)
        fclose(f);
}

static BTST_DEVICEINFO *in_range_by_address(const char *address)
{
    load_devices();
    for (int i = 0; address && i < in_range_count; i++)
        if (same_text(in_range[i].DeviceAddress, address, ADDRESS_LENGTH))
            return &in_range[i];
    return NULL;
}

/* A device as the inquiry found it: its profiles only once BTGetServiceInfo asked for them. */
static void describe(void *buffer, int index)
{
    BTST_DEVICEINFO d = in_range[index];
    if (!serviced[index]) {
        d.ProfileNumber = 0;
        memset(d.ProfileUUID, 0, sizeof d.ProfileUUID);
    }
    memcpy(buffer, &d, sizeof d);
}

/* The C# wrapper passes a 32-bit 0 for its NULL overloads. */
static int is_null(const void *p)
{
    return (uint32_t)(uintptr_t)p == 0;
}

int BTInitialize(void)
{
    if (registered.LocalAddress[0] == 0) {
        char host[NAME_LENGTH] = "";
        gethostname(host, sizeof host - 1);
        widen(registered.LocalName, host, NAME_LENGTH);
        widen(registered.LocalAddress, "00:00:5E:00:53:01", ADDRESS_LENGTH);
    }
    if (!initialized)
        local = registered;
    initialized = 1;
    return last_error = BTERR_SUCCESS;
}

int BTDeInitialize(void)
{
    initialized = 0;
    connections = 0;
    return last_error = BTERR_SUCCESS;
}

int BTWaitForBtReady(void)
{
    NEED_STACK();
    return BTERR_SUCCESS;
}

int BTGetLibraryStatus(int *status)
{
    *status = initialized ? BTSTATUS_INITIALIZED : BTSTATUS_NOT_INITIALIZED;
    return last_error = BTERR_SUCCESS;
}

int BTGetLastError(void)
{
    return last_error;
}

int BTGetLocalInfo(void *info)
{
    NEED_STACK();
    memcpy(info, &local, sizeof local);
    return BTERR_SUCCESS;
}

int BTSetLocalInfo(const void *info)
{
    NEED_STACK();
    memcpy(&local, info, sizeof local);
    return BTERR_SUCCESS;
}

/* The registered local info is what the next BTInitialize starts from. */
int BTRegisterLocalInfo(void)
{
    NEED_STACK();
    registered = local;
    return BTERR_SUCCESS;
}

int BTInquiry(int *handles, int *number, int seconds)
{
    (void)seconds;
    NEED_STACK();
    load_devices();
    found_count = in_range_count < *number ? in_range_count : *number;
    for (int i = 0; i < found_count; i++) {
        serviced[i] = 0;
        if (!is_null(handles))
            handles[i] = in_range[i].DeviceHandle;
    }
    *number = found_count;
    return BTERR_SUCCESS;
}

int BTGetDeviceInfo(void *info, int number, const int *handles)
{
    NEED_STACK();
    memset(info, 0, sizeof(BTST_DEVICEINFO) * number);
    for (int i = 0; i < number; i++) {
        int index = is_null(handles) ? i : handles[i] - 1;
        if (is_null(handles) && index >= found_count)
            break;
        if (index < 0 || index >= found_count)
            return fail(BTERR_INVALID_HANDLE);
        describe((BTST_DEVICEINFO *)info + i, index);
    }
    return BTERR_SUCCESS;
}

int BTGetServiceInfo(void *info)
{
    const BTST_DEVICEINFO *asked = info;
    NEED_STACK();
    for (int i = 0; i < found_count; i++)
        if (in_range[i].DeviceHandle == asked->DeviceHandle
            || memcmp(in_range[i].DeviceAddress, asked->DeviceAddress, sizeof asked->DeviceAddress) == 0) {
            serviced[i] = 1;
            describe(info, i);
            return BTERR_SUCCESS;
        }
    return fail(BTERR_DEVICE_NOT_FOUND);
}

int BTGetDeviceName(void *info, const char *address)
{
    NEED_STACK();
    BTST_DEVICEINFO *d = in_range_by_address(address);
    if (!d)
        return fail(BTERR_DEVICE_NOT_FOUND);
    memcpy(info, d, sizeof *d);
    return BTERR_SUCCESS;
}

int BTGetDeviceHandle(int *handle, const char *address)
{
    NEED_STACK();
    BTST_DEVICEINFO *d = in_range_by_address(address);
    if (!d)
        return fail(BTERR_DEVICE_NOT_FOUND);
    *handle = d->DeviceHandle;
    return BTERR_SUCCESS;
}

/* A NULL pass key clears it. */
int BTSetPassKey(const char *key)
{
    NEED_STACK();
    strncpy(passkey, key ? key : "", sizeof passkey - 1);
    return BTERR_SUCCESS;
}

/* Keeps a device (NULL: none) for a port in one of the per-port tables. */
static int keep_for_port(BTST_DEVICEINFO *table, int *kept, const void *info, const char *port)
{
    int p = port_index(port);
    NEED_STACK();
    if (p < 0)
        return fail(BTERR_INVALID_PORT);
    kept[p] = !is_null(info);
    if (kept[p])
        memcpy(&table[p], info, sizeof table[p]);
    return BTERR_SUCCESS;
}

int BTSelectDevice(const void *info, const char *port)
{
    return keep_for_port(selected, is_selected, info, port);
}

/* Trusting a device pairs with it, which needs a pass key; nothing reads the trust back. */
int BTTrustDevice(const void *info, const char *port)
{
    NEED_STACK();
    if (port_index(port) < 0)
        return fail(BTERR_INVALID_PORT);
    if (!is_null(info) && passkey[0] == 0)
        return fail(BTERR_PASSKEY_SETTING);
    return BTERR_SUCCESS;
}

int BTSetDefaultDevice(const void *info, const char *port)
{
    return keep_for_port(defaults, has_default, info, port);
}

int BTGetDefaultDeviceInfo(void *info, const char *port)
{
    int p = port_index(port);
    NEED_STACK();
    if (p < 0)
        return fail(BTERR_INVALID_PORT);
    if (!has_default[p])
        return fail(BTERR_REG_NOT_FOUND);
    memcpy(info, &defaults[p], sizeof defaults[p]);
    return BTERR_SUCCESS;
}

static int registered_index(const BTST_DEVICEINFO *d)
{
    for (int i = 0; i < registry_count; i++)
        if (memcmp(registry[i].DeviceAddress, d->DeviceAddress, sizeof d->DeviceAddress) == 0)
            return i;
    return -1;
}

int BTRegisterDeviceInfo(const void *info)
{
    NEED_STACK();
    int i = registered_index(info);
    if (i < 0) {
        if (registry_count == MAX_REGISTERED)
            return fail(BTERR_INVALID_PARAMETER);
        i = registry_count++;
    }
    memcpy(&registry[i], info, sizeof registry[i]);
    return BTERR_SUCCESS;
}

/* Finds the entries whose name or address holds the key (every entry for NULL); gives back as
   many as the buffer holds and their count, or the count of all matches without a buffer. */
int BTSearchDeviceInfo(void *info, int *number, const char *key)
{
    int matches = 0;
    NEED_STACK();
    for (int i = 0; i < registry_count; i++) {
        if (!is_null(key) && !contains_text(registry[i].DeviceName, key, NAME_LENGTH)
            && !contains_text(registry[i].DeviceAddress, key, ADDRESS_LENGTH))
            continue;
        if (!is_null(info) && matches < *number)
            memcpy((BTST_DEVICEINFO *)info + matches, &registry[i], sizeof registry[i]);
        matches++;
    }
    if (!is_null(info) && matches > *number)
        matches = *number;
    *number = matches;
    return matches ? BTERR_SUCCESS : fail(BTERR_REG_NOT_FOUND);
}

int BTDeleteDeviceInfo(const void *info)
{
    NEED_STACK();
    int i = registered_index(info);
    if (i < 0)
        return fail(BTERR_REG_NOT_FOUND);
    registry[i] = registry[--registry_count];
    return BTERR_SUCCESS;
}

int BTGetWakeOnStatus(int *status) { NEED_STACK(); *status = wake_on; return BTERR_SUCCESS; }
int BTSetWakeOnStatus(int status) { NEED_STACK(); wake_on = status; return BTERR_SUCCESS; }
int BTGetPANStatus(int *status) { NEED_STACK(); *status = pan_status; return BTERR_SUCCESS; }
int BTSetPANStatus(int status) { NEED_STACK(); pan_status = status; return BTERR_SUCCESS; }
int BTGetHeadsetServerStatus(int *status) { NEED_STACK(); *status = headset_server; return BTERR_SUCCESS; }
int BTSetHeadsetServerStatus(int status) { NEED_STACK(); headset_server = status; return BTERR_SUCCESS; }
int BTGetSoundPath(int *path) { NEED_STACK(); *path = sound_path; return BTERR_SUCCESS; }
int BTSetSoundPath(int path) { NEED_STACK(); sound_path = path; return BTERR_SUCCESS; }

int BTGetConnectionParameter(int *mode, int *fast)
{
    NEED_STACK();
    *mode = sr_mode;
    *fast = fast_connection;
    return BTERR_SUCCESS;
}

int BTSetConnectionParameter(int mode, int fast)
{
    NEED_STACK();
    sr_mode = mode;
    fast_connection = fast;
    return BTERR_SUCCESS;
}

int BTGetAFHStatus(int *mode, uint8_t *channel)
{
    NEED_STACK();
    *mode = afh_mode;
    memcpy(channel, afh_channel, AFH_CHANNEL_SIZE);
    return BTERR_SUCCESS;
}

int BTSetAFHStatus(int mode, const uint8_t *channel)
{
    NEED_STACK();
    afh_mode = mode;
    memcpy(afh_channel, channel, AFH_CHANNEL_SIZE);
    return BTERR_SUCCESS;
}

int BTGetHeadsetGain(int *speaker, int *microphone)
{
    NEED_STACK();
    *speaker = speaker_gain;
    *microphone = microphone_gain;
    return BTERR_SUCCESS;
}

int BTSetHeadsetGain(int speaker, int microphone)
{
    NEED_STACK();
    if (speaker < 0 || speaker > 15 || microphone < 0 || microphone > 15)
        return fail(BTERR_INVALID_PARAMETER);
    speaker_gain = speaker;
    microphone_gain = microphone;
    return BTERR_SUCCESS;
}

/* Fills the caller's buffer with 2-byte characters, as the wrapper passes it. */
int BTGetOBEXFolder(uint16_t *folder, int length)
{
    NEED_STACK();
    if (length <= 0)
        return fail(BTERR_INVALID_PARAMETER);
    widen(folder, obex_folder, length);
    return BTERR_SUCCESS;
}

int BTSetOBEXFolder(const char *folder)
{
    NEED_STACK();
    snprintf(obex_folder, sizeof obex_folder, "%s", folder);
    return BTERR_SUCCESS;
}

/* The device selected for a port, in range and offering one of the profiles. */
static int reach(int port, const uint16_t *profiles, int count)
{
    NEED_STACK();
    if (!is_selected[port])
        return fail(BTERR_DEFAULT_OBJECT_NOT_SET);
    load_devices();
    for (int i = 0; i < in_range_count; i++) {
        if (memcmp(in_range[i].DeviceAddress, selected[port].DeviceAddress, sizeof selected[port].DeviceAddress))
            continue;
        for (int u = 0; u < in_range[i].ProfileNumber; u++)
            for (int p = 0; p < count; p++)
                if (in_range[i].ProfileUUID[u] == profiles[p])
                    return BTERR_SUCCESS;
        return fail(BTERR_SERVICE_DOES_NOT_EXIST);
    }
    return fail(BTERR_DEVICE_NOT_FOUND);
}

static int connect_port(int port, const uint16_t *profiles, int count, int flag)
{
    int result = reach(port, profiles, count);
    if (result == BTERR_SUCCESS)
        connections |= flag;
    return result;
}

static int disconnect_port(int flag)
{
    NEED_STACK();
    if (!(connections & flag))
        return fail(BTERR_NO_CONNECTION);
    connections &= ~flag;
    return BTERR_SUCCESS;
}

static const uint16_t serial_profiles[] = { 0x1101 };
static const uint16_t pan_profiles[] = { 0x1115, 0x1116, 0x1117 };
static const uint16_t headset_profiles[] = { 0x1108 };
static const uint16_t obex_profiles[] = { 0x1105 };

int BTConnectSerial(int mode, int connection_timeout, int receive_timeout)
{
    (void)mode, (void)connection_timeout, (void)receive_timeout;
    echo_length = 0;
    return connect_port(PORT_SERIAL, serial_profiles, 1, BTCONNECT_SERIAL_CLIENT);
}

int BTDisconnectSerial(void) { return disconnect_port(BTCONNECT_SERIAL_CLIENT); }

int BTConnectPAN(int timeout)
{
    (void)timeout;
    return connect_port(PORT_PAN, pan_profiles, 3, BTCONNECT_PAN);
}

int BTDisconnectPAN(void) { return disconnect_port(BTCONNECT_PAN); }
int BTConnectHeadset(void) { return connect_port(PORT_HEADSET, headset_profiles, 1, BTCONNECT_HEADSET_CLIENT); }
int BTDisconnectHeadset(void) { return disconnect_port(BTCONNECT_HEADSET_CLIENT); }

int BTGetConnectionStatus(int *status)
{
    NEED_STACK();
    *status = connections;
    return BTERR_SUCCESS;
}

/* The remote end echoes: what is sent comes back to BTReceiveSerialData. */
int BTSendSerialData(const uint8_t *buffer, int size, int *sent)
{
    NEED_STACK();
    if (!(connections & BTCONNECT_SERIAL_CLIENT))
        return fail(BTERR_NO_CONNECTION);
    if (size < 0 || size > (int)sizeof echo - echo_length)
        return fail(BTERR_INVALID_PARAMETER);
    memcpy(echo + echo_length, buffer, size);
    echo_length += size;
    *sent = size;
    return BTERR_SUCCESS;
}

int BTReceiveSerialData(uint8_t *buffer, int size, int *received)
{
    NEED_STACK();
    if (!(connections & BTCONNECT_SERIAL_CLIENT))
        return fail(BTERR_NO_CONNECTION);
    int n = size < echo_length ? size : echo_length;
    memcpy(buffer, echo, n);
    memmove(echo, echo + n, echo_length - n);
    echo_length -= n;
    *received = n;
    return BTERR_SUCCESS;
}

/* Copies the file into the inbox folder (BT_OBEX_INBOX) of the device selected for BTPORT_OBEX. */
int BTSendOBEXFile(const char *file, int type)
{
    const char *inbox = getenv("BT_OBEX_INBOX"), *base = strrchr(file, '/');
    char target[1024], chunk[4096];
    struct stat st;
    size_t n;
    (void)type;
    int result = reach(PORT_OBEX, obex_profiles, 1);
    if (result != BTERR_SUCCESS)
        return result;
    FILE *in = fopen(file, "rb");
    if (!in)
        return fail(BTERR_FILE_NOT_FOUND);
    if (!inbox || stat(inbox, &st) != 0 || !S_ISDIR(st.st_mode)) {
        fclose(in);
        return fail(BTERR_DIRECTORY_NOT_FOUND);
    }
    snprintf(target, sizeof target, "%s/%s", inbox, base ? base + 1 : file);
    FILE *out = fopen(target, "wb");
    while (out && (n = fread(chunk, 1, sizeof chunk, in)) > 0)
        fwrite(chunk, 1, n, out);
    fclose(in);
    if (!out)
        return fail(BTERR_DIRECTORY_NOT_FOUND);
    fclose(out);
    return BTERR_SUCCESS;
}
