/* Stand-in for the one kernel32 function PritaLix calls off Windows: Sleep.
 * Built by src/PritaLix.vbproj with gcc into libkernel32.so beside the program, where Mono's
 * DllImport of "kernel32" finds it. */
#include <stdint.h>
#include <time.h>

void Sleep(int64_t milliseconds)
{
    struct timespec ts;
    ts.tv_sec = milliseconds / 1000;
    ts.tv_nsec = (milliseconds % 1000) * 1000000L;
    nanosleep(&ts, NULL);
}
