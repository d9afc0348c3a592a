/* Stand-in for the user32 functions the add-in reaches on its way to the shell (OpenURL, OpenFile)
   and to the bridge's window (OpenEassistantModul2, PfTBKCallback), built as libuser32.so so that
   Mono finds it beside the add-in. There are no Windows top-level windows here: the desktop is
   window 1 and EnumWindows has nothing to hand to its callback. SetWindowPos keeps the rectangle
   it is given per window handle, and GetWindowRect gives back the last one set. */
#include <stdint.h>

typedef struct { int left, top, right, bottom; } RECT;

static struct { intptr_t hwnd; RECT rect; } windows[16];

int GetDesktopWindow(void)
{
    return 1;
}

int EnumWindows(int (*callback)(int hwnd, int lParam), int lParam)
{
    return 1;
}

int SetWindowPos(intptr_t hwnd, intptr_t after, int x, int y, int cx, int cy, int flags)
{
    int i;
    for (i = 0; i < 16 && windows[i].hwnd && windows[i].hwnd != hwnd; i++)
        ;
    if (i == 16)
        return 0;
    windows[i].hwnd = hwnd;
    windows[i].rect.left = x;
    windows[i].rect.top = y;
    windows[i].rect.right = x + cx;
    windows[i].rect.bottom = y + cy;
    return 1;
}

int GetWindowRect(intptr_t hwnd, RECT *rect)
{
    int i;
    for (i = 0; i < 16 && windows[i].hwnd; i++) {
        if (windows[i].hwnd == hwnd) {
            *rect = windows[i].rect;
            return 1;
        }
    }
    return 0;
}
