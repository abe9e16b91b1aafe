/*
 * Shared by the user32 and gdi32 stand-ins (user32.c, gdi32.c): a device context is the X display
 * and window it reads from, the size of the frame a window manager drew around that window (a
 * window DC starts at the frame's corner, as on Windows), and the bitmap selected into it. X
 * errors are caught, not fatal.
 */
#include <X11/Xlib.h>

struct dc {
    Display *display;
    Window window;
    int left, top;
    void *bitmap;
};

static int x_failed;

static int x_trap(Display *display, XErrorEvent *event)
{
    (void)display;
    (void)event;
    x_failed = 1;
    return 0;
}

/* Catches the errors of the X calls that follow, until x_end. */
static XErrorHandler x_begin(void)
{
    x_failed = 0;
    return XSetErrorHandler(x_trap);
}

/* Puts the former handler back; 0 when one of the calls failed. */
static int x_end(Display *display, XErrorHandler former)
{
    XSync(display, False);
    XSetErrorHandler(former);
    return !x_failed;
}
