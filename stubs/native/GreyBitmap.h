/* Shared by the GarleTixLl and FC2_QualityCheck stand-ins: reads an uncompressed BMP
   (1, 4, 8, 24 or 32 bits) into 8-bit grey rows, top row first, and writes 8-bit grey BMPs. */
#ifndef GREYBITMAP_H
#define GREYBITMAP_H
#include <stdio.h>
#include <stdlib.h>
#include <stdint.h>
#include <string.h>

static uint32_t gb_u32(const unsigned char *p) { return p[0] | p[1] << 8 | p[2] << 16 | (uint32_t)p[3] << 24; }
static uint16_t gb_u16(const unsigned char *p) { return (uint16_t)(p[0] | p[1] << 8); }
static void gb_put32(unsigned char *p, uint32_t v) { p[0] = v; p[1] = v >> 8; p[2] = v >> 16; p[3] = v >> 24; }

/* Returns the grey pixels (malloc'd, width * height) or NULL when the file is no readable BMP. */
static unsigned char *gb_read(const char *sFile, int *piWidth, int *piHeight)
{
    FILE *f = fopen(sFile, "rb");
    unsigned char h[54], pal[1024], *row, *grey;
    int w, hh, bpp, stride, x, y, bottomUp, nPal, i;
    uint32_t off;

    if (!f) return NULL;
    if (fread(h, 1, 54, f) != 54 || h[0] != 'B' || h[1] != 'M') { fclose(f); return NULL; }
    off = gb_u32(h + 10);
    w = (int32_t)gb_u32(h + 18);
    hh = (int32_t)gb_u32(h + 22);
    bpp = gb_u16(h + 28);
    bottomUp = hh > 0;
    if (hh < 0) hh = -hh;
    if (w <= 0 || hh <= 0 || w > 20000 || hh > 20000 || gb_u32(h + 30) != 0
        || (bpp != 1 && bpp != 4 && bpp != 8 && bpp != 24 && bpp != 32)) { fclose(f); return NULL; }
    memset(pal, 0, sizeof pal);
    if (bpp <= 8) {
        nPal = gb_u32(h + 46) ? (int)gb_u32(h + 46) : 1 << bpp;
        if (nPal > 256) nPal = 256;
        fseek(f, 14 + gb_u32(h + 14), SEEK_SET);
        if (fread(pal, 4, nPal, f) != (size_t)nPal) { fclose(f); return NULL; }
    }
    stride = ((w * bpp + 31) / 32) * 4;
    row = malloc(stride);
    grey = malloc((size_t)w * hh);
    fseek(f, off, SEEK_SET);
    for (y = 0; y < hh; y++) {
        unsigned char *d = grey + (size_t)(bottomUp ? hh - 1 - y : y) * w;
        if (fread(row, 1, stride, f) != (size_t)stride) { free(row); free(grey); fclose(f); return NULL; }
        for (x = 0; x < w; x++) {
            const unsigned char *c;
            if (bpp >= 24) c = row + x * (bpp / 8);
            else {
                i = bpp == 8 ? row[x] : bpp == 4 ? (row[x / 2] >> (x % 2 ? 0 : 4)) & 15 : (row[x / 8] >> (7 - x % 8)) & 1;
                c = pal + i * 4;
            }
            d[x] = (unsigned char)((c[2] * 299 + c[1] * 587 + c[0] * 114) / 1000);
        }
    }
    free(row);
    fclose(f);
    *piWidth = w;
    *piHeight = hh;
    return grey;
}

/* Writes grey rows (top row first) as an 8-bit BMP with a grey palette; 0 on success. */
static int gb_write(const char *sFile, const unsigned char *grey, int w, int hh)
{
    FILE *f = fopen(sFile, "wb");
    unsigned char h[54], pal[1024], pad[4] = {0, 0, 0, 0};
    int stride = (w + 3) & ~3, y, i;

    if (!f) return 1;
    memset(h, 0, 54);
    h[0] = 'B'; h[1] = 'M';
    gb_put32(h + 2, 54 + 1024 + (uint32_t)stride * hh);
    gb_put32(h + 10, 54 + 1024);
    gb_put32(h + 14, 40);
    gb_put32(h + 18, w);
    gb_put32(h + 22, hh);
    h[26] = 1; h[28] = 8;
    gb_put32(h + 34, (uint32_t)stride * hh);
    gb_put32(h + 38, 19685); gb_put32(h + 42, 19685); /* 500 dpi */
    gb_put32(h + 46, 256);
    for (i = 0; i < 256; i++) { pal[i * 4] = pal[i * 4 + 1] = pal[i * 4 + 2] = i; pal[i * 4 + 3] = 0; }
    fwrite(h, 1, 54, f);
    fwrite(pal, 1, 1024, f);
    for (y = hh - 1; y >= 0; y--) {
        fwrite(grey + (size_t)y * w, 1, w, f);
        fwrite(pad, 1, stride - w, f);
    }
    return fclose(f) == 0 ? 0 : 1;
}
#endif
