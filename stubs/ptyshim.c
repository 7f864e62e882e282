/* Stand-in for a real serial port's modem lines: Linux has no serial port pairs, so the
   devices' stand-ins sit at the other end of a pty pair (socat), and a pty refuses the
   modem-line ioctls that Mono's SerialPort makes when it opens a port. Preloaded with
   LD_PRELOAD, this answers those ioctls with success where the real call fails. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <stdarg.h>
#include <sys/ioctl.h>

int ioctl(int fd, unsigned long request, ...)
{
    static int (*real)(int, unsigned long, void *);
    va_list ap;
    void *arg;
    int r;

    va_start(ap, request);
    arg = va_arg(ap, void *);
    va_end(ap);
    if (!real)
        real = (int (*)(int, unsigned long, void *))dlsym(RTLD_NEXT, "ioctl");
    r = real(fd, request, arg);
    if (r == -1 && (request == TIOCMBIS || request == TIOCMBIC || request == TIOCMSET)) return 0;
    if (r == -1 && request == TIOCMGET) {
        *(int *)arg = TIOCM_DSR | TIOCM_CTS | TIOCM_CAR;
        return 0;
    }
    return r;
}
