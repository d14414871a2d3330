/* Stand-in for the Windows shell32.dll on Linux (Mono probes libshell32.so beside the exe).
 * Only what a running job reaches: SHGetSpecialFolderPath answers the Windows folder
 * (CSIDL_WINDOWS, 36) from the WINDIR environment variable, and the system folder
 * (CSIDL_SYSTEM, 37) as System32 beneath it, as Windows lays them out. Any other folder,
 * or no WINDIR, fails as the real call does for an unknown folder. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <stdint.h>

#define MAX_PATH 260

static int folder_path(int csidl, char *out)
{
    const char *windir = getenv("WINDIR");
    if (windir == NULL || *windir == '\0')
        return 0;
    switch (csidl & 0xff) {
    case 36: return snprintf(out, MAX_PATH, "%s", windir) < MAX_PATH;
    case 37: return snprintf(out, MAX_PATH, "%s/System32", windir) < MAX_PATH;
    default: return 0;
    }
}

int SHGetSpecialFolderPathA(void *hwnd, char *path, int csidl, int create)
{
    (void)hwnd; (void)create;
    return folder_path(csidl, path);
}

/* UTF-16 variant: the path is ASCII/UTF-8 from the environment; bytes above 0x7f are copied
 * as single code units, which keeps ASCII paths exact. */
int SHGetSpecialFolderPathW(void *hwnd, uint16_t *path, int csidl, int create)
{
    char buf[MAX_PATH];
    size_t i;
    (void)hwnd; (void)create;
    if (!folder_path(csidl, buf))
        return 0;
    for (i = 0; buf[i] != '\0'; i++)
        path[i] = (unsigned char)buf[i];
    path[i] = 0;
    return 1;
}
