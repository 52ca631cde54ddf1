/* win32stub.c: a stand-in for the Windows DLLs (user32, gdi32, imm32, kernel32) on Linux/Mono.
 * RenteTia.dll.config sends each library name declared in modWin32API (src/renteTiaModule.vb)
 * here; the build compiles it with gcc into libwin32stub.so beside RenteTia.dll. It holds only
 * the functions the code calls, under their exact entry point names (the "A" aliases are ANSI).
 * Timers, mouse capture and reparenting are handed on to Mono's Windows Forms driver
 * (System.Windows.Forms.XplatUI) through Mono's embedding API. Plain computations are real.
 * Drawing straight on a device context is a renderer's work: those calls draw nothing and
 * return what the callers expect. VB Integer is int, IntPtr is intptr_t, ByRef is a pointer. */
#include <langinfo.h>
#include <pthread.h>
#include <errno.h>
#include <stdint.h>
#include <string.h>
#include <time.h>
#include <mono/jit/jit.h>
#include <mono/metadata/appdomain.h>
#include <mono/metadata/threads.h>

typedef struct { int left, top, right, bottom; } RECT;

/* Calls the static System.Windows.Forms.<klassname>.<name> with argc arguments; NULL if it is
 * not there. Exceptions are caught and dropped. */
static MonoObject *swf_call(const char *klassname, const char *name, int argc, void **args)
{
    MonoImage *image = mono_image_loaded("System.Windows.Forms");
    MonoClass *klass = image ? mono_class_from_name(image, "System.Windows.Forms", klassname) : NULL;
    MonoMethod *method = klass ? mono_class_get_method_from_name(klass, name, argc) : NULL;
    MonoObject *exc = NULL, *ret = method ? mono_runtime_invoke(method, NULL, args, &exc) : NULL;
    return exc ? NULL : ret;
}

static MonoObject *xplatui(const char *name, int argc, void **args)
{
    return swf_call("XplatUI", name, argc, args);
}

/* kernel32 */
int GetTickCount(void)
{
    struct timespec ts;
    clock_gettime(CLOCK_MONOTONIC, &ts);
    return (int)(uint32_t)(ts.tv_sec * 1000 + ts.tv_nsec / 1000000);
}

/* LOCALE_SDECIMAL (14) and LOCALE_SDATE (29) of the process locale. Returns the length with
 * the terminating null, and copies the text when cch is large enough. */
int GetLocaleInfoA(int locale, int lctype, char *data, int cch)
{
    const char *s = NULL, *fmt;
    char sep[2] = "";
    
    if (lctype == 14)
        s = nl_langinfo(RADIXCHAR);
    else if (lctype == 29) {
        for (fmt = nl_langinfo(D_FMT); *fmt && !sep[0]; fmt++)
            if (*fmt == '%' && fmt[1]) fmt++;
            else sep[0] = *fmt;
        s = sep;
    }
    if (!s || !*s) return 0;
    if (cch == 0) return (int)strlen(s) + 1;
    if (cch < (int)strlen(s) + 1) return 0;
    strcpy(data, s);
    return (int)strlen(s) + 1;
}

/* user32: timers. Each SetTimer starts a thread that posts WM_TIMER (wParam = the id) to the
 * window at the interval; SetTimer on the same window and id replaces it, KillTimer stops it,
 * and so does the window's end, as DestroyWindow ends its timers, and the runtime's shutdown
 * (Main's end or Environment.Exit). */
#define MAX_TIMERS 64
static struct { intptr_t hwnd; int id, ms, on; uint32_t gen; } timers[MAX_TIMERS];
static pthread_mutex_t timer_lock = PTHREAD_MUTEX_INITIALIZER;

/* Whether the driver still holds the window (System.Windows.Forms.Hwnd.ObjectFromHandle) and has
 * not destroyed it (its zombie flag). */
static int window_alive(intptr_t hwnd)
{
    MonoImage *image = mono_image_loaded("System.Windows.Forms");
    MonoClass *hwndclass = image ? mono_class_from_name(image, "System.Windows.Forms", "Hwnd") : NULL;
    MonoMethod *find = hwndclass ? mono_class_get_method_from_name(hwndclass, "ObjectFromHandle", 1) : NULL;
    MonoClassField *zombie = hwndclass ? mono_class_get_field_from_name(hwndclass, "zombie") : NULL;
    MonoObject *exc = NULL, *found;
    MonoBoolean dead = 0;
    void *args[] = { &hwnd };
    if (!find) return 1;
    found = mono_runtime_invoke(find, NULL, args, &exc);
    if (exc) return 1;
    if (found && zombie) mono_field_get_value(found, zombie, &dead);
    return found && !dead;
}

extern void *mono_threads_enter_gc_safe_region_unbalanced(void **stackdata);
extern void mono_threads_exit_gc_safe_region_unbalanced(void *cookie, void **stackdata);

static void *timer_thread(void *arg)
{
    int slot = (int)((uintptr_t)arg % MAX_TIMERS);
    uint32_t gen = (uint32_t)((uintptr_t)arg / MAX_TIMERS);
    MonoThread *thread = mono_thread_attach(mono_get_root_domain());
    MonoClass *threadclass = mono_object_get_class((MonoObject *)thread);
    MonoBoolean background = 1;
    void *background_args[] = { &background };
    /* The end of Main does not wait for a background thread. This one ends itself once the runtime
     * shuts down (Main's end or Environment.Exit): the shutdown's signals interrupt its sleep, which,
     * resumed under them, would never end. */
    mono_runtime_invoke(mono_class_get_method_from_name(threadclass, "set_IsBackground", 1), thread,
                        background_args, NULL);
    for (;;) {
        struct timespec ts;
        intptr_t hwnd, wparam, lparam = 0;
        int msg = 275, live; /* WM_TIMER */
        pthread_mutex_lock(&timer_lock);
        ts.tv_sec = timers[slot].ms / 1000;
        ts.tv_nsec = (long)(timers[slot].ms % 1000) * 1000000;
        pthread_mutex_unlock(&timer_lock);
        {
            void *stackdata;
            void *cookie = mono_threads_enter_gc_safe_region_unbalanced(&stackdata);
            while (nanosleep(&ts, &ts) != 0 && errno == EINTR && !mono_runtime_is_shutting_down()) ;
            mono_threads_exit_gc_safe_region_unbalanced(cookie, &stackdata);
        }
        pthread_mutex_lock(&timer_lock);
        live = timers[slot].on && timers[slot].gen == gen && !mono_runtime_is_shutting_down();
        hwnd = timers[slot].hwnd;
        wparam = timers[slot].id;
        pthread_mutex_unlock(&timer_lock);
        if (live && !window_alive(hwnd)) {
            pthread_mutex_lock(&timer_lock);
            if (timers[slot].gen == gen) timers[slot].on = 0;
            pthread_mutex_unlock(&timer_lock);
            live = 0;
        }
        if (!live) break;
        void *args[] = { &hwnd, &msg, &wparam, &lparam };
        xplatui("PostMessage", 4, args);
    }
    mono_thread_detach(thread);
    return NULL;
}

int SetTimer(intptr_t hwnd, int id, int elapse, int timerfunc)
{
    int i, slot = -1;
    pthread_t thread;
    pthread_attr_t attr;
    
    pthread_mutex_lock(&timer_lock);
    for (i = 0; i < MAX_TIMERS; i++) {
        if (timers[i].on && timers[i].hwnd == hwnd && timers[i].id == id) { slot = i; break; }
        if (!timers[i].on && slot < 0) slot = i;
    }
    if (slot >= 0) {
        timers[slot].hwnd = hwnd;
        timers[slot].id = id;
        timers[slot].ms = elapse < 10 ? 10 : elapse; /* USER_TIMER_MINIMUM */
        timers[slot].on = 1;
        timers[slot].gen++;
        pthread_attr_init(&attr);
        pthread_attr_setdetachstate(&attr, PTHREAD_CREATE_DETACHED);
        if (pthread_create(&thread, &attr, timer_thread,
                           (void *)((uintptr_t)timers[slot].gen * MAX_TIMERS + slot)) != 0) {
            timers[slot].on = 0;
            slot = -1;
        }
        pthread_attr_destroy(&attr);
    }
    pthread_mutex_unlock(&timer_lock);
    return slot < 0 ? 0 : (id ? id : 1);
}

int KillTimer(intptr_t hwnd, int id)
{
    int i, found = 0;
    pthread_mutex_lock(&timer_lock);
    for (i = 0; i < MAX_TIMERS; i++)
        if (timers[i].on && timers[i].hwnd == hwnd && timers[i].id == id) { timers[i].on = 0; found = 1; }
    pthread_mutex_unlock(&timer_lock);
    return found;
}

/* user32: mouse capture and parents, through XplatUI's GrabInfo, GrabWindow, UngrabWindow and
 * SetParent. Windows hands the capture holder all mouse input with coordinates relative to itself.
 * The driver's GrabWindow also hands it the moves that the driver makes up for other windows (one
 * shown under a still pointer), with those windows' coordinates. So a capture taken while no mouse
 * button is down is the driver's X pointer grab alone, under which the X server reports every
 * pointer event relative to the holder. One taken while a button is down is handed on to
 * GrabWindow, which also sends the holder the release that is already on its way, as Windows does;
 * the driver ends that one with the button. The driver ends its X grab at any control's button
 * release; a capture taken here lasts until ReleaseCapture, so GetCapture grabs again. */
static intptr_t captured;

static intptr_t driver_capture(void)
{
    intptr_t handle = 0;
    MonoBoolean confined = 0;
    int area[4] = { 0 };
    void *args[] = { &handle, &confined, area };
    xplatui("GrabInfo", 3, args);
    return handle;
}

/* The driver's record of a window (System.Windows.Forms.Hwnd), its X11 class and display; NULL
 * if the driver is not Mono's X11 one or holds no such window. */
static MonoObject *x11_window(intptr_t handle, MonoClass **x11, MonoClass **hwndclass, intptr_t *display)
{
    MonoImage *image = mono_image_loaded("System.Windows.Forms");
    MonoMethod *find;
    MonoObject *hwnd, *exc = NULL;
    void *args[] = { &handle };
    *x11 = image ? mono_class_from_name(image, "System.Windows.Forms", "XplatUIX11") : NULL;
    *hwndclass = image ? mono_class_from_name(image, "System.Windows.Forms", "Hwnd") : NULL;
    if (!*x11 || !*hwndclass) return NULL;
    find = mono_class_get_method_from_name(*hwndclass, "ObjectFromHandle", 1);
    hwnd = find ? mono_runtime_invoke(find, NULL, args, &exc) : NULL;
    if (!hwnd || exc) return NULL;
    *display = 0;
    mono_field_static_get_value(mono_class_vtable(mono_domain_get(), *x11),
                                mono_class_get_field_from_name(*x11, "DisplayHandle"), display);
    return *display ? hwnd : NULL;
}

/* XplatUIX11.XGrabPointer on the window's client area, as GrabWindow calls it, under the driver's
 * Xlib lock: button press and release, leave and motion events, asynchronous, not confined. */
static void x11_grab(intptr_t handle)
{
    MonoClass *x11, *hwndclass;
    intptr_t display, client = 0, none = 0;
    MonoObject *hwnd = x11_window(handle, &x11, &hwndclass, &display), *lock = NULL, *exc = NULL;
    MonoMethod *grab = hwnd ? mono_class_get_method_from_name(x11, "XGrabPointer", 9) : NULL;
    MonoBoolean owner_events = 0;
    int mask = 8428, async = 1;
    void *args[] = { &display, &client, &owner_events, &mask, &async, &async, &none, &none, &none };
    if (!grab) return;
    mono_field_static_get_value(mono_class_vtable(mono_domain_get(), x11),
                                mono_class_get_field_from_name(x11, "XlibLock"), &lock);
    mono_field_get_value(hwnd, mono_class_get_field_from_name(hwndclass, "client_window"), &client);
    if (!client || !lock) return;
    mono_monitor_enter(lock);
    mono_runtime_invoke(grab, NULL, args, &exc);
    mono_monitor_exit(lock);
}

intptr_t GetCapture(void)
{
    intptr_t handle = driver_capture();
    if (handle) return handle;
    if (captured && !window_alive(captured)) captured = 0;
    if (captured) x11_grab(captured);
    return captured;
}

int SetCapture(intptr_t hwnd)
{
    intptr_t previous = driver_capture(), confine = 0;
    MonoObject *buttons = swf_call("Control", "get_MouseButtons", 0, NULL);
    void *args[] = { &hwnd, &confine };
    if (!previous) previous = captured;
    captured = 0;
    if (buttons && *(int *)mono_object_unbox(buttons))
        xplatui("GrabWindow", 2, args);
    else {
        captured = hwnd;
        x11_grab(hwnd);
    }
    return (int)previous;
}

int ReleaseCapture(void)
{
    intptr_t hwnd = driver_capture();
    void *args[] = { &hwnd };
    if (!hwnd) hwnd = captured;
    captured = 0;
    if (hwnd) xplatui("UngrabWindow", 1, args);
    return 1;
}

/* Windows puts a window whose parent is 0 on the desktop. Mono's X11 driver keeps such a window
 * under its unmapped FosterParent, where it cannot be seen, so it goes on to the root window,
 * at the same place, through the driver's own XReparentWindow. */
static void x11_to_root(intptr_t child)
{
    MonoClass *x11, *hwndclass;
    intptr_t display, root = 0, whole = 0;
    MonoObject *hwnd = x11_window(child, &x11, &hwndclass, &display), *exc = NULL;
    MonoMethod *reparent = hwnd ? mono_class_get_method_from_name(x11, "XReparentWindow", 5) : NULL;
    int x = 0, y = 0;
    if (!reparent) return;
    mono_field_static_get_value(mono_class_vtable(mono_domain_get(), x11),
                                mono_class_get_field_from_name(x11, "RootWindow"), &root);
    mono_field_get_value(hwnd, mono_class_get_field_from_name(hwndclass, "whole_window"), &whole);
    mono_field_get_value(hwnd, mono_class_get_field_from_name(hwndclass, "x"), &x);
    mono_field_get_value(hwnd, mono_class_get_field_from_name(hwndclass, "y"), &y);
    void *args[] = { &display, &whole, &root, &x, &y };
    if (root && whole) mono_runtime_invoke(reparent, NULL, args, &exc);
}

int SetParent(intptr_t child, intptr_t parent)
{
    void *args[] = { &child, &parent };
    MonoObject *previous = xplatui("SetParent", 2, args);
    if (!parent) x11_to_root(child);
    return previous ? (int)*(intptr_t *)mono_object_unbox(previous) : 0;
}

/* user32: window and class longs are kept by the driver; no earlier value is known. */
int SetWindowLongA(intptr_t hwnd, int index, int value) { return 0; }
int SetClassLongA(intptr_t hwnd, int index, int value) { return 0; }
int GetClassLongA(intptr_t hwnd, int index) { return 0; }

/* user32: rectangles */
int SetRect(RECT *rc, int left, int top, int right, int bottom)
{
    if (!rc) return 0;
    rc->left = left; rc->top = top; rc->right = right; rc->bottom = bottom;
    return 1;
}

/* Drawing straight on a device context: a renderer's work, nothing is drawn here. */
int DrawFocusRect(intptr_t hdc, RECT *rc) { return 1; }
int SetPixel(intptr_t hdc, int x, int y, int color) { return color; }
int SetROP2(intptr_t hdc, int mode) { return 13; /* R2_COPYPEN */ }
int GetDeviceCaps(intptr_t hdc, int index) { return 0; /* PHYSICALOFFSETX/Y */ }
int SetMapMode(intptr_t hdc, int mode) { return 1; /* MM_TEXT */ }
int SetWindowExtEx(intptr_t hdc, int x, int y, int *size) { return 1; }
int SetViewportExtEx(intptr_t hdc, int x, int y, int *size) { return 1; }

/* imm32: there is no input method here, so no input context and nothing composed. */
intptr_t ImmGetContext(intptr_t hwnd) { return 0; }
int ImmReleaseContext(intptr_t hwnd, intptr_t himc) { return 1; }
intptr_t ImmAssociateContext(intptr_t hwnd, intptr_t himc) { return 0; }
int ImmSetOpenStatus(intptr_t himc, int open) { return 1; }
int ImmGetCompositionStringW(intptr_t himc, int index, uint16_t *buf, int len) { return 0; }
