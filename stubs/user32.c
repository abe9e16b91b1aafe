/*
 * Stand-in for the part of Windows' user32.dll that ScreenCapture calls, for running the program
 * under Mono on Linux (Mono loads DllImport "user32.dll" as libuser32.so). A window handle is the
 * X window that Mono's Windows Forms draws, and the answers come from the X server.
 */
#include <stdlib.h>
#include <string.h>
#include <X11/Xatom.h>
#include "dc.h"

typedef struct { int left, top, right, bottom; } RECT;
typedef struct { int x, y; } POINT;

static Display *display;

static Display *open_display(void)
{
    if (!display)
        display = XOpenDisplay(NULL);
    return display;
}

/* The widths of the frame a window manager drew around the window: left, right, top, bottom. */
static void frame(Window w, long *extents)
{
    Atom type;
    int format;
    unsigned long count, after;
    unsigned char *data = NULL;
    if (XGetWindowProperty(display, w, XInternAtom(display, "_NET_FRAME_EXTENTS", False), 0, 4, False,
                           XA_CARDINAL, &type, &format, &count, &after, &data) == Success
        && data && count == 4)
        memcpy(extents, data, sizeof(long) * 4);
    if (data)
        XFree(data);
}

/*
 * Where the window lies on the screen (left, top, right, bottom), cut to what its parents show,
 * and the frame a window manager drew around the top-level window that holds it.
 */
static int geometry(void *hwnd, int *rect, long *extents)
{
    Window w = (Window)hwnd, root, parent, child, *children;
    unsigned count;
    XWindowAttributes a;
    XErrorHandler former;
    int x, y, ok, first = 1;
    if (!open_display())
        return 0;
    memset(extents, 0, sizeof(long) * 4);
    former = x_begin();
    while ((ok = XGetWindowAttributes(display, w, &a) && XTranslateCoordinates(display, w, a.root, 0, 0, &x, &y, &child)
                 && XQueryTree(display, w, &root, &parent, &children, &count))) {
        if (children)
            XFree(children);
        if (first || x > rect[0])
            rect[0] = x;
        if (first || y > rect[1])
            rect[1] = y;
        if (first || x + a.width < rect[2])
            rect[2] = x + a.width;
        if (first || y + a.height < rect[3])
            rect[3] = y + a.height;
        first = 0;
        if (!extents[0] && !extents[1] && !extents[2] && !extents[3])
            frame(w, extents);
        if (w == root || parent == root)
            break;
        w = parent;
    }
    ok = x_end(display, former) && ok;
    if (rect[2] < rect[0])
        rect[2] = rect[0];
    if (rect[3] < rect[1])
        rect[3] = rect[1];
    return ok;
}

void *GetDesktopWindow(void)
{
    return open_display() ? (void *)DefaultRootWindow(display) : NULL;
}

void *GetWindowDC(void *hwnd)
{
    struct dc *dc;
    int rect[4];
    long extents[4];
    if (!geometry(hwnd, rect, extents))
        return NULL;
    dc = calloc(1, sizeof *dc);
    dc->display = display;
    dc->window = (Window)hwnd;
    dc->left = extents[0];
    dc->top = extents[2];
    return dc;
}

void *ReleaseDC(void *hwnd, struct dc *dc)
{
    (void)hwnd;
    free(dc);
    return (void *)1;
}

void *GetWindowRect(void *hwnd, RECT *rect)
{
    int r[4];
    long extents[4];
    if (!geometry(hwnd, r, extents))
        return NULL;
    rect->left = r[0] - extents[0];
    rect->top = r[1] - extents[2];
    rect->right = r[2] + extents[1];
    rect->bottom = r[3] + extents[3];
    return (void *)1;
}

int GetClientRect(void *hwnd, RECT *rect)
{
    int r[4];
    long extents[4];
    if (!geometry(hwnd, r, extents))
        return 0;
    rect->left = rect->top = 0;
    rect->right = r[2] - r[0];
    rect->bottom = r[3] - r[1];
    return 1;
}

int ClientToScreen(void *hwnd, POINT *point)
{
    int r[4];
    long extents[4];
    if (!geometry(hwnd, r, extents))
        return 0;
    point->x += r[0];
    point->y += r[1];
    return 1;
}
