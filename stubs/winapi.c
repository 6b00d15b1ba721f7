/*
 * Stand-in for the Windows DLLs that the program calls (kernel32, hid, setupapi, user32, shell32)
 * and for the USB HID device itself, so that it runs under Mono on Linux. One library serves them
 * all: LD_PRELOADed for kernel32 (which Mono looks up in its own process) and reached through
 * symlinks named libhid.so, libsetupapi.so, libuser32.so and libshell32.so for the others.
 *
 * - kernel32 profile calls: a real INI file, section and key names matched without regard to case.
 * - shell32: the "Recent" folder is $HOME/Recent.
 * - The device: every "vvvv:pppp" (hex) in STUB_HID_DEVICES, or 04d8:0055 when it is unset, is a
 *   present HID interface with 64-byte reports. Each output report written to it is appended to the
 *   file named by STUB_HID_LOG, as the text between the report ID and CR LF, one line each, and is
 *   answered with an input report whose bytes 1 and 2 are STUB_HID_REPLY ("153,0" when unset).
 *
 * Win32 errors are reported through errno, which Mono reads as the last error. Handles are pointers,
 * which no file descriptor can equal, so Mono's own close of a SafeFileHandle passes them by.
 */
#include <ctype.h>
#include <errno.h>
#include <pthread.h>
#include <stddef.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <time.h>

typedef int32_t BOOL;
typedef unsigned char BOOLEAN;
typedef uint32_t DWORD;
typedef uint16_t USHORT;
typedef void *HANDLE;
typedef struct { uint32_t Data1; uint16_t Data2, Data3; unsigned char Data4[8]; } GUID;

#define INVALID_HANDLE_VALUE ((HANDLE)(intptr_t)-1)
#define ERROR_FILE_NOT_FOUND 2
#define ERROR_ACCESS_DENIED 5
#define ERROR_INVALID_HANDLE 6
#define ERROR_INVALID_DATA 13
#define ERROR_INVALID_PARAMETER 87
#define ERROR_INSUFFICIENT_BUFFER 122
#define ERROR_NO_MORE_ITEMS 259
#define ERROR_IO_INCOMPLETE 996
#define ERROR_IO_PENDING 997
#define ERROR_INVALID_USER_BUFFER 1784
#define GENERIC_READ 0x80000000u
#define GENERIC_WRITE 0x40000000u
#define FILE_FLAG_OVERLAPPED 0x40000000u
#define STATUS_PENDING 0x103
#define STATUS_CANCELLED 0xC0000120u
#define WAIT_OBJECT_0 0
#define WAIT_TIMEOUT 0x102
#define INFINITE 0xFFFFFFFFu
#define DIGCF_DEVICEINTERFACE 0x10
#define SPINT_ACTIVE 1
#define DBT_DEVTYP_DEVICEINTERFACE 5
#define HIDP_STATUS_SUCCESS 0x00110000
#define HIDP_STATUS_INVALID_PREPARSED_DATA 0xC0110001u
#define S_OK 0
#define E_INVALIDARG 0x80070057u
#define CSIDL_RECENT 8
#define MAX_PATH 260

#define REPORT_LENGTH 64
#define INPUT_BUFFERS 32
#define MAX_DEVICES 16

static const GUID hid_guid = {0x4D1E55B2, 0xF16F, 0x11CF, {0x88, 0xCB, 0x00, 0x11, 0x11, 0x00, 0x00, 0x30}};
static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;
static pthread_cond_t signalled = PTHREAD_COND_INITIALIZER;

static BOOL fail(int error) { errno = error; return 0; }

/* ---------------------------------------------------------------- kernel32: profile files */

static char *read_file(const char *path, size_t *length)
{
    FILE *f = fopen(path, "rb");
    char *data = NULL;
    long size;
    *length = 0;
    if (!f) return NULL;
    if (fseek(f, 0, SEEK_END) == 0 && (size = ftell(f)) >= 0 && fseek(f, 0, SEEK_SET) == 0 &&
        (data = malloc(size + 1)) != NULL)
        *length = fread(data, 1, size, f);
    fclose(f);
    return data;
}

static char *unix_path(const char *path)
{
    char *p = strdup(path), *c;
    for (c = p; *c; c++)
        if (*c == '\\') *c = '/';
    return p;
}

static int same_name(const char *a, size_t alen, const char *b)
{
    return alen == strlen(b) && strncasecmp(a, b, alen) == 0;
}

static void trim(const char **start, const char **end)
{
    while (*start < *end && isspace((unsigned char)**start)) (*start)++;
    while (*end > *start && isspace((unsigned char)(*end)[-1])) (*end)--;
}

/* Where a key stands in an INI text. value/value_end: the key's value (NULL when the key is
 * missing); insert: where a missing key goes, after the section's last line (NULL when the
 * section is missing). */
typedef struct { const char *value, *value_end, *insert; } ini_place;

static ini_place find_key(const char *text, size_t length, const char *section, const char *key)
{
    ini_place place = {NULL, NULL, NULL};
    const char *line = text, *end = text + length;
    int in_section = 0;
    while (line < end) {
        const char *eol = memchr(line, '\n', end - line), *next, *s, *e, *eq;
        next = eol ? eol + 1 : end;
        s = line; e = eol ? eol : end;
        trim(&s, &e);
        if (s < e && *s == '[') {
            const char *close = memchr(s, ']', e - s), *n = s + 1, *ne = close ? close : e;
            trim(&n, &ne);
            in_section = same_name(n, ne - n, section);
        } else if (in_section && (eq = memchr(s, '=', e - s)) != NULL) {
            const char *k = s, *ke = eq, *v = eq + 1, *ve = e;
            trim(&k, &ke);
            trim(&v, &ve);
            if (same_name(k, ke - k, key)) {
                place.value = v;
                place.value_end = ve;
                return place;
            }
        }
        if (in_section && s < e) place.insert = next;
        line = next;
    }
    return place;
}

DWORD GetPrivateProfileString(const char *app_name, const char *key_name, const char *default_value,
                              char *returned, DWORD size, const char *file_name)
{
    size_t length, n;
    char *path = unix_path(file_name), *text = read_file(path, &length);
    ini_place place = text ? find_key(text, length, app_name, key_name) : (ini_place){NULL, NULL, NULL};
    const char *value = place.value ? place.value : (default_value ? default_value : "");
    size_t value_length = place.value ? (size_t)(place.value_end - place.value) : strlen(value);
    n = 0;
    if (size > 0) {
        n = value_length < size - 1 ? value_length : size - 1;
        /* A value cut short is cut before a character, not inside its UTF-8 bytes. */
        if (n < value_length)
            while (n > 0 && ((unsigned char)value[n] & 0xC0) == 0x80) n--;
        memcpy(returned, value, n);
        returned[n] = '\0';
    }
    free(text);
    free(path);
    return (DWORD)n;
}

BOOL WritePrivateProfileString(const char *app_name, const char *key_name, const char *value,
                               const char *file_name)
{
    size_t length;
    char *path = unix_path(file_name), *text = read_file(path, &length);
    ini_place place = text ? find_key(text, length, app_name, key_name) : (ini_place){NULL, NULL, NULL};
    const char *head_end, *tail;
    FILE *f = fopen(path, "wb");
    int saved = errno;
    BOOL ok = f != NULL;
    if (f) {
        if (place.value) {
            head_end = place.value;
            tail = place.value_end;
        } else {
            head_end = tail = place.insert ? place.insert : text + length;
        }
        fwrite(text, 1, head_end - text, f);
        if (place.value) {
            fputs(value, f);
        } else {
            if (head_end > text && head_end[-1] != '\n') fputs("\r\n", f);
            if (!place.insert) fprintf(f, "[%s]\r\n", app_name);
            fprintf(f, "%s=%s\r\n", key_name, value);
        }
        fwrite(tail, 1, text + length - tail, f);
        ok = fclose(f) == 0;
        saved = errno;
    }
    free(text);
    free(path);
    return ok ? 1 : fail(saved);
}

/* ---------------------------------------------------------------- shell32 */

/* The caller keeps the item ID list in a 32-bit Integer, so it is a number, not a pointer. */
#define ID_LIST_BASE 0x5000

int32_t SHGetSpecialFolderLocation(int32_t owner, int32_t folder, int32_t *id_list)
{
    (void)owner;
    if (folder != CSIDL_RECENT) return (int32_t)E_INVALIDARG;
    *id_list = ID_LIST_BASE + folder;
    return S_OK;
}

BOOL SHGetPathFromIDList(intptr_t id_list, char *path)
{
    const char *home = getenv("HOME");
    path[0] = '\0';
    if (id_list != ID_LIST_BASE + CSIDL_RECENT || !home) return 0;
    snprintf(path, MAX_PATH, "%s/Recent", home);
    return 1;
}

/* ---------------------------------------------------------------- the devices */

typedef struct { char path[96]; USHORT vendor, product; } device_id;

typedef struct device {
    char path[96];
    unsigned char queue[INPUT_BUFFERS][REPORT_LENGTH];
    int queued;
    struct device *next;
} device;

static device *devices;

/* The devices present now, as STUB_HID_DEVICES lists them. */
static int present_devices(device_id *ids)
{
    const char *list = getenv("STUB_HID_DEVICES");
    unsigned vendor, product;
    int count = 0, used;
    if (!list) list = "04d8:0055";
    while (count < MAX_DEVICES && sscanf(list, " %x:%x%n", &vendor, &product, &used) == 2) {
        ids[count].vendor = (USHORT)vendor;
        ids[count].product = (USHORT)product;
        snprintf(ids[count].path, sizeof ids[count].path,
                 "\\\\?\\hid#vid_%04x&pid_%04x#%d#{4d1e55b2-f16f-11cf-88cb-001111000030}", vendor, product, count);
        count++;
        list += used;
    }
    return count;
}

/* The state of the device at path, kept while the program runs. */
static device *device_state(const char *path)
{
    device *d;
    for (d = devices; d; d = d->next)
        if (strcmp(d->path, path) == 0) return d;
    d = calloc(1, sizeof *d);
    strcpy(d->path, path);
    d->next = devices;
    return devices = d;
}

/* ---------------------------------------------------------------- kernel32: handles */

enum kind { KIND_FILE = 0x48494446, KIND_EVENT, KIND_INFO_SET, KIND_NOTIFICATION, KIND_PREPARSED };

typedef struct {
    uintptr_t Internal, InternalHigh;
    DWORD Offset, OffsetHigh;
    HANDLE hEvent;
} OVERLAPPED;

typedef struct file {
    enum kind kind;
    device *dev;
    device_id id;
    DWORD access, flags;
    unsigned char *pending_buffer;
    OVERLAPPED *pending;
    struct file *next;
} file;

typedef struct { enum kind kind; int manual, signalled; } event;

static file *open_files;

static void *object(HANDLE h, enum kind kind)
{
    return h && h != INVALID_HANDLE_VALUE && *(enum kind *)h == kind ? h : NULL;
}

/* Frees an object of the given kind; false when h is not one. */
static int release(HANDLE h, enum kind kind)
{
    enum kind *o = object(h, kind);
    if (!o) return 0;
    *o = 0;
    free(o);
    return 1;
}

static void set_event(HANDLE h)
{
    event *e = object(h, KIND_EVENT);
    if (e) {
        e->signalled = 1;
        pthread_cond_broadcast(&signalled);
    }
}

static void finish(OVERLAPPED *ov, uintptr_t status, uintptr_t bytes)
{
    ov->Internal = status;
    ov->InternalHigh = bytes;
    set_event(ov->hEvent);
}

HANDLE CreateFile(const char *name, DWORD access, DWORD share, void *security, DWORD disposition,
                  DWORD flags, HANDLE template_file)
{
    device_id ids[MAX_DEVICES];
    int count = present_devices(ids), i;
    file *f;
    (void)share; (void)security; (void)disposition; (void)template_file;
    for (i = 0; name && i < count; i++)
        if (strcasecmp(ids[i].path, name) == 0) break;
    if (!name || i == count) {
        errno = ERROR_FILE_NOT_FOUND;
        return INVALID_HANDLE_VALUE;
    }
    f = calloc(1, sizeof *f);
    f->kind = KIND_FILE;
    f->id = ids[i];
    f->access = access;
    f->flags = flags;
    pthread_mutex_lock(&lock);
    f->dev = device_state(ids[i].path);
    f->next = open_files;
    open_files = f;
    pthread_mutex_unlock(&lock);
    return f;
}

BOOL ReadFile(HANDLE h, unsigned char *buffer, DWORD size, DWORD *read, OVERLAPPED *ov)
{
    file *f = object(h, KIND_FILE);
    device *d;
    if (!f) return fail(ERROR_INVALID_HANDLE);
    if (!(f->access & GENERIC_READ)) return fail(ERROR_ACCESS_DENIED);
    if (size < REPORT_LENGTH) return fail(ERROR_INVALID_USER_BUFFER);
    if (!ov || !(f->flags & FILE_FLAG_OVERLAPPED)) return fail(ERROR_INVALID_PARAMETER);
    pthread_mutex_lock(&lock);
    d = f->dev;
    if (d->queued > 0) {
        memcpy(buffer, d->queue[0], REPORT_LENGTH);
        memmove(d->queue[0], d->queue[1], (size_t)--d->queued * REPORT_LENGTH);
        if (read) *read = REPORT_LENGTH;
        finish(ov, 0, REPORT_LENGTH);
        pthread_mutex_unlock(&lock);
        return 1;
    }
    ov->Internal = STATUS_PENDING;
    if (object(ov->hEvent, KIND_EVENT)) ((event *)ov->hEvent)->signalled = 0;
    f->pending = ov;
    f->pending_buffer = buffer;
    pthread_mutex_unlock(&lock);
    return fail(ERROR_IO_PENDING);
}

static void log_report(const unsigned char *report)
{
    const char *log = getenv("STUB_HID_LOG");
    size_t n = 1;
    FILE *f;
    while (n < REPORT_LENGTH && report[n] && !(report[n] == '\r' && n + 1 < REPORT_LENGTH && report[n + 1] == '\n'))
        n++;
    if (!log || !(f = fopen(log, "ab"))) return;
    fwrite(report + 1, 1, n - 1, f);
    fputc('\n', f);
    fclose(f);
}

/* The device's answer to an output report: an input report, handed to a pending read or queued. */
static void answer(device *d, unsigned char report_id)
{
    const char *reply = getenv("STUB_HID_REPLY");
    unsigned status1 = 153, status2 = 0;
    unsigned char report[REPORT_LENGTH] = {0};
    file *f;
    if (reply) sscanf(reply, "%u,%u", &status1, &status2);
    report[0] = report_id;
    report[1] = (unsigned char)status1;
    report[2] = (unsigned char)status2;
    for (f = open_files; f; f = f->next)
        if (f->dev == d && f->pending) {
            memcpy(f->pending_buffer, report, REPORT_LENGTH);
            finish(f->pending, 0, REPORT_LENGTH);
            f->pending = NULL;
            return;
        }
    if (d->queued == INPUT_BUFFERS) /* A full queue drops its oldest report. */
        memmove(d->queue[0], d->queue[1], (size_t)--d->queued * REPORT_LENGTH);
    memcpy(d->queue[d->queued++], report, REPORT_LENGTH);
}

BOOL WriteFile(HANDLE h, const unsigned char *buffer, DWORD size, DWORD *written, OVERLAPPED *ov)
{
    file *f = object(h, KIND_FILE);
    if (!f) return fail(ERROR_INVALID_HANDLE);
    if (!(f->access & GENERIC_WRITE)) return fail(ERROR_ACCESS_DENIED);
    if (size != REPORT_LENGTH) return fail(ERROR_INVALID_PARAMETER);
    pthread_mutex_lock(&lock);
    log_report(buffer);
    answer(f->dev, buffer[0]);
    if (written) *written = size;
    if (ov) finish(ov, 0, size);
    pthread_mutex_unlock(&lock);
    return 1;
}

BOOL GetOverlappedResult(HANDLE h, OVERLAPPED *ov, DWORD *transferred, BOOL wait)
{
    (void)wait;
    if (!object(h, KIND_FILE)) return fail(ERROR_INVALID_HANDLE);
    if (ov->Internal == STATUS_PENDING) return fail(ERROR_IO_INCOMPLETE);
    *transferred = (DWORD)ov->InternalHigh;
    return ov->Internal == 0 ? 1 : fail(ERROR_INVALID_PARAMETER);
}

BOOL CancelIo(HANDLE h)
{
    file *f = object(h, KIND_FILE);
    if (!f) return fail(ERROR_INVALID_HANDLE);
    pthread_mutex_lock(&lock);
    if (f->pending) finish(f->pending, STATUS_CANCELLED, 0);
    f->pending = NULL;
    pthread_mutex_unlock(&lock);
    return 1;
}

HANDLE CreateEvent(void *security, BOOL manual_reset, BOOL initial_state, const char *name)
{
    event *e = malloc(sizeof *e);
    (void)security; (void)name;
    e->kind = KIND_EVENT;
    e->manual = manual_reset;
    e->signalled = initial_state;
    return e;
}

DWORD WaitForSingleObject(HANDLE h, DWORD milliseconds)
{
    event *e = object(h, KIND_EVENT);
    struct timespec deadline;
    DWORD result = WAIT_TIMEOUT;
    if (!e) {
        errno = ERROR_INVALID_HANDLE;
        return 0xFFFFFFFFu;
    }
    clock_gettime(CLOCK_REALTIME, &deadline);
    deadline.tv_sec += milliseconds / 1000;
    deadline.tv_nsec += (long)(milliseconds % 1000) * 1000000L;
    if (deadline.tv_nsec >= 1000000000L) {
        deadline.tv_sec++;
        deadline.tv_nsec -= 1000000000L;
    }
    pthread_mutex_lock(&lock);
    while (!e->signalled) {
        if (milliseconds == INFINITE) pthread_cond_wait(&signalled, &lock);
        else if (pthread_cond_timedwait(&signalled, &lock, &deadline) != 0) break;
    }
    if (e->signalled) {
        result = WAIT_OBJECT_0;
        if (!e->manual) e->signalled = 0;
    }
    pthread_mutex_unlock(&lock);
    return result;
}

/* The program closes its events here; Mono closes a SafeFileHandle by itself, without this call. */
BOOL CloseHandle(HANDLE h)
{
    return release(h, KIND_EVENT) ? 1 : fail(ERROR_INVALID_HANDLE);
}

/* ---------------------------------------------------------------- setupapi */

typedef struct { DWORD cbSize; GUID InterfaceClassGuid; DWORD Flags; uintptr_t Reserved; } SP_DEVICE_INTERFACE_DATA;
typedef struct { DWORD cbSize; char DevicePath[1]; } SP_DEVICE_INTERFACE_DETAIL_DATA;
typedef struct { enum kind kind; int count; device_id ids[MAX_DEVICES]; } info_set;

HANDLE SetupDiGetClassDevs(const GUID *class_guid, void *enumerator, HANDLE parent, DWORD flags)
{
    info_set *set = calloc(1, sizeof *set);
    (void)enumerator; (void)parent;
    set->kind = KIND_INFO_SET;
    if ((flags & DIGCF_DEVICEINTERFACE) && memcmp(class_guid, &hid_guid, sizeof hid_guid) == 0)
        set->count = present_devices(set->ids);
    return set;
}

BOOL SetupDiEnumDeviceInterfaces(HANDLE h, void *info_data, const GUID *guid, DWORD index,
                                 SP_DEVICE_INTERFACE_DATA *data)
{
    info_set *set = object(h, KIND_INFO_SET);
    (void)info_data;
    if (!set) return fail(ERROR_INVALID_HANDLE);
    if (data->cbSize != sizeof *data) return fail(ERROR_INVALID_USER_BUFFER);
    if (index >= (DWORD)set->count) return fail(ERROR_NO_MORE_ITEMS);
    data->InterfaceClassGuid = *guid;
    data->Flags = SPINT_ACTIVE;
    data->Reserved = index + 1;
    return 1;
}

BOOL SetupDiGetDeviceInterfaceDetail(HANDLE h, SP_DEVICE_INTERFACE_DATA *data,
                                     SP_DEVICE_INTERFACE_DETAIL_DATA *detail, DWORD size,
                                     DWORD *required, void *info_data)
{
    info_set *set = object(h, KIND_INFO_SET);
    DWORD needed;
    (void)info_data;
    if (!set) return fail(ERROR_INVALID_HANDLE);
    if (data->Reserved < 1 || data->Reserved > (uintptr_t)set->count) return fail(ERROR_INVALID_PARAMETER);
    needed = offsetof(SP_DEVICE_INTERFACE_DETAIL_DATA, DevicePath) + strlen(set->ids[data->Reserved - 1].path) + 1;
    if (required) *required = needed;
    if (!detail) return fail(size ? ERROR_INVALID_USER_BUFFER : ERROR_INSUFFICIENT_BUFFER);
    if (detail->cbSize != sizeof *detail) return fail(ERROR_INVALID_USER_BUFFER);
    if (size < needed) return fail(ERROR_INSUFFICIENT_BUFFER);
    strcpy(detail->DevicePath, set->ids[data->Reserved - 1].path);
    return 1;
}

BOOL SetupDiDestroyDeviceInfoList(HANDLE h)
{
    return release(h, KIND_INFO_SET) ? 1 : fail(ERROR_INVALID_HANDLE);
}

/* ---------------------------------------------------------------- hid */

typedef struct { DWORD Size; USHORT VendorID, ProductID, VersionNumber; } HIDD_ATTRIBUTES;
typedef struct {
    USHORT Usage, UsagePage, InputReportByteLength, OutputReportByteLength, FeatureReportByteLength;
    USHORT Reserved[17];
    USHORT NumberLinkCollectionNodes, NumberInputButtonCaps, NumberInputValueCaps,
        NumberInputDataIndices, NumberOutputButtonCaps, NumberOutputValueCaps,
        NumberOutputDataIndices, NumberFeatureButtonCaps, NumberFeatureValueCaps,
        NumberFeatureDataIndices;
} HIDP_CAPS;
typedef struct { enum kind kind; } preparsed;

void HidD_GetHidGuid(GUID *guid) { *guid = hid_guid; }

BOOLEAN HidD_GetAttributes(HANDLE h, HIDD_ATTRIBUTES *attributes)
{
    file *f = object(h, KIND_FILE);
    if (!f) return (BOOLEAN)fail(ERROR_INVALID_HANDLE);
    attributes->VendorID = f->id.vendor;
    attributes->ProductID = f->id.product;
    attributes->VersionNumber = 0x0100;
    return 1;
}

BOOLEAN HidD_GetPreparsedData(HANDLE h, void **data)
{
    preparsed *p;
    if (!object(h, KIND_FILE)) return (BOOLEAN)fail(ERROR_INVALID_HANDLE);
    p = malloc(sizeof *p);
    p->kind = KIND_PREPARSED;
    *data = p;
    return 1;
}

BOOLEAN HidD_FreePreparsedData(void *data)
{
    return release(data, KIND_PREPARSED) ? 1 : (BOOLEAN)fail(ERROR_INVALID_PARAMETER);
}

/* A vendor-defined top-level collection with one value of 63 bytes each way. */
int32_t HidP_GetCaps(void *data, HIDP_CAPS *caps)
{
    if (!object(data, KIND_PREPARSED)) return (int32_t)HIDP_STATUS_INVALID_PREPARSED_DATA;
    memset(caps, 0, sizeof *caps);
    caps->Usage = 0x0001;
    caps->UsagePage = 0xFF00;
    caps->InputReportByteLength = caps->OutputReportByteLength = REPORT_LENGTH;
    caps->NumberLinkCollectionNodes = 1;
    caps->NumberInputValueCaps = caps->NumberInputDataIndices = 1;
    caps->NumberOutputValueCaps = caps->NumberOutputDataIndices = 1;
    return HIDP_STATUS_SUCCESS;
}

BOOLEAN HidD_GetNumInputBuffers(HANDLE h, DWORD *count)
{
    if (!object(h, KIND_FILE)) return (BOOLEAN)fail(ERROR_INVALID_HANDLE);
    *count = INPUT_BUFFERS;
    return 1;
}

BOOLEAN HidD_FlushQueue(HANDLE h)
{
    file *f = object(h, KIND_FILE);
    if (!f) return (BOOLEAN)fail(ERROR_INVALID_HANDLE);
    pthread_mutex_lock(&lock);
    f->dev->queued = 0;
    pthread_mutex_unlock(&lock);
    return 1;
}

/* ---------------------------------------------------------------- user32 */

typedef struct { DWORD dbcc_size, dbcc_devicetype, dbcc_reserved; GUID dbcc_classguid; } DEV_BROADCAST_DEVICEINTERFACE;
/* The registration is kept; no device arrives or leaves here, so no notice is ever sent. */
HANDLE RegisterDeviceNotification(HANDLE recipient, const DEV_BROADCAST_DEVICEINTERFACE *filter, DWORD flags)
{
    enum kind *n;
    (void)recipient; (void)flags;
    if (filter->dbcc_size < sizeof *filter || filter->dbcc_devicetype != DBT_DEVTYP_DEVICEINTERFACE) {
        errno = ERROR_INVALID_DATA;
        return NULL;
    }
    n = malloc(sizeof *n);
    *n = KIND_NOTIFICATION;
    return n;
}
