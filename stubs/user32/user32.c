/*
 * Stand-in for Windows' user32.dll: the functions that SyraRix declares, doing their work on the
 * X display (DISPLAY) instead of Windows' input system. Keys are pressed through the XTest
 * extension, key state is read from the display, and a registered hotkey is a key grab whose
 * press is posted to the registering window as WM_HOTKEY, through the ClientMessage of type
 * _SWF_PostMessageAtom that Mono's X11 driver turns into a posted message.
 * Built as libuser32.so beside SyraRix.exe (see the README).
 */
#include <X11/Xlib.h>
#include <X11/keysym.h>
#include <X11/extensions/XTest.h>
#include <pthread.h>
#include <stdint.h>
#include <string.h>
#include <unistd.h>

#define WM_HOTKEY 0x312
#define MOD_ALT 1
#define MOD_CONTROL 2
#define MOD_SHIFT 4
#define MOD_WIN 8
#define MAX_HOTKEYS 64

typedef struct {
    uint16_t wVk, wScan;
    uint32_t dwFlags, dwTime;
    uintptr_t dwExtraInfo;
    uint32_t pad1, pad2;
} KEYBDINPUT;

typedef struct {
    uint32_t type;
    KEYBDINPUT ki;
} INPUT;

typedef struct {
    int used, id, vk;
    unsigned int mods;
    KeyCode keycode;
    Window hwnd;
} Hotkey;

static pthread_mutex_t g_lock = PTHREAD_MUTEX_INITIALIZER;
static Display *g_input;   /* key presses and key state */
static Display *g_hotkeys; /* grabs, read by the hotkey thread */
static int g_thread_started;
static Hotkey g_table[MAX_HOTKEYS];

static Display *input_display(void)
{
    if (!g_input) g_input = XOpenDisplay(NULL);
    return g_input;
}

/* A Windows virtual-key code as an X keysym, for a US layout. */
static KeySym vk_to_keysym(int vk)
{
    static const struct { int vk; KeySym sym; } table[] = {
        {0x08, XK_BackSpace}, {0x09, XK_Tab}, {0x0D, XK_Return}, {0x10, XK_Shift_L},
        {0x11, XK_Control_L}, {0x12, XK_Alt_L}, {0x14, XK_Caps_Lock}, {0x1B, XK_Escape},
        {0x20, XK_space}, {0x90, XK_Num_Lock}, {0xA0, XK_Shift_L}, {0xA1, XK_Shift_R},
        {0xA2, XK_Control_L}, {0xA3, XK_Control_R}, {0xA4, XK_Alt_L}, {0xA5, XK_Alt_R},
        {0x5B, XK_Super_L}, {0xBA, XK_semicolon}, {0xBB, XK_equal}, {0xBC, XK_comma},
        {0xBD, XK_minus}, {0xBE, XK_period}, {0xBF, XK_slash}, {0xC0, XK_grave},
        {0xDB, XK_bracketleft}, {0xDC, XK_backslash}, {0xDD, XK_bracketright}, {0xDE, XK_apostrophe},
    };
    size_t i;
    if (vk >= 'A' && vk <= 'Z') return XK_a + (vk - 'A');
    if (vk >= '0' && vk <= '9') return XK_0 + (vk - '0');
    if (vk >= 0x60 && vk <= 0x69) return XK_KP_0 + (vk - 0x60);
    if (vk >= 0x70 && vk <= 0x87) return XK_F1 + (vk - 0x70);
    for (i = 0; i < sizeof table / sizeof table[0]; i++)
        if (table[i].vk == vk) return table[i].sym;
    return NoSymbol;
}

unsigned int SendInput(unsigned int count, INPUT *inputs, int size)
{
    unsigned int i, sent = 0;
    pthread_mutex_lock(&g_lock);
    Display *dpy = input_display();
    for (i = 0; dpy && i < count; i++) {
        INPUT *in = (INPUT *)((char *)inputs + (size_t)i * size);
        KeySym sym = vk_to_keysym(in->ki.wVk);
        KeyCode code = sym == NoSymbol ? 0 : XKeysymToKeycode(dpy, sym);
        if (in->type != 1 || !code) continue;
        XTestFakeKeyEvent(dpy, code, (in->ki.dwFlags & 2) ? False : True, CurrentTime);
        sent++;
    }
    if (dpy) XFlush(dpy);
    pthread_mutex_unlock(&g_lock);
    return sent;
}

/* The low bit is the toggle of Caps Lock and Num Lock; the high bit a held modifier. */
short GetKeyState(int vk)
{
    Window root, child;
    int rx, ry, wx, wy;
    unsigned int mask = 0;
    short state = 0;
    pthread_mutex_lock(&g_lock);
    Display *dpy = input_display();
    if (dpy) XQueryPointer(dpy, DefaultRootWindow(dpy), &root, &child, &rx, &ry, &wx, &wy, &mask);
    pthread_mutex_unlock(&g_lock);
    switch (vk) {
    case 0x14: state = (mask & LockMask) ? 1 : 0; break;
    case 0x90: state = (mask & Mod2Mask) ? 1 : 0; break;
    case 0x10: state = (mask & ShiftMask) ? (short)0x8000 : 0; break;
    case 0x11: state = (mask & ControlMask) ? (short)0x8000 : 0; break;
    case 0x12: state = (mask & Mod1Mask) ? (short)0x8000 : 0; break;
    }
    return state;
}

int GetForegroundWindow(void)
{
    Window focus = 0;
    int revert;
    pthread_mutex_lock(&g_lock);
    Display *dpy = input_display();
    if (dpy) XGetInputFocus(dpy, &focus, &revert);
    pthread_mutex_unlock(&g_lock);
    return (int)focus;
}

int GetWindowThreadProcessId(int hwnd, int *pid)
{
    if (pid) *pid = 0;
    return 1;
}

/* Always the US English layout. */
int GetKeyboardLayout(int thread)
{
    return 0x04090409;
}

short VkKeyScanExA(unsigned char ch, int layout)
{
    static const char shifted_digits[] = ")!@#$%^&*(";
    static const struct { char plain, shifted; short vk; } oem[] = {
        {';', ':', 0xBA}, {'=', '+', 0xBB}, {',', '<', 0xBC}, {'-', '_', 0xBD}, {'.', '>', 0xBE},
        {'/', '?', 0xBF}, {'`', '~', 0xC0}, {'[', '{', 0xDB}, {'\\', '|', 0xDC}, {']', '}', 0xDD},
        {'\'', '"', 0xDE},
    };
    size_t i;
    const char *p;
    if (ch >= 'a' && ch <= 'z') return 'A' + (ch - 'a');
    if (ch >= 'A' && ch <= 'Z') return 0x100 | ch;
    if (ch >= '0' && ch <= '9') return ch;
    if (ch == ' ' || ch == '\t' || ch == '\r') return ch == '\r' ? 0x0D : ch;
    if (ch && (p = strchr(shifted_digits, ch)) != NULL) return 0x100 | ('0' + (p - shifted_digits));
    for (i = 0; i < sizeof oem / sizeof oem[0]; i++) {
        if (oem[i].plain == ch) return oem[i].vk;
        if (oem[i].shifted == ch) return 0x100 | oem[i].vk;
    }
    return -1;
}

/* The scan code of a virtual key: the X keycode less 8, as the evdev keymap numbers them. */
int MapVirtualKeyExA(int code, int type, int layout)
{
    int scan = 0;
    pthread_mutex_lock(&g_lock);
    Display *dpy = input_display();
    KeySym sym = vk_to_keysym(code);
    if (dpy && sym != NoSymbol) scan = XKeysymToKeycode(dpy, sym) - 8;
    pthread_mutex_unlock(&g_lock);
    return scan < 0 ? 0 : scan;
}

static unsigned int x_modifiers(unsigned int mods)
{
    return ((mods & MOD_ALT) ? Mod1Mask : 0) | ((mods & MOD_CONTROL) ? ControlMask : 0) |
           ((mods & MOD_SHIFT) ? ShiftMask : 0) | ((mods & MOD_WIN) ? Mod4Mask : 0);
}

/* The same grab with and without Caps Lock and Num Lock, so that they do not hide the key. */
static void grab(Hotkey *hk, int on)
{
    static const unsigned int locks[] = {0, LockMask, Mod2Mask, LockMask | Mod2Mask};
    Window root = DefaultRootWindow(g_hotkeys);
    size_t i;
    for (i = 0; i < 4; i++) {
        if (on) XGrabKey(g_hotkeys, hk->keycode, hk->mods | locks[i], root, False, GrabModeAsync, GrabModeAsync);
        else XUngrabKey(g_hotkeys, hk->keycode, hk->mods | locks[i], root);
    }
    XSync(g_hotkeys, False);
}

static void post_hotkey(Hotkey *hk)
{
    XEvent ev;
    memset(&ev, 0, sizeof ev);
    ev.xclient.type = ClientMessage;
    ev.xclient.window = hk->hwnd;
    ev.xclient.message_type = XInternAtom(g_hotkeys, "_SWF_PostMessageAtom", False);
    ev.xclient.format = 32;
    ev.xclient.data.l[0] = (long)hk->hwnd;
    ev.xclient.data.l[1] = WM_HOTKEY;
    ev.xclient.data.l[2] = hk->id;
    ev.xclient.data.l[3] = (long)((hk->vk << 16) | 0);
    XSendEvent(g_hotkeys, hk->hwnd, False, NoEventMask, &ev);
    XFlush(g_hotkeys);
}

static void *hotkey_thread(void *arg)
{
    const unsigned int relevant = ShiftMask | ControlMask | Mod1Mask | Mod4Mask;
    for (;;) {
        pthread_mutex_lock(&g_lock);
        while (XPending(g_hotkeys)) {
            XEvent ev;
            int i;
            XNextEvent(g_hotkeys, &ev);
            if (ev.type != KeyPress) continue;
            for (i = 0; i < MAX_HOTKEYS; i++)
                if (g_table[i].used && g_table[i].keycode == ev.xkey.keycode && g_table[i].mods == (ev.xkey.state & relevant))
                    post_hotkey(&g_table[i]);
        }
        pthread_mutex_unlock(&g_lock);
        usleep(20000);
    }
    return NULL;
}

int RegisterHotKey(void *hwnd, int id, int mods, int vk)
{
    int i, slot = -1;
    KeySym sym = vk_to_keysym(vk);
    pthread_mutex_lock(&g_lock);
    if (!g_hotkeys) g_hotkeys = XOpenDisplay(NULL);
    for (i = 0; g_hotkeys && sym != NoSymbol && i < MAX_HOTKEYS; i++) {
        if (g_table[i].used && g_table[i].keycode == XKeysymToKeycode(g_hotkeys, sym) && g_table[i].mods == x_modifiers(mods)) {
            slot = -1; /* taken, as Windows refuses a combination already registered */
            break;
        }
        if (!g_table[i].used && slot < 0) slot = i;
    }
    if (slot >= 0) {
        Hotkey *hk = &g_table[slot];
        hk->used = 1; hk->id = id; hk->vk = vk; hk->hwnd = (Window)hwnd;
        hk->mods = x_modifiers(mods);
        hk->keycode = XKeysymToKeycode(g_hotkeys, sym);
        grab(hk, 1);
        if (!g_thread_started) {
            pthread_t thread;
            g_thread_started = pthread_create(&thread, NULL, hotkey_thread, NULL) == 0;
        }
    }
    pthread_mutex_unlock(&g_lock);
    return slot >= 0;
}

int UnregisterHotKey(void *hwnd, int id)
{
    int i, found = 0;
    pthread_mutex_lock(&g_lock);
    for (i = 0; i < MAX_HOTKEYS; i++) {
        if (g_table[i].used && g_table[i].id == id && g_table[i].hwnd == (Window)hwnd) {
            grab(&g_table[i], 0);
            g_table[i].used = 0;
            found = 1;
        }
    }
    pthread_mutex_unlock(&g_lock);
    return found;
}
