/* Stand-in for the scanner's serial line: loaded with LD_PRELOAD, it answers the modem-control ioctls
   (TIOCMGET, TIOCMBIS, TIOCMBIC, TIOCMSET) that a pseudo-terminal refuses, so that Mono's SerialPort
   opens one end of a socat pair whose other end plays the scanner. Every other ioctl goes through. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <sys/ioctl.h>
#include <unistd.h>

static int sinais = TIOCM_DTR | TIOCM_RTS | TIOCM_CTS | TIOCM_DSR | TIOCM_CD;

int ioctl(int fd, unsigned long pedido, ...)
{
    static int (*original)(int, unsigned long, ...);
    va_list lista;
    va_start(lista, pedido);
    int *valor = va_arg(lista, int *);
    va_end(lista);
    if (!original)
        original = dlsym(RTLD_NEXT, "ioctl");
    int resultado = original(fd, pedido, valor);
    int erro = errno;
    if (resultado == -1 && isatty(fd)) {
        switch (pedido) {
        case TIOCMGET: *valor = sinais; return 0;
        case TIOCMBIS: sinais |= *valor; return 0;
        case TIOCMBIC: sinais &= ~*valor; return 0;
        case TIOCMSET: sinais = *valor; return 0;
        }
    }
    errno = erro;
    return resultado;
}
