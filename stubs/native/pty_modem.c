/*
 * Stands in for the modem-control lines (RTS, DTR, ...) of a serial port when the "port" is a
 * pseudo-terminal (the socat pair that stands in for the serial-to-USB receipt printer). Mono's
 * SerialPort sets RTS/DTR through TIOCMGET/TIOCMSET when it opens a port, and Linux answers ENOTTY
 * for a pty, so the open fails. Loaded with LD_PRELOAD, this ioctl passes every call through; only
 * when a modem-line request fails with ENOTTY does it keep the lines' state itself, per descriptor,
 * as a port's driver would.
 */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <stddef.h>
#include <sys/ioctl.h>

#define MAX_FD 1024
static int modem_lines[MAX_FD];

int ioctl(int fd, unsigned long request, ...)
{
    static int (*real_ioctl)(int, unsigned long, ...);
    va_list ap;
    void *arg;
    int r;

    va_start(ap, request);
    arg = va_arg(ap, void *);
    va_end(ap);
    if (real_ioctl == NULL)
        real_ioctl = (int (*)(int, unsigned long, ...))dlsym(RTLD_NEXT, "ioctl");
    r = real_ioctl(fd, request, arg);
    if (r == -1 && errno == ENOTTY && fd >= 0 && fd < MAX_FD && arg != NULL) {
        int *lines = (int *)arg;
        switch (request) {
        case TIOCMGET: *lines = modem_lines[fd]; return 0;
        case TIOCMSET: modem_lines[fd] = *lines; return 0;
        case TIOCMBIS: modem_lines[fd] |= *lines; return 0;
        case TIOCMBIC: modem_lines[fd] &= ~*lines; return 0;
        }
    }
    return r;
}
