/* Stand-in for gdi32.dll GetDeviceCaps (Windows only) under Mono, mapped in DRA7162's App.config.
   Mono's Graphics.GetHdc hands out the libgdiplus graphics itself, whose second field is the cairo
   context that draws the page. No hard margins: the printable area is the whole page, the extent
   of the cairo surface, in device pixels. The preview's bitmap is measured in pixels already; the
   printer's PostScript surface in points (1/72 inch), so these are turned into pixels of the
   graphics' dpi (libgdiplus leaves that graphics' visible clip empty). The graphics is busy while
   its HDC is out, so it is handed back for the dpi query and taken again. */
typedef struct { int backend; void *ct; } GpGraphicsHead;
extern void cairo_save(void *cr), cairo_restore(void *cr), cairo_identity_matrix(void *cr), cairo_reset_clip(void *cr);
extern void cairo_clip_extents(void *cr, double *x1, double *y1, double *x2, double *y2);
extern void *cairo_get_target(void *cr);
extern int cairo_surface_get_type(void *surface);
extern int GdipGetDpiX(void *graphics, float *dpi);
extern int GdipGetDpiY(void *graphics, float *dpi);
extern int GdipReleaseDC(void *graphics, void *hdc);
extern int GdipGetDC(void *graphics, void **hdc);

int GetDeviceCaps(void *hdc, int index)
{
    void *cr = ((GpGraphicsHead *)hdc)->ct, *again;
    double x1, y1, x2, y2;
    float dpiX = 72, dpiY = 72;
    cairo_save(cr);
    cairo_identity_matrix(cr);
    cairo_reset_clip(cr);
    cairo_clip_extents(cr, &x1, &y1, &x2, &y2);
    cairo_restore(cr);
    if (cairo_surface_get_type(cairo_get_target(cr)) == 2) { /* CAIRO_SURFACE_TYPE_PS */
        GdipReleaseDC(hdc, hdc);
        GdipGetDpiX(hdc, &dpiX);
        GdipGetDpiY(hdc, &dpiY);
        GdipGetDC(hdc, &again);
    }
    switch (index) {
    case 8: case 110: return (int)((x2 - x1) * dpiX / 72 + 0.5);  /* HORZRES, PHYSICALWIDTH */
    case 10: case 111: return (int)((y2 - y1) * dpiY / 72 + 0.5); /* VERTRES, PHYSICALHEIGHT */
    default: return 0;                  /* PHYSICALOFFSETX/Y and the rest */
    }
}
