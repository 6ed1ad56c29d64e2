/*
 * Stand-in for the parts of Windows' user32.dll that ImagePrint calls, for Mono on an X display.
 * Mono loads it as libuser32.so for DllImport "user32.dll". Window handles are X window ids, as
 * Mono's X11 driver uses them. A registered hot key is a key grab on the root window; when it is
 * pressed, WM_HOTKEY is posted to the registered window through Mono's "_SWF_PostMessageAtom"
 * client message. X errors on this library's own connection are ignored.
 */
#include <X11/Xlib.h>
#include <X11/Xatom.h>
#include <X11/keysym.h>
#include <pthread.h>
#include <poll.h>
#include <string.h>
#include <stdlib.h>

#define WM_HOTKEY 0x0312
#define MAX_HOTKEYS 16

typedef struct { int left, top, right, bottom; } RECT;
typedef struct { Window hwnd; int id; KeyCode code; unsigned int mods; } hotkey_t;

static Display *dpy;
static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;
static XErrorHandler previous_handler;
static hotkey_t hotkeys[MAX_HOTKEYS];
static int hotkey_count;

static int on_error(Display *d, XErrorEvent *e)
{
    if (d == dpy || previous_handler == NULL)
        return 0;
    return previous_handler(d, e);
}

static void *listen_hotkeys(void *unused);

/* Opens this library's own connection on first use; called with the lock held. */
static Display *display(void)
{
    if (dpy == NULL) {
        dpy = XOpenDisplay(NULL);
        if (dpy == NULL)
            return NULL;
        previous_handler = XSetErrorHandler(on_error);
        pthread_t thread;
        pthread_create(&thread, NULL, listen_hotkeys, NULL);
        pthread_detach(thread);
    }
    return dpy;
}

/* The child of the root window that holds w, or 0. */
static Window toplevel(Window w)
{
    Window root, parent, *children;
    unsigned int n;
    while (w != 0 && XQueryTree(dpy, w, &root, &parent, &children, &n)) {
        if (children)
            XFree(children);
        if (parent == root)
            return w;
        w = parent;
    }
    return 0;
}

static int has_title(Window w, const char *title)
{
    int found = 0;
    Atom utf8 = XInternAtom(dpy, "UTF8_STRING", False);
    Atom type;
    int format;
    unsigned long count, after;
    unsigned char *name = NULL;
    char *plain = NULL;
    if (XGetWindowProperty(dpy, w, XInternAtom(dpy, "_NET_WM_NAME", False), 0, 1024, False, utf8,
                           &type, &format, &count, &after, &name) == Success && name != NULL) {
        found = strcmp((char *)name, title) == 0;
        XFree(name);
    }
    if (!found && XFetchName(dpy, w, &plain) && plain != NULL) {
        found = strcmp(plain, title) == 0;
        XFree(plain);
    }
    return found;
}

Window FindWindow(const char *class_name, const char *title)
{
    Window result = 0, root, parent, *children = NULL;
    unsigned int n;
    (void)class_name;
    pthread_mutex_lock(&lock);
    if (title != NULL && display() != NULL &&
        XQueryTree(dpy, DefaultRootWindow(dpy), &root, &parent, &children, &n)) {
        for (unsigned int i = n; i > 0 && result == 0; i--)
            if (has_title(children[i - 1], title))
                result = children[i - 1];
        if (children)
            XFree(children);
    }
    pthread_mutex_unlock(&lock);
    return result;
}

int SetForegroundWindow(Window hwnd)
{
    int ok = 0;
    pthread_mutex_lock(&lock);
    if (display() != NULL) {
        Window top = toplevel(hwnd);
        if (top != 0) {
            XRaiseWindow(dpy, top);
            XSetInputFocus(dpy, hwnd, RevertToParent, CurrentTime);
            XSync(dpy, False);
            ok = 1;
        }
    }
    pthread_mutex_unlock(&lock);
    return ok;
}

Window GetForegroundWindow(void)
{
    Window focus = 0, top = 0;
    int revert;
    pthread_mutex_lock(&lock);
    if (display() != NULL) {
        XGetInputFocus(dpy, &focus, &revert);
        if (focus != None && focus != PointerRoot)
            top = toplevel(focus);
    }
    pthread_mutex_unlock(&lock);
    return top;
}

/* On X a window is its own drawable, so the window stands for its device context. */
Window GetWindowDC(Window hwnd)
{
    return hwnd;
}

/* The device context is the window itself, so there is nothing to release. */
int ReleaseDC(Window hwnd, Window hdc)
{
    return 1;
}

int GetWindowRect(Window hwnd, RECT *rect)
{
    int ok = 0;
    XWindowAttributes attributes;
    Window child;
    int x, y;
    pthread_mutex_lock(&lock);
    if (display() != NULL && XGetWindowAttributes(dpy, hwnd, &attributes) &&
        XTranslateCoordinates(dpy, hwnd, attributes.root, 0, 0, &x, &y, &child)) {
        rect->left = x;
        rect->top = y;
        rect->right = x + attributes.width;
        rect->bottom = y + attributes.height;
        ok = 1;
    }
    pthread_mutex_unlock(&lock);
    return ok;
}

static unsigned int x_modifiers(unsigned int modifiers)
{
    return (modifiers & 1 ? Mod1Mask : 0) | (modifiers & 2 ? ControlMask : 0) |
           (modifiers & 4 ? ShiftMask : 0) | (modifiers & 8 ? Mod4Mask : 0);
}

/* Grabs or releases the key with and without Caps Lock and Num Lock. */
static void grab(hotkey_t *k, int on)
{
    static const unsigned int locks[] = { 0, LockMask, Mod2Mask, LockMask | Mod2Mask };
    for (int i = 0; i < 4; i++) {
        if (on)
            XGrabKey(dpy, k->code, k->mods | locks[i], DefaultRootWindow(dpy), False, GrabModeAsync, GrabModeAsync);
        else
            XUngrabKey(dpy, k->code, k->mods | locks[i], DefaultRootWindow(dpy));
    }
    XSync(dpy, False);
}

int RegisterHotKey(Window hwnd, int id, unsigned int modifiers, unsigned int vk)
{
    int ok = 0;
    pthread_mutex_lock(&lock);
    if (display() != NULL && hotkey_count < MAX_HOTKEYS) {
        KeySym sym = vk == 0x2C ? XK_Print : vk;  /* VK_SNAPSHOT; letters and digits are their keysyms */
        hotkey_t k = { hwnd, id, XKeysymToKeycode(dpy, sym), x_modifiers(modifiers) };
        if (k.code != 0) {
            hotkeys[hotkey_count++] = k;
            grab(&k, 1);
            ok = 1;
        }
    }
    pthread_mutex_unlock(&lock);
    return ok;
}

int UnregisterHotKey(Window hwnd, int id)
{
    int ok = 0;
    pthread_mutex_lock(&lock);
    for (int i = 0; i < hotkey_count; i++) {
        if (hotkeys[i].hwnd == hwnd && hotkeys[i].id == id) {
            grab(&hotkeys[i], 0);
            hotkeys[i] = hotkeys[--hotkey_count];
            ok = 1;
            break;
        }
    }
    pthread_mutex_unlock(&lock);
    return ok;
}

static void post_hotkey(hotkey_t *k)
{
    XEvent event;
    memset(&event, 0, sizeof event);
    event.xclient.type = ClientMessage;
    event.xclient.window = k->hwnd;
    event.xclient.message_type = XInternAtom(dpy, "_SWF_PostMessageAtom", False);
    event.xclient.format = 32;
    event.xclient.data.l[0] = (long)k->hwnd;
    event.xclient.data.l[1] = WM_HOTKEY;
    event.xclient.data.l[2] = k->id;
    event.xclient.data.l[3] = 0;
    XSendEvent(dpy, k->hwnd, False, NoEventMask, &event);
    XFlush(dpy);
}

static void *listen_hotkeys(void *unused)
{
    struct pollfd fd;
    (void)unused;
    pthread_mutex_lock(&lock);
    fd.fd = ConnectionNumber(dpy);
    fd.events = POLLIN;
    for (;;) {
        while (XPending(dpy)) {
            XEvent event;
            XNextEvent(dpy, &event);
            if (event.type != KeyPress)
                continue;
            unsigned int mods = event.xkey.state & (ShiftMask | ControlMask | Mod1Mask | Mod4Mask);
            for (int i = 0; i < hotkey_count; i++)
                if (hotkeys[i].code == event.xkey.keycode && hotkeys[i].mods == mods)
                    post_hotkey(&hotkeys[i]);
        }
        pthread_mutex_unlock(&lock);
        poll(&fd, 1, 100);
        pthread_mutex_lock(&lock);
    }
    return NULL;
}
