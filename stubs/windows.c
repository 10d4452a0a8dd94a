/*
 * Stand-in for the Windows desktop calls the notes make (user32 and dwmapi), for running the
 * program under Mono where no Windows desktop exists. Built as libUSER32.DLL.so, libuser32.so
 * and libdwmapi.so, the names Mono looks for. Desktop composition is on, as on every Windows
 * since 8; no top-level desktop window is found; moving a window in the z-order or under
 * another parent succeeds and changes nothing.
 */

int DwmIsCompositionEnabled(int *enabled)
{
    *enabled = 1;
    return 0; /* S_OK */
}

void *FindWindow(const void *class_name, const void *window_name)
{
    return 0;
}

void *SetParent(void *child, void *new_parent)
{
    return 0;
}

int SetWindowPos(void *hwnd, void *insert_after, int x, int y, int cx, int cy, unsigned flags)
{
    return 1;
}

int IsWindowVisible(void *hwnd)
{
    return hwnd != 0;
}
