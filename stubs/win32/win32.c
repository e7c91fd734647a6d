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
 * hNameMappings, lpszProgressTitle; pFrom and pTo are lists ended by two zeros. */
typedef struct {
    unsigned long hwnd;
    int wFunc;
    const char *pFrom, *pTo;
    int fFlags, fAnyOperationsAborted, hNameMappings;
    const char *lpszProgressTitle;
} SHFILEOPSTRUCT;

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
int SHFileOperationA(SHFILEOPSTRUCT *op)
{
    char to_dir[PATH_MAX];
    struct stat st;
    int failed = 0;
    unix_path(op->pTo, to_dir, sizeof to_dir);
    int into = !stat(to_dir, &st) && S_ISDIR(st.st_mode);
    for (const char *item = op->pFrom; item && *item; item += strlen(item) + 1) {
        char from[PATH_MAX], to[PATH_MAX];
        unix_path(item, from, sizeof from);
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
int SHFileOperation(SHFILEOPSTRUCT *op) { return SHFileOperationA(op); }

/* ---------------- user32: beeps, the native clipboard, menus ---------------- */

int MessageBeep(int type)
{
    (void)type;
    Display *d = display();
    if (d) { XBell(d, 0); XFlush(d); }
    return 1;
}

/* The native clipboard is the program's own; it holds what was last set. */
static unsigned long clipboard_data;
static int clipboard_format;
int OpenClipboard(unsigned long hwnd) { (void)hwnd; return 1; }
int EmptyClipboard(void) { clipboard_data = 0; clipboard_format = 0; return 1; }
unsigned long SetClipboardData(int format, unsigned long data) { clipboard_format = format; clipboard_data = data; return data; }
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
