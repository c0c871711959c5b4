/*
 * Stand-in for coredll.dll, the Windows CE system library, built by gcc into libcoredll.so beside
 * the .exe (Mono finds it for DllImport("coredll.dll")).
 * - GetDeviceUniqueID: a 20-byte device id hashed from this machine's id and the application data.
 * - MessageBeep, PlaySound: no sound here; they do nothing and succeed.
 * - ioctl: preloaded (LD_PRELOAD) by the start, so that Mono's SerialPort opens the pty that stands
 *   for the virtual COM port: the modem-line requests, which a pty refuses with ENOTTY, succeed.
 */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <stdint.h>
#include <stdio.h>
#include <string.h>
#include <sys/ioctl.h>

static uint64_t fnv1a(uint64_t h, const unsigned char *p, size_t n)
{
    while (n--) {
        h ^= *p++;
        h *= 1099511628211ULL;
    }
    return h;
}

int GetDeviceUniqueID(const unsigned char *appdata, int cbApplicationData, int dwDeviceIDVersion,
                      unsigned char *deviceIDOutput, int *pcbDeviceIDOutput)
{
    char machine[128] = "";
    FILE *f = fopen("/etc/machine-id", "r");
    if (!f) f = fopen("/var/lib/dbus/machine-id", "r");
    if (f) {
        if (!fgets(machine, sizeof machine, f)) machine[0] = 0;
        fclose(f);
    }
    int cb = *pcbDeviceIDOutput < 20 ? *pcbDeviceIDOutput : 20;
    for (int i = 0; i < cb; i += 8) {
        uint64_t h = 14695981039346656037ULL ^ (uint64_t)(i + dwDeviceIDVersion);
        h = fnv1a(h, (const unsigned char *)machine, strlen(machine));
        h = fnv1a(h, appdata, cbApplicationData);
        for (int j = 0; j < 8 && i + j < cb; j++) deviceIDOutput[i + j] = (unsigned char)(h >> (8 * j));
    }
    *pcbDeviceIDOutput = cb;
    return 0;
}

int MessageBeep(unsigned int uType) { return 1; }

int PlaySound(const char *pszSound, void *hmod, unsigned int fdwSound) { return 1; }

int ioctl(int fd, unsigned long request, ...)
{
    static int (*real_ioctl)(int, unsigned long, ...);
    va_list ap;
    va_start(ap, request);
    void *arg = va_arg(ap, void *);
    va_end(ap);
    if (!real_ioctl) real_ioctl = (int (*)(int, unsigned long, ...))dlsym(RTLD_NEXT, "ioctl");
    int r = real_ioctl(fd, request, arg);
    if (r == -1 && errno == ENOTTY &&
        (request == TIOCMGET || request == TIOCMSET || request == TIOCMBIS || request == TIOCMBIC)) {
        if (request == TIOCMGET && arg) *(int *)arg = 0;
        return 0;
    }
    return r;
}
