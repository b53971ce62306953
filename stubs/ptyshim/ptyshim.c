/* Stand-in glue for the serial line (the line itself is a pseudo-terminal pair made by socat):
 * preloaded into Mono (LD_PRELOAD) so that System.IO.Ports.SerialPort can use a pseudo-terminal.
 * Linux ptys refuse the modem-line ioctls with ENOTTY, which Mono turns into an IOException;
 * they are answered 0 here. glibc's tcsetattr refuses parity on a pty with EINVAL; it is issued
 * here as the plain TCSETS ioctl, which the pty accepts.
 * Build: gcc -shared -fPIC -o ptyshim.so ptyshim.c -ldl */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <sys/ioctl.h>
#include <termios.h>

int ioctl(int fd, unsigned long request, ...)
{
    static int (*real_ioctl)(int, unsigned long, ...);
    va_list ap;
    void *arg;
    int rc;

    if (!real_ioctl)
        real_ioctl = (int (*)(int, unsigned long, ...))dlsym(RTLD_NEXT, "ioctl");
    va_start(ap, request);
    arg = va_arg(ap, void *);
    va_end(ap);
    rc = real_ioctl(fd, request, arg);
    if (rc == -1 && errno == ENOTTY &&
        (request == TIOCMGET || request == TIOCMSET || request == TIOCMBIS || request == TIOCMBIC)) {
        if (request == TIOCMGET)
            *(int *)arg = 0;
        return 0;
    }
    return rc;
}

int tcsetattr(int fd, int optional_actions, const struct termios *termios_p)
{
    unsigned long request = optional_actions == TCSADRAIN ? TCSETSW
                          : optional_actions == TCSAFLUSH ? TCSETSF : TCSETS;
    return ioctl(fd, request, termios_p);
}
