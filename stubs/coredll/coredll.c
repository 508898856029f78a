/* Stand-in for the Windows CE system library coredll.dll, for the calls a job reaches without a Try
   around them: the wave-out volume (kept for this process), and window calls (ShowWindow, SendMessage)
   that have no native window to act on under Mono's Windows Forms and so report no result.
   Built by coredll.targets into libcoredll.so; Mono finds it for DllImport "coredll.dll"/"coredll". */
#include <stdint.h>

static uint32_t wave_volume = 0xFFFFFFFFu;

int waveOutSetVolume(void *device, uint32_t volume) { (void)device; wave_volume = volume; return 0; }
int waveOutGetVolume(void *device, uint32_t *volume) { (void)device; if (!volume) return 11; *volume = wave_volume; return 0; }
int ShowWindow(void *hwnd, int cmd) { (void)hwnd; (void)cmd; return 0; }
void SendMessage(void *hwnd, int msg, int wparam, int lparam) { (void)hwnd; (void)msg; (void)wparam; (void)lparam; }
void SendMessageW(void *hwnd, int msg, int wparam, int lparam) { SendMessage(hwnd, msg, wparam, lparam); }
/* GetDesktopWindow (Zeno GNSS engine start-up): Mono's Windows Forms has no native desktop window, so no handle. */
void *GetDesktopWindow(void) { return (void *)0; }
/* RegisterHotKey / UnregisterFunc1 (004: every form binds the device's hardware buttons on Load): this
   machine has no such buttons, so nothing is registered or released and both report failure (FALSE). */
int RegisterHotKey(void *hwnd, int id, unsigned int modifiers, unsigned int key) { (void)hwnd; (void)id; (void)modifiers; (void)key; return 0; }
int UnregisterFunc1(unsigned int modifiers, int key) { (void)modifiers; (void)key; return 0; }
