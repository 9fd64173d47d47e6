/* Stand-in for the Windows DLLs the program declares (user32, kernel32, shell32, uxtheme, gdi32, HHCtrl.ocx),
 * for running under Mono on Linux. Built by Carbon.vbproj into bin/libwin32stub.so and mapped by the dllmaps in
 * Evrevo.exe.config (002_Evrevo/src/App.config), Carbon.dll.config and EvrevoControls.dll.config.
 * SendMessage hands the message to the program's own window through Mono's WinForms dispatch; window and class
 * longs are stored and read back; the rest answers as Windows does with no theme, no shell and no help. */
#include <stdint.h>
#include <stdlib.h>
#include <time.h>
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

/* user32: the rest */
int RegisterHotKey(int hwnd, int id, int fsModifiers, int vk) { return 1; }
int UnregisterHotKey(int hwnd, int id) { return 1; }
int SetWindowPos(intptr_t hwnd, intptr_t hWndInsertAfter, int x, int y, int cx, int cy, int uFlags) { return 1; }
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
