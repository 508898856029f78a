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

/* The X6 tilt sensor "SEN1:" (CreateFile, DeviceIoControl, CloseHandle): a handle to the sensor; IOCTL 3002
   (CTL_CODE(0x101, 3002, 0, 0)) reads the accelerometer vector x, y, z, taken from the setting
   CORE_SEN1_ACCEL "x,y,z" (default 0,0,1000: level); the other codes switch the sensor on and succeed.
   Other devices do not exist here (INVALID_HANDLE_VALUE). */
#include <stdlib.h>
#include <stdio.h>
#include <string.h>
#define SEN1_HANDLE 0x5E1
int CreateFile(const char *name, int access, int share, int security, int disposition, int flags, int templ)
{
    (void)access; (void)share; (void)security; (void)disposition; (void)flags; (void)templ;
    return (name && strcmp(name, "SEN1:") == 0) ? SEN1_HANDLE : -1;
}
int DeviceIoControl(int device, int code, void *in, int insize, int *out, int outsize, int *returned, int overlapped)
{
    (void)in; (void)insize; (void)outsize; (void)overlapped;
    if (device != SEN1_HANDLE) return 0;
    if (code == ((0x101 << 16) | (3002 << 2)) && out) {
        int x = 0, y = 0, z = 1000;
        const char *s = getenv("CORE_SEN1_ACCEL");
        if (s) sscanf(s, "%d,%d,%d", &x, &y, &z);
        out[0] = x; out[1] = y; out[2] = z;
        if (returned) *returned = 3 * (int)sizeof(int);
    }
    return 1;
}
int CloseHandle(void *handle) { return handle == (void *)SEN1_HANDLE; }
