/* Stand-in for the MC75 fingerprint reader library GarleTixLl.dll. The platen is the device
   folder ($MUGPDA_DEVICE_DIR, else device/ beside this library): finger.bmp there is the print
   on it, no file means no finger. The real reader paints its preview into the window handle;
   this one paints nothing. Marshalling as the C# DllImports: IntPtr, ref ushort = uint16_t*,
   byte[] = pixel buffer, int return (codes of the caller's SetLastScannerError table). */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <libgen.h>
#include "GreyBitmap.h"

static int s_bInited = 0;

static void fingerPath(char *sPath, size_t n)
{
    const char *sDir = getenv("MUGPDA_DEVICE_DIR");
    Dl_info info;
    char sLib[4096];

    if (sDir && *sDir) { snprintf(sPath, n, "%s/finger.bmp", sDir); return; }
    sLib[0] = 0;
    if (dladdr((void *)fingerPath, &info) && info.dli_fname) snprintf(sLib, sizeof sLib, "%s", info.dli_fname);
    snprintf(sPath, n, "%s/device/finger.bmp", dirname(sLib));
}

/* Opens the reader (-4 while it is already open) and gives the platen image's size. */
int fnInit(void *hWnd, uint16_t *piWidth, uint16_t *piHeight)
{
    char sPath[4200];
    unsigned char *g;
    int w, h;

    if (s_bInited) return -4;
    fingerPath(sPath, sizeof sPath);
    g = gb_read(sPath, &w, &h);
    if (g) { *piWidth = (uint16_t)w; *piHeight = (uint16_t)h; free(g); }
    s_bInited = 1;
    return 0;
}

int fnDeInit(void)
{
    if (!s_bInited) return -13;
    s_bInited = 0;
    return 0;
}

/* One preview frame: 0 with a print on the platen, -25 without. */
int fnCapturePrint(void)
{
    char sPath[4200];
    FILE *f;

    if (!s_bInited) return -13;
    fingerPath(sPath, sizeof sPath);
    f = fopen(sPath, "rb");
    if (!f) return -25;
    fclose(f);
    return 0;
}

/* Writes the print on the platen as an 8-bit grey SymbolFinger.bmp in the current folder. */
int fnSaveToFile(void)
{
    char sPath[4200];
    unsigned char *g;
    int w, h, iRC;

    if (!s_bInited) return -13;
    fingerPath(sPath, sizeof sPath);
    g = gb_read(sPath, &w, &h);
    if (!g) return -25;
    iRC = gb_write("SymbolFinger.bmp", g, w, h) ? -301 : 0;
    free(g);
    return iRC;
}

/* Writes the 24-bit rows it gets (top row first, rows padded to 4 bytes) as an 8-bit grey
   SymbolFinger.bmp in the current folder. */
int fnMake8BitBitmap(uint16_t *piWidth, uint16_t *piHeight, const unsigned char *abyPixels)
{
    int w = *piWidth, h = *piHeight, stride = (w * 3 + 3) & ~3, x, y, iRC;
    unsigned char *g;

    if (w <= 0 || h <= 0 || !abyPixels) return -5;
    g = malloc((size_t)w * h);
    for (y = 0; y < h; y++)
        for (x = 0; x < w; x++) {
            const unsigned char *c = abyPixels + (size_t)y * stride + x * 3;
            g[(size_t)y * w + x] = (unsigned char)((c[2] * 299 + c[1] * 587 + c[0] * 114) / 1000);
        }
    iRC = gb_write("SymbolFinger.bmp", g, w, h) ? -301 : 0;
    free(g);
    return iRC;
}
