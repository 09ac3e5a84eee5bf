/* Stand-in for user32.dll's GetLastInputInfo, which Mono on Linux lacks (see README). It reports
   the last keyboard or mouse input at the moment the process started, that is none since, so
   only the program's own activity (badge scans) drives its inactivity timeout. dwTime is on the
   clock of Mono's Environment.TickCount (CLOCK_MONOTONIC, in ms). */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <time.h>
#include <unistd.h>

typedef struct { unsigned int cbSize; unsigned int dwTime; } LASTINPUTINFO;

/* The process start in ms since boot: field 22 of /proc/self/stat, in clock ticks. */
static unsigned long long start_ms(void) {
    char buf[1024], *p;
    unsigned long long ticks = 0;
    size_t n = 0;
    int i;
    FILE *f = fopen("/proc/self/stat", "r");
    if (f) { n = fread(buf, 1, sizeof buf - 1, f); fclose(f); }
    buf[n] = 0;
    p = strrchr(buf, ')');
    for (i = 2; p && i < 22; i++) p = strchr(p + 1, ' ');
    if (p) ticks = strtoull(p + 1, NULL, 10);
    return ticks * 1000 / sysconf(_SC_CLK_TCK);
}

int GetLastInputInfo(LASTINPUTINFO *p) {
    struct timespec now;
    unsigned long long n, s;
    if (!p || p->cbSize != sizeof *p) return 0;
    clock_gettime(CLOCK_MONOTONIC, &now);
    n = now.tv_sec * 1000ULL + now.tv_nsec / 1000000;
    s = start_ms();
    p->dwTime = (unsigned int)(s < n ? s : n);
    return 1;
}
