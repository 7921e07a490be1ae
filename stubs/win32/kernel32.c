/* Stand-in for the Windows kernel32.dll functions that the suite declares, built as
 * libkernel32.so for Mono. Each function does its real work on Linux. */
#include <stdio.h>
#include <unistd.h>

/* The debugger output line goes to stderr. */
void OutputDebugStringA(const char *text)
{
    fprintf(stderr, "%s\n", text ? text : "");
    fflush(stderr);
}

int GetCurrentProcessId(void)
{
    return (int)getpid();
}
