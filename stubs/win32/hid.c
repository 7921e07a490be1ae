/* Stand-in for the Windows hid.dll functions that USBFootPedalLibrary declares, built as
 * libhid.so. The only HID device is kernel32.c's stand-in pedal. */
#include <stdlib.h>
#include <string.h>
#include "win32stub.h"

#define HIDP_STATUS_SUCCESS 0x00110000
#define HIDP_STATUS_INVALID_PREPARSED_DATA ((int)0xC0110001)

typedef struct { unsigned int a; unsigned short b, c; unsigned char d[8]; } GUID;
typedef struct { int Size; short VendorID, ProductID, VersionNumber; } HIDD_ATTRIBUTES;
typedef struct {
    short Usage, UsagePage, InputReportByteLength, OutputReportByteLength, FeatureReportByteLength;
    short Reserved[17];
    short Counts[10];
} HIDP_CAPS;
typedef struct { int magic, reportLength; } preparsed_t;

/* The interface class of HID devices, {4D1E55B2-F16F-11CF-88CB-001111000030}. */
void HidD_GetHidGuid(GUID *guid)
{
    static const GUID hid = { 0x4D1E55B2, 0xF16F, 0x11CF, { 0x88, 0xCB, 0x00, 0x11, 0x11, 0x00, 0x00, 0x30 } };
    *guid = hid;
}

int HidD_GetAttributes(int handle, HIDD_ATTRIBUTES *attributes)
{
    int vendor, product, version, length;
    if (!stub_device_attributes(handle, &vendor, &product, &version, &length)) return 0;
    attributes->VendorID = (short)vendor;
    attributes->ProductID = (short)product;
    attributes->VersionNumber = (short)version;
    return 1;
}

int HidD_SetNumInputBuffers(int handle, int count)
{
    int vendor, product, version, length;
    return count >= 2 && stub_device_attributes(handle, &vendor, &product, &version, &length);
}

int HidD_GetPreparsedData(int handle, preparsed_t **data)
{
    int vendor, product, version, length;
    if (!stub_device_attributes(handle, &vendor, &product, &version, &length)) return 0;
    *data = malloc(sizeof **data);
    (*data)->magic = 0x48494450;
    (*data)->reportLength = length;
    return 1;
}

int HidD_FreePreparsedData(preparsed_t *data)
{
    if (!data || data->magic != 0x48494450) return 0;
    data->magic = 0;
    free(data);
    return 1;
}

int HidP_GetCaps(const preparsed_t *data, HIDP_CAPS *caps)
{
    if (!data || data->magic != 0x48494450) return HIDP_STATUS_INVALID_PREPARSED_DATA;
    memset(caps, 0, sizeof *caps);
    caps->UsagePage = 0x0C;
    caps->Usage = 0x03;
    caps->InputReportByteLength = (short)data->reportLength;
    return HIDP_STATUS_SUCCESS;
}
