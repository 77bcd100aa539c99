/* Pour le bouton poussoir sur un pty (socat) : Mono 6.8 lit et pose les lignes modem (DTR, RTS)
   à l'ouverture d'un port série ; un pty n'en a pas (ENOTTY) et l'ouverture échoue. Chargé par
   LD_PRELOAD dans le processus mono, ce fichier rend ces ioctl sans effet sur un pty (aucune
   ligne active), comme les versions plus récentes de Mono le font elles-mêmes. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <stdarg.h>
#include <unistd.h>
#include <sys/ioctl.h>

int ioctl(int fd, unsigned long req, ...)
{
  static int (*real)(int, unsigned long, ...) = 0;
  va_list ap;
  va_start(ap, req);
  void *arg = va_arg(ap, void *);
  va_end(ap);
  if (!real) real = (int (*)(int, unsigned long, ...))dlsym(RTLD_NEXT, "ioctl");
  int r = real(fd, req, arg);
  if (r == -1 && errno == ENOTTY && isatty(fd) &&
      (req == TIOCMGET || req == TIOCMSET || req == TIOCMBIS || req == TIOCMBIC)) {
    if (req == TIOCMGET) *(int *)arg = 0;
    return 0;
  }
  return r;
}
