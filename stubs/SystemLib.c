/* Stand-in for the terminal's system library SystemLib.dll (a device library these machines lack).
   Named events are POSIX named semaphores "/<name>", so the scanner stand-in OBReadLib can set
   the event that a wait here is for. */
#include <fcntl.h>
#include <pthread.h>
#include <semaphore.h>
#include <stdio.h>
#include <time.h>

#define WAIT_OBJECT_0 0
#define WAIT_TIMEOUT 258
#define WAIT_FAILED (-1)

static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;
static pthread_cond_t left = PTHREAD_COND_INITIALIZER;
static int generation, waiting, released;

/* Waits for the named event for timeout ms (-1: for ever); a wait ended by SysTerminateWaitEvent
   gives WAIT_FAILED. */
int SysWaitForEvent(void *event, const char *name, int timeout)
{
    char path[256];
    int gen, waited = 0, result = WAIT_TIMEOUT;
    (void)event;
    snprintf(path, sizeof path, "/%s", name);
    sem_t *sem = sem_open(path, O_CREAT, 0600, 0);
    if (sem == SEM_FAILED)
        return WAIT_FAILED;
    pthread_mutex_lock(&lock);
    gen = generation;
    waiting++;
    pthread_mutex_unlock(&lock);
    for (;;) {
        struct timespec until;
        clock_gettime(CLOCK_REALTIME, &until);
        until.tv_nsec += 10 * 1000000;
        if (until.tv_nsec >= 1000000000) {
            until.tv_sec++;
            until.tv_nsec -= 1000000000;
        }
        if (sem_timedwait(sem, &until) == 0) {
            result = WAIT_OBJECT_0;
            break;
        }
        waited += 10;
        if (gen != __atomic_load_n(&generation, __ATOMIC_SEQ_CST)) {
            result = WAIT_FAILED;
            break;
        }
        if (timeout >= 0 && waited >= timeout)
            break;
    }
    sem_close(sem);
    pthread_mutex_lock(&lock);
    if (gen == generation) {
        waiting--;
    } else {
        released--;
        pthread_cond_broadcast(&left);
    }
    pthread_mutex_unlock(&lock);
    return result;
}

/* Ends every wait in progress and returns once each of them has left. */
int SysTerminateWaitEvent(void)
{
    pthread_mutex_lock(&lock);
    released += waiting;
    waiting = 0;
    __atomic_add_fetch(&generation, 1, __ATOMIC_SEQ_CST);
    while (released > 0)
        pthread_cond_wait(&left, &lock);
    pthread_mutex_unlock(&lock);
    return 0;
}
