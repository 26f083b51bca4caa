/*
 * Plain stand-in for the user32.dll calls with which the converter's borderless start form
 * lets itself be dragged (ReleaseCapture, then SendMessage(GetForegroundWindow(),
 * WM_NCLBUTTONDOWN, HT_CAPTION, 0)). Mono's Windows Forms draws through X11, not through
 * user32's windows, so there is no foreground window to hand the press to: the form stays where
 * it is and the calls return as Windows does when nothing takes the message.
 */
#include <stdint.h>

int ReleaseCapture(void)
{
    return 1;
}

void *GetForegroundWindow(void)
{
    return 0;
}

intptr_t SendMessage(void *window, int message, int wparam, intptr_t lparam)
{
    (void)window, (void)message, (void)wparam, (void)lparam;
    return 0;
}
