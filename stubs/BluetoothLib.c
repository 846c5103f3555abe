/* Stand-in for the terminal's Bluetooth library BluetoothLib.dll (a device these machines lack):
   a plain model of one terminal's radio, held in memory for the process. */
#include <stdlib.h>
#include <string.h>

#define BTERR_SUCCESS 0
#define BTERR_LIB_INIT 256

static int initialized;
static char passkey[17];

int BTInitialize(void)
{
    initialized = 1;
    return BTERR_SUCCESS;
}

int BTDeInitialize(void)
{
    initialized = 0;
    return BTERR_SUCCESS;
}

/* A NULL pass key clears it. */
int BTSetPassKey(const char *key)
{
    if (!initialized)
        return BTERR_LIB_INIT;
    strncpy(passkey, key ? key : "", sizeof passkey - 1);
    return BTERR_SUCCESS;
}
