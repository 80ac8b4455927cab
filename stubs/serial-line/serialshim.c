/* Stand-in for a serial port's modem lines (stubs/serial-line): loaded with LD_PRELOAD into a Mono
 * process so that System.IO.Ports.SerialPort can open a pseudo-terminal as if it were an RS-232 port.
 * Mono sets and reads DTR/RTS/CTS/DSR with TIOCM* ioctls, which a pty refuses (ENOTTY/EINVAL).
 * Where the real call fails on a pty, the lines are kept here per descriptor: DTR and RTS as the
 * program sets them, CTS, DSR and CD always up (the instrument is connected and ready). */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <sys/ioctl.h>
#include <termios.h>

#define MAXFD 1024
static int lines[MAXFD];

static int is_pty(int fd)
{
    int n;
    return ioctl(fd, TIOCGPTN, &n) == 0 || (ioctl(fd, TIOCGWINSZ, &(struct winsize){0}) == 0);
}

int ioctl(int fd, unsigned long req, ...)
{
    static int (*real)(int, unsigned long, void *);
    va_list ap;
    void *arg;
    int rc, *bits;
    va_start(ap, req);
    arg = va_arg(ap, void *);
    va_end(ap);
    if (!real)
        real = (int (*)(int, unsigned long, void *))dlsym(RTLD_NEXT, "ioctl");
    rc = real(fd, req, arg);
    if (rc == 0 || (errno != ENOTTY && errno != EINVAL) || fd < 0 || fd >= MAXFD)
        return rc;
    if (req != TIOCMGET && req != TIOCMSET && req != TIOCMBIS && req != TIOCMBIC)
        return rc;
    if (!is_pty(fd))
        return rc;
    bits = (int *)arg;
    switch (req) {
    case TIOCMGET: *bits = lines[fd] | TIOCM_CTS | TIOCM_DSR | TIOCM_CD; break;
    case TIOCMSET: lines[fd] = *bits & (TIOCM_DTR | TIOCM_RTS); break;
    case TIOCMBIS: lines[fd] |= *bits & (TIOCM_DTR | TIOCM_RTS); break;
    case TIOCMBIC: lines[fd] &= ~*bits; break;
    }
    errno = 0;
    return 0;
}
