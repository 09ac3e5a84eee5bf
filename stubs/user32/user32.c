/* Stand-in for user32.dll's GetLastInputInfo, which Mono on Linux lacks (see README). It reports
   the last keyboard or mouse input of the program's X display ($DISPLAY): now less the X server's
   idle time from the MIT-SCREEN-SAVER extension (libXss), which any key, pointer or XTEST input
   resets. dwTime is on the clock of Mono's Environment.TickCount (CLOCK_MONOTONIC, in ms).
   Build: gcc -shared -fPIC -O2 -o libuser32.so user32.c -lXss -lX11 */
#include <pthread.h>
#include <time.h>
#include <X11/Xlib.h>
#include <X11/extensions/scrnsaver.h>

typedef struct { unsigned int cbSize; unsigned int dwTime; } LASTINPUTINFO;

/* The connection stays open for the life of the process: Xvfb resets itself, and with it the
   idle time, whenever its last client leaves. */
static Display *d;
static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;

int GetLastInputInfo(LASTINPUTINFO *p) {
    struct timespec now;
    XScreenSaverInfo info;
    int event, error, ok = 0;
    if (!p || p->cbSize != sizeof *p) return 0;
    pthread_mutex_lock(&lock);
    if ((d || (d = XOpenDisplay(NULL))) && XScreenSaverQueryExtension(d, &event, &error) && XScreenSaverQueryInfo(d, DefaultRootWindow(d), &info)) {
        clock_gettime(CLOCK_MONOTONIC, &now);
        p->dwTime = (unsigned int)(now.tv_sec * 1000ULL + now.tv_nsec / 1000000 - info.idle);
        ok = 1;
    }
    pthread_mutex_unlock(&lock);
    return ok;
}
