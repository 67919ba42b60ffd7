/*
 * Stand-in for coredll.dll's SetSystemTime, which sets the device clock. It never sets this machine's
 * clock: it appends the UTC time it was asked to set, "YYYY-MM-DD HH:MM:SS", to the file named by
 * $COREDLL_CLOCK_LOG (default coredll-clock.log in the current folder) and reports success.
 */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>

typedef struct { uint16_t year, month, day_of_week, day, hour, minute, second, ms; } SYSTEMTIME;

int SetSystemTime(const SYSTEMTIME *t)
{
    const char *name = getenv("COREDLL_CLOCK_LOG");
    FILE *f;
    if (!t || !(f = fopen(name && *name ? name : "coredll-clock.log", "a")))
        return 0;
    fprintf(f, "%04u-%02u-%02u %02u:%02u:%02u\n", t->year, t->month, t->day, t->hour, t->minute, t->second);
    fclose(f);
    return 1;
}
