/* Stand-in for the terminal's laser scanner library OBReadLib.dll (a device these machines lack).
   Each line appended to the text file named by OBR_SCAN_FILE while the scanner is open is one read
   of that text. The scanner is held through a lock file, so one process at a time opens it. */
#include <fcntl.h>
#include <pthread.h>
#include <semaphore.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/file.h>
#include <sys/stat.h>
#include <unistd.h>

#define OBR_ERR_ALREADY_OPEN (-63727)
#define OBR_NOTIFY_EVENT 2
#define OBR_READ_MAX 255

static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;
static pthread_t poller;
static int opened, lockfd = -1, notification;
static sem_t *event = SEM_FAILED;
static off_t offset;
static unsigned char data[OBR_READ_MAX];
static int length;

static off_t scan_file_size(void)
{
    struct stat st;
    const char *path = getenv("OBR_SCAN_FILE");
    return path && stat(path, &st) == 0 ? st.st_size : 0;
}

/* Moves the next complete line after offset into the buffer; 1 when one was read. */
static int take_line(void)
{
    const char *path = getenv("OBR_SCAN_FILE");
    FILE *f = path ? fopen(path, "rb") : NULL;
    char *line = NULL;
    size_t size = 0;
    ssize_t n;
    int got = 0;
    if (!f)
        return 0;
    if (scan_file_size() < offset)
        offset = 0;
    fseeko(f, offset, SEEK_SET);
    while (!got && (n = getline(&line, &size, f)) > 0 && line[n - 1] == '\n') {
        offset += n;
        while (n > 0 && (line[n - 1] == '\n' || line[n - 1] == '\r'))
            n--;
        if (n > OBR_READ_MAX)
            n = OBR_READ_MAX;
        memcpy(data, line, n);
        length = n;
        got = n > 0;
    }
    free(line);
    fclose(f);
    return got;
}

static void *poll_scans(void *arg)
{
    (void)arg;
    for (;;) {
        pthread_mutex_lock(&lock);
        if (!opened) {
            pthread_mutex_unlock(&lock);
            return NULL;
        }
        if (length == 0 && take_line() && (notification & OBR_NOTIFY_EVENT)) {
            int value;
            sem_getvalue(event, &value);
            if (value == 0)
                sem_post(event);
        }
        pthread_mutex_unlock(&lock);
        usleep(20000);
    }
}

int OBRLoadConfigFile(void) { return 0; }
int OBRSetDefaultSymbology(void) { return 0; }
int OBRSetScanningKey(int key) { (void)key; return 0; }
int OBRSetScanningCode(int code) { (void)code; return 0; }
int OBRSetBuffType(int type) { (void)type; return 0; }

int OBRSetScanningNotification(int mode, void *window)
{
    (void)window;
    notification = mode;
    return 0;
}

int OBROpen(void *window, int mode)
{
    char path[512];
    const char *tmp = getenv("TMPDIR");
    (void)window;
    (void)mode;
    pthread_mutex_lock(&lock);
    if (opened) {
        pthread_mutex_unlock(&lock);
        return OBR_ERR_ALREADY_OPEN;
    }
    snprintf(path, sizeof path, "%s/OBReadLib.lock", tmp ? tmp : "/tmp");
    lockfd = open(path, O_RDWR | O_CREAT, 0666);
    if (lockfd < 0 || flock(lockfd, LOCK_EX | LOCK_NB) != 0) {
        if (lockfd >= 0)
            close(lockfd);
        lockfd = -1;
        pthread_mutex_unlock(&lock);
        return OBR_ERR_ALREADY_OPEN;
    }
    event = sem_open("/OBRScanningEvent", O_CREAT, 0600, 0);
    while (event != SEM_FAILED && sem_trywait(event) == 0)
        ;
    offset = scan_file_size();
    length = 0;
    opened = 1;
    pthread_create(&poller, NULL, poll_scans, NULL);
    pthread_mutex_unlock(&lock);
    return 0;
}

int OBRClose(void)
{
    pthread_mutex_lock(&lock);
    if (!opened) {
        pthread_mutex_unlock(&lock);
        return 0;
    }
    opened = 0;
    pthread_mutex_unlock(&lock);
    pthread_join(poller, NULL);
    close(lockfd);
    lockfd = -1;
    if (event != SEM_FAILED)
        sem_close(event);
    event = SEM_FAILED;
    length = 0;
    return 0;
}

int OBRClearBuff(void)
{
    pthread_mutex_lock(&lock);
    length = 0;
    pthread_mutex_unlock(&lock);
    return 0;
}

int OBRGetStatus(int *len, unsigned char *scanning)
{
    pthread_mutex_lock(&lock);
    *len = length;
    *scanning = 0;
    pthread_mutex_unlock(&lock);
    return 0;
}

int OBRGets(unsigned char *buffer, int *count, unsigned char *len)
{
    pthread_mutex_lock(&lock);
    memcpy(buffer, data, length);
    *count = length;
    *len = (unsigned char)length;
    pthread_mutex_unlock(&lock);
    return 0;
}
