/* Stand-in for the Windows user32.dll functions that the suite declares, built as libuser32.so
 * for Mono. No other program's window exists on this machine: FindWindow finds none, no handle
 * is another program's window, and a message to one reaches nobody. The windows of this program
 * are Mono's own, so a device notification is posted to them through Mono's windowing layer
 * (System.Windows.Forms.XplatUI.PostMessage), which the running program's runtime provides. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <pthread.h>
#include <stddef.h>
#include <stdint.h>
#include <stdlib.h>
#include <string.h>
#include "win32stub.h"

#define WM_DEVICECHANGE 0x0219
#define DBT_DEVICEARRIVAL 0x8000
#define DBT_DEVICEREMOVECOMPLETE 0x8004
#define DBT_DEVTYP_DEVICEINTERFACE 5
#define MAX_REGISTRATIONS 64

int FindWindowA(const char *className, const char *windowName)
{
    (void)className; (void)windowName;
    return 0;
}

int IsWindow(int hwnd)
{
    (void)hwnd;
    return 0;
}

int GetWindowTextA(int hwnd, char *text, int maxCount)
{
    (void)hwnd;
    if (text != NULL && maxCount > 0) text[0] = '\0';
    return 0;
}

int SendMessageA(int hwnd, int msg, int wParam, void *lParam)
{
    (void)hwnd; (void)msg; (void)wParam; (void)lParam;
    return 0;
}

int PostMessageA(int hwnd, int msg, int wParam, int lParam)
{
    (void)hwnd; (void)msg; (void)wParam; (void)lParam;
    return 0;
}

/* --- device notifications ------------------------------------------------------------------ */

typedef struct { int dbcc_size, dbcc_devicetype, dbcc_reserved; unsigned char dbcc_classguid[16]; uint16_t dbcc_name[1]; } DEV_BROADCAST_DEVICEINTERFACE_W;

static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;
static intptr_t windows[MAX_REGISTRATIONS];

typedef struct note { intptr_t hwnd; int arrived; struct note *next; char path[]; } note_t;
static note_t *notes;
static int poster_running;

/* Posts the pending messages to this program's windows through Mono's message queue, from a
 * thread attached to the runtime that ends when none is left, so that it never holds the
 * program open at exit. */
static void *poster(void *unused)
{
    (void)unused;
    void *(*root_domain)(void) = dlsym(RTLD_DEFAULT, "mono_get_root_domain");
    void *(*thread_attach)(void *) = dlsym(RTLD_DEFAULT, "mono_thread_attach");
    void (*thread_detach)(void *) = dlsym(RTLD_DEFAULT, "mono_thread_detach");
    void *(*image_loaded)(const char *) = dlsym(RTLD_DEFAULT, "mono_image_loaded");
    void *(*class_from_name)(void *, const char *, const char *) = dlsym(RTLD_DEFAULT, "mono_class_from_name");
    void *(*method_from_name)(void *, const char *, int) = dlsym(RTLD_DEFAULT, "mono_class_get_method_from_name");
    void *(*invoke)(void *, void *, void **, void **) = dlsym(RTLD_DEFAULT, "mono_runtime_invoke");
    if (!root_domain || !thread_attach || !thread_detach || !image_loaded || !class_from_name || !method_from_name || !invoke) {
        pthread_mutex_lock(&lock);
        poster_running = 0;
        pthread_mutex_unlock(&lock);
        return NULL;
    }

    void *thread = thread_attach(root_domain());
    for (;;) {
        pthread_mutex_lock(&lock);
        note_t *note = notes;
        if (note) notes = note->next;
        else poster_running = 0;
        pthread_mutex_unlock(&lock);
        if (!note) break;

        void *exception = NULL;
        void *image = image_loaded("System.Windows.Forms");
        void *xplatui = image ? class_from_name(image, "System.Windows.Forms", "XplatUI") : NULL;
        void *post = xplatui ? method_from_name(xplatui, "PostMessage", 4) : NULL;
        if (post) {
            /* Each message keeps its own structure: the window reads it after the post. */
            size_t length = strlen(note->path);
            size_t size = offsetof(DEV_BROADCAST_DEVICEINTERFACE_W, dbcc_name) + (length + 1) * 2;
            DEV_BROADCAST_DEVICEINTERFACE_W *broadcast = calloc(1, size);
            broadcast->dbcc_size = (int)size;
            broadcast->dbcc_devicetype = DBT_DEVTYP_DEVICEINTERFACE;
            for (size_t c = 0; c < length; c++) broadcast->dbcc_name[c] = (unsigned char)note->path[c];
            intptr_t hwnd = note->hwnd, wParam = note->arrived ? DBT_DEVICEARRIVAL : DBT_DEVICEREMOVECOMPLETE, lParam = (intptr_t)broadcast;
            int msg = WM_DEVICECHANGE;
            void *args[4] = { &hwnd, &msg, &wParam, &lParam };
            invoke(post, NULL, args, &exception);
        }
        free(note);
    }
    thread_detach(thread);
    return NULL;
}

/* Tells each registered window of a removal or arrival, naming the device path (UTF-16). */
static void device_changed(int arrived, const char *path)
{
    pthread_mutex_lock(&lock);
    note_t **tail = &notes;
    while (*tail) tail = &(*tail)->next;
    for (int i = 0; i < MAX_REGISTRATIONS; i++) {
        if (!windows[i]) continue;
        note_t *note = calloc(1, sizeof *note + strlen(path) + 1);
        note->hwnd = windows[i];
        note->arrived = arrived;
        strcpy(note->path, path);
        *tail = note;
        tail = &note->next;
    }
    if (!poster_running) {
        pthread_t thread;
        poster_running = pthread_create(&thread, NULL, poster, NULL) == 0;
        if (poster_running) pthread_detach(thread);
    }
    pthread_mutex_unlock(&lock);
}

/* Registers a window for the arrival and removal of devices of the filter's interface class;
 * the result identifies the registration (0 when the filter is not a device interface one). */
void *RegisterDeviceNotification(intptr_t recipient, const DEV_BROADCAST_DEVICEINTERFACE_W *filter, int flags)
{
    (void)flags;
    if (!recipient || !filter || filter->dbcc_devicetype != DBT_DEVTYP_DEVICEINTERFACE) return NULL;
    void *registration = NULL;
    pthread_mutex_lock(&lock);
    for (int i = 0; i < MAX_REGISTRATIONS && !registration; i++)
        if (!windows[i]) {
            windows[i] = recipient;
            registration = (void *)(intptr_t)(i + 1);
        }
    pthread_mutex_unlock(&lock);
    stub_set_device_change_hook(device_changed);
    return registration;
}

void *RegisterDeviceNotificationA(intptr_t recipient, const DEV_BROADCAST_DEVICEINTERFACE_W *filter, int flags)
{
    return RegisterDeviceNotification(recipient, filter, flags);
}

void *RegisterDeviceNotificationW(intptr_t recipient, const DEV_BROADCAST_DEVICEINTERFACE_W *filter, int flags)
{
    return RegisterDeviceNotification(recipient, filter, flags);
}

int UnregisterDeviceNotification(void *registration)
{
    intptr_t index = (intptr_t)registration - 1;
    if (index < 0 || index >= MAX_REGISTRATIONS) return 0;
    pthread_mutex_lock(&lock);
    int ok = windows[index] != 0;
    windows[index] = 0;
    pthread_mutex_unlock(&lock);
    return ok;
}
