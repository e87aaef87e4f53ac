/*
 * Stand-in for the modem-control lines (RTS, DTR, CTS, DSR, ...) of a serial port. The serial
 * lines of the test runs are pty pairs from socat, which have no such lines, so Linux refuses
 * TIOCMGET/TIOCMSET on them and Mono's SerialPort.Open fails. Loaded with LD_PRELOAD, this keeps
 * the lines of such a terminal in memory instead; every other ioctl, and every real serial port,
 * goes to the system as before. Built as libmodemlines.so (see the README).
 */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <sys/ioctl.h>

#define MAX_FDS 1024

static int g_lines[MAX_FDS];

int ioctl(int fd, unsigned long request, ...)
{
    static int (*real_ioctl)(int, unsigned long, ...);
    va_list args;
    void *arg;
    int result;

    va_start(args, request);
    arg = va_arg(args, void *);
    va_end(args);

    if (!real_ioctl) real_ioctl = (int (*)(int, unsigned long, ...))dlsym(RTLD_NEXT, "ioctl");
    result = real_ioctl(fd, request, arg);
    if (result == 0 || errno != ENOTTY || fd < 0 || fd >= MAX_FDS || !arg) return result;

    switch (request) {
    case TIOCMGET: *(int *)arg = g_lines[fd]; return 0;
    case TIOCMSET: g_lines[fd] = *(int *)arg; return 0;
    case TIOCMBIS: g_lines[fd] |= *(int *)arg; return 0;
    case TIOCMBIC: g_lines[fd] &= ~*(int *)arg; return 0;
    }
    return result;
}
