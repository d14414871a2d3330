/* Stand-in for the Windows user32.dll on Linux (Mono probes libuser32.so beside the exe).
 * Only what a running job reaches: a broadcast SendMessageTimeoutW (the settings screen's
 * WM_SETTINGCHANGE after it changes the screen saver) has no Windows windows to reach here,
 * so it returns success with a zero result, as Windows does once every window has answered. */
#include <stdint.h>

intptr_t SendMessageTimeoutW(void *hwnd, unsigned int msg, uintptr_t wparam, intptr_t lparam,
                             unsigned int flags, unsigned int timeout, uintptr_t *result)
{
    (void)hwnd; (void)msg; (void)wparam; (void)lparam; (void)flags; (void)timeout;
    if (result != 0)
        *result = 0;
    return 1;
}
