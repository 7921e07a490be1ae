/* Stand-in for the Windows setupapi.dll functions that USBFootPedalLibrary declares, built as
 * libsetupapi.so. A device information set lists the attached devices of one interface class;
 * the only device here is kernel32.c's stand-in pedal, of the HID class. */
#include <stdlib.h>
#include <string.h>
#include "win32stub.h"

typedef struct { unsigned int a; unsigned short b, c; unsigned char d[8]; } GUID;
typedef struct { int cbSize; GUID InterfaceClassGuid; int Flags; void *Reserved; } SP_DEVICE_INTERFACE_DATA;
typedef struct { int count; GUID guid; char path[160]; } info_set;

static const GUID hid_class = { 0x4D1E55B2, 0xF16F, 0x11CF, { 0x88, 0xCB, 0x00, 0x11, 0x11, 0x00, 0x00, 0x30 } };

info_set *SetupDiGetClassDevsA(const GUID *guid, const char *enumerator, void *parent, int flags)
{
    (void)enumerator; (void)parent; (void)flags;
    info_set *set = calloc(1, sizeof *set);
    const char *path = stub_device_path();
    if (guid && path && memcmp(guid, &hid_class, sizeof hid_class) == 0) {
        set->count = 1;
        set->guid = *guid;
        strncpy(set->path, path, sizeof set->path - 1);
    }
    return set;
}

int SetupDiEnumDeviceInterfaces(info_set *set, void *infoData, const GUID *guid, int index, SP_DEVICE_INTERFACE_DATA *data)
{
    (void)infoData;
    if (!set || !guid || index < 0 || index >= set->count || memcmp(guid, &set->guid, sizeof *guid) != 0) return 0;
    data->InterfaceClassGuid = set->guid;
    data->Flags = 1;
    data->Reserved = (void *)(long)index;
    return 1;
}

/* SP_DEVICE_INTERFACE_DETAIL_DATA_A: cbSize, then the path from offset 4. */
int SetupDiGetDeviceInterfaceDetailA(info_set *set, SP_DEVICE_INTERFACE_DATA *data, char *detail, int size, int *required, void *infoData)
{
    (void)infoData;
    if (!set || !data) return 0;
    int needed = 4 + (int)strlen(set->path) + 1;
    if (required) *required = needed;
    if (!detail || size < needed) return 0;
    strcpy(detail + 4, set->path);
    return 1;
}

int SetupDiDestroyDeviceInfoList(info_set *set)
{
    free(set);
    return 1;
}
