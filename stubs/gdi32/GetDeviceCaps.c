/* Stand-in for gdi32.dll GetDeviceCaps (Windows only) under Mono, mapped in DRA7162's App.config.
   Mono's Graphics.GetHdc hands out the libgdiplus graphics itself, so the printable area is its
   visible clip (in the page unit set by the caller, pixels when printing): no hard margins, the
   printable area is the whole paper. The graphics is busy while its HDC is out, so it is handed
   back for the query and taken again. */
typedef struct { int X, Y, Width, Height; } GpRect;
extern int GdipGetVisibleClipBoundsI(void *graphics, GpRect *rect);
extern int GdipReleaseDC(void *graphics, void *hdc);
extern int GdipGetDC(void *graphics, void **hdc);

int GetDeviceCaps(void *hdc, int index)
{
    GpRect r = { 0, 0, 0, 0 };
    void *again;
    GdipReleaseDC(hdc, hdc);
    GdipGetVisibleClipBoundsI(hdc, &r);
    GdipGetDC(hdc, &again);
    switch (index) {
    case 8: case 110: return r.Width;   /* HORZRES, PHYSICALWIDTH */
    case 10: case 111: return r.Height; /* VERTRES, PHYSICALHEIGHT */
    default: return 0;                  /* PHYSICALOFFSETX/Y and the rest */
    }
}
