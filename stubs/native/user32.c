/* Stand-in for the Windows user32 calls the project makes ("user32"): RegisterHotKey and
 * UnregisterHotKey as global hotkeys under X11. The key is grabbed with its modifiers on the root
 * window of $DISPLAY; on a press the registered window gets WM_HOTKEY (0x312) with the id as
 * wParam, posted as Mono's "_SWF_PostMessageAtom" client message. Without a display,
 * registration fails as on a system without hotkeys. */
#include <X11/Xlib.h>
#include <X11/keysym.h>
#include <pthread.h>
#include <poll.h>
#include <string.h>

#define MOD_ALT 1
#define MOD_CONTROL 2
#define MOD_SHIFT 4
#define MAX_KEYS 64

static struct { long hwnd; int id, vk, mods; unsigned int keycode, mask; } keys[MAX_KEYS];
static Display *dpy;
static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;
static pthread_t thread;
static Atom post_atom;
/* NumLock and CapsLock must not stop a hotkey, so each grab is repeated with them. */
static const unsigned int lock_masks[] = {0, LockMask, Mod2Mask, LockMask | Mod2Mask};

static int ignore_errors(Display *d, XErrorEvent *e) { return 0; }

static void on_key(XKeyEvent *ev)
{
    unsigned int state = ev->state & (ShiftMask | ControlMask | Mod1Mask);
    int i;
    for (i = 0; i < MAX_KEYS; i++) {
        if (keys[i].hwnd && keys[i].keycode == ev->keycode && keys[i].mask == state) {
            XEvent msg;
            memset(&msg, 0, sizeof msg);
            msg.xclient.type = ClientMessage;
            msg.xclient.window = keys[i].hwnd;
            msg.xclient.message_type = post_atom;
            msg.xclient.format = 32;
            msg.xclient.data.l[0] = keys[i].hwnd;
            msg.xclient.data.l[1] = 0x312;
            msg.xclient.data.l[2] = keys[i].id;
            msg.xclient.data.l[3] = (long)keys[i].vk << 16 | keys[i].mods;
            XSendEvent(dpy, keys[i].hwnd, False, 0, &msg);
            XFlush(dpy);
        }
    }
}

static void *event_loop(void *arg)
{
    struct pollfd p = { ConnectionNumber(dpy), POLLIN, 0 };
    for (;;) {
        pthread_mutex_lock(&lock);
        while (XPending(dpy)) {
            XEvent ev;
            XNextEvent(dpy, &ev);
            if (ev.type != KeyPress) continue;
            /* The grab that took the press ends at once, so the releases that follow (a modifier
             * let go before the key, say) reach the window that has the focus. */
            XUngrabKeyboard(dpy, ev.xkey.time);
            on_key(&ev.xkey);
        }
        pthread_mutex_unlock(&lock);
        poll(&p, 1, 100);
    }
    return NULL;
}

static int open_display(void)
{
    if (dpy) return 1;
    if (!(dpy = XOpenDisplay(NULL))) return 0;
    XSetErrorHandler(ignore_errors);
    post_atom = XInternAtom(dpy, "_SWF_PostMessageAtom", False);
    pthread_create(&thread, NULL, event_loop, NULL);
    return 1;
}

static void grab(int i, int on)
{
    Window root = DefaultRootWindow(dpy);
    unsigned int j;
    for (j = 0; j < sizeof lock_masks / sizeof *lock_masks; j++) {
        if (on) XGrabKey(dpy, keys[i].keycode, keys[i].mask | lock_masks[j], root, False, GrabModeAsync, GrabModeAsync);
        else XUngrabKey(dpy, keys[i].keycode, keys[i].mask | lock_masks[j], root);
    }
    XSync(dpy, False);
}

/* vk: a Windows virtual-key code; the F-keys, letters and digits are mapped. */
static KeySym keysym_of(int vk)
{
    if (vk >= 0x70 && vk <= 0x87) return XK_F1 + (vk - 0x70);
    if ((vk >= 'A' && vk <= 'Z') || (vk >= '0' && vk <= '9')) return vk | 0x20 * (vk >= 'A');
    return NoSymbol;
}

int RegisterHotKey(void *hwnd, int id, int mods, int vk)
{
    int i, ok = 0;
    KeySym sym = keysym_of(vk);
    if (sym == NoSymbol || !open_display()) return 0;
    pthread_mutex_lock(&lock);
    for (i = 0; i < MAX_KEYS && keys[i].hwnd; i++) ;
    if (i < MAX_KEYS && (keys[i].keycode = XKeysymToKeycode(dpy, sym)) != 0) {
        keys[i].hwnd = (long)hwnd;
        keys[i].id = id;
        keys[i].vk = vk;
        keys[i].mods = mods;
        keys[i].mask = (mods & MOD_SHIFT ? ShiftMask : 0) | (mods & MOD_CONTROL ? ControlMask : 0) | (mods & MOD_ALT ? Mod1Mask : 0);
        grab(i, 1);
        ok = 1;
    }
    pthread_mutex_unlock(&lock);
    return ok;
}

int UnregisterHotKey(void *hwnd, int id)
{
    int i, ok = 0;
    if (!dpy) return 0;
    pthread_mutex_lock(&lock);
    for (i = 0; i < MAX_KEYS; i++) {
        if (keys[i].hwnd == (long)hwnd && keys[i].id == id) {
            grab(i, 0);
            keys[i].hwnd = 0;
            ok = 1;
        }
    }
    pthread_mutex_unlock(&lock);
    return ok;
}
