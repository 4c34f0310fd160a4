/* Stand-in for Windows' user32.dll on X11: only the functions that the project declares, each
 * doing on the X server what Windows does with windows. A window handle is an X window id; a Mono
 * form's Handle is its X client window, whose parent (a child of the root) is the top-level
 * window that other X programs see. Messages are delivered as the ClientMessage that Mono's
 * Windows Forms driver turns into a window message (atom _SWF_PostMessageAtom). */
#include <X11/Xlib.h>
#include <X11/Xutil.h>
#include <X11/keysym.h>
#include <X11/extensions/XTest.h>
#include <pthread.h>
#include <string.h>
#include <stdlib.h>
#include <unistd.h>
#include <dlfcn.h>

typedef int BOOL;
typedef struct { int x, y; } POINT;
/* Window handles come in as 32 bits (VB Integer or IntPtr, X ids fit) and go back as long. */
typedef unsigned int HWND;
typedef BOOL (*WNDENUMPROC)(long hwnd, int lParam);

#define WM_HOTKEY 0x312
#define GWL_STYLE (-16)
#define WS_VISIBLE 0x10000000
#define WS_BORDER 0x00800000

static Display *dpy;                       /* for the calls, one at a time */
static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;
static Display *hot_dpy;                   /* for the hotkeys, see below */
static int x_error;
static XErrorHandler next_handler;

/* errors on this file's connections are noted; others go to the program's own handler */
static int on_error(Display *d, XErrorEvent *e) {
    if (d == dpy || d == hot_dpy || !next_handler) { x_error = 1; return 0; }
    return next_handler(d, e);
}

static Display *connect(void) {
    Display *d = XOpenDisplay(NULL);
    XErrorHandler old = XSetErrorHandler(on_error);
    if (old != on_error) next_handler = old;
    return d;
}

static Display *open_display(void) {
    if (!dpy) dpy = connect();
    return dpy;
}
#define BEGIN pthread_mutex_lock(&lock); if (!open_display()) { pthread_mutex_unlock(&lock); return 0; }
#define END pthread_mutex_unlock(&lock)

static Window parent_of(Window w) {
    Window root, parent = 0, *kids = NULL; unsigned n;
    x_error = 0;
    if (!XQueryTree(dpy, w, &root, &parent, &kids, &n)) return 0;
    if (kids) XFree(kids);
    return parent;
}

/* the window's ancestor that is a child of the root */
static Window top_level(Window w) {
    Window root = DefaultRootWindow(dpy), p;
    while (w && w != root && (p = parent_of(w)) && p != root) w = p;
    return w == root ? 0 : w;
}

/* a top-level window of Mono is routed through its client window, its first child */
static Window message_target(Window w) {
    Window root, parent, *kids = NULL, target = w; unsigned n = 0;
    if (XQueryTree(dpy, w, &root, &parent, &kids, &n) && parent == root && n > 0) target = kids[0];
    if (kids) XFree(kids);
    return target;
}

static int post(Display *d, Window w, int msg, long wparam, long lparam) {
    XEvent ev;
    memset(&ev, 0, sizeof ev);
    ev.xclient.type = ClientMessage;
    ev.xclient.window = w;
    ev.xclient.message_type = XInternAtom(d, "_SWF_PostMessageAtom", False);
    ev.xclient.format = 32;
    ev.xclient.data.l[0] = w; ev.xclient.data.l[1] = msg;
    ev.xclient.data.l[2] = wparam; ev.xclient.data.l[3] = lparam;
    x_error = 0;
    XSendEvent(d, w, False, NoEventMask, &ev);
    XSync(d, False);
    return !x_error;
}

static char *fetch_name(Window w) {
    char *name = NULL;
    x_error = 0;
    if (!XFetchName(dpy, w, &name)) return NULL;
    return name;
}

BOOL GetCursorPos(POINT *pt) {
    Window r, c; int wx, wy; unsigned mask;
    BEGIN;
    BOOL ok = XQueryPointer(dpy, DefaultRootWindow(dpy), &r, &c, &pt->x, &pt->y, &wx, &wy, &mask);
    END;
    return ok;
}

long GetForegroundWindow(void) {
    Window focus; int revert;
    BEGIN;
    XGetInputFocus(dpy, &focus, &revert);
    Window top = (focus == None || focus == PointerRoot) ? 0 : top_level(focus);
    END;
    return top;
}

/* GW_HWNDFIRST (0): the topmost of the window's siblings; GW_HWNDNEXT (2): the next one down */
long GetWindow(HWND hwnd, int cmd) {
    Window root, parent, *kids = NULL, found = 0; unsigned n = 0;
    BEGIN;
    Window p = hwnd ? parent_of(hwnd) : 0;
    if (!p) p = DefaultRootWindow(dpy);
    if (XQueryTree(dpy, p, &root, &parent, &kids, &n) && n > 0) {
        if (cmd == 0) found = kids[n - 1];
        else if (cmd == 2)
            for (unsigned i = 1; i < n; i++) if (kids[i] == (Window)hwnd) { found = kids[i - 1]; break; }
    }
    if (kids) XFree(kids);
    END;
    return found;
}

static struct { HWND hwnd; int index, value; } longs[64];
static int nlongs;

int GetWindowLongA(HWND hwnd, int index) {
    XWindowAttributes a; int value = 0;
    for (int i = 0; i < nlongs; i++) if (longs[i].hwnd == hwnd && longs[i].index == index) return longs[i].value;
    if (index != GWL_STYLE) return 0;
    BEGIN;
    x_error = 0;
    if (XGetWindowAttributes(dpy, hwnd, &a) && !x_error) {
        if (a.map_state == IsViewable) value |= WS_VISIBLE;
        char *name = fetch_name(hwnd);
        /* an override-redirect window (a tooltip, a menu) is a popup without a border */
        if (name) { if (*name && !a.override_redirect && parent_of(hwnd) == DefaultRootWindow(dpy)) value |= WS_BORDER; XFree(name); }
    }
    END;
    return value;
}

int SetWindowLongA(HWND hwnd, int index, int value) {
    int old = GetWindowLongA(hwnd, index), i;
    for (i = 0; i < nlongs && !(longs[i].hwnd == hwnd && longs[i].index == index); i++) ;
    if (i < 64) { longs[i].hwnd = hwnd; longs[i].index = index; longs[i].value = value; if (i == nlongs) nlongs++; }
    return old;
}

/* WM_NAME; a Mono client window has none, so its top-level window's is read */
int GetWindowTextA(HWND hwnd, char *buf, int size) {
    if (size <= 0) return 0;
    buf[0] = 0;
    BEGIN;
    char *name = fetch_name(hwnd);
    if (!name && !x_error) { Window top = top_level(hwnd); if (top && top != (Window)hwnd) name = fetch_name(top); }
    if (name) { strncpy(buf, name, size - 1); buf[size - 1] = 0; XFree(name); }
    END;
    return strlen(buf);
}

int GetClassNameA(HWND hwnd, char *buf, int size) {
    XClassHint hint = { NULL, NULL };
    if (size <= 0) return 0;
    BEGIN;
    x_error = 0;
    if (XGetClassHint(dpy, hwnd, &hint) && hint.res_class) strncpy(buf, hint.res_class, size - 1);
    else strncpy(buf, "WindowsForms10.Window", size - 1);
    buf[size - 1] = 0;
    if (hint.res_name) XFree(hint.res_name);
    if (hint.res_class) XFree(hint.res_class);
    END;
    return strlen(buf);
}

BOOL IsWindow(HWND hwnd) {
    XWindowAttributes a;
    if (!hwnd) return 0;
    BEGIN;
    x_error = 0;
    BOOL ok = XGetWindowAttributes(dpy, hwnd, &a) && !x_error;
    END;
    return ok;
}

/* one id in 0xC000-0xFFFF per name, the same in every process: from the name's atom */
unsigned RegisterWindowMessageA(const char *name) {
    BEGIN;
    Atom a = XInternAtom(dpy, name, False);
    END;
    return 0xC000 + (a % 0x4000);
}

long FindWindowA(const char *cls, const char *title) {
    Window root, parent, *kids = NULL, found = 0; unsigned n = 0;
    XWindowAttributes a;
    char buf[256];
    BEGIN;
    if (XQueryTree(dpy, DefaultRootWindow(dpy), &root, &parent, &kids, &n))
        for (int i = n - 1; i >= 0 && !found; i--) {
            x_error = 0;   /* popups (override-redirect) are no top-level windows */
            if (!XGetWindowAttributes(dpy, kids[i], &a) || x_error || a.override_redirect) continue;
            char *name = fetch_name(kids[i]);
            int match = name && (!title || strcmp(name, title) == 0);
            if (name) XFree(name);
            if (!match) continue;
            END; GetClassNameA(kids[i], buf, sizeof buf); pthread_mutex_lock(&lock);
            if (!cls || strcmp(cls, buf) == 0) found = kids[i];
        }
    if (kids) XFree(kids);
    END;
    return found;
}

BOOL PostMessageA(HWND hwnd, int msg, int wparam, int lparam) {
    BEGIN;
    BOOL ok = post(dpy, message_target(hwnd), msg, wparam, lparam);
    END;
    return ok;
}

long SendMessageA(HWND hwnd, int msg, int wparam, int lparam) {
    PostMessageA(hwnd, msg, wparam, lparam);
    return 0;
}

BOOL SetForegroundWindow(HWND hwnd) {
    XWindowAttributes a;
    BEGIN;
    Window top = top_level(hwnd);
    if (top) {
        XRaiseWindow(dpy, top);
        x_error = 0;
        if (XGetWindowAttributes(dpy, hwnd, &a) && !x_error && a.map_state == IsViewable)
            XSetInputFocus(dpy, hwnd, RevertToParent, CurrentTime);
        XSync(dpy, False);
    }
    END;
    return top != 0;
}

BOOL BringWindowToTop(HWND hwnd) { return SetForegroundWindow(hwnd); }

static BOOL enum_children(Window w, WNDENUMPROC proc, int lParam) {
    Window root, parent, *kids = NULL; unsigned n = 0;
    BEGIN;
    XQueryTree(dpy, w, &root, &parent, &kids, &n);
    END;
    BOOL go = 1;
    for (unsigned i = 0; i < n && go; i++) go = proc(kids[i], lParam) && enum_children(kids[i], proc, lParam);
    if (kids) XFree(kids);
    return go;
}

BOOL EnumChildWindows(HWND hwnd, WNDENUMPROC proc, int lParam) {
    enum_children(hwnd, proc, lParam);
    return 1;
}

long SetParent(HWND child, HWND parent) {
    BEGIN;
    Window old = parent_of(child);
    XReparentWindow(dpy, child, parent ? (Window)parent : DefaultRootWindow(dpy), 0, 0);
    XSync(dpy, False);
    END;
    return old;
}

BOOL SetWindowPos(HWND hwnd, int after, int x, int y, int cx, int cy, unsigned flags) {
    (void)after;
    BEGIN;
    if (!(flags & 2)) XMoveWindow(dpy, hwnd, x, y);                 /* SWP_NOMOVE */
    if (!(flags & 1) && cx > 0 && cy > 0) XResizeWindow(dpy, hwnd, cx, cy); /* SWP_NOSIZE */
    if (flags & 0x40) XMapWindow(dpy, hwnd);                        /* SWP_SHOWWINDOW */
    if (flags & 0x80) XUnmapWindow(dpy, hwnd);                      /* SWP_HIDEWINDOW */
    XSync(dpy, False);
    END;
    return 1;
}

/* An HICON here is a libgdiplus GpBitmap (see shell32.c); destroying it disposes the image. */
BOOL DestroyIcon(void *icon) {
    void *gdip = dlopen("libgdiplus.so.0", RTLD_LAZY);
    if (!gdip) gdip = dlopen("libgdiplus.so", RTLD_LAZY);
    int (*dispose)(void *) = gdip ? (int (*)(void *))dlsym(gdip, "GdipDisposeImage") : NULL;
    return icon && dispose && dispose(icon) == 0;
}

BOOL ReleaseCapture(void) {
    BEGIN;
    XUngrabPointer(dpy, CurrentTime);
    XFlush(dpy);
    END;
    return 1;
}

static KeySym keysym_of(int vk) {
    if (vk >= 'A' && vk <= 'Z') return XK_a + (vk - 'A');
    if (vk >= '0' && vk <= '9') return XK_0 + (vk - '0');
    if (vk >= 0x70 && vk <= 0x87) return XK_F1 + (vk - 0x70);
    if (vk >= 0x60 && vk <= 0x69) return XK_KP_0 + (vk - 0x60);
    switch (vk) {
    case 0x08: return XK_BackSpace; case 0x09: return XK_Tab; case 0x0D: return XK_Return;
    case 0x10: return XK_Shift_L; case 0x11: return XK_Control_L; case 0x12: return XK_Alt_L;
    case 0x1B: return XK_Escape; case 0x20: return XK_space; case 0x21: return XK_Prior;
    case 0x22: return XK_Next; case 0x23: return XK_End; case 0x24: return XK_Home;
    case 0x25: return XK_Left; case 0x26: return XK_Up; case 0x27: return XK_Right;
    case 0x28: return XK_Down; case 0x2D: return XK_Insert; case 0x2E: return XK_Delete;
    }
    return NoSymbol;
}

static int is_down(Display *d, char keys[32], KeySym sym) {
    KeyCode kc = XKeysymToKeycode(d, sym);
    return kc && (keys[kc / 8] & (1 << (kc % 8)));
}

short GetAsyncKeyState(int vk) {
    char keys[32];
    BEGIN;
    XQueryKeymap(dpy, keys);
    int down = is_down(dpy, keys, keysym_of(vk));
    if (vk == 0x10) down |= is_down(dpy, keys, XK_Shift_R);
    if (vk == 0x11) down |= is_down(dpy, keys, XK_Control_R);
    if (vk == 0x12) down |= is_down(dpy, keys, XK_Alt_R);
    END;
    return down ? (short)0x8000 : 0;
}

void keybd_event(unsigned char vk, unsigned char scan, unsigned flags, unsigned long extra) {
    (void)scan; (void)extra;
    pthread_mutex_lock(&lock);
    if (open_display()) {
        KeyCode kc = XKeysymToKeycode(dpy, keysym_of(vk));
        if (kc) XTestFakeKeyEvent(dpy, kc, !(flags & 2), CurrentTime);   /* KEYEVENTF_KEYUP */
        XSync(dpy, False);
    }
    pthread_mutex_unlock(&lock);
}

/* Hotkeys: grabbed on the root window through a connection of their own, whose thread posts
 * WM_HOTKEY to the registering window on each press. */
static pthread_t hot_thread;
static struct { HWND hwnd; int id; unsigned mods; KeyCode kc; int vk, fs; } hot[32];
static int nhot;
static const unsigned extra_masks[] = { 0, LockMask, Mod2Mask, LockMask | Mod2Mask };

static unsigned x_mods(int fs) {
    return (fs & 1 ? Mod1Mask : 0) | (fs & 2 ? ControlMask : 0) | (fs & 4 ? ShiftMask : 0) | (fs & 8 ? Mod4Mask : 0);
}

static void *hot_loop(void *arg) {
    (void)arg;
    for (;;) {
        pthread_mutex_lock(&lock);
        while (XPending(hot_dpy)) {
            XEvent ev;
            XNextEvent(hot_dpy, &ev);
            if (ev.type != KeyPress) continue;
            unsigned state = ev.xkey.state & (ShiftMask | ControlMask | Mod1Mask | Mod4Mask);
            for (int i = 0; i < nhot; i++)
                if (hot[i].kc == ev.xkey.keycode && hot[i].mods == state)
                    post(hot_dpy, hot[i].hwnd, WM_HOTKEY, hot[i].id, hot[i].fs | (hot[i].vk << 16));
        }
        pthread_mutex_unlock(&lock);
        usleep(10000);
    }
    return NULL;
}

static void grab(int i, int on) {
    Window root = DefaultRootWindow(hot_dpy);
    for (int m = 0; m < 4; m++)
        if (on) XGrabKey(hot_dpy, hot[i].kc, hot[i].mods | extra_masks[m], root, False, GrabModeAsync, GrabModeAsync);
        else XUngrabKey(hot_dpy, hot[i].kc, hot[i].mods | extra_masks[m], root);
}

BOOL RegisterHotKey(HWND hwnd, int id, unsigned fs, unsigned vk) {
    BOOL ok = 0;
    pthread_mutex_lock(&lock);
    if (!hot_dpy) hot_dpy = connect();
    KeyCode kc = hot_dpy ? XKeysymToKeycode(hot_dpy, keysym_of(vk)) : 0;
    if (kc && nhot < 32) {
        ok = 1;
        for (int i = 0; i < nhot; i++) if (hot[i].kc == kc && hot[i].mods == x_mods(fs)) ok = 0;
        if (ok) {
            hot[nhot].hwnd = hwnd; hot[nhot].id = id; hot[nhot].mods = x_mods(fs);
            hot[nhot].kc = kc; hot[nhot].vk = vk; hot[nhot].fs = fs;
            x_error = 0;
            grab(nhot, 1);
            XSync(hot_dpy, False);
            if (x_error) { grab(nhot, 0); XSync(hot_dpy, False); ok = 0; }   /* held by another program */
            else if (nhot++ == 0 && !hot_thread) pthread_create(&hot_thread, NULL, hot_loop, NULL);
        }
    }
    pthread_mutex_unlock(&lock);
    return ok;
}

BOOL UnregisterHotKey(HWND hwnd, int id) {
    BOOL ok = 0;
    pthread_mutex_lock(&lock);
    for (int i = 0; i < nhot; i++)
        if (hot[i].hwnd == hwnd && hot[i].id == id) {
            grab(i, 0);
            XSync(hot_dpy, False);
            hot[i] = hot[--nhot];
            ok = 1;
            break;
        }
    pthread_mutex_unlock(&lock);
    return ok;
}
