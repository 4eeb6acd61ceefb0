/* Stand-in for Windows' user32.dll: AllowSetForegroundWindow only, which Program.Main calls before
   it hands its arguments to the running instance. X11 has no such rule, so it always allows. */
#include <stdint.h>

int32_t AllowSetForegroundWindow(int32_t process_id)
{
    (void)process_id;
    return 1;
}
