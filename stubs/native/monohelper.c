/* Stands in for what Mono cannot do here: modem-line ioctls on a pty (the locker's serial line) and user32's RegisterWindowMessage. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <string.h>
#include <strings.h>
#include <sys/ioctl.h>

/* LD_PRELOAD: a pty has no DTR/RTS lines; let SerialPort's modem-line ioctls succeed on it. */
int ioctl(int fd, unsigned long request, ...)
{
    static int (*real)(int, unsigned long, void *);
    va_list ap;
    void *arg;
    int ret;
    va_start(ap, request);
    arg = va_arg(ap, void *);
    va_end(ap);
    if (!real)
        real = (int (*)(int, unsigned long, void *))dlsym(RTLD_NEXT, "ioctl");
    ret = real(fd, request, arg);
    if (ret == -1 && errno == ENOTTY && (request == TIOCMGET || request == TIOCMSET || request == TIOCMBIS || request == TIOCMBIC)) {
        if (request == TIOCMGET)
            *(int *)arg = 0;
        return 0;
    }
    return ret;
}

/* user32 RegisterWindowMessage: the same id in 0xC000..0xFFFF for the same name (case-insensitive), a new one for a new name. */
unsigned int RegisterWindowMessage(const char *name)
{
    static char names[0x4000][64];
    static unsigned int count;
    unsigned int i;
    for (i = 0; i < count; i++)
        if (strcasecmp(names[i], name) == 0)
            return 0xC000 + i;
    if (count == 0x4000 || strlen(name) >= sizeof names[0])
        return 0;
    strcpy(names[count], name);
    return 0xC000 + count++;
}
