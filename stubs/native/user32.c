/* Stand-in for the Windows user32.dll on Linux (Mono probes libuser32.so beside the exe).
 * Only what a running job reaches: a broadcast SendMessageTimeoutW (the settings screen's
 * WM_SETTINGCHANGE after it changes the screen saver) has no Windows windows to reach here,
 * so it returns success with a zero result, as Windows does once every window has answered.
 * MonitorFromPoint and GetMonitorInfoW (MonitorInfo, for the overlay form that covers the monitor
 * under the mouse): the one monitor is the default screen of the X display ($DISPLAY), read
 * through libX11 (loaded at run time); it is the primary one, with no taskbar taking from its
 * work area. Without a display there is no monitor.
 * EnumDisplayMonitors (ScreenSnapshot, with no device context and no clip): that one monitor.
 * GetDesktopWindow and GetShellWindow (read once when Window2 is first used, as when a second
 * start hands its arguments to the running one): the X root window, and no shell window.
 * SetForegroundWindow, FlashWindow, IsIconic and IsWindowVisible (the running program's main
 * window when a second start hands its arguments over): no window manager of Windows is here, so
 * they answer as for a window that is already shown and active. */
#include <stdint.h>
#include <stddef.h>
#include <dlfcn.h>

intptr_t SendMessageTimeoutW(void *hwnd, unsigned int msg, uintptr_t wparam, intptr_t lparam,
                             unsigned int flags, unsigned int timeout, uintptr_t *result)
{
    (void)hwnd; (void)msg; (void)wparam; (void)lparam; (void)flags; (void)timeout;
    if (result != 0)
        *result = 0;
    return 1;
}

typedef struct { int32_t x, y; } POINT;
typedef struct { int32_t left, top, right, bottom; } RECT;
typedef struct { uint32_t cbSize; RECT rcMonitor; RECT rcWork; uint32_t dwFlags; } MONITORINFO;

#define MONITOR_DEFAULTTONULL 0
#define MONITORINFOF_PRIMARY 1
/* The handle of the one monitor; any value other than zero would do. */
#define THE_MONITOR ((void *)1)

/* A function of libX11, loaded on first use; NULL when there is no libX11. */
static void *x11_symbol(const char *name)
{
    static void *x11;
    if (x11 == NULL)
        x11 = dlopen("libX11.so.6", RTLD_LAZY);
    return x11 == NULL ? NULL : dlsym(x11, name);
}

/* Size of the default screen of the X display; 0 when there is no display. */
static int screen_size(int *width, int *height)
{
    void *(*open_display)(const char *) = (void *(*)(const char *))x11_symbol("XOpenDisplay");
    int (*default_screen)(void *) = (int (*)(void *))x11_symbol("XDefaultScreen");
    int (*display_width)(void *, int) = (int (*)(void *, int))x11_symbol("XDisplayWidth");
    int (*display_height)(void *, int) = (int (*)(void *, int))x11_symbol("XDisplayHeight");
    int (*close_display)(void *) = (int (*)(void *))x11_symbol("XCloseDisplay");
    void *display;
    int screen;

    if (!open_display || !default_screen || !display_width || !display_height || !close_display)
        return 0;
    display = open_display(NULL);
    if (display == NULL)
        return 0;
    screen = default_screen(display);
    *width = display_width(display, screen);
    *height = display_height(display, screen);
    close_display(display);
    return 1;
}

void *MonitorFromPoint(POINT pt, uint32_t flags)
{
    int width, height;
    if (!screen_size(&width, &height))
        return NULL;
    if (pt.x >= 0 && pt.y >= 0 && pt.x < width && pt.y < height)
        return THE_MONITOR;
    /* Outside the screen: the primary and the nearest monitor are both the one there is. */
    return flags == MONITOR_DEFAULTTONULL ? NULL : THE_MONITOR;
}

int GetMonitorInfoW(void *monitor, MONITORINFO *info)
{
    int width, height;
    if (monitor != THE_MONITOR || info == NULL || info->cbSize < sizeof(MONITORINFO))
        return 0;
    if (!screen_size(&width, &height))
        return 0;
    info->rcMonitor.left = 0;
    info->rcMonitor.top = 0;
    info->rcMonitor.right = width;
    info->rcMonitor.bottom = height;
    info->rcWork = info->rcMonitor;
    info->dwFlags = MONITORINFOF_PRIMARY;
    return 1;
}

typedef int (*MONITORENUMPROC)(void *monitor, void *hdc, RECT *rect, intptr_t data);

int EnumDisplayMonitors(void *hdc, const RECT *clip, MONITORENUMPROC callback, intptr_t data)
{
    RECT rect = { 0, 0, 0, 0 };
    (void)hdc; (void)clip;
    if (!screen_size(&rect.right, &rect.bottom))
        return 1;
    callback(THE_MONITOR, NULL, &rect, data);
    return 1;
}

/* The desktop window is the root window of the X display's default screen. */
void *GetDesktopWindow(void)
{
    void *(*open_display)(const char *) = (void *(*)(const char *))x11_symbol("XOpenDisplay");
    unsigned long (*default_root)(void *) = (unsigned long (*)(void *))x11_symbol("XDefaultRootWindow");
    int (*close_display)(void *) = (int (*)(void *))x11_symbol("XCloseDisplay");
    void *display;
    unsigned long root;

    if (!open_display || !default_root || !close_display)
        return NULL;
    display = open_display(NULL);
    if (display == NULL)
        return NULL;
    root = default_root(display);
    close_display(display);
    return (void *)root;
}

/* No shell (Explorer) runs here: no shell window, as Windows answers when no shell runs. */
void *GetShellWindow(void)
{
    return NULL;
}

/* The main window is shown and active already: it is the foreground window, and was active before
 * a flash; it is neither minimized nor hidden. */
int SetForegroundWindow(void *hwnd)
{
    (void)hwnd;
    return 1;
}

int FlashWindow(void *hwnd, int invert)
{
    (void)hwnd; (void)invert;
    return 1;
}

int IsIconic(void *hwnd)
{
    (void)hwnd;
    return 0;
}

int IsWindowVisible(void *hwnd)
{
    (void)hwnd;
    return 1;
}
