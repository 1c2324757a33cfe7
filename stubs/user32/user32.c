/* Stand-in for the Windows DLL user32, which is not to be had here: only AnimateWindow, which
 * shows or hides nothing itself and reports success, so the callers go on as after an animation. */
int AnimateWindow(int hwnd, int time, int flags)
{
    (void)hwnd; (void)time; (void)flags;
    return 1;
}
