/* Stand-in for the terminal's scanner interface USI.dll (a device these machines lack): a plain
   model of one scanner. The window given to USI_Register is a function pointer made by the
   Microsoft.WindowsCE.Forms stand-in; calling it posts the message to that window. Reads are the
   lines appended to the file named by USI_SCAN_FILE while the scanner is enabled or auto-scanning:
   a barcode's text, or an empty line for a trigger that read nothing; in image mode each line is
   a trigger that takes a (blank) image. Settings are kept in memory and in a text file. */
#define _GNU_SOURCE
#include <errno.h>
#include <pthread.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <sys/stat.h>
#include <time.h>
#include <unistd.h>

#define SM_ERROR_SYS 0x01
#define SM_ERROR 0x02
#define SM_DATAREADY 0x05
#define SM_TRIGGER 0x0F
#define SM_IMAGEREADY 0x14
#define SM_PROGRESS_IMAGE 101

#define SWM_BARCODE 0
#define SWM_IMAGE 1
#define SYM_CODE128 4
#define SYM_EAN8 10
#define SYM_EAN13 11
#define SYM_UPCA 20
#define NUM_SYMBOLOGIES 36
#define SYM_ALL 100
#define TERMINATOR_ENTERENTER 4
#define GRE_NONE 2
#define ERR_NO_DECODE 1
#define HAMSTER_COMMANDS 256
#define BCRCTL_WORDS (7 + 16 * 5)
#define IMAGE_WIDTH 64
#define IMAGE_HEIGHT 48

typedef void (*post_fn)(void *window, unsigned msg, intptr_t wparam, intptr_t lparam);

static struct {
    int prompt, error, terminator, echo_mode;
    char sound[256];
    int hamster_set[HAMSTER_COMMANDS];
    unsigned char hamster[HAMSTER_COMMANDS];
    uint16_t tohken[BCRCTL_WORDS];
    int symbology[NUM_SYMBOLOGIES];
} settings;

static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;
static pthread_t reader;
static void *window;
static unsigned message;
static int registered, enabled, autoscan, mode, have_image, file_error_posted;
static unsigned interval;
static off_t offset;
static char data[1024], last_read[1024];
static unsigned data_length, data_type, error_code;
static long long last_read_ms;
static int sys_error;

static void defaults(void)
{
    memset(&settings, 0, sizeof settings);
    settings.prompt = settings.error = 1;
    settings.echo_mode = 1;
    for (int i = 0; i < NUM_SYMBOLOGIES; i++)
        settings.symbology[i] = 1;
}

static long long now_ms(void)
{
    struct timespec t;
    clock_gettime(CLOCK_MONOTONIC, &t);
    return t.tv_sec * 1000LL + t.tv_nsec / 1000000;
}

static void post(unsigned status, intptr_t value)
{
    if (window)
        ((post_fn)window)(window, message, status, value);
}

static int all_digits(const char *text, size_t n)
{
    return strlen(text) == n && strspn(text, "0123456789") == n;
}

static unsigned symbology_of(const char *text)
{
    return all_digits(text, 13) ? SYM_EAN13 : all_digits(text, 8) ? SYM_EAN8
         : all_digits(text, 12) ? SYM_UPCA : SYM_CODE128;
}

static const char *symbology_name(unsigned type)
{
    switch (type) {
    case SYM_EAN13: return "EAN-13";
    case SYM_EAN8: return "EAN-8";
    case SYM_UPCA: return "UPC-A";
    case SYM_CODE128: return "Code 128";
    default: return NULL;
    }
}

/* Handles one line of the scan file; called without the lock held, as it posts. */
static void handle(const char *text)
{
    if (mode == SWM_IMAGE) {
        post(SM_TRIGGER, 0);
        for (int percent = 25; percent <= 100; percent += 25)
            post(SM_PROGRESS_IMAGE, percent);
        pthread_mutex_lock(&lock);
        have_image = 1;
        pthread_mutex_unlock(&lock);
        post(SM_IMAGEREADY, 0);
        return;
    }
    if (text[0] == 0) {
        error_code = ERR_NO_DECODE;
        post(SM_ERROR, ERR_NO_DECODE);
        return;
    }
    unsigned type = symbology_of(text);
    pthread_mutex_lock(&lock);
    int repeat = autoscan && strcmp(text, last_read) == 0 && now_ms() - last_read_ms < interval;
    int wanted = settings.symbology[type] && !repeat;
    if (wanted) {
        snprintf(data, sizeof data, "%s", text);
        data_length = strlen(data);
        data_type = type;
        snprintf(last_read, sizeof last_read, "%s", text);
        last_read_ms = now_ms();
    }
    pthread_mutex_unlock(&lock);
    if (wanted)
        post(SM_DATAREADY, data_length);
}

static void *read_scans(void *arg)
{
    (void)arg;
    for (;;) {
        const char *path = getenv("USI_SCAN_FILE");
        struct stat st;
        char *line = NULL;
        size_t size = 0;
        ssize_t n = 0;
        pthread_mutex_lock(&lock);
        if (!registered) {
            pthread_mutex_unlock(&lock);
            return NULL;
        }
        int scanning = enabled || autoscan, busy = data_length > 0;
        FILE *f = path ? fopen(path, "rb") : NULL;
        if (!f)
            sys_error = path ? errno : ENOENT;
        else if (fstat(fileno(f), &st) == 0 && st.st_size < offset)
            offset = 0;
        int report = scanning && !f && !file_error_posted;
        file_error_posted = scanning && !f;
        if (f && scanning && !busy) {
            fseeko(f, offset, SEEK_SET);
            n = getline(&line, &size, f);
            if (n > 0 && line[n - 1] == '\n')
                offset += n;
            else
                n = 0;
        }
        pthread_mutex_unlock(&lock);
        if (f)
            fclose(f);
        if (report)
            post(SM_ERROR_SYS, sys_error);
        if (n > 0) {
            line[strcspn(line, "\r\n")] = 0;
            handle(line);
        }
        free(line);
        usleep(20000);
    }
}

/* Lines appended before the scanner starts reading are not read; called with the lock held. */
static void skip_to_end(void)
{
    struct stat st;
    const char *path = getenv("USI_SCAN_FILE");
    if (!enabled && !autoscan)
        offset = path && stat(path, &st) == 0 ? st.st_size : 0;
}

static const char *settings_file(void)
{
    const char *path = getenv("USI_SETTINGS_FILE");
    return path ? path : "USI.dat";
}

int USI_SaveSettingsToFile(const char *name)
{
    FILE *f = fopen(name, "w");
    if (!f)
        return 0;
    fprintf(f, "prompt=%d\nerror=%d\nterminator=%d\necho=%d\nsound=%s\n", settings.prompt,
            settings.error, settings.terminator, settings.echo_mode, settings.sound);
    for (int i = 0; i < HAMSTER_COMMANDS; i++)
        if (settings.hamster_set[i])
            fprintf(f, "hamster=%d,%d\n", i, settings.hamster[i]);
    fprintf(f, "tohken=");
    for (int i = 0; i < BCRCTL_WORDS; i++)
        fprintf(f, i ? ",%u" : "%u", settings.tohken[i]);
    fprintf(f, "\nsymbologies=");
    for (int i = 0; i < NUM_SYMBOLOGIES; i++)
        fputc('0' + settings.symbology[i], f);
    fputc('\n', f);
    return fclose(f) == 0;
}

/* Reads a file that USI_SaveSettingsToFile wrote; formulaOnly is not used. */
int USI_LoadSettingsFromFile(const char *name, int formula_only)
{
    FILE *f = fopen(name, "r");
    char line[1024];
    (void)formula_only;
    if (!f)
        return 0;
    defaults();
    while (fgets(line, sizeof line, f)) {
        char *value = strchr(line, '=');
        int id, setting;
        if (!value)
            continue;
        *value++ = 0;
        value[strcspn(value, "\r\n")] = 0;
        if (strcmp(line, "prompt") == 0)
            settings.prompt = atoi(value);
        else if (strcmp(line, "error") == 0)
            settings.error = atoi(value);
        else if (strcmp(line, "terminator") == 0)
            settings.terminator = atoi(value);
        else if (strcmp(line, "echo") == 0)
            settings.echo_mode = atoi(value);
        else if (strcmp(line, "sound") == 0)
            snprintf(settings.sound, sizeof settings.sound, "%s", value);
        else if (strcmp(line, "hamster") == 0 && sscanf(value, "%d,%d", &id, &setting) == 2
                 && id >= 0 && id < HAMSTER_COMMANDS) {
            settings.hamster_set[id] = 1;
            settings.hamster[id] = setting;
        } else if (strcmp(line, "tohken") == 0) {
            char *word = value;
            for (int i = 0; i < BCRCTL_WORDS && word; i++, word = strchr(word, ','), word = word ? word + 1 : NULL)
                settings.tohken[i] = (uint16_t)atoi(word);
        } else if (strcmp(line, "symbologies") == 0) {
            for (int i = 0; i < NUM_SYMBOLOGIES && value[i]; i++)
                settings.symbology[i] = value[i] == '1';
        }
    }
    fclose(f);
    return 1;
}

int USI_SaveCurrentSettings(void)
{
    return USI_SaveSettingsToFile(settings_file());
}

int USI_Register(void *hwnd, unsigned msg_id)
{
    pthread_mutex_lock(&lock);
    if (registered) {
        pthread_mutex_unlock(&lock);
        return 0;
    }
    window = hwnd;
    message = msg_id;
    registered = 1;
    enabled = autoscan = 0;
    data_length = 0;
    file_error_posted = 0;
    if (access(settings_file(), R_OK) == 0)
        USI_LoadSettingsFromFile(settings_file(), 0);
    pthread_create(&reader, NULL, read_scans, NULL);
    pthread_mutex_unlock(&lock);
    return 1;
}

void USI_Unregister(void)
{
    pthread_mutex_lock(&lock);
    if (!registered) {
        pthread_mutex_unlock(&lock);
        return;
    }
    registered = 0;
    pthread_mutex_unlock(&lock);
    pthread_join(reader, NULL);
    window = NULL;
}

int USI_EnableScan(int enable)
{
    pthread_mutex_lock(&lock);
    skip_to_end();
    enabled = enable;
    file_error_posted = 0;
    pthread_mutex_unlock(&lock);
    return registered;
}

unsigned USI_GetDataLength(void)
{
    return data_length;
}

/* Copies the pending read and a trailing NUL; 0 when there is none or it doesn't fit. */
unsigned USI_GetData(char *buffer, unsigned length, unsigned *type)
{
    pthread_mutex_lock(&lock);
    unsigned n = data_length;
    if (n == 0 || length < n + 1) {
        pthread_mutex_unlock(&lock);
        return 0;
    }
    memcpy(buffer, data, n + 1);
    *type = data_type;
    pthread_mutex_unlock(&lock);
    return n;
}

void USI_ReadOK(void)
{
    data_length = 0;
}

void USI_ResetData(void)
{
    data_length = 0;
}

int USI_Reset(void)
{
    pthread_mutex_lock(&lock);
    defaults();
    data_length = 0;
    pthread_mutex_unlock(&lock);
    return 1;
}

int USI_StartAutoScan(unsigned ms)
{
    pthread_mutex_lock(&lock);
    skip_to_end();
    interval = ms;
    autoscan = 1;
    pthread_mutex_unlock(&lock);
    return registered;
}

void USI_StopAutoScan(void)
{
    autoscan = 0;
}

int USI_IsAutoScanning(void)
{
    return autoscan;
}

int USI_SetWorkingMode(int working_mode)
{
    if (working_mode != SWM_BARCODE && working_mode != SWM_IMAGE)
        return 0;
    mode = working_mode;
    return 1;
}

static void put16(FILE *f, unsigned v) { fputc(v & 0xFF, f); fputc(v >> 8 & 0xFF, f); }
static void put32(FILE *f, unsigned v) { put16(f, v & 0xFFFF); put16(f, v >> 16); }

/* Writes the last image, a blank placeholder, as a 24-bit BMP; no other format. */
int USI_SaveImageToFile(const char *name, int compression)
{
    const char *dot = strrchr(name, '.');
    unsigned row = IMAGE_WIDTH * 3, size = row * IMAGE_HEIGHT;
    (void)compression;
    if (!have_image || !dot || strcasecmp(dot, ".bmp") != 0)
        return 0;
    FILE *f = fopen(name, "wb");
    if (!f)
        return 0;
    fputs("BM", f);
    put32(f, 54 + size), put32(f, 0), put32(f, 54), put32(f, 40);
    put32(f, IMAGE_WIDTH), put32(f, IMAGE_HEIGHT), put16(f, 1), put16(f, 24);
    put32(f, 0), put32(f, size), put32(f, 2835), put32(f, 2835), put32(f, 0), put32(f, 0);
    for (unsigned i = 0; i < size; i++)
        fputc(0xFF, f);
    return fclose(f) == 0;
}

void USI_EnablePromptMessage(int enable) { settings.prompt = enable; }
void USI_EnableErrorMessage(int enable) { settings.error = enable; }

unsigned USI_GetErrorInfo(char *buffer, unsigned length)
{
    snprintf(buffer, length, "%s", error_code == ERR_NO_DECODE ? "No barcode was read" : "");
    return error_code;
}

unsigned USI_GetLastSysError(char *buffer, unsigned length)
{
    snprintf(buffer, length, "%s", strerror(sys_error));
    return sys_error;
}

/* Sets (OP_SETNEW) or clears back to its default (OP_SETDEFAULT) the setting of one command. */
int HAM_SendCommand_Set(uint16_t length, unsigned char command, unsigned char opcode,
                        unsigned char setting, unsigned timeout)
{
    (void)length, (void)timeout;
    if (opcode > 1)
        return 0;
    settings.hamster_set[command] = opcode == 0;
    settings.hamster[command] = opcode == 0 ? setting : 0;
    return 1;
}

int USI_GetTerminator(void)
{
    return settings.terminator;
}

int USI_SetTerminator(int terminator)
{
    if (terminator < 0 || terminator > TERMINATOR_ENTERENTER)
        return 0;
    settings.terminator = terminator;
    return 1;
}

int USI_GetBarcodeName(unsigned type, char *buffer, unsigned length)
{
    const char *name = symbology_name(type);
    if (!name)
        return 0;
    snprintf(buffer, length, "%s", name);
    return 1;
}

int USI_GetGoodReadEcho(char *buffer, unsigned length)
{
    snprintf(buffer, length, "%s", settings.sound);
    return settings.echo_mode;
}

int USI_SetGoodReadEcho(int echo_mode, const char *sound)
{
    if (echo_mode < 0 || echo_mode > GRE_NONE)
        return 0;
    settings.echo_mode = echo_mode;
    snprintf(settings.sound, sizeof settings.sound, "%s", sound ? sound : "");
    return 1;
}

int Tohken_GetCurrentSettings(uint16_t *bcrctl)
{
    memcpy(bcrctl, settings.tohken, sizeof settings.tohken);
    return 1;
}

int Tohken_ApplySettings(const uint16_t *bcrctl)
{
    memcpy(settings.tohken, bcrctl, sizeof settings.tohken);
    return 1;
}

/* ADP answers 0 for success. */
int ADP_EnableDisableSymbology(int code, int enable)
{
    if (code == SYM_ALL) {
        for (int i = 0; i < NUM_SYMBOLOGIES; i++)
            settings.symbology[i] = enable != 0;
        return 0;
    }
    if (code < 0 || code >= NUM_SYMBOLOGIES)
        return -1;
    settings.symbology[code] = enable != 0;
    return 0;
}

__attribute__((constructor)) static void start(void)
{
    defaults();
}
