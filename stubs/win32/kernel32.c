/* Stand-in for the Windows kernel32.dll functions that the suite declares, built as
 * libkernel32.so for Mono. Each function does its real work on Linux: handles name events
 * (named events are shared) and the stand-in USB pedal, and overlapped reads of the pedal
 * complete by setting the event in their OVERLAPPED structure.
 *
 * A read sets its OVERLAPPED's Internal (status) and InternalHigh (bytes) when it ends, for
 * GetOverlappedResult, and ReadFile reports how it started through errno, which Mono hands on as
 * the last Win32 error.
 *
 * The stand-in pedal is a HID device whose settings come from the environment:
 *   USBPEDAL_VENDOR, USBPEDAL_PRODUCT   vendor and product ID (decimal); with either unset, no
 *                                       HID device is attached
 *   USBPEDAL_VERSION                    version number (default 0)
 *   USBPEDAL_REPORT_LENGTH              input report length in bytes (default 3)
 *   USBPEDAL_INPUT                      a file or FIFO, read as it grows: each line is one input
 *                                       report as hex bytes ("00 01"), or "remove" / "arrive" to
 *                                       take the pedal away and bring it back; blank lines and
 *                                       lines starting with # are skipped
 * hid.c, setupapi.c and user32.c reach the device through the stub_* functions below. */
#include <ctype.h>
#include <errno.h>
#include <pthread.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <time.h>
#include <unistd.h>
#include "win32stub.h"

#define INVALID_HANDLE_VALUE (-1)
#define WAIT_OBJECT_0 0
#define WAIT_TIMEOUT 258
#define WAIT_FAILED (-1)
#define INFINITE (-1)
#define MAX_HANDLES 1024
#define FIRST_HANDLE 0x100
#define QUEUE_SIZE 256
#define GENERIC_READ ((int)0x80000000)
#define STATUS_PENDING 0x103
#define STATUS_CANCELLED ((int)0xC0000120)
#define STATUS_DEVICE_NOT_CONNECTED ((int)0xC000009D)
#define ERROR_INVALID_HANDLE 6
#define ERROR_IO_PENDING 997
#define ERROR_DEVICE_NOT_CONNECTED 1167

typedef struct {
    int Internal, InternalHigh, Offset, OffsetHigh, hEvent;
} OVERLAPPED;

enum kind { FREE, EVENT, DEVICE };

typedef struct event {
    int manual, signaled, refs;
    char name[128];
} event_t;

typedef struct {
    enum kind kind;
    event_t *event;          /* EVENT */
    unsigned char *buffer;   /* DEVICE: the pending overlapped read, if buffer is set */
    int length, read_event;
    OVERLAPPED *overlapped;  /* DEVICE: the pending read's, and the thread that issued it */
    pthread_t reader;
    int generation;          /* DEVICE: the settings it was opened under */
    unsigned char (*queue)[64]; /* DEVICE opened for reading: its own copy of each report */
    int head, count;
} handle_t;

static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;
static pthread_cond_t changed = PTHREAD_COND_INITIALIZER;
static handle_t handles[MAX_HANDLES];

/* The stand-in device. */
static int attached, vendor, product, version, report_length = 3;
static char device_path[160];
static char *input_path;
static int feed_started, generation;
static stub_device_change_fn device_change_hook;

void OutputDebugStringA(const char *text)
{
    fprintf(stderr, "%s\n", text ? text : "");
    fflush(stderr);
}

int GetCurrentProcessId(void)
{
    return (int)getpid();
}

static int env_int(const char *name, int fallback)
{
    const char *value = getenv(name);
    return value && *value ? atoi(value) : fallback;
}

static void finish_read(handle_t *h, int status, int bytes);

/* The device that new settings unplugged fails its pending reads. */
static void fail_old_reads(void)
{
    for (int i = 0; i < MAX_HANDLES; i++)
        if (handles[i].kind == DEVICE && handles[i].buffer && handles[i].generation != generation)
            finish_read(&handles[i], STATUS_DEVICE_NOT_CONNECTED, 0);
}

/* Called with the lock held. The settings are read again when they have changed, which
 * plugs in another device (or none); its feed then starts on the next open. */
static void read_settings(void)
{
    static char key[1024];
    char now[1024];
    const char *names[] = { "USBPEDAL_VENDOR", "USBPEDAL_PRODUCT", "USBPEDAL_VERSION", "USBPEDAL_REPORT_LENGTH", "USBPEDAL_INPUT" };
    now[0] = 0;
    for (int i = 0; i < 5; i++) {
        const char *value = getenv(names[i]);
        strncat(now, value ? value : "-", sizeof now - strlen(now) - 2);
        strcat(now, "|");
    }
    if (strcmp(now, key) == 0) return;
    strcpy(key, now);
    generation++;
    fail_old_reads();
    feed_started = 0;
    attached = getenv("USBPEDAL_VENDOR") && getenv("USBPEDAL_PRODUCT");
    vendor = env_int("USBPEDAL_VENDOR", 0);
    product = env_int("USBPEDAL_PRODUCT", 0);
    version = env_int("USBPEDAL_VERSION", 0);
    report_length = env_int("USBPEDAL_REPORT_LENGTH", 3);
    if (report_length < 1 || report_length > 64) report_length = 3;
    free(input_path);
    input_path = getenv("USBPEDAL_INPUT") ? strdup(getenv("USBPEDAL_INPUT")) : NULL;
    snprintf(device_path, sizeof device_path,
             "\\\\?\\hid#vid_%04x&pid_%04x#standin#{4d1e55b2-f16f-11cf-88cb-001111000030}",
             vendor & 0xffff, product & 0xffff);
}

static handle_t *get(int handle, enum kind kind)
{
    int index = handle - FIRST_HANDLE;
    if (index < 0 || index >= MAX_HANDLES || handles[index].kind != kind) return NULL;
    return &handles[index];
}

static int new_handle(enum kind kind)
{
    for (int i = 0; i < MAX_HANDLES; i++)
        if (handles[i].kind == FREE) {
            memset(&handles[i], 0, sizeof handles[i]);
            handles[i].kind = kind;
            return FIRST_HANDLE + i;
        }
    return 0;
}

static void signal_event(int handle)
{
    handle_t *h = get(handle, EVENT);
    if (h) {
        h->event->signaled = 1;
        pthread_cond_broadcast(&changed);
    }
}

/* Ends a handle's pending read with a status and a byte count. */
static void finish_read(handle_t *h, int status, int bytes)
{
    h->overlapped->Internal = status;
    h->overlapped->InternalHigh = bytes;
    h->buffer = NULL;
    signal_event(h->read_event);
}

/* Each handle opened for reading gets every report, as HID does; a pending read takes the
 * oldest one of its handle. A removed pedal fails the pending reads and drops what is queued. */
static void complete_reads(void)
{
    for (int i = 0; i < MAX_HANDLES; i++) {
        handle_t *h = &handles[i];
        if (h->kind != DEVICE || h->generation != generation) continue;
        if (!attached) h->count = 0;
        if (!h->buffer) continue;
        if (!attached) {
            finish_read(h, STATUS_DEVICE_NOT_CONNECTED, 0);
        } else if (h->count > 0) {
            int n = h->length < report_length ? h->length : report_length;
            memcpy(h->buffer, h->queue[h->head], n);
            h->head = (h->head + 1) % QUEUE_SIZE;
            h->count--;
            finish_read(h, 0, n);
        }
    }
}

static int queued_reports(void)
{
    int count = 0;
    for (int i = 0; i < MAX_HANDLES; i++)
        if (handles[i].kind == DEVICE && handles[i].generation == generation) count += handles[i].count;
    return count;
}

static void feed_line(char *line, int mine)
{
    char *text = line;
    while (isspace((unsigned char)*text)) text++;
    for (char *end = text + strlen(text); end > text && isspace((unsigned char)end[-1]); ) *--end = 0;
    if (!*text || *text == '#') return;

    stub_device_change_fn notify = NULL;
    int arrived = 0;
    pthread_mutex_lock(&lock);
    if (strcmp(text, "remove") == 0) {
        /* The reports sent before the removal are read first (for up to a second). */
        for (int wait = 0; wait < 100 && queued_reports() > 0; wait++) {
            pthread_mutex_unlock(&lock);
            usleep(10000);
            pthread_mutex_lock(&lock);
        }
    }
    if (mine != generation) {
        /* a line of a device that has been unplugged by new settings */
    } else if (strcmp(text, "remove") == 0 || strcmp(text, "arrive") == 0) {
        arrived = text[0] == 'a';
        if (attached != arrived) {
            attached = arrived;
            notify = device_change_hook;
        }
        complete_reads();
    } else if (attached) {
        unsigned char report[64] = { 0 };
        char *next = text;
        for (int i = 0; i < report_length && *next; i++) report[i] = (unsigned char)strtoul(next, &next, 16);
        for (int i = 0; i < MAX_HANDLES; i++) {
            handle_t *h = &handles[i];
            if (h->kind != DEVICE || !h->queue || h->generation != generation || h->count == QUEUE_SIZE) continue;
            memcpy(h->queue[(h->head + h->count) % QUEUE_SIZE], report, sizeof report);
            h->count++;
        }
        complete_reads();
    }
    pthread_mutex_unlock(&lock);
    if (notify) notify(arrived, device_path);
}

/* Reads the input file as it grows (a FIFO blocks until its writer sends a line). */
static void *feed(void *arg)
{
    int mine = (int)(intptr_t)arg;
    char *path = NULL;
    pthread_mutex_lock(&lock);
    if (input_path) path = strdup(input_path);
    pthread_mutex_unlock(&lock);
    FILE *input = NULL;
    char line[512];
    size_t used = 0;
    for (;;) {
        pthread_mutex_lock(&lock);
        int current = mine == generation;
        pthread_mutex_unlock(&lock);
        if (!current || !path) break;
        if (!input && !(input = fopen(path, "r"))) {
            usleep(20000);
            continue;
        }
        int c = fgetc(input);
        if (c == EOF) {
            clearerr(input);
            usleep(10000);
            continue;
        }
        if (c == '\n' || used == sizeof line - 1) {
            line[used] = 0;
            used = 0;
            feed_line(line, mine);
        } else {
            line[used++] = (char)c;
        }
    }
    if (input) fclose(input);
    free(path);
    return NULL;
}

/* --- what hid.c, setupapi.c and user32.c use ---------------------------------------------- */

const char *stub_device_path(void)
{
    pthread_mutex_lock(&lock);
    read_settings();
    const char *path = attached ? device_path : NULL;
    pthread_mutex_unlock(&lock);
    return path;
}

int stub_device_attributes(int handle, int *vendor_id, int *product_id, int *version_number, int *length)
{
    pthread_mutex_lock(&lock);
    int ok = get(handle, DEVICE) != NULL && attached;
    if (ok) {
        *vendor_id = vendor;
        *product_id = product;
        *version_number = version;
        *length = report_length;
    }
    pthread_mutex_unlock(&lock);
    return ok;
}

void stub_set_device_change_hook(stub_device_change_fn hook)
{
    pthread_mutex_lock(&lock);
    device_change_hook = hook;
    pthread_mutex_unlock(&lock);
}

/* --- kernel32 ------------------------------------------------------------------------------ */

int CreateEventA(void *attributes, int manualReset, int initialState, const char *name)
{
    (void)attributes;
    pthread_mutex_lock(&lock);
    event_t *shared = NULL;
    if (name && *name)
        for (int i = 0; i < MAX_HANDLES && !shared; i++)
            if (handles[i].kind == EVENT && strcmp(handles[i].event->name, name) == 0) shared = handles[i].event;
    int handle = new_handle(EVENT);
    if (handle) {
        if (!shared) {
            shared = calloc(1, sizeof *shared);
            shared->manual = manualReset != 0;
            shared->signaled = initialState != 0;
            if (name) snprintf(shared->name, sizeof shared->name, "%s", name);
        }
        shared->refs++;
        get(handle, EVENT)->event = shared;
    }
    pthread_mutex_unlock(&lock);
    return handle;
}

int CreateEvent(void *attributes, int manualReset, int initialState, const char *name)
{
    return CreateEventA(attributes, manualReset, initialState, name);
}

static int set_state(int handle, int signaled)
{
    pthread_mutex_lock(&lock);
    handle_t *h = get(handle, EVENT);
    if (h) {
        h->event->signaled = signaled;
        pthread_cond_broadcast(&changed);
    }
    pthread_mutex_unlock(&lock);
    return h != NULL;
}

int SetEvent(int handle) { return set_state(handle, 1); }
int ResetEvent(int handle) { return set_state(handle, 0); }

/* Waits until one (or, with waitAll, each) of the events is signaled; an auto-reset event is
 * cleared by the wait that it ends. */
int WaitForMultipleObjects(int count, const int *list, int waitAll, int milliseconds)
{
    struct timespec deadline;
    clock_gettime(CLOCK_REALTIME, &deadline);
    deadline.tv_sec += milliseconds / 1000;
    deadline.tv_nsec += (long)(milliseconds % 1000) * 1000000L;
    if (deadline.tv_nsec >= 1000000000L) { deadline.tv_sec++; deadline.tv_nsec -= 1000000000L; }

    pthread_mutex_lock(&lock);
    int result = WAIT_TIMEOUT;
    for (;;) {
        int first = -1, all = 1;
        for (int i = 0; i < count; i++) {
            handle_t *h = get(list[i], EVENT);
            if (!h) { result = WAIT_FAILED; goto done; }
            if (h->event->signaled) { if (first < 0) first = i; } else all = 0;
        }
        if (waitAll ? all : first >= 0) {
            for (int i = 0; i < count; i++) {
                event_t *e = get(list[i], EVENT)->event;
                if (!e->manual && (waitAll || i == first)) e->signaled = 0;
            }
            result = WAIT_OBJECT_0 + (waitAll ? 0 : first);
            goto done;
        }
        if (milliseconds == INFINITE) pthread_cond_wait(&changed, &lock);
        else if (pthread_cond_timedwait(&changed, &lock, &deadline) != 0) goto done;
    }
done:
    pthread_mutex_unlock(&lock);
    return result;
}

int WaitForSingleObject(int handle, int milliseconds)
{
    return WaitForMultipleObjects(1, &handle, 0, milliseconds);
}

/* Opens the stand-in pedal by its path; no other device or file is opened this way. */
int CreateFileA(const char *path, int access, int share, void *attributes, int disposition, int flags, int templateFile)
{
    (void)share; (void)attributes; (void)disposition; (void)flags; (void)templateFile;
    pthread_mutex_lock(&lock);
    read_settings();
    int handle = INVALID_HANDLE_VALUE;
    if (path && attached && strcmp(path, device_path) == 0) {
        handle = new_handle(DEVICE);
        if (handle) {
            get(handle, DEVICE)->generation = generation;
            if (access & GENERIC_READ) get(handle, DEVICE)->queue = calloc(QUEUE_SIZE, 64);
        } else {
            handle = INVALID_HANDLE_VALUE;
        }
        if (handle != INVALID_HANDLE_VALUE && input_path && !feed_started) {
            pthread_t thread;
            feed_started = pthread_create(&thread, NULL, feed, (void *)(intptr_t)generation) == 0;
            if (feed_started) pthread_detach(thread);
        }
    }
    pthread_mutex_unlock(&lock);
    return handle;
}

int CreateFile(const char *path, int access, int share, void *attributes, int disposition, int flags, int templateFile)
{
    return CreateFileA(path, access, share, attributes, disposition, flags, templateFile);
}

/* An overlapped read of one input report: it resets the OVERLAPPED event, and sets it when a
 * report has been copied to the buffer (at once when one is queued), or when the pedal is
 * removed. Returns 0, as Windows does for a read left pending (last error ERROR_IO_PENDING); a
 * read of a removed pedal fails at once and sets nothing. */
int ReadFile(int handle, unsigned char *buffer, int length, int *bytesRead, OVERLAPPED *overlapped)
{
    pthread_mutex_lock(&lock);
    handle_t *h = get(handle, DEVICE);
    handle_t *e = overlapped ? get(overlapped->hEvent, EVENT) : NULL;
    if (e) e->event->signaled = 0;
    int error = !h ? ERROR_INVALID_HANDLE : ERROR_DEVICE_NOT_CONNECTED;
    if (h && attached && h->generation == generation && overlapped && length > 0) {
        h->buffer = buffer;
        h->length = length;
        h->read_event = overlapped->hEvent;
        h->overlapped = overlapped;
        h->reader = pthread_self();
        overlapped->Internal = STATUS_PENDING;
        if (bytesRead) *bytesRead = 0;
        complete_reads();
        error = ERROR_IO_PENDING;
    }
    pthread_mutex_unlock(&lock);
    errno = error;
    return 0;
}

/* How an overlapped read ended; with wait set, a pending one is waited for first. */
int GetOverlappedResult(int handle, OVERLAPPED *overlapped, int *bytes, int wait)
{
    (void)handle;
    pthread_mutex_lock(&lock);
    int status = overlapped->Internal;
    pthread_mutex_unlock(&lock);
    if (status == STATUS_PENDING && wait) {
        WaitForSingleObject(overlapped->hEvent, INFINITE);
        pthread_mutex_lock(&lock);
        status = overlapped->Internal;
        pthread_mutex_unlock(&lock);
    }
    if (bytes) *bytes = overlapped->InternalHigh;
    return status == 0;
}

/* Cancels the pending read that the calling thread issued on the handle, as Windows does. */
int CancelIo(int handle)
{
    pthread_mutex_lock(&lock);
    handle_t *h = get(handle, DEVICE);
    if (h && h->buffer && pthread_equal(h->reader, pthread_self())) finish_read(h, STATUS_CANCELLED, 0);
    pthread_mutex_unlock(&lock);
    return h != NULL;
}

/* Closing an event also drops any pending read that would set it, so no read outlives the
 * buffer of the thread that waited on it. Closing a device ends its pending read as cancelled. */
int CloseHandle(int handle)
{
    pthread_mutex_lock(&lock);
    int index = handle - FIRST_HANDLE, ok = 0;
    if (index >= 0 && index < MAX_HANDLES && handles[index].kind != FREE) {
        if (handles[index].kind == DEVICE && handles[index].buffer) finish_read(&handles[index], STATUS_CANCELLED, 0);
        if (handles[index].kind == EVENT) {
            for (int i = 0; i < MAX_HANDLES; i++)
                if (handles[i].kind == DEVICE && handles[i].buffer && handles[i].read_event == handle) handles[i].buffer = NULL;
            if (--handles[index].event->refs == 0) free(handles[index].event);
        }
        free(handles[index].queue);
        memset(&handles[index], 0, sizeof handles[index]);
        ok = 1;
    }
    pthread_mutex_unlock(&lock);
    return ok;
}
