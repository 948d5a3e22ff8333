/* Stand-in for the Windows DLL kernel32, built as libkernel32.so for Mono: only Sleep, which VWSDll declares. */
#include <errno.h>
#include <time.h>

void Sleep(int milliseconds)
{
    struct timespec rest = { milliseconds / 1000, (milliseconds % 1000) * 1000000L };

    /* Mono's signals interrupt the sleep: sleep on for what is left, as Windows does. */
    while (nanosleep(&rest, &rest) == -1 && errno == EINTR)
        ;
}
