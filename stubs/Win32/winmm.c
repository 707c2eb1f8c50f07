/*
 * Stand-in for the winmm.dll entry point timeGetTime, built as libwinmm.so (Mono finds it for
 * "winmm.dll"). It returns the milliseconds of the monotonic clock (time since the system
 * started) as an unsigned 32-bit number, so like the Windows function it wraps around after
 * about 49.7 days.
 */
#include <time.h>

unsigned int timeGetTime(void)
{
    struct timespec ts;
    clock_gettime(CLOCK_MONOTONIC, &ts);
    return (unsigned int)((unsigned long long)ts.tv_sec * 1000u + (unsigned long long)ts.tv_nsec / 1000000u);
}
