/* Stand-in for the Windows DLLs the program declares (user32, kernel32, shell32, uxtheme, gdi32, HHCtrl.ocx),
 * for running under Mono on Linux. Built by Carbon.vbproj into bin/libwin32stub.so and mapped by the dllmaps in
 * Evrevo.exe.config (Evrevo/src/App.config), Carbon.dll.config and EvrevoControls.dll.config.
 * SendMessage hands the message to the program's own window through Mono's WinForms dispatch; hotkeys are keys
 * grabbed on the X display, whose presses come to the window as WM_HOTKEY; SetWindowPos shows, hides and raises
 * the window on Mono's X display; window and class longs are stored and read back; the rest answers as Windows
 * does with no theme, no shell and no help. */
#include <stdint.h>
#include <stdlib.h>
#include <time.h>
#include <pthread.h>
#include <X11/Xlib.h>
#include <X11/Xatom.h>
#include <X11/Xutil.h>
#include <X11/keysym.h>
#include <mono/jit/jit.h>
#include <mono/metadata/assembly.h>
#include <mono/metadata/object.h>
#include <mono/metadata/class.h>
#include <mono/metadata/threads.h>
#include <mono/metadata/appdomain.h>

#define E_FAIL ((int)0x80004005)

/* user32: messages go to System.Windows.Forms.XplatUI.SendMessage(IntPtr, Msg, IntPtr, IntPtr) */
static MonoMethod *send;

/* Mono's own, exported but not in its installed headers: a P/Invoke runs in the blocking state,
 * and calling back into the runtime from it must leave that state first. */
void *mono_threads_enter_gc_unsafe_region(void **stackdata);
void mono_threads_exit_gc_unsafe_region(void *cookie, void **stackdata);

static int dispatch(intptr_t hwnd, int msg, intptr_t wparam, intptr_t lparam) {
    if (!send) {
        MonoAssemblyName *n = mono_assembly_name_new("System.Windows.Forms");
        MonoAssembly *a = mono_assembly_loaded(n);
        mono_assembly_name_free(n);
        if (!a) return 0;
        MonoClass *k = mono_class_from_name(mono_assembly_get_image(a), "System.Windows.Forms", "XplatUI");
        send = mono_class_get_method_from_name(k, "SendMessage", 4);
        if (!send) return 0;
    }
    void *args[4] = { &hwnd, &msg, &wparam, &lparam };
    MonoObject *exc = NULL;
    MonoObject *r = mono_runtime_invoke(send, NULL, args, &exc);
    if (exc || !r) return 0;
    return (int)*(intptr_t *)mono_object_unbox(r);
}

static int send_message(intptr_t hwnd, int msg, intptr_t wparam, intptr_t lparam) {
    void *stackdata, *cookie = mono_threads_enter_gc_unsafe_region(&stackdata);
    int result = dispatch(hwnd, msg, wparam, lparam);
    mono_threads_exit_gc_unsafe_region(cookie, &stackdata);
    return result;
}

int SendMessageA(int hwnd, int msg, int wparam, int lparam) { return send_message(hwnd, msg, wparam, lparam); }
/* HoverBalloon's Ansi declaration: exact name, handle and lParam as IntPtr */
int SendMessage(intptr_t hwnd, int msg, int wparam, intptr_t lparam) { return send_message(hwnd, msg, wparam, lparam); }

/* user32: window longs (kind 0) and class longs (kind 1), per window and index */
struct slot { int kind, hwnd, index, value; struct slot *next; };
static struct slot *slots;

static struct slot *find(int kind, int hwnd, int index) {
    struct slot *s;
    for (s = slots; s; s = s->next)
        if (s->kind == kind && s->hwnd == hwnd && s->index == index) return s;
    s = calloc(1, sizeof *s);
    s->kind = kind; s->hwnd = hwnd; s->index = index; s->next = slots;
    return slots = s;
}

static int store(int kind, int hwnd, int index, int value) {
    struct slot *s = find(kind, hwnd, index);
    int old = s->value;
    s->value = value;
    return old;
}

int GetWindowLongA(int hwnd, int nIndex) { return find(0, hwnd, nIndex)->value; }
int SetWindowLongA(int hwnd, int nIndex, int dwNewLong) { return store(0, hwnd, nIndex, dwNewLong); }
int GetClassLongA(int hwnd, int nIndex) { return find(1, hwnd, nIndex)->value; }
int SetClassLongA(int hwnd, int nIndex, int dwNewLong) { return store(1, hwnd, nIndex, dwNewLong); }

/* user32: hotkeys. Each is a key grabbed, with its modifiers, on the root window of a connection of its own to
 * the X display. A thread reads that connection and on a press posts WM_HOTKEY (id, modifiers | key << 16) to
 * the window as Mono's driver posts a message: a ClientMessage of its atom _SWF_PostMessageAtom, whose data are
 * the window, message, wParam and lParam, which the driver's message loop hands to the window's WndProc. */
#define WM_HOTKEY 0x312
struct hotkey { int hwnd, id, fsModifiers, vk; unsigned int mods; KeyCode code; struct hotkey *next; };
static struct hotkey *hotkeys;
static Display *keys;
static Atom post_message;
static pthread_mutex_t keys_lock = PTHREAD_MUTEX_INITIALIZER;

/* Caps Lock and Num Lock don't change a hotkey, so each is grabbed with and without them. */
static const unsigned int lock_masks[] = { 0, LockMask, Mod2Mask, LockMask | Mod2Mask };

static KeySym keysym(int vk) {
    if (vk >= 'A' && vk <= 'Z') return XK_a + vk - 'A';
    if (vk >= '0' && vk <= '9') return XK_0 + vk - '0';
    if (vk >= 0x60 && vk <= 0x69) return XK_KP_0 + vk - 0x60;
    if (vk >= 0x70 && vk <= 0x87) return XK_F1 + vk - 0x70;
    switch (vk) {
    case 0x08: return XK_BackSpace;
    case 0x09: return XK_Tab;
    case 0x0D: return XK_Return;
    case 0x13: return XK_Pause;
    case 0x1B: return XK_Escape;
    case 0x20: return XK_space;
    case 0x21: return XK_Prior;
    case 0x22: return XK_Next;
    case 0x23: return XK_End;
    case 0x24: return XK_Home;
    case 0x25: return XK_Left;
    case 0x26: return XK_Up;
    case 0x27: return XK_Right;
    case 0x28: return XK_Down;
    case 0x2C: return XK_Print;
    case 0x2D: return XK_Insert;
    case 0x2E: return XK_Delete;
    case 0x6A: return XK_KP_Multiply;
    case 0x6B: return XK_KP_Add;
    case 0x6D: return XK_KP_Subtract;
    case 0x6E: return XK_KP_Decimal;
    case 0x6F: return XK_KP_Divide;
    }
    return NoSymbol;
}

static void *read_keys(void *unused) {
    XEvent e;
    for (;;) {
        XNextEvent(keys, &e);
        if (e.type != KeyPress) continue;
        struct hotkey h = { 0 };
        pthread_mutex_lock(&keys_lock);
        for (struct hotkey *k = hotkeys; k; k = k->next)
            if (k->code == e.xkey.keycode && k->mods == (e.xkey.state & (ShiftMask | ControlMask | Mod1Mask | Mod4Mask))) h = *k;
        pthread_mutex_unlock(&keys_lock);
        if (!h.code) continue;
        XEvent m = { 0 };
        m.xclient.type = ClientMessage;
        m.xclient.window = h.hwnd;
        m.xclient.message_type = post_message;
        m.xclient.format = 32;
        m.xclient.data.l[0] = h.hwnd;
        m.xclient.data.l[1] = WM_HOTKEY;
        m.xclient.data.l[2] = h.id;
        m.xclient.data.l[3] = h.fsModifiers | h.vk << 16;
        XSendEvent(keys, h.hwnd, False, NoEventMask, &m);
        XFlush(keys);
    }
    return NULL;
}

static void grab(struct hotkey *k, int on) {
    for (int i = 0; i < 4; i++)
        if (on) XGrabKey(keys, k->code, k->mods | lock_masks[i], DefaultRootWindow(keys), False, GrabModeAsync, GrabModeAsync);
        else XUngrabKey(keys, k->code, k->mods | lock_masks[i], DefaultRootWindow(keys));
    XFlush(keys);
}

int RegisterHotKey(int hwnd, int id, int fsModifiers, int vk) {
    pthread_t reader;
    pthread_mutex_lock(&keys_lock);
    if (!keys && (keys = XOpenDisplay(NULL))) {
        post_message = XInternAtom(keys, "_SWF_PostMessageAtom", False);
        pthread_create(&reader, NULL, read_keys, NULL);
    }
    KeyCode code = keys ? XKeysymToKeycode(keys, keysym(vk)) : 0;
    if (code) {
        struct hotkey *k = calloc(1, sizeof *k);
        k->hwnd = hwnd; k->id = id; k->fsModifiers = fsModifiers; k->vk = vk; k->code = code;
        k->mods = (fsModifiers & 1 ? Mod1Mask : 0) | (fsModifiers & 2 ? ControlMask : 0) | (fsModifiers & 4 ? ShiftMask : 0) | (fsModifiers & 8 ? Mod4Mask : 0);
        k->next = hotkeys;
        hotkeys = k;
        grab(k, 1);
    }
    pthread_mutex_unlock(&keys_lock);
    return code != 0;
}

int UnregisterHotKey(int hwnd, int id) {
    int found = 0;
    pthread_mutex_lock(&keys_lock);
    for (struct hotkey **p = &hotkeys; *p;) {
        struct hotkey *k = *p;
        if (k->hwnd != hwnd || k->id != id) { p = &k->next; continue; }
        grab(k, 0);
        *p = k->next;
        free(k);
        found = 1;
    }
    pthread_mutex_unlock(&keys_lock);
    return found;
}

/* user32: SetWindowPos maps (SWP_SHOWWINDOW; raised and handed to the window manager for HWND_TOPMOST), unmaps
 * (SWP_HIDEWINDOW) or raises the window on Mono's own X display, and keeps Mono's record of it (Hwnd.mapped,
 * .visible) as Mono's driver does. Its callers' windows are NativeWindows, not controls': the driver's SetVisible
 * takes only a control's, and its handling of a move or restack (ConfigureNotify) throws for any other, so the
 * window stops asking for those. */
#define SWP_NOZORDER 0x4
#define SWP_SHOWWINDOW 0x40
#define SWP_HIDEWINDOW 0x80

static Window window(MonoClass *k, MonoObject *o, const char *name) {
    intptr_t value = 0;
    mono_field_get_value(o, mono_class_get_field_from_name(k, name), &value);
    return (Window)value;
}

/* Mono makes the window override-redirect, stacked over every window, so no window made topmost after it could come
 * above it. Shown as HWND_TOPMOST it goes to the window manager instead, as a topmost window with no frame that takes
 * no keyboard focus; with no window manager it maps over the screen as before. */
static void topmost(Display *display, Window w) {
    XSetWindowAttributes attributes = { .override_redirect = False };
    XChangeWindowAttributes(display, w, CWOverrideRedirect, &attributes);
    Atom above = XInternAtom(display, "_NET_WM_STATE_ABOVE", False);
    XChangeProperty(display, w, XInternAtom(display, "_NET_WM_STATE", False), XA_ATOM, 32, PropModeReplace, (unsigned char *)&above, 1);
    long motif[5] = { 2, 0, 0, 0, 0 }; /* flags: decorations; decorations: none */
    Atom motif_hints = XInternAtom(display, "_MOTIF_WM_HINTS", False);
    XChangeProperty(display, w, motif_hints, motif_hints, 32, PropModeReplace, (unsigned char *)motif, 5);
    XWMHints hints = { .flags = InputHint, .input = False };
    XSetWMHints(display, w, &hints);
}

static void place(int hwnd, int top, int flags) {
    MonoAssemblyName *n = mono_assembly_name_new("System.Windows.Forms");
    MonoAssembly *a = mono_assembly_loaded(n);
    mono_assembly_name_free(n);
    if (!a) return;
    MonoImage *image = mono_assembly_get_image(a);
    MonoClass *x11 = mono_class_from_name(image, "System.Windows.Forms", "XplatUIX11");
    MonoClass *hwnd_class = mono_class_from_name(image, "System.Windows.Forms", "Hwnd");
    Display *display = NULL;
    mono_field_static_get_value(mono_class_vtable(mono_domain_get(), x11), mono_class_get_field_from_name(x11, "DisplayHandle"), &display);
    intptr_t handle = (unsigned int)hwnd;
    void *args[1] = { &handle };
    MonoObject *h = mono_runtime_invoke(mono_class_get_method_from_name(hwnd_class, "ObjectFromHandle", 1), NULL, args, NULL);
    if (!display || !h) return;
    Window whole = window(hwnd_class, h, "whole_window"), client = window(hwnd_class, h, "client_window");
    XWindowAttributes attributes;
    XGetWindowAttributes(display, whole, &attributes);
    XSelectInput(display, whole, attributes.your_event_mask & ~StructureNotifyMask);
    MonoBoolean shown = (flags & SWP_SHOWWINDOW) != 0;
    if (flags & (SWP_SHOWWINDOW | SWP_HIDEWINDOW)) {
        mono_field_set_value(h, mono_class_get_field_from_name(hwnd_class, "mapped"), &shown);
        mono_field_set_value(h, mono_class_get_field_from_name(hwnd_class, "visible"), &shown);
    }
    if (flags & SWP_SHOWWINDOW) {
        if (top == -1) topmost(display, whole);
        XMapWindow(display, client);
        XMapWindow(display, whole);
    }
    if (flags & SWP_HIDEWINDOW) XUnmapWindow(display, whole);
    if (top == -1 && !(flags & SWP_NOZORDER)) XRaiseWindow(display, whole);
    XFlush(display);
}

int SetWindowPos(int hwnd, int hWndInsertAfter, int x, int y, int cx, int cy, int uFlags) {
    void *stackdata, *cookie = mono_threads_enter_gc_unsafe_region(&stackdata);
    place(hwnd, hWndInsertAfter, uFlags);
    mono_threads_exit_gc_unsafe_region(cookie, &stackdata);
    return 1;
}

/* user32: the rest */
int SetLayeredWindowAttributes(int hwnd, unsigned char crKey, unsigned char bAlpha, int dwFlags) { return 1; }
int GetClientRect(intptr_t hwnd, void *lpRect) { return 0; }
int LoadCursorA(int hInstance, int lpCursorName) { return 0; }
int SetCursor(int hCursor) { return 0; }

/* kernel32 */
void Sleep(int dwMilliseconds) {
    struct timespec t = { dwMilliseconds / 1000, (dwMilliseconds % 1000) * 1000000L };
    nanosleep(&t, NULL);
}

/* shell32: no shell here, so each call fails as Windows reports failure (the structures passed by value are not read) */
int SHGetSpecialFolderLocation(int hwndOwner, int nFolder, void *ppidl) { return E_FAIL; }
int SHGetPathFromIDListA(int pidl, char *pszPath) { return 0; }
int SHAddToRecentDocs(int uFlags, const char *pv) { return 0; }
int SHFileOperationA(void) { return 1; }
int SHChangeNotify(int wEventId, int uFlags, int dwItem1, int64_t dwItem2) { return 0; }

/* uxtheme: no theme data; OpenThemeData returns no handle, so the callers draw nothing themed */
intptr_t OpenThemeData(intptr_t hwnd, const uint16_t *pszClassList) { return 0; }
int CloseThemeData(intptr_t hTheme) { return E_FAIL; }
int DrawThemeBackground(intptr_t hTheme, intptr_t hdc, int iPartId, int iStateId, void *pRect, void *pClipRect) { return E_FAIL; }
int DrawThemeParentBackground(intptr_t hwnd, intptr_t hdc, void *prc) { return E_FAIL; }
int GetThemeBackgroundContentRect(intptr_t hTheme, intptr_t hdc, int iPartId, int iStateId, void *pBoundingRect, void *pContentRect) { return E_FAIL; }
int DrawThemeText(intptr_t hTheme, intptr_t hdc, int iPartId, int iStateId, const uint16_t *pszText, int iCharCount, int dwTextFlags, int dwTextFlags2, void *pRect) { return E_FAIL; }
int DrawThemeIcon(intptr_t hTheme, intptr_t hdc, int iPartId, int iStateId, void *pRect, intptr_t himl, int iImageIndex) { return E_FAIL; }
int GetThemePartSize(intptr_t hTheme, intptr_t hdc, int iPartId, int iStateId, void *prc, int eSize, void *psz) { return E_FAIL; }
int GetThemeTextExtent(intptr_t hTheme, intptr_t hdc, int iPartId, int iStateId, const uint16_t *pszText, int iCharCount, int dwTextFlags, void *pBoundingRect, void *pExtentRect) { return E_FAIL; }

/* gdi32 */
intptr_t SelectObject(intptr_t hdc, intptr_t h) { return 0; }

/* HHCtrl.ocx: no help window is shown */
intptr_t HtmlHelpA(intptr_t hwndCaller, const char *pszFile, int uCommand, void *dwData) { return 0; }
