/*
 * Stand-in for a serial device's modem lines, loaded with LD_PRELOAD (libptymodem.so).
 * Mono's SerialPort sets and reads DTR/RTS with ioctl TIOCMGET, TIOCMSET, TIOCMBIS and TIOCMBIC, which a pty
 * (the socat pair that stands in for the cable) refuses with ENOTTY. Where the real call fails so, this library
 * answers those four requests itself and keeps the lines of each file descriptor like a loopback plug: DTR drives
 * DSR and CD, RTS drives CTS. Every other call goes to the real ioctl unchanged.
 */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <sys/ioctl.h>

#define MAX_FDS 4096

static int lines[MAX_FDS];

static int looped(int fd)
{
    int state = lines[fd] & (TIOCM_DTR | TIOCM_RTS);
    if (state & TIOCM_DTR) state |= TIOCM_DSR | TIOCM_CAR;
    if (state & TIOCM_RTS) state |= TIOCM_CTS;
    return state;
}

int ioctl(int fd, unsigned long request, ...)
{
    static int (*real_ioctl)(int, unsigned long, void *);
    va_list args;
    void *arg;
    int result;

    va_start(args, request);
    arg = va_arg(args, void *);
    va_end(args);
    if (!real_ioctl) real_ioctl = (int (*)(int, unsigned long, void *))dlsym(RTLD_NEXT, "ioctl");
    result = real_ioctl(fd, request, arg);
    if (result != -1 || errno != ENOTTY || fd < 0 || fd >= MAX_FDS) return result;
    switch (request) {
    case TIOCMGET: *(int *)arg = looped(fd); return 0;
    case TIOCMSET: lines[fd] = *(int *)arg; return 0;
    case TIOCMBIS: lines[fd] |= *(int *)arg; return 0;
    case TIOCMBIC: lines[fd] &= ~*(int *)arg; return 0;
    }
    return result;
}
