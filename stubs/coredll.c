/* Stand-in for the Windows CE system library coredll.dll (an OS these machines lack), with the
   calls the program makes. A port "COMn:" is the path that the environment variable COMn names:
   a file (written at its end), a FIFO or a terminal, whose line settings are applied. */
#include <fcntl.h>
#include <stdint.h>
#include <stdlib.h>
#include <string.h>
#include <sys/ioctl.h>
#include <termios.h>
#include <unistd.h>

#define INVALID_HANDLE_VALUE ((intptr_t)-1)
#define GENERIC_READ 0x80000000u
#define GENERIC_WRITE 0x40000000u
#define MAX_HANDLES 1024

typedef struct {
    uint32_t DCBlength, BaudRate, Flags;
    uint16_t wReserved, XonLim, XoffLim;
    uint8_t ByteSize, Parity, StopBits;
    char XonChar, XoffChar, ErrorChar, EofChar, EvtChar;
    uint16_t wReserved1;
} DCB;

typedef struct {
    uint32_t ReadIntervalTimeout, ReadTotalTimeoutMultiplier, ReadTotalTimeoutConstant,
        WriteTotalTimeoutMultiplier, WriteTotalTimeoutConstant;
} COMMTIMEOUTS;

static DCB states[MAX_HANDLES];
static COMMTIMEOUTS timeouts[MAX_HANDLES];

static int valid(intptr_t handle)
{
    return handle >= 0 && handle < MAX_HANDLES && fcntl((int)handle, F_GETFD) != -1;
}

intptr_t CreateFile(const char *name, uint32_t access, uint32_t share, void *security,
                    uint32_t disposition, uint32_t attributes, void *templ)
{
    char variable[64];
    size_t n = strlen(name);
    int flags = O_NOCTTY | O_APPEND, fd;
    (void)share, (void)security, (void)disposition, (void)attributes, (void)templ;
    if (n == 0 || n >= sizeof variable)
        return INVALID_HANDLE_VALUE;
    memcpy(variable, name, n + 1);
    if (variable[n - 1] == ':')
        variable[n - 1] = 0;
    const char *path = getenv(variable);
    if (!path)
        return INVALID_HANDLE_VALUE;
    if ((access & GENERIC_READ) && (access & GENERIC_WRITE))
        flags |= O_RDWR;
    else
        flags |= (access & GENERIC_WRITE) ? O_WRONLY : O_RDONLY;
    fd = open(path, flags);
    if (fd < 0)
        return INVALID_HANDLE_VALUE;
    if (fd >= MAX_HANDLES) {
        close(fd);
        return INVALID_HANDLE_VALUE;
    }
    memset(&states[fd], 0, sizeof states[fd]);
    states[fd].DCBlength = sizeof(DCB);
    states[fd].BaudRate = 9600;
    states[fd].ByteSize = 8;
    memset(&timeouts[fd], 0, sizeof timeouts[fd]);
    return fd;
}

int WriteFile(intptr_t handle, const void *buffer, uint32_t count, uint32_t *written, void *overlapped)
{
    uint32_t done = 0;
    (void)overlapped;
    if (!valid(handle))
        return 0;
    while (done < count) {
        ssize_t n = write((int)handle, (const char *)buffer + done, count - done);
        if (n <= 0)
            break;
        done += n;
    }
    if (written)
        *written = done;
    return done == count;
}

int CloseHandle(intptr_t handle)
{
    return valid(handle) && close((int)handle) == 0;
}

static speed_t speed(uint32_t baud)
{
    switch (baud) {
    case 1200: return B1200;
    case 2400: return B2400;
    case 4800: return B4800;
    case 19200: return B19200;
    case 38400: return B38400;
    case 57600: return B57600;
    case 115200: return B115200;
    default: return B9600;
    }
}

/* Applies the handle's settings where it is a terminal. */
static void apply(int fd)
{
    struct termios t;
    if (!isatty(fd) || tcgetattr(fd, &t) != 0)
        return;
    cfmakeraw(&t);
    cfsetispeed(&t, speed(states[fd].BaudRate));
    cfsetospeed(&t, speed(states[fd].BaudRate));
    t.c_cflag &= ~(CSIZE | PARENB | PARODD | CSTOPB);
    t.c_cflag |= states[fd].ByteSize == 7 ? CS7 : states[fd].ByteSize == 6 ? CS6
               : states[fd].ByteSize == 5 ? CS5 : CS8;
    if (states[fd].Parity == 1)
        t.c_cflag |= PARENB | PARODD;
    else if (states[fd].Parity == 2)
        t.c_cflag |= PARENB;
    if (states[fd].StopBits == 2)
        t.c_cflag |= CSTOPB;
    t.c_cc[VMIN] = 0;
    t.c_cc[VTIME] = timeouts[fd].ReadTotalTimeoutConstant / 100 > 255 ? 255
                  : timeouts[fd].ReadTotalTimeoutConstant / 100;
    tcsetattr(fd, TCSANOW, &t);
}

int GetCommState(intptr_t handle, DCB *dcb)
{
    if (!valid(handle))
        return 0;
    *dcb = states[handle];
    return 1;
}

int SetCommState(intptr_t handle, const DCB *dcb)
{
    if (!valid(handle))
        return 0;
    states[handle] = *dcb;
    apply((int)handle);
    return 1;
}

int GetCommTimeouts(intptr_t handle, COMMTIMEOUTS *t)
{
    if (!valid(handle))
        return 0;
    *t = timeouts[handle];
    return 1;
}

int SetCommTimeouts(intptr_t handle, const COMMTIMEOUTS *t)
{
    if (!valid(handle))
        return 0;
    timeouts[handle] = *t;
    apply((int)handle);
    return 1;
}

/* MS_CTS_ON, MS_DSR_ON, MS_RING_ON and MS_RLSD_ON from the terminal's lines; 0 for a file. */
int GetCommModemStatus(intptr_t handle, uint32_t *status)
{
    int lines;
    if (!valid(handle))
        return 0;
    *status = 0;
    if (isatty((int)handle) && ioctl((int)handle, TIOCMGET, &lines) == 0)
        *status = (lines & TIOCM_CTS ? 0x10 : 0) | (lines & TIOCM_DSR ? 0x20 : 0)
                | (lines & TIOCM_RNG ? 0x40 : 0) | (lines & TIOCM_CD ? 0x80 : 0);
    return 1;
}

void *GetForegroundWindow(void)
{
    return (void *)1;
}

/* Mono hands the StringBuilder over as a UTF-8 buffer, so the text is copied as it is, up to its
   NUL, cbMultiByte bytes or cchWideChar - 1 characters; gives the count written with the NUL. */
int MultiByteToWideChar(uint32_t code_page, uint32_t flags, const char *text, int bytes,
                        char *wide, int chars)
{
    int n = 0;
    (void)code_page, (void)flags;
    if (chars <= 0)
        return 0;
    while ((bytes < 0 || n < bytes) && text[n] && n < chars - 1)
        n++;
    memcpy(wide, text, n);
    wide[n] = 0;
    return n + 1;
}
