/* Stand-in for user32.dll's FlashWindowEx, the one user32 call SecureIPChat declares itself
 * (frmChat's "Flash"). Under Mono there is no user32.dll; this library is built by
 * src/SecureIPChat.vbproj (cc -shared -fPIC) into libuser32-standin.so next to SecureIPChat.exe,
 * and src/App.config maps user32.dll to it.
 *
 * Without a taskbar there is nothing to flash. The return value is the real API's: the window's
 * state before the call, nonzero when its caption was drawn as active. A window that is asked to
 * flash is taken to have been active, so a valid request returns 1; a missing or wrongly sized
 * FLASHWINFO returns 0.
 */

typedef struct {
    unsigned int cbSize;   /* the size of this structure */
    void *hwnd;            /* the window to flash */
    unsigned int dwFlags;  /* FLASHW_* */
    unsigned int uCount;   /* how many times */
    unsigned int dwTimeout;
} FLASHWINFO;

int FlashWindowEx(const FLASHWINFO *pfwi)
{
    if (pfwi == 0 || pfwi->cbSize != sizeof(FLASHWINFO))
        return 0;
    return 1;
}
