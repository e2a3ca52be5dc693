/* Stand-in for the two functions of the Windows DLL user32.dll that the program calls
 * (Functions.GetWindowDC and NativeMethods.ReleaseDC), which can't be had on Linux. Mono loads
 * libuser32.so, placed beside the exe, for "user32.dll".
 * A Mono control's Handle is its X window; the "DC" handed out is a libgdiplus Graphics on that
 * window, which Graphics.FromHdc takes as it is. ReleaseDC deletes it and flushes the drawing.
 * Build: gcc -shared -fPIC -o libuser32.so user32.c -lX11 -lgdiplus */
#include <stdint.h>
#include <X11/Xlib.h>

extern int GdipCreateFromXDrawable_linux(Drawable drawable, Display *display, void **graphics);
extern int GdipDeleteGraphics(void *graphics);

static Display *display;

void *GetWindowDC(void *hWnd)
{
    void *graphics = 0;
    if (!display)
        display = XOpenDisplay(NULL);
    if (!display || GdipCreateFromXDrawable_linux((Drawable)(uintptr_t)hWnd, display, &graphics) != 0)
        return 0;
    return graphics;
}

int ReleaseDC(void *hWnd, void *hDC)
{
    (void)hWnd;
    if (!hDC)
        return 0;
    GdipDeleteGraphics(hDC);
    XFlush(display);
    return 1;
}
