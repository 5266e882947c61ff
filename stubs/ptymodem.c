/*
 * Stand-in for a real serial port's modem lines, preloaded into mono (LD_PRELOAD).
 * Mono's SerialPort.Open sets RTS and DTR through TIOCMGET/TIOCMSET, which a pseudo-terminal
 * refuses with ENOTTY. On a pseudo-terminal this answers TIOCMGET, TIOCMSET, TIOCMBIS and
 * TIOCMBIC with success, keeping the lines' bits; every other call goes to the real ioctl.
 */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <stdarg.h>
#include <stddef.h>
#include <sys/ioctl.h>
#include <sys/stat.h>
#include <sys/sysmacros.h>

static int modem_lines;

static int is_pty(int fd)
{
    struct stat st;
    return fstat(fd, &st) == 0 && S_ISCHR(st.st_mode)
           && major(st.st_rdev) >= 136 && major(st.st_rdev) <= 143;
}

int ioctl(int fd, unsigned long request, ...)
{
    static int (*real_ioctl)(int, unsigned long, ...);
    va_list ap;
    void *arg;

    va_start(ap, request);
    arg = va_arg(ap, void *);
    va_end(ap);
    if ((request == TIOCMGET || request == TIOCMSET || request == TIOCMBIS
         || request == TIOCMBIC) && is_pty(fd)) {
        int *bits = arg;
        if (request == TIOCMGET)
            *bits = modem_lines;
        else if (request == TIOCMSET)
            modem_lines = *bits;
        else if (request == TIOCMBIS)
            modem_lines |= *bits;
        else
            modem_lines &= ~*bits;
        return 0;
    }
    if (real_ioctl == NULL)
        real_ioctl = (int (*)(int, unsigned long, ...))dlsym(RTLD_NEXT, "ioctl");
    return real_ioctl(fd, request, arg);
}
