/* Test helper, not part of the product: loaded with LD_PRELOAD into the program, for runs
 * against the reader stand-in's pseudo-terminal only. A pseudo-terminal has no modem lines, so
 * the ioctls that read and set them (RTS, DTR) fail with ENOTTY, and Mono's SerialPort.Open
 * fails with "Inappropriate ioctl for device". Here those calls succeed on such a device, reading
 * no line set; every other call goes on unchanged.
 *
 *   gcc -shared -fPIC -o ptyfix.so ptyfix.c -ldl
 */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <sys/ioctl.h>

int ioctl(int fd, unsigned long request, ...)
{
    static int (*real)(int, unsigned long, ...);
    va_list ap;
    void *arg;
    int rc;

    va_start(ap, request);
    arg = va_arg(ap, void *);
    va_end(ap);
    if (!real)
        real = (int (*)(int, unsigned long, ...))dlsym(RTLD_NEXT, "ioctl");
    rc = real(fd, request, arg);
    if (rc == -1 && errno == ENOTTY &&
        (request == TIOCMGET || request == TIOCMSET || request == TIOCMBIS || request == TIOCMBIC)) {
        if (request == TIOCMGET)
            *(int *)arg = 0;
        return 0;
    }
    return rc;
}
