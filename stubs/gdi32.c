/*
 * Stand-in for the part of Windows' gdi32.dll that ScreenCapture calls, for running the program
 * under Mono on Linux (the program's App.config maps gdi32.dll to libgdi32.so). A bitmap is a
 * libgdiplus GpBitmap, which Mono's Image.FromHbitmap reads; BitBlt copies an X window's pixels
 * into it.
 */
#include <stdint.h>
#include <stdlib.h>
#include <X11/Xutil.h>
#include "dc.h"

#define PixelFormat32bppRGB 0x00022009
int GdipCreateBitmapFromScan0(int width, int height, int stride, int format, void *scan0, void **bitmap);
int GdipDisposeImage(void *image);

/* Each GpBitmap made here, with the pixels it was made on. */
struct bitmap {
    void *image;
    uint32_t *pixels;
    int width, height;
    struct bitmap *next;
};
static struct bitmap *bitmaps;

static struct bitmap **find(void *image)
{
    struct bitmap **b = &bitmaps;
    while (*b && (*b)->image != image)
        b = &(*b)->next;
    return b;
}

void *CreateCompatibleDC(struct dc *hdc)
{
    (void)hdc;
    return calloc(1, sizeof(struct dc));
}

int DeleteDC(struct dc *dc)
{
    free(dc);
    return 1;
}

void *CreateCompatibleBitmap(struct dc *hdc, int width, int height)
{
    struct bitmap *b;
    (void)hdc;
    if (width <= 0 || height <= 0)
        return NULL;
    b = calloc(1, sizeof *b);
    b->pixels = calloc((size_t)width * height, 4);
    b->width = width;
    b->height = height;
    if (GdipCreateBitmapFromScan0(width, height, width * 4, PixelFormat32bppRGB, b->pixels, &b->image)) {
        free(b->pixels);
        free(b);
        return NULL;
    }
    b->next = bitmaps;
    bitmaps = b;
    return b->image;
}

void *SelectObject(struct dc *dc, void *object)
{
    void *former = dc->bitmap;
    dc->bitmap = object;
    return former;
}

int BitBlt(struct dc *dest, int x, int y, int width, int height, struct dc *src, int xSrc, int ySrc, int rop)
{
    struct bitmap *b = *find(dest->bitmap);
    XErrorHandler former;
    XImage *image;
    int i, j;
    (void)rop;
    if (!b || !src || width <= 0 || height <= 0)
        return 0;
    former = x_begin();
    image = XGetImage(src->display, src->window, xSrc - src->left, ySrc - src->top, width, height, AllPlanes, ZPixmap);
    if (!x_end(src->display, former) || !image) {
        if (image)
            XDestroyImage(image);
        return 0;
    }
    for (j = 0; j < height; j++)
        for (i = 0; i < width; i++)
            if (x + i >= 0 && x + i < b->width && y + j >= 0 && y + j < b->height)
                b->pixels[(y + j) * b->width + x + i] = 0xff000000 | XGetPixel(image, i, j);
    XDestroyImage(image);
    return 1;
}

int DeleteObject(void *object)
{
    struct bitmap **link = find(object), *b = *link;
    if (!b)
        return 0;
    *link = b->next;
    GdipDisposeImage(b->image);
    free(b->pixels);
    free(b);
    return 1;
}
