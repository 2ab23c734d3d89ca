/* Stand-in for a serial line's modem lines (DTR, RTS, CTS ...), loaded with LD_PRELOAD.
 * A pseudo-terminal has no modem lines, so it refuses the ioctls with which Mono's SerialPort
 * reads and sets them, and Open throws "Inappropriate ioctl for device". Here those requests
 * succeed on a pty (TIOCMGET reports no lines); every other call goes to the real ioctl.
 * Build: gcc -shared -fPIC -o ttymodem.so ttymodem.c -ldl */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <stdarg.h>
#include <sys/ioctl.h>
#include <sys/stat.h>
#include <sys/sysmacros.h>

int ioctl(int fd, unsigned long request, ...)
{
    static int (*real_ioctl)(int, unsigned long, ...);
    va_list args;
    va_start(args, request);
    void *arg = va_arg(args, void *);
    va_end(args);
    if (!real_ioctl)
        real_ioctl = (int (*)(int, unsigned long, ...))dlsym(RTLD_NEXT, "ioctl");

    struct stat st;
    if ((request == TIOCMGET || request == TIOCMSET || request == TIOCMBIS || request == TIOCMBIC)
        && fstat(fd, &st) == 0 && S_ISCHR(st.st_mode) && major(st.st_rdev) >= 136 && major(st.st_rdev) <= 143) {
        if (request == TIOCMGET)
            *(int *)arg = 0;
        return 0;
    }
    return real_ioctl(fd, request, arg);
}
