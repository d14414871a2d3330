/* Stand-in for the Windows shell32.dll on Linux (Mono probes libshell32.so beside the exe).
 * Only what a running job reaches:
 * - SHGetSpecialFolderPathW answers the Windows folder (CSIDL_WINDOWS, 36) from the WINDIR
 *   environment variable and the system folder (CSIDL_SYSTEM, 37) as System32 beneath it, as
 *   Windows lays them out; any other folder, or no WINDIR, fails as an unknown folder does.
 * - ExtractIconExW finds no icon resources (files here carry none) and extracts nothing. */
#include <stdio.h>
#include <stdlib.h>
#include <stdint.h>

#define MAX_PATH 260

int SHGetSpecialFolderPathW(void *hwnd, uint16_t *path, int csidl, int create)
{
    const char *windir = getenv("WINDIR");
    char buf[MAX_PATH];
    int n, i;
    (void)hwnd; (void)create;
    if (windir == NULL || *windir == '\0')
        return 0;
    switch (csidl & 0xff) {
    case 36: n = snprintf(buf, MAX_PATH, "%s", windir); break;
    case 37: n = snprintf(buf, MAX_PATH, "%s/System32", windir); break;
    default: return 0;
    }
    if (n < 0 || n >= MAX_PATH)
        return 0;
    /* The environment's bytes become UTF-16 code units one by one: exact for ASCII paths. */
    for (i = 0; i <= n; i++)
        path[i] = (unsigned char)buf[i];
    return 1;
}

unsigned int ExtractIconExW(const uint16_t *file, int index, void **large, void **small,
                            unsigned int count)
{
    (void)file; (void)index; (void)count;
    if (large != NULL)
        *large = NULL;
    if (small != NULL)
        *small = NULL;
    return 0;
}
