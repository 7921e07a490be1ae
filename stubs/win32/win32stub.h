/* What the stand-in DLLs share; kernel32.c holds the handles and the stand-in pedal. */
#ifndef WIN32STUB_H
#define WIN32STUB_H

/* The pedal's device path while it is attached, else NULL. */
const char *stub_device_path(void);
/* Fills the pedal's settings for a handle that CreateFile opened on it; 0 for any other. */
int stub_device_attributes(int handle, int *vendor, int *product, int *version, int *reportLength);
/* Called (outside the lock) when the pedal is removed (arrived 0) or arrives (arrived 1). */
typedef void (*stub_device_change_fn)(int arrived, const char *path);
void stub_set_device_change_hook(stub_device_change_fn hook);

#endif
