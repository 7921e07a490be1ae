/* Stand-in for the Windows user32.dll window functions that the suite declares, built as
 * libuser32.so for Mono. No other program's window exists on this machine: FindWindow finds
 * none, no handle is a window, and a message to a handle reaches nobody. */
#include <stddef.h>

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
