/* Mono 6.8 lit et pose les lignes modem (TIOCMGET/TIOCMSET) à l'ouverture d'un port série et
 * refuse le port si le noyau répond ENOTTY, ce que fait un pty. Chargé par LD_PRELOAD pour les
 * tests (tests/run.sh), ce shim fait d'un pty un câble sans lignes modem : lecture = toutes
 * basses, pose = sans effet. Rien d'autre ne change : la paire de pty de socat sert de câble. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <sys/ioctl.h>

int ioctl(int fd, unsigned long requete, ...)
{
    static int (*vrai)(int, unsigned long, void *);
    va_list args;
    void *arg;
    int r;
    va_start(args, requete);
    arg = va_arg(args, void *);
    va_end(args);
    if (!vrai) vrai = (int (*)(int, unsigned long, void *))dlsym(RTLD_NEXT, "ioctl");
    r = vrai(fd, requete, arg);
    if (r == -1 && errno == ENOTTY && (requete == TIOCMGET || requete == TIOCMSET || requete == TIOCMBIS || requete == TIOCMBIC)) {
        if (requete == TIOCMGET) *(int *)arg = 0;
        r = 0;
    }
    return r;
}
