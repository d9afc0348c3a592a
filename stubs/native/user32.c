/* Stand-in for the user32 functions the add-in reaches on its way to the shell (OpenURL, OpenFile),
   built as libuser32.so so that Mono finds it beside the add-in. There are no Windows top-level
   windows here: the desktop is window 1 and EnumWindows has nothing to hand to its callback. */
int GetDesktopWindow(void)
{
    return 1;
}

int EnumWindows(int (*callback)(int hwnd, int lParam), int lParam)
{
    return 1;
}
