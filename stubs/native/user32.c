/* Stand-in for the few Windows user32 functions the programs call, built as libuser32.so so that
 * Mono loads it for Declare ... Lib "user32". The low-level keyboard hook watches the X display
 * (XRecord) and calls the hook procedure with WM_KEYDOWN and the virtual-key code of each key.
 * The desktop settings are only reported on standard error. */
#include <stdio.h>
#include <string.h>
#include <unistd.h>
#include <pthread.h>
#include <X11/Xlib.h>
#include <X11/XKBlib.h>
#include <X11/keysym.h>
#include <X11/extensions/record.h>

#define WM_KEYDOWN 0x0100
typedef struct { unsigned int vkCode, scanCode, flags, time; void *dwExtraInfo; } KBDLLHOOKSTRUCT;
typedef long (*HOOKPROC)(int code, long wParam, KBDLLHOOKSTRUCT *lParam);

static HOOKPROC hook_proc;
static volatile int listening;
static pthread_t hook_thread;
static Display *data_dpy;

static unsigned int virtual_key(KeySym s) {
    static const struct { KeySym sym; unsigned int vk; } map[] = {
        {XK_BackSpace, 0x08}, {XK_Tab, 0x09}, {XK_Return, 0x0D}, {XK_Shift_L, 0x10}, {XK_Shift_R, 0x10},
        {XK_Control_L, 0x11}, {XK_Control_R, 0x11}, {XK_Alt_L, 0x12}, {XK_Alt_R, 0x12}, {XK_Pause, 0x13},
        {XK_Escape, 0x1B}, {XK_space, 0x20}, {XK_Page_Up, 0x21}, {XK_Page_Down, 0x22}, {XK_End, 0x23},
        {XK_Home, 0x24}, {XK_Left, 0x25}, {XK_Up, 0x26}, {XK_Right, 0x27}, {XK_Down, 0x28},
        {XK_Insert, 0x2D}, {XK_Delete, 0x2E}};
    size_t i;
    if (s >= XK_a && s <= XK_z) return 'A' + (unsigned int)(s - XK_a);
    if ((s >= XK_A && s <= XK_Z) || (s >= XK_0 && s <= XK_9)) return (unsigned int)s;
    if (s >= XK_F1 && s <= XK_F12) return 0x70 + (unsigned int)(s - XK_F1);
    for (i = 0; i < sizeof map / sizeof map[0]; i++) if (map[i].sym == s) return map[i].vk;
    return 0;
}

static void on_event(XPointer closure, XRecordInterceptData *d) {
    if (d->category == XRecordFromServer && d->data[0] == KeyPress && hook_proc) {
        KBDLLHOOKSTRUCT k;
        memset(&k, 0, sizeof k);
        k.scanCode = d->data[1];
        k.vkCode = virtual_key(XkbKeycodeToKeysym((Display *)closure, d->data[1], 0, 0));
        k.time = (unsigned int)d->server_time;
        hook_proc(0, WM_KEYDOWN, &k);
    }
    XRecordFreeData(d);
}

static void *listen_keys(void *unused) {
    Display *ctl = XOpenDisplay(NULL);
    XRecordClientSpec all = XRecordAllClients;
    XRecordRange *range = XRecordAllocRange();
    XRecordContext ctx;
    range->device_events.first = KeyPress;
    range->device_events.last = KeyPress;
    ctx = XRecordCreateContext(ctl, 0, &all, 1, &range, 1);
    XSync(ctl, False);
    XRecordEnableContextAsync(data_dpy, ctx, on_event, (XPointer)ctl);
    while (listening) {
        XRecordProcessReplies(data_dpy);
        usleep(10000);
    }
    XRecordDisableContext(ctl, ctx);
    XRecordFreeContext(ctl, ctx);
    XFree(range);
    XCloseDisplay(ctl);
    return unused;
}

void *SetWindowsHookExA(int idHook, HOOKPROC proc, void *hMod, unsigned int threadId) {
    if (listening || !(data_dpy = XOpenDisplay(NULL))) return NULL;
    hook_proc = proc;
    listening = 1;
    pthread_create(&hook_thread, NULL, listen_keys, NULL);
    return (void *)&hook_proc;
}

int UnhookWindowsHookEx(void *hook) {
    if (!listening) return 0;
    listening = 0;
    if (!pthread_equal(pthread_self(), hook_thread)) pthread_join(hook_thread, NULL);
    return 1;
}

long CallNextHookEx(void *hook, int code, long wParam, void *lParam) {
    return 0;
}

int SystemParametersInfoA(unsigned int action, unsigned int param, const char *value, unsigned int winIni) {
    if (action == 20) fprintf(stderr, "user32 stand-in: desktop wallpaper \"%s\"\n", value ? value : "");
    return 1;
}

int SetSysColors(int count, const int *elements, const unsigned int *colors) {
    int i;
    for (i = 0; i < count; i++)
        fprintf(stderr, "user32 stand-in: system colour %d = %06X\n", elements[i], colors[i]);
    return 1;
}
