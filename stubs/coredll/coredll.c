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
/* Hardware-key hot keys (004 RegisterHKeys, called from every form's Load): no window receives WM_HOTKEY under
   Mono's Windows Forms, so nothing is registered and the calls report failure, as Windows does for a key it cannot take. */
int RegisterHotKey(void *hwnd, int id, int modifiers, int key) { (void)hwnd; (void)id; (void)modifiers; (void)key; return 0; }
int UnregisterFunc1(int modifiers, int id) { (void)modifiers; (void)id; return 0; }
