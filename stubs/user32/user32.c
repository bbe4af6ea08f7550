/* Stand-in for the two user32.dll functions that Msgbox calls to drag its borderless window.
 * Mono has no user32.dll; this library answers success and does nothing, so pressing the mouse
 * on a Msgbox no longer throws DllNotFoundException. Built as libuser32.so by the library's build. */
#include <stdint.h>

int ReleaseCapture(void)
{
    return 1;
}

int SendMessage(intptr_t hwnd, int msg, int wparam, int lparam)
{
    return 1;
}
