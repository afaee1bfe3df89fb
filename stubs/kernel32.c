/* Stand-in for Windows' kernel32.dll under Mono: only Sleep, which FileDownloader declares
   (Declare Sub Sleep Lib "kernel32"). Built into libkernel32.so beside the program. */
#include <unistd.h>

void Sleep(unsigned int milliseconds)
{
    usleep(milliseconds * 1000);
}
