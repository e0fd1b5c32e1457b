/* Stand-in for Windows' user32.dll, which Mono lacks: only AnimateWindow, which LoginForm
   calls for its fade. Built as libuser32.so beside VelvezaMain.exe; it returns success and
   does nothing else. */
int AnimateWindow(void *hwnd, int time, int flags)
{
    return 1;
}
