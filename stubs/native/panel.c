/*
 * Stand-in for the panel's system libraries coredll.dll and CEDDK.dll (Windows CE), for the
 * program under Mono: only the functions the program calls. Mapped by <dllmap> in App.config.
 * Nothing here touches this machine: the ISA latch is a file the analyser stand-in reads, the
 * clock keeps an offset of its own, interrupts never fire.
 * Preloaded (LD_PRELOAD), it also answers the modem-line ioctls that Mono's SerialPort sends
 * and a pty refuses, and lets it set a pty's line without parity, so COM2 can be one end of a
 * pty pair.
 */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <fcntl.h>
#include <stdarg.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/ioctl.h>
#include <sys/statvfs.h>
#include <sys/sysinfo.h>
#include <sys/time.h>
#include <termios.h>
#include <time.h>
#include <unistd.h>

/* ---- modem lines of a pty ---- */
int ioctl(int fd, unsigned long request, ...)
{
    static int (*real_ioctl)(int, unsigned long, void *);
    va_list ap;
    va_start(ap, request);
    void *arg = va_arg(ap, void *);
    va_end(ap);
    if (!real_ioctl)
        real_ioctl = (int (*)(int, unsigned long, void *))dlsym(RTLD_NEXT, "ioctl");
    int r = real_ioctl(fd, request, arg);
    if (r < 0 && (errno == ENOTTY || errno == EINVAL) &&
        (request == TIOCMGET || request == TIOCMSET || request == TIOCMBIS || request == TIOCMBIC)) {
        if (request == TIOCMGET && arg)
            *(int *)arg = TIOCM_DSR | TIOCM_CTS | TIOCM_CD;
        return 0;
    }
    return r;
}

/* ---- line settings of a pty ----
 * A pty keeps no parity bit: glibc's tcsetattr reads the settings back and reports the dropped
 * PARENB as EINVAL, which fails SerialPort.BaudRate on an open port (COM2 is 8E1). The settings
 * are then applied without parity. */
int tcsetattr(int fd, int actions, const struct termios *t)
{
    static int (*real_tcsetattr)(int, int, const struct termios *);
    if (!real_tcsetattr)
        real_tcsetattr = (int (*)(int, int, const struct termios *))dlsym(RTLD_NEXT, "tcsetattr");
    int r = real_tcsetattr(fd, actions, t);
    if (r < 0 && errno == EINVAL && (t->c_cflag & PARENB)) {
        struct termios plain = *t;
        plain.c_cflag &= ~PARENB;
        r = real_tcsetattr(fd, actions, &plain);
    }
    return r;
}

/* ---- CEDDK: the ISA latch at 0x2E8 that routes COM2 ----
 * Each write sets latch line (v & 7) to level (v >> 3); when line 4 goes high the route
 * L0 + 2*L1 + 4*L2 is taken. The route is kept as one byte in the file named by
 * PANEL_ROUTE_FILE (default ./COM2.route), where the analyser stand-in reads it. */
static unsigned char lines[8];

void WRITE_PORT_UCHAR(int address, unsigned char value)
{
    if (address != 0x2E8)
        return;
    lines[value & 7] = value >> 3;
    if ((value & 7) == 4 && lines[4]) {
        unsigned char route = lines[0] | (lines[1] << 1) | (lines[2] << 2);
        const char *path = getenv("PANEL_ROUTE_FILE");
        int fd = open(path ? path : "COM2.route", O_WRONLY | O_CREAT, 0644);
        if (fd >= 0) {
            pwrite(fd, &route, 1, 0);
            close(fd);
        }
    }
}

/* ---- coredll: interrupts (IRQ 6, the power key) never fire here ---- */
intptr_t CreateEvent(void *attr, int manual, int initial, const char *name) { return 1; }
int CloseHandle(intptr_t h) { return 1; }
int InterruptInitialize(int id, intptr_t ev, void *data, int size) { return 1; }
void InterruptDone(int id) {}
void InterruptDisable(int id) {}

int WaitForSingleObject(intptr_t h, int ms)
{
    usleep((useconds_t)ms * 1000);
    return 0x102; /* WAIT_TIMEOUT */
}

/* IOCTL_HAL_REBOOT restarts the panel: here it ends the program, as the panel's restart did;
 * this machine is not restarted. */
unsigned int KernelIoControl(unsigned int code, intptr_t *in, unsigned int insize,
                             intptr_t *out, unsigned int outsize, unsigned int *returned)
{
    if (code == 0x0101003C)
        _exit(0);
    if (returned)
        *returned = 0;
    return 1;
}

/* ---- coredll: the pointer, on the program's own X display ($DISPLAY) through XTest ----
 * libX11 and libXtst are loaded when first needed; without them both calls fail.
 * mouse_event moves the pointer by twice dx, dy, as the panel's pointer speed did (the TCP
 * server's click order halves the distance for it), then presses and releases the buttons. */
typedef struct { int32_t x, y; } POINT;
static void *dpy;
static void *(*pXOpenDisplay)(const char *);
static unsigned long (*pXDefaultRootWindow)(void *);
static int (*pXQueryPointer)(void *, unsigned long, unsigned long *, unsigned long *, int *, int *,
                             int *, int *, unsigned int *);
static int (*pXFlush)(void *);
static int (*pXTestFakeRelativeMotionEvent)(void *, int, int, unsigned long);
static int (*pXTestFakeButtonEvent)(void *, unsigned int, int, unsigned long);

static int x_open(void)
{
    if (dpy)
        return 1;
    void *x11 = dlopen("libX11.so.6", RTLD_NOW), *xtst = dlopen("libXtst.so.6", RTLD_NOW);
    if (!x11 || !xtst)
        return 0;
    pXOpenDisplay = dlsym(x11, "XOpenDisplay");
    pXDefaultRootWindow = dlsym(x11, "XDefaultRootWindow");
    pXQueryPointer = dlsym(x11, "XQueryPointer");
    pXFlush = dlsym(x11, "XFlush");
    pXTestFakeRelativeMotionEvent = dlsym(xtst, "XTestFakeRelativeMotionEvent");
    pXTestFakeButtonEvent = dlsym(xtst, "XTestFakeButtonEvent");
    dpy = pXOpenDisplay(NULL);
    return dpy != NULL;
}

int GetCursorPos(POINT *pt)
{
    unsigned long root, child;
    int wx, wy;
    unsigned int mask;
    if (!x_open())
        return 0;
    return pXQueryPointer(dpy, pXDefaultRootWindow(dpy), &root, &child, &pt->x, &pt->y, &wx, &wy, &mask);
}

int mouse_event(int flags, int dx, int dy, int buttons, int extra)
{
    if (!x_open())
        return 0;
    if (dx || dy)
        pXTestFakeRelativeMotionEvent(dpy, 2 * dx, 2 * dy, 0);
    if (flags & 0x2) /* MOUSEEVENTF_LEFTDOWN */
        pXTestFakeButtonEvent(dpy, 1, 1, 0);
    if (flags & 0x4) /* MOUSEEVENTF_LEFTUP */
        pXTestFakeButtonEvent(dpy, 1, 0, 0);
    pXFlush(dpy);
    return 1;
}

/* ---- coredll: clock. SetLocalTime keeps an offset that GetLocalTime applies. ---- */
typedef struct {
    int16_t year, month, dayOfWeek, day, hour, minute, second, milliseconds;
} SYSTEMTIME;

static time_t clock_offset;

void GetLocalTime(SYSTEMTIME *st)
{
    struct timespec ts;
    struct tm tm;
    clock_gettime(CLOCK_REALTIME, &ts);
    time_t t = ts.tv_sec + clock_offset;
    localtime_r(&t, &tm);
    st->year = tm.tm_year + 1900;
    st->month = tm.tm_mon + 1;
    st->dayOfWeek = tm.tm_wday;
    st->day = tm.tm_mday;
    st->hour = tm.tm_hour;
    st->minute = tm.tm_min;
    st->second = tm.tm_sec;
    st->milliseconds = ts.tv_nsec / 1000000;
}

int SetLocalTime(const SYSTEMTIME *st)
{
    struct tm tm = {0};
    tm.tm_year = st->year - 1900;
    tm.tm_mon = st->month - 1;
    tm.tm_mday = st->day;
    tm.tm_hour = st->hour;
    tm.tm_min = st->minute;
    tm.tm_sec = st->second;
    tm.tm_isdst = -1;
    time_t wanted = mktime(&tm);
    if (wanted == (time_t)-1)
        return 0;
    clock_offset = wanted - time(NULL);
    return 1;
}

/* ---- coredll: touch-screen calibration ----
 * The X display here has a pointer and no touch panel to calibrate: each calibration is kept,
 * with its time, in the file named by PANEL_TOUCH_FILE (default ./touch.cal). */
int TouchCalibrate(void)
{
    const char *path = getenv("PANEL_TOUCH_FILE");
    FILE *f = fopen(path ? path : "touch.cal", "a");
    if (!f)
        return 0;
    fprintf(f, "calibrated %ld\n", (long)(time(NULL) + clock_offset));
    fclose(f);
    return 1;
}

/* On the panel SetLocalTime sets the clock the program reads as DateTime.Now (Mono: gettimeofday).
 * Preloaded, the process reads the panel's clock here, offset and all; the machine's stays. */
int gettimeofday(struct timeval *restrict tv, void *restrict tz)
{
    static int (*real_gettimeofday)(struct timeval *, void *);
    if (!real_gettimeofday)
        real_gettimeofday = (int (*)(struct timeval *, void *))dlsym(RTLD_NEXT, "gettimeofday");
    int r = real_gettimeofday(tv, tz);
    if (r == 0)
        tv->tv_sec += clock_offset;
    return r;
}

/* ---- coredll: memory and disk ---- */
typedef struct {
    int32_t length, memoryLoad, totalPhys, availPhys, totalPageFile, availPageFile, totalVirtual, availVirtual;
} MEMORYSTATUS;

int GlobalMemoryStatus(MEMORYSTATUS *ms)
{
    struct sysinfo si;
    if (sysinfo(&si) != 0)
        return 0;
    uint64_t total = (uint64_t)si.totalram * si.mem_unit, avail = (uint64_t)si.freeram * si.mem_unit;
    uint64_t cap = 0x7FFFFFFF;
    ms->totalPhys = total > cap ? cap : total;
    ms->availPhys = avail > cap ? cap : avail;
    ms->memoryLoad = total ? (int32_t)(100 - avail * 100 / total) : 0;
    ms->totalPageFile = ms->availPageFile = 0;
    ms->totalVirtual = ms->totalPhys;
    ms->availVirtual = ms->availPhys;
    return 1;
}

/* The program names CE paths ("\Hard Disk\"); the nearest existing folder is measured. */
int GetDiskFreeSpaceEx(const char *dir, uint64_t *freeAvail, uint64_t *total, uint64_t *totalFree)
{
    char path[4096];
    struct statvfs sv;
    strncpy(path, dir ? dir : "/", sizeof path - 1);
    path[sizeof path - 1] = 0;
    for (char *p = path; *p; p++)
        if (*p == '\\')
            *p = '/';
    while (statvfs(path, &sv) != 0) {
        char *slash = strrchr(path, '/');
        if (!slash)
            return 0;
        if (slash == path) {
            strcpy(path, "/");
        } else {
            *slash = 0;
        }
    }
    *freeAvail = (uint64_t)sv.f_bavail * sv.f_frsize;
    *total = (uint64_t)sv.f_blocks * sv.f_frsize;
    *totalFree = (uint64_t)sv.f_bfree * sv.f_frsize;
    return 1;
}
