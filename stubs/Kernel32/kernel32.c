/* Stand-in for the Windows kernel32 timer calls that the project's loggers make through
   [DllImport("Kernel32.dll")] (QueryPerformanceCounter/QueryPerformanceFrequency), on clock_gettime.
   Mono maps kernel32.dll to itself, which lacks them; Kernel32.targets builds this file into
   libKernel32.so and maps the loggers' Kernel32.dll to it. */
#include <time.h>

int QueryPerformanceFrequency(long long *prmFrequency)
{
    *prmFrequency = 1000000000LL;
    return 1;
}

int QueryPerformanceCounter(long long *prmCount)
{
    struct timespec t;
    if (clock_gettime(CLOCK_MONOTONIC, &t) != 0)
        return 0;
    *prmCount = (long long)t.tv_sec * 1000000000LL + t.tv_nsec;
    return 1;
}
