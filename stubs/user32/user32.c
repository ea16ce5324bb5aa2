/*
 * user32.c - stand-in for the Windows DLLs user32.dll and gdi32.dll, for running FSXNative3D
 * under Mono on X11. It exports exactly the Windows API functions that frmMain declares and does
 * their work on the X display with Xlib and XTest (window handles are X window ids).
 * It is written in C because Visual Basic cannot export native functions (vbc refuses
 * UnmanagedCallersOnly, BC37316). On Windows the real user32.dll and gdi32.dll are used instead.
 *
 * Build: gcc -shared -fPIC -O2 -o libuser32.so user32.c -lX11 -lXtst
 * Mono finds it through the dllmap in FSXNative3D.exe.config beside the exe.
 * One X connection is kept for all calls: call from one thread (the UI thread).
 */
#include <X11/Xlib.h>
#include <X11/Xutil.h>
#include <X11/Xatom.h>
#include <X11/extensions/XTest.h>
#include <stdint.h>
#include <string.h>
#include <strings.h>

typedef intptr_t HWND;
typedef int BOOL;
typedef BOOL (*WNDENUMPROC)(HWND hwnd, intptr_t lParam);

static Display *dpy;                         /* our own connection, opened once and kept */
static int (*old_handler)(Display *, XErrorEvent *);

static int ignore_error(Display *d, XErrorEvent *e) { (void)d; (void)e; return 0; }

/* A stale or foreign window id must not end the process: ignore X errors during our calls
   and give the error handler (Mono's) back afterwards. */
static Display *begin(void)
{
    if (!dpy) dpy = XOpenDisplay(NULL);
    if (dpy) old_handler = XSetErrorHandler(ignore_error);
    return dpy;
}

static void end(void)
{
    XSync(dpy, False);
    XSetErrorHandler(old_handler);
}

/* Copies at most size-1 bytes of s and a terminating NUL, like Windows; returns the length. */
static int copy(char *buf, int size, const char *s, size_t n)
{
    int len = s ? (n < (size_t)size ? (int)n : size - 1) : 0;
    if (len) memcpy(buf, s, len);
    buf[len] = 0;
    return len;
}

/* The window's title: _NET_WM_NAME (UTF-8) if set, else WM_NAME. Returns the length. */
static int get_title(Window w, char *buf, int size)
{
    Atom type; int format, len; unsigned long n, after; unsigned char *data = NULL; char *name = NULL;
    if (XGetWindowProperty(dpy, w, XInternAtom(dpy, "_NET_WM_NAME", False), 0, 1024, False,
                           XInternAtom(dpy, "UTF8_STRING", False), &type, &format, &n, &after,
                           &data) == Success && data && n > 0 && format == 8)
        len = copy(buf, size, (char *)data, n);
    else
        len = XFetchName(dpy, w, &name) && name ? copy(buf, size, name, strlen(name)) : copy(buf, size, NULL, 0);
    if (data) XFree(data);
    if (name) XFree(name);
    return len;
}

/* The window's WM_CLASS class part (res_class). Returns the length. */
static int get_class(Window w, char *buf, int size)
{
    XClassHint hint = { NULL, NULL };
    int len = XGetClassHint(dpy, w, &hint) && hint.res_class
              ? copy(buf, size, hint.res_class, strlen(hint.res_class)) : copy(buf, size, NULL, 0);
    if (hint.res_name) XFree(hint.res_name);
    if (hint.res_class) XFree(hint.res_class);
    return len;
}

/* Depth first over the window tree: the parent's children first, then their descendants. */
static Window find(Window parent, const char *cls, const char *title)
{
    Window root, par, *kids = NULL, found = 0;
    unsigned int n, i;
    char buf[512];
    if (!XQueryTree(dpy, parent, &root, &par, &kids, &n)) return 0;
    for (i = 0; i < n && !found; i++)
        if ((!title || (get_title(kids[i], buf, sizeof buf) && strcmp(buf, title) == 0)) &&
            (!cls || (get_class(kids[i], buf, sizeof buf) && strcasecmp(buf, cls) == 0)))
            found = kids[i];
    for (i = 0; i < n && !found; i++) found = find(kids[i], cls, title);
    if (kids) XFree(kids);
    return found;
}

HWND FindWindowA(const char *lpClassName, const char *lpWindowName)
{
    Window w;
    if (!begin()) return 0;
    w = find(DefaultRootWindow(dpy), lpClassName, lpWindowName);
    end();
    return (HWND)w;
}

BOOL MoveWindow(HWND hWnd, int x, int y, int nWidth, int nHeight, BOOL bRepaint)
{
    (void)bRepaint;
    if (!hWnd || nWidth <= 0 || nHeight <= 0 || !begin()) return 0;
    XMoveResizeWindow(dpy, (Window)hWnd, x, y, (unsigned)nWidth, (unsigned)nHeight);
    end();
    return 1;
}

/* SW_HIDE 0, SW_SHOWMINIMIZED 2, SW_MAXIMIZE 3, SW_MINIMIZE 6; anything else shows the window.
   Returns whether it was visible before, like Windows. */
BOOL ShowWindow(HWND hWnd, int nCmdShow)
{
    XWindowAttributes a;
    BOOL was = 0;
    Window w = (Window)hWnd;
    if (!hWnd || !begin()) return 0;
    if (XGetWindowAttributes(dpy, w, &a)) {
        was = a.map_state == IsViewable;
        if (nCmdShow == 0) XUnmapWindow(dpy, w);
        else if (nCmdShow == 2 || nCmdShow == 6) XIconifyWindow(dpy, w, XScreenNumberOfScreen(a.screen));
        else {
            if (nCmdShow == 3)       /* the whole screen it is on (X screen = root window) */
                XMoveResizeWindow(dpy, w, 0, 0, WidthOfScreen(a.screen), HeightOfScreen(a.screen));
            XMapRaised(dpy, w);
        }
    }
    end();
    return was;
}

typedef struct { int left, top, right, bottom; } RECT;

BOOL GetWindowRect(HWND hWnd, RECT *lpRect)
{
    XWindowAttributes a;
    Window child;
    int x, y, ok = 0;
    if (!hWnd || !lpRect || !begin()) return 0;
    if (XGetWindowAttributes(dpy, (Window)hWnd, &a) &&
        XTranslateCoordinates(dpy, (Window)hWnd, a.root, 0, 0, &x, &y, &child)) {
        lpRect->left = x; lpRect->top = y;                               /* Right/Bottom exclusive */
        lpRect->right = x + a.width; lpRect->bottom = y + a.height;
        ok = 1;
    }
    end();
    return ok;
}

/* All descendants, depth first; stops when the callback returns FALSE. */
static int enum_children(Window parent, WNDENUMPROC cb, intptr_t lParam)
{
    Window root, par, *kids = NULL;
    unsigned int n, i;
    int go = 1;
    if (!XQueryTree(dpy, parent, &root, &par, &kids, &n)) return 1;
    for (i = 0; i < n && go; i++) {
        XSync(dpy, False);
        XSetErrorHandler(old_handler);           /* the callback may call back into us */
        go = cb((HWND)kids[i], lParam);
        old_handler = XSetErrorHandler(ignore_error);
        if (go) go = enum_children(kids[i], cb, lParam);
    }
    if (kids) XFree(kids);
    return go;
}

BOOL EnumChildWindows(HWND hWndParent, WNDENUMPROC lpEnumFunc, intptr_t lParam)
{
    if (!lpEnumFunc || !begin()) return 0;
    enum_children(hWndParent ? (Window)hWndParent : DefaultRootWindow(dpy), lpEnumFunc, lParam);
    end();
    return 1;
}

int GetClassNameA(HWND hWnd, char *lpClassName, int nMaxCount)
{
    int len;
    if (!lpClassName || nMaxCount <= 0 || !begin()) return 0;
    len = get_class((Window)hWnd, lpClassName, nMaxCount);
    end();
    return len;
}

int GetWindowTextA(HWND hWnd, char *lpString, int nMaxCount)
{
    int len;
    if (!lpString || nMaxCount <= 0 || !begin()) return 0;
    len = get_title((Window)hWnd, lpString, nMaxCount);
    end();
    return len;
}

/* A DC is the window it belongs to (the root window for the screen): a non-zero handle. */
intptr_t GetWindowDC(HWND hWnd)
{
    if (!begin()) return 0;
    end();
    return hWnd ? hWnd : (intptr_t)DefaultRootWindow(dpy);
}

int ReleaseDC(HWND hWnd, intptr_t hDC) { (void)hWnd; (void)hDC; return 1; }

static unsigned channel(unsigned long pixel, unsigned long mask)
{
    int bits = 0;
    if (!mask) return 0;
    while (!(mask & 1)) { mask >>= 1; pixel >>= 1; }
    while (mask >> bits) bits++;
    pixel &= mask;
    return bits >= 8 ? (unsigned)(pixel >> (bits - 8)) : (unsigned)(pixel * 255 / mask);
}

/* The pixel at (x, y) of the DC's window, read from the screen, as 0x00BBGGRR. */
uint32_t GetPixel(intptr_t hdc, int nXPos, int nYPos)
{
    uint32_t color = 0xFFFFFFFFu;                                        /* CLR_INVALID */
    Window root, child;
    XImage *img;
    Visual *v;
    int x, y;
    if (!hdc || !begin()) return color;
    root = DefaultRootWindow(dpy);
    v = DefaultVisual(dpy, DefaultScreen(dpy));
    if (XTranslateCoordinates(dpy, (Window)hdc, root, nXPos, nYPos, &x, &y, &child) &&
        x >= 0 && y >= 0 && x < DisplayWidth(dpy, DefaultScreen(dpy)) &&
        y < DisplayHeight(dpy, DefaultScreen(dpy)) &&
        (img = XGetImage(dpy, root, x, y, 1, 1, AllPlanes, ZPixmap)) != NULL) {
        unsigned long p = XGetPixel(img, 0, 0);
        color = channel(p, v->red_mask) | channel(p, v->green_mask) << 8 |
                channel(p, v->blue_mask) << 16;
        XDestroyImage(img);
    }
    end();
    return color;
}

/* MOUSEEVENTF_MOVE 1, LEFTDOWN 2, LEFTUP 4, RIGHTDOWN 8, RIGHTUP 0x10, ABSOLUTE 0x8000
   (0..65535 over the screen). Buttons act at the pointer. */
void mouse_event(int dwFlags, int dx, int dy, int cButtons, int dwExtraInfo)
{
    (void)cButtons; (void)dwExtraInfo;
    if (!begin()) return;
    if (dwFlags & 1) {
        if (dwFlags & 0x8000)
            XTestFakeMotionEvent(dpy, -1, (int)((long)dx * DisplayWidth(dpy, DefaultScreen(dpy)) / 65536),
                                 (int)((long)dy * DisplayHeight(dpy, DefaultScreen(dpy)) / 65536), CurrentTime);
        else
            XTestFakeRelativeMotionEvent(dpy, dx, dy, CurrentTime);
    }
    if (dwFlags & 2) XTestFakeButtonEvent(dpy, 1, True, CurrentTime);
    if (dwFlags & 4) XTestFakeButtonEvent(dpy, 1, False, CurrentTime);
    if (dwFlags & 8) XTestFakeButtonEvent(dpy, 3, True, CurrentTime);
    if (dwFlags & 0x10) XTestFakeButtonEvent(dpy, 3, False, CurrentTime);
    end();
}
