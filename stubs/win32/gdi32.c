/* Stand-in for BitBlt of Windows' gdi32.dll, which 002_cmv41 declares to capture its window.
 * Under Mono a device context from Graphics.GetHdc is libgdiplus's Graphics object, whose second
 * field is its cairo context: the source's surface is painted into the destination's. Mono loads
 * this library in place of gdi32.dll through the dllmap in the program's .config. */
#include <stddef.h>

typedef struct _cairo cairo_t;
typedef struct _cairo_surface cairo_surface_t;
cairo_surface_t *cairo_get_target(cairo_t *cr);
void cairo_surface_flush(cairo_surface_t *surface);
void cairo_save(cairo_t *cr);
void cairo_restore(cairo_t *cr);
void cairo_identity_matrix(cairo_t *cr);
void cairo_set_source_surface(cairo_t *cr, cairo_surface_t *surface, double x, double y);
void cairo_rectangle(cairo_t *cr, double x, double y, double width, double height);
void cairo_fill(cairo_t *cr);

typedef struct { int backend; cairo_t *ct; } gdiplus_graphics;

long BitBlt(void *hdcDest, int xDest, int yDest, int width, int height,
            void *hdcSrc, int xSrc, int ySrc, int rop)
{
    cairo_t *dst = ((gdiplus_graphics *)hdcDest)->ct, *src = ((gdiplus_graphics *)hdcSrc)->ct;
    (void)rop; /* SRCCOPY is the only operation the program asks for */
    if (!dst || !src) return 0;
    cairo_surface_flush(cairo_get_target(src));
    cairo_save(dst);
    cairo_identity_matrix(dst);
    cairo_set_source_surface(dst, cairo_get_target(src), xDest - xSrc, yDest - ySrc);
    cairo_rectangle(dst, xDest, yDest, width, height);
    cairo_fill(dst);
    cairo_restore(dst);
    return 1;
}
