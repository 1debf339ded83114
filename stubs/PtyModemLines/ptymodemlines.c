/* Stand-in for the modem-control lines (DTR, RTS, CTS, ...) of a serial port, for a pseudo-
 * terminal that stands in for the port. A pty has no such lines, so the kernel refuses TIOCMGET
 * and TIOCMSET with ENOTTY, and Mono's SerialPort.Open fails on it. Loaded with LD_PRELOAD, this
 * answers those requests on a terminal as a port with every line low would; everything else
 * goes to the real ioctl.
 * Built by PtyModemLines.targets: cc -shared -fPIC -o libptymodemlines.so ptymodemlines.c -ldl */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <sys/ioctl.h>
#include <unistd.h>

int ioctl(int fd, unsigned long request, ...)
{
    static int (*real_ioctl)(int, unsigned long, ...);
    va_list args;
    va_start(args, request);
    void *argument = va_arg(args, void *);
    va_end(args);
    if (!real_ioctl)
        real_ioctl = (int (*)(int, unsigned long, ...))dlsym(RTLD_NEXT, "ioctl");
    int result = real_ioctl(fd, request, argument);
    if (result == -1 && errno == ENOTTY && isatty(fd) &&
        (request == TIOCMGET || request == TIOCMSET || request == TIOCMBIS || request == TIOCMBIC)) {
        if (request == TIOCMGET)
            *(int *)argument = 0;
        return 0;
    }
    return result;
}
