/*
 * Stand-in for the FTDI D2XX driver (ftd2xx.dll), which is Windows-only: one Open DMX USB
 * interface (an FT232R). Only the calls 006 ENTTEC makes are here. Each FT_Write is one frame
 * on the line; it is appended as a text line to the record file, which is
 * $FTD2XX_RECORD, else $TMPDIR/ftd2xx-frames.txt (TMPDIR defaults to /tmp). FT_Open starts
 * the record afresh. A line reads:
 *   frame <n> <unix ms> baud=<rate> <bits><parity><stop> break=<yes|no> len=<bytes> start=<code> ch=<v1>,<v2>,...
 * so ch= lists the channel values 1..512 that followed the start code.
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <stdint.h>
#include <sys/time.h>
#include <pthread.h>

#define FT_OK 0
#define FT_INVALID_HANDLE 1
#define FT_DEVICE_NOT_FOUND 2
#define FT_DEVICE_NOT_OPENED 3
#define FT_INVALID_PARAMETER 6
#define FT_OTHER_ERROR 17

#define FT_LIST_NUMBER_ONLY 0x80000000u
#define FT_LIST_BY_INDEX 0x40000000u
#define FT_OPEN_BY_SERIAL_NUMBER 1u
#define FT_OPEN_BY_DESCRIPTION 2u

static const char *SERIAL = "EN055123";
static const char *DESCRIPTION = "Open DMX USB";

static struct {
    int open;
    unsigned divisor;
    unsigned char bits, stop, parity;
    int breakon, breaksent;
    unsigned long frames;
    FILE *record;
} dev;

/* ENTTEC writes from its own thread and closes from the UI thread. */
static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;

static void *handle_of(void) { return &dev; }
static int valid(void *h) { return h == (void *)&dev && dev.open; }

static const char *record_path(char *buf, size_t n)
{
    const char *p = getenv("FTD2XX_RECORD");
    if (p && *p) return p;
    const char *t = getenv("TMPDIR");
    snprintf(buf, n, "%s/ftd2xx-frames.txt", (t && *t) ? t : "/tmp");
    return buf;
}

int FT_ListDevices(void *arg1, void *arg2, uint32_t flags)
{
    if (flags & FT_LIST_NUMBER_ONLY) {
        if (!arg1) return FT_INVALID_PARAMETER;
        *(uint32_t *)arg1 = 1;
        return FT_OK;
    }
    if (flags & FT_LIST_BY_INDEX) {
        uint32_t index = (uint32_t)(uintptr_t)arg1;
        if (index != 0) return FT_DEVICE_NOT_FOUND;
        if (!arg2) return FT_INVALID_PARAMETER;
        if (flags & FT_OPEN_BY_SERIAL_NUMBER) strcpy((char *)arg2, SERIAL);
        else if (flags & FT_OPEN_BY_DESCRIPTION) strcpy((char *)arg2, DESCRIPTION);
        else return FT_INVALID_PARAMETER;
        return FT_OK;
    }
    return FT_INVALID_PARAMETER;
}

int FT_Open(int index, void **handle)
{
    char buf[4096];
    if (index != 0) return FT_DEVICE_NOT_FOUND;
    if (dev.open) return FT_DEVICE_NOT_OPENED;
    memset(&dev, 0, sizeof dev);
    dev.record = fopen(record_path(buf, sizeof buf), "w");
    if (!dev.record) return FT_OTHER_ERROR;
    dev.open = 1;
    *handle = handle_of();
    return FT_OK;
}

int FT_Close(void *h)
{
    pthread_mutex_lock(&lock);
    if (!valid(h)) { pthread_mutex_unlock(&lock); return FT_INVALID_HANDLE; }
    fclose(dev.record);
    dev.record = NULL;
    dev.open = 0;
    pthread_mutex_unlock(&lock);
    return FT_OK;
}

int FT_ResetDevice(void *h)
{
    if (!valid(h)) return FT_INVALID_HANDLE;
    dev.breakon = dev.breaksent = 0;
    return FT_OK;
}

int FT_SetDivisor(void *h, uint32_t divisor)
{
    if (!valid(h)) return FT_INVALID_HANDLE;
    if ((divisor & 0xFFFF) == 0) return FT_INVALID_PARAMETER;
    dev.divisor = divisor & 0xFFFF;
    return FT_OK;
}

int FT_SetDataCharacteristics(void *h, unsigned char bits, unsigned char stop, unsigned char parity)
{
    if (!valid(h)) return FT_INVALID_HANDLE;
    dev.bits = bits; dev.stop = stop; dev.parity = parity;
    return FT_OK;
}

int FT_SetFlowControl(void *h, uint32_t flow, unsigned char xon, unsigned char xoff)
{
    return valid(h) ? FT_OK : FT_INVALID_HANDLE;
}

int FT_ClrRts(void *h) { return valid(h) ? FT_OK : FT_INVALID_HANDLE; }
int FT_Purge(void *h, uint32_t mask) { return valid(h) ? FT_OK : FT_INVALID_HANDLE; }

int FT_SetBreakOn(void *h)
{
    if (!valid(h)) return FT_INVALID_HANDLE;
    dev.breakon = 1;
    return FT_OK;
}

int FT_SetBreakOff(void *h)
{
    if (!valid(h)) return FT_INVALID_HANDLE;
    if (dev.breakon) dev.breaksent = 1;
    dev.breakon = 0;
    return FT_OK;
}

int FT_Write(void *h, const unsigned char *buf, uint32_t size, uint32_t *written)
{
    struct timeval tv;
    static const char par[] = "NOEMS";
    pthread_mutex_lock(&lock);
    if (!valid(h)) { pthread_mutex_unlock(&lock); return FT_INVALID_HANDLE; }
    gettimeofday(&tv, NULL);
    fprintf(dev.record, "frame %lu %lld baud=%u %u%c%u break=%s len=%u start=%u ch=",
            ++dev.frames, (long long)tv.tv_sec * 1000 + tv.tv_usec / 1000,
            dev.divisor ? 3000000u / dev.divisor : 0u, dev.bits,
            dev.parity < 5 ? par[dev.parity] : '?', dev.stop == 2 ? 2u : 1u,
            dev.breaksent ? "yes" : "no", size, size ? buf[0] : 0u);
    for (uint32_t i = 1; i < size; i++) fprintf(dev.record, i > 1 ? ",%u" : "%u", buf[i]);
    fputc('\n', dev.record);
    fflush(dev.record);
    dev.breaksent = 0;
    pthread_mutex_unlock(&lock);
    if (written) *written = size;
    return FT_OK;
}

int FT_GetDeviceInfo(void *h, uint32_t *type, uint32_t *id, char *serial, char *description, void *dummy)
{
    if (!valid(h)) return FT_INVALID_HANDLE;
    *type = 5;              /* FT_DEVICE_232R */
    *id = 0x04036001u;      /* VID 0403, PID 6001 */
    if (serial) strcpy(serial, SERIAL);
    if (description) strcpy(description, DESCRIPTION);
    return FT_OK;
}

int FT_GetStatus(void *h, uint32_t *rx, uint32_t *tx, uint32_t *events)
{
    if (!valid(h)) return FT_INVALID_HANDLE;
    *rx = 0; *tx = 0; *events = 0;  /* writes complete at once; nothing is received */
    return FT_OK;
}

int FT_GetModemStatus(void *h, uint32_t *status)
{
    if (!valid(h)) return FT_INVALID_HANDLE;
    *status = 0;
    return FT_OK;
}

int FT_GetBitMode(void *h, unsigned char *mode)
{
    if (!valid(h)) return FT_INVALID_HANDLE;
    *mode = 0;              /* RESET_BITMODE: plain UART */
    return FT_OK;
}
