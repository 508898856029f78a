/* Stand-in for the serial line under Mono (LD_PRELOAD library).
 * Mono's SerialPort sets and reads the modem lines (DTR/RTS, CTS/DSR/CD) with ioctl, which a
 * pseudo-terminal from socat refuses ("Inappropriate ioctl for device"). Where the real ioctl
 * fails that way, setting the lines succeeds and reading them reports CTS, DSR and CD, as a
 * cable to a device that is switched on would. Every other call goes to the real ioctl.
 * Build: gcc -shared -fPIC -o libserialline.so serial_ioctl.c -ldl
 * Use:   LD_PRELOAD=/path/libserialline.so mono Program.exe */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <sys/ioctl.h>

int ioctl(int fd, unsigned long request, ...)
{
    static int (*real_ioctl)(int, unsigned long, void *);
    va_list ap;
    void *arg;
    int result;

    va_start(ap, request);
    arg = va_arg(ap, void *);
    va_end(ap);
    if (!real_ioctl)
        real_ioctl = (int (*)(int, unsigned long, void *))dlsym(RTLD_NEXT, "ioctl");
    result = real_ioctl(fd, request, arg);
    if (result == -1 && (errno == ENOTTY || errno == EINVAL)) {
        switch (request) {
        case TIOCMBIS:
        case TIOCMBIC:
        case TIOCMSET:
            errno = 0;
            return 0;
        case TIOCMGET:
            if (arg)
                *(int *)arg = TIOCM_CTS | TIOCM_DSR | TIOCM_CAR;
            errno = 0;
            return 0;
        }
    }
    return result;
}

/* Output handed to a pty is already at the far end: a flush of the output queue (tcflush TCOFLUSH,
 * SerialPort.DiscardOutBuffer) would drop bytes the device has not read yet, which a real line would have
 * sent by then. It succeeds without dropping them. */
#include <termios.h>
int tcflush(int fd, int queue)
{
    static int (*real_tcflush)(int, int);
    if (queue == TCOFLUSH)
        return 0;
    if (!real_tcflush)
        real_tcflush = (int (*)(int, int))dlsym(RTLD_NEXT, "tcflush");
    return real_tcflush(fd, queue);
}
