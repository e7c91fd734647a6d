/* Stand-in for the Windows DLLs the plug-ins call (user32, kernel32, wininet, ...).
 * Built into bin/lib<dll>.so; each function does the X11 or Linux equivalent, or returns what
 * Windows returns on failure. A window handle (HWND) here is an X11 window id, as Mono's
 * Control.Handle is. Window ids fit in 32 bits, so handles are taken as unsigned int whether the
 * caller passes an int or an IntPtr. Nothing here ends the session or acts on the machine.
 * Linked with -Bsymbolic: Mono's own libMonoSupportW exports some of the same names (SendMessageA,
 * SetWindowPos, ...), and calls inside this library must reach its own functions. */
#include <X11/Xlib.h>
#include <X11/Xutil.h>
#include <X11/Xatom.h>
#include <X11/extensions/XRes.h>
#include <dirent.h>
#include <dlfcn.h>
#include <errno.h>
#include <fcntl.h>
#include <ifaddrs.h>
#include <limits.h>
#include <net/if.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>
#include <sys/statfs.h>
#include <sys/statvfs.h>
#include <unistd.h>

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

static void unix_path(const char *in, char *out, size_t size);

typedef struct { int left, top, right, bottom; } RECT;
typedef struct { int x, y; } POINT;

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

/* The children of w (the top-level windows for 0), topmost first as Windows lists them. */
static Window *children_of(Display *d, Window w, unsigned int *n)
{
    Window root, parent, *list = NULL;
    if (!XQueryTree(d, w ? w : DefaultRootWindow(d), &root, &parent, &list, n)) { *n = 0; return NULL; }
    for (unsigned int i = 0; i < *n / 2; i++) { Window t = list[i]; list[i] = list[*n - 1 - i]; list[*n - 1 - i] = t; }
    return list;
}

/* Class and title match; NULL matches any, "" matches an untitled window. */
static int child_matches(Display *d, Window w, const char *cls, const char *title)
{
    char buf[512];
    if (cls && *cls && (!window_class(d, w, buf, sizeof buf) || strcmp(buf, cls))) return 0;
    if (title) { window_text(d, w, buf, sizeof buf); if (strcmp(buf, title)) return 0; }
    return 1;
}

unsigned long FindWindowExA(HWND parent, HWND after, const char *cls, const char *title)
{
    Display *d = display();
    unsigned int n, i = 0;
    Window found = 0;
    if (!d) return 0;
    begin();
    Window *list = children_of(d, parent, &n);
    if (after) while (i < n && list[i] != after) i++, (void)0;
    for (i = after ? i + 1 : 0; i < n && !found; i++)
        if (child_matches(d, list[i], cls, title)) found = list[i];
    if (list) XFree(list);
    end(d);
    return found;
}
unsigned long FindWindowEx(HWND p, HWND a, const char *c, const char *t) { return FindWindowExA(p, a, c, t); }

int GetClassNameA(HWND w, char *buf, int size)
{
    Display *d = display();
    if (!d || size <= 0) return 0;
    begin();
    int ok = window_class(d, w, buf, size);
    end(d);
    if (!ok) buf[0] = 0;
    return (int)strlen(buf);
}
int GetClassName(HWND w, char *b, int s) { return GetClassNameA(w, b, s); }

int GetWindowTextA(HWND w, char *buf, int size)
{
    Display *d = display();
    char text[1024];
    if (!d || size <= 0) return 0;
    begin();
    window_text(d, w, text, sizeof text);
    end(d);
    snprintf(buf, size, "%s", text);
    return (int)strlen(buf);
}
int GetWindowText(HWND w, char *b, int s) { return GetWindowTextA(w, b, s); }
int GetWindowTextLengthA(HWND w) { char text[1024]; return GetWindowTextA(w, text, sizeof text); }
int GetWindowTextLength(HWND w) { return GetWindowTextLengthA(w); }

unsigned long GetParent(HWND w)
{
    Display *d = display();
    if (!d) return 0;
    begin();
    Window parent = parent_of(d, w);
    end(d);
    return parent;
}

/* GA_PARENT 1, GA_ROOT 2, GA_ROOTOWNER 3: the window's top-level ancestor for the last two. */
unsigned long GetAncestor(HWND w, unsigned int flags)
{
    Display *d = display();
    if (!d || !w) return 0;
    begin();
    Window top = w, parent;
    if (flags == 1) top = parent_of(d, w);
    else while ((parent = parent_of(d, top))) top = parent;
    end(d);
    return top;
}

/* GW_HWNDNEXT 2 (below), GW_HWNDPREV 3 (above), GW_CHILD 5 (topmost child). */
unsigned long GetWindow(HWND w, unsigned int cmd)
{
    Display *d = display();
    unsigned int n, i;
    Window found = 0;
    if (!d || !w) return 0;
    begin();
    Window *list = children_of(d, cmd == 5 ? w : parent_of(d, w), &n);
    if (cmd == 5) found = n ? list[0] : 0;
    else for (i = 0; i < n; i++)
        if (list[i] == w) { found = cmd == 2 ? (i + 1 < n ? list[i + 1] : 0) : cmd == 3 ? (i ? list[i - 1] : 0) : 0; break; }
    if (list) XFree(list);
    end(d);
    return found;
}

typedef int (*EnumWindowsProc)(unsigned long hwnd, unsigned long lparam);

/* Each descendant, a child before its own children; 0 from the callback stops. */
static int enum_children(Display *d, Window parent, EnumWindowsProc proc, unsigned long lparam)
{
    unsigned int n;
    int go = 1;
    Window *list = children_of(d, parent, &n);
    for (unsigned int i = 0; i < n && go; i++)
        go = proc(list[i], lparam) && enum_children(d, list[i], proc, lparam);
    if (list) XFree(list);
    return go;
}

int EnumChildWindows(HWND parent, EnumWindowsProc proc, unsigned long lparam)
{
    Display *d = display();
    if (!d) return 0;
    begin();
    enum_children(d, parent, proc, lparam);
    end(d);
    return 1;
}

int ScreenToClient(HWND w, POINT *pt)
{
    Display *d = display();
    Window child;
    int x, y;
    if (!d) return 0;
    begin();
    int ok = XTranslateCoordinates(d, DefaultRootWindow(d), w, pt->x, pt->y, &x, &y, &child);
    if (!end(d) || !ok) return 0;
    pt->x = x;
    pt->y = y;
    return 1;
}

/* The deepest mapped window under the screen point. */
unsigned long WindowFromPoint(POINT pt)
{
    Display *d = display();
    Window w = DefaultRootWindow(d), child, found = 0;
    int x, y;
    if (!d) return 0;
    begin();
    while (XTranslateCoordinates(d, DefaultRootWindow(d), w, pt.x, pt.y, &x, &y, &child) && child) found = w = child;
    end(d);
    return found;
}

int GetCursorPos(POINT *pt)
{
    Display *d = display();
    Window root, child;
    int x, y;
    unsigned int mask;
    if (!d || !XQueryPointer(d, DefaultRootWindow(d), &root, &child, &pt->x, &pt->y, &x, &y, &mask)) return 0;
    return 1;
}

int ShowWindow(HWND w, int cmd)
{
    Display *d = display();
    XWindowAttributes a;
    if (!d) return 0;
    begin();
    int was = XGetWindowAttributes(d, w, &a) && a.map_state != IsUnmapped;
    if (cmd == 0) XUnmapWindow(d, w); else XMapWindow(d, w);
    end(d);
    return was;
}

int IsWindowVisible(HWND w)
{
    Display *d = display();
    XWindowAttributes a;
    if (!d) return 0;
    begin();
    int ok = XGetWindowAttributes(d, w, &a) && a.map_state == IsViewable;
    end(d);
    return ok;
}

/* X has no window styles: the values set are kept per window so that they read back. */
static struct { unsigned long w; int index; unsigned int value; } styles[256];
static int style_count;

unsigned int GetWindowLongA(HWND w, int index)
{
    for (int i = 0; i < style_count; i++) if (styles[i].w == w && styles[i].index == index) return styles[i].value;
    return index == -16 ? 0x10000000u : 0; /* GWL_STYLE: WS_VISIBLE */
}
unsigned int GetWindowLong(HWND w, int index) { return GetWindowLongA(w, index); }

unsigned int SetWindowLongA(HWND w, int index, unsigned int value)
{
    unsigned int old = GetWindowLongA(w, index);
    int i = 0;
    while (i < style_count && !(styles[i].w == w && styles[i].index == index)) i++;
    if (i == style_count && style_count < 256) style_count++;
    if (i < 256) { styles[i].w = w; styles[i].index = index; styles[i].value = value; }
    return old;
}
unsigned int SetWindowLong(HWND w, int index, unsigned int value) { return SetWindowLongA(w, index, value); }

int SetForegroundWindow(HWND w)
{
    Display *d = display();
    if (!d) return 0;
    begin();
    XRaiseWindow(d, w);
    return end(d);
}

int LockWindowUpdate(HWND w) { (void)w; return 1; }
unsigned long SetCapture(HWND w) { (void)w; return 0; }

/* The process id from the window's _NET_WM_PID, else from the X server's record of the client
 * that made the window (X-Resource extension); the thread id returned is the same. */
unsigned int GetWindowThreadProcessId(HWND w, unsigned long *pid)
{
    Display *d = display();
    Atom type;
    int format;
    unsigned long count, rest;
    unsigned char *data = NULL;
    unsigned int result = 0;
    if (pid) *pid = 0;
    if (!d) return 0;
    begin();
    Atom atom = XInternAtom(d, "_NET_WM_PID", True);
    if (atom && XGetWindowProperty(d, w, atom, 0, 1, False, XA_CARDINAL, &type, &format, &count, &rest, &data) == Success && data && count) {
        result = (unsigned int)*(unsigned long *)data;
        if (pid) *pid = result;
    }
    if (data) XFree(data);
    if (!result) {
        XResClientIdSpec spec = { w, XRES_CLIENT_ID_PID_MASK };
        XResClientIdValue *ids = NULL;
        long n = 0;
        int event, error;
        if (XResQueryExtension(d, &event, &error) && XResQueryClientIds(d, 1, &spec, &n, &ids) == Success) {
            for (long i = 0; i < n && !result; i++) {
                pid_t p = XResGetClientPid(&ids[i]);
                if (p > 0) result = (unsigned int)p;
            }
            XResClientIdsDestroy(n, ids);
        }
        if (pid) *pid = result;
    }
    end(d);
    return result;
}

/* Repainting another program's window: its exposed area is cleared and it is asked to redraw. */
static int expose(HWND w)
{
    Display *d = display();
    if (!d) return 0;
    begin();
    XClearArea(d, w, 0, 0, 0, 0, True);
    return end(d);
}
int InvalidateRect(HWND w, void *rect, int erase) { (void)rect; (void)erase; return expose(w); }
int UpdateWindow(HWND w) { return expose(w); }
int RedrawWindow(HWND w, void *rect, void *region, unsigned int flags) { (void)rect; (void)region; (void)flags; return expose(w); }

/* ---------------- gdi32: drawing frames on a window ---------------- */

typedef struct { int kind; unsigned long color; int width; } GDIOBJ; /* kind 1 pen, 2 null brush */
#define HDC_MAGIC 0x48444321
typedef struct { int magic; Window w; GC gc; GDIOBJ *pen, *brush; } HDC_;
static GDIOBJ null_brush = { 2, 0, 0 };

void *GetWindowDC(HWND w)
{
    Display *d = display();
    if (!d) return NULL;
    HDC_ *dc = calloc(1, sizeof *dc);
    XGCValues v;
    v.subwindow_mode = IncludeInferiors;
    dc->magic = HDC_MAGIC;
    dc->w = w;
    begin();
    dc->gc = XCreateGC(d, w, GCSubwindowMode, &v);
    if (!end(d)) { free(dc); return NULL; }
    return dc;
}
/* A window's (the screen's for 0) DC as Mono's Graphics.FromHdc takes it: libgdiplus reads an
 * HDC as its own graphics object, so this is one drawing on the X window. */
void *GetDC(HWND w)
{
    static int (*create)(Drawable, Display *, void **);
    void *graphics = NULL;
    Display *d = display();
    if (!create) create = (int (*)(Drawable, Display *, void **))dlsym(dlopen("libgdiplus.so.0", RTLD_LAZY), "GdipCreateFromXDrawable_linux");
    if (!d || !create || create(w ? w : DefaultRootWindow(d), d, &graphics)) return NULL;
    return graphics;
}

int ReleaseDC(HWND w, HDC_ *dc)
{
    (void)w;
    if (!dc) return 0;
    if (dc->magic != HDC_MAGIC) {
        static int (*destroy)(void *);
        if (!destroy) destroy = (int (*)(void *))dlsym(dlopen("libgdiplus.so.0", RTLD_LAZY), "GdipDeleteGraphics");
        if (destroy) destroy(dc);
        XFlush(display());
        return 1;
    }
    begin();
    XFreeGC(display(), dc->gc);
    end(display());
    free(dc);
    return 1;
}

/* A COLORREF is 0x00BBGGRR. */
void *CreatePen(int style, int width, unsigned int color)
{
    (void)style;
    GDIOBJ *pen = calloc(1, sizeof *pen);
    pen->kind = 1;
    pen->width = width;
    pen->color = ((color & 0xFF) << 16) | (color & 0xFF00) | ((color >> 16) & 0xFF);
    return pen;
}

void *GetStockObject(int which) { return which == 5 ? &null_brush : NULL; } /* NULL_BRUSH */
int DeleteObject(GDIOBJ *obj) { if (!obj || obj == &null_brush) return 0; free(obj); return 1; }

void *SelectObject(HDC_ *dc, GDIOBJ *obj)
{
    if (!dc || !obj) return NULL;
    GDIOBJ *old;
    if (obj->kind == 1) {
        old = dc->pen;
        dc->pen = obj;
        begin();
        XSetForeground(display(), dc->gc, obj->color);
        XSetLineAttributes(display(), dc->gc, obj->width, LineSolid, CapButt, JoinMiter);
        end(display());
    } else { old = dc->brush; dc->brush = obj; }
    return old;
}

int Rectangle(HDC_ *dc, int left, int top, int right, int bottom)
{
    Display *d = display();
    if (!d || !dc) return 0;
    begin();
    XDrawRectangle(d, dc->w, dc->gc, left, top, right - left - 1, bottom - top - 1);
    return end(d);
}

/* The destination DC comes cut to 32 bits by the caller's declaration: nothing can be drawn into
 * it, so the copy fails as Windows' does (0). */
int BitBlt(int dest, int x, int y, int width, int height, int src, int sx, int sy, int rop)
{
    (void)dest; (void)x; (void)y; (void)width; (void)height; (void)src; (void)sx; (void)sy; (void)rop;
    return 0;
}

typedef int (*EnumTopProc)(unsigned long hwnd, unsigned long lparam);

/* The top-level windows, topmost first; 0 from the callback stops. */
int EnumWindows(EnumTopProc proc, unsigned long lparam)
{
    Display *d = display();
    unsigned int n;
    if (!d) return 0;
    begin();
    Window *list = children_of(d, 0, &n);
    for (unsigned int i = 0; i < n && proc(list[i], lparam); i++) ;
    if (list) XFree(list);
    end(d);
    return 1;
}

/* An uncompressed 24- or 32-bit BMP file as an X image of the screen's depth. */
static XImage *load_bmp(Display *d, const char *path)
{
    FILE *f = fopen(path, "rb");
    unsigned char header[54];
    if (!f) return NULL;
    if (fread(header, 1, 54, f) != 54 || header[0] != 'B' || header[1] != 'M') { fclose(f); return NULL; }
    int offset = *(int *)(header + 10), width = *(int *)(header + 18), height = *(int *)(header + 22);
    int bits = *(short *)(header + 28), bottom_up = height > 0;
    if (height < 0) height = -height;
    if ((bits != 24 && bits != 32) || width <= 0 || height <= 0 || *(int *)(header + 30) != 0) { fclose(f); return NULL; }
    int stride = ((width * bits / 8) + 3) & ~3;
    unsigned char *row = malloc(stride);
    unsigned int *pixels = malloc((size_t)width * height * 4);
    fseek(f, offset, SEEK_SET);
    for (int r = 0; r < height; r++) {
        if (fread(row, 1, stride, f) != (size_t)stride) break;
        unsigned int *out = pixels + (size_t)(bottom_up ? height - 1 - r : r) * width;
        for (int c = 0; c < width; c++) {
            unsigned char *p = row + c * (bits / 8);
            out[c] = (p[2] << 16) | (p[1] << 8) | p[0];
        }
    }
    free(row);
    fclose(f);
    return XCreateImage(d, DefaultVisual(d, DefaultScreen(d)), 24, ZPixmap, 0, (char *)pixels, width, height, 32, 0);
}

/* SPI_SETDESKWALLPAPER (20): the bitmap becomes the X root window's background. */
long SystemParametersInfoA(long action, long param, const char *value, long flags)
{
    (void)param; (void)flags;
    Display *d = display();
    if (action != 20 || !d || !value) return 0;
    char path[PATH_MAX];
    unix_path(value, path, sizeof path);
    Window root = DefaultRootWindow(d);
    begin();
    if (!*path) XSetWindowBackground(d, root, BlackPixel(d, DefaultScreen(d)));
    else {
        XImage *image = load_bmp(d, path);
        if (!image) { end(d); return 0; }
        Pixmap pixmap = XCreatePixmap(d, root, image->width, image->height, DefaultDepth(d, DefaultScreen(d)));
        GC gc = XCreateGC(d, pixmap, 0, NULL);
        XPutImage(d, pixmap, gc, image, 0, 0, 0, 0, image->width, image->height);
        XSetWindowBackgroundPixmap(d, root, pixmap);
        XFreeGC(d, gc);
        XFreePixmap(d, pixmap);
        XDestroyImage(image);
    }
    XClearWindow(d, root);
    return end(d);
}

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

/* Paths may come with Windows' backslashes; here they are slashes. */
static void unix_path(const char *in, char *out, size_t size)
{
    snprintf(out, size, "%s", in ? in : "");
    for (char *c = out; *c; c++) if (*c == '\\') *c = '/';
}

/* DRIVE_NO_ROOT_DIR 1, FIXED 3, REMOTE 4, CDROM 5, RAMDISK 6, from the file system's type. */
int GetDriveTypeA(const char *root)
{
    char path[PATH_MAX];
    struct statfs fs;
    unix_path(root, path, sizeof path);
    if (!*path || statfs(path, &fs)) return 1;
    switch ((unsigned long)fs.f_type) {
    case 0x6969: case 0xFF534D42: case 0xFE534D42: case 0x517B: return 4; /* nfs, cifs, smb2, smb */
    case 0x9660: case 0x15013346: return 5;                              /* iso9660, udf */
    case 0x01021994: case 0x858458F6: return 6;                          /* tmpfs, ramfs */
    default: return 3;
    }
}
int GetDriveType(const char *root) { return GetDriveTypeA(root); }

int GetDiskFreeSpaceExA(const char *dir, unsigned long long *avail, unsigned long long *total, unsigned long long *free_bytes)
{
    char path[PATH_MAX];
    struct statvfs fs;
    unix_path(dir, path, sizeof path);
    if (statvfs(path, &fs)) return 0;
    if (avail) *avail = (unsigned long long)fs.f_bavail * fs.f_frsize;
    if (total) *total = (unsigned long long)fs.f_blocks * fs.f_frsize;
    if (free_bytes) *free_bytes = (unsigned long long)fs.f_bfree * fs.f_frsize;
    return 1;
}
int GetDiskFreeSpaceEx(const char *dir, unsigned long long *a, unsigned long long *t, unsigned long long *f) { return GetDiskFreeSpaceExA(dir, a, t, f); }

/* Linux volumes carry no label the C library can read: an empty name, as Windows gives for an
 * unlabelled volume. */
int GetVolumeInformationA(const char *root, char *name, int name_size, int *serial, int *max_component,
                          int *flags, char *fs_name, int fs_name_size)
{
    char path[PATH_MAX];
    struct stat st;
    unix_path(root, path, sizeof path);
    if (!*path || stat(path, &st)) return 0;
    if (name && name_size > 0) name[0] = 0;
    if (serial) *serial = (int)st.st_dev;
    if (max_component) *max_component = 255;
    if (flags) *flags = 0;
    if (fs_name && fs_name_size > 0) snprintf(fs_name, fs_name_size, "%s", "");
    return 1;
}
int GetVolumeInformation(const char *r, char *n, int ns, int *s, int *m, int *f, char *fn, int fns) { return GetVolumeInformationA(r, n, ns, s, m, f, fn, fns); }

/* ---------------- shell32 ---------------- */

typedef struct {
    void *hIcon;
    int iIcon, dwAttributes;
    char szDisplayName[260], szTypeName[80];
} SHFILEINFO;

#define SHGFI_SYSICONINDEX 0x4000
#define FILE_ATTRIBUTE_DIRECTORY 0x10
#define SHGFI_USEFILEATTRIBUTES 0x10

/* The display and type names ("File Folder", "TXT File", "File"); no icons and no system image
 * list here, so a request for the image list gives 0. */
unsigned long SHGetFileInfoA(const char *file, int attributes, SHFILEINFO *info, int size, int flags)
{
    char path[PATH_MAX];
    struct stat st;
    (void)size;
    if (flags & SHGFI_SYSICONINDEX) return 0;
    unix_path(file, path, sizeof path);
    int directory = (flags & SHGFI_USEFILEATTRIBUTES) ? (attributes & FILE_ATTRIBUTE_DIRECTORY) != 0
                                                     : (!stat(path, &st) && S_ISDIR(st.st_mode));
    if (!(flags & SHGFI_USEFILEATTRIBUTES) && stat(path, &st)) return 0;
    const char *base = strrchr(path, '/');
    base = base && base[1] ? base + 1 : path;
    memset(info, 0, sizeof *info);
    snprintf(info->szDisplayName, sizeof info->szDisplayName, "%s", base);
    const char *dot = strrchr(base, '.');
    if (directory) snprintf(info->szTypeName, sizeof info->szTypeName, "File Folder");
    else if (dot && dot != base && dot[1]) {
        int n = snprintf(info->szTypeName, sizeof info->szTypeName, "%s File", dot + 1);
        for (int i = 0; i < n - 5; i++) if (info->szTypeName[i] >= 'a' && info->szTypeName[i] <= 'z') info->szTypeName[i] -= 32;
    } else snprintf(info->szTypeName, sizeof info->szTypeName, "File");
    return 1;
}
unsigned long SHGetFileInfo(const char *f, int a, SHFILEINFO *i, int s, int fl) { return SHGetFileInfoA(f, a, i, s, fl); }

/* No shell here: no desktop folder to give (E_FAIL), as Windows answers without one. */
int SHGetDesktopFolder(void **folder)
{
    if (folder) *folder = NULL;
    return (int)0x80004005;
}

/* The layout 005 declares: hwnd, wFunc, pFrom, pTo, fFlags, fAnyOperationsAborted,
 * hNameMappings, lpszProgressTitle; pFrom and pTo are UTF-16 lists ended by two zeros. */
typedef unsigned short WCHAR;
typedef struct {
    unsigned long hwnd;
    int wFunc;
    const WCHAR *pFrom, *pTo;
    int fFlags, fAnyOperationsAborted, hNameMappings;
    const WCHAR *lpszProgressTitle;
} SHFILEOPSTRUCT;

/* One UTF-16 string as UTF-8; returns the number of code units read. */
static size_t utf8(const WCHAR *in, char *out, size_t size)
{
    size_t n = 0, i = 0;
    for (; in && in[i] && n + 4 < size; i++) {
        unsigned int c = in[i];
        if (c >= 0xD800 && c < 0xDC00 && in[i + 1] >= 0xDC00 && in[i + 1] < 0xE000)
            c = 0x10000 + ((c - 0xD800) << 10) + (in[++i] - 0xDC00);
        if (c < 0x80) out[n++] = c;
        else if (c < 0x800) { out[n++] = 0xC0 | c >> 6; out[n++] = 0x80 | (c & 0x3F); }
        else if (c < 0x10000) { out[n++] = 0xE0 | c >> 12; out[n++] = 0x80 | (c >> 6 & 0x3F); out[n++] = 0x80 | (c & 0x3F); }
        else { out[n++] = 0xF0 | c >> 18; out[n++] = 0x80 | (c >> 12 & 0x3F); out[n++] = 0x80 | (c >> 6 & 0x3F); out[n++] = 0x80 | (c & 0x3F); }
    }
    out[n] = 0;
    while (in && in[i]) i++;
    return i;
}

#define FO_MOVE 1
#define FO_COPY 2
#define FO_DELETE 3
#define FO_RENAME 4

static int copy_path(const char *from, const char *to);

static int copy_file(const char *from, const char *to, mode_t mode)
{
    char buffer[65536];
    ssize_t n;
    int in = open(from, O_RDONLY), out;
    if (in < 0) return -1;
    out = open(to, O_WRONLY | O_CREAT | O_TRUNC, mode & 0777);
    if (out < 0) { close(in); return -1; }
    while ((n = read(in, buffer, sizeof buffer)) > 0)
        if (write(out, buffer, n) != n) { n = -1; break; }
    close(in);
    return close(out) || n < 0 ? -1 : 0;
}

static int copy_path(const char *from, const char *to)
{
    struct stat st;
    if (lstat(from, &st)) return -1;
    if (S_ISLNK(st.st_mode)) {
        char target[PATH_MAX];
        ssize_t n = readlink(from, target, sizeof target - 1);
        if (n < 0) return -1;
        target[n] = 0;
        return symlink(target, to);
    }
    if (!S_ISDIR(st.st_mode)) return copy_file(from, to, st.st_mode);
    if (mkdir(to, st.st_mode & 0777) && errno != EEXIST) return -1;
    DIR *d = opendir(from);
    struct dirent *e;
    int result = 0;
    if (!d) return -1;
    while ((e = readdir(d)) && !result) {
        char a[PATH_MAX], b[PATH_MAX];
        if (!strcmp(e->d_name, ".") || !strcmp(e->d_name, "..")) continue;
        snprintf(a, sizeof a, "%s/%s", from, e->d_name);
        snprintf(b, sizeof b, "%s/%s", to, e->d_name);
        result = copy_path(a, b);
    }
    closedir(d);
    return result;
}

static int remove_path(const char *path)
{
    struct stat st;
    if (lstat(path, &st)) return -1;
    if (S_ISDIR(st.st_mode)) {
        DIR *d = opendir(path);
        struct dirent *e;
        if (!d) return -1;
        while ((e = readdir(d))) {
            char a[PATH_MAX];
            if (!strcmp(e->d_name, ".") || !strcmp(e->d_name, "..")) continue;
            snprintf(a, sizeof a, "%s/%s", path, e->d_name);
            if (remove_path(a)) { closedir(d); return -1; }
        }
        closedir(d);
        return rmdir(path);
    }
    return unlink(path);
}

/* Copy, move, delete or rename each source; copies and moves go into pTo when it is a folder,
 * else to pTo itself. There is no recycle bin: a delete deletes. Returns 0 when all succeed. */
int SHFileOperationW(SHFILEOPSTRUCT *op)
{
    char to_dir[PATH_MAX], path[PATH_MAX];
    struct stat st;
    int failed = 0;
    utf8(op->pTo, path, sizeof path);
    unix_path(path, to_dir, sizeof to_dir);
    int into = !stat(to_dir, &st) && S_ISDIR(st.st_mode);
    for (const WCHAR *item = op->pFrom; item && *item;) {
        char from[PATH_MAX], to[PATH_MAX];
        item += utf8(item, path, sizeof path) + 1;
        unix_path(path, from, sizeof from);
        const char *base = strrchr(from, '/');
        base = base ? base + 1 : from;
        if (into && op->wFunc != FO_RENAME) snprintf(to, sizeof to, "%s/%s", to_dir, base);
        else snprintf(to, sizeof to, "%s", to_dir);
        switch (op->wFunc) {
        case FO_COPY: failed |= strcmp(from, to) ? copy_path(from, to) != 0 : 1; break;
        case FO_MOVE:
        case FO_RENAME:
            if (rename(from, to)) failed |= errno != EXDEV || copy_path(from, to) || remove_path(from);
            break;
        case FO_DELETE: failed |= remove_path(from) != 0; break;
        default: failed = 1;
        }
    }
    op->fAnyOperationsAborted = 0;
    return failed ? 0x7C : 0; /* DE_INVALIDFILES */
}
int SHFileOperation(SHFILEOPSTRUCT *op) { return SHFileOperationW(op); }

/* ---------------- user32: beeps, the native clipboard, menus ---------------- */

int MessageBeep(int type)
{
    (void)type;
    Display *d = display();
    if (d) { begin(); XBell(d, 0); end(d); }
    return 1;
}

/* The native clipboard is the program's own; it holds what was last set. Windows has one
 * clipboard for native and Windows Forms code alike: the host program registers where a list of
 * files set as CF_HDROP goes (its paths, each ended by a zero, the list by another; UTF-16 when
 * the DROPFILES' fWide is set, else one byte a character), and puts it on Windows Forms' clipboard. */
#define CF_HDROP 15
typedef void (*FilesSetProc)(const char *files, int wide);
static FilesSetProc files_set;
void SetClipboardFilesCallback(FilesSetProc proc) { files_set = proc; }
static unsigned long clipboard_data;
static int clipboard_format;
int OpenClipboard(unsigned long hwnd) { (void)hwnd; return 1; }
int EmptyClipboard(void) { clipboard_data = 0; clipboard_format = 0; return 1; }
unsigned long SetClipboardData(int format, unsigned long data)
{
    clipboard_format = format;
    clipboard_data = data;
    /* DROPFILES: the paths start pFiles (its first field) bytes from the block's start; fWide is
     * its fifth 32-bit field */
    if (format == CF_HDROP && data && files_set) files_set((const char *)data + *(const int *)data, ((const int *)data)[4]);
    return data;
}
int CloseClipboard(void) { return 1; }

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
