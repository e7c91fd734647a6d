/* Stand-in for the Windows DLLs the plug-ins call (user32, kernel32, wininet, ...).
 * Built into bin/lib<dll>.so; each function does the X11 or Linux equivalent, or returns what
 * Windows returns on failure. A window handle (HWND) here is an X11 window id, as Mono's
 * Control.Handle is. Window ids fit in 32 bits, so handles are taken as unsigned int whether the
 * caller passes an int or an IntPtr. Nothing here ends the session or acts on the machine.
 * Linked with -Bsymbolic: Mono's own libMonoSupportW exports some of the same names (SendMessageA,
 * SetWindowPos, ...), and calls inside this library must reach its own functions. */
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

typedef struct { int left, top, right, bottom; } RECT;

static int window_class(Display *d, Window w, char *buf, int size)
{
    XClassHint hint;
    if (!XGetClassHint(d, w, &hint)) return 0;
    snprintf(buf, size, "%s", hint.res_class ? hint.res_class : "");
    if (hint.res_name) XFree(hint.res_name);
    if (hint.res_class) XFree(hint.res_class);
    return 1;
}

static int window_text(Display *d, Window w, char *buf, int size)
{
    char *name = NULL;
    buf[0] = 0;
    if (!XFetchName(d, w, &name) || !name) return 0;
    snprintf(buf, size, "%s", name);
    XFree(name);
    return 1;
}

/* True when w has the class and title asked for (NULL matches any). */
static int matches(Display *d, Window w, const char *cls, const char *title)
{
    char buf[512];
    if (cls && *cls && (!window_class(d, w, buf, sizeof buf) || strcmp(buf, cls))) return 0;
    if (title && (!window_text(d, w, buf, sizeof buf) || strcmp(buf, title))) return 0;
    return cls || title ? 1 : window_class(d, w, buf, sizeof buf);
}

/* The top-level windows: the root's children, and a window manager's frames' children. */
static Window find_top(Display *d, Window w, const char *cls, const char *title, int depth)
{
    Window root, parent, *children = NULL, found = 0;
    unsigned int n, i;
    if (!XQueryTree(d, w, &root, &parent, &children, &n)) return 0;
    for (i = n; i-- > 0 && !found;) {
        char buf[8];
        if (matches(d, children[i], cls, title)) found = children[i];
        else if (depth < 2 && !window_class(d, children[i], buf, sizeof buf))
            found = find_top(d, children[i], cls, title, depth + 1);
    }
    if (children) XFree(children);
    return found;
}

unsigned long FindWindowA(const char *cls, const char *title)
{
    Display *d = display();
    if (!d) return 0;
    begin();
    Window found = find_top(d, DefaultRootWindow(d), cls, title, 0);
    end(d); /* a window that closed meanwhile is passed over */
    return found;
}
unsigned long FindWindow(const char *cls, const char *title) { return FindWindowA(cls, title); }

int GetWindowRect(HWND w, RECT *rect)
{
    Display *d = display();
    XWindowAttributes a;
    Window child;
    int x = 0, y = 0;
    if (!d) return 0;
    begin();
    int ok = XGetWindowAttributes(d, w, &a) && XTranslateCoordinates(d, w, DefaultRootWindow(d), 0, 0, &x, &y, &child);
    if (!end(d) || !ok) return 0;
    rect->left = x - a.border_width;
    rect->top = y - a.border_width;
    rect->right = x + a.width + a.border_width;
    rect->bottom = y + a.height + a.border_width;
    return 1;
}

#define SWP_NOSIZE 0x1
#define SWP_NOMOVE 0x2
#define SWP_NOZORDER 0x4
#define SWP_SHOWWINDOW 0x40
#define SWP_HIDEWINDOW 0x80

int SetWindowPos(HWND w, HWND after, int x, int y, int cx, int cy, unsigned int flags)
{
    Display *d = display();
    if (!d) return 0;
    begin();
    if (!(flags & SWP_NOMOVE)) XMoveWindow(d, w, x, y);
    if (!(flags & SWP_NOSIZE) && cx > 0 && cy > 0) XResizeWindow(d, w, cx, cy);
    if (!(flags & SWP_NOZORDER)) {
        if (after == 1) XLowerWindow(d, w); /* HWND_BOTTOM */
        else if (after == 0 || after >= 0xFFFFFFFE) XRaiseWindow(d, w); /* HWND_TOP, HWND_TOPMOST, HWND_NOTOPMOST */
        else {
            XWindowChanges c;
            c.sibling = after;
            c.stack_mode = Below;
            XConfigureWindow(d, w, CWSibling | CWStackMode, &c);
        }
    }
    if (flags & SWP_SHOWWINDOW) XMapWindow(d, w);
    if (flags & SWP_HIDEWINDOW) XUnmapWindow(d, w);
    return end(d);
}

/* The shell is a program that is not here: its start menu (SC_TASKLIST) is a plain top-level
 * window of the shell's class and title, shown on request. Every other message answers 0. */
#define WM_SYSCOMMAND 0x112
#define SC_TASKLIST 0xF130

static void show_start_menu(Display *d)
{
    Window menu = find_top(d, DefaultRootWindow(d), "DV2ControlHost", "Start Menu", 0);
    if (!menu) {
        XClassHint hint = { "startmenu", "DV2ControlHost" };
        menu = XCreateSimpleWindow(d, DefaultRootWindow(d), 0, 0, 200, 300, 1,
                                   BlackPixel(d, DefaultScreen(d)), WhitePixel(d, DefaultScreen(d)));
        XSetClassHint(d, menu, &hint);
        XStoreName(d, menu, "Start Menu");
    }
    XMapRaised(d, menu);
}

unsigned long SendMessageA(HWND w, unsigned int msg, unsigned int wparam, unsigned long lparam)
{
    (void)w; (void)lparam;
    Display *d = display();
    if (d && msg == WM_SYSCOMMAND && wparam == SC_TASKLIST) {
        begin();
        show_start_menu(d);
        end(d);
    }
    return 0;
}
unsigned long SendMessage(HWND w, unsigned int msg, unsigned int wparam, unsigned long lparam) { return SendMessageA(w, msg, wparam, lparam); }

/* Locking the workstation is only reported, never done. */
long LockWorkStation(void)
{
    fprintf(stderr, "LockWorkStation requested; not carried out\n");
    return 1;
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
