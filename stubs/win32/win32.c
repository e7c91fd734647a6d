/* Stand-in for the Windows DLLs the plug-ins call (user32, kernel32, wininet, ...).
 * Built into bin/lib<dll>.so; each function does the X11 or Linux equivalent, or returns what
 * Windows returns on failure. A window handle (HWND) here is an X11 window id, as Mono's
 * Control.Handle is. Window ids fit in 32 bits, so handles are taken as unsigned int whether the
 * caller passes an int or an IntPtr. Nothing here ends the session or acts on the machine. */
#include <X11/Xlib.h>
#include <X11/Xutil.h>
#include <dirent.h>
#include <ifaddrs.h>
#include <net/if.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

typedef unsigned int HWND;

static Display *display(void)
{
    static Display *d;
    if (!d) d = XOpenDisplay(NULL);
    return d;
}

/* Errors on a window that is gone are answered like Windows' failures, not by ending the process. */
static int x_error;
static int trap(Display *d, XErrorEvent *e) { (void)d; (void)e; x_error = 1; return 0; }
static int (*untrapped)(Display *, XErrorEvent *);
static void begin(void) { x_error = 0; untrapped = XSetErrorHandler(trap); }
static int end(Display *d) { XSync(d, False); XSetErrorHandler(untrapped); return !x_error; }

/* ---------------- user32 ---------------- */

static Window parent_of(Display *d, Window w)
{
    Window root, parent, *children = NULL;
    unsigned int n;
    if (!XQueryTree(d, w, &root, &parent, &children, &n)) return 0;
    if (children) XFree(children);
    return parent == root ? 0 : parent;
}

unsigned long SetParent(HWND child, HWND parent)
{
    Display *d = display();
    if (!d) return 0;
    begin();
    Window old = parent_of(d, child);
    XReparentWindow(d, child, parent ? parent : DefaultRootWindow(d), 0, 0);
    XMapWindow(d, child);
    return end(d) ? old : 0;
}

/* ---------------- kernel32 ---------------- */

typedef struct {
    unsigned char ACLineStatus, BatteryFlag, BatteryLifePercent, Reserved1;
    int BatteryLifeTime, BatteryFullLifeTime;
} SYSTEM_POWER_STATUS;

static int read_line(const char *dir, const char *name, const char *file, char *buf, int size)
{
    char path[1024];
    snprintf(path, sizeof path, "%s/%s/%s", dir, name, file);
    FILE *f = fopen(path, "r");
    if (!f) return 0;
    int ok = fgets(buf, size, f) != NULL;
    fclose(f);
    buf[strcspn(buf, "\n")] = 0;
    return ok;
}

/* From Linux's power-supply class; WIN32_POWER_SUPPLY names another folder of the same layout. */
int GetSystemPowerStatus(SYSTEM_POWER_STATUS *sps)
{
    const char *dir = getenv("WIN32_POWER_SUPPLY");
    if (!dir) dir = "/sys/class/power_supply";
    sps->ACLineStatus = 255;
    sps->BatteryFlag = 128;
    sps->BatteryLifePercent = 255;
    sps->Reserved1 = 0;
    sps->BatteryLifeTime = sps->BatteryFullLifeTime = -1;
    DIR *d = opendir(dir);
    if (!d) return 1;
    struct dirent *e;
    char type[64], value[64];
    while ((e = readdir(d))) {
        if (e->d_name[0] == '.' || !read_line(dir, e->d_name, "type", type, sizeof type)) continue;
        if (!strcmp(type, "Mains") && read_line(dir, e->d_name, "online", value, sizeof value))
            sps->ACLineStatus = atoi(value) ? 1 : 0;
        else if (!strcmp(type, "Battery") && read_line(dir, e->d_name, "capacity", value, sizeof value)) {
            int percent = atoi(value);
            sps->BatteryLifePercent = (unsigned char)percent;
            sps->BatteryFlag = percent > 66 ? 1 : percent < 5 ? 4 : percent < 33 ? 2 : 0;
            if (read_line(dir, e->d_name, "status", value, sizeof value) && !strcmp(value, "Charging"))
                sps->BatteryFlag |= 8;
        }
    }
    closedir(d);
    return 1;
}

/* ---------------- wininet ---------------- */

/* Connected when a network interface other than loopback is up. */
int InternetGetConnectedState(int *flags, int reserved)
{
    (void)reserved;
    struct ifaddrs *list, *a;
    int connected = 0;
    if (flags) *flags = 0;
    if (getifaddrs(&list)) return 0;
    for (a = list; a; a = a->ifa_next)
        if ((a->ifa_flags & IFF_UP) && (a->ifa_flags & IFF_RUNNING) && !(a->ifa_flags & IFF_LOOPBACK)) connected = 1;
    freeifaddrs(list);
    if (connected && flags) *flags = 2; /* INTERNET_CONNECTION_LAN */
    return connected;
}
