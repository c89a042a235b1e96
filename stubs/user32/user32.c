/* Stand-in for the four Windows user32 functions that hAVscr calls (ShowCursor, RegisterHotKey,
 * UnregisterHotKey, GetLastInputInfo), which do not exist outside Windows. It works on the X
 * display named in DISPLAY through a connection and a thread of its own. Mono loads it through
 * the dllmap in hAVscr.exe.config. */
#include <X11/Xlib.h>
#include <X11/extensions/scrnsaver.h>
#include <poll.h>
#include <pthread.h>
#include <stdint.h>
#include <time.h>

#define WM_HOTKEY 0x312
#define MAX_HOTKEYS 8

typedef struct { uint32_t cbSize; uint32_t dwTime; } LASTINPUTINFO;
typedef struct { long hwnd; int id; int keycode; unsigned int mods; } HotKey;

static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;
static Display *dpy;
static HotKey hotkeys[MAX_HOTKEYS];
static int cursor_count;

/* Lock state (Caps Lock, Num Lock) does not change which hot key is pressed. */
static const unsigned int lock_masks[] = { 0, LockMask, Mod2Mask, LockMask | Mod2Mask };

static uint32_t tick_count(void)
{
    struct timespec ts;
    clock_gettime(CLOCK_MONOTONIC, &ts);
    return (uint32_t)(ts.tv_sec * 1000 + ts.tv_nsec / 1000000);
}

/* Called with lock held. */
static Display *display(void)
{
    if (!dpy) dpy = XOpenDisplay(NULL);
    return dpy;
}

/* Posts WM_HOTKEY the way Mono's X11 driver takes a posted message: a ClientMessage to the
 * window, sent with no event mask so it reaches the client that made the window. */
static void post_hotkey(const HotKey *hk)
{
    XEvent ev = { 0 };
    ev.xclient.type = ClientMessage;
    ev.xclient.window = hk->hwnd;
    ev.xclient.message_type = XInternAtom(dpy, "_SWF_PostMessageAtom", False);
    ev.xclient.format = 32;
    ev.xclient.data.l[0] = hk->hwnd;
    ev.xclient.data.l[1] = WM_HOTKEY;
    ev.xclient.data.l[2] = hk->id;
    XSendEvent(dpy, hk->hwnd, False, NoEventMask, &ev);
    XFlush(dpy);
}

static void *hotkey_thread(void *arg)
{
    struct pollfd pfd = { ConnectionNumber(dpy), POLLIN, 0 };
    for (;;) {
        pthread_mutex_lock(&lock);
        while (XPending(dpy)) {
            XEvent ev;
            XNextEvent(dpy, &ev);
            if (ev.type != KeyPress) continue;
            for (int i = 0; i < MAX_HOTKEYS; i++)
                if (hotkeys[i].hwnd && hotkeys[i].keycode == (int)ev.xkey.keycode &&
                    hotkeys[i].mods == (ev.xkey.state & ~(LockMask | Mod2Mask)))
                    post_hotkey(&hotkeys[i]);
        }
        pthread_mutex_unlock(&lock);
        poll(&pfd, 1, 200);
    }
    return arg;
}

static void grab(const HotKey *hk, int on)
{
    for (int i = 0; i < 4; i++) {
        if (on)
            XGrabKey(dpy, hk->keycode, hk->mods | lock_masks[i], DefaultRootWindow(dpy), False, GrabModeAsync, GrabModeAsync);
        else
            XUngrabKey(dpy, hk->keycode, hk->mods | lock_masks[i], DefaultRootWindow(dpy));
    }
    XFlush(dpy);
}

int ShowCursor(int bShow)
{
    return __sync_add_and_fetch(&cursor_count, bShow ? 1 : -1);
}

int RegisterHotKey(void *hwnd, int id, int fsModifiers, int vk)
{
    static pthread_t thread;
    int result = 0;
    pthread_mutex_lock(&lock);
    for (int i = 0; display() && i < MAX_HOTKEYS; i++) {
        if (hotkeys[i].hwnd) continue;
        /* Virtual keys 'A'..'Z' are the keysyms 'a'..'z'; digits are the same in both. */
        KeySym sym = (vk >= 'A' && vk <= 'Z') ? vk + 32 : vk;
        HotKey hk = { (long)hwnd, id, XKeysymToKeycode(dpy, sym),
            (fsModifiers & 1 ? Mod1Mask : 0) | (fsModifiers & 2 ? ControlMask : 0) |
            (fsModifiers & 4 ? ShiftMask : 0) | (fsModifiers & 8 ? Mod4Mask : 0) };
        if (!hk.keycode) break;
        hotkeys[i] = hk;
        grab(&hk, 1);
        if (!thread) pthread_create(&thread, NULL, hotkey_thread, NULL);
        result = 1;
        break;
    }
    pthread_mutex_unlock(&lock);
    return result;
}

int UnregisterHotKey(void *hwnd, int id)
{
    int result = 0;
    pthread_mutex_lock(&lock);
    for (int i = 0; i < MAX_HOTKEYS; i++) {
        if (!hotkeys[i].hwnd || hotkeys[i].hwnd != (long)hwnd || hotkeys[i].id != id) continue;
        grab(&hotkeys[i], 0);
        hotkeys[i].hwnd = 0;
        result = 1;
    }
    pthread_mutex_unlock(&lock);
    return result;
}

/* dwTime is the tick count of the last input: "now - idle" when an input came since the last
 * query (idle is shorter than the time between the two queries), else the value given before,
 * so that the clock's wobble does not read as input. */
int GetLastInputInfo(LASTINPUTINFO *plii)
{
    static uint32_t last_query, last_input;
    static XScreenSaverInfo *info;
    int result = 0;
    pthread_mutex_lock(&lock);
    if (display() && !info) info = XScreenSaverAllocInfo();
    if (info && XScreenSaverQueryInfo(dpy, DefaultRootWindow(dpy), info)) {
        uint32_t now = tick_count();
        if (!last_query || info->idle < now - last_query) last_input = now - info->idle;
        last_query = now;
        plii->dwTime = last_input;
        result = 1;
    }
    pthread_mutex_unlock(&lock);
    return result;
}
