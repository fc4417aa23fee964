/* Stand-in for Windows' kernel32.dll, built as libkernel32.dll.so so that .NET finds it for the
   SetLocalTime that src/mainModule.vb declares. It sets no clock: it writes the SYSTEMTIME that it
   was asked to set, all eight fields, as one line on standard error and returns TRUE, or, like
   Windows, refuses a year before 1601 with FALSE and EINVAL. */
#include <errno.h>
#include <stdio.h>

typedef struct {
    short year, month, dayOfWeek, day, hour, minute, second, milliseconds;
} SYSTEMTIME;

int SetLocalTime(const SYSTEMTIME *time)
{
    if (time->year < 1601) {
        errno = EINVAL;
        return 0;
    }
    fprintf(stderr, "SetLocalTime %04d-%02d-%02d %02d:%02d:%02d.%03d day %d\n", time->year, time->month,
            time->day, time->hour, time->minute, time->second, time->milliseconds, time->dayOfWeek);
    return 1;
}
