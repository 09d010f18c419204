/* Stands in for the modem-line and parity support of a real USB serial port (FTDI / CDC-ACM
 * driver) when Mono's SerialPort opens one end of a socat pseudo-terminal pair.
 * A pty answers the modem-line ioctls (TIOCMGET, TIOCMSET, TIOCMBIS, TIOCMBIC) with ENOTTY,
 * which Mono's SerialPort does not tolerate, and it drops PARENB, so glibc's tcsetattr reports
 * EINVAL on an even-parity port. On a terminal this library makes those calls succeed.
 * Build: cc -shared -fPIC -O2 -o libptyshim.so ptyshim.c -ldl   (Debian: gcc, libc6-dev)
 * Use:   LD_PRELOAD=/path/libptyshim.so mono DockingE2.exe */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <sys/ioctl.h>
#include <termios.h>
#include <unistd.h>

static int modem_bits = TIOCM_DTR | TIOCM_RTS | TIOCM_CTS | TIOCM_DSR | TIOCM_CD;

int ioctl(int fd, unsigned long req, ...)
{
    static int (*real_ioctl)(int, unsigned long, ...);
    va_list ap;
    void *arg;
    int r;
    va_start(ap, req);
    arg = va_arg(ap, void *);
    va_end(ap);
    if (!real_ioctl)
        real_ioctl = (int (*)(int, unsigned long, ...))dlsym(RTLD_NEXT, "ioctl");
    r = real_ioctl(fd, req, arg);
    if (r == -1 && (errno == ENOTTY || errno == EINVAL) && isatty(fd)) {
        switch (req) {
        case TIOCMGET: if (arg) *(int *)arg = modem_bits; errno = 0; return 0;
        case TIOCMSET: if (arg) modem_bits = *(int *)arg; errno = 0; return 0;
        case TIOCMBIS: if (arg) modem_bits |= *(int *)arg; errno = 0; return 0;
        case TIOCMBIC: if (arg) modem_bits &= ~*(int *)arg; errno = 0; return 0;
        }
    }
    return r;
}

int tcsetattr(int fd, int act, const struct termios *t)
{
    static int (*real_tcsetattr)(int, int, const struct termios *);
    int r;
    if (!real_tcsetattr)
        real_tcsetattr = (int (*)(int, int, const struct termios *))dlsym(RTLD_NEXT, "tcsetattr");
    r = real_tcsetattr(fd, act, t);
    if (r == -1 && errno == EINVAL && isatty(fd)) {
        errno = 0;
        return 0;
    }
    return r;
}
