/* Stand-in for a serial port driver's modem lines and line settings: loaded with LD_PRELOAD into
   Mono, it lets SerialPort open a pseudo-terminal. A pty has no modem lines, so the kernel answers
   the modem-line ioctls with ENOTTY; this turns exactly those four into success and passes every
   other ioctl through unchanged. A pty also drops parity and character size from its settings
   (always 8 bits, no parity), which glibc's tcsetattr then reports as EINVAL, so Mono refuses the
   port ("Invalid argument"): for a pty, this keeps what was set, as a serial driver does, per
   device, reports it back and lets tcsetattr succeed.
   Build: gcc -shared -fPIC -o ttyshim.so ttyshim.c -ldl */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stddef.h>
#include <stdarg.h>
#include <sys/ioctl.h>
#include <sys/stat.h>
#include <sys/sysmacros.h>
#include <termios.h>

#define LINE (CSIZE | CSTOPB | PARENB | PARODD | CMSPAR)
static struct { dev_t dev; tcflag_t cflag; } kept[64];

int ioctl(int fd, unsigned long request, ...)
{
    static int (*real_ioctl)(int, unsigned long, ...);
    va_list ap;
    va_start(ap, request);
    void *arg = va_arg(ap, void *);
    va_end(ap);
    if (!real_ioctl) real_ioctl = (int (*)(int, unsigned long, ...))dlsym(RTLD_NEXT, "ioctl");
    int rc = real_ioctl(fd, request, arg);
    if (rc == -1 && errno == ENOTTY && (request == TIOCMBIS || request == TIOCMBIC || request == TIOCMGET || request == TIOCMSET)) {
        if (request == TIOCMGET) *(int *)arg = 0;
        return 0;
    }
    return rc;
}

/* The kept slot of the pty fd is open on (a new one when create is set), or NULL for other files. */
static tcflag_t *slot(int fd, int create)
{
    struct stat st;
    if (fstat(fd, &st) != 0 || !S_ISCHR(st.st_mode) || major(st.st_rdev) < 136 || major(st.st_rdev) > 143) return NULL;
    for (int i = 0; i < 64; i++) {
        if (kept[i].dev == st.st_rdev) return &kept[i].cflag;
        if (kept[i].dev == 0 && create) { kept[i].dev = st.st_rdev; return &kept[i].cflag; }
    }
    return NULL;
}

int tcgetattr(int fd, struct termios *t)
{
    static int (*real_get)(int, struct termios *);
    if (!real_get) real_get = (int (*)(int, struct termios *))dlsym(RTLD_NEXT, "tcgetattr");
    int rc = real_get(fd, t);
    tcflag_t *k = rc == 0 ? slot(fd, 0) : NULL;
    if (k) t->c_cflag = (t->c_cflag & ~LINE) | *k;
    return rc;
}

int tcsetattr(int fd, int when, const struct termios *t)
{
    static int (*real_set)(int, int, const struct termios *);
    if (!real_set) real_set = (int (*)(int, int, const struct termios *))dlsym(RTLD_NEXT, "tcsetattr");
    int rc = real_set(fd, when, t);
    tcflag_t *k = rc == 0 || errno == EINVAL ? slot(fd, 1) : NULL;
    if (!k) return rc;
    *k = t->c_cflag & LINE;
    return 0;
}
