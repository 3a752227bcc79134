/* Stand-in for user32.dll, which Form1 declares for "always on top". There is no Windows window
   manager here: SetWindowPos changes nothing and reports success. Mono's dllmap in
   EvroVik.exe.config points user32.dll at this library. */
int SetWindowPos(void *hWnd, void *hWndInsertAfter, int x, int y, int cx, int cy, int flags)
{
    (void)hWnd; (void)hWndInsertAfter; (void)x; (void)y; (void)cx; (void)cy; (void)flags;
    return 1;
}
