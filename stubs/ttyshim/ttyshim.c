/* ttyshim: an LD_PRELOAD library that stands in for the modem lines (RTS, DTR, CTS, DSR, CD) of
   real serial hardware. A pseudo-terminal has no modem lines and refuses TIOCMGET/TIOCMSET/
   TIOCMBIS/TIOCMBIC ("Inappropriate ioctl for device"), which Mono's SerialPort.Open uses to set
   RTS and DTR. On a terminal that refuses them, these four calls succeed here and keep the lines
   in memory; every other ioctl, and these four on real hardware, go on to the C library unchanged.
   Used with the device stand-ins of stubs/ joined to a pseudo-terminal by socat. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <sys/ioctl.h>
#include <unistd.h>

static int lines = TIOCM_DTR | TIOCM_RTS | TIOCM_CTS | TIOCM_DSR | TIOCM_CD;

int ioctl(int fd, unsigned long request, ...)
{
    static int (*real_ioctl)(int, unsigned long, ...);
    va_list ap;
    void *arg;
    int rc, err;

    va_start(ap, request);
    arg = va_arg(ap, void *);
    va_end(ap);
    if (!real_ioctl)
        real_ioctl = (int (*)(int, unsigned long, ...))dlsym(RTLD_NEXT, "ioctl");
    rc = real_ioctl(fd, request, arg);
    err = errno;
    if (rc == 0 || !(err == ENOTTY || err == EINVAL) || !isatty(fd)) {
        errno = err;
        return rc;
    }
    switch (request) {
    case TIOCMGET: *(int *)arg = lines; return 0;
    case TIOCMSET: lines = *(int *)arg; return 0;
    case TIOCMBIS: lines |= *(int *)arg; return 0;
    case TIOCMBIC: lines &= ~*(int *)arg; return 0;
    }
    errno = err;
    return rc;
}
